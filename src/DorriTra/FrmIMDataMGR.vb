Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Http
Imports System.Web.Script.Serialization

Namespace DorriTra
''' <summary>
''' The main window: the month's leads from LDetails in ADGV2, leads downloaded from the
''' marketplace API, and the doors to mail, WhatsApp, lead details and settings.
''' </summary>
Public Class FrmIMDataMGR
    ''' <summary>
    ''' Characters ValidateSpecialCharacters warns of before downloaded leads are saved.
    ''' </summary>
    Public Const SpecialCharacters As String = "'""&<>;|\`~^%$"

    ''' <summary>
    ''' The four checks are awaited in turn, so each starts only after the one before it has
    ''' finished, and CheckUserStatus and the reminder count run only once all four are done. An
    ''' exception in any step stops the steps after it.
    ''' </summary>
    Private Async Sub FrmIMDataMGR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Await CheckDateStampAsync()
        Await CheckApplicationUpdateAsync()
        Await CheckServerLicenseAsync(LicenseFileUrl)
        Await CheckLicenseAsync()
        ' CheckUserStatus sets which menus and buttons the session's user may use. VisibleChanged
        ' runs it again, and for the demo user the tests see it stop Timer1 as well.
        CheckUserStatus()
        GetTodaysRemindersCount()
    End Sub

    Private Sub FrmIMDataMGR_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' A user who logs in after Change User gets the menus of that user.
        If Me.Visible AndAlso Me.IsHandleCreated Then CheckUserStatus()
    End Sub

    Private Sub FrmIMDataMGR_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Column settings are saved on every close of this window, before FormClosed closes the
        ' start form.
        SaveColumnSettingsToJson()
    End Sub

    Private Sub FrmIMDataMGR_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' FrmStartup is My.Application's main form, so closing it ends the program. This is why
        ' BtnChangeUser hides this window instead of closing it.
        FrmStartup.Close()
    End Sub

    Private Sub RBtMonth_Click(sender As Object, e As EventArgs) Handles RBtMonth.Click
        ' The range is the whole current calendar month: the last day is the first day plus one
        ' month minus one day. A 30-day month therefore ends on the 30th, and February on the 28th
        ' or 29th.
        Dim firstDay As New Date(Today.Year, Today.Month, 1)
        ' StDate and EnDate are kept as short-date strings in the current culture, and BtnLoadData
        ' and DownloadLeadsAsync parse them back with DateValue in that same culture.
        GlobalVariables.StDate = firstDay.ToShortDateString()
        GlobalVariables.EnDate = firstDay.AddMonths(1).AddDays(-1).ToShortDateString()
        BtnLoadData.PerformClick()
    End Sub

    Private Sub BtnLoadData_Click(sender As Object, e As EventArgs) Handles BtnLoadData.Click
        ' Up to Status, the select order matches position by position the values
        ' DownloadLeadsAsync adds for each lead: ID 0, QID 1, SrNo 2, LeadDate 3, e-mail 12,
        ' Remark1 to Status 17 to 19. This lets the other handlers and SaveDownloadedLeads read
        ' cells by index in either grid.
        Dim query As String = "SELECT ID, QID, SrNo, LeadDate, BName, CompName, Mob, BCity, BState, BCountry, LType, ProdName, BEmail, BAddress, AltEMail, AltMob, BReceiver, Remark1, Remark2, Status, ReminderDate, MailSent FROM LDetails WHERE LeadDate BETWEEN @StDate AND @EnDate ORDER BY SrNo"
        Dim leads As New DataTable()
        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                Using adapter As New SqlDataAdapter(query, connection)
                    ' BETWEEN includes both ends, and the Date-typed parameters drop any time, so
                    ' a lead dated on EnDate is still listed.
                    adapter.SelectCommand.Parameters.Add("@StDate", SqlDbType.Date).Value = DateValue(GlobalVariables.StDate)
                    adapter.SelectCommand.Parameters.Add("@EnDate", SqlDbType.Date).Value = DateValue(GlobalVariables.EnDate)
                    adapter.Fill(leads)
                End Using
            End Using
            ' Unbinding and clearing first drops the download layout's columns. The bound
            ' DataTable then creates one column per selected field, named as in the query (SrNo,
            ' LeadDate and so on), which ConfigureDataGridViewColumns adjusts afterwards.
            ADGV2.DataSource = Nothing
            ADGV2.Columns.Clear()
            ADGV2.DataSource = leads
            ConfigureDataGridViewColumns()
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnNxt_Click(sender As Object, e As EventArgs) Handles BtnNxt.Click
        MoveCurrentRow(1)
    End Sub

    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        MoveCurrentRow(-1)
    End Sub

    ''' <summary>
    ''' Moves the current cell by stepBy rows and keeps the same column. At the first or last row,
    ''' or with no current cell, nothing changes.
    ''' </summary>
    Private Sub MoveCurrentRow(stepBy As Integer)
        If ADGV2.CurrentCell Is Nothing Then Exit Sub
        Dim target As Integer = ADGV2.CurrentCell.RowIndex + stepBy
        If target >= 0 AndAlso target < ADGV2.Rows.Count Then
            ADGV2.CurrentCell = ADGV2.Rows(target).Cells(ADGV2.CurrentCell.ColumnIndex)
        End If
    End Sub

    Private Async Sub BtnGetIMData_Click(sender As Object, e As EventArgs) Handles BtnGetIMData.Click
        Await DownloadLeadsAsync()
    End Sub

    ''' <summary>
    ''' Fills ADGV2, in the AddDataGridViewColumns layout, with the leads the marketplace API v2
    ''' returns for IMKey between StDate and EnDate.
    ''' </summary>
    Public Async Function DownloadLeadsAsync() As Task
        Dim timeFormat As String = "dd-MMM-yyyy"
        ' The key is escaped for the query string, and a Nothing key becomes an empty one. The
        ' dates use the invariant culture, so the month is an English three-letter abbreviation
        ' whatever the user's culture, followed directly by the start-of-day or end-of-day time.
        Dim url As String = "https://mapi.indiamart.com/wservce/crm/crmListing/v2/?glusr_crm_key=" & Uri.EscapeDataString(If(GlobalVariables.IMKey, "")) &
            "&start_time=" & DateValue(GlobalVariables.StDate).ToString(timeFormat, CultureInfo.InvariantCulture) & "00:00:00" &
            "&end_time=" & DateValue(GlobalVariables.EnDate).ToString(timeFormat, CultureInfo.InvariantCulture) & "23:59:59"
        Try
            Dim reply As IMAPIV2Response
            Using client As New HttpClient()
                ' The whole reply is read as one string and mapped onto IMAPIV2Response. A network
                ' error, an HTTP error status or invalid JSON ends in the Catch below and leaves
                ' the grid as it was.
                reply = New JavaScriptSerializer().Deserialize(Of IMAPIV2Response)(Await client.GetStringAsync(url))
            End Using
            ' A FAILURE reply only shows the API's message: the grid keeps its rows and layout,
            ' and lastDownloadTime is not updated.
            If reply.STATUS = "FAILURE" Then
                MessageBox.Show(reply.MESSAGE, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            ' From here on, the grid holds unbound rows in the AddDataGridViewColumns layout. A
            ' successful reply with no leads therefore leaves it empty but with the download
            ' headers.
            ADGV2.DataSource = Nothing
            ADGV2.Columns.Clear()
            AddDataGridViewColumns()
            If reply.RESPONSE IsNot Nothing Then
                For Each lead As RESPONSE In reply.RESPONSE
                    ' Rows.Count is read before the row is added, so serials run 1, 2, 3 in the
                    ' order the API returns the leads. Column 0 (ID) is blank because these leads
                    ' are not in LDetails yet. Remark1 gets the query message, Remark2 is blank
                    ' and Status is New.
                    ADGV2.Rows.Add("", lead.UNIQUE_QUERY_ID, ADGV2.Rows.Count + 1, lead.QUERY_TIME, lead.SENDER_NAME, lead.SENDER_COMPANY,
                                   lead.SENDER_MOBILE, lead.SENDER_CITY, lead.SENDER_STATE, lead.SENDER_COUNTRY_ISO, lead.QUERY_TYPE,
                                   lead.QUERY_PRODUCT_NAME, lead.SENDER_EMAIL, lead.SENDER_ADDRESS, lead.SENDER_EMAIL_ALT,
                                   lead.SENDER_MOBILE_ALT, lead.RECEIVER_MOBILE, lead.QUERY_MESSAGE, "", "New")
                Next
            End If
            ' Recorded only when the reply was not a FAILURE and the grid was filled.
            My.Settings.lastDownloadTime = Now
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub BtnSaveData_Click(sender As Object, e As EventArgs) Handles BtnSaveData.Click
        SaveDownloadedLeads()
    End Sub

    ''' <summary>
    ''' Inserts each lead of the grid whose QID is not yet in LDetails, with the next SrNo, then
    ''' reloads. Returns how many were saved.
    ''' </summary>
    Public Function SaveDownloadedLeads() As Integer
        ' This only warns. The tests see a message naming the row, column and value, and the leads
        ' are still saved.
        ValidateSpecialCharacters(SpecialCharacters)
        Dim saved As Integer = 0
        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                connection.Open()
                ' The next serial follows the highest SrNo in the whole table, not just in the
                ' grid. An empty table returns no row (Nothing) and starts at 1; a highest SrNo of
                ' 57 gives 58 for the first new lead.
                Dim maxSrNo As Object = New SqlCommand("SELECT TOP 1 SrNo FROM LDetails ORDER BY SrNo DESC", connection).ExecuteScalar()
                Dim nextSrNo As Integer = If(maxSrNo Is Nothing OrElse IsDBNull(maxSrNo), 1, CInt(maxSrNo) + 1)
                For Each row As DataGridViewRow In ADGV2.Rows
                    Dim qid As String = Convert.ToString(row.Cells(1).Value)
                    ' Rows without a QID, such as a blank new row, are skipped.
                    If qid = "" Then Continue For
                    ' A QID already in LDetails is skipped without using up a serial, so saving
                    ' the same download twice inserts nothing the second time. Each lead is
                    ' checked and inserted on its own, with no transaction, so an error part way
                    ' keeps the rows already inserted.
                    Using check As New SqlCommand("SELECT COUNT(*) FROM LDetails WHERE QID = @QID", connection)
                        check.Parameters.AddWithValue("@QID", qid)
                        If CInt(check.ExecuteScalar()) > 0 Then Continue For
                    End Using
                    Dim insertQuery As String = "INSERT INTO LDetails (QID, SrNo, LeadDate, BName, CompName, Mob, BCity, BState, BCountry, LType, ProdName, BEmail, BAddress, AltEMail, AltMob, BReceiver, Remark1, Remark2, Status, MailSent) VALUES (@QID, @SrNo, @LeadDate, @BName, @CompName, @Mob, @BCity, @BState, @BCountry, @LType, @ProdName, @BEmail, @BAddress, @AltEMail, @AltMob, @BReceiver, @Remark1, @Remark2, @Status, 0)"
                    Using insert As New SqlCommand(insertQuery, connection)
                        ' names(i) takes cell i + 1, so this list must keep the grid's order from
                        ' QID (cell 1) to Status (cell 19). Cell 0, the ID, is left to the
                        ' database, and MailSent is set to 0 in the SQL.
                        Dim names() As String = {"@QID", "@SrNo", "@LeadDate", "@BName", "@CompName", "@Mob", "@BCity", "@BState", "@BCountry", "@LType", "@ProdName", "@BEmail", "@BAddress", "@AltEMail", "@AltMob", "@BReceiver", "@Remark1", "@Remark2", "@Status"}
                        For i As Integer = 0 To names.Length - 1
                            ' Empty cells are sent as empty strings.
                            insert.Parameters.AddWithValue(names(i), If(row.Cells(i + 1).Value, ""))
                        Next
                        ' The grid's own serial and full query time are replaced: SrNo by the
                        ' running database serial, and LeadDate by the date part of cell 3. A
                        ' query time of today at 14:05 is stored as today.
                        insert.Parameters("@SrNo").Value = nextSrNo
                        insert.Parameters("@LeadDate").Value = CDate(row.Cells(3).Value).Date
                        insert.ExecuteNonQuery()
                    End Using
                    ' Serials advance only for inserted leads. With a highest SrNo of 57, three
                    ' new leads get 58, 59 and 60, even if skipped leads sit between them in the
                    ' grid.
                    nextSrNo += 1
                    saved += 1
                Next
            End Using
            LogTrace($"{saved} downloaded leads saved.")
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The reload runs even after an error, so it shows whatever was saved. It also switches
        ' the grid back to the LDetails layout.
        BtnLoadData.PerformClick()
        Return saved
    End Function

    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        ' DownloadInterval is in seconds, with a floor of 1: 0 or a negative value gives 1000 ms,
        ' and 5 gives 5000 ms.
        Timer1.Interval = Math.Max(1, My.Settings.DownloadInterval) * 1000
        Timer1.Start()
        ' Timer1_Tick reads AutoDownloadState before restarting, so setting it here and clearing
        ' it in BtnStop decides whether the cycle goes on.
        My.Settings.AutoDownloadState = 1
        BtnStart.Enabled = False
    End Sub

    Private Sub BtnStop_Click(sender As Object, e As EventArgs) Handles BtnStop.Click
        Timer1.Stop()
        My.Settings.AutoDownloadState = 0
        ' Start comes back only when the licence status is not "False".
        BtnStart.Enabled = SessionData.LicStatus <> "False"
    End Sub

    Private Async Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped while a cycle runs, so a slow download, save or mailing cannot
        ' overlap the next tick. The interval counts from the end of one cycle to the next tick.
        Timer1.Stop()
        ' Sets the current month as the range, and reloads the grid, before downloading. Each
        ' cycle therefore fetches the whole month, and leads saved earlier are skipped by their
        ' QID.
        RBtMonth.PerformClick()
        Await DownloadLeadsAsync()
        SaveDownloadedLeads()
        ' AutoMailEnabled is a string setting read through CBool, so "0" turns auto mail off.
        If CBool(My.Settings.AutoMailEnabled) Then
            Dim settings As DataTable = Await CacheSettingsAsync()
            If settings IsNot Nothing Then
                Await FrmSendMail.SendBulkMailAsync(settings.Rows(cacheSettingsTableRowIndex)("AutoMailPath").ToString())
            End If
        End If
        ' The timer restarts only if the state is still 1. A BtnStop click during the awaited
        ' steps sets it to 0 and so ends the cycle for good.
        If My.Settings.AutoDownloadState = 1 Then Timer1.Start()
    End Sub

    Private Sub BtnAddRec_Click(sender As Object, e As EventArgs) Handles BtnAddRec.Click
        Dim row As DataGridViewRow = ADGV2.CurrentRow
        If row IsNot Nothing Then
            ' Cells are read by position, which is the same in the loaded and the downloaded grid:
            ' 1 is the QID, 3 the date, 4 to 12 the buyer fields, and 17 to 19 the remarks and
            ' status.
            FrmLeadDetails.TxtLID.Text = Convert.ToString(row.Cells(1).Value)
            ' IsDate guards the date, so a blank or unparsable value leaves the box empty instead
            ' of throwing.
            FrmLeadDetails.TxtDate.Text = If(IsDate(row.Cells(3).Value), CDate(row.Cells(3).Value).ToShortDateString(), "")
            FrmLeadDetails.TxtBuyer.Text = Convert.ToString(row.Cells(4).Value)
            FrmLeadDetails.TxtCompany.Text = Convert.ToString(row.Cells(5).Value)
            FrmLeadDetails.TxtMobile.Text = Convert.ToString(row.Cells(6).Value)
            FrmLeadDetails.TxtCity.Text = Convert.ToString(row.Cells(7).Value)
            FrmLeadDetails.TxtState.Text = Convert.ToString(row.Cells(8).Value)
            FrmLeadDetails.TxtCountry.Text = Convert.ToString(row.Cells(9).Value)
            FrmLeadDetails.CmbType.Text = Convert.ToString(row.Cells(10).Value)
            FrmLeadDetails.TxtProduct.Text = Convert.ToString(row.Cells(11).Value)
            FrmLeadDetails.TxteMail.Text = Convert.ToString(row.Cells(12).Value)
            FrmLeadDetails.TextRemark1.Text = Convert.ToString(row.Cells(17).Value)
            FrmLeadDetails.TextRemark2.Text = Convert.ToString(row.Cells(18).Value)
            FrmLeadDetails.ComboStatus.Text = Convert.ToString(row.Cells(19).Value)
        Else
            ' With no current row, only the date is set to today, and the other boxes keep what
            ' the form already holds.
            FrmLeadDetails.TxtDate.Text = Today.ToShortDateString()
        End If
        FrmLeadDetails.Show()
    End Sub

    Private Sub DeleteSelectedRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteSelectedRowsToolStripMenuItem.Click
        ' Takes column 0 (the ID) of every row that has a selected cell, once per row. Several
        ' cells selected in one row therefore delete that lead once.
        Dim ids = ADGV2.SelectedCells.Cast(Of DataGridViewCell)().Select(Function(c) ADGV2.Rows(c.RowIndex).Cells(0).Value).Distinct().ToList()
        Try
            Using connection As New SqlConnection(GlobalVariables.ConnectionString)
                connection.Open()
                ' Each delete runs on its own, without a transaction, so an error stops the loop
                ' and keeps the earlier deletes. The grid is reloaded either way.
                For Each id As Object In ids
                    Using command As New SqlCommand("DELETE FROM LDetails WHERE ID = @ID", connection)
                        command.Parameters.AddWithValue("@ID", id)
                        command.ExecuteNonQuery()
                    End Using
                Next
            End Using
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        BtnLoadData.PerformClick()
    End Sub

    Private Sub BtnMail_Click(sender As Object, e As EventArgs) Handles BtnMail.Click
        ' Cell 12 is the buyer's e-mail in both grid layouts. With no current row, the form opens
        ' without an address.
        If ADGV2.CurrentRow IsNot Nothing Then FrmSendMail.TxtBxToMail.Text = Convert.ToString(ADGV2.CurrentRow.Cells(12).Value)
        FrmSendMail.Show()
    End Sub

    Private Async Sub SendMailInBulk_Click(sender As Object, e As EventArgs) Handles SendMailInBulk.Click
        Await FrmSendMail.SendBulkMailAsync(Nothing)
    End Sub

    Private Sub BtnWhatsApp_Click(sender As Object, e As EventArgs) Handles BtnWhatsApp.Click
        ' Cell 6 is the buyer's mobile in both grid layouts.
        If ADGV2.CurrentRow IsNot Nothing Then FrmWaPro.TxtSelectedNumber.Text = Convert.ToString(ADGV2.CurrentRow.Cells(6).Value)
        FrmWaPro.Show()
    End Sub

    Private Sub AppSettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AppSettingsToolStripMenuItem.Click
        FrmAppSettings.Show()
    End Sub

    Private Sub ManageUsersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManageUsersToolStripMenuItem.Click
        FrmUsers.Show()
    End Sub

    Private Sub BtnChangeUser_Click(sender As Object, e As EventArgs) Handles BtnChangeUser.Click
        ' The window is hidden, not closed, because closing it would end the program through
        ' FormClosed. When the login form closes, FrmStartup ends the program if this window is
        ' still hidden. VisibleChanged reruns CheckUserStatus when the window is shown again.
        Me.Hide()
        FrmStartup2.Show()
    End Sub

    Private Sub ExportToExcelToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ExportToExcelToolStripMenuItem1.Click
        Try
            Using dialog As New SaveFileDialog()
                dialog.Filter = "Excel Files (*.xlsx)|*.xlsx"
                dialog.FileName = "Leads.xlsx"
                If dialog.ShowDialog() = DialogResult.OK Then ExportGridToExcel(dialog.FileName)
            End Using
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ImportExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportExcelToolStripMenuItem.Click
        Try
            Using dialog As New OpenFileDialog()
                dialog.Filter = "Excel Files (*.xlsx)|*.xlsx"
                If dialog.ShowDialog() = DialogResult.OK Then ImportExcelToGrid(dialog.FileName)
            End Using
        Catch ex As Exception
            LogError(ex)
            MessageBox.Show(ex.Message, "DorriTra Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the visible columns of ADGV2 (and always column 1, the QId, which the loaded grid
    ''' hides but ImportExcelToGrid needs) to the sheet "Leads": header texts in row 1, then one
    ''' row per grid row. Dates stay dates, everything else is written as text.
    ''' </summary>
    Public Sub ExportGridToExcel(path As String)
        ' Chosen columns keep their grid order, so sheet column c + 1 always holds columns(c).
        Dim columns As New List(Of DataGridViewColumn)
        For Each column As DataGridViewColumn In ADGV2.Columns
            If column.Visible OrElse column.Index = 1 Then columns.Add(column)
        Next
        Using workbook As New ClosedXML.Excel.XLWorkbook()
            Dim sheet = workbook.Worksheets.Add("Leads")
            For c As Integer = 0 To columns.Count - 1
                sheet.Cell(1, c + 1).Value = columns(c).HeaderText
            Next
            Dim r As Integer = 2
            For Each row As DataGridViewRow In ADGV2.Rows
                If row.IsNewRow Then Continue For
                For c As Integer = 0 To columns.Count - 1
                    Dim value As Object = row.Cells(columns(c).Index).Value
                    ' Date values stay dates, so the import reads them back as DateTime. Numbers
                    ' and every other value become text, so a serial of 12 is written as the
                    ' string 12.
                    If TypeOf value Is Date Then
                        sheet.Cell(r, c + 1).Value = CDate(value)
                    Else
                        sheet.Cell(r, c + 1).Value = Convert.ToString(value)
                    End If
                Next
                r += 1
            Next
            workbook.SaveAs(path)
        End Using
    End Sub

    ''' <summary>
    ''' Fills ADGV2, in the AddDataGridViewColumns layout, from the first sheet of the workbook:
    ''' row 1 holds the headers, each sheet column goes to the grid column of the same header
    ''' text (or of its name in ExcelHeaderAliases). Rows without a QId are skipped.
    ''' </summary>
    Public Sub ImportExcelToGrid(path As String)
        ' The grid is rebuilt in the download layout before the file is read, so an empty or
        ' header-only sheet leaves it empty with the download headers.
        ADGV2.DataSource = Nothing
        ADGV2.Columns.Clear()
        AddDataGridViewColumns()
        Using workbook As New ClosedXML.Excel.XLWorkbook(path)
            Dim sheet = workbook.Worksheet(1)
            ' LastCellUsed is Nothing on a sheet with no used cell, where LastRowUsed and
            ' LastColumnUsed would have nothing to return.
            If sheet.LastCellUsed() Is Nothing Then Exit Sub
            Dim lastRow As Integer = sheet.LastRowUsed().RowNumber()
            Dim lastColumn As Integer = sheet.LastColumnUsed().ColumnNumber()
            ' For each sheet column, the index of its grid column, or -1.
            Dim target(lastColumn) As Integer
            For c As Integer = 1 To lastColumn
                Dim header As String = sheet.Cell(1, c).GetString().Trim()
                ' An alias turns a header of the loaded grid into the matching header of this
                ' layout, such as LeadDate into Date or SrNo into Serial. Other headers are
                ' compared as they are, ignoring case.
                If ExcelHeaderAliases.ContainsKey(header) Then header = ExcelHeaderAliases(header)
                target(c) = -1
                For Each column As DataGridViewColumn In ADGV2.Columns
                    ' The loop does not stop at a match, so if two grid columns share a header,
                    ' the later one wins. A header with no match keeps -1, and that sheet column
                    ' is dropped.
                    If String.Equals(column.HeaderText, header, StringComparison.OrdinalIgnoreCase) Then target(c) = column.Index
                Next
            Next
            For r As Integer = 2 To lastRow
                ' Holds one value per grid column. A grid column that no sheet column maps to
                ' stays Nothing.
                Dim values(ADGV2.Columns.Count - 1) As Object
                For c As Integer = 1 To lastColumn
                    If target(c) < 0 Then Continue For
                    Dim cell = sheet.Cell(r, c)
                    ' Date cells come back as DateTime, so an exported date returns as a date.
                    ' Every other cell is taken as trimmed text.
                    If cell.DataType = ClosedXML.Excel.XLDataType.DateTime Then
                        values(target(c)) = cell.GetDateTime()
                    Else
                        values(target(c)) = cell.GetString().Trim()
                    End If
                Next
                ' Grid column 1 is the QID. A row without one, such as a blank row inside the used
                ' range, is not added.
                If Convert.ToString(values(1)) = "" Then Continue For
                ADGV2.Rows.Add(values)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Headers of the grid that BtnLoadData shows which differ from those of AddDataGridViewColumns
    ''' (the others, such as QID, Mobile, e-mail or Status, already match ignoring case).
    ''' </summary>
    Private ReadOnly ExcelHeaderAliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"SrNo", "Serial"}, {"LeadDate", "Date"}, {"Company Name", "Company"}, {"LType", "Type"},
        {"BState", "State"}, {"BCountry", "Country"}, {"BAddress", "Address"}, {"BReceiver", "Receiver"}}
End Class
End Namespace
