''' <summary>
''' The main window's load, the month's leads, next and previous, lead details, delete rows
''' and the grid layout saved on close. Handlers behind the licence lock are
''' raised directly.
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub LoadLocksTheWindowWhenTheLicenceIsRefused()
        ' Opening the main window without a valid licence disables the data, mail, start, admin
        ' and row menu controls, while the data fetch button stays enabled.
        EnsureMainWindow()
        Ui(Sub()
               Assert.False(Main.BtnSaveData.Enabled)
               Assert.False(Main.BtnMail.Enabled)
               Assert.False(Main.BtnStart.Enabled)
               Assert.False(Main.AdminSettingsMenuStrip.Enabled)
               Assert.False(Main.ContextMenuRightRow.Enabled)
               Assert.True(Main.BtnGetIMData.Enabled)
               Assert.Equal("Demo or Expired", Forms.FrmAppSettings.LblLicenseDate.Text)
               Assert.Contains("Logged in as: Admin", Main.InformationLabel.Text)
               Assert.Contains("Contoso Traders", Main.InformationLabel.Text)
               Assert.True(Main.ManageUsersToolStripMenuItem.Available)
           End Sub)
        ' The log shows that load ran the date, update and licence checks, in the trace the
        ' program writes.
        Dim trace As String = File.ReadAllText(logFilePath)
        Assert.Contains("Server Date is checked", trace)
        Assert.Contains("Application Update is checked", trace)
        Assert.Contains("Server License check failed.", trace)
    End Sub

    <Fact>
    Public Sub PlainUserSeesNoAdminMenus()
        EnsureMainWindow()
        ' The user name is saved so the Finally can put back the admin session for later tests.
        Dim admin As String = SessionData.UserName
        Try
            SessionData.UserName = "clerk"
            ' CheckUserStatus recomputes which menus are shown from SessionData.UserName, so it
            ' must run again after each change of that name.
            Ui(Sub() CheckUserStatus())
            Assert.False(Ui(Function() Main.ManageUsersToolStripMenuItem.Available OrElse Main.DeleteSelectedRowsToolStripMenuItem.Available))
        Finally
            SessionData.UserName = admin
            Ui(Sub() CheckUserStatus())
        End Try
    End Sub

    <Fact>
    Public Sub ReminderBadgeCountsTodaysReminders()
        EnsureMainWindow()
        ' Clears every reminder, so the count starts at zero and the badge is hidden.
        Query("UPDATE LDetails SET ReminderDate = NULL")
        Assert.Equal(0, Ui(Function() GetTodaysRemindersCount()))
        Assert.False(Ui(Function() Main.lblUnreadCount.Visible))
        ' One lead with today's reminder gives a count of 1, which the badge shows as text.
        Query("UPDATE LDetails SET ReminderDate = @p0 WHERE QID = '900000001'", Today)
        Assert.Equal(1, Ui(Function() GetTodaysRemindersCount()))
        Assert.Equal("1", Ui(Function() Main.lblUnreadCount.Text))
        ' Reminders are cleared again so later tests start from no reminders.
        Query("UPDATE LDetails SET ReminderDate = NULL")
    End Sub

    <Fact>
    Public Sub MonthShowsThisMonthsLeadsWithTheirHeaders()
        EnsureMainWindow()
        Ui(Sub() Main.RBtMonth.PerformClick())
        ' For example, in February of a non-leap year, StDate is 1 February and EnDate is 1 March
        ' minus one day, which is 28 February.
        Dim firstDay As New Date(Today.Year, Today.Month, 1)
        Assert.Equal(firstDay, DateValue(GlobalVariables.StDate))
        Assert.Equal(firstDay.AddMonths(1).AddDays(-1), DateValue(GlobalVariables.EnDate))
        ' BETWEEN includes both ends, so leads on the first and the last day of the month are
        ' counted.
        Dim expected As Integer = CInt(Scalar("SELECT COUNT(*) FROM LDetails WHERE LeadDate BETWEEN @p0 AND @p1", firstDay, firstDay.AddMonths(1).AddDays(-1)))
        ' The test data must hold at least three leads this month; the next and previous test
        ' relies on having more than one row.
        Assert.True(expected >= 3)
        Assert.Equal(expected, Ui(Function() Main.ADGV2.Rows.Count))
        Assert.Equal("Buyer Name", Ui(Function() Main.ADGV2.Columns(4).HeaderText))
        ' The QID column is hidden, yet rows can still be found by its cell value.
        Assert.False(Ui(Function() Main.ADGV2.Columns("QID").Visible))
    End Sub

    <Fact>
    Public Sub NextAndPreviousStopAtTheEnds()
        EnsureMainWindow()
        Ui(Sub() Main.RBtMonth.PerformClick())
        Dim last As Integer = Ui(Function() Main.ADGV2.Rows.Count) - 1
        Ui(Sub() Main.ADGV2.CurrentCell = Main.ADGV2.Rows(0).Cells(4))
        ' Previous on row 0 stays on row 0 instead of wrapping round or throwing.
        Ui(Sub() Raise(Main, "BtnPrev_Click"))
        Assert.Equal(0, Ui(Function() Main.ADGV2.CurrentCell.RowIndex))
        Ui(Sub() Raise(Main, "BtnNxt_Click"))
        Assert.Equal(1, Ui(Function() Main.ADGV2.CurrentCell.RowIndex))
        Ui(Sub() Main.ADGV2.CurrentCell = Main.ADGV2.Rows(last).Cells(4))
        ' Next on the last row stays on it.
        Ui(Sub() Raise(Main, "BtnNxt_Click"))
        Assert.Equal(last, Ui(Function() Main.ADGV2.CurrentCell.RowIndex))
    End Sub

    ''' <summary>
    ''' A rowIndex of -1 leaves the current cell as it is before the details form is opened for the
    ''' current row.
    ''' </summary>
    Private Shared Function OpenLeadDetails(rowIndex As Integer) As FrmLeadDetails
        Ui(Sub() Main.RBtMonth.PerformClick())
        Ui(Sub()
               If rowIndex >= 0 Then Main.ADGV2.CurrentCell = Main.ADGV2.Rows(rowIndex).Cells(4)
               Raise(Main, "BtnAddRec_Click")
           End Sub)
        Return Ui(Function() Forms.FrmLeadDetails)
    End Function

    <Fact>
    Public Sub LeadDetailsAddsUpdatesAndDeletesALead()
        EnsureMainWindow()
        ' Removes a lead left over from an earlier failed run, since the add below uses the same
        ' ID.
        Query("DELETE FROM LDetails WHERE QID = '990000001'")
        ' A new lead gets the highest SrNo plus one.
        Dim maxSrNo As Integer = CInt(Scalar("SELECT MAX(SrNo) FROM LDetails"))
        Dim details As FrmLeadDetails = OpenLeadDetails(0)
        ' The details form opens filled from the current row, so its buyer field equals the grid's
        ' buyer cell.
        Assert.Equal(Ui(Function() Main.ADGV2.Rows(0).Cells(4).Value.ToString()), Ui(Function() details.TxtBuyer.Text))
        Ui(Sub()
               details.TxtLID.Text = "990000001"
               details.TxtDate.Text = Today.ToShortDateString()
               details.TxtBuyer.Text = "Meena Iyer"
               details.BtnAddRecord.PerformClick()
           End Sub)
        Dim added As DataTable = Query("SELECT SrNo, BName FROM LDetails WHERE QID = '990000001'")
        Assert.Equal(maxSrNo + 1, CInt(added.Rows(0)("SrNo")))
        ' The added lead's row is found by its ID in the second cell, and its index is used to
        ' open and delete that lead.
        Dim row As Integer = Ui(Function() Main.ADGV2.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells(1).Value.ToString() = "990000001").Index)

        details = OpenLeadDetails(row)
        Assert.Equal("990000001", Ui(Function() details.TxtLID.Text))
        Ui(Sub()
               details.TxtCompany.Text = "Iyer Textiles"
               details.BtnUpdateRecord.PerformClick()
           End Sub)
        Assert.Equal("Iyer Textiles", Scalar("SELECT CompName FROM LDetails WHERE QID = '990000001'"))

        Ui(Sub()
               Main.ADGV2.CurrentCell = Main.ADGV2.Rows(row).Cells(4)
               ' The delete handler is raised directly and removes the current row's lead from
               ' both the table and the grid.
               Raise(Main, "DeleteSelectedRowsToolStripMenuItem_Click")
           End Sub)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM LDetails WHERE QID = '990000001'")))
        Assert.DoesNotContain(Ui(Function() Main.ADGV2.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value.ToString()).ToList()), Function(q) q = "990000001")
    End Sub

    <Fact>
    Public Sub LeadDetailsRefusesBothNamesEmptyAndUpdatesNoUnknownLead()
        EnsureMainWindow()
        ' The row count is taken first, so neither refused add may change it.
        Dim before As Integer = CInt(Scalar("SELECT COUNT(*) FROM LDetails"))
        Dim details As FrmLeadDetails = OpenLeadDetails(-1)
        TakeMessages()
        Ui(Sub()
               details.TxtLID.Text = "990000002"
               details.TxtBuyer.Text = ""
               details.TxtCompany.Text = ""
               details.BtnAddRecord.PerformClick()
           End Sub)
        ' A lead whose buyer and company names are both empty is refused with a message.
        Assert.Contains("Please enter the Buyer Name and Company Name to save the record!", TakeMessages())
        Ui(Sub()
               details.TxtLID.Text = ""
               details.TxtBuyer.Text = "Meena Iyer"
               details.BtnAddRecord.PerformClick()
           End Sub)
        ' An empty Lead ID is refused even when a buyer name is given.
        Assert.Contains("Please enter a numeric Lead ID and a valid Date to save the record!", TakeMessages())
        Assert.Equal(before, CInt(Scalar("SELECT COUNT(*) FROM LDetails")))
        ' A snapshot of all buyer names in ID order; it must be unchanged after updating an ID
        ' that no lead has.
        Dim names As String = String.Join(",", Query("SELECT BName FROM LDetails ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        Ui(Sub()
               details.TxtLID.Text = "123"
               details.TxtBuyer.Text = "Nobody"
               details.BtnUpdateRecord.PerformClick()
           End Sub)
        Assert.Equal(names, String.Join(",", Query("SELECT BName FROM LDetails ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString())))
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowSavesTheGridLayout()
        EnsureMainWindow()
        Dim layout As String = Path.Combine(Application.StartupPath, "colset.json")
        ' The layout file is deleted first, so finding it after the close shows that the close
        ' wrote it; File.Delete does not throw when the file is missing.
        File.Delete(layout)
        Ui(Sub() Main.RBtMonth.PerformClick())
        Ui(Sub() Main.Close())
        ' The saved layout lists the grid's columns by name.
        Assert.Contains("""ColumnName"": ""BName""", File.ReadAllText(layout))
    End Sub
End Class
