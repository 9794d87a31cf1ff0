Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Namespace DorriTra
''' <summary>
''' Settings dialog for the company record, the local application settings and the SQL Server
''' connection file. On load it refills the shared settings cache and copies the current row into
''' the text boxes. HideUnhideComponents then turns the stored flags into check states and decides
''' which fields this user may edit. DBSettings.txt is read into the connection fields. Saving
''' writes the row back with a parameterised UPDATE, stores the flags in My.Settings, rewrites
''' DBSettings.txt and closes the form. The close label stores only the local flags, and the
''' add-company button inserts a second Settings row after a duplicate-name check.
''' </summary>
Public Class FrmAppSettings
	Public RecordId As Integer

    ''' <summary>
    ''' Must run after Load has filled cacheTableSQL and set CheckBoxSSL.Text from the SSL column,
    ''' because both are read here rather than queried again.
    ''' </summary>
    Private Sub HideUnhideComponents()
        If My.Settings.UserLoginFlag = 1 Then
            ChkUserLogin.Checked = True
        Else
            ChkUserLogin.Checked = False
        End If

        ' The SSL flag travels through the check box caption: Load puts the column text there, so
        ' a stored "True" becomes a checked box. Any other text, including an empty column, leaves
        ' it unchecked.
        If CheckBoxSSL.Text = "True" Then
            CheckBoxSSL.Checked = True
        Else
            CheckBoxSSL.Checked = False
        End If

        ' When the license status is the string "False", the form shows a fixed demo label and
        ' leaves the key box as Load left it. Otherwise the date and key come from the cached row
        ' at cacheSettingsTableRowIndex.
        Select Case SessionData.LicStatus
            Case "False"
                LblLicenseDate.Text = "Demo or Expired"
            Case Else
                LblLicenseDate.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("LicDate").ToString
                TxtLicKey.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("LicenseKey").ToString
        End Select

        ' Only this one user name, in any of the three listed casings, can edit the license key
        ' and company name and see the multi-account option. All other users get these fields
        ' read-only or hidden.
        If SessionData.UserName = "MelmeTia" Or SessionData.UserName = "melmetia" Or SessionData.UserName = "Melmetia" Then
            TxtLicKey.Enabled = True
            TxtCompany.Enabled = True
            ChkMultiAcc.Visible = True
        Else
            TxtLicKey.Enabled = False
            TxtCompany.Enabled = False
            ChkMultiAcc.Visible = False
        End If
        ChkUserLogin.CheckState = If(CBool(My.Settings.UserLoginFlag), CheckState.Checked, CheckState.Unchecked)
        ' CBool accepts both encodings the save code writes, the strings "True"/"False" for
        ' AutoBackupEnabled and 1/0 for AutoMailEnabled, so both map to a check state here.
        ChkAutoBackup.CheckState = If(CBool(My.Settings.AutoBackupEnabled), CheckState.Checked, CheckState.Unchecked)
        ChkAutoMail.CheckState = If(CBool(My.Settings.AutoMailEnabled), CheckState.Checked, CheckState.Unchecked)
        ChkMultiAcc.CheckState = If(CBool(My.Settings.MultiAccEnabled), CheckState.Checked, CheckState.Unchecked)
        ' The stored interval is 60 times the value shown in the box; the save paths multiply by
        ' 60 again. For example, a stored 5400 shows as 90 and is saved back as 5400.
        TxtInterval.Text = My.Settings.DownloadInterval / 60
        TxtReminderDays.Text = My.Settings.SetAutoReminderDays.ToString
        TxtAutoMailLimit.Text = My.Settings.AutoMailingLimit
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Attached at runtime by Load to every top-level text box, so the box being edited is drawn
    ''' light while the others stay teal.
    ''' </summary>
    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs)
        Dim textBox As TextBox = CType(sender, TextBox)
        textBox.BackColor = Color.White
        textBox.ForeColor = Color.FromArgb(0, 64, 64)
    End Sub

    ''' <summary>
    ''' Restores the teal colouring and validates the two numeric fields as focus leaves them. This
    ''' keeps TxtInterval parseable for the Integer.Parse calls in the save and close handlers.
    ''' </summary>
    Private Sub TextBox_LostFocus(sender As Object, e As EventArgs)
        Dim textBox As TextBox = CType(sender, TextBox)
        textBox.BackColor = Color.Teal
        textBox.ForeColor = Color.White
        If textBox Is TxtInterval Then
            ' Val returns 0 for non-numeric text, so "abc" and "45" both fall below 60 and are
            ' reset to "60". An empty box is caught by the ElseIf and gets the same reset.
            If Not String.IsNullOrEmpty(TxtInterval.Text) AndAlso Val(TxtInterval.Text) < 60 Then
                MessageBox.Show("Auto Download Interval can not be less than 60 Mins.", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TxtInterval.Focus()
                TxtInterval.Text = "60"
            ElseIf String.IsNullOrEmpty(TxtInterval.Text) Then
                MessageBox.Show("Auto Download Interval can not be less than 60 Mins.", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TxtInterval.Focus()
                TxtInterval.Text = "60"
            End If
        End If
        If textBox Is TxtReminderDays Then
            ' OrElse stops before CInt when the text isn't numeric, so CInt never sees text that
            ' would throw. Zero or a negative value also clears the box and returns focus to it.
            If Not IsNumeric(TxtReminderDays.Text) OrElse CInt(TxtReminderDays.Text) <= 0 Then
                MessageBox.Show("Auto Reminder Days should be a numeric value and greater than 0 only.", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TxtReminderDays.Focus()
                TxtReminderDays.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the company row, stores the local flags, rewrites DBSettings.txt and closes the form,
    ''' in that order. A database error is logged and shown, but the later steps still run.
    ''' </summary>
    Private Sub BtnSaveSettings_Click(sender As Object, e As EventArgs) Handles BtnSaveSettings.Click
        ' Runs before the Try, so text that isn't valid Base64 raises FormatException straight out
        ' of the handler, before anything is written. The decoded text becomes the LicDate column.
        Dim decodedBytes As Byte() = Convert.FromBase64String(TxtLicKey.Text)
        Dim decodedString As String = Encoding.UTF8.GetString(decodedBytes)
        Using sqlConnection As New SqlConnection(ConnectionString)
            Try
                sqlConnection.Open()
                Dim query As String = "UPDATE Settings SET CompanyName = @CompanyName, MobileNo = @MobileNo, IMKey = @IMKey, LicenseKey = @LicenseKey, LicDate = @LicDate, BackupPath = @BackupPath, FromMail = @FromMail, FromPWD = @FromPWD, SmtpHost = @SmtpHost, SmtpPort = @SmtpPort, SSL = @SSL, AutoMailPath = @AutoMailPath WHERE ID = @RecordId"
                Using command As New SqlCommand(query, sqlConnection)
                    command.Parameters.AddWithValue("@CompanyName", Trim(TxtCompany.Text))
                    command.Parameters.AddWithValue("@MobileNo", Trim(TxtMobile.Text))
                    command.Parameters.AddWithValue("@IMKey", Trim(TxtIMKey.Text))
                    command.Parameters.AddWithValue("@LicenseKey", Trim(TxtLicKey.Text))
                    command.Parameters.AddWithValue("@LicDate", decodedString)
                    command.Parameters.AddWithValue("@BackupPath", Trim(TxtBackupPath.Text))
                    command.Parameters.AddWithValue("@FromMail", TxtBxFromMail.Text)
                    command.Parameters.AddWithValue("@FromPWD", Trim(TxtBxFromPwd.Text))
                    command.Parameters.AddWithValue("@SmtpHost", Trim(TxtHost.Text))
                    command.Parameters.AddWithValue("@SmtpPort", Trim(TxtPort.Text))
                    ' SSL is stored as the text "True" or "False", the same form Load copies back
                    ' into CheckBoxSSL.Text.
                    command.Parameters.AddWithValue("@SSL", If(CheckBoxSSL.Checked, "True", "False"))
                    command.Parameters.AddWithValue("@AutoMailPath", TxtAutoMailPath.Text)
                    ' The row to update is identified by the ID of the cached row at
                    ' cacheSettingsTableRowIndex, so the selected company is the one changed.
                    command.Parameters.AddWithValue("@RecordId", cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("ID"))
                    command.ExecuteNonQuery()
                    command.Dispose()
                End Using
                ' Updates the shared IMKey value only after the UPDATE succeeded; an exception
                ' above skips this and all the My.Settings writes.
                IMKey = TxtIMKey.Text
                If ChkAutoBackup.Checked Then
                    ' AutoBackupEnabled is kept as the strings "True"/"False" while
                    ' AutoMailEnabled below uses 1/0. Both are read back through CBool in
                    ' HideUnhideComponents.
                    My.Settings.AutoBackupEnabled = "True"
                Else
                    My.Settings.AutoBackupEnabled = "False"
                End If
                If ChkAutoMail.Checked Then
                    My.Settings.AutoMailEnabled = 1
                Else
                    My.Settings.AutoMailEnabled = 0
                End If

                If ChkUserLogin.CheckState = CheckState.Unchecked Then
                    My.Settings.UserLoginFlag = 0
                Else
                    My.Settings.UserLoginFlag = 1
                End If
                ' For example, "90" minutes is stored as 5400. The box was held at 60 or more by
                ' the LostFocus check, but only if it lost focus with a value below 60 or an empty
                ' string.
                My.Settings.DownloadInterval = Integer.Parse(TxtInterval.Text) * 60
                My.Settings.SetAutoReminderDays = TxtReminderDays.Text
                My.Settings.AutoMailingLimit = TxtAutoMailLimit.Text
                My.Settings.Save()
                My.Settings.Default.Save()
                sqlConnection.Close()
                MessageBox.Show("Company Settings, Mail Settings & DB Settings saved Successfully!!", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show(ex.Message)
            End Try
        End Using
        ' Sits outside the database Using and Try, so DBSettings.txt is rewritten whether or not
        ' the UPDATE succeeded.
        SaveDBSettings()

        Me.Close()

        ' Close raises the Closed handler, which does the same restore, so the main window comes
        ' back maximised either way.
        If FrmIMDataMGR.WindowState = FormWindowState.Minimized Then
            FrmIMDataMGR.WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' The StreamWriter replaces DBSettings.txt on each save. Each line is key=value, in the form
    ''' that Load splits on the first "=" when it reads the file back.
    ''' </summary>
    Private Sub SaveDBSettings()
        Dim filePath As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
        Try
            Using writer As New StreamWriter(filePath)
                writer.WriteLine($"SQLServerName={TxtSQLServer.Text}")
                writer.WriteLine($"InstanceName={TxtInstance.Text}")
                If CmbAuthMode.Text = "Windows Authentication" Then
                    writer.WriteLine("AuthMode=true")
                Else
                    writer.WriteLine("AuthMode=false")
                End If
                writer.WriteLine($"SQLUser={TxtSQLUser.Text}")
                writer.WriteLine($"SQLPwd={TxtSQLPwd.Text}")
                ' Builds server\instance with the catalog fixed to MINONIA1. Integrated Security
                ' follows the auth-mode choice, and the user and password are included in either
                ' mode.
                Dim connString As String = $"Data Source={TxtSQLServer.Text}\{TxtInstance.Text};Initial Catalog=MINONIA1;Integrated Security={If(CmbAuthMode.Text = "Windows Authentication", "true", "false")};User ID={TxtSQLUser.Text};Password={TxtSQLPwd.Text}"
                writer.WriteLine($"MKDB1ConnectionString={connString}")
            End Using
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the checked state into the caption as "True"/"False", which is the text
    ''' HideUnhideComponents tests when the form is next loaded.
    ''' </summary>
    Private Sub CheckBoxSSL_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSSL.CheckedChanged
        If CheckBoxSSL.Checked = True Then
            CheckBoxSSL.Text = True
        Else
            CheckBoxSSL.Text = False
        End If
    End Sub

    ''' <summary>
    ''' The caption shows "True" or "False" to mirror the box; the saved flag itself is written from
    ''' Checked in the save handler.
    ''' </summary>
    Private Sub ChkAutoMail_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAutoMail.CheckedChanged
        If ChkAutoMail.Checked = True Then
            ChkAutoMail.Text = True
        Else
            ChkAutoMail.Text = False
        End If
    End Sub

    Private Sub BtnBackup_Click(sender As Object, e As EventArgs) Handles BtnBackup.Click
        BackupDatabase()
    End Sub

    ''' <summary>
    ''' Starts at the desktop and only replaces the backup path when the user confirms with OK.
    ''' </summary>
    Private Sub BtnBrowseBackupPath_Click(sender As Object, e As EventArgs) Handles BtnBrowseBackupPath.Click
        Dim folderDialog As New FolderBrowserDialog
        With folderDialog
            .Description = "Please Select the Path"
            .SelectedPath = My.Computer.FileSystem.SpecialDirectories.Desktop
            .ShowNewFolderButton = True
        End With
        If folderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtBackupPath.Text = folderDialog.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The name is captured before the fields are cleared. Duplicate-name check and insert use
    ''' separate connections, with the database creation between them. An existing name or a failed
    ''' check leaves through Exit Sub, and the Finally blocks still close the connection.
    ''' </summary>
    Private Sub BtnAddCompany_Click(sender As Object, e As EventArgs) Handles BtnAddCompany.Click
        Dim companyName As String = TxtCompany.Text.Trim()
        TxtCompany.Text = ""
        TxtMobile.Text = ""
        TxtMobile.Text = ""
        TxtLicKey.Text = ""
        TxtBxFromMail.Text = ""
        TxtBxFromPwd.Text = ""
        TxtHost.Text = ""
        TxtPort.Text = ""
        CheckBoxSSL.Checked = False

        ' Check if the company already exists in the Settings table
        Using sqlConnection As New SqlClient.SqlConnection(ConnectionString)
            Try
                sqlConnection.Open()
                Dim query As String = "Select COUNT(*) FROM Settings WHERE CompanyName=@CompanyName"
                Using command As New SqlClient.SqlCommand(query, sqlConnection)
                    command.Parameters.AddWithValue("@CompanyName", companyName)
                    Dim count As Integer = Convert.ToInt32(command.ExecuteScalar())

                    ' Any existing row with the same CompanyName blocks the insert. Only the typed
                    ' name counts, and the comparison follows the server's collation.
                    If count > 0 Then
                        MessageBox.Show("The company already exists in the database.")
                        Exit Sub
                    End If
                End Using
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show(ex.Message)
                Exit Sub
            Finally
                sqlConnection.Close()
            End Try
        End Using

        ' Called only after the duplicate check passed without error.
        Dim dbName As String = CreateDatabase(companyName)

        Using sqlConnection As New SqlClient.SqlConnection(ConnectionString)
            Try
                sqlConnection.Open()
                ' Insert Settings Data into Settings table
                Dim query As String = "INSERT INTO Settings (CompanyName, MobileNo, IMKey, BackupPath, FromMail, FromPWD, SmtpHost, SmtpPort, SSL) VALUES (@CompanyName, @MobileNo, @ImKey, @BackupPath, @FromMail, @FromPWD, @SmtpHost, @SmtpPort, @SSL)"
                Using command As New SqlClient.SqlCommand(query, sqlConnection)
                    ' The mobile, mail, host and port boxes were emptied above, so these
                    ' parameters carry empty strings and SSL is "False". IMKey and BackupPath were
                    ' not cleared and keep what the form showed.
                    command.Parameters.AddWithValue("@CompanyName", companyName)
                    command.Parameters.AddWithValue("@MobileNo", Trim(TxtMobile.Text))
                    command.Parameters.AddWithValue("@ImKey", Trim(TxtIMKey.Text))
                    command.Parameters.AddWithValue("@BackupPath", Trim(TxtBackupPath.Text))
                    command.Parameters.AddWithValue("@FromMail", TxtBxFromMail.Text)
                    command.Parameters.AddWithValue("@FromPWD", Trim(TxtBxFromPwd.Text))
                    command.Parameters.AddWithValue("@SmtpHost", Trim(TxtHost.Text))
                    command.Parameters.AddWithValue("@SmtpPort", Trim(TxtPort.Text))
                    command.Parameters.AddWithValue("@SSL", If(CheckBoxSSL.Checked, "True", "False"))
                    command.ExecuteNonQuery()
                End Using
                MessageBox.Show("New company added successfully.")
                TxtMobile.Text = ""
                TxtMobile.Text = ""
                TxtLicKey.Text = ""
                TxtBackupPath.Text = ""
                TxtBxFromMail.Text = ""
                TxtBxFromPwd.Text = ""
                TxtHost.Text = ""
                TxtPort.Text = ""
                CheckBoxSSL.Checked = False
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show(ex.Message)
            Finally
                sqlConnection.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Puts the four mail-server boxes into editing colours together, so double-clicking any one of
    ''' them marks the whole group.
    ''' </summary>
    Private Sub TxtBxFromMail_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        TxtBxFromMail.BackColor = Color.White
        TxtBxFromMail.ForeColor = Color.FromArgb(0, 0, 64)
        TxtBxFromPwd.BackColor = Color.White
        TxtBxFromPwd.ForeColor = Color.FromArgb(0, 0, 64)
        TxtHost.BackColor = Color.White
        TxtHost.ForeColor = Color.FromArgb(0, 0, 64)
        TxtPort.BackColor = Color.White
        TxtPort.ForeColor = Color.FromArgb(0, 0, 64)
    End Sub

    Private Sub TxtBxFromPwd_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        TxtBxFromMail.BackColor = Color.White
        TxtBxFromMail.ForeColor = Color.FromArgb(0, 0, 64)
        TxtBxFromPwd.BackColor = Color.White
        TxtBxFromPwd.ForeColor = Color.FromArgb(0, 0, 64)
        TxtHost.BackColor = Color.White
        TxtHost.ForeColor = Color.FromArgb(0, 0, 64)
        TxtPort.BackColor = Color.White
        TxtPort.ForeColor = Color.FromArgb(0, 0, 64)
    End Sub

    Private Sub TxtHost_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        TxtBxFromMail.BackColor = Color.White
        TxtBxFromMail.ForeColor = Color.FromArgb(0, 0, 64)
        TxtBxFromPwd.BackColor = Color.White
        TxtBxFromPwd.ForeColor = Color.FromArgb(0, 0, 64)
        TxtHost.BackColor = Color.White
        TxtHost.ForeColor = Color.FromArgb(0, 0, 64)
        TxtPort.BackColor = Color.White
        TxtPort.ForeColor = Color.FromArgb(0, 0, 64)
    End Sub

    Private Sub TxtPort_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        TxtBxFromMail.BackColor = Color.White
        TxtBxFromMail.ForeColor = Color.FromArgb(0, 0, 64)
        TxtBxFromPwd.BackColor = Color.White
        TxtBxFromPwd.ForeColor = Color.FromArgb(0, 0, 64)
        TxtHost.BackColor = Color.White
        TxtHost.ForeColor = Color.FromArgb(0, 0, 64)
        TxtPort.BackColor = Color.White
        TxtPort.ForeColor = Color.FromArgb(0, 0, 64)
    End Sub

    ''' <summary>
    ''' Restores the main form from minimised whenever this dialog closes, including the close from
    ''' the save handler.
    ''' </summary>
    Private Sub FrmAppSettings_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        If FrmIMDataMGR.WindowState = FormWindowState.Minimized Then
            FrmIMDataMGR.WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' Replaces the shared cache before anything reads it. HideUnhideComponents must come after the
    ''' text boxes are filled, because it reads the SSL caption and the cached row.
    ''' </summary>
    Private Async Sub FrmAppSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The null-conditional calls skip clearing when no cache exists yet, as on the first open.
        cacheTableSQL?.Rows.Clear()
        cacheTableSQL?.Columns.Clear()

        cacheTableSQL = Await CacheSettingsAsync()

        If Not cacheTableSQL Is Nothing AndAlso cacheTableSQL.Rows.Count > 0 Then
            LblLicenseDate.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("LicDate").ToString
            TxtCompany.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("CompanyName").ToString
            TxtMobile.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("MobileNo").ToString
            TxtIMKey.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("IMKey").ToString
            TxtBxFromMail.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("FromMail").ToString
            TxtBxFromPwd.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("FromPWD").ToString
            TxtHost.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("SmtpHost").ToString
            TxtPort.Text = cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("SmtpPort").ToString
            CheckBoxSSL.Text = Trim(cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("SSL").ToString)
            TxtBackupPath.Text = Trim(cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("BackupPath").ToString)
            TxtAutoMailPath.Text = Trim(cacheTableSQL.Rows(cacheSettingsTableRowIndex).Item("AutoMailPath").ToString)
            ' Reads the file path of the database behind ConnectionString. In sys.database_files,
            ' type 0 is a data (rows) file, and ExecuteScalar returns the first such row. A
            ' failure is only logged and leaves the label unchanged.
            Dim MKDB1Connection As New SqlConnection(ConnectionString)
            Try
                MKDB1Connection.Open()
                Dim getPathQuery As String = "SELECT physical_name FROM sys.database_files WHERE type = 0"
                Dim command As New SqlCommand(getPathQuery, MKDB1Connection)
                Dim dbPath As String = command.ExecuteScalar().ToString()
                LblDBPath.Text = dbPath
            Catch ex As Exception
                LogError(ex)
            Finally
                MKDB1Connection.Close()
            End Try
        End If
        HideUnhideComponents()

        Dim filePath As String = Path.Combine(Application.StartupPath, "DBSettings.txt")
        If File.Exists(filePath) Then
            Dim settings As New Dictionary(Of String, String)
            For Each line As String In File.ReadLines(filePath)
                ' Splitting into at most two parts keeps "=" inside values. For example,
                ' "MKDB1ConnectionString=Data Source=X\Y;..." gives the key MKDB1ConnectionString
                ' and the whole connection string as its value. A line without "=" is skipped, and
                ' a repeated key keeps its last value.
                Dim keyValue As String() = line.Split(New Char() {"="c}, 2)
                If keyValue.Length = 2 Then
                    settings(keyValue(0).Trim()) = keyValue(1).Trim()
                End If
            Next
            ' Each field falls back to a default when its key is missing from the file. If the
            ' file itself is absent, none of these lines run and the fields keep their designer
            ' values.
            TxtSQLServer.Text = If(settings.ContainsKey("SQLServerName"), settings("SQLServerName"), Environment.MachineName)
            TxtInstance.Text = If(settings.ContainsKey("InstanceName"), settings("InstanceName"), "DORRITRA")
            CmbAuthMode.Text = If(settings.ContainsKey("AuthMode") AndAlso settings("AuthMode") = "true", "Windows Authentication", "SQL Server Authentication")
            TxtSQLUser.Text = If(settings.ContainsKey("SQLUser"), settings("SQLUser"), "sa")
            TxtSQLPwd.Text = If(settings.ContainsKey("SQLPwd"), settings("SQLPwd"), "YOUR_SQL_PASSWORD")
        End If

        ' Sends focus to the backup path when it is empty, otherwise to Save, so pressing Enter
        ' saves straight away.
        If TxtBackupPath.Text = "" Then
            TxtBackupPath.Focus()
        Else
            BtnSaveSettings.Focus()
        End If

        ' Only text boxes placed directly on the form are wired. Boxes inside panels or group
        ' boxes belong to those containers' Controls and get neither the colour change nor the
        ' validation.
        For Each txtBox As TextBox In Me.Controls.OfType(Of TextBox)()
            AddHandler txtBox.GotFocus, AddressOf TextBox_GotFocus
            AddHandler txtBox.LostFocus, AddressOf TextBox_LostFocus
        Next

        ' Lets the form's KeyPress see Enter before the focused control does, which is how Enter
        ' triggers the save.
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Saves only the local flags and closes; the Settings row and DBSettings.txt are not touched.
    ''' Unlike the save button, it stores MultiAccEnabled but not AutoMailEnabled or
    ''' AutoMailingLimit.
    ''' </summary>
    Private Sub LblCloseSettings_Click(sender As Object, e As EventArgs) Handles LblCloseSettings.Click
        If ChkAutoBackup.Checked Then
            My.Settings.AutoBackupEnabled = "True"
        Else
            My.Settings.AutoBackupEnabled = "False"
        End If

        If ChkMultiAcc.Checked Then
            My.Settings.MultiAccEnabled = True
        Else
            My.Settings.MultiAccEnabled = False
        End If

        If ChkUserLogin.CheckState = CheckState.Unchecked Then
            My.Settings.UserLoginFlag = 0
        Else
            My.Settings.UserLoginFlag = 1
        End If

        ' Integer.Parse throws on empty or decimal text, for example "" or "90.5". Nothing catches
        ' the exception here, so the settings after this line are not stored and the form stays
        ' open.
        My.Settings.DownloadInterval = Integer.Parse(TxtInterval.Text) * 60
        My.Settings.SetAutoReminderDays = TxtReminderDays.Text
        My.Settings.Save()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Changes the main form's change-user button at once, before any save. Setting ChkUserLogin in
    ''' HideUnhideComponents during load also raises this.
    ''' </summary>
    Private Sub ChkUserLogin_CheckedChanged(sender As Object, e As EventArgs) Handles ChkUserLogin.CheckedChanged
        If ChkUserLogin.Checked Then
            FrmIMDataMGR.BtnChangeUser.Visible = True
        Else
            FrmIMDataMGR.BtnChangeUser.Visible = False
        End If
    End Sub

    Private Sub LblCloseSettings_MouseHover_1(sender As Object, e As EventArgs) Handles LblCloseSettings.MouseHover
        LblCloseSettings.BackColor = Color.Teal
    End Sub

    Private Sub LblCloseSettings_MouseLeave_1(sender As Object, e As EventArgs) Handles LblCloseSettings.MouseLeave
        LblCloseSettings.BackColor = Color.FromArgb(0, 64, 64)
    End Sub

    ''' <summary>
    ''' Enter anywhere on the form clicks Save, which saves and closes it.
    ''' </summary>
    Private Sub FrmAppSettings_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            BtnSaveSettings.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Tests the application's current ConnectionString, not the server, instance or credentials
    ''' typed on this form. With an empty string it does nothing.
    ''' </summary>
    Private Sub BtnTestConn_Click(sender As Object, e As EventArgs) Handles BtnTestConn.Click
        If ConnectionString <> "" Then
            Try
                Using sqlConnection As New SqlConnection(ConnectionString)
                    sqlConnection.Open()
                    MessageBox.Show("Connection successful!", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    sqlConnection.Close()
                End Using
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show("Connection Failed!", "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        Else
        End If
    End Sub

    ''' <summary>
    ''' Accepts only .htm or .html files, starting in the application folder, and keeps the previous
    ''' path if the dialog is cancelled.
    ''' </summary>
    Private Sub BtnAutoMailPath_Click(sender As Object, e As EventArgs) Handles BtnAutoMailPath.Click
        Dim fileDialog As New OpenFileDialog
        With fileDialog
            .Title = "Please select the File"
            .InitialDirectory = My.Application.Info.DirectoryPath
            .Filter = "HTML Files (*.htm;*.html)|*.htm;*.html"
            .FilterIndex = 1
            .RestoreDirectory = True
        End With
        Using fileDialog
            If fileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                TxtAutoMailPath.Text = fileDialog.FileName
            End If
        End Using
    End Sub
End Class
End Namespace
