Namespace Accounting
Partial Module ScheduleModule

    Partial Structure ExportBatch

        ''' <summary>
        ''' There are two passes over the same leases. The first fills FinancePayments,
        ''' OperatingPayments, FinanceInterest, OperatingInterest and the termination totals from
        ''' entries after each StartDate. The second splits payments into interest and principal
        ''' by fiscal year, growing the later-year slots as needed.
        ''' </summary>
        Friend Function BuildMaturityAnalysis() As DateRangeHelper.SampleStatistics

            'FiscalYearEndMonth = month, DisclosureYear = year, Leases = list of codes that make the JEs

            Dim stats As New DateRangeHelper.SampleStatistics
            stats.FinancePayments = New List(Of Decimal)
            stats.OperatingPayments = New List(Of Decimal)
            stats.FinancePrincipalByYear = New List(Of Decimal)
            stats.FinanceInterestByYear = New List(Of Decimal)
            stats.OperatingPrincipalByYear = New List(Of Decimal)
            stats.OperatingInterestByYear = New List(Of Decimal)
            stats.LastFiscalYear = 0

            ' Six slots: indices 0 to 4 for fiscal years Year+1 to Year+5, and index 5 for all
            ' later years.
            stats.FinancePayments.Add(0)
            stats.FinancePayments.Add(0)
            stats.FinancePayments.Add(0)
            stats.FinancePayments.Add(0)
            stats.FinancePayments.Add(0)
            stats.FinancePayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.OperatingPayments.Add(0)
            stats.FinanceInterest = 0
            stats.OperatingInterest = 0

            For Each account In Leases

                ' The cutoff is the last day of FiscalYearEndMonth in DisclosureYear, e.g. 30 June 2024
                ' for month 6 and Year 2024. Accounts starting on that day are kept and later ones
                ' skipped.
                If Date.Compare(account.StartDate, New DateTime(DisclosureYear, FiscalYearEndMonth, Date.DaysInMonth(DisclosureYear, FiscalYearEndMonth))) > 0 Then Continue For

                Dim paidAmount As Decimal = 0
                Dim accruedAmount As Decimal = 0
                For i = 0 To account.Schedule.Count - 1 'this is so we can see ahead when doing the below allocation

                    Dim entry = account.Schedule(i)

                    ' Entries on or before StartDate are left out of both the yearly buckets and
                    ' the termination totals below.
                    If Date.Compare(entry.Date, account.StartDate) > 0 Then

                        accruedAmount += entry.AccruedInterest
                        paidAmount += entry.Amount

                        If account.IsSequenceBreak(i) Then
                            ' Amounts keep accumulating across sequence breaks in other months
                            ' until one falls in FiscalYearEndMonth or on the last entry.
                            If entry.Date.Month = FiscalYearEndMonth Or i = account.Schedule.Count - 1 Then
                                'here we know that we're at the last entry for the month

                                If account.LeaseType = AccountCategory.Finance Then
                                    'here we add the amount allocated but only for finance

                                    Select Case GetFiscalYear(entry.Date, FiscalYearEndMonth)
                                        Case DisclosureYear + 1
                                            stats.FinancePayments(0) += paidAmount
                                        Case DisclosureYear + 2
                                            stats.FinancePayments(1) += paidAmount
                                        Case DisclosureYear + 3
                                            stats.FinancePayments(2) += paidAmount
                                        Case DisclosureYear + 4
                                            stats.FinancePayments(3) += paidAmount
                                        Case DisclosureYear + 5
                                            stats.FinancePayments(4) += paidAmount
                                        ' Index 5 collects every fiscal year past Year+5 in one
                                        ' slot, unlike the second pass, which opens a slot per
                                        ' five years.
                                        Case Is > DisclosureYear + 5
                                            stats.FinancePayments(5) += paidAmount
                                    End Select

                                    ' Accrued amounts go into FinanceInterest for every fiscal year from
                                    ' Year+1 on, with no split by year.
                                    If Not GetFiscalYear(entry.Date, FiscalYearEndMonth) < DisclosureYear + 1 Then
                                        stats.FinanceInterest += accruedAmount
                                    End If

                                Else

                                    ' Any schedule other than Finance lands here.
                                    Select Case GetFiscalYear(entry.Date, FiscalYearEndMonth)
                                        Case DisclosureYear + 1
                                            stats.OperatingPayments(0) += paidAmount
                                        Case DisclosureYear + 2
                                            stats.OperatingPayments(1) += paidAmount
                                        Case DisclosureYear + 3
                                            stats.OperatingPayments(2) += paidAmount
                                        Case DisclosureYear + 4
                                            stats.OperatingPayments(3) += paidAmount
                                        Case DisclosureYear + 5
                                            stats.OperatingPayments(4) += paidAmount
                                        Case Is > DisclosureYear + 5
                                            stats.OperatingPayments(5) += paidAmount
                                    End Select

                                    If Not GetFiscalYear(entry.Date, FiscalYearEndMonth) < DisclosureYear + 1 Then
                                        stats.OperatingInterest += accruedAmount
                                    End If
                                End If

                                ' Reset even when the fiscal year is before Year+1, so those
                                ' amounts are dropped rather than carried into the first bucket.
                                paidAmount = 0
                                accruedAmount = 0
                            End If 'end if for if datetime = daysinmonthds
                        End If

                        '---------------------------------------------------------------------------------
                        'here we build the expense side of the cashflow, and pull out the money we need
                        If entry.IsTermination Then
                            'here we only want to add the expected to Current.Projections
                            If Not GetFiscalYear(entry.Date, FiscalYearEndMonth) < DisclosureYear + 1 Then
                                ' Only Finance and Operating are totalled, so other schedules add
                                ' nothing to Minimum, Maximum or Variance.
                                Select Case account.LeaseType 'observe which section we're adding to for the total
                                    Case AccountCategory.Finance
                                        stats.Minimum += entry.Totals.LeaseLiability + entry.Totals.InterestExpense
                                        stats.Variance += entry.UnpaidInterest
                                    Case AccountCategory.Operating
                                        stats.Maximum += entry.Totals.LeaseLiability + entry.Totals.InterestExpense
                                        stats.Variance += entry.UnpaidInterest
                                End Select
                            End If
                        End If
                    End If
                Next
            Next

            'Initialise things, amortization first
            stats.FinancePrincipalByYear.Add(0)
            stats.FinancePrincipalByYear.Add(0)
            stats.FinancePrincipalByYear.Add(0)
            stats.FinancePrincipalByYear.Add(0)
            stats.FinancePrincipalByYear.Add(0)
            stats.FinanceInterestByYear.Add(0)
            stats.FinanceInterestByYear.Add(0)
            stats.FinanceInterestByYear.Add(0)
            stats.FinanceInterestByYear.Add(0)
            stats.FinanceInterestByYear.Add(0)

            'Initialise things, flows
            stats.OperatingPrincipalByYear.Add(0)
            stats.OperatingPrincipalByYear.Add(0)
            stats.OperatingPrincipalByYear.Add(0)
            stats.OperatingPrincipalByYear.Add(0)
            stats.OperatingPrincipalByYear.Add(0)
            stats.OperatingInterestByYear.Add(0)
            stats.OperatingInterestByYear.Add(0)
            stats.OperatingInterestByYear.Add(0)
            stats.OperatingInterestByYear.Add(0)
            stats.OperatingInterestByYear.Add(0)

            ' The four by-year lists start with five slots for Year+1 to Year+5,
            ' and this pass appends one slot per further five-year window.
            For Each account In Leases

                If Date.Compare(account.StartDate, New DateTime(DisclosureYear, FiscalYearEndMonth, Date.DaysInMonth(DisclosureYear, FiscalYearEndMonth))) > 0 Then Continue For

                'For the latest date, build the full amortization schedule, and also the cash interest paid
                Dim paidAmount As Decimal = 0
                Dim settledInterest As Decimal = 0
                Dim accumulatedInterest As Decimal = 0

                'build amortisation amounts here
                Dim bucketYear As Integer = DisclosureYear + 1
                ' bucketYear and bucketOffset belong to one account and only move forward, so this
                ' pass needs the account's entries in ascending date order. An earlier fiscal year
                ' met after a later one would land in the later five-year slot.
                Dim bucketOffset As Integer = 0
                For i As Integer = 0 To account.Schedule.Count - 1

                    Dim entry = account.Schedule(i)
                    ' Unlike the first pass, every entry counts here, including those on or before
                    ' the account's StartDate.
                    accumulatedInterest += entry.AccruedInterest

                    If entry.Amount > 0 Then 'if the amount is positive, meaning paid, increase the cash interest amount
                        paidAmount += entry.Amount

                        ' For example, with 30 of interest accrued, a payment of 100 settles 30 as
                        ' interest and leaves 70 as principal through paidAmount -
                        ' settledInterest. A payment of 20 settles 20 and leaves 10 accrued. A
                        ' payment equal to the accrued amount takes the Else branch with the same
                        ' result.
                        If entry.Amount > accumulatedInterest Then 'if the paid amount is bigger than the accumulated interest we're current (interested is current = 0)
                            settledInterest += accumulatedInterest 'So we allocate all the accumulated interest to interest current = 0
                            accumulatedInterest = 0 'Consider that we pull everything in the accumulated pot
                        Else 'if the paid amount is smaller than the accumulated interest we're showing outstanding interest current so we reduce it
                            settledInterest += entry.Amount
                            accumulatedInterest -= entry.Amount 'we reduce the accumulated interest to only show the still unpaid portion
                        End If
                    Else
                        ' Zero or negative amounts never reduce accumulatedInterest, and only
                        ' those dated after the cutoff day reach Range.
                        If entry.Date > New DateTime(DisclosureYear, FiscalYearEndMonth, Date.DaysInMonth(DisclosureYear, FiscalYearEndMonth)) Then 'if paid is negative (interest income?), and the payment date is after the date we're looking at, then show the extra  (negative) interest as cash generated in this month
                            stats.Range += entry.Amount
                        End If
                    End If

                    'here we check we're doing the last date of the month, and if we are allocate unpaid interest based as cash
                    If entry.Date = New DateTime(DisclosureYear, FiscalYearEndMonth, Date.DaysInMonth(DisclosureYear, FiscalYearEndMonth)) Then
                        ' Only an entry dated exactly the cutoff day at midnight gets here, so
                        ' UnpaidInterest sums, over accounts, the interest still unpaid at the cutoff.
                        If account.IsSequenceBreak(i) Then
                            stats.UnpaidInterest += accumulatedInterest
                            ' The warning appears once per mismatching account and does not stop
                            ' the totals.
                            If entry.UnpaidInterest <> accumulatedInterest Then
                                MsgBox(StringTable.ReadString(16621))
                            End If
                        End If
                    End If

                    'here we check we're doing the last date of the month, and if we are show opening captialised interest not paid
                    If account.IsSequenceBreak(i) Then 'we only show accumulated interest when 
                        If entry.Date.Month = FiscalYearEndMonth Or i = account.Schedule.Count - 1 Then 'we rolls in a new year, we reset the accumulated
                            Select Case account.LeaseType
                                Case AccountCategory.Finance

                                    Select Case GetFiscalYear(entry.Date, FiscalYearEndMonth)
                                        Case DisclosureYear + 1
                                            stats.FinancePrincipalByYear(0) += paidAmount - settledInterest
                                            stats.FinanceInterestByYear(0) += settledInterest

                                        Case DisclosureYear + 2
                                            stats.FinancePrincipalByYear(1) += paidAmount - settledInterest
                                            stats.FinanceInterestByYear(1) += settledInterest

                                        Case DisclosureYear + 3
                                            stats.FinancePrincipalByYear(2) += paidAmount - settledInterest
                                            stats.FinanceInterestByYear(2) += settledInterest

                                        Case DisclosureYear + 4
                                            stats.FinancePrincipalByYear(3) += paidAmount - settledInterest
                                            stats.FinanceInterestByYear(3) += settledInterest

                                        Case DisclosureYear + 5
                                            stats.FinancePrincipalByYear(4) += paidAmount - settledInterest
                                            stats.FinanceInterestByYear(4) += settledInterest

                                        Case Is > DisclosureYear + 5

                                            If Not GetFiscalYear(entry.Date, FiscalYearEndMonth) < bucketYear + 5 Then

                                                ' Each pass moves the window on five fiscal years.
                                                ' Index 5 then holds Year+6 to Year+10 and index 6
                                                ' holds Year+11 to Year+15. For example, with Year
                                                ' 2024, fiscal year 2035 steps bucketYear from 2025
                                                ' to 2030 to 2035 and lands at index 6.
                                                Do Until GetFiscalYear(entry.Date, FiscalYearEndMonth) < bucketYear + 5
                                                    bucketYear += 5
                                                    bucketOffset += 1

                                                    ' Each pass adds at most one slot, which keeps Count
                                                    ' at least 5 + bucketOffset, so index 4 +
                                                    ' bucketOffset always exists. The lists are shared
                                                    ' across accounts, so a later account only adds
                                                    ' slots that no earlier account made.
                                                    If stats.FinancePrincipalByYear.Count < 5 + bucketOffset Then
                                                        stats.FinancePrincipalByYear.Add(0)
                                                        stats.FinanceInterestByYear.Add(0)
                                                    End If
                                                Loop

                                                stats.FinancePrincipalByYear(4 + bucketOffset) += paidAmount - settledInterest
                                                stats.FinanceInterestByYear(4 + bucketOffset) += settledInterest

                                                ' LastFiscalYear ends up as the latest fiscal year past
                                                ' Year+5 across all accounts, or 0 if none, not a
                                                ' number of items.
                                                stats.LastFiscalYear = Math.Max(stats.LastFiscalYear, GetFiscalYear(entry.Date, FiscalYearEndMonth))
                                            Else 'here we end up with any periods proceeding the next 5 periods following the budget+5
                                                ' Reached when the fiscal year is still inside the
                                                ' five-year window already opened for this account,
                                                ' so the current slot is reused.
                                                stats.FinancePrincipalByYear(4 + bucketOffset) += paidAmount - settledInterest
                                                stats.FinanceInterestByYear(4 + bucketOffset) += settledInterest
                                                stats.LastFiscalYear = Math.Max(stats.LastFiscalYear, GetFiscalYear(entry.Date, FiscalYearEndMonth))
                                            End If

                                    End Select

                                Case AccountCategory.Operating

                                    Select Case GetFiscalYear(entry.Date, FiscalYearEndMonth)
                                        Case DisclosureYear + 1
                                            stats.OperatingPrincipalByYear(0) += paidAmount - settledInterest
                                            stats.OperatingInterestByYear(0) += settledInterest
                                        Case DisclosureYear + 2
                                            stats.OperatingPrincipalByYear(1) += paidAmount - settledInterest
                                            stats.OperatingInterestByYear(1) += settledInterest
                                        Case DisclosureYear + 3
                                            stats.OperatingPrincipalByYear(2) += paidAmount - settledInterest
                                            stats.OperatingInterestByYear(2) += settledInterest
                                        Case DisclosureYear + 4
                                            stats.OperatingPrincipalByYear(3) += paidAmount - settledInterest
                                            stats.OperatingInterestByYear(3) += settledInterest
                                        Case DisclosureYear + 5
                                            stats.OperatingPrincipalByYear(4) += paidAmount - settledInterest
                                            stats.OperatingInterestByYear(4) += settledInterest
                                        Case Is > DisclosureYear + 5

                                            If Not GetFiscalYear(entry.Date, FiscalYearEndMonth) < bucketYear + 5 Then

                                                Do Until GetFiscalYear(entry.Date, FiscalYearEndMonth) < bucketYear + 5
                                                    bucketYear += 5
                                                    bucketOffset += 1

                                                    If stats.OperatingPrincipalByYear.Count < 5 + bucketOffset Then
                                                        stats.OperatingPrincipalByYear.Add(0)
                                                        stats.OperatingInterestByYear.Add(0)
                                                    End If
                                                Loop

                                                stats.OperatingPrincipalByYear(4 + bucketOffset) += paidAmount - settledInterest
                                                stats.OperatingInterestByYear(4 + bucketOffset) += settledInterest

                                                stats.LastFiscalYear = Math.Max(stats.LastFiscalYear, GetFiscalYear(entry.Date, FiscalYearEndMonth))
                                            Else 'here we end up with any periods proceeding the next 5 periods following the budget+5
                                                stats.OperatingPrincipalByYear(4 + bucketOffset) += paidAmount - settledInterest
                                                stats.OperatingInterestByYear(4 + bucketOffset) += settledInterest
                                                stats.LastFiscalYear = Math.Max(stats.LastFiscalYear, GetFiscalYear(entry.Date, FiscalYearEndMonth))

                                            End If

                                    End Select
                            End Select

                            ' accumulatedInterest is not reset here, so interest still unpaid at
                            ' year end carries into later settlements. Payments flushed for fiscal
                            ' years up to Year match no case and are dropped.
                            paidAmount = 0
                            settledInterest = 0


                        End If
                    End If
                Next
            Next
            ' FinancePayments and OperatingPayments always hold six items, while the other four lists hold five plus
            ' one per five-year window reached.
            Return stats

        End Function

    End Structure

End Module
End Namespace
