Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' A mail to the current lead, and bulk mail from the menu and the auto-mail after an
''' auto-download tick. Handlers behind the licence lock are raised directly; the mails are
''' read from the SMTP stand-in's outbox.
''' </summary>
Public Class MailTests
    ''' <summary>
    ''' Folder whose files are the mails taken during a run; MailsSentBy compares its listing before
    ''' and after an action, so it must be the same folder the mail sending writes to.
    ''' </summary>
    Private Shared ReadOnly Outbox As String = Path.Combine(StubData, "smtp", "outbox")

    ''' <summary>
    ''' Writes the text under a fixed name in one shared temp folder, overwriting any earlier file
    ''' of that name, and returns the full path; the tests use that path both as input on a form and
    ''' as the value they expect to be saved.
    ''' </summary>
    Private Shared Function TempFile(name As String, text As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dorritra-mailtests")
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>Runs the code and returns the mails the stand-in took meanwhile, oldest first.</summary>
    Private Shared Function MailsSentBy(code As Action) As List(Of String)
        ' Creates the outbox on a first run so that GetFiles does not throw;
        ' Directory.CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Outbox)
        ' Only paths missing from this snapshot count as new, so a mail written over an existing
        ' file name would not be counted.
        Dim before As New HashSet(Of String)(Directory.GetFiles(Outbox))
        ' The action runs to its end on the calling thread, and anything sent after it returns is
        ' missed; callers whose sending finishes later therefore wait inside the action.
        code()
        ' New files are sorted by path and read whole, so the list follows the sending order only
        ' as far as the file names sort that way.
        Return Directory.GetFiles(Outbox).Where(Function(f) Not before.Contains(f)).OrderBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function

    ''' <summary>Runs the code with the mail counters and limits of My.Settings restored after it.</summary>
    Private Shared Sub KeepingMailSettings(code As Action)
        ' The four values are read on the UI thread and boxed in this fixed order; the Finally
        ' block casts them back by index, so the two lists must change together.
        Dim saved As Object() = Ui(Function() New Object() {My.Settings.MailsSentToday, My.Settings.MailSentDate, My.Settings.AutoMailingLimit, My.Settings.AutoMailEnabled})
        Try
            ' The Finally runs even when an assertion inside the code throws, so a failed test
            ' still leaves the counters as they were.
            code()
        Finally
            Ui(Sub()
                   My.Settings.MailsSentToday = CInt(saved(0))
                   My.Settings.MailSentDate = CDate(saved(1))
                   My.Settings.AutoMailingLimit = CStr(saved(2))
                   My.Settings.AutoMailEnabled = CStr(saved(3))
                   ' Saving persists the restored values, so a test that forced the date, count or
                   ' limit does not affect the next test or the next run.
                   My.Settings.Save()
               End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the month's leads and makes the row with this QID the current one; First throws if the
    ''' lead is not among the month's rows, so its LeadDate must fall in the current month.
    ''' </summary>
    Private Shared Sub SelectLead(qid As String)
        Ui(Sub()
               Main.RBtMonth.PerformClick()
               Dim row As DataGridViewRow = Main.ADGV2.Rows.Cast(Of DataGridViewRow)().First(Function(r) Convert.ToString(r.Cells("QID").Value) = qid)
               ' Setting CurrentCell moves the current row, which is the lead that the mail screen
               ' is opened for.
               Main.ADGV2.CurrentCell = row.Cells(4)
           End Sub)
    End Sub

    ''' <summary>Opens the send mail screen as BtnMail does and waits for its settings.</summary>
    Private Shared Function OpenSendMail() As FrmSendMail
        ' The handler is called by name because BtnMail stays disabled while the licence is
        ' refused, so PerformClick would do nothing.
        Ui(Sub() Raise(Main, "BtnMail_Click"))
        ' The form fills cacheTableSQL after it opens, and until then its fields may still be
        ' empty, so the test polls for it before reading or clicking anything.
        WaitFor(Function() Forms.FrmSendMail.cacheTableSQL IsNot Nothing)
        Return Ui(Function() Forms.FrmSendMail)
    End Function

    ''' <summary>
    ''' Counts log entries of finished bulk sends; the tests read the count first and then wait for
    ''' it to grow, because the send completes after the raised handler returns.
    ''' </summary>
    Private Shared Function BulkRuns() As Integer
        Return Regex.Matches(File.ReadAllText(logFilePath), "Bulk mail sent to").Count
    End Function

    <Fact>
    Public Sub MailGoesToTheCurrentLeadWithTheSavedTemplateAndAttachments()
        EnsureMainWindow()
        ' Resets the lead to New with no remark and no reminder, so the Status, Remark1 and
        ' ReminderDate checked after the send can only have come from that send.
        Query("UPDATE LDetails SET Status = 'New', Remark1 = '', ReminderDate = NULL WHERE QID = '900000002'")
        Dim template As String = TempFile("offer.html", "<html><body><p>Thank you for your enquiry</p></body></html>")
        Dim price As String = TempFile("pricelist.txt", "Brass fittings: 12 per piece")
        Dim catalogue As String = TempFile("catalogue.txt", "Catalogue 2026")
        KeepingMailSettings(
            Sub()
                SelectLead("900000002")
                Dim form As FrmSendMail = OpenSendMail()
                Assert.Equal("anita@sharmaexports.example", Ui(Function() form.TxtBxToMail.Text))
                Ui(Sub()
                       form.TxtBxSubject.Text = "Brass fittings offer"
                       form.TxtBxMailPath.Text = template
                       ' Attachment paths are kept one per line with an empty line between them;
                       ' the later assertion expects exactly two attachments, so the empty line
                       ' must give none.
                       form.TxtBxFilePath.Text = String.Join(Environment.NewLine, price, "", catalogue)
                       ' Saving writes the Settings row with ID 1 and closes the form, which is
                       ' why the test waits for IsDisposed before querying.
                       form.BtnSaveMailSettings.PerformClick()
                   End Sub)
                WaitFor(Function() form.IsDisposed)
                Dim settings As DataRow = Query("SELECT MailSubject, MailFile, AttchPath FROM Settings WHERE ID = 1").Rows(0)
                Assert.Equal("Brass fittings offer", settings("MailSubject"))
                Assert.Equal(template, settings("MailFile"))
                Assert.Equal(String.Join(Environment.NewLine, price, "", catalogue), settings("AttchPath"))
                Assert.Contains("Mail Settings saved successfully!", TakeMessages())

                ' The counter is read before the send so the check below can require an increase
                ' of exactly one.
                Dim count As Integer = Ui(Function() My.Settings.MailsSentToday)
                ' The form is opened again because saving disposed the earlier instance, and the
                ' new one must take its subject, template and attachments from the saved settings.
                form = OpenSendMail()
                Dim mails As List(Of String) = MailsSentBy(Sub() Ui(Sub() form.BtnSendMail.PerformClick()))
                Dim mail As String = Assert.Single(mails)
                Assert.Contains("X-Envelope-To: anita@sharmaexports.example" & vbCrLf, mail)
                Assert.Contains("Subject: Brass fittings offer" & vbCrLf, mail)
                ' Expects the content-type line, one more header line, a blank line and then the
                ' template body, so the HTML file is sent as the body without changes.
                Assert.Matches("content-type: text/html[^\n]*\r\n[^\r]*\r\n\r\n<html><body><p>Thank you for your enquiry</p></body></html>", mail)
                ' The names appear in the order of the saved path lines, and the empty line
                ' between them added no attachment.
                Assert.Equal({"pricelist.txt", "catalogue.txt"}, Regex.Matches(mail, "attachment; filename=(\S+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
                Assert.Contains("Mail sent To:  anita@sharmaexports.example", TakeMessages())
                ' The attached files are closed again once the mail is sent.
                Using attached As New FileStream(price, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
                ' Sending one mail adds one to MailsSentToday.
                Assert.Equal(count + 1, Ui(Function() My.Settings.MailsSentToday))
                Dim lead As DataRow = Query("SELECT Status, Remark1, ReminderDate FROM LDetails WHERE QID = '900000002'").Rows(0)
                Assert.Equal("Details Sent", lead("Status"))
                Assert.Equal("Mail Sent", lead("Remark1"))
                ' After sending, the lead gets a reminder seven days from today; for example, on
                ' the 10th of a month the reminder falls on the 17th.
                Assert.Equal(Today.AddDays(7), CDate(lead("ReminderDate")))
                ' The form closes itself after a successful send.
                Assert.True(Ui(Function() form.IsDisposed))
            End Sub)
    End Sub

    <Fact>
    Public Sub BulkMailFromTheMenuStopsAtTheDailyLimitAndSkipsLeadsWithoutMail()
        EnsureMainWindow()
        Dim template As String = TempFile("bulk.html", "<html><body>Our price list</body></html>")
        ' An empty AttchPath means the bulk mails carry no attachments, so the body alone tells
        ' which template was used.
        Query("UPDATE Settings SET MailSubject = 'Price list', MailFile = @p0, AttchPath = '' WHERE ID = 1", template)
        Query("DELETE FROM LDetails WHERE QID = '990000011'")
        ' The extra lead takes the next SrNo and today's date so that it appears in the month's
        ' rows that bulk mail works on.
        Query("INSERT INTO LDetails (QID, SrNo, LeadDate, BName, CompName, BEmail, Status, MailSent) VALUES ('990000011', @p0, @p1, 'Kiran Rao', 'Rao Metals', 'kiran@raometals.example', 'New', 0)",
              CInt(Scalar("SELECT MAX(SrNo) FROM LDetails")) + 1, Today)
        ' Every lead is marked as sent first, so only the four leads reset on the next line are
        ' left to mail.
        Query("UPDATE LDetails SET MailSent = 1")
        Query("UPDATE LDetails SET MailSent = 0, Status = 'New', Remark1 = '', ReminderDate = NULL WHERE QID IN ('900000001', '900000002', '900000003', '990000011')")
        ' An empty BEmail makes bulk mail skip this lead instead of trying to send to it.
        Query("UPDATE LDetails SET BEmail = '' WHERE QID = '900000001'")
        ' What FrmProgress shows each time the UI thread waits for a mail to go out.
        Dim progress As New List(Of String)
        ' Application.Idle fires on the UI thread each time its queue empties, so while the bulk
        ' send waits this handler records the label and the bar's value and maximum of every open
        ' FrmProgress; repeats are removed later with Distinct.
        Dim watch As EventHandler =
            Sub(sender, e)
                For Each shown As FrmProgress In Application.OpenForms.OfType(Of FrmProgress)()
                    ' The controls are looked up by name among the form's top-level controls, and
                    ' the cast throws if the bar is not there.
                    Dim bar As ProgressBar = CType(shown.Controls("ProgressBar1"), ProgressBar)
                    progress.Add(shown.Controls("lblStatus").Text & " " & bar.Value & "/" & bar.Maximum)
                Next
            End Sub
        ' The Finally removes the Idle handler, puts back the mail address taken from one lead and
        ' deletes the added lead even when an assertion fails.
        Try
            KeepingMailSettings(
                Sub()
                    Ui(Sub()
                           ' Yesterday's count is over the limit; a new day starts from zero.
                           My.Settings.MailSentDate = Today.AddDays(-1)
                           ' Five mails yesterday is already above the limit of two, so mail goes
                           ' out only if the count restarts from zero on a new day.
                           My.Settings.MailsSentToday = 5
                           ' With three leads that have an address and a limit of 2, exactly two
                           ' mails may go out.
                           My.Settings.AutoMailingLimit = "2"
                           Main.RBtMonth.PerformClick()
                           ' The handler is added on the UI thread, where Application.Idle is
                           ' raised.
                           AddHandler Application.Idle, watch
                       End Sub)
                    Dim runs As Integer = BulkRuns()
                    Dim mails As List(Of String) = MailsSentBy(
                        Sub()
                            Ui(Sub() Raise(Main, "SendMailInBulk_Click"))
                            WaitFor(Function() BulkRuns() > runs)
                        End Sub)
                    ' The two mails follow QID order: the lead without an address is skipped, and
                    ' the added lead would have been third, so the limit stops it.
                    Assert.Equal({"anita@sharmaexports.example", "john.miller@millersupplies.example"}, mails.Select(Function(m) Regex.Match(m, "X-Envelope-To: (\S+)").Groups(1).Value))
                    Assert.All(mails, Sub(m) Assert.Contains("<html><body>Our price list</body></html>", m))
                    ' The count is 2 rather than 5 + 2 = 7, which shows it was restarted from zero
                    ' for today before counting.
                    Assert.Equal(2, Ui(Function() My.Settings.MailsSentToday))
                    Assert.Equal(Today, Ui(Function() My.Settings.MailSentDate))
                    Dim leads As DataTable = Query("SELECT QID, Status, Remark1, ReminderDate, MailSent FROM LDetails WHERE QID IN ('900000001', '900000002', '900000003', '990000011') ORDER BY QID")
                    ' Each row is written as MailSent|Status|Remark1 in QID order; the skipped
                    ' lead and the lead stopped by the limit both stay unsent and New.
                    Assert.Equal({"0|New|", "1|Details Sent|Mail Sent", "1|Details Sent|Mail Sent", "0|New|"}, leads.Rows.Cast(Of DataRow)().Select(Function(r) $"{r("MailSent")}|{r("Status")}|{r("Remark1")}"))
                    ' Row 1 is the first lead that was mailed, and its reminder is set seven days
                    ' ahead.
                    Assert.Equal(Today.AddDays(7), CDate(leads.Rows(1)("ReminderDate")))
                    ' The bar shows the lead's index before each send, 0 and then 1, against a
                    ' maximum of 3, which counts the leads with an address and not the limit of 2.
                    Assert.Equal({"Sending mail to: anita@sharmaexports.example 0/3", "Sending mail to: john.miller@millersupplies.example 1/3"}, progress.Distinct())
                    ' The progress form is closed once the bulk run ends.
                    Assert.False(Ui(Function() Application.OpenForms.OfType(Of FrmProgress)().Any()))
                End Sub)
        Finally
            ' The handler is removed on the UI thread where it was added, so later tests do not
            ' keep recording progress.
            Ui(Sub() RemoveHandler Application.Idle, watch)
            Query("UPDATE LDetails SET BEmail = 'ravi.kumar@kumarsteel.example' WHERE QID = '900000001'")
            Query("DELETE FROM LDetails WHERE QID = '990000011'")
        End Try
    End Sub

    <Fact>
    Public Sub AutoMailAfterTheDownloadTickUsesTheAutoMailTemplate()
        EnsureMainWindow()
        Dim template As String = TempFile("auto.html", "<html><body>Thanks for asking</body></html>")
        ' MailFile and AutoMailPath point at different templates, so the body of the auto-mail
        ' shows which of the two the tick used.
        Query("UPDATE Settings SET MailSubject = 'Your enquiry', MailFile = @p0, AutoMailPath = @p1, AttchPath = '' WHERE ID = 1", TempFile("manual.html", "<p>manual</p>"), template)
        Query("UPDATE LDetails SET MailSent = 1")
        ' Leaves only this existing lead unsent, next to whatever the tick downloads and saves.
        Query("UPDATE LDetails SET MailSent = 0 WHERE QID = '900000003'")
        KeepingMailSettings(
            Sub()
                Ui(Sub()
                       My.Settings.MailSentDate = Today
                       My.Settings.MailsSentToday = 0
                       My.Settings.AutoMailingLimit = "10"
                       ' AutoMailEnabled and the limit are text settings; "1" turns the auto-mail
                       ' on, and a limit of 10 is high enough not to stop the leads in this test.
                       My.Settings.AutoMailEnabled = "1"
                   End Sub)
                ' Clears earlier messages so the check below sees only what the tick produced.
                TakeMessages()
                Dim runs As Integer = BulkRuns()
                Dim mails As List(Of String) = MailsSentBy(
                    Sub()
                        ' The timer handler is raised directly: it downloads, saves the leads and
                        ' then sends the auto-mail, which ends with a bulk-sent log entry.
                        Ui(Sub() Raise(Main, "Timer1_Tick"))
                        WaitFor(Function() BulkRuns() > runs)
                    End Sub)
                ' The downloaded month holds a company with an apostrophe: the save warns of it and
                ' saves, and the mail goes to the saved leads.
                Assert.All(TakeMessages(), Sub(m) Assert.StartsWith("Special characters found in row", m))
                ' Contains is used instead of Single because the leads saved from the download may
                ' be mailed as well.
                Assert.Contains(mails, Function(m) m.Contains("X-Envelope-To: john.miller@millersupplies.example" & vbCrLf))
                Assert.All(mails, Sub(m) Assert.Contains("<html><body>Thanks for asking</body></html>", m))
                ' The existing unsent lead is marked as sent by the auto-mail.
                Assert.Equal(1, CInt(Scalar("SELECT MailSent FROM LDetails WHERE QID = '900000003'")))
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutAConnectionNothingIsSent()
        EnsureMainWindow()
        ' DefaultWebProxy is shared by the whole process, so it is saved here and put back in the
        ' Finally.
        Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
        Query("UPDATE LDetails SET MailSent = 0, Status = 'New' WHERE QID = '900000003'")
        SelectLead("900000003")
        Dim form As FrmSendMail = OpenSendMail()
        TakeMessages()
        Try
            ' The connection check goes through the default proxy, so pointing it at this local
            ' address makes the check fail before any mail is attempted.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:9")
            Dim mails As List(Of String) = MailsSentBy(
                Sub()
                    ' Both the single and the bulk send are tried, and each one must stop at the
                    ' connection check with its own message.
                    Ui(Sub() form.BtnSendMail.PerformClick())
                    Ui(Sub() form.BtnSendBulkMail.PerformClick())
                End Sub)
            Assert.Empty(mails)
            Assert.Equal({"Please check your Internet connection first and then click again!!", "Please check your Internet connection first and then click again!!"}, TakeMessages())
            Assert.True(Ui(Function() form.Visible))
            ' The lead's MailSent and Status are joined with a bar; "0|New" shows that neither
            ' send touched the lead.
            Assert.Equal("0|New", String.Join("|", Query("SELECT MailSent, Status FROM LDetails WHERE QID = '900000003'").Rows(0).ItemArray))
        Finally
            WebRequest.DefaultWebProxy = proxy
            ' A refused send leaves the form open, so the Finally closes it.
            Ui(Sub() form.Close())
        End Try
    End Sub
End Class
