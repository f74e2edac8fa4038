' Lays out one ledger account's schedule as a grid of rows and columns, either painted onto the
' Options.Canvas graphics surface or written as spreadsheet cells while a progress bar advances.
' ExportSchedule first picks a reporting rule and a top block, then walks Schedule once, adding
' each entry into period, year and grand-total figures and emitting detail, monthly, year and
' total rows through DrawCellText and UnderlineRange. The row counter cRow, and the cFirstRow and
' cYearStartRow markers copied from it, decide where every row goes and which rows the spreadsheet
' formulas cover, so any change in how far cRow advances moves those ranges too. The column header
' is written after the data, and on screen the host picture box is then resized to the final row
' count. It relies on shared state: Options, BaseFont and HoverRowTop are read, CellSize is set in
' Screen mode, and the current portfolio and several forms are reached through globals.
Namespace Accounting
Partial Module DateRangeHelper

    ''' <summary>
    ''' Writes one account's schedule, either drawn on Options.Canvas (Screen) or as spreadsheet
    ''' cells with a progress bar (Spreadsheet). Rows are written top to bottom. Columns: 1 is the date
    ''' or label, 2 to 9 the eight amounts, 10 to 16 the seven balances, 17 to 20 the notes.
    ''' </summary>
    Friend Sub ExportSchedule(ByRef clAccount As ScheduleModule.LedgerAccount)
        ' Assigned in each of the four branches below before it is read. The loop compares it with
        ' None, Monthly and Yearly, and any rule other than None or Monthly writes no per-entry
        ' rows at all, only year rows and the total row.
        Dim reportingLevel As ScheduleModule.AdjustmentRule
        ' Decides two things later on: which account block goes at the top of the spreadsheet, and
        ' on screen which form's picture box the canvas is translated against and resized to fit
        ' at the end.
        Dim cIsConsolidated As Boolean = False
        ' Accounts whose code equals the 7341 string take the consolidated level and the combined report
        ' view. All other accounts take the lease level and the lease view.
        If clAccount.LeaseName = StringTable.ReadString(7341) Then
            cIsConsolidated = True

            ' In spreadsheet mode the rule comes from the settings dialog, so that dialog must
            ' hold the rule before export. Otherwise the rule comes from the current portfolio.
            ' ScheduleModule.CurrentPortfolioIndex must point at a valid portfolio in every mode, since the loop
            ' reads the fiscal year-end month from it.
            If Options.Mode = DateRangeHelper.OutputMode.Spreadsheet Then
                reportingLevel = My.Forms.frmExportToExcel._selectedConsolidatedLevel
            Else
                Dim clPage = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                ' On screen the rule follows whichever portfolio CurrentPortfolioIndex names at
                ' the moment of the call, so the same account can render with a different rule
                ' after that index changes.
                reportingLevel = clPage.ConsolidatedLevel
            End If
        Else
            If Options.Mode = DateRangeHelper.OutputMode.Spreadsheet Then
                reportingLevel = My.Forms.frmExportToExcel._selectedLeaseLevel
            Else
                Dim clPage = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                ' Same lookup as the consolidated branch, but reading the portfolio's LeaseLevel
                ' instead of its ConsolidatedLevel.
                reportingLevel = clPage.LeaseLevel
            End If
        End If

        ' Three tiers of running figures. Period figures are cleared after each monthly row, Year
        ' figures after each literal year row, and Total figures never. The first eight of each
        ' tier add every entry's amounts. The balance and year-to-date values are overwritten, so a
        ' summary row shows the latest entry's figures rather than an addition.
        Dim cPeriodCash, cPeriodRightOfUseAsset, cPeriodAccumulatedAmortization, cPeriodLeaseLiability, cPeriodAmortizationExpense, cPeriodInterestExpense, cPeriodOperatingLeaseCost, cPeriodTerminationLoss As Decimal
        ' The seven balance and year-to-date figures of the Period tier feed columns 10 to 16 of a
        ' monthly row, in the same order as the entry Totals fields they copy.
        Dim cPeriodRightOfUseAssetBalance, cPeriodAccumulatedAmortizationBalance, cPeriodLeaseLiabilityBalance, cPeriodAmortizationExpenseYearToDate, cPeriodInterestExpenseYearToDate, cPeriodOperatingLeaseCostYearToDate, cPeriodTerminationLossYearToDate As Decimal
        ' The Year tier feeds the literal year rows. After such a row only its eight additive
        ' figures are set back to zero. Its seven balance figures are simply overwritten by the
        ' next entry.
        Dim cYearCash, cYearRightOfUseAsset, cYearAccumulatedAmortization, cYearLeaseLiability, cYearAmortizationExpense, cYearInterestExpense, cYearOperatingLeaseCost, cYearTerminationLoss As Decimal
        Dim cYearRightOfUseAssetBalance, cYearAccumulatedAmortizationBalance, cYearLeaseLiabilityBalance, cYearAmortizationExpenseYearToDate, cYearInterestExpenseYearToDate, cYearOperatingLeaseCostYearToDate, cYearTerminationLossYearToDate As Decimal
        ' The Total tier feeds the final row. On screen only its eight additive figures reach that
        ' row. The spreadsheet total row is built from formulas and does not read these variables.
        Dim cTotalCash, cTotalRightOfUseAsset, cTotalAccumulatedAmortization, cTotalLeaseLiability, cTotalAmortizationExpense, cTotalInterestExpense, cTotalOperatingLeaseCost, cTotalTerminationLoss As Decimal
        Dim cTotalRightOfUseAssetBalance, cTotalAccumulatedAmortizationBalance, cTotalLeaseLiabilityBalance, cTotalAmortizationExpenseYearToDate, cTotalInterestExpenseYearToDate, cTotalOperatingLeaseCostYearToDate, cTotalTerminationLossYearToDate As Decimal
        ' Set only when a monthly row has just been written. The clearing is done once, after the
        ' row-writing branch, so the next entry starts a fresh month with zero period sums.
        Dim cResetPeriod As Boolean = False
        Dim cRow As Integer
        ' First data row below the header and account block. It is fixed once and is the start of
        ' every grand-total formula range in the spreadsheet.
        Dim cFirstRow As Integer
        ' Start of the current year's detail rows in the spreadsheet year formulas. It moves past
        ' each year row under None and Monthly. Under Yearly it is not moved, since that path
        ' writes literal year figures and no year formulas.
        Dim cYearStartRow As Integer
        ' Sizes later in this method are multiples of CellSize. Below 100000 in absolute value,
        ' the measured text is a fixed sample string. Larger values measure the formatted
        ' signed discounted value itself, so the cells widen to fit it. MeasureTrailingSpaces counts
        ' trailing blanks in the width. The 10000 layout width stops the text from wrapping.
        If Options.Mode = DateRangeHelper.OutputMode.Screen Then
            ' Created only in Screen mode and disposed right after the measurement, because
            ' nothing later in the method uses it.
            Dim cStringFormat As New StringFormat
            cStringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
            ' The magnitude picks the branch, but the wide branch formats the signed value.
            ' Example: -250000 has magnitude 250000, not below 100000, so the width is measured
            ' from the negative value formatted with the 7423 format string plus the 7440 string,
            ' minus sign included.
            Dim cDiscountedValue As Decimal = Math.Abs(clAccount.DiscountedValue)
            If cDiscountedValue < 100000 Then
                ' All accounts whose magnitude is under 100000 share one measured size for the
                ' same BaseFont, so they lay out with identical cell widths and heights.
                CellSize = Options.Canvas.MeasureString(StringTable.ReadString(7396), BaseFont, 10000, cStringFormat)
            Else
                CellSize = Options.Canvas.MeasureString(clAccount.DiscountedValue.ToString(StringTable.ReadString(7423)) + StringTable.ReadString(7440), BaseFont, 10000, cStringFormat)
            End If
            cStringFormat.Dispose()
        End If

        ' cRow is the next free row, and every write below uses it. On screen the start is
        ' 1 + 5, so data begins at row 6. For the spreadsheet, both account-block branches advance
        ' the row twice before the +6. The non-cIsConsolidated branch writes its third row in place
        ' without advancing. Data therefore starts at row 9 either way.
        cRow = 1
        ' Only Spreadsheet mode writes an account block here. Screen mode writes nothing and just
        ' moves the counter past the rows that the header will take later.
        Select Case Options.Mode
            Case DateRangeHelper.OutputMode.Screen
                cRow += 5
            Case DateRangeHelper.OutputMode.Spreadsheet
                If cIsConsolidated Then
                    ' Consolidated block, two rows. The first has filled label cells in columns 2
                    ' and 6 with unfilled values in 3 and 7, the start date being the value in 7.
                    ' The second has only the column 6 label and the end date in column 7.
                    DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(7447), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(3, 3, cRow, cRow, StringTable.ReadString(7470), DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(7533), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    ' Dates are passed as CStr text, which follows the current culture's format,
                    ' together with the Date type tag for DrawCellText.
                    DrawCellText(7, 7, cRow, cRow, CStr(clAccount.StartDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                    cRow += 1
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(7574), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(7, 7, cRow, cRow, CStr(clAccount.EndDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                    cRow += 1
                Else
                    ' Lease block, three rows of label and value pairs in columns 2 and 3 and in
                    ' columns 6 and 7: lease name and start date, lease type and end date, then
                    ' discount rate and discounted value. The name and the type share the 7607
                    ' prefix string.
                    DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(7447), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(3, 3, cRow, cRow, StringTable.ReadString(7607) + clAccount.LeaseName, DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(7616), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(7, 7, cRow, cRow, CStr(clAccount.StartDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                    cRow += 1
                    DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(7651), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(3, 3, cRow, cRow, StringTable.ReadString(7607) + clAccount.LeaseType.ToString(), DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(7674), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(7, 7, cRow, cRow, CStr(clAccount.EndDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                    cRow += 1
                    DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(7705), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    ' The rate and the amount below reach DrawCellText as CStr text with their own
                    ' type tags, Rate and Amount, rather than as numbers.
                    DrawCellText(3, 3, cRow, cRow, CStr(clAccount.DiscountRate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Rate)
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(7734), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(7, 7, cRow, cRow, CStr(clAccount.DiscountedValue), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                End If
                cRow += 6
        End Select

        ' Both markers are taken after the top block is written, so no formula range built from
        ' them reaches into the block or header rows.
        cFirstRow = cRow
        cYearStartRow = cRow
        ' The bar runs from 0 to Count - 1 to match the index used inside the loop. With an empty
        ' Schedule the Maximum would be -1, which a WinForms ProgressBar rejects with an
        ' exception, so spreadsheet export expects at least one entry.
        If Options.Mode = DateRangeHelper.OutputMode.Spreadsheet Then My.Forms.frmExportStatus.pgbExportStatus.Maximum = clAccount.Schedule.Count - 1

        ' Entries are visited in list order. Each entry is added into all three tiers before any
        ' row for it is written, so a monthly, year or total row written during this pass already
        ' includes the current entry.
        For cEntryIndex As Integer = 0 To clAccount.Schedule.Count - 1
            Dim clEntry = clAccount.Schedule(cEntryIndex)
            cPeriodCash = cPeriodCash + clEntry.Totals.Cash
            cPeriodRightOfUseAsset = cPeriodRightOfUseAsset + clEntry.Totals.RightOfUseAsset
            cPeriodAccumulatedAmortization = cPeriodAccumulatedAmortization + clEntry.Totals.AccumulatedAmortization
            cPeriodLeaseLiability = cPeriodLeaseLiability + clEntry.Totals.LeaseLiability
            cPeriodAmortizationExpense = cPeriodAmortizationExpense + clEntry.Totals.AmortizationExpense
            cPeriodInterestExpense = cPeriodInterestExpense + clEntry.Totals.InterestExpense
            cPeriodOperatingLeaseCost = cPeriodOperatingLeaseCost + clEntry.Totals.OperatingLeaseCost
            cPeriodTerminationLoss = cPeriodTerminationLoss + clEntry.Totals.TerminationLoss
            cPeriodRightOfUseAssetBalance = clEntry.Totals.RightOfUseAssetBalance
            cPeriodAccumulatedAmortizationBalance = clEntry.Totals.AccumulatedAmortizationBalance
            cPeriodLeaseLiabilityBalance = clEntry.Totals.LeaseLiabilityBalance
            cPeriodAmortizationExpenseYearToDate = clEntry.Totals.AmortizationExpenseYearToDate
            cPeriodInterestExpenseYearToDate = clEntry.Totals.InterestExpenseYearToDate
            cPeriodOperatingLeaseCostYearToDate = clEntry.Totals.OperatingLeaseCostYearToDate
            cPeriodTerminationLossYearToDate = clEntry.Totals.TerminationLossYearToDate
            cYearCash = cYearCash + clEntry.Totals.Cash
            cYearRightOfUseAsset = cYearRightOfUseAsset + clEntry.Totals.RightOfUseAsset
            cYearAccumulatedAmortization = cYearAccumulatedAmortization + clEntry.Totals.AccumulatedAmortization
            cYearLeaseLiability = cYearLeaseLiability + clEntry.Totals.LeaseLiability
            cYearAmortizationExpense = cYearAmortizationExpense + clEntry.Totals.AmortizationExpense
            cYearInterestExpense = cYearInterestExpense + clEntry.Totals.InterestExpense
            cYearOperatingLeaseCost = cYearOperatingLeaseCost + clEntry.Totals.OperatingLeaseCost
            cYearTerminationLoss = cYearTerminationLoss + clEntry.Totals.TerminationLoss
            cYearRightOfUseAssetBalance = clEntry.Totals.RightOfUseAssetBalance
            cYearAccumulatedAmortizationBalance = clEntry.Totals.AccumulatedAmortizationBalance
            cYearLeaseLiabilityBalance = clEntry.Totals.LeaseLiabilityBalance
            cYearAmortizationExpenseYearToDate = clEntry.Totals.AmortizationExpenseYearToDate
            cYearInterestExpenseYearToDate = clEntry.Totals.InterestExpenseYearToDate
            cYearOperatingLeaseCostYearToDate = clEntry.Totals.OperatingLeaseCostYearToDate
            cYearTerminationLossYearToDate = clEntry.Totals.TerminationLossYearToDate
            cTotalCash = cTotalCash + clEntry.Totals.Cash
            cTotalRightOfUseAsset = cTotalRightOfUseAsset + clEntry.Totals.RightOfUseAsset
            cTotalAccumulatedAmortization = cTotalAccumulatedAmortization + clEntry.Totals.AccumulatedAmortization
            cTotalLeaseLiability = cTotalLeaseLiability + clEntry.Totals.LeaseLiability
            cTotalAmortizationExpense = cTotalAmortizationExpense + clEntry.Totals.AmortizationExpense
            cTotalInterestExpense = cTotalInterestExpense + clEntry.Totals.InterestExpense
            cTotalOperatingLeaseCost = cTotalOperatingLeaseCost + clEntry.Totals.OperatingLeaseCost
            cTotalTerminationLoss = cTotalTerminationLoss + clEntry.Totals.TerminationLoss
            cTotalRightOfUseAssetBalance = clEntry.Totals.RightOfUseAssetBalance
            cTotalAccumulatedAmortizationBalance = clEntry.Totals.AccumulatedAmortizationBalance
            cTotalLeaseLiabilityBalance = clEntry.Totals.LeaseLiabilityBalance
            cTotalAmortizationExpenseYearToDate = clEntry.Totals.AmortizationExpenseYearToDate
            cTotalInterestExpenseYearToDate = clEntry.Totals.InterestExpenseYearToDate
            cTotalOperatingLeaseCostYearToDate = clEntry.Totals.OperatingLeaseCostYearToDate
            cTotalTerminationLossYearToDate = clEntry.Totals.TerminationLossYearToDate
            ' Notes are built for every entry, but only the None rule writes them. Monthly rows
            ' and year rows have no notes cell.
            Dim cNotes As String = ""
            ' Each test masks NoteFlags with one option bit, so any combination of set flags
            ' yields the matching texts in this fixed order, whatever order they were set in.
            ' Example: Credit and Payment set together give the Credit text followed by the
            ' Payment text.
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.CommencementPayment) <> 0 Then cNotes += StringTable.ReadString(7769)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.Credit) <> 0 Then cNotes += StringTable.ReadString(7796)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.InitialRecognition) <> 0 Then cNotes += StringTable.ReadString(7837)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.Amortization) <> 0 Then cNotes += StringTable.ReadString(7878)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.InterestAccrual) <> 0 Then cNotes += StringTable.ReadString(7899)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.PeriodEndInterest) <> 0 Then cNotes += StringTable.ReadString(7934)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.Payment) <> 0 Then cNotes += StringTable.ReadString(7973)
            If (clEntry.Totals.NoteFlags And ScheduleModule.Options.Derecognition) <> 0 Then cNotes += StringTable.ReadString(8004)
            ' Drops the last two characters of the joined text. The guard skips the empty case,
            ' where Substring with a length of -2 would throw ArgumentOutOfRangeException.
            If cNotes <> "" Then cNotes = cNotes.Substring(0, cNotes.Length - 2)

            ' None writes one row per entry with the entry's own figures, not the running Period
            ' sums, and puts the notes across columns 17 to 20 after the 8043 prefix. The entry's
            ' own date labels the row.
            If reportingLevel = ScheduleModule.AdjustmentRule.None Then
                DrawCellText(1, 1, cRow, cRow, CStr(clEntry.Date), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                DrawCellText(2, 2, cRow, cRow, CStr(clEntry.Totals.Cash), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(3, 3, cRow, cRow, CStr(clEntry.Totals.RightOfUseAsset), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(4, 4, cRow, cRow, CStr(clEntry.Totals.AccumulatedAmortization), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(5, 5, cRow, cRow, CStr(clEntry.Totals.LeaseLiability), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(6, 6, cRow, cRow, CStr(clEntry.Totals.AmortizationExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(7, 7, cRow, cRow, CStr(clEntry.Totals.InterestExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(8, 8, cRow, cRow, CStr(clEntry.Totals.OperatingLeaseCost), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(9, 9, cRow, cRow, CStr(clEntry.Totals.TerminationLoss), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(10, 10, cRow, cRow, CStr(clEntry.Totals.RightOfUseAssetBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(11, 11, cRow, cRow, CStr(clEntry.Totals.AccumulatedAmortizationBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(12, 12, cRow, cRow, CStr(clEntry.Totals.LeaseLiabilityBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(13, 13, cRow, cRow, CStr(clEntry.Totals.AmortizationExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(14, 14, cRow, cRow, CStr(clEntry.Totals.InterestExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(15, 15, cRow, cRow, CStr(clEntry.Totals.OperatingLeaseCostYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(16, 16, cRow, cRow, CStr(clEntry.Totals.TerminationLossYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(17, 20, cRow, cRow, StringTable.ReadString(8043) + cNotes, DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)

                cRow += 1

            Else
                ' Monthly example with entries on the 5th and 20th of one month and the 3rd of the
                ' next. The first entry writes nothing. The second writes a row dated the first
                ' month's end holding both entries' sums. The third, being last, writes the second
                ' month's row.
                If reportingLevel = ScheduleModule.AdjustmentRule.Monthly Then
                    ' The row is dated with cMonthEnd rather than with any entry's own date. The
                    ' same value is compared with the next entry's month-end to decide whether
                    ' they merge.
                    Dim cMonthEnd = GetEndOfMonth(clEntry.Date)

                    ' The empty Then branch is the "month continues" case. While the next entry
                    ' has the same month-end, nothing is written and the period sums keep growing.
                    ' A row is written at the last entry, or when the next entry's month-end
                    ' differs. AndAlso stops the look-ahead from indexing past the end on the last
                    ' entry. Only adjacent entries merge, so Schedule must be in date order to
                    ' give one row per month.
                    If cEntryIndex <> clAccount.Schedule.Count - 1 AndAlso cMonthEnd = GetEndOfMonth(clAccount.Schedule(cEntryIndex + 1).Date) Then
                    Else
                        DrawCellText(1, 1, cRow, cRow, CStr(cMonthEnd), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Date)
                        DrawCellText(2, 2, cRow, cRow, CStr(cPeriodCash), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(3, 3, cRow, cRow, CStr(cPeriodRightOfUseAsset), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(4, 4, cRow, cRow, CStr(cPeriodAccumulatedAmortization), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(5, 5, cRow, cRow, CStr(cPeriodLeaseLiability), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(6, 6, cRow, cRow, CStr(cPeriodAmortizationExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(7, 7, cRow, cRow, CStr(cPeriodInterestExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(8, 8, cRow, cRow, CStr(cPeriodOperatingLeaseCost), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(9, 9, cRow, cRow, CStr(cPeriodTerminationLoss), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(10, 10, cRow, cRow, CStr(cPeriodRightOfUseAssetBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(11, 11, cRow, cRow, CStr(cPeriodAccumulatedAmortizationBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(12, 12, cRow, cRow, CStr(cPeriodLeaseLiabilityBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(13, 13, cRow, cRow, CStr(cPeriodAmortizationExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(14, 14, cRow, cRow, CStr(cPeriodInterestExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(15, 15, cRow, cRow, CStr(cPeriodOperatingLeaseCostYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        DrawCellText(16, 16, cRow, cRow, CStr(cPeriodTerminationLossYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                        ' The counter moves on right away, so a year row written for this same
                        ' entry lands beneath the monthly row.
                        cResetPeriod = True
                        cRow += 1
                    End If
                End If

            End If
            ' Only the eight additive Period figures are cleared, because each entry overwrites
            ' the seven balance figures anyway. Under None and Yearly the flag stays False, and
            ' the Period sums are not written anywhere on those paths.
            If cResetPeriod Then
                cPeriodCash = 0
                cPeriodRightOfUseAsset = 0
                cPeriodAccumulatedAmortization = 0
                cPeriodLeaseLiability = 0
                cPeriodAmortizationExpense = 0
                cPeriodInterestExpense = 0
                cPeriodOperatingLeaseCost = 0
                cPeriodTerminationLoss = 0
                cResetPeriod = False
            End If

            Dim cEndsYear As Boolean = False
            ' The last entry always ends a year, so a trailing partial year still gets its own
            ' row. With a single-entry schedule that one entry is both the first and the closing
            ' entry.
            If cEntryIndex = clAccount.Schedule.Count - 1 Then
                cEndsYear = True
            Else
                ' A year also closes at a sequence break, but only when the breaking entry falls
                ' in the fiscal year-end month. A break in any other month does not end the year. The
                ' last entry always closes it.
                If clAccount.IsSequenceBreak(cEntryIndex) And clEntry.Date.Month = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).FiscalYearEndMonth Then cEndsYear = True
            End If
            If cEndsYear Then
                ' cRow already points at the next free row, so cRow - 1 is the last
                ' detail row. It is underlined before the year row goes beneath it. The Yearly
                ' rule has no detail rows and skips this.
                If reportingLevel = ScheduleModule.AdjustmentRule.None Or reportingLevel = ScheduleModule.AdjustmentRule.Monthly Then
                    For cColumn As Integer = 2 To 16
                        ' The underline is applied one column at a time over columns 2 to 16,
                        ' leaving column 1 and the notes columns 17 to 20 without it.
                        UnderlineRange(cColumn, cColumn, cRow - 1, False)
                    Next
                End If
                Dim cYear As Integer = clEntry.Date.Year
                ' Read again from the current portfolio, so the label test here and the year-end
                ' test above use the same FiscalYearEndMonth as long as CurrentPortfolioIndex is
                ' unchanged.
                Dim clPage = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                ' The label is the entry's calendar year, plus one when its month is later than
                ' the fiscal year-end month. Example with year-end month 7: an entry in month 9 of year
                ' Y gets Y+1. Month 7 of Y stays Y, because the test is strictly less. Month 3 of
                ' Y also stays Y.
                If clPage.FiscalYearEndMonth < clEntry.Date.Month Then cYear += 1
                ' Literal year rows are written on screen under every rule, and in the spreadsheet
                ' only under Yearly. They show the Year tier's sums and the last entry's balances.
                ' The label here adds the 5315 closing string, which the formula path leaves off.
                If Options.Mode = DateRangeHelper.OutputMode.Screen Or reportingLevel = ScheduleModule.AdjustmentRule.Yearly Then
                    DrawCellText(1, 1, cRow, cRow, StringTable.ReadString(8054) + CStr(cYear) + StringTable.ReadString(5315), DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    DrawCellText(2, 2, cRow, cRow, CStr(cYearCash), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(3, 3, cRow, cRow, CStr(cYearRightOfUseAsset), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(4, 4, cRow, cRow, CStr(cYearAccumulatedAmortization), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(5, 5, cRow, cRow, CStr(cYearLeaseLiability), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(6, 6, cRow, cRow, CStr(cYearAmortizationExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(7, 7, cRow, cRow, CStr(cYearInterestExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(8, 8, cRow, cRow, CStr(cYearOperatingLeaseCost), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(9, 9, cRow, cRow, CStr(cYearTerminationLoss), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(10, 10, cRow, cRow, CStr(cYearRightOfUseAssetBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(11, 11, cRow, cRow, CStr(cYearAccumulatedAmortizationBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(12, 12, cRow, cRow, CStr(cYearLeaseLiabilityBalance), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(13, 13, cRow, cRow, CStr(cYearAmortizationExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(14, 14, cRow, cRow, CStr(cYearInterestExpenseYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(15, 15, cRow, cRow, CStr(cYearOperatingLeaseCostYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(16, 16, cRow, cRow, CStr(cYearTerminationLossYearToDate), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    ' The Year sums are cleared only on this path. The formula path below does not
                    ' read them and does not clear them.
                    cYearCash = 0
                    cYearRightOfUseAsset = 0
                    cYearAccumulatedAmortization = 0
                    cYearLeaseLiability = 0
                    cYearAmortizationExpense = 0
                    cYearInterestExpense = 0
                    cYearOperatingLeaseCost = 0
                    cYearTerminationLoss = 0
                Else
                    ' Spreadsheet path for None and Monthly. The amount cells (2 to 9) become
                    ' formulas over this year's detail rows, cYearStartRow to cRow - 1. The
                    ' balance cells (10 to 16) reference only the last of those rows. Example:
                    ' details on rows 9 to 20 and this year row on 21 give the range 9 to 20.
                    ' cYearStartRow is moved past this row further down, so the next year's range
                    ' does not include it.
                    DrawCellText(1, 1, cRow, cRow, StringTable.ReadString(8054) + CStr(cYear), DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                    ' Each amount formula joins a per-column prefix string, the start row, a
                    ' per-column middle string, the end row and the shared 8101 closing string.
                    ' Column 2 shares its middle string with the column 2 grand-total formula.
                    DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(8069) + CStr(cYearStartRow) + StringTable.ReadString(8096) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(3, 3, cRow, cRow, StringTable.ReadString(8104) + CStr(cYearStartRow) + StringTable.ReadString(8131) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(4, 4, cRow, cRow, StringTable.ReadString(8136) + CStr(cYearStartRow) + StringTable.ReadString(8163) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(5, 5, cRow, cRow, StringTable.ReadString(8168) + CStr(cYearStartRow) + StringTable.ReadString(8195) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(8200) + CStr(cYearStartRow) + StringTable.ReadString(8227) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(7, 7, cRow, cRow, StringTable.ReadString(8232) + CStr(cYearStartRow) + StringTable.ReadString(8259) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(8, 8, cRow, cRow, StringTable.ReadString(8264) + CStr(cYearStartRow) + StringTable.ReadString(8291) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(9, 9, cRow, cRow, StringTable.ReadString(8296) + CStr(cYearStartRow) + StringTable.ReadString(8323) + CStr(cRow - 1) + StringTable.ReadString(8101), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    ' Balance cells join a per-column prefix string to cRow - 1 alone, so each
                    ' refers to a single row, the last detail row of the year, rather than to a
                    ' range.
                    DrawCellText(10, 10, cRow, cRow, StringTable.ReadString(8328) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(11, 11, cRow, cRow, StringTable.ReadString(8333) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(12, 12, cRow, cRow, StringTable.ReadString(8338) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(13, 13, cRow, cRow, StringTable.ReadString(8343) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(14, 14, cRow, cRow, StringTable.ReadString(8348) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(15, 15, cRow, cRow, StringTable.ReadString(8353) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                    DrawCellText(16, 16, cRow, cRow, StringTable.ReadString(8358) + CStr(cRow - 1), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                End If
                ' None and Monthly leave one blank row after each year row and start the next
                ' year's range below it. Yearly stacks year rows directly. Example: a year row on
                ' 21 gives cRow 23 and cYearStartRow 23, with row 22 blank.
                If reportingLevel = ScheduleModule.AdjustmentRule.None Or reportingLevel = ScheduleModule.AdjustmentRule.Monthly Then
                    For cColumn As Integer = 2 To 16
                        ' The year row itself is underlined too, in addition to the last detail
                        ' row above it that was underlined before it was written.
                        UnderlineRange(cColumn, cColumn, cRow, False)
                    Next
                    cRow += 2
                    cYearStartRow = cRow
                Else
                    cRow += 1
                End If
            End If
            ' Each pass ends with the bar at cEntryIndex, inside the 0 to Count - 1 range set
            ' before the loop. Refresh then repaints the control at once rather than waiting for a
            ' later paint.
            If Options.Mode = DateRangeHelper.OutputMode.Spreadsheet Then
                My.Forms.frmExportStatus.pgbExportStatus.Value = cEntryIndex
                If cEntryIndex > 1 Then My.Forms.frmExportStatus.pgbExportStatus.Value = cEntryIndex - 1
                My.Forms.frmExportStatus.pgbExportStatus.Value = cEntryIndex
                My.Forms.frmExportStatus.pgbExportStatus.Refresh()
            End If
        Next

        ' Yearly has no detail rows and no blank row after each year row. So the last year row is
        ' underlined here and one row is skipped, which gives the single blank row that the
        ' spreadsheet total formulas count on.
        If reportingLevel = ScheduleModule.AdjustmentRule.Yearly Then
            For cColumn As Integer = 2 To 16
                UnderlineRange(cColumn, cColumn, cRow - 1, False)
            Next
            cRow += 1
        End If
        Select Case Options.Mode
            Case DateRangeHelper.OutputMode.Screen
                ' Only columns 1 to 9 of the total row are written in either mode. Columns 10 to
                ' 16 stay empty there, and the Total tier's balance figures are not drawn.
                DrawCellText(1, 1, cRow, cRow, StringTable.ReadString(8363), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                DrawCellText(2, 2, cRow, cRow, CStr(cTotalCash), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(3, 3, cRow, cRow, CStr(cTotalRightOfUseAsset), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(4, 4, cRow, cRow, CStr(cTotalAccumulatedAmortization), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(5, 5, cRow, cRow, CStr(cTotalLeaseLiability), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(6, 6, cRow, cRow, CStr(cTotalAmortizationExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(7, 7, cRow, cRow, CStr(cTotalInterestExpense), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(8, 8, cRow, cRow, CStr(cTotalOperatingLeaseCost), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(9, 9, cRow, cRow, CStr(cTotalTerminationLoss), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)

            Case DateRangeHelper.OutputMode.Spreadsheet
                DrawCellText(1, 1, cRow, cRow, StringTable.ReadString(8378), DateRangeHelper.CellAlignment.None, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
                ' The grand total ranges run from cFirstRow to cRow - 2. This skips the one
                ' blank row above the totals and ends on the last year row. Example: last year row
                ' 30, blank row 31, totals on 32 gives cFirstRow to 30. The None/Monthly path (+2
                ' after the year row) and the Yearly path (+1 at the year row, +1 after the loop)
                ' both leave exactly that one blank row.
                DrawCellText(2, 2, cRow, cRow, StringTable.ReadString(8391) + CStr(cFirstRow) + StringTable.ReadString(8096) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(3, 3, cRow, cRow, StringTable.ReadString(8439) + CStr(cFirstRow) + StringTable.ReadString(8131) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(4, 4, cRow, cRow, StringTable.ReadString(8478) + CStr(cFirstRow) + StringTable.ReadString(8163) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(5, 5, cRow, cRow, StringTable.ReadString(8517) + CStr(cFirstRow) + StringTable.ReadString(8195) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(6, 6, cRow, cRow, StringTable.ReadString(8556) + CStr(cFirstRow) + StringTable.ReadString(8227) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(7, 7, cRow, cRow, StringTable.ReadString(8595) + CStr(cFirstRow) + StringTable.ReadString(8259) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(8, 8, cRow, cRow, StringTable.ReadString(8634) + CStr(cFirstRow) + StringTable.ReadString(8291) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)
                DrawCellText(9, 9, cRow, cRow, StringTable.ReadString(8673) + CStr(cFirstRow) + StringTable.ReadString(8323) + CStr(cRow - 2) + StringTable.ReadString(8430), DateRangeHelper.CellAlignment.Right, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Off, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Amount)

        End Select

        ' After this, cRow is one past the total row. The borders and the picture box
        ' height below depend on that final value.
        For cColumn As Integer = 2 To 9
            ' These are the only UnderlineRange calls that pass True. They cover columns 2 to 9 of
            ' the total row, the same columns that carry totals.
            UnderlineRange(cColumn, cColumn, cRow, True)
        Next
        cRow += 1

        ' Both calls are made only after the final increment, with row 5 and the final cRow: one
        ' at column 1 and one at column 9.
        DrawCellBorders(1, 1, 5, cRow, True)
        DrawCellBorders(9, 9, 5, cRow, True)

        ' The band is 20 cells wide. It starts 8% of a row above HoverRowTop and is 1.2 rows tall,
        ' so it overhangs by 0.08 of a row above and 0.12 below. An alpha of 35 out of 255 lets
        ' the text under it show.
        If Options.Mode = DateRangeHelper.OutputMode.Screen Then
            ' The band is sized from CellSize, so it scales with the measured cell. Example: a
            ' 20-pixel row and HoverRowTop 200 give Y = CInt(198.4) = 198 and a height of 24. It
            ' is filled before the translation below, so HoverRowTop is used in the canvas
            ' coordinates in force on entry.
            Dim clRect As New Rectangle
            clRect.Y = CInt(HoverRowTop - CellSize.Height * 0.08)
            clRect.Height = CInt(CellSize.Height * 1.2)
            clRect.X = 0
            clRect.Width = CInt(CellSize.Width * 20)

            Dim cShadeColor As Color = Color.FromArgb(35, 0, 0, 50)

            ' Using disposes the brush as soon as the band is filled.
            Using cSolidBrush As New SolidBrush(cShadeColor)
                Options.Canvas.FillRectangle(cSolidBrush, clRect)
            End Using
        End If

        If Options.Mode = DateRangeHelper.OutputMode.Screen Then
            If cIsConsolidated Then
                ' Everything drawn after this is shifted vertically by 10 minus the picture box's
                ' Top. Example: Top -300 shifts it down by 310, and Top 10 leaves it in place.
                ' Nothing in this method resets the transform afterwards.
                Options.Canvas.TranslateTransform(0, -My.Forms.MainForm.pbCombinedAmort.Top + 10)

            Else
                Options.Canvas.TranslateTransform(0, -My.Forms.frmEditLease.pbLeaseAmort.Top + 10)
            End If
            ' Paints white from 50 units left of and above the shifted origin, 100 cells wide and
            ' 4.5 rows plus 50 units tall, so it ends 4.5 rows below the origin. The header is
            ' drawn after it, so the white lies under the header rather than over it.
            Options.Canvas.FillRectangle(Brushes.White, -50, -50, 100 * CellSize.Width, CSng(4.5 * CellSize.Height + 50))
        End If

        ' Stays 0 if Options.Mode matches neither case, which would put the header from row 0
        ' down.
        Dim cHeaderRow As Integer = 0
        Select Case Options.Mode
            Case DateRangeHelper.OutputMode.Spreadsheet
                cHeaderRow = 5
            Case DateRangeHelper.OutputMode.Screen
                cHeaderRow = 2
        End Select

        ' The header is drawn last, starting at row cHeaderRow: row 5 in the spreadsheet and
        ' row 2 on screen. This leaves one blank row above the first data row in both modes. Its
        ' first row carries the group captions over columns 2 to 9 and 10 to 16. The next two rows
        ' carry the column captions, and column 1 has a caption only on the third.
        DrawCellText(2, 9, cHeaderRow, cHeaderRow, StringTable.ReadString(8712), DateRangeHelper.CellAlignment.CenterAcross, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        UnderlineRange(2, 9, cHeaderRow, False)
        ' The two group captions use CenterAcross over columns 2 to 9 and 10 to 16, and each is
        ' underlined across the same span.
        DrawCellText(10, 16, cHeaderRow, cHeaderRow, StringTable.ReadString(8787), DateRangeHelper.CellAlignment.CenterAcross, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.On, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        UnderlineRange(10, 16, cHeaderRow, False)
        DrawCellText(1, 1, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8820), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(2, 2, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8829), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(2, 2, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8842), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(3, 3, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8853), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(3, 3, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8860), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(4, 4, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8871), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(4, 4, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8884), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(5, 5, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8897), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(5, 5, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8908), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        ' Caption ids recur within the amount group: column 6's first caption is column 4's
        ' second, column 8's first is column 5's first, and columns 6, 7 and 8 share one second
        ' caption.
        DrawCellText(6, 6, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8884), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(6, 6, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(7, 7, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8942), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(7, 7, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(8, 8, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8897), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(8, 8, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(9, 9, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8959), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(9, 9, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8972), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        ' Columns 10 to 16 read the same string ids as columns 3 to 9, pair for pair and in order.
        ' Editing one of those strings therefore changes both groups.
        DrawCellText(10, 10, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8853), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(10, 10, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8860), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(11, 11, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8871), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(11, 11, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8884), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(12, 12, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8897), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(12, 12, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8908), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(13, 13, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8884), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(13, 13, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(14, 14, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8942), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(14, 14, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(15, 15, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8897), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(15, 15, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8927), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(16, 16, cHeaderRow + 1, cHeaderRow + 1, StringTable.ReadString(8959), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)
        DrawCellText(16, 16, cHeaderRow + 2, cHeaderRow + 2, StringTable.ReadString(8972), DateRangeHelper.CellAlignment.Center, DateRangeHelper.CellBorder.Normal, DateRangeHelper.CellFill.Header, DateRangeHelper.Choice.Plain, DateRangeHelper.CellDataType.Text)

        For cColumn As Integer = 1 To 16
            ' The last header row is underlined from column 1 to column 16 only. The notes columns
            ' 17 to 20 get no header line, even though the picture box width counts them.
            UnderlineRange(cColumn, cColumn, cHeaderRow + 2, False)
        Next

        ' The picture box is 20 cells wide, matching columns 1 to 20, and cRow + 1 rows
        ' tall. It must therefore be sized after the last row is counted. Example: cRow 40
        ' and a 15-pixel row give 615 pixels.
        If Options.Mode = DateRangeHelper.OutputMode.Screen Then
            If cIsConsolidated Then
                Dim clCombineSize As New Size
                clCombineSize.Width = CInt(CellSize.Width * 20)
                clCombineSize.Height = CInt(CellSize.Height * (cRow + 1))
                If My.Forms.MainForm.pbCombinedAmort.Size <> clCombineSize Then My.Forms.MainForm.pbCombinedAmort.Size = clCombineSize
                ' The 24 allows a 12-pixel margin on each side. When the box does not fit, Left is
                ' only ever lowered to 12, never raised, so a Left already at or below 12 is kept.
                ' Example: box 800 in a 810-wide panel needs 824, so it is pinned.
                If My.Forms.MainForm.pbCombinedAmort.Width + 24 > My.Forms.MainForm.pnlCombinedAmort.ClientSize.Width Then
                    If My.Forms.MainForm.pbCombinedAmort.Left > 12 Then My.Forms.MainForm.pbCombinedAmort.Left = 12
                Else
                    ' Centers the box when it fits. Example: box 800 in a 1000-wide panel gives
                    ' CInt(200 / 2) = 100. An odd gap such as 199 gives 99.5, which CInt rounds to
                    ' the even 100.
                    My.Forms.MainForm.pbCombinedAmort.Left = CInt((My.Forms.MainForm.pnlCombinedAmort.ClientSize.Width - My.Forms.MainForm.pbCombinedAmort.Width) / 2)
                End If
            Else
                Dim clLeaseSize As New Size
                clLeaseSize.Width = CInt(CellSize.Width * 20)
                clLeaseSize.Height = CInt(CellSize.Height * (cRow + 1))
                ' Same sizing and placement as the consolidated branch, applied to the lease
                ' form's picture box and measured against its pnlLeaseAmortNew panel.
                If My.Forms.frmEditLease.pbLeaseAmort.Size <> clLeaseSize Then My.Forms.frmEditLease.pbLeaseAmort.Size = clLeaseSize
                If My.Forms.frmEditLease.pbLeaseAmort.Width + 24 > My.Forms.frmEditLease.pnlLeaseAmortNew.ClientSize.Width Then
                    If My.Forms.frmEditLease.pbLeaseAmort.Left > 12 Then My.Forms.frmEditLease.pbLeaseAmort.Left = 12
                Else
                    My.Forms.frmEditLease.pbLeaseAmort.Left = CInt((My.Forms.frmEditLease.pnlLeaseAmortNew.ClientSize.Width - My.Forms.frmEditLease.pbLeaseAmort.Width) / 2)
                End If
            End If
        End If
    End Sub

End Module
End Namespace
