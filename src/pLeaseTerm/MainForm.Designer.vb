Namespace pLeaseTerm
Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		_components = New System.ComponentModel.Container()
		Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Me.menuPortfolio = New System.Windows.Forms.MenuStrip()
		Me.menuItemPortfolio = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemFileNew = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemFileOpen = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemFileSave = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemFileClose = New System.Windows.Forms.ToolStripMenuItem()
		Me.menuItemPortfolioSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.menuItemFileExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.btnCopy = New System.Windows.Forms.Button()
		Me.btnEdit = New System.Windows.Forms.Button()
		Me.btnRemove = New System.Windows.Forms.Button()
		Me.btnNew = New System.Windows.Forms.Button()
		Me.grdLeases = New System.Windows.Forms.DataGridView()
		Me.LeaseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.AssetClass = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Rate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.BeginDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.EndDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.LeaseTerm = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TermDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Modifications = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.pbCombinedAmort = New System.Windows.Forms.PictureBox()
		Me.pbDisclosures = New System.Windows.Forms.PictureBox()
		Me.grpCombinedAmortizationReportingLevel = New System.Windows.Forms.GroupBox()
		Me.rbtCombinedDetail = New System.Windows.Forms.RadioButton()
		Me.rbtCombinedAnnually = New System.Windows.Forms.RadioButton()
		Me.rbtCombinedMonthly = New System.Windows.Forms.RadioButton()
		Me.lblAcctStandard = New System.Windows.Forms.Label()
		Me.lblFYEMonth = New System.Windows.Forms.Label()
		Me.txtPortfolioName = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.cmbAccountingStandard = New System.Windows.Forms.ComboBox()
		Me.pnlFYEMonth = New System.Windows.Forms.Panel()
		Me.cmbFYEMonth = New System.Windows.Forms.ComboBox()
		Me.pnlAcctountingStandard = New System.Windows.Forms.Panel()
		Me.btnExport = New System.Windows.Forms.Button()
		Me.frmFileSave = New System.Windows.Forms.SaveFileDialog()
		Me.frmFileOpen = New System.Windows.Forms.OpenFileDialog()
		Me.pnlDisclosureYear = New System.Windows.Forms.Panel()
		Me.cmbDisclosureYear = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.pnlLeases = New System.Windows.Forms.Panel()
		Me.btnConsolidated = New System.Windows.Forms.Button()
		Me.btnDisclosures = New System.Windows.Forms.Button()
		Me.pnlDisplayCombinedAmort = New System.Windows.Forms.Panel()
		Me.lblCombinedAmortizationReport = New System.Windows.Forms.Label()
		Me.pnlCombinedAmort = New System.Windows.Forms.Panel()
		Me.pnlDisclosures = New System.Windows.Forms.Panel()
		Me.lblDisclosures = New System.Windows.Forms.Label()
		Me.pnlPortfolio = New System.Windows.Forms.Panel()
		Me.btnClosePortfolio = New System.Windows.Forms.Button()
		Me.btnSavePortfolioAs = New System.Windows.Forms.Button()
		Me.btnSavePortfolio = New System.Windows.Forms.Button()
		Me.btnOpenPortfolio = New System.Windows.Forms.Button()
		Me.btnNewPortfolio = New System.Windows.Forms.Button()
		Me.pnlDisplayDisclosures = New System.Windows.Forms.Panel()
		Me.btnListOfLeases = New System.Windows.Forms.Button()
		Me.pbShade = New System.Windows.Forms.PictureBox()
		Me.ToolTip_PortfolioName = New System.Windows.Forms.ToolTip(Me._components)
		Me.ToolTip_Disclosures = New System.Windows.Forms.ToolTip(Me._components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me._components)
		Me.menuPortfolio.SuspendLayout()
		CType(Me.grdLeases, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbCombinedAmort, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbDisclosures, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.grpCombinedAmortizationReportingLevel.SuspendLayout()
		Me.pnlFYEMonth.SuspendLayout()
		Me.pnlAcctountingStandard.SuspendLayout()
		Me.pnlDisclosureYear.SuspendLayout()
		Me.pnlLeases.SuspendLayout()
		Me.pnlDisplayCombinedAmort.SuspendLayout()
		Me.pnlCombinedAmort.SuspendLayout()
		Me.pnlDisclosures.SuspendLayout()
		Me.pnlPortfolio.SuspendLayout()
		Me.pnlDisplayDisclosures.SuspendLayout()
		CType(Me.pbShade, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'menuPortfolio
		'
		Me.menuPortfolio.BackColor = System.Drawing.SystemColors.Control
		Me.menuPortfolio.ImageScalingSize = New System.Drawing.Size(20, 20)
		Me.menuPortfolio.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemPortfolio})
		Me.menuPortfolio.Location = New System.Drawing.Point(0, 0)
		Me.menuPortfolio.Name = "menuPortfolio"
		Me.menuPortfolio.Padding = New System.Windows.Forms.Padding(6, 2, 0, 2)
		Me.menuPortfolio.Size = New System.Drawing.Size(1604, 28)
		Me.menuPortfolio.TabIndex = 3
		Me.menuPortfolio.Text = "menuProgram"
		'
		'menuItemPortfolio
		'
		Me.menuItemPortfolio.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuItemFileNew, Me.menuItemFileOpen, Me.menuItemFileSave, Me.menuItemFileSaveAs, Me.menuItemFileClose, Me.menuItemPortfolioSeparator1, Me.menuItemFileExit})
		Me.menuItemPortfolio.Name = "menuItemPortfolio"
		Me.menuItemPortfolio.Size = New System.Drawing.Size(46, 24)
		Me.menuItemPortfolio.Text = "File"
		'
		'menuItemFileNew
		'
		Me.menuItemFileNew.Name = "menuItemFileNew"
		Me.menuItemFileNew.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileNew.Text = "New Portfolio"
		'
		'menuItemFileOpen
		'
		Me.menuItemFileOpen.Name = "menuItemFileOpen"
		Me.menuItemFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
		Me.menuItemFileOpen.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileOpen.Text = "Open Portfolio"
		'
		'menuItemFileSave
		'
		Me.menuItemFileSave.Name = "menuItemFileSave"
		Me.menuItemFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
		Me.menuItemFileSave.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileSave.Text = "Save"
		'
		'menuItemFileSaveAs
		'
		Me.menuItemFileSaveAs.Name = "menuItemFileSaveAs"
		Me.menuItemFileSaveAs.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileSaveAs.Text = "Save Portfolio As..."
		'
		'menuItemFileClose
		'
		Me.menuItemFileClose.Name = "menuItemFileClose"
		Me.menuItemFileClose.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileClose.Text = "Close"
		'
		'menuItemPortfolioSeparator1
		'
		Me.menuItemPortfolioSeparator1.Name = "menuItemPortfolioSeparator1"
		Me.menuItemPortfolioSeparator1.Size = New System.Drawing.Size(189, 6)
		'
		'menuItemFileExit
		'
		Me.menuItemFileExit.Name = "menuItemFileExit"
		Me.menuItemFileExit.Size = New System.Drawing.Size(192, 26)
		Me.menuItemFileExit.Text = "Exit"
		'
		'btnCopy
		'
		Me.btnCopy.Location = New System.Drawing.Point(210, 9)
		Me.btnCopy.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnCopy.Name = "btnCopy"
		Me.btnCopy.Size = New System.Drawing.Size(92, 35)
		Me.btnCopy.TabIndex = 2
		Me.btnCopy.Text = "Copy"
		Me.btnCopy.UseVisualStyleBackColor = True
		'
		'btnEdit
		'
		Me.btnEdit.Location = New System.Drawing.Point(110, 9)
		Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnEdit.Name = "btnEdit"
		Me.btnEdit.Size = New System.Drawing.Size(92, 35)
		Me.btnEdit.TabIndex = 1
		Me.btnEdit.Text = "Edit"
		Me.btnEdit.UseVisualStyleBackColor = True
		'
		'btnRemove
		'
		Me.btnRemove.Location = New System.Drawing.Point(310, 9)
		Me.btnRemove.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnRemove.Name = "btnRemove"
		Me.btnRemove.Size = New System.Drawing.Size(92, 35)
		Me.btnRemove.TabIndex = 3
		Me.btnRemove.Text = "Remove"
		Me.btnRemove.UseVisualStyleBackColor = True
		'
		'btnNew
		'
		Me.btnNew.Location = New System.Drawing.Point(10, 9)
		Me.btnNew.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnNew.Name = "btnNew"
		Me.btnNew.Size = New System.Drawing.Size(92, 35)
		Me.btnNew.TabIndex = 0
		Me.btnNew.Text = "New"
		Me.btnNew.UseVisualStyleBackColor = True
		'
		'grdLeases
		'
		Me.grdLeases.AllowUserToAddRows = False
		Me.grdLeases.AllowUserToDeleteRows = False
		Me.grdLeases.AllowUserToResizeRows = False
		Me.grdLeases.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.grdLeases.BackgroundColor = System.Drawing.SystemColors.Control
		Me.grdLeases.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
		DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.ControlLight
		DataGridViewCellStyle3.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.ControlLight
		DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
		DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.grdLeases.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
		Me.grdLeases.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.grdLeases.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LeaseName, Me.AssetClass, Me.Type, Me.Rate, Me.BeginDate, Me.EndDate, Me.LeaseTerm, Me.TermDate, Me.Modifications})
		DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle4.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle4.Padding = New System.Windows.Forms.Padding(4)
		DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.GradientInactiveCaption
		DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.grdLeases.DefaultCellStyle = DataGridViewCellStyle4
		Me.grdLeases.Location = New System.Drawing.Point(29, 51)
		Me.grdLeases.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.grdLeases.Name = "grdLeases"
		Me.grdLeases.RowHeadersVisible = False
		Me.grdLeases.RowHeadersWidth = 51
		Me.grdLeases.RowTemplate.DividerHeight = 3
		Me.grdLeases.RowTemplate.Height = 32
		Me.grdLeases.RowTemplate.ReadOnly = True
		Me.grdLeases.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.grdLeases.Size = New System.Drawing.Size(966, 85)
		Me.grdLeases.TabIndex = 4
		'
		'LeaseName
		'
		Me.LeaseName.HeaderText = "Lease Name"
		Me.LeaseName.MinimumWidth = 6
		Me.LeaseName.Name = "LeaseName"
		Me.LeaseName.ReadOnly = True
		Me.LeaseName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
		Me.LeaseName.Width = 350
		'
		'AssetClass
		'
		Me.AssetClass.HeaderText = "Asset Class"
		Me.AssetClass.MinimumWidth = 6
		Me.AssetClass.Name = "AssetClass"
		Me.AssetClass.ReadOnly = True
		Me.AssetClass.Width = 150
		'
		'Type
		'
		Me.Type.HeaderText = "Type"
		Me.Type.MinimumWidth = 6
		Me.Type.Name = "Type"
		Me.Type.ReadOnly = True
		Me.Type.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
		Me.Type.Width = 110
		'
		'Rate
		'
		Me.Rate.HeaderText = "Rate"
		Me.Rate.MinimumWidth = 6
		Me.Rate.Name = "Rate"
		Me.Rate.ReadOnly = True
		Me.Rate.Width = 110
		'
		'BeginDate
		'
		Me.BeginDate.HeaderText = "Begin Date"
		Me.BeginDate.MinimumWidth = 6
		Me.BeginDate.Name = "BeginDate"
		Me.BeginDate.ReadOnly = True
		Me.BeginDate.Width = 110
		'
		'EndDate
		'
		Me.EndDate.HeaderText = "End Date"
		Me.EndDate.MinimumWidth = 6
		Me.EndDate.Name = "EndDate"
		Me.EndDate.ReadOnly = True
		Me.EndDate.Width = 110
		'
		'LeaseTerm
		'
		Me.LeaseTerm.HeaderText = "Term"
		Me.LeaseTerm.MinimumWidth = 6
		Me.LeaseTerm.Name = "LeaseTerm"
		Me.LeaseTerm.ReadOnly = True
		Me.LeaseTerm.Width = 200
		'
		'TermDate
		'
		Me.TermDate.HeaderText = "Term Date"
		Me.TermDate.MinimumWidth = 6
		Me.TermDate.Name = "TermDate"
		Me.TermDate.ReadOnly = True
		Me.TermDate.Width = 125
		'
		'Modifications
		'
		Me.Modifications.HeaderText = "Modifications"
		Me.Modifications.MinimumWidth = 6
		Me.Modifications.Name = "Modifications"
		Me.Modifications.ReadOnly = True
		Me.Modifications.Width = 125
		'
		'pbCombinedAmort
		'
		Me.pbCombinedAmort.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.pbCombinedAmort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pbCombinedAmort.Location = New System.Drawing.Point(22, 18)
		Me.pbCombinedAmort.Margin = New System.Windows.Forms.Padding(2)
		Me.pbCombinedAmort.Name = "pbCombinedAmort"
		Me.pbCombinedAmort.Size = New System.Drawing.Size(141, 56)
		Me.pbCombinedAmort.TabIndex = 10007
		Me.pbCombinedAmort.TabStop = False
		'
		'pbDisclosures
		'
		Me.pbDisclosures.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.pbDisclosures.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pbDisclosures.Location = New System.Drawing.Point(60, 32)
		Me.pbDisclosures.Margin = New System.Windows.Forms.Padding(2)
		Me.pbDisclosures.Name = "pbDisclosures"
		Me.pbDisclosures.Size = New System.Drawing.Size(112, 53)
		Me.pbDisclosures.TabIndex = 1
		Me.pbDisclosures.TabStop = False
		'
		'grpCombinedAmortizationReportingLevel
		'
		Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.rbtCombinedDetail)
		Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.rbtCombinedAnnually)
		Me.grpCombinedAmortizationReportingLevel.Controls.Add(Me.rbtCombinedMonthly)
		Me.grpCombinedAmortizationReportingLevel.Location = New System.Drawing.Point(4, -4)
		Me.grpCombinedAmortizationReportingLevel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.grpCombinedAmortizationReportingLevel.Name = "grpCombinedAmortizationReportingLevel"
		Me.grpCombinedAmortizationReportingLevel.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.grpCombinedAmortizationReportingLevel.Size = New System.Drawing.Size(249, 45)
		Me.grpCombinedAmortizationReportingLevel.TabIndex = 10007
		Me.grpCombinedAmortizationReportingLevel.TabStop = False
		'
		'rbtCombinedDetail
		'
		Me.rbtCombinedDetail.AutoSize = True
		Me.rbtCombinedDetail.Checked = True
		Me.rbtCombinedDetail.Location = New System.Drawing.Point(12, 16)
		Me.rbtCombinedDetail.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.rbtCombinedDetail.Name = "rbtCombinedDetail"
		Me.rbtCombinedDetail.Size = New System.Drawing.Size(63, 20)
		Me.rbtCombinedDetail.TabIndex = 10003
		Me.rbtCombinedDetail.TabStop = True
		Me.rbtCombinedDetail.Text = "Detail"
		Me.rbtCombinedDetail.UseVisualStyleBackColor = True
		'
		'rbtCombinedAnnually
		'
		Me.rbtCombinedAnnually.AutoSize = True
		Me.rbtCombinedAnnually.Location = New System.Drawing.Point(165, 16)
		Me.rbtCombinedAnnually.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.rbtCombinedAnnually.Name = "rbtCombinedAnnually"
		Me.rbtCombinedAnnually.Size = New System.Drawing.Size(79, 20)
		Me.rbtCombinedAnnually.TabIndex = 10005
		Me.rbtCombinedAnnually.Text = "Annually"
		Me.rbtCombinedAnnually.UseVisualStyleBackColor = True
		'
		'rbtCombinedMonthly
		'
		Me.rbtCombinedMonthly.AutoSize = True
		Me.rbtCombinedMonthly.Location = New System.Drawing.Point(82, 16)
		Me.rbtCombinedMonthly.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.rbtCombinedMonthly.Name = "rbtCombinedMonthly"
		Me.rbtCombinedMonthly.Size = New System.Drawing.Size(74, 20)
		Me.rbtCombinedMonthly.TabIndex = 10004
		Me.rbtCombinedMonthly.Text = "Monthly"
		Me.rbtCombinedMonthly.UseVisualStyleBackColor = True
		'
		'lblAcctStandard
		'
		Me.lblAcctStandard.AutoSize = True
		Me.lblAcctStandard.BackColor = System.Drawing.Color.Gainsboro
		Me.lblAcctStandard.Font = New System.Drawing.Font("Times New Roman", 7.8!)
		Me.lblAcctStandard.Location = New System.Drawing.Point(660, 19)
		Me.lblAcctStandard.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblAcctStandard.Name = "lblAcctStandard"
		Me.lblAcctStandard.Size = New System.Drawing.Size(94, 16)
		Me.lblAcctStandard.TabIndex = 50
		Me.lblAcctStandard.Text = "Reporting Std"
		Me.lblAcctStandard.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'lblFYEMonth
		'
		Me.lblFYEMonth.AutoSize = True
		Me.lblFYEMonth.BackColor = System.Drawing.Color.Gainsboro
		Me.lblFYEMonth.Font = New System.Drawing.Font("Times New Roman", 7.8!)
		Me.lblFYEMonth.Location = New System.Drawing.Point(922, 20)
		Me.lblFYEMonth.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblFYEMonth.Name = "lblFYEMonth"
		Me.lblFYEMonth.Size = New System.Drawing.Size(72, 16)
		Me.lblFYEMonth.TabIndex = 49
		Me.lblFYEMonth.Text = "FYE Month"
		Me.lblFYEMonth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'txtPortfolioName
		'
		Me.txtPortfolioName.BackColor = System.Drawing.SystemColors.Window
		Me.txtPortfolioName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtPortfolioName.Font = New System.Drawing.Font("Times New Roman", 10.2!)
		Me.txtPortfolioName.Location = New System.Drawing.Point(120, 54)
		Me.txtPortfolioName.Margin = New System.Windows.Forms.Padding(2)
		Me.txtPortfolioName.Name = "txtPortfolioName"
		Me.txtPortfolioName.Size = New System.Drawing.Size(758, 30)
		Me.txtPortfolioName.TabIndex = 5
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.Color.Gainsboro
		Me.Label1.Font = New System.Drawing.Font("Times New Roman", 7.8!)
		Me.Label1.Location = New System.Drawing.Point(18, 60)
		Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(96, 16)
		Me.Label1.TabIndex = 48
		Me.Label1.Text = "Portfolio Name"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmbAccountingStandard
		'
		Me.cmbAccountingStandard.BackColor = System.Drawing.SystemColors.Window
		Me.cmbAccountingStandard.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmbAccountingStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAccountingStandard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmbAccountingStandard.Font = New System.Drawing.Font("Times New Roman", 10.2!)
		Me.cmbAccountingStandard.FormattingEnabled = True
		Me.cmbAccountingStandard.Items.AddRange(New Object() {"IFRS 16", "ASC 842"})
		Me.cmbAccountingStandard.Location = New System.Drawing.Point(0, 0)
		Me.cmbAccountingStandard.Margin = New System.Windows.Forms.Padding(2)
		Me.cmbAccountingStandard.Name = "cmbAccountingStandard"
		Me.cmbAccountingStandard.Size = New System.Drawing.Size(118, 31)
		Me.cmbAccountingStandard.TabIndex = 0
		'
		'pnlFYEMonth
		'
		Me.pnlFYEMonth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlFYEMonth.Controls.Add(Me.cmbFYEMonth)
		Me.pnlFYEMonth.Location = New System.Drawing.Point(1001, 10)
		Me.pnlFYEMonth.Margin = New System.Windows.Forms.Padding(2)
		Me.pnlFYEMonth.Name = "pnlFYEMonth"
		Me.pnlFYEMonth.Size = New System.Drawing.Size(120, 31)
		Me.pnlFYEMonth.TabIndex = 7
		'
		'cmbFYEMonth
		'
		Me.cmbFYEMonth.BackColor = System.Drawing.SystemColors.Window
		Me.cmbFYEMonth.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmbFYEMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFYEMonth.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmbFYEMonth.Font = New System.Drawing.Font("Times New Roman", 10.2!)
		Me.cmbFYEMonth.FormattingEnabled = True
		Me.cmbFYEMonth.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
		Me.cmbFYEMonth.Location = New System.Drawing.Point(0, 0)
		Me.cmbFYEMonth.Margin = New System.Windows.Forms.Padding(2)
		Me.cmbFYEMonth.Name = "cmbFYEMonth"
		Me.cmbFYEMonth.Size = New System.Drawing.Size(118, 31)
		Me.cmbFYEMonth.TabIndex = 0
		'
		'pnlAcctountingStandard
		'
		Me.pnlAcctountingStandard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlAcctountingStandard.Controls.Add(Me.cmbAccountingStandard)
		Me.pnlAcctountingStandard.Location = New System.Drawing.Point(759, 10)
		Me.pnlAcctountingStandard.Margin = New System.Windows.Forms.Padding(2)
		Me.pnlAcctountingStandard.Name = "pnlAcctountingStandard"
		Me.pnlAcctountingStandard.Size = New System.Drawing.Size(120, 31)
		Me.pnlAcctountingStandard.TabIndex = 6
		'
		'btnExport
		'
		Me.btnExport.Location = New System.Drawing.Point(1142, 10)
		Me.btnExport.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
		Me.btnExport.Name = "btnExport"
		Me.btnExport.Size = New System.Drawing.Size(119, 31)
		Me.btnExport.TabIndex = 51
		Me.btnExport.Text = "Export"
		Me.btnExport.UseVisualStyleBackColor = True
		'
		'frmFileSave
		'
		Me.frmFileSave.DefaultExt = "xlsx"
		Me.frmFileSave.Filter = "Excel files (*.xlsx)|*.xlsx"
		Me.frmFileSave.Title = "Put a name on this file"
		'
		'frmFileOpen
		'
		Me.frmFileOpen.DefaultExt = "xlsx"
		Me.frmFileOpen.Filter = "Excel files (*.xlsx)|*.xlsx"
		Me.frmFileOpen.ShowHelp = True
		Me.frmFileOpen.Title = "Find the Portfolio File to Open"
		'
		'pnlDisclosureYear
		'
		Me.pnlDisclosureYear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlDisclosureYear.Controls.Add(Me.cmbDisclosureYear)
		Me.pnlDisclosureYear.Location = New System.Drawing.Point(1001, 55)
		Me.pnlDisclosureYear.Margin = New System.Windows.Forms.Padding(2)
		Me.pnlDisclosureYear.Name = "pnlDisclosureYear"
		Me.pnlDisclosureYear.Size = New System.Drawing.Size(120, 31)
		Me.pnlDisclosureYear.TabIndex = 8
		'
		'cmbDisclosureYear
		'
		Me.cmbDisclosureYear.BackColor = System.Drawing.SystemColors.Window
		Me.cmbDisclosureYear.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmbDisclosureYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDisclosureYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmbDisclosureYear.Font = New System.Drawing.Font("Times New Roman", 10.2!)
		Me.cmbDisclosureYear.FormattingEnabled = True
		Me.cmbDisclosureYear.Items.AddRange(New Object() {"IFRS 16", "ASC 842"})
		Me.cmbDisclosureYear.Location = New System.Drawing.Point(0, 0)
		Me.cmbDisclosureYear.Margin = New System.Windows.Forms.Padding(2)
		Me.cmbDisclosureYear.Name = "cmbDisclosureYear"
		Me.cmbDisclosureYear.Size = New System.Drawing.Size(118, 31)
		Me.cmbDisclosureYear.TabIndex = 0
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.Color.Gainsboro
		Me.Label2.Font = New System.Drawing.Font("Times New Roman", 7.8!)
		Me.Label2.Location = New System.Drawing.Point(896, 65)
		Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(103, 16)
		Me.Label2.TabIndex = 53
		Me.Label2.Text = "Disclosure Year"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'pnlLeases
		'
		Me.pnlLeases.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.pnlLeases.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlLeases.Controls.Add(Me.btnCopy)
		Me.pnlLeases.Controls.Add(Me.btnNew)
		Me.pnlLeases.Controls.Add(Me.btnEdit)
		Me.pnlLeases.Controls.Add(Me.grdLeases)
		Me.pnlLeases.Controls.Add(Me.btnRemove)
		Me.pnlLeases.Location = New System.Drawing.Point(221, 219)
		Me.pnlLeases.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pnlLeases.Name = "pnlLeases"
		Me.pnlLeases.Size = New System.Drawing.Size(1043, 160)
		Me.pnlLeases.TabIndex = 1
		'
		'btnConsolidated
		'
		Me.btnConsolidated.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnConsolidated.Location = New System.Drawing.Point(169, 151)
		Me.btnConsolidated.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnConsolidated.Name = "btnConsolidated"
		Me.btnConsolidated.Size = New System.Drawing.Size(159, 35)
		Me.btnConsolidated.TabIndex = 55
		Me.btnConsolidated.Text = "Consolidated"
		Me.btnConsolidated.UseVisualStyleBackColor = True
		'
		'btnDisclosures
		'
		Me.btnDisclosures.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnDisclosures.Location = New System.Drawing.Point(326, 151)
		Me.btnDisclosures.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnDisclosures.Name = "btnDisclosures"
		Me.btnDisclosures.Size = New System.Drawing.Size(159, 35)
		Me.btnDisclosures.TabIndex = 54
		Me.btnDisclosures.Text = "Disclosures"
		Me.btnDisclosures.UseVisualStyleBackColor = True
		'
		'pnlDisplayCombinedAmort
		'
		Me.pnlDisplayCombinedAmort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlDisplayCombinedAmort.Controls.Add(Me.lblCombinedAmortizationReport)
		Me.pnlDisplayCombinedAmort.Controls.Add(Me.grpCombinedAmortizationReportingLevel)
		Me.pnlDisplayCombinedAmort.Controls.Add(Me.pnlCombinedAmort)
		Me.pnlDisplayCombinedAmort.Location = New System.Drawing.Point(94, 386)
		Me.pnlDisplayCombinedAmort.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pnlDisplayCombinedAmort.Name = "pnlDisplayCombinedAmort"
		Me.pnlDisplayCombinedAmort.Size = New System.Drawing.Size(538, 170)
		Me.pnlDisplayCombinedAmort.TabIndex = 10009
		'
		'lblCombinedAmortizationReport
		'
		Me.lblCombinedAmortizationReport.AutoSize = True
		Me.lblCombinedAmortizationReport.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCombinedAmortizationReport.Location = New System.Drawing.Point(408, 18)
		Me.lblCombinedAmortizationReport.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblCombinedAmortizationReport.Name = "lblCombinedAmortizationReport"
		Me.lblCombinedAmortizationReport.Size = New System.Drawing.Size(338, 33)
		Me.lblCombinedAmortizationReport.TabIndex = 10010
		Me.lblCombinedAmortizationReport.Text = "Combined Amortization Report"
		Me.lblCombinedAmortizationReport.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlCombinedAmort
		'
		Me.pnlCombinedAmort.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.pnlCombinedAmort.AutoScroll = True
		Me.pnlCombinedAmort.AutoScrollMargin = New System.Drawing.Size(10, 10)
		Me.pnlCombinedAmort.Controls.Add(Me.pbCombinedAmort)
		Me.pnlCombinedAmort.Location = New System.Drawing.Point(49, 54)
		Me.pnlCombinedAmort.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pnlCombinedAmort.Name = "pnlCombinedAmort"
		Me.pnlCombinedAmort.Size = New System.Drawing.Size(450, 125)
		Me.pnlCombinedAmort.TabIndex = 10009
		'
		'pnlDisclosures
		'
		Me.pnlDisclosures.AutoScroll = True
		Me.pnlDisclosures.AutoScrollMargin = New System.Drawing.Size(10, 10)
		Me.pnlDisclosures.Controls.Add(Me.pbDisclosures)
		Me.pnlDisclosures.Location = New System.Drawing.Point(136, 45)
		Me.pnlDisclosures.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pnlDisclosures.Name = "pnlDisclosures"
		Me.pnlDisclosures.Size = New System.Drawing.Size(418, 99)
		Me.pnlDisclosures.TabIndex = 10010
		'
		'lblDisclosures
		'
		Me.lblDisclosures.AutoSize = True
		Me.lblDisclosures.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDisclosures.Location = New System.Drawing.Point(286, 8)
		Me.lblDisclosures.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.lblDisclosures.Name = "lblDisclosures"
		Me.lblDisclosures.Size = New System.Drawing.Size(143, 33)
		Me.lblDisclosures.TabIndex = 10011
		Me.lblDisclosures.Text = "Disclosures"
		Me.lblDisclosures.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlPortfolio
		'
		Me.pnlPortfolio.BackColor = System.Drawing.Color.Gainsboro
		Me.pnlPortfolio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlPortfolio.Controls.Add(Me.btnClosePortfolio)
		Me.pnlPortfolio.Controls.Add(Me.btnSavePortfolioAs)
		Me.pnlPortfolio.Controls.Add(Me.btnSavePortfolio)
		Me.pnlPortfolio.Controls.Add(Me.btnOpenPortfolio)
		Me.pnlPortfolio.Controls.Add(Me.btnNewPortfolio)
		Me.pnlPortfolio.Controls.Add(Me.Label1)
		Me.pnlPortfolio.Controls.Add(Me.btnExport)
		Me.pnlPortfolio.Controls.Add(Me.pnlFYEMonth)
		Me.pnlPortfolio.Controls.Add(Me.txtPortfolioName)
		Me.pnlPortfolio.Controls.Add(Me.lblFYEMonth)
		Me.pnlPortfolio.Controls.Add(Me.lblAcctStandard)
		Me.pnlPortfolio.Controls.Add(Me.Label2)
		Me.pnlPortfolio.Controls.Add(Me.pnlAcctountingStandard)
		Me.pnlPortfolio.Controls.Add(Me.pnlDisclosureYear)
		Me.pnlPortfolio.Location = New System.Drawing.Point(10, 40)
		Me.pnlPortfolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pnlPortfolio.Name = "pnlPortfolio"
		Me.pnlPortfolio.Size = New System.Drawing.Size(1543, 103)
		Me.pnlPortfolio.TabIndex = 0
		'
		'btnClosePortfolio
		'
		Me.btnClosePortfolio.Location = New System.Drawing.Point(410, 10)
		Me.btnClosePortfolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnClosePortfolio.Name = "btnClosePortfolio"
		Me.btnClosePortfolio.Size = New System.Drawing.Size(92, 31)
		Me.btnClosePortfolio.TabIndex = 4
		Me.btnClosePortfolio.Text = "Close"
		Me.btnClosePortfolio.UseVisualStyleBackColor = True
		'
		'btnSavePortfolioAs
		'
		Me.btnSavePortfolioAs.Location = New System.Drawing.Point(310, 10)
		Me.btnSavePortfolioAs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnSavePortfolioAs.Name = "btnSavePortfolioAs"
		Me.btnSavePortfolioAs.Size = New System.Drawing.Size(92, 31)
		Me.btnSavePortfolioAs.TabIndex = 3
		Me.btnSavePortfolioAs.Text = "Save As..."
		Me.btnSavePortfolioAs.UseVisualStyleBackColor = True
		'
		'btnSavePortfolio
		'
		Me.btnSavePortfolio.Location = New System.Drawing.Point(210, 10)
		Me.btnSavePortfolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnSavePortfolio.Name = "btnSavePortfolio"
		Me.btnSavePortfolio.Size = New System.Drawing.Size(92, 31)
		Me.btnSavePortfolio.TabIndex = 2
		Me.btnSavePortfolio.Text = "Save"
		Me.btnSavePortfolio.UseVisualStyleBackColor = True
		'
		'btnOpenPortfolio
		'
		Me.btnOpenPortfolio.Location = New System.Drawing.Point(110, 10)
		Me.btnOpenPortfolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnOpenPortfolio.Name = "btnOpenPortfolio"
		Me.btnOpenPortfolio.Size = New System.Drawing.Size(92, 31)
		Me.btnOpenPortfolio.TabIndex = 1
		Me.btnOpenPortfolio.Text = "Open"
		Me.btnOpenPortfolio.UseVisualStyleBackColor = True
		'
		'btnNewPortfolio
		'
		Me.btnNewPortfolio.Location = New System.Drawing.Point(10, 10)
		Me.btnNewPortfolio.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnNewPortfolio.Name = "btnNewPortfolio"
		Me.btnNewPortfolio.Size = New System.Drawing.Size(92, 31)
		Me.btnNewPortfolio.TabIndex = 0
		Me.btnNewPortfolio.Text = "New"
		Me.btnNewPortfolio.UseVisualStyleBackColor = True
		'
		'pnlDisplayDisclosures
		'
		Me.pnlDisplayDisclosures.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlDisplayDisclosures.Controls.Add(Me.lblDisclosures)
		Me.pnlDisplayDisclosures.Controls.Add(Me.pnlDisclosures)
		Me.pnlDisplayDisclosures.Location = New System.Drawing.Point(706, 386)
		Me.pnlDisplayDisclosures.Margin = New System.Windows.Forms.Padding(1)
		Me.pnlDisplayDisclosures.Name = "pnlDisplayDisclosures"
		Me.pnlDisplayDisclosures.Size = New System.Drawing.Size(681, 142)
		Me.pnlDisplayDisclosures.TabIndex = 10011
		'
		'btnListOfLeases
		'
		Me.btnListOfLeases.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnListOfLeases.Location = New System.Drawing.Point(12, 151)
		Me.btnListOfLeases.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.btnListOfLeases.Name = "btnListOfLeases"
		Me.btnListOfLeases.Size = New System.Drawing.Size(159, 35)
		Me.btnListOfLeases.TabIndex = 10012
		Me.btnListOfLeases.Tag = "True"
		Me.btnListOfLeases.Text = "List of Leases"
		Me.btnListOfLeases.UseVisualStyleBackColor = True
		'
		'pbShade
		'
		Me.pbShade.Location = New System.Drawing.Point(674, 555)
		Me.pbShade.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
		Me.pbShade.Name = "pbShade"
		Me.pbShade.Size = New System.Drawing.Size(761, 94)
		Me.pbShade.TabIndex = 10013
		Me.pbShade.TabStop = False
		Me.pbShade.Visible = False
		'
		'ToolTip_PortfolioName
		'
		Me.ToolTip_PortfolioName.ShowAlways = True
		'
		'ToolTip_Disclosures
		'
		Me.ToolTip_Disclosures.ShowAlways = True
		'
		'Timer1
		'
		Me.Timer1.Enabled = True
		Me.Timer1.Interval = 50
		'
		'MainForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(1604, 662)
		Me.Controls.Add(Me.pbShade)
		Me.Controls.Add(Me.btnListOfLeases)
		Me.Controls.Add(Me.btnConsolidated)
		Me.Controls.Add(Me.pnlDisplayDisclosures)
		Me.Controls.Add(Me.btnDisclosures)
		Me.Controls.Add(Me.pnlPortfolio)
		Me.Controls.Add(Me.pnlDisplayCombinedAmort)
		Me.Controls.Add(Me.menuPortfolio)
		Me.Controls.Add(Me.pnlLeases)
		Me.DoubleBuffered = True
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MainMenuStrip = Me.menuPortfolio
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.Name = "MainForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
		Me.Text = "Asset Management System - Income Statement Impact"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.menuPortfolio.ResumeLayout(False)
		Me.menuPortfolio.PerformLayout()
		CType(Me.grdLeases, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbCombinedAmort, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbDisclosures, System.ComponentModel.ISupportInitialize).EndInit()
		Me.grpCombinedAmortizationReportingLevel.ResumeLayout(False)
		Me.grpCombinedAmortizationReportingLevel.PerformLayout()
		Me.pnlFYEMonth.ResumeLayout(False)
		Me.pnlAcctountingStandard.ResumeLayout(False)
		Me.pnlDisclosureYear.ResumeLayout(False)
		Me.pnlLeases.ResumeLayout(False)
		Me.pnlDisplayCombinedAmort.ResumeLayout(False)
		Me.pnlDisplayCombinedAmort.PerformLayout()
		Me.pnlCombinedAmort.ResumeLayout(False)
		Me.pnlDisclosures.ResumeLayout(False)
		Me.pnlPortfolio.ResumeLayout(False)
		Me.pnlPortfolio.PerformLayout()
		Me.pnlDisplayDisclosures.ResumeLayout(False)
		Me.pnlDisplayDisclosures.PerformLayout()
		CType(Me.pbShade, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
End Namespace
