Imports System.Text

''' <summary>Processar Papeis Avulsos through ProcessingForm's own code.</summary>
Public Class ProcessingFormTests
    Implements IDisposable

    ''' <summary>
    ''' The timer is created in a field initializer, before the constructor installs the context. It
    ''' ticks only while this thread pumps, through Pump, and it closes any message box raised by
    ''' imports or exports.
    ''' </summary>
    Private ReadOnly answerer As Windows.Forms.Timer = MessageBoxAnswerer()
    Private ReadOnly form As New ProcessingForm()
    Private ReadOnly inputFolder As String = NewFolder("avulsos_entrada")
    ''' <summary>
    ''' The avulsos folder beside the program's assembly, where the form writes its exports and the
    ''' script results.
    ''' </summary>
    Private ReadOnly avulsos As String = Path.Combine(Path.GetDirectoryName(GetType(ProcessingForm).Assembly.Location), "avulsos")

    Public Sub New()
        UseOwnContext()
        form.Show()
        ' Waits up to 5 s for the window handle, which the form's own Invoke and grid binding
        ' need.
        Pump(Function() form.IsHandleCreated, 5)
        ' Earlier exports are removed so the Single lookups in the export test see only this run's
        ' files.
        For Each old In Directory.GetFiles(avulsos, "Lista001_*")
            File.Delete(old)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        answerer.Dispose()
    End Sub

    Private Function Table(name As String) As DataTable
        Return CType(Priv(form, name), DataTable)
    End Function

    Private Function Column(name As String) As String()
        ' Column 0 of every row of the named private table, as strings.
        Return Table(name).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact> Sub TxtAndPdfListsFillTheInputGrid()
        Dim txt = Path.Combine(inputFolder, "lista.txt")
        ' Written in code page 1252. The result shows the empty line skipped and the spaces around
        ' the second NUIPC trimmed.
        File.WriteAllText(txt, "123/24.5PBLSB" & vbCrLf & vbCrLf & "  45/23.0T9LSB  " & vbCrLf & "7/22.1JAFAR" & vbCrLf, Encoding.GetEncoding(1252))
        Priv(form, "ImportTextFile", txt)
        Assert.Equal({"123/24.5PBLSB", "45/23.0T9LSB", "7/22.1JAFAR"}, Column("dtInput"))

        ' "0123-24 . 5ABCDE" becomes 123/24.5ABCDE: the leading zero is dropped, the dash becomes
        ' a slash and the spaces go. The repeat of that number is listed once, the "-A" suffix is
        ' kept, and the text-file rows are gone.
        Dim pdf = MakePdf(Path.Combine(inputFolder, "lista.pdf"), "Processo 0123-24 . 5ABCDE e apenso", "Repetido 123/24.5ABCDE", "Outro 88/21.7T9PRT-A")
        Priv(form, "ImportPdfFile", pdf)
        Assert.Equal({"123/24.5ABCDE", "88/21.7T9PRT-A"}, Column("dtInput"))
        Assert.Same(Table("dtInput"), Find(Of DataGridView)(form, "DataGridView1").DataSource)
    End Sub

    <Fact> Sub EachNuipcLandsByWhatAhkResultHolds()
        For Each nuipc In {"123/24.5PBLSB", "45/23.0T9LSB"}
            Table("dtInput").Rows.Add(nuipc)
        Next
        ' The court's window answers only for 123/24.5PBLSB; for the other the stand-in's "||" stays.
        Dim resultFile = Path.Combine(avulsos, "ahk_result.txt")
        ' The timer plays the court's window. When the clipboard holds the first NUIPC and no
        ' result file exists yet, it writes date, magistrate and section separated by "|".
        Dim court As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler court.Tick, Sub()
                                   If Clipboard.GetText() = "123/24.5PBLSB" AndAlso Not File.Exists(resultFile) Then
                                       File.WriteAllText(resultFile, "02/01/2024|Dra. Ana Sousa|1.ª Secção", Encoding.GetEncoding(1252))
                                   End If
                               End Sub
        court.Start()
        Find(Of Button)(form, "btnProcess").PerformClick()
        ' The process button is disabled while the run lasts, so its return to Enabled marks the
        ' end of the run.
        Pump(Function() Find(Of Button)(form, "btnProcess").Enabled)
        court.Dispose()

        ' The found row holds the NUIPC followed by the three fields taken from the result file.
        Assert.Equal({"123/24.5PBLSB|02/01/2024|Dra. Ana Sousa|1.ª Secção"}, Table("dtFound").Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)))
        Assert.Equal({"45/23.0T9LSB"}, Column("dtNotFound"))
    End Sub

    ''' <summary>ProcessarLinha's FileAppend names the file the form polls (it once named the program's temp folder).</summary>
    <Fact> Sub ProcessarLinhaWritesWhereTheFormReads()
        Dim resultPath = CStr(Priv(form, "GetAhkResultPath"))
        File.Delete(resultPath)
        ' Runs the script with 15000 as its timeout. With no window to answer, it writes three
        ' empty fields, "||", to the path the form polls.
        Dim run = AhkScripts.ExecuteScriptAsync(AhkScripts.ProcessarLinha, 15000)
        Pump(Function() run.IsCompleted)
        Assert.Equal("||", File.ReadAllText(resultPath))
    End Sub

    <Fact> Sub ExportsNotFoundTxtAndFoundXlsx()
        Table("dtNotFound").Rows.Add("45/23.0T9LSB")
        Table("dtFound").Rows.Add("123/24.5PBLSB", "02/01/2024", "Dra. Ana Sousa", "1.ª Secção")
        Find(Of Button)(form, "btnExportNotFound").PerformClick()
        Find(Of Button)(form, "btnExportFound").PerformClick()

        Dim txt = Directory.GetFiles(avulsos, "Lista001_naoDistribuidos_*.txt").Single()
        ' Each not-found line ends with a tab before the newline, and the file is read back as
        ' code page 1252.
        Assert.Equal("45/23.0T9LSB" & vbTab & Environment.NewLine, File.ReadAllText(txt, Encoding.GetEncoding(1252)))
        Dim xlsx = Directory.GetFiles(avulsos, "Lista001_Distribuidos_*.xlsx").Single()
        Using book As New ClosedXML.Excel.XLWorkbook(xlsx)
            Dim sheet = book.Worksheet(1)
            ' Row 1 of the sheet is the header and row 2 is the found row, checked cell by cell.
            Assert.Equal({"NUIPC", "Data Distribuição", "Magistrado", "Secção"}, Enumerable.Range(1, 4).Select(Function(c) sheet.Cell(1, c).GetString()))
            Assert.Equal({"123/24.5PBLSB", "02/01/2024", "Dra. Ana Sousa", "1.ª Secção"}, Enumerable.Range(1, 4).Select(Function(c) sheet.Cell(2, c).GetString()))
        End Using
    End Sub
End Class
