Imports Accounting

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits System.Windows.Forms.Form

#Region "Lease Payments and Escalations DataGridView"
    ''' <summary>
    ''' Builds the payment-grid controls, all hidden, and shares one font among them. The font must
    ''' be set on a box before its size is read to size the panels around it.
    ''' </summary>
    Private Function CreateControls() As PaymentRow
        Dim myFont As New Font(StringTable.ReadString(619), 9)

        With CreateControls

            .InsertButton = New Button
            .DeleteButton = New Button
            .RepeatsFrame = New Panel
            .RepeatsPanel = New Panel
            .RepeatsTextBox = New TextBox
            .FrequencyPanel = New Panel
            .FrequencyComboBox = New ComboBox
            .FrequencyLabel = New Label
            .AmountFrame = New Panel
            .AmountPanel = New Panel
            .AmountTextBox = New TextBox
            .CurrencyLabel = New Label
            .StartDateCaption = New Label
            .StartDatePicker = New DateTimePicker
            .EndDateCaption = New Label
            .LastDateLabel = New Label

            .InsertButton.Parent = Me.pnlLeasePayments

            .DeleteButton.Parent = Me.pnlLeasePayments


            .RepeatsTextBox.Visible = False
            .RepeatsTextBox.Parent = .RepeatsPanel
            .RepeatsTextBox.Font = myFont
            .RepeatsTextBox.TextAlign = HorizontalAlignment.Center
            .RepeatsTextBox.Width = 30

            .RepeatsFrame.Visible = False
            .RepeatsFrame.Parent = Me.pnlLeasePayments
            .RepeatsFrame.BackColor = System.Drawing.SystemColors.Control
            .RepeatsFrame.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
            ' The panel is the text box size plus 2 pixels of padding on each side. For example, a
            ' width of 30 gives 34.
            .RepeatsFrame.Size = New System.Drawing.Size(.RepeatsTextBox.Width + 4, .RepeatsTextBox.Height + 4)

            .RepeatsPanel.Visible = False
            .RepeatsPanel.Parent = .RepeatsFrame
            ' Placing the panel at (2, 2) inside the header leaves a 2-pixel margin on every side.
            .RepeatsPanel.Location = New Point(2, 2)
            .RepeatsPanel.Size = .RepeatsTextBox.Size


            .FrequencyComboBox.Visible = False
            .FrequencyComboBox.Parent = .FrequencyPanel
            .FrequencyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            .FrequencyComboBox.FlatStyle = FlatStyle.Flat
            .FrequencyComboBox.Font = myFont
            .FrequencyComboBox.ItemHeight = 20
            .FrequencyComboBox.Size = New Size(102, 28)

            .FrequencyPanel.Visible = False
            .FrequencyPanel.Parent = Me.pnlLeasePayments
            .FrequencyPanel.BorderStyle = BorderStyle.FixedSingle
            ' Two extra pixels leave room for the 1-pixel FixedSingle border on each side.
            .FrequencyPanel.Size = New Size(.FrequencyComboBox.Width + 2, .FrequencyComboBox.Height + 2)

            .FrequencyLabel.Visible = False
            .FrequencyLabel.Parent = Me.pnlLeasePayments
            .FrequencyLabel.AutoSize = True
            .FrequencyLabel.Font = myFont
            .FrequencyLabel.Text = StringTable.ReadString(5260)


            .AmountTextBox.Visible = False
            .AmountTextBox.Parent = .AmountPanel
            .AmountTextBox.Font = myFont
            .AmountTextBox.Size = New Size(104, 27)
            .AmountTextBox.Text = StringTable.ReadString(5591)
            .AmountTextBox.TextAlign = HorizontalAlignment.Right


            .AmountFrame.Visible = False
            .AmountFrame.Parent = Me.pnlLeasePayments
            .AmountFrame.BackColor = System.Drawing.SystemColors.Control
            .AmountFrame.Padding = New System.Windows.Forms.Padding(2, 2, 2, 2)
            ' This panel is also the box size plus 4 pixels. For example, a width of 104 gives
            ' 108.
            .AmountFrame.Size = New Size(.AmountTextBox.Width + 4, .AmountTextBox.Height + 4)

            .AmountPanel.Visible = False
            .AmountPanel.Parent = .AmountFrame
            .AmountPanel.Location = New Point(2, 2)
            .AmountPanel.Size = .AmountTextBox.Size

            With .CurrencyLabel
                .Visible = False
                .Parent = Me.pnlLeasePayments
                .Font = myFont
                .BackColor = System.Drawing.Color.White
                .Text = StringTable.ReadString(5610)
                .Height -= 4
                .Width = 13
                .TextAlign = ContentAlignment.MiddleLeft
            End With

            .StartDateCaption.Visible = False
            .StartDateCaption.Parent = Me.pnlLeasePayments
            .StartDateCaption.AutoSize = True
            .StartDateCaption.Font = myFont
            .StartDateCaption.Text = StringTable.ReadString(5613)


            .StartDatePicker.Visible = False
            .StartDatePicker.Parent = Me.pnlLeasePayments
            .StartDatePicker.CustomFormat = StringTable.ReadString(1811)
            .StartDatePicker.Font = myFont
            .StartDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
            .StartDatePicker.Width = 109

            .EndDateCaption.Visible = False
            .EndDateCaption.Parent = Me.pnlLeasePayments
            .EndDateCaption.AutoSize = True
            .EndDateCaption.Font = myFont
            .EndDateCaption.Text = StringTable.ReadString(5638)

            .LastDateLabel.Visible = False
            .LastDateLabel.Parent = Me.pnlLeasePayments
            .LastDateLabel.Font = myFont
            .LastDateLabel.Width = 95
            .LastDateLabel.TextAlign = ContentAlignment.MiddleRight
            .LastDateLabel.BorderStyle = BorderStyle.FixedSingle
            .LastDateLabel.BackColor = System.Drawing.SystemColors.Control
        End With


    End Function
