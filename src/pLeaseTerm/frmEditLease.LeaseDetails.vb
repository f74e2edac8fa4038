Imports Accounting

Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits Form

    ''' <summary>
    ''' Fills the form from the selected entry of the current page, then makes the payment-row pool
    ''' match the entry count and lays out one row per entry.
    ''' </summary>
    Private Sub LoadLeaseDetails()
        Dim lease As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease_item As ScheduleModule.LedgerAccount = lease.Leases(lease.SelectedLeaseIndex)

        txtLeaseName.Text = lease_item.LeaseName

        ' The lease type combo can only be edited while the page's AccountingStandard is Off.
        Select Case lease.AccountingStandard
            Case ScheduleModule.Frequency2.Off
                cmbLeaseType.Enabled = True
            Case ScheduleModule.Frequency2.[On]
                cmbLeaseType.Enabled = False
        End Select

        txtDiscountRate.Text = (lease_item.DiscountRate * 100).ToString("0.0###") & "%"

        ' Any other category leaves the combo on its previous selection.
        Select Case lease_item.LeaseType
            Case ScheduleModule.AccountCategory.Finance
                cmbLeaseType.SelectedIndex = 0
            Case ScheduleModule.AccountCategory.Operating
                cmbLeaseType.SelectedIndex = 1
        End Select

        dtpLeaseBeginDate.Value = lease_item.StartDate
        dtpLeaseEndDate.Value = lease_item.EndDate

        dtpUsefulLifeEndDate.Value = lease_item.UsefulLifeEndDate
        Dim usefulLifeYMD As DateRangeHelper.PeriodResult = DateRangeHelper.DescribePeriod(lease_item.StartDate, lease_item.UsefulLifeEndDate)
        txtUsefulLifeYears.Text = usefulLifeYMD.Years
        txtUsefulLifeMonths.Text = usefulLifeYMD.Months
        txtUsefulLifeDays.Text = usefulLifeYMD.Days
        ' When UsefulLifeIsLeaseTerm, useful life equals the lease term, so its fields still show values but are
        ' locked.
        If lease_item.UsefulLifeIsLeaseTerm Then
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

        chkTerminateLease.Checked = lease_item.IsTerminated
        If lease_item.IsTerminated Then
            dtpTerminationDate.Value = lease_item.TerminationDate
            dtpTerminationDate.CustomFormat = "MM/dd/yyyy"
            dtpTerminationDate.Enabled = True
            lblConsideration.Enabled = True
            txtConsideration.Enabled = True
            txtConsideration.Text = lease_item.Consideration.ToString("0.00")
            lblTerminationDate.Enabled = True
            lblGainLossLabel.Enabled = True
            lblGainLossAmount.Enabled = True
            lblGainLossAmount.Text = lease_item.GainLoss.ToString("0.00")
        Else
            ' A single space as the format makes the disabled picker look blank while keeping its
            ' Value.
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

        Dim ymd As DateRangeHelper.PeriodResult = DateRangeHelper.DescribePeriod(dtpLeaseBeginDate.Value, dtpLeaseEndDate.Value)
        txtLeaseTermYears.Text = ymd.Years
        txtLeaseTermMonths.Text = ymd.Months
        txtLeaseTermDays.Text = ymd.Days

        lblTotalPaymentsAmount.Text = lease_item.TotalPayments.ToString("0.00")
        lblDiscountedValueAmount.Text = lease_item.DiscountedValue.ToString("0.00")

        cmbAssetClass.Text = lease_item.AssetClass

        If lease_item.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly Then
            cmbCompoundingPeriod.Text = "Annually"
        Else
            cmbCompoundingPeriod.Text = "Monthly"
        End If

        ' This reads the same page as lease above.
        Dim temp As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Select Case temp.LeaseLevel
            Case ScheduleModule.AdjustmentRule.None
                rbtLeaseDetail.Checked = True
            Case ScheduleModule.AdjustmentRule.Monthly
                rbtLeaseMonthly.Checked = True
            Case ScheduleModule.AdjustmentRule.Yearly
                rbtLeaseAnnually.Checked = True
        End Select

        ' Rows are pooled: missing ones are created and excess ones removed, so afterwards
        ' _defaultValues.Count equals Payments.Count.
        If lease_item.Payments.Count > _defaultValues.Count Then
            For version As Integer = 1 To lease_item.Payments.Count - _defaultValues.Count
                Dim newRow As PaymentRow = CreateControls()
                pnlLeasePayments.Controls.Add(newRow.SaveButton)
                pnlLeasePayments.Controls.Add(newRow.CancelButton)

                pnlLeasePayments.Controls.Add(newRow.HeaderPanel)
                newRow.HeaderPanel.Controls.Add(newRow.FooterPanel)

                newRow.FooterPanel.Controls.Add(newRow.RateTextBox)

                pnlLeasePayments.Controls.Add(newRow.TypePanel)
                newRow.TypePanel.Controls.Add(newRow.TypeComboBox)

                pnlLeasePayments.Controls.Add(newRow.TypeLabel)

                pnlLeasePayments.Controls.Add(newRow.BeginDateLabel)
                pnlLeasePayments.Controls.Add(newRow.AmortPanel)
                newRow.AmortPanel.Controls.Add(newRow.ConsiderationPanel)
                newRow.ConsiderationPanel.Controls.Add(newRow.ConsiderationBox)
                pnlLeasePayments.Controls.Add(newRow.EndDateLabel)
                pnlLeasePayments.Controls.Add(newRow.TerminationPicker)

                pnlLeasePayments.Controls.Add(newRow.TerminationLabel)
                pnlLeasePayments.Controls.Add(newRow.ConsiderationLabel)

                ' Handlers are attached only when a row is created, so reused rows keep theirs.
                AddHandler newRow.SaveButton.Click, AddressOf AddPaymentRow
                AddHandler newRow.SaveButton.Paint, AddressOf PaintButtonIndicator
                AddHandler newRow.SaveButton.MouseHover, AddressOf ShowManualTip
                AddHandler newRow.CancelButton.Click, AddressOf DeleteEntry
                AddHandler newRow.CancelButton.Paint, AddressOf PaintButton
                AddHandler newRow.CancelButton.MouseHover, AddressOf ShowSecondTip
                AddHandler newRow.RateTextBox.KeyDown, AddressOf MonthsKeyDown
                AddHandler newRow.RateTextBox.KeyPress, AddressOf MonthsKeyPress
                AddHandler newRow.RateTextBox.Enter, AddressOf CommitMonths
                AddHandler newRow.RateTextBox.Leave, AddressOf ValidateMonths
                AddHandler newRow.RateTextBox.TextChanged, AddressOf FilterMonthsText
                AddHandler newRow.TypeComboBox.SelectedValueChanged, AddressOf FrequencyChanged
                AddHandler newRow.TypeComboBox.KeyDown, AddressOf FrequencyKeyDown
                AddHandler newRow.TypeComboBox.MouseWheel, AddressOf SuppressMouseWheel
                AddHandler newRow.ConsiderationBox.KeyDown, AddressOf AmountKeyDown
                AddHandler newRow.ConsiderationBox.Enter, AddressOf StripAmountFormatting
                AddHandler newRow.ConsiderationBox.KeyPress, AddressOf AmountKeyPress
                AddHandler newRow.ConsiderationBox.LostFocus, AddressOf LeaseTextBoxValidated
                ' This is the second Enter handler on the box; the two run in the order they were
                ' added, StripAmountFormatting first.
                AddHandler newRow.ConsiderationBox.Enter, AddressOf CommitAmount
                AddHandler newRow.ConsiderationBox.TextChanged, AddressOf ValidateAmount
                AddHandler newRow.TerminationPicker.ValueChanged, AddressOf DatePickerValueChanged
                AddHandler newRow.TerminationPicker.KeyDown, AddressOf HandleEnterKeyDown

                _defaultValues.Add(newRow)
            Next
        ElseIf lease_item.Payments.Count < _defaultValues.Count Then
            Dim index As Integer
            ' Counting down from the end means RemoveAt never shifts a row still waiting to be
            ' removed.
            For index = _defaultValues.Count - 1 To lease_item.Payments.Count Step -1
                Dim temp_row As PaymentRow = _defaultValues(index)
                pnlLeasePayments.Controls.Remove(temp_row.SaveButton)
                pnlLeasePayments.Controls.Remove(temp_row.CancelButton)

                pnlLeasePayments.Controls.Remove(temp_row.HeaderPanel)
                temp_row.HeaderPanel.Controls.Remove(temp_row.FooterPanel)

                temp_row.FooterPanel.Controls.Remove(temp_row.RateTextBox)

                pnlLeasePayments.Controls.Remove(temp_row.TypePanel)
                temp_row.TypePanel.Controls.Remove(temp_row.TypeComboBox)

                pnlLeasePayments.Controls.Remove(temp_row.TypeLabel)

                pnlLeasePayments.Controls.Remove(temp_row.BeginDateLabel)
                pnlLeasePayments.Controls.Remove(temp_row.AmortPanel)
                temp_row.AmortPanel.Controls.Remove(temp_row.ConsiderationPanel)
                temp_row.ConsiderationPanel.Controls.Remove(temp_row.ConsiderationBox)
                pnlLeasePayments.Controls.Remove(temp_row.EndDateLabel)
                pnlLeasePayments.Controls.Remove(temp_row.TerminationPicker)

                pnlLeasePayments.Controls.Remove(temp_row.TerminationLabel)
                pnlLeasePayments.Controls.Remove(temp_row.ConsiderationLabel)

                temp_row = Nothing
                _defaultValues.RemoveAt(index)
            Next
        End If

        ' Each row is 28 px tall. AutoScrollPosition.Y is zero or negative, so rows are placed
        ' relative to the scrolled view.
        Dim pmtRowHeight As Integer = 28
        Dim nextTop As Integer = pmtRowHeight + pnlLeasePayments.AutoScrollPosition.Y
        Dim leftPos As Integer

        For irow As Integer = 0 To lease_item.Payments.Count - 1
            Dim pmtRow As PaymentRow = _defaultValues(irow)
            With pmtRow

                ' Six tab stops per row, e.g. row 2 uses 12 to 17; controls inside the panels are
                ' not numbered here.
                .SaveButton.TabIndex = irow * 6 + 0
                .CancelButton.TabIndex = irow * 6 + 1
                .HeaderPanel.TabIndex = irow * 6 + 2
                .TypePanel.TabIndex = irow * 6 + 3
                .AmortPanel.TabIndex = irow * 6 + 4
                .TerminationPicker.TabIndex = irow * 6 + 5

                .RateTextBox.Text = lease_item.Payments(irow).Repeats

                ' "C" formats with the current culture's currency settings.
                .ConsiderationBox.Text = lease_item.Payments(irow).Amount.ToString("C")

                .TypeComboBox.Items.Clear()
                ' A single repeat offers only the one-time choice, which is selected at index 0.
                If .RateTextBox.Text = 1 Then
                    Dim oneTime As Integer = .TypeComboBox.Items.Add("One Time Pmt Only")
                    .TypeComboBox.SelectedIndex = 0
                    .TypeLabel.Text = "Annually"
                Else
                    Dim i As Integer
                    i = .TypeComboBox.Items.Add("Daily")
                    i = .TypeComboBox.Items.Add("Weekly")
                    .TypeComboBox.Items.Add("Fortnightly")
                    i = .TypeComboBox.Items.Add("Monthly")
                    i = .TypeComboBox.Items.Add(StringTable.ReadString(5549))
                    .TypeComboBox.Items.Add("Annually")
                    ' The item order above must match the numbering of Frequency; an index outside
                    ' 0 to 5 throws.
                    .TypeComboBox.SelectedIndex = lease_item.Payments(irow).Frequency
                    .TypeLabel.Text = "Beginning"
                End If

                .TerminationPicker.Value = lease_item.Payments(irow).Date

                ' This must follow filling the combo, because the end date uses the selected
                ' item's text.
                Dim endDate As DateTime = AdvanceByFrequency(lease_item.Payments(irow).Repeats, .TypeComboBox.SelectedItem, lease_item.Payments(irow).Date)
                .ConsiderationLabel.Text = endDate.ToString("MM/dd/yyyy")

                leftPos = 10

                With .SaveButton
                    .Tag = irow
                    .Left = leftPos
                    .Height = pmtRow.ConsiderationBox.Height
                    ' An even height makes Height / 2 a whole number, so the button is centred
                    ' without rounding; 21 becomes 22.
                    If .Height Mod 2 <> 0 Then
                        .Height += 1
                    End If
                    ' The save button sits half a row above the rest of its row, between it and
                    ' the previous row. For example, first row with height 22: Top = 28 - 11 - 14
                    ' = 3, while the cancel button gets 28 - 11 = 17.
                    .Top = nextTop - .Height / 2 - pmtRowHeight / 2
                    .Width = .Height
                End With
                leftPos += .SaveButton.Width + 7

                With .CancelButton
                    .Tag = irow
                    .Left = leftPos
                    .Height = pmtRow.ConsiderationBox.Height
                    If .Height Mod 2 <> 0 Then
                        .Height += 1
                    End If
                    .Top = nextTop - .Height / 2
                    .Width = .Height
                End With

                ' A lone row cannot be deleted.
                If lease_item.Payments.Count > 1 Then
                    .CancelButton.Enabled = True
                Else
                    .CancelButton.Enabled = False
                End If

                leftPos += .CancelButton.Width + 15

                With .HeaderPanel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .HeaderPanel.Width + 10

                .FooterPanel.Visible = True

                .RateTextBox.Visible = True

                .RateTextBox.Tag = irow

                With .TypePanel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                .TypeComboBox.Visible = True
                .TypeComboBox.Tag = irow

                leftPos += .TypePanel.Width + 15

                With .TypeLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                ' A measured width is used here instead of the label's own width, so every row's
                ' amount column lines up.
                leftPos += _measuredWidthOne + 3

                With .AmortPanel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                .ConsiderationPanel.Visible = True
                .ConsiderationBox.Visible = True
                .ConsiderationBox.Tag = irow

                With .BeginDateLabel
                    .Tag = irow
                    ' The begin-date label is placed over the amount panel, 3 px in from its left
                    ' edge.
                    .Left = leftPos + 3
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .AmortPanel.Width + 15

                With .EndDateLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .EndDateLabel.Width + 3
                With .TerminationPicker
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                    .Width = 85
                End With

                leftPos += .TerminationPicker.Width + 15

                With .TerminationLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .TerminationLabel.Width + 3
                With .ConsiderationLabel
                    .Tag = irow
                    .Left = leftPos
                    .Top = nextTop - .Height / 2
                    .Visible = True
                End With

                leftPos += .ConsiderationLabel.Width + 10

                ' The sort-and-merge button is aligned with the first row only.
                If irow = 0 Then
                    With btnSortAndMerge
                        .Tag = irow
                        .Left = leftPos
                        .Top = nextTop - .Height / 2
                        .Visible = True
                    End With
                End If

                nextTop += pmtRowHeight
            End With
            ' If PaymentRow is a structure, the edits above were made on a copy, and this
            ' write-back keeps them.
            _defaultValues(irow) = pmtRow
        Next

        leftPos = 10
        With _actionButton
            ' -1 marks this button as belonging to no row; row buttons carry their row index.
            .Tag = -1
            .Left = leftPos
            ' This assumes at least one payment row; with no entries, index 0 does not exist.
            .Height = _defaultValues(0).SaveButton.Height
            ' Like the row save buttons, this sits half a row above the next free row, below the
            ' last row.
            .Top = nextTop - .Height / 2 - pmtRowHeight / 2
            .Width = .Height
        End With

        btnSortAndMerge.Enabled = lease_item.HasSummaryChanges()
    End Sub
End Class
End Namespace
