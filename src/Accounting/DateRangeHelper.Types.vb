' Breaks the span between two dates into years, months and leftover days, and builds a readable
' text for it from StringTable pieces. DescribePeriod steps month by month through
' ScheduleModule.AddMonthsClamped, then joins the counts with separators and returns them in a
' PeriodResult. The module also declares the structures and enums that carry export settings, cell
' formatting choices and sample statistics.
Imports SpreadsheetLight

Namespace Accounting
Partial Module DateRangeHelper

    Function DescribePeriod(ByVal startDate As Date, ByVal endDate As Date) As PeriodResult
        Dim result As PeriodResult
        Dim days As Integer
        Dim months As Integer = 0
        Dim years As Integer = 0
        ' Zero when the start falls on the last day of its month, otherwise the start's day
        ' number; it is passed to AddMonthsClamped on every step.
        Dim anchorDay As Integer
        If startDate.Day = DateTime.DaysInMonth(startDate.Year, startDate.Month) Then
            anchorDay = 0
        Else
            anchorDay = startDate.Day
        End If
        ' Each pass counts one whole month while the day before the next step is still on or
        ' before endDate. startDate itself moves forward, so the leftover days are counted from
        ' the last step reached.
        Do Until ScheduleModule.AddMonthsClamped(startDate, anchorDay).AddDays(-1) > endDate
            months += 1
            ' Twelve months roll over into one year, which keeps Months between 0 and 11.
            If months = 12 Then
                years += 1
                months = 0
            End If
            startDate = ScheduleModule.AddMonthsClamped(startDate, anchorDay)
        Loop
        ' The count is inclusive of both ends: a final start of Mar 15 and an end of Mar 20 give 5
        ' + 1 = 6 days.
        days = endDate.Subtract(startDate).Days + 1

        ' A zero count leaves its part empty, a count of one uses a single StringTable text, and
        ' larger counts put the number before another text.
        Dim yearsText As String = ""
        If years = 1 Then
            yearsText = StringTable.ReadString(9089)
        ElseIf years > 1 Then
            yearsText = CStr(years) & StringTable.ReadString(9102)
        End If

        Dim monthsText As String = ""
        If months = 1 Then
            monthsText = StringTable.ReadString(9115)
        ElseIf months > 1 Then
            monthsText = CStr(months) & StringTable.ReadString(9130)
        End If

        Dim daysText As String = ""
        If days = 1 Then
            daysText = StringTable.ReadString(9145)
        ElseIf days > 1 Then
            daysText = CStr(days) & StringTable.ReadString(9156)
        End If

        Dim description As String = yearsText & StringTable.ReadString(9167) & monthsText & StringTable.ReadString(9167) & daysText
        ' Trimming commas and spaces at both ends removes separators left beside an empty years or
        ' days part.
        description = description.TrimStart(New Char() {","c, " "c})
        description = description.TrimEnd(New Char() {","c, " "c})
        description = description.Replace(StringTable.ReadString(9172), StringTable.ReadString(9167))

        result.Description = description
        result.Years = years
        result.Months = months
        result.Days = days
        Return result
    End Function

    Function GetEndOfMonth(ByVal dateTime As Date) As Date
        ' Gives midnight on the last day of the same month, so any time part of the input is
        ' dropped.
        Return New Date(dateTime.Year, dateTime.Month, Date.DaysInMonth(dateTime.Year, dateTime.Month))
    End Function

    Friend Structure ExportContext
        Public Mode As OutputMode
        Public Canvas As Graphics
        Public Workbook As SLDocument
    End Structure

    Enum CellAlignment
        None = 0
        Center = 1
        Right = 2
        CenterAcross = 3
    End Enum

    Enum CellDataType
        Text = 0
        [Date] = 1
        Scheduled = 2
        Paused = 3
        Rate = 4
        Amount = 5
        Failed = 6
    End Enum

    Enum CellBorder
        Normal = 11
        Large = 14
    End Enum

    ''' <summary>
    ''' Years, Months and Days are the counts from DescribePeriod, with Days counted inclusively.
    ''' </summary>
    Friend Structure PeriodResult
        Friend Description As String
        Friend Years As Integer
        Friend Months As Integer
        Friend Days As Integer
    End Structure

    Friend Structure SampleStatistics
        Friend FinancePayments As List(Of Decimal)
        Friend OperatingPayments As List(Of Decimal)
        Friend FinanceInterest As Decimal
        Friend OperatingInterest As Decimal
        Friend Minimum As Decimal
        Friend Maximum As Decimal
        Friend Variance As Decimal
        Friend FinancePrincipalByYear As List(Of Decimal)
        Friend FinanceInterestByYear As List(Of Decimal)
        Friend OperatingPrincipalByYear As List(Of Decimal)
        Friend OperatingInterestByYear As List(Of Decimal)
        Friend UnpaidInterest As Decimal
        Friend Range As Decimal
        Friend LastFiscalYear As Integer
    End Structure

    Enum CellFill
        Off = 0
        [On] = 1
        Header = 2
    End Enum

    Enum OutputMode
        Screen = 0
        Spreadsheet = 1
    End Enum

    Enum Choice
        Plain = 0
        Shaded = 1
    End Enum

End Module
End Namespace
