Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSendMail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSendMail))
        Me.LblToMail = New System.Windows.Forms.Label()
        Me.LblAttach = New System.Windows.Forms.Label()
        Me.TxtBxToMail = New System.Windows.Forms.TextBox()
        Me.BtnSaveMailSettings = New System.Windows.Forms.Button()
        Me.BtnSendMail = New System.Windows.Forms.Button()
        Me.TxtBxSubject = New System.Windows.Forms.TextBox()
        Me.LblSubject = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TxtBxFilePath = New System.Windows.Forms.TextBox()
        Me.BtnAttacheFile = New System.Windows.Forms.Button()
        Me.BtnSendBulkMail = New System.Windows.Forms.Button()
        Me.BtnAttacheMail = New System.Windows.Forms.Button()
        Me.TxtBxMailPath = New System.Windows.Forms.TextBox()
        Me.LblMailTemplate = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LblCloseSendMail = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LblToMail
        '
        Me.LblToMail.BackColor = System.Drawing.Color.Transparent
        Me.LblToMail.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblToMail.ForeColor = System.Drawing.Color.Transparent
        Me.LblToMail.Location = New System.Drawing.Point(12, 44)
        Me.LblToMail.Name = "LblToMail"
        Me.LblToMail.Size = New System.Drawing.Size(124, 31)
        Me.LblToMail.TabIndex = 1
        Me.LblToMail.Text = "To Mail ID:"
        Me.LblToMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblAttach
        '
        Me.LblAttach.BackColor = System.Drawing.Color.Transparent
        Me.LblAttach.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAttach.ForeColor = System.Drawing.Color.Transparent
        Me.LblAttach.Location = New System.Drawing.Point(15, 185)
        Me.LblAttach.Name = "LblAttach"
        Me.LblAttach.Size = New System.Drawing.Size(151, 31)
        Me.LblAttach.TabIndex = 3
        Me.LblAttach.Text = "Attachment/ s"
        Me.LblAttach.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtBxToMail
        '
        Me.TxtBxToMail.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBxToMail.Location = New System.Drawing.Point(172, 45)
        Me.TxtBxToMail.Multiline = True
        Me.TxtBxToMail.Name = "TxtBxToMail"
        Me.TxtBxToMail.Size = New System.Drawing.Size(821, 30)
        Me.TxtBxToMail.TabIndex = 11
        '
        'BtnSaveMailSettings
        '
        Me.BtnSaveMailSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSaveMailSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveMailSettings.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSaveMailSettings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnSaveMailSettings.Location = New System.Drawing.Point(92, 318)
        Me.BtnSaveMailSettings.Name = "BtnSaveMailSettings"
        Me.BtnSaveMailSettings.Size = New System.Drawing.Size(351, 34)
        Me.BtnSaveMailSettings.TabIndex = 12
        Me.BtnSaveMailSettings.Text = "Save Mail Settings"
        Me.ToolTip1.SetToolTip(Me.BtnSaveMailSettings, "Save Mail Settings")
        Me.BtnSaveMailSettings.UseVisualStyleBackColor = False
        '
        'BtnSendMail
        '
        Me.BtnSendMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSendMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSendMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSendMail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnSendMail.Location = New System.Drawing.Point(558, 318)
        Me.BtnSendMail.Name = "BtnSendMail"
        Me.BtnSendMail.Size = New System.Drawing.Size(351, 34)
        Me.BtnSendMail.TabIndex = 13
        Me.BtnSendMail.Text = "Send e-Mail"
        Me.ToolTip1.SetToolTip(Me.BtnSendMail, "Send e-Mail")
        Me.BtnSendMail.UseVisualStyleBackColor = False
        '
        'TxtBxSubject
        '
        Me.TxtBxSubject.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBxSubject.Location = New System.Drawing.Point(172, 90)
        Me.TxtBxSubject.Multiline = True
        Me.TxtBxSubject.Name = "TxtBxSubject"
        Me.TxtBxSubject.Size = New System.Drawing.Size(821, 30)
        Me.TxtBxSubject.TabIndex = 37
        '
        'LblSubject
        '
        Me.LblSubject.BackColor = System.Drawing.Color.Transparent
        Me.LblSubject.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSubject.ForeColor = System.Drawing.Color.Transparent
        Me.LblSubject.Location = New System.Drawing.Point(12, 89)
        Me.LblSubject.Name = "LblSubject"
        Me.LblSubject.Size = New System.Drawing.Size(124, 31)
        Me.LblSubject.TabIndex = 36
        Me.LblSubject.Text = "Subject"
        Me.LblSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TxtBxFilePath
        '
        Me.TxtBxFilePath.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBxFilePath.Location = New System.Drawing.Point(172, 186)
        Me.TxtBxFilePath.Multiline = True
        Me.TxtBxFilePath.Name = "TxtBxFilePath"
        Me.TxtBxFilePath.Size = New System.Drawing.Size(780, 118)
        Me.TxtBxFilePath.TabIndex = 38
        '
        'BtnAttacheFile
        '
        Me.BtnAttacheFile.BackColor = System.Drawing.Color.Transparent
        Me.BtnAttacheFile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnAttacheFile.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAttacheFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnAttacheFile.Image = CType(resources.GetObject("BtnAttacheFile.Image"), System.Drawing.Image)
        Me.BtnAttacheFile.Location = New System.Drawing.Point(958, 185)
        Me.BtnAttacheFile.Name = "BtnAttacheFile"
        Me.BtnAttacheFile.Size = New System.Drawing.Size(37, 33)
        Me.BtnAttacheFile.TabIndex = 39
        Me.ToolTip1.SetToolTip(Me.BtnAttacheFile, "Browse Attachment")
        Me.BtnAttacheFile.UseVisualStyleBackColor = False
        '
        'BtnSendBulkMail
        '
        Me.BtnSendBulkMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSendBulkMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSendBulkMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSendBulkMail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnSendBulkMail.Location = New System.Drawing.Point(932, 318)
        Me.BtnSendBulkMail.Name = "BtnSendBulkMail"
        Me.BtnSendBulkMail.Size = New System.Drawing.Size(64, 34)
        Me.BtnSendBulkMail.TabIndex = 40
        Me.BtnSendBulkMail.Text = "Send e-Mail Bulk"
        Me.BtnSendBulkMail.UseVisualStyleBackColor = False
        '
        'BtnAttacheMail
        '
        Me.BtnAttacheMail.BackColor = System.Drawing.Color.Transparent
        Me.BtnAttacheMail.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BtnAttacheMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAttacheMail.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnAttacheMail.Image = CType(resources.GetObject("BtnAttacheMail.Image"), System.Drawing.Image)
        Me.BtnAttacheMail.Location = New System.Drawing.Point(958, 136)
        Me.BtnAttacheMail.Name = "BtnAttacheMail"
        Me.BtnAttacheMail.Size = New System.Drawing.Size(37, 33)
        Me.BtnAttacheMail.TabIndex = 43
        Me.ToolTip1.SetToolTip(Me.BtnAttacheMail, "Browse Mail Templage")
        Me.BtnAttacheMail.UseVisualStyleBackColor = False
        '
        'TxtBxMailPath
        '
        Me.TxtBxMailPath.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBxMailPath.Location = New System.Drawing.Point(172, 137)
        Me.TxtBxMailPath.Multiline = True
        Me.TxtBxMailPath.Name = "TxtBxMailPath"
        Me.TxtBxMailPath.Size = New System.Drawing.Size(780, 30)
        Me.TxtBxMailPath.TabIndex = 42
        '
        'LblMailTemplate
        '
        Me.LblMailTemplate.BackColor = System.Drawing.Color.Transparent
        Me.LblMailTemplate.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMailTemplate.ForeColor = System.Drawing.Color.Transparent
        Me.LblMailTemplate.Location = New System.Drawing.Point(15, 137)
        Me.LblMailTemplate.Name = "LblMailTemplate"
        Me.LblMailTemplate.Size = New System.Drawing.Size(134, 31)
        Me.LblMailTemplate.TabIndex = 41
        Me.LblMailTemplate.Text = "Mail Template"
        Me.LblMailTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCloseSendMail
        '
        Me.LblCloseSendMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCloseSendMail.ForeColor = System.Drawing.Color.White
        Me.LblCloseSendMail.Location = New System.Drawing.Point(991, 1)
        Me.LblCloseSendMail.Name = "LblCloseSendMail"
        Me.LblCloseSendMail.Size = New System.Drawing.Size(23, 25)
        Me.LblCloseSendMail.TabIndex = 55
        Me.LblCloseSendMail.Text = "X"
        Me.LblCloseSendMail.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmSendMail
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1015, 363)
        Me.Controls.Add(Me.LblCloseSendMail)
        Me.Controls.Add(Me.BtnAttacheMail)
        Me.Controls.Add(Me.TxtBxMailPath)
        Me.Controls.Add(Me.LblMailTemplate)
        Me.Controls.Add(Me.BtnSendBulkMail)
        Me.Controls.Add(Me.BtnAttacheFile)
        Me.Controls.Add(Me.TxtBxFilePath)
        Me.Controls.Add(Me.TxtBxSubject)
        Me.Controls.Add(Me.LblSubject)
        Me.Controls.Add(Me.BtnSendMail)
        Me.Controls.Add(Me.BtnSaveMailSettings)
        Me.Controls.Add(Me.TxtBxToMail)
        Me.Controls.Add(Me.LblAttach)
        Me.Controls.Add(Me.LblToMail)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmSendMail"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorriTra Manager - Send mail"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblToMail As Label
    Friend WithEvents LblAttach As Label
    Friend WithEvents TxtBxToMail As TextBox
    Friend WithEvents BtnSaveMailSettings As Button
    Friend WithEvents BtnSendMail As Button
    Friend WithEvents TxtBxSubject As TextBox
    Friend WithEvents LblSubject As Label
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents TxtBxFilePath As TextBox
    Friend WithEvents BtnAttacheFile As Button
    Friend WithEvents BtnSendBulkMail As Button
    Friend WithEvents BtnAttacheMail As Button
    Friend WithEvents TxtBxMailPath As TextBox
    Friend WithEvents LblMailTemplate As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents LblCloseSendMail As Label
End Class
End Namespace
