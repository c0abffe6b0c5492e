Imports System.IO
Imports Microsoft.Web.WebView2.WinForms
Imports HtmlAgilityPack
Imports CsvHelper
Imports CsvHelper.Configuration.Attributes
Imports CsvHelper.Configuration
Imports System.Threading
Imports System.Data.OleDb

Partial Public Class frmPesquisaN
    Inherits Form
    Implements IExportUi

    Private Async Function CheckF7Alerts() As Task
        Try
            Await AutoTask(AhkScripts.ScF7, "status_SCf7.txt", txtF7)

            ' Read last F7 entry
            Dim f7lastVal As String = ""
            ' Only the last line is checked. An empty box leaves the value blank and skips the
            ' alert check.
            If txtF7.Lines.Length > 0 Then f7lastVal = txtF7.Lines(txtF7.Lines.Length - 1)

            ' If the alerts file under config next to the executable is missing, no alert is
            ' checked.
            Dim f7alertsPath As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "config", "f7alertas.txt")
            If File.Exists(f7alertsPath) AndAlso Not String.IsNullOrWhiteSpace(f7lastVal) Then
                Dim alerts As String() = File.ReadAllLines(f7alertsPath)
                For Each alertText In alerts
                    ' Case-insensitive substring match against each non-blank line. The first
                    ' match shows one warning and exits, so several matching terms still give a
                    ' single message.
                    If Not String.IsNullOrWhiteSpace(alertText) AndAlso f7lastVal.IndexOf(alertText, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        MessageBox.Show($"Atenção !!!! Informação F7: {f7lastVal}", "Alerta F7", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            AppLogger.Error($"Error in CheckF7Alerts: {ex.Message}")
        End Try
    End Function

    Private Async Sub Btnsync_Click(sender As Object, e As EventArgs) Handles btnsync.Click

        ' The Finally block re-enables these even when a step throws.
        Try
            ' Disable all buttons during execution
            btnExecutefull.Enabled = False
            btnExecute.Enabled = False
            btnExecuteD.Enabled = False

            ' Process type of paper
            If cboTipoPapel.SelectedItem IsNot Nothing Then
                Clipboard.SetText(cboTipoPapel.SelectedItem.ToString())
                Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScTipoPapel, 5000)
                Await Task.Delay(500)
            End If

            ' Process reference
            Await AutoTask(AhkScripts.ScReferencia, "status_referencia.txt", txtnstrHeaderText)

            ' Process NUIPC
            Await AutoTask(AhkScripts.ScNuipc, "status_nuipc.txt", txtResultDetails)
            ' AutoTask has completed here, so the copy holds the fresh NUIPC.
            txtResultDetails1.Text = txtResultDetails.Text

            Await AutoTask(AhkScripts.ScMagistrado, "status_SCMagistrado.txt", txtMagistrado)

            Await AutoTask(AhkScripts.ScUnidadeOrganica(chkUnidadeOrganicaCompleta.Checked), "status_SCUnidadeOrganicaV1.txt", txtUnidadeOrganica)

            Await AutoTask(AhkScripts.ScAreaProcessual, "status_SCAreaProcessual.txt", txtAreaProcessual)
            Await AutoTask(AhkScripts.ScApresentante, "status_SCApresentante.txt", txtApresentante)

            Await AutoTask(AhkScripts.ScObservacoes, "status_SCObservacoes.txt", txtObservacoes)

            Await AutoTask(AhkScripts.ScF7, "status_SCf7.txt", txtF7)

        Catch ex As Exception
            LogError(ex.ToString())
            MessageBox.Show($"Error during sync: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enable all buttons after execution is complete
            btnExecutefull.Enabled = True
            btnExecute.Enabled = True
            btnExecuteD.Enabled = True

        End Try
    End Sub

    ''' <summary>
    ''' Blocks while another AutoHotkey64 process (an upload or a script started elsewhere) is still
    ''' running, so two scripts never drive Secção Central at once.
    ''' </summary>
    Private Sub WaitForExternalScript()
        Do While Process.GetProcessesByName("AutoHotkey64").Length > 0
            Thread.Sleep(100)
        Loop
    End Sub

    Private Async Function AutoTask(script As String,
                                statusFileName As String,
                                targetTextBox As TextBox) As Task
        Try
            ' WAIT FOR EXTERNAL SCRIPT TO FINISH
            Await Task.Run(AddressOf WaitForExternalScript)
            ' Start AHK execution in a background thread to prevent UI freeze
            Await AhkScripts.ExecuteScriptAsync(script, 5000)
            ' Wait a moment for the script to update the status file
            Await Task.Delay(500)

            ' The status file marks that the script finished. Deleting it afterwards makes the
            ' next run of the same script wait for a new one.
            Dim statusFilePath = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "temp", statusFileName)
            ' Wait until the script has written the status file, at most the script's 5000 ms.
            Dim deadline = Date.Now.AddMilliseconds(5000)
            Do While Not File.Exists(statusFilePath)
                If Date.Now > deadline Then Throw New TimeoutException($"{statusFileName} was not written")
                Await Task.Delay(100)
            Loop

            ' The script is finished; remove the status file.
            File.Delete(statusFilePath)
            ' Paste from clipboard into textbox
            Dim clipboardText As String = Await GetClipboardTextAsync()
            ' The textbox is a control, so it is set on the UI thread.
            InvokeOnMainThread(Sub() targetTextBox.Text = clipboardText)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so Btnsync_Click goes on to the next field after
            ' a failed step.
            LogError(ex.ToString())
        End Try

    End Function
End Class
