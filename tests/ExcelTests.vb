''' <summary>Job J18: the grid exported to Excel and imported back (ClosedXML).</summary>
Public Class ExcelTests
    <Fact>
    Public Sub ExportedMonthImportsBackAsTheSameLeads()
        EnsureMainWindow()
        Dim main As FrmIMDataMGR = Ui(Function() Forms.FrmIMDataMGR)
        Dim file As String = Path.Combine(Path.GetTempPath(), "dorritra-leads.xlsx")
        Ui(Sub() main.RBtMonth.PerformClick())
        Dim leadsOf = Function() Ui(Function() main.ADGV2.Rows.Cast(Of DataGridViewRow)().
                                        Select(Function(r) r.Cells(1).Value.ToString() & "|" & r.Cells(4).Value.ToString() & "|" & r.Cells(12).Value.ToString()).ToList())
        Dim loaded As List(Of String) = leadsOf()
        Assert.True(loaded.Count >= 3)
        Ui(Sub() main.ExportGridToExcel(file))
        Ui(Sub() main.ImportExcelToGrid(file))
        Assert.Equal("Serial", Ui(Function() main.ADGV2.Columns(2).HeaderText))
        Assert.Equal(loaded, leadsOf())
    End Sub

    <Fact>
    Public Sub SheetWithOnlyTheHeaderRowImportsNoRows()
        EnsureMainWindow()
        Dim file As String = Path.Combine(Path.GetTempPath(), "dorritra-empty.xlsx")
        Using workbook As New ClosedXML.Excel.XLWorkbook()
            Dim sheet = workbook.Worksheets.Add("Leads")
            sheet.Cell(1, 1).Value = "QId"
            sheet.Cell(1, 2).Value = "Buyer Name"
            workbook.SaveAs(file)
        End Using
        Ui(Sub() Forms.FrmIMDataMGR.ImportExcelToGrid(file))
        Assert.Equal(0, Ui(Function() Forms.FrmIMDataMGR.ADGV2.Rows.Count))
    End Sub
End Class
