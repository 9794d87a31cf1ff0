Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStartup2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStartup2))
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ChkBoxAccount2 = New System.Windows.Forms.CheckBox()
        Me.ChkBoxAccount1 = New System.Windows.Forms.CheckBox()
        Me.LblCloseStartForm = New System.Windows.Forms.Label()
        Me.UsernameTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.LoginButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UserRadioButton = New System.Windows.Forms.RadioButton()
        Me.AdminRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox2.ErrorImage = Global.My.Resources.Resources.New_Bitmap_Image
        Me.PictureBox2.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(550, 400)
        Me.PictureBox2.TabIndex = 14
        Me.PictureBox2.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.ChkBoxAccount2)
        Me.Panel3.Controls.Add(Me.ChkBoxAccount1)
        Me.Panel3.Controls.Add(Me.LblCloseStartForm)
        Me.Panel3.Controls.Add(Me.UsernameTextBox)
        Me.Panel3.Controls.Add(Me.PasswordTextBox)
        Me.Panel3.Controls.Add(Me.LoginButton)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.UserRadioButton)
        Me.Panel3.Controls.Add(Me.AdminRadioButton)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel3.Location = New System.Drawing.Point(550, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(550, 400)
        Me.Panel3.TabIndex = 15
        '
        'ChkBoxAccount2
        '
        Me.ChkBoxAccount2.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkBoxAccount2.ForeColor = System.Drawing.Color.White
        Me.ChkBoxAccount2.Location = New System.Drawing.Point(326, 312)
        Me.ChkBoxAccount2.Name = "ChkBoxAccount2"
        Me.ChkBoxAccount2.Size = New System.Drawing.Size(116, 29)
        Me.ChkBoxAccount2.TabIndex = 12
        Me.ChkBoxAccount2.Text = "Account2"
        Me.ChkBoxAccount2.UseVisualStyleBackColor = True
        '
        'ChkBoxAccount1
        '
        Me.ChkBoxAccount1.Checked = True
        Me.ChkBoxAccount1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxAccount1.Font = New System.Drawing.Font("Segoe UI Semibold", 10.8!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkBoxAccount1.ForeColor = System.Drawing.Color.White
        Me.ChkBoxAccount1.Location = New System.Drawing.Point(127, 312)
        Me.ChkBoxAccount1.Name = "ChkBoxAccount1"
        Me.ChkBoxAccount1.Size = New System.Drawing.Size(165, 29)
        Me.ChkBoxAccount1.TabIndex = 11
        Me.ChkBoxAccount1.Text = "Account1"
        Me.ChkBoxAccount1.UseVisualStyleBackColor = True
        '
        'LblCloseStartForm
        '
        Me.LblCloseStartForm.BackColor = System.Drawing.Color.Transparent
        Me.LblCloseStartForm.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCloseStartForm.ForeColor = System.Drawing.Color.White
        Me.LblCloseStartForm.Location = New System.Drawing.Point(519, -1)
        Me.LblCloseStartForm.Name = "LblCloseStartForm"
        Me.LblCloseStartForm.Size = New System.Drawing.Size(27, 31)
        Me.LblCloseStartForm.TabIndex = 10
        Me.LblCloseStartForm.Text = "X"
        '
        'UsernameTextBox
        '
        Me.UsernameTextBox.BackColor = System.Drawing.Color.Teal
        Me.UsernameTextBox.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UsernameTextBox.ForeColor = System.Drawing.Color.Cyan
        Me.UsernameTextBox.Location = New System.Drawing.Point(127, 95)
        Me.UsernameTextBox.Name = "UsernameTextBox"
        Me.UsernameTextBox.Size = New System.Drawing.Size(316, 34)
        Me.UsernameTextBox.TabIndex = 1
        Me.UsernameTextBox.Text = "Admin"
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.BackColor = System.Drawing.Color.Teal
        Me.PasswordTextBox.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordTextBox.ForeColor = System.Drawing.Color.Cyan
        Me.PasswordTextBox.Location = New System.Drawing.Point(126, 181)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.Size = New System.Drawing.Size(316, 34)
        Me.PasswordTextBox.TabIndex = 2
        Me.PasswordTextBox.Text = "Admin"
        Me.PasswordTextBox.UseSystemPasswordChar = True
        '
        'LoginButton
        '
        Me.LoginButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.LoginButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoginButton.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoginButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LoginButton.Location = New System.Drawing.Point(127, 255)
        Me.LoginButton.Name = "LoginButton"
        Me.LoginButton.Size = New System.Drawing.Size(315, 40)
        Me.LoginButton.TabIndex = 5
        Me.LoginButton.Text = "Login"
        Me.LoginButton.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(122, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(320, 36)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Username: "
        '
        'UserRadioButton
        '
        Me.UserRadioButton.BackColor = System.Drawing.Color.Transparent
        Me.UserRadioButton.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserRadioButton.ForeColor = System.Drawing.Color.White
        Me.UserRadioButton.Location = New System.Drawing.Point(310, 218)
        Me.UserRadioButton.Name = "UserRadioButton"
        Me.UserRadioButton.Size = New System.Drawing.Size(119, 27)
        Me.UserRadioButton.TabIndex = 4
        Me.UserRadioButton.Text = "User"
        Me.UserRadioButton.UseVisualStyleBackColor = False
        '
        'AdminRadioButton
        '
        Me.AdminRadioButton.BackColor = System.Drawing.Color.Transparent
        Me.AdminRadioButton.Checked = True
        Me.AdminRadioButton.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdminRadioButton.ForeColor = System.Drawing.Color.White
        Me.AdminRadioButton.Location = New System.Drawing.Point(158, 218)
        Me.AdminRadioButton.Name = "AdminRadioButton"
        Me.AdminRadioButton.Size = New System.Drawing.Size(134, 27)
        Me.AdminRadioButton.TabIndex = 3
        Me.AdminRadioButton.TabStop = True
        Me.AdminRadioButton.Text = "Admin"
        Me.AdminRadioButton.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(122, 133)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(320, 31)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Password: "
        '
        'FrmStartup2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(23, Byte), Integer), CType(CType(2, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1100, 400)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.PictureBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmStartup2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorriTra Manager"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ChkBoxAccount2 As CheckBox
    Friend WithEvents ChkBoxAccount1 As CheckBox
    Friend WithEvents LblCloseStartForm As Label
    Friend WithEvents UsernameTextBox As TextBox
    Friend WithEvents PasswordTextBox As TextBox
    Friend WithEvents LoginButton As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents UserRadioButton As RadioButton
    Friend WithEvents AdminRadioButton As RadioButton
    Friend WithEvents Label4 As Label
End Class
End Namespace
