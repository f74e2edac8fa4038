''' <summary>
''' The schedule engine every job rests on, checked against figures worked out by hand for a
''' finance lease from 31 Jan to 30 Apr 2024 at 12% (1% a month) with payments of 1010 on each
''' month end from February to April.
''' </summary>
Public Class ScheduleEngineTests

    Public Sub New()
        NewPortfolio()
        AddWorkedLease()
    End Sub

    <Fact>
    Public Sub ProcessSchedules_DiscountsPaymentsAndBooksEachMonth()
        Dim lease = TestSupport.Lease(0)
        ' 1010 / 1.01 = 1000.00; (1000 + 1010) / 1.01 = 1990.10; (1990.10 + 1010) / 1.01 = 2970.40.
        Assert.Equal(2970.4D, lease.DiscountedValue)
        Assert.Equal(3030D, lease.TotalPayments)
        Assert.Equal({#1/31/2024#, #2/29/2024#, #3/31/2024#, #4/30/2024#}, lease.Schedule.Select(Function(e) e.Date).ToArray())
        ' Interest: 2970.40 x 1% = 29.70, then 1990.10 x 1% = 19.90, then 10.00.
        Assert.Equal({0D, 29.7D, 19.9D, 10D}, lease.Schedule.Select(Function(e) e.AccruedInterest).ToArray())

        Dim opening = lease.Schedule(0).Totals
        Assert.Equal(2970.4D, opening.RightOfUseAssetBalance)           ' right-of-use asset
        Assert.Equal(-2970.4D, opening.LeaseLiabilityBalance)     ' lease liability

        ' February: payment 1010 = interest 29.70 + principal 980.30; amortisation is the monthly
        ' share of 2970.40 over 1/31 + 2 + 1 months, 979.60.
        Dim february = lease.Schedule(1).Totals
        Assert.Equal(-1010D, february.Cash)
        Assert.Equal(980.3D, february.LeaseLiability)
        Assert.Equal(29.7D, february.InterestExpense)
        Assert.Equal(979.6D, february.AmortizationExpense)
        Assert.Equal(-979.6D, february.AccumulatedAmortizationBalance)
        Assert.Equal(-1990.1D, february.LeaseLiabilityBalance)
        Assert.Equal(24 + 128, february.NoteFlags)

        ' April closes the lease: the liability is paid off, and the 31.60 the start month's share
        ' left on the asset is written off.
        Dim april = lease.Schedule(3).Totals
        Assert.Equal(0D, april.LeaseLiabilityBalance)
        Assert.Equal(0D, april.RightOfUseAssetBalance)
        Assert.Equal(31.6D, april.TerminationLoss)
        Assert.Equal(31.6D, april.TerminationLossYearToDate)
        Assert.Equal(59.6D, april.InterestExpenseYearToDate)
    End Sub

    <Fact>
    Public Sub ProcessSchedules_TerminationProratesToTheMarkerAndBooksTheGainOrLoss()
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease = page.Leases(0)
        lease.IsTerminated = True
        lease.TerminationDate = #3/15/2024#
        lease.Consideration = 500D
        page.Leases(0) = lease
        page.ProcessSchedules(0)
        lease = TestSupport.Lease(0)

        ' The schedule stops at the marker.
        Assert.Equal(#3/15/2024#, lease.Schedule.Last().Date)
        Assert.Equal(3, lease.Schedule.Count)
        Dim marker = lease.Schedule.Last().Totals
        ' 16 of the 32 days from 29 Feb to 31 Mar: interest 19.90 / 2 = 9.95, amortisation
        ' 979.60 / 2 = 489.80.
        Assert.Equal(9.95D, marker.InterestExpense)
        Assert.Equal(489.8D, marker.AmortizationExpense)
        ' Loss = consideration 500 + asset (2970.40 - 1469.40) - liability (1990.10 + 9.95) = 0.95.
        Assert.Equal(0.95D, lease.GainLoss)
        Assert.Equal(0.95D, marker.TerminationLossYearToDate)
    End Sub

    <Fact>
    Public Sub ConsolidateLeases_AddsTheLeasesDateByDate()
        AddLease(ScheduleModule.AccountCategory.Operating, #2/29/2024#, #5/31/2024#, 0.12D, #3/31/2024#, 3, 1010D)
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.ConsolidateLeases()
        Dim consolidated = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Consolidated
        Dim first = TestSupport.Lease(0), second = TestSupport.Lease(1)

        Assert.Equal(#1/31/2024#, consolidated.StartDate)
        Assert.Equal(#5/31/2024#, consolidated.EndDate)
        Assert.Equal(first.DiscountedValue + second.DiscountedValue, consolidated.DiscountedValue)
        ' One entry per date, in order.
        Assert.Equal({#1/31/2024#, #2/29/2024#, #3/31/2024#, #4/30/2024#, #5/31/2024#}, consolidated.Schedule.Select(Function(e) e.Date).ToArray())
        ' March carries both leases' payments.
        Assert.Equal(-2020D, consolidated.Schedule(2).Totals.Cash)
        ' The balances run over the whole schedule.
        Dim allEntries = first.Schedule.Concat(second.Schedule)
        Assert.Equal(allEntries.Sum(Function(e) e.Totals.LeaseLiability), consolidated.Schedule.Last().Totals.LeaseLiabilityBalance)
        Assert.Equal(allEntries.Where(Function(e) e.Date <= #2/29/2024#).Sum(Function(e) e.Totals.RightOfUseAsset), consolidated.Schedule(1).Totals.RightOfUseAssetBalance)
        ' Merging again starts over.
        page.ConsolidateLeases()
        Assert.Equal(first.DiscountedValue + second.DiscountedValue, ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Consolidated.DiscountedValue)
    End Sub

    <Fact>
    Public Sub SortAndMerge_FoldsTheExpandedScheduleBackIntoRuns()
        Dim line = Function(start As Date, amount As Decimal, repeats As Integer, frequency As ScheduleModule.Frequency) _
            New ScheduleModule.EntryLine With {.Date = start, .Amount = amount, .Repeats = repeats, .Frequency = frequency}
        Dim lease As New ScheduleModule.LedgerAccount With {.Payments = New List(Of ScheduleModule.EntryLine) From {
            line(#4/30/2024#, 1000D, 2, ScheduleModule.Frequency.Monthly),
            line(#1/31/2024#, 1000D, 3, ScheduleModule.Frequency.Monthly),
            line(#6/1/2024#, 50D, 3, ScheduleModule.Frequency.Weekly),
            line(#7/1/2024#, 0D, 9, ScheduleModule.Frequency.Daily)}}
        ' Month ends stay month ends; zero lines give nothing; the result is in date order.
        lease.Schedule = lease.ExpandSchedule()
        Assert.Equal({#1/31/2024#, #2/29/2024#, #3/31/2024#, #4/30/2024#, #5/31/2024#, #6/1/2024#, #6/8/2024#, #6/15/2024#},
                     lease.Schedule.Select(Function(e) e.Date).ToArray())
        ' The two monthly lines run on into one.
        Dim folded = lease.BuildSummaries()
        Assert.Equal(2, folded.Count)
        Assert.Equal(line(#1/31/2024#, 1000D, 5, ScheduleModule.Frequency.Monthly), folded(0))
        Assert.Equal(line(#6/1/2024#, 50D, 3, ScheduleModule.Frequency.Weekly), folded(1))
        Assert.True(lease.HasSummaryChanges())
        lease.Payments = folded
        Assert.False(lease.HasSummaryChanges())
    End Sub

    <Fact>
    Public Sub DateRules()
        ' One month on, clamped to the target month, with -1 taking the start's own day and 0
        ' the month end.
        Assert.Equal(#2/29/2024#, ScheduleModule.AddMonthsClamped(#1/31/2024#, 31))
        Assert.Equal(#3/31/2023#, ScheduleModule.AddMonthsClamped(#2/28/2023#, -1))
        Assert.Equal(#3/28/2024#, ScheduleModule.AddMonthsClamped(#2/28/2024#, -1))
        Assert.Equal(#1/15/2025#, ScheduleModule.AddMonthsClamped(#12/15/2024#, 15))
        Assert.Equal(#2/28/2025#, ScheduleModule.AddYearsClamped(#2/29/2024#, -1))
        Assert.Equal(#2/29/2028#, ScheduleModule.AddYearsClamped(#2/28/2027#, 0))
        ' Months after the year-end month belong to the next fiscal year.
        Assert.Equal(2024, ScheduleModule.GetFiscalYear(#6/30/2024#, 6))
        Assert.Equal(2025, ScheduleModule.GetFiscalYear(#7/1/2024#, 6))
    End Sub

    <Fact>
    Public Sub DescribePeriod_CountsBothEndsInYearsMonthsAndDays()
        Dim span = DateRangeHelper.DescribePeriod(#1/15/2024#, #4/20/2026#)
        Assert.Equal({2, 3, 6}, {span.Years, span.Months, span.Days})
        ' Twelve months roll into a year; a month-end start steps by month ends.
        span = DateRangeHelper.DescribePeriod(#1/31/2024#, #1/30/2025#)
        Assert.Equal({1, 0, 0}, {span.Years, span.Months, span.Days})
        span = DateRangeHelper.DescribePeriod(#3/5/2024#, #3/7/2024#)
        Assert.Equal({0, 0, 3}, {span.Years, span.Months, span.Days})
    End Sub

End Class
