''' <summary>
''' The grid exported to Excel and imported back (ClosedXML) through the Utility menu's
''' items, raised directly as the menu is behind the licence lock, with their file dialogs answered.
''' </summary>
Public Class ExcelTests
    <Fact>
    Public Sub ExportedMonthImportsBackAsTheSameLeads()
        EnsureMainWindow()
        Dim main As FrmIMDataMGR = Ui(Function() Forms.FrmIMDataMGR)
        Dim file As String = Path.Combine(Path.GetTempPath(), "dorritra-leads.xlsx")
        ' The file is removed first, so File.Exists can only pass if this export wrote it.
        IO.File.Delete(file)
        Ui(Sub() main.RBtMonth.PerformClick())
        Dim leadsOf = Function() Ui(Function() main.ADGV2.Rows.Cast(Of DataGridViewRow)().
                                        Select(Function(r) r.Cells(1).Value.ToString() & "|" & r.Cells(4).Value.ToString() & "|" & r.Cells(12).Value.ToString()).ToList())
        Dim loaded As List(Of String) = leadsOf()
        ' The comparison needs at least three leads in the current month to mean something.
        Assert.True(loaded.Count >= 3)
        Ui(Sub()
               AnswerFileDialog(file)
               Raise(main, "ExportToExcelToolStripMenuItem1_Click")
           End Sub)
        Assert.True(IO.File.Exists(file))
        Ui(Sub()
               AnswerFileDialog(file)
               Raise(main, "ImportExcelToolStripMenuItem_Click")
           End Sub)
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
        Ui(Sub()
               AnswerFileDialog(file)
               Raise(Forms.FrmIMDataMGR, "ImportExcelToolStripMenuItem_Click")
           End Sub)
        Assert.Equal(0, Ui(Function() Forms.FrmIMDataMGR.ADGV2.Rows.Count))
    End Sub
End Class
