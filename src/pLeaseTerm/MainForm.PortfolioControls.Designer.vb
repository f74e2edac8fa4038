Namespace pLeaseTerm
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents menuPortfolio As System.Windows.Forms.MenuStrip
    Friend WithEvents menuItemPortfolio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LeasesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewLeaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemFileClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemPortfolioSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblAcctStandard As System.Windows.Forms.Label
    Friend WithEvents lblFYEMonth As System.Windows.Forms.Label
    Friend WithEvents txtPortfolioName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbAccountingStandard As System.Windows.Forms.ComboBox
    Friend WithEvents SelectLeaseMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlFYEMonth As System.Windows.Forms.Panel
    Friend WithEvents cmbFYEMonth As System.Windows.Forms.ComboBox
    Friend WithEvents pnlAcctountingStandard As System.Windows.Forms.Panel
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents frmFileSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents frmFileOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents menuItemFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbDisclosures As System.Windows.Forms.PictureBox
    Friend WithEvents pnlDisclosureYear As System.Windows.Forms.Panel
    Friend WithEvents cmbDisclosureYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents grpCombinedAmortizationReportingLevel As System.Windows.Forms.GroupBox
    Friend WithEvents rbtCombinedDetail As System.Windows.Forms.RadioButton
    Friend WithEvents rbtCombinedAnnually As System.Windows.Forms.RadioButton
    Friend WithEvents rbtCombinedMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents pbCombinedAmort As System.Windows.Forms.PictureBox
    Friend WithEvents grdLeases As System.Windows.Forms.DataGridView
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents pnlLeases As System.Windows.Forms.Panel
    Friend WithEvents pnlDisplayCombinedAmort As System.Windows.Forms.Panel
    Friend WithEvents pnlDisclosures As System.Windows.Forms.Panel
    Friend WithEvents menuItemFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlPortfolio As System.Windows.Forms.Panel
End Class
End Namespace
