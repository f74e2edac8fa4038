' Lets the user pick a disclosure year and the detail levels for consolidated and per-lease
' schedules, then exports the current portfolio to a workbook. On load it copies the year list and
' radio choices from the main form and lease editor. On export the radio choices become
' AdjustmentRule values in the two Friend fields, and the chosen year is written into the current
' portfolio before ExportWorkbook runs behind a centred status form.
Imports Accounting

Namespace pLeaseTerm
Public Class frmExportToExcel

    ''' <summary>
    ''' Set only by btnExport_Click, so they hold the levels chosen at the last export.
    ''' </summary>
    Friend _selectedConsolidatedLevel As ScheduleModule.AdjustmentRule
    Friend _selectedLeaseLevel As ScheduleModule.AdjustmentRule

    Private Sub frmExportToExcel_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The panel is 2 pixels larger each way, so a 100x21 combo gets a 102x23 panel.
        pnlDisclosureYear.Size = New Size(cmbDisclosureYear.Width + 2, cmbDisclosureYear.Height + 2)
        cmbDisclosureYear.Items.Clear()
        For Each disclosureYear As Object In My.Forms.MainForm.cmbDisclosureYear.Items
            cmbDisclosureYear.Items.Add(disclosureYear)
        Next
        cmbDisclosureYear.Text = My.Forms.MainForm.cmbDisclosureYear.Text


        optConsolidatedDetail.Checked = My.Forms.MainForm.rbtCombinedDetail.Checked
        optConsolidatedMonthly.Checked = My.Forms.MainForm.rbtCombinedMonthly.Checked
        optConsolidatedAnnually.Checked = My.Forms.MainForm.rbtCombinedAnnually.Checked

        optLeaseDetail.Checked = My.Forms.frmEditLease.rbtLeaseDetail.Checked
        optLeaseMonthly.Checked = My.Forms.frmEditLease.rbtLeaseMonthly.Checked
        optLeaseAnnually.Checked = My.Forms.frmEditLease.rbtLeaseAnnually.Checked


        btnClose.Select()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        ' If no item is selected, SelectedItem is Nothing and CInt returns 0.
        Dim disclosureYear As Integer = CInt(cmbDisclosureYear.SelectedItem)

        If optConsolidatedDetail.Checked Then
            _selectedConsolidatedLevel = ScheduleModule.AdjustmentRule.None
        ElseIf optConsolidatedMonthly.Checked Then
            _selectedConsolidatedLevel = ScheduleModule.AdjustmentRule.Monthly
        Else
            _selectedConsolidatedLevel = ScheduleModule.AdjustmentRule.Yearly
        End If

        If optLeaseDetail.Checked Then
            _selectedLeaseLevel = ScheduleModule.AdjustmentRule.None
        ElseIf optLeaseMonthly.Checked Then
            _selectedLeaseLevel = ScheduleModule.AdjustmentRule.Monthly
        Else
            _selectedLeaseLevel = ScheduleModule.AdjustmentRule.Yearly
        End If


        Me.Cursor = Cursors.WaitCursor
        My.Forms.frmExportStatus.pgbExportStatus.Visible = False
        My.Forms.frmExportStatus.Show()
        ' Centres the status form over this dialog, e.g. X 100, width 400, status width 200 gives
        ' 100 + 200 / 2 = 200.
        My.Forms.frmExportStatus.Location = New Point(CInt(Me.Location.X + (Me.Width - My.Forms.frmExportStatus.Width) / 2), CInt(Me.Location.Y + (Me.Height - My.Forms.frmExportStatus.Height) / 2))
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).ConsolidateLeases()
        Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        batch.DisclosureYear = disclosureYear
        ' The changed batch is stored back into Portfolios so the current portfolio holds the chosen year
        ' before export.
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
        Try
            batch.ExportWorkbook()
        Finally
            Me.Cursor = Cursors.Default

            My.Forms.frmExportStatus.Close()
        End Try

    End Sub

    Private Sub cmbDisclosureYear_MouseWheel(sender As Object, e As MouseEventArgs) Handles cmbDisclosureYear.MouseWheel
        ' Marking the wheel event handled stops scrolling over the combo from changing the year.
        Dim handledArgs = DirectCast(e, HandledMouseEventArgs)
        handledArgs.Handled = True
    End Sub


End Class
End Namespace
