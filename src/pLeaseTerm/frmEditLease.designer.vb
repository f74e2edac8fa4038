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

    Private Const strTotalPaymentsTitle As String = "Total payments:"
    Private Const strTotalDiscountedValueTitle As String = "Discounted value:"

    ''' <summary>
    ''' Puts a control on its parent at a place and width, with its caption.
    ''' </summary>
    Private Shared Sub Place(ctl As Control, parent As Control, text As String, x As Integer, y As Integer, width As Integer)
        ctl.Location = New Point(x, y)
        ctl.Width = width
        ctl.Text = text
        If TypeOf ctl Is Label OrElse TypeOf ctl Is CheckBox OrElse TypeOf ctl Is RadioButton Then ctl.Height = 20
        parent.Controls.Add(ctl)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        Me.GroupBox1 = New GroupBox() : Me.GroupBox2 = New GroupBox() : Me.GroupBox3 = New GroupBox() : Me.GroupBox4 = New GroupBox()
        Me.grpLeaseReportingLevel = New GroupBox()
        Me.Label2 = New Label() : Me.Label3 = New Label() : Me.Label4 = New Label() : Me.Label5 = New Label()
        Me.Label6 = New Label() : Me.Label7 = New Label() : Me.Label8 = New Label() : Me.Label9 = New Label()
        Me.txtLeaseName = New TextBox() : Me.pnlAssetClass = New Panel() : Me.cmbAssetClass = New ComboBox()
        Me.lblLeaseType = New Label() : Me.pnlLeaseType = New Panel() : Me.cmbLeaseType = New ComboBox()
        Me.lblDiscountRate = New Label() : Me.txtDiscountRate = New TextBox()
        Me.lblCompoundingPeriod = New Label() : Me.pnlCompoundingPeriod = New Panel() : Me.cmbCompoundingPeriod = New ComboBox()
        Me.lblLeaseBeginDate = New Label() : Me.dtpLeaseBeginDate = New DateTimePicker()
        Me.lblLeaseEndDate = New Label() : Me.dtpLeaseEndDate = New DateTimePicker()
        Me.txtLeaseTermYears = New TextBox() : Me.txtLeaseTermMonths = New TextBox() : Me.txtLeaseTermDays = New TextBox()
        Me.chkEqualToLeaseTerm = New CheckBox() : Me.lblUsefulLifeThruDate = New Label() : Me.dtpUsefulLifeEndDate = New DateTimePicker()
        Me.txtUsefulLifeYears = New TextBox() : Me.lblUsefulLifeYears = New Label()
        Me.txtUsefulLifeMonths = New TextBox() : Me.lblUsefulLifeMonths = New Label()
        Me.txtUsefulLifeDays = New TextBox() : Me.lblUsefulLifeDays = New Label()
        Me.chkTerminateLease = New CheckBox() : Me.lblTerminationDate = New Label() : Me.dtpTerminationDate = New DateTimePicker()
        Me.lblConsideration = New Label() : Me.txtConsideration = New TextBox()
        Me.lblGainLossLabel = New Label() : Me.lblGainLossAmount = New Label()
        Me.pnlLeaseModifications = New Panel() : Me.cmbLeaseModifications = New ComboBox()
        Me.pnlLeasePayments = New Panel() : Me.btnSortAndMerge = New Button()
        Me.lblTotalPayments = New Label() : Me.lblTotalPaymentsAmount = New Label()
        Me.lblDiscountedValue = New Label() : Me.lblDiscountedValueAmount = New Label()
        Me.rbtLeaseDetail = New RadioButton() : Me.rbtLeaseMonthly = New RadioButton() : Me.rbtLeaseAnnually = New RadioButton()
        Me.btnSave = New Button() : Me.btnCancel = New Button()
        Me.pnlDisplayLeaseAmort = New Panel() : Me.pnlLeaseAmortNew = New Panel() : Me.pbLeaseAmort = New PictureBox()
        Me.ToolTip = New ToolTip(_components) : Me.ToolTip_Manual = New ToolTip(_components)
        Me.ToolTip_PBLeaseAmort = New ToolTip(_components) : Me.ToolTip_PaymentAmount = New ToolTip(_components)
        Me.ToolTip_UsefulLifeEndDate = New ToolTip(_components) : Me.ToolTip_TerminationDate = New ToolTip(_components)
        Me.ToolTip_GASB = New ToolTip(_components)
        Me.SuspendLayout()
        '
        'Lease details
        '
        Place(Me.GroupBox1, Me, "Lease", 10, 5, 330) : Me.GroupBox1.Height = 185
        Place(Me.Label3, Me.GroupBox1, "Lease name", 10, 25, 95)
        Place(Me.txtLeaseName, Me.GroupBox1, "", 110, 22, 200)
        Place(Me.Label6, Me.GroupBox1, "Asset class", 10, 55, 95)
        Place(Me.pnlAssetClass, Me.GroupBox1, "", 110, 52, 202)
        Place(Me.cmbAssetClass, Me.pnlAssetClass, "", 1, 1, 200)
        ' The asset classes are the rows the disclosures match each lease's label against.
        For Each id As Integer In {16670, 16679, 16698, 16743, 16762, 16779, 8842, 16118}
            Me.cmbAssetClass.Items.Add(Accounting.StringTable.ReadString(id))
        Next
        Place(Me.lblLeaseType, Me.GroupBox1, "Lease type", 10, 85, 95)
        Place(Me.pnlLeaseType, Me.GroupBox1, "", 110, 82, 122)
        Place(Me.cmbLeaseType, Me.pnlLeaseType, "", 1, 1, 120)
        Me.cmbLeaseType.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbLeaseType.Items.AddRange(New Object() {"Finance", "Operating"})
        Place(Me.lblDiscountRate, Me.GroupBox1, "Discount rate", 10, 115, 95)
        Place(Me.txtDiscountRate, Me.GroupBox1, "", 110, 112, 80)
        Place(Me.lblCompoundingPeriod, Me.GroupBox1, "Compounding", 10, 145, 95)
        Place(Me.pnlCompoundingPeriod, Me.GroupBox1, "", 110, 142, 122)
        Place(Me.cmbCompoundingPeriod, Me.pnlCompoundingPeriod, "", 1, 1, 120)
        Me.pnlCompoundingPeriod.Height = Me.cmbCompoundingPeriod.Height + 2
        Me.cmbCompoundingPeriod.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbCompoundingPeriod.Items.AddRange(New Object() {"Monthly", "Annually"})
        '
        'Lease term
        '
        Place(Me.GroupBox2, Me, "Lease term", 350, 5, 330) : Me.GroupBox2.Height = 115
        Place(Me.lblLeaseBeginDate, Me.GroupBox2, "Begin date", 10, 25, 90)
        Place(Me.dtpLeaseBeginDate, Me.GroupBox2, "", 110, 22, 120)
        Place(Me.lblLeaseEndDate, Me.GroupBox2, "End date", 10, 55, 90)
        Place(Me.dtpLeaseEndDate, Me.GroupBox2, "", 110, 52, 120)
        Place(Me.Label8, Me.GroupBox2, "Term", 10, 85, 50)
        Place(Me.txtLeaseTermYears, Me.GroupBox2, "", 60, 82, 35)
        Place(Me.Label2, Me.GroupBox2, "years", 97, 85, 45)
        Place(Me.txtLeaseTermMonths, Me.GroupBox2, "", 145, 82, 35)
        Place(Me.Label5, Me.GroupBox2, "months", 182, 85, 55)
        Place(Me.txtLeaseTermDays, Me.GroupBox2, "", 240, 82, 35)
        Place(Me.Label7, Me.GroupBox2, "days", 277, 85, 45)
        Me.dtpLeaseBeginDate.Format = DateTimePickerFormat.Short
        Me.dtpLeaseEndDate.Format = DateTimePickerFormat.Short
        '
        'Useful life
        '
        Place(Me.GroupBox4, Me, "Useful life", 350, 125, 330) : Me.GroupBox4.Height = 115
        Place(Me.chkEqualToLeaseTerm, Me.GroupBox4, "Equal to lease term", 10, 22, 200)
        Place(Me.lblUsefulLifeThruDate, Me.GroupBox4, "End date", 10, 55, 90)
        Place(Me.dtpUsefulLifeEndDate, Me.GroupBox4, "", 110, 52, 120)
        Me.dtpUsefulLifeEndDate.Format = DateTimePickerFormat.Short
        Place(Me.txtUsefulLifeYears, Me.GroupBox4, "", 60, 82, 35)
        Place(Me.lblUsefulLifeYears, Me.GroupBox4, "years", 97, 85, 45)
        Place(Me.txtUsefulLifeMonths, Me.GroupBox4, "", 145, 82, 35)
        Place(Me.lblUsefulLifeMonths, Me.GroupBox4, "months", 182, 85, 55)
        Place(Me.txtUsefulLifeDays, Me.GroupBox4, "", 240, 82, 35)
        Place(Me.lblUsefulLifeDays, Me.GroupBox4, "days", 277, 85, 45)
        '
        'Termination and modifications
        '
        Place(Me.GroupBox3, Me, "Termination", 690, 5, 300) : Me.GroupBox3.Height = 150
        Place(Me.chkTerminateLease, Me.GroupBox3, "Terminate lease", 10, 22, 200)
        Place(Me.lblTerminationDate, Me.GroupBox3, "Date", 10, 55, 95)
        Place(Me.dtpTerminationDate, Me.GroupBox3, "", 110, 52, 120)
        Me.dtpTerminationDate.Format = DateTimePickerFormat.Custom
        Place(Me.lblConsideration, Me.GroupBox3, "Consideration", 10, 85, 95)
        Place(Me.txtConsideration, Me.GroupBox3, "", 110, 82, 120)
        Place(Me.lblGainLossLabel, Me.GroupBox3, "Gain (loss)", 10, 115, 95)
        Place(Me.lblGainLossAmount, Me.GroupBox3, "", 110, 115, 120)
        Place(Me.Label4, Me, "Modification", 690, 168, 95)
        Place(Me.pnlLeaseModifications, Me, "", 790, 165, 182)
        Place(Me.cmbLeaseModifications, Me.pnlLeaseModifications, "", 1, 1, 180)
        Me.pnlLeaseModifications.Height = Me.cmbLeaseModifications.Height + 2
        Me.cmbLeaseModifications.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbLeaseModifications.Items.AddRange(New Object() {"None"})
        '
        'Payments and totals
        '
        Place(Me.Label9, Me, "Payments", 10, 245, 200)
        Place(Me.pnlLeasePayments, Me, "", 10, 265, 980) : Me.pnlLeasePayments.Height = 200
        Me.pnlLeasePayments.AutoScroll = True
        Me.pnlLeasePayments.BorderStyle = BorderStyle.FixedSingle
        Place(Me.btnSortAndMerge, Me.pnlLeasePayments, "Sort and merge", 800, 10, 110)
        Place(Me.lblTotalPayments, Me, strTotalPaymentsTitle, 10, 475, 110)
        Place(Me.lblTotalPaymentsAmount, Me, "", 120, 475, 130)
        Place(Me.lblDiscountedValue, Me, strTotalDiscountedValueTitle, 260, 475, 120)
        Place(Me.lblDiscountedValueAmount, Me, "", 380, 475, 130)
        Me.lblTotalPayments.Font = New Font("Segoe UI", 9)
        Me.lblDiscountedValue.Font = New Font("Segoe UI", 9)
        '
        'Reporting level, OK and Cancel
        '
        Place(Me.grpLeaseReportingLevel, Me, "Reporting level", 10, 500, 330) : Me.grpLeaseReportingLevel.Height = 48
        Place(Me.rbtLeaseDetail, Me.grpLeaseReportingLevel, "Detail", 10, 20, 90)
        Place(Me.rbtLeaseMonthly, Me.grpLeaseReportingLevel, "Monthly", 110, 20, 90)
        Place(Me.rbtLeaseAnnually, Me.grpLeaseReportingLevel, "Annually", 210, 20, 90)
        Place(Me.btnSave, Me, "OK", 810, 515, 85)
        Place(Me.btnCancel, Me, "Cancel", 905, 515, 85)
        Me.btnSave.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.btnCancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        '
        'Amortisation schedule
        '
        Place(Me.pnlDisplayLeaseAmort, Me, "", 10, 558, 980) : Me.pnlDisplayLeaseAmort.Height = 190
        Me.pnlDisplayLeaseAmort.BorderStyle = BorderStyle.FixedSingle
        Place(Me.pnlLeaseAmortNew, Me.pnlDisplayLeaseAmort, "", 1, 1, 976) : Me.pnlLeaseAmortNew.Height = 186
        Me.pnlLeaseAmortNew.AutoScroll = True
        Me.pnlLeaseAmortNew.BackColor = Color.White
        Place(Me.pbLeaseAmort, Me.pnlLeaseAmortNew, "", 12, 0, 100)
        '
        'frmEditLease
        '
        Me.ClientSize = New Size(1000, 760)
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Lease"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
