Imports System.Net

''' <summary>
''' FrmWaPro, opened by the main window's WhatsApp button (raised, as it is behind the
''' licence lock) against the WaPro gateway stand-in. The gateway starts not connected; a phone
''' scans through the stand-in's scan address.
''' </summary>
Public Class WaProTests
    ''' <summary>
    ''' The gateway writes one .json record per sent message here, and a copy of each media file
    ''' whose name ends in a hyphen and the original file name.
    ''' </summary>
    Private Shared ReadOnly Outbox As String = Path.Combine(StubData, "wapro", "outbox")

    ''' <summary>Selects a lead on the main window and opens WhatsApp for it, as the button does.</summary>
    Private Shared Function OpenFor(row As Integer) As FrmWaPro
        Ui(Sub()
               ' Column 4 of the chosen row becomes the current cell, and the raised handler opens
               ' the form for that lead, as the number check on the form shows.
               Main.ADGV2.CurrentCell = Main.ADGV2.Rows(row).Cells(4)
               Raise(Main, "BtnWhatsApp_Click")
           End Sub)
        ' My.Forms returns the instance the handler opened, so the test drives the same form.
        Return Ui(Function() Forms.FrmWaPro)
    End Function

    ''' <summary>The gateway's records written since the given list of outbox files.</summary>
    Private Shared Function NewRecords(seen As String()) As List(Of String)
        ' Full paths already present in seen are removed, leaving only files written since, and
        ' their text is returned.
        Return Directory.GetFiles(Outbox, "*.json").Except(seen).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function

    <Fact>
    Public Sub ScanSendTextAndMediaThenDisconnect()
        EnsureMainWindow()
        ' The month filter fills the grid with the leads looked up by QID below.
        Ui(Sub() Main.RBtMonth.PerformClick())
        ' Column 1 holds the QID; First throws if the lead is not in the grid.
        Dim rowOf = Function(qid As String) Ui(Function() Main.ADGV2.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells(1).Value.ToString() = qid).Index)
        ' Remark2 is cleared so the "WhatsApp Sent" marks can only come from this run.
        Query("UPDATE LDetails SET Remark2 = '' WHERE QID IN ('900000001', '900000002')")
        ' Settings are read and saved on the UI thread only, where the form saves them too.
        Dim sentToday As Integer = Ui(Function() My.Settings.WappSentToday), sentDate As Date = Ui(Function() My.Settings.WappSentDate)
        Ui(Sub()
               ' A count of 5 dated yesterday: the first send today must start again at 1, not go
               ' to 6, and the second must reach 2.
               My.Settings.WappSentToday = 5
               My.Settings.WappSentDate = Today.AddDays(-1)
           End Sub)
        Dim media As String = Path.Combine(Path.GetTempPath(), "catalogue.pdf")
        ' A small file sent as media, compared byte for byte with the gateway's copy later.
        File.WriteAllBytes(media, {37, 80, 68, 70, 45, 49})
        Dim wa As FrmWaPro = Nothing
        Try
            ' Not connected: the animation runs to its end and the QR code is shown.
            wa = OpenFor(rowOf("900000001"))
            Assert.Equal("919876500001", Ui(Function() wa.TxtSelectedNumber.Text))
            ' Not connected, the form shows a QR code and the Save button, and the send button
            ' stays hidden.
            WaitFor(Function() wa.PictureBox1.Image IsNot Nothing AndAlso wa.BtnSaveWaPro.Visible)
            Assert.StartsWith("WaPro is not connected", Ui(Function() wa.LblStatusMsg.Text))
            Assert.Equal("WaPro Server IP: http://127.0.0.1:3000/", Ui(Function() wa.LblWaProServer.Text))
            Assert.False(Ui(Function() wa.BtnSendWaProMsg.Visible))

            ' A phone scans; Get State finds the connection and its number.
            Using phone As New WebClient With {.Proxy = Nothing}
                ' A request to the gateway's scan endpoint with a number plays the phone's scan.
                phone.DownloadString("http://127.0.0.1:3000/scan?number=919876543210")
            End Using
            Ui(Sub() wa.btnGetState.PerformClick())
            WaitFor(Function() wa.LblConnecteTo.Visible)
            Assert.Equal("with: 919876543210", Ui(Function() wa.LblConnecteTo.Text))
            Assert.Equal("WaPro is connected to your Number now!", Ui(Function() wa.LblStatusMsg.Text))

            ' Text to the selected lead: sent, lead marked, the day's counter starts again at 1.
            Dim seen As String() = Directory.GetFiles(Outbox, "*.json")
            Ui(Sub()
                   wa.RichTxtWaProMsg.Text = "Thank you for your enquiry about steel pipes."
                   ' An empty attachment path makes this a text message.
                   wa.TxtAttchPath.Text = ""
                   wa.BtnSendWaProMsg.PerformClick()
               End Sub)
            ' A successful send closes the form.
            WaitFor(Function() wa.IsDisposed)
            Dim record As String = NewRecords(seen).Single()
            Assert.Contains("""To"": ""919876500001""", record)
            Assert.Contains("""Body"": ""Thank you for your enquiry about steel pipes.""", record)
            Assert.Equal("WhatsApp Sent", Scalar("SELECT Remark2 FROM LDetails WHERE QID = '900000001'"))
            Assert.Equal("", Scalar("SELECT Remark2 FROM LDetails WHERE QID = '900000002'"))
            Assert.Equal(1, Ui(Function() My.Settings.WappSentToday))
            Assert.Equal(Today, Ui(Function() My.Settings.WappSentDate))

            ' Media with a caption to the next lead, on a form that opens connected.
            wa = OpenFor(rowOf("900000002"))
            WaitFor(Function() wa.LblConnecteTo.Visible)
            seen = Directory.GetFiles(Outbox, "*.json")
            Ui(Sub()
                   wa.RichTxtWaProMsg.Text = "Our catalogue"
                   wa.TxtAttchPath.Text = media
                   wa.BtnSendWaProMsg.PerformClick()
               End Sub)
            WaitFor(Function() wa.IsDisposed)
            record = NewRecords(seen).Single()
            Assert.Contains("""To"": ""919876500002""", record)
            Assert.Contains("""Filename"": ""catalogue.pdf""", record)
            Assert.Contains("""Body"": ""Our catalogue""", record)
            ' The media copy must match the source byte for byte.
            Dim sentFile As String = Directory.GetFiles(Outbox, "*-catalogue.pdf").Single()
            Assert.Equal(File.ReadAllBytes(media), File.ReadAllBytes(sentFile))
            Assert.Equal("WhatsApp Sent", Scalar("SELECT Remark2 FROM LDetails WHERE QID = '900000002'"))
            Assert.Equal(2, Ui(Function() My.Settings.WappSentToday))

            ' A number not on WhatsApp gets nothing; the form says so and stays open.
            wa = OpenFor(rowOf("900000001"))
            WaitFor(Function() wa.LblConnecteTo.Visible)
            seen = Directory.GetFiles(Outbox, "*.json")
            Ui(Sub()
                   ' A number the gateway does not know as registered, typed over the selected
                   ' one.
                   wa.TxtSelectedNumber.Text = "919999900000"
                   wa.TxtAttchPath.Text = ""
                   wa.BtnSendWaProMsg.PerformClick()
               End Sub)
            WaitFor(Function() wa.LblStatusMsg.Text.Contains("on WhatsApp"))
            Assert.Equal("Mobile Number: 919999900000 is not registered on WhatsApp!", Ui(Function() wa.LblStatusMsg.Text))
            ' Nothing reached the outbox and the day's count stayed at 2.
            Assert.Empty(NewRecords(seen))
            Assert.Equal(2, Ui(Function() My.Settings.WappSentToday))

            ' Disconnect: back to not connected with a new QR code.
            Ui(Sub() wa.BtnDisconnect.PerformClick())
            WaitFor(Function() Not wa.LblConnecteTo.Visible AndAlso wa.PictureBox1.Image IsNot Nothing)
            Assert.StartsWith("WaPro is not connected", Ui(Function() wa.LblStatusMsg.Text))
            Assert.True(Ui(Function() wa.btnGetQRCode.Visible AndAlso Not wa.BtnDisconnect.Visible))
            ' The connection flag is kept as the string "False".
            Assert.Equal("False", Ui(Function() My.Settings.IsWaProConnected))
        Finally
            If wa IsNot Nothing Then Ui(Sub() If Not wa.IsDisposed Then wa.Close())
            Try
                Using gateway As New WebClient With {.Proxy = Nothing}
                    ' A DELETE on the gateway leaves it disconnected for other tests; a
                    ' WebException is ignored so the settings below are still restored.
                    gateway.UploadString("http://127.0.0.1:3000/disconnect", "DELETE", "")
                End Using
            Catch ex As WebException
            End Try
            Ui(Sub()
                   My.Settings.WappSentToday = sentToday
                   My.Settings.WappSentDate = sentDate
                   ' Save writes the restored values to the user settings.
                   My.Settings.Save()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub TemplateFromATextFileIsSavedWithItsAttachment()
        EnsureMainWindow()
        ' The attachment setting, profile index and first profile's body are kept, so that Finally
        ' can restore them.
        Dim savedAttachment As String = Ui(Function() My.Settings.WaProAttachmentFileName)
        Dim savedIndex As String = Ui(Function() My.Settings.MobileNoListIndex)
        Dim savedBody As Object = Scalar("SELECT WAPPBody FROM Settings WHERE ID = 1")
        Dim template As String = Path.Combine(Path.GetTempPath(), "wapro-template.txt")
        File.WriteAllText(template, "Dear buyer, please find our price list attached.")
        Dim attachment As String = Path.Combine(Path.GetTempPath(), "pricelist.pdf")
        File.WriteAllBytes(attachment, {37, 80, 68, 70})
        Dim wa As FrmWaPro = Ui(Function() Forms.FrmWaPro)
        Try
            Ui(Sub() wa.Show())
            ' The Save button shows once the form has finished loading.
            WaitFor(Function() wa.BtnSaveWaPro.Visible)
            ' The dialog answerer is armed before the click, because the click blocks in the modal
            ' dialog while the timer fills in the file name and presses Open.
            Ui(Sub() AnswerFileDialog(template))
            Ui(Sub() wa.BtnAttchMsg.PerformClick())
            ' The chosen text file's content becomes the message.
            Assert.Equal("Dear buyer, please find our price list attached.", Ui(Function() wa.RichTxtWaProMsg.Text))
            Ui(Sub() AnswerFileDialog(attachment))
            Ui(Sub() wa.BtnAttachment.PerformClick())
            Assert.Equal(attachment, Ui(Function() wa.TxtAttchPath.Text))
            ' Drains older messages so the save's message is checked alone.
            TakeMessages()
            Ui(Sub() wa.BtnSaveWaPro.PerformClick())
            Assert.Contains("WhatsApp Settings Saved!", TakeMessages())
            Assert.True(Ui(Function() wa.IsDisposed))
            Assert.Equal("Dear buyer, please find our price list attached.", Scalar("SELECT WAPPBody FROM Settings WHERE ID = 1"))
            Assert.Equal(attachment, Ui(Function() My.Settings.WaProAttachmentFileName))

            ' The next opening starts from the saved template and attachment.
            wa = Ui(Function() Forms.FrmWaPro)
            Ui(Sub() wa.Show())
            ' A new instance loads the saved template and attachment.
            WaitFor(Function() wa.TxtAttchPath.Text = attachment AndAlso wa.RichTxtWaProMsg.Text = "Dear buyer, please find our price list attached.")
            Assert.Equal("Dear buyer, please find our price list attached.", GlobalVariables.WAPPBody)

            ' A save the database refuses keeps the form open and says nothing of a success.
            Dim connection As String = GlobalVariables.ConnectionString
            ' An unknown catalog makes the save fail; Finally restores the connection string
            ' before any later query needs it.
            GlobalVariables.ConnectionString = ConnectionTo("NoSuchCatalog")
            Try
                ' The handler runs directly, and Ui waits for it, so the string is still the
                ' failing one while it runs.
                Ui(Sub() Raise(wa, "BtnSaveWaPro_Click"))
            Finally
                GlobalVariables.ConnectionString = connection
            End Try
            Assert.DoesNotContain("WhatsApp Settings Saved!", TakeMessages())
            Assert.False(Ui(Function() wa.IsDisposed))
            Ui(Sub() wa.Close())

            ' The second profile (MobileNoListIndex 1) opens with its own template.
            Query("INSERT INTO Settings (CompanyName, WAPPBody) VALUES ('Second Profile', 'Hello from the second profile')")
            Ui(Sub() My.Settings.MobileNoListIndex = "1")
            wa = Ui(Function() Forms.FrmWaPro)
            Ui(Sub() wa.Show())
            WaitFor(Function() wa.BtnSaveWaPro.Visible)
            Assert.Equal("Hello from the second profile", Ui(Function() wa.RichTxtWaProMsg.Text))
        Finally
            Ui(Sub()
                   ' The form and profile index are reset first, then the rows and the attachment
                   ' setting.
                   If Not wa.IsDisposed Then wa.Close()
                   My.Settings.MobileNoListIndex = savedIndex
               End Sub)
            Query("DELETE FROM Settings WHERE CompanyName = 'Second Profile'")
            Query("UPDATE Settings SET WAPPBody = @p0 WHERE ID = 1", savedBody)
            Ui(Sub()
                   My.Settings.WaProAttachmentFileName = savedAttachment
                   My.Settings.Save()
               End Sub)
        End Try
    End Sub
End Class
