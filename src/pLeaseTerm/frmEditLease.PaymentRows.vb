Imports Accounting
Imports System.Text.RegularExpressions

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits Form

    Private Sub ShowManualTip(sender As Object, e As EventArgs)
        Dim ExampleButton = TryCast(sender, Button)
        ' A Static local keeps its count for the life of this form instance, so the hint is shown
        ' at most twice and then the tooltip is cleared.
        Static _manualTipCount As Integer = 0
        If _manualTipCount < 2 Then
            ToolTip_Manual.Show(StringTable.ReadString(6033), ExampleButton, 6000)
            _manualTipCount += 1
        Else
            ' Both hints share ToolTip_Manual, so this also clears the tip from ShowSecondTip.
            ToolTip_Manual.RemoveAll()
        End If
    End Sub

    Private Sub DeleteEntry(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        Dim ExampleButton = TryCast(sender, Button)
        ' The Tag holds the index of this line in the current account's Payments.
        Dim O = CInt(ExampleButton.Tag)
        Dim Result As Integer = MsgBox(StringTable.ReadString(6110), MsgBoxStyle.YesNo, StringTable.ReadString(6173))
        If Result = MsgBoxResult.Yes Then
            Dim LeaseItem As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
            Dim UnitItem As ScheduleModule.LedgerAccount = LeaseItem.Leases(ScheduleModule.GetCurrentLeaseIndex())
            ' Later entries shift down by one, so other rows' Tags no longer match their entries
            ' until the view is redrawn.
            UnitItem.Payments.RemoveAt(O)
            ScheduleModule.MarkCurrentModified()
            RefreshView(True)
        End If
    End Sub

    Private Sub PaintButton(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        If _isUpdating Then Return
        Dim ExampleButton = TryCast(sender, Button)
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        ' Worked example: width 40 gives a bar 20 wide and CInt(4.8) = 5 high.
        Dim circleDiameter = CInt(ExampleButton.Width * 0.5)
        Dim Area As Integer = CInt(ExampleButton.Width * 0.12)

        ' Make sure it's even
        If circleDiameter Mod 2 <> 0 Then circleDiameter += 1
        ' The 5 is bumped to 6, so with height 30 the bar starts at (40 - 20) / 2 = 10 across and
        ' (30 - 6) / 2 = 12 down.
        If Area Mod 2 <> 0 Then Area += 1

        ' Get the center point
        Dim leftEdge = CInt((ExampleButton.Width - circleDiameter) / 2)
        Dim topEdge = CInt((ExampleButton.Height - Area) / 2)

        Dim Rectangle As New Rectangle(leftEdge, topEdge, circleDiameter, Area)

        Dim RectColor As Brush
        If ExampleButton.Enabled = True Then
            RectColor = Brushes.Red
            e.Graphics.FillRectangle(RectColor, Rectangle)
        Else
            RectColor = Brushes.Gray
            e.Graphics.FillRectangle(RectColor, Rectangle)
        End If
    End Sub

    Private Sub ShowSecondTip(sender As Object, e As EventArgs)
        Dim ExampleButton = TryCast(sender, Button)
        Static _activeRowIndex As Integer = 0
        If _activeRowIndex < 2 Then
            ToolTip_Manual.Show(StringTable.ReadString(6216), ExampleButton, 6000)
            _activeRowIndex += 1
        Else
            ToolTip_Manual.RemoveAll()
        End If
    End Sub

    Private Sub FilterMonthsText(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _amountTextBox = TryCast(sender, TextBox)

        ' Find the unit
        Dim UnitInfo As PaymentRow = _defaultValues(CInt(_amountTextBox.Tag))

        ' Find the panel
        Dim ExamplePanel As Panel = UnitInfo.HeaderPanel
        Dim Digitsonly1 As New Regex(StringTable.ReadString(6291))
        _amountTextBox.Text = Digitsonly1.Replace(_amountTextBox.Text, "")

        ' OrElse stops CDbl from seeing empty text. An empty or zero month count turns the header
        ' panel red.
        If _amountTextBox.Text = "" OrElse CDbl(_amountTextBox.Text) = 0 Then
            ' Change the background color of the panel
            ExamplePanel.BackColor = Color.Red
        Else
            ' Change the background color of the panel
            ExamplePanel.BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub MonthsKeyPress(sender As Object, e As KeyPressEventArgs)
        If _isUpdating Then Return
        If Not (Char.IsNumber(e.KeyChar)) AndAlso Not (Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub MonthsKeyDown(sender As Object, e As KeyEventArgs)
        If _isUpdating Then Return
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops Enter from reaching the control, and the string table key
            ' sequence is sent in its place.
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub CommitMonths(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _amountTextBox = TryCast(sender, TextBox)
        Dim Tag As Integer = CInt(_amountTextBox.Tag)

        ' Get the unit information
        Dim UnitInfo As PaymentRow = _defaultValues(Tag)
        UnitInfo.SelectedIndex = CInt(_amountTextBox.Text)
        _defaultValues(Tag) = UnitInfo

        ' SelectAll is posted to run after the current event finishes, so the selection survives
        ' the focus handling still in progress.
        _amountTextBox.BeginInvoke(New Action(AddressOf SelectMonthsText))
    End Sub

    Private Sub SelectMonthsText()
        If _isUpdating Then Return
        ' Acts on whichever box last set _amountTextBox.
        _amountTextBox.SelectAll()
    End Sub

    Private Sub ValidateMonths(sender As Object, e As EventArgs)
        If _isUpdating Then Return
        _amountTextBox = TryCast(sender, TextBox)

        Dim Tag As Integer = CInt(_amountTextBox.Tag)

        ' Empty or zero text is rejected and the last committed value is restored.
        If _amountTextBox.Text = "" OrElse CDbl(_amountTextBox.Text) = 0 Then
            Beep()
            _amountTextBox.Text = CStr(_defaultValues(Tag).SelectedIndex)
        End If

        Dim CurrentUnitChargeProperty As ScheduleModule.EntryLine = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(Tag)
        ' The model is written back and refreshed only when the count really changed, which avoids
        ' redrawing on every focus change.
        If CurrentUnitChargeProperty.Repeats <> CDbl(_amountTextBox.Text) Then

            CurrentUnitChargeProperty.Repeats = CInt(_amountTextBox.Text)

            Dim LeaseInfo As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
            Dim UnitInfo As ScheduleModule.LedgerAccount = LeaseInfo.Leases(ScheduleModule.GetCurrentLeaseIndex())
            UnitInfo.Payments(Tag) = CurrentUnitChargeProperty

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
        ' Text that matches no case leaves result at its zero default.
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

        Dim Lease As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim UnitInfo As ScheduleModule.LedgerAccount = Lease.Leases(ScheduleModule.GetCurrentLeaseIndex())
        Dim ChargeInfo As ScheduleModule.EntryLine = UnitInfo.Payments(Tag)
        If ChargeInfo.Frequency = result Then
            'nothing has changed, return
        Else
            ChargeInfo.Frequency = result
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).Payments(Tag) = ChargeInfo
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
        ' Allows digits, control keys and two characters defined in the string table.
        If Not (Char.IsNumber(e.KeyChar)) AndAlso Not (Char.IsControl(e.KeyChar)) AndAlso e.KeyChar <> (StringTable.ReadString(5747)) AndAlso e.KeyChar <> (StringTable.ReadString(6302)) Then
            e.Handled = True
        End If

        ' The first of those characters may appear only once in the box.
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
        Dim ExamplePanel As Panel = _defaultValues(Tag).AmortPanel

        If Not (IsNumeric(_activeTextBox.Text)) Then
            ' Text that is exactly the allowed table string is left alone. Other non-numeric text
            ' is stripped with the table pattern.
            If _activeTextBox.Text.Trim <> StringTable.ReadString(6302) Then
                Dim Digitsonly1 As New Regex(StringTable.ReadString(6291))
                _activeTextBox.Text = Digitsonly1.Replace(_activeTextBox.Text, "")
            End If
        End If

        ' Non-numeric, empty or zero amounts mark the amortisation panel red.
        If IsNumeric(_activeTextBox.Text) AndAlso _activeTextBox.Text <> "" Then
            If CType(_activeTextBox.Text, Double) <> 0 Then
                ExamplePanel.BackColor = SystemColors.Control
            Else
                ' Change the background color of the panel
                ExamplePanel.BackColor = Color.Red
            End If
        Else
            ' Change the background color of the panel
            ExamplePanel.BackColor = Color.Red
        End If
    End Sub

    Private Sub CommitAmount(sender As Object, e As EventArgs)
        If _isUpdating Then Return

        _activeTextBox = TryCast(sender, TextBox)

        Dim Tag As Integer = CInt(_activeTextBox.Tag)

        ' Like the other hints, this one is shown at most twice per form instance.
        Static _amountTipCount As Integer = 0
        If _amountTipCount < 2 Then
            ToolTip_PaymentAmount.Show(StringTable.ReadString(6305), _activeTextBox, 5000)
            _amountTipCount += 1
        Else
            ToolTip_PaymentAmount.RemoveAll()
        End If

        Dim UnituserInfo As PaymentRow = _defaultValues(Tag)
        UnituserInfo.ConsiderationAmount = CDec(_activeTextBox.Text)
        _defaultValues(Tag) = UnituserInfo
    End Sub

    Private Sub StripAmountFormatting(sender As Object, e As EventArgs)
        If _isUpdating Then Return

        _activeTextBox = TryCast(sender, TextBox)

        ' Removes the table-defined formatting string so the raw number can be edited and
        ' converted.
        _activeTextBox.Text = _activeTextBox.Text.Replace(StringTable.ReadString(6439), "")
    End Sub
End Class
End Namespace
