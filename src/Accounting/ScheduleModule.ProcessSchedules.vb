Namespace Accounting
    Partial Module ScheduleModule

        Partial Friend Structure ExportBatch


            ''' <summary>
            ''' Rebuilds the schedule and per-period totals for one account, or for every account
            ''' when leaseIndex is negative. The date scans assume Schedule is in ascending date
            ''' order.
            ''' </summary>
            Friend Sub ProcessSchedules(ByVal leaseIndex As Integer)

                Dim i As Integer
                Dim lastIndex As Integer

                ' A negative index selects the whole collection, and i then serves as the loop
                ' counter.
                If leaseIndex < 0 Then
                    i = 0
                    lastIndex = Leases.Count - 1
                Else
                    i = leaseIndex
                    lastIndex = leaseIndex
                End If

                For i = i To lastIndex

                    Dim account As LedgerAccount = Leases(i)

                    With account

                        ' TotalPayments is the plain sum of the scheduled amounts. Every entry
                        ' inserted afterwards has a zero amount, so none of them change it.
                        .Schedule = .ExpandSchedule()
                        .TotalPayments = 0

                        For Each item In .Schedule
                            .TotalPayments += item.Amount
                        Next item

                        'BEGIN THIS BLOCK PREPARES DATES
                        For k = 0 To .Schedule.Count - 1
                            ' Insert a zero-amount entry dated StartDate just before the first
                            ' entry dated after StartDate. When every entry is on or before
                            ' StartDate, nothing is inserted.
                            If .StartDate < .Schedule(k).Date Then
                                'there must always be a pmt on first day of lease trmn
                                'if no 1st pmt date found then insert one
                                Dim newEntry As New DailyEntry
                                newEntry.Amount = 0
                                newEntry.Date = .StartDate
                                .Schedule.Insert(k, newEntry)
                                Exit For
                            End If
                        Next k

                        Dim periodEnd As Date

                        ' periodEnd starts one period (a year or a month) after StartDate. When
                        ' that lands on the 1st, it moves back one more day to the end of the
                        ' preceding month.
                        If .CompoundingPeriod = AccrualPeriod.Yearly Then
                            periodEnd = AddYearsClamped(.StartDate, -1)
                            If periodEnd.Day = 1 Then
                                periodEnd = periodEnd.AddDays(-1)
                            End If
                        Else
                            periodEnd = AddMonthsClamped(.StartDate, -1)
                            If periodEnd.Day = 1 Then
                                periodEnd = periodEnd.AddDays(-1)
                            End If
                        End If

                        Dim j As Integer = 0
                        While j < .Schedule.Count
                            If .Schedule(j).Date <= .StartDate Then
                                j += 1

                            ElseIf periodEnd < .Schedule(j).Date Then
                                Dim newEntry As New DailyEntry
                                newEntry.IsPeriodEnd = True
                                newEntry.Date = periodEnd
                                newEntry.Amount = 0
                                .Schedule.Insert(j, newEntry)
                                j += 1
                                If .CompoundingPeriod = AccrualPeriod.Yearly Then
                                    periodEnd = AddYearsClamped(periodEnd, -1)
                                Else
                                    periodEnd = AddMonthsClamped(periodEnd, -1)
                                End If

                            ElseIf periodEnd = .Schedule(j).Date Then
                                If .CompoundingPeriod = AccrualPeriod.Yearly Then
                                    periodEnd = AddYearsClamped(periodEnd, -1)
                                Else
                                    periodEnd = AddMonthsClamped(periodEnd, -1)
                                End If
                                j += 1
                            Else
                                If .CompoundingPeriod = AccrualPeriod.Yearly Then
                                    periodEnd = AddYearsClamped(.Schedule(j).Date, -1)
                                Else
                                    periodEnd = AddMonthsClamped(.Schedule(j).Date, -1)
                                End If
                                j += 1
                            End If

                        End While
                        'END THIS BLOCK PREPARES DATES

                        'BEGIN THIS BLOCK CALCULATES BASE RENT
                        Dim containsLeapDay As Boolean

                        For j = 1 To .Schedule.Count - 1
                            Dim current As DailyEntry = .Schedule(j)
                            Dim previous As DailyEntry = .Schedule(j - 1)
                            ' DaysInPeriod is the gap in days from the previous entry; for example, 15
                            ' Jan to 15 Feb gives 31.
                            current.DaysInPeriod = current.Date.Subtract(previous.Date).Days

                            containsLeapDay = False
                            Dim leapDate As Date = previous.Date
                            Dim nextDate As Date = current.Date
                            leapDate = leapDate.AddDays(1)
                            ' Look for 29 Feb from the day after the previous date up to the day
                            ' before the current one. When the gap is a single day, the current
                            ' date itself gets checked once, because the body runs before the
                            ' test.
                            Do
                                If leapDate.Month = 2 And leapDate.Day = 29 Then
                                    containsLeapDay = True
                                    Exit Do
                                End If
                                leapDate = leapDate.AddDays(1)
                            Loop While leapDate < nextDate

                            ' The period counts as annual (IsAnnualPeriod) when the gap is a full
                            ' year: 365 days, or 366 if a 29 Feb falls inside. A period starting
                            ' on the 1st counts as annual one day sooner, e.g. 1 Jan 2023 to 31
                            ' Dec 2023 is 364 days.
                            If (current.DaysInPeriod = 365 And containsLeapDay = False) Or (current.DaysInPeriod = 366 And containsLeapDay = True) Or
                                (previous.Date.Day = 1 And current.DaysInPeriod = 364 And containsLeapDay = False) Or
                                (previous.Date.Day = 1 And current.DaysInPeriod = 365 And containsLeapDay = True) Then
                                current.IsMonthlyPeriod = False 'annual
                                current.IsAnnualPeriod = True
                            Else
                                current.IsAnnualPeriod = False
                                Dim dayAfter As Date
                                dayAfter = previous.Date.AddDays(1)
                                ' Otherwise the period is monthly (IsMonthlyPeriod) when the gap equals
                                ' the length of the month in which the period begins. For example,
                                ' 31 Jan to 29 Feb 2024 begins on 1 Feb, which has 29 days, and
                                ' the gap is 29. Any other gap is discounted by its actual days.
                                If DateTime.DaysInMonth(dayAfter.Year, dayAfter.Month) = current.DaysInPeriod Then
                                    current.IsMonthlyPeriod = True 'monthly
                                Else
                                    current.IsMonthlyPeriod = False
                                End If
                            End If

                            .Schedule(j) = current
                        Next j

                        ' DiscountRate is an annual rate. Entries are discounted
                        ' from the last one back towards StartDate, and each step adds the value
                        ' carried from the later entry.
                        Dim rate As Decimal = .DiscountRate
                        Dim carried As Decimal = 0
                        Dim baseRent As Decimal

                        For j = .Schedule.Count - 2 To 0 Step -1
                            Dim laterEntry As DailyEntry = .Schedule(j + 1)
                            Dim earlierEntry As DailyEntry = .Schedule(j)

                            If laterEntry.IsMonthlyPeriod = True Then
                                ' Monthly periods use rate/12, annual periods use the full rate,
                                ' and all other periods use rate × days/365. For example, with
                                ' rate 0.12, a monthly payment of 1010.00 and nothing carried,
                                ' 1010 / 1.01 = 1000.00.
                                baseRent = (carried + laterEntry.Amount) / (1 + (rate / 12))
                            ElseIf laterEntry.IsAnnualPeriod = True Then
                                baseRent = (carried + laterEntry.Amount) / (1 + rate)
                            Else 'less than month day
                                baseRent = (carried + laterEntry.Amount) / (1 + ((rate * laterEntry.DaysInPeriod) / 365))
                            End If

                            baseRent = Math.Round(baseRent, 2)
                            ' PeriodInterest is the interest part of this step. In the example above it is
                            ' -1000.00 + 1010.00 + 0 = 10.00. Each step is rounded to cents before
                            ' its value is carried back.
                            laterEntry.PeriodInterest = Math.Round(((baseRent * -1) + laterEntry.Amount + carried), 2)
                            carried = baseRent
                            .Schedule(j) = earlierEntry
                            .Schedule(j + 1) = laterEntry

                            ' Stop once the earlier entry is the StartDate entry, so entries
                            ' before the start are never discounted and baseRent ends as the value
                            ' at StartDate. With fewer than two entries the loop does not run and
                            ' baseRent stays 0.
                            If earlierEntry.Date = .StartDate Then
                                Exit For
                            End If
                        Next j

                        .DiscountedValue = baseRent

                        'BEGIN PREP FOR PREVIOUS QUARTERS BASERENT ADJ
                        Dim baseRentTotal As Decimal = baseRent

                        ' Amounts dated on or before StartDate are added undiscounted. For
                        ' example, a present value of 1000.00 plus a 200.00 prepayment gives
                        ' 1200.00.
                        For j = 0 To .Schedule.Count - 1
                            Dim priorEntry As DailyEntry = .Schedule(j)
                            If priorEntry.Date <= .StartDate Then
                                baseRentTotal = baseRentTotal + priorEntry.Amount
                            End If
                        Next j
                        'END PREP FOR PREVIOUS QUARTERS BASERENT ADJ

                        Dim firstEntry As DailyEntry = .Schedule(0)
                        Dim firstDate As Date = firstEntry.Date
                        ' Month-end marker entries are inserted starting from the end of the first
                        ' entry's month. Markers that fall before a payment dated after StartDate
                        ' are flagged IsAccrual and later carry retro amounts.
                        Dim monthEnd As Date = New Date(firstDate.Year, firstDate.Month,
                                                        DateTime.DaysInMonth(firstDate.Year, firstDate.Month)) 'first pmt

                        j = 0
                        While j < .Schedule.Count
                            Dim monthEntry As DailyEntry = .Schedule(j)

                            If monthEnd < monthEntry.Date Then
                                'month end comes before this payment
                                Dim monthEndEntry As New DailyEntry
                                If .Schedule(j).Date > .StartDate Then
                                    monthEndEntry.IsAccrual = True
                                End If

                                monthEndEntry.Date = monthEnd
                                monthEndEntry.Amount = 0
                                .Schedule.Insert(j, monthEndEntry)
                                j += 1
                                monthEnd = AddMonthsClamped(monthEnd, 0)
                            ElseIf monthEnd = .Schedule(j).Date Then
                                monthEnd = AddMonthsClamped(monthEnd, 0)
                                j += 1
                            Else
                                j += 1
                            End If
                        End While

                        'get last date and add entries up to end of lease date
                        Dim lastEntry As DailyEntry = .Schedule.Last
                        ' The schedule must end on a month end, so a zero-amount closing entry is
                        ' appended when the last entry is not one.
                        If Not lastEntry.IsMonthEnd() Then
                            Dim closingEntry As New DailyEntry
                            closingEntry.IsAccrual = False
                            closingEntry.Date = New Date(lastEntry.Date.Year, lastEntry.Date.Month,
                                                         DateTime.DaysInMonth(lastEntry.Date.Year, lastEntry.Date.Month))
                            closingEntry.Amount = 0
                            .Schedule.Add(closingEntry)
                        End If

                        lastEntry = .Schedule.Last
                        Dim lastDate As Date = lastEntry.Date
                        'while lease trmn > last computed date, add another entry
                        While .UsefulLifeEndDate > lastDate
                            Dim extraEntry As New DailyEntry
                            extraEntry.IsAccrual = False
                            extraEntry.Date = AddMonthsClamped(lastDate, 0)
                            extraEntry.Amount = 0
                            .Schedule.Add(extraEntry)
                            lastDate = extraEntry.Date
                        End While
                        'END THIS BLOCK CALCULATES BASE RENT

                        'BEGIN THIS BLOCK CALCULATES RETROS
                        Dim retroStart As Date = .StartDate
                        Dim retroApplied As Decimal
                        Dim runningBalance As Decimal
                        ' The loop starts at 1, so entry 0 never receives accrued interest or a
                        ' balance.
                        For j = 1 To .Schedule.Count - 1
                            Dim entry As DailyEntry = .Schedule(j)
                            If entry.IsAccrual = True Then
                                Dim accrualDate As Date = entry.Date
                                Dim found As Boolean
                                Dim retroEndDate As Date
                                Dim retroInterest As Decimal
                                ' Each month end is measured against the next payment or period-end
                                ' entry and that entry's PeriodInterest.
                                For k As Integer = j + 1 To .Schedule.Count - 1
                                    found = .Schedule(k).IsPayment Or
                                        .Schedule(k).IsPeriodEnd
                                    If found = True Then
                                        retroEndDate = .Schedule(k).Date
                                        retroInterest = .Schedule(k).PeriodInterest
                                        Exit For
                                    End If
                                Next k

                                Dim daysInPeriod As Integer = retroEndDate.Subtract(retroStart).Days
                                Dim daysToAccrual As Integer = accrualDate.Subtract(retroStart).Days

                                Dim proratedInterest As Decimal
                                ' The prorated interest is cumulative from retroStart, and only the
                                ' increment over what earlier month ends already took is posted.
                                ' For a PeriodInterest of 30.00 over a 30-day period, day 10 gives 10.00
                                ' and day 20 gives 20.00 - 10.00 = 10.00.
                                proratedInterest = System.Math.Round((retroInterest * daysToAccrual) / daysInPeriod, 2)
                                Dim retroAmount As Decimal = System.Math.Round(proratedInterest - retroApplied, 2)

                                retroApplied += retroAmount
                                'this is last months retro

                                entry.AccruedInterest = retroAmount
                            Else
                                If entry.IsPayment = True Or entry.IsPeriodEnd = True Then
                                    ' The payment or period-end entry takes the rest of its own PeriodInterest
                                    ' (30.00 - 20.00 = 10.00 in the example above), so its
                                    ' month-end parts and this entry sum to the PeriodInterest. The next
                                    ' period then starts from this date.
                                    entry.AccruedInterest = entry.PeriodInterest - retroApplied
                                    retroApplied = 0
                                    retroStart = entry.Date
                                End If
                            End If

                            runningBalance = runningBalance + entry.AccruedInterest
                            ' Positive amounts pay down the running balance, which never drops
                            ' below zero. An overpayment is not carried forward as credit to later
                            ' entries.
                            If entry.Amount > 0 Then
                                If entry.Amount >= runningBalance Then
                                    runningBalance = 0
                                Else
                                    runningBalance = runningBalance - entry.Amount
                                End If
                            End If
                            entry.UnpaidInterest = runningBalance
                            .Schedule(j) = entry
                        Next j

                        Dim termStart As Date = .StartDate
                        ' This counts months in the term as a fraction. A start on 16 Apr gives
                        ' (30 - 16 + 1) / 30 = 0.5 of April, an end on 10 Jun gives 10 / 30 of
                        ' June, and May is one full month, so the term is about 1.83 months.
                        Dim firstMonthFraction As Single = (DateTime.DaysInMonth(termStart.Year, termStart.Month) -
                                                           termStart.Day + 1) / DateTime.DaysInMonth(termStart.Year, termStart.Month)
                        'first month
                        Dim termEnd As Date = .UsefulLifeEndDate
                        Dim lastMonthFraction As Single = (termEnd.Day) / DateTime.DaysInMonth(termEnd.Year, termEnd.Month)
                        'lease trmn month 

                        Dim fullMonths As Integer = 0
                        ' When the term starts and ends in the same month, the whole term is one
                        ' fraction and no last-month fraction is added. For example, the 5th to
                        ' the 14th of a 30-day month gives 10 / 30.
                        If termStart.Year = termEnd.Year And termStart.Month = termEnd.Month Then
                            'base dt is same as trmn dt in same month yr
                            firstMonthFraction =
                               ((termEnd.Day - termStart.Day) + 1) / DateTime.DaysInMonth(termEnd.Year, termEnd.Month)
                            lastMonthFraction = 0
                        Else
                            ' Counting from the 15th means AddMonths never has to shorten the day
                            ' for a short month. Only months strictly between the start month and
                            ' the end month are counted as full.
                            Dim monthCursor As New Date(termStart.Year, termStart.Month, 15)
                            monthCursor = monthCursor.AddMonths(1)

                            Do Until monthCursor.Year = termEnd.Year And monthCursor.Month = termEnd.Month
                                fullMonths += 1
                                monthCursor = monthCursor.AddMonths(1)
                            Loop
                        End If
                        'months in term including partial first and last months
                        Dim totalMonths As Single = firstMonthFraction + fullMonths + lastMonthFraction
                        ' monthlyBase spreads the base rent total, and monthlyMax the scheduled
                        ' amounts, evenly over the fractional month count.
                        Dim monthlyBase As Decimal = Math.Round(baseRentTotal / CDec(totalMonths), 2)
                        Dim monthlyMax As Decimal = Math.Round(.TotalPayments / CDec(totalMonths), 2)
                        Dim maxAllocated As Decimal = 0
                        Dim amortizationTotal As Decimal = 0
                        Dim baseRemaining As Decimal = baseRentTotal
                        Dim maxRemaining As Decimal = .TotalPayments

                        Dim termEndMonth As New Date(.UsefulLifeEndDate.Year, .UsefulLifeEndDate.Month,
                                                     DateTime.DaysInMonth(.UsefulLifeEndDate.Year, .UsefulLifeEndDate.Month))

                        Dim accumulatedInterest As Decimal
                        For j = 0 To .Schedule.Count - 1
                            Dim entry As DailyEntry = .Schedule(j)
                            accumulatedInterest += entry.AccruedInterest
                            'just incs retro hist exp

                            If .IsSequenceBreak(j) = True Then
                                ' Straight-line amounts are assigned only at sequence breaks from
                                ' StartDate through the end of the termination month.
                                If entry.Date >= .StartDate AndAlso entry.Date <= termEndMonth Then
                                    'in termn
                                    If entry.Date.Month = termStart.Month And entry.Date.Year = termStart.Year Then
                                        'base month
                                        Dim monthShare As Decimal = Math.Round(monthlyMax * CDec(firstMonthFraction), 2)
                                        ' The start month gets only its fraction of the monthly
                                        ' share. Finance accounts take the amortisation straight from
                                        ' monthlyBase. Other accounts take the share less the
                                        ' debits accumulated since the previous break.
                                        maxAllocated = maxAllocated + monthShare
                                        maxRemaining = maxRemaining - monthShare
                                        If .LeaseType = AccountCategory.Finance Then
                                            entry.Amortization = Math.Round(monthlyBase * CDec(firstMonthFraction), 2)
                                            amortizationTotal += entry.Amortization
                                            baseRemaining -= entry.Amortization
                                        Else
                                            entry.Amortization = Math.Round(monthShare - accumulatedInterest, 2)
                                            amortizationTotal += entry.Amortization
                                            baseRemaining -= entry.Amortization
                                        End If
                                    Else
                                        ' The termination month takes whatever is left of
                                        ' TotalPayments and of the base total. Rounding left over from
                                        ' earlier months lands here, and the fees assigned in the
                                        ' term add up to baseRentTotal.
                                        If entry.Date.Month = termEnd.Month And entry.Date.Year = termEnd.Year Then
                                            'lease trmn month
                                            Dim monthShare As Decimal = Math.Round(maxRemaining, 2)
                                            maxAllocated = maxAllocated + monthShare
                                            maxRemaining = maxRemaining - monthShare
                                            entry.Amortization = baseRemaining
                                            amortizationTotal += entry.Amortization
                                            baseRemaining -= entry.Amortization
                                        Else
                                            'not base or trmn month
                                            Dim monthShare As Decimal = Math.Round(monthlyMax, 2)
                                            maxAllocated = maxAllocated + monthShare
                                            maxRemaining = maxRemaining - monthShare
                                            If .LeaseType = AccountCategory.Finance Then
                                                entry.Amortization = Math.Round(monthlyBase, 2)
                                                amortizationTotal += entry.Amortization
                                                baseRemaining -= entry.Amortization
                                            Else
                                                entry.Amortization = Math.Round(monthShare - accumulatedInterest, 2)
                                                amortizationTotal += entry.Amortization
                                                baseRemaining -= entry.Amortization
                                            End If
                                        End If
                                    End If
                                End If
                                ' accumulatedInterest restarts at every sequence break, whether or
                                ' not the break is inside the term.
                                accumulatedInterest = 0
                            End If
                            .Schedule(j) = entry
                        Next j

                        ' A terminated lease gets a marker entry at TerminationDate. It is placed before
                        ' the first entry dated after TerminationDate, or at the end if there is none,
                        ' and copies the balance of the entry before it.
                        If .IsTerminated = True Then 'is flagged at bstrmn
                            Dim insertAt As Integer = -1
                            For j = 0 To .Schedule.Count - 1
                                'find pmt after bstrmn
                                If .Schedule(j).Date > .TerminationDate Then
                                    insertAt = j
                                    Exit For
                                End If
                            Next j 'insert bstrmn in
                            If insertAt = -1 Then insertAt = .Schedule.Count
                            'following pmt was after
                            Dim terminationEntry As New DailyEntry
                            terminationEntry.Date = .TerminationDate
                            terminationEntry.IsTermination = True
                            ' At least one entry must come before the insertion point, because
                            ' index insertAt - 1 is read.
                            terminationEntry.UnpaidInterest = .Schedule(insertAt - 1).UnpaidInterest

                            .Schedule.Insert(insertAt, terminationEntry)
                            'add it before next pmt & copy balance going fwd
                        End If
                        Dim terminationReached As Boolean = False

                        Dim batchTotals As New PeriodTotals
                        For j = 0 To .Schedule.Count - 1
                            ' Totals are rebuilt from zero for each entry.
                            batchTotals.Reset()
                            Dim entry As DailyEntry = .Schedule(j)
                            If entry.Date < .StartDate Then
                                'pmt is before lease trmn
                                If entry.IsPayment = True Then
                                    If entry.Amount < 0 Then
                                        'credit
                                        batchTotals.AddBatch(Options.Credit, -entry.Amount, entry.Amount,
                                             0, 0, 0, 0, 0)
                                    Else
                                        'debit
                                        batchTotals.AddBatch(Options.Payment, -entry.Amount, entry.Amount,
                                             0, 0, 0, 0, 0)
                                    End If
                                End If
                            Else
                                If entry.Date = .StartDate Then
                                    If entry.Amount < 0 Then
                                        'credit
                                        batchTotals.AddBatch(Options.Credit, -entry.Amount, entry.Amount,
                                            0, 0, 0, 0, 0)
                                    ElseIf entry.Amount > 0 Then
                                        'debit
                                        batchTotals.AddBatch(Options.CommencementPayment, -entry.Amount, entry.Amount,
                                            0, 0, 0, 0, 0)
                                    End If
                                    ' When several entries share StartDate, only the last of them
                                    ' adds the base-period cash adjustment with DiscountedValue.
                                    If j <> .Schedule.Count - 1 Then
                                        Dim nextEntry As DailyEntry = .Schedule(j + 1)
                                        If nextEntry.Date = .StartDate Then
                                            'only add one base rent
                                        Else
                                            'add cash adjustment for base period
                                            batchTotals.AddBatch(Options.InitialRecognition, -entry.Amount,
                                                                 entry.Amount + .DiscountedValue, 0, -.DiscountedValue, 0, 0, 0)
                                        End If
                                    Else
                                        'add cash adjustment for base period
                                        batchTotals.AddBatch(Options.InitialRecognition, -entry.Amount, entry.Amount + .DiscountedValue,
                                                             0, -.DiscountedValue, 0, 0, 0)
                                    End If

                                Else
                                    ' At the termination marker, the next accrued interest and the next amortisation are
                                    ' prorated up to the marker, counting both end days. For a
                                    ' period starting 1 Mar, next accrued interest of 31.00 on 31 Mar and a
                                    ' marker on 10 Mar, that is 10 of 31 days, or 10.00.
                                    If .IsTerminated = True AndAlso entry.IsTermination = True Then 'IS LAST PER IN AN AMENDMENT AT STRT BSTRMN

                                        Dim nextInterest As Decimal = 0
                                        Dim proratedInterest As Decimal = 0
                                        Dim periodStart As Date
                                        ' The period starts at the nearest earlier entry that has
                                        ' accrued interest, or else at StartDate.
                                        For p = j - 1 To 0 Step -1
                                            'go back to the trmn before bstrmn
                                            If .Schedule(p).AccruedInterest <> 0 Or .Schedule(p).Date = .StartDate Then
                                                periodStart = .Schedule(p).Date
                                                Exit For
                                            End If
                                        Next p

                                        ' Nothing is prorated when that period would start on the
                                        ' marker date itself.
                                        If periodStart = entry.Date Then
                                            'do nothing
                                        Else
                                            Dim nextInterestDate As Date
                                            For k As Integer = j + 1 To .Schedule.Count - 1
                                                If .Schedule(k).AccruedInterest <> 0 Then
                                                    nextInterestDate = .Schedule(k).Date
                                                    nextInterest = .Schedule(k).AccruedInterest
                                                    Exit For
                                                End If
                                            Next k
                                            'days in period working back
                                            Dim periodDays As Integer = nextInterestDate.Subtract(periodStart).Days + 1
                                            Dim daysIn As Integer = entry.Date.Subtract(periodStart).Days + 1
                                            proratedInterest = Math.Round((nextInterest * daysIn) / periodDays, 2)
                                            entry.UnpaidInterest = entry.UnpaidInterest + proratedInterest
                                            entry.AccruedInterest = proratedInterest

                                            If proratedInterest <> 0 Then
                                                If .LeaseType = AccountCategory.Finance Then
                                                    batchTotals.AddBatch(Options.InterestAccrual, 0, 0, 0, -proratedInterest, 0,
                                                                         proratedInterest, 0)
                                                Else
                                                    batchTotals.AddBatch(Options.InterestAccrual, 0, 0, 0, -proratedInterest, 0,
                                                                         0, proratedInterest)
                                                End If
                                            End If
                                        End If

                                        Dim nextAmortization As Decimal = 0
                                        Dim proratedAmortization As Decimal = 0
                                        For p = j - 1 To 0 Step -1
                                            If .Schedule(p).Amortization <> 0 Or .Schedule(p).Date = .StartDate Then
                                                periodStart = .Schedule(p).Date
                                                'is that the pmt before
                                                Exit For
                                            End If
                                        Next p

                                        If periodStart = entry.Date Then
                                            'if this trmn is bstrmn then nothing to prorate
                                        Else
                                            Dim nextAmortizationDate As Date
                                            For k As Integer = j + 1 To .Schedule.Count - 1
                                                'next past pmt till now
                                                If .Schedule(k).Amortization <> 0 Then
                                                    nextAmortizationDate = .Schedule(k).Date
                                                    nextAmortization = .Schedule(k).Amortization
                                                    Exit For
                                                End If
                                            Next k
                                            Dim amortizationPeriodDays As Integer = nextAmortizationDate.Subtract(periodStart).Days + 1
                                            'days in period working back
                                            Dim amortizationDaysIn As Integer = entry.Date.Subtract(periodStart).Days + 1
                                            proratedAmortization = Math.Round((nextAmortization * amortizationDaysIn) / amortizationPeriodDays, 2)
                                        End If

                                        If proratedAmortization <> 0 Then
                                            'only add a tran line if unaccounted
                                            If .LeaseType = AccountCategory.Finance Then
                                                batchTotals.AddBatch(Options.Amortization, 0, 0, -proratedAmortization, 0,
                                                                     proratedAmortization, 0, 0)
                                            Else
                                                batchTotals.AddBatch(Options.Amortization, 0, 0, -proratedAmortization, 0,
                                                                     0, 0, proratedAmortization)
                                            End If
                                        End If

                                        batchTotals.Derecognize(-.Consideration)

                                        'drop the entries after this one
                                        For x = .Schedule.Count - 1 To j + 1 Step -1
                                            .Schedule.RemoveAt(j)
                                        Next x
                                        ' This flag ends the loop after the marker's totals are
                                        ' stored, and GainLoss takes their running total.
                                        terminationReached = True

                                    Else
                                        If entry.IsPayment = True Or entry.IsPeriodEnd = True Then
                                            If entry.IsPeriodEnd = True Then
                                                If .LeaseType = AccountCategory.Finance Then
                                                    batchTotals.AddBatch(Options.PeriodEndInterest, 0, 0, 0, -entry.AccruedInterest, 0,
                                                        entry.AccruedInterest, 0)
                                                Else
                                                    batchTotals.AddBatch(Options.PeriodEndInterest, 0, 0, 0, -entry.AccruedInterest,
                                                             0, 0, entry.AccruedInterest)
                                                End If
                                            Else
                                                Dim noteFlag As Integer = 0
                                                If entry.Amount < 0 Then
                                                    noteFlag = Options.Credit
                                                ElseIf entry.Amount > 0 Then
                                                    noteFlag = Options.Payment
                                                End If

                                                ' Nonzero accrued interest adds 16 to the credit or debit
                                                ' code, so both are recorded in one batch.
                                                If entry.AccruedInterest <> 0 Then noteFlag += Options.InterestAccrual

                                                ' Throughout this loop, Finance accounts put accrued interest
                                                ' in the sixth amount argument and amortisation in the
                                                ' fifth. Other accounts put both in the seventh.
                                                If .LeaseType = AccountCategory.Finance Then
                                                    batchTotals.AddBatch(noteFlag, -entry.Amount,
                                                        0, 0, entry.Amount - entry.AccruedInterest, 0, entry.AccruedInterest, 0)
                                                Else
                                                    batchTotals.AddBatch(noteFlag, -entry.Amount,
                                                        0, 0, entry.Amount - entry.AccruedInterest, 0, 0, entry.AccruedInterest)
                                                End If
                                            End If

                                            If .IsSequenceBreak(j) AndAlso entry.Amortization <> 0 Then
                                                If .LeaseType = AccountCategory.Finance Then
                                                    batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization,
                                                        0, entry.Amortization, 0, 0)
                                                Else
                                                    batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization, 0,
                                                        0, 0, entry.Amortization)
                                                End If
                                            End If

                                        Else
                                            If entry.IsAccrual = True Then
                                                If entry.AccruedInterest <> 0 Then
                                                    If .LeaseType = AccountCategory.Finance Then
                                                        batchTotals.AddBatch(Options.InterestAccrual, 0, 0, 0, -entry.AccruedInterest, 0,
                                                            entry.AccruedInterest, 0)
                                                    Else
                                                        batchTotals.AddBatch(Options.InterestAccrual, 0, 0, 0, -entry.AccruedInterest, 0,
                                                             0, entry.AccruedInterest)
                                                    End If
                                                End If

                                                If .IsSequenceBreak(j) AndAlso entry.Amortization <> 0 Then
                                                    If .LeaseType = AccountCategory.Finance Then
                                                        batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization,
                                                         0, entry.Amortization, 0, 0)
                                                    Else
                                                        batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization, 0,
                                                         0, 0, entry.Amortization)
                                                    End If
                                                End If
                                            ElseIf .IsSequenceBreak(j) AndAlso Not entry.Amortization = 0 Then
                                                If .LeaseType = AccountCategory.Finance Then
                                                    batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization, 0,
                                                     entry.Amortization, 0, 0)
                                                Else
                                                    batchTotals.AddBatch(Options.Amortization, 0, 0, -entry.Amortization,
                                                        0, 0, 0, entry.Amortization)
                                                End If
                                            End If
                                        End If

                                        If j = .Schedule.Count - 1 Then Call batchTotals.Derecognize(0)
                                    End If
                                End If
                            End If

                            entry.Totals = batchTotals
                            .Schedule(j) = entry
                            If terminationReached = True Then
                                .GainLoss = batchTotals.TerminationLossYearToDate
                                Exit For
                            End If

                            ' Year-to-date figures are cleared only after the totals are stored on the entry,
                            ' and only at a sequence break in the fiscal year-end month.
                            If .IsSequenceBreak(j) = True And entry.Date.Month = FiscalYearEndMonth Then
                                batchTotals.ClearYearToDate()
                            End If

                        Next j

                    End With

                    ' Stores the edited account back at index i.
                    Leases(i) = account
                Next i


            End Sub

        End Structure


    End Module
End Namespace