#End Region

#Region "Other Functions"
    'This function is used to calculate the date of the payments
    Private Function AdvanceByFrequency(ByVal intPaymentCount As Integer, ByVal strPaymentOccurs As String, ByVal dtmInceptionDate As Date) As DateTime
        Dim dtsavedDate As Date
        Dim itsavedDay As Integer

        dtsavedDate = dtmInceptionDate

        'If the CE Date is the last date of the month (e.g. 30 June), then any second and subsequent payment days for the month will be the last day of the month.
        '(e.g. June 30, July 30, August 30). If not (e.g. 28 June), then the second and subsequent payment days for the month will be the 28th.
        If dtsavedDate.Day = System.DateTime.DaysInMonth(dtsavedDate.Year, dtsavedDate.Month) Then
            ' Zero stands for an inception date on the last day of its month. Any other value is
            ' the inception day itself. It is worked out once, so every step below gets the same
            ' day rather than the day the previous step landed on.
            itsavedDay = 0
        Else
            itsavedDay = dtsavedDate.Day
        End If

        'Calculate the next payment's date by stepping the payment interval forward from the CE date (dtmInceptionDate)
        For dtInterval As Integer = 1 To intPaymentCount - 1
            ' A trimmed value that matches no case leaves the date unchanged for that pass, since
            ' there is no Case Else.
            Select Case Trim(strPaymentOccurs)
                Case StringTable.ReadString(5657)
                    dtsavedDate = dtsavedDate.AddDays(1)
                Case StringTable.ReadString(5668)
                    dtsavedDate = dtsavedDate.AddDays(7)
                Case StringTable.ReadString(5681)
                    dtsavedDate = dtsavedDate.AddDays(14)
                Case StringTable.ReadString(933)
                    dtsavedDate = ScheduleModule.AddMonthsClamped(dtsavedDate, itsavedDay)
                Case StringTable.ReadString(5700)
                    dtsavedDate = ScheduleModule.AddMonthsClamped(dtsavedDate, itsavedDay)
                    ' These are three separate clamped steps, each given the saved day, rather
                    ' than one larger step.
                    dtsavedDate = ScheduleModule.AddMonthsClamped(dtsavedDate, itsavedDay)
                    dtsavedDate = ScheduleModule.AddMonthsClamped(dtsavedDate, itsavedDay)
                Case StringTable.ReadString(871)
                    ' There are twelve clamped steps per interval, each given the same saved day.
                    For dtsindex As Integer = 1 To 12
                        dtsavedDate = ScheduleModule.AddMonthsClamped(dtsavedDate, itsavedDay)
                    Next
            End Select
        Next
        'Returns a Date Type variable, which specifies the date of the payment
        Return dtsavedDate
    End Function
#End Region

