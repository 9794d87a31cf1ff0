Imports System.Data.SqlClient
Imports System.IO
Imports System.ServiceProcess

Namespace DorriTra
''' <summary>
''' Runs the login screen: on load it chooses a database account, reads that account's connection
''' string from DBSettings.txt beside the executable into GlobalVariables.ConnectionString, then
''' runs schema upgrades and a once-a-day backup, all of which use that string and so must come
''' after it. LoginButton_Click checks credentials through PubFunctions.AuthenticateUser, applying
''' rules chosen by the username captured at load. On success ShowMainForm opens FrmIMDataMGR and
''' closes this form. Other helpers start a SQL Server service, create the Users or CompSettings
''' table when missing, and copy Settings rows into a newly created CompSettings table.
''' </summary>
Public Class FrmStartup2
    ''' <summary>
    ''' Set at load from the username box before the user types. It then picks the Select Case
    ''' branch in LoginButton_Click.
    ''' </summary>
    Public InitialUsername As String

    Private Sub FrmStartup2_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Taken before any typing, so it holds whatever text the box starts with. A start value of
        ' "Demo" keeps the demo rules in force for the rest of the session.
        InitialUsername = UsernameTextBox.Text.Trim()

        Try

            ' Opens at the same screen position as FrmStartup, using that form's default instance.
            Me.Location = New Point(FrmStartup.Location.X, FrmStartup.Location.Y)

            ' Account1 is the default, so when SelectedAccount is neither "Account1" nor
            ' "Account2" the MKDB1 line is read. Both boxes are hidden, so this screen can't
            ' switch accounts. After the If below, exactly one box is checked, so only one of the
            ' two reads further down runs.
            ChkBoxAccount1.Checked = True
            ChkBoxAccount1.Visible = False
            ChkBoxAccount2.Visible = False

            ' Mark the checkbox for the account selected in the application settings
            If My.Settings.SelectedAccount = "Account1" Then
                ChkBoxAccount1.Checked = True
                ChkBoxAccount2.Checked = False
            ElseIf My.Settings.SelectedAccount = "Account2" Then
                ChkBoxAccount2.Checked = True
                ChkBoxAccount1.Checked = False
            End If

            ' Each line of the file is expected as Key=value, and only the first line that starts
            ' with the account's key counts. When the file is missing the user sees an error and
            ' the form closes without setting a connection string.
            Dim filePath As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
            Dim connectionString As String = ""
            ' Read the connection string from the file
            If File.Exists(filePath) Then
                ' Takes everything after the key prefix, so "MKDB1ConnectionString=abc" yields
                ' "abc". The match is case-sensitive, and a line with leading spaces won't match.
                ' When no line matches, an empty string is stored.
                If ChkBoxAccount1.Checked = True Then
                    Using reader As New StreamReader(filePath)
                        While Not reader.EndOfStream
                            Dim line As String = reader.ReadLine()
                            If line.StartsWith("MKDB1ConnectionString=") Then
                                connectionString = line.Substring("MKDB1ConnectionString=".Length)
                                Exit While
                            End If
                        End While
                    End Using
                    GlobalVariables.ConnectionString = connectionString
                End If

                ' Same scan as above, but for the MKDB2 key.
                If ChkBoxAccount2.Checked = True Then
                    Using reader As New StreamReader(filePath)
                        While Not reader.EndOfStream
                            Dim line As String = reader.ReadLine()
                            If line.StartsWith("MKDB2ConnectionString=") Then
                                connectionString = line.Substring("MKDB2ConnectionString=".Length)
                                Exit While
                            End If
                        End While
                    End Using
                    GlobalVariables.ConnectionString = connectionString
                End If

                ' Add new fields to L_Details table
                PubFunctions.AddFields2LDetails()
                ' These upgrades open connections through GlobalVariables.ConnectionString, so
                ' they rely on the string assigned just above.
                PubFunctions.AddFields2DBSettings()
                ' Creates and fills CompSettings only when the table is absent, so later loads add
                ' no duplicate rows.
                CreateCompSettingsTable()

                ' Perform the auto backup of the database

                If PubFunctions.AutoBackupEnabled() Then
                    ' Limits backups to one per calendar day. If the last backup was yesterday,
                    ' this runs a backup and records today's date; a second launch the same day
                    ' skips it.
                    Dim lastBackupDate As Date = PubFunctions.GetLastBackupDate()
                    If lastBackupDate <> Today Then
                        PubFunctions.BackupDatabase()
                        PubFunctions.SaveLastBackupDate()
                    End If
                End If

                ' A flag of 1 leaves the form waiting for a manual login. Any other value hides
                ' the main form's change-user button and submits the login at once with whatever
                ' the text boxes already hold.
                If My.Settings.UserLoginFlag = 1 Then
                Else
                    ' Perform login button click after setting UserLoginFlag
                    FrmIMDataMGR.BtnChangeUser.Visible = False
                    LoginButton.PerformClick()
                End If
            Else
                MessageBox.Show("Could not connect to Database, Please provide the correct DBSettings file and continue.", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
            End If
            ' Lets the form's KeyPress handler see Enter even when a text box has focus.
            Me.KeyPreview = True
        Catch ex As Exception
            ' Errors are only logged, and the form stays open with no message to the user.
            PubFunctions.LogError(ex)
        End Try
    End Sub

    Private Sub LoginButton_Click(sender As Object, e As EventArgs) Handles LoginButton.Click

        ' Assign InitialUsername only if it's not "Demo"
        If InitialUsername <> "Demo" Then
            ' Once InitialUsername is exactly "Demo" (case-sensitive), typed text never replaces
            ' it. Otherwise the branch below follows the username currently typed.
            InitialUsername = UsernameTextBox.Text.Trim()
        End If

        Dim username As String = UsernameTextBox.Text.Trim()
        Dim password As String = PasswordTextBox.Text
        Dim Utype As String

        ' The user type passed to AuthenticateUser is the caption text of the chosen radio button.
        If AdminRadioButton.Checked Then
            Utype = AdminRadioButton.Text
        Else
            Utype = UserRadioButton.Text
        End If

        ' Stores the checkbox caption. Load compares the setting with "Account1" and "Account2",
        ' so the captions must be those strings for the choice to be restored.
        If ChkBoxAccount1.Checked = True Then
            My.Settings.SelectedAccount = ChkBoxAccount1.Text
            My.Settings.Save()
        ElseIf ChkBoxAccount2.Checked = True Then
            My.Settings.SelectedAccount = ChkBoxAccount2.Text
            My.Settings.Save()
        End If


        ' Switch statement based on InitialUsername
        Select Case InitialUsername.ToLower()

            ' Demo rules: the special name "melmetia" may log in and is recorded in
            ' SessionData.UserName. "demo" may log in but no session name is set. Any other name
            ' resets both boxes to Demo/Demo and is refused.
            Case "demo"
                ' Check the user credentials
                If username.ToLower = "melmetia" AndAlso PubFunctions.AuthenticateUser(username, password, Utype) Then
                    SessionData.UserName = UsernameTextBox.Text.Trim()
                    ShowMainForm()
                Else
                    If username.ToLower = "demo" Then
                        If PubFunctions.AuthenticateUser(username, password, Utype) Then
                            ShowMainForm()
                        Else
                            MessageBox.Show("Please provide correct credentials for Demo user.", "Authentication Error")
                        End If
                    Else
                        UsernameTextBox.Text = "Demo"
                        PasswordTextBox.Text = "Demo"
                        MessageBox.Show("You are not allowed to change Login Credentials in the Demo version.", "Authentication Error")
                    End If
                End If
            ' When started under this name, only this same name, after authentication, reaches the
            ' main form.
            Case "melmetia"
                ' Handle case where InitialUsername is "melmetia"
                If username.ToLower = "melmetia" AndAlso PubFunctions.AuthenticateUser(username, password, Utype) Then
                    SessionData.UserName = UsernameTextBox.Text.Trim()
                    ' If the credentials are correct, show the main form
                    ShowMainForm()
                Else
                    ' If the credentials are incorrect, display an error message
                    MessageBox.Show("You can only log in as 'MelmeTia'.", "Authentication Error")
                End If

            Case "MelmeTia"

                If username.ToLower = "melmetia" AndAlso PubFunctions.AuthenticateUser(username, password, Utype) Then
                    SessionData.UserName = UsernameTextBox.Text.Trim()
                    ShowMainForm()
                Else
                    MessageBox.Show("You can only log in as 'MelmeTia'.", "Authentication Error")
                End If

            Case "Admin"

                If username.ToLower = "admin" AndAlso PubFunctions.AuthenticateUser(username, password, Utype) Then
                    SessionData.UserName = UsernameTextBox.Text.Trim()
                    ShowMainForm()
                Else
                    MessageBox.Show("Please check the credentials once again!", "Authentication Error")
                End If

            ' Username "admin" logs in and is recorded in SessionData. Any other credentials that
            ' authenticate also open the main form, but without setting a session name.
            Case "admin"

                If username.ToLower = "admin" AndAlso PubFunctions.AuthenticateUser(username, password, Utype) Then
                    SessionData.UserName = UsernameTextBox.Text.Trim()
                    ShowMainForm()
                Else

                    ' Check the user credentials
                    If PubFunctions.AuthenticateUser(username, password, Utype) Then
                        ShowMainForm()
                    Else
                        MessageBox.Show("Please provide correct credentials for Demo user.", "Authentication Error")
                    End If
                End If

            ' Every other starting username: any credentials that authenticate are accepted, and
            ' SessionData.UserName is not assigned on this path.
            Case Else
                If PubFunctions.AuthenticateUser(username, password, Utype) Then
                    ShowMainForm()
                Else
                    MessageBox.Show("Please provide correct credentials and try again!!.", "Authentication Error")
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Shows the main form first, then clicks its month radio button to load that view, and only
    ''' then closes this login form.
    ''' </summary>
    Private Sub ShowMainForm()
        FrmIMDataMGR.Show()
        FrmIMDataMGR.RBtMonth.PerformClick()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks a named SQL Server instance service. If it is Running, nothing is done; if Stopped,
    ''' it is started and its state is reported; any other state (pending, paused) is only reported.
    ''' A service that isn't installed throws InvalidOperationException when Status is read, and the
    ''' Catch logs and shows it.
    ''' </summary>
    Private Sub CheckSQLInstance()
        ' Check the status of SQL Server instance "TaxPro"
        Dim serviceName As String = "MSSQL$TAXPRO"
        Dim taxProService As New ServiceController(serviceName)

        Try
            If taxProService.Status = ServiceControllerStatus.Running Then
                ' Service is already running, no action needed
            ElseIf taxProService.Status = ServiceControllerStatus.Stopped Then
                ' Start the service
                taxProService.Start()
                ' If Running isn't reached within 30 seconds, WaitForStatus throws a timeout
                ' exception, which goes to the Catch below rather than the Else branch.
                taxProService.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
                If taxProService.Status = ServiceControllerStatus.Running Then
                    MsgBox("SQL Server service started successfully.")
                Else
                    MsgBox("Failed to start the SQL Server service.")
                End If
            Else
                MsgBox("SQL Server service is in a different state: " & taxProService.Status.ToString())
            End If
        Catch ex As Exception
            PubFunctions.LogError(ex)
            MsgBox("Error checking or starting SQL Server service: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates Users only when INFORMATION_SCHEMA reports no table of that name in any schema. The
    ''' insert, update and delete columns are bracketed because they are SQL keywords.
    ''' </summary>
    Private Sub CreateUsersTable()
        Try
            Using con As New SqlConnection(GlobalVariables.ConnectionString)
                con.Open()

                Dim checkTableQuery As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'Users'"
                Using checkCmd As New SqlCommand(checkTableQuery, con)
                    Dim tableCount As Integer = CInt(checkCmd.ExecuteScalar())

                    If tableCount = 0 Then
                        Dim createTableQuery As String = "CREATE TABLE Users (UserID INT IDENTITY(1,1) PRIMARY KEY, Username VARCHAR(50), Password VARCHAR(50), UserType VARCHAR(50), [insert] bit, [update] bit, [delete] bit);"
                        Using createCmd As New SqlCommand(createTableQuery, con)
                            createCmd.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            PubFunctions.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same existence check as CreateUsersTable. The migration call inside the If is what
    ''' keeps Settings data from being copied more than once.
    ''' </summary>
    Private Sub CreateCompSettingsTable()
        Try
            Using con As New SqlConnection(GlobalVariables.ConnectionString)
                con.Open()

                Dim checkTableQuery As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'CompSettings'"
                Using checkCmd As New SqlCommand(checkTableQuery, con)
                    Dim tableCount As Integer = CInt(checkCmd.ExecuteScalar())

                    If tableCount = 0 Then
                        ' The columns match those MoveDataFromSettingsToCompSettings reads from
                        ' Settings.
                        Dim createTableQuery As String = "
                        CREATE TABLE CompSettings (
                            ID INT IDENTITY(1,1) PRIMARY KEY,
                            CompanyName NVARCHAR(50),
                            MobileNo NVARCHAR(50),
                            IMKey NVARCHAR(50),
                            LicenseKey NVARCHAR(MAX),
                            LicDate NCHAR(10)
                        )
                    "
                        Using createCmd As New SqlCommand(createTableQuery, con)
                            ' The migration runs only straight after the table is created. It
                            ' opens its own connections, so this connection is never used
                            ' alongside it.
                            createCmd.ExecuteNonQuery()
                        End Using

                        ' Move data from Settings to CompSettings
                        MoveDataFromSettingsToCompSettings()
                    End If
                End Using
                con.Close()
            End Using
        Catch ex As Exception
            PubFunctions.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each Settings row into CompSettings. A DBNull column becomes Nothing before it is
    ''' inserted. No transaction is used, so rows inserted before a failure stay in place.
    ''' </summary>
    Sub MoveDataFromSettingsToCompSettings()
        Try
            Using con As New SqlConnection(GlobalVariables.ConnectionString)
                con.Open()
                Dim query As String = "SELECT * FROM Settings"
                Using cmd As New SqlCommand(query, con)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' CStr is applied only after the DBNull check, because converting
                            ' DBNull to a string would throw.
                            Dim CompanyName As String = If(reader("CompanyName") IsNot DBNull.Value, CStr(reader("CompanyName")), Nothing)
                            Dim MobileNo As String = If(reader("MobileNo") IsNot DBNull.Value, CStr(reader("MobileNo")), Nothing)
                            Dim IMKey As String = If(reader("IMKey") IsNot DBNull.Value, CStr(reader("IMKey")), Nothing)
                            Dim LicenseKey As String = If(reader("LicenseKey") IsNot DBNull.Value, CStr(reader("LicenseKey")), Nothing)
                            Dim LicDate As String = If(reader("LicDate") IsNot DBNull.Value, CStr(reader("LicDate")), Nothing)

                            Dim insertQuery As String = "INSERT INTO CompSettings (CompanyName, MobileNo, IMKey, LicenseKey, LicDate) VALUES (@CompanyName, @MobileNo, @IMKey, @LicenseKey, @LicDate)"
                            ' Each insert uses a second connection because the first is busy with
                            ' the open reader. Without MARS, SqlClient rejects a second command on
                            ' a connection that has an active DataReader.
                            Using insertCon As New SqlConnection(GlobalVariables.ConnectionString)
                                insertCon.Open()
                                Using insertCmd As New SqlCommand(insertQuery, insertCon)
                                    insertCmd.Parameters.AddWithValue("@CompanyName", CompanyName)
                                    insertCmd.Parameters.AddWithValue("@MobileNo", MobileNo)
                                    insertCmd.Parameters.AddWithValue("@IMKey", IMKey)
                                    insertCmd.Parameters.AddWithValue("@LicenseKey", LicenseKey)
                                    insertCmd.Parameters.AddWithValue("@LicDate", LicDate)
                                    insertCmd.ExecuteNonQuery()
                                End Using
                                insertCon.Close()
                            End Using
                        End While
                    End Using
                End Using
                con.Close()
            End Using
        Catch ex As Exception
            ' A failure partway through is logged and leaves the remaining rows uncopied.
            PubFunctions.LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Acts like a radio button: a click can't uncheck this box. It reloads the connection string
    ''' from the MKDB2 key and then unchecks Account1. Only the first matching line is used, and an
    ''' empty string is stored when none matches.
    ''' </summary>
    Private Sub ChkBoxAccount2_Click(sender As Object, e As EventArgs)

        ChkBoxAccount2.Checked = True
        If ChkBoxAccount2.Checked = True Then
            Dim filePath As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
            Dim connectionString As String = ""

            ' Read the connection string from the file
            Using reader As New StreamReader(filePath)
                While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine()
                    If line.StartsWith("MKDB2ConnectionString=") Then
                        connectionString = line.Substring("MKDB2ConnectionString=".Length)
                        Exit While
                    End If
                End While
            End Using
            GlobalVariables.ConnectionString = connectionString
        End If
        ChkBoxAccount1.Checked = False

    End Sub

    ''' <summary>
    ''' Mirror of ChkBoxAccount2_Click for the MKDB1 key. It forces this box on and Account2 off
    ''' after the new connection string is stored.
    ''' </summary>
    Private Sub ChkBoxAccount1_Click(sender As Object, e As EventArgs)
        ChkBoxAccount1.Checked = True
        If ChkBoxAccount1.Checked = True Then
            Dim filePath As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
            Dim connectionString As String = ""

            ' Read the connection string from the file
            Using reader As New StreamReader(filePath)
                While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine()
                    If line.StartsWith("MKDB1ConnectionString=") Then
                        connectionString = line.Substring("MKDB1ConnectionString=".Length)
                        Exit While
                    End If
                End While
            End Using
            GlobalVariables.ConnectionString = connectionString

        End If
        ChkBoxAccount2.Checked = False
    End Sub

    ''' <summary>
    ''' Closes FrmStartup, the form whose position this one copied at load.
    ''' </summary>
    Private Sub LblCloseStartForm_Click(sender As Object, e As EventArgs) Handles LblCloseStartForm.Click
        FrmStartup.Close()
    End Sub

    ''' <summary>
    ''' Enter arrives as carriage return, so comparing with ChrW(Keys.Enter) catches it. With
    ''' KeyPreview on, pressing Enter in any field submits the login.
    ''' </summary>
    Private Sub FrmStartup2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            LoginButton.PerformClick()
        End If
    End Sub

End Class
End Namespace
