' Merges the leases of the current portfolio into one consolidated account with running balances,
' and writes that account and each lease to a spreadsheet workbook. ConsolidateLeases builds the
' merged schedule and stores it back into Portfolios. ExportWorkbook then creates a new SLDocument
' in DateRangeHelper.Options.Workbook, writes sheet 0 from Consolidated and sheets 1 to n from
' Leases through WriteSectionSheet, and adds a summary sheet at the front through
' SetupSummarySheet. It then deletes one sheet by name, saves under a file name not yet taken, and
' starts a process with the path. The shared workbook must exist before
' DateRangeHelper.ExportSchedule or PopulateDisclosures write into it, and before SaveAs and
' Dispose.
Imports System.Xml.Serialization
Imports System.IO
Imports SpreadsheetLight
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml

Namespace Accounting
Partial Module ScheduleModule

    Partial Friend Structure ExportBatch

        ''' <summary>
        ''' Rebuilds the consolidated account from every lease in Leases. It resets the header
        ''' fields, merges the dated entries into one sorted list, and then recomputes the balance
        ''' and year-to-date columns in a second pass.
        ''' </summary>
        Sub ConsolidateLeases()

            ' ExportBatch is a structure, so portfolio is a copy; the merged section reaches Portfolios only
            ' through the write-back at the end of this method.
            Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
            ' combined is filled here and assigned back into portfolio.Consolidated at the end of
            ' the method.
            Dim combined As ScheduleModule.LedgerAccount = portfolio.Consolidated

            combined.LeaseName = StringTable.ReadString(7341)
            combined.Schedule.Clear()
            ' The start date begins at Date.MaxValue and the end dates at the date literal
            ' #12:00:00 AM#, which has no date part, so the first lease's dates always replace
            ' them. With no leases they stay at these sentinels.
            combined.StartDate = Date.MaxValue
            combined.EndDate = #12:00:00 AM#
            combined.UsefulLifeEndDate = #12:00:00 AM#
            combined.DiscountedValue = 0
            ' Running totals for the second pass; they are set to zero just before that pass.
            Dim assetBalance As Decimal
            Dim amortizationBalance As Decimal
            Dim liabilityBalance As Decimal
            Dim amortizationExpenseYtd As Decimal
            Dim interestExpenseYtd As Decimal
            Dim leaseCostYtd As Decimal
            Dim terminationLossYtd As Decimal

            ' Each account's entries are merged into combined.Schedule, which stays sorted by date with
            ' one entry per date. For example, if it holds Jan 1 and Jan 3, an entry dated Jan 2
            ' is inserted at index 1 and an entry dated Jan 3 adds into the existing row.
            For index As Integer = 0 To Leases.Count - 1
                With Leases(index)
                    ' DiscountedValue is summed, and the date range widens to cover all leases.
                    ' For example, leases running years 1–4 and 3–7 give a combined range of years
                    ' 1–7.
                    combined.DiscountedValue += .DiscountedValue

                    If .StartDate < combined.StartDate Then
                        combined.StartDate = .StartDate
                    End If
                    If .EndDate > combined.EndDate Then
                        combined.EndDate = .EndDate
                    End If
                    If .UsefulLifeEndDate > combined.UsefulLifeEndDate Then
                        combined.UsefulLifeEndDate = .UsefulLifeEndDate
                    End If

                    ' Each entry is placed by a linear scan for the first merged date on or after
                    ' its own, so the work grows with the size of the merged list.
                    For Each entry As ScheduleModule.DailyEntry In .Schedule
                        Dim entryDate As Date = entry.Date
                        Dim found As Boolean = False
                        Dim position As Integer
                        For i As Integer = 0 To combined.Schedule.Count - 1

                            ' Because the list is kept sorted, the first later date marks where
                            ' entryDate belongs. A fresh entry carrying only the date is inserted
                            ' there, and the additions below fill it.
                            If entryDate < combined.Schedule(i).Date Then
                                'when entryDate is less than, insert a new one

                                position = i

                                found = True

                                Dim newEntry As ScheduleModule.DailyEntry
                                newEntry = New ScheduleModule.DailyEntry
                                newEntry.Date = entryDate

                                combined.Schedule.Insert(i, newEntry)

                                Exit For

                            ElseIf entryDate = combined.Schedule(i).Date Then
                                position = i
                                found = True

                                Exit For

                            End If
                        Next

                        ' No date on or after entryDate was found, which includes an empty list.
                        ' The entry is appended, and position, taken as Count before the insert,
                        ' is the index of the new last row.
                        If found = False Then

                            position = combined.Schedule.Count

                            Dim newEntry As ScheduleModule.DailyEntry
                            newEntry = New ScheduleModule.DailyEntry
                            newEntry.Date = entryDate

                            combined.Schedule.Insert(position, newEntry)

                        End If

                        ' The row is read into target, updated, and assigned back to the same
                        ' index, so the sums stay in the list even if the element is returned as a
                        ' copy.
                        Dim target As ScheduleModule.DailyEntry = combined.Schedule(position)
                        With target
                            ' These totals are treated as per-date movements: leases that share a
                            ' date add together, and the second pass turns them into balances.
                            .Totals.Cash += entry.Totals.Cash
                            .Totals.RightOfUseAsset += entry.Totals.RightOfUseAsset
                            .Totals.AccumulatedAmortization += entry.Totals.AccumulatedAmortization
                            .Totals.LeaseLiability += entry.Totals.LeaseLiability
                            .Totals.AmortizationExpense += entry.Totals.AmortizationExpense
                            .Totals.InterestExpense += entry.Totals.InterestExpense
                            .Totals.OperatingLeaseCost += entry.Totals.OperatingLeaseCost
                            .Totals.TerminationLoss += entry.Totals.TerminationLoss

                            ' NoteFlags are merged with Or rather than added.
                            .Totals.NoteFlags = .Totals.NoteFlags Or entry.Totals.NoteFlags
                        End With
                        combined.Schedule(position) = target
                    Next

                End With
            Next

            ' The three balances run over the whole schedule. The other four restart whenever
            ' an entry's fiscal year differs from the previous entry's. Both depend on the date
            ' order built above.
            assetBalance = 0
            amortizationBalance = 0
            liabilityBalance = 0
            amortizationExpenseYtd = 0
            interestExpenseYtd = 0
            leaseCostYtd = 0
            terminationLossYtd = 0
            For i As Integer = 0 To combined.Schedule.Count - 1
                ' Entry 0 has no predecessor, so no reset happens there. If entries i-1 and i fall
                ' in fiscal years N and N+1 according to GetFiscalYear, the four year-to-date
                ' totals restart and entry i's own amounts become its year-to-date values.
                If i <> 0 Then
                    If GetFiscalYear(combined.Schedule(i).Date, FiscalYearEndMonth) <> _
                        GetFiscalYear(combined.Schedule(i - 1).Date, FiscalYearEndMonth) Then

                        amortizationExpenseYtd = 0
                        interestExpenseYtd = 0
                        leaseCostYtd = 0
                        terminationLossYtd = 0

                    End If
                End If

                Dim current As ScheduleModule.DailyEntry = combined.Schedule(i)
                With current
                    ' For example, asset movements of 100, -10 and -10 on three dates give
                    ' balances of 100, 90 and 80.
                    assetBalance += .Totals.RightOfUseAsset
                    amortizationBalance += .Totals.AccumulatedAmortization
                    liabilityBalance += .Totals.LeaseLiability

                    amortizationExpenseYtd += .Totals.AmortizationExpense
                    interestExpenseYtd += .Totals.InterestExpense
                    leaseCostYtd += .Totals.OperatingLeaseCost
                    terminationLossYtd += .Totals.TerminationLoss

                    .Totals.RightOfUseAssetBalance = assetBalance
                    .Totals.AccumulatedAmortizationBalance = amortizationBalance
                    .Totals.LeaseLiabilityBalance = liabilityBalance

                    .Totals.AmortizationExpenseYearToDate = amortizationExpenseYtd
                    .Totals.InterestExpenseYearToDate = interestExpenseYtd
                    .Totals.OperatingLeaseCostYearToDate = leaseCostYtd
                    .Totals.TerminationLossYearToDate = terminationLossYtd
                End With
                ' The write-back stores the new balance fields in the list.
                combined.Schedule(i) = current

            Next

            With Me
                portfolio.Consolidated = combined
                ' Without this write-back the merged section would be lost, because portfolio is a copy.
                Portfolios(CurrentPortfolioIndex) = portfolio
            End With

        End Sub

        ''' <summary>
        ''' Builds the whole workbook. The detail sheets are written before the summary sheet, which
        ''' is then moved to the front, and the sheet deletion and save come only after every sheet
        ''' exists.
        ''' </summary>
        Sub ExportWorkbook()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16167)
            My.Forms.frmExportStatus.Refresh()

            ' Replaces any earlier workbook in the shared options. Every sheet writer and export
            ' call below writes into this instance.
            DateRangeHelper.Options.Workbook = New SLDocument

            My.Forms.frmExportStatus.pgbExportStatus.Visible = True
            My.Forms.frmExportStatus.pgbExportStatus.Value = 0
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16202)
            My.Forms.frmExportStatus.Refresh()

            '1) create the summary schedule
            WriteSectionSheet(0, Me.Consolidated)

            '2) create the detail schedules
            Dim sheetNumber As Integer = 0   'created detail schedule count number
            ' Detail sheets are numbered from 1 because sheet 0 holds the consolidated account.
            ' The status text shows the position out of Leases.Count and the lease name.
            For Each account As ScheduleModule.LedgerAccount In Me.Leases

                My.Forms.frmExportStatus.pgbExportStatus.Value = 0
                My.Forms.frmExportStatus.pgbExportStatus.Refresh()

                My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16279) & _
                    sheetNumber + 1 & StringTable.ReadString(16296) & Me.Leases.Count & StringTable.ReadString(12962) & account.LeaseName

                My.Forms.frmExportStatus.Refresh()

                sheetNumber += 1
                WriteSectionSheet(sheetNumber, account)
            Next

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16305)
            My.Forms.frmExportStatus.Refresh()

            SetupSummarySheet()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16354)
            My.Forms.frmExportStatus.Refresh()

            ' Removes one worksheet by name after all the others have been written.
            DateRangeHelper.Options.Workbook.DeleteWorksheet(StringTable.ReadString(16383))

            Dim baseName As String = Portfolios(CurrentPortfolioIndex).BaseName
            Dim fileName As String = IO.Path.Combine(Portfolios(CurrentPortfolioIndex).FolderPath, _
                                               baseName + ".xlsx")
            ' Existing files are never overwritten. For example, if base.xlsx and base(1).xlsx
            ' both exist, the loop tries base(1).xlsx and then base(2).xlsx, and stops there.
            Dim copyNumber As Integer = 1
            While IO.File.Exists(fileName)
                fileName = IO.Path.Combine(Portfolios(CurrentPortfolioIndex).FolderPath, _
                                               baseName + "(" + copyNumber.ToString() + ").xlsx")
                copyNumber += 1
            End While

            ' The workbook is saved and then disposed. Options.Workbook keeps the disposed
            ' instance until the next export replaces it.
            DateRangeHelper.Options.Workbook.SaveAs(fileName)

            DateRangeHelper.Options.Workbook.Dispose()
            ' Starts a process whose command comes from the string table, passing the saved path
            ' wrapped between two copies of the same string.
            System.Diagnostics.Process.Start(StringTable.ReadString(16425), StringTable.ReadString(16444) + fileName + StringTable.ReadString(16444))

        End Sub

        ''' <summary>
        ''' Adds and fills one sheet for an account. The sheet name is the sheet number, a
        ''' separator, and at most the first 20 characters of the lease name that appear in an
        ''' allowed-character string. The number prefix keeps names distinct even when two leases
        ''' share a name.
        ''' </summary>
        Sub WriteSectionSheet(sheetNumber As Integer, account As ScheduleModule.LedgerAccount)

            Dim filtered As String = ""
            Dim allowedChars As String = StringTable.ReadString(16447)
            For Each ch As Char In account.LeaseName
                If allowedChars.Contains(ch) Then
                    filtered += ch
                End If
            Next

            Dim sheetName As String
            sheetName = (sheetNumber).ToString + StringTable.ReadString(6302) + _
                filtered.Substring(0, System.Math.Min(20, filtered.Length))
            ' The sheet is selected right after it is added, because the column settings,
            ' ExportSchedule and the page setup all act on the selected sheet.
            DateRangeHelper.Options.Workbook.AddWorksheet(sheetName)
            DateRangeHelper.Options.Workbook.SelectWorksheet(sheetName)
            ' Columns 1 to 16 get a width of 15.5 and the default number format before any data is
            ' written, so the exported cells take this format.
            DateRangeHelper.Options.Workbook.SetColumnWidth(1, 16, 15.5)

            Dim columnStyle As SLStyle = DateRangeHelper.Options.Workbook.CreateStyle()
            columnStyle.FormatCode = DateRangeHelper.DefaultFormatCode
            DateRangeHelper.Options.Workbook.SetColumnStyle(1, 16, columnStyle)

            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet

            ' With Mode set to Spreadsheet, the account's schedule is written into the selected
            ' sheet.
            DateRangeHelper.ExportSchedule(account)

            ' Keeps the top 8 rows and the left 2 columns in view while scrolling.
            DateRangeHelper.Options.Workbook.FreezePanes(8, 2)

            ' The page settings are fetched, changed and applied back. ScalePage(1, 999) fits the
            ' sheet to one page wide and allows up to 999 pages down, with half-inch margins in
            ' landscape.
            Dim pageSettings As SLPageSettings = DateRangeHelper.Options.Workbook.GetPageSettings
            'setup the page
            pageSettings.ScalePage(1, 999)

            pageSettings.TopMargin = 0.5
            pageSettings.LeftMargin = 0.5
            pageSettings.RightMargin = 0.5
            pageSettings.BottomMargin = 0.5
            pageSettings.Orientation = Spreadsheet.OrientationValues.Landscape
            DateRangeHelper.Options.Workbook.SetPageSettings(pageSettings)

        End Sub

        ''' <summary>
        ''' Adds the summary sheet last and moves it to index 0 so it opens first.
        ''' MainForm.PopulateDisclosures then writes into it as the selected sheet in Spreadsheet
        ''' mode.
        ''' </summary>
        Sub SetupSummarySheet()

            My.Forms.frmExportStatus.pgbExportStatus.Maximum = 120
            My.Forms.frmExportStatus.pgbExportStatus.Value = 0
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            DateRangeHelper.Options.Workbook.AddWorksheet(StringTable.ReadString(15256))
            DateRangeHelper.Options.Workbook.SelectWorksheet(StringTable.ReadString(15256))

            DateRangeHelper.Options.Workbook.MoveWorksheet(StringTable.ReadString(15256), 0)
            My.Forms.frmExportStatus.pgbExportStatus.Value = 20

            My.Forms.frmExportStatus.pgbExportStatus.Value = 19
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            ' Columns 1 to 8 of the summary sheet get a width of 14.5 before the disclosures are
            ' written.
            DateRangeHelper.Options.Workbook.SetColumnWidth(1, 8, 14.5)

            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet
            My.Forms.MainForm.PopulateDisclosures()

            ' The summary sheet uses the same page setup as the detail sheets: one page wide,
            ' half-inch margins and landscape.
            Dim pageSettings As SLPageSettings = DateRangeHelper.Options.Workbook.GetPageSettings
            'setup the page
            pageSettings.ScalePage(1, 999)

            pageSettings.TopMargin = 0.5
            pageSettings.LeftMargin = 0.5
            pageSettings.RightMargin = 0.5
            pageSettings.BottomMargin = 0.5
            pageSettings.Orientation = Spreadsheet.OrientationValues.Landscape
            DateRangeHelper.Options.Workbook.SetPageSettings(pageSettings)

        End Sub

    End Structure

End Module
End Namespace
