Namespace pLeaseTerm
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnClosePortfolio As System.Windows.Forms.Button
    Friend WithEvents btnSavePortfolioAs As System.Windows.Forms.Button
    Friend WithEvents btnSavePortfolio As System.Windows.Forms.Button
    Friend WithEvents btnOpenPortfolio As System.Windows.Forms.Button
    Friend WithEvents btnNewPortfolio As System.Windows.Forms.Button
    Friend WithEvents btnConsolidated As System.Windows.Forms.Button
    Friend WithEvents btnDisclosures As System.Windows.Forms.Button
    Friend WithEvents pnlCombinedAmort As System.Windows.Forms.Panel
    Friend WithEvents lblCombinedAmortizationReport As System.Windows.Forms.Label
    Friend WithEvents lblDisclosures As System.Windows.Forms.Label
    Friend WithEvents pnlDisplayDisclosures As System.Windows.Forms.Panel
    Friend WithEvents btnListOfLeases As System.Windows.Forms.Button
    Friend WithEvents pbShade As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip_PortfolioName As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_Disclosures As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LeaseName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AssetClass As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Rate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BeginDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EndDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LeaseTerm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TermDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Modifications As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
End Namespace
