Imports System.Threading

''' <summary>
''' Download leads, save downloaded leads and auto-download, against the lead API stand-in
''' (stubs/internet/leads.json). Handlers behind the licence lock are raised directly.
''' Each test leaves My.Settings, the key and the date range as it found them, and LDetails
''' without the stand-in's leads.
''' </summary>
Public Class LeadsTests
    Implements IDisposable

    ''' <summary>The stand-in's leads for STUBKEY0001, oldest first, as the API orders them.</summary>
    Private Shared ReadOnly ApiLeads As (Qid As String, DaysAgo As Integer)() =
        {("2900000104", 40), ("2900000103", 2), ("2900000102", 1), ("2900000101", 0)}

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so these fields hold
    ''' the values from before that one test, and Dispose puts them back.
    ''' </summary>
    Private ReadOnly settings As (Interval As Integer, State As Integer, AutoMail As String, LastDownload As Date) =
        (My.Settings.DownloadInterval, My.Settings.AutoDownloadState, My.Settings.AutoMailEnabled, My.Settings.lastDownloadTime)
    Private ReadOnly range As (StDate As String, EnDate As String) = (GlobalVariables.StDate, GlobalVariables.EnDate)

    Public Sub Dispose() Implements IDisposable.Dispose
        My.Settings.DownloadInterval = settings.Interval
        My.Settings.AutoDownloadState = settings.State
        My.Settings.AutoMailEnabled = settings.AutoMail
        My.Settings.lastDownloadTime = settings.LastDownload
        ' If no range was set before the test, the test's own range is left in place.
        If range.StDate IsNot Nothing Then
            GlobalVariables.StDate = range.StDate
            GlobalVariables.EnDate = range.EnDate
        End If
        ' Without a connection string, there is no database to clean.
        If GlobalVariables.ConnectionString <> "" Then ForgetApiLeads()
    End Sub

    Private Shared Sub ForgetApiLeads()
        ' The pattern matches all four QIDs in ApiLeads, 2900000101 to 2900000104.
        Query("DELETE FROM LDetails WHERE QID LIKE '29000001%'")
    End Sub

    Private Shared Function SavedApiLeads() As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM LDetails WHERE QID LIKE '29000001%'"))
    End Function

    Private Shared Function ApiLeadsBetween(first As Date, last As Date) As List(Of String)
        ' Lists, in API order, the leads whose day (today minus DaysAgo) falls within first..last.
        ' From two days ago to today, that gives 2900000103, 2900000102 and 2900000101.
        Return ApiLeads.Where(Function(l) Today.AddDays(-l.DaysAgo) >= first AndAlso Today.AddDays(-l.DaysAgo) <= last).Select(Function(l) l.Qid).ToList()
    End Function

    ''' <summary>Downloads first..last, as BtnGetIMData does, and waits for the download's end.</summary>
    Private Shared Sub Download(first As Date, last As Date)
        GlobalVariables.StDate = first.ToShortDateString()
        GlobalVariables.EnDate = last.ToShortDateString()
        ' DownloadLeadsAsync starts on the UI thread, and its Task is polled until done, so the
        ' grid is final when Download returns.
        Dim done As Task = Ui(Function() Main.DownloadLeadsAsync())
        WaitFor(Function() done.IsCompleted)
    End Sub

    Private Shared Function Column(index As Integer) As List(Of String)
        Return Ui(Function() Main.ADGV2.Rows.Cast(Of DataGridViewRow)().Select(Function(r) Convert.ToString(r.Cells(index).Value)).ToList())
    End Function

    Private Shared Function Header(index As Integer) As String
        Return Ui(Function() Main.ADGV2.Columns(index).HeaderText)
    End Function

    <Fact>
    Public Sub GetLeadsShowsTheMonthsLeadsAsTheApiGivesThem()
        EnsureMainWindow()
        Ui(Sub() Main.RBtMonth.PerformClick())
        Ui(Sub() Main.BtnGetIMData.PerformClick())
        ' The click handler returns before its download finishes, so the test waits for the
        ' download layout's Serial header.
        WaitFor(Function() Main.ADGV2.Columns(2).HeaderText = "Serial")
        ' The expected list depends on the day of the month: on the 1st only today's lead is in
        ' range, and the lead from 40 days ago never is.
        Dim expected As List(Of String) = ApiLeadsBetween(DateValue(GlobalVariables.StDate), DateValue(GlobalVariables.EnDate))
        Assert.Equal(expected, Column(1))
        Assert.Equal(Enumerable.Range(1, expected.Count).Select(Function(i) i.ToString()), Column(2))
        ' The last row is today's lead, and column 3 keeps the API's raw query-time text.
        Assert.Equal("Ravi Kumar", Column(4).Last())
        Assert.StartsWith(Today.ToString("yyyy-MM-dd "), Column(3).Last())
    End Sub

    <Fact>
    Public Sub WrongKeyShowsTheFailureAndLeavesTheGrid()
        EnsureMainWindow()
        Ui(Sub() Main.RBtMonth.PerformClick())
        Dim shown As List(Of String) = Column(1)
        TakeMessages()
        Dim key As String = GlobalVariables.IMKey
        GlobalVariables.IMKey = "WRONGKEY0001"
        ' The key is put back in Finally, so a failed download cannot leave the wrong key for
        ' later tests.
        Try
            Download(DateValue(GlobalVariables.StDate), DateValue(GlobalVariables.EnDate))
        Finally
            GlobalVariables.IMKey = key
        End Try
        Assert.Equal({"It looks like you have entered an invalid key (glusr_crm_key). Please check the key and try again."}, TakeMessages())
        ' The grid must keep the loaded layout and the same QIDs it showed before.
        Assert.Equal("SrNo", Header(2))
        Assert.Equal(shown, Column(1))
    End Sub

    <Fact>
    Public Sub RangeWithoutLeadsGivesNoRows()
        EnsureMainWindow()
        Ui(Sub() Main.RBtMonth.PerformClick())
        TakeMessages()
        ' A week a year back holds none of the leads. The reply therefore brings no message, and
        ' the grid ends up in the download layout with no rows.
        Download(Today.AddYears(-1), Today.AddYears(-1).AddDays(7))
        Assert.Empty(TakeMessages())
        Assert.Equal("Serial", Header(2))
        Assert.Equal(0, Ui(Function() Main.ADGV2.Rows.Count))
    End Sub

    <Fact>
    Public Sub SaveStoresNewLeadsWithTheNextSrNoAndSkipsSavedOnes()
        EnsureMainWindow()
        ForgetApiLeads()
        Dim twoDaysAgo As Date = Today.AddDays(-2)
        ' Saving the lead from two days ago first fixes its serial. The second download, from two
        ' days ago to today, holds it again, so it is skipped and the other two take the next
        ' serials in API order.
        Download(twoDaysAgo, twoDaysAgo)
        Dim maxSrNo As Integer = CInt(Scalar("SELECT MAX(SrNo) FROM LDetails"))
        Ui(Sub() Raise(Main, "BtnSaveData_Click"))
        Assert.Equal(maxSrNo + 1, CInt(Scalar("SELECT SrNo FROM LDetails WHERE QID = '2900000103'")))

        Download(twoDaysAgo, Today)
        Ui(Sub() Raise(Main, "BtnSaveData_Click"))
        Dim saved As DataTable = Query("SELECT QID, SrNo, LeadDate FROM LDetails WHERE QID LIKE '29000001%' ORDER BY SrNo")
        Assert.Equal({"2900000103", "2900000102", "2900000101"}, saved.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("QID"))))
        Assert.Equal({maxSrNo + 1, maxSrNo + 2, maxSrNo + 3}, saved.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("SrNo"))))
        ' The second saved lead is 2900000102, one day old, stored with its time dropped.
        Assert.Equal(Today.AddDays(-1), CDate(saved.Rows(1)("LeadDate")))
        ' The SrNo header shows that the save reloaded the grid from LDetails.
        Assert.Equal("SrNo", Header(2))
        Assert.Equal({"2900000103", "2900000102", "2900000101"}, Column(1).Where(Function(q) q.StartsWith("29000001")))
    End Sub

    <Fact>
    Public Sub SpecialCharacterIsWarnedOfAndTheLeadsAreSaved()
        EnsureMainWindow()
        ForgetApiLeads()
        Download(Today.AddDays(-1), Today)
        TakeMessages()
        Ui(Sub() Raise(Main, "BtnSaveData_Click"))
        ' The download from yesterday to today starts with 2900000102, whose company holds an
        ' apostrophe from SpecialCharacters, so the warning names row 1. Both leads are still
        ' saved with the apostrophe intact.
        Assert.Equal({"Special characters found in row 1, column Company: Desai's Exports"}, TakeMessages())
        Assert.Equal(2, SavedApiLeads())
        Assert.Equal("Desai's Exports", CStr(Scalar("SELECT CompName FROM LDetails WHERE QID = '2900000102'")))
    End Sub

    <Fact>
    Public Sub AutoDownloadSavesTheMonthOnEachTickUntilStopped()
        EnsureMainWindow()
        ForgetApiLeads()
        My.Settings.DownloadInterval = 1
        My.Settings.AutoMailEnabled = "0"
        Dim firstDay As New Date(Today.Year, Today.Month, 1)
        Dim month As Integer = ApiLeadsBetween(firstDay, firstDay.AddMonths(1).AddDays(-1)).Count
        Try
            Ui(Sub() Raise(Main, "BtnStart_Click"))
            ' A DownloadInterval of 1 must give a 1000 ms timer.
            Assert.True(Ui(Function() Main.Timer1.Enabled AndAlso Main.Timer1.Interval = 1000))
            WaitFor(Function() SavedApiLeads() = month)
            Ui(Sub() Main.BtnStop.PerformClick())
            ' Sleeping longer than two intervals shows that no tick restarts the timer after Stop.
            Thread.Sleep(2500)
            Assert.False(Ui(Function() Main.Timer1.Enabled))
            Assert.Equal(month, SavedApiLeads())

            ' The demo user's window stops it as well (and locks what demo locks; put back after).
            Ui(Sub() Raise(Main, "BtnStart_Click"))
            Assert.True(Ui(Function() Main.Timer1.Enabled))
            Dim admin As String = SessionData.UserName
            Dim locked() As Object = Ui(Function() New Object() {Main.ImportExcelToolStripMenuItem, Main.SendMailInBulk, Main.BtnGetIMData, Main.BtnSaveData, Main.BtnMail,
                Main.BtnWhatsApp, Main.BtnAddRec, Main.BtnNxt, Main.BtnPrev, Main.BtnStart, Main.ExportToExcelToolStripMenuItem1})
            Dim enabled() As Boolean = Ui(Function() locked.Select(Function(c) CBool(CallByName(c, "Enabled", CallType.Get))).ToArray())
            Try
                SessionData.UserName = "demo"
                Ui(Sub() CheckUserStatus())
                ' CheckUserStatus for the demo user turns the timer off.
                Assert.False(Ui(Function() Main.Timer1.Enabled))
            Finally
                SessionData.UserName = admin
                Ui(Sub()
                       CheckUserStatus()
                       For i As Integer = 0 To locked.Length - 1
                           CallByName(locked(i), "Enabled", CallType.Let, enabled(i))
                       Next
                   End Sub)
            End Try
        Finally
            ' BtnStop_Click clears AutoDownloadState, so a tick still in progress does not restart
            ' the timer after the test.
            Ui(Sub() Raise(Main, "BtnStop_Click"))
        End Try
    End Sub
End Class
