Namespace Accounting
Partial Module ScheduleModule
    Partial Public Structure LedgerAccount
        Friend LeaseName As String
        Friend LeaseType As AccountCategory
        Friend StartDate As Date
        Friend EndDate As Date
        Friend UsefulLifeIsLeaseTerm As Boolean
        Friend UsefulLifeEndDate As Date
        Friend IsTerminated As Boolean
        Friend TerminationDate As Date
        Friend Consideration As Decimal
        Friend Payments As List(Of EntryLine)
        Friend DiscountRate As Decimal
        Friend AssetClass As String
        Friend CompoundingPeriod As AccrualPeriod
        Friend Schedule As List(Of DailyEntry)
        Friend GainLoss As Decimal
        Friend TotalPayments As Decimal
        Friend DiscountedValue As Decimal

        ''' <summary>
        ''' True when the entry at index is the last one or the next entry falls in another calendar
        ''' month. Index must lie within Schedule. Only neighbours are compared, so the list is
        ''' expected in date order.
        ''' </summary>
        Friend Function IsSequenceBreak(ByVal index As Integer) As Boolean

            If index = Schedule.Count - 1 Then Return True
            ' Year * 100 + month gives one key per calendar month. Month 12 and month 1 of the
            ' following year give different keys, so a year change also counts as a break.
            Dim currentPeriod As Integer = Schedule(index).Date.Year * 100 +
                        Schedule(index).Date.Month

            Dim nextPeriod As Integer = Schedule(index + 1).Date.Year * 100 +
                    Schedule(index + 1).Date.Month

            If (currentPeriod = nextPeriod) Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Rebuilds summaries from the expanded schedule and returns True on any difference in
        ''' count, or in Date, Amount, Repeats or Frequency at the same position. Position matters,
        ''' and Payments must not be Nothing.
        ''' </summary>
        Friend Function HasSummaryChanges() As Boolean

            'rent reconciliation should be saved if there are any changes

            Dim summaryAccount As LedgerAccount
            ' A fresh account is enough because BuildSummaries reads only Schedule. Its other
            ' fields stay at their defaults.
            summaryAccount = New LedgerAccount
            summaryAccount.Schedule = ExpandSchedule()
            Dim list As List(Of EntryLine)
            list = summaryAccount.BuildSummaries()

            If list.Count <> Payments.Count Then Return True

            For i = 0 To list.Count - 1
                If list(i).Date = Payments(i).Date AndAlso
                    list(i).Amount = Payments(i).Amount AndAlso
                    list(i).Repeats = Payments(i).Repeats AndAlso
                    list(i).Frequency = Payments(i).Frequency Then
                Else
                    Return True

                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' Folds Schedule into runs of equal amount. Entries of 50 on three consecutive days give
        ''' one line with the first day's date, Amount 50, Repeats 3 and Daily. A lone entry gives
        ''' Repeats 1 and Unspecified. An empty Schedule throws at Schedule(0).
        ''' </summary>
        Friend Function BuildSummaries() As List(Of EntryLine)
            'eliminate from reconcil amount with all other values duplicates
            Dim result As List(Of EntryLine) = New List(Of EntryLine)
            Dim summary As EntryLine
            summary = New EntryLine
            Dim currentFrequency As Frequency
            Dim firstDate As Date
            Dim lastDate As Date
            Dim entryDate As Date
            ' Decimal.MinValue marks that no run has started yet, so an entry amount equal to it
            ' would be taken as a fresh start.
            Dim aggregate As Decimal = Decimal.MinValue
            Dim entryAmount As Decimal
            Dim repeatCount As Integer
            Dim mergedEntries As List(Of DailyEntry)
            mergedEntries = New List(Of DailyEntry)

            If Schedule.Count = 1 Then
                mergedEntries.Add(Schedule(0))
            Else
                Dim mergedEntry As DailyEntry
                ' DailyEntry is a structure, so adding to mergedEntry.Amount changes the copy, not
                ' Schedule. Only adjacent entries with the same date merge, so Schedule must be
                ' sorted by date.
                mergedEntry = Schedule(0)
                For index = 1 To Schedule.Count - 1
                    If mergedEntry.Date = Schedule(index).Date Then
                        mergedEntry.Amount += Schedule(index).Amount
                    Else
                        mergedEntries.Add(mergedEntry)
                        mergedEntry = Schedule(index)

                    End If

                    ' The final merged entry is never followed by a date change, so it has to be
                    ' added here.
                    If index = Schedule.Count - 1 Then mergedEntries.Add(mergedEntry)
                Next
            End If

            For index = 0 To mergedEntries.Count - 1

                ' Entries that are not payments are skipped without closing the run. The next payment is
                ' compared with the last payment date, so a gap normally ends a daily run.
                If mergedEntries(index).IsPayment Then
                    entryDate = mergedEntries(index).Date
                    entryAmount = mergedEntries(index).Amount

                    If aggregate = Decimal.MinValue Then
                        firstDate = entryDate
                        lastDate = entryDate
                        aggregate = entryAmount
                        repeatCount = 1
                        currentFrequency = Frequency.Unspecified
                    Else
                        If lastDate = entryDate And
                            currentFrequency = Frequency.Unspecified Then

                            'ok, same date, just increment
                            aggregate += entryAmount
                        Else
                            'previous date is not in a row or now comes annual increases. first add aggregate from previous number to the result and then
                            'start collecting new aggregate
                            If entryAmount <> aggregate Then
                                summary.Amount = aggregate
                                summary.Date = firstDate
                                summary.Repeats = repeatCount
                                summary.Frequency = currentFrequency
                                result.Add(summary)
                                firstDate = entryDate
                                lastDate = entryDate
                                aggregate = entryAmount
                                repeatCount = 1
                                currentFrequency = Frequency.Unspecified

                            Else

                                Dim nextDay As Date = lastDate.AddDays(1)
                                Dim nextWeek As Date = lastDate.AddDays(7)
                                Dim nextMonth As Date = AddMonthsClamped(lastDate, -1)
                                Dim nextYear As Date = AddYearsClamped(lastDate, -1)
                                ' The second entry of a run fixes its frequency. Later entries
                                ' must repeat that same step, or the run is closed.
                                If currentFrequency = Frequency.Unspecified Then

                                    If entryDate = nextDay Then
                                        currentFrequency = Frequency.Daily
                                        repeatCount += 1
                                        lastDate = entryDate

                                    ElseIf entryDate = nextWeek Then
                                        currentFrequency = Frequency.Weekly
                                        repeatCount += 1
                                        lastDate = entryDate

                                    ElseIf entryDate = nextMonth Then
                                        currentFrequency = Frequency.Monthly
                                        repeatCount += 1
                                        lastDate = entryDate

                                    ElseIf entryDate = nextYear Then
                                        currentFrequency = Frequency.Yearly
                                        repeatCount += 1
                                        lastDate = entryDate

                                    Else
                                        summary.Amount = aggregate
                                        summary.Date = firstDate
                                        summary.Repeats = repeatCount
                                        summary.Frequency = currentFrequency
                                        result.Add(summary)
                                        firstDate = entryDate
                                        lastDate = entryDate
                                        aggregate = entryAmount
                                        repeatCount = 1
                                        currentFrequency = Frequency.Unspecified
                                    End If

                                Else
                                    Select Case currentFrequency
                                        Case Frequency.Daily
                                            If entryDate = nextDay Then
                                                repeatCount += 1
                                                lastDate = entryDate
                                            Else
                                                summary.Amount = aggregate
                                                summary.Date = firstDate
                                                summary.Repeats = repeatCount
                                                summary.Frequency = currentFrequency
                                                result.Add(summary)
                                                firstDate = entryDate
                                                lastDate = entryDate
                                                aggregate = entryAmount
                                                repeatCount = 1
                                                currentFrequency = Frequency.Unspecified
                                            End If
                                        Case Frequency.Weekly
                                            If entryDate = nextWeek Then
                                                repeatCount += 1
                                                lastDate = entryDate
                                            Else
                                                summary.Amount = aggregate
                                                summary.Date = firstDate
                                                summary.Repeats = repeatCount
                                                summary.Frequency = currentFrequency
                                                result.Add(summary)
                                                firstDate = entryDate
                                                lastDate = entryDate
                                                aggregate = entryAmount
                                                repeatCount = 1
                                                currentFrequency = Frequency.Unspecified
                                            End If
                                        Case Frequency.Monthly
                                            If entryDate = nextMonth Then
                                                repeatCount += 1
                                                lastDate = entryDate
                                            Else
                                                summary.Amount = aggregate
                                                summary.Date = firstDate
                                                summary.Repeats = repeatCount
                                                summary.Frequency = currentFrequency
                                                result.Add(summary)
                                                firstDate = entryDate
                                                lastDate = entryDate
                                                aggregate = entryAmount
                                                repeatCount = 1
                                                currentFrequency = Frequency.Unspecified
                                            End If
                                        Case Else
                                            If entryDate = nextYear Then
                                                repeatCount += 1
                                                lastDate = entryDate
                                            Else
                                                summary.Amount = aggregate
                                                summary.Date = firstDate
                                                summary.Repeats = repeatCount
                                                summary.Frequency = currentFrequency
                                                result.Add(summary)
                                                firstDate = entryDate
                                                lastDate = entryDate
                                                aggregate = entryAmount
                                                repeatCount = 1
                                                currentFrequency = Frequency.Unspecified
                                            End If

                                    End Select

                                End If

                            End If

                        End If

                    End If

                End If

            Next 'index

            'add last 
            summary = New EntryLine

            ' The last open run is added unconditionally. If no entry was a payment, this is a single
            ' line with Amount Decimal.MinValue, Repeats 0, and default Date and Frequency values.
            summary.Amount = aggregate
            summary.Date = firstDate
            summary.Repeats = repeatCount
            summary.Frequency = currentFrequency
            result.Add(summary)

            Return result
        End Function
    End Structure

End Module
End Namespace
