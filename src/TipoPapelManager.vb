''' <summary>
''' The "Tipo Papel" names offered by the combo of the court's Secção Central, in the order shown
''' there. "E-Mail - Recibos" is the default.
''' </summary>
Public Class TipoPapelManager
    Private Shared ReadOnly TiposPapel As String() = {
        "E-Mail - Recibos", "Requerimento", "Ofício", "Informação", "Exposição", "Queixa", "Denúncia",
        "Participação", "Auto de Notícia", "Relatório", "Certidão", "Procuração", "Comunicação",
        "Carta Precatória", "Prova de Depósito", "Aviso de Recepção", "Outros"}

    Public Function GetTipoPapelList() As List(Of String)
        Return TiposPapel.ToList()
    End Function
End Class
