Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAppSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAppSettings))
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LblCoName = New System.Windows.Forms.Label()
        Me.LblRegMobile = New System.Windows.Forms.Label()
        Me.TxtLicKey = New System.Windows.Forms.TextBox()
        Me.BtnSaveSettings = New System.Windows.Forms.Button()
        Me.BtnBackup = New System.Windows.Forms.Button()
        Me.BtnBrowseBackupPath = New System.Windows.Forms.Button()
        Me.TxtBackupPath = New System.Windows.Forms.TextBox()
        Me.LblKey = New System.Windows.Forms.Label()
        Me.TxtIMKey = New System.Windows.Forms.TextBox()
        Me.LblLicenseDate = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DBSettingsLbl = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckBoxSSL = New System.Windows.Forms.CheckBox()
        Me.LblSSL = New System.Windows.Forms.Label()
        Me.TxtPort = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtHost = New System.Windows.Forms.TextBox()
        Me.LblHost = New System.Windows.Forms.Label()
        Me.TxtBxFromMail = New System.Windows.Forms.TextBox()
        Me.TxtBxFromPwd = New System.Windows.Forms.TextBox()
        Me.LblFrmMail = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxtCompany = New System.Windows.Forms.TextBox()
        Me.TxtMobile = New System.Windows.Forms.TextBox()
        Me.BtnAddCompany = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChkUserLogin = New System.Windows.Forms.CheckBox()
        Me.ChkAutoBackup = New System.Windows.Forms.CheckBox()
        Me.ChkMultiAcc = New System.Windows.Forms.CheckBox()
        Me.BtnTestConn = New System.Windows.Forms.Button()
        Me.BtnAutoMailPath = New System.Windows.Forms.Button()
        Me.LblCloseSettings = New System.Windows.Forms.Label()
        Me.TxtInterval = New System.Windows.Forms.TextBox()
        Me.LblInterval = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblDBPath = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtSQLPwd = New System.Windows.Forms.TextBox()
        Me.TxtSQLUser = New System.Windows.Forms.TextBox()
        Me.CmbAuthMode = New System.Windows.Forms.ComboBox()
        Me.TxtInstance = New System.Windows.Forms.TextBox()
        Me.TxtSQLServer = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtReminderDays = New System.Windows.Forms.TextBox()
        Me.TxtAutoMailPath = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ChkAutoMail = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtAutoMailLimit = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Label9.Location = New System.Drawing.Point(19, 142)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(200, 30)
        Me.Label9.TabIndex = 40
        Me.Label9.Text = "License Valid upto:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCoName
        '
        Me.LblCoName.BackColor = System.Drawing.Color.Transparent
        Me.LblCoName.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCoName.ForeColor = System.Drawing.Color.Transparent
        Me.LblCoName.Location = New System.Drawing.Point(18, 46)
        Me.LblCoName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblCoName.Name = "LblCoName"
        Me.LblCoName.Size = New System.Drawing.Size(200, 30)
        Me.LblCoName.TabIndex = 39
        Me.LblCoName.Text = "Reg. Comp Name:"
        Me.LblCoName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRegMobile
        '
        Me.LblRegMobile.BackColor = System.Drawing.Color.Transparent
        Me.LblRegMobile.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRegMobile.ForeColor = System.Drawing.Color.Transparent
        Me.LblRegMobile.Location = New System.Drawing.Point(19, 93)
        Me.LblRegMobile.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblRegMobile.Name = "LblRegMobile"
        Me.LblRegMobile.Size = New System.Drawing.Size(164, 30)
        Me.LblRegMobile.TabIndex = 37
        Me.LblRegMobile.Text = "Reg. Mobile No:"
        Me.LblRegMobile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtLicKey
        '
        Me.TxtLicKey.BackColor = System.Drawing.Color.Teal
        Me.TxtLicKey.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtLicKey.ForeColor = System.Drawing.Color.White
        Me.TxtLicKey.Location = New System.Drawing.Point(378, 147)
        Me.TxtLicKey.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtLicKey.Multiline = True
        Me.TxtLicKey.Name = "TxtLicKey"
        Me.TxtLicKey.Size = New System.Drawing.Size(220, 32)
        Me.TxtLicKey.TabIndex = 2
        Me.TxtLicKey.TabStop = False
        Me.TxtLicKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'BtnSaveSettings
        '
        Me.BtnSaveSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSaveSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveSettings.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSaveSettings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnSaveSettings.Location = New System.Drawing.Point(1059, 648)
        Me.BtnSaveSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnSaveSettings.Name = "BtnSaveSettings"
        Me.BtnSaveSettings.Size = New System.Drawing.Size(247, 40)
        Me.BtnSaveSettings.TabIndex = 65
        Me.BtnSaveSettings.TabStop = False
        Me.BtnSaveSettings.Text = "Save Settings"
        Me.ToolTip1.SetToolTip(Me.BtnSaveSettings, "Save Settings")
        Me.BtnSaveSettings.UseVisualStyleBackColor = False
        '
        'BtnBackup
        '
        Me.BtnBackup.BackColor = System.Drawing.Color.Teal
        Me.BtnBackup.BackgroundImage = My.Resources.Resources.cloud_download_5760__1_
        Me.BtnBackup.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtnBackup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBackup.Location = New System.Drawing.Point(688, 643)
        Me.BtnBackup.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnBackup.Name = "BtnBackup"
        Me.BtnBackup.Size = New System.Drawing.Size(50, 50)
        Me.BtnBackup.TabIndex = 64
        Me.BtnBackup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnBackup, "Take Database Backup")
        Me.BtnBackup.UseVisualStyleBackColor = False
        '
        'BtnBrowseBackupPath
        '
        Me.BtnBrowseBackupPath.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnBrowseBackupPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBrowseBackupPath.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBrowseBackupPath.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnBrowseBackupPath.Location = New System.Drawing.Point(15, 648)
        Me.BtnBrowseBackupPath.Name = "BtnBrowseBackupPath"
        Me.BtnBrowseBackupPath.Size = New System.Drawing.Size(190, 40)
        Me.BtnBrowseBackupPath.TabIndex = 67
        Me.BtnBrowseBackupPath.Text = "BackupPath"
        Me.ToolTip1.SetToolTip(Me.BtnBrowseBackupPath, "Browse Backup Path")
        Me.BtnBrowseBackupPath.UseVisualStyleBackColor = False
        '
        'TxtBackupPath
        '
        Me.TxtBackupPath.BackColor = System.Drawing.Color.Teal
        Me.TxtBackupPath.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBackupPath.ForeColor = System.Drawing.Color.White
        Me.TxtBackupPath.Location = New System.Drawing.Point(213, 653)
        Me.TxtBackupPath.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtBackupPath.Multiline = True
        Me.TxtBackupPath.Name = "TxtBackupPath"
        Me.TxtBackupPath.Size = New System.Drawing.Size(468, 32)
        Me.TxtBackupPath.TabIndex = 66
        '
        'LblKey
        '
        Me.LblKey.BackColor = System.Drawing.Color.Transparent
        Me.LblKey.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblKey.ForeColor = System.Drawing.Color.Transparent
        Me.LblKey.Location = New System.Drawing.Point(727, 51)
        Me.LblKey.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblKey.Name = "LblKey"
        Me.LblKey.Size = New System.Drawing.Size(163, 30)
        Me.LblKey.TabIndex = 68
        Me.LblKey.Text = "CRM Key:"
        Me.LblKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtIMKey
        '
        Me.TxtIMKey.BackColor = System.Drawing.Color.Teal
        Me.TxtIMKey.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtIMKey.ForeColor = System.Drawing.Color.White
        Me.TxtIMKey.Location = New System.Drawing.Point(912, 56)
        Me.TxtIMKey.Name = "TxtIMKey"
        Me.TxtIMKey.Size = New System.Drawing.Size(396, 32)
        Me.TxtIMKey.TabIndex = 70
        Me.TxtIMKey.TabStop = False
        Me.TxtIMKey.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LblLicenseDate
        '
        Me.LblLicenseDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLicenseDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblLicenseDate.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLicenseDate.ForeColor = System.Drawing.Color.White
        Me.LblLicenseDate.Location = New System.Drawing.Point(233, 146)
        Me.LblLicenseDate.Name = "LblLicenseDate"
        Me.LblLicenseDate.Size = New System.Drawing.Size(140, 33)
        Me.LblLicenseDate.TabIndex = 72
        Me.LblLicenseDate.Text = "Date"
        Me.LblLicenseDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(20, 194)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(1288, 5)
        Me.Label4.TabIndex = 73
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(22, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(1286, 33)
        Me.Label3.TabIndex = 74
        Me.Label3.Text = "Company Settings"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DBSettingsLbl
        '
        Me.DBSettingsLbl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DBSettingsLbl.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DBSettingsLbl.Font = New System.Drawing.Font("Segoe UI", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DBSettingsLbl.ForeColor = System.Drawing.Color.White
        Me.DBSettingsLbl.Location = New System.Drawing.Point(20, 424)
        Me.DBSettingsLbl.Name = "DBSettingsLbl"
        Me.DBSettingsLbl.Size = New System.Drawing.Size(1286, 33)
        Me.DBSettingsLbl.TabIndex = 75
        Me.DBSettingsLbl.Text = "Database Settings"
        Me.DBSettingsLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(22, 215)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(1286, 33)
        Me.Label6.TabIndex = 76
        Me.Label6.Text = "Mail Settings"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBoxSSL
        '
        Me.CheckBoxSSL.AutoSize = True
        Me.CheckBoxSSL.Checked = True
        Me.CheckBoxSSL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSSL.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxSSL.ForeColor = System.Drawing.Color.White
        Me.CheckBoxSSL.Location = New System.Drawing.Point(1011, 308)
        Me.CheckBoxSSL.Name = "CheckBoxSSL"
        Me.CheckBoxSSL.Size = New System.Drawing.Size(65, 27)
        Me.CheckBoxSSL.TabIndex = 86
        Me.CheckBoxSSL.TabStop = False
        Me.CheckBoxSSL.Text = "True"
        Me.CheckBoxSSL.UseVisualStyleBackColor = True
        '
        'LblSSL
        '
        Me.LblSSL.BackColor = System.Drawing.Color.Transparent
        Me.LblSSL.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSSL.ForeColor = System.Drawing.Color.White
        Me.LblSSL.Location = New System.Drawing.Point(902, 304)
        Me.LblSSL.Name = "LblSSL"
        Me.LblSSL.Size = New System.Drawing.Size(100, 31)
        Me.LblSSL.TabIndex = 85
        Me.LblSSL.Text = "SSL Req.:"
        Me.LblSSL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtPort
        '
        Me.TxtPort.BackColor = System.Drawing.Color.Teal
        Me.TxtPort.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtPort.ForeColor = System.Drawing.Color.White
        Me.TxtPort.Location = New System.Drawing.Point(1178, 262)
        Me.TxtPort.Name = "TxtPort"
        Me.TxtPort.Size = New System.Drawing.Size(133, 32)
        Me.TxtPort.TabIndex = 84
        Me.TxtPort.TabStop = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(1060, 264)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(107, 29)
        Me.Label7.TabIndex = 83
        Me.Label7.Text = "Smtp Port:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(24, 311)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(200, 30)
        Me.Label8.TabIndex = 82
        Me.Label8.Text = "Smtp App Pwd:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtHost
        '
        Me.TxtHost.BackColor = System.Drawing.Color.Teal
        Me.TxtHost.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtHost.ForeColor = System.Drawing.Color.White
        Me.TxtHost.Location = New System.Drawing.Point(769, 262)
        Me.TxtHost.Name = "TxtHost"
        Me.TxtHost.Size = New System.Drawing.Size(285, 32)
        Me.TxtHost.TabIndex = 81
        Me.TxtHost.TabStop = False
        '
        'LblHost
        '
        Me.LblHost.BackColor = System.Drawing.Color.Transparent
        Me.LblHost.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblHost.ForeColor = System.Drawing.Color.White
        Me.LblHost.Location = New System.Drawing.Point(627, 263)
        Me.LblHost.Name = "LblHost"
        Me.LblHost.Size = New System.Drawing.Size(163, 30)
        Me.LblHost.TabIndex = 80
        Me.LblHost.Text = "Smtp Host:"
        Me.LblHost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtBxFromMail
        '
        Me.TxtBxFromMail.BackColor = System.Drawing.Color.Teal
        Me.TxtBxFromMail.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtBxFromMail.ForeColor = System.Drawing.Color.White
        Me.TxtBxFromMail.Location = New System.Drawing.Point(233, 263)
        Me.TxtBxFromMail.Name = "TxtBxFromMail"
        Me.TxtBxFromMail.Size = New System.Drawing.Size(365, 32)
        Me.TxtBxFromMail.TabIndex = 79
        Me.TxtBxFromMail.TabStop = False
        '
        'TxtBxFromPwd
        '
        Me.TxtBxFromPwd.BackColor = System.Drawing.Color.Teal
        Me.TxtBxFromPwd.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtBxFromPwd.ForeColor = System.Drawing.Color.White
        Me.TxtBxFromPwd.Location = New System.Drawing.Point(233, 306)
        Me.TxtBxFromPwd.Name = "TxtBxFromPwd"
        Me.TxtBxFromPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtBxFromPwd.Size = New System.Drawing.Size(365, 32)
        Me.TxtBxFromPwd.TabIndex = 78
        Me.TxtBxFromPwd.TabStop = False
        '
        'LblFrmMail
        '
        Me.LblFrmMail.BackColor = System.Drawing.Color.Transparent
        Me.LblFrmMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFrmMail.ForeColor = System.Drawing.Color.White
        Me.LblFrmMail.Location = New System.Drawing.Point(24, 264)
        Me.LblFrmMail.Name = "LblFrmMail"
        Me.LblFrmMail.Size = New System.Drawing.Size(200, 30)
        Me.LblFrmMail.TabIndex = 77
        Me.LblFrmMail.Text = "Smtp Mail ID:"
        Me.LblFrmMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label10.Location = New System.Drawing.Point(15, 395)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(1293, 5)
        Me.Label10.TabIndex = 87
        '
        'TxtCompany
        '
        Me.TxtCompany.BackColor = System.Drawing.Color.White
        Me.TxtCompany.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCompany.ForeColor = System.Drawing.Color.Black
        Me.TxtCompany.Location = New System.Drawing.Point(233, 51)
        Me.TxtCompany.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCompany.Multiline = True
        Me.TxtCompany.Name = "TxtCompany"
        Me.TxtCompany.Size = New System.Drawing.Size(365, 32)
        Me.TxtCompany.TabIndex = 90
        Me.TxtCompany.TabStop = False
        Me.TxtCompany.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtMobile
        '
        Me.TxtMobile.BackColor = System.Drawing.Color.Teal
        Me.TxtMobile.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMobile.ForeColor = System.Drawing.Color.White
        Me.TxtMobile.Location = New System.Drawing.Point(233, 96)
        Me.TxtMobile.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtMobile.Multiline = True
        Me.TxtMobile.Name = "TxtMobile"
        Me.TxtMobile.Size = New System.Drawing.Size(365, 32)
        Me.TxtMobile.TabIndex = 89
        Me.TxtMobile.TabStop = False
        Me.TxtMobile.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'BtnAddCompany
        '
        Me.BtnAddCompany.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnAddCompany.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAddCompany.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddCompany.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnAddCompany.Location = New System.Drawing.Point(602, 142)
        Me.BtnAddCompany.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnAddCompany.Name = "BtnAddCompany"
        Me.BtnAddCompany.Size = New System.Drawing.Size(163, 40)
        Me.BtnAddCompany.TabIndex = 91
        Me.BtnAddCompany.TabStop = False
        Me.BtnAddCompany.Text = "Add New Company"
        Me.BtnAddCompany.UseVisualStyleBackColor = False
        Me.BtnAddCompany.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 200
        '
        'ChkUserLogin
        '
        Me.ChkUserLogin.AutoSize = True
        Me.ChkUserLogin.BackColor = System.Drawing.Color.Transparent
        Me.ChkUserLogin.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.ChkUserLogin.ForeColor = System.Drawing.Color.White
        Me.ChkUserLogin.Location = New System.Drawing.Point(1036, 660)
        Me.ChkUserLogin.Name = "ChkUserLogin"
        Me.ChkUserLogin.Size = New System.Drawing.Size(18, 17)
        Me.ChkUserLogin.TabIndex = 94
        Me.ToolTip1.SetToolTip(Me.ChkUserLogin, "Enable User Login")
        Me.ChkUserLogin.UseVisualStyleBackColor = False
        '
        'ChkAutoBackup
        '
        Me.ChkAutoBackup.AutoSize = True
        Me.ChkAutoBackup.BackColor = System.Drawing.Color.Transparent
        Me.ChkAutoBackup.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.ChkAutoBackup.ForeColor = System.Drawing.Color.White
        Me.ChkAutoBackup.Location = New System.Drawing.Point(747, 661)
        Me.ChkAutoBackup.Name = "ChkAutoBackup"
        Me.ChkAutoBackup.Size = New System.Drawing.Size(18, 17)
        Me.ChkAutoBackup.TabIndex = 96
        Me.ToolTip1.SetToolTip(Me.ChkAutoBackup, "Enable AutoBackup")
        Me.ChkAutoBackup.UseVisualStyleBackColor = False
        '
        'ChkMultiAcc
        '
        Me.ChkMultiAcc.AutoSize = True
        Me.ChkMultiAcc.BackColor = System.Drawing.Color.Transparent
        Me.ChkMultiAcc.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.ChkMultiAcc.ForeColor = System.Drawing.Color.White
        Me.ChkMultiAcc.Location = New System.Drawing.Point(603, 60)
        Me.ChkMultiAcc.Name = "ChkMultiAcc"
        Me.ChkMultiAcc.Size = New System.Drawing.Size(18, 17)
        Me.ChkMultiAcc.TabIndex = 98
        Me.ToolTip1.SetToolTip(Me.ChkMultiAcc, "Enable Multi Acc.")
        Me.ChkMultiAcc.UseVisualStyleBackColor = False
        '
        'BtnTestConn
        '
        Me.BtnTestConn.BackColor = System.Drawing.Color.Teal
        Me.BtnTestConn.BackgroundImage = CType(resources.GetObject("BtnTestConn.BackgroundImage"), System.Drawing.Image)
        Me.BtnTestConn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.BtnTestConn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTestConn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnTestConn.Location = New System.Drawing.Point(1261, 517)
        Me.BtnTestConn.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnTestConn.Name = "BtnTestConn"
        Me.BtnTestConn.Size = New System.Drawing.Size(50, 50)
        Me.BtnTestConn.TabIndex = 114
        Me.BtnTestConn.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnTestConn, "Test Connection")
        Me.BtnTestConn.UseVisualStyleBackColor = False
        '
        'BtnAutoMailPath
        '
        Me.BtnAutoMailPath.BackColor = System.Drawing.Color.Transparent
        Me.BtnAutoMailPath.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnAutoMailPath.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAutoMailPath.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnAutoMailPath.Image = CType(resources.GetObject("BtnAutoMailPath.Image"), System.Drawing.Image)
        Me.BtnAutoMailPath.Location = New System.Drawing.Point(943, 348)
        Me.BtnAutoMailPath.Name = "BtnAutoMailPath"
        Me.BtnAutoMailPath.Size = New System.Drawing.Size(37, 33)
        Me.BtnAutoMailPath.TabIndex = 119
        Me.ToolTip1.SetToolTip(Me.BtnAutoMailPath, "Browse Mail Templage")
        Me.BtnAutoMailPath.UseVisualStyleBackColor = False
        '
        'LblCloseSettings
        '
        Me.LblCloseSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCloseSettings.ForeColor = System.Drawing.Color.White
        Me.LblCloseSettings.Location = New System.Drawing.Point(1308, -5)
        Me.LblCloseSettings.Name = "LblCloseSettings"
        Me.LblCloseSettings.Size = New System.Drawing.Size(25, 30)
        Me.LblCloseSettings.TabIndex = 95
        Me.LblCloseSettings.Text = "X"
        Me.LblCloseSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TxtInterval
        '
        Me.TxtInterval.BackColor = System.Drawing.Color.Teal
        Me.TxtInterval.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtInterval.ForeColor = System.Drawing.Color.White
        Me.TxtInterval.Location = New System.Drawing.Point(912, 100)
        Me.TxtInterval.Name = "TxtInterval"
        Me.TxtInterval.Size = New System.Drawing.Size(90, 32)
        Me.TxtInterval.TabIndex = 100
        Me.TxtInterval.TabStop = False
        Me.TxtInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LblInterval
        '
        Me.LblInterval.BackColor = System.Drawing.Color.Transparent
        Me.LblInterval.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblInterval.ForeColor = System.Drawing.Color.Transparent
        Me.LblInterval.Location = New System.Drawing.Point(728, 98)
        Me.LblInterval.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblInterval.Name = "LblInterval"
        Me.LblInterval.Size = New System.Drawing.Size(173, 30)
        Me.LblInterval.TabIndex = 99
        Me.LblInterval.Text = "Download in Min.:"
        Me.LblInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(16, 636)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1293, 5)
        Me.Label1.TabIndex = 102
        '
        'LblDBPath
        '
        Me.LblDBPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblDBPath.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblDBPath.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDBPath.ForeColor = System.Drawing.Color.White
        Me.LblDBPath.Location = New System.Drawing.Point(734, 588)
        Me.LblDBPath.Name = "LblDBPath"
        Me.LblDBPath.Size = New System.Drawing.Size(577, 33)
        Me.LblDBPath.TabIndex = 113
        Me.LblDBPath.Text = "Database Path"
        Me.LblDBPath.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.White
        Me.Label15.Location = New System.Drawing.Point(730, 533)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(163, 30)
        Me.Label15.TabIndex = 112
        Me.Label15.Text = "SQL Password"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.White
        Me.Label14.Location = New System.Drawing.Point(730, 476)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(163, 30)
        Me.Label14.TabIndex = 111
        Me.Label14.Text = "SQL UserName"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(20, 590)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(200, 30)
        Me.Label13.TabIndex = 110
        Me.Label13.Text = "Authentication Mode"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(20, 532)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(200, 30)
        Me.Label12.TabIndex = 109
        Me.Label12.Text = "SQL Instance Name"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(20, 472)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(200, 30)
        Me.Label2.TabIndex = 108
        Me.Label2.Text = "SQL Server Name"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtSQLPwd
        '
        Me.TxtSQLPwd.BackColor = System.Drawing.Color.Teal
        Me.TxtSQLPwd.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtSQLPwd.ForeColor = System.Drawing.Color.White
        Me.TxtSQLPwd.Location = New System.Drawing.Point(912, 531)
        Me.TxtSQLPwd.Name = "TxtSQLPwd"
        Me.TxtSQLPwd.Size = New System.Drawing.Size(344, 32)
        Me.TxtSQLPwd.TabIndex = 107
        Me.TxtSQLPwd.TabStop = False
        Me.TxtSQLPwd.UseSystemPasswordChar = True
        '
        'TxtSQLUser
        '
        Me.TxtSQLUser.BackColor = System.Drawing.Color.Teal
        Me.TxtSQLUser.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtSQLUser.ForeColor = System.Drawing.Color.White
        Me.TxtSQLUser.Location = New System.Drawing.Point(912, 474)
        Me.TxtSQLUser.Name = "TxtSQLUser"
        Me.TxtSQLUser.Size = New System.Drawing.Size(399, 32)
        Me.TxtSQLUser.TabIndex = 106
        Me.TxtSQLUser.TabStop = False
        '
        'CmbAuthMode
        '
        Me.CmbAuthMode.BackColor = System.Drawing.Color.Teal
        Me.CmbAuthMode.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.CmbAuthMode.ForeColor = System.Drawing.Color.White
        Me.CmbAuthMode.FormattingEnabled = True
        Me.CmbAuthMode.Items.AddRange(New Object() {"Windows Authentication", "SQL Server Authentication"})
        Me.CmbAuthMode.Location = New System.Drawing.Point(236, 586)
        Me.CmbAuthMode.Name = "CmbAuthMode"
        Me.CmbAuthMode.Size = New System.Drawing.Size(365, 33)
        Me.CmbAuthMode.TabIndex = 105
        Me.CmbAuthMode.TabStop = False
        Me.CmbAuthMode.Text = "Windows Authentication"
        '
        'TxtInstance
        '
        Me.TxtInstance.BackColor = System.Drawing.Color.Teal
        Me.TxtInstance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtInstance.ForeColor = System.Drawing.Color.White
        Me.TxtInstance.Location = New System.Drawing.Point(236, 527)
        Me.TxtInstance.Name = "TxtInstance"
        Me.TxtInstance.Size = New System.Drawing.Size(365, 32)
        Me.TxtInstance.TabIndex = 104
        Me.TxtInstance.TabStop = False
        '
        'TxtSQLServer
        '
        Me.TxtSQLServer.BackColor = System.Drawing.Color.Teal
        Me.TxtSQLServer.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtSQLServer.ForeColor = System.Drawing.Color.White
        Me.TxtSQLServer.Location = New System.Drawing.Point(236, 472)
        Me.TxtSQLServer.Name = "TxtSQLServer"
        Me.TxtSQLServer.Size = New System.Drawing.Size(365, 32)
        Me.TxtSQLServer.TabIndex = 103
        Me.TxtSQLServer.TabStop = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(1019, 100)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(204, 30)
        Me.Label5.TabIndex = 115
        Me.Label5.Text = "Set Reminder in Days:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtReminderDays
        '
        Me.TxtReminderDays.BackColor = System.Drawing.Color.Teal
        Me.TxtReminderDays.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtReminderDays.ForeColor = System.Drawing.Color.White
        Me.TxtReminderDays.Location = New System.Drawing.Point(1218, 100)
        Me.TxtReminderDays.Name = "TxtReminderDays"
        Me.TxtReminderDays.Size = New System.Drawing.Size(90, 32)
        Me.TxtReminderDays.TabIndex = 116
        Me.TxtReminderDays.TabStop = False
        Me.TxtReminderDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxtAutoMailPath
        '
        Me.TxtAutoMailPath.BackColor = System.Drawing.Color.Teal
        Me.TxtAutoMailPath.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold)
        Me.TxtAutoMailPath.ForeColor = System.Drawing.Color.White
        Me.TxtAutoMailPath.Location = New System.Drawing.Point(233, 348)
        Me.TxtAutoMailPath.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtAutoMailPath.Multiline = True
        Me.TxtAutoMailPath.Name = "TxtAutoMailPath"
        Me.TxtAutoMailPath.Size = New System.Drawing.Size(705, 32)
        Me.TxtAutoMailPath.TabIndex = 118
        Me.TxtAutoMailPath.TabStop = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(24, 350)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(200, 30)
        Me.Label11.TabIndex = 117
        Me.Label11.Text = "Auto Mail Template"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkAutoMail
        '
        Me.ChkAutoMail.AutoSize = True
        Me.ChkAutoMail.Checked = True
        Me.ChkAutoMail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAutoMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkAutoMail.ForeColor = System.Drawing.Color.White
        Me.ChkAutoMail.Location = New System.Drawing.Point(799, 305)
        Me.ChkAutoMail.Name = "ChkAutoMail"
        Me.ChkAutoMail.Size = New System.Drawing.Size(65, 27)
        Me.ChkAutoMail.TabIndex = 121
        Me.ChkAutoMail.TabStop = False
        Me.ChkAutoMail.Text = "True"
        Me.ChkAutoMail.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.White
        Me.Label16.Location = New System.Drawing.Point(627, 302)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(150, 31)
        Me.Label16.TabIndex = 120
        Me.Label16.Text = "Send Auto Mail:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtAutoMailLimit
        '
        Me.TxtAutoMailLimit.BackColor = System.Drawing.Color.Teal
        Me.TxtAutoMailLimit.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtAutoMailLimit.ForeColor = System.Drawing.Color.White
        Me.TxtAutoMailLimit.Location = New System.Drawing.Point(1178, 348)
        Me.TxtAutoMailLimit.Name = "TxtAutoMailLimit"
        Me.TxtAutoMailLimit.Size = New System.Drawing.Size(128, 32)
        Me.TxtAutoMailLimit.TabIndex = 123
        Me.TxtAutoMailLimit.TabStop = False
        Me.TxtAutoMailLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold)
        Me.Label17.ForeColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(1007, 349)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(173, 30)
        Me.Label17.TabIndex = 122
        Me.Label17.Text = "Auto Mailing Limit"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmAppSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1330, 700)
        Me.Controls.Add(Me.TxtAutoMailLimit)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.ChkAutoMail)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.BtnAutoMailPath)
        Me.Controls.Add(Me.TxtAutoMailPath)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxtReminderDays)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.BtnTestConn)
        Me.Controls.Add(Me.LblDBPath)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtSQLPwd)
        Me.Controls.Add(Me.TxtSQLUser)
        Me.Controls.Add(Me.CmbAuthMode)
        Me.Controls.Add(Me.TxtInstance)
        Me.Controls.Add(Me.TxtSQLServer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtInterval)
        Me.Controls.Add(Me.ChkMultiAcc)
        Me.Controls.Add(Me.ChkAutoBackup)
        Me.Controls.Add(Me.LblCloseSettings)
        Me.Controls.Add(Me.ChkUserLogin)
        Me.Controls.Add(Me.BtnAddCompany)
        Me.Controls.Add(Me.TxtCompany)
        Me.Controls.Add(Me.TxtMobile)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.CheckBoxSSL)
        Me.Controls.Add(Me.LblSSL)
        Me.Controls.Add(Me.TxtPort)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtHost)
        Me.Controls.Add(Me.LblHost)
        Me.Controls.Add(Me.TxtBxFromMail)
        Me.Controls.Add(Me.TxtBxFromPwd)
        Me.Controls.Add(Me.LblFrmMail)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.DBSettingsLbl)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LblLicenseDate)
        Me.Controls.Add(Me.TxtIMKey)
        Me.Controls.Add(Me.LblKey)
        Me.Controls.Add(Me.BtnBrowseBackupPath)
        Me.Controls.Add(Me.TxtBackupPath)
        Me.Controls.Add(Me.BtnSaveSettings)
        Me.Controls.Add(Me.BtnBackup)
        Me.Controls.Add(Me.TxtLicKey)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.LblCoName)
        Me.Controls.Add(Me.LblRegMobile)
        Me.Controls.Add(Me.LblInterval)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmAppSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorriTra Manager -  App Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label9 As Label
    Friend WithEvents LblCoName As Label
    Friend WithEvents LblRegMobile As Label
    Friend WithEvents TxtLicKey As TextBox
    Friend WithEvents BtnSaveSettings As Button
    Friend WithEvents BtnBackup As Button
    Friend WithEvents BtnBrowseBackupPath As Button
    Friend WithEvents TxtBackupPath As TextBox
    Friend WithEvents LblKey As Label
    Friend WithEvents TxtIMKey As TextBox
    Friend WithEvents LblLicenseDate As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents DBSettingsLbl As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents CheckBoxSSL As CheckBox
    Friend WithEvents LblSSL As Label
    Friend WithEvents TxtPort As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtHost As TextBox
    Friend WithEvents LblHost As Label
    Friend WithEvents TxtBxFromMail As TextBox
    Friend WithEvents TxtBxFromPwd As TextBox
    Friend WithEvents LblFrmMail As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TxtCompany As TextBox
    Friend WithEvents TxtMobile As TextBox
    Friend WithEvents BtnAddCompany As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ChkUserLogin As CheckBox
    Friend WithEvents LblCloseSettings As Label
    Friend WithEvents ChkAutoBackup As CheckBox
    Friend WithEvents ChkMultiAcc As CheckBox
    Friend WithEvents TxtInterval As TextBox
    Friend WithEvents LblInterval As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents BtnTestConn As Button
    Friend WithEvents LblDBPath As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtSQLPwd As TextBox
    Friend WithEvents TxtSQLUser As TextBox
    Friend WithEvents CmbAuthMode As ComboBox
    Friend WithEvents TxtInstance As TextBox
    Friend WithEvents TxtSQLServer As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtReminderDays As TextBox
    Friend WithEvents TxtAutoMailPath As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents BtnAutoMailPath As Button
    Friend WithEvents ChkAutoMail As CheckBox
    Friend WithEvents Label16 As Label
    Friend WithEvents TxtAutoMailLimit As TextBox
    Friend WithEvents Label17 As Label
End Class
End Namespace
