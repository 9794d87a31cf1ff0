Imports System.Data.SqlClient

Namespace DorriTra
''' <summary>
''' The Users table from CacheUsers in a grid, where an admin adds, edits and removes users.
''' </summary>
Public Class FrmUsers
    ''' <summary>
    ''' The table bound to DgvUsers, and the one adapter.Update writes back. It is replaced after
    ''' each save attempt.
    ''' </summary>
    Private users As DataTable

    Private Sub FrmUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        users = CacheUsers()
        DgvUsers.DataSource = users
        ' UserID is the key that the update and delete commands match on, so editing it in the
        ' grid is blocked.
        DgvUsers.Columns("UserID").ReadOnly = True
    End Sub

    Private Sub BtnSaveUsers_Click(sender As Object, e As EventArgs) Handles BtnSaveUsers.Click
        Dim fields As String = "Username=@Username, Password=@Password, UserType=@UserType, [insert]=@insert, [update]=@update, [delete]=@delete"
        Try
            ' Commits a cell still in edit mode to the table; without this, the last edit would
            ' not reach Update.
            DgvUsers.EndEdit()
            Using connection As New SqlConnection(GlobalVariables.ConnectionString),
                  adapter As New SqlDataAdapter()
                adapter.InsertCommand = UserCommand("INSERT INTO Users (Username, Password, UserType, [insert], [update], [delete]) VALUES (@Username, @Password, @UserType, @insert, @update, @delete)", connection)
                adapter.UpdateCommand = UserCommand("UPDATE Users SET " & fields & " WHERE UserID=@UserID", connection)
                adapter.DeleteCommand = New SqlCommand("DELETE FROM Users WHERE UserID=@UserID", connection)
                ' A deleted row only has its Original values, so the delete key must read that
                ' version.
                adapter.DeleteCommand.Parameters.Add("@UserID", SqlDbType.Int, 0, "UserID").SourceVersion = DataRowVersion.Original
                ' Update sends each added, changed or deleted row through the matching command,
                ' opening the closed connection itself. Rows go one by one, so a failure part way
                ' keeps those already sent.
                adapter.Update(users)
            End Using
            MessageBox.Show("Users saved successfully!", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The table is reloaded even after a failure, so edits that were not saved disappear from
        ' the grid.
        users = CacheUsers()
        DgvUsers.DataSource = users
    End Sub

    Private Function UserCommand(query As String, connection As SqlConnection) As SqlCommand
        Dim command As New SqlCommand(query, connection)
        ' Each parameter takes its value from the column of the same name in the row being saved.
        command.Parameters.Add("@Username", SqlDbType.NVarChar, 50, "Username")
        command.Parameters.Add("@Password", SqlDbType.NVarChar, 50, "Password")
        command.Parameters.Add("@UserType", SqlDbType.NVarChar, 50, "UserType")
        command.Parameters.Add("@insert", SqlDbType.Bit, 0, "insert")
        command.Parameters.Add("@update", SqlDbType.Bit, 0, "update")
        command.Parameters.Add("@delete", SqlDbType.Bit, 0, "delete")
        command.Parameters.Add("@UserID", SqlDbType.Int, 0, "UserID")
        Return command
    End Function
End Class
End Namespace
