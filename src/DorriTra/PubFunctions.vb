Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports HtmlAgilityPack

Namespace DorriTra

Public Module PubFunctions
    ''' <summary>
    ''' Filled by CheckServerLicenseAsync from the LicenseKey column of the selected Settings row.
    ''' It is then compared with the server's Base64 date text to confirm that an unchanged license
    ''' matches.
    ''' </summary>
    Public Licensekey As String
    Public LicenseDate As Date
    ''' <summary>
    ''' Module-wide license flag, separate from the string SessionData.LicStatus.
    ''' CheckServerLicenseAsync sets it from the server comparison. CheckLicenseAsync goes no
    ''' further while it is False, and a Boolean starts as False, so the server check has to set it
    ''' True before the local check can pass.
    ''' </summary>
    Public LicStatus As Boolean
    ''' <summary>
    ''' CheckServerLicenseAsync takes a parameter with this same name, which hides this constant
    ''' inside that method, so callers pass the address explicitly.
    ''' </summary>
    Public Const LicenseFileUrl As String = "https://files.example/leads/license.json"
    Private BackupPath As String
    ''' <summary>
    ''' Set only by CheckApplicationUpdateAsync, and only after the server's version text parses. A
    ''' failed check leaves the previous value in place.
    ''' </summary>
    Public isUpdateAvailable As Boolean
    ''' <summary>
    ''' Holds the Settings table last loaded by CheckServerLicenseAsync. UpdateLocalLicenseAsync
    ''' takes the row Id from it, so it must be loaded before that method runs.
    ''' </summary>
    Public cacheTableSQL As New DataTable()
    Public licenseValid As Boolean = False
    ''' <summary>
    ''' Shared by LogTrace and LogError. Both open it in append mode, so entries from every run
    ''' build up in one file in the startup folder.
    ''' </summary>
    Public logFilePath As String = System.IO.Path.Combine(Application.StartupPath, "EventLog.txt")
    ''' <summary>
    ''' One stopwatch shared by PerformBackup, CheckApplicationUpdateAsync, CheckServerLicenseAsync
    ''' and CheckLicenseAsync. Each one resets it, so the elapsed times they log only mean something
    ''' when these run one after another.
    ''' </summary>
    Private ReadOnly appStopwatch As New Stopwatch()
    ''' <summary>
    ''' Index of the Settings row whose license, company and mobile values are used.
    ''' CacheSettingsAsync resets it to 0 when it falls outside the loaded rows, and that reset
    ''' stays for later calls.
    ''' </summary>
    Public cacheSettingsTableRowIndex As Integer = CInt(My.Settings.MobileNoListIndex)
    ''' <summary>
    ''' Serializer shared by the column-settings and license code. CheckDateStampAsync and
    ''' ValidateEmail declare their own local serializer instead.
    ''' </summary>
    Private ReadOnly serializer As New JavaScriptSerializer()

    ''' <summary>
    ''' Appends a timestamped TRACE entry followed by a 75-character separator. There is no Try
    ''' here, so an I/O failure on the log file reaches the caller, unlike LogError, which catches
    ''' its own failures.
    ''' </summary>
    Public Sub LogTrace(ByVal message As String)
        Using writer As New StreamWriter(logFilePath, True)
            writer.WriteLine(String.Format("{0}:|TRACE|: {1}", DateTime.Now, message))
            writer.WriteLine("".PadLeft(75, "="c))
        End Using
    End Sub

    ''' <summary>
    ''' Updates the UI when the license is invalid or expired.
    ''' </summary>
    Private Sub UpdateUIForInvalidLicense()
        ' Disables saving, messaging, record entry, navigation and the admin and utility menus,
        ' while the Settings menu stays enabled so the settings form can still be opened.
        FrmIMDataMGR.BtnSaveData.Enabled = False
        FrmIMDataMGR.SettingsToolStripMenuItem.Enabled = True
        FrmIMDataMGR.BtnMail.Enabled = False
        FrmIMDataMGR.BtnWhatsApp.Enabled = False
        FrmIMDataMGR.BtnAddRec.Enabled = False
        FrmIMDataMGR.BtnNxt.Enabled = False
        FrmIMDataMGR.BtnPrev.Enabled = False
        FrmIMDataMGR.BtnStart.Enabled = False
        FrmIMDataMGR.AdminSettingsMenuStrip.Enabled = False
        FrmIMDataMGR.UtilityToolStripMenuItem.Enabled = False
        FrmIMDataMGR.ContextMenuRightRow.Enabled = False
        FrmAppSettings.LblLicenseDate.Text = "Demo or Expired"
        ' Records the state as the string "False" in the session. The module's Boolean LicStatus
        ' is set by the callers, not here.
        SessionData.LicStatus = "False"

    End Sub

    ''' <summary>
    ''' Adds ReminderDate and MailSent to LDetails only when they are missing, so it can run on
    ''' every start. A second run finds both columns through INFORMATION_SCHEMA and changes nothing.
    ''' </summary>
    Public Sub AddFields2LDetails()
        Dim tableN As String = "LDetails"
        Dim fieldsToAdd As New Dictionary(Of String, String) From {
        {"ReminderDate", "DATE"},
        {"MailSent", "INTEGER"}
    }

        Try
            ' One connection serves both the existence checks and the ALTER statements. A failure
            ' on any column ends the loop, and columns added before it stay in place.
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                connection.Open()
                For Each entry In fieldsToAdd
                    Dim fieldN As String = entry.Key
                    Dim fieldT As String = entry.Value

                    ' Check if the field already exists
                    Dim existsQuery As String = String.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '{0}' AND COLUMN_NAME = '{1}'", tableN, fieldN)
                    ' A COUNT above zero means the column already exists. Continue For then skips
                    ' the rest of the iteration, including the log entry and any back-fill.
                    Using command As New SqlCommand(existsQuery, connection)
                        Dim fieldExists As Integer = CInt(command.ExecuteScalar())
                        If fieldExists > 0 Then
                            Continue For ' Skip if the field already exists
                        End If
                    End Using

                    ' Add the new field
                    Dim addColumnQuery As String = String.Format("ALTER TABLE {0} ADD {1} {2}", tableN, fieldN, fieldT)
                    ' ALTER TABLE ADD without NOT NULL creates a nullable column, so rows already
                    ' in the table hold NULL in it until something fills them.
                    Using command As New SqlCommand(addColumnQuery, connection)
                        command.ExecuteNonQuery()
                    End Using

                    ' Log the successful addition
                    FieldAdditionLogToFile(String.Format("Added field '{0}' ({1}) to the '{2}' table.", fieldN, fieldT, tableN))

                    ' If adding MailSent field, populate existing records
                    If fieldN = "MailSent" Then
                        ' The back-fill runs only right after MailSent is created.
                        ' UpdateMailSentFlag sets it to 1 on every row still NULL, so existing
                        ' leads count as already mailed. It opens its own second connection while
                        ' this one stays open.
                        UpdateMailSentFlag()
                    End If
                Next


                connection.Close()
            End Using
        Catch ex As SqlException
            ' Handle specific SQL exceptions
            MessageBox.Show(String.Format("Database Error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ' Handle general exceptions
            LogError(ex)
            ' General errors are logged and shown. The SqlException branch above only shows its
            ' message and writes nothing to the log.
            MessageBox.Show(String.Format("Unexpected Error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    Private Sub FieldAdditionLogToFile(ByVal message As String)
        ' A relative file name, so it resolves against the process's current directory, which is
        ' not necessarily the application folder.
        Dim logPath As String = "Field_log_file.txt"

        ' Ensure the log file is written to the application directory or a specified path
        Using writer As New StreamWriter(logPath, True)
            writer.WriteLine(String.Format("{0}: {1}", DateTime.Now, message))
            writer.WriteLine(New String("="c, 50)) ' Separator for clarity
        End Using

    End Sub

    ''' <summary>
    ''' Sets MailSent = 1 on every row where it is NULL. Success is reported whatever the number of
    ''' changed rows, including zero. Errors of either kind are shown and logged but not rethrown.
    ''' </summary>
    Public Sub UpdateMailSentFlag()
        Dim tableN As String = "LDetails"
        Dim updateQuery As String = String.Format("UPDATE {0} SET MailSent = 1 WHERE MailSent IS NULL", tableN)

        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                connection.Open()
                Using command As New SqlCommand(updateQuery, connection)
                    command.ExecuteNonQuery()
                End Using
            End Using
            ' This also fires during the upgrade in AddFields2LDetails, so adding MailSent pops up
            ' this box partway through the loop.
            MessageBox.Show("MailSent flag updated successfully for all existing records.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As SqlException
            ' Handle specific SQL exceptions
            MessageBox.Show(String.Format("Database Error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError(ex)
        Catch ex As Exception
            ' Handle general exceptions
            MessageBox.Show(String.Format("Unexpected Error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same missing-column pattern as AddFields2LDetails, for three nvarchar(MAX) columns of
    ''' Settings, with no back-fill. SQL errors only show a message box and other errors are only
    ''' logged, so the caller is never told about a failure.
    ''' </summary>
    Public Sub AddFields2DBSettings()

        Dim tableN As String = "Settings"
        Dim fieldsToAdd As New Dictionary(Of String, String) From {
        {"MailFile", "nvarchar(MAX)"},
        {"LicenseKey", "nvarchar(MAX)"},
        {"AutoMailPath", "nvarchar(MAX)"}
    }

        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                connection.Open()
                For Each entry In fieldsToAdd
                    Dim fieldN As String = entry.Key
                    Dim fieldT As String = entry.Value

                    ' Check if the field already exists
                    Dim existsQuery As String = String.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '{0}' AND COLUMN_NAME = '{1}'", tableN, fieldN)
                    Using command As New SqlCommand(existsQuery, connection)
                        Dim fieldExists As Integer = CInt(command.ExecuteScalar())
                        If fieldExists > 0 Then
                            Continue For ' Skip if the field already exists
                        End If
                    End Using

                    ' Add the new field
                    Dim addColumnQuery As String = String.Format("ALTER TABLE {0} ADD {1} {2}", tableN, fieldN, fieldT)
                    Using command As New SqlCommand(addColumnQuery, connection)
                        command.ExecuteNonQuery()
                    End Using

                    ' Log the successful addition
                    FieldAdditionLogToFile(String.Format("Added field '{0}' ({1}) to the '{2}' table.", fieldN, fieldT, tableN))
                Next
                connection.Close()
            End Using
        Catch ex As SqlException
            MsgBox(ex.Message)
        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Expiry is a whole-day test: the license stays valid through all of licenseDate, because
    ''' Date.Today must be strictly later. The countdown uses the current time instead. With
    ''' licenseDate ten days ahead and the clock at 18:00, TotalDays is 9.25 and CInt gives 9. On
    ''' the expiry day at 12:00 it is -0.5, which CInt rounds to the even 0, so a 0-day warning
    ''' appears.
    ''' </summary>
    Public Function IsLicenseValid(ByVal licenseDate As Date) As Boolean
        Dim daysRemaining As Integer = CInt((licenseDate - Date.Now).TotalDays)

        If Date.Today > licenseDate Then
            MsgBox("Your License has Expired now, Please contact the vendor for License Renewal!!", vbInformation)
            Return False
        Else
            ' Any CInt result from 0 to 6 warns on every call, and the license is still reported
            ' valid.
            If daysRemaining < 7 Then
                MsgBox("You have only " & daysRemaining & " Days remaing for your license Renewal now. Please contact Contoso Software for your License Activation!!", vbInformation)
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Downloads one public page synchronously and returns True only if it arrives. Any exception,
    ''' including an HTTP error status that WebClient raises as WebException, gives False. The
    ''' calling thread is blocked for the whole download.
    ''' </summary>
    Public Function CheckInternetConnection() As Boolean
        Try
            Using wClient As New System.Net.WebClient
                wClient.DownloadData("https://www.google.com/")
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The company and mobile in the label are the values CacheSettingsAsync assigns from the
    ''' selected Settings row.
    ''' </summary>
    Public Sub CheckUserStatus()
        FrmIMDataMGR.InformationLabel.Text = "Logged in as: " & SessionData.UserName & Environment.NewLine & GlobalVariables.selectedCompany & Environment.NewLine & GlobalVariables.selectedMobile


        ' admin and vendoradmin, matched case-insensitively, get the same admin menus. Every other
        ' name, including demo, has them hidden.
        If String.Equals(SessionData.UserName, "admin", System.StringComparison.OrdinalIgnoreCase) Then
            FrmIMDataMGR.ManageUsersToolStripMenuItem.Visible = True
            FrmIMDataMGR.AppSettingsToolStripMenuItem.Visible = True
            FrmIMDataMGR.DeleteSelectedRowsToolStripMenuItem.Visible = True
            FrmIMDataMGR.UtilityToolStripMenuItem.Visible = True
        ElseIf String.Equals(SessionData.UserName, "vendoradmin", System.StringComparison.OrdinalIgnoreCase) Then
            FrmIMDataMGR.ManageUsersToolStripMenuItem.Visible = True
            FrmIMDataMGR.AppSettingsToolStripMenuItem.Visible = True
            FrmIMDataMGR.DeleteSelectedRowsToolStripMenuItem.Visible = True
            FrmIMDataMGR.UtilityToolStripMenuItem.Visible = True
        Else
            FrmIMDataMGR.ManageUsersToolStripMenuItem.Visible = False
            FrmIMDataMGR.AppSettingsToolStripMenuItem.Visible = False
            FrmIMDataMGR.DeleteSelectedRowsToolStripMenuItem.Visible = False
            FrmIMDataMGR.UtilityToolStripMenuItem.Visible = False
        End If

        ' Runs after the menu block and is also case-insensitive. It stops running work through
        ' BtnStop and swaps the label for the version text set by CheckApplicationUpdateAsync.
        ' Only fetching and adding records stay enabled.
        If String.Equals(SessionData.UserName, "demo", System.StringComparison.OrdinalIgnoreCase) Then
            FrmIMDataMGR.BtnStop.PerformClick()
            FrmIMDataMGR.InformationLabel.Text = "Logged in as: " & "Demo" & Environment.NewLine & SessionData.VersionStatus
            FrmIMDataMGR.ManageUsersToolStripMenuItem.Visible = False
            FrmIMDataMGR.AppSettingsToolStripMenuItem.Visible = False
            FrmIMDataMGR.DeleteSelectedRowsToolStripMenuItem.Visible = False
            FrmIMDataMGR.UtilityToolStripMenuItem.Visible = False
            FrmIMDataMGR.ImportExcelToolStripMenuItem.Enabled = False
            FrmIMDataMGR.SendMailInBulk.Enabled = False
            FrmIMDataMGR.BtnGetIMData.Enabled = True
            FrmIMDataMGR.BtnSaveData.Enabled = False
            FrmIMDataMGR.BtnMail.Enabled = False
            FrmIMDataMGR.BtnWhatsApp.Enabled = False
            FrmIMDataMGR.BtnAddRec.Enabled = True
            FrmIMDataMGR.BtnNxt.Enabled = False
            FrmIMDataMGR.BtnPrev.Enabled = False
            FrmIMDataMGR.BtnStart.Enabled = False
            FrmIMDataMGR.ExportToExcelToolStripMenuItem1.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The username is matched case-insensitively by lowering both sides, and only the first
    ''' returned row is examined. The password must match as exact text, and the user type is
    ''' compared case-insensitively. Session data is filled only when all three match. A missing
    ''' user, a wrong password or any exception returns False.
    ''' </summary>
    Public Function AuthenticateUser(ByVal username As String, ByVal password As String, ByVal userType As String) As Boolean
        Try
            Dim selectStatement As String = "SELECT * FROM Users WHERE LOWER(Username) = @Username"
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                Using command As New SqlCommand(selectStatement, connection)
                    command.Parameters.Add("@Username", SqlDbType.NVarChar).Value = username.ToLower()
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' The AndAlso order matters: reader.Read must return True before any
                        ' column is read, or an empty result would throw instead of failing the
                        ' login.
                        If reader.Read() AndAlso reader("Password").ToString() = password AndAlso reader("UserType").ToString.ToLower() = userType.ToLower() Then
                            PopulateSessionData(reader)
                            Return True
                        End If
                    End Using
                End Using
            End Using
            Return False
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show("An error occurred during authentication.", "Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the matched user's name and type into SessionData. The insert, update and delete
    ''' permission columns are stored there as lowercased text.
    ''' </summary>
    Private Sub PopulateSessionData(ByVal reader As SqlDataReader)
        SessionData.UserName = reader("Username").ToString()
        SessionData.UserType = reader("UserType").ToString()
        SessionData.InsertFlag = reader("insert").ToString().ToLower()
        SessionData.UpdatedFlag = reader("update").ToString().ToLower()
        SessionData.DeleteFlag = reader("delete").ToString().ToLower()
    End Sub

    ''' <summary>
    ''' XPath //br searches from the document root, not just inside bodyElement, so this finds the
    ''' third &lt;br&gt; of the whole document. It returns the trimmed text of the node right after
    ''' it. Fewer than three &lt;br&gt; elements gives an empty string.
    ''' </summary>
    Public Function GetTimestampFromBodyElement(ByVal bodyElement As HtmlNode) As String
        Dim brNodes As HtmlNodeCollection
        brNodes = bodyElement.SelectNodes("//br")

        ' Assuming the timestamp is in the third <br> element
        If brNodes IsNot Nothing AndAlso brNodes.Count >= 3 Then
            Dim timestampNode As HtmlNode = brNodes(2).NextSibling
            Return timestampNode.InnerText.Trim()
        End If

        ' Return an empty string if the timestamp cannot be found
        Return String.Empty
    End Function

    ''' <summary>
    ''' Counts LDetails rows whose ReminderDate falls on today; CONVERT(DATE, ...) drops the time of
    ''' day. The count is mirrored on the badge label, which is hidden at zero. Database errors are
    ''' not caught and reach the caller.
    ''' </summary>
    Public Function GetTodaysRemindersCount() As Integer
        Dim todayDate As Date = DateTime.Today
        Dim todaysRemindersCount As Integer = 0

        Using connection As New SqlConnection(GlobalVariables.ConnectionString)
            connection.Open()

            ' Query to count today's reminders based on dates only
            Dim sql As String = "SELECT COUNT(*) FROM LDetails WHERE CONVERT(DATE, ReminderDate) = @Today"

            Using cmd As New SqlCommand(sql, connection)
                ' Use a date without a time for the parameter
                cmd.Parameters.AddWithValue("@Today", todayDate)

                ' Execute the query and store the count
                todaysRemindersCount = Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using

        If todaysRemindersCount > 0 Then
            FrmIMDataMGR.lblUnreadCount.Text = CStr(todaysRemindersCount)
            FrmIMDataMGR.lblUnreadCount.Visible = True
        Else
            FrmIMDataMGR.lblUnreadCount.Text = ""
            FrmIMDataMGR.lblUnreadCount.Visible = False
        End If

        Return todaysRemindersCount

    End Function

    ''' <summary>
    ''' CBool accepts the setting whether it is stored as a Boolean or as convertible text such as
    ''' "True".
    ''' </summary>
    Public Function AutoBackupEnabled() As Boolean
        Return CBool(My.Settings.AutoBackupEnabled)
    End Function

    ''' <summary>
    ''' Derives the last backup date from file names rather than from the LastBackupDate setting. It
    ''' sorts the *.bak files newest first by write time and looks only at the newest one. If that
    ''' name doesn't fit the pattern, or its date is invalid, the result is Nothing (Date.MinValue),
    ''' even when older files would match. A missing folder also gives Nothing.
    ''' </summary>
    Public Function GetLastBackupDate() As Date

        ' Same folder rule as BackupDatabase: an empty text box means StartupPath\DataBackup.
        Dim backupFolder As String = If(FrmAppSettings.TxtBackupPath.Text <> "", FrmAppSettings.TxtBackupPath.Text, Application.StartupPath & "\DataBackup")
        If Not Directory.Exists(backupFolder) Then Return Nothing
        Dim backupFiles() As String = Directory.GetFiles(backupFolder, "*.bak")
        ' The comparer swaps x and y, so later write times sort first and the newest file lands at
        ' index 0.
        Array.Sort(backupFiles, Function(x, y) File.GetLastWriteTime(y).CompareTo(File.GetLastWriteTime(x)))

        If backupFiles.Length > 0 Then
            Dim lastBackupFileName As String = Path.GetFileName(backupFiles(0))
            ' Must stay in step with the file name BackupDatabase builds. The captured group is
            ' parsed with that same dd-MM-yyyy layout.
            Dim backupMatch As Match = Regex.Match(lastBackupFileName, "DorriTraBackup-(\d{2}-\d{2}-\d{4})\.bak")

            If backupMatch.Success Then
                Dim lastBackupDateString As String = backupMatch.Groups(1).Value
                Dim lastBackupDate As Date

                If Date.TryParseExact(lastBackupDateString, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, lastBackupDate) Then
                    Return lastBackupDate
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses the folder, creates it if needed, and names the file after today's date, so every
    ''' backup on the same day targets the same file. SaveLastBackupDate is not called from here.
    ''' </summary>
    Public Sub BackupDatabase()
        ' Backup database here
        Try
            Dim backupFolder As String

            If FrmAppSettings.TxtBackupPath.Text <> "" Then
                backupFolder = FrmAppSettings.TxtBackupPath.Text
            Else
                backupFolder = Application.StartupPath & "\DataBackup"
            End If


            ' A folder that cannot be created ends the backup with a message, and nothing is
            ' written.
            If Not Directory.Exists(backupFolder) Then
                Try
                    Directory.CreateDirectory(backupFolder)
                Catch ex As UnauthorizedAccessException
                    MessageBox.Show("Error: Permission denied to create folder at " & backupFolder, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Catch ex As Exception
                    MessageBox.Show("Error creating backup folder: " & ex.Message, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
            End If

            ' Together with WITH INIT in PerformBackup, a second backup on the same day overwrites
            ' the day's file instead of adding a backup set to it.
            Dim backupFileName As String = "DorriTraBackup-" & Format(Date.Today, "dd-MM-yyyy") & ".bak"
            Dim fullBackupPath As String = Path.Combine(backupFolder, backupFileName)

            Try
                ' PerformBackup handles its own errors through On Error and shows them itself, so
                ' this Catch only sees exceptions raised outside that handler.
                PerformBackup(fullBackupPath)
            Catch ex As Exception
                MessageBox.Show("Error while performing backup: " & ex.Message, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        Catch ex As Exception
            MessageBox.Show("Unexpected error: " & ex.Message, "Backup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores today's date in the user settings and saves them at once. GetLastBackupDate does not
    ''' read this setting.
    ''' </summary>
    Public Sub SaveLastBackupDate()

        My.Settings.LastBackupDate = Date.Today
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Backs up whichever database the current connection string opens to BackupPath. The SQL
    ''' Server service writes that path, so it must be a place the server can reach and write. On
    ''' success it reports, times and logs the backup. Any failure jumps to L1.
    ''' </summary>
    Public Sub PerformBackup(BackupPath As String)
        appStopwatch.Restart()

        ' Handle errors by jumping to the L1 label
        On Error GoTo L1

        FrmAppSettings.Cursor = Cursors.WaitCursor

        ' Create a SqlConnection object
        Dim dbConn As New SqlConnection(GlobalVariables.ConnectionString)

        ' Open the database connection
        dbConn.Open()

        ' Create a command object with the appropriate backup command
        Using dbCmd As New SqlCommand

            With dbCmd
                .CommandType = CommandType.Text
                ' The database name and disk path are passed as parameters, which BACKUP DATABASE
                ' accepts in place of literals. INIT overwrites existing backup sets in the file,
                ' SKIP skips the expiration and name checks, and STATS = 10 reports progress every
                ' ten percent.
                .CommandText = "BACKUP DATABASE @DatabaseName TO DISK = @BackupPath WITH NOFORMAT, INIT, NAME = N'MINONIA1-Full Database Backup', SKIP, NOREWIND, NOUNLOAD, STATS = 10"
                .Parameters.AddWithValue("@DatabaseName", dbConn.Database)
                .Parameters.AddWithValue("@BackupPath", BackupPath)

                .Connection = dbConn
                .ExecuteNonQuery()
            End With

        End Using
        dbConn.Close()

        MsgBox("Backup done successfully to: " & BackupPath, vbInformation, "DorriTra Management")
        appStopwatch.Stop()
        ' Elapsed milliseconds divided by 1000.0 give seconds, so 4321 ms is logged as 4.321.
        LogTrace("Last Backup done to " & BackupPath & " |' " & $"Backup Database took {appStopwatch.ElapsedMilliseconds / 1000.0} seconds")
        FrmAppSettings.Cursor = Cursors.Default
        Exit Sub

' Shared exit for the error path: Resume L0 lands here with the error cleared, closes the
' connection if it is still open and restores the cursor.
L0:
        'Check and close the connection

        If dbConn.State = ConnectionState.Open Then
            dbConn.Close()
        End If
        ' Reset cursor to default
        FrmAppSettings.Cursor = Cursors.Default
        Exit Sub

' Closes the connection, restores the cursor and shows Err.Description, then resumes at L0. The
' method therefore returns normally and callers never see the error.
L1:
        ' Write the actual error using message box
        If Err.Number = 5 Then
            dbConn.Close()
        End If
        ' Check and close the connection only if it is open
        If dbConn.State = ConnectionState.Open Then
            dbConn.Close()
        End If
        ' Reset cursor to default
        FrmAppSettings.Cursor = Cursors.Default
        MsgBox(Err.Description, vbInformation)
        ' Resume clears the current error; jumping with GoTo instead would leave it pending.
        Resume L0

    End Sub


    ''' <summary>
    ''' Checks every cell of ADGV2 and stops at the first value holding any character of
    ''' specialCharacters, reporting its 1-based row and column header. Index 12, the e-Mail column
    ''' from AddDataGridViewColumns, is skipped only when the value contains "@". An e-mail value
    ''' without "@" is still checked.
    ''' </summary>
    Public Sub ValidateSpecialCharacters(specialCharacters As String)
        For Each row As DataGridViewRow In FrmIMDataMGR.ADGV2.Rows
            For Each cell As DataGridViewCell In row.Cells
                If Not cell.Value Is Nothing Then
                    ' Get cell value and column name
                    Dim cellValue As String = cell.Value.ToString()
                    Dim columnName As String = FrmIMDataMGR.ADGV2.Columns(cell.ColumnIndex).HeaderText

                    ' Check if the cell belongs to the "Email" column and contains "@"
                    If cell.ColumnIndex = 12 AndAlso cellValue.Contains("@") Then
                        ' This Continue For belongs to the inner loop, so checking moves on to the
                        ' next cell in the same row.
                        Continue For ' Skip validation for email addresses in the "Email" column
                    End If

                    ' Check if the cell contains any special characters
                    If ContainsSpecialCharacters(cellValue, specialCharacters) Then
                        ' Show a message with the invalid data and its location
                        MessageBox.Show($"Special characters found in row {row.Index + 1}, column {columnName}: {cellValue}")
                        Return ' Stop processing further if an invalid cell is found
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Checks Input one character at a time in ordinal order and returns True at the first
    ''' character found in specialChars. With "#$", "A#1" gives True and "A-1" gives False. An empty
    ''' Input or an empty specialChars gives False.
    ''' </summary>
    Public Function ContainsSpecialCharacters(Input As String, specialChars As String) As Boolean
        For Each c As Char In Input
            If specialChars.Contains(CStr(c)) Then
                Return True ' Special character found
            End If
        Next
        Return False ' No special characters found
    End Function

    '-------------ADGV2----------------
    <Serializable()>
    Public Class ADGV2ViewSettings
        ''' <summary>
        ''' Holds the grid's column count at save time, which equals Columns.Count after saving.
        ''' </summary>
        Public Property ColumnCount As Integer
        Public Property Columns As List(Of ADGV2ColumnSettings)
    End Class

    <Serializable()>
    Public Class ADGV2ColumnSettings
        Public Property ColumnName As String
        Public Property Visible As Boolean
        Public Property Width As Integer
    End Class

    ''' <summary>
    ''' Records the name, visibility and width of every ADGV2 column, in grid order, in colset.json
    ''' in the application folder, replacing any earlier file. Nothing is written while the grid has
    ''' no current cell, for example when it has no rows.
    ''' </summary>
    Public Sub SaveColumnSettingsToJson()
        If FrmIMDataMGR.ADGV2.CurrentCell IsNot Nothing Then
            Dim settings As New ADGV2ViewSettings With {
            .ColumnCount = FrmIMDataMGR.ADGV2.Columns.Count,
            .Columns = New List(Of ADGV2ColumnSettings)
        }

            For Each column As DataGridViewColumn In FrmIMDataMGR.ADGV2.Columns
                Dim columnSetting As New ADGV2ColumnSettings With {
                    .ColumnName = column.Name,
                    .Visible = column.Visible,
                    .Width = column.Width
                }
                settings.Columns.Add(columnSetting)
            Next

            Dim serialized As String = serializer.Serialize(settings)
            Dim formattedJson As String = FormatJson(serialized)
            File.WriteAllText(My.Application.Info.DirectoryPath + "\colset.json", formattedJson)

        End If
    End Sub

    ''' <summary>
    ''' Pretty-prints the compact serializer output in one pass. Opening brackets end the line and
    ''' indent four spaces deeper, closing brackets return a level on a new line, commas break the
    ''' line, and colons get a trailing space. For {"a":[1,2]} the lines are {, then "a": [ at 4
    ''' spaces, then 1, and 2 at 8, then ] at 4 and } at 0.
    ''' </summary>
    Private Function FormatJson(json As String) As String
        Dim indent As Integer = 0
        Dim quoted As Boolean = False
        Dim sb As New StringBuilder()

        For Each ch As Char In json
            Select Case ch
                Case "{"c, "["c
                    If Not quoted Then
                        sb.Append(ch)
                        sb.AppendLine()
                        indent += 1
                        sb.Append(New String(" "c, indent * 4))
                    Else
                        sb.Append(ch)
                    End If
                Case "}"c, "]"c
                    If Not quoted Then
                        sb.AppendLine()
                        indent -= 1
                        sb.Append(New String(" "c, indent * 4))
                        sb.Append(ch)
                    Else
                        sb.Append(ch)
                    End If
                Case ":"c
                    If Not quoted Then
                        sb.Append(ch)
                        sb.Append(" "c)
                    Else
                        sb.Append(ch)
                    End If
                Case ","c
                    If Not quoted Then
                        sb.Append(ch)
                        sb.AppendLine()
                        sb.Append(New String(" "c, indent * 4))
                    Else
                        sb.Append(ch)
                    End If
                Case """"c
                    ' Each double quote flips the quoted state, so brackets, colons and commas
                    ' inside string values are copied as they are.
                    quoted = Not quoted
                    sb.Append(ch)
                Case Else
                    sb.Append(ch)
            End Select
        Next

        Return sb.ToString()
    End Function

    '-----------------------------------

    Public Sub AddDataGridViewColumns()
        ' Twenty columns in a fixed order, indices 0 to 19. ConfigureDataGridViewColumns and
        ' ValidateSpecialCharacters address them by position, so inserting a column shifts what
        ' those indices mean. SaveColumnSettingsToJson stores these names, not the header texts.
        FrmIMDataMGR.ADGV2.Columns.Add("Column0", "Id")
        FrmIMDataMGR.ADGV2.Columns.Add("Column1", "QId")
        FrmIMDataMGR.ADGV2.Columns.Add("Column2", "Serial")
        FrmIMDataMGR.ADGV2.Columns.Add("Column3", "Date")
        FrmIMDataMGR.ADGV2.Columns.Add("Column4", "Buyer Name")
        FrmIMDataMGR.ADGV2.Columns.Add("Column5", "Company")
        FrmIMDataMGR.ADGV2.Columns.Add("Column6", "Mobile")
        FrmIMDataMGR.ADGV2.Columns.Add("Column7", "City")
        FrmIMDataMGR.ADGV2.Columns.Add("Column8", "State")
        FrmIMDataMGR.ADGV2.Columns.Add("Columm9", "Country")
        FrmIMDataMGR.ADGV2.Columns.Add("Column10", "Type")
        FrmIMDataMGR.ADGV2.Columns.Add("Column11", "Product Name")
        FrmIMDataMGR.ADGV2.Columns.Add("Column12", "e-Mail")
        FrmIMDataMGR.ADGV2.Columns.Add("Column13", "Address")
        FrmIMDataMGR.ADGV2.Columns.Add("Column14", "AltEMail")
        FrmIMDataMGR.ADGV2.Columns.Add("Column15", "AltMob")
        FrmIMDataMGR.ADGV2.Columns.Add("Column16", "Receiver")
        FrmIMDataMGR.ADGV2.Columns.Add("Column17", "Remark1")
        FrmIMDataMGR.ADGV2.Columns.Add("Column18", "Remark2")
        FrmIMDataMGR.ADGV2.Columns.Add("Column19", "Status")
    End Sub

    ''' <summary>
    ''' Appends the message, the stack trace and a 50-character separator to the shared log. Its own
    ''' failures are shown in a message box instead of thrown, so calling it from a Catch block
    ''' raises no second exception.
    ''' </summary>
    Public Sub LogError(ex As Exception)
        ' Log the event with the "ERROR" log type
        Try
            Using writer As New StreamWriter(logFilePath, True)
                writer.WriteLine(String.Format("{0}:|ERROR|: {1}", DateTime.Now, ex.Message))
                writer.WriteLine(String.Format("Stack Trace: {0}", ex.StackTrace))
                writer.WriteLine("".PadLeft(50, "="c))
            End Using
        Catch logEx As Exception
            ' Handle the logging exception, for example, showing a message box
            MessageBox.Show(String.Format("Error logging failed: {0}", logEx.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first free name starting at MINONIA1, creates that database with its data file in
    ''' the application's Data folder, and then runs CreateDatabase.txt batch by batch. It returns
    ''' the name used. Any failure is logged and shown and returns Nothing. The connection is closed
    ''' either way.
    ''' </summary>
    Public Function CreateDatabase(ByVal companyName As String) As String

        Dim databaseName As String = "MINONIA1"
        Dim counter As Integer = 1

        Using connection As New SqlConnection(GlobalVariables.ConnectionString)
            Try

                connection.Open()


                ' Check if the database with the same name already exists
                Dim checkDatabaseQuery As String = "SELECT COUNT(*) FROM sys.databases WHERE name = @DatabaseName"
                Using checkCmd As New SqlCommand(checkDatabaseQuery, connection)
                    checkCmd.Parameters.AddWithValue("@DatabaseName", databaseName)

                    ' Each taken name raises counter and replaces the name's last character:
                    ' MINONIA1 taken gives MINONIA2, then MINONIA3. The shared connection string
                    ' is rewritten at the same time, with MINONIA1 becoming MINONIA2, so later
                    ' connections open the new database. The connection already open here keeps
                    ' its original target.
                    While Convert.ToInt32(checkCmd.ExecuteScalar()) > 0
                        counter += 1
                        ' Database name already exists, generate a new unique name
                        databaseName = databaseName.Substring(0, databaseName.Length - 1) & counter.ToString()
                        checkCmd.Parameters("@DatabaseName").Value = databaseName
                        Dim updatedConnectionString As String = GlobalVariables.ConnectionString
                        ' |DataDirectory| is expanded to the application base folder before the
                        ' name is swapped.
                        updatedConnectionString = updatedConnectionString.Replace("|DataDirectory|", AppDomain.CurrentDomain.BaseDirectory)
                        updatedConnectionString = updatedConnectionString.Replace("MINONIA" & (counter - 1), databaseName)
                        GlobalVariables.ConnectionString = updatedConnectionString
                    End While
                End Using

                ' Get the path to the Data folder within the application folder
                Dim dataFolder As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Data")

                ' Define the physical file path for the database
                Dim databaseFilePath As String = System.IO.Path.Combine(dataFolder, $"{databaseName}.mdf")

                ' Create the database
                Dim createDatabaseQuery As String = $"CREATE DATABASE [{databaseName}] ON PRIMARY (NAME = '{databaseName}', FILENAME = '{databaseFilePath}')"
                ' CREATE DATABASE does not create directories, so the Data folder must already
                ' exist and be writable by the SQL Server service.
                Using createCmd As New SqlCommand(createDatabaseQuery, connection)
                    createCmd.ExecuteNonQuery()
                End Using

                ' Execute the SQL commands to create tables
                Dim sqlCommandsFilePath As String = My.Application.Info.DirectoryPath & "\CreateDatabase.txt"

                ' The whole script is read as one string. Split then cuts at every occurrence of
                ' the uppercase text GO, so the script must contain GO only as a batch separator.
                Dim sqlCommands As String = My.Computer.FileSystem.ReadAllText(sqlCommandsFilePath)

                ' Split the commands by GO statement
                Dim commandBatches() As String = sqlCommands.Split(New String() {"GO"}, StringSplitOptions.RemoveEmptyEntries)

                ' Replace the default database name with the updated name in the SQL commands
                For i As Integer = 0 To commandBatches.Length - 1
                    ' The script names [MINONIA1] literally; this swap points every batch at the
                    ' database that was actually created.
                    commandBatches(i) = commandBatches(i).Replace("[MINONIA1]", $"[{databaseName}]")
                Next

                ' Execute each command batch
                For Each commandBatch As String In commandBatches
                    ' Execute the modified command batch
                    Using executeCmd As New SqlCommand(commandBatch, connection)
                        ' Batches run in order. A failing batch jumps to the Catch, and batches
                        ' that already ran stay applied.
                        executeCmd.ExecuteNonQuery()
                    End Using
                Next

                MessageBox.Show("Database and tables created successfully.")
                Return databaseName
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show(ex.Message)
                Return Nothing
            Finally
                ' Close the database connection
                connection.Close()
            End Try
        End Using


    End Function

    ''' <summary>
    ''' Needs at least twenty columns in the AddDataGridViewColumns order, because any index past
    ''' the column count throws. It overrides some headers (index 10 becomes LType), sets widths,
    ''' enables automatic sorting from index 3 up, and hides columns 0, 1, 2, 8, 9 and 13.
    ''' </summary>
    Public Sub ConfigureDataGridViewColumns()

        FrmIMDataMGR.ADGV2.Columns(3).HeaderText = "Date"
        FrmIMDataMGR.ADGV2.Columns(4).HeaderText = "Buyer Name"
        FrmIMDataMGR.ADGV2.Columns(5).HeaderText = "Company Name"
        FrmIMDataMGR.ADGV2.Columns(6).HeaderText = "Mobile"
        FrmIMDataMGR.ADGV2.Columns(7).HeaderText = "City"
        FrmIMDataMGR.ADGV2.Columns(10).HeaderText = "LType"
        FrmIMDataMGR.ADGV2.Columns(11).HeaderText = "Product Name"
        FrmIMDataMGR.ADGV2.Columns(12).HeaderText = "e-mail"

        FrmIMDataMGR.ADGV2.Columns(3).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(4).Width = 175
        FrmIMDataMGR.ADGV2.Columns(4).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(5).Width = 200
        FrmIMDataMGR.ADGV2.Columns(5).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(6).Width = 110
        FrmIMDataMGR.ADGV2.Columns(6).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(7).Width = 125
        FrmIMDataMGR.ADGV2.Columns(7).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(10).Width = 100
        FrmIMDataMGR.ADGV2.Columns(10).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(11).Width = 175
        FrmIMDataMGR.ADGV2.Columns(11).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(12).Width = 175
        FrmIMDataMGR.ADGV2.Columns(12).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(13).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(14).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(15).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(16).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(17).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(18).SortMode = DataGridViewColumnSortMode.Automatic
        FrmIMDataMGR.ADGV2.Columns(19).SortMode = DataGridViewColumnSortMode.Automatic

        FrmIMDataMGR.ADGV2.Columns(0).Visible = False
        FrmIMDataMGR.ADGV2.Columns(1).Visible = False
        FrmIMDataMGR.ADGV2.Columns(2).Visible = False
        FrmIMDataMGR.ADGV2.Columns(8).Visible = False
        FrmIMDataMGR.ADGV2.Columns(9).Visible = False
        FrmIMDataMGR.ADGV2.Columns(13).Visible = False

    End Sub

    ''' <summary>
    ''' Runs the LeadDate range query between GlobalVariables.StDate and EnDate, which are sent as
    ''' MM/dd/yyyy text. The adapter opens and closes the connection itself, and any error reaches
    ''' the caller.
    ''' </summary>
    Public Sub CheckSQLConn()
        Dim conn1 As New SqlConnection(GlobalVariables.ConnectionString)
        Dim dt1 As New DataTable
        Using da As New SqlDataAdapter
            da.SelectCommand = New SqlCommand("Select * FROM LDetails WHERE LeadDate between '" & Format(DateValue(GlobalVariables.StDate), "MM/dd/yyyy") & "' And '" & Format(DateValue(GlobalVariables.EnDate), "MM/dd/yyyy") & "'", conn1)
            da.Fill(dt1)
        End Using

    End Sub

    ''' <summary>
    ''' Loads the whole Users table through an adapter that opens and closes the connection itself.
    ''' Any failure is fatal: the message is shown and the process ends.
    ''' </summary>
    Public Function CacheUsers() As DataTable
        Dim cacheTableUsers As New DataTable

        Try
            Dim connection As New SqlConnection(GlobalVariables.ConnectionString)

            cacheTableUsers.Rows.Clear()
            cacheTableUsers.Columns.Clear()

            Using adapter As New SqlDataAdapter()
                adapter.SelectCommand = New SqlCommand("SELECT * FROM Users", connection)
                adapter.Fill(cacheTableUsers)
            End Using

            Return cacheTableUsers
        Catch ex As Exception
            Dim errorMessage As String = "Error connecting to SQL Server: " & ex.Message
            MessageBox.Show(errorMessage, "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Ends the process at once with exit code 1, so control never comes back to the
            ' caller.
            Environment.Exit(1) ' Close the application with an error code
            Return Nothing
        End Try
    End Function

    Public Async Function CheckApplicationUpdateAsync() As Task
        appStopwatch.Reset()
        appStopwatch.Start()
        Dim versionUrl As String = "https://files.example/leads/AppVersion.txt"
        Dim availableVersion As String
        Try
            Using httpClient As New HttpClient()
                availableVersion = Await httpClient.GetStringAsync(versionUrl)
            End Using

            Dim currentVersion As Version = My.Application.Info.Version
            Dim localVersion As String = currentVersion.ToString()
            ' Version.Parse gets the text as downloaded; only the display copy below is trimmed.
            isUpdateAvailable = Version.Parse(availableVersion) > currentVersion

            Dim serverVersion As String = availableVersion.TrimEnd() ' Trim any trailing characters

            ' Both branches write the same status text and differ only in the trace message, which
            ' records no elapsed time.
            If isUpdateAvailable Then
                SessionData.VersionStatus = $"Local Version   :{localVersion}{Environment.NewLine}Server Version :{serverVersion}"
                LogTrace($"Application Update is checked and Available Version is :{serverVersion} |")
                appStopwatch.Stop()
            Else
                ' Update the label with version information
                SessionData.VersionStatus = $"Local Version   :{localVersion}{Environment.NewLine}Server Version :{serverVersion}"
                LogTrace($"Application Update is checked and No Updates Available! | ")
                appStopwatch.Stop()
            End If
        Catch ex As Exception
            LogError(ex)
            ' Handle the exception as needed
            SessionData.VersionStatus = "Local Version :" & My.Application.Info.Version.ToString() & "Available Version : Not Checked"
        End Try
    End Function


    ''' <summary>
    ''' First refreshes cacheTableSQL and the globals through CacheSettingsAsync. It then downloads
    ''' a JSON object that maps company keys to Base64-encoded dd/MM/yyyy dates, and looks for the
    ''' key equal to the first word of selectedCompany. Nothing happens if the settings can't be
    ''' loaded. LicStatus stays as it was if no key matches.
    ''' </summary>
    Public Async Function CheckServerLicenseAsync(ByVal LicenseFileUrl As String) As Task
        appStopwatch.Reset()
        appStopwatch.Start()
        cacheTableSQL = Await CacheSettingsAsync()
        If cacheTableSQL IsNot Nothing Then
            Dim serverLicenseJsonUrl As String = LicenseFileUrl
            Dim licenseJson As String

            Try
                Using client As New WebClient()
                    ' Read the server-side JSON file using WebClient
                    licenseJson = Await client.DownloadStringTaskAsync(serverLicenseJsonUrl)
                End Using

                Dim serverLicenses As Dictionary(Of String, String) = serializer.Deserialize(Of Dictionary(Of String, String))(licenseJson)

                ' Reads the row picked by cacheSettingsTableRowIndex, which CacheSettingsAsync has
                ' just brought into range.
                Licensekey = cacheTableSQL.Rows(cacheSettingsTableRowIndex)("LicenseKey").ToString()
                Dim localLicenseDateString As String = cacheTableSQL.Rows(cacheSettingsTableRowIndex)("LicDate").ToString()

                Dim localLicenseDate As Date
                Try
                    ' The local LicDate must be exactly dd/MM/yyyy. Any other layout ends the
                    ' check with a message and leaves LicStatus unchanged.
                    localLicenseDate = DateTime.ParseExact(localLicenseDateString, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                    GlobalVariables.LicDate = cacheTableSQL.Rows(cacheSettingsTableRowIndex)("LicDate").ToString()
                Catch formatEx As FormatException
                    MessageBox.Show($"Invalid local license date format: {formatEx.Message}", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return ' Exit early if local date format is invalid
                Catch ex As Exception
                    MessageBox.Show($"Unexpected error while parsing local license date: {ex.Message}", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End Try

                For Each entry In serverLicenses
                    Dim licensedCompany As String = entry.Key
                    Dim licenseDateBase64 As String = entry.Value

                    Dim serverLicenseDate As Date
                    Try
                        ' Decodes Base64 to UTF-8 text, then parses it as dd/MM/yyyy. Malformed
                        ' Base64 also throws FormatException, so both problems reach the handler
                        ' below and only this entry is skipped.
                        serverLicenseDate = DateTime.ParseExact(Encoding.UTF8.GetString(Convert.FromBase64String(licenseDateBase64)), "dd/MM/yyyy", CultureInfo.InvariantCulture)
                    Catch formatEx As FormatException
                        MessageBox.Show("Invalid server license date format.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Continue For ' Skip to the next license entry
                    End Try

                    ' Compares only the first space-separated word of the company name,
                    ' case-insensitively, so "Blue River Exports" matches a key "BLUE". A Nothing
                    ' company becomes an empty string.
                    Dim selectedCompanyName As String = If(GlobalVariables.selectedCompany?.Split(" "c).FirstOrDefault(), String.Empty)
                    If LCase(selectedCompanyName) = LCase(licensedCompany) Then
                        ' A later server date is saved as the new LicenseKey (the server's Base64
                        ' text) and LicDate. On later runs the equality branch compares against
                        ' those saved values. An equal date passes only when the stored key equals
                        ' the server text; an older server date, or a differing key, is a
                        ' mismatch.
                        If serverLicenseDate > localLicenseDate Then
                            ' Update the local record with the new license date
                            Await UpdateLocalLicenseAsync(licenseDateBase64, CStr(serverLicenseDate))
                            MessageBox.Show("New License Date: " & serverLicenseDate & " updated in the records!", "License Update", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            LogTrace("Updated License Date: " & serverLicenseDate & " added in the records!")
                            LicStatus = True
                        ElseIf serverLicenseDate = localLicenseDate AndAlso Licensekey = licenseDateBase64 Then
                            LicStatus = True
                        Else
                            MessageBox.Show("License mismatch detected. Please contact support.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            LicStatus = False
                        End If
                        ' Only the first matching company entry is evaluated.
                        Exit For
                    End If
                Next

                LogTrace("Server License checked successfully.")
                appStopwatch.Stop()
            Catch ex As Exception
                LogError(ex)
                LogTrace("Server License check failed.")
            End Try
        End If
    End Function

    ''' <summary>
    ''' Writes the new key and date to the Settings row whose Id comes from cacheTableSQL, then
    ''' copies both into GlobalVariables. Errors are shown and swallowed, so the caller carries on
    ''' either way.
    ''' </summary>
    Private Async Function UpdateLocalLicenseAsync(ByVal newLicenseKey As String, ByVal serverDate As String) As Task

        Try
            ' Check if serverDate is provided
            If String.IsNullOrWhiteSpace(serverDate) Then
                Throw New ArgumentException("serverDate cannot be null or empty.")
            End If

            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                Await connection.OpenAsync()

                Console.WriteLine("SQL Connection Opened.") ' Debugging output

                Dim updateQuery As String = "UPDATE Settings SET LicenseKey = @LicenseKey, LicDate = @LicDate WHERE Id = @RowId"
                Using command As New SqlCommand(updateQuery, connection)
                    ' Add parameters with explicit types and sizes if needed
                    command.Parameters.Add("@LicenseKey", SqlDbType.NVarChar, 255).Value = newLicenseKey
                    command.Parameters.Add("@LicDate", SqlDbType.NVarChar, 255).Value = serverDate
                    ' Relies on cacheTableSQL having been loaded by CheckServerLicenseAsync, and
                    ' on cacheSettingsTableRowIndex still pointing at the same row.
                    command.Parameters.Add("@RowId", SqlDbType.Int).Value = Convert.ToInt32(cacheTableSQL.Rows(cacheSettingsTableRowIndex)("Id"))

                    Dim rowsAffected As Integer = Await command.ExecuteNonQueryAsync()
                    Console.WriteLine($"Rows Affected: {rowsAffected}") ' Debugging output

                    ' Zero rows means no Settings row has the cached Id. The globals below are
                    ' still updated.
                    If rowsAffected = 0 Then
                        MessageBox.Show("No rows were updated. Verify the RowId.", "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Using
            End Using

            GlobalVariables.B64LDate = newLicenseKey
            GlobalVariables.LicDate = serverDate
        Catch ex As SqlException
            Console.WriteLine($"SQL Exception: {ex.Message}") ' Debugging output
            MessageBox.Show($"SQL Server error: {ex.Message}", "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            Console.WriteLine($"Exception: {ex.Message}") ' Debugging output
            MessageBox.Show($"Unexpected error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Gets today's date for one fixed time zone from an online time service and stores it in
    ''' SessionData.ServerDateTime. CheckLicenseAsync later compares the license date with this
    ''' value rather than with the system clock. Every failure path falls back to the local date.
    ''' </summary>
    Public Async Function CheckDateStampAsync() As Task
        Dim dateStopwatch As New Stopwatch()
        dateStopwatch.Reset()
        dateStopwatch.Start()

        Try
            Dim timeApiUrl As String = "https://timeapi.io/api/time/current/zone?timeZone=Asia%2FKolkata"
            Dim client As New HttpClient()
            Dim response As HttpResponseMessage = Await client.GetAsync(timeApiUrl)

            If response.IsSuccessStatusCode Then
                Dim jsonResponse As String = Await response.Content.ReadAsStringAsync()
                Dim serializer As New JavaScriptSerializer()

                ' Deserialize the JSON response into the response class
                Dim timeResponse As TimeApiResponse = serializer.Deserialize(Of TimeApiResponse)(jsonResponse)

                If timeResponse IsNot Nothing AndAlso timeResponse.dateTime IsNot Nothing Then
                    Dim parsedDateTime As DateTime
                    If DateTime.TryParse(timeResponse.dateTime, parsedDateTime) Then
                        ' Formatting to dd-MM-yyyy and parsing back with CDate drops the time
                        ' part, leaving a date at midnight.
                        Dim serverDate As String = parsedDateTime.ToString("dd-MM-yyyy")
                        SessionData.ServerDateTime = CDate(serverDate)

                        LogTrace($"Server Date is checked|")

                        Dim localDate As String = DateTime.Now.ToString("dd-MM-yyyy")
                        ' A mismatch is only logged; the server's date is kept either way.
                        If serverDate <> localDate Then
                            LogTrace($"Date mismatch: Server Date: {serverDate}, System Date: {localDate}")
                        Else
                            LogTrace("Server Date matches System Date.")
                        End If

                        dateStopwatch.Stop()
                    Else
                        LogTrace("Error parsing datetime string.")
                        SessionData.ServerDateTime = CDate(DateTime.Now.ToString("dd-MM-yyyy"))
                    End If
                Else
                    LogTrace("Expected datetime property not found in the JSON.")
                    SessionData.ServerDateTime = CDate(DateTime.Now.ToString("dd-MM-yyyy"))
                End If
            Else
                LogTrace($"Failed to retrieve content from the API. Status code: {response.StatusCode}")
                SessionData.ServerDateTime = CDate(DateTime.Now.ToString("dd-MM-yyyy"))
            End If
        Catch ex As Exception
            LogError(ex)
            SessionData.ServerDateTime = CDate(DateTime.Now.ToString("dd-MM-yyyy"))
        End Try
    End Function

    ''' <summary>
    ''' Returns at once, with the UI locked, unless LicStatus is already True. Otherwise it reloads
    ''' the settings, decodes B64LDate back to the LicDate text and parses it. It fails if
    ''' IsLicenseValid rejects that date or the server date is past it. A Demo user ends with
    ''' LicStatus False. On success the main window title shows the company.
    ''' </summary>
    Public Async Function CheckLicenseAsync() As Task
        appStopwatch.Reset()
        appStopwatch.Start()

        ' Only CheckServerLicenseAsync and this method set LicStatus in this module.
        If LicStatus = False Then
            UpdateUIForInvalidLicense()
            Return
        End If

        Try
            ' This local variable hides the module field cacheTableSQL. The call is needed for its
            ' side effect of refreshing B64LDate and the other globals.
            Dim cacheTableSQL As DataTable = Await CacheSettingsAsync()

            Dim lDate1 As String = GlobalVariables.B64LDate
            Dim keyByteArray As Byte() = Convert.FromBase64String(lDate1)
            ' DateTime.Parse follows the current culture, unlike the exact dd/MM/yyyy parsing in
            ' CheckServerLicenseAsync. Text it can't read raises FormatException, which locks the
            ' UI below.
            Dim storedLicenseDate As Date = DateTime.Parse(Encoding.UTF8.GetString(keyByteArray))

            If Not IsLicenseValid(storedLicenseDate) Then
                LicStatus = False
                UpdateUIForInvalidLicense()
                Return
            Else
                ' Compared with =, which is case-sensitive under the default Option Compare
                ' Binary, unlike the check in CheckUserStatus. The UI is not locked on this path.
                If SessionData.UserName = "Demo" Then
                    MsgBox("You are using this App in Demo Version currently, and might not be able to use all functionalities.", vbInformation)
                    LicStatus = False
                    Return
                End If

                ' ServerDateTime has no time part and neither does the parsed license date, so the
                ' license still passes on its last day, as it does in IsLicenseValid.
                If SessionData.ServerDateTime > storedLicenseDate Then
                    LicStatus = False
                    UpdateUIForInvalidLicense()
                    Return
                End If
            End If

            LicStatus = True

            FrmIMDataMGR.Text = $"DorriTra Manager - {GlobalVariables.selectedCompany}"
            appStopwatch.Stop()
            LogTrace($"Local License checked | Took {appStopwatch.ElapsedMilliseconds / 1000.0} seconds")
        Catch formatEx As FormatException
            LogError(formatEx)
            UpdateUIForInvalidLicense()
        Catch ex As Exception
            LogError(ex)
            UpdateUIForInvalidLicense()
        End Try

    End Function
    ''' <summary>
    ''' Loads the whole Settings table, opening the connection itself and running Fill on a
    ''' thread-pool thread. It brings the row index into range, Base64-encodes that row's LicDate,
    ''' and publishes the message body, key, company and mobile to GlobalVariables. An empty table
    ''' or any error shows a message and returns Nothing, leaving the globals as they were.
    ''' </summary>
    Public Async Function CacheSettingsAsync() As Task(Of DataTable)
        Dim data As New DataTable()
        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                Await connection.OpenAsync()
                data.Rows.Clear()
                data.Columns.Clear()

                Using adapter As New SqlDataAdapter()
                    ' The connection is already open, so Fill leaves it open, and the Using block
                    ' closes it.
                    adapter.SelectCommand = New SqlCommand("SELECT * FROM Settings", connection)

                    ' Fill the data table asynchronously
                    Await Task.Run(Sub() adapter.Fill(data))
                End Using

                ' Check if data is empty
                If data.Rows.Count = 0 Then
                    MessageBox.Show("No data found in the Settings table.", "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return Nothing
                End If

                ' Validate row index
                If cacheSettingsTableRowIndex < 0 OrElse cacheSettingsTableRowIndex >= data.Rows.Count Then
                    ' A saved index out of range, such as 3 when there are only two rows, falls
                    ' back to the first row and stays 0 for later calls.
                    cacheSettingsTableRowIndex = 0

                End If

                ' Get the selected row
                Dim selectedRow As DataRow = data.Rows(cacheSettingsTableRowIndex)

                ' Base64 encode the LDate
                Dim keyByteArray As Byte() = Encoding.UTF8.GetBytes(selectedRow("LicDate").ToString())
                ' UTF-8 bytes, then Base64, of the raw LicDate text. CheckLicenseAsync reverses
                ' exactly these two steps.
                GlobalVariables.B64LDate = Convert.ToBase64String(keyByteArray)

                ' Assign values to global variables
                GlobalVariables.WAPPBody = selectedRow("WAPPBody").ToString()
                GlobalVariables.IMKey = selectedRow("IMKey").ToString()
                GlobalVariables.selectedCompany = selectedRow("CompanyName").ToString()
                GlobalVariables.selectedMobile = selectedRow("MobileNo").ToString()

                Return data
            End Using
        Catch ex As SqlException
            MessageBox.Show("SQL Server error: " & ex.Message, "SQL Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the send address from the phone number and the URL-escaped message, then posts the
    ''' image bytes as a multipart part named "file" with the file name image.jpg. The response is
    ''' not examined. Any failure, including a missing image file, is only logged.
    ''' </summary>
    Public Async Function SendWhatsAppMessageWithImageAsync(phoneNumber As String, message As String, imagePath As String) As Task
        Try
            Using client As New HttpClient()
                Dim url As String = $"https://api.whatsapp.com/send?phone={phoneNumber}&text={Uri.EscapeDataString(message)}"
                Dim content As New MultipartFormDataContent()

                ' Attach the image file.
                Dim imageContent As New ByteArrayContent(File.ReadAllBytes(imagePath))
                content.Add(imageContent, "file", "image.jpg")

                Dim response As HttpResponseMessage = Await client.PostAsync(url, content)
            End Using
        Catch ex As HttpRequestException
            LogError(ex)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Asks an external mail-check service about the address, which is sent whole as the domain
    ''' query value. It returns True only for a success status whose JSON has a true "valid".
    ''' Otherwise the user sees a message, with "reason" when present, and gets False. Exceptions
    ''' are logged and shown and also return False.
    ''' </summary>
    Public Async Function ValidateEmail(emailAddress As String) As Task(Of Boolean)
        Try
            Using client As New HttpClient()
                client.DefaultRequestHeaders.Add("x-rapidapi-key", "YOUR_RAPIDAPI_KEY")
                client.DefaultRequestHeaders.Add("x-rapidapi-host", "mailcheck.p.rapidapi.com")

                Dim response As HttpResponseMessage = Await client.GetAsync($"https://mailcheck.p.rapidapi.com/?domain={emailAddress}")

                If response.IsSuccessStatusCode Then
                    Dim responseBody As String = Await response.Content.ReadAsStringAsync()
                    Dim serializer As New JavaScriptSerializer()
                    Dim result = serializer.Deserialize(Of Dictionary(Of String, Object))(responseBody)

                    ' Convert.ToBoolean accepts a JSON true or the string "true". A value it
                    ' cannot convert throws, which ends in the Catch below.
                    If result.ContainsKey("valid") AndAlso Convert.ToBoolean(result("valid")) Then
                        Return True
                    Else
                        Dim errorMessage As String = "Email validation failed."
                        If result.ContainsKey("reason") Then
                            errorMessage = $"Email validation failed. Reason: {result("reason")}"
                        End If
                        MessageBox.Show(errorMessage, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                Else
                    MessageBox.Show("Some issue with HTTP", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End Using
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Module
End Namespace
