' A settings dialog edits the main login and an ordered list of additional accounts, each carrying
' an open-in-new-tab flag. The accounts list is the working copy: every edit changes it, and
' RefreshDataGridView rebuilds the grid from it, so a grid row index always equals a list index.
' originalAccounts holds a snapshot taken at load, which Save compares against to find accounts
' whose flag went from off to on and opens tabs for them through MainForm.Instance. Import, reset
' and reordering change only the in-memory list until Save persists it.
Imports System.IO
Imports System.Reflection
Imports System.Text.Json

Public Class SettingsForm
    ''' <summary>
    ''' Working list in display order; indices read from SelectedRows are used directly against it.
    ''' </summary>
    Private accounts As New List(Of AdditionalAccount)
    ''' <summary>
    ''' Separate copy of the list as loaded; btnSave_Click compares against it.
    ''' </summary>
    Private originalAccounts As New List(Of AdditionalAccount)

    Private Sub SettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Item1 is shown as the email and Item2 as the password.
        Dim credentials = SecureCredentialsManager.GetCredentials()

        txtMainEmail.Text = credentials.Item1
        txtMainPassword.Text = credentials.Item2

        ' The columns must exist before LoadAdditionalAccounts adds rows, because rows are filled
        ' by column position.
        SetupDataGridView()
        LoadAdditionalAccounts()

        Dim versao As Version = Assembly.GetExecutingAssembly().GetName().Version
        Label17.Text = "V." & versao.ToString()
    End Sub

    Private Sub SetupDataGridView()
        dgvAccounts.AutoGenerateColumns = False
        ' Without the blank new-row placeholder, Rows.Count equals accounts.Count, which
        ' UpdateButtonStates and the index mapping rely on.
        dgvAccounts.AllowUserToAddRows = False
        dgvAccounts.Columns.Clear()

        ' Column order matters: Rows.Add passes the flag first and the email second, and
        ' dgvAccounts_CellValueChanged treats column 0 as the flag.
        Dim openColumn As New DataGridViewCheckBoxColumn()
        openColumn.HeaderText = "Abrir"
        openColumn.Name = "OpenInNewTab"
        openColumn.Width = 70
        dgvAccounts.Columns.Add(openColumn)

        Dim emailColumn As New DataGridViewTextBoxColumn()
        emailColumn.HeaderText = "Email"
        emailColumn.Name = "Email"
        emailColumn.Width = 200
        dgvAccounts.Columns.Add(emailColumn)

        dgvAccounts.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub

    Private Sub LoadAdditionalAccounts()
        accounts = SecureCredentialsManager.GetAdditionalAccounts()
        ' Builds new AdditionalAccount objects, so later replacements in accounts do not alter
        ' this snapshot.
        originalAccounts = accounts.Select(Function(acc) New AdditionalAccount(acc.Email, acc.OpenInNewTab)).ToList()
        RefreshDataGridView()
    End Sub

    Private Sub RefreshDataGridView()
        ' The grid is emptied and refilled from accounts in list order after every change.
        dgvAccounts.Rows.Clear()
        ' A copy: Rows.Add may raise CellValueChanged (Mono does), whose handler replaces entries.
        For Each account In accounts.ToList()
            dgvAccounts.Rows.Add(account.OpenInNewTab, account.Email)
        Next
        UpdateButtonStates()
    End Sub

    Private Sub btnAddAccount_Click(sender As Object, e As EventArgs) Handles btnAddAccount.Click
        ' The text is trimmed, and a duplicate email is added without any check.
        Dim email = txtAdditionalEmail.Text.Trim()
        If Not String.IsNullOrEmpty(email) Then
            ' A new account starts with the flag on, but Save opens no tab for it, because it has
            ' no match in originalAccounts.
            accounts.Add(New AdditionalAccount(email, True))
            RefreshDataGridView()
            txtAdditionalEmail.Clear()
        Else
            MessageBox.Show("Por favor, introduza um endereço de email.", "Entrada Necessária", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnRemoveAccount_Click(sender As Object, e As EventArgs) Handles btnRemoveAccount.Click
        If dgvAccounts.SelectedRows.Count > 0 Then
            ' The row index doubles as the list index because the grid mirrors the list order.
            Dim index = dgvAccounts.SelectedRows(0).Index
            accounts.RemoveAt(index)
            RefreshDataGridView()
        Else
            MessageBox.Show("Por favor, selecione uma conta para remover.", "Seleção Necessária", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click
        MoveSelectedRow(-1)
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click
        MoveSelectedRow(1)
    End Sub

    Private Sub MoveSelectedRow(direction As Integer)
        If dgvAccounts.SelectedRows.Count > 0 Then
            Dim currentRowIndex = dgvAccounts.SelectedRows(0).Index
            ' For example, with three accounts and row 2 selected, Up gives 1 and the entries
            ' swap; Down gives 3, which is out of range, so nothing happens.
            Dim newIndex = currentRowIndex + direction

            If newIndex >= 0 AndAlso newIndex < accounts.Count Then
                Dim account = accounts(currentRowIndex)
                accounts(currentRowIndex) = accounts(newIndex)
                accounts(newIndex) = account
                RefreshDataGridView()

                ' Selects the moved account again after the rebuild, so repeated clicks keep
                ' moving the same entry.
                dgvAccounts.Rows(newIndex).Selected = True
            End If
        Else
            MessageBox.Show("Por favor, selecione uma conta para mover.", "Seleção Necessária", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub dgvAccounts_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAccounts.CellValueChanged
        ' Skips the header row (index -1) and the email column; only the checkbox value is copied
        ' back into the list.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 Then
            Dim newValue = CBool(dgvAccounts.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
            ' The entry is replaced with a new object that keeps its email, rather than being
            ' changed in place.
            accounts(e.RowIndex) = New AdditionalAccount(accounts(e.RowIndex).Email, newValue)
        End If
    End Sub

    Private Sub dgvAccounts_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAccounts.SelectionChanged
        UpdateButtonStates()
    End Sub

    Private Sub UpdateButtonStates()
        Dim hasSelection = dgvAccounts.SelectedRows.Count > 0
        btnRemoveAccount.Enabled = hasSelection
        ' For example, with three rows: index 0 disables Up, and index 2 disables Down.
        btnMoveUp.Enabled = hasSelection AndAlso dgvAccounts.SelectedRows(0).Index > 0
        btnMoveDown.Enabled = hasSelection AndAlso dgvAccounts.SelectedRows(0).Index < dgvAccounts.Rows.Count - 1
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Nothing has been persisted yet, so closing here drops every list change.
        Me.Close()
    End Sub

    ' Saves credentials, opens new accounts in tabs, and closes form.
    Private Async Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            SecureCredentialsManager.SaveCredentials(txtMainEmail.Text, txtMainPassword.Text)
            ' Computed against the load snapshot before saving. If a@x was off and is now on, it
            ' is opened. If b@x was already on, it is not opened. A newly added c@x is not opened
            ' either, because it has no earlier entry.
            Dim accountsToOpen = accounts.Where(Function(newAcc) newAcc.OpenInNewTab AndAlso originalAccounts.Any(Function(oldAcc) oldAcc.Email = newAcc.Email AndAlso Not oldAcc.OpenInNewTab)).ToList()
            SecureCredentialsManager.SaveAdditionalAccounts(accounts)

            MessageBox.Show("Definições guardadas com sucesso", "Sucesso", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

            If accountsToOpen IsNot Nothing AndAlso accountsToOpen.Count > 0 Then
                For Each account In accountsToOpen
                    ' The tab URL is mainAccountOutlookUrl followed by the email and a slash; each
                    ' tab is awaited, then there is a 2-second pause before the next.
                    Await MainForm.Instance.AddNewTab($"{MainForm.Instance.mainAccountOutlookUrl}{account.Email}/", account.Email, False)
                    Await Task.Delay(2000)
                Next
            End If

            ' The form closes only after every tab has been opened.
            Me.Close()

        Catch ex As Exception
            ' A failure at any step shows an error and leaves the form open; any saves that
            ' finished before the failure are kept.
            MessageBox.Show($"Erro ao guardar definições: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Try
            Dim saveFileDialog As New SaveFileDialog()
            saveFileDialog.Filter = "JSON files (*.json)|*.json|All files (*.*)|*.*"
            saveFileDialog.FilterIndex = 1
            saveFileDialog.RestoreDirectory = True
            saveFileDialog.FileName = "ContasOutlook.json"

            If saveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Projects each account to exactly Email and OpenInNewTab, the property names
                ' AccountData expects when the file is imported.
                Dim exportData = accounts.Select(Function(acc) New With {.Email = acc.Email, .OpenInNewTab = acc.OpenInNewTab}).ToList()
                Dim jsonString = JsonSerializer.Serialize(exportData, New JsonSerializerOptions With {.WriteIndented = True})
                File.WriteAllText(saveFileDialog.FileName, jsonString)
                MessageBox.Show("Contas exportadas com sucesso!", "Exportar Contas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"Erro ao exportar contas: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Try
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "JSON files (*.json)|*.json|All files (*.*)|*.*"
            openFileDialog.FilterIndex = 1
            openFileDialog.RestoreDirectory = True

            If openFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim jsonString = File.ReadAllText(openFileDialog.FileName)
                ' The file is read and parsed before the question below is asked, so a file that
                ' cannot be read or parsed, or holds a JSON null, leaves the list untouched.
                Dim importedAccounts = JsonSerializer.Deserialize(Of List(Of AccountData))(jsonString)
                ' A JSON null would otherwise deserialize to Nothing; the throw sends it to the
                ' Catch, which shows this message.
                If importedAccounts Is Nothing Then Throw New JsonException("O ficheiro não contém uma lista de contas.")

                Dim result = MessageBox.Show("Deseja substituir as contas existentes?" & vbNewLine &
                                               "Sim - Substituir todas as contas" & vbNewLine &
                                               "Não - Adicionar às contas existentes",
                                               "Importar Contas", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                ' Cancel at this point leaves the list unchanged even though the file was read
                ' successfully.
                If result = DialogResult.Cancel Then Return

                If result = DialogResult.Yes Then
                    ' Yes replaces the list, and No appends to it; imported emails are not merged
                    ' with existing ones.
                    accounts.Clear()
                End If

                For Each account In importedAccounts
                    ' Each imported entry keeps the flag stored in the file.
                    accounts.Add(New AdditionalAccount(account.Email, account.OpenInNewTab))
                Next

                RefreshDataGridView()
                MessageBox.Show("Contas importadas com sucesso!", "Importar Contas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"Erro ao importar contas: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Try
            Dim result = MessageBox.Show("Tem a certeza que pretende remover todas as contas adicionais?" & vbCrLf &
                                         "Esta ação não pode ser revertida." & vbCrLf & vbCrLf &
                                         "Recomenda-se exportar as contas antes de as remover.",
                                         "Limpar Contas", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

            If result = DialogResult.Yes Then
                If MessageBox.Show("Deseja exportar as contas antes de as remover?", "Exportar Contas", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' The export runs to completion before the clear, but the clear goes ahead
                    ' even if the user cancels the export dialog or the export fails, because
                    ' btnExport_Click handles its own errors.
                    btnExport.PerformClick()
                End If

                ' Only the in-memory list is emptied; the stored accounts change only when Save is
                ' pressed.
                accounts.Clear()
                RefreshDataGridView()
                MessageBox.Show("Todas as contas adicionais foram removidas.", "Limpar Contas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show($"Erro ao limpar contas: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deserialization target matching the shape written by export; System.Text.Json matches
    ''' property names case-sensitively by default.
    ''' </summary>
    Private Class AccountData
        Public Property Email As String
        Public Property OpenInNewTab As Boolean
    End Class
End Class
