' Handles termination-date, consideration and keyboard input on the lease edit form, plus hover
' and tooltip feedback over the amortization picture box. Accepted edits go to the current lease:
' each handler reads it from ScheduleModule.Portfolios, sets one field, assigns it back to the
' same slot and calls RefreshView. The shared _isUpdating flag makes guarded handlers return early
' while another handler is setting control values in code. Mouse moves snap a hover row position
' in DateRangeHelper and repaint the box. PaymentRow gathers the controls and numbers of one
' payment row.
Imports Accounting

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits System.Windows.Forms.Form

#Region " Variables and Such "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Clamps the date strictly inside the lease term, then stores it on the current lease.
    ''' Example: with begin 1 Jan and end 31 Dec, picking 1 Jan becomes 2 Jan and picking 31 Dec
    ''' becomes 30 Dec.
    ''' </summary>
    Private Sub ValidateTerminationDate(sender As Object, e As EventArgs) Handles dtpTerminationDate.ValueChanged
        If _isUpdating = True Then Exit Sub

        ' Setting Value raises ValueChanged again, which returns at once while _isUpdating is set,
        ' so a term too short to hold a date strictly inside it keeps the one moved date.
        _isUpdating = True
        ' Equality with the begin date is rejected too, because the test is <=.
        If dtpTerminationDate.Value <= dtpLeaseBeginDate.Value Then
            Beep()
            ToolTip_TerminationDate.Show("Termination Date cannot be before the start of the Lease.", dtpTerminationDate, 2000)
            dtpTerminationDate.Value = dtpLeaseBeginDate.Value.AddDays(1)
        ElseIf dtpTerminationDate.Value >= dtpLeaseEndDate.Value Then
            Beep()
            ToolTip_TerminationDate.Show("If a Sales-Type or Direct Financing lease termniates before the expiration date, it is treated as a new lease.  A Termination Date to match the original Lease Expiration Date is suggested.", dtpTerminationDate, 2000)
            dtpTerminationDate.Value = dtpLeaseEndDate.Value.AddDays(-1)
        End If
        ' The flag is cleared before the write-back, so the date is stored even when it was not
        ' clamped.
        _isUpdating = False

        ' The lease is looked up by the same index expression for both the read and the
        ' write-back, so both must resolve to the same lease.
        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        account.TerminationDate = dtpTerminationDate.Value
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
        RefreshView(True)

    End Sub

#Region " Text Boxes "

    ''' <summary>
    ''' Lets through digits, control keys such as Backspace, '.' and ','. A second '.' is refused,
    ''' so typing '.' into "12.5" does nothing. Commas are not limited.
    ''' </summary>
    Private Sub ConsiderationKeyPress(sender As Object, e As KeyPressEventArgs) Handles txtConsideration.KeyPress
        If _isUpdating = True Then Exit Sub

        If Char.IsNumber(e.KeyChar) = False AndAlso Char.IsControl(e.KeyChar) = False Then
            If e.KeyChar <> "." AndAlso e.KeyChar <> "," Then
                e.Handled = True
            End If
        End If

        If e.KeyChar = "." Then
            If txtConsideration.Text.Contains(".") Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub ConsiderationKeyDown(sender As Object, e As KeyEventArgs) Handles txtConsideration.KeyDown
        If _isUpdating = True Then Exit Sub

        ' Enter acts like Tab, and SuppressKeyPress keeps the Enter from going on as a keystroke.
        ' The modifications box and the date picker use the same pattern.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send("{tab}")
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the text with two fixed decimals and no group separators. Under a culture that uses
    ''' ',' for grouping, "1,250" becomes "1250.00".
    ''' </summary>
    Private Sub FormatConsideration(sender As Object, e As EventArgs) Handles txtConsideration.GotFocus
        If _isUpdating = True Then Exit Sub
        _isUpdating = True

        txtConsideration.Text = CDec(txtConsideration.Text).ToString("f")

        _isUpdating = False
    End Sub

    ''' <summary>
    ''' Empty text or a lone comma becomes "0.00". Other non-numeric text also becomes "0.00", with
    ''' a beep, and focus returns to the box.
    ''' </summary>
    Private Sub ValidateConsideration(sender As Object, e As EventArgs) Handles txtConsideration.LostFocus
        If _isUpdating = True Then Exit Sub

        If txtConsideration.Text = "" Or txtConsideration.Text = "," Then
            txtConsideration.Text = "0.00"
        End If

        If Not IsNumeric(txtConsideration.Text) Then
            Beep()
            txtConsideration.Text = "0.00"
            txtConsideration.Select()
        End If

        Dim account As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())

        ' VB converts the text to a number for this comparison. A stored 1250 and the text
        ' "1250.00" compare equal, so the view refreshes without marking the lease modified.
        If Convert.ToDouble(account.Consideration) = txtConsideration.Text Then
            RefreshView(False)
        Else
            account.Consideration = txtConsideration.Text
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = account
            ScheduleModule.MarkCurrentModified()
            RefreshView(True)
        End If

    End Sub

#End Region

#Region " Tooltips "

    Private Sub LeaseAmortMouseMove(sender As Object, e As MouseEventArgs) Handles pbLeaseAmort.MouseMove
        ' A Static local keeps its value between events, so repeated moves at the same point skip
        ' the repaint.
        Static lastLocation As Point
        If e.Location = lastLocation Then Exit Sub
        lastLocation = e.Location
        ' Int floors the ratio to snap Y to a row top. With a cell height of 20, Y = 47 gives
        ' 2.35, then 2, then 40.
        DateRangeHelper.HoverRowTop = Int(e.Location.Y / DateRangeHelper.CellSize.Height) * DateRangeHelper.CellSize.Height
        pbLeaseAmort.Refresh()
    End Sub

    Private Sub LeaseAmortMouseLeave(sender As Object, e As EventArgs) Handles pbLeaseAmort.MouseLeave
        ' Row tops computed from points inside the box are zero or more, so -100 matches none of
        ' them.
        DateRangeHelper.HoverRowTop = -100
        pbLeaseAmort.Refresh()
    End Sub

#End Region

    Private Sub frmEditLease_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Escape closes the form. Handled stops the key from being processed further.
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    Private Sub LeaseModificationsChanged(sender As Object, e As EventArgs) Handles cmbLeaseModifications.SelectedIndexChanged
    End Sub

    Private Sub LeaseModificationsKeyDown(sender As Object, e As KeyEventArgs) Handles cmbLeaseModifications.KeyDown
        If _isUpdating = True Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send("{tab}")
        End If
    End Sub

    Private Sub TerminationKeyDown(sender As Object, e As KeyEventArgs) Handles dtpTerminationDate.KeyDown
        If _isUpdating = True Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send("{tab}")
        End If
    End Sub

    Private Sub ShowGasbToolTip(sender As Object, e As EventArgs) Handles pnlLeaseType.MouseEnter
        ' Places the tip 2 pixels right of the panel's right edge, level with its top, for 2
        ' seconds.
        ToolTip_GASB.Show("Determined by GASB #87", pnlLeaseType, pnlLeaseType.Width + 2, 0, 2000)
    End Sub

    Private Sub HideGasbToolTip(sender As Object, e As EventArgs) Handles pnlLeaseType.MouseLeave
        ToolTip_GASB.Hide(pnlLeaseType)
    End Sub

    Private Sub ShowAmortToolTipOnce(sender As Object, e As EventArgs) Handles pbLeaseAmort.MouseEnter
        ' The Static counter limits the hint to the first two entries. From the third entry on,
        ' RemoveAll clears the tooltip.
        Static _tooltipShownCount As Integer = 0
        If _tooltipShownCount < 2 Then
            ToolTip_PBLeaseAmort.Show("To Modify Interest Rate or Payment Amount for this period, double-click on the line in this Lease Amortization.", pbLeaseAmort, 6000)
            _tooltipShownCount += 1
        Else
            ToolTip_PBLeaseAmort.RemoveAll()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' As a Structure, a copy duplicates the Committed numbers. The control fields still refer to
    ''' the same controls.
    ''' </summary>
    Private Structure PaymentRow
        Public InsertButton As System.Windows.Forms.Button
        Public DeleteButton As System.Windows.Forms.Button
        Public RepeatsFrame As System.Windows.Forms.Panel
        Public RepeatsPanel As System.Windows.Forms.Panel
        Public RepeatsTextBox As System.Windows.Forms.TextBox
        Public CommittedRepeats As Integer
        Public FrequencyPanel As System.Windows.Forms.Panel
        Public FrequencyComboBox As System.Windows.Forms.ComboBox
        Public FrequencyLabel As System.Windows.Forms.Label
        Public AmountFrame As System.Windows.Forms.Panel
        Public AmountPanel As System.Windows.Forms.Panel
        Public AmountTextBox As System.Windows.Forms.TextBox
        Public CommittedAmount As Decimal
        Public CurrencyLabel As System.Windows.Forms.Label
        Public StartDateCaption As System.Windows.Forms.Label
        Public StartDatePicker As System.Windows.Forms.DateTimePicker
        Public EndDateCaption As System.Windows.Forms.Label
        Public LastDateLabel As System.Windows.Forms.Label
    End Structure

End Class
End Namespace
