' This partial form class handles the settings side of the search window. It copies header texts
' and folder paths from text boxes into shared fields and writes them to a key=value config file.
' It keeps a grid of paper types whose checked rows feed a combo box, and both the checked set and
' the last choice are saved to disk. It keeps the output-mode radio buttons consistent with
' whether a group email is entered, and it lists, empties and opens files in the output folder.
' InitializeTipoPapelComponents has to run before any grid or combo handler, because it creates
' tipoPapelManager and tipoPapelConfig and builds the grid columns the other methods index into.
Imports System.IO
Imports System.Threading

Partial Public Class frmPesquisaN

    Inherits Form

    Implements IExportUi

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WriteConfigToDisk writes this field and strHeaderErrorReport as they are; no text box feeds
    ''' them there, so whatever value they already hold is saved unchanged.
    ''' </summary>
    Public strHeaderAdmin As String
    Public strHeaderErrorReport As String

    ''' <summary>
    ''' Stays Nothing until InitializeTipoPapelComponents runs; PopulateTipoPapelData reads the list
    ''' of paper types from it.
    ''' </summary>
    Dim tipoPapelManager As TipoPapelManager
    Private tipoPapelConfig As TipoPapelConfig
    ''' <summary>
    ''' This paper type is always added checked, can't be unchecked in the grid, is selected when
    ''' the last-used value is not in the combo, and is what LoadLastUsedValue returns when no saved
    ''' value can be read.
    ''' </summary>
    Private Const DEFAULT_TIPO_PAPEL As String = "E-Mail - Recibos"

    ' Devolve True se a configuração foi gravada com sucesso
    Private Function WriteConfigToDisk() As Boolean
        ' The shared fields are assigned before the file is opened, so they hold the new values
        ' even when the write below fails and the method returns False.
        strHeaderUnidadeComarca = txtStrHeaderUnidadeComarca.Text
        strHeaderUnidadeNucleo = txtStrHeaderUnidadeNucleo.Text
        strHeaderUnidadeseccao = txtStrHeaderUnidadeseccao.Text
        ' The four folder paths go through AjouterAntislashAuChemin before being stored and
        ' written; the other fields are taken from their boxes exactly as typed.
        strHeaderExport = AjouterAntislashAuChemin(txtStrHeaderExport.Text)
        strHeaderLog = AjouterAntislashAuChemin(txtStrHeaderLog.Text)
        strHeaderQpdf = AjouterAntislashAuChemin(txtStrHeaderQpdf.Text)
        strHeaderOutput = AjouterAntislashAuChemin(txtStrHeaderOutput.Text)
        strGroupEmail = txtstrGroupEmail.Text

        Try
            ' StreamWriter can't create a file in a folder that doesn't exist, so the parent
            ' folder of configFilePath is created first when it is missing.
            Dim configDir As String = Path.GetDirectoryName(configFilePath)
            If Not Directory.Exists(configDir) Then Directory.CreateDirectory(configDir)

            ' Passing False means overwrite rather than append, so each save replaces the whole
            ' file with one key=value line per setting.
            Using writer As New StreamWriter(configFilePath, False)
                writer.WriteLine($"strHeaderUnidadeComarca={strHeaderUnidadeComarca}")
                writer.WriteLine($"strHeaderUnidadeNucleo={strHeaderUnidadeNucleo}")
                writer.WriteLine($"strHeaderUnidadeseccao={strHeaderUnidadeseccao}")
                writer.WriteLine($"strHeaderExport={strHeaderExport}")
                writer.WriteLine($"strHeaderLog={strHeaderLog}")
                writer.WriteLine($"strHeaderQpdf={strHeaderQpdf}")
                writer.WriteLine($"strHeaderAdmin={strHeaderAdmin}")
                writer.WriteLine($"strHeaderErrorReport={strHeaderErrorReport}")
                writer.WriteLine($"strHeaderOutput={strHeaderOutput}")
                writer.WriteLine($"strGroupEmail={strGroupEmail}")
                ' Check-box states are written through Boolean.ToString, so these lines hold True
                ' or False.
                writer.WriteLine($"chkEnableHeader={chkEnableHeader.Checked}")
                writer.WriteLine($"chkSkipMergePDF={chkSkipMergePDF.Checked}")
                writer.WriteLine($"chkDisplayUnidadeComarca={chkDisplayUnidadeComarca.Checked}")
                writer.WriteLine($"chkDisplayUnidadeNucleo={chkDisplayUnidadeNucleo.Checked}")
                writer.WriteLine($"chkDisplayUnidadeseccao={chkDisplayUnidadeseccao.Checked}")
                writer.WriteLine($"chkDisplayUserName={chkDisplayUserName.Checked}")
                writer.WriteLine($"chkDisplayDataRegisto={chkDisplayDataRegisto.Checked}")
                writer.WriteLine($"chkDisplayNuipcText={chkDisplayNuipcText.Checked}")
                writer.WriteLine($"chkDisplayReferencia={chkDisplayReferencia.Checked}")
                writer.WriteLine($"chktxtMagistrado={chktxtMagistrado.Checked}")
                writer.WriteLine($"chktxtUnidadeOrganica={chktxtUnidadeOrganica.Checked}")
                writer.WriteLine($"chktxtAreaProcessual={chktxtAreaProcessual.Checked}")
                writer.WriteLine($"chktxtApresentante={chktxtApresentante.Checked}")
                writer.WriteLine($"chktxtObservacoes={chktxtObservacoes.Checked}")
                writer.WriteLine($"chkUnidadeOrganicaCompleta={chkUnidadeOrganicaCompleta.Checked}")

            End Using
            Return True
        Catch ex As UnauthorizedAccessException

            ' A permission failure gets a message naming the file path. Any other exception shows
            ' only its message. Both return False so the caller can tell the save did not happen.
            MsgBox($"Sem permissão para guardar a configuração em:{vbCrLf}{configFilePath}{vbCrLf}{vbCrLf}" &
                   "Execute a aplicação a partir de uma pasta com permissões de escrita.")
            Return False
        Catch ex As Exception
            MsgBox($"erro {ex.Message}")
            Return False
        End Try
    End Function


    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveConfiguration()

    End Sub

    Private Sub Creditos_Click(sender As Object, e As EventArgs) Handles creditos.Click
        Process.Start("https://downloads.example/Downloads/")
    End Sub

    Private Sub BtnPasteFromClipboard_Click(sender As Object, e As EventArgs) Handles btnPasteFromClipboard.Click
        ' The header box is replaced only when the clipboard holds non-empty text; otherwise it
        ' keeps its current content.
        If Clipboard.ContainsText() Then
            Dim clipboardText As String = Clipboard.GetText()
            If Not String.IsNullOrEmpty(clipboardText) Then

                txtnstrHeaderText.Text = clipboardText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strips leading zeros from the part before the slash and writes the result back into the list
    ''' item and the detail box, e.g. "00123/24" becomes "123/24". A fully zero number such as
    ''' "000/24" becomes "0/24" through the empty check. Items without exactly one slash are left
    ''' alone. The detail box ends up with the normalised text even though
    ''' LstResults_SelectedIndexChanged also writes the raw item to it.
    ''' </summary>
    Private Sub LstResults_Click(sender As Object, e As EventArgs) Handles lstResults.Click
        If lstResults.SelectedIndex >= 0 Then
            Dim selectedItem As String = lstResults.Items(lstResults.SelectedIndex).ToString()
            Dim parts As String() = selectedItem.Split("/"c)

            If parts.Length = 2 Then
                Dim numeroProcesso As String = parts(0).TrimStart("0"c)

                If String.IsNullOrEmpty(numeroProcesso) Then numeroProcesso = "0"

                lstResults.Items(lstResults.SelectedIndex) = numeroProcesso & "/" & parts(1)
                txtResultDetails.Text = numeroProcesso & "/" & parts(1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the header paste: only non-empty clipboard text replaces the detail box.
    ''' </summary>
    Private Sub BtnPasteFromClipboard1_Click(sender As Object, e As EventArgs) Handles btnPasteFromClipboard1.Click
        If Clipboard.ContainsText() Then
            Dim clipboardText As String = Clipboard.GetText()
            If Not String.IsNullOrEmpty(clipboardText) Then
                txtResultDetails.Text = clipboardText
            End If
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        Close()
    End Sub

    ''' <summary>
    ''' A change to the group email refreshes the header info and re-evaluates which output options
    ''' are allowed.
    ''' </summary>
    Private Sub txtstrGroupEmail_TextChanged(sender As Object, e As EventArgs) Handles txtstrGroupEmail.TextChanged
        UpdateHeaderInfo()
        UpdateRadioButtonsState()
    End Sub

    Private Sub UpdateRadioButtonsState()
        ' Whitespace-only text counts as no group email, so both email options are disabled.
        Dim hasGroupEmail As Boolean = Not String.IsNullOrWhiteSpace(txtstrGroupEmail.Text)

        ' Enable/disable radio buttons based on group email presence
        rdoEmail.Enabled = hasGroupEmail
        rdoEmail1.Enabled = hasGroupEmail

        ' If no group email, ensure "Don't Print" is selected if email option is checked
        If Not hasGroupEmail AndAlso (rdoEmail.Checked OrElse rdoEmail1.Checked) Then
            ' Setting this raises CheckedChanged and re-enters this method. Setting Checked to a
            ' value it already has raises no event, so the re-entry stops after one extra pass.
            rdoDontPrint.Checked = True
        End If

        ' Update background colors
        UpdateRadioButtonColors()
    End Sub

    Private Sub UpdateRadioButtonColors()
        ' Green when checked
        rdoPrint.BackColor = If(rdoPrint.Enabled,
                           If(rdoPrint.Checked, Color.LightGreen, SystemColors.Control),
                           SystemColors.Control)
        rdoEmail.BackColor = If(rdoEmail.Enabled,
                           If(rdoEmail.Checked, Color.LightGreen, SystemColors.Control),
                           SystemColors.Control)

        rdoEmail1.BackColor = If(rdoEmail1.Enabled,
                           If(rdoEmail1.Checked, Color.LightGreen, SystemColors.Control),
                           SystemColors.Control)

        ' Don't Print and Digitalizacao get no Enabled test, so their colour follows Checked
        ' alone.
        rdoDontPrint.BackColor = If(rdoDontPrint.Checked, Color.LightGreen, SystemColors.Control)
        rdoDigitalizacao.BackColor = If(rdoDigitalizacao.Checked, Color.LightGreen, SystemColors.Control)

    End Sub

    ' Handle radio button CheckedChanged events
    Private Sub rdoPrint_CheckedChanged(sender As Object, e As EventArgs) Handles rdoPrint.CheckedChanged
        ' Every radio handler routes through UpdateRadioButtonsState, which ends by recolouring,
        ' so the colours follow any selection change.
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoEmail_CheckedChanged(sender As Object, e As EventArgs) Handles rdoEmail.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoEmail1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoEmail1.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoDontPrint_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDontPrint.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub rdoDigitalizacao_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDigitalizacao.CheckedChanged
        UpdateRadioButtonsState()
    End Sub

    Private Sub InitializeTipoPapelComponents()
        Try

            tipoPapelManager = New TipoPapelManager()
            tipoPapelConfig = New TipoPapelConfig()

            ' Configure DataGridView
            With dgvTipoPapel
                ' Columns are built by hand in a fixed order. Index 0 is the check box and index 1
                ' is the read-only paper-type text, and every other grid method reads cells by
                ' these indexes.
                .AutoGenerateColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .MultiSelect = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .Columns.Clear()

                ' Checkbox column
                Dim chkColumn As New DataGridViewCheckBoxColumn()
                chkColumn.Name = "Selected"
                chkColumn.HeaderText = ""
                chkColumn.Width = 50
                chkColumn.ReadOnly = False
                .Columns.Add(chkColumn)

                ' Text column
                Dim textColumn As New DataGridViewTextBoxColumn()
                textColumn.Name = "TipoPapel"
                textColumn.HeaderText = "Tipo Papel"
                textColumn.ReadOnly = True
                textColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .Columns.Add(textColumn)

                ' EditOnEnter puts a cell into edit mode as soon as it is entered, so a check box
                ' reacts to the first click.
                .EditMode = DataGridViewEditMode.EditOnEnter
            End With

            ' Attach handlers, removing existing ones first where needed
            RemoveHandler dgvTipoPapel.CellContentClick, AddressOf dgvTipoPapel_CellContentClick
            AddHandler dgvTipoPapel.CellContentClick, AddressOf dgvTipoPapel_CellContentClick
            AddHandler dgvTipoPapel.CurrentCellDirtyStateChanged, AddressOf dgvTipoPapel_CurrentCellDirtyStateChanged
            RemoveHandler cboTipoPapel.SelectedIndexChanged, AddressOf cboTipoPapel_SelectedIndexChanged
            ' The combo handler is attached before the data load, so the selection made by
            ' UpdateComboBox through LoadCheckedState already sets valueToPass and saves the
            ' last-used value.
            AddHandler cboTipoPapel.SelectedIndexChanged, AddressOf cboTipoPapel_SelectedIndexChanged

            ' Populate listbox
            lstDigiConfig.Items.Clear()
            For Each item As String In DEFAULT_ITEMS
                lstDigiConfig.Items.Add(item)
            Next

            ' Load data and state
            PopulateTipoPapelData()
            LoadCheckedState()

            ' isInitialized is set only when every step above completed; any exception skips it
            ' and shows the error instead.
            isInitialized = True
            AppLogger.Info("TipoPapel components initialized successfully")
        Catch ex As Exception
            MessageBox.Show($"Error initializing components: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError(ex.ToString())
        End Try
    End Sub

    Private Sub LoadCheckedState()
        Try
            ' Saved items only ever set rows to True and never clear them, so unlisted rows keep
            ' the value given at population (False except the default). Matching is an exact,
            ' case-sensitive string comparison.
            Dim checkedTipos As List(Of String) = tipoPapelConfig.LoadCheckedItems()
            AppLogger.Info($"Loading {checkedTipos.Count} checked items")

            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                ' A row whose text cell is Nothing throws here; the Catch then ends the loop, and
                ' the remaining rows and the combo refresh are skipped.
                Dim tipoText As String = row.Cells(1).Value.ToString()
                If checkedTipos.Contains(tipoText) Or tipoText = DEFAULT_TIPO_PAPEL Then
                    row.Cells(0).Value = True
                    AppLogger.Info($"Restored checked state for: {tipoText}")
                End If
            Next

            UpdateComboBox()

        Catch ex As Exception
            AppLogger.Error($"Error loading state: {ex.Message}", Nothing)
            LogError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Collects the text of every checked row, the default included, in grid order. CBool of an
    ''' empty cell value gives False, so such rows are left out.
    ''' </summary>
    Private Sub SaveCheckedState()
        Try
            Dim checkedTipos As New List(Of String)

            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                If CBool(row.Cells(0).Value) Then
                    checkedTipos.Add(row.Cells(1).Value.ToString())
                    AppLogger.Info($"Saving checked item: {row.Cells(1).Value}")
                End If
            Next

            tipoPapelConfig.SaveCheckedItems(checkedTipos)
            AppLogger.Info($"Saved {checkedTipos.Count} checked items")

        Catch ex As Exception
            AppLogger.Error($"Error saving state: {ex.Message}", Nothing)
            LogError(ex.ToString())
        End Try
    End Sub

    Private Sub PopulateTipoPapelData()
        Try
            ' Clearing first lets this run again without duplicating rows.
            dgvTipoPapel.Rows.Clear()
            AppLogger.Info("Populating DataGridView")

            For Each item As String In tipoPapelManager.GetTipoPapelList()
                Dim isDefault As Boolean = (item = DEFAULT_TIPO_PAPEL)
                ' The values are given positionally, check state then text, matching the column
                ' order built in InitializeTipoPapelComponents.
                dgvTipoPapel.Rows.Add(isDefault, item)
            Next

            AppLogger.Info($"Added {dgvTipoPapel.Rows.Count} rows to DataGridView")
        Catch ex As Exception
            AppLogger.Error($"Error populating data: {ex.Message}", Nothing)
            LogError(ex.ToString())
        End Try
    End Sub

    Private Sub dgvTipoPapel_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        If TypeOf dgvTipoPapel.CurrentCell Is DataGridViewCheckBoxCell Then
            ' A check-box cell is committed as soon as it turns dirty, so its new value is in the
            ' grid right away instead of only when the cell is left.
            dgvTipoPapel.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvTipoPapel_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        Try
            If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
                AppLogger.Info("Checkbox clicked")
                Dim dgv As DataGridView = CType(sender, DataGridView)
                Dim row As DataGridViewRow = dgv.Rows(e.RowIndex)

                ' The default row is forced back to checked, and the method returns before the
                ' combo refresh and save, so it can never leave the checked set.
                If row.Cells(1).Value.ToString() = DEFAULT_TIPO_PAPEL Then
                    row.Cells(0).Value = True
                    Return
                End If

                ' Inverts the stored check value, then rebuilds the combo from the new checked set
                ' and persists that set.
                row.Cells(0).Value = Not CBool(row.Cells(0).Value)
                AppLogger.Info($"Checkbox value changed to: {row.Cells(0).Value}")

                UpdateComboBox()
                SaveCheckedState()

                dgv.InvalidateRow(e.RowIndex)
            End If
        Catch ex As Exception
            AppLogger.Error($"Error in cell click: {ex.Message}", Nothing)
            LogError(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateComboBox()
        Try
            ' Clearing the items drops the selection; the SelectedIndexChanged handler ignores a
            ' Nothing selection, so the saved last-used value is not overwritten at this point.
            cboTipoPapel.Items.Clear()
            Dim itemCount As Integer = 0

            ' Read once before rebuilding. Selecting an item below fires
            ' cboTipoPapel_SelectedIndexChanged, which rewrites the same file with whatever ends
            ' up selected.
            Dim lastUsedTipoPapel As String = LoadLastUsedValue()


            ' Add checked items from DataGridView
            For Each row As DataGridViewRow In dgvTipoPapel.Rows
                If CBool(row.Cells(0).Value) Then
                    cboTipoPapel.Items.Add(row.Cells(1).Value.ToString())
                    itemCount += 1
                End If
            Next


            AppLogger.Info($"Updated ComboBox with {itemCount} items")

            ' With no checked rows the combo stays empty and unselected, and valueToPass keeps its
            ' previous value.
            If cboTipoPapel.Items.Count > 0 Then
                ' Try to select the previously saved value
                If cboTipoPapel.Items.Contains(lastUsedTipoPapel) Then
                    cboTipoPapel.SelectedItem = lastUsedTipoPapel
                    ' Fallback: select DEFAULT_TIPO_PAPEL
                ElseIf cboTipoPapel.Items.Contains(DEFAULT_TIPO_PAPEL) Then
                    cboTipoPapel.SelectedItem = DEFAULT_TIPO_PAPEL
                    ' Final fallback: select the first item
                Else
                    cboTipoPapel.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            AppLogger.Error($"Error updating ComboBox: {ex.Message}", Nothing)
            LogError(ex.ToString())
        End Try
    End Sub


    Private Sub cboTipoPapel_SelectedIndexChanged(sender As Object, e As EventArgs)
        If cboTipoPapel.SelectedItem IsNot Nothing Then
            ' valueToPass follows the combo selection and is written to disk on every change, so
            ' the next UpdateComboBox restores it.
            valueToPass = cboTipoPapel.SelectedItem.ToString()
            SaveLastUsedValue(valueToPass)
        End If
    End Sub

    Private Function LoadLastUsedValue() As String
        Try
            If File.Exists(lastUsedConfigPath) Then
                ' The whole file content is the value, trimmed of surrounding whitespace. A
                ' missing file or a read error falls through to the default.
                Return File.ReadAllText(lastUsedConfigPath).Trim()
            End If
        Catch ex As Exception
            LogError($"Error loading last used value: {ex.Message}")
        End Try
        Return DEFAULT_TIPO_PAPEL ' Return default if no saved value
    End Function

    Private Sub SaveLastUsedValue(value As String)
        Try
            Dim configDir As String = Path.GetDirectoryName(lastUsedConfigPath)
            ' The parent folder is created if needed, and WriteAllText then overwrites the file so
            ' it holds only the latest value.
            If Not Directory.Exists(configDir) Then Directory.CreateDirectory(configDir)
            File.WriteAllText(lastUsedConfigPath, value)
        Catch ex As Exception
            LogError($"Error saving last used value: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if it is attached with AddHandler.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Process.Start("https://qpdf.readthedocs.io/en/stable/license.html")
    End Sub

    Private Sub LstResultsRef_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstResultsRef.SelectedIndexChanged
        ' Update txtResultDetailsRef with selected item text
        If lstResultsRef.SelectedItem IsNot Nothing Then
            Me.txtResultDetailsRef.Text = lstResultsRef.SelectedItem.ToString()
        End If
    End Sub

    Private Sub LstResults_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstResults.SelectedIndexChanged
        If lstResults.SelectedItem IsNot Nothing Then
            Me.txtResultDetails.Text = lstResults.SelectedItem.ToString()
        End If

    End Sub


    ''' <summary>
    ''' Invoke runs the action synchronously on the UI thread when called from another thread, or
    ''' directly when already on it. Any exception from the action is logged, not passed back to the
    ''' caller.
    ''' </summary>
    Private Sub InvokeOnMainThread(action As System.Action)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(action)
            Else
                action.Invoke()
            End If
        Catch ex As Exception
            LogError(ex.ToString())
        End Try
    End Sub


    Private Sub ExecuteAfterClose()


        ' WriteAllText creates or overwrites SelectedOption.txt in the configuration folder,
        ' storing the current _selectedOption before the follow-up work starts.
        Dim directoryPath As String = InstallationManager.ConfigPath
        Dim filePath As String = Path.Combine(directoryPath, "SelectedOption.txt")

        ' Ensure the directory exists
        If Not Directory.Exists(directoryPath) Then
            Directory.CreateDirectory(directoryPath)
        End If
        ' Write the selected option to the file before closing
        File.WriteAllText(filePath, _selectedOption)

        ' Start a new thread to perform the task
        Dim newThread As New Thread(Sub()
                                        'On a new thread, so as not to block the main UI thread.
                                        MainForm.Instance.SendControlShift9ToTabAfterDelay(_tabName, 250)
                                        ' The one-second sleep and the delayed key send happen on
                                        ' a separate thread so the UI thread keeps pumping
                                        ' messages. Executefull therefore runs on that thread, not
                                        ' on the UI thread.
                                        Thread.Sleep(1000)
                                        If _executeFullAfterClose Then
                                            ' Call the method to execute additional option if required.
                                            Executefull()
                                        End If
                                    End Sub)
        ' A new Thread is a foreground thread by default, so it keeps the process alive until the
        ' delayed work finishes.
        newThread.Start()
    End Sub

    Private Sub BtnCopyResultDetailsf4_Click_1(sender As Object, e As EventArgs) Handles btnCopyResultDetailsf4.Click


        ' An empty detail box skips both the clipboard copy and the sync call. The same pattern
        ' holds for the other copy buttons below, which differ only in the source box and the sync
        ' routine.
        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then

            Clipboard.SetText(txtResultDetails.Text)
            Syncscf4()

        End If

    End Sub

    Private Sub BtnCopyResultDetails_Click_1(sender As Object, e As EventArgs) Handles btnCopyResultDetails.Click

        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then

            Clipboard.SetText(txtResultDetails.Text)
            Syncscf12()

        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If Not String.IsNullOrEmpty(txtResultDetailsRef.Text) Then

            Clipboard.SetText(txtResultDetailsRef.Text)
            Syncscreferencia()
        End If
    End Sub

    ''' <summary>
    ''' Copies to the clipboard only, with no sync call.
    ''' </summary>
    Private Sub BtnCopyResultDetails1_Click(sender As Object, e As EventArgs) Handles btnCopyResultDetails1.Click
        If Not String.IsNullOrEmpty(txtResultDetails.Text) Then

            Clipboard.SetText(txtResultDetails.Text)

        End If

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        If Not String.IsNullOrEmpty(txtResultDetailsRef.Text) Then

            Clipboard.SetText(txtResultDetailsRef.Text)

        End If
    End Sub

    Private Sub LogError(ByVal errorMessage As String)
        ' Prefixes the form name so entries from this form can be told apart in the shared log.
        AppLogger.Error($"frmPesquisaN: {errorMessage}", Nothing)
    End Sub

    ''' <summary>
    ''' Uses the raw text box path, not the normalised strHeaderOutput. Only files directly in the
    ''' folder are deleted; subfolders are untouched. A failure stops at the file that failed, so
    ''' files before it are already gone.
    ''' </summary>
    Private Sub DeleteFolderContentsMain()
        Try
            ' Get the directory path from the form field
            Dim directoryPath As String = txtStrHeaderOutput.Text

            ' Show a confirmation dialog
            Dim result As DialogResult = MessageBox.Show("Tem certeza de que deseja excluir todos os arquivos da pasta HabilusMail? " & directoryPath & " ?", "Confirmação de exclusão", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

            ' Check the user's response
            If result = DialogResult.Yes Then
                ' Delete all files in the directory
                For Each filePath In Directory.GetFiles(directoryPath)
                    File.Delete(filePath)
                Next
            Else
                ' User chose not to delete the files; the window stays open.
            End If
        Catch ex As Exception
            LogError(ex.ToString)
            MessageBox.Show($"Erro ao eliminar os ficheiros da pasta HabilusMail: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The tree is rebuilt whatever the user answers in the confirmation, so it shows what is left
    ''' in the folder: nothing after a full delete, the unchanged list after No.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click


        ' Delete the files in the output folder
        DeleteFolderContentsMain()

        ' Clear the TreeView before populating it with new data
        FolderTreeView.Nodes.Clear()

        ' Get the root folder path
        Dim rootDirectoryPath As String = txtStrHeaderOutput.Text

        ' Add the root folder as a node in the TreeView
        Dim rootNode As New TreeNode(rootDirectoryPath)
        ' The root node's text is the full folder path, and each file appears below it by name
        ' only.
        FolderTreeView.Nodes.Add(rootNode)

        ' Populate the TreeView with the directory tree
        PopulateTreeViewWithFiles(rootDirectoryPath, rootNode)

        ' Expand all nodes
        FolderTreeView.ExpandAll()
    End Sub

    ''' <summary>
    ''' Lists only the files directly in the folder, by name, with no subfolders. Access denial adds
    ''' an "Access Denied" child. Any other error, such as a missing folder, is logged and leaves
    ''' the node without children.
    ''' </summary>
    Private Sub PopulateTreeViewWithFiles(dir As String, parentNode As TreeNode)
        ' Populate the TreeView with files from the directory
        Try
            ' Enumerate the files in the current directory
            Dim files As String() = Directory.GetFiles(dir)
            If files.Length > 0 Then
                Dim fileEntry As FileInfo
                For Each filePath In files
                    fileEntry = New FileInfo(filePath)
                    ' Add the file as a child node to the parent node
                    parentNode.Nodes.Add(fileEntry.Name)
                Next
            End If

            ' Expand all nodes
            FolderTreeView.ExpandAll()
        Catch ex As UnauthorizedAccessException
            ' If access is denied to a folder, just add a placeholder to the tree
            parentNode.Nodes.Add("Access Denied")
        Catch ex As Exception
            ' An empty or missing folder leaves the root without files.
            LogError(ex.ToString())
        End Try

    End Sub
    ''' <summary>
    ''' Combines the output folder with the node text. The root node (a folder path) and the
    ''' placeholder node match no file, so double-clicking them does nothing. A file is copied to
    ''' the temp folder, overwriting any earlier copy, and the copy is opened, so the file in the
    ''' output folder is never opened directly.
    ''' </summary>
    Private Sub FolderTreeView_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles FolderTreeView.NodeMouseDoubleClick
        ' Ensure we have the full file path by combining the output folder with the node's text
        Dim filePath As String = Path.Combine(txtStrHeaderOutput.Text, e.Node.Text)

        ' Check if the selected item is a file
        If File.Exists(filePath) Then
            ' Create a new temporary file path (e.g., in the system's temp folder)
            Dim tempFilePath As String = Path.Combine(Path.GetTempPath(), e.Node.Text)

            ' Copy the file to the temporary location
            File.Copy(filePath, tempFilePath, True)

            ' Open the copied file
            Process.Start(tempFilePath)
        End If
    End Sub

End Class
