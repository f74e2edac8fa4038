' Declares the ledger's supporting types and turns a ledger account's payment lines into a dated
' list of payment entries. ExpandSchedule reads each line's start date, amount, repeat count and
' frequency. It emits one entry per repeat and moves the date on, either by whole days or by
' repeated calls to AddMonthsClamped. The entries from all lines are then sorted together by date.
' The other structures and enums are plain data holders and option sets for the rest of the
' module.
Namespace Accounting
Partial Module ScheduleModule

    Partial Public Structure LedgerAccount
        ''' <summary>
        ''' Builds a new list on each call and only reads Payments, so an account with no payment
        ''' lines gives an empty list.
        ''' </summary>
        Friend Function ExpandSchedule() As List(Of DailyEntry)
            Dim result As New List(Of DailyEntry)
            For Each line In Me.Payments
                ' A zero-amount line yields no entries, whatever its repeat count.
                If line.Amount = 0 Then Continue For
                'The day of month for final output entry.
                Dim dayOfMonth As Integer = 0
                ' Example: a line dated 31 January matches that month's 31 days, so 0 is passed
                ' on, while one dated 15 January passes 15.
                If line.Date.Day = Date.DaysInMonth(line.Date.Year, line.Date.Month) Then
                    dayOfMonth = 0 'Is month-end date, keep generating month-end dates.
                Else
                    dayOfMonth = line.Date.Day 'Not month-end date, keep generating same day-of-month as source.
                End If
                Dim nextDate As Date = line.Date
                ' The first entry keeps the line's own date, and a Repeats of zero or less emits
                ' nothing for that line.
                For index As Integer = 1 To line.Repeats
                    Dim entry As New DailyEntry
                    entry.Date = nextDate
                    entry.Amount = line.Amount
                    entry.IsPayment = True
                    result.Add(entry)
                    Select Case line.Frequency
                        Case Frequency.Daily
                            nextDate = nextDate.AddDays(1)
                        Case Frequency.Weekly
                            nextDate = nextDate.AddDays(7)
                        Case Frequency.Fortnightly
                            nextDate = nextDate.AddDays(14)
                        Case Frequency.Monthly
                            nextDate = AddMonthsClamped(nextDate, dayOfMonth)
                        ' Quarterly and yearly steps make one month-step call per month, three or
                        ' twelve times, each with the same dayOfMonth.
                        Case Frequency.Quarterly
                            nextDate = AddMonthsClamped(nextDate, dayOfMonth)
                            nextDate = AddMonthsClamped(nextDate, dayOfMonth)
                            nextDate = AddMonthsClamped(nextDate, dayOfMonth)
                        Case Frequency.Yearly
                            For monthIndex As Integer = 1 To 12
                                nextDate = AddMonthsClamped(nextDate, dayOfMonth)
                            Next
                    End Select
                Next
            Next
            ' Sorting merges every line's entries into date order; List.Sort is not stable, so
            ' entries sharing a date can come out in any order.
            Dim sortComparison As Comparison(Of DailyEntry) = Function(first As DailyEntry, second As DailyEntry) first.Date.CompareTo(second.Date)
            result.Sort(sortComparison)
            Return result
        End Function
    End Structure

    Public Enum AccountCategory
        Operating
        Finance
    End Enum

    Friend Structure EntryLine
        Friend [Date] As Date
        Friend Amount As Decimal
        Friend Repeats As Integer
        Friend Frequency As Frequency
    End Structure

    Friend Structure LedgerLine
        Friend Description As String
        Friend FinanceAsset As Decimal
        Friend OperatingAsset As Decimal
        Friend FinanceAmortization As Decimal
        Friend OperatingAmortization As Decimal
    End Structure

    Friend Structure AmountTotals
        Friend Finance As Decimal
        Friend Operating As Decimal
    End Structure

    Friend Structure MonthlySummary
        Friend FinanceCurrent As Decimal
        Friend FinanceNonCurrent As Decimal
        Friend FinanceTotal As Decimal
        Friend OperatingCurrent As Decimal
        Friend OperatingNonCurrent As Decimal
        Friend OperatingTotal As Decimal
    End Structure

    Friend Structure PeriodTotals2
        Public FinanceAmortization As Decimal
        Public FinanceInterest As Decimal
        Public OperatingLeaseCost As Decimal
        Public TerminationLoss As Decimal
    End Structure

    Friend Structure FloatRectangle
        Friend FinanceRemainingTerm As Single
        Friend OperatingRemainingTerm As Single
        Friend FinanceDiscountRate As Single
        Friend OperatingDiscountRate As Single
    End Structure

    Friend Enum AccrualPeriod
        Monthly
        Yearly
    End Enum

    Friend Enum AdjustmentRule
        None = 0
        Monthly = 1
        Yearly = 2
    End Enum

    ''' <summary>
    ''' Unspecified is -1 and the rest count up from 0, so Monthly is 3 and Yearly is 5.
    ''' </summary>
    Friend Enum Frequency
        Unspecified = -1
        Daily = 0
        Weekly
        Fortnightly
        Monthly
        Quarterly
        Yearly
    End Enum

    Friend Enum Frequency2
        Off
        [On]
    End Enum

    ''' <summary>
    ''' Each value is a distinct bit, so options can be combined with Or and tested with And; 64 is
    ''' left unassigned.
    ''' </summary>
    Friend Enum Options
        CommencementPayment = 1
        Credit = 2
        InitialRecognition = 4
        Payment = 8
        InterestAccrual = 16
        PeriodEndInterest = 32
        Amortization = 128
        Derecognition = 256
    End Enum
End Module
End Namespace
