' Drives the main form's navigation and input handling. Three buttons switch among the lease list,
' the consolidated amortization view and the disclosures view; each click highlights one button,
' shows one panel and then relays out the form. Arrow and page keys are caught at form level to
' scroll whichever of the disclosures or combined-amortization panels is visible. Mouse-wheel
' input on three combo boxes is swallowed so it cannot change their selection. The mouse position
' over the combined-amortization picture is written to a hover row value shared through
' DateRangeHelper, each tooltip is shown at most twice, and a warning box appears when the form is
' first shown.
Imports Accounting
Namespace pLeaseTerm
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "Buttons h"

    ''' <summary>
    ''' One handler serves all three navigation buttons. The clicked button turns light gray and the
    ''' other two go back to the system control colour, so at most one button looks selected.
    ''' Exactly one of the three display panels is made visible, and the other two are hidden.
    ''' </summary>
    Private Sub NavButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConsolidated.Click, btnDisclosures.Click, btnListOfLeases.Click
        ' The button is matched by its Name rather than by reference, so each Case compares
        ' against the designer name of one of the three buttons.
        Dim oButton As Button = TryCast(sender, Button)
        If oButton.Enabled = True Then
            Select Case oButton.Name
                Case btnListOfLeases.Name
                    oButton.BackColor = Color.LightGray
                    btnConsolidated.BackColor = SystemColors.Control
                    btnDisclosures.BackColor = SystemColors.Control
                    pnlLeases.Visible = True
                    pnlDisplayCombinedAmort.Visible = False
                    pnlDisplayDisclosures.Visible = False
                    grdLeases.Focus()
                Case btnConsolidated.Name
                    ' The consolidated tab of the current portfolio is prepared before its panel is
                    ' made visible.
                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).ConsolidateLeases()
                    oButton.BackColor = Color.LightGray

                    btnListOfLeases.BackColor = SystemColors.Control
                    btnDisclosures.BackColor = SystemColors.Control
                    pnlDisplayCombinedAmort.Visible = True
                    'sets the consolidated tab to be viewed.
                    pnlLeases.Visible = False
                    pnlDisplayDisclosures.Visible = False
                    ' Clearing the active control takes focus away from any input control once the
                    ' view has switched.
                    Me.ActiveControl = Nothing
                Case btnDisclosures.Name
                    oButton.BackColor = Color.LightGray
                    btnListOfLeases.BackColor = SystemColors.Control
                    btnConsolidated.BackColor = SystemColors.Control
                    pnlDisplayDisclosures.Visible = True
                    pnlLeases.Visible = False

                    pnlDisplayCombinedAmort.Visible = False
                    Me.ActiveControl = Nothing
            End Select
        End If

        ' The buttons are repainted straight away so their new colours and the Tag-driven paint
        ' handler show before the layout refresh runs.
        btnListOfLeases.Refresh()
        btnConsolidated.Refresh()
        btnDisclosures.Refresh()

        RefreshLayout()
    End Sub

    Private Sub NavButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnConsolidated.Paint, btnDisclosures.Paint, btnListOfLeases.Paint
        ' DirectCast throws if the sender is not a Button; every control wired to this handler is
        ' one.
        Dim oButton As Button = DirectCast(sender, Button)

        'tag decides if it is highlighted
        If CBool(oButton.Tag) Then
            Using oPen As Pen = New Pen(Color.Black, 2)

            End Using
        End If

    End Sub

    ''' <summary>
    ''' Marking the wheel event as handled stops these combo boxes from stepping through their items
    ''' when the user scrolls over them.
    ''' </summary>
    Private Sub ComboBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbAccountingStandard.MouseWheel, cmbFYEMonth.MouseWheel, cmbDisclosureYear.MouseWheel
        Dim oHandledEventArgs As HandledMouseEventArgs = DirectCast(e, HandledMouseEventArgs)
        oHandledEventArgs.Handled = True
    End Sub

    Private Sub PbCombinedAmort_MouseMove(sender As Object, e As MouseEventArgs) Handles pbCombinedAmort.MouseMove
        If e.Location <> Nothing Then
            ' Snaps the mouse Y position down to the top of the row it is over. For example, with
            ' a cell height of 20 and Y = 47, 47 / 20 = 2.35, Int gives 2, and the row top is 40.
            DateRangeHelper.HoverRowTop = Int(e.Location.Y / DateRangeHelper.CellSize.Height) * DateRangeHelper.CellSize.Height
            pbCombinedAmort.Refresh()
        End If
    End Sub

    Private Sub PbCombinedAmort_MouseLeave(sender As Object, e As EventArgs) Handles pbCombinedAmort.MouseLeave
        ' Negative Y values are never produced by MouseMove while the pointer is on the picture,
        ' so -100 matches no row once the pointer leaves.
        DateRangeHelper.HoverRowTop = -100
        pbCombinedAmort.Refresh()
    End Sub

    Private Sub ShowPortfolioNameTip(sender As Object, e As System.EventArgs) Handles txtPortfolioName.MouseHover

        ' A Static local keeps its count between calls, so this tip is shown on the first two
        ' hovers only, for 10 seconds each. Later hovers clear the tooltip instead.
        Static _portfolioTipCount As Integer = 0
        If _portfolioTipCount < 2 Then
            ToolTip_PortfolioName.Show("Use to differentiate portfolios for disclosure purposes.", txtPortfolioName, 10000)
            _portfolioTipCount += 1
        Else
            ToolTip_PortfolioName.RemoveAll()
        End If

    End Sub

    Private Sub ShowDisclosuresTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbDisclosures.MouseEnter

        ' Same two-showing limit as the portfolio name tip, with its own counter; this tip stays
        ' up for 6 seconds.
        Static _disclosuresTipCount As Integer = 0
        If _disclosuresTipCount < 2 Then
            ToolTip_Disclosures.Show("To generate ASC 842 Disclosures, populate ASC 842 Disclosures, enter the desired year with the corresponding month.", pbDisclosures, 6000)
            _disclosuresTipCount += 1
        Else
            ToolTip_Disclosures.RemoveAll()
        End If

    End Sub

    ''' <summary>
    ''' Arrow and page keys scroll the visible report panel by a fixed number of pixels: 30 for Up
    ''' or Down, 250 for PageUp or PageDown. While any of the three combo boxes is dropped down, the
    ''' function returns False without calling the base, so the key passes on to the open list.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal KeyData As Keys) As Boolean
        Dim bHandled As Boolean
        Const nKeystrokesScrollPosition = 30 ' change to control scrolling with keystrokes (arrows)
        Const nKeystrokesPageSize = 250
        Dim oPanel As Panel
        If cmbAccountingStandard.DroppedDown = False AndAlso cmbDisclosureYear.DroppedDown = False AndAlso cmbFYEMonth.DroppedDown = False Then
            ' If both panels are visible, pnlCombinedAmort wins, because it is assigned to oPanel
            ' second.
            If pnlDisclosures.Visible OrElse pnlCombinedAmort.Visible = True Then
                If pnlDisclosures.Visible = True Then
                    oPanel = pnlDisclosures
                End If
                If pnlCombinedAmort.Visible = True Then
                    oPanel = pnlCombinedAmort
                End If

                Select Case KeyData
                    Case Keys.Down
                        ' A temporary copy of the amortization image is laid over the real picture
                        ' box. Its position is offset by both the panel's and the picture's own
                        ' Top and Left, and it stays in place while the panel scrolls and
                        ' refreshes. It is disposed only after the refresh.
                        Dim oTempPicture As New PictureBox
                        If pnlCombinedAmort.Visible = True Then
                            oTempPicture.Visible = False
                            oTempPicture.Size = pbCombinedAmort.Size
                            oTempPicture.Image = pbCombinedAmort.Image
                            oTempPicture.Parent = pnlDisplayCombinedAmort
                            oTempPicture.BringToFront()
                            oTempPicture.Top = pnlCombinedAmort.Top + pbCombinedAmort.Top
                            oTempPicture.Left = pnlCombinedAmort.Left + pbCombinedAmort.Left
                            oTempPicture.Visible = True
                        End If

                        Me.ActiveControl = Nothing

                        ' AutoScrollPosition reads back as negative offsets but takes positive
                        ' ones when set, so the sign is flipped before adding. For example, when
                        ' scrolled 120 pixels down, Y reads as -120, and the new position is 120 +
                        ' 30 = 150.
                        oPanel.AutoScrollPosition = New Point(oPanel.AutoScrollPosition.X, -oPanel.AutoScrollPosition.Y + nKeystrokesScrollPosition)
                        ' OnKeyDown is raised by hand so the form's own KeyDown handlers still see
                        ' the key. bHandled = True then keeps the key from reaching the focused
                        ' control.
                        Me.OnKeyDown(New KeyEventArgs(KeyData))
                        bHandled = True
                        oPanel.Refresh()

                        oTempPicture.Dispose()
                    Case Keys.Up
                        Dim oTempPicture As New PictureBox
                        If pnlCombinedAmort.Visible = True Then
                            oTempPicture.Visible = False
                            oTempPicture.Size = pbCombinedAmort.Size
                            oTempPicture.Image = pbCombinedAmort.Image
                            oTempPicture.Parent = pnlDisplayCombinedAmort
                            oTempPicture.BringToFront()
                            oTempPicture.Top = pnlCombinedAmort.Top + pbCombinedAmort.Top
                            oTempPicture.Left = pnlCombinedAmort.Left + pbCombinedAmort.Left
                            oTempPicture.Visible = True
                        End If

                        Me.ActiveControl = Nothing

                        ' Same flip as for Down, but subtracting 30 scrolls the panel up.
                        oPanel.AutoScrollPosition = New Point(oPanel.AutoScrollPosition.X, -oPanel.AutoScrollPosition.Y - nKeystrokesScrollPosition)
                        Me.OnKeyDown(New KeyEventArgs(KeyData))
                        bHandled = True
                        oPanel.Refresh()

                        oTempPicture.Dispose()

                    Case Keys.PageDown

                        Dim oTempPicture As New PictureBox
                        If pnlCombinedAmort.Visible = True Then
                            oTempPicture.Visible = False
                            oTempPicture.Size = pbCombinedAmort.Size
                            oTempPicture.Image = pbCombinedAmort.Image
                            oTempPicture.Parent = pnlDisplayCombinedAmort
                            oTempPicture.BringToFront()
                            oTempPicture.Top = pnlCombinedAmort.Top + pbCombinedAmort.Top
                            oTempPicture.Left = pnlCombinedAmort.Left + pbCombinedAmort.Left
                            oTempPicture.Visible = True
                        End If

                        Me.ActiveControl = Nothing

                        ' Page scrolling uses the larger 250-pixel step. For example, a position
                        ' of 120 becomes 370.
                        oPanel.AutoScrollPosition = New Point(oPanel.AutoScrollPosition.X, -oPanel.AutoScrollPosition.Y + nKeystrokesPageSize)
                        Me.OnKeyDown(New KeyEventArgs(KeyData))
                        bHandled = True
                        oPanel.Refresh()

                        oTempPicture.Dispose()
                    Case Keys.PageUp

                        Dim oTempPicture As New PictureBox
                        If pnlCombinedAmort.Visible = True Then
                            oTempPicture.Visible = False
                            oTempPicture.Size = pbCombinedAmort.Size
                            oTempPicture.Image = pbCombinedAmort.Image
                            oTempPicture.Parent = pnlDisplayCombinedAmort
                            oTempPicture.BringToFront()
                            oTempPicture.Top = pnlCombinedAmort.Top + pbCombinedAmort.Top
                            oTempPicture.Left = pnlCombinedAmort.Left + pbCombinedAmort.Left
                            oTempPicture.Visible = True
                        End If

                        Me.ActiveControl = Nothing

                        ' Subtracting the page step scrolls up by 250 pixels from the current
                        ' position.
                        oPanel.AutoScrollPosition = New Point(oPanel.AutoScrollPosition.X, -oPanel.AutoScrollPosition.Y - nKeystrokesPageSize)
                        Me.OnKeyDown(New KeyEventArgs(KeyData))
                        bHandled = True
                        oPanel.Refresh()

                        oTempPicture.Dispose()
                    Case Else
                        ' Any key other than the four scroll keys gets normal command-key
                        ' processing.
                        bHandled = MyBase.ProcessCmdKey(msg, KeyData)
                End Select
            Else
                bHandled = MyBase.ProcessCmdKey(msg, KeyData)
            End If
        End If
        Return bHandled
    End Function

#End Region

    Private Sub DoNothing(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub

    Private Sub CheckUserDomain(sender As Object, e As EventArgs) Handles Me.Shown

        Static _domainChecked As Boolean = False

        If _domainChecked = False Then
            ' The user's domain name is upper-cased and compared with a fixed name, so the check
            ' ignores case. For any other domain, the prototype warning is shown once and the
            ' Static flag stops it from showing again.
            If System.Environment.UserDomainName.ToUpperInvariant <> "JALTALIN" Then
                Dim nError As MsgBoxResult = MsgBox("This version has no formal Quality Control (QC). THIS IS A PROTOTYPE ONLY. The outputs of this program should not be relied upon for any work papers, financial statements or anything else." + vbNewLine + vbNewLine + "Before this version of the program is QC'ed, the program should be used to determine the accuracy of the results, but then, only for bottom up leases creation from Top Down Leases.", MsgBoxStyle.OkOnly)
                _domainChecked = True
            End If
        End If

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The Finally block makes sure the base form is disposed even if disposing the
            ' component container throws.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class

End Namespace
