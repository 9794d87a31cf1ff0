Namespace DorriTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLeadDetails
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
        Me.LblLID = New System.Windows.Forms.Label()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.LblRemark2 = New System.Windows.Forms.Label()
        Me.LblRemark1 = New System.Windows.Forms.Label()
        Me.LblCName = New System.Windows.Forms.Label()
        Me.LblBName = New System.Windows.Forms.Label()
        Me.LblLdate = New System.Windows.Forms.Label()
        Me.TxtLID = New System.Windows.Forms.TextBox()
        Me.TxtDate = New System.Windows.Forms.TextBox()
        Me.TxtBuyer = New System.Windows.Forms.TextBox()
        Me.TxtCompany = New System.Windows.Forms.TextBox()
        Me.TextRemark1 = New System.Windows.Forms.TextBox()
        Me.TextRemark2 = New System.Windows.Forms.TextBox()
        Me.ComboStatus = New System.Windows.Forms.ComboBox()
        Me.BtnUpdateRecord = New System.Windows.Forms.Button()
        Me.LblMobile = New System.Windows.Forms.Label()
        Me.LbleMail = New System.Windows.Forms.Label()
        Me.LblCity = New System.Windows.Forms.Label()
        Me.LblState = New System.Windows.Forms.Label()
        Me.TxtState = New System.Windows.Forms.TextBox()
        Me.TxtCity = New System.Windows.Forms.TextBox()
        Me.TxteMail = New System.Windows.Forms.TextBox()
        Me.TxtMobile = New System.Windows.Forms.TextBox()
        Me.TxtProduct = New System.Windows.Forms.TextBox()
        Me.LblProduct = New System.Windows.Forms.Label()
        Me.LblType = New System.Windows.Forms.Label()
        Me.BtnAddRecord = New System.Windows.Forms.Button()
        Me.CmbType = New System.Windows.Forms.ComboBox()
        Me.TxtCountry = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LblLID
        '
        Me.LblLID.BackColor = System.Drawing.Color.Transparent
        Me.LblLID.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLID.ForeColor = System.Drawing.Color.Transparent
        Me.LblLID.Location = New System.Drawing.Point(18, 19)
        Me.LblLID.Name = "LblLID"
        Me.LblLID.Size = New System.Drawing.Size(170, 30)
        Me.LblLID.TabIndex = 0
        Me.LblLID.Text = "Lead ID"
        Me.LblLID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblStatus
        '
        Me.LblStatus.BackColor = System.Drawing.Color.Transparent
        Me.LblStatus.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblStatus.ForeColor = System.Drawing.Color.Transparent
        Me.LblStatus.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblStatus.Location = New System.Drawing.Point(18, 740)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(170, 30)
        Me.LblStatus.TabIndex = 1
        Me.LblStatus.Text = "Lead Status"
        Me.LblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRemark2
        '
        Me.LblRemark2.BackColor = System.Drawing.Color.Transparent
        Me.LblRemark2.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblRemark2.ForeColor = System.Drawing.Color.Transparent
        Me.LblRemark2.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblRemark2.Location = New System.Drawing.Point(18, 660)
        Me.LblRemark2.Name = "LblRemark2"
        Me.LblRemark2.Size = New System.Drawing.Size(215, 30)
        Me.LblRemark2.TabIndex = 2
        Me.LblRemark2.Text = "Followup Remark2"
        Me.LblRemark2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRemark1
        '
        Me.LblRemark1.BackColor = System.Drawing.Color.Transparent
        Me.LblRemark1.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblRemark1.ForeColor = System.Drawing.Color.Transparent
        Me.LblRemark1.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblRemark1.Location = New System.Drawing.Point(18, 565)
        Me.LblRemark1.Name = "LblRemark1"
        Me.LblRemark1.Size = New System.Drawing.Size(215, 30)
        Me.LblRemark1.TabIndex = 3
        Me.LblRemark1.Text = "Followup Remark1"
        Me.LblRemark1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCName
        '
        Me.LblCName.BackColor = System.Drawing.Color.Transparent
        Me.LblCName.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblCName.ForeColor = System.Drawing.Color.Transparent
        Me.LblCName.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblCName.Location = New System.Drawing.Point(18, 170)
        Me.LblCName.Name = "LblCName"
        Me.LblCName.Size = New System.Drawing.Size(170, 30)
        Me.LblCName.TabIndex = 4
        Me.LblCName.Text = "Company Name"
        Me.LblCName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblBName
        '
        Me.LblBName.BackColor = System.Drawing.Color.Transparent
        Me.LblBName.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblBName.ForeColor = System.Drawing.Color.Transparent
        Me.LblBName.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblBName.Location = New System.Drawing.Point(18, 120)
        Me.LblBName.Name = "LblBName"
        Me.LblBName.Size = New System.Drawing.Size(170, 30)
        Me.LblBName.TabIndex = 5
        Me.LblBName.Text = "Buyer Name"
        Me.LblBName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblLdate
        '
        Me.LblLdate.BackColor = System.Drawing.Color.Transparent
        Me.LblLdate.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblLdate.ForeColor = System.Drawing.Color.Transparent
        Me.LblLdate.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblLdate.Location = New System.Drawing.Point(18, 70)
        Me.LblLdate.Name = "LblLdate"
        Me.LblLdate.Size = New System.Drawing.Size(170, 30)
        Me.LblLdate.TabIndex = 6
        Me.LblLdate.Text = "Lead Date"
        Me.LblLdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtLID
        '
        Me.TxtLID.BackColor = System.Drawing.Color.White
        Me.TxtLID.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtLID.Location = New System.Drawing.Point(240, 20)
        Me.TxtLID.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtLID.Multiline = True
        Me.TxtLID.Name = "TxtLID"
        Me.TxtLID.Size = New System.Drawing.Size(485, 29)
        Me.TxtLID.TabIndex = 26
        '
        'TxtDate
        '
        Me.TxtDate.BackColor = System.Drawing.Color.White
        Me.TxtDate.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDate.Location = New System.Drawing.Point(240, 70)
        Me.TxtDate.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDate.Multiline = True
        Me.TxtDate.Name = "TxtDate"
        Me.TxtDate.Size = New System.Drawing.Size(485, 29)
        Me.TxtDate.TabIndex = 27
        '
        'TxtBuyer
        '
        Me.TxtBuyer.BackColor = System.Drawing.Color.White
        Me.TxtBuyer.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtBuyer.Location = New System.Drawing.Point(240, 120)
        Me.TxtBuyer.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtBuyer.Multiline = True
        Me.TxtBuyer.Name = "TxtBuyer"
        Me.TxtBuyer.Size = New System.Drawing.Size(485, 29)
        Me.TxtBuyer.TabIndex = 28
        '
        'TxtCompany
        '
        Me.TxtCompany.BackColor = System.Drawing.Color.White
        Me.TxtCompany.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCompany.Location = New System.Drawing.Point(240, 170)
        Me.TxtCompany.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtCompany.Multiline = True
        Me.TxtCompany.Name = "TxtCompany"
        Me.TxtCompany.Size = New System.Drawing.Size(485, 29)
        Me.TxtCompany.TabIndex = 29
        '
        'TextRemark1
        '
        Me.TextRemark1.BackColor = System.Drawing.Color.White
        Me.TextRemark1.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextRemark1.Location = New System.Drawing.Point(240, 565)
        Me.TextRemark1.Margin = New System.Windows.Forms.Padding(4)
        Me.TextRemark1.Multiline = True
        Me.TextRemark1.Name = "TextRemark1"
        Me.TextRemark1.Size = New System.Drawing.Size(485, 68)
        Me.TextRemark1.TabIndex = 36
        '
        'TextRemark2
        '
        Me.TextRemark2.BackColor = System.Drawing.Color.White
        Me.TextRemark2.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextRemark2.Location = New System.Drawing.Point(240, 657)
        Me.TextRemark2.Margin = New System.Windows.Forms.Padding(4)
        Me.TextRemark2.Multiline = True
        Me.TextRemark2.Name = "TextRemark2"
        Me.TextRemark2.Size = New System.Drawing.Size(485, 64)
        Me.TextRemark2.TabIndex = 37
        '
        'ComboStatus
        '
        Me.ComboStatus.BackColor = System.Drawing.Color.White
        Me.ComboStatus.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboStatus.FormattingEnabled = True
        Me.ComboStatus.Items.AddRange(New Object() {"Open", "Closed", "Finalised", "Details Sent"})
        Me.ComboStatus.Location = New System.Drawing.Point(240, 741)
        Me.ComboStatus.Margin = New System.Windows.Forms.Padding(4)
        Me.ComboStatus.Name = "ComboStatus"
        Me.ComboStatus.Size = New System.Drawing.Size(149, 31)
        Me.ComboStatus.TabIndex = 38
        '
        'BtnUpdateRecord
        '
        Me.BtnUpdateRecord.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnUpdateRecord.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnUpdateRecord.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnUpdateRecord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnUpdateRecord.Location = New System.Drawing.Point(564, 735)
        Me.BtnUpdateRecord.Name = "BtnUpdateRecord"
        Me.BtnUpdateRecord.Size = New System.Drawing.Size(160, 45)
        Me.BtnUpdateRecord.TabIndex = 40
        Me.BtnUpdateRecord.Text = "Update"
        Me.BtnUpdateRecord.UseVisualStyleBackColor = False
        '
        'LblMobile
        '
        Me.LblMobile.BackColor = System.Drawing.Color.Transparent
        Me.LblMobile.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblMobile.ForeColor = System.Drawing.Color.Transparent
        Me.LblMobile.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblMobile.Location = New System.Drawing.Point(18, 220)
        Me.LblMobile.Name = "LblMobile"
        Me.LblMobile.Size = New System.Drawing.Size(170, 30)
        Me.LblMobile.TabIndex = 34
        Me.LblMobile.Text = "Mobile No."
        Me.LblMobile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LbleMail
        '
        Me.LbleMail.BackColor = System.Drawing.Color.Transparent
        Me.LbleMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LbleMail.ForeColor = System.Drawing.Color.Transparent
        Me.LbleMail.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LbleMail.Location = New System.Drawing.Point(18, 270)
        Me.LbleMail.Name = "LbleMail"
        Me.LbleMail.Size = New System.Drawing.Size(170, 30)
        Me.LbleMail.TabIndex = 35
        Me.LbleMail.Text = "eMail"
        Me.LbleMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCity
        '
        Me.LblCity.BackColor = System.Drawing.Color.Transparent
        Me.LblCity.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblCity.ForeColor = System.Drawing.Color.Transparent
        Me.LblCity.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblCity.Location = New System.Drawing.Point(18, 320)
        Me.LblCity.Name = "LblCity"
        Me.LblCity.Size = New System.Drawing.Size(170, 30)
        Me.LblCity.TabIndex = 36
        Me.LblCity.Text = "City"
        Me.LblCity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblState
        '
        Me.LblState.BackColor = System.Drawing.Color.Transparent
        Me.LblState.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblState.ForeColor = System.Drawing.Color.Transparent
        Me.LblState.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblState.Location = New System.Drawing.Point(18, 370)
        Me.LblState.Name = "LblState"
        Me.LblState.Size = New System.Drawing.Size(170, 30)
        Me.LblState.TabIndex = 37
        Me.LblState.Text = "State"
        Me.LblState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtState
        '
        Me.TxtState.BackColor = System.Drawing.Color.White
        Me.TxtState.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtState.Location = New System.Drawing.Point(240, 370)
        Me.TxtState.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtState.Multiline = True
        Me.TxtState.Name = "TxtState"
        Me.TxtState.Size = New System.Drawing.Size(485, 29)
        Me.TxtState.TabIndex = 33
        '
        'TxtCity
        '
        Me.TxtCity.BackColor = System.Drawing.Color.White
        Me.TxtCity.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCity.Location = New System.Drawing.Point(240, 320)
        Me.TxtCity.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtCity.Multiline = True
        Me.TxtCity.Name = "TxtCity"
        Me.TxtCity.Size = New System.Drawing.Size(485, 29)
        Me.TxtCity.TabIndex = 32
        '
        'TxteMail
        '
        Me.TxteMail.BackColor = System.Drawing.Color.White
        Me.TxteMail.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxteMail.Location = New System.Drawing.Point(240, 270)
        Me.TxteMail.Margin = New System.Windows.Forms.Padding(4)
        Me.TxteMail.Multiline = True
        Me.TxteMail.Name = "TxteMail"
        Me.TxteMail.Size = New System.Drawing.Size(485, 29)
        Me.TxteMail.TabIndex = 31
        '
        'TxtMobile
        '
        Me.TxtMobile.BackColor = System.Drawing.Color.White
        Me.TxtMobile.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMobile.Location = New System.Drawing.Point(240, 220)
        Me.TxtMobile.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtMobile.Multiline = True
        Me.TxtMobile.Name = "TxtMobile"
        Me.TxtMobile.Size = New System.Drawing.Size(485, 29)
        Me.TxtMobile.TabIndex = 30
        '
        'TxtProduct
        '
        Me.TxtProduct.BackColor = System.Drawing.Color.White
        Me.TxtProduct.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtProduct.Location = New System.Drawing.Point(240, 465)
        Me.TxtProduct.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtProduct.Multiline = True
        Me.TxtProduct.Name = "TxtProduct"
        Me.TxtProduct.Size = New System.Drawing.Size(485, 29)
        Me.TxtProduct.TabIndex = 35
        '
        'LblProduct
        '
        Me.LblProduct.BackColor = System.Drawing.Color.Transparent
        Me.LblProduct.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblProduct.ForeColor = System.Drawing.Color.Transparent
        Me.LblProduct.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblProduct.Location = New System.Drawing.Point(18, 465)
        Me.LblProduct.Name = "LblProduct"
        Me.LblProduct.Size = New System.Drawing.Size(170, 30)
        Me.LblProduct.TabIndex = 43
        Me.LblProduct.Text = "Product Name"
        Me.LblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblType
        '
        Me.LblType.BackColor = System.Drawing.Color.Transparent
        Me.LblType.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.LblType.ForeColor = System.Drawing.Color.Transparent
        Me.LblType.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.LblType.Location = New System.Drawing.Point(18, 515)
        Me.LblType.Name = "LblType"
        Me.LblType.Size = New System.Drawing.Size(170, 30)
        Me.LblType.TabIndex = 42
        Me.LblType.Text = "Lead Type"
        Me.LblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnAddRecord
        '
        Me.BtnAddRecord.BackColor = System.Drawing.Color.FromArgb(CType(CType(61, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.BtnAddRecord.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAddRecord.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddRecord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnAddRecord.Location = New System.Drawing.Point(398, 735)
        Me.BtnAddRecord.Name = "BtnAddRecord"
        Me.BtnAddRecord.Size = New System.Drawing.Size(160, 45)
        Me.BtnAddRecord.TabIndex = 39
        Me.BtnAddRecord.Text = "Add"
        Me.BtnAddRecord.UseVisualStyleBackColor = False
        '
        'CmbType
        '
        Me.CmbType.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbType.FormattingEnabled = True
        Me.CmbType.ItemHeight = 23
        Me.CmbType.Items.AddRange(New Object() {"Direct", "IM", "IMBL", "IMMobile"})
        Me.CmbType.Location = New System.Drawing.Point(240, 515)
        Me.CmbType.Name = "CmbType"
        Me.CmbType.Size = New System.Drawing.Size(485, 31)
        Me.CmbType.TabIndex = 44
        '
        'TxtCountry
        '
        Me.TxtCountry.BackColor = System.Drawing.Color.White
        Me.TxtCountry.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCountry.Location = New System.Drawing.Point(241, 418)
        Me.TxtCountry.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtCountry.Multiline = True
        Me.TxtCountry.Name = "TxtCountry"
        Me.TxtCountry.Size = New System.Drawing.Size(485, 29)
        Me.TxtCountry.TabIndex = 45
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semibold", 10.2!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Transparent
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Label1.Location = New System.Drawing.Point(19, 418)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(170, 30)
        Me.Label1.TabIndex = 46
        Me.Label1.Text = "Country"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmLeadDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(71, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(745, 791)
        Me.Controls.Add(Me.TxtCountry)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CmbType)
        Me.Controls.Add(Me.BtnAddRecord)
        Me.Controls.Add(Me.TxtProduct)
        Me.Controls.Add(Me.LblProduct)
        Me.Controls.Add(Me.LblType)
        Me.Controls.Add(Me.TxtState)
        Me.Controls.Add(Me.TxtCity)
        Me.Controls.Add(Me.TxteMail)
        Me.Controls.Add(Me.TxtMobile)
        Me.Controls.Add(Me.LblState)
        Me.Controls.Add(Me.LblCity)
        Me.Controls.Add(Me.LbleMail)
        Me.Controls.Add(Me.LblMobile)
        Me.Controls.Add(Me.BtnUpdateRecord)
        Me.Controls.Add(Me.ComboStatus)
        Me.Controls.Add(Me.TextRemark2)
        Me.Controls.Add(Me.TextRemark1)
        Me.Controls.Add(Me.TxtCompany)
        Me.Controls.Add(Me.TxtBuyer)
        Me.Controls.Add(Me.TxtDate)
        Me.Controls.Add(Me.TxtLID)
        Me.Controls.Add(Me.LblLdate)
        Me.Controls.Add(Me.LblBName)
        Me.Controls.Add(Me.LblCName)
        Me.Controls.Add(Me.LblRemark1)
        Me.Controls.Add(Me.LblRemark2)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.LblLID)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmLeadDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorriTra Manager - Lead Details"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblLID As Label
    Friend WithEvents LblStatus As Label
    Friend WithEvents LblRemark2 As Label
    Friend WithEvents LblRemark1 As Label
    Friend WithEvents LblCName As Label
    Friend WithEvents LblBName As Label
    Friend WithEvents LblLdate As Label
    Friend WithEvents TxtLID As TextBox
    Friend WithEvents TxtDate As TextBox
    Friend WithEvents TxtBuyer As TextBox
    Friend WithEvents TxtCompany As TextBox
    Friend WithEvents TextRemark1 As TextBox
    Friend WithEvents TextRemark2 As TextBox
    Friend WithEvents ComboStatus As ComboBox
    Friend WithEvents BtnUpdateRecord As Button
    Friend WithEvents LblMobile As Label
    Friend WithEvents LbleMail As Label
    Friend WithEvents LblCity As Label
    Friend WithEvents LblState As Label
    Friend WithEvents TxtState As TextBox
    Friend WithEvents TxtCity As TextBox
    Friend WithEvents TxteMail As TextBox
    Friend WithEvents TxtMobile As TextBox
    Friend WithEvents TxtProduct As TextBox
    Friend WithEvents LblProduct As Label
    Friend WithEvents LblType As Label
    Friend WithEvents BtnAddRecord As Button
    Friend WithEvents CmbType As ComboBox
    Friend WithEvents TxtCountry As TextBox
    Friend WithEvents Label1 As Label
End Class
End Namespace
