' Loads the lease selected in the current portfolio into this edit form and builds one row of
' controls for each of its payments. The data comes from
' ScheduleModule.Portfolios(CurrentPortfolioIndex).Leases(SelectedLeaseIndex), so both indexes
' must be valid before the form loads. Plain fields are filled first, along with the enabled state
' of the useful-life and termination groups and the lease term derived from the two date pickers.
' The pooled list _paymentRows is then grown or shrunk to match the payment count. The rows are
' laid out left to right with a running leftPos and top to bottom with nextTop. Each row control
' gets its row index in Tag, which the shared event handlers read to find the payment they act on.
Imports Accounting

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits Form

    ''' <summary>
    ''' Fills the form from the selected lease of the current portfolio, then makes the payment-row pool
    ''' match the entry count and lays out one row per entry.
    ''' </summary>
    Private Sub LoadLeaseDetails()
        ' Reads the global selection in ScheduleModule directly, so an index out of range fails
        ' here before any control is touched.
        Dim portfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease As ScheduleModule.LedgerAccount = portfolio.Leases(portfolio.SelectedLeaseIndex)

        txtLeaseName.Text = lease.LeaseName

        ' The lease type combo can only be edited while the portfolio's AccountingStandard is Off.
        Select Case portfolio.AccountingStandard
            ' An AccountingStandard other than Off or On matches no case and leaves the combo's
            ' Enabled state as it was.
            Case ScheduleModule.Frequency2.Off
                cmbLeaseType.Enabled = True
            Case ScheduleModule.Frequency2.[On]
                cmbLeaseType.Enabled = False
        End Select

        ' DiscountRate is kept as a fraction and shown as a percent with one to four decimals:
        ' 0.05 gives "5.0%" and 0.04125 gives "4.125%".
        txtDiscountRate.Text = (lease.DiscountRate * 100).ToString("0.0###") & "%"

        ' The combo's item order must be Finance then Operating; any other LeaseType leaves the
        ' previous selection in place.
        Select Case lease.LeaseType
            Case ScheduleModule.AccountCategory.Finance
                cmbLeaseType.SelectedIndex = 0
            Case ScheduleModule.AccountCategory.Operating
                cmbLeaseType.SelectedIndex = 1
        End Select

        dtpLeaseBeginDate.Value = lease.StartDate
        dtpLeaseEndDate.Value = lease.EndDate

        dtpUsefulLifeEndDate.Value = lease.UsefulLifeEndDate
        ' Useful life is measured from the lease start date and split into years, months and days
        ' for the three text boxes.
        Dim usefulLifeYMD As DateRangeHelper.PeriodResult = DateRangeHelper.DescribePeriod(lease.StartDate, lease.UsefulLifeEndDate)
        txtUsefulLifeYears.Text = usefulLifeYMD.Years
        txtUsefulLifeMonths.Text = usefulLifeYMD.Months
        txtUsefulLifeDays.Text = usefulLifeYMD.Days
        ' When UsefulLifeIsLeaseTerm, useful life equals the lease term, so its fields still show values but are
        ' locked.
        If lease.UsefulLifeIsLeaseTerm Then
            chkEqualToLeaseTerm.Checked = True
            lblUsefulLifeThruDate.Enabled = False
            lblUsefulLifeYears.Enabled = False
            lblUsefulLifeMonths.Enabled = False
            lblUsefulLifeDays.Enabled = False
            dtpUsefulLifeEndDate.Enabled = False
            txtUsefulLifeYears.Enabled = False
            txtUsefulLifeMonths.Enabled = False
            txtUsefulLifeDays.Enabled = False
        Else
            chkEqualToLeaseTerm.Checked = False
            lblUsefulLifeThruDate.Enabled = True
            lblUsefulLifeYears.Enabled = True
            lblUsefulLifeMonths.Enabled = True
            lblUsefulLifeDays.Enabled = True
            dtpUsefulLifeEndDate.Enabled = True
            txtUsefulLifeYears.Enabled = True
            txtUsefulLifeMonths.Enabled = True
            txtUsefulLifeDays.Enabled = True
        End If

        ' Checked is set before the branch, and the branch then sets the enabled state of every
        ' termination control to match.
        chkTerminateLease.Checked = lease.IsTerminated
        If lease.IsTerminated Then
            dtpTerminationDate.Value = lease.TerminationDate
            ' With a real date format the picker shows the stored termination date again after
            ' being blanked for a lease that is not terminated.
            dtpTerminationDate.CustomFormat = "MM/dd/yyyy"
            dtpTerminationDate.Enabled = True
            lblConsideration.Enabled = True
            txtConsideration.Enabled = True
            txtConsideration.Text = lease.Consideration.ToString("0.00")
            lblTerminationDate.Enabled = True
            lblGainLossLabel.Enabled = True
            lblGainLossAmount.Enabled = True
            lblGainLossAmount.Text = lease.GainLoss.ToString("0.00")
        Else
            ' A single space as the custom format makes the picker show nothing, even though it
            ' still holds a date value.
            dtpTerminationDate.CustomFormat = " "
            lblConsideration.Enabled = False
            txtConsideration.Enabled = False
            txtConsideration.Text = ""
            dtpTerminationDate.Enabled = False
            lblTerminationDate.Enabled = False
            lblGainLossLabel.Enabled = False
            lblGainLossAmount.Enabled = False
            lblGainLossAmount.Text = ""
        End If

        ' The term is taken from the pickers just set rather than from the lease itself, so it
        ' matches what the user sees.
        Dim ymd As DateRangeHelper.PeriodResult = DateRangeHelper.DescribePeriod(dtpLeaseBeginDate.Value, dtpLeaseEndDate.Value)
        txtLeaseTermYears.Text = ymd.Years
        txtLeaseTermMonths.Text = ymd.Months
        txtLeaseTermDays.Text = ymd.Days

        lblTotalPaymentsAmount.Text = lease.TotalPayments.ToString("0.00")
        lblDiscountedValueAmount.Text = lease.DiscountedValue.ToString("0.00")

        cmbAssetClass.Text = lease.AssetClass

        ' Only Yearly maps to "Annually"; every other compounding period is shown as "Monthly".
        If lease.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly Then
            cmbCompoundingPeriod.Text = "Annually"
        Else
            cmbCompoundingPeriod.Text = "Monthly"
        End If

        ' A LeaseLevel outside these three values leaves the radio buttons as they were.
        Select Case portfolio.LeaseLevel
            Case ScheduleModule.AdjustmentRule.None
                rbtLeaseDetail.Checked = True
            Case ScheduleModule.AdjustmentRule.Monthly
                rbtLeaseMonthly.Checked = True
            Case ScheduleModule.AdjustmentRule.Yearly
                rbtLeaseAnnually.Checked = True
        End Select

        ' Rows are pooled: missing ones are created and excess ones removed, so afterwards
        ' _paymentRows.Count equals Payments.Count.
        If lease.Payments.Count > _paymentRows.Count Then
            ' Creates exactly the shortfall: 5 payments with 3 pooled rows adds 2 new rows.
            For added As Integer = 1 To lease.Payments.Count - _paymentRows.Count
                Dim newRow As PaymentRow = CreateControls()
                ' The repeats and amount text boxes sit two levels deep (frame, then panel, then
                ' text box); the other controls go straight onto the payments panel.
                pnlLeasePayments.Controls.Add(newRow.InsertButton)
                pnlLeasePayments.Controls.Add(newRow.DeleteButton)

                pnlLeasePayments.Controls.Add(newRow.RepeatsFrame)
                newRow.RepeatsFrame.Controls.Add(newRow.RepeatsPanel)

                newRow.RepeatsPanel.Controls.Add(newRow.RepeatsTextBox)

                pnlLeasePayments.Controls.Add(newRow.FrequencyPanel)
                newRow.FrequencyPanel.Controls.Add(newRow.FrequencyComboBox)

                pnlLeasePayments.Controls.Add(newRow.FrequencyLabel)

                pnlLeasePayments.Controls.Add(newRow.CurrencyLabel)
                pnlLeasePayments.Controls.Add(newRow.AmountFrame)
                newRow.AmountFrame.Controls.Add(newRow.AmountPanel)
                newRow.AmountPanel.Controls.Add(newRow.AmountTextBox)
                pnlLeasePayments.Controls.Add(newRow.StartDateCaption)
                pnlLeasePayments.Controls.Add(newRow.StartDatePicker)

                pnlLeasePayments.Controls.Add(newRow.EndDateCaption)
                pnlLeasePayments.Controls.Add(newRow.LastDateLabel)

                ' Handlers are attached only when a row is created, and reused rows keep theirs,
                ' so each handler finds its row through the control's Tag, which is reassigned in
                ' the layout loop below.
                AddHandler newRow.InsertButton.Click, AddressOf AddPaymentRow
                AddHandler newRow.InsertButton.Paint, AddressOf PaintInsertButton
                AddHandler newRow.InsertButton.MouseHover, AddressOf ShowManualTip
                AddHandler newRow.DeleteButton.Click, AddressOf DeletePaymentRow
                AddHandler newRow.DeleteButton.Paint, AddressOf PaintDeleteButton
                AddHandler newRow.DeleteButton.MouseHover, AddressOf ShowDeleteTip
                AddHandler newRow.RepeatsTextBox.KeyDown, AddressOf MonthsKeyDown
                AddHandler newRow.RepeatsTextBox.KeyPress, AddressOf MonthsKeyPress
                AddHandler newRow.RepeatsTextBox.Enter, AddressOf CommitMonths
                AddHandler newRow.RepeatsTextBox.Leave, AddressOf ValidateMonths
                AddHandler newRow.RepeatsTextBox.TextChanged, AddressOf FilterMonthsText
                AddHandler newRow.FrequencyComboBox.SelectedValueChanged, AddressOf FrequencyChanged
                AddHandler newRow.FrequencyComboBox.KeyDown, AddressOf FrequencyKeyDown
                AddHandler newRow.FrequencyComboBox.MouseWheel, AddressOf SuppressMouseWheel
                AddHandler newRow.AmountTextBox.KeyDown, AddressOf AmountKeyDown
                AddHandler newRow.AmountTextBox.Enter, AddressOf StripAmountFormatting
                AddHandler newRow.AmountTextBox.KeyPress, AddressOf AmountKeyPress
                AddHandler newRow.AmountTextBox.LostFocus, AddressOf LeaseTextBoxValidated
                AddHandler newRow.AmountTextBox.Enter, AddressOf CommitAmount
                AddHandler newRow.AmountTextBox.TextChanged, AddressOf ValidateAmount
                AddHandler newRow.StartDatePicker.ValueChanged, AddressOf DatePickerValueChanged
                AddHandler newRow.StartDatePicker.KeyDown, AddressOf HandleEnterKeyDown

                _paymentRows.Add(newRow)
            Next
        ElseIf lease.Payments.Count < _paymentRows.Count Then
            Dim index As Integer
            ' Walks backward so RemoveAt never shifts a row still to be visited: with 5 rows and 2
            ' payments, indexes 4, 3 and 2 are removed.
            For index = _paymentRows.Count - 1 To lease.Payments.Count Step -1
                Dim oldRow As PaymentRow = _paymentRows(index)
                pnlLeasePayments.Controls.Remove(oldRow.InsertButton)
                pnlLeasePayments.Controls.Remove(oldRow.DeleteButton)

                pnlLeasePayments.Controls.Remove(oldRow.RepeatsFrame)
                oldRow.RepeatsFrame.Controls.Remove(oldRow.RepeatsPanel)

                oldRow.RepeatsPanel.Controls.Remove(oldRow.RepeatsTextBox)

                pnlLeasePayments.Controls.Remove(oldRow.FrequencyPanel)
                oldRow.FrequencyPanel.Controls.Remove(oldRow.FrequencyComboBox)

                pnlLeasePayments.Controls.Remove(oldRow.FrequencyLabel)

                pnlLeasePayments.Controls.Remove(oldRow.CurrencyLabel)
                pnlLeasePayments.Controls.Remove(oldRow.AmountFrame)
                oldRow.AmountFrame.Controls.Remove(oldRow.AmountPanel)
                oldRow.AmountPanel.Controls.Remove(oldRow.AmountTextBox)
                pnlLeasePayments.Controls.Remove(oldRow.StartDateCaption)
                pnlLeasePayments.Controls.Remove(oldRow.StartDatePicker)

                pnlLeasePayments.Controls.Remove(oldRow.EndDateCaption)
                pnlLeasePayments.Controls.Remove(oldRow.LastDateLabel)

                oldRow = Nothing
                _paymentRows.RemoveAt(index)
            Next
        End If

        ' Each row is 28 px high, and nextTop is the vertical centre line of the current row.
        ' AutoScrollPosition.Y is zero or negative, so adding it places rows correctly in a
        ' scrolled panel: scrolled by 56 px, the first row's centre is at -28.
        Dim pmtRowHeight As Integer = 28
        Dim nextTop As Integer = pmtRowHeight + pnlLeasePayments.AutoScrollPosition.Y
        Dim leftPos As Integer

        For irow As Integer = 0 To lease.Payments.Count - 1
            Dim pmtRow As PaymentRow = _paymentRows(irow)
            With pmtRow

                ' Six tab stops per row keep the keyboard order row by row: row 2 uses 12 to 17.
                ' The nested text boxes follow their frames.
                .InsertButton.TabIndex = irow * 6 + 0
                .DeleteButton.TabIndex = irow * 6 + 1
                .RepeatsFrame.TabIndex = irow * 6 + 2
                .FrequencyPanel.TabIndex = irow * 6 + 3
                .AmountFrame.TabIndex = irow * 6 + 4
                .StartDatePicker.TabIndex = irow * 6 + 5

                .RepeatsTextBox.Text = lease.Payments(irow).Repeats

                ' "C" formats the amount as currency in the current culture.
                .AmountTextBox.Text = lease.Payments(irow).Amount.ToString("C")

                ' The list is rebuilt on every load because a pooled row may still hold the other
                ' item set from a previous lease.
                .FrequencyComboBox.Items.Clear()
                ' A repeat count of 1 gives a one-item list. Otherwise Frequency is used directly
                ' as an index into the six items, so its values must follow the order added here.
                If .RepeatsTextBox.Text = 1 Then
                    .FrequencyComboBox.Items.Add("One Time Pmt Only")
                    .FrequencyComboBox.SelectedIndex = 0
                    .FrequencyLabel.Text = "Annually"
                Else
                    .FrequencyComboBox.Items.Add("Daily")
                    .FrequencyComboBox.Items.Add("Weekly")
                    .FrequencyComboBox.Items.Add("Fortnightly")
                    .FrequencyComboBox.Items.Add("Monthly")
                    .FrequencyComboBox.Items.Add(StringTable.ReadString(5549))
                    .FrequencyComboBox.Items.Add("Annually")
                    .FrequencyComboBox.SelectedIndex = lease.Payments(irow).Frequency
                    .FrequencyLabel.Text = "Beginning"
                End If

                .StartDatePicker.Value = lease.Payments(irow).Date

                ' The last-payment date shown in the row comes from AdvanceByFrequency, given the
                ' repeat count, the selected frequency text and the first payment date.
                Dim endDate As DateTime = AdvanceByFrequency(lease.Payments(irow).Repeats, .FrequencyComboBox.SelectedItem, lease.Payments(irow).Date)
                .LastDateLabel.Text = endDate.ToString("MM/dd/yyyy")

                ' Each row restarts at x = 10. Each control is placed at leftPos, and leftPos then
                ' moves past its width plus a gap.
                leftPos = 10

                With .InsertButton
                    .Tag = irow
                    .Left = leftPos
                    .Height = pmtRow.AmountTextBox.Height
                    ' An odd height is rounded up to even so that half of it is a whole number of
                    ' pixels: 21 becomes 22, with a half-height of 11.
                    If .Height Mod 2 <> 0 Then
                        .Height += 1
                    End If
                    ' The insert button sits half a row above the rest of its row, between it and
                    ' the previous row. For example, first row with height 22: Top = 28 - 11 - 14
                    ' = 3, while the delete button gets 28 - 11 = 17.
                    .Top = nextTop - .Height / 2 - pmtRowHeight / 2
                    .Width = .Height
                End With
                leftPos += .InsertButton.Width + 7

                With .DeleteButton
                    .Tag = irow
                    .Left = leftPos
                    .Height = pmtRow.AmountTextBox.Height
                    If .Height Mod 2 <> 0 Then
                        .Height += 1
                    End If
                    ' The delete button and the controls after it are vertically centred on the
                    ' row's centre line.
                    .Top = nextTop - .Height / 2
                    .Width = .Height
                End With

                ' When only one payment remains, its delete button is disabled so the lease always
                ' keeps at least one payment row.
                If lease.Payments.Count > 1 Then
                    .DeleteButton.Enabled = True
                Else
                    .DeleteButton.Enabled = False
                End If

                leftPos += .DeleteButton.Width + 15

                With .RepeatsFrame
                    .Tag = irow
                    .Left = leftPos
                    ' The frame's own height, set when the row was created, decides its offset
                    ' from the centre line.
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .RepeatsFrame.Width + 10

                .RepeatsPanel.Visible = True

                .RepeatsTextBox.Visible = True

                .RepeatsTextBox.Tag = irow

                With .FrequencyPanel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                .FrequencyComboBox.Visible = True
                .FrequencyComboBox.Tag = irow

                leftPos += .FrequencyPanel.Width + 15

                With .FrequencyLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                ' Advances by the stored _measuredWidthOne instead of the label's current width,
                ' so the amount column starts at the same x whichever frequency text the label
                ' shows.
                leftPos += _measuredWidthOne + 3

                With .AmountFrame
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                .AmountPanel.Visible = True
                .AmountTextBox.Visible = True
                .AmountTextBox.Tag = irow

                With .CurrencyLabel
                    .Tag = irow
                    ' The currency label is placed over the amount frame, 3 px in from its left
                    ' edge.
                    .Left = leftPos + 3
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .AmountFrame.Width + 15

                With .StartDateCaption
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .StartDateCaption.Width + 3
                With .StartDatePicker
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                    ' The width is fixed before leftPos is advanced by it, so the end-date caption
                    ' is always 15 px past an 85 px picker.
                    .Width = 85
                End With

                leftPos += .StartDatePicker.Width + 15

                With .EndDateCaption
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .EndDateCaption.Width + 3
                With .LastDateLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .LastDateLabel.Width + 10

                ' The sort-and-merge button appears once, at the right end of the first row.
                If irow = 0 Then
                    With btnSortAndMerge
                        .Tag = irow
                        .Left = leftPos
                        .Top = nextTop - .Height / 2
                        .Visible = True
                    End With
                End If

                ' Moves the centre line down one row, so after the loop nextTop is the centre of
                ' the first empty row.
                nextTop += pmtRowHeight
            End With
            _paymentRows(irow) = pmtRow
        Next

        ' After the loop, the action button is laid out in the same left column as the row insert
        ' buttons.
        leftPos = 10
        With _actionButton
            ' A Tag of -1 sets this button apart from the row buttons, whose Tags are row indexes
            ' 0 and up.
            .Tag = -1
            .Left = leftPos
            ' Sized from the first row's insert button, which has already been made square with an
            ' even height.
            .Height = _paymentRows(0).InsertButton.Height
            ' Like the row insert buttons, this sits half a row above the next free row, below the
            ' last row.
            .Top = nextTop - .Height / 2 - pmtRowHeight / 2
            .Width = .Height
        End With

        ' Sort and merge is offered only when the lease reports summary changes through
        ' HasSummaryChanges.
        btnSortAndMerge.Enabled = lease.HasSummaryChanges()
    End Sub
End Class
End Namespace
