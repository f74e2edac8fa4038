Namespace Accounting
Partial Module ScheduleModule
    Friend Structure DailyEntry
        Friend IsPayment As Boolean
        Friend IsPeriodEnd As Boolean
        Friend IsAccrual As Boolean
        Friend IsTermination As Boolean
        Friend [Date] As Date
        Friend Amount As Decimal
        Friend PeriodInterest As Decimal
        Friend AccruedInterest As Decimal
        Friend UnpaidInterest As Decimal
        Friend Amortization As Decimal
        Friend DaysInPeriod As Integer
        Friend IsMonthlyPeriod As Boolean
        Friend IsAnnualPeriod As Boolean
        Friend Totals As PeriodTotals

        ''' <summary>
        ''' True only when Date equals midnight of the month's last day. A time-of-day part makes it
        ''' False.
        ''' </summary>
        Friend Function IsMonthEnd() As Boolean
            'last day of the month

            If [Date] = DateSerial([Date].Year,
                        [Date].Month, Date.DaysInMonth([Date].Year,
                        [Date].Month)) Then Return True

            Return False

        End Function

    End Structure

    Public Structure PeriodTotals
        Friend NoteFlags As Integer
        Friend Cash As Decimal
        Friend RightOfUseAsset As Decimal
        Friend AccumulatedAmortization As Decimal
        Friend LeaseLiability As Decimal
        Friend AmortizationExpense As Decimal
        Friend InterestExpense As Decimal
        Friend OperatingLeaseCost As Decimal
        Friend TerminationLoss As Decimal
        Friend RightOfUseAssetBalance As Decimal
        Friend AccumulatedAmortizationBalance As Decimal
        Friend LeaseLiabilityBalance As Decimal
        Friend AmortizationExpenseYearToDate As Decimal
        Friend InterestExpenseYearToDate As Decimal
        Friend OperatingLeaseCostYearToDate As Decimal
        Friend TerminationLossYearToDate As Decimal

        ''' <summary>
        ''' Derecognises the lease: nets out the right-of-use asset, accumulated amortisation and
        ''' lease liability balances that AddBatch built up. Those amounts drop by their balances,
        ''' and the balances return to zero.
        ''' </summary>
        Friend Sub Derecognize(ByVal amount As Decimal)

            NoteFlags += Options.Derecognition

            Cash += amount

            RightOfUseAsset += -RightOfUseAssetBalance
            AccumulatedAmortization += -AccumulatedAmortizationBalance
            LeaseLiability += -LeaseLiabilityBalance
            AmortizationExpense += 0
            InterestExpense += 0
            OperatingLeaseCost += 0

            ' This must run before the balances are zeroed below. Example: amount 100 with asset,
            ' amortisation and liability balances of 60, 10 and 5 gives a change of -25.
            Dim lossChange As Decimal = -(amount - RightOfUseAssetBalance -
                                                 AccumulatedAmortizationBalance - LeaseLiabilityBalance)
            TerminationLoss += lossChange


            RightOfUseAssetBalance += -RightOfUseAssetBalance
            AccumulatedAmortizationBalance += -AccumulatedAmortizationBalance
            LeaseLiabilityBalance += -LeaseLiabilityBalance
            ' The amortisation, interest and lease cost year-to-date figures survive this call. Only
            ' ClearYearToDate zeroes them.
            AmortizationExpenseYearToDate += 0
            InterestExpenseYearToDate += 0
            OperatingLeaseCostYearToDate += 0

            TerminationLossYearToDate += lossChange
        End Sub


        Friend Sub AddBatch(ByVal noteFlag As Integer,
                                  ByVal cashAmount As Decimal,
                                 ByVal assetAmount As Decimal,
                                 ByVal amortizationAmount As Decimal,
                                 ByVal liabilityAmount As Decimal,
                                 ByVal amortizationExpenseAmount As Decimal,
                                 ByVal interestExpenseAmount As Decimal,
                                 ByVal leaseCostAmount As Decimal)


            ' Each amount goes into both its total and its balance or year-to-date figure, so the
            ' next Derecognize can subtract it back out of RightOfUseAsset, AccumulatedAmortization
            ' and LeaseLiability.
            NoteFlags += noteFlag
            Cash += cashAmount
            RightOfUseAsset += assetAmount
            AccumulatedAmortization += amortizationAmount
            LeaseLiability += liabilityAmount
            AmortizationExpense += amortizationExpenseAmount
            InterestExpense += interestExpenseAmount
            OperatingLeaseCost += leaseCostAmount

            RightOfUseAssetBalance += assetAmount
            AccumulatedAmortizationBalance += amortizationAmount
            LeaseLiabilityBalance += liabilityAmount
            AmortizationExpenseYearToDate += amortizationExpenseAmount
            InterestExpenseYearToDate += interestExpenseAmount
            OperatingLeaseCostYearToDate += leaseCostAmount

        End Sub

        ''' <summary>
        ''' The asset, amortisation and liability balances are left alone here. Derecognize is what
        ''' zeroes those.
        ''' </summary>
        Friend Sub ClearYearToDate()
            AmortizationExpenseYearToDate = 0
            InterestExpenseYearToDate = 0
            OperatingLeaseCostYearToDate = 0
            TerminationLossYearToDate = 0

        End Sub

        ''' <summary>
        ''' Balances and year-to-date figures are kept, so a Derecognize after Reset still subtracts
        ''' the balances.
        ''' </summary>
        Friend Sub Reset()

            NoteFlags = 0
            Cash = 0
            RightOfUseAsset = 0
            AccumulatedAmortization = 0
            LeaseLiability = 0
            AmortizationExpense = 0
            InterestExpense = 0
            OperatingLeaseCost = 0
            TerminationLoss = 0

        End Sub


    End Structure

End Module
End Namespace
