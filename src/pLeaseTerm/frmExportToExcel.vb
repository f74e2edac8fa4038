Imports Accounting
Imports Accounting.Dialogs.Forms2

Namespace pLeaseTerm
Public Class frmExportToExcel

    Friend _selectedConsolidatedLevel As ScheduleModule.AdjustmentRule
    Friend _selectedLeaseLevel As ScheduleModule.AdjustmentRule

    Private Sub frmExportToExcel_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' One pixel of border on each side, e.g. a 125x31 combo gives a 127x33 panel.
        pnlDisclosureYear.Size = New Size(cmbDisclosureYear.Width + 2, cmbDisclosureYear.Height + 2)
        cmbDisclosureYear.Items.Clear()
        For Each disclosureYear As Object In CombinedReportView.cmbDisclosureYear.Items
            cmbDisclosureYear.Items.Add(disclosureYear)
        Next
        cmbDisclosureYear.Text = CombinedReportView.cmbDisclosureYear.Text


        optConsolidatedDetail.Checked = CombinedReportView.rbtCombinedDetail.Checked
        optConsolidatedMonthly.Checked = CombinedReportView.rbtCombinedMonthly.Checked
        optConsolidatedAnnually.Checked = CombinedReportView.rbtCombinedAnnually.Checked

        optLeaseDetail.Checked = LeaseReportView.rbtLeaseDetail.Checked
        optLeaseMonthly.Checked = LeaseReportView.rbtLeaseMonthly.Checked
        optLeaseAnnually.Checked = LeaseReportView.rbtLeaseAnnually.Checked


        btnClose.Select()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Dim disclosureYear As Integer = CInt(cmbDisclosureYear.SelectedItem)

        ' Detail maps to AdjustmentRule.None; anything neither Detail nor Monthly exports as
        ' Yearly.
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
        ExportProgressForm.pgbExportStatus.Visible = False
        ExportProgressForm.Show()
        ' Centres the progress window over this dialog, e.g. X 100, width 500, progress width 300
        ' gives X 200.
        ExportProgressForm.Location = New Point(CInt(Me.Location.X + (Me.Width - ExportProgressForm.Width) / 2), CInt(Me.Location.Y + (Me.Height - ExportProgressForm.Height) / 2))
        ScheduleModule.Pages(ScheduleModule.CurrentIndex).MergeSections()
        Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Pages(ScheduleModule.CurrentIndex)
        batch.Year = disclosureYear
        ' The changed batch is stored back into Pages so the current page holds the chosen year
        ' before export.
        ScheduleModule.Pages(ScheduleModule.CurrentIndex) = batch
        batch.ExportWorkbook()
        Me.Cursor = Cursors.Default

        ExportProgressForm.Close()

    End Sub

    Private Sub cmbDisclosureYear_MouseWheel(sender As Object, e As MouseEventArgs) Handles cmbDisclosureYear.MouseWheel
        ' MouseWheel arrives as HandledMouseEventArgs; marking it handled stops wheel scrolling
        ' over the list from silently changing the disclosure year.
        Dim eH = DirectCast(e, HandledMouseEventArgs)
        eH.Handled = True
    End Sub


End Class
End Namespace
