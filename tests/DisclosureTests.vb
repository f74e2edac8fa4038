Imports ClosedXML.Excel

''' <summary>
''' The disclosures, drawn by MainForm.PopulateDisclosures into a summary sheet and read back,
''' for a finance lease (31 Jan to 30 Apr 2024) and an operating lease (29 Feb to 31 May 2024),
''' each at 12% with three month-end payments of 1010, in fiscal years ending in March.
''' </summary>
Public Class DisclosureTests

    Public Sub New()
        Dim page = NewPortfolio()
        page.FiscalYearEndMonth = 3
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        AddWorkedLease()
        AddLease(ScheduleModule.AccountCategory.Operating, #2/29/2024#, #5/31/2024#, 0.12D, #3/31/2024#, 3, 1010D)
    End Sub

    ''' <summary>
    ''' Draws the disclosures for a year and year-end month into a new workbook, as the export's
    ''' summary sheet does, and reads the sheet back.
    ''' </summary>
    Private Shared Function Disclose(year As Integer, yearEndMonth As Integer) As IXLWorksheet
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.DisclosureYear = year
        page.FiscalYearEndMonth = yearEndMonth
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        page.ProcessSchedules(-1)
        Dim saved = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet
        DateRangeHelper.Options.Workbook = New SpreadsheetLight.SLDocument()
        My.MyProject.Forms.MainForm.PopulateDisclosures()
        DateRangeHelper.Options.Workbook.SaveAs(saved)
        DateRangeHelper.Options.Workbook.Dispose()
        Dim book As New XLWorkbook(saved)
        File.Delete(saved)
        Return book.Worksheet("Sheet1")
    End Function

    ''' <summary>The figures in columns 3 to 8 of the first row labelled so after a section's heading.</summary>
    Private Shared Function Figures(sheet As IXLWorksheet, section As String, label As String) As Decimal()
        Dim start = sheet.Column(1).CellsUsed().First(Function(c) c.GetString() = section).Address.RowNumber
        Dim row = sheet.Column(1).CellsUsed().First(Function(c) c.Address.RowNumber >= start AndAlso c.GetString() = label).Address.RowNumber
        Return Enumerable.Range(3, 6).Select(Function(column) If(sheet.Cell(row, column).IsEmpty(), 0D, CDec(sheet.Cell(row, column).GetDouble()))).ToArray()
    End Function

    <Fact>
    Public Sub Disclosures_AtTheYearEndBothLeasesRun()
        Dim sheet = Disclose(2024, 3)
        Assert.Equal("Fiscal year ended " & #3/31/2024#.ToShortDateString(), sheet.Cell(2, 1).GetString())

        ' Amortisation 979.60 in February and March (the start month's share is not booked);
        ' interest 29.70 + 19.90; operating cost in March 29.70 + 968.82.
        Assert.Equal(1959.2D, Figures(sheet, "Lease cost", "Finance lease amortisation")(0))
        Assert.Equal(49.6D, Figures(sheet, "Lease cost", "Finance lease interest")(0))
        Assert.Equal(998.52D, Figures(sheet, "Lease cost", "Operating lease cost")(0))
        Assert.Equal(0D, Figures(sheet, "Lease cost", "Termination loss (gain)")(0))
        Assert.Equal(3007.32D, Figures(sheet, "Lease cost", "Total lease cost")(0))

        ' Both leases carry the empty asset class; the asset less its amortisation at March.
        Assert.Equal({2970.4D, -1959.2D, 2970.4D, -968.82D, 0D, 0D}, Figures(sheet, "Right-of-use assets", "Total"))

        ' The liabilities (credits) after the March payments, all due within the year.
        Assert.Equal({-1000D, -1990.1D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease liabilities", "Current"))
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease liabilities", "Non-current"))
        Assert.Equal({-1000D, -1990.1D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease liabilities", "Total"))

        ' One month left on the finance lease, two on the operating one, both at 12%.
        Assert.Equal({1D, 2D}, Figures(sheet, "Weighted averages", "Remaining term (months)").Take(2).ToArray())
        Assert.Equal({12D, 12D}, Figures(sheet, "Weighted averages", "Discount rate (%)").Take(2).ToArray())

        ' The finance lease's April payment and the operating lease's April and May payments fall
        ' in fiscal 2025; their interest is 10.00 and 19.90 + 10.00.
        Assert.Equal({1010D, 1000D, 10D, 2020D, 1990.1D, 29.9D}, Figures(sheet, "Maturity analysis", "2025"))
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Maturity analysis", "Thereafter"))
        Assert.Equal(10D, Figures(sheet, "Maturity analysis", "Less interest")(0))
        Assert.Equal(29.9D, Figures(sheet, "Maturity analysis", "Less interest")(3))
        Assert.Equal({1000D, 0D, 0D, 1990.1D, 0D, 0D}, Figures(sheet, "Maturity analysis", "Present value"))

        Assert.Equal({2970.4D, 0D, 0D, 2970.4D, 0D, 0D}, Figures(sheet, "Value at commencement", "Value at commencement"))
    End Sub

    <Fact>
    Public Sub Disclosures_BeforeTheOperatingLeaseStarts()
        ' Fiscal years ending in January: at 31 Jan 2024 only the finance lease has begun.
        Dim sheet = Disclose(2024, 1)
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease cost", "Total lease cost"))
        Assert.Equal({2970.4D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Right-of-use assets", "Total"))
        Assert.Equal({-2970.4D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease liabilities", "Total"))
        Assert.Equal({3030D, 2970.4D, 59.6D, 0D, 0D, 0D}, Figures(sheet, "Maturity analysis", "2025"))
        Assert.Equal({2970.4D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Maturity analysis", "Present value"))
    End Sub

    <Fact>
    Public Sub Disclosures_AfterTheLastPayments()
        Dim sheet = Disclose(2025, 3)
        ' April's amortisation 979.60 and interest 10.00; operating cost 998.52 + 998.53; the
        ' fourth figure is the operating lease's write-off of its unbooked start-month share.
        Assert.Equal(979.6D, Figures(sheet, "Lease cost", "Finance lease amortisation")(0))
        Assert.Equal(10D, Figures(sheet, "Lease cost", "Finance lease interest")(0))
        Assert.Equal(1997.05D, Figures(sheet, "Lease cost", "Operating lease cost")(0))
        Assert.Equal(34.43D, Figures(sheet, "Lease cost", "Termination loss (gain)")(0))
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Right-of-use assets", "Total"))
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Lease liabilities", "Total"))
        Assert.Equal({0D, 0D, 0D, 0D, 0D, 0D}, Figures(sheet, "Maturity analysis", "Total payments"))
    End Sub

End Class
