Namespace pLeaseTerm
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportStatus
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
        Me.pgbExportStatus = New System.Windows.Forms.ProgressBar()
        Me.lblExportStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'pgbExportStatus
        '
        Me.pgbExportStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pgbExportStatus.Location = New System.Drawing.Point(27, 132)
        Me.pgbExportStatus.Name = "pgbExportStatus"
        Me.pgbExportStatus.Size = New System.Drawing.Size(442, 25)
        Me.pgbExportStatus.TabIndex = 0
        '
        'lblExportStatus
        '
        Me.lblExportStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!)
        Me.lblExportStatus.Location = New System.Drawing.Point(12, 28)
        Me.lblExportStatus.Name = "lblExportStatus"
        Me.lblExportStatus.Size = New System.Drawing.Size(475, 89)
        Me.lblExportStatus.TabIndex = 1
        Me.lblExportStatus.Text = "Label1"
        '
        'frmExportStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(499, 178)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblExportStatus)
        Me.Controls.Add(Me.pgbExportStatus)
        Me.Name = "frmExportStatus"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Export in Progress"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pgbExportStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents lblExportStatus As System.Windows.Forms.Label

End Class
End Namespace
