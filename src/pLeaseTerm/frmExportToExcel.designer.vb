Namespace pLeaseTerm
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportToExcel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExportToExcel))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlDisclosureYear = New System.Windows.Forms.Panel()
        Me.cmbDisclosureYear = New System.Windows.Forms.ComboBox()
        Me.grpCombinedAmortizationReportingLevel = New System.Windows.Forms.GroupBox()
        Me.optConsolidatedDetail = New System.Windows.Forms.RadioButton()
        Me.optConsolidatedAnnually = New System.Windows.Forms.RadioButton()
        Me.optConsolidatedMonthly = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optLeaseDetail = New System.Windows.Forms.RadioButton()
        Me.optLeaseAnnually = New System.Windows.Forms.RadioButton()
        Me.optLeaseMonthly = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.pnlDisclosureYear.SuspendLayout
        Me.grpCombinedAmortizationReportingLevel.SuspendLayout
        Me.GroupBox1.SuspendLayout
        Me.SuspendLayout
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(332, 178)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(128, 31)
        Me.btnClose.TabIndex = 55
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Font = New System.Drawing.Font("Verdana", 7.8!)
        Me.Label2.Location = New System.Drawing.Point(63, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 16)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "Disclosure Year:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlDisclosureYear
        '
        Me.pnlDisclosureYear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDisclosureYear.Controls.Add(Me.cmbDisclosureYear)
        Me.pnlDisclosureYear.Location = New System.Drawing.Point(176, 20)
        Me.pnlDisclosureYear.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.pnlDisclosureYear.Name = "pnlDisclosureYear"
        Me.pnlDisclosureYear.Size = New System.Drawing.Size(127, 30)
        Me.pnlDisclosureYear.TabIndex = 54
        '
        'cmbDisclosureYear
        '
        Me.cmbDisclosureYear.BackColor = System.Drawing.SystemColors.Window
        Me.cmbDisclosureYear.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDisclosureYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisclosureYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDisclosureYear.Font = New System.Drawing.Font("Verdana", 10.2!)
        Me.cmbDisclosureYear.FormattingEnabled = true
        Me.cmbDisclosureYear.Items.AddRange(New Object() {"2018", "2019"})
        Me.cmbDisclosureYear.Location = New System.Drawing.Point(0, 0)
        Me.cmbDisclosureYear.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmbDisclosureYear.Name = "cmbDisclosureYear"
        Me.cmbDisclosureYear.Size = New System.Drawing.Size(125, 31)
        Me.cmbDisclosureYear.TabIndex = 0
        '
        'grpCombinedAmortizationReportingLevel
        '
        Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.optConsolidatedDetail)
        Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.optConsolidatedAnnually)
        Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.optConsolidatedMonthly)
        Me.grpCombinedAmortizationReportingLevel.Location = New System.Drawing.Point(176, 58)
        Me.grpCombinedAmortizationReportingLevel.Margin = New System.Windows.Forms.Padding(4)
        Me.grpCombinedAmortizationReportingLevel.Name = "grpCombinedAmortizationReportingLevel"
        Me.grpCombinedAmortizationReportingLevel.Padding = New System.Windows.Forms.Padding(4)
        Me.grpCombinedAmortizationReportingLevel.Size = New System.Drawing.Size(265, 44)
        Me.grpCombinedAmortizationReportingLevel.TabIndex = 10008
        Me.grpCombinedAmortizationReportingLevel.TabStop = false
        '
        'optConsolidatedDetail
        '
        Me.optConsolidatedDetail.AutoSize = true
        Me.optConsolidatedDetail.Checked = true
        Me.optConsolidatedDetail.Location = New System.Drawing.Point(13, 16)
        Me.optConsolidatedDetail.Margin = New System.Windows.Forms.Padding(4)
        Me.optConsolidatedDetail.Name = "optConsolidatedDetail"
        Me.optConsolidatedDetail.Size = New System.Drawing.Size(63, 20)
        Me.optConsolidatedDetail.TabIndex = 10003
        Me.optConsolidatedDetail.TabStop = true
        Me.optConsolidatedDetail.Text = "Detail"
        Me.optConsolidatedDetail.UseVisualStyleBackColor = true
        '
        'optConsolidatedAnnually
        '
        Me.optConsolidatedAnnually.AutoSize = true
        Me.optConsolidatedAnnually.Location = New System.Drawing.Point(176, 16)
        Me.optConsolidatedAnnually.Margin = New System.Windows.Forms.Padding(4)
        Me.optConsolidatedAnnually.Name = "optConsolidatedAnnually"
        Me.optConsolidatedAnnually.Size = New System.Drawing.Size(79, 20)
        Me.optConsolidatedAnnually.TabIndex = 10005
        Me.optConsolidatedAnnually.Text = "Annually"
        Me.optConsolidatedAnnually.UseVisualStyleBackColor = true
        '
        'optConsolidatedMonthly
        '
        Me.optConsolidatedMonthly.AutoSize = true
        Me.optConsolidatedMonthly.Location = New System.Drawing.Point(88, 16)
        Me.optConsolidatedMonthly.Margin = New System.Windows.Forms.Padding(4)
        Me.optConsolidatedMonthly.Name = "optConsolidatedMonthly"
        Me.optConsolidatedMonthly.Size = New System.Drawing.Size(74, 20)
        Me.optConsolidatedMonthly.TabIndex = 10004
        Me.optConsolidatedMonthly.Text = "Monthly"
        Me.optConsolidatedMonthly.UseVisualStyleBackColor = true
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optLeaseDetail)
        Me.GroupBox1.Controls.Add(Me.optLeaseAnnually)
        Me.GroupBox1.Controls.Add(Me.optLeaseMonthly)
        Me.GroupBox1.Location = New System.Drawing.Point(176, 102)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(265, 44)
        Me.GroupBox1.TabIndex = 10008
        Me.GroupBox1.TabStop = false
        '
        'optLeaseDetail
        '
        Me.optLeaseDetail.AutoSize = true
        Me.optLeaseDetail.Checked = true
        Me.optLeaseDetail.Location = New System.Drawing.Point(13, 16)
        Me.optLeaseDetail.Margin = New System.Windows.Forms.Padding(4)
        Me.optLeaseDetail.Name = "optLeaseDetail"
        Me.optLeaseDetail.Size = New System.Drawing.Size(63, 20)
        Me.optLeaseDetail.TabIndex = 10003
        Me.optLeaseDetail.TabStop = true
        Me.optLeaseDetail.Text = "Detail"
        Me.optLeaseDetail.UseVisualStyleBackColor = true
        '
        'optLeaseAnnually
        '
        Me.optLeaseAnnually.AutoSize = true
        Me.optLeaseAnnually.Location = New System.Drawing.Point(176, 16)
        Me.optLeaseAnnually.Margin = New System.Windows.Forms.Padding(4)
        Me.optLeaseAnnually.Name = "optLeaseAnnually"
        Me.optLeaseAnnually.Size = New System.Drawing.Size(79, 20)
        Me.optLeaseAnnually.TabIndex = 10005
        Me.optLeaseAnnually.Text = "Annually"
        Me.optLeaseAnnually.UseVisualStyleBackColor = true
        '
        'optLeaseMonthly
        '
        Me.optLeaseMonthly.AutoSize = true
        Me.optLeaseMonthly.Location = New System.Drawing.Point(88, 16)
        Me.optLeaseMonthly.Margin = New System.Windows.Forms.Padding(4)
        Me.optLeaseMonthly.Name = "optLeaseMonthly"
        Me.optLeaseMonthly.Size = New System.Drawing.Size(74, 20)
        Me.optLeaseMonthly.TabIndex = 10004
        Me.optLeaseMonthly.Text = "Monthly"
        Me.optLeaseMonthly.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Font = New System.Drawing.Font("Verdana", 7.8!)
        Me.Label1.Location = New System.Drawing.Point(15, 76)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 16)
        Me.Label1.TabIndex = 10009
        Me.Label1.Text = "Combined Allocation"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Font = New System.Drawing.Font("Verdana", 7.8!)
        Me.Label3.Location = New System.Drawing.Point(51, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 16)
        Me.Label3.TabIndex = 10010
        Me.Label3.Text = "Lease Allocation"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(199, 178)
        Me.btnExport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(128, 31)
        Me.btnExport.TabIndex = 10011
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = true
        '
        'frmExportToExcel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8!, 16!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(475, 224)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpCombinedAmortizationReportingLevel)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.pnlDisclosureYear)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmExportToExcel"
        Me.ShowInTaskbar = false
        Me.Text = "Export to Excel Amortization Setup"
        Me.pnlDisclosureYear.ResumeLayout(false)
        Me.grpCombinedAmortizationReportingLevel.ResumeLayout(false)
        Me.grpCombinedAmortizationReportingLevel.PerformLayout
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents btnClose As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents pnlDisclosureYear As Panel
    Friend WithEvents cmbDisclosureYear As ComboBox
    Friend WithEvents grpCombinedAmortizationReportingLevel As GroupBox
    Friend WithEvents optConsolidatedDetail As RadioButton
    Friend WithEvents optConsolidatedAnnually As RadioButton
    Friend WithEvents optConsolidatedMonthly As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents optLeaseDetail As RadioButton
    Friend WithEvents optLeaseAnnually As RadioButton
    Friend WithEvents optLeaseMonthly As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents btnExport As Button
End Class
End Namespace
