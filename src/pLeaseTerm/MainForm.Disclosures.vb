Imports Accounting

Namespace pLeaseTerm
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws the current portfolio's disclosures for its disclosure Year, at the end of its
    ''' fiscal-year-end month, through DrawCellText in whatever Options.Mode the caller set: on
    ''' pbDisclosures in screen mode, into the selected sheet in spreadsheet mode. Labels take
    ''' columns 1 and 2, figures columns 3 to 8.
    ''' </summary>
    Friend Sub PopulateDisclosures()
        If ScheduleModule.Portfolios.Count = 0 Then Exit Sub
        Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim year As Integer = portfolio.DisclosureYear
        Dim month As Integer = portfolio.FiscalYearEndMonth
        ' The lambdas below capture row by reference, so each one draws on whatever row holds when
        ' it is called; every section must advance row itself before drawing the next line.
        Dim row As Integer = 1

        If DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen Then
            ' Screen mode sizes every cell from a sample of the widest expected figure plus two
            ' spaces, then adds 30% to the height. Spreadsheet mode leaves CellSize as it already
            ' was.
            DateRangeHelper.CellSize = DateRangeHelper.Options.Canvas.MeasureString("(000,000,000.00)  ", DateRangeHelper.BaseFont)
            DateRangeHelper.CellSize.Height *= 1.3F
        End If

        ' The title spans columns 1 to 8 of the current row; the size argument is passed on as the
        ' cell border.
        Dim title = Sub(text As String, size As DateRangeHelper.CellBorder)
                        DateRangeHelper.DrawCellText(1, 8, row, row, text, DateRangeHelper.CellAlignment.Center, size, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    End Sub
        Dim label = Sub(text As String, fill As DateRangeHelper.CellFill)
                        DateRangeHelper.DrawCellText(1, 2, row, row, text, DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, fill, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    End Sub
        Dim heading = Sub(column As Integer, text As String)
                          DateRangeHelper.DrawCellText(column, column, row, row, text, DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                      End Sub
        ' CStr uses the current culture, and the Amount data type is passed so DrawCellText can
        ' treat the text as a figure.
        Dim amount = Sub(column As Integer, value As Decimal)
                         DateRangeHelper.DrawCellText(column, column, row, row, CStr(value), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                     End Sub

        title("Lease disclosures", DateRangeHelper.CellBorder.Large)
        row += 1
        ' New Date throws if DisclosureYear or FiscalYearEndMonth is out of range, for example a
        ' month of 0 or 13.
        title("Fiscal year ended " & DateRangeHelper.GetEndOfMonth(New Date(year, month, 1)).ToShortDateString(), DateRangeHelper.CellBorder.Normal)
        ' Adding 2 leaves one blank row between sections; the same step recurs after each section.
        row += 2

        ' Lease cost for the fiscal year.
        Dim cost As ScheduleModule.PeriodTotals2 = portfolio.SumYearToDate(year, month)
        ' SumYearToDate receives the same year and month as the title, so the cost figures cover
        ' the fiscal year named above.
        label("Lease cost", DateRangeHelper.CellFill.On)
        row += 1
        label("Finance lease amortisation", DateRangeHelper.CellFill.Off) : amount(3, cost.FinanceAmortization) : row += 1
        label("Finance lease interest", DateRangeHelper.CellFill.Off) : amount(3, cost.FinanceInterest) : row += 1
        label("Operating lease cost", DateRangeHelper.CellFill.Off) : amount(3, cost.OperatingLeaseCost) : row += 1
        label("Termination loss (gain)", DateRangeHelper.CellFill.Off) : amount(3, cost.TerminationLoss)
        DateRangeHelper.UnderlineRange(3, 3, row, False)
        row += 1
        ' The total is added up here from the four fields just drawn, so it always equals the sum
        ' of the rows shown.
        label("Total lease cost", DateRangeHelper.CellFill.On) : amount(3, cost.FinanceAmortization + cost.FinanceInterest + cost.OperatingLeaseCost + cost.TerminationLoss)
        DateRangeHelper.UnderlineRange(3, 3, row, True)
        row += 2

        ' Right-of-use assets by asset class; the last row is the total.
        label("Right-of-use assets", DateRangeHelper.CellFill.On)
        ' The headings share the row of the section label, and the underline below them runs under
        ' columns 3 to 6.
        heading(3, "Finance") : heading(4, "Amortisation") : heading(5, "Operating") : heading(6, "Amortisation")
        DateRangeHelper.UnderlineRange(3, 6, row, False)
        row += 1
        Dim assets As List(Of ScheduleModule.LedgerLine) = portfolio.BuildRightOfUseRows(year, month)
        ' The last element is always drawn as the Total row, whatever its values. Other elements
        ' whose four figures are all zero are skipped without advancing row. For example, with
        ' three elements and the middle one all zero, the first is drawn on row r and the total on
        ' row r + 1. An empty list draws no Total row.
        For index As Integer = 0 To assets.Count - 1
            Dim line As ScheduleModule.LedgerLine = assets(index)
            If index = assets.Count - 1 Then
                ' Row - 1 is the last detail row drawn, or the heading row if every detail was
                ' skipped.
                DateRangeHelper.UnderlineRange(3, 6, row - 1, False)
                label("Total", DateRangeHelper.CellFill.On)
            ElseIf line.FinanceAsset = 0 AndAlso line.FinanceAmortization = 0 AndAlso line.OperatingAsset = 0 AndAlso line.OperatingAmortization = 0 Then
                Continue For
            Else
                label(line.Description, DateRangeHelper.CellFill.Off)
            End If
            amount(3, line.FinanceAsset) : amount(4, line.FinanceAmortization) : amount(5, line.OperatingAsset) : amount(6, line.OperatingAmortization)
            row += 1
        Next
        row += 1

        ' Lease liabilities at the year end, split into the part due within a year and the rest.
        Dim liabilities As ScheduleModule.MonthlySummary = portfolio.SummarizeLiabilities(year, month, False)
        ' SummarizeLiabilities is called with False as its third argument, and its Total fields
        ' are drawn as given rather than summed here.
        label("Lease liabilities", DateRangeHelper.CellFill.On)
        heading(3, "Finance") : heading(4, "Operating")
        DateRangeHelper.UnderlineRange(3, 4, row, False)
        row += 1
        label("Current", DateRangeHelper.CellFill.Off) : amount(3, liabilities.FinanceCurrent) : amount(4, liabilities.OperatingCurrent) : row += 1
        label("Non-current", DateRangeHelper.CellFill.Off) : amount(3, liabilities.FinanceNonCurrent) : amount(4, liabilities.OperatingNonCurrent)
        DateRangeHelper.UnderlineRange(3, 4, row, False)
        row += 1
        label("Total", DateRangeHelper.CellFill.On) : amount(3, liabilities.FinanceTotal) : amount(4, liabilities.OperatingTotal)
        row += 2

        ' Balance-weighted averages.
        Dim averages As ScheduleModule.FloatRectangle = portfolio.ComputeWeightedAverages(year, month)
        label("Weighted averages", DateRangeHelper.CellFill.On)
        heading(3, "Finance") : heading(4, "Operating")
        DateRangeHelper.UnderlineRange(3, 4, row, False)
        row += 1
        label("Remaining term (months)", DateRangeHelper.CellFill.Off)
        ' The Single values are converted to Decimal and rounded to one place. Math.Round on
        ' Decimal rounds halves to even by default, so 37.45 shows as 37.4.
        amount(3, Math.Round(CDec(averages.FinanceRemainingTerm), 1)) : amount(4, Math.Round(CDec(averages.OperatingRemainingTerm), 1))
        row += 1
        label("Discount rate (%)", DateRangeHelper.CellFill.Off)
        ' The rates are multiplied by 100 before rounding, so a rate of 0.0425 shows as 4.25.
        amount(3, Math.Round(CDec(averages.FinanceDiscountRate) * 100, 2)) : amount(4, Math.Round(CDec(averages.OperatingDiscountRate) * 100, 2))
        row += 2

        ' Maturity analysis of the payments after the year end, with their principal and interest.
        Dim maturity As DateRangeHelper.SampleStatistics = portfolio.BuildMaturityAnalysis()
        label("Maturity analysis", DateRangeHelper.CellFill.On)
        heading(3, "Finance") : heading(4, "Principal") : heading(5, "Interest")
        heading(6, "Operating") : heading(7, "Principal") : heading(8, "Interest")
        DateRangeHelper.UnderlineRange(3, 8, row, False)
        row += 1
        ' Indexes 0 to 4 are labelled year + 1 to year + 5, so a disclosure year of 2023 gives
        ' rows 2024 to 2028 and then Thereafter. Each payments list must have at least six slots,
        ' or the lookups below throw.
        For index As Integer = 0 To 5
            ' Slot 5 of each list, and every slot after it, is past the fifth year.
            Dim later As Integer = If(index = 5, Integer.MaxValue, 1)
            label(If(index = 5, "Thereafter", CStr(year + 1 + index)), DateRangeHelper.CellFill.Off)
            ' The payments columns read only slot index. The principal and interest columns use
            ' Skip and Take, which give the single slot for indexes 0 to 4 and sum every remaining
            ' slot for index 5. A Skip past the end of a list sums to 0.
            amount(3, maturity.FinancePayments(index))
            amount(4, maturity.FinancePrincipalByYear.Skip(index).Take(later).Sum())
            amount(5, maturity.FinanceInterestByYear.Skip(index).Take(later).Sum())
            amount(6, maturity.OperatingPayments(index))
            amount(7, maturity.OperatingPrincipalByYear.Skip(index).Take(later).Sum())
            amount(8, maturity.OperatingInterestByYear.Skip(index).Take(later).Sum())
            row += 1
        Next
        ' Row - 1 is the Thereafter row, so the underline sits above the totals.
        DateRangeHelper.UnderlineRange(3, 8, row - 1, False)
        label("Total payments", DateRangeHelper.CellFill.On)
        ' These totals sum whole lists, including any slots past index 5.
        amount(3, maturity.FinancePayments.Sum()) : amount(4, maturity.FinancePrincipalByYear.Sum()) : amount(5, maturity.FinanceInterestByYear.Sum())
        amount(6, maturity.OperatingPayments.Sum()) : amount(7, maturity.OperatingPrincipalByYear.Sum()) : amount(8, maturity.OperatingInterestByYear.Sum())
        row += 1
        label("Less interest", DateRangeHelper.CellFill.Off) : amount(3, maturity.FinanceInterest) : amount(6, maturity.OperatingInterest)
        DateRangeHelper.UnderlineRange(3, 3, row, False) : DateRangeHelper.UnderlineRange(6, 6, row, False)
        row += 1
        label("Present value", DateRangeHelper.CellFill.On)
        ' Present value subtracts the FinanceInterest and OperatingInterest fields, not the
        ' interest column totals drawn above.
        amount(3, maturity.FinancePayments.Sum() - maturity.FinanceInterest) : amount(6, maturity.OperatingPayments.Sum() - maturity.OperatingInterest)
        DateRangeHelper.UnderlineRange(3, 3, row, True) : DateRangeHelper.UnderlineRange(6, 6, row, True)
        row += 2

        ' Present value of every lease at its commencement, by category.
        Dim commencement As ScheduleModule.AmountTotals = portfolio.TotalByCategory()
        label("Value at commencement", DateRangeHelper.CellFill.On)
        ' These figures go in columns 3 and 6, under the Finance and Operating payment columns of
        ' the maturity table. Row is not advanced after this last line.
        amount(3, commencement.Finance) : amount(6, commencement.Operating)

        ' The picture box is 8 cells wide and row + 1 rows tall, centred in its panel like the
        ' schedule boxes.
        If DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen Then
            ' Row + 1 cells of height covers the final, unadvanced row. For example, a cell width
            ' of 120 gives a box 960 pixels wide.
            Dim boxSize As New Size(CInt(DateRangeHelper.CellSize.Width * 8), CInt(DateRangeHelper.CellSize.Height * (row + 1)))
            ' Comparing first avoids reassigning an unchanged size.
            If pbDisclosures.Size <> boxSize Then pbDisclosures.Size = boxSize
            ' 24 allows a 12-pixel margin on each side. For example, a 960-pixel box in a
            ' 1000-pixel panel is centred at Left = 20. A box that is too wide has its Left pulled
            ' back to 12 if it sits further right, but is never moved right.
            If pbDisclosures.Width + 24 > pnlDisclosures.ClientSize.Width Then
                If pbDisclosures.Left > 12 Then pbDisclosures.Left = 12
            Else
                pbDisclosures.Left = CInt((pnlDisclosures.ClientSize.Width - pbDisclosures.Width) / 2)
            End If
        End If
    End Sub

End Class
End Namespace
