' Sends HTML mail to leads with settings from a cached settings table, then records each send on
' the lead in SQL Server. Load fills that cache, and the single-send click reads row 0 of it. The
' save click writes the subject, template path and attachment list back to the Settings table and
' reloads the cache. Both send paths take the SMTP host, port, SSL flag and credentials from a
' settings row and attach files listed one path per line. After each successful send they update
' LDetails by QID, then click the main form's load button to refresh its grid. A daily counter in
' application settings goes up by one per mail; bulk sending resets it on a new day and stops at
' AutoMailingLimit.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail

Namespace DorriTra
Public Class FrmSendMail
    ''' <summary>
    ''' Filled by Load and by the save click, and read at row 0 by the single send; if it is still
    ''' Nothing when Send is clicked, the NullReferenceException is caught, logged and shown like
    ''' any other failure.
    ''' </summary>
    Public cacheTableSQL As DataTable
    Public RecordId As Integer

    ''' <summary>
    ''' Mails the lead selected in the main grid using the cached settings, then marks that lead in
    ''' LDetails.
    ''' </summary>
    Private Sub BtnSendMail_Click(sender As Object, e As EventArgs) Handles BtnSendMail.Click
        ' This check runs before the Try, so a failed check leaves the form open and does not
        ' reload the grid.
        If CheckInternetConnection() = True Then
            'Internet is alive
        Else
            MsgBox("Please check your Internet connection first and then click again!!", MsgBoxStyle.Information)
            Exit Sub
        End If

        '*******
        '"QID" column searching !!!!
        '*******
        Dim columnHeaderText As String = "QID"
        Dim colindex As Integer = -1

        ' Both credential branches below leave with Exit Sub inside this Try, so the Finally still
        ' reloads the grid and closes the form on those paths too.
        Try
            ' A mail is built only when both FromMail and FromPWD in the cached row are non-empty.
            If cacheTableSQL.Rows(0).Item("FromMail").ToString() <> "" Then
                If cacheTableSQL.Rows(0).Item("FromPWD").ToString() <> "" Then
                    '*******
                    'Create / Send a mail
                    '*******
                    Using EMail As New MailMessage, smtp As New SmtpClient, attached As AttachmentCollection = EMail.Attachments

                        ' An address that is not a valid mail address throws here, and the Catch
                        ' reports it before anything is sent.
                        EMail.To.Add(TxtBxToMail.Text.Trim)
                        EMail.From = New MailAddress(cacheTableSQL.Rows(0).Item("FromMail").ToString, cacheTableSQL.Rows(0).Item("CompanyName").ToString)
                        EMail.Subject = cacheTableSQL.Rows(0).Item("MailSubject").ToString
                        EMail.IsBodyHtml = True
                        ' Subject and body come from the cached row, not from TxtBxSubject or
                        ' TxtBxMailPath, so edits in those boxes only take effect once saved and
                        ' reloaded.
                        EMail.Body = System.IO.File.ReadAllText(cacheTableSQL.Rows(0).Item("MailFile").ToString)
                        smtp.Host = cacheTableSQL.Rows(0).Item("SmtpHost").ToString
                        ' SmtpPort must parse as an integer and SSL as a Boolean such as "True" or
                        ' "False"; otherwise the cast throws and nothing is sent.
                        smtp.Port = CInt(cacheTableSQL.Rows(0).Item("SmtpPort").ToString)
                        smtp.EnableSsl = CBool(Trim((cacheTableSQL.Rows(0).Item("SSL").ToString())))
                        smtp.Credentials = New System.Net.NetworkCredential((cacheTableSQL.Rows(0).Item("FromMail").ToString), (cacheTableSQL.Rows(0).Item("FromPWD").ToString))

                        'Attachment: Check if Attachment sting is empty / blank
                        If TxtBxFilePath.Text <> "" Then
                            'Adds the attachments listed in the TextBox, one path per line
                            Dim separator = New String() {Environment.NewLine}
                            ' RemoveEmptyEntries drops blank lines, so "a.pdf", two newlines,
                            ' "b.pdf" yields two attachments; a path that does not exist throws
                            ' and stops the send.
                            Dim files = Me.TxtBxFilePath.Text.Split(separator, StringSplitOptions.RemoveEmptyEntries)
                            For Each f As String In files
                                EMail.Attachments.Add(New Attachment(Trim(f)))
                            Next
                        Else
                            'Do nothing
                        End If
                        ' If Send fails, control jumps to the Catch, so the counter and the lead
                        ' record stay unchanged. Either way the message, its attachments and the
                        ' client are disposed, which closes the attached files (Mono's MailMessage
                        ' does not dispose its attachments itself).
                        smtp.Send(EMail)
                    End Using

                    ' Reached only after Send returned without throwing.
                    MsgBox("Mail sent To:  " & TxtBxToMail.Text.Trim)
                    My.Settings.MailsSentToday = My.Settings.MailsSentToday + 1
                    ' Saved at once, so the count survives a failure in the lead update below.
                    My.Settings.Save()

                    Using Connection As New SqlConnection(ConnectionString)
                        ' Finds the QID column by header text or by bound property name.
                        For Each columnCheck As DataGridViewColumn In FrmIMDataMGR.ADGV2.Columns
                            If (columnCheck.HeaderText = columnHeaderText Or columnCheck.DataPropertyName = columnHeaderText) Then
                                colindex = columnCheck.Index
                                Exit For
                            End If
                        Next
                        ' Reads QID from the row of the first selected cell, which is taken as the
                        ' lead that was just mailed.
                        Dim CurCellValue As Object = FrmIMDataMGR.ADGV2.SelectedCells.Item(0).DataGridView.Rows.Item(FrmIMDataMGR.ADGV2.SelectedCells.Item(0).RowIndex).Cells(colindex).Value
                        Dim query As String = "Update LDetails Set Status=@LeadStatus, Remark1=@Remark1, ReminderDate = @ReminderDate Where QID=@QID"

                        '---------------------UPDATE the lead record in SQL Server
                        Connection.Open() 'Opens Connection to SQL

                        Using myCommand2 As New SqlCommand(query, Connection)
                            myCommand2.Parameters.AddWithValue("@LeadStatus", "Details Sent")
                            myCommand2.Parameters.AddWithValue("@Remark1", "Mail Sent")
                            ' A mail sent today sets the reminder seven days later.
                            myCommand2.Parameters.AddWithValue("@ReminderDate", Date.Today.AddDays(7))
                            myCommand2.Parameters.AddWithValue("@QID", Convert.ToString(CurCellValue))
                            myCommand2.ExecuteNonQuery()
                            myCommand2.Dispose()
                        End Using

                        Connection.Close() 'Closes Connection to SQL
                    End Using
                Else
                    MsgBox("Please Check your Mail credentials, To Mail ID and Mail Body once and then click to send mail again!", MsgBoxStyle.Information)
                    Exit Sub
                End If
            Else
                MsgBox("Please Check your Mail credentials, To Mail ID and Mail Body once and then click to send mail again!", MsgBoxStyle.Information)
                Exit Sub
            End If
        Catch ex As Exception
            LogError(ex)
            MsgBox(ex.Message)
        Finally
            ' Runs on success, on a caught error and after the credential messages alike.
            FrmIMDataMGR.BtnLoadData.PerformClick() 'Auto Load Data from MS SQL Server
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Only fills TxtBxMailPath with the chosen HTML template; the send uses it after the save
    ''' button stores it.
    ''' </summary>
    Private Sub BtnAttacheMail_Click(sender As Object, e As EventArgs) Handles BtnAttacheMail.Click
        Dim Ofd1 As New OpenFileDialog
        With Ofd1
            .Title = "Please select the File"
            .InitialDirectory = My.Application.Info.DirectoryPath
            .Filter = "HTML Files (*.htm;*.html)|*.htm;*.html"
            .FilterIndex = 1
            .RestoreDirectory = True
        End With
        Using Ofd1
            If Ofd1.ShowDialog = Windows.Forms.DialogResult.OK Then
                TxtBxMailPath.Text = Ofd1.FileName()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Adds one or more picked files to the attachment list, one path per line.
    ''' </summary>
    Private Sub BtnAttacheFile_Click(sender As Object, e As EventArgs) Handles BtnAttacheFile.Click
        Dim Ofd1 As New OpenFileDialog With {
                .Title = "Please select the Files",
                .InitialDirectory = My.Application.Info.DirectoryPath,
                .Filter = "All Files (*.*)|*.*",
                .FilterIndex = 2,
                .RestoreDirectory = True,
                .Multiselect = True
                }
        If Ofd1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The separating newline is added only when the box already has text, so no blank
            ' first line appears; for example "a.pdf" plus picks b and c gives three lines.
            If Not String.IsNullOrEmpty(TxtBxFilePath.Text) Then
                ' Add filename to a New line
                TxtBxFilePath.Text += Environment.NewLine
                ' Add filenames seperated with a new line
                TxtBxFilePath.Text += String.Join(Environment.NewLine, Ofd1.FileNames())
            Else
                ' Add filenames seperated with a new line
                TxtBxFilePath.Text += String.Join(Environment.NewLine, Ofd1.FileNames())
            End If
        End If
    End Sub

    Private Sub LblCloseSendMail_Click(sender As Object, e As EventArgs) Handles LblCloseSendMail.Click
        Me.Close()
    End Sub

    Private Sub LblCloseSendMail_MouseHover(sender As Object, e As EventArgs) Handles LblCloseSendMail.MouseHover
        Me.LblCloseSendMail.BackColor = Color.Teal
    End Sub

    Private Sub LblCloseSendMail_MouseLeave(sender As Object, e As EventArgs) Handles LblCloseSendMail.MouseLeave
        ' Restores the label's normal dark teal after the hover colour.
        Me.LblCloseSendMail.BackColor = Color.FromArgb(0, 64, 64)
    End Sub

    ''' <summary>
    ''' Loads the settings into the cache, then appends the saved subject, template path and
    ''' attachment list to the boxes' designer text.
    ''' </summary>
    Private Async Sub FrmSendMail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.cacheTableSQL = Await CacheSettingsAsync()
        'Read Mail Subject from CacheSettings Table
        TxtBxSubject.Text = TxtBxSubject.Text & Me.cacheTableSQL.Rows(0).Item("MailSubject").ToString
        TxtBxMailPath.Text = TxtBxMailPath.Text & Me.cacheTableSQL.Rows(0).Item("MailFile").ToString
        TxtBxFilePath.Text = TxtBxFilePath.Text & Me.cacheTableSQL.Rows(0).Item("AttchPath").ToString
    End Sub

    ''' <summary>
    ''' Writes the three mail fields to the Settings row whose ID is MobileNoListIndex + 1, so index
    ''' 0 updates ID 1.
    ''' </summary>
    Private Async Sub BtnSaveMailSettings_Click(sender As Object, e As EventArgs) Handles BtnSaveMailSettings.Click
        Using Connection As New SqlConnection(ConnectionString)
            Dim query As String = "UPDATE Settings SET MailSubject=@MailSubject, MailFile=@MailFile, AttchPath=@AttchPath  WHERE ID = @RecordId"
            Try
                '---------------------UPDATE Settings table with the mail settings
                Connection.Open() 'Opens Connection to SQL

                Using myCommand As New SqlCommand(query, Connection)
                    ' Values are trimmed, which also strips a trailing newline from the attachment
                    ' list.
                    myCommand.Parameters.AddWithValue("@RecordId", My.Settings.MobileNoListIndex + 1)
                    myCommand.Parameters.AddWithValue("@MailSubject", (Trim(Me.TxtBxSubject.Text)))
                    myCommand.Parameters.AddWithValue("@MailFile", (Trim(Me.TxtBxMailPath.Text)))
                    myCommand.Parameters.AddWithValue("@AttchPath", (Trim(Me.TxtBxFilePath.Text)))
                    myCommand.ExecuteNonQuery()
                    myCommand.Dispose()
                End Using
                MessageBox.Show("Mail Settings saved successfully!", "DorriTra Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Catch ex As Exception
                LogError(ex)
                MessageBox.Show(ex.Message)
            Finally
                Connection.Close()
            End Try
        End Using
        '---------------------READING SQL Server
        Me.cacheTableSQL = Await CacheSettingsAsync()
        ' The cache is reloaded and the form closed whether or not the update succeeded.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passing Nothing makes the bulk send use the saved template path.
    ''' </summary>
    Private Async Sub BtnSendBulkMail_Click(sender As Object, e As EventArgs) Handles BtnSendBulkMail.Click
        Await SendBulkMailAsync(Nothing)
    End Sub

    ''' <summary>
    ''' Sends the saved mail, or the given template, to each lead of the main grid that has an
    ''' e-mail and MailSent = 0, at most AutoMailingLimit mails a day, and marks each lead sent.
    ''' </summary>
    Public Async Function SendBulkMailAsync(mailFile As String) As Task
        ' Same connectivity check as the single send; on failure nothing is read or sent.
        If Not CheckInternetConnection() Then
            MsgBox("Please check your Internet connection first and then click again!!", MsgBoxStyle.Information)
            Exit Function
        End If
        Dim settings As DataTable = Await CacheSettingsAsync()
        ' A missing settings table ends the run silently, before any progress window appears.
        If settings Is Nothing Then Exit Function
        ' Uses the row at cacheSettingsTableRowIndex, whereas the single send always reads row 0.
        Dim row As DataRow = settings.Rows(cacheSettingsTableRowIndex)
        ' On the first bulk run of a new day the counter starts again from zero.
        If My.Settings.MailSentDate.Date <> Today Then
            My.Settings.MailSentDate = Today
            My.Settings.MailsSentToday = 0
        End If
        Dim grid As DataGridView = FrmIMDataMGR.ADGV2
        Dim leads As New List(Of DataGridViewRow)
        ' Without a MailSent column the list stays empty, so no mail goes out but the progress
        ' window still opens and the grid still reloads.
        If grid.Columns.Contains("MailSent") Then
            ' A lead qualifies when BEmail contains "@" and MailSent evaluates to 0; Val of a
            ' blank or null cell is 0, so blank counts as unsent.
            leads = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Convert.ToString(r.Cells("BEmail").Value).Contains("@") AndAlso Val(Convert.ToString(r.Cells("MailSent").Value)) = 0).ToList()
        End If
        Dim progress As New FrmProgress()
        ' Math.Max keeps Maximum at least 1 when there are no leads.
        progress.ProgressBar1.Maximum = Math.Max(1, leads.Count)
        progress.Show()
        Dim sent As Integer = 0
        Try
            ' One SMTP client and one open connection serve every lead in the loop.
            Using smtp As New SmtpClient(row("SmtpHost").ToString(), CInt(row("SmtpPort").ToString())),
                  connection As New SqlConnection(ConnectionString)
                smtp.EnableSsl = CBool(Trim(row("SSL").ToString()))
                smtp.Credentials = New System.Net.NetworkCredential(row("FromMail").ToString(), row("FromPWD").ToString())
                connection.Open()
                For Each lead As DataGridViewRow In leads
                    ' Checked before each mail: with a limit of "50" and 48 already sent today,
                    ' two more go out; a non-numeric limit gives Val 0 and stops at once.
                    If My.Settings.MailsSentToday >= CInt(Val(My.Settings.AutoMailingLimit)) Then Exit For
                    Dim address As String = Convert.ToString(lead.Cells("BEmail").Value).Trim()
                    progress.lblStatus.Text = "Sending mail to: " & address
                    Using mail As New MailMessage(), attached As AttachmentCollection = mail.Attachments
                        mail.To.Add(address)
                        mail.From = New MailAddress(row("FromMail").ToString(), row("CompanyName").ToString())
                        mail.Subject = row("MailSubject").ToString()
                        mail.IsBodyHtml = True
                        ' A non-empty mailFile argument overrides the saved template path.
                        mail.Body = File.ReadAllText(If(String.IsNullOrEmpty(mailFile), row("MailFile").ToString(), mailFile))
                        ' Attachments come from the saved AttchPath, not from the text box.
                        For Each f As String In row("AttchPath").ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                            mail.Attachments.Add(New Attachment(Trim(f)))
                        Next
                        ' Mono's SendMailAsync refuses the next mail on the same client while the
                        ' last one's completion is still being raised; Send on a worker does not.
                        Await Task.Run(Sub() smtp.Send(mail))
                    End Using
                    ' Runs only after Send succeeded; setting MailSent=1 keeps this lead out of
                    ' the next run's filter.
                    Using command As New SqlCommand("Update LDetails Set Status=@LeadStatus, Remark1=@Remark1, ReminderDate=@ReminderDate, MailSent=1 Where QID=@QID", connection)
                        command.Parameters.AddWithValue("@LeadStatus", "Details Sent")
                        command.Parameters.AddWithValue("@Remark1", "Mail Sent")
                        command.Parameters.AddWithValue("@ReminderDate", Date.Today.AddDays(7))
                        command.Parameters.AddWithValue("@QID", Convert.ToString(lead.Cells("QID").Value))
                        command.ExecuteNonQuery()
                    End Using
                    ' Counted in memory per mail and saved once in Finally, so mails sent before
                    ' an exception still count toward today's limit.
                    My.Settings.MailsSentToday += 1
                    sent += 1
                    ' An exception anywhere in the loop skips every remaining lead; the Catch
                    ' reports it.
                    progress.ProgressBar1.Value = sent
                Next
            End Using
        Catch ex As Exception
            LogError(ex)
            MsgBox(ex.Message)
        Finally
            My.Settings.Save()
            progress.Close()
        End Try
        ' The logged count covers only the leads mailed and updated before the loop ended.
        LogTrace($"Bulk mail sent to {sent} leads.")
        ' Reloads the main grid so the leads just marked show their new status.
        FrmIMDataMGR.BtnLoadData.PerformClick()
    End Function
End Class
End Namespace
