''' <summary>
''' Window helpers shared by the forms. Windows Forms' own calls stand in for user32.
''' </summary>
Public Module SharedMethods
    ''' <summary>
    ''' Brings the form with this handle to the front and activates it. False when the handle is not
    ''' one of this program's forms.
    ''' </summary>
    Public Function SetForegroundWindow(handle As IntPtr) As Boolean
        Dim form = TryCast(Control.FromHandle(handle), Form)
        If form Is Nothing Then Return False
        form.BringToFront()
        form.Activate()
        Return True
    End Function
End Module
