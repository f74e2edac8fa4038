Imports Accounting

Namespace pLeaseTerm
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private _isInitialized As Boolean
    ''' <summary>
    ''' Starts True so RefreshLayout does nothing while the form loads, and any event raised before
    ''' load finishes is ignored. HandleFormLoad clears it just before the single layout refresh at
    ''' the end.
    ''' </summary>
    Friend SuppressEvents As Boolean = True

    Private _components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Load resources and set up environment
    ''' </summary>
    Private Sub HandleFormLoad(sender As Object, e As EventArgs) Handles Me.Load
        ' set up the current view
        pnlLeases.BringToFront()
        ' The lease list is the starting view. The amortization and disclosure views stay hidden
        ' until they are chosen.
        pnlLeases.Visible = True
        pnlDisplayCombinedAmort.Visible = False
        pnlDisplayDisclosures.Visible = False

        ' make sure the license hasn't expired
        If Now > DateSerial(2023, 9, 30) Then
            ' The message is shown before End, which then stops the process so no lease data is
            ' loaded.
            Dim reply = MsgBox(My.Resources.LicenseExpiredMessage, MsgBoxStyle.Critical, My.Resources.Main_ProgramName)
            End
        End If

        CompleteLoad()

    End Sub

    ''' <summary>
    ''' The rest of the form's load, run right after the expiry check.
    ''' </summary>
    Friend Sub CompleteLoad()

        ' set the headers to no visual style so that we can change their colors
        grdLeases.EnableHeadersVisualStyles = False

        ' An empty setting falls back to the user's Documents folder, so the open dialog always
        ' starts in a real folder.
        If My.Settings.LastFileOpenFolder = "" Then My.Settings.LastFileOpenFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        Me.frmFileOpen.InitialDirectory = My.Settings.LastFileOpenFolder

        ' auto-size the comboboxes
        Me.pnlFYEMonth.Size = New Size(cmbFYEMonth.Width + 2, cmbFYEMonth.Height + 2)
        ' Each panel is 2 pixels larger than its combobox in both directions. For example, a
        ' 121x21 combobox gets a 123x23 panel.
        Me.pnlAcctountingStandard.Size = New Size(cmbAccountingStandard.Width + 2, cmbAccountingStandard.Height + 2)
        Me.pnlDisclosureYear.Size = New Size(cmbDisclosureYear.Width + 2, cmbDisclosureYear.Height + 2)

        ' set the default to IFRS 16
        For Counter = 0 To Me.menuItemPortfolio.DropDownItems.Count - 1
            ' Every item in the portfolio dropdown gets the IFRS 16 tag, including separators.
            Me.menuItemPortfolio.DropDownItems(Counter).Tag = My.Resources.LeaseAccStandardIFRS16
        Next

        ' Get the CommandLine Args array first.
        Dim ArgArray() As String
        ' Element 0 is the program path, so the actual arguments start at index 1.
        ArgArray = Environment.GetCommandLineArgs()
        ' Get the upper bound of the array.
        Dim ArgIndex As Integer
        ' The upper bound equals the number of arguments after the program path. For example,
        ' "app.exe a.lp b.lp" gives 2.
        ArgIndex = ArgArray.GetUpperBound(0)

        ' If the First array element is the program name only, do this.
        If ArgIndex = 0 Then
            ' No arguments were passed in the Command line
        Else
            ' Determine What to do with the Command-Line Parameters 
            Dim Verified As Boolean = True
            ' If more than five files are given, the user must confirm. Answering No skips every
            ' file, not just the ones beyond five.
            If ArgIndex > 5 Then
                Verified = MsgBox(My.Resources.Main_UnknownArgumentCount01 & CStr(ArgIndex) & My.Resources.Main_UnknownArgumentCount02, MsgBoxStyle.YesNo, My.Resources.Main_ProgramName) = MsgBoxResult.Yes
            End If

            If Verified Then
                ' Loop through the arguments and process them.
                For Counter = 1 To ArgIndex
                    ' Get the command line argument.
                    ProjectFile.Open(ArgArray(Counter))
                    ' Refresh is False because one layout refresh follows after all files are
                    ' open. RefreshLayout would return early here anyway while SuppressEvents is
                    ' still True.
                    SelectLease(-1, False)
                Next
            End If
        End If

        ' This must be cleared before RefreshLayout, or that call would return without drawing
        ' anything.
        SuppressEvents = False
        RefreshLayout()

    End Sub

    Friend Sub SelectLease(ByVal LeaseNumber As Integer, ByVal Refresh As Boolean)

        ' This acts only on the portfolio at ScheduleModule.CurrentPortfolioIndex, so that index must point into
        ' Portfolios before this is called.
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).ProcessSchedules(LeaseNumber)

        If Refresh Then RefreshLayout()

    End Sub


    ''' <summary>
    ''' Redraw the screen.  The redraws are held with a flag to prevent multiple redraws.  Hopefully this 
    ''' slows down flicker a little bit.
    ''' </summary>
    Private Sub RefreshLayout()
        ' Guards against re-entry. Any call that arrives while a refresh is already running
        ' returns at once, so the screen is rebuilt only once.
        If SuppressEvents Then Exit Sub

        SuppressEvents = True
        RefreshLeaseGrid()
        UpdateLeaseButtons()
        RebuildPortfolioMenu()
        UpdateView()

        SuppressEvents = False

        ' redraw the screen
        Me.Refresh()
        ' Only the report panels that are currently visible get their picture box repainted.
        ' Hidden reports are not redrawn here.
        If pnlCombinedAmort.Visible Then pbCombinedAmort.Refresh()
        If pnlDisplayDisclosures.Visible Then pbDisclosures.Refresh()

    End Sub


End Class
End Namespace
