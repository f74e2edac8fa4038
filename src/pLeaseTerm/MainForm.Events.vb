' Runs the main form's event handling for a lease schedule: closing portfolios on exit, storing a
' portfolio's consolidation level from radio buttons, painting and sorting the lease grid, and
' adding, editing, copying and removing leases. All lease work goes through
' ScheduleModule.Portfolios at CurrentPortfolioIndex, and each grid row finds its lease through
' its Tag, which holds that lease's index in Leases. EditLease loads frmEditLease's _lease from
' CloneLease and, on Cancel, either writes _lease back or removes a lease that was just added.
' ShadeForm(True) and ShadeForm(False) must come in pairs, because the False call disposes the
' bitmaps the True call made. Most changes end with MarkCurrentModified and RefreshLayout, so the
' modified state and the display follow the data.
Imports Accounting

Namespace pLeaseTerm
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Plain snapshot of the form, made by ShadeForm(True) and shown briefly by ShadeForm(False)
    ''' before being disposed.
    ''' </summary>
    Private _shadeBitmap As Bitmap
    ''' <summary>
    ''' Second snapshot with a translucent black layer on it, which pbShade shows while a dialog is
    ''' open.
    ''' </summary>
    Private _shadeBitmapAlt As Bitmap

    ''' <summary>
    ''' Portfolios are closed one at a time until none remain. If any ClosePortfolio call returns False,
    ''' the form stays open and the remaining portfolios stay open.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Do/Loop While runs its body before testing, so this guard keeps ClosePortfolio from
        ' being called when nothing is open. The loop ends only when the count reaches zero or a
        ' call returns False.
        If ScheduleModule.Portfolios.Count > 0 Then
            Do
                ' With three portfolios open and the second call returning False, the loop stops
                ' after two calls and the form stays open.
                If Not ClosePortfolio() Then
                    e.Cancel = True
                    Exit Do
                End If
            Loop While ScheduleModule.Portfolios.Count <> 0
        End If
    End Sub

    Private Sub rbtCombinedReportOptions_CheckedChanged(sender As Object, e As EventArgs) Handles rbtCombinedDetail.CheckedChanged, rbtCombinedAnnually.CheckedChanged, rbtCombinedMonthly.CheckedChanged
        ' SuppressEvents lets code set the radio buttons without rewriting ConsolidatedLevel.
        If SuppressEvents Then
        Else
            ' This skips the change when no portfolio is open or the current portfolio has no leases. The
            ' picture is still refreshed below.
            If (ScheduleModule.Portfolios.Count > 0 AndAlso ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count > 0) Then
                If (rbtCombinedDetail.Checked) Then
                    ' The batch is read out, changed and written back into Portfolios, so the change is
                    ' stored even if ExportBatch is a structure.
                    Dim detailBatch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                    ' The detail option is stored as AdjustmentRule.None.
                    detailBatch.ConsolidatedLevel = ScheduleModule.AdjustmentRule.None
                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = detailBatch
                ElseIf (rbtCombinedMonthly.Checked) Then
                    Dim monthlyBatch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                    monthlyBatch.ConsolidatedLevel = ScheduleModule.AdjustmentRule.Monthly
                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = monthlyBatch
                Else
                    ' Among the three buttons that raise this handler, reaching here means the
                    ' annual one is checked, so Yearly is stored.
                    Dim yearlyBatch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                    yearlyBatch.ConsolidatedLevel = ScheduleModule.AdjustmentRule.Yearly
                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = yearlyBatch
                End If
            End If
            ' Repaints the combined amortization picture so that it matches the level just stored.
            pbCombinedAmort.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Draws each cell in full itself and then covers the row divider strip with the control
    ''' colour.
    ''' </summary>
    Private Sub grdLeases_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles grdLeases.CellPainting
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        Dim bounds As Rectangle = e.CellBounds
        Dim dividerHeight As Integer = 0

        ' Header cells have RowIndex -1, which has no entry in Rows, so their divider height stays
        ' 0 and no strip is drawn.
        If (e.RowIndex > -1) Then
            dividerHeight = dataGridView.Rows(e.RowIndex).DividerHeight
        End If

        ' Clipping to the cell keeps the default painting from spilling into neighbouring cells.
        e.Graphics.SetClip(bounds)
        e.Paint(bounds, DataGridViewPaintParts.All)
        e.Graphics.SetClip(e.CellBounds)

        If dividerHeight > 0 Then
            Dim backColor As Color
            If (e.RowIndex <> grdLeases.Rows.Count - 1) Then
                backColor = SystemColors.Control
            Else
                backColor = SystemColors.Control
            End If
            ' The strip starts one pixel above the divider and is two pixels taller. For a cell
            ' with Bottom 40 and a divider of 3, it starts at y 36 with height 5, and the clip
            ' trims it at the cell's edge.
            bounds = New Rectangle(bounds.Left, bounds.Bottom - dividerHeight - 1, bounds.Width, dividerHeight + 2)
            Using brush As SolidBrush = New SolidBrush(backColor)
                e.Graphics.FillRectangle(brush, bounds)
            End Using
        End If
        ' Handled stops the grid's own painting, which would otherwise draw over this.
        e.Handled = True
    End Sub

    Private Sub grdLeases_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles grdLeases.SortCompare

        ' Column names are looked up in StringTable. Text columns compare as strings, date columns
        ' as dates.
        Select Case e.Column.Name
            Case StringTable.ReadString(12740), StringTable.ReadString(12759), StringTable.ReadString(12768)
                e.SortResult = String.Compare(CStr(e.CellValue1), CStr(e.CellValue2))
            Case StringTable.ReadString(12789), StringTable.ReadString(12808), StringTable.ReadString(12823)
                e.SortResult = DateTime.Compare(CDate(e.CellValue1), CDate(e.CellValue2))
            Case StringTable.ReadString(12840)
                ' Cell values are compared directly with <, and any pair that is not less gives 1.
                If (e.CellValue1 < e.CellValue2) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 1
                End If
            Case StringTable.ReadString(12849)
                ' Sorts by the span in days between two other cells of the same row, read from the
                ' grid rather than from the event's values. DateDiff gives the later argument
                ' minus the earlier, so a row spanning 365 days gets -1 against one spanning 30,
                ' putting longer spans first in ascending order.
                If (DateDiff(DateInterval.Day, CDate(grdLeases.Rows(e.RowIndex1).Cells(StringTable.ReadString(12808)).Value), CDate(grdLeases.Rows(e.RowIndex1).Cells(StringTable.ReadString(12789)).Value)) > DateDiff(DateInterval.Day, CDate(grdLeases.Rows(e.RowIndex2).Cells(StringTable.ReadString(12808)).Value), CDate(grdLeases.Rows(e.RowIndex2).Cells(StringTable.ReadString(12789)).Value))) Then
                    e.SortResult = -1
                Else
                    e.SortResult = 1
                End If
        End Select
        ' Handled makes the grid use SortResult rather than its own comparison.
        e.Handled = True
    End Sub

    Private Sub grdLeases_SelectionChanged(sender As Object, e As EventArgs) Handles grdLeases.SelectionChanged
        ' Keeps the lease buttons' state in step with the current selection.
        UpdateLeaseButtons()
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        ' Each row's Tag holds its lease's index in Leases. Only the first selected row is
        ' edited.
        EditLease(CInt(grdLeases.Rows(grdLeases.SelectedRows(0).Index).Tag), False)
    End Sub

    Private Sub grdLeases_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdLeases.CellDoubleClick
        ' Double-clicking the header row (index -1) opens nothing.
        If (e.RowIndex > -1) Then
            EditLease(CInt(grdLeases.Rows(e.RowIndex).Tag), False)
        End If
    End Sub

    ' *************** Edit Lease *******************
    Private Sub EditLease(ByVal leaseTag As Integer, Optional cancelRemove As Boolean = False)
        ' Set first, because the clone, the write-back and the removal below all read
        ' GetCurrentLeaseIndex.
        ScheduleModule.SetCurrentLeaseIndex(leaseTag)

        My.Forms.frmEditLease._lease = ScheduleModule.CloneLease(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()))

        ShadeForm(True)
        ' With cancelRemove True (the call from btnNew), Cancel removes the lease just added, so
        ' no empty lease is left behind. Otherwise the dialog's _lease is stored at the current
        ' index.
        If (My.Forms.frmEditLease.ShowDialog() = DialogResult.Cancel) Then
            If (cancelRemove = True) Then
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).RemoveLeaseAt(ScheduleModule.GetCurrentLeaseIndex())
                ScheduleModule.MarkCurrentModified()
                RefreshLayout()
            Else
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = My.Forms.frmEditLease._lease
                RefreshLayout()
            End If
        Else
            ' Any result other than Cancel marks the portfolio modified and selects the lease.
            ScheduleModule.MarkCurrentModified()
            SelectLease(ScheduleModule.GetCurrentLeaseIndex(), True)
        End If

        ' Rows are matched by Tag, not by position, because sorting can put a lease's row
        ' anywhere. The matching row becomes current and selected, and every other row is cleared.
        Dim numRows As Integer = grdLeases.Rows.Count - 1
        For currentRowIndex As Integer = 0 To numRows
            If (grdLeases.Rows(currentRowIndex).Tag = leaseTag) Then
                grdLeases.CurrentCell = grdLeases(0, currentRowIndex)
                grdLeases.Rows(currentRowIndex).Selected = True
            Else
                grdLeases.Rows(currentRowIndex).Selected = False
            End If
        Next
        ' Unshading waits until the selection is restored, and it pairs with ShadeForm(True)
        ' above.
        ShadeForm(False)
        grdLeases.Focus()
    End Sub

    Private Sub ShadeForm(Optional shade As Boolean = False)
        If (shade) Then
            _shadeBitmap = New Bitmap(Me.Bounds.Size.Width, Me.Bounds.Size.Height)
            _shadeBitmapAlt = New Bitmap(Me.Bounds.Size.Width, Me.Bounds.Size.Height)

            Me.DrawToBitmap(_shadeBitmap, New Rectangle(Point.Empty, Me.Bounds.Size))
            Me.DrawToBitmap(_shadeBitmapAlt, New Rectangle(Point.Empty, Me.Bounds.Size))

            Using G As Graphics = Graphics.FromImage(_shadeBitmapAlt)
                ' Alpha 50 out of 255 darkens the copy by about a fifth.
                Dim shadeBrush As SolidBrush = New SolidBrush(Color.FromArgb(50, Color.Black))
                G.FillRectangle(shadeBrush, New Rectangle(Point.Empty, _shadeBitmapAlt.Size))
                shadeBrush.Dispose()
            End Using

            pbShade.Size = Me.Bounds.Size
            ' Bounds.Location is the window's outer corner on screen. Subtracting the screen point
            ' of the client origin gives a negative offset, such as (-8, -31) for an 8-pixel
            ' border and a 31-pixel title bar, so the full-window snapshot lines up with the
            ' frame.
            pbShade.Location = (Me.Bounds.Location - CType(Me.PointToScreen(Point.Empty), Size))
            pbShade.Image = _shadeBitmapAlt
            pbShade.BringToFront()
            pbShade.Visible = True
            pbShade.Refresh()
        Else
            ' The plain snapshot is swapped in and painted before the box is hidden, and then both
            ' bitmaps are disposed. Because of this, the next ShadeForm(True) has to create new
            ' ones.
            pbShade.Image = _shadeBitmap
            pbShade.Refresh()
            pbShade.Visible = False
            _shadeBitmap.Dispose()
            _shadeBitmapAlt.Dispose()
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Dim selectedLease As Integer
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).AddLease()
        ' AddLease appends, so the new lease is the last index.
        selectedLease = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count - 1
        ' cancelRemove True means that cancelling the dialog deletes this new lease.
        EditLease(selectedLease, True)
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' A 10-pixel margin. For a client width of 800, pnlLeases is 780 wide at x 10, and
        ' grdLeases is 760 wide.
        Dim leftright As Integer = 10

        pnlPortfolio.Left = leftright
        pnlPortfolio.Width = ClientSize.Width - pnlPortfolio.Left - leftright

        ' The panel starts one pixel above the button's bottom edge, so the two overlap.
        pnlLeases.Top = btnListOfLeases.Top + btnListOfLeases.Height - 1
        pnlLeases.Left = leftright
        pnlLeases.Width = ClientSize.Width - pnlLeases.Left - leftright
        pnlLeases.Height = ClientSize.Height - leftright - pnlLeases.Top

        grdLeases.Left = leftright
        grdLeases.Width = pnlLeases.Width - (leftright * 2)
        grdLeases.Height = pnlLeases.Height - grdLeases.Top - leftright

        ' Both display panels take pnlLeases' place and size, so all three fill the same area.
        pnlDisplayCombinedAmort.Location = pnlLeases.Location
        pnlDisplayDisclosures.Location = pnlLeases.Location
        pnlDisplayCombinedAmort.Size = pnlLeases.Size
        pnlDisplayDisclosures.Size = pnlLeases.Size

        lblCombinedAmortizationReport.Top = leftright
        ' Centres the label in its parent. CInt rounds halves to even, so (781 - 200) / 2 = 290.5
        ' gives 290.
        lblCombinedAmortizationReport.Left = CInt((lblCombinedAmortizationReport.Parent.Width - lblCombinedAmortizationReport.Width) / 2)

        pnlCombinedAmort.Top = lblCombinedAmortizationReport.Top + lblCombinedAmortizationReport.Height + leftright
        pnlCombinedAmort.Left = leftright
        pnlCombinedAmort.Width = pnlDisplayCombinedAmort.Width - pnlCombinedAmort.Left - leftright
        pnlCombinedAmort.Height = pnlDisplayCombinedAmort.Height - pnlCombinedAmort.Top - leftright

        lblDisclosures.Top = leftright
        lblDisclosures.Left = CInt((lblDisclosures.Parent.Width - lblDisclosures.Width) / 2)

        pnlDisclosures.Top = lblDisclosures.Top + lblDisclosures.Height + leftright
        pnlDisclosures.Left = leftright
        pnlDisclosures.Width = pnlDisplayDisclosures.Width - pnlDisclosures.Left - leftright
        pnlDisclosures.Height = pnlDisplayDisclosures.Height - pnlDisclosures.Top - leftright

        RefreshLayout()
    End Sub

    Private Sub NewPortfolio()
        ' After the portfolio is added, the name box gets focus with its text selected, so typing
        ' replaces it.
        ScheduleModule.AddPortfolio()
        btnListOfLeases.PerformClick()
        txtPortfolioName.Select()
        txtPortfolioName.SelectAll()

        ' initialize lease index
        SelectLease(-1, True)
    End Sub

    Private Sub OpenPortfolio()
        ' Runs before the dialog is shown, so it happens even if the user then cancels.
        CloseSinglePortfolio()
        ' Clearing FileName stops the dialog from preselecting the previous file.
        frmFileOpen.FileName = ""
        frmFileOpen.Filter = StringTable.ReadString(9731)
        Dim result As DialogResult = frmFileOpen.ShowDialog() ' starts open filedialog box
        If result = DialogResult.OK Then
            ProjectFile.Open(frmFileOpen.FileName)
            ' initialize lease index
            SelectLease(-1, True)
            btnListOfLeases.PerformClick()
            RefreshLayout()
        End If
        ' The dialog is disposed after every use, whether or not a file was opened.
        frmFileOpen.Dispose()
    End Sub

    Private Sub btnNewPortfolio_Click(sender As Object, e As EventArgs) Handles btnNewPortfolio.Click
        NewPortfolio()
    End Sub

    Private Sub btnOpenPortfolio_Click(sender As Object, e As EventArgs) Handles btnOpenPortfolio.Click
        OpenPortfolio()
    End Sub

    Private Sub btnSavePortfolio_Click(sender As Object, e As EventArgs) Handles btnSavePortfolio.Click
        SavePortfolio(False)
    End Sub

    Private Sub btnSavePortfolioAs_Click(sender As Object, e As EventArgs) Handles btnSavePortfolioAs.Click
        SavePortfolio(True)
    End Sub

    Private Sub btnClosePortfolio_Click(sender As Object, e As EventArgs) Handles btnClosePortfolio.Click
        ' The returned Boolean is ignored here, unlike in FormClosing.
        ClosePortfolio()
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Dim textMsg As String = ""
        ' The opening text is chosen by whether one row or several are selected, and each selected
        ' lease's name is then appended.
        If (grdLeases.SelectedRows.Count = 1) Then
            textMsg = StringTable.ReadString(12868)
        Else
            textMsg = StringTable.ReadString(12913)
        End If
        For currentIndex As Integer = grdLeases.SelectedRows.Count - 1 To 0 Step -1
            textMsg += StringTable.ReadString(8043) + ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(CInt(grdLeases.Rows(grdLeases.SelectedRows(currentIndex).Index).Tag)).LeaseName + StringTable.ReadString(12962)
        Next
        If MsgBox(textMsg, vbYesNo) = vbYes Then
            ' Indices are walked from highest to lowest, so removing one never shifts the indices
            ' of leases still to be checked. For leases 0 to 6 with rows 2 and 5 selected, 5 goes
            ' first and 2 stays valid, and the row Tags still match.
            For leaseIndex As Integer = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count - 1 To 0 Step -1
                Dim numRows As Integer = grdLeases.Rows.Count - 1
                For currentIndex As Integer = 0 To numRows
                    If (grdLeases.Rows(currentIndex).Tag = leaseIndex) Then
                        If (grdLeases.Rows(currentIndex).Selected) Then
                            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).RemoveLeaseAt(leaseIndex)
                        End If
                        Exit For
                    End If
                Next
            Next
            ' Runs whenever the user answers yes.
            ScheduleModule.MarkCurrentModified()
            RefreshLayout()
        End If
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        ' Each selected lease is cloned, renamed and appended to the end of Leases.
        For currentIndex As Integer = grdLeases.SelectedRows.Count - 1 To 0 Step -1
            Dim copiedLease As ScheduleModule.LedgerAccount = ScheduleModule.CloneLease(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(CInt(grdLeases.Rows(grdLeases.SelectedRows(currentIndex).Index).Tag)))
            ' The copy gets a prefix on its LeaseName so it can be told apart from its source.
            copiedLease.LeaseName = StringTable.ReadString(12967) + copiedLease.LeaseName
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Add(copiedLease)
            ' The copy just appended sits at index Count - 1.
            SelectLease(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count - 1, False)
        Next
        ScheduleModule.MarkCurrentModified()
        RefreshLayout()
    End Sub

    Private Sub pbCombinedAmort_LocationChanged(sender As Object, e As EventArgs) Handles pbCombinedAmort.LocationChanged
        ' Repaints the picture whenever it moves, such as when its panel scrolls.
        pbCombinedAmort.Refresh()
    End Sub
End Class
End Namespace
