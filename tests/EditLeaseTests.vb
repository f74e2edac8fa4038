''' <summary>
''' The edit-lease dialog's own handlers and controls, on My.Forms.frmEditLease opened on the
''' current lease as the main window's New and Edit buttons open it, behind its Load handler's
''' expiry check and not shown. The steps behind a message box are left out.
''' </summary>
Public Class EditLeaseTests

    Private _dialog As frmEditLease

    ''' <summary>
    ''' Takes the copy that Cancel puts back, then runs the dialog's load after its check. The
    ''' window handle is made, as showing it would, for the handlers that post work to it. Each
    ''' test has a new dialog, so no focus is left in a payment row of another test's lease.
    ''' </summary>
    Private Sub Edit()
        My.MyProject.Forms.frmEditLease = Nothing
        _dialog = My.MyProject.Forms.frmEditLease
        _dialog._lease = ScheduleModule.CloneLease(Current())
        Assert.NotEqual(IntPtr.Zero, _dialog.Handle)
        _dialog.CompleteLoad()
    End Sub

    Private Function Current() As ScheduleModule.LedgerAccount
        Return ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex())
    End Function

    Private Function Term() As String()
        Return {_dialog.txtLeaseTermYears.Text, _dialog.txtLeaseTermMonths.Text, _dialog.txtLeaseTermDays.Text}
    End Function

    Private Function Modified() As Boolean
        Return ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).IsModified
    End Function

    ''' <summary>A control of one payment row, by its field name in the dialog's row list.</summary>
    Private Function RowPart(Of T)(index As Integer, part As String) As T
        Dim rows = DirectCast(GetType(frmEditLease).GetField("_paymentRows", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(_dialog), IList)
        Return DirectCast(rows(index).GetType().GetField(part).GetValue(rows(index)), T)
    End Function

    ''' <summary>The + button under the last row, which appends a row.</summary>
    Private Function AppendButton() As Button
        Return DirectCast(GetType(frmEditLease).GetField("_actionButton", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(_dialog), Button)
    End Function

    ''' <summary>Paints the schedule box onto a bitmap, as its Paint event does.</summary>
    Private Function PaintSchedule() As Bitmap
        Return PaintToBitmap(_dialog, "PaintAmortChart", 2000)
    End Function

    Private Sub EditWorkedLease()
        NewPortfolio()
        AddWorkedLease()
        Edit()
    End Sub

    <Fact>
    Public Sub NewLease_ShowsItsDefaultsTotalsAndSchedule()
        NewPortfolio()
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).AddLease()
        Edit()
        Dim lease = Current()
        Assert.Equal(lease.LeaseName, _dialog.txtLeaseName.Text)
        Assert.Equal("5.0%", _dialog.txtDiscountRate.Text)
        Assert.Equal(New Date(Today.Year, 1, 1), _dialog.dtpLeaseBeginDate.Value)
        Assert.Equal(New Date(Today.Year + 2, 12, 31), _dialog.dtpLeaseEndDate.Value)
        Assert.Equal({"3", "0", "0"}, Term())
        Assert.True(_dialog.chkEqualToLeaseTerm.Checked)
        Assert.False(_dialog.chkTerminateLease.Checked)
        Assert.Equal("36", RowPart(Of TextBox)(0, "RepeatsTextBox").Text)
        ' The totals: 36 payments of 1000, and their value discounted at 5%.
        Assert.Equal("36000.00", _dialog.lblTotalPaymentsAmount.Text)
        Assert.InRange(lease.DiscountedValue, 32000D, 34000D)
        Assert.Equal(lease.DiscountedValue.ToString("0.00"), _dialog.lblDiscountedValueAmount.Text)
        ' The schedule box is sized to its rows and drawn.
        Dim picture = PaintSchedule()
        Assert.True(_dialog.pbLeaseAmort.Height > DateRangeHelper.CellSize.Height * lease.Schedule.Count)
        Assert.Contains(Enumerable.Range(0, 200), Function(y) picture.GetPixel(150, y).ToArgb() <> Color.White.ToArgb())
    End Sub

    <Fact>
    Public Sub LeaseDetails_NameAssetClassAndRateAreKept()
        NewPortfolio()
        AddWorkedLease()
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease = page.Leases(0)
        lease.AssetClass = "Vehicles"
        page.Leases(0) = lease
        Edit()

        _dialog.txtLeaseName.Text = " Office "
        Assert.Equal("Office", Current().LeaseName)
        Assert.True(Modified())
        ' A class chosen from the list; its names are hidden strings.
        _dialog.cmbAssetClass.SelectedIndex = 2
        Assert.Equal(CStr(_dialog.cmbAssetClass.Items(2)), Current().AssetClass)

        ' The rate is typed as a percentage, kept as a fraction and shown back as typed.
        _dialog.txtDiscountRate.Text = "7.25"
        Raise(_dialog, "OnDiscountRateLostFocus")
        Assert.Equal(0.0725D, Current().DiscountRate)
        Assert.Equal("7.25%", _dialog.txtDiscountRate.Text)
        Assert.True(Current().DiscountedValue > 2970.4D)
        ' Only digits and control keys can be typed; an emptied rate is kept as 0.
        Dim letter As New KeyPressEventArgs("a"c), digit As New KeyPressEventArgs("7"c)
        Raise(_dialog, "OnDiscountRateKeyPress", letter)
        Raise(_dialog, "OnDiscountRateKeyPress", digit)
        Assert.Equal({True, False}, {letter.Handled, digit.Handled})
        _dialog.txtDiscountRate.Text = ""
        Raise(_dialog, "OnDiscountRateLostFocus")
        Assert.Equal(0D, Current().DiscountRate)
        Assert.Equal("0.0%", _dialog.txtDiscountRate.Text)
    End Sub

    <Fact>
    Public Sub LeaseTerm_TheDatesAndTheTermGiveEachOther()
        EditWorkedLease()
        ' A begin after the end moves the end to a year on.
        _dialog.dtpLeaseBeginDate.Value = #5/15/2024#
        Assert.Equal(#5/14/2025#, Current().EndDate)
        Assert.Equal(Current().EndDate, Current().UsefulLifeEndDate)
        Assert.Equal({"1", "0", "0"}, Term())

        ' Years, months and days give the end date, which gives the term back.
        _dialog.txtLeaseTermYears.Text = "2"
        _dialog.txtLeaseTermMonths.Text = "6"
        _dialog.txtLeaseTermDays.Text = "10"
        Raise(_dialog, "UpdateLeaseEndDate")
        Assert.Equal(#11/24/2026#, Current().EndDate)
        Assert.Equal({"2", "6", "10"}, Term())
        _dialog.dtpLeaseEndDate.Value = #8/14/2025#
        Assert.Equal({"1", "3", "0"}, Term())
        ' An end before the begin moves the begin to a year before.
        _dialog.dtpLeaseEndDate.Value = #5/1/2024#
        Assert.Equal(#5/2/2023#, Current().StartDate)

        ' Months run 0 to 11 and days 0 to 30; an emptied box reads 0.
        Dim check = Function(box As TextBox, handler As String, text As String)
                        box.Text = text
                        Dim args As New ComponentModel.CancelEventArgs()
                        Raise(_dialog, handler, args)
                        Return args.Cancel
                    End Function
        Assert.Equal({True, False, True, False}, {check(_dialog.txtLeaseTermMonths, "LeaseTermMonthsValidating", "12"), check(_dialog.txtLeaseTermMonths, "LeaseTermMonthsValidating", "11"),
                                                  check(_dialog.txtLeaseTermDays, "LeaseTermDaysValidating", "31"), check(_dialog.txtLeaseTermDays, "LeaseTermDaysValidating", "30")})
        check(_dialog.txtLeaseTermDays, "LeaseTermDaysValidating", "")
        Assert.Equal("0", _dialog.txtLeaseTermDays.Text)
    End Sub

    <Fact>
    Public Sub UsefulLife_IsTheTermOrItsOwnEndAfterTheBegin()
        EditWorkedLease()
        _dialog.chkEqualToLeaseTerm.Checked = False
        Assert.False(Current().UsefulLifeIsLeaseTerm)
        Assert.True(_dialog.txtUsefulLifeYears.Enabled)
        ' An end on or before the begin is moved to the day after it.
        _dialog.dtpUsefulLifeEndDate.Value = #1/1/2024#
        Assert.Equal(#2/1/2024#, Current().UsefulLifeEndDate)
        _dialog.txtUsefulLifeYears.Text = "5"
        _dialog.txtUsefulLifeMonths.Text = "0"
        _dialog.txtUsefulLifeDays.Text = "0"
        Raise(_dialog, "UpdateUsefulLifeEndDate")
        Assert.Equal(#1/30/2029#, Current().UsefulLifeEndDate)
        Assert.Equal({"5", "0", "0"}, {_dialog.txtUsefulLifeYears.Text, _dialog.txtUsefulLifeMonths.Text, _dialog.txtUsefulLifeDays.Text})
        ' Under a year, the days count and the end is still the day before.
        _dialog.txtUsefulLifeYears.Text = "0"
        _dialog.txtUsefulLifeMonths.Text = "6"
        _dialog.txtUsefulLifeDays.Text = "10"
        Raise(_dialog, "UpdateUsefulLifeEndDate")
        Assert.Equal(#8/9/2024#, Current().UsefulLifeEndDate)

        _dialog.chkEqualToLeaseTerm.Checked = True
        Assert.Equal(#4/30/2024#, Current().UsefulLifeEndDate)
        Assert.False(_dialog.txtUsefulLifeYears.Enabled)
        ' The same dialog loaded with a lease of its own useful life clears the box.
        Dim lease = Current()
        lease.UsefulLifeIsLeaseTerm = False
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(ScheduleModule.GetCurrentLeaseIndex()) = lease
        _dialog.RefreshView(False)
        Assert.False(_dialog.chkEqualToLeaseTerm.Checked)
        Assert.True(_dialog.txtUsefulLifeYears.Enabled)
    End Sub

    <Fact>
    Public Sub Termination_KeepsItsDateInsideTheTermAndShowsTheGainOrLoss()
        EditWorkedLease()
        _dialog.chkTerminateLease.Checked = True
        Assert.True(Current().IsTerminated)
        Assert.Equal(#4/30/2024#, Current().TerminationDate)
        Assert.True(_dialog.txtConsideration.Enabled)

        _dialog.dtpTerminationDate.Value = #3/15/2024#
        _dialog.txtConsideration.Text = "500"
        Raise(_dialog, "ValidateConsideration")
        Assert.Equal(500D, Current().Consideration)
        Assert.Equal(#3/15/2024#, Current().Schedule.Last().Date)
        ' Loss = 500 + asset 1501.00 - liability 2000.05, as worked in the engine tests.
        Assert.Equal("0.95", _dialog.lblGainLossAmount.Text)

        _dialog.dtpTerminationDate.Value = #6/1/2024#
        Assert.Equal(#4/29/2024#, Current().TerminationDate)
        _dialog.dtpTerminationDate.Value = #1/1/2024#
        Assert.Equal(#2/1/2024#, Current().TerminationDate)

        _dialog.chkTerminateLease.Checked = False
        Assert.False(Current().IsTerminated)
        Assert.Equal(#4/30/2024#, Current().Schedule.Last().Date)
        Assert.Equal("", _dialog.lblGainLossAmount.Text)

        ' A term of one day holds no date strictly inside it: the date is moved once, not forever.
        _dialog.dtpLeaseEndDate.Value = #2/1/2024#
        _dialog.chkTerminateLease.Checked = True
        _dialog.dtpTerminationDate.Value = #6/1/2024#
        Assert.Equal(#1/31/2024#, Current().TerminationDate)
    End Sub

    <Fact>
    Public Sub PaymentRows_AddCopiesTheRowBeforeAndEmptyOrZeroIsPutBack()
        EditWorkedLease()
        Assert.False(RowPart(Of Button)(0, "DeleteButton").Enabled)
        Raise(_dialog, "AddPaymentRow", sender:=AppendButton())
        Dim added = Current().Payments(1)
        Assert.Equal({#3/31/2024#.ToString(), "3", "1010", "Monthly"}, {added.Date.ToString(), CStr(added.Repeats), CStr(added.Amount), added.Frequency.ToString()})
        Assert.Equal("6060.00", _dialog.lblTotalPaymentsAmount.Text)
        Assert.True(RowPart(Of Button)(0, "DeleteButton").Enabled)

        ' The repeats box: zero is put back to the count it had, another count is kept.
        Dim repeats = RowPart(Of TextBox)(1, "RepeatsTextBox")
        Raise(_dialog, "CommitMonths", sender:=repeats)
        repeats.Text = "0"
        Assert.Equal(Color.Red, RowPart(Of Panel)(1, "RepeatsFrame").BackColor)
        Raise(_dialog, "ValidateMonths", sender:=repeats)
        Assert.Equal("3", repeats.Text)
        repeats.Text = "5"
        Raise(_dialog, "ValidateMonths", sender:=repeats)
        Assert.Equal(5, Current().Payments(1).Repeats)

        ' The amount box, entered with its amount shown as currency.
        Dim amount = RowPart(Of TextBox)(0, "AmountTextBox")
        Raise(_dialog, "StripAmountFormatting", sender:=amount)
        Raise(_dialog, "CommitAmount", sender:=amount)
        amount.Text = "0"
        Raise(_dialog, "LeaseTextBoxValidated", sender:=amount)
        Assert.Equal(1010D, Current().Payments(0).Amount)
        amount.Text = "1200"
        Raise(_dialog, "LeaseTextBoxValidated", sender:=amount)
        Assert.Equal(1200D, Current().Payments(0).Amount)

        ' A new first payment date moves the schedule.
        RowPart(Of DateTimePicker)(0, "StartDatePicker").Value = #3/15/2024#
        Assert.Equal(#3/15/2024#, Current().Payments(0).Date)
        Assert.Contains(Current().Schedule, Function(e) e.Date = #3/15/2024# AndAlso e.Amount = 1200D)
    End Sub

    <Fact>
    Public Sub PaymentRows_AnAddedRowStepsOnByItsFrequency()
        EditWorkedLease()
        Dim steps As New Dictionary(Of ScheduleModule.Frequency, Date) From {
            {ScheduleModule.Frequency.Daily, #2/1/2024#}, {ScheduleModule.Frequency.Weekly, #2/7/2024#},
            {ScheduleModule.Frequency.Fortnightly, #2/14/2024#}, {ScheduleModule.Frequency.Monthly, #2/29/2024#},
            {ScheduleModule.Frequency.Quarterly, #4/30/2024#}, {ScheduleModule.Frequency.Yearly, #1/31/2025#}}
        For Each frequency In steps.Keys
            ' One payment on 31 January, so its row shows that date.
            Current().Payments.Clear()
            Current().Payments.Add(New ScheduleModule.EntryLine With {.Date = #1/31/2024#, .Amount = 100D, .Repeats = 1, .Frequency = frequency})
            _dialog.RefreshView(True)
            Raise(_dialog, "AddPaymentRow", sender:=AppendButton())
            Assert.Equal(steps(frequency), Current().Payments(1).Date)
        Next
    End Sub

    <Fact>
    Public Sub SortAndMerge_IsOfferedOnlyWhenTheRowsFoldAndFoldsThem()
        EditWorkedLease()
        Assert.False(_dialog.btnSortAndMerge.Enabled)
        Raise(_dialog, "AddPaymentRow", sender:=AppendButton())
        Assert.True(_dialog.btnSortAndMerge.Enabled)
        Raise(_dialog, "ResetPaymentSchedule")
        Dim folded = Current().Payments.Select(Function(e) e.Date.ToShortDateString() & " " & e.Amount & " x" & e.Repeats).ToArray()
        Assert.Equal({#2/29/2024#.ToShortDateString() & " 1010 x1", #3/31/2024#.ToShortDateString() & " 2020 x2", #5/31/2024#.ToShortDateString() & " 1010 x1"}, folded)
        Assert.False(_dialog.btnSortAndMerge.Enabled)
        Assert.Equal("6060.00", _dialog.lblTotalPaymentsAmount.Text)
    End Sub

    <Fact>
    Public Sub Schedule_IsDrawnAtEachLevelAndShadedUnderThePointer()
        NewPortfolio()
        ' Payments on the 15th, so months hold more than one entry.
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.12D, #2/15/2024#, 3, 1000D)
        Edit()
        Dim heights As New List(Of Integer)
        For Each level In {_dialog.rbtLeaseDetail, _dialog.rbtLeaseMonthly, _dialog.rbtLeaseAnnually}
            level.Checked = True
            PaintSchedule()
            heights.Add(_dialog.pbLeaseAmort.Height)
        Next
        Assert.Equal(ScheduleModule.AdjustmentRule.Yearly, ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).LeaseLevel)
        Assert.True(heights(0) > heights(1) AndAlso heights(1) > heights(2))

        Raise(_dialog, "LeaseAmortMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, CInt(DateRangeHelper.CellSize.Height * 7.5), 0))
        Assert.Equal(DateRangeHelper.CellSize.Height * 7, DateRangeHelper.HoverRowTop)
        Dim shaded = PaintSchedule()
        Raise(_dialog, "LeaseAmortMouseLeave")
        Dim plain = PaintSchedule()
        Dim y = CInt(DateRangeHelper.CellSize.Height * 7.5)
        Assert.NotEqual(plain.GetPixel(5, y), shaded.GetPixel(5, y))
    End Sub

    <Fact>
    Public Sub Closing_OkAndCancelAnswerTheDialogAndEscClosesIt()
        EditWorkedLease()
        Raise(_dialog, "OkButton_Click")
        Assert.Equal(DialogResult.OK, _dialog.DialogResult)
        Raise(_dialog, "CancelButton_Click")
        Assert.Equal(DialogResult.Cancel, _dialog.DialogResult)
        ' Closed without changes, it does not ask and keeps the lease.
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        Raise(_dialog, "ConfirmClose", closing)
        Assert.Equal(DialogResult.OK, _dialog.DialogResult)
        Assert.False(closing.Cancel)

        Dim escape As New KeyPressEventArgs(ChrW(Keys.Escape))
        Raise(_dialog, "frmEditLease_KeyPress", escape)
        Assert.True(escape.Handled)
        Assert.True(_dialog.IsDisposed)
    End Sub

End Class
