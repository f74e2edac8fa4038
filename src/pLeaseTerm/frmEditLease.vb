' Declares the controls and private state of a Windows Forms window with inputs for useful life,
' lease termination, gain or loss, consideration and lease modifications, and frees its component
' container on disposal. The constructor runs InitializeComponent before any other setup, so the
' controls declared here exist before anything else uses them. Disposal frees the container first
' and then hands off to the base form, even if freeing the container throws.
Option Strict On

Namespace pLeaseTerm
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditLease
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Cleanup of the container runs only when disposing is True, and is skipped when the
            ' form has no container.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form still releases its resources if the container's
            ' Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls' events, and assigning a new control
    ''' to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents chkEqualToLeaseTerm As System.Windows.Forms.CheckBox
    Friend WithEvents txtUsefulLifeDays As System.Windows.Forms.TextBox
    Friend WithEvents lblUsefulLifeThruDate As System.Windows.Forms.Label
    Friend WithEvents txtUsefulLifeMonths As System.Windows.Forms.TextBox
    Friend WithEvents lblUsefulLifeDays As System.Windows.Forms.Label
    Friend WithEvents dtpUsefulLifeEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblUsefulLifeMonths As System.Windows.Forms.Label
    Friend WithEvents txtUsefulLifeYears As System.Windows.Forms.TextBox
    Friend WithEvents lblUsefulLifeYears As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTerminationDate As System.Windows.Forms.Label
    Friend WithEvents dtpTerminationDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkTerminateLease As System.Windows.Forms.CheckBox
    Friend WithEvents lblGainLossAmount As System.Windows.Forms.Label
    Friend WithEvents lblGainLossLabel As System.Windows.Forms.Label
    Friend WithEvents txtConsideration As System.Windows.Forms.TextBox
    Friend WithEvents lblConsideration As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlLeaseModifications As System.Windows.Forms.Panel
    Friend WithEvents cmbLeaseModifications As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_Manual As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_PBLeaseAmort As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_PaymentAmount As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_UsefulLifeEndDate As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_TerminationDate As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_GASB As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Friend access lets code in the same assembly read or set this ledger account from outside
    ''' the form.
    ''' </summary>
    Friend _lease As Accounting.ScheduleModule.LedgerAccount
    Private _measuredWidthOne As Integer
    Private _measuredWidthTwo As Integer
    Private _actionButton As Button

    ''' <summary>
    ''' Dim at class level makes this Private, and it starts as True as soon as the form is
    ''' constructed.
    ''' </summary>
    Dim _isUpdating As Boolean = True

    ''' <summary>
    ''' Created with the form, so the list starts empty rather than Nothing.
    ''' </summary>
    Dim _paymentRows As New List(Of PaymentRow)

    Private _selectAllPending As Boolean

    Private _repeatsTextBox As TextBox
    Private _activeTextBox As TextBox

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
