Imports System.Reflection

''' <summary>Start, log in and change user.</summary>
Public Class StartupTests
    Private Shared Function ColumnCount(table As String, column As String) As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @p0 AND COLUMN_NAME = @p1", table, column))
    End Function

    <Fact>
    Public Sub StartOpensLoginAndPreparesTheDatabaseOnce()
        ' StartProgram returns at once if the start form is already open, so the checks below test
        ' the end state of the database, whichever test started the program.
        StartProgram()
        ' These columns are expected to be present after start, whether the table already had them
        ' or not.
        Assert.Equal(1, ColumnCount("LDetails", "ReminderDate"))
        Assert.Equal(1, ColumnCount("LDetails", "MailSent"))
        Assert.Equal(1, ColumnCount("Settings", "AutoMailPath"))
        Assert.True(CInt(Scalar("SELECT COUNT(*) FROM CompSettings")) >= 1)
        ' The backup name carries today's date as two-digit day, two-digit month and four-digit
        ' year, so a file left from another day does not satisfy the check.
        Dim backup As String = Path.Combine(Application.StartupPath, "DataBackup", "DorriTraBackup-" & Today.ToString("dd-MM-yyyy") & ".bak")
        Assert.True(File.Exists(backup), backup)

        ' A second start of the login form adds no column twice.
        Ui(Sub() Forms.FrmStartup2.Close())
        ' Drains earlier messages so that the check after the second show sees only boxes raised
        ' by that show.
        TakeMessages()
        ' After Close, My.Forms hands out a new instance, so its load runs again against a
        ' database that already has the columns.
        Ui(Sub() Forms.FrmStartup2.Show())
        ' A schema step that failed on an existing column would surface as a "Database Error" box,
        ' which the UI thread's timer closes and records.
        Assert.DoesNotContain(TakeMessages(), Function(m) m.Contains("Database Error"))
        Assert.Equal(1, ColumnCount("LDetails", "MailSent"))
        Assert.Equal(1, ColumnCount("Settings", "MailFile"))
    End Sub

    <Fact>
    Public Sub StartWithoutDBSettingsEndsAfterItsMessage()
        ' The main window is hidden and both start forms are closed, so that showing the start
        ' form below makes a new instance whose load runs again.
        Ui(Sub()
               Forms.FrmIMDataMGR.Hide()
               Application.OpenForms.OfType(Of Form)().Where(Function(f) TypeOf f Is FrmStartup OrElse TypeOf f Is FrmStartup2).ToList().ForEach(Sub(f) f.Close())
           End Sub)
        Dim settings As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
        ' Without DBSettings.txt the start cannot connect; Finally moves the file back so that
        ' later tests can connect.
        File.Move(settings, settings & ".away")
        Try
            TakeMessages()
            Ui(Sub() Forms.FrmStartup.Show())
            ' The start form is expected to close itself once its message has been answered;
            ' WaitFor polls every 100 ms for up to 30 s.
            WaitFor(Function() Not Application.OpenForms.OfType(Of FrmStartup)().Any())
            Assert.Contains(TakeMessages(), Function(m) m.StartsWith("Could not connect to Database"))
        Finally
            File.Move(settings & ".away", settings)
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordAndWrongUserTypeAreRefused()
        ' The main window is hidden first, so the last check shows that none of the three attempts
        ' opened it.
        Ui(Sub() Forms.FrmIMDataMGR.Hide())
        TakeMessages()
        LogIn("Admin", "wrong")
        ' TakeMessagesContain empties the message list, so each attempt must raise its own refusal
        ' before the wait can end.
        WaitFor(Function() TakeMessagesContain("Please provide correct credentials"))
        ' Same letters in another case: the password check is case-sensitive.
        LogIn("Admin", "admin")
        WaitFor(Function() TakeMessagesContain("Please provide correct credentials"))
        ' Right name and password, but the User type is refused for this account.
        LogIn("Admin", "Admin", asAdmin:=False)
        WaitFor(Function() TakeMessagesContain("Please provide correct credentials"))
        Assert.False(Ui(Function() Forms.FrmIMDataMGR.Visible))
    End Sub

    <Fact>
    Public Sub AUserOfTheUsersTableLogsIn()
        EnsureMainWindow()
        ' A plain user with no rights; insert, update and delete are bracketed because they are
        ' SQL keywords.
        Query("INSERT INTO Users (Username, Password, UserType, [insert], [update], [delete]) VALUES ('Clerk3', 'Pw3', 'User', 0, 0, 0)")
        Try
            ' Hidden so that the wait below sees the window shown again by this login.
            Ui(Sub() Main.Hide())
            LogIn("Clerk3", "Pw3", asAdmin:=False)
            WaitFor(Function() Main.Visible AndAlso Main.InformationLabel.Text.StartsWith("Logged in as: Clerk3"))
            Assert.Equal("User", SessionData.UserType)
        Finally
            ' Cleanup removes the user, then EnsureMainWindow closes the hidden window and logs in
            ' as Admin again, so later tests start from an Admin session.
            Query("DELETE FROM Users WHERE Username = 'Clerk3'")
            Ui(Sub() Main.Hide())
            EnsureMainWindow()
        End Try
    End Sub

    <Fact>
    Public Sub StartWithoutTheBackupFolderMakesTheDaysBackup()
        Ui(Sub() Application.OpenForms.OfType(Of FrmStartup2)().ToList().ForEach(Sub(f) f.Close()))
        Dim folder As String = Path.Combine(Application.StartupPath, "DataBackup")
        ' With the backup folder moved away, the login form's load has to create it again before
        ' it can write the day's backup.
        Directory.Move(folder, folder & ".away")
        Try
            Ui(Sub() Forms.FrmStartup2.Show())
            ' Show runs the load synchronously inside Ui, so the file can be checked straight
            ' away.
            Assert.True(File.Exists(Path.Combine(folder, "DorriTraBackup-" & Today.ToString("dd-MM-yyyy") & ".bak")))
        Finally
            Ui(Sub() Forms.FrmStartup2.Close())
            ' The new folder is deleted before the old one moves back, since Directory.Move fails
            ' if the target exists.
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
            Directory.Move(folder & ".away", folder)
            TakeMessages()
        End Try
    End Sub

    ''' <summary>
    ''' Each call consumes every message collected so far, including ones that do not match.
    ''' </summary>
    Private Shared Function TakeMessagesContain(text As String) As Boolean
        Return TakeMessages().Any(Function(m) m.Contains(text))
    End Function

    <Fact>
    Public Sub EnterKeyLogsInAndChangeUserBringsTheLoginBack()
        StartProgram()
        Ui(Sub()
               Dim login As FrmStartup2 = Forms.FrmStartup2
               login.Show()
               login.UsernameTextBox.Text = "Admin"
               login.PasswordTextBox.Text = "Admin"
               login.AdminRadioButton.Checked = True
               ' The private KeyPress handler is invoked by reflection with character 13, the
               ' Enter key, as a key press on the form would be.
               GetType(FrmStartup2).GetMethod("FrmStartup2_KeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).
                   Invoke(login, {login, New KeyPressEventArgs(ChrW(13))})
           End Sub)
        WaitFor(Function() Forms.FrmIMDataMGR.Visible AndAlso SessionData.UserName = "Admin")
        Ui(Sub() Forms.FrmIMDataMGR.BtnChangeUser.PerformClick())
        Assert.False(Ui(Function() Forms.FrmIMDataMGR.Visible))
        Assert.True(Ui(Function() Forms.FrmStartup2.Visible))
    End Sub

    <Fact>
    Public Sub CloseLabelClosesTheStartForm()
        StartProgram()
        Ui(Sub()
               Forms.FrmStartup2.Show()
               ' The close label must fit within Panel3's client width, not be cut off at its
               ' right edge.
               Assert.True(Forms.FrmStartup2.LblCloseStartForm.Right <= Forms.FrmStartup2.Panel3.ClientSize.Width)
               Raise(Forms.FrmStartup2, "LblCloseStartForm_Click")
           End Sub)
        ' Clicking the label is expected to close the start form as well, not only the login form.
        Assert.False(Ui(Function() Application.OpenForms.OfType(Of FrmStartup)().Any()))
    End Sub
End Class
