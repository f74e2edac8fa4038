' Keeps the list of lease portfolios and the index of the current one, with helpers that add
' portfolios and lease accounts under unique default names, track the selected account and the
' modified flag, and compare and copy accounts. ExportBatch is a value type, so every helper that
' changes a portfolio reads Portfolios(CurrentPortfolioIndex), edits that copy and stores it back.
' AddPortfolio makes the new portfolio current, and the lease helpers then act on that portfolio.
' The remaining functions step a date forward by one month or one year, either keeping its day or
' sticking to the month's end, and map a date to its fiscal year.
#Region "Imports statements"

Imports System.IO
Imports Microsoft.VisualBasic

#End Region

Namespace Accounting
Partial Module ScheduleModule

#Region "Objects to save"

    ''' <summary>
    ''' Index into Portfolios of the portfolio that the Friend helpers below read and write. It must point at
    ''' an existing portfolio before any of them runs.
    ''' </summary>
    Friend CurrentPortfolioIndex As Int32

    ''' <summary>
    ''' ExportBatch is a structure, so Portfolios(i) hands back a copy. A change to a portfolio sticks only
    ''' once that copy is stored back into Portfolios, as MarkCurrentModified and SetCurrentLeaseIndex
    ''' do.
    ''' </summary>
    Friend Portfolios As New List(Of ExportBatch)
    Friend PendingPortfolios As New List(Of ExportBatch)

    Partial Friend Structure ExportBatch
        Friend FileVersion As Single
        Friend Name As String
        ''' <summary>
        ''' List(Of T) is a reference type, so every copy of the structure taken from Portfolios
        ''' shares this same list unless the field is given a new list. Adding or removing through a
        ''' copy is therefore seen through Portfolios.
        ''' </summary>
        Friend Leases As List(Of LedgerAccount)
        Friend DisclosureYear As Int32
        Friend FiscalYearEndMonth As Int32
        Friend ConsolidatedLevel As AdjustmentRule
        Friend LeaseLevel As AdjustmentRule
        Friend AccountingStandard As Frequency2
        ''' <summary>
        ''' Zero-based position in Leases of the selected account. It keeps its old value after the
        ''' last account is removed.
        ''' </summary>
        Friend SelectedLeaseIndex As Int32
        Friend Consolidated As LedgerAccount
        Friend IsFileOpen As Boolean
        Friend BaseName As String
        Friend FolderPath As String
        Friend FilePath As String
        Friend FileHandle As FileStream
        Friend IsModified As Boolean

        ''' <summary>
        ''' The selection is moved to the last account only when it now points past the end. When
        ''' the list becomes empty, SelectedLeaseIndex is left as it was.
        ''' </summary>
        Friend Sub RemoveLeaseAt(ByVal index As Int32)
            ' List.RemoveAt throws ArgumentOutOfRangeException when index is outside the list, and
            ' then the selection is not touched. Example: with three accounts, selection 2,
            ' removing index 0 leaves two, so the selection moves to 1.
            Leases.RemoveAt(index)
            If Leases.Count > 0 Then
                If SelectedLeaseIndex <= Leases.Count - 1 Then
                Else
                    SetCurrentLeaseIndex(
                        Leases.Count - 1 _
                        )
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds a finance lease with a 5% rate, monthly compounding and a three-year term
        ''' starting on 1 January of the current year. It gets a unique name, is appended to Leases
        ''' and is then selected in the current portfolio.
        ''' </summary>
        Friend Sub AddLease()
            Dim account As LedgerAccount

            account = New LedgerAccount

            account.AssetClass = StringTable.ReadString(16118)
            account.DiscountRate = 0.05D
            account.LeaseType = AccountCategory.Finance
            account.StartDate = New Date(Now.Year, 1, 1)
            ' Stepping back one day and then forward three years ends the term the day before the
            ' third anniversary: 1 January of year Y gives 31 December of Y+2.
            account.EndDate = account.StartDate.AddDays(-1).AddYears(3)
            account.UsefulLifeIsLeaseTerm = True
            account.UsefulLifeEndDate = account.EndDate
            account.IsTerminated = False
            account.TerminationDate = Date.Today
            account.Schedule = New List(Of DailyEntry)
            account.Payments = New List(Of EntryLine)
            account.CompoundingPeriod = AccrualPeriod.Monthly
            Dim line As EntryLine
            line = New EntryLine
            ' One payment line of 36 monthly payments of 1000 from the start date covers the 36
            ' months of the default term.
            line.Repeats = 36
            line.Frequency = ScheduleModule.Frequency.Monthly
            line.Amount = 1000D
            line.Date = account.StartDate
            account.Payments.Add(line)

            Dim codePrefix As String
            codePrefix = StringTable.ReadString(16143)
            Dim number As Integer = 1
            ' The first candidate uses the number 1. The number is placed between the two
            ' StringTable pieces after the prefix.
            Dim code As String = codePrefix + StringTable.ReadString(16164) +
                                 Convert.ToString(
                                     number) + StringTable.ReadString(8101)

            Dim found As Boolean

            ' A full pass over Leases is repeated until it finds no match. A code raised partway
            ' through a pass may equal one already passed, so one pass is not enough.
            Do
                found = False

                For Each existing As LedgerAccount In Leases
                    If (existing.LeaseName = code) Then
                        found = True
                        ' Each collision raises the number by one and rebuilds the code, so the
                        ' first free number from 1 upward is used.
                        number += 1
                        code = codePrefix +
                               StringTable.ReadString(
                                   16164) +
                               Convert.ToString(
                                   number) +
                               StringTable.ReadString(
                                   8101)
                    End If
                Next

            Loop Until found = False

            account.LeaseName = code
            Leases.Add(account)

            ' SetCurrentLeaseIndex writes to Portfolios(CurrentPortfolioIndex), so the selection lands on the
            ' current portfolio.
            SetCurrentLeaseIndex(
                Leases.Count - 1)
        End Sub
    End Structure

    ''' <summary>
    ''' IsModified is the only field this changes.
    ''' </summary>
    Friend Sub MarkCurrentModified()
        Dim portfolio As ExportBatch

        ' Read, change, write back. Setting the field on Portfolios(CurrentPortfolioIndex) directly would only
        ' change a temporary copy.
        portfolio = Portfolios(CurrentPortfolioIndex)
        portfolio.IsModified = True
        Portfolios(CurrentPortfolioIndex) = portfolio
    End Sub

    Friend Sub AddPortfolio()
        ' The counter is raised before its first use, so the first renamed candidate carries the
        ' number 2, the next 3, and so on.
        Dim counter As Integer = 1
        Dim portfolioName As String
        portfolioName = StringTable.ReadString(15862)
        ' With no portfolios the base name is used as is. Otherwise the scan restarts after each
        ' collision until no portfolio has the candidate name.
        If (Portfolios.Count > 0) Then
            Dim unique As Boolean

            Do
                unique = True

                ' Exit For after a collision restarts the scan from the first portfolio with the
                ' new candidate. The loop ends only after a full pass finds no match.
                For i As Int32 = 0 To Portfolios.Count - 1
                    Dim existing As ExportBatch =
                            Portfolios(i)
                    If existing.Name = portfolioName Then
                        counter += 1
                        ' Renamed candidates are built from a different StringTable entry than the
                        ' first name, with the counter and a closing piece added.
                        portfolioName =
                            StringTable.ReadString(15897) + Convert.ToString(counter) +
                            StringTable.ReadString(8101)
                        unique = False
                        Exit For
                    End If
                Next

            Loop Until unique = True
        End If

        Dim newPortfolio As New ExportBatch
        ' Fields not set here keep their defaults. SelectedLeaseIndex is 0, IsFileOpen is False
        ' and FileHandle is Nothing.
        newPortfolio.FileVersion = DateRangeHelper.CurrentFileVersion
        newPortfolio.DisclosureYear = Today.Year
        newPortfolio.FiscalYearEndMonth = 12
        newPortfolio.AccountingStandard = Frequency2.Off
        newPortfolio.Leases = New List(Of LedgerAccount)
        newPortfolio.Consolidated = New LedgerAccount
        newPortfolio.Consolidated.Schedule = New List(Of DailyEntry)
        newPortfolio.Name = portfolioName
        newPortfolio.BaseName = portfolioName
        ' The file path is the last folder in settings joined with the portfolio name plus a
        ' suffix string. No file is created here.
        newPortfolio.FilePath =
            My.Computer.FileSystem.CombinePath(My.Settings.LastFileOpenFolder,
                                   portfolioName + StringTable.ReadString(15928))
        newPortfolio.FolderPath = My.Settings.LastFileOpenFolder
        newPortfolio.IsModified = False

        Portfolios.Add(newPortfolio)
        ' The new portfolio becomes the current portfolio.
        CurrentPortfolioIndex = Portfolios.Count - 1
    End Sub

    ''' <summary>
    ''' The check reads the current portfolio's Leases. Because that list is shared with structure
    ''' copies, an account added through a copy is counted. Example: with four accounts, indexes 0
    ''' to 3 are stored and 4 or -1 is dropped.
    ''' </summary>
    Friend Sub SetCurrentLeaseIndex(ByVal index As Int32)
        ' An index outside the current portfolio's accounts is ignored without an error. With no
        ' accounts, nothing changes.
        If (index >= 0 And
            index <=
            Portfolios(CurrentPortfolioIndex).Leases.Count - 1) Then
            Dim portfolio As ExportBatch

            portfolio = Portfolios(CurrentPortfolioIndex)
            portfolio.SelectedLeaseIndex = index
            Portfolios(CurrentPortfolioIndex) = portfolio
        End If
    End Sub

    Friend Function GetCurrentLeaseIndex() As Int32
        ' The value is returned as stored. It is not checked against the current count of
        ' accounts.
        Return Portfolios(CurrentPortfolioIndex).SelectedLeaseIndex
    End Function

    ''' <summary>
    ''' True only when every listed field matches and Payments match line by line in the same order.
    ''' Schedule takes no part in the comparison.
    ''' </summary>
    Public Function AreLeasesEqual(ByVal first As LedgerAccount,
                                    ByVal second As LedgerAccount) As Boolean
        Dim result As Boolean

        result = False

        ' The checks are nested, so the first field that differs leaves result False and skips
        ' every later comparison.
        If (first.AssetClass = second.AssetClass) Then
            If (first.CompoundingPeriod = second.CompoundingPeriod) Then
                If (first.DiscountedValue = second.DiscountedValue) Then
                    If (first.DiscountRate = second.DiscountRate) Then
                        If (first.GainLoss = second.GainLoss) Then
                            If _
                                first.StartDate =
                                second.StartDate Then
                                If _
                                    first.EndDate =
                                    second.EndDate Then
                                    If (first.LeaseName = second.LeaseName) Then
                                        If (first.IsTerminated =
                                           second.IsTerminated) Then
                                            If _
                                                first.Consideration =
                                                second.Consideration Then
                                                If first.TerminationDate =
                                                   second.TerminationDate Then
                                                    If first.LeaseType _
                                                        = second.LeaseType Then
                                                        If first.UsefulLifeEndDate =
                                                           second.UsefulLifeEndDate Then
                                                            If (first.UsefulLifeIsLeaseTerm =
                                                               second.UsefulLifeIsLeaseTerm) Then
                                                                ' Payments lists of different lengths are never
                                                                ' equal. Two empty lists pass, since the loop below
                                                                ' then does not run and allEqual stays True.
                                                                If _
                                                                    first.Payments.Count =
                                                                    second.Payments.Count Then
                                                                    Dim allEqual As Boolean
                                                                    allEqual = True

                                                                    For i As Int32 =
                                                                        0 To _
                                                                        first.Payments.Count -
                                                                        1
                                                                        ' Each payment line is compared at the same index on
                                                                        ' Date, Amount, Repeats and Frequency. The first
                                                                        ' mismatch stops the loop.
                                                                        If (first.Payments(i).Date =
                                                                           second.Payments(i).Date) Then
                                                                            If _
                                                                                first.Payments(i).Amount =
                                                                                second.Payments(i).Amount Then
                                                                                If first.Payments(i).Repeats =
                                                                                   second.Payments(i).Repeats Then
                                                                                    If first.Payments(i).Frequency <>
                                                                                       second.Payments(i).Frequency Then
                                                                                        allEqual = False
                                                                                        Exit For
                                                                                    End If
                                                                                Else
                                                                                    allEqual = False
                                                                                    Exit For
                                                                                End If
                                                                            Else
                                                                                allEqual = False
                                                                                Exit For
                                                                            End If
                                                                        Else
                                                                            allEqual = False
                                                                            Exit For
                                                                        End If
                                                                    Next

                                                                    If allEqual = True Then
                                                                        result = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' dayOfMonth -1 means follow startDate, 0 means the last day of the next month, and any
    ''' positive value means that day clamped to the next month's length. A negative value other
    ''' than -1 reaches New Date with a day below 1, which throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function AddMonthsClamped(ByVal startDate As Date,
                                     ByVal dayOfMonth As Int32) As Date
        Dim result As Date
        Dim day As Int32
        Dim month As Int32
        Dim year As Int32

        day = startDate.Day
        month = startDate.Month
        year = startDate.Year

        ' A start on the last day of its month switches to month-end mode. Any other start keeps
        ' its own day. Example: 31 January gives the end of February, while 30 January asks for
        ' day 30, which is then clamped.
        If dayOfMonth = -1 Then
            If startDate.Day =
               Date.DaysInMonth(startDate.Year, startDate.Month) Then
                dayOfMonth = 0
            Else
                dayOfMonth = startDate.Day
            End If
        End If

        If dayOfMonth = 0 Then
            month += 1
            ' December rolls over to January of the next year. Example: 15 December of Y with -1
            ' gives 15 January of Y+1.
            If month = 13 Then
                month = 1
                year += 1
            End If
            day = Date.DaysInMonth(year, month)

        Else
            month += 1
            If month = 13 Then
                month = 1
                year += 1
            End If

            day = dayOfMonth

            ' Example: asking for day 31 from 10 January gives 28 February, or 29 in a leap year.
            ' From 10 April it gives 31 May.
            If day > Date.DaysInMonth(year, month) Then
                day = Date.DaysInMonth(year, month)
            End If
        End If

        result = New Date(year, month, day)

        Return result
    End Function

    ''' <summary>
    ''' Uses the same dayOfMonth rules as AddMonthsClamped, but keeps the month and adds one year.
    ''' </summary>
    Public Function AddYearsClamped(ByVal startDate As Date,
                                    ByVal dayOfMonth As Int32) As Date
        Dim result As Date
        Dim day As Int32
        Dim month As Int32
        Dim year As Int32

        day = startDate.Day
        month = startDate.Month
        year = startDate.Year

        If dayOfMonth = -1 Then
            If startDate.Day =
               Date.DaysInMonth(startDate.Year, startDate.Month) Then
                ' Only February changes length from year to year, so month-end mode matters only
                ' there. 28 February of a common year, being the last day, gives 29 February when
                ' the next year is a leap year.
                dayOfMonth = 0
            Else
                dayOfMonth = startDate.Day
            End If
        End If

        If dayOfMonth = 0 Then
            year += 1
            day = Date.DaysInMonth(year, month)

        Else
            year += 1
            day = dayOfMonth

            ' Example: 29 February of a leap year is its month's last day and so goes through
            ' month-end mode. 28 February of a leap year is not the last day, so it asks for day
            ' 28 and gives 28 February of the next year.
            If day > Date.DaysInMonth(year, month) Then
                day = Date.DaysInMonth(year, month)
            End If
        End If

        result = New Date(year, month, day)

        Return result
    End Function

    ''' <summary>
    ''' Months after fiscalYearEndMonth belong to the next fiscal year. With 6, a July date in
    ''' year Y gives Y+1 and a June date gives Y.
    ''' </summary>
    Friend Function GetFiscalYear(ByVal value As Date,
                                  ByVal fiscalYearEndMonth As Int32) As Int32
        ' With 12, every date maps to its own calendar year.
        If value.Month <= fiscalYearEndMonth Then
            Return value.Year
        Else
            Return value.Year + 1
        End If
    End Function

    ''' <summary>
    ''' Payments and Schedule on the returned value are replaced with new List instances filled from
    ''' source.
    ''' </summary>
    Friend Function CloneLease(ByVal source As LedgerAccount) As LedgerAccount
        ' The returned value starts from source. Only the two lists are then replaced.
        Dim clone As LedgerAccount = source

        With clone
            .Payments = New List(Of EntryLine)
            ' The new lists hold source's items in the same order. AddRange throws
            ' ArgumentNullException if either source list is Nothing.
            .Payments.AddRange(source.Payments)

            .Schedule = New List(Of DailyEntry)
            .Schedule.AddRange(source.Schedule)
        End With

        Return clone
    End Function

#End Region

End Module
End Namespace
