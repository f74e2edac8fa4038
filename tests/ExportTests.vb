Imports ClosedXML.Excel

''' <summary>
''' The export job, from the export dialog's Export button handler to the saved workbook, read
''' back with ClosedXML.
''' </summary>
Public Class ExportTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "export-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
        NewPortfolio()
        AddWorkedLease()
        ' Payments on the 15th, so each month also gets a month-end entry.
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.12D, #2/15/2024#, 3, 1000D)
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.FolderPath = _folder
        page.BaseName = "Portfolio"
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Picks the year and levels in the dialog and presses Export. The export ends by starting
    ''' the program named by a hidden string, which is empty here, so that last step throws.
    ''' </summary>
    Private Function Export(leaseLevel As RadioButton) As XLWorkbook
        ' The main window's year and consolidated level, and the edit dialog's lease level, set
        ' with the main window's own handlers held off.
        Dim main = My.MyProject.Forms.MainForm
        main.SuppressEvents = True
        main.cmbDisclosureYear.Items.Clear()
        main.cmbDisclosureYear.Items.Add(2024)
        main.cmbDisclosureYear.SelectedIndex = 0
        main.rbtCombinedDetail.Checked = True
        leaseLevel.Checked = True
        Dim dialog = My.MyProject.Forms.frmExportToExcel
        Raise(dialog, "frmExportToExcel_Load")
        Assert.Equal("2024", dialog.cmbDisclosureYear.Text)
        Assert.True(dialog.optConsolidatedDetail.Checked)
        Dim failure = Record.Exception(Sub() Raise(dialog, "btnExport_Click"))
        Assert.IsType(Of InvalidOperationException)(failure)
        Dim saved = Directory.GetFiles(_folder, "*.xlsx").OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last()
        Return New XLWorkbook(saved)
    End Function

    Private Shared Function Text(sheet As IXLWorksheet, row As Integer, column As Integer) As String
        Return sheet.Cell(row, column).GetFormattedString()
    End Function

    <Fact>
    Public Sub Export_AtDetail_WritesEveryEntryOfEachLease()
        Using book = Export(My.MyProject.Forms.frmEditLease.rbtLeaseDetail)
            Assert.True(File.Exists(Path.Combine(_folder, "Portfolio.xlsx")))
            ' The summary sheet comes first. Sheet1 stays because the sheet to delete is named by a
            ' hidden string; the lease sheets are named by their number alone.
            Assert.Equal({"StringTable 15256", "Sheet1", "0", "1", "2"}, book.Worksheets.Select(Function(s) s.Name).ToArray())
            Assert.StartsWith("Fiscal year ended", Text(book.Worksheet(1), 2, 1))
            Dim sheet = book.Worksheet("1")
            Dim lease = TestSupport.Lease(0)
            For index As Integer = 0 To lease.Schedule.Count - 1
                Dim entry = lease.Schedule(index)
                Assert.Equal(CStr(entry.Date), Text(sheet, 9 + index, 1))
                Assert.Equal(entry.Totals.Cash, sheet.Cell(9 + index, 2).GetValue(Of Decimal)())
                Assert.Equal(entry.Totals.AmortizationExpense, sheet.Cell(9 + index, 6).GetValue(Of Decimal)())
                Assert.Equal(entry.Totals.RightOfUseAssetBalance, sheet.Cell(9 + index, 10).GetValue(Of Decimal)())
                Assert.Equal(entry.Totals.LeaseLiabilityBalance, sheet.Cell(9 + index, 12).GetValue(Of Decimal)())
            Next
            ' The year row follows the detail rows.
            Assert.Equal("2024", Text(sheet, 9 + lease.Schedule.Count, 1))
            ' The consolidated sheet carries the merged schedule at Detail.
            Dim consolidated = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Consolidated
            Assert.Equal(CStr(consolidated.Schedule.Last().Date), Text(book.Worksheet("0"), 8 + consolidated.Schedule.Count, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Export_AtMonthlyAndAnnually_WritesOneRowPerMonthOrYear()
        Dim lease = TestSupport.Lease(1)
        Dim monthEnds = lease.Schedule.Select(Function(e) DateRangeHelper.GetEndOfMonth(e.Date)).Distinct().ToList()
        Assert.True(monthEnds.Count < lease.Schedule.Count)
        Using book = Export(My.MyProject.Forms.frmEditLease.rbtLeaseMonthly)
            Dim sheet = book.Worksheet("1")
            Dim first = TestSupport.Lease(0)
            Dim firstMonths = first.Schedule.Select(Function(e) DateRangeHelper.GetEndOfMonth(e.Date)).Distinct().ToList()
            For index As Integer = 0 To firstMonths.Count - 1
                Assert.Equal(CStr(firstMonths(index)), Text(sheet, 9 + index, 1))
            Next
            Assert.Equal("2024", Text(sheet, 9 + firstMonths.Count, 1))
        End Using
        Using book = Export(My.MyProject.Forms.frmEditLease.rbtLeaseAnnually)
            ' A second export finds the first name taken.
            Assert.True(File.Exists(Path.Combine(_folder, "Portfolio(1).xlsx")))
            Dim sheet = book.Worksheet("1")
            Assert.Equal("2024", Text(sheet, 9, 1))
            Assert.Equal(TestSupport.Lease(0).Schedule.Sum(Function(e) e.Totals.Cash), sheet.Cell(9, 2).GetValue(Of Decimal)())
            Assert.Equal("", Text(sheet, 10, 1))
        End Using
    End Sub

End Class

''' <summary>
''' The spreadsheet rules the export rests on: DrawCellText, UnderlineRange and DrawCellBorders in
''' spreadsheet mode, through the SpreadsheetLight stand-in, each seen in the saved file.
''' </summary>
Public Class SpreadsheetRuleTests

    <Fact>
    Public Sub StylesMergesAndBordersReachTheSavedFile()
        Dim saved = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet
        DateRangeHelper.Options.Workbook = New SpreadsheetLight.SLDocument()
        ' A bold amount, then underlined: the underline keeps the font and format.
        DateRangeHelper.DrawCellText(2, 2, 3, 3, "1234.5", DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Shaded, DateRangeHelper.CellDataType.Text)
        DateRangeHelper.UnderlineRange(2, 2, 3, True)
        ' A centred caption across columns 4 to 6 is merged.
        DateRangeHelper.DrawCellText(4, 6, 1, 1, "Caption", DateRangeHelper.CellAlignment.CenterAcross, DateRangeHelper.CellBorder.Large, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        ' A box around columns 1 to 3, rows 5 to 7.
        DateRangeHelper.DrawCellBorders(1, 3, 5, 7, False)
        DateRangeHelper.Options.Workbook.SaveAs(saved)
        DateRangeHelper.Options.Workbook.Dispose()

        Using book As New XLWorkbook(saved)
            Dim sheet = book.Worksheet("Sheet1")
            Dim amount = sheet.Cell(3, 2)
            Assert.Equal(1234.5, amount.GetDouble())
            Assert.True(amount.Style.Font.Bold)
            Assert.Equal(XLFontUnderlineValues.DoubleAccounting, amount.Style.Font.Underline)
            Assert.Equal(DateRangeHelper.DefaultFormatCode, amount.Style.NumberFormat.Format)
            Assert.Equal(XLFillPatternValues.Solid, amount.Style.Fill.PatternType)
            Assert.Equal(XLAlignmentHorizontalValues.Right, amount.Style.Alignment.Horizontal)

            Assert.Equal("D1:F1", sheet.MergedRanges.Single().RangeAddress.ToStringRelative())
            Assert.Equal("Caption", sheet.Cell(1, 4).GetString())
            Assert.Equal(XLAlignmentHorizontalValues.CenterContinuous, sheet.Cell(1, 4).Style.Alignment.Horizontal)
            Assert.Equal(CDbl(DateRangeHelper.BaseFont.Size * 1.3), sheet.Cell(1, 4).Style.Font.FontSize, 1)

            Dim corner = sheet.Cell(5, 1).Style.Border
            Assert.Equal(XLBorderStyleValues.Thin, corner.TopBorder)
            Assert.Equal(XLBorderStyleValues.Thin, corner.LeftBorder)
            Assert.Equal(XLBorderStyleValues.None, corner.RightBorder)
            Assert.Equal(XLBorderStyleValues.Thin, sheet.Cell(7, 3).Style.Border.BottomBorder)
            Assert.Equal(XLBorderStyleValues.Thin, sheet.Cell(6, 3).Style.Border.RightBorder)
            Assert.Equal(XLBorderStyleValues.None, sheet.Cell(6, 2).Style.Border.TopBorder)
        End Using
        File.Delete(saved)
    End Sub

End Class
