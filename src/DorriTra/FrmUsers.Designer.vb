Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUsers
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
        Me.DgvUsers = New System.Windows.Forms.DataGridView()
        Me.BtnSaveUsers = New System.Windows.Forms.Button()
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DgvUsers
        '
        Me.DgvUsers.BackgroundColor = System.Drawing.Color.White
        Me.DgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvUsers.Location = New System.Drawing.Point(0, 0)
        Me.DgvUsers.Name = "DgvUsers"
        Me.DgvUsers.RowHeadersWidth = 30
        Me.DgvUsers.Size = New System.Drawing.Size(700, 316)
        Me.DgvUsers.TabIndex = 0
        '
        'BtnSaveUsers
        '
        Me.BtnSaveUsers.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnSaveUsers.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnSaveUsers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSaveUsers.Location = New System.Drawing.Point(0, 316)
        Me.BtnSaveUsers.Name = "BtnSaveUsers"
        Me.BtnSaveUsers.Size = New System.Drawing.Size(700, 34)
        Me.BtnSaveUsers.TabIndex = 1
        Me.BtnSaveUsers.Text = "Save Users"
        Me.BtnSaveUsers.UseVisualStyleBackColor = False
        '
        'FrmUsers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 350)
        Me.Controls.Add(Me.DgvUsers)
        Me.Controls.Add(Me.BtnSaveUsers)
        Me.Name = "FrmUsers"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manage Users"
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DgvUsers As DataGridView
    Friend WithEvents BtnSaveUsers As Button
End Class
End Namespace
