' Event handlers on the lease edit form that push edits of the asset class, compounding period,
' lease begin and end dates, useful-life end date and payment rows into the current lease of the
' current portfolio. The value-change handlers return at once while _isUpdating is set and read
' the lease at Portfolios(CurrentPortfolioIndex).Leases(GetCurrentLeaseIndex()). When they change
' it, they store it back in that slot, then call MarkCurrentModified and RefreshView in that
' order. The two lease date handlers keep the begin date before the end date, recompute the
' useful-life end and pull any termination date inside the term. AddPaymentRow and
' PaintInsertButton take an insert button as sender: one reads the target row from its Tag, the
' other draws its plus sign.
Imports Accounting

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits System.Windows.Forms.Form

    Private _activeRowIndex As Integer

    ''' <summary>
    ''' Stores the trimmed combo text as the asset class only when it differs from the stored value,
    ''' so reselecting the same class neither marks the portfolio modified nor refreshes the view.
    ''' </summary>
    Private Sub SaveAssetClass(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAssetClass.SelectedValueChanged
        If _isUpdating Then Exit Sub
        ' The lease is fetched by portfolio and lease index and, after its fields change, assigned
        ' back to the same slot; the handlers below repeat this read, modify, write-back order
        ' before MarkCurrentModified and RefreshView.
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        If account.AssetClass <> Trim(cmbAssetClass.Text) Then
            account.AssetClass = Trim(cmbAssetClass.Text)
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
            ScheduleModule.MarkCurrentModified()
            RefreshView(False)
        End If
    End Sub

    ''' <summary>
    ''' Enter is swallowed and replaced by the keystrokes in string table entry 5719, so the key
    ''' itself never reaches the combo; the other KeyDown handlers below do the same.
    ''' </summary>
    Private Sub AssetClassKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbAssetClass.KeyDown
        If _isUpdating Then Exit Sub
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    ''' <summary>
    ''' Switches the stored compounding period between Monthly and Yearly by matching the combo text
    ''' against string table entries 1687 and 1670; text matching neither leaves the lease
    ''' untouched.
    ''' </summary>
    Private Sub CompoundingPeriodChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCompoundingPeriod.SelectedValueChanged
        If _isUpdating Then Exit Sub
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        If cmbCompoundingPeriod.Text = StringTable.ReadString(1687) Then
            ' A write happens only when the stored value is the opposite one, so picking the
            ' period already stored causes no modified flag and no refresh.
            If account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Monthly Then
                account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
                ScheduleModule.MarkCurrentModified()
                RefreshView(True)
            End If
        ElseIf cmbCompoundingPeriod.Text = StringTable.ReadString(1670) Then
            If account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly Then
                account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Monthly
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
                ScheduleModule.MarkCurrentModified()
                RefreshView(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The empty first branch makes the handler ignore every key while _isUpdating is set.
    ''' </summary>
    Private Sub CompoundingPeriodKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbCompoundingPeriod.KeyDown
        If _isUpdating Then
        ElseIf e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    ''' <summary>
    ''' Takes the new begin date and, when the end picker is not after it, moves the stored end date
    ''' to one day short of a year later; for example, begin 2024-03-15 with end 2024-03-01 gives an
    ''' end of 2025-03-14.
    ''' </summary>
    Private Sub LeaseBeginDateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpLeaseBeginDate.ValueChanged
        If _isUpdating Then Exit Sub
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        account.StartDate = dtpLeaseBeginDate.Value
        ' The comparison reads both pickers, not the stored dates, so it sees the begin value just
        ' chosen against the end value still shown.
        If dtpLeaseEndDate.Value <= dtpLeaseBeginDate.Value Then
            account.EndDate = dtpLeaseBeginDate.Value.AddYears(1).AddDays(-1)
        End If
        ' When useful life follows the lease term, its end copies the lease end, which may just
        ' have moved; otherwise it is rebuilt from the start date plus the years, months and days
        ' boxes, minus one day.
        If account.UsefulLifeIsLeaseTerm Then
            account.UsefulLifeEndDate = account.EndDate
        Else
            ' Example: start 2024-01-01 with 2 years, 6 months and 0 days reaches 2026-07-01, then
            ' 2026-06-30 after the final minus one day. CInt and CDbl throw on box text that is
            ' not numeric.
            Dim usefulLifeDate As DateTime = account.StartDate
            usefulLifeDate = usefulLifeDate.AddYears(CInt(txtUsefulLifeYears.Text))
            usefulLifeDate = usefulLifeDate.AddMonths(CInt(txtUsefulLifeMonths.Text))
            usefulLifeDate = usefulLifeDate.AddDays(CDbl(txtUsefulLifeDays.Text))
            usefulLifeDate = usefulLifeDate.AddDays(-1)
            account.UsefulLifeEndDate = usefulLifeDate
        End If
        ' A terminated lease keeps its termination date at least one day after the start.
        If account.IsTerminated Then
            If account.TerminationDate <= account.StartDate Then
                account.TerminationDate = account.StartDate.AddDays(1)
            End If
        End If
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    Private Sub LeaseBeginDateKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtpLeaseBeginDate.KeyDown
        If _isUpdating Then
        ElseIf e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    ''' <summary>
    ''' Mirrors LeaseBeginDateChanged. It stores the new end date and, if that date does not fall
    ''' after the begin picker, moves the stored start to one day after the same date a year
    ''' earlier; for example, end 2024-06-30 gives a start of 2023-07-01.
    ''' </summary>
    Private Sub LeaseEndDateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpLeaseEndDate.ValueChanged
        If _isUpdating Then Exit Sub
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        account.EndDate = dtpLeaseEndDate.Value
        If dtpLeaseEndDate.Value <= dtpLeaseBeginDate.Value Then
            account.StartDate = dtpLeaseEndDate.Value.AddYears(-1).AddDays(1)
        End If
        If account.UsefulLifeIsLeaseTerm Then
            account.UsefulLifeEndDate = account.EndDate
        Else
            ' Starts from the stored start date, which the check above may have moved, so the
            ' useful-life end follows the corrected start.
            Dim usefulLifeDate As DateTime = account.StartDate
            usefulLifeDate = usefulLifeDate.AddYears(CInt(txtUsefulLifeYears.Text))
            usefulLifeDate = usefulLifeDate.AddMonths(CInt(txtUsefulLifeMonths.Text))
            usefulLifeDate = usefulLifeDate.AddDays(CDbl(txtUsefulLifeDays.Text))
            usefulLifeDate = usefulLifeDate.AddDays(-1)
            account.UsefulLifeEndDate = usefulLifeDate
        End If
        ' A terminated lease keeps its termination date at least one day before the end.
        If account.IsTerminated Then
            If account.TerminationDate >= account.EndDate Then
                account.TerminationDate = account.EndDate.AddDays(-1)
            End If
        End If
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    ''' <summary>
    ''' Rejects a useful-life end on or before the lease begin date. It beeps, shows string table
    ''' entry 5901 in a tooltip for 2000 milliseconds, and resets the picker to the day after the
    ''' begin date before storing it.
    ''' </summary>
    Private Sub UsefulLifeEndDateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpUsefulLifeEndDate.ValueChanged
        If _isUpdating Then Exit Sub
        If dtpUsefulLifeEndDate.Value <= dtpLeaseBeginDate.Value Then
            Beep()
            ToolTip_UsefulLifeEndDate.Show( _
                StringTable.ReadString(5901), _
                dtpUsefulLifeEndDate, _
                2000)
            ' Assigning a different Value raises ValueChanged again, so this handler runs once
            ' more with the corrected date and stores it before the outer call goes on to store
            ' the same value.
            dtpUsefulLifeEndDate.Value = dtpLeaseBeginDate.Value.AddDays(1)
        End If
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        account.UsefulLifeEndDate = dtpUsefulLifeEndDate.Value
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    ''' <summary>
    ''' Same Enter handling as the other KeyDown handlers, attached here to the lease end picker's
    ''' KeyDown.
    ''' </summary>
    Private Sub UsefulLifeEndDateKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtpLeaseEndDate.KeyDown
        If _isUpdating Then
        ElseIf e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    ''' <summary>
    ''' Repeats expanding the schedule and rebuilding the payment summaries from it until
    ''' HasSummaryChanges reports none. It then writes the lease back, marks the portfolio modified
    ''' and refreshes, even when nothing was pending at the start.
    ''' </summary>
    Private Sub ResetPaymentSchedule(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSortAndMerge.Click
        If _isUpdating Then Exit Sub
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        While account.HasSummaryChanges()
            account.Schedule = account.ExpandSchedule()
            account.Payments = account.BuildSummaries()
        End While
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    ''' <summary>
    ''' Inserts a payment copied from a neighbouring row and dated one period after that row's last
    ''' date. The Tag picks the position: -1 appends after the last payment, 0 inserts at the front
    ''' copying row 0, and k from 1 to Count-1 inserts at k copying row k-1. With four payments, Tag
    ''' -1 copies row 3 and inserts at index 4.
    ''' </summary>
    Private Sub AddPaymentRow(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _isUpdating Then Exit Sub
        Dim button As Button = TryCast(sender, Button)
        Dim rowNumber As Integer = CInt(button.Tag)
        Dim pmt As ScheduleModule.EntryLine
        Dim newPmt As ScheduleModule.EntryLine
        Dim pmtIndex As Integer
        If rowNumber = -1 Then
            pmt = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments.Last()
            pmtIndex = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments.Count - 1
            rowNumber = pmtIndex + 1
        ElseIf rowNumber = 0 Then
            pmt = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(0)
            pmtIndex = 0
        Else
            If rowNumber <= ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments.Count - 1 Then
                pmt = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(rowNumber - 1)
                pmtIndex = rowNumber - 1
            End If
        End If
        newPmt.Repeats = pmt.Repeats
        newPmt.Frequency = pmt.Frequency
        ' The new date starts from the last-date label of the source row, so _paymentRows must
        ' line up index for index with Payments from the last refresh.
        newPmt.Date = CDate(_paymentRows(pmtIndex).LastDateLabel.Text)
        Dim rollForwardDay As Integer
        ' rollForwardDay is 0 when the date is the last day of its month and the day number
        ' otherwise: 2024-01-31 gives 0 and 2024-01-15 gives 15. The value goes to every
        ' AddMonthsClamped call below.
        If newPmt.Date.Day <> DateTime.DaysInMonth(newPmt.Date.Year, newPmt.Date.Month) Then
            rollForwardDay = newPmt.Date.Day
        Else
            rollForwardDay = 0
        End If
        ' Daily, weekly and fortnightly add 1, 7 and 14 days. The month-based frequencies call
        ' AddMonthsClamped once per month, three times for quarterly and twelve times for yearly.
        ' Any other frequency leaves the date equal to the source row's last date.
        Select Case newPmt.Frequency
            Case ScheduleModule.Frequency.Daily
                newPmt.Date = newPmt.Date.AddDays(1)
            Case ScheduleModule.Frequency.Weekly
                newPmt.Date = newPmt.Date.AddDays(7)
            Case ScheduleModule.Frequency.Fortnightly
                newPmt.Date = newPmt.Date.AddDays(14)
            Case ScheduleModule.Frequency.Monthly
                newPmt.Date = ScheduleModule.AddMonthsClamped(newPmt.Date, rollForwardDay)
            Case ScheduleModule.Frequency.Quarterly
                newPmt.Date = ScheduleModule.AddMonthsClamped(newPmt.Date, rollForwardDay)
                newPmt.Date = ScheduleModule.AddMonthsClamped(newPmt.Date, rollForwardDay)
                newPmt.Date = ScheduleModule.AddMonthsClamped(newPmt.Date, rollForwardDay)
            Case ScheduleModule.Frequency.Yearly
                For i As Integer = 1 To 12
                    newPmt.Date = ScheduleModule.AddMonthsClamped(newPmt.Date, rollForwardDay)
                Next
        End Select
        newPmt.Amount = pmt.Amount
        ' The payment goes straight into the indexed lease's Payments list. RefreshView then
        ' rebuilds the rows, so the new row is looked up by rowNumber only after the refresh, and
        ' its repeats box gets focus.
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments.Insert(rowNumber, newPmt)
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
        Dim insertedRow As PaymentRow = _paymentRows.Item(rowNumber)
        insertedRow.RepeatsTextBox.Select()
        pnlLeasePayments.Refresh()
    End Sub

    ''' <summary>
    ''' Draws a green plus sign centred on the button from two filled bars. Each bar is half the
    ''' button width long and 12% of it thick, with both sizes raised to an even pixel count.
    ''' </summary>
    Private Sub PaintInsertButton(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If _isUpdating Then Exit Sub
        Dim button As Button = TryCast(sender, Button)
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        Dim barLength As Integer = CInt(button.Width * 0.5)
        Dim barThickness As Integer = CInt(button.Width * 0.12)
        ' needs to be an even number for our lines to fully close
        If barLength Mod 2 <> 0 Then
            barLength = barLength + 1
        End If
        If barThickness Mod 2 <> 0 Then
            barThickness = barThickness + 1
        End If

        ' CInt rounds halves to even. For a 25 by 25 button, length 12 and thickness 3 raised to 4
        ' place the horizontal bar at (6, 10), sized 12 by 4, and the vertical bar at (10, 6),
        ' sized 4 by 12.
        Dim horizontalX As Integer = CInt((button.Width - barLength) / 2)
        Dim horizontalY As Integer = CInt((button.Height - barThickness) / 2)
        Dim verticalX As Integer = CInt((button.Width - barThickness) / 2)
        Dim verticalY As Integer = CInt((button.Height - barLength) / 2)
        Using brush As Drawing.Brush = New SolidBrush(System.Drawing.Color.FromArgb(40, 180, 85))
            e.Graphics.FillRectangle(brush, New Rectangle(horizontalX, horizontalY, barLength, barThickness))
            e.Graphics.FillRectangle(brush, New Rectangle(verticalX, verticalY, barThickness, barLength))
        End Using
    End Sub

End Class
End Namespace