#Region "Control Events"
    Private Sub OnLeaseNameChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLeaseName.TextChanged
        If _isUpdating = True Then Exit Sub

        ' The record is compared first, so a change that leaves the trimmed name the same does not
        ' mark the entry modified.
        If ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()).LeaseName <> Trim(Me.txtLeaseName.Text) Then
            Dim lease As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
            lease.LeaseName = Trim(Me.txtLeaseName.Text)
            ' The portfolio and entry indices are looked up again for the write-back, so the current
            ' portfolio and entry must not change between the read and the write.
            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = lease

            ScheduleModule.MarkCurrentModified()
            RefreshView(False)
        End If
    End Sub

    Private Sub OnLeaseNameKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLeaseName.KeyDown
        If _isUpdating = True Then Exit Sub

        If e.KeyCode = Keys.Enter Then 'if user presses enter, it is the same as user pressing the tab key
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

    Private Sub OnDiscountRateTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiscountRate.TextChanged
        If _isUpdating = True Then Exit Sub

        ' Assigning Text below raises TextChanged again. The flag makes that nested call, and
        ' SelectDiscountDigits, exit at once. It must be cleared at the end or every handler on
        ' the form stays disabled.
        _isUpdating = True

        'If the user clears the text box or types one of the zero values, then reset it to the default discount rate
        If Me.txtDiscountRate.Text = "" Or Me.txtDiscountRate.Text = StringTable.ReadString(5315) Or Me.txtDiscountRate.Text = StringTable.ReadString(5730) Or Me.txtDiscountRate.Text = StringTable.ReadString(5735) Then
            Me.txtDiscountRate.Text = StringTable.ReadString(5740) 'Default textbox for discount rate
            Me.txtDiscountRate.SelectionStart = 0
            Me.txtDiscountRate.SelectionLength = 0
        Else
            'If user types a number into the textbox, then only add the suffix if it is not already suffixed
            If (Me.txtDiscountRate.Text.EndsWith(StringTable.ReadString(5740)) = False) Then
                Me.txtDiscountRate.Text += StringTable.ReadString(5740)
                Me.txtDiscountRate.SelectionStart += 2
            End If
        End If

        _isUpdating = False
    End Sub

    Private Sub OnDiscountRateKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDiscountRate.KeyPress
        If _isUpdating = True Then Exit Sub

        ' Control characters pass through so that backspace and similar keys still work. Setting
        ' Handled drops the keystroke.
        If Not Char.IsNumber(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso (e.KeyChar <> StringTable.ReadString(5747)) Then 'Only allow numeric values and the decimal point
            e.Handled = True
        Else
            If e.KeyChar = StringTable.ReadString(5747) Then 'Allow decimal point once
                If Me.txtDiscountRate.Text.Contains(StringTable.ReadString(5747)) Then 'if user wants to type in another decimal point
                    e.Handled = True
                End If
            End If
        End If
        ' This runs on every key press, including keys rejected above.
        SelectDiscountDigits()
    End Sub

    Private Sub OnDiscountRateKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDiscountRate.KeyDown
        If _isUpdating = True Then Exit Sub

        If e.KeyCode = Keys.Enter Then 'if user presses enter, it is the same as user pressing the tab key
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
        ' BeginInvoke defers the call until the key has been processed, so the selection is
        ' measured against the edited text.
        Me.txtDiscountRate.BeginInvoke(New Action(AddressOf SelectDiscountDigits)) 'The user may press backspace or delete, and not move the cursor. We want the text to be highlighted
    End Sub

    Private Sub OnDiscountRateLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiscountRate.LostFocus
        If _isUpdating = True Then Exit Sub

        Dim decDiscountRate As Decimal
        Dim strDiscountRate As String
        strDiscountRate = Me.txtDiscountRate.Text
        ' The order is spaces, then the "%" sign, then spaces, so text such as "5.5 %" reduces to
        ' "5.5".
        strDiscountRate = strDiscountRate.TrimEnd(" "c)
        strDiscountRate = strDiscountRate.TrimEnd("%"c)
        strDiscountRate = strDiscountRate.TrimEnd(" "c)

        If IsNumeric(strDiscountRate) Then
            ' The percentage becomes a fraction, for example 7.25 becomes 0.0725. Text that is not
            ' numeric is stored as 0.
            decDiscountRate = CDec(strDiscountRate) / 100
        Else 'If txtDiscountRate text not numeric (e.g. user deleted data from txtDiscountRate)
            decDiscountRate = 0
        End If

        Dim lease As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
        ' The record is written back and marked modified only when the rate differs, so leaving
        ' the box without an edit changes nothing.
        If lease.DiscountRate <> decDiscountRate Then
            lease.DiscountRate = decDiscountRate

            ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = lease

            ScheduleModule.MarkCurrentModified()
            RefreshView(True)
        End If
    End Sub

    Private Sub OnDiscountRateEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiscountRate.Enter
        If _isUpdating = True Then Exit Sub

        _selectAllPending = True
        ' BeginInvoke runs the selection after the Enter event has finished, so the caret
        ' placement that comes with focus does not undo it.
        Me.txtDiscountRate.BeginInvoke(New Action(AddressOf SelectDiscountDigits)) 'We want the numerical text to be highlighted when the control gets the focus
    End Sub

    Private Sub SelectDiscountDigits()
        If _isUpdating = True Then Exit Sub

        Dim intStartingIndexOfAfterNumericalText As Integer 'The index of the first character after the number and before the "%" sign
        Dim intStartingIndexOfNumericalText As Integer 'Starting index of the text to be selected
        Dim intEndingIndexofNumericalText As Integer 'Ending index of the text to be selected

        ' The last three characters are kept out of the selection. Math.Max keeps the index at 0
        ' for text shorter than three characters. For example, text of length 8 gives index 5.
        intStartingIndexOfAfterNumericalText = Math.Max(0, Me.txtDiscountRate.Text.Length - 3)

        ' _selectAllPending is set only by OnDiscountRateEnter and is consumed by the first call
        ' here.
        If _selectAllPending Then 'if focus has just been set to the txtDiscountRate control
            Me.txtDiscountRate.SelectionStart = 0
            Me.txtDiscountRate.SelectionLength = (Math.Max(0, Me.txtDiscountRate.Text.Length - 3))
            _selectAllPending = False 'reset the flag
        Else
            If Me.txtDiscountRate.Focused Then
                If Me.txtDiscountRate.SelectionStart > intStartingIndexOfAfterNumericalText Then 'If the cursor is after the numerical text
                    'Set the cursor to the position of the first character after the numerical characters, and set the selected text length to 0
                    Me.txtDiscountRate.SelectionStart = intStartingIndexOfAfterNumericalText
                    Me.txtDiscountRate.SelectionLength = 0
                Else
                    intEndingIndexofNumericalText = Me.txtDiscountRate.SelectionStart + Me.txtDiscountRate.SelectionLength 'get the last position of the numerical text that the user has selected
                    intStartingIndexOfNumericalText = Me.txtDiscountRate.SelectionStart 'get the first position of the numerical text that the user has selected

                    'If the selection reaches past the numerical characters, then limit it to the end of the numerical text
                    If intEndingIndexofNumericalText > intStartingIndexOfAfterNumericalText Then
                        intEndingIndexofNumericalText = intStartingIndexOfAfterNumericalText

                        If intEndingIndexofNumericalText < intStartingIndexOfNumericalText Then
                            intEndingIndexofNumericalText = intStartingIndexOfNumericalText
                        End If

                        'Preserve the text selection of the numerical characters.
                        Me.txtDiscountRate.SelectionStart = intStartingIndexOfNumericalText
                        Me.txtDiscountRate.SelectionLength = intEndingIndexofNumericalText - intStartingIndexOfNumericalText
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnDiscountRateMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDiscountRate.MouseMove
        If _isUpdating = True Then Exit Sub

        Me.txtDiscountRate.BeginInvoke(New Action(AddressOf SelectDiscountDigits)) 'The user may move the mouse over the text, and not move the cursor. We want the text to be highlighted
    End Sub

    Private Sub OnLeaseTypeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLeaseType.SelectedValueChanged
        If _isUpdating = True Then Exit Sub

        Dim lease As ScheduleModule.LedgerAccount
        lease = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())

        ' The branch is chosen by the displayed text. Any other text changes nothing.
        Select Case Me.cmbLeaseType.Text
            Case StringTable.ReadString(2180)
                If lease.LeaseType <> ScheduleModule.AccountCategory.Finance Then
                    lease.LeaseType = ScheduleModule.AccountCategory.Finance

                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = lease

                    ScheduleModule.MarkCurrentModified()
                    RefreshView(True)
                End If
            Case StringTable.ReadString(2197)
                ' When the portfolio's AccountingStandard is On, the operating choice is refused with a message
                ' and the stored category is left as it was.
                If ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).AccountingStandard = ScheduleModule.Frequency2.On Then
                    MsgBox(StringTable.ReadString(5750), MsgBoxStyle.OkOnly, StringTable.ReadString(5886))
                    RefreshView(True)
                Else
                    If lease.LeaseType <> ScheduleModule.AccountCategory.Operating Then
                        lease.LeaseType = ScheduleModule.AccountCategory.Operating

                        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = lease

                        ScheduleModule.MarkCurrentModified()
                        RefreshView(True)
                    End If
                End If
        End Select
    End Sub

    Private Sub OnLeaseTypeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbLeaseType.KeyDown
        If _isUpdating = True Then Exit Sub

        If e.KeyCode = Keys.Enter Then 'if user presses enter, it is the same as user pressing the tab key
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If
    End Sub

#End Region

End Class
End Namespace
