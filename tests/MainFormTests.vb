''' <summary>
''' The main window's own handlers, run on My.Forms.MainForm behind its Load handler's expiry
''' check: the view buttons, the Disclosures view on screen and File > Exit.
''' </summary>
Public Class MainFormTests

    Private ReadOnly _form As MainForm = My.MyProject.Forms.MainForm

    Public Sub New()
        ' The end of CompleteLoad; the rest of it reads the test host's command line.
        _form.SuppressEvents = False
        NewPortfolio()
    End Sub

    ''' <summary>Paints the disclosures box onto a bitmap, as its Paint event does.</summary>
    Private Function PaintDisclosures() As Bitmap
        Dim picture As New Bitmap(1600, 1600)
        Using canvas = Graphics.FromImage(picture)
            canvas.Clear(Color.White)
            Raise(_form, "OnHeaderPaint", New PaintEventArgs(canvas, New Rectangle(0, 0, 1600, 1600)))
        End Using
        Return picture
    End Function

    <Fact>
    Public Sub Disclosures_DrawnForTheChosenYearAndSizedToTheirRows()
        AddWorkedLease()
        Dim page = ScheduleModule.Pages(ScheduleModule.CurrentIndex)
        page.Year = 2024
        ScheduleModule.Pages(ScheduleModule.CurrentIndex) = page
        Dim first = PaintDisclosures()
        ' Eight columns of the measured cell, centred or kept 12 pixels in from the panel edge.
        Assert.Equal(CInt(DateRangeHelper.CellSize.Width * 8), _form.pbDisclosures.Width)
        Assert.True(_form.pbDisclosures.Height > DateRangeHelper.CellSize.Height * 30)
        Assert.True(_form.pbDisclosures.Left >= 0)

        ' Choosing the next year draws other figures.
        page.Year = 2025
        ScheduleModule.Pages(ScheduleModule.CurrentIndex) = page
        Dim second = PaintDisclosures()
        Dim differ = Enumerable.Range(0, _form.pbDisclosures.Height).Any(Function(y) Enumerable.Range(0, _form.pbDisclosures.Width).Any(Function(x) first.GetPixel(x, y) <> second.GetPixel(x, y)))
        Assert.True(differ)
    End Sub

    <Fact>
    Public Sub NewPortfolio_WithoutLeasesDisablesTheViews()
        ScheduleModule.Pages.Clear()
        Raise(_form, "btnNewPortfolio_Click")
        Assert.Equal(1, ScheduleModule.Pages.Count)
        Assert.Equal(12, ScheduleModule.Pages(0).FiscalYearStartMonth)
        Assert.True(_form.btnListOfLeases.Enabled)
        Assert.False(_form.btnDisclosures.Enabled)
        Assert.False(_form.btnConsolidated.Enabled)
        Assert.False(_form.btnExport.Enabled)
    End Sub

    <Fact>
    Public Sub PortfolioMenu_SwitchesPortfoliosAndKeepsItsOwnItems()
        Raise(_form, "btnNewPortfolio_Click")
        Assert.Equal(1, ScheduleModule.CurrentIndex)
        Dim items = _form.menuItemPortfolio.DropDownItems
        Assert.Contains(_form.menuItemFileExit, items.Cast(Of ToolStripItem)())
        ' The heading and one item per portfolio follow the menu's own items.
        Assert.Equal(7 + 1 + 2, items.Count)
        ' The menu's own items carry the tag CompleteLoad gives them, which the handler skips.
        _form.menuItemFileNew.Tag = My.Resources.LeaseAccStandardIFRS16
        Raise(_form, "OnPortfolioMenuItemClick", New ToolStripItemClickedEventArgs(_form.menuItemFileNew))
        Assert.Equal(1, ScheduleModule.CurrentIndex)
        Raise(_form, "OnPortfolioMenuItemClick", New ToolStripItemClickedEventArgs(items(8)))
        Assert.Equal(0, ScheduleModule.CurrentIndex)
    End Sub

    <Fact>
    Public Sub FileExit_ClosesEveryUnmodifiedPortfolio()
        ScheduleModule.AddPage()
        Assert.Equal(2, ScheduleModule.Pages.Count)
        ' A window, not shown (showing it would run the expiry check).
        Assert.NotEqual(IntPtr.Zero, _form.Handle)
        Raise(_form, "OnExitClick")
        Assert.Equal(0, ScheduleModule.Pages.Count)
    End Sub

End Class
