Namespace Accounting
Partial Module ScheduleModule


    Partial Structure _
        ExportBatch

        ''' <summary>
        ''' Finance thresholds go to Low and Operating thresholds to High. Accounts in any other
        ''' category are ignored.
        ''' </summary>
        Friend Function TotalByCategory() As AmountTotals

            Dim t1 As AmountTotals

            For Each t2 As LedgerAccount In Accounts

                Select Case t2.Schedule

                    Case AccountCategory.Finance

                        t1.Low +=
                            t2.Threshold

                    Case AccountCategory.Operating


                        t1.High +=
                            t2.Threshold

                End Select

            Next

            Return t1

        End Function

        ''' <summary>
        ''' Builds nine labelled rows, the last being the grand total, and adds each account's
        ''' amounts for the month into the row whose description equals its Label.
        ''' </summary>
        Friend Function BuildReportRows( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As List(Of LedgerLine)

            Dim t1 As New List(Of LedgerLine)
            ' LedgerLine is assigned through without New, so it is a value type: each Add stores a
            ' copy, and reusing t2 for the next description leaves the rows already added
            ' unchanged.
            Dim t2 As LedgerLine

            t2.Description = StringTable.ReadString(16670)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16679)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16698)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16743)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16762)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16779)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(8842)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(16118)
            t1.Add(t2)

            t2.Description = StringTable.ReadString(10414)
            t1.Add(t2)


            For Each t3 As LedgerAccount _
                In Accounts

                Dim t5 As Integer

                t5 = 0
                t2 = t1(0)

                For t4 As Integer = 0 To t1.Count - 1

                    ' Matching is by exact text, and the first equal row wins.
                    If t1(t4).Description = t3.Label Then

                        t2 = t1(t4)

                        t5 = t4

                        Exit For

                    End If

                Next

                Dim t8 As DailyEntry

                t8 = t3.Entries2(0)

                ' Only accounts whose first entry is on or before the last day of the month
                ' contribute.
                If t8.Date <= _
                    New Date(year, _
                    month, _
                    Date.DaysInMonth(year, _
                    month)) Then

                    Dim t9 As Boolean


                    Select Case t3.Schedule

                        Case AccountCategory.Finance

                            t9 = False

                            ' Uses the first IsSequenceBreak entry dated in the requested month,
                            ' then stops.
                            For t10 As Integer = 0 To t3.Entries2.Count - 1

                                If t3.IsSequenceBreak(t10) Then

                                    Dim t11 As DailyEntry

                                    t11 = t3.Entries2(t10)

                                    If t11.Date.Year = _
                                        year And _
                                        t11.Date.Month = _
                                        month Then


                                        t2.Debit +=
                                            t11.Totals.NetReserve


                                        t2.Balance +=
                                            t11.Totals.TaxReserve


                                        t9 = True

                                        Exit For


                                    End If

                                End If

                            Next

                            ' With no such entry in the month, the totals of the account's last
                            ' entry are used instead.
                            If t9 = False Then

                                t2.Debit +=
                                    t3.Entries2.Last.Totals.NetReserve


                                t2.Balance +=
                                    t3.Entries2.Last.Totals.TaxReserve

                            End If

                        Case AccountCategory.Operating

                            t9 = False

                            For t10 As Integer = 0 To t3.Entries2.Count - 1

                                If t3.IsSequenceBreak(t10) Then

                                    Dim t11 As DailyEntry

                                    t11 = t3.Entries2(t10)

                                    If t11.Date.Year = _
                                        year And _
                                        t11.Date.Month = _
                                        month Then

                                        t2.Credit +=
                                            t11.Totals.NetReserve


                                        t2.Tax +=
                                            t11.Totals.TaxReserve


                                        t9 = True

                                        Exit For


                                    End If

                                End If

                            Next

                            If t9 = False Then

                                t2.Credit +=
                                    t3.Entries2.Last.Totals.NetReserve


                                t2.Tax +=
                                    t3.Entries2.Last.Totals.TaxReserve

                            End If

                    End Select

                End If

                ' t2 is a copy of the matched row, so the accumulated amounts only reach the list
                ' through this write-back.
                t1(t5) = t2

            Next

            Dim t14 As LedgerLine

            t14 = t1(t1.Count - 1)

            ' The last row is the grand total and is left out of its own sum. Every other row's
            ' Credit, Debit, Tax and Balance is added onto it.
            For t4 As Integer = 0 To t1.Count - 2


                t14.Credit +=
                    t1(t4).Credit

                t14.Debit +=
                    t1(t4).Debit

                t14.Tax +=
                    t1(t4).Tax

                t14.Balance +=
                    t1(t4).Balance


            Next

            ' Write the total back, because t14 is a copy of the list element.
            t1(t1.Count - 1) = t14

            Return t1

        End Function

        ''' <summary>
        ''' For each account, takes the outstanding balance at this month and at the same month next
        ''' year. Finance goes to Minimum, Opening and Closing, and Operating to Total, Maximum and
        ''' Average.
        ''' </summary>
        Friend Function SummarizeMonth( _
            ByVal year As Integer, _
            ByVal month As Integer, _
            ByVal includeLater As Boolean _
            ) As MonthlySummary

            Dim t1 As MonthlySummary

            For Each t2 As LedgerAccount _
                In Accounts

                Dim t4 As Boolean

                t4 = False

                ' Accounts starting after the month's end are included only when includeLater is
                ' True.
                If t2.StartDate > _
                    New Date(year, _
                    month, _
                    Date.DaysInMonth(year, _
                    month)) Then

                    If includeLater = True Then

                        t4 = True

                    End If

                Else

                    t4 = True

                End If

                If t4 = True Then

                    Dim t5 As Decimal,
                        t6 As Decimal

                    t5 = Nothing

                    t6 = Nothing

                    Dim t7 As Integer

                    t7 = 0

                    For t8 As Integer = 0 To t2.Entries2.Count - 1

                        If t2.IsSequenceBreak(t8) Then

                            Dim t9 As DailyEntry

                            t9 = t2.Entries2(t8)

                            If t9.Date.Year = _
                                year And _
                                t9.Date.Month = _
                                month Then

                                Select Case t2.Schedule

                                    Case AccountCategory.Finance

                                        t5 = t9.Totals.DiscountReserve

                                    Case AccountCategory.Operating

                                        t5 = t9.Totals.DiscountReserve


                                End Select

                                ' The next-year scan starts just after the entry found for this
                                ' month. If there is none, it starts at 0 and t5 stays zero.
                                t7 = t8 + 1


                                Exit For


                            End If

                        End If

                    Next

                    Dim t10 As Decimal

                    t10 = Nothing

                    For t8 As Integer = t7 To t2.Entries2.Count - 1

                        Dim t11 As DailyEntry

                        t11 = t2.Entries2(t8)

                        ' t10 is added to before the break check, so the entry that ends the scan
                        ' also counts when it is negative and in fiscal year year + 1.
                        If GetFiscalYear(t11.Date, _
                            FiscalYearStartMonth) = year + 1 Then

                            If t11.Amount < 0 Then

                                t10 += t11.Amount

                            End If

                        End If

                        If t2.IsSequenceBreak(t8) Then

                            If t11.Date.Year = _
                                year + 1 And _
                                t11.Date.Month = _
                                month Then

                                Select Case t2.Schedule

                                    Case AccountCategory.Finance

                                        t6 = t11.Totals.DiscountReserve

                                    Case AccountCategory.Operating

                                        t6 = t11.Totals.DiscountReserve

                                End Select

                                Exit For

                            End If

                        End If

                    Next

                    ' Negative amounts in the next fiscal year are added back onto the balance.
                    ' For example, with outstanding 800 and amounts of -100 and -50, t6 becomes
                    ' 950.
                    t6 = t6 - t10

                    Select Case t2.Schedule

                        Case AccountCategory.Finance

                            ' Opening holds the change in balance over the year, t5 - t6, with
                            ' Closing the adjusted later balance.
                            t1.Minimum += t5


                            t1.Opening +=
                                t5 - t6


                            t1.Closing +=
                                t6

                        Case AccountCategory.Operating

                            t1.Total += t5


                            t1.Maximum +=
                                t5 - t6


                            t1.Average +=
                                t6

                    End Select

                End If

            Next

            Return t1

        End Function


        ''' <summary>
        ''' Sums Finance Interest and Penalty and Operating Refund over the fiscal year up to and
        ''' including the given month.
        ''' </summary>
        Friend Function SumYearToDate( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As PeriodTotals2

            Dim t1 As PeriodTotals2


            Dim t2 As Integer,
                t3 As Integer

            t2 = month
            t3 = year

            ' The body runs before the test, so the loop always steps back at least one month. It
            ' ends only if Pages(CurrentIndex).FiscalYearStartMonth is between 1 and 12.
            Do

                t2 -= 1

                If t2 < 1 Then

                    t2 = 12
                    t3 -= 1

                End If

            Loop Until t2 = Pages(CurrentIndex).FiscalYearStartMonth


            Dim t4 As Integer,
                t5 As Integer

            ' Months are encoded as yyyymm so they compare as integers. For example, April 2023
            ' becomes 2023 * 100 + 4 = 202304.
            t4 = t3 * 100 + t2

            t5 = year * 100 +
                month

            For Each t6 As LedgerAccount In Accounts

                For Each t7 As DailyEntry In t6.Entries2

                    Dim t8 As Integer

                    t8 = t7.Date.Year * 100 +
                        t7.Date.Month

                    ' The lower bound is exclusive. For month 3 of 2024 with start month 4, t4 is
                    ' 202304, so entries from May 2023 through March 2024 are summed.
                    If t8 > t4 And t8 <= t5 Then

                        Select Case t6.Schedule

                            Case AccountCategory.Finance

                                t1.Second +=
                                    t7.Totals.Penalty


                                t1.First +=
                                    t7.Totals.Interest

                            Case AccountCategory.Operating

                                t1.Third +=
                                    t7.Totals.Refund

                        End Select

                        ' Fourth is overwritten rather than summed. It ends as Remaining of the
                        ' last in-range entry of the last account.
                        t1.Fourth =
                            t7.Totals.OutstandingReserve

                    End If

                Next

            Next

            Return t1

        End Function

        ''' <summary>
        ''' Computes balance-weighted averages per category. X and Width give the remaining months
        ''' and ClosingBalance for Finance. Y and Height give the same for Operating.
        ''' </summary>
        Friend Function ComputeTrend( _
            ByVal year As Integer, _
            ByVal month As Integer _
            ) As FloatRectangle

            Dim t1 As FloatRectangle

            t1 = Nothing

            Dim t2 As Single,
                t3 As Single,
                t4 As Single


            Dim t5 As Single,
                t6 As Single,
                t7 As Single


            For Each t9 As LedgerAccount In Accounts

                For t8 As Integer = 0 To t9.Entries2.Count - 1

                    If t9.IsSequenceBreak(t8) Then

                        Dim t10 As DailyEntry

                        t10 = t9.Entries2(t8)

                        Select Case t9.Schedule

                            Case AccountCategory.Finance

                                If t10.Date.Year = _
                                    year And _
                                    t10.Date.Month = _
                                    month Then

                                    Dim t12 As Decimal,
                                        t13 As Integer,
                                        t14 As Integer

                                    ' An entry dated before the account starts is weighted by the
                                    ' negated Threshold. Its remaining term is counted from the
                                    ' month before StartDate.
                                    If t10.Date < _
                                        t9.StartDate Then

                                        t12 = -t9.Threshold

                                        t13 = t9.StartDate.AddDays(-1).Year
                                        t14 = t9.StartDate.AddDays(-1).Month


                                    Else

                                        t12 =
                                            t10.Totals.DiscountReserve

                                        t13 = year
                                        t14 = month

                                    End If


                                    t2 += t12


                                    Dim t17 As Single

                                    ' The remaining term is in whole months. For example, EndDate
                                    ' December 2026 seen from March 2024 gives (2026 - 2024) * 12
                                    ' + 12 - 3 = 33.
                                    t17 =
                                        (t9.EndDate.Year - t13) *
                                        12 + t9.EndDate.Month -
                                        t14


                                    t4 += t12 * t17


                                    t6 += t12 * t9.ClosingBalance


                                    ' Only the first qualifying entry in the month counts per
                                    ' account.
                                    Exit For

                                End If

                            Case AccountCategory.Operating

                                If t10.Date.Year = _
                                    year And _
                                    t10.Date.Month = _
                                    month Then

                                    Dim t12 As Decimal,
                                        t13 As Integer,
                                        t14 As Integer

                                    If t10.Date < _
                                        t9.StartDate Then

                                        t12 = -t9.Threshold

                                        t13 = t9.StartDate.AddDays(-1).Year
                                        t14 = t9.StartDate.AddDays(-1).Month

                                    Else

                                        t12 =
                                            t10.Totals.DiscountReserve

                                        t13 = year
                                        t14 = month

                                    End If

                                    t5 += t12

                                    Dim t17 As Single

                                    t17 =
                                        (t9.EndDate.Year - t13) * _
                                        12 + t9.EndDate.Month - _
                                        t14


                                    t7 += t12 * t17


                                    t3 += t12 * t9.ClosingBalance


                                    Exit For

                                End If

                        End Select

                    End If

                Next

            Next


            ' Each average is set only when its weight sum is non-zero. Otherwise the fields stay
            ' zero from t1 = Nothing.
            If Not t2 = 0 Then

                t1.X = t4 / t2

                t1.Width = t6 / t2

            End If

            If Not t5 = 0 Then

                t1.Y = t7 / t5

                t1.Height = t3 / t5

            End If


            Return t1

        End Function

    End Structure


End Module
End Namespace
