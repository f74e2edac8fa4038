Namespace pLeaseTerm
Partial Class frmEditLease
    Inherits System.Windows.Forms.Form

    Friend WithEvents grpLeaseReportingLevel As System.Windows.Forms.GroupBox
    Friend WithEvents rbtLeaseDetail As System.Windows.Forms.RadioButton
    Friend WithEvents rbtLeaseAnnually As System.Windows.Forms.RadioButton
    Friend WithEvents rbtLeaseMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pbLeaseAmort As System.Windows.Forms.PictureBox
    Friend WithEvents pnlLeasePayments As System.Windows.Forms.Panel
    Friend WithEvents btnSortAndMerge As System.Windows.Forms.Button
    Friend WithEvents pnlCompoundingPeriod As System.Windows.Forms.Panel
    Friend WithEvents cmbCompoundingPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents lblCompoundingPeriod As System.Windows.Forms.Label
    Friend WithEvents dtpLeaseEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpLeaseBeginDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtLeaseName As System.Windows.Forms.TextBox
    Friend WithEvents pnlAssetClass As System.Windows.Forms.Panel
    Friend WithEvents cmbAssetClass As System.Windows.Forms.ComboBox
    Friend WithEvents pnlLeaseType As System.Windows.Forms.Panel
    Friend WithEvents cmbLeaseType As System.Windows.Forms.ComboBox
    Friend WithEvents lblLeaseEndDate As System.Windows.Forms.Label
    Friend WithEvents lblDiscountedValueAmount As System.Windows.Forms.Label
    Friend WithEvents lblTotalPaymentsAmount As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDiscountRate As System.Windows.Forms.TextBox
    Friend WithEvents lblLeaseType As System.Windows.Forms.Label
    Friend WithEvents lblDiscountRate As System.Windows.Forms.Label
    Friend WithEvents lblDiscountedValue As System.Windows.Forms.Label
    Friend WithEvents lblTotalPayments As System.Windows.Forms.Label
    Friend WithEvents lblLeaseBeginDate As System.Windows.Forms.Label
    Friend WithEvents pnlLeaseAmortNew As System.Windows.Forms.Panel
    Friend WithEvents pnlDisplayLeaseAmort As System.Windows.Forms.Panel
    Friend WithEvents txtLeaseTermYears As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLeaseTermMonths As System.Windows.Forms.TextBox
    Friend WithEvents txtLeaseTermDays As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
End Namespace
