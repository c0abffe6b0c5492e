Imports System.Web
Imports System.Windows
Imports CsvHelper
Imports iText.Kernel.Pdf
Imports MimeKit
Imports SharpCompress
Imports SharpCompress.Common
Imports iText.IO.Font

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form
    Implements IExportUi

    Private Async Sub btnExecute_Click(sender As Object, e As EventArgs) Handles btnExecute.Click
        nstrnuipc = txtResultDetails.Text
        nstrHeaderText = txtnstrHeaderText.Text
        ' Counted before the option check, so a click with no option marked still increments the
        ' count.
        StatsTracker.Instance.IncrementExecuteCount()
        _selectedOption = ""

        Dim mergedFilePath As String = ""

        ' Update _selectedOption based on radio button selection
        If rdoPrint.Checked Then
            _selectedOption = "Print"
        ElseIf rdoEmail.Checked Then
            _selectedOption = "Email"
        ElseIf rdoEmail1.Checked Then
            _selectedOption = "Email1"
        ElseIf rdoDontPrint.Checked Then
            _selectedOption = "DontPrint"
        ElseIf rdoDigitalizacao.Checked Then
            _selectedOption = "Digitalizacao"
        Else
            ' Returning here, before the Try, leaves the form open and skips ExecuteAfterClose so
            ' the user can still pick an option.
            MsgBox("Por favor, marque uma opção.")
            Return
        End If

        ' Finally runs on success and failure alike, so the buttons come back, the form closes and
        ' ExecuteAfterClose always runs.
        Try
            ' Disable the Execute button
            btnExecute.Enabled = False
            btnExecutefull.Enabled = False
            btnExecuteD.Enabled = False

            ' Update header info before saving emails
            UpdateHeaderInfo()
            ' Use the SaveAndMergeEmailsAsync method to save and merge emails
            mergedFilePath = Await fileProcessor.SaveAndMergeEmailsAsync()

            ' An empty path is the failure signal. LastError is preferred so the message box shows
            ' the real cause rather than the generic text.
            If String.IsNullOrEmpty(mergedFilePath) Then
                Throw New Exception(If(fileProcessor.LastError <> "", fileProcessor.LastError, "Failed to save and merge emails."))
            End If

            ' Perform actions based on _selectedOption
            Select Case _selectedOption
                Case "Print"
                    fileProcessor.PrintPDF(mergedFilePath)
                Case "Email"
                    ' Email prints and then emails, while Email1 only emails. Digitalizacao and
                    ' DontPrint reach no action here, so they only save and merge.
                    fileProcessor.PrintPDF(mergedFilePath)
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "Email1"
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "DontPrint"
                    ' No printing
            End Select
            UpdateRadioButtonColors()
            ' Store the tab name where the execution occurred
            _tabName = MainForm.Instance.TabControl.SelectedTab.Text
            ' This is set only on the success path. After a failure the flag keeps whatever value
            ' it had before.
            _executeFullAfterClose = False
        Catch ex As Exception
            ' Handle exceptions
            MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enable the Execute button
            btnExecute.Enabled = True
            btnExecutefull.Enabled = True
            btnExecuteD.Enabled = True
            ' Close the current form
            Close()
            ExecuteAfterClose()
        End Try
    End Sub

    Private Async Sub btnExecutefull_Click(sender As Object, e As EventArgs) Handles btnExecutefull.Click
        nstrnuipc = txtResultDetails.Text
        nstrHeaderText = txtnstrHeaderText.Text
        StatsTracker.Instance.IncrementExecuteCount()
        _selectedOption = ""

        Dim mergedFilePath As String = ""

        ' Update _selectedOption based on radio button selection
        If rdoPrint.Checked Then
            _selectedOption = "Print"
        ElseIf rdoEmail.Checked Then
            _selectedOption = "Email"
        ElseIf rdoEmail1.Checked Then
            _selectedOption = "Email1"
        ElseIf rdoDontPrint.Checked Then
            _selectedOption = "DontPrint"
        ElseIf rdoDigitalizacao.Checked Then
            _selectedOption = "Digitalizacao"
        Else
            MsgBox("Por favor, marque uma opção.")
            Return
        End If

        Try
            ' Disable the Execute button
            btnExecute.Enabled = False
            btnExecutefull.Enabled = False
            btnExecuteD.Enabled = False

            ' Update header info before saving emails
            UpdateHeaderInfo()
            ' Use the SaveAndMergeEmailsAsync method to save and merge emails
            mergedFilePath = Await fileProcessor.SaveAndMergeEmailsAsync()

            If String.IsNullOrEmpty(mergedFilePath) Then
                Throw New Exception(If(fileProcessor.LastError <> "", fileProcessor.LastError, "Failed to save and merge emails."))
            End If

            ' Perform actions based on _selectedOption
            Select Case _selectedOption
                Case "Print"
                    fileProcessor.PrintPDF(mergedFilePath)
                Case "Email"
                    fileProcessor.PrintPDF(mergedFilePath)
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "Email1"
                    fileProcessor.EmailPDF(mergedFilePath, nstrHeaderText)
                Case "DontPrint"
                    ' No printing
            End Select
            UpdateRadioButtonColors()

            ' Store the tab name where the execution occurred
            _tabName = MainForm.Instance.TabControl.SelectedTab.Text
            ' This flag is the only difference from btnExecute_Click.
            _executeFullAfterClose = True
        Catch ex As Exception
            ' Handle exceptions
            MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enable the Execute button
            btnExecute.Enabled = True
            btnExecutefull.Enabled = True
            btnExecuteD.Enabled = True
            ' Close the current form
            Close()
            ExecuteAfterClose()
        End Try
    End Sub

    Private Async Sub Executefull()
        Try
            ' Waits one second before running the upload script (given 30 s, as its own waits can
            ' take about 22 s). Exceptions are logged, not rethrown, because no caller can await an
            ' Async Sub.
            Await Task.Delay(1000)
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdf, 30000)
        Catch ex As Exception
            LogError($"Error in Executefull: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it reaches the form only through Instance, which builds a new window when the
    ''' last one was closed.
    ''' </summary>
    Private Shared Async Sub Syncscf12()
        Try
            AppLogger.Info("Executing: syncSCnuipc script")
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScSyncNuipc, 5000)
            ' Gives the script two seconds before alerts are checked.
            Await Task.Delay(2000)
            If Instance IsNot Nothing Then
                Await Instance.CheckF7Alerts() ' Check for alerts after sync
            End If
        Catch ex As Exception
            MessageBox.Show($"Error in Syncscf12: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AppLogger.Error($"Error in Syncscf12: {ex.Message}", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Syncscf12, with the F4 sync script.
    ''' </summary>
    Private Shared Async Sub Syncscf4()
        Try
            AppLogger.Info("Executing: syncSCnuipcF4 script")
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScSyncNuipcF4, 5000)
            Await Task.Delay(2000)
            If Instance IsNot Nothing Then
                Await Instance.CheckF7Alerts() ' Check for alerts after sync
            End If
        Catch ex As Exception
            MessageBox.Show($"Error in Syncscf4: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AppLogger.Error($"Error in Syncscf4: {ex.Message}", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Syncscf12, with the referencia sync script.
    ''' </summary>
    Private Shared Async Sub Syncscreferencia()
        Try
            AppLogger.Info("Executing: syncSCreferencia script")
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScSyncReferencia, 5000)
            Await Task.Delay(2000)
            If Instance IsNot Nothing Then
                Await Instance.CheckF7Alerts() ' Check for alerts after sync
            End If
        Catch ex As Exception
            MessageBox.Show($"Error in Syncscreferencia: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AppLogger.Error($"Error in Syncscreferencia: {ex.Message}", Nothing)
        End Try
    End Sub
End Class
