Imports System.Xml.Serialization
Imports System.IO
Imports SpreadsheetLight
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml

Namespace Accounting
Partial Module ScheduleModule

    Partial Friend Structure ExportBatch

        Sub MergeSections()

            ' ExportBatch is a structure, so bi is a copy; the merged section reaches Pages only
            ' through the write-back at the end of this method.
            Dim bi As ScheduleModule.ExportBatch = ScheduleModule.Pages(ScheduleModule.CurrentIndex)
            Dim e As ScheduleModule.LedgerAccount = bi.Section

            ' Resets the combined section. StartDate starts at Date.MaxValue and the later dates
            ' at midnight of the earliest Date, so the first account always replaces them.
            e.Code = StringTable.ReadString(7341)
            e.Entries2.Clear()
            e.StartDate = Date.MaxValue
            e.EndDate = #12:00:00 AM#
            e.LastPosted = #12:00:00 AM#
            e.Threshold = 0
            Dim netTotal As Decimal
            Dim taxTotal As Decimal
            Dim discountTotal As Decimal
            Dim interestYtd As Decimal
            Dim penaltyYtd As Decimal
            Dim refundYtd As Decimal
            Dim otherYtd As Decimal

            ' Each account's entries are merged into e.Entries2, which stays sorted by date with
            ' one entry per date. For example, if it holds Jan 1 and Jan 3, an entry dated Jan 2
            ' is inserted at index 1 and an entry dated Jan 3 adds into the existing row.
            For index As Integer = 0 To Accounts.Count - 1
                With Accounts(index)
                    e.Threshold += .Threshold

                    If .StartDate < e.StartDate Then
                        e.StartDate = .StartDate
                    End If
                    If .EndDate > e.EndDate Then
                        e.EndDate = .EndDate
                    End If
                    If .LastPosted > e.LastPosted Then
                        e.LastPosted = .LastPosted
                    End If

                    For Each m As ScheduleModule.DailyEntry In .Entries2
                        Dim dt As Date = m.Date
                        Dim found As Boolean = False
                        Dim position As Integer
                        For i As Integer = 0 To e.Entries2.Count - 1

                            ' This is the first later date, so the new date goes just before it to
                            ' keep the order.
                            If dt < e.Entries2(i).Date Then
                                'when dt is less than, insert a new one

                                position = i

                                found = True

                                Dim d As ScheduleModule.DailyEntry
                                d = New ScheduleModule.DailyEntry
                                d.Date = dt

                                e.Entries2.Insert(i, d)

                                Exit For

                            ElseIf dt = e.Entries2(i).Date Then
                                position = i
                                found = True

                                Exit For

                            End If
                        Next

                        ' The date is later than every merged date, or the list is empty, so it is
                        ' appended.
                        If found = False Then

                            position = e.Entries2.Count

                            Dim e1 As ScheduleModule.DailyEntry
                            e1 = New ScheduleModule.DailyEntry
                            e1.Date = dt

                            e.Entries2.Insert(position, e1)

                        End If

                        Dim target As ScheduleModule.DailyEntry = e.Entries2(position)
                        With target
                            .Totals.Gross += m.Totals.Gross
                            .Totals.Net += m.Totals.Net
                            .Totals.Tax += m.Totals.Tax
                            .Totals.Discount += m.Totals.Discount
                            .Totals.Interest += m.Totals.Interest
                            .Totals.Penalty += m.Totals.Penalty
                            .Totals.Refund += m.Totals.Refund
                            .Totals.Outstanding += m.Totals.Outstanding

                            ' Count is merged with Or rather than added.
                            .Totals.Count = .Totals.Count Or m.Totals.Count
                        End With
                        ' Store the updated entry back into the list so the sums are kept even if
                        ' the indexer returned a copy.
                        e.Entries2(position) = target
                    Next

                End With
            Next

            ' Net, tax and discount run over the whole schedule. The other four restart whenever
            ' an entry's fiscal year differs from the previous entry's. Both depend on the date
            ' order built above.
            netTotal = 0
            taxTotal = 0
            discountTotal = 0
            interestYtd = 0
            penaltyYtd = 0
            refundYtd = 0
            otherYtd = 0
            For i As Integer = 0 To e.Entries2.Count - 1
                ' The first entry has no predecessor to compare with, so it starts the first
                ' fiscal year.
                If i <> 0 Then
                    If GetFiscalYear(e.Entries2(i).Date, FiscalYearStartMonth) <> _
                        GetFiscalYear(e.Entries2(i - 1).Date, FiscalYearStartMonth) Then

                        interestYtd = 0
                        penaltyYtd = 0
                        refundYtd = 0
                        otherYtd = 0

                    End If
                End If

                Dim current As ScheduleModule.DailyEntry = e.Entries2(i)
                With current
                    netTotal += .Totals.Net
                    taxTotal += .Totals.Tax
                    discountTotal += .Totals.Discount

                    interestYtd += .Totals.Interest
                    penaltyYtd += .Totals.Penalty
                    refundYtd += .Totals.Refund
                    otherYtd += .Totals.Outstanding

                    .Totals.NetReserve = netTotal
                    .Totals.TaxReserve = taxTotal
                    .Totals.DiscountReserve = discountTotal

                    .Totals.InterestReserve = interestYtd
                    .Totals.PenaltyReserve = penaltyYtd
                    .Totals.RefundReserve = refundYtd
                    .Totals.OutstandingReserve = otherYtd
                End With
                ' Write the entry back so the to-date fields are kept.
                e.Entries2(i) = current

            Next

            With Me
                bi.Section = e
                ' Without this write-back the merged section would be lost, because bi is a copy.
                Pages(CurrentIndex) = bi
            End With

        End Sub

        Sub ExportWorkbook()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16167)
            My.Forms.frmExportStatus.Refresh()

            DateRangeHelper.Options.Workbook = New SLDocument

            My.Forms.frmExportStatus.pgbExportStatus.Visible = True
            My.Forms.frmExportStatus.pgbExportStatus.Value = 0
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16202)
            My.Forms.frmExportStatus.Refresh()

            '1) create the summary schedule
            WriteSectionSheet(0, Me.Section)

            '2) create the detail schedules
            Dim sheetNumber As Integer = 0   'created detail schedule count number
            For Each account As ScheduleModule.LedgerAccount In Me.Accounts

                My.Forms.frmExportStatus.pgbExportStatus.Value = 0
                My.Forms.frmExportStatus.pgbExportStatus.Refresh()

                My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16279) & _
                    sheetNumber + 1 & StringTable.ReadString(16296) & Me.Accounts.Count & StringTable.ReadString(12962) & account.Code

                My.Forms.frmExportStatus.Refresh()

                ' The increment comes before the call, so detail sheets are numbered 1 to N and
                ' sheet 0 stays the combined section.
                sheetNumber += 1
                WriteSectionSheet(sheetNumber, account)
            Next

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16305)
            My.Forms.frmExportStatus.Refresh()

            SetupSummarySheet()

            My.Forms.frmExportStatus.lblExportStatus.Text = StringTable.ReadString(16354)
            My.Forms.frmExportStatus.Refresh()

            ' This runs only after every other sheet exists, so the workbook is never left without
            ' a worksheet.
            Dim crT As Boolean = DateRangeHelper.Options.Workbook.DeleteWorksheet(StringTable.ReadString(16383))

            Dim oname As String = Pages(CurrentIndex).BaseName
            Dim fn As String = IO.Path.Combine(Pages(CurrentIndex).FolderPath, _
                                               oname + ".xlsx")
            ' Finds an unused name by trying BaseName.xlsx, then BaseName(1).xlsx,
            ' BaseName(2).xlsx and so on.
            Dim ii As Integer = 1
            While IO.File.Exists(fn)
                fn = IO.Path.Combine(Pages(CurrentIndex).FolderPath, _
                                               oname + "(" + ii.ToString() + ").xlsx")
                ii += 1
            End While

            ' Save before Dispose, because the document cannot be written after it is disposed.
            DateRangeHelper.Options.Workbook.SaveAs(fn)

            DateRangeHelper.Options.Workbook.Dispose()
            Dim ur As System.Diagnostics.Process = System.Diagnostics.Process.Start(StringTable.ReadString(16425), StringTable.ReadString(16444) + fn + StringTable.ReadString(16444))

        End Sub

        Sub WriteSectionSheet(sheetNumber As Integer, account As ScheduleModule.LedgerAccount)

            ' Keeps only the allowed characters of the code and at most 20 of them. The number
            ' prefix keeps sheet names distinct even when two filtered codes match or are empty.
            Dim filtered As String = ""
            Dim allowedChars As String = StringTable.ReadString(16447)
            For Each ch As Char In account.Code
                If allowedChars.Contains(ch) Then
                    filtered += ch
                End If
            Next

            Dim sheetName As String
            sheetName = (sheetNumber).ToString + StringTable.ReadString(6302) + _
                filtered.Substring(0, System.Math.Min(20, filtered.Length))
            Dim cadd As Boolean = DateRangeHelper.Options.Workbook.AddWorksheet(sheetName)
            Dim bb As Boolean = DateRangeHelper.Options.Workbook.SelectWorksheet(sheetName)
            ' Width and date format are set on columns 1 to 16 before ExportSchedule writes the
            ' rows.
            DateRangeHelper.Options.Workbook.SetColumnWidth(1, 16, 15.5)

            Dim scd As SLStyle = DateRangeHelper.Options.Workbook.CreateStyle()
            scd.FormatCode = DateRangeHelper.DefaultFormatCode
            DateRangeHelper.Options.Workbook.SetColumnStyle(1, 16, scd)

            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet
            DateRangeHelper.Options.Workbook = DateRangeHelper.Options.Workbook

            DateRangeHelper.ExportSchedule(account)

            ' Keeps the first 8 rows and the first 2 columns in view while scrolling.
            DateRangeHelper.Options.Workbook.FreezePanes(8, 2)

            Dim ppp As SLPageSettings = DateRangeHelper.Options.Workbook.GetPageSettings
            'setup the page
            ppp.ScalePage(1, 999)

            ppp.TopMargin = 0.5
            ppp.LeftMargin = 0.5
            ppp.RightMargin = 0.5
            ppp.BottomMargin = 0.5
            ppp.Orientation = Spreadsheet.OrientationValues.Landscape
            DateRangeHelper.Options.Workbook.SetPageSettings(ppp)

        End Sub

        Sub SetupSummarySheet()

            My.Forms.frmExportStatus.pgbExportStatus.Maximum = 120
            My.Forms.frmExportStatus.pgbExportStatus.Value = 0
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            Dim lTab As Boolean = DateRangeHelper.Options.Workbook.AddWorksheet(StringTable.ReadString(15256))
            Dim bb As Boolean = DateRangeHelper.Options.Workbook.SelectWorksheet(StringTable.ReadString(15256))

            ' The summary sheet is added last but moved to index 0 so it is the first tab.
            DateRangeHelper.Options.Workbook.MoveWorksheet(StringTable.ReadString(15256), 0)
            My.Forms.frmExportStatus.pgbExportStatus.Value = 20

            My.Forms.frmExportStatus.pgbExportStatus.Value = 19
            My.Forms.frmExportStatus.pgbExportStatus.Refresh()

            DateRangeHelper.Options.Workbook.SetColumnWidth(1, 8, 14.5)

            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Spreadsheet
            My.Forms.MainForm.PopulateDisclosures()

            Dim ppp As SLPageSettings = DateRangeHelper.Options.Workbook.GetPageSettings
            'setup the page
            ppp.ScalePage(1, 999)

            ppp.TopMargin = 0.5
            ppp.LeftMargin = 0.5
            ppp.RightMargin = 0.5
            ppp.BottomMargin = 0.5
            ppp.Orientation = Spreadsheet.OrientationValues.Landscape
            DateRangeHelper.Options.Workbook.SetPageSettings(ppp)

        End Sub

    End Structure

End Module
End Namespace
