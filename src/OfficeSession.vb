Imports System.Runtime.InteropServices
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Gerencia uma sessão de automação do Microsoft Office (Word, Excel, PowerPoint).
''' Cria instâncias sob demanda na primeira chamada e libera todas no Dispose.
''' </summary>
''' <remarks>
''' Resolve o problema de instâncias órfãs de WINWORD/EXCEL/POWERPNT em Task Manager
''' quando o objeto COM não é liberado corretamente.
''' </remarks>
Public NotInheritable Class OfficeSession
    Implements IDisposable

    ''' <summary>
    ''' Each instance is created on first access of its property and stays Nothing otherwise, so
    ''' Dispose only quits applications that were actually started.
    ''' </summary>
    Private _word As Word.Application
    Private _excel As Excel.Application
    Private _ppt As PowerPoint.Application

    Public ReadOnly Property WordApp As Word.Application
        Get
            If _word Is Nothing Then
                _word = New Word.Application With {.Visible = False}
            End If
            Return _word
        End Get
    End Property

    Public ReadOnly Property ExcelApp As Excel.Application
        Get
            If _excel Is Nothing Then
                ' DisplayAlerts off stops dialogs from blocking automation, and ForceDisable keeps
                ' macros in opened workbooks from running.
                _excel = New Excel.Application With {
                    .Visible = False,
                    .DisplayAlerts = False,
                    .AutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable
                }
            End If
            Return _excel
        End Get
    End Property

    Public ReadOnly Property PptApp As PowerPoint.Application
        Get
            If _ppt Is Nothing Then
                _ppt = New PowerPoint.Application()
            End If
            Return _ppt
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The cast to Word._Application selects the Quit method, because Quit is also an event
        ' name on Word.Application.
        QuitAndRelease(
            Sub() DirectCast(_word, Word._Application).Quit(Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value),
            _word)
        _word = Nothing

        QuitAndRelease(Sub() _excel.Quit(), _excel)
        _excel = Nothing

        QuitAndRelease(Sub() _ppt.Quit(), _ppt)
        _ppt = Nothing

        ' The collect and finalizer wait run after every release so that leftover runtime-callable
        ' wrappers are finalized now rather than keeping the Office processes alive.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Shared Sub QuitAndRelease(quit As Action, comObject As Object)
        ' The lambdas reference possibly-Nothing fields, so this check must come before quit() is
        ' invoked.
        If comObject Is Nothing Then Return
        Try
            quit()
        Catch ex As Exception
            AppLogger.Error("Error quitting Office application", ex)
        End Try
        ' Release is attempted even when Quit failed, so the reference is still dropped.
        Try
            Marshal.ReleaseComObject(comObject)
        Catch
            ' objeto já liberado ou nunca adquirido
        End Try
    End Sub

End Class
