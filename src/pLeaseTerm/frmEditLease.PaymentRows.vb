' Event handlers for the payment-line controls on the lease edit form: a delete button that it
' also draws, a repeats box, a frequency list and an amount box. Each control's Tag is an index
' into both _paymentRows and the current lease's Payments. Changes are written back through
' ScheduleModule.Portfolios(CurrentPortfolioIndex).Leases(GetCurrentLeaseIndex()), then
' MarkCurrentModified and RefreshView(True) run. Every handler except the two tip handlers returns
' at once while _isUpdating is set. _repeatsTextBox and _activeTextBox hold whichever box last
' raised an event.
Imports Accounting
Imports System.Text.RegularExpressions

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits Form

    Private Sub ShowManualTip(sender As Object, e As EventArgs)
        Dim button = TryCast(sender, Button)
        ' A Static local in an instance method lives for as long as the form instance, so the tip
        ' appears on the first two calls only. Every later call runs RemoveAll instead.
        Static _manualTipCount As Integer = 0
        If _manualTipCount < 2 Then
            ToolTip_Manual.Show(StringTable.ReadString(6033), button, 6000)
            _manualTipCount += 1
        Else
            ' Both hints share ToolTip_Manual, so this also clears the tip from ShowDeleteTip.
            ToolTip_Manual.RemoveAll()
        End If
    End Sub

    Private Sub DeletePaymentRow(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        Dim button = TryCast(sender, Button)
        ' The Tag holds the index of this line in the current account's Payments.
        Dim rowIndex = CInt(button.Tag)
        ' Nothing changes unless the user answers Yes.
        Dim Result As Integer = MsgBox(StringTable.ReadString(6110), MsgBoxStyle.YesNo, StringTable.ReadString(6173))
        If Result = MsgBoxResult.Yes Then
            Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
            Dim lease As ScheduleModule.LedgerAccount = portfolio.Leases(ScheduleModule.GetCurrentLeaseIndex())
            ' RemoveAt moves every later line down one index, so Tags on later rows no longer
            ' match their lines. The refresh follows at once.
            lease.Payments.RemoveAt(rowIndex)
            ScheduleModule.MarkCurrentModified()
            RefreshView(True)
        End If
    End Sub

    Private Sub PaintDeleteButton(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        If _isUpdating Then Return
        Dim button = TryCast(sender, Button)
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        ' Bar sizes come from the button width alone. With Width 25 and Height 25, CInt(12.5)
        ' rounds to even and gives 12, and CInt(3.0) gives 3, which is bumped to 4.
        Dim barWidth = CInt(button.Width * 0.5)
        Dim barHeight As Integer = CInt(button.Width * 0.12)

        ' Make sure it's even
        If barWidth Mod 2 <> 0 Then barWidth += 1
        If barHeight Mod 2 <> 0 Then barHeight += 1

        ' Get the center point
        Dim leftEdge = CInt((button.Width - barWidth) / 2)
        Dim topEdge = CInt((button.Height - barHeight) / 2)

        Dim bar As New Rectangle(leftEdge, topEdge, barWidth, barHeight)

        Dim RectColor As Brush
        ' Both branches draw the same bar and differ only in brush, so a disabled button shows a
        ' gray bar.
        If button.Enabled = True Then
            RectColor = Brushes.Red
            e.Graphics.FillRectangle(RectColor, bar)
        Else
            RectColor = Brushes.Gray
            e.Graphics.FillRectangle(RectColor, bar)
        End If
    End Sub

    Private Sub ShowDeleteTip(sender As Object, e As EventArgs)
        Dim button = TryCast(sender, Button)
        ' This counter is separate from the one in ShowManualTip, but both tips share
        ' ToolTip_Manual.
        Static _deleteTipCount As Integer = 0
        If _deleteTipCount < 2 Then
            ToolTip_Manual.Show(StringTable.ReadString(6216), button, 6000)
            _deleteTipCount += 1
        Else
            ToolTip_Manual.RemoveAll()
        End If
    End Sub

    Private Sub FilterMonthsText(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        ' Stores the box so that other handlers, such as SelectMonthsText, act on it later.
        _repeatsTextBox = TryCast(sender, TextBox)

        ' Find the unit
        Dim row As PaymentRow = _paymentRows(CInt(_repeatsTextBox.Tag))

        ' Find the frame
        Dim frame As Panel = row.RepeatsFrame
        Dim nonDigits As New Regex(StringTable.ReadString(6291))
        ' Characters matching the pattern read from string 6291 are removed from the text.
        _repeatsTextBox.Text = nonDigits.Replace(_repeatsTextBox.Text, "")

        ' OrElse stops CDbl from seeing empty text. An empty or zero month count turns the repeats
        ' frame red.
        If _repeatsTextBox.Text = "" OrElse CDbl(_repeatsTextBox.Text) = 0 Then
            ' Change the background color of the panel
            frame.BackColor = Color.Red
        Else
            ' Change the background color of the panel
            frame.BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub MonthsKeyPress(sender As Object, e As KeyPressEventArgs)
        If _isUpdating Then Return
        ' Keeps digits and control keys such as Backspace. Anything else is dropped before it
        ' reaches the box.
        If Not (Char.IsNumber(e.KeyChar)) AndAlso Not (Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub MonthsKeyDown(sender As Object, e As KeyEventArgs)
        If _isUpdating Then Return
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Enter is swallowed, and the key sequence read from string 5719 is sent in its place.
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub CommitMonths(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _repeatsTextBox = TryCast(sender, TextBox)
        Dim Tag As Integer = CInt(_repeatsTextBox.Tag)

        ' Get the unit information
        Dim row As PaymentRow = _paymentRows(Tag)
        ' Records the value that ValidateMonths restores when the box is left empty or zero. CInt
        ' throws if the text is not numeric.
        row.CommittedRepeats = CInt(_repeatsTextBox.Text)
        ' The change is kept by assigning the row back into _paymentRows.
        _paymentRows(Tag) = row

        ' Queues SelectMonthsText on the box's message loop, so the selection runs after this
        ' event has finished.
        _repeatsTextBox.BeginInvoke(New Action(AddressOf SelectMonthsText))
    End Sub

    Private Sub SelectMonthsText()
        If _isUpdating Then Return
        ' Acts on whichever box last set _repeatsTextBox.
        _repeatsTextBox.SelectAll()
    End Sub

    Private Sub ValidateMonths(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _repeatsTextBox = TryCast(sender, TextBox)

        Dim Tag As Integer = CInt(_repeatsTextBox.Tag)

        ' An empty or zero entry beeps and restores the last committed value, so the stored count
        ' is never zero from here.
        If _repeatsTextBox.Text = "" OrElse CDbl(_repeatsTextBox.Text) = 0 Then
            Beep()
            _repeatsTextBox.Text = CStr(_paymentRows(Tag).CommittedRepeats)
        End If

        Dim payment As ScheduleModule.EntryLine = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(Tag)
        ' The lease is written and the view refreshed only when the count actually differs.
        ' Leaving the box without a change marks nothing as modified.
        If payment.Repeats <> CDbl(_repeatsTextBox.Text) Then

            payment.Repeats = CInt(_repeatsTextBox.Text)

            Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
            Dim lease As ScheduleModule.LedgerAccount = portfolio.Leases(ScheduleModule.GetCurrentLeaseIndex())
            ' The edited line is assigned back into Payments at the same index.
            lease.Payments(Tag) = payment

            ScheduleModule.MarkCurrentModified()
            'update totals when property has changed
            RefreshView(True)
        End If
    End Sub

    Private Sub FrequencyChanged(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        Dim combobox = TryCast(sender, ComboBox)
        Dim Tag As Integer = CInt(combobox.Tag)
        Dim result As ScheduleModule.Frequency
        ' Matches the shown text against the localized names. If no case matches, result keeps the
        ' enum's default value, its zero member.
        Select Case combobox.Text
            Case StringTable.ReadString(5500)
                result = ScheduleModule.Frequency.Daily
            Case StringTable.ReadString(5513)
                result = ScheduleModule.Frequency.Weekly
            Case StringTable.ReadString(5528)
                result = ScheduleModule.Frequency.Fortnightly
            Case StringTable.ReadString(1670)
                result = ScheduleModule.Frequency.Monthly
            Case StringTable.ReadString(5549)
                result = ScheduleModule.Frequency.Quarterly
            Case StringTable.ReadString(1687)
                result = ScheduleModule.Frequency.Yearly
        End Select

        Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease As ScheduleModule.LedgerAccount = portfolio.Leases(ScheduleModule.GetCurrentLeaseIndex())
        Dim payment As ScheduleModule.EntryLine = lease.Payments(Tag)
        ' An unchanged frequency leaves the lease unmodified and skips the refresh.
        If payment.Frequency = result Then
            'nothing has changed, return
        Else
            payment.Frequency = result
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(Tag) = payment
            ScheduleModule.MarkCurrentModified()
            'update totals when property has changed
            RefreshView(True)
        End If
    End Sub

    Private Sub FrequencyKeyDown(sender As Object, e As KeyEventArgs)
        If _isUpdating Then Return
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub AmountKeyPress(sender As Object, e As KeyPressEventArgs)
        If _isUpdating Then Return
        _activeTextBox = TryCast(sender, TextBox)
        ' Allows digits, control keys and the two characters read from strings 5747 and 6302.
        If Not (Char.IsNumber(e.KeyChar)) AndAlso Not (Char.IsControl(e.KeyChar)) AndAlso e.KeyChar <> (StringTable.ReadString(5747)) AndAlso e.KeyChar <> (StringTable.ReadString(6302)) Then
            e.Handled = True
        End If

        ' A second copy of the 5747 character is rejected when the box already holds one.
        If e.KeyChar = (StringTable.ReadString(5747)) Then
            If _activeTextBox.Text.Contains(StringTable.ReadString(5747)) Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub AmountKeyDown(sender As Object, e As KeyEventArgs)
        If _isUpdating Then Return
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub ValidateAmount(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _activeTextBox = TryCast(sender, TextBox)

        ' Find the unit
        Dim Tag As Integer = CInt(_activeTextBox.Tag)
        Dim frame As Panel = _paymentRows(Tag).AmountFrame

        ' Non-numeric text is cleaned with the string-6291 pattern unless its trimmed form equals
        ' string 6302.
        If Not (IsNumeric(_activeTextBox.Text)) Then
            If _activeTextBox.Text.Trim <> StringTable.ReadString(6302) Then
                Dim nonDigits As New Regex(StringTable.ReadString(6291))
                _activeTextBox.Text = nonDigits.Replace(_activeTextBox.Text, "")
            End If
        End If

        ' Non-numeric, empty or zero amounts mark the amount frame red.
        If IsNumeric(_activeTextBox.Text) AndAlso _activeTextBox.Text <> "" Then
            If CType(_activeTextBox.Text, Double) <> 0 Then
                frame.BackColor = SystemColors.Control
            Else
                ' Change the background color of the panel
                frame.BackColor = Color.Red
            End If
        Else
            ' Change the background color of the panel
            frame.BackColor = Color.Red
        End If
    End Sub

    Private Sub CommitAmount(sender As Object, e As EventArgs)
        If _isUpdating Then Return

        _activeTextBox = TryCast(sender, TextBox)

        Dim Tag As Integer = CInt(_activeTextBox.Tag)

        ' Each form instance shows the amount hint for the first two commits only.
        Static _amountTipCount As Integer = 0
        If _amountTipCount < 2 Then
            ToolTip_PaymentAmount.Show(StringTable.ReadString(6305), _activeTextBox, 5000)
            _amountTipCount += 1
        Else
            ToolTip_PaymentAmount.RemoveAll()
        End If

        Dim row As PaymentRow = _paymentRows(Tag)
        ' CDec throws on text that is not numeric. The row is assigned back so the committed
        ' amount is kept.
        row.CommittedAmount = CDec(_activeTextBox.Text)
        _paymentRows(Tag) = row
    End Sub

    Private Sub StripAmountFormatting(sender As Object, e As EventArgs)
        If _isUpdating Then Return

        _activeTextBox = TryCast(sender, TextBox)

        ' Removes every occurrence of string 6439 from the amount text.
        _activeTextBox.Text = _activeTextBox.Text.Replace(StringTable.ReadString(6439), "")
    End Sub
End Class
End Namespace
