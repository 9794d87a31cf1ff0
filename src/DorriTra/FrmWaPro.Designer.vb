Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWaPro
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWaPro))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnGetQRCode = New System.Windows.Forms.Button()
        Me.btnGetState = New System.Windows.Forms.Button()
        Me.BtnDisconnect = New System.Windows.Forms.Button()
        Me.TxtAttchPath = New System.Windows.Forms.TextBox()
        Me.RichTxtWaProMsg = New System.Windows.Forms.RichTextBox()
        Me.btnRestartWaProService = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.LblStatusMsg = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtnSaveWaPro = New System.Windows.Forms.Button()
        Me.LblConnecteTo = New System.Windows.Forms.Label()
        Me.TxtSelectedNumber = New System.Windows.Forms.TextBox()
        Me.LblSpinner = New System.Windows.Forms.Label()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.BtnSendWaProMsg = New System.Windows.Forms.Button()
        Me.BtnAttchMsg = New System.Windows.Forms.Button()
        Me.BtnAttachment = New System.Windows.Forms.Button()
        Me.LblBrowse = New System.Windows.Forms.Label()
        Me.LblWaProServer = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(10, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(362, 326)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'btnGetQRCode
        '
        Me.btnGetQRCode.BackColor = System.Drawing.Color.Teal
        Me.btnGetQRCode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGetQRCode.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnGetQRCode.ForeColor = System.Drawing.Color.Transparent
        Me.btnGetQRCode.Location = New System.Drawing.Point(91, 524)
        Me.btnGetQRCode.Name = "btnGetQRCode"
        Me.btnGetQRCode.Size = New System.Drawing.Size(199, 34)
        Me.btnGetQRCode.TabIndex = 10
        Me.btnGetQRCode.Text = "Get QR Code"
        Me.btnGetQRCode.UseVisualStyleBackColor = False
        Me.btnGetQRCode.Visible = False
        '
        'btnGetState
        '
        Me.btnGetState.BackColor = System.Drawing.Color.Teal
        Me.btnGetState.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGetState.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnGetState.ForeColor = System.Drawing.Color.Transparent
        Me.btnGetState.Location = New System.Drawing.Point(91, 574)
        Me.btnGetState.Name = "btnGetState"
        Me.btnGetState.Size = New System.Drawing.Size(199, 34)
        Me.btnGetState.TabIndex = 11
        Me.btnGetState.Text = "Connection State"
        Me.btnGetState.UseVisualStyleBackColor = False
        Me.btnGetState.Visible = False
        '
        'BtnDisconnect
        '
        Me.BtnDisconnect.BackColor = System.Drawing.Color.Teal
        Me.BtnDisconnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnDisconnect.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.BtnDisconnect.ForeColor = System.Drawing.Color.Transparent
        Me.BtnDisconnect.Location = New System.Drawing.Point(91, 376)
        Me.BtnDisconnect.Name = "BtnDisconnect"
        Me.BtnDisconnect.Size = New System.Drawing.Size(199, 34)
        Me.BtnDisconnect.TabIndex = 6
        Me.BtnDisconnect.Text = "Disconnect"
        Me.BtnDisconnect.UseVisualStyleBackColor = False
        Me.BtnDisconnect.Visible = False
        '
        'TxtAttchPath
        '
        Me.TxtAttchPath.BackColor = System.Drawing.Color.PapayaWhip
        Me.TxtAttchPath.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TxtAttchPath.ForeColor = System.Drawing.Color.DarkGreen
        Me.TxtAttchPath.Location = New System.Drawing.Point(391, 582)
        Me.TxtAttchPath.Multiline = True
        Me.TxtAttchPath.Name = "TxtAttchPath"
        Me.TxtAttchPath.Size = New System.Drawing.Size(828, 30)
        Me.TxtAttchPath.TabIndex = 2
        '
        'RichTxtWaProMsg
        '
        Me.RichTxtWaProMsg.BackColor = System.Drawing.Color.PapayaWhip
        Me.RichTxtWaProMsg.Font = New System.Drawing.Font("Segoe UI Semibold", 13.0!, System.Drawing.FontStyle.Bold)
        Me.RichTxtWaProMsg.ForeColor = System.Drawing.Color.Black
        Me.RichTxtWaProMsg.Location = New System.Drawing.Point(391, 73)
        Me.RichTxtWaProMsg.Name = "RichTxtWaProMsg"
        Me.RichTxtWaProMsg.Size = New System.Drawing.Size(828, 503)
        Me.RichTxtWaProMsg.TabIndex = 1
        Me.RichTxtWaProMsg.Text = ""
        '
        'btnRestartWaProService
        '
        Me.btnRestartWaProService.BackColor = System.Drawing.Color.Teal
        Me.btnRestartWaProService.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRestartWaProService.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.btnRestartWaProService.ForeColor = System.Drawing.Color.Transparent
        Me.btnRestartWaProService.Location = New System.Drawing.Point(91, 426)
        Me.btnRestartWaProService.Name = "btnRestartWaProService"
        Me.btnRestartWaProService.Size = New System.Drawing.Size(199, 34)
        Me.btnRestartWaProService.TabIndex = 7
        Me.btnRestartWaProService.Text = "Restart Service"
        Me.btnRestartWaProService.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Lime
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 641)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(1228, 28)
        Me.ProgressBar1.TabIndex = 10
        '
        'LblStatusMsg
        '
        Me.LblStatusMsg.BackColor = System.Drawing.Color.Transparent
        Me.LblStatusMsg.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblStatusMsg.Font = New System.Drawing.Font("Segoe UI Semibold", 14.0!, System.Drawing.FontStyle.Bold)
        Me.LblStatusMsg.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.LblStatusMsg.Location = New System.Drawing.Point(439, 14)
        Me.LblStatusMsg.Name = "LblStatusMsg"
        Me.LblStatusMsg.Size = New System.Drawing.Size(780, 50)
        Me.LblStatusMsg.TabIndex = 11
        Me.LblStatusMsg.Text = "Status"
        Me.LblStatusMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LblWaProServer)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.btnGetQRCode)
        Me.Panel1.Controls.Add(Me.btnGetState)
        Me.Panel1.Controls.Add(Me.BtnDisconnect)
        Me.Panel1.Controls.Add(Me.BtnSaveWaPro)
        Me.Panel1.Controls.Add(Me.btnRestartWaProService)
        Me.Panel1.Controls.Add(Me.LblConnecteTo)
        Me.Panel1.Location = New System.Drawing.Point(2, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(383, 648)
        Me.Panel1.TabIndex = 13
        '
        'BtnSaveWaPro
        '
        Me.BtnSaveWaPro.BackColor = System.Drawing.Color.Teal
        Me.BtnSaveWaPro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveWaPro.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.BtnSaveWaPro.ForeColor = System.Drawing.Color.Transparent
        Me.BtnSaveWaPro.Location = New System.Drawing.Point(91, 475)
        Me.BtnSaveWaPro.Name = "BtnSaveWaPro"
        Me.BtnSaveWaPro.Size = New System.Drawing.Size(199, 34)
        Me.BtnSaveWaPro.TabIndex = 9
        Me.BtnSaveWaPro.Text = "Save WaPro Settings"
        Me.BtnSaveWaPro.UseVisualStyleBackColor = False
        Me.BtnSaveWaPro.Visible = False
        '
        'LblConnecteTo
        '
        Me.LblConnecteTo.BackColor = System.Drawing.Color.Transparent
        Me.LblConnecteTo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblConnecteTo.Font = New System.Drawing.Font("Segoe UI Semibold", 14.0!, System.Drawing.FontStyle.Bold)
        Me.LblConnecteTo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.LblConnecteTo.Location = New System.Drawing.Point(8, 337)
        Me.LblConnecteTo.Name = "LblConnecteTo"
        Me.LblConnecteTo.Size = New System.Drawing.Size(362, 39)
        Me.LblConnecteTo.TabIndex = 16
        Me.LblConnecteTo.Text = "Status"
        Me.LblConnecteTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblConnecteTo.Visible = False
        '
        'TxtSelectedNumber
        '
        Me.TxtSelectedNumber.BackColor = System.Drawing.Color.PapayaWhip
        Me.TxtSelectedNumber.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.TxtSelectedNumber.ForeColor = System.Drawing.Color.DarkGreen
        Me.TxtSelectedNumber.Location = New System.Drawing.Point(1032, 628)
        Me.TxtSelectedNumber.Multiline = True
        Me.TxtSelectedNumber.Name = "TxtSelectedNumber"
        Me.TxtSelectedNumber.Size = New System.Drawing.Size(187, 30)
        Me.TxtSelectedNumber.TabIndex = 5
        Me.TxtSelectedNumber.Visible = False
        '
        'LblSpinner
        '
        Me.LblSpinner.BackColor = System.Drawing.Color.Transparent
        Me.LblSpinner.Font = New System.Drawing.Font("Segoe UI Semibold", 25.0!, System.Drawing.FontStyle.Bold)
        Me.LblSpinner.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.LblSpinner.Location = New System.Drawing.Point(391, 13)
        Me.LblSpinner.Name = "LblSpinner"
        Me.LblSpinner.Size = New System.Drawing.Size(47, 50)
        Me.LblSpinner.TabIndex = 14
        Me.LblSpinner.Text = "⠏"
        Me.LblSpinner.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer2
        '
        '
        'BtnSendWaProMsg
        '
        Me.BtnSendWaProMsg.BackColor = System.Drawing.Color.Teal
        Me.BtnSendWaProMsg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSendWaProMsg.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, System.Drawing.FontStyle.Bold)
        Me.BtnSendWaProMsg.ForeColor = System.Drawing.Color.Transparent
        Me.BtnSendWaProMsg.Location = New System.Drawing.Point(798, 626)
        Me.BtnSendWaProMsg.Name = "BtnSendWaProMsg"
        Me.BtnSendWaProMsg.Size = New System.Drawing.Size(211, 34)
        Me.BtnSendWaProMsg.TabIndex = 4
        Me.BtnSendWaProMsg.Text = "Send Message To:"
        Me.BtnSendWaProMsg.UseVisualStyleBackColor = False
        Me.BtnSendWaProMsg.Visible = False
        '
        'BtnAttchMsg
        '
        Me.BtnAttchMsg.BackColor = System.Drawing.Color.Transparent
        Me.BtnAttchMsg.BackgroundImage = CType(resources.GetObject("BtnAttchMsg.BackgroundImage"), System.Drawing.Image)
        Me.BtnAttchMsg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.BtnAttchMsg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAttchMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAttchMsg.ForeColor = System.Drawing.Color.Gainsboro
        Me.BtnAttchMsg.Location = New System.Drawing.Point(543, 615)
        Me.BtnAttchMsg.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnAttchMsg.Name = "BtnAttchMsg"
        Me.BtnAttchMsg.Padding = New System.Windows.Forms.Padding(30, 0, 30, 0)
        Me.BtnAttchMsg.Size = New System.Drawing.Size(50, 50)
        Me.BtnAttchMsg.TabIndex = 15
        Me.BtnAttchMsg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAttchMsg.UseVisualStyleBackColor = False
        Me.BtnAttchMsg.Visible = False
        '
        'BtnAttachment
        '
        Me.BtnAttachment.BackColor = System.Drawing.Color.Transparent
        Me.BtnAttachment.BackgroundImage = CType(resources.GetObject("BtnAttachment.BackgroundImage"), System.Drawing.Image)
        Me.BtnAttachment.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.BtnAttachment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAttachment.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAttachment.ForeColor = System.Drawing.Color.Gainsboro
        Me.BtnAttachment.Location = New System.Drawing.Point(602, 615)
        Me.BtnAttachment.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnAttachment.Name = "BtnAttachment"
        Me.BtnAttachment.Padding = New System.Windows.Forms.Padding(30, 0, 30, 0)
        Me.BtnAttachment.Size = New System.Drawing.Size(50, 50)
        Me.BtnAttachment.TabIndex = 16
        Me.BtnAttachment.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAttachment.UseVisualStyleBackColor = False
        Me.BtnAttachment.Visible = False
        '
        'LblBrowse
        '
        Me.LblBrowse.BackColor = System.Drawing.Color.Transparent
        Me.LblBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LblBrowse.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblBrowse.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.LblBrowse.Location = New System.Drawing.Point(424, 615)
        Me.LblBrowse.Name = "LblBrowse"
        Me.LblBrowse.Size = New System.Drawing.Size(105, 48)
        Me.LblBrowse.TabIndex = 17
        Me.LblBrowse.Text = "Browse"
        Me.LblBrowse.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblBrowse.Visible = False
        '
        'LblWaProServer
        '
        Me.LblWaProServer.Font = New System.Drawing.Font("Segoe UI", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblWaProServer.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.LblWaProServer.Location = New System.Drawing.Point(10, 606)
        Me.LblWaProServer.Name = "LblWaProServer"
        Me.LblWaProServer.Size = New System.Drawing.Size(360, 23)
        Me.LblWaProServer.TabIndex = 18
        Me.LblWaProServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmWaPro
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1228, 669)
        Me.Controls.Add(Me.BtnSendWaProMsg)
        Me.Controls.Add(Me.LblBrowse)
        Me.Controls.Add(Me.BtnAttachment)
        Me.Controls.Add(Me.BtnAttchMsg)
        Me.Controls.Add(Me.TxtSelectedNumber)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.LblSpinner)
        Me.Controls.Add(Me.LblStatusMsg)
        Me.Controls.Add(Me.RichTxtWaProMsg)
        Me.Controls.Add(Me.TxtAttchPath)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmWaPro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WaPro Messaging"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents btnGetQRCode As Button
    Friend WithEvents btnGetState As Button
    Friend WithEvents BtnDisconnect As Button
    Friend WithEvents TxtAttchPath As TextBox
    Friend WithEvents RichTxtWaProMsg As RichTextBox
    Friend WithEvents btnRestartWaProService As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents LblStatusMsg As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblSpinner As Label
    Friend WithEvents Timer2 As Timer
    Friend WithEvents BtnSendWaProMsg As Button
    Friend WithEvents TxtSelectedNumber As TextBox
    Friend WithEvents LblConnecteTo As Label
    Friend WithEvents BtnSaveWaPro As Button
    Friend WithEvents BtnAttchMsg As Button
    Friend WithEvents BtnAttachment As Button
    Friend WithEvents LblBrowse As Label
    Friend WithEvents LblWaProServer As Label
End Class
End Namespace
