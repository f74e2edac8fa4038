Namespace Accounting
Partial Module ScheduleModule


    Partial Structure ExportBatch

        ''' <summary>
        ''' Finance discounted values go to Finance and Operating ones to Operating. Accounts in any other
        ''' category are ignored.
        ''' </summary>
        Friend Function TotalByCategory() As AmountTotals

            Dim totals As AmountTotals

            For Each account As LedgerAccount In Leases

                Select Case account.LeaseType

                    Case AccountCategory.Finance

                        totals.Finance +=
                            account.DiscountedValue

                    Case AccountCategory.Operating


                        totals.Operating +=
                            account.DiscountedValue

                End Select

            Next

            Return totals

        End Function

        ''' <summary>
        ''' Builds nine labelled rows, the last being the grand total, and adds each account's
        ''' amounts for the month into the row whose description equals its AssetClass.
        ''' </summary>
        Friend Function BuildRightOfUseRows( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As List(Of LedgerLine)

            Dim rows As New List(Of LedgerLine)
            ' LedgerLine is assigned through without New, so it is a value type: each Add stores a
            ' copy, and reusing row for the next description leaves the rows already added
            ' unchanged.
            Dim row As LedgerLine

            row.Description = StringTable.ReadString(16670)
            rows.Add(row)

            row.Description = StringTable.ReadString(16679)
            rows.Add(row)

            row.Description = StringTable.ReadString(16698)
            rows.Add(row)

            row.Description = StringTable.ReadString(16743)
            rows.Add(row)

            row.Description = StringTable.ReadString(16762)
            rows.Add(row)

            row.Description = StringTable.ReadString(16779)
            rows.Add(row)

            row.Description = StringTable.ReadString(8842)
            rows.Add(row)

            row.Description = StringTable.ReadString(16118)
            rows.Add(row)

            row.Description = StringTable.ReadString(10414)
            rows.Add(row)


            For Each account As LedgerAccount _
                In Leases

                Dim rowIndex As Integer

                rowIndex = 0
                row = rows(0)

                For index As Integer = 0 To rows.Count - 1

                    ' Matching is by exact text, and the first equal row wins.
                    If rows(index).Description = account.AssetClass Then

                        row = rows(index)

                        rowIndex = index

                        Exit For

                    End If

                Next

                Dim firstEntry As DailyEntry

                firstEntry = account.Schedule(0)

                ' Only accounts whose first entry is on or before the last day of the month
                ' contribute.
                If firstEntry.Date <= _
                    New Date(year, _
                    month, _
                    Date.DaysInMonth(year, _
                    month)) Then

                    Dim found As Boolean


                    Select Case account.LeaseType

                        Case AccountCategory.Finance

                            found = False

                            ' Uses the first IsSequenceBreak entry dated in the requested month,
                            ' then stops.
                            For entryIndex As Integer = 0 To account.Schedule.Count - 1

                                If account.IsSequenceBreak(entryIndex) Then

                                    Dim entry As DailyEntry

                                    entry = account.Schedule(entryIndex)

                                    If entry.Date.Year = _
                                        year And _
                                        entry.Date.Month = _
                                        month Then


                                        row.FinanceAsset +=
                                            entry.Totals.RightOfUseAssetBalance


                                        row.FinanceAmortization +=
                                            entry.Totals.AccumulatedAmortizationBalance


                                        found = True

                                        Exit For


                                    End If

                                End If

                            Next

                            ' With no such entry in the month, the totals of the account's last
                            ' entry are used instead.
                            If found = False Then

                                row.FinanceAsset +=
                                    account.Schedule.Last.Totals.RightOfUseAssetBalance


                                row.FinanceAmortization +=
                                    account.Schedule.Last.Totals.AccumulatedAmortizationBalance

                            End If

                        Case AccountCategory.Operating

                            found = False

                            For entryIndex As Integer = 0 To account.Schedule.Count - 1

                                If account.IsSequenceBreak(entryIndex) Then

                                    Dim entry As DailyEntry

                                    entry = account.Schedule(entryIndex)

                                    If entry.Date.Year = _
                                        year And _
                                        entry.Date.Month = _
                                        month Then

                                        row.OperatingAsset +=
                                            entry.Totals.RightOfUseAssetBalance


                                        row.OperatingAmortization +=
                                            entry.Totals.AccumulatedAmortizationBalance


                                        found = True

                                        Exit For


                                    End If

                                End If

                            Next

                            If found = False Then

                                row.OperatingAsset +=
                                    account.Schedule.Last.Totals.RightOfUseAssetBalance


                                row.OperatingAmortization +=
                                    account.Schedule.Last.Totals.AccumulatedAmortizationBalance

                            End If

                    End Select

                End If

                ' row is a copy of the matched row, so the accumulated amounts only reach the list
                ' through this write-back.
                rows(rowIndex) = row

            Next

            Dim totalRow As LedgerLine

            totalRow = rows(rows.Count - 1)

            ' The last row is the grand total and is left out of its own sum. Every other row's
            ' four amounts are added onto it.
            For index As Integer = 0 To rows.Count - 2


                totalRow.OperatingAsset +=
                    rows(index).OperatingAsset

                totalRow.FinanceAsset +=
                    rows(index).FinanceAsset

                totalRow.OperatingAmortization +=
                    rows(index).OperatingAmortization

                totalRow.FinanceAmortization +=
                    rows(index).FinanceAmortization


            Next

            ' Write the total back, because totalRow is a copy of the list element.
            rows(rows.Count - 1) = totalRow

            Return rows

        End Function

        ''' <summary>
        ''' For each account, takes the outstanding balance at this month and at the same month next
        ''' year. The balance, the part due within the year and the
        ''' rest go to the Finance or Operating fields.
        ''' </summary>
        Friend Function SummarizeLiabilities( _
            ByVal year As Integer, _
            ByVal month As Integer, _
            ByVal includeLater As Boolean _
            ) As MonthlySummary

            Dim summary As MonthlySummary

            For Each account As LedgerAccount _
                In Leases

                Dim included As Boolean

                included = False

                ' Accounts starting after the month's end are included only when includeLater is
                ' True.
                If account.StartDate > _
                    New Date(year, _
                    month, _
                    Date.DaysInMonth(year, _
                    month)) Then

                    If includeLater = True Then

                        included = True

                    End If

                Else

                    included = True

                End If

                If included = True Then

                    Dim balance As Decimal,
                        balanceNextYear As Decimal

                    balance = Nothing

                    balanceNextYear = Nothing

                    Dim nextYearStart As Integer

                    nextYearStart = 0

                    For index As Integer = 0 To account.Schedule.Count - 1

                        If account.IsSequenceBreak(index) Then

                            Dim entry As DailyEntry

                            entry = account.Schedule(index)

                            If entry.Date.Year = _
                                year And _
                                entry.Date.Month = _
                                month Then

                                Select Case account.LeaseType

                                    Case AccountCategory.Finance

                                        balance = entry.Totals.LeaseLiabilityBalance

                                    Case AccountCategory.Operating

                                        balance = entry.Totals.LeaseLiabilityBalance


                                End Select

                                ' The next-year scan starts just after the entry found for this
                                ' month. If there is none, it starts at 0 and balance stays zero.
                                nextYearStart = index + 1


                                Exit For


                            End If

                        End If

                    Next

                    Dim creditsNextYear As Decimal

                    creditsNextYear = Nothing

                    For index As Integer = nextYearStart To account.Schedule.Count - 1

                        Dim entry As DailyEntry

                        entry = account.Schedule(index)

                        ' creditsNextYear is added to before the break check, so the entry that ends the scan
                        ' also counts when it is negative and in fiscal year year + 1.
                        If GetFiscalYear(entry.Date, _
                            FiscalYearEndMonth) = year + 1 Then

                            If entry.Amount < 0 Then

                                creditsNextYear += entry.Amount

                            End If

                        End If

                        If account.IsSequenceBreak(index) Then

                            If entry.Date.Year = _
                                year + 1 And _
                                entry.Date.Month = _
                                month Then

                                Select Case account.LeaseType

                                    Case AccountCategory.Finance

                                        balanceNextYear = entry.Totals.LeaseLiabilityBalance

                                    Case AccountCategory.Operating

                                        balanceNextYear = entry.Totals.LeaseLiabilityBalance

                                End Select

                                Exit For

                            End If

                        End If

                    Next

                    ' Negative amounts in the next fiscal year are added back onto the balance.
                    ' For example, with outstanding 800 and amounts of -100 and -50, balanceNextYear becomes
                    ' 950.
                    balanceNextYear = balanceNextYear - creditsNextYear

                    Select Case account.LeaseType

                        Case AccountCategory.Finance

                            ' The current part is the change in balance over the year, balance - balanceNextYear,
                            ' and the non-current part the adjusted later balance.
                            summary.FinanceTotal += balance


                            summary.FinanceCurrent +=
                                balance - balanceNextYear


                            summary.FinanceNonCurrent +=
                                balanceNextYear

                        Case AccountCategory.Operating

                            summary.OperatingTotal += balance


                            summary.OperatingCurrent +=
                                balance - balanceNextYear


                            summary.OperatingNonCurrent +=
                                balanceNextYear

                    End Select

                End If

            Next

            Return summary

        End Function


        ''' <summary>
        ''' Sums finance amortisation and interest and operating lease cost over the fiscal year up to and
        ''' including the given month.
        ''' </summary>
        Friend Function SumYearToDate( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As PeriodTotals2

            Dim totals As PeriodTotals2


            Dim startMonth As Integer,
                startYear As Integer

            startMonth = month
            startYear = year

            ' The body runs before the test, so the loop always steps back at least one month. It
            ' ends only if Portfolios(CurrentPortfolioIndex).FiscalYearEndMonth is between 1 and 12.
            Do

                startMonth -= 1

                If startMonth < 1 Then

                    startMonth = 12
                    startYear -= 1

                End If

            Loop Until startMonth = Portfolios(CurrentPortfolioIndex).FiscalYearEndMonth


            Dim startKey As Integer,
                endKey As Integer

            ' Months are encoded as yyyymm so they compare as integers. For example, April 2023
            ' becomes 2023 * 100 + 4 = 202304.
            startKey = startYear * 100 + startMonth

            endKey = year * 100 +
                month

            For Each account As LedgerAccount In Leases

                For Each entry As DailyEntry In account.Schedule

                    Dim entryKey As Integer

                    entryKey = entry.Date.Year * 100 +
                        entry.Date.Month

                    ' The lower bound is exclusive. For month 3 of 2024 with year-end month 4, startKey is
                    ' 202304, so entries from May 2023 through March 2024 are summed.
                    If entryKey > startKey And entryKey <= endKey Then

                        Select Case account.LeaseType

                            Case AccountCategory.Finance

                                totals.FinanceInterest +=
                                    entry.Totals.InterestExpense


                                totals.FinanceAmortization +=
                                    entry.Totals.AmortizationExpense

                            Case AccountCategory.Operating

                                totals.OperatingLeaseCost +=
                                    entry.Totals.OperatingLeaseCost

                        End Select

                        ' TerminationLoss is overwritten rather than summed. It ends as the year-to-date loss of the
                        ' last in-range entry of the last account.
                        totals.TerminationLoss =
                            entry.Totals.TerminationLossYearToDate

                    End If

                Next

            Next

            Return totals

        End Function

        ''' <summary>
        ''' Computes balance-weighted averages per category. The remaining term in months and the
        ''' discount rate are weighted by each lease's liability balance.
        ''' </summary>
        Friend Function ComputeWeightedAverages( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As FloatRectangle

            Dim averages As FloatRectangle

            averages = Nothing

            Dim financeWeight As Single,
                operatingRateSum As Single,
                financeTermSum As Single


            Dim operatingWeight As Single,
                financeRateSum As Single,
                operatingTermSum As Single


            For Each account As LedgerAccount In Leases

                For index As Integer = 0 To account.Schedule.Count - 1

                    If account.IsSequenceBreak(index) Then

                        Dim entry As DailyEntry

                        entry = account.Schedule(index)

                        Select Case account.LeaseType

                            Case AccountCategory.Finance

                                If entry.Date.Year = _
                                    year And _
                                    entry.Date.Month = _
                                    month Then

                                    Dim weight As Decimal,
                                        fromYear As Integer,
                                        fromMonth As Integer

                                    ' An entry dated before the account starts is weighted by the
                                    ' negated DiscountedValue. Its remaining term is counted from the
                                    ' month before StartDate.
                                    If entry.Date < _
                                        account.StartDate Then

                                        weight = -account.DiscountedValue

                                        fromYear = account.StartDate.AddDays(-1).Year
                                        fromMonth = account.StartDate.AddDays(-1).Month


                                    Else

                                        weight =
                                            entry.Totals.LeaseLiabilityBalance

                                        fromYear = year
                                        fromMonth = month

                                    End If


                                    financeWeight += weight


                                    Dim remainingMonths As Single

                                    ' The remaining term is in whole months. For example, EndDate
                                    ' December 2026 seen from March 2024 gives (2026 - 2024) * 12
                                    ' + 12 - 3 = 33.
                                    remainingMonths =
                                        (account.EndDate.Year - fromYear) *
                                        12 + account.EndDate.Month -
                                        fromMonth


                                    financeTermSum += weight * remainingMonths


                                    financeRateSum += weight * account.DiscountRate


                                    ' Only the first qualifying entry in the month counts per
                                    ' account.
                                    Exit For

                                End If

                            Case AccountCategory.Operating

                                If entry.Date.Year = _
                                    year And _
                                    entry.Date.Month = _
                                    month Then

                                    Dim weight As Decimal,
                                        fromYear As Integer,
                                        fromMonth As Integer

                                    If entry.Date < _
                                        account.StartDate Then

                                        weight = -account.DiscountedValue

                                        fromYear = account.StartDate.AddDays(-1).Year
                                        fromMonth = account.StartDate.AddDays(-1).Month

                                    Else

                                        weight =
                                            entry.Totals.LeaseLiabilityBalance

                                        fromYear = year
                                        fromMonth = month

                                    End If

                                    operatingWeight += weight

                                    Dim remainingMonths As Single

                                    remainingMonths =
                                        (account.EndDate.Year - fromYear) * _
                                        12 + account.EndDate.Month - _
                                        fromMonth


                                    operatingTermSum += weight * remainingMonths


                                    operatingRateSum += weight * account.DiscountRate


                                    Exit For

                                End If

                        End Select

                    End If

                Next

            Next


            ' Each average is set only when its weight sum is non-zero. Otherwise the fields stay
            ' zero from averages = Nothing.
            If Not financeWeight = 0 Then

                averages.FinanceRemainingTerm = financeTermSum / financeWeight

                averages.FinanceDiscountRate = financeRateSum / financeWeight

            End If

            If Not operatingWeight = 0 Then

                averages.OperatingRemainingTerm = operatingTermSum / operatingWeight

                averages.OperatingDiscountRate = operatingRateSum / operatingWeight

            End If


            Return averages

        End Function

    End Structure


End Module
End Namespace
