''' <summary>
''' App Settings (load, save, the database settings file, test connection, backup, add company,
''' the X label and the field checks) and Manage Users. What a test changes
''' (the Settings rows, My.Settings, DBSettings.txt, the connection, the Users rows) is put back.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' The database settings file sits next to the program and is read at startup.
    ''' </summary>
    Private Shared ReadOnly DBSettingsFile As String = Path.Combine(Application.StartupPath, "DBSettings.txt")

    ''' <summary>Opens App Settings from the main window's menu and waits for its load.</summary>
    Private Shared Function OpenSettings() As FrmAppSettings
        EnsureMainWindow()
        Ui(Sub() Main.AppSettingsToolStripMenuItem.PerformClick())
        ' Waits until the form is visible with KeyPreview on, which is taken as the sign that its
        ' load has run.
        WaitFor(Function() Forms.FrmAppSettings.Visible AndAlso Forms.FrmAppSettings.KeyPreview)
        ' Drops the messages raised while loading, so each test checks only its own.
        TakeMessages()
        Return Ui(Function() Forms.FrmAppSettings)
    End Function

    ''' <summary>Keeps what saving the settings changes and returns the code that puts it back.</summary>
    Private Shared Function KeepSettings() As Action
        EnsureMainWindow()
        ' A copy of every Settings row; the restore updates rows by ID, so rows added later must
        ' be deleted by the test, and columns missing from the UPDATE below are not put back.
        Dim rows As DataTable = Query("SELECT * FROM Settings")
        Dim names As String() = {"AutoBackupEnabled", "AutoMailEnabled", "UserLoginFlag", "DownloadInterval", "SetAutoReminderDays", "AutoMailingLimit", "MultiAccEnabled"}
        ' The seven user settings are read by name through the settings indexer on the UI thread,
        ' in the same order as names.
        Dim values As Object() = Ui(Function() names.Select(Function(n) My.MySettings.Default(n)).ToArray())
        Dim dbText As String = File.ReadAllText(DBSettingsFile)
        Dim connection As String = GlobalVariables.ConnectionString
        ' The restore first puts back the connection string so the Settings updates reach the
        ' original database, then the file and the user settings, then the rows, and finally
        ' reloads the cache.
        Return Sub()
                   GlobalVariables.ConnectionString = connection
                   File.WriteAllText(DBSettingsFile, dbText)
                   Ui(Sub()
                          For i As Integer = 0 To names.Length - 1
                              My.MySettings.Default(names(i)) = values(i)
                          Next
                          My.MySettings.Default.Save()
                      End Sub)
                   For Each row As DataRow In rows.Rows
                       Query("UPDATE Settings SET CompanyName = @p0, MobileNo = @p1, IMKey = @p2, LicenseKey = @p3, LicDate = @p4, BackupPath = @p5, FromMail = @p6, FromPWD = @p7, SmtpHost = @p8, SmtpPort = @p9, SSL = @p10, AutoMailPath = @p11 WHERE ID = @p12",
                             row("CompanyName"), row("MobileNo"), row("IMKey"), row("LicenseKey"), row("LicDate"), row("BackupPath"), row("FromMail"), row("FromPWD"), row("SmtpHost"), row("SmtpPort"), row("SSL"), row("AutoMailPath"), row("ID"))
                   Next
                   ' The settings cache is reloaded on the UI thread and awaited by polling, then
                   ' stored in cacheTableSQL, so later code reads the restored values.
                   Dim reload As Task(Of DataTable) = Ui(Function() CacheSettingsAsync())
                   WaitFor(Function() reload.IsCompleted)
                   cacheTableSQL = reload.Result
               End Sub
    End Function

    <Fact>
    Public Sub SettingsShowTheCompanyMailAndDatabaseAndTheConnectionTests()
        Dim settings As FrmAppSettings = OpenSettings()
        Try
            Ui(Sub()
                   Assert.Equal("Contoso Traders", settings.TxtCompany.Text)
                   Assert.Equal("9876543210", settings.TxtMobile.Text)
                   Assert.Equal("sales@contoso.example", settings.TxtBxFromMail.Text)
                   Assert.Equal("127.0.0.1", settings.TxtHost.Text)
                   Assert.Equal("2525", settings.TxtPort.Text)
                   Assert.False(settings.CheckBoxSSL.Checked)
                   Assert.Contains("MINONIA1", settings.LblDBPath.Text)
                   Assert.Equal("DORRITRA", settings.TxtInstance.Text)
                   Assert.Equal("Demo or Expired", settings.LblLicenseDate.Text)
                   ' Test Connection uses the shown database settings and reports success with a
                   ' message.
                   settings.BtnTestConn.PerformClick()
               End Sub)
            Assert.Contains("Connection successful!", TakeMessages())
        Finally
            Ui(Sub() settings.Close())
        End Try
    End Sub

    <Fact>
    Public Sub SavedSettingsAreShownAgainAndTheNextStartStillReachesTheDatabase()
        Dim restore As Action = KeepSettings()
        ' A second company row checks that saving changes only the row with ID 1.
        Query("INSERT INTO Settings (CompanyName, MobileNo) VALUES ('Second Company', '9000000002')")
        Try
            Dim settings As FrmAppSettings = OpenSettings()
            Ui(Sub()
                   settings.TxtMobile.Text = "9123456780"
                   settings.TxtBxFromMail.Text = "office@contoso.example"
                   settings.TxtHost.Text = "localhost"
                   settings.TxtPort.Text = "2526"
                   settings.BtnSaveSettings.PerformClick()
               End Sub)
            Assert.Contains("Company Settings, Mail Settings & DB Settings saved Successfully!!", TakeMessages())
            ' A successful save closes the form.
            Assert.True(Ui(Function() settings.IsDisposed))

            settings = OpenSettings()
            Ui(Sub()
                   Assert.Equal("9123456780", settings.TxtMobile.Text)
                   Assert.Equal("office@contoso.example", settings.TxtBxFromMail.Text)
                   Assert.Equal("localhost", settings.TxtHost.Text)
                   Assert.Equal("2526", settings.TxtPort.Text)
                   Assert.False(settings.CheckBoxSSL.Checked)
                   settings.Close()
               End Sub)
            ' SSL is stored as the text "False".
            Assert.Equal("False", Scalar("SELECT SSL FROM Settings WHERE ID = 1"))
            Assert.Equal("9000000002", Scalar("SELECT MobileNo FROM Settings WHERE CompanyName = 'Second Company'"))

            ' The next start: the login form's load reads the written file and reaches MINONIA1.
            Dim written As String = File.ReadAllLines(DBSettingsFile).Single(Function(l) l.StartsWith("MKDB1ConnectionString="))
            Assert.Contains("Initial Catalog=MINONIA1;", written)
            ' The connection string is cleared so that only the startup form's load can set it
            ' again.
            GlobalVariables.ConnectionString = ""
            Ui(Sub() Forms.FrmStartup2.Show())
            ' The startup form takes the connection string from the text after the prefix.
            Assert.Equal(written.Substring("MKDB1ConnectionString=".Length), GlobalVariables.ConnectionString)
            Assert.Equal("9123456780", Scalar("SELECT MobileNo FROM Settings WHERE ID = 1"))
        Finally
            Ui(Sub() Forms.FrmStartup2.Close())
            ' The second row is deleted before restore, because restore only updates rows it
            ' saved.
            Query("DELETE FROM Settings WHERE CompanyName = 'Second Company'")
            restore()
        End Try
    End Sub

    <Fact>
    Public Sub BackupNowWritesABakFileOfTheDatabaseInUseToTheBackupPath()
        ' A new folder for each run, so the backup file found is the one written now.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dorritra-backup-" & Guid.NewGuid().ToString("N"))
        ' A separate company database gives a backup whose content shows which database was backed
        ' up.
        Dim catalog As String = AddCompany("Backup Traders")
        Dim connection As String = GlobalVariables.ConnectionString
        Dim settings As FrmAppSettings = OpenSettings()
        Try
            Ui(Sub()
                   ' The backup is taken of the database the session connection string points to.
                   GlobalVariables.ConnectionString = ConnectionTo(catalog)
                   settings.TxtBackupPath.Text = folder
                   settings.BtnBackup.PerformClick()
               End Sub)
            ' The file name holds today's date as day-month-year; for 5 March that is 05-03
            ' followed by the year.
            Dim backup As String = Path.Combine(folder, "DorriTraBackup-" & Today.ToString("dd-MM-yyyy") & ".bak")
            Assert.Contains("Backup done successfully to: " & backup, TakeMessages())
            Dim copy As String = Text.Encoding.UTF8.GetString(File.ReadAllBytes(backup))
            Assert.Contains("Backup Traders", copy)
            ' The backup holds the new company's name and not the first company's, so it was made
            ' from the database in use.
            Assert.DoesNotContain("Contoso Traders", copy)
        Finally
            GlobalVariables.ConnectionString = connection
            Ui(Sub() settings.Close())
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    Private Shared Function CompanyDatabases() As List(Of String)
        ' Company databases are found by their name prefix in the server's database list.
        Return Query("SELECT name FROM sys.databases WHERE name LIKE 'MINONIA%'").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
    End Function

    Private Shared Function SettingsIn(catalog As String) As DataTable
        Dim table As New DataTable()
        Using connection As New SqlConnection(ConnectionTo(catalog)),
              adapter As New SqlDataAdapter("SELECT * FROM Settings", connection)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Add Company in App Settings (the button stays hidden, Visible = False in the designer, so its
    ''' handler is raised); gives the catalog the session was moved to, then moves it back.
    ''' </summary>
    Private Shared Function AddCompany(name As String) As String
        ' The add handler moves the session to the new catalog, which is read from the connection
        ' string and then undone in the Finally.
        Dim connection As String = GlobalVariables.ConnectionString
        Dim settings As FrmAppSettings = OpenSettings()
        Try
            Ui(Sub()
                   settings.TxtCompany.Text = name
                   Raise(settings, "BtnAddCompany_Click")
               End Sub)
            ' Exactly these two messages, in this order, mean that the database, its tables and
            ' its company row were created.
            Assert.Equal({"Database and tables created successfully.", "New company added successfully."}, TakeMessages())
            Return New SqlConnectionStringBuilder(GlobalVariables.ConnectionString).InitialCatalog
        Finally
            GlobalVariables.ConnectionString = connection
            Ui(Sub() settings.Close())
        End Try
    End Function

    <Fact>
    Public Sub AddCompanyCreatesTheNextDatabaseWithItsSettingsRow()
        ' The next database takes the count plus one; with one company database the new one is
        ' numbered 2.
        Dim expected As String = "MINONIA" & (CompanyDatabases().Count + 1)
        Assert.Equal(expected, AddCompany("Fabrikam Agencies"))
        Assert.Contains(expected, CompanyDatabases())
        Dim added As DataRow = SettingsIn(expected).Rows.Cast(Of DataRow)().Single()
        Assert.Equal("Fabrikam Agencies", added("CompanyName"))
        Assert.Equal("STUBKEY0001", added("IMKey"))
        ' The first company's database still holds a single Settings row, so the new company was
        ' added only to its own database.
        Assert.Equal(1, SettingsIn("MINONIA1").Rows.Count)
    End Sub

    <Fact>
    Public Sub AddCompanyAfterASecondCompanyGetsTheNameAfterIt()
        ' Makes sure a second company exists; with two databases the next one is numbered 3.
        If Not CompanyDatabases().Contains("MINONIA2") Then AddCompany("Northwind Imports")
        Dim count As Integer = CompanyDatabases().Count
        Dim expected As String = "MINONIA" & (count + 1)
        Assert.Equal(expected, AddCompany("Tailspin Exports"))
        Assert.Equal(count + 1, CompanyDatabases().Count)
        Assert.Equal(1, SettingsIn(expected).Rows.Count)
        ' The second company's database keeps its single row.
        Assert.Equal(1, SettingsIn("MINONIA2").Rows.Count)
    End Sub

    <Fact>
    Public Sub SettingsOpenOnAnEmptySettingsTable()
        Dim restore As Action = KeepSettings()
        Dim catalog As String = AddCompany("Empty Settings Co")
        GlobalVariables.ConnectionString = ConnectionTo(catalog)
        ' Every Settings row in the new company's database is removed while the session points at
        ' it.
        Query("DELETE FROM Settings")
        Try
            ' Opening twice checks that the form still opens, and warns again, after a first
            ' opening on an empty table.
            For Each opening As Integer In {1, 2}
                Ui(Sub() Main.AppSettingsToolStripMenuItem.PerformClick())
                WaitFor(Function() Forms.FrmAppSettings.Visible AndAlso Forms.FrmAppSettings.KeyPreview)
                Assert.Contains("No data found in the Settings table.", TakeMessages())
                Ui(Sub() Forms.FrmAppSettings.Close())
            Next
        Finally
            ' A row is put back before restore, which switches the session to the original
            ' database.
            Query("INSERT INTO Settings (CompanyName) VALUES ('Empty Settings Co')")
            restore()
        End Try
    End Sub

    <Fact>
    Public Sub CloseLabelKeepsTheFlags()
        Dim restore As Action = KeepSettings()
        Try
            Dim settings As FrmAppSettings = OpenSettings()
            Dim backupOn As Boolean = Ui(Function() settings.ChkAutoBackup.Checked)
            Ui(Sub()
                   ' Flips the auto-backup box, so the saved value must differ from the one it
                   ' started with.
                   settings.ChkAutoBackup.Checked = Not backupOn
                   settings.TxtInterval.Text = "90"
                   Raise(settings, "LblCloseSettings_Click")
               End Sub)
            Assert.True(Ui(Function() settings.IsDisposed))
            Assert.Equal(Not backupOn, CBool(Ui(Function() My.MySettings.Default.AutoBackupEnabled)))
            ' The interval is typed in minutes and stored in seconds: 90 minutes gives 90 * 60 =
            ' 5400.
            Assert.Equal(90 * 60, Ui(Function() My.MySettings.Default.DownloadInterval))
            Assert.Equal("1", Ui(Function() My.MySettings.Default.UserLoginFlag))
        Finally
            restore()
        End Try
    End Sub

    <Fact>
    Public Sub IntervalUnderAnHourAndNonNumericReminderDaysAreRefused()
        Dim settings As FrmAppSettings = OpenSettings()
        Try
            ' The form is activated so that the focus moves below raise its field checks.
            Ui(Sub() settings.Activate())
            ' Both a value under 60 minutes and text that is not a number are reset to 60 with the
            ' same message.
            For Each typed As String In {"30", "two hours"}
                Ui(Sub()
                       settings.TxtInterval.Focus()
                       settings.TxtInterval.Text = typed
                       settings.TxtReminderDays.Focus()
                   End Sub)
                WaitFor(Function() settings.TxtInterval.Text = "60")
                Assert.Contains("Auto Download Interval can not be less than 60 Mins.", TakeMessages())
            Next
            Ui(Sub()
                   settings.TxtReminderDays.Focus()
                   settings.TxtReminderDays.Text = "seven"
                   settings.TxtMobile.Focus()
               End Sub)
            ' Reminder days that are not a number are cleared.
            WaitFor(Function() settings.TxtReminderDays.Text = "")
            Assert.Contains("Auto Reminder Days should be a numeric value and greater than 0 only.", TakeMessages())
        Finally
            Ui(Sub() settings.Close())
            ' Drops messages raised while the form closes.
            TakeMessages()
        End Try
    End Sub

    Private Shared Function OpenUsers() As FrmUsers
        EnsureMainWindow()
        ' The handler is raised by name instead of clicking the menu item.
        Ui(Sub() Raise(Main, "ManageUsersToolStripMenuItem_Click"))
        Return Ui(Function() Forms.FrmUsers)
    End Function

    Private Shared Function UserRow(users As FrmUsers, name As String) As DataRow
        ' Deleted rows are skipped because reading their values throws; Single throws when a name
        ' is missing or appears twice.
        Return CType(users.DgvUsers.DataSource, DataTable).Rows.Cast(Of DataRow)().Single(Function(r) r.RowState <> DataRowState.Deleted AndAlso r("Username").ToString() = name)
    End Function

    <Fact>
    Public Sub ManageUsersSavesAUserWhoCanLogIn()
        Try
            Dim users As FrmUsers = OpenUsers()
            Assert.Equal("Admin", Ui(Function() UserRow(users, "Admin")("UserType").ToString()))
            TakeMessages()
            Ui(Sub()
                   ' A new user is added straight to the table behind the grid, with the three
                   ' rights off.
                   Dim table As DataTable = CType(users.DgvUsers.DataSource, DataTable)
                   Dim row As DataRow = table.NewRow()
                   row("Username") = "Demo"
                   row("Password") = "Demo"
                   row("UserType") = "User"
                   row("insert") = False
                   row("update") = False
                   row("delete") = False
                   table.Rows.Add(row)
                   ' Saving writes the added row to the Users table.
                   users.BtnSaveUsers.PerformClick()
               End Sub)
            Assert.Contains("Users saved successfully!", TakeMessages())
            Assert.Equal("User", Scalar("SELECT UserType FROM Users WHERE Username = 'Demo'"))
            Assert.True(Ui(Function() users.DgvUsers.Rows.Cast(Of DataGridViewRow)().Any(Function(r) "Demo".Equals(r.Cells("Username").Value))))
            Ui(Sub() users.Close())

            Ui(Sub() Main.Hide())
            ' Logging in again as the new user, not as admin, reloads the main window for that
            ' user.
            LogIn("Demo", "Demo", asAdmin:=False)
            WaitFor(Function() Main.Visible AndAlso Main.InformationLabel.Text.StartsWith("Logged in as: Demo"))
            Assert.Equal("Demo", SessionData.UserName)
            ' A plain user gets neither the user management nor the App Settings menu item.
            Assert.False(Ui(Function() Main.ManageUsersToolStripMenuItem.Available OrElse Main.AppSettingsToolStripMenuItem.Available))
            ' The Settings menu itself only opens its (for Demo, empty) menu.
            Ui(Sub()
                   Application.OpenForms.OfType(Of FrmAppSettings)().ToList().ForEach(Sub(f) f.Close())
                   ' Clicking the Settings menu only opens its menu and does not open App
                   ' Settings.
                   Main.SettingsToolStripMenuItem.PerformClick()
               End Sub)
            Assert.False(Ui(Function() Application.OpenForms.OfType(Of FrmAppSettings)().Any()))
        Finally
            ' The test user is deleted even when an assertion fails.
            Query("DELETE FROM Users WHERE Username = 'Demo'")
            ' Back to Admin in a freshly loaded main window (the demo state is not undone by a later login).
            Ui(Sub() Main.Hide())
            EnsureMainWindow()
        End Try
    End Sub

    <Fact>
    Public Sub ManageUsersSavesEditedAndRemovedUsers()
        ' Two users are added so the save can be checked for an edit and a removal together.
        Query("INSERT INTO Users (Username, Password, UserType, [insert], [update], [delete]) VALUES ('Clerk1', 'c1', 'User', 0, 0, 0), ('Clerk2', 'c2', 'User', 0, 0, 0)")
        Try
            Dim users As FrmUsers = OpenUsers()
            TakeMessages()
            Ui(Sub()
                   UserRow(users, "Clerk1")("Password") = "changed"
                   ' Delete only marks the row, and the save then removes it from the table.
                   UserRow(users, "Clerk2").Delete()
                   users.BtnSaveUsers.PerformClick()
                   users.Close()
               End Sub)
            Assert.Contains("Users saved successfully!", TakeMessages())
            Assert.Equal("changed", Scalar("SELECT Password FROM Users WHERE Username = 'Clerk1'"))
            Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM Users WHERE Username = 'Clerk2'")))
            ' The admin row keeps its password, so the save changed only the edited row.
            Assert.Equal("Admin", Scalar("SELECT Password FROM Users WHERE Username = 'Admin'"))
        Finally
            Query("DELETE FROM Users WHERE Username IN ('Clerk1', 'Clerk2')")
        End Try
    End Sub
End Class
