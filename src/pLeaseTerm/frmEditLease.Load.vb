' Sets up the lease-editing form on load and refreshes its view of the current lease. FormLoad
' checks the clock against a fixed cutoff first, then hands off to CompleteLoad, which sets
' tooltips, builds the payment-row button, measures title widths and sizes the panels. RefreshView
' recalculates the current lease's schedules and reloads the form, using _isUpdating to stop
' re-entry.
Namespace pLeaseTerm
Partial Public Class frmEditLease
    Inherits System.Windows.Forms.Form

    Private Sub FormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim dUnrecognized As DateTime = Now()
        dUnrecognized = dUnrecognized.AddDays(1)
        dUnrecognized = dUnrecognized.AddDays(-1)
        ' Once the current time passes the cutoff, End stops the whole process, so CompleteLoad
        ' never runs.
        If dUnrecognized > #09/30/2023# Then
            MsgBox("This version of Lease Schedule is now out of date. Please acquire an updated version.", MsgBoxStyle.Critical, "Invalid date")
            End
        End If

        CompleteLoad()

    End Sub

    ''' <summary>
    ''' The rest of the form's load, run right after the expiry check.
    ''' </summary>
    Friend Sub CompleteLoad()

        ToolTip.SetToolTip(txtLeaseName, "Enter a name for this lease. It should match the name used for the Right to Use (RTU) asset")
        ToolTip.SetToolTip(cmbAssetClass, "Identify the type of asset class for the Right to Use Asset.")
        ToolTip.SetToolTip(cmbLeaseModifications, "If this schedule is a reassessment due to a lease modification, choose the appropriate treatment here. New payments added in the modification must be entered manually.")
        ToolTip.SetToolTip(lblTotalPaymentsAmount, "If you are unable to see the full value, move the mouse pointer here for a pop-up tooltip.")
        ToolTip.SetToolTip(lblDiscountedValueAmount, "If you are unable to see the full value, move the mouse pointer here for a pop-up tooltip.")
        ToolTip.SetToolTip(txtConsideration, "Copy and paste the lease asset value of the lease into this cell as the consideration paid for the lease. Copy and paste the lease asset and lease liability amounts from the beginning of Box 1 in the LandeNo Due from Treasury excel file")
        ToolTip.SetToolTip(btnSortAndMerge, "Click here to sort the payment schedule by date.")

        ' Choosing index 0 needs the combo to hold at least one item, or setting it throws.
        cmbLeaseModifications.SelectedIndex = 0

        txtLeaseName.SelectAll()

        txtLeaseName.Select()


        ' The button is built only once, so calling CompleteLoad again does not attach its
        ' handlers twice.
        If IsNothing(_actionButton) Then
            _actionButton = New System.Windows.Forms.Button
            _actionButton.Parent = pnlLeasePayments
            _actionButton.TabIndex = 9990

            AddHandler _actionButton.Paint, AddressOf PaintInsertButton
            AddHandler _actionButton.Click, AddressOf AddPaymentRow
            AddHandler _actionButton.MouseHover, AddressOf ShowManualTip

        End If

        btnSortAndMerge.TabIndex = 9991


        ' Widths are measured in Segoe UI 9 and stored in the fields for later layout; the font
        ' and graphics are disposed right after.
        Dim grfx As Graphics = Me.CreateGraphics


        Dim measureFont As New Font("Segoe UI", 9)
        Me._measuredWidthOne = CInt(grfx.MeasureString(strTotalPaymentsTitle, measureFont).Width)
        Me._measuredWidthTwo = CInt(grfx.MeasureString(strTotalDiscountedValueTitle, measureFont).Width)


        measureFont.Dispose()
        grfx.Dispose()


        ' Each panel is 2 pixels larger than its combo, leaving a one-pixel border: a 121x23 combo
        ' gives a 123x25 panel.
        pnlLeaseType.Size = New Size(cmbLeaseType.Width + 2, cmbLeaseType.Height + 2)
        pnlAssetClass.Size = New Size(cmbAssetClass.Width + 2, cmbAssetClass.Height + 2)

        ' The flag must be clear here, or RefreshView would return without doing anything.
        _isUpdating = False

        LayoutLeaseControls(Nothing, Nothing)

        RefreshView(True)


    End Sub
    ''' <summary>
    ''' The flag is set while details load, so any RefreshView call triggered by that loading
    ''' returns early instead of recursing.
    ''' </summary>
    Friend Sub RefreshView(dataOK As Boolean)
        If _isUpdating Then
            Return
        End If

        If dataOK Then
            Dim batch As Accounting.ScheduleModule.ExportBatch = Accounting.ScheduleModule.Portfolios(Accounting.ScheduleModule.CurrentPortfolioIndex)
            batch.ProcessSchedules(Accounting.ScheduleModule.GetCurrentLeaseIndex())
        End If

        _isUpdating = True
        LoadLeaseDetails()
        _isUpdating = False
        pbLeaseAmort.Refresh()

    End Sub

End Class
End Namespace
