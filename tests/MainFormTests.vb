''' <summary>
''' The main window's own handlers, run on My.Forms.MainForm behind its Load handler's expiry
''' check: opening, saving and closing portfolios, the portfolio's settings, the lease list, the
''' view buttons, the Consolidated and Disclosures views on screen and File > Exit. The steps
''' behind a message box or a file dialog are left out.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly _form As MainForm = My.MyProject.Forms.MainForm
    Private ReadOnly _files As New List(Of String)

    Public Sub New()
        ' The end of CompleteLoad; the rest of it reads the test host's command line.
        _form.SuppressEvents = False
        NewPortfolio()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        NewPortfolio()
        _files.ForEach(Sub(f) File.Delete(f))
    End Sub

    Private Function NewFile() As String
        _files.Add(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".lpf"))
        Return _files.Last()
    End Function

    ''' <summary>Saves the current portfolio under a name, as Save As does once its dialog is answered.</summary>
    Private Function SaveCurrent(name As String) As String
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.Name = name
        ' Save As lets go of a file already held before it saves under the new name.
        If page.IsFileOpen Then page.FileHandle.Close()
        page.IsFileOpen = False
        Dim saved = NewFile()
        Assert.True(ProjectFile.Save(page, saved))
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        Return saved
    End Function

    Private Function Current() As ScheduleModule.ExportBatch
        Return ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
    End Function

    ''' <summary>Draws the consolidated schedule, as the Consolidated panel's Paint handler does once shown.</summary>
    Private Sub PaintConsolidated()
        Using picture As New Bitmap(2000, 2000), canvas = Graphics.FromImage(picture)
            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen
            DateRangeHelper.Options.Canvas = canvas
            DateRangeHelper.ExportSchedule(Current().Consolidated)
        End Using
    End Sub

    <Fact>
    Public Sub OpenedFiles_EachIsComputedAndTheLastIsShownWithItsLeasesListed()
        AddWorkedLease()
        Dim first = SaveCurrent("First")
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.08D, #2/15/2024#, 3, 1000D)
        Dim second = SaveCurrent("Second")
        Dim saved = Current()
        NewPortfolio()
        ScheduleModule.Portfolios.Clear()

        ' As the start opens the files named on its command line, and Open its chosen file.
        For Each name In {first, second}
            ProjectFile.Open(name)
            _form.SelectLease(-1, False)
        Next
        RunMethod(_form, "RefreshLayout")

        Assert.Equal(2, ScheduleModule.Portfolios.Count)
        Assert.Equal(1, ScheduleModule.CurrentPortfolioIndex)
        Assert.Equal("Second", _form.txtPortfolioName.Text)
        Assert.Contains(second, _form.Text)
        Assert.Equal(2970.4D, Current().Leases(0).DiscountedValue)
        ' One row per lease, its columns filled from the lease.
        Assert.Equal(2, _form.grdLeases.Rows.Count)
        For index As Integer = 0 To 1
            Dim lease = saved.Leases(index)
            Dim cells = _form.grdLeases.Rows(index).Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)).ToArray()
            Assert.Equal({lease.LeaseName, lease.AssetClass, lease.LeaseType.ToString(), lease.DiscountRate.ToString(), CStr(lease.StartDate), CStr(lease.EndDate),
                          DateRangeHelper.DescribePeriod(lease.StartDate, lease.EndDate).Description}, cells.Take(7).ToArray())
        Next
        For Each page In ScheduleModule.Portfolios
            page.FileHandle.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub Save_WritesTheHeldFileAgain()
        AddWorkedLease()
        Dim saved = SaveCurrent("Before")
        _form.txtPortfolioName.Text = "After"
        Assert.True(Current().IsModified)
        Raise(_form, "btnSavePortfolio_Click")
        Assert.False(Current().IsModified)
        Assert.Equal(saved, Current().FilePath)
        Current().FileHandle.Dispose()
        ProjectFile.Open(saved)
        Assert.Equal("After", Current().Name)
        Current().FileHandle.Dispose()
    End Sub

    <Fact>
    Public Sub Close_AnUnmodifiedPortfolioClosesAndReleasesItsFile()
        ScheduleModule.AddPortfolio()
        Dim saved = SaveCurrent("Held")
        Raise(_form, "btnClosePortfolio_Click")
        Assert.Equal(1, ScheduleModule.Portfolios.Count)
        Assert.Equal(0, ScheduleModule.CurrentPortfolioIndex)
        ' Nothing holds the file any more, so it opens for sole use.
        Using New FileStream(saved, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    <Fact>
    Public Sub PortfolioSettings_MarkItModifiedAndANewYearEndMovesTheYears()
        AddWorkedLease()
        RunMethod(_form, "RefreshLayout")
        _form.txtPortfolioName.Text = "Leases"
        Assert.Equal("Leases", Current().Name)
        Assert.True(Current().IsModified)

        ' A year ending in February: March starts a new fiscal year, so the amortisation to
        ' date restarts there and the years run to 2025.
        Assert.Equal(1959.2D, TestSupport.Lease(0).Schedule(2).Totals.AmortizationExpenseYearToDate)
        Dim page = Current()
        page.IsModified = False
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        _form.cmbFYEMonth.SelectedIndex = 1
        Assert.Equal(2, Current().FiscalYearEndMonth)
        Assert.True(Current().IsModified)
        Assert.Equal(979.6D, TestSupport.Lease(0).Schedule(2).Totals.AmortizationExpenseYearToDate)
        Assert.Equal({2024, 2025}, _form.cmbDisclosureYear.Items.Cast(Of Integer)().ToArray())

        page = Current()
        page.IsModified = False
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        _form.cmbDisclosureYear.SelectedIndex = 0
        Assert.Equal(2024, Current().DisclosureYear)
        Assert.True(Current().IsModified)
    End Sub

    <Fact>
    Public Sub LeaseList_TheSelectionSetsTheButtonsAndCopyAppendsEachSelectedLease()
        AddWorkedLease()
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.08D, #2/15/2024#, 3, 1000D)
        RunMethod(_form, "RefreshLayout")
        Dim buttons = Function() {_form.btnEdit.Enabled, _form.btnCopy.Enabled, _form.btnRemove.Enabled}
        _form.grdLeases.ClearSelection()
        Assert.Equal({False, False, False}, buttons())
        _form.grdLeases.Rows(0).Selected = True
        Assert.Equal({True, True, True}, buttons())
        _form.grdLeases.Rows(1).Selected = True
        Assert.Equal({False, True, True}, buttons())

        Raise(_form, "btnCopy_Click")
        Dim leases = Current().Leases
        Assert.Equal(4, leases.Count)
        Assert.True(Current().IsModified)
        Assert.Equal(4, _form.grdLeases.Rows.Count)
        ' Each copy has its source's terms and its own computed schedule.
        For Each copy In leases.Skip(2)
            Assert.Single(leases.Take(2), Function(source) ScheduleModule.AreLeasesEqual(source, copy))
            Assert.NotEmpty(copy.Schedule)
        Next
        Assert.NotEqual(leases(2).DiscountedValue, leases(3).DiscountedValue)
    End Sub

    <Fact>
    Public Sub ViewButtons_SwitchThePanelsAndTheConsolidatedScheduleFollowsItsLevel()
        AddWorkedLease()
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.08D, #2/15/2024#, 3, 1000D)
        RunMethod(_form, "RefreshLayout")
        Raise(_form, "NavButton_Click", sender:=_form.btnConsolidated)
        Assert.True(MadeVisible(_form.pnlDisplayCombinedAmort))
        Assert.False(MadeVisible(_form.pnlLeases))
        Assert.Equal(Color.LightGray, _form.btnConsolidated.BackColor)
        ' The portfolio is merged, one entry per date.
        Dim dates = Current().Leases.SelectMany(Function(a) a.Schedule).Select(Function(e) e.Date).Distinct().OrderBy(Function(d) d)
        Assert.Equal(dates, Current().Consolidated.Schedule.Select(Function(e) e.Date))

        ' Detail, Monthly, Annually: each level is kept on the portfolio and draws fewer rows.
        Dim heights As New List(Of Integer)
        For Each level In {_form.rbtCombinedDetail, _form.rbtCombinedMonthly, _form.rbtCombinedAnnually}
            level.Checked = True
            PaintConsolidated()
            heights.Add(_form.pbCombinedAmort.Height)
        Next
        Assert.Equal(ScheduleModule.AdjustmentRule.Yearly, Current().ConsolidatedLevel)
        Assert.True(heights(0) > heights(1) AndAlso heights(1) > heights(2))
        ' The hovered row is shaded from its top.
        Raise(_form, "PbCombinedAmort_MouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, CInt(DateRangeHelper.CellSize.Height * 3.5), 0))
        Assert.Equal(DateRangeHelper.CellSize.Height * 3, DateRangeHelper.HoverRowTop)
        Raise(_form, "PbCombinedAmort_MouseLeave")
        Assert.Equal(-100, DateRangeHelper.HoverRowTop)

        Raise(_form, "NavButton_Click", sender:=_form.btnDisclosures)
        Assert.True(MadeVisible(_form.pnlDisplayDisclosures))
        Assert.False(MadeVisible(_form.pnlDisplayCombinedAmort))
        Raise(_form, "NavButton_Click", sender:=_form.btnListOfLeases)
        Assert.True(MadeVisible(_form.pnlLeases))
        Assert.False(MadeVisible(_form.pnlDisplayDisclosures))

        ' With no portfolio open the views and view buttons are hidden and its controls disabled.
        ScheduleModule.Portfolios.Clear()
        RunMethod(_form, "RefreshLayout")
        Assert.False(MadeVisible(_form.pnlLeases))
        Assert.False(MadeVisible(_form.btnConsolidated))
        Assert.False(_form.txtPortfolioName.Enabled Or _form.btnSavePortfolio.Enabled Or _form.menuItemFileClose.Enabled)
    End Sub

    ''' <summary>Paints the disclosures box onto a bitmap, as its Paint event does.</summary>
    Private Function PaintDisclosures() As Bitmap
        Return PaintToBitmap(_form, "OnDisclosuresPaint", 1600)
    End Function

    <Fact>
    Public Sub Disclosures_DrawnForTheChosenYearAndSizedToTheirRows()
        AddWorkedLease()
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.DisclosureYear = 2024
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        Dim first = PaintDisclosures()
        ' Eight columns of the measured cell, centred or kept 12 pixels in from the panel edge.
        Assert.Equal(CInt(DateRangeHelper.CellSize.Width * 8), _form.pbDisclosures.Width)
        Assert.True(_form.pbDisclosures.Height > DateRangeHelper.CellSize.Height * 30)
        Assert.True(_form.pbDisclosures.Left >= 0)

        ' Choosing the next year draws other figures.
        page.DisclosureYear = 2025
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = page
        Dim second = PaintDisclosures()
        Dim differ = Enumerable.Range(0, _form.pbDisclosures.Height).Any(Function(y) Enumerable.Range(0, _form.pbDisclosures.Width).Any(Function(x) first.GetPixel(x, y) <> second.GetPixel(x, y)))
        Assert.True(differ)
    End Sub

    <Fact>
    Public Sub NewPortfolio_WithoutLeasesDisablesTheViews()
        ScheduleModule.Portfolios.Clear()
        Raise(_form, "btnNewPortfolio_Click")
        Assert.Equal(1, ScheduleModule.Portfolios.Count)
        Assert.Equal(12, ScheduleModule.Portfolios(0).FiscalYearEndMonth)
        Assert.True(_form.btnListOfLeases.Enabled)
        Assert.False(_form.btnDisclosures.Enabled)
        Assert.False(_form.btnConsolidated.Enabled)
        Assert.False(_form.btnExport.Enabled)
    End Sub

    <Fact>
    Public Sub PortfolioMenu_SwitchesPortfoliosAndKeepsItsOwnItems()
        Raise(_form, "btnNewPortfolio_Click")
        Assert.Equal(1, ScheduleModule.CurrentPortfolioIndex)
        Dim items = _form.menuItemPortfolio.DropDownItems
        Assert.Contains(_form.menuItemFileExit, items.Cast(Of ToolStripItem)())
        ' The heading and one item per portfolio follow the menu's own items.
        Assert.Equal(7 + 1 + 2, items.Count)
        ' The menu's own items carry the tag CompleteLoad gives them, which the handler skips.
        _form.menuItemFileNew.Tag = My.Resources.LeaseAccStandardIFRS16
        Raise(_form, "OnPortfolioMenuItemClick", New ToolStripItemClickedEventArgs(_form.menuItemFileNew))
        Assert.Equal(1, ScheduleModule.CurrentPortfolioIndex)
        Raise(_form, "OnPortfolioMenuItemClick", New ToolStripItemClickedEventArgs(items(8)))
        Assert.Equal(0, ScheduleModule.CurrentPortfolioIndex)
    End Sub

    <Fact>
    Public Sub FileExit_ClosesEveryUnmodifiedPortfolio()
        ScheduleModule.AddPortfolio()
        Assert.Equal(2, ScheduleModule.Portfolios.Count)
        ' A window, not shown (showing it would run the expiry check).
        Assert.NotEqual(IntPtr.Zero, _form.Handle)
        Raise(_form, "OnExitClick")
        Assert.Equal(0, ScheduleModule.Portfolios.Count)
    End Sub

End Class
