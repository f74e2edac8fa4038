Imports Accounting

Namespace pLeaseTerm
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Sets up the form according to what leases we have loaded and what is selected.
    ''' </summary>
    Private Sub RebuildPortfolioMenu()
        'enable or disable file saving buttons according to what leases are loaded
        'empty existing leases from the portfolio menu item
        For i As Integer = menuItemPortfolio.DropDownItems.Count - 1 To 7 Step -1
            menuItemPortfolio.DropDownItems.RemoveAt(i)
        Next
        If ScheduleModule.Portfolios.Count > 0 Then
            menuItemPortfolio.DropDownItems.Add(StringTable.ReadString(6302))
            ' Tag -1 marks this heading item so the click handler ignores it.
            menuItemPortfolio.DropDownItems.Item(menuItemPortfolio.DropDownItems.Count - 1).Tag = -1
            For i As Integer = 0 To ScheduleModule.Portfolios.Count - 1
                Dim portfolioItem As New ToolStripMenuItem
                portfolioItem.Text = ScheduleModule.Portfolios(i).Name
                ' The tag is the index into Portfolios that the click handler makes current.
                portfolioItem.Tag = i
                If i = ScheduleModule.CurrentPortfolioIndex Then
                    portfolioItem.Checked = True
                End If
                menuItemPortfolio.DropDownItems.Add(portfolioItem)
            Next
        End If
        If ScheduleModule.Portfolios.Count = 0 Then
            menuItemFileSave.Enabled = False
            menuItemFileSaveAs.Enabled = False
            menuItemFileClose.Enabled = False
        Else
            menuItemFileSave.Enabled = True
            menuItemFileSaveAs.Enabled = True
            menuItemFileClose.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets up the form according to what portfolio is selected
    ''' </summary>
    Private Sub UpdateView()
        Dim portfolio As ScheduleModule.ExportBatch
        If ScheduleModule.Portfolios.Count = 0 Then
            SetPortfolioControlsEnabled(False)
            SetLeaseViewVisible(False)

            cmbDisclosureYear.Items.Clear()
            cmbDisclosureYear.Enabled = False

            btnListOfLeases.Enabled = False
            btnConsolidated.Enabled = False
            btnDisclosures.Enabled = False
            btnExport.Enabled = False
            Exit Sub
        Else
            SetLeaseViewVisible(True)
            portfolio = ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex)
            ' This enables cmbDisclosureYear unconditionally. The accounts check below must run
            ' afterwards to disable it again for a portfolio without leases.
            SetPortfolioControlsEnabled(True)


            txtPortfolioName.Text = portfolio.Name
            Me.Text = StringTable.ReadString(9502) & portfolio.FilePath & StringTable.ReadString(9537) & Me.ProductVersion & StringTable.ReadString(9594) & DateRangeHelper.Caption & StringTable.ReadString(9617)

            ' FiscalYearEndMonth runs 1 to 12 and maps to combo indexes 0 to 11. A value outside
            ' that range throws.
            cmbFYEMonth.SelectedIndex = portfolio.FiscalYearEndMonth - 1

            ' AccountingStandard values other than Off and On leave the previous selection in place.
            Select Case portfolio.AccountingStandard
                Case ScheduleModule.Frequency2.Off
                    cmbAccountingStandard.SelectedIndex = 0
                Case ScheduleModule.Frequency2.On
                    cmbAccountingStandard.SelectedIndex = 1
            End Select

            If ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).Leases.Count = 0 Then
                'there are no leases loaded
                btnListOfLeases.Enabled = True
                btnConsolidated.Enabled = False
                btnDisclosures.Enabled = False
                btnExport.Enabled = False
                cmbDisclosureYear.Items.Clear()
                cmbDisclosureYear.Enabled = False
            Else
                btnListOfLeases.Enabled = True
                btnConsolidated.Enabled = True
                btnDisclosures.Enabled = True
                btnExport.Enabled = True
                cmbDisclosureYear.Enabled = True

                'get the min start date and  max end date for the leases loaded into the portfolio
                Dim minDate As Date = Date.MaxValue
                Dim maxDate As Date = Date.MinValue

                'get min start and max end date in the leases loaded into the portfolio
                For Each lease As ScheduleModule.LedgerAccount In ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).Leases
                    If lease.StartDate < minDate Then
                        minDate = lease.StartDate
                    End If

                    ' Every account needs at least one entry in Schedule, or reading the first
                    ' entry throws. The range covers both the lease dates and the entry dates.
                    If lease.Schedule(0).Date < minDate Then
                        minDate = lease.Schedule(0).Date
                    End If

                    If lease.EndDate > maxDate Then
                        maxDate = lease.EndDate
                    End If

                    If lease.Schedule.Last.Date > maxDate Then
                        maxDate = lease.Schedule.Last.Date
                    End If
                Next

                Dim firstYear As Integer = ScheduleModule.GetFiscalYear(minDate, ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).FiscalYearEndMonth)
                Dim lastYear As Integer = ScheduleModule.GetFiscalYear(maxDate, ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).FiscalYearEndMonth)

                Dim activeYear As Integer = portfolio.DisclosureYear

                cmbDisclosureYear.Items.Clear()
                ' There is one item per fiscal year from the earliest to the latest date. For
                ' example, fiscal years 2021 through 2024 give four items. The portfolio's DisclosureYear is
                ' preselected when it falls inside the range.
                For fy = firstYear To lastYear
                    cmbDisclosureYear.Items.Add(fy)
                    If activeYear = fy Then
                        cmbDisclosureYear.SelectedIndex = cmbDisclosureYear.Items.Count - 1
                    End If
                Next
                'select the nearest end of the list if there are no other matches
                If cmbDisclosureYear.SelectedIndex = -1 Then
                    ' A year before the range selects the first item, and a year after it selects
                    ' the last.
                    If activeYear < cmbDisclosureYear.Items.Item(0) Then
                        cmbDisclosureYear.SelectedIndex = 0
                    Else
                        cmbDisclosureYear.SelectedIndex = cmbDisclosureYear.Items.Count - 1
                    End If
                End If

                Select Case ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).ConsolidatedLevel
                    Case ScheduleModule.AdjustmentRule.None
                        rbtCombinedDetail.Checked = True
                    Case ScheduleModule.AdjustmentRule.Monthly
                        rbtCombinedMonthly.Checked = True
                    Case ScheduleModule.AdjustmentRule.Yearly
                        rbtCombinedAnnually.Checked = True
                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up the form according to what leases we have loaded and what is selected.
    ''' </summary>
    Friend Sub RefreshLeaseGrid()
        'update the grid with the lease information.
        Dim selectedLeases As New List(Of Integer)
        If ScheduleModule.Portfolios.Count = 0 OrElse ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).Leases.Count = 0 Then
            grdLeases.Rows.Clear()
            Exit Sub
        Else
            Dim i As Integer
            For i = 0 To grdLeases.Rows.Count - 1
                ' Tags hold account indexes, not row positions, so the remembered selection
                ' survives the grid having been sorted.
                If grdLeases.Rows.Item(i).Selected = True Then selectedLeases.Add(grdLeases.Rows.Item(i).Tag)
            Next
            grdLeases.Rows.Clear()
            For i = 0 To ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).Leases.Count - 1
                Dim lease As ScheduleModule.LedgerAccount = ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex).Leases.Item(i)
                Dim term As DateRangeHelper.PeriodResult = DateRangeHelper.DescribePeriod(lease.StartDate, lease.EndDate)
                Dim periodMonth As String = term.Description
                Dim terminationDate As String = ""
                ' The termination date column is filled only for terminated leases.
                If lease.IsTerminated Then
                    terminationDate = lease.TerminationDate
                End If

                grdLeases.Rows.Add(New String() {lease.LeaseName, lease.AssetClass, lease.LeaseType.ToString, lease.DiscountRate.ToString(StringTable.ReadString(9622)), lease.StartDate, lease.EndDate, periodMonth, terminationDate, StringTable.ReadString(9641)})
                ' Row i is tagged with account index i before any sort, so the Tag maps a row back
                ' to Leases after sorting.
                grdLeases.Rows.Item(grdLeases.Rows.Count - 1).Tag = i
                If selectedLeases.Contains(i) Then
                    grdLeases.CurrentCell = grdLeases(0, i)
                End If
            Next

            ' Selection is restored in a separate pass once every row exists. At this point row
            ' positions still equal account indexes because the grid has not been sorted again
            ' yet.
            For i = 0 To grdLeases.Rows.Count - 1
                If selectedLeases.Contains(i) Then grdLeases.Rows.Item(i).Selected = True
            Next
            ' The previous sort column and direction are applied again to the rebuilt rows.
            If Not IsNothing(grdLeases.SortedColumn) Then
                Dim sortDirection As System.ComponentModel.ListSortDirection
                If grdLeases.SortOrder = SortOrder.Descending Then
                    sortDirection = System.ComponentModel.ListSortDirection.Descending
                Else
                    sortDirection = System.ComponentModel.ListSortDirection.Ascending
                End If
                grdLeases.Sort(grdLeases.SortedColumn, sortDirection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set the state of the Edit, New and Remove buttons depending on how many leases are selected in the datagrid.
    ''' </summary>
    Friend Sub UpdateLeaseButtons()
        ' Edit needs exactly one selected lease. Copy and Remove accept one or more.
        Dim selRows As Integer = grdLeases.Rows.GetRowCount(DataGridViewElementStates.Selected)
        If selRows = 0 Then
            btnEdit.Enabled = False
            btnCopy.Enabled = False
            btnRemove.Enabled = False
        ElseIf selRows = 1 Then
            btnEdit.Enabled = True
            btnRemove.Enabled = True
            btnCopy.Enabled = True
        ElseIf selRows > 1 Then
            btnEdit.Enabled = False
            btnRemove.Enabled = True
            btnCopy.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enables dis/ables Portfolio controls depending on if we have an open portfolio
    ''' </summary>
    Private Sub SetPortfolioControlsEnabled(ByVal enable As Boolean)
        If enable Then
            btnSavePortfolio.Enabled = True
            btnSavePortfolioAs.Enabled = True
            btnClosePortfolio.Enabled = True
            txtPortfolioName.Enabled = True
            cmbFYEMonth.Enabled = True
            cmbAccountingStandard.Enabled = True
            cmbDisclosureYear.Enabled = True
        Else
            btnSavePortfolio.Enabled = False
            btnSavePortfolioAs.Enabled = False
            btnClosePortfolio.Enabled = False
            txtPortfolioName.Text = ""
            txtPortfolioName.Enabled = False
            Me.Text = StringTable.ReadString(9654) & Me.ProductVersion & StringTable.ReadString(9594) & DateRangeHelper.Caption & StringTable.ReadString(9617)

            ' With no portfolio, the month combo falls back to its twelfth item and the standard
            ' combo to its first.
            cmbFYEMonth.SelectedIndex = 11
            cmbFYEMonth.Enabled = False

            cmbDisclosureYear.Items.Clear()
            cmbDisclosureYear.Enabled = False

            cmbAccountingStandard.SelectedIndex = 0
            cmbAccountingStandard.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Enables display panel buttons and shows panels according to the buttons pressed.
    ''' </summary>
    ''' <param name="enable">Whether we are enabling or disabling these controls</param>
    ''' <remarks>We need to enable/disable these in unison, but not every button should
    ''' be enabled at once, and not every panel shold be displayed at once.  This code
    ''' takes care of it.</remarks>
    Private Sub SetLeaseViewVisible(ByVal enable As Boolean)
        If enable Then
            ' The layout is reset only on the first enable after a disable, so later refreshes
            ' keep whichever panel and button the user last picked.
            If _isInitialized Then

                _isInitialized = False

                'display all the buttons
                btnListOfLeases.Visible = True
                btnConsolidated.Visible = True
                btnDisclosures.Visible = True
                btnExport.Visible = True

                btnListOfLeases.BackColor = Color.LightGray
                btnConsolidated.BackColor = System.Drawing.SystemColors.Control
                btnDisclosures.BackColor = System.Drawing.SystemColors.Control

                'display the leases pane and hide the others
                pnlLeases.Visible = True
                pnlDisplayCombinedAmort.Visible = False
                pnlDisplayDisclosures.Visible = False

            End If
        Else
            'no portfolio is loaded
            _isInitialized = True
            btnListOfLeases.Visible = False
            btnConsolidated.Visible = False
            btnDisclosures.Visible = False
            btnExport.Visible = False

            pnlLeases.Visible = False
            pnlDisplayCombinedAmort.Visible = False
            pnlDisplayDisclosures.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Saves a portfolio to file
    ''' </summary>
    Private Function SavePortfolio(Optional ByVal SaveAs As Boolean = False) As DialogResult

        Dim leasePortfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex)

        ' Only a portfolio with IsFileOpen True and a writable FileHandle is saved straight to
        ' FilePath. A read-only handle turns the save into Save As.
        If leasePortfolio.IsFileOpen AndAlso Not leasePortfolio.FileHandle.CanWrite Then
            SaveAs = True  'the file is locked so always force a save as here
        End If
        ' The dialog is shown whenever Save As was asked for or IsFileOpen is False.
        If SaveAs Or Not leasePortfolio.IsFileOpen Then

            frmFileSave.Filter = StringTable.ReadString(9731)
            frmFileSave.FileName = leasePortfolio.BaseName
            frmFileSave.InitialDirectory = leasePortfolio.FolderPath

            Dim DlgResult As DialogResult = frmFileSave.ShowDialog()

            If DlgResult = DialogResult.OK Then
                ' Saving under a different path releases the old FileHandle and clears IsFileOpen.
                If frmFileSave.FileName <> leasePortfolio.FilePath Then
                    'the file has been renamed, so we need to close the old one
                    If leasePortfolio.IsFileOpen Then leasePortfolio.FileHandle.Close()
                    leasePortfolio.IsFileOpen = False
                End If

                ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = leasePortfolio
                If ProjectFile.Save(leasePortfolio, frmFileSave.FileName) Then
                    leasePortfolio.IsModified = False
                    ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = leasePortfolio
                Else
                    DlgResult = DialogResult.Cancel
                End If
                RefreshLayout()
                My.Settings.LastFileOpenFolder = leasePortfolio.FolderPath

            End If
            ' A Cancel from the dialog, or a failed save, reaches ClosePortfolio, which then keeps
            ' the portfolio open. IsModified stays set when ProjectFile.Save returns False.
            Return DlgResult

        Else
            Dim saved As Boolean = ProjectFile.Save(leasePortfolio, leasePortfolio.FilePath)
            If saved Then
                leasePortfolio.IsModified = False
                ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = leasePortfolio
            End If
            RefreshLayout()
            Return If(saved, DialogResult.OK, DialogResult.Cancel)
        End If

    End Function

    ''' <summary>
    ''' Closes the currently selected portfolio.
    ''' </summary>
    Friend Function ClosePortfolio() As Boolean
        If ScheduleModule.Portfolios.Count = 0 Then
            Return False
        End If
        Dim okayToClose As Boolean = True
        Dim leasePortfolio As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)

        If leasePortfolio.IsModified Then

            ' MsgBoxResult and DialogResult share the same values for Yes and Cancel, which these
            ' comparisons rely on. Answering No closes without saving.
            Dim Result As DialogResult = MsgBox(StringTable.ReadString(9764) & leasePortfolio.BaseName & StringTable.ReadString(9827), MsgBoxStyle.YesNoCancel, StringTable.ReadString(4315))
            If Result = DialogResult.Yes Then
                ' SaveAs is passed as Not IsFileOpen, so a portfolio without IsFileOpen is always saved
                ' through the dialog.
                Result = SavePortfolio(Not leasePortfolio.IsFileOpen)
                If Result = DialogResult.Cancel Then okayToClose = False
            ElseIf Result = DialogResult.Cancel Then
                okayToClose = False
            End If
        End If

        If okayToClose Then
            If ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).IsFileOpen Then
                ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).FileHandle.Dispose()

            End If

            ScheduleModule.Portfolios.RemoveAt(ScheduleModule.CurrentPortfolioIndex)
            If ScheduleModule.Portfolios.Count > 0 Then
                ' Closing the last entry leaves CurrentPortfolioIndex past the end, so it is pulled back to
                ' the new last portfolio. For example, with 3 portfolios, closing index 2 leaves 2
                ' portfolios and CurrentPortfolioIndex becomes 1.
                If ScheduleModule.CurrentPortfolioIndex > ScheduleModule.Portfolios.Count - 1 Then ScheduleModule.CurrentPortfolioIndex = ScheduleModule.Portfolios.Count - 1
                SelectLease(-1, False)
            Else
                ' With no portfolios left, the index is reset to 0. The views check Portfolios.Count
                ' before reading Portfolios at CurrentPortfolioIndex.
                ScheduleModule.CurrentPortfolioIndex = 0
            End If

            'close other data/reports that were displayed
            RefreshLayout()
        End If
        Return okayToClose

    End Function

    ''' <summary>
    ''' Closes the only loaded portfolio if it has no changes and no open file.
    ''' </summary>
    Friend Function CloseSinglePortfolio() As Boolean

        Dim response As Boolean = False

        If ScheduleModule.Portfolios.Count = 1 Then
            Dim portfolio = ScheduleModule.Portfolios.Item(0)
            ' Only a portfolio with IsModified and IsFileOpen both False is closed, so ClosePortfolio
            ' shows no save prompt. True means it was closed.
            If Not portfolio.IsModified AndAlso Not portfolio.IsFileOpen Then
                ClosePortfolio()
                response = True
            End If
        End If

        Return response

    End Function

#Region " File Operations "
    Private Sub OnNewPortfolioClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileNew.Click

        If SuppressEvents Then Exit Sub
        NewPortfolio()

    End Sub

    Private Sub OnOpenPortfolioClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileOpen.Click

        If SuppressEvents Then Exit Sub
        OpenPortfolio()

    End Sub

    Private Sub OnClosePortfolioClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileClose.Click

        If SuppressEvents Then Exit Sub
        ClosePortfolio()

    End Sub

    Private Sub OnSavePortfolioClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileSave.Click

        If SuppressEvents Then Exit Sub
        SavePortfolio()

    End Sub

    Private Sub OnSavePortfolioAsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileSaveAs.Click

        If SuppressEvents Then Exit Sub
        SavePortfolio(True)

    End Sub

    Private Sub OnExitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        menuItemFileExit.Click

        If SuppressEvents Then Exit Sub
        Me.Close()

    End Sub

#End Region


#Region "Portfolio selection"
    Private Sub OnPortfolioMenuItemClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles menuItemPortfolio.DropDownItemClicked

        If SuppressEvents Then Exit Sub
        ' Tag -1 is the heading added by RebuildPortfolioMenu. Other tags are indexes into Portfolios.
        If e.ClickedItem.Tag = -1 Then
            Exit Sub
        Else
            ScheduleModule.CurrentPortfolioIndex = e.ClickedItem.Tag
            RefreshLayout()
        End If


    End Sub

#End Region


End Class
End Namespace
