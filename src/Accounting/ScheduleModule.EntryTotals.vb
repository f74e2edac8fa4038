Namespace Accounting
Partial Module ScheduleModule
    Friend Structure DailyEntry
        Friend IsValid As Boolean
        Friend IsClosed As Boolean
        Friend IsHoliday As Boolean
        Friend IsWeekend As Boolean
        Friend [Date] As Date
        Friend Amount As Decimal
        Friend Credit As Decimal
        Friend Debit As Decimal
        Friend Balance As Decimal
        Friend Fee As Decimal
        Friend Sequence As Integer
        Friend IsPosted As Boolean
        Friend IsReversed As Boolean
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
        Friend Count As Integer
        Friend Gross As Decimal
        Friend Net As Decimal
        Friend Tax As Decimal
        Friend Discount As Decimal
        Friend Interest As Decimal
        Friend Penalty As Decimal
        Friend Refund As Decimal
        Friend Outstanding As Decimal
        Friend NetReserve As Decimal
        Friend TaxReserve As Decimal
        Friend DiscountReserve As Decimal
        Friend InterestReserve As Decimal
        Friend PenaltyReserve As Decimal
        Friend RefundReserve As Decimal
        Friend OutstandingReserve As Decimal

        ''' <summary>
        ''' Nets out what AddBatch put into the net, tax and discount reserves since the previous
        ''' call. Those totals drop by their reserves, and the reserves return to zero.
        ''' </summary>
        Friend Sub AddAmount(ByVal amount As Decimal)

            Count += 256

            Gross += amount

            Net += -NetReserve
            Tax += -TaxReserve
            Discount += -DiscountReserve
            Interest += 0
            Penalty += 0
            Refund += 0

            ' This must run before the reserves are zeroed below. Example: amount 100 with net,
            ' tax and discount reserves of 60, 10 and 5 gives a change of -25.
            Dim outstandingChange As Decimal = -(amount - NetReserve -
                                                 TaxReserve - DiscountReserve)
            Outstanding += outstandingChange


            NetReserve += -NetReserve
            TaxReserve += -TaxReserve
            DiscountReserve += -DiscountReserve
            ' Interest, penalty and refund reserves survive this call. Only ClearReserves zeroes
            ' them.
            InterestReserve += 0
            PenaltyReserve += 0
            RefundReserve += 0

            OutstandingReserve += outstandingChange
        End Sub


        Friend Sub AddBatch(ByVal batchCount As Integer,
                                  ByVal grossAmount As Decimal,
                                 ByVal netAmount As Decimal,
                                 ByVal taxAmount As Decimal,
                                 ByVal discountAmount As Decimal,
                                 ByVal interestAmount As Decimal,
                                 ByVal penaltyAmount As Decimal,
                                 ByVal refundAmount As Decimal)


            ' Each amount goes into both its total and its reserve, so the next AddAmount can
            ' subtract it back out of Net, Tax and Discount.
            Count += batchCount
            Gross += grossAmount
            Net += netAmount
            Tax += taxAmount
            Discount += discountAmount
            Interest += interestAmount
            Penalty += penaltyAmount
            Refund += refundAmount

            NetReserve += netAmount
            TaxReserve += taxAmount
            DiscountReserve += discountAmount
            InterestReserve += interestAmount
            PenaltyReserve += penaltyAmount
            RefundReserve += refundAmount

        End Sub

        ''' <summary>
        ''' Net, tax and discount reserves are left alone here. AddAmount is what zeroes those.
        ''' </summary>
        Friend Sub ClearReserves()
            InterestReserve = 0
            PenaltyReserve = 0
            RefundReserve = 0
            OutstandingReserve = 0

        End Sub

        ''' <summary>
        ''' Reserves are kept, so an AddAmount after Reset still subtracts them.
        ''' </summary>
        Friend Sub Reset()

            Count = 0
            Gross = 0
            Net = 0
            Tax = 0
            Discount = 0
            Interest = 0
            Penalty = 0
            Refund = 0
            Outstanding = 0

        End Sub


    End Structure

End Module
End Namespace
