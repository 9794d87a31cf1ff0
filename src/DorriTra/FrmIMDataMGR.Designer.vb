Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmIMDataMGR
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.AdminSettingsMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AppSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UtilityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToExcelToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendMailInBulk = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdminSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManageUsersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSelectedRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuRightRow = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ADGV2 = New System.Windows.Forms.DataGridView()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.InformationLabel = New System.Windows.Forms.Label()
        Me.lblUnreadCount = New System.Windows.Forms.Label()
        Me.RBtMonth = New System.Windows.Forms.RadioButton()
        Me.BtnGetIMData = New System.Windows.Forms.Button()
        Me.BtnSaveData = New System.Windows.Forms.Button()
        Me.BtnLoadData = New System.Windows.Forms.Button()
        Me.BtnAddRec = New System.Windows.Forms.Button()
        Me.BtnPrev = New System.Windows.Forms.Button()
        Me.BtnNxt = New System.Windows.Forms.Button()
        Me.BtnMail = New System.Windows.Forms.Button()
        Me.BtnWhatsApp = New System.Windows.Forms.Button()
        Me.BtnStart = New System.Windows.Forms.Button()
        Me.BtnStop = New System.Windows.Forms.Button()
        Me.BtnChangeUser = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.AdminSettingsMenuStrip.SuspendLayout()
        Me.ContextMenuRightRow.SuspendLayout()
        CType(Me.ADGV2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.Teal
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsToolStripMenuItem, Me.UtilityToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1280, 28)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'AdminSettingsMenuStrip
        '
        Me.AdminSettingsMenuStrip.BackColor = System.Drawing.Color.Teal
        Me.AdminSettingsMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AdminSettingsToolStripMenuItem})
        Me.AdminSettingsMenuStrip.Location = New System.Drawing.Point(0, 28)
        Me.AdminSettingsMenuStrip.Name = "AdminSettingsMenuStrip"
        Me.AdminSettingsMenuStrip.Size = New System.Drawing.Size(1280, 28)
        Me.AdminSettingsMenuStrip.TabIndex = 1
        Me.AdminSettingsMenuStrip.Text = "AdminSettingsMenuStrip"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AppSettingsToolStripMenuItem})
        Me.SettingsToolStripMenuItem.ForeColor = System.Drawing.Color.White
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(90, 24)
        Me.SettingsToolStripMenuItem.Text = "Settings"
        '
        'AppSettingsToolStripMenuItem
        '
        Me.AppSettingsToolStripMenuItem.Name = "AppSettingsToolStripMenuItem"
        Me.AppSettingsToolStripMenuItem.Size = New System.Drawing.Size(210, 24)
        Me.AppSettingsToolStripMenuItem.Text = "App Settings"
        '
        'UtilityToolStripMenuItem
        '
        Me.UtilityToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportExcelToolStripMenuItem, Me.ExportToExcelToolStripMenuItem1, Me.SendMailInBulk})
        Me.UtilityToolStripMenuItem.ForeColor = System.Drawing.Color.White
        Me.UtilityToolStripMenuItem.Name = "UtilityToolStripMenuItem"
        Me.UtilityToolStripMenuItem.Size = New System.Drawing.Size(90, 24)
        Me.UtilityToolStripMenuItem.Text = "Utility"
        '
        'ImportExcelToolStripMenuItem
        '
        Me.ImportExcelToolStripMenuItem.Name = "ImportExcelToolStripMenuItem"
        Me.ImportExcelToolStripMenuItem.Size = New System.Drawing.Size(210, 24)
        Me.ImportExcelToolStripMenuItem.Text = "Import Excel"
        '
        'ExportToExcelToolStripMenuItem1
        '
        Me.ExportToExcelToolStripMenuItem1.Name = "ExportToExcelToolStripMenuItem1"
        Me.ExportToExcelToolStripMenuItem1.Size = New System.Drawing.Size(210, 24)
        Me.ExportToExcelToolStripMenuItem1.Text = "Export to Excel"
        '
        'SendMailInBulk
        '
        Me.SendMailInBulk.Name = "SendMailInBulk"
        Me.SendMailInBulk.Size = New System.Drawing.Size(210, 24)
        Me.SendMailInBulk.Text = "Send Mail in Bulk"
        '
        'AdminSettingsToolStripMenuItem
        '
        Me.AdminSettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ManageUsersToolStripMenuItem})
        Me.AdminSettingsToolStripMenuItem.ForeColor = System.Drawing.Color.White
        Me.AdminSettingsToolStripMenuItem.Name = "AdminSettingsToolStripMenuItem"
        Me.AdminSettingsToolStripMenuItem.Size = New System.Drawing.Size(90, 24)
        Me.AdminSettingsToolStripMenuItem.Text = "Admin Settings"
        '
        'ManageUsersToolStripMenuItem
        '
        Me.ManageUsersToolStripMenuItem.Name = "ManageUsersToolStripMenuItem"
        Me.ManageUsersToolStripMenuItem.Size = New System.Drawing.Size(210, 24)
        Me.ManageUsersToolStripMenuItem.Text = "Manage Users"
        '
        'DeleteSelectedRowsToolStripMenuItem
        '
        Me.DeleteSelectedRowsToolStripMenuItem.Name = "DeleteSelectedRowsToolStripMenuItem"
        Me.DeleteSelectedRowsToolStripMenuItem.Size = New System.Drawing.Size(210, 24)
        Me.DeleteSelectedRowsToolStripMenuItem.Text = "Delete Selected Rows"
        '
        'ContextMenuRightRow
        '
        Me.ContextMenuRightRow.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteSelectedRowsToolStripMenuItem})
        Me.ContextMenuRightRow.Name = "ContextMenuRightRow"
        Me.ContextMenuRightRow.Size = New System.Drawing.Size(211, 28)
        '
        'ADGV2
        '
        Me.ADGV2.AllowUserToAddRows = False
        Me.ADGV2.BackgroundColor = System.Drawing.Color.White
        Me.ADGV2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ADGV2.ContextMenuStrip = Me.ContextMenuRightRow
        Me.ADGV2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ADGV2.Location = New System.Drawing.Point(180, 56)
        Me.ADGV2.Name = "ADGV2"
        Me.ADGV2.RowHeadersWidth = 30
        Me.ADGV2.Size = New System.Drawing.Size(1100, 644)
        Me.ADGV2.TabIndex = 3
        '
        'PanelLeft
        '
        Me.PanelLeft.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PanelLeft.Controls.Add(Me.InformationLabel)
        Me.PanelLeft.Controls.Add(Me.lblUnreadCount)
        Me.PanelLeft.Controls.Add(Me.RBtMonth)
        Me.PanelLeft.Controls.Add(Me.BtnGetIMData)
        Me.PanelLeft.Controls.Add(Me.BtnSaveData)
        Me.PanelLeft.Controls.Add(Me.BtnLoadData)
        Me.PanelLeft.Controls.Add(Me.BtnAddRec)
        Me.PanelLeft.Controls.Add(Me.BtnPrev)
        Me.PanelLeft.Controls.Add(Me.BtnNxt)
        Me.PanelLeft.Controls.Add(Me.BtnMail)
        Me.PanelLeft.Controls.Add(Me.BtnWhatsApp)
        Me.PanelLeft.Controls.Add(Me.BtnStart)
        Me.PanelLeft.Controls.Add(Me.BtnStop)
        Me.PanelLeft.Controls.Add(Me.BtnChangeUser)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 56)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(180, 644)
        Me.PanelLeft.TabIndex = 2
        '
        'InformationLabel
        '
        Me.InformationLabel.ForeColor = System.Drawing.Color.White
        Me.InformationLabel.Location = New System.Drawing.Point(6, 6)
        Me.InformationLabel.Name = "InformationLabel"
        Me.InformationLabel.Size = New System.Drawing.Size(168, 70)
        Me.InformationLabel.TabIndex = 0
        Me.InformationLabel.Text = "Logged in as:"
        '
        'lblUnreadCount
        '
        Me.lblUnreadCount.BackColor = System.Drawing.Color.Red
        Me.lblUnreadCount.ForeColor = System.Drawing.Color.White
        Me.lblUnreadCount.Location = New System.Drawing.Point(140, 80)
        Me.lblUnreadCount.Name = "lblUnreadCount"
        Me.lblUnreadCount.Size = New System.Drawing.Size(30, 22)
        Me.lblUnreadCount.TabIndex = 1
        Me.lblUnreadCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblUnreadCount.Visible = False
        '
        'RBtMonth
        '
        Me.RBtMonth.ForeColor = System.Drawing.Color.White
        Me.RBtMonth.Location = New System.Drawing.Point(10, 80)
        Me.RBtMonth.Name = "RBtMonth"
        Me.RBtMonth.Size = New System.Drawing.Size(120, 24)
        Me.RBtMonth.TabIndex = 2
        Me.RBtMonth.Text = "This Month"
        Me.RBtMonth.UseVisualStyleBackColor = True
        '
        'BtnGetIMData
        '
        Me.BtnGetIMData.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnGetIMData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnGetIMData.Location = New System.Drawing.Point(10, 112)
        Me.BtnGetIMData.Name = "BtnGetIMData"
        Me.BtnGetIMData.Size = New System.Drawing.Size(160, 34)
        Me.BtnGetIMData.TabIndex = 3
        Me.BtnGetIMData.Text = "Get Leads"
        Me.BtnGetIMData.UseVisualStyleBackColor = False
        '
        'BtnSaveData
        '
        Me.BtnSaveData.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSaveData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveData.Location = New System.Drawing.Point(10, 152)
        Me.BtnSaveData.Name = "BtnSaveData"
        Me.BtnSaveData.Size = New System.Drawing.Size(160, 34)
        Me.BtnSaveData.TabIndex = 4
        Me.BtnSaveData.Text = "Save Leads"
        Me.BtnSaveData.UseVisualStyleBackColor = False
        '
        'BtnLoadData
        '
        Me.BtnLoadData.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnLoadData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnLoadData.Location = New System.Drawing.Point(10, 192)
        Me.BtnLoadData.Name = "BtnLoadData"
        Me.BtnLoadData.Size = New System.Drawing.Size(160, 34)
        Me.BtnLoadData.TabIndex = 5
        Me.BtnLoadData.Text = "Load Data"
        Me.BtnLoadData.UseVisualStyleBackColor = False
        '
        'BtnAddRec
        '
        Me.BtnAddRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnAddRec.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAddRec.Location = New System.Drawing.Point(10, 232)
        Me.BtnAddRec.Name = "BtnAddRec"
        Me.BtnAddRec.Size = New System.Drawing.Size(160, 34)
        Me.BtnAddRec.TabIndex = 6
        Me.BtnAddRec.Text = "Lead Details"
        Me.BtnAddRec.UseVisualStyleBackColor = False
        '
        'BtnPrev
        '
        Me.BtnPrev.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnPrev.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPrev.Location = New System.Drawing.Point(10, 272)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.Size = New System.Drawing.Size(160, 34)
        Me.BtnPrev.TabIndex = 7
        Me.BtnPrev.Text = "< Prev"
        Me.BtnPrev.UseVisualStyleBackColor = False
        '
        'BtnNxt
        '
        Me.BtnNxt.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnNxt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnNxt.Location = New System.Drawing.Point(10, 312)
        Me.BtnNxt.Name = "BtnNxt"
        Me.BtnNxt.Size = New System.Drawing.Size(160, 34)
        Me.BtnNxt.TabIndex = 8
        Me.BtnNxt.Text = "Next >"
        Me.BtnNxt.UseVisualStyleBackColor = False
        '
        'BtnMail
        '
        Me.BtnMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMail.Location = New System.Drawing.Point(10, 352)
        Me.BtnMail.Name = "BtnMail"
        Me.BtnMail.Size = New System.Drawing.Size(160, 34)
        Me.BtnMail.TabIndex = 9
        Me.BtnMail.Text = "e-Mail"
        Me.BtnMail.UseVisualStyleBackColor = False
        '
        'BtnWhatsApp
        '
        Me.BtnWhatsApp.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnWhatsApp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnWhatsApp.Location = New System.Drawing.Point(10, 392)
        Me.BtnWhatsApp.Name = "BtnWhatsApp"
        Me.BtnWhatsApp.Size = New System.Drawing.Size(160, 34)
        Me.BtnWhatsApp.TabIndex = 10
        Me.BtnWhatsApp.Text = "WhatsApp"
        Me.BtnWhatsApp.UseVisualStyleBackColor = False
        '
        'BtnStart
        '
        Me.BtnStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnStart.Location = New System.Drawing.Point(10, 432)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(160, 34)
        Me.BtnStart.TabIndex = 11
        Me.BtnStart.Text = "Start Auto"
        Me.BtnStart.UseVisualStyleBackColor = False
        '
        'BtnStop
        '
        Me.BtnStop.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnStop.Location = New System.Drawing.Point(10, 472)
        Me.BtnStop.Name = "BtnStop"
        Me.BtnStop.Size = New System.Drawing.Size(160, 34)
        Me.BtnStop.TabIndex = 12
        Me.BtnStop.Text = "Stop Auto"
        Me.BtnStop.UseVisualStyleBackColor = False
        '
        'BtnChangeUser
        '
        Me.BtnChangeUser.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnChangeUser.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnChangeUser.Location = New System.Drawing.Point(10, 512)
        Me.BtnChangeUser.Name = "BtnChangeUser"
        Me.BtnChangeUser.Size = New System.Drawing.Size(160, 34)
        Me.BtnChangeUser.TabIndex = 13
        Me.BtnChangeUser.Text = "Change User"
        Me.BtnChangeUser.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 3600000
        '
        'FrmIMDataMGR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 700)
        Me.Controls.Add(Me.ADGV2)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.AdminSettingsMenuStrip)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmIMDataMGR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorriTra Manager"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.AdminSettingsMenuStrip.ResumeLayout(False)
        Me.AdminSettingsMenuStrip.PerformLayout()
        Me.ContextMenuRightRow.ResumeLayout(False)
        CType(Me.ADGV2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeft.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents AdminSettingsMenuStrip As MenuStrip
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AppSettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UtilityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImportExcelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ExportToExcelToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents SendMailInBulk As ToolStripMenuItem
    Friend WithEvents AdminSettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ManageUsersToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteSelectedRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuRightRow As ContextMenuStrip
    Friend WithEvents ADGV2 As DataGridView
    Friend WithEvents PanelLeft As Panel
    Friend WithEvents InformationLabel As Label
    Friend WithEvents lblUnreadCount As Label
    Friend WithEvents RBtMonth As RadioButton
    Friend WithEvents BtnGetIMData As Button
    Friend WithEvents BtnSaveData As Button
    Friend WithEvents BtnLoadData As Button
    Friend WithEvents BtnAddRec As Button
    Friend WithEvents BtnPrev As Button
    Friend WithEvents BtnNxt As Button
    Friend WithEvents BtnMail As Button
    Friend WithEvents BtnWhatsApp As Button
    Friend WithEvents BtnStart As Button
    Friend WithEvents BtnStop As Button
    Friend WithEvents BtnChangeUser As Button
    Friend WithEvents Timer1 As Timer
End Class
End Namespace
