' Manages user accounts: it lists them in a grid, shows and edits each account's permission flags
' through fourteen check boxes, changes passwords, and adds or deletes accounts. LoadUserList
' fills the grid from the UserAccounts table. Selecting a row loads that account by name into
' _selectedUser and copies its permissions into the check boxes. Save writes the boxes back to
' that same object, stores it and reloads the grid. _selectedUser is the state shared by all
' handlers: selection and Add User set it, while Save and Change Password read it.
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Public Class ManageUsers
    ''' <summary>
    ''' The account being edited. It stays Nothing until a row is selected or a user is added, and
    ''' the save and password handlers return early while it is Nothing.
    ''' </summary>
    Private _selectedUser As BackgroundMusicSystem.Security.User = Nothing

    Private Sub ManageUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadUserList()
    End Sub

    ''' <summary>
    ''' Rebinds the grid and runs after every change. It selects the first row only when no account
    ''' is being edited yet, so later reloads leave the current account in place.
    ''' </summary>
    Private Sub LoadUserList()
        Using connection As New SqlConnection
            ' If the connection cannot be opened, the grid keeps its previous contents.
            If Not Open_Database_Connection(connection) Then Return

            Using command As New SqlCommand("SELECT ID, Name FROM UserAccounts", connection)
                command.CommandType = CommandType.Text

                Try
                    Dim ds As New DataSet
                    Dim adapter As New SqlDataAdapter(command)
                    adapter.Fill(ds)

                    ' Only ID and Name are bound here; permissions are fetched per account when a
                    ' row is selected.
                    UltraGridUsers.DataSource = ds.Tables(0)

                    If _selectedUser Is Nothing Then
                        If UltraGridUsers.Rows.Count > 0 Then
                            UltraGridUsers.ActiveRow = UltraGridUsers.Rows(0)
                            UltraGridUsers.Selected.Rows.Add(UltraGridUsers.Rows(0))
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Using
        End Using
    End Sub

    Private Sub UltraGridUsers_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGridUsers.AfterSelectChange
        ' Selection changes of cells or columns are ignored; only row selection loads an account.
        If e.Type Is GetType(UltraGridRow) Then
            If UltraGridUsers.Selected.Rows.Count = 0 Then Return

            ' The account is looked up by the Name cell of the active row rather than the ID, so
            ' names act as the lookup key.
            Dim user As BackgroundMusicSystem.Security.User = Security.LoadUser.GetUser(CStr(UltraGridUsers.ActiveRow.Cells("Name").Value))

            _selectedUser = user

            UltraGroupBox1.Text = $"User: {_selectedUser.Name}"
            ' Each check box is paired with one permission. The save handler must keep exactly the
            ' same pairing, or saving would move flags from one permission to another.
            UltraCheckEditor1.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditAudioLibrary)
            UltraCheckEditor2.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditMessageLibrary)
            UltraCheckEditor3.Checked = user.CheckPermission(Security.User.ePermissionType.CanManageOverrides)
            UltraCheckEditor4.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditScheduledEvents)
            UltraCheckEditor5.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditSetLists)
            UltraCheckEditor6.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditSettings)
            UltraCheckEditor7.Checked = user.CheckPermission(Security.User.ePermissionType.CanEditUsers)
            UltraCheckEditor8.Checked = user.CheckPermission(Security.User.ePermissionType.CanManageLicense)
            ' These six are passed as plain numeric values; keep the same value against the same
            ' box in the save handler.
            UltraCheckEditor9.Checked = user.CheckPermission(256)
            UltraCheckEditor10.Checked = user.CheckPermission(512)
            UltraCheckEditor11.Checked = user.CheckPermission(1024)
            UltraCheckEditor12.Checked = user.CheckPermission(2048)
            UltraCheckEditor13.Checked = user.CheckPermission(4096)
            UltraCheckEditor14.Checked = user.CheckPermission(8192)
            ' The permission group becomes usable only once an account's flags have been loaded
            ' into it.
            UltraGroupBox1.Enabled = True
        End If
    End Sub

    Private Sub UltraButtonSaveUser_Click(sender As Object, e As EventArgs) Handles UltraButtonSaveUser.Click
        If _selectedUser Is Nothing Then Return

        ' Every box is written back, so all fourteen permissions are overwritten, not only those
        ' the user changed.
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditAudioLibrary, UltraCheckEditor1.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditMessageLibrary, UltraCheckEditor2.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanManageOverrides, UltraCheckEditor3.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditScheduledEvents, UltraCheckEditor4.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditSetLists, UltraCheckEditor5.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditSettings, UltraCheckEditor6.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanEditUsers, UltraCheckEditor7.Checked)
        _selectedUser.SetPermission(Security.User.ePermissionType.CanManageLicense, UltraCheckEditor8.Checked)
        _selectedUser.SetPermission(256, UltraCheckEditor9.Checked)
        _selectedUser.SetPermission(512, UltraCheckEditor10.Checked)
        _selectedUser.SetPermission(1024, UltraCheckEditor11.Checked)
        _selectedUser.SetPermission(2048, UltraCheckEditor12.Checked)
        _selectedUser.SetPermission(4096, UltraCheckEditor13.Checked)
        _selectedUser.SetPermission(8192, UltraCheckEditor14.Checked)

        ' The reload that follows keeps _selectedUser, because the first-row selection runs only
        ' when it is Nothing.
        Security.SaveUser.Save(_selectedUser)

        LoadUserList()
    End Sub

    Private Sub UltraButtonChangePassword_Click(sender As Object, e As EventArgs) Handles UltraButtonChangePassword.Click
        If _selectedUser Is Nothing Then Return

        Dim dialog As New ChangePassword
        dialog.ShowDialog(Me)
        ' Cancelling the dialog leaves the password untouched.
        If dialog.DialogResult = Windows.Forms.DialogResult.OK Then
            _selectedUser.SetPassword(dialog.Password)
        End If
    End Sub

    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Select Case e.Tool.Key
            Case "Add User"
                Dim dialog As New NewUser
                dialog.ShowDialog(Me)

                If dialog.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim user As New Security.User
                    ' A new account starts with Id 0 and an empty password. A password can be
                    ' given afterwards with the change-password button.
                    user.Id = 0
                    user.Name = dialog.Username
                    user.SetPassword(String.Empty)

                    _selectedUser = user

                    Security.SaveUser.Save(_selectedUser)
                    ' Read back with the Id the database gave it, so that saving its permissions
                    ' next updates this account instead of inserting a second one.
                    _selectedUser = Security.LoadUser.GetUser(user.Name)

                    LoadUserList()
                    ' Selecting its row shows the new user's own permissions, so a save next
                    ' writes those and not the previous user's.
                    For i As Integer = 0 To UltraGridUsers.Rows.Count - 1
                        If CStr(UltraGridUsers.Rows(i).Cells("Name").Value) = user.Name Then
                            UltraGridUsers.ActiveRow = UltraGridUsers.Rows(i)
                            UltraGridUsers.Selected.Rows.Add(UltraGridUsers.Rows(i))
                        End If
                    Next
                End If

            Case "Delete User"
                ' The account to delete comes from the active row, not from _selectedUser, so it
                ' can differ from the account shown in the permission group.
                Dim user As Security.User = Security.LoadUser.GetUser(CStr(UltraGridUsers.ActiveRow.Cells("Name").Value))

                ' The Admin and Default accounts can never be deleted from here. Any other name is
                ' deleted and the grid is reloaded.
                If (user.Name <> "Admin" AndAlso _
                   user.Name <> "Default") Then
                    Security.DeleteUser.Delete(user)
                    LoadUserList()
                Else
                    MessageBox.Show(String.Format("You cannot delete the '{0}' user account", user.Name), "Unable to delete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
        End Select
    End Sub
End Class
