' Event handlers for a lease-editing form that write each user edit straight into the current
' lease, which is found through ScheduleModule.Portfolios, CurrentPortfolioIndex and
' GetCurrentLeaseIndex. Payment, date, checkbox and termination edits read the record, change it,
' store it back, then call RefreshView. Most handlers exit early while the shared _isUpdating flag
' is set, so programmatic updates of the controls do not write back into the model. Term and
' useful-life text boxes are range-checked on Validating, and their Validated events recompute the
' end-date pickers. The amortization picture is drawn on Paint by DateRangeHelper, and the
' reporting-level, move and resize handlers only trigger a repaint.
Imports Accounting

Namespace pLeaseTerm
Partial Class frmEditLease
    Inherits System.Windows.Forms.Form

    Private Sub LeaseTextBoxValidated(sender As Object, e As EventArgs)
        If _isUpdating Then Exit Sub
        ' The box that raised the event is kept in _activeTextBox; the row index is then read from
        ' its Tag, so each payment box must carry an integer Tag.
        _activeTextBox = TryCast(sender, TextBox)
        Dim rowIndex As Integer = CInt(_activeTextBox.Tag)
        ' Non-numeric or zero amounts are replaced by the row's last committed amount. The
        ' row index comes from the control's Tag.
        If Not IsNumeric(_activeTextBox.Text) OrElse CDbl(_activeTextBox.Text) = 0 Then
            Beep()
            _activeTextBox.Text = CStr(_paymentRows(rowIndex).CommittedAmount)
        End If
        ' The payment entry is read, changed and then stored back into the Payments list, so the
        ' edit reaches the shared model.
        Dim entry As ScheduleModule.EntryLine = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(rowIndex)
        ' Comparing as Double avoids a write when the user retypes the same value, for example
        ' "100" against 100.00. Only a real change stores the amount as Decimal, marks the lease
        ' modified and passes True to RefreshView.
        If Not (CDbl(entry.Amount) = CDbl(_activeTextBox.Text)) Then
            entry.Amount = CDec(_activeTextBox.Text)
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(rowIndex) = entry
            ScheduleModule.MarkCurrentModified()
            RefreshView(True)
        Else
            RefreshView(False)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the amount handler, any value change is written and marked modified without comparing
    ''' to the old date. The row comes from the picker's Tag.
    ''' </summary>
    Private Sub DatePickerValueChanged(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        Dim picker As DateTimePicker = TryCast(sender, DateTimePicker)
        Dim rowIndex As Integer = CInt(picker.Tag)
        Dim entry As ScheduleModule.EntryLine = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(rowIndex)
        entry.Date = picker.Value
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(rowIndex) = entry
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    Private Sub HandleEnterKeyDown(sender As Object, e As KeyEventArgs)
        If _isUpdating Then Exit Sub
        ' Enter is suppressed so the text box never receives it. In its place, keystrokes read
        ' from string table entry 5719 are sent to the form.
        If e.KeyCode = Keys.Return Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub PaintAmortChart(sender As Object, e As PaintEventArgs) Handles pbLeaseAmort.Paint
        ' The shared DateRangeHelper.Options are set up for screen output on this paint's
        ' Graphics. That Graphics is only valid during the Paint event, so the options must be set
        ' again on every paint.
        DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen
        DateRangeHelper.Options.Canvas = e.Graphics
        DateRangeHelper.Options.Canvas.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        ' With no portfolios or no accounts there is nothing to draw, and the picture stays blank.
        If ScheduleModule.Portfolios.Count > 0 Then
            If ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count > 0 Then
                DateRangeHelper.ExportSchedule(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()))
            End If
        End If
    End Sub

    ''' <summary>
    ''' All three radio buttons share this handler, and CheckedChanged fires for the button being
    ''' unchecked as well as the one being checked. Both calls read the current Checked states, so
    ''' they store the same level. The Else branch covers rbtLeaseAnnually and the case where no
    ''' button is checked.
    ''' </summary>
    Private Sub ReportingLevelChanged(sender As Object, e As EventArgs) Handles rbtLeaseDetail.CheckedChanged, rbtLeaseAnnually.CheckedChanged, rbtLeaseMonthly.CheckedChanged
        If _isUpdating Then Exit Sub
        If ScheduleModule.Portfolios.Count > 0 AndAlso ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases.Count > 0 Then
            If rbtLeaseDetail.Checked Then
                ' The portfolio is read, its LeaseLevel changed, and then it is stored back into
                ' Portfolios so the change takes effect.
                Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                batch.LeaseLevel = ScheduleModule.AdjustmentRule.None
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
            ElseIf rbtLeaseMonthly.Checked Then
                Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                batch.LeaseLevel = ScheduleModule.AdjustmentRule.Monthly
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
            Else
                Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                batch.LeaseLevel = ScheduleModule.AdjustmentRule.Yearly
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
            End If
        End If
        ' The repaint runs even when there is no lease; PaintAmortChart then draws nothing.
        pbLeaseAmort.Refresh()
    End Sub

    Private Sub RefreshAmortPicture(sender As Object, e As EventArgs) Handles pbLeaseAmort.LocationChanged
        pbLeaseAmort.Refresh()
    End Sub

    Private Sub LayoutLeaseControls(sender As Object, e As EventArgs) Handles Me.Resize
        ' Both panels are inset by the 10 pixel margin on each side. For example, a client width
        ' of 800 gives panels 780 wide starting at x = 10. The amortization panel fills the height
        ' below the reporting-level group, less two margins.
        Dim margin As Integer = 10
        pnlLeasePayments.Left = margin
        pnlLeasePayments.Width = ClientSize.Width - margin - margin
        grpLeaseReportingLevel.Left = margin
        pnlDisplayLeaseAmort.Top = grpLeaseReportingLevel.Top + grpLeaseReportingLevel.Height + margin
        pnlDisplayLeaseAmort.Left = margin
        pnlDisplayLeaseAmort.Width = ClientSize.Width - margin - margin
        pnlDisplayLeaseAmort.Height = ClientSize.Height - pnlDisplayLeaseAmort.Top - margin - margin
        ' The inner panel sits 1 pixel inside the outer panel's client area on every side, hence
        ' the offset of 1 and the size reduced by 2.
        pnlLeaseAmortNew.Top = 1
        pnlLeaseAmortNew.Left = 1
        pnlLeaseAmortNew.Width = pnlDisplayLeaseAmort.ClientSize.Width - 2
        pnlLeaseAmortNew.Height = pnlDisplayLeaseAmort.ClientSize.Height - 2
        pbLeaseAmort.Refresh()
    End Sub

    ''' <summary>
    ''' Control characters such as Backspace pass through, and every other non-numeric key is
    ''' dropped. Only the lease-term days box is wired to this filter.
    ''' </summary>
    Private Sub AcceptDigitsOnly(sender As Object, e As KeyPressEventArgs) Handles txtLeaseTermDays.KeyPress
        If _isUpdating Then Return
        If Not Char.IsControl(e.KeyChar) Then
            If Not Char.IsNumber(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub LeaseTermMonthsValidating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtLeaseTermMonths.Validating
        ' Months must lie in 0 to 11. Cancelling keeps focus in the box, so the Validated handler
        ' that recomputes the end date does not run. Empty text becomes "0" so that later numeric
        ' conversions have a value.
        If txtLeaseTermMonths.Text <> "" Then
            If Not (CDbl(txtLeaseTermMonths.Text) >= 0 And CDbl(txtLeaseTermMonths.Text) < 12) Then
                e.Cancel = True
                txtLeaseTermMonths.SelectAll()
                Beep()
            End If
        Else
            txtLeaseTermMonths.Text = "0"
        End If
    End Sub

    Private Sub UsefulLifeMonthsValidating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtUsefulLifeMonths.Validating
        If txtUsefulLifeMonths.Text <> "" Then
            ' Same 0 to 11 month rule as the lease-term months box.
            If Not (CDbl(txtUsefulLifeMonths.Text) >= 0 And CDbl(txtUsefulLifeMonths.Text) < 12) Then
                e.Cancel = True
                txtUsefulLifeMonths.SelectAll()
                Beep()
            End If
        Else
            txtUsefulLifeMonths.Text = "0"
        End If
    End Sub

    Private Sub LeaseTermDaysValidating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtLeaseTermDays.Validating
        If txtLeaseTermDays.Text <> "" Then
            ' Days must lie in 0 to 30; for example, 31 is rejected and the text is selected for
            ' retyping.
            If Not (CDbl(txtLeaseTermDays.Text) >= 0 And CDbl(txtLeaseTermDays.Text) < 31) Then
                e.Cancel = True
                txtLeaseTermDays.SelectAll()
                Beep()
            End If
        Else
            txtLeaseTermDays.Text = "0"
        End If
    End Sub

    Private Sub UsefulLifeDaysValidating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtUsefulLifeDays.Validating
        If txtUsefulLifeDays.Text <> "" Then
            ' Same 0 to 30 day rule as the lease-term days box.
            If Not (CDbl(txtUsefulLifeDays.Text) >= 0 And CDbl(txtUsefulLifeDays.Text) < 31) Then
                e.Cancel = True
                txtUsefulLifeDays.SelectAll()
                Beep()
            End If
        Else
            txtUsefulLifeDays.Text = "0"
        End If
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ConfirmClose(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user is checked. The current lease is compared with the
        ' _lease snapshot: if nothing differs the result is OK. Otherwise Yes keeps the changes as
        ' OK, No returns Cancel, and Cancel keeps the form open.
        If e.CloseReason = CloseReason.UserClosing Then
            If ScheduleModule.AreLeasesEqual(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()), _lease) Then
                DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                Select Case MsgBox(StringTable.ReadString(6442), MsgBoxStyle.YesNoCancel)
                    Case MsgBoxResult.Yes
                        DialogResult = System.Windows.Forms.DialogResult.OK
                    Case MsgBoxResult.No
                        DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler has no _isUpdating guard, so a change to the box made by code also writes the
    ''' lease and marks it modified. Unchecking leaves UsefulLifeEndDate at its last value.
    ''' </summary>
    Private Sub EqualToLeaseTermChanged(sender As Object, e As EventArgs) Handles chkEqualToLeaseTerm.CheckedChanged
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        If chkEqualToLeaseTerm.Checked Then
            ' Tying the useful life to the lease term copies the lease end date into UsefulLifeEndDate.
            account.UsefulLifeIsLeaseTerm = True
            account.UsefulLifeEndDate = account.EndDate
        Else
            account.UsefulLifeIsLeaseTerm = False
        End If
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        ScheduleModule.MarkCurrentModified()
        RefreshView(True)
    End Sub

    Private Sub UpdateLeaseEndDate(sender As Object, e As EventArgs) Handles txtLeaseTermYears.Validated, txtLeaseTermMonths.Validated, txtLeaseTermDays.Validated
        ' The end date is the begin date plus the years, months and days, minus one day, so the
        ' term includes its first day. For example, a term of 1 year, 0 months and 0 days starting
        ' on the 1st of a month ends on the last day of the previous month one year later.
        Dim endDate As DateTime = dtpLeaseBeginDate.Value
        endDate = endDate.AddYears(CInt(txtLeaseTermYears.Text))
        endDate = endDate.AddMonths(CInt(txtLeaseTermMonths.Text))
        endDate = endDate.AddDays(CDbl(txtLeaseTermDays.Text))
        endDate = endDate.AddDays(-1)
        dtpLeaseEndDate.Value = endDate
    End Sub

    Private Sub SelectLeaseTextOnEnter(sender As Object, e As EventArgs) Handles txtLeaseTermYears.Enter, txtLeaseTermMonths.Enter, txtLeaseTermDays.Enter
        ' Selecting all the text on entry lets typing replace the value instead of adding to it.
        Dim box As TextBox = DirectCast(sender, TextBox)
        box.SelectAll()
    End Sub

    Private Sub UpdateUsefulLifeEndDate(sender As Object, e As EventArgs) Handles txtUsefulLifeDays.Validated, txtUsefulLifeMonths.Validated, txtUsefulLifeYears.Validated
        ' Unlike the lease term, the one-day reduction and the days are skipped when years, months
        ' and days are all zero, which leaves the end date on the begin date. For example, 2
        ' years, 0 months and 0 days gives begin + 2 years - 1 day.
        Dim endDate As DateTime = dtpLeaseBeginDate.Value
        endDate = endDate.AddYears(CInt(txtUsefulLifeYears.Text))
        endDate = endDate.AddMonths(CInt(txtUsefulLifeMonths.Text))
        If Not (CDbl(txtUsefulLifeYears.Text) = 0 AndAlso CDbl(txtUsefulLifeMonths.Text) = 0 AndAlso CDbl(txtUsefulLifeDays.Text) = 0) Then
            endDate = endDate.AddDays(CDbl(txtUsefulLifeDays.Text) - 1)
        End If
        dtpUsefulLifeEndDate.Value = endDate
    End Sub

    Private Sub SelectUsefulLifeTextOnEnter(sender As Object, e As EventArgs) Handles txtUsefulLifeDays.Enter, txtUsefulLifeMonths.Enter, txtUsefulLifeYears.Enter
        Dim box As TextBox = DirectCast(sender, TextBox)
        box.SelectAll()
    End Sub

    Private Sub UsefulLifeEndDateValidating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dtpUsefulLifeEndDate.Validating
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        ' The useful-life end must be strictly after the lease StartDate; an equal date is
        ' rejected too. The tooltip text comes from string table entry 6527 and shows for 2000 ms.
        If Not (DateTime.Compare(dtpUsefulLifeEndDate.Value, account.StartDate) > 0) Then
            e.Cancel = True
            Beep()
            ToolTip_UsefulLifeEndDate.Show(StringTable.ReadString(6527), dtpUsefulLifeEndDate, 2000)
        End If
    End Sub

    Private Sub SuppressMouseWheel(sender As Object, e As MouseEventArgs) Handles cmbCompoundingPeriod.MouseWheel, cmbAssetClass.MouseWheel, cmbLeaseType.MouseWheel
        ' Marking the wheel event as handled stops the wheel from changing the selection in these
        ' combo boxes while the user scrolls the form.
        Dim args As HandledMouseEventArgs = DirectCast(e, HandledMouseEventArgs)
        args.Handled = True
    End Sub

    Private Sub TerminateLeaseChanged(sender As Object, e As EventArgs) Handles chkTerminateLease.CheckedChanged
        If _isUpdating Then Exit Sub
        ' Setting _isUpdating during the change stops the other guarded handlers from writing into
        ' the model meanwhile. It is cleared before RefreshView runs.
        _isUpdating = True
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        If chkTerminateLease.Checked Then
            account.IsTerminated = True
            ' When the account is not open, the termination window ends at whichever is later,
            ' EndDate or UsefulLifeEndDate. When it is open, only EndDate counts.
            Dim lastDate As DateTime = account.EndDate
            ' When UsefulLifeIsLeaseTerm is False, lastDate becomes the later of EndDate and
            ' UsefulLifeEndDate. When it is True, only EndDate is used.
            If Not account.UsefulLifeIsLeaseTerm Then
                If DateTime.Compare(lastDate, account.UsefulLifeEndDate) < 0 Then
                    lastDate = account.UsefulLifeEndDate
                End If
            End If
            ' Today is used only when it lies strictly between StartDate and lastDate. For
            ' example, a lease that began last year and ends next year terminates today, while a
            ' lease that has already ended, or not yet started, terminates on lastDate. Unchecking
            ' keeps the old TerminationDate.
            If DateTime.Compare(DateTime.Today, account.StartDate) > 0 And DateTime.Compare(DateTime.Today, lastDate) < 0 Then
                account.TerminationDate = DateTime.Today
            Else
                account.TerminationDate = lastDate
            End If
        Else
            account.IsTerminated = False
        End If
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        _isUpdating = False
        RefreshView(True)
    End Sub
End Class
End Namespace
