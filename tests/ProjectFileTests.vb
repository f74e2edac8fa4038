''' <summary>
''' The portfolio file: what Save writes is what Open reads back, and the version 1 layout still
''' opens. Then the page and lease rules the main window rests on.
''' </summary>
Public Class ProjectFileTests
    Implements IDisposable

    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".lpf")

    Public Sub Dispose() Implements IDisposable.Dispose
        NewPortfolio()
        File.Delete(_file)
    End Sub

    <Fact>
    Public Sub SaveThenOpen_GivesBackThePortfolio()
        NewPortfolio()
        AddWorkedLease()
        AddLease(ScheduleModule.AccountCategory.Operating, #2/15/2024#, #5/14/2024#, 0.08D, #2/15/2024#, 3, 1000D)
        Dim page = ScheduleModule.Portfolios(0)
        Dim lease = page.Leases(1)
        lease.IsTerminated = True
        lease.TerminationDate = #3/20/2024#
        lease.Consideration = 250D
        lease.UsefulLifeIsLeaseTerm = False
        lease.UsefulLifeEndDate = #12/31/2025#
        lease.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly
        lease.AssetClass = "Vehicles"
        lease.Payments.Add(New ScheduleModule.EntryLine With {.Date = #6/1/2024#, .Amount = 50D, .Repeats = 4, .Frequency = ScheduleModule.Frequency.Weekly})
        page.Leases(1) = lease
        page.Name = "Saved"
        page.DisclosureYear = 2025
        page.FiscalYearEndMonth = 6
        page.AccountingStandard = ScheduleModule.Frequency2.On
        page.ConsolidatedLevel = ScheduleModule.AdjustmentRule.Monthly
        page.LeaseLevel = ScheduleModule.AdjustmentRule.Yearly
        page.ProcessSchedules(-1)
        ScheduleModule.Portfolios(0) = page

        Assert.True(ProjectFile.Save(page, _file))
        ' The saved file stays held, and a second save reuses the handle.
        Assert.True(page.IsFileOpen)
        Assert.True(ProjectFile.Save(page, _file))
        ' Saved under another name, the data goes there and the old file is let go.
        Dim other = Path.ChangeExtension(_file, ".2.lpf")
        Assert.True(ProjectFile.Save(page, other))
        Assert.Equal(other, page.FilePath)
        Assert.Equal(other, page.FileHandle.Name)
        Using New FileStream(_file, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        page.FileHandle.Dispose()
        File.Delete(_file)
        File.Move(other, _file)

        ProjectFile.Open(_file)
        Assert.Equal(1, ScheduleModule.CurrentPortfolioIndex)
        ' Opening computes the schedules, as the main window does.
        My.MyProject.Forms.MainForm.SelectLease(-1, False)
        Dim opened = ScheduleModule.Portfolios(1)
        Assert.Equal({"Saved", "2025", "6", "On", "Monthly", "Yearly"}, {opened.Name, CStr(opened.DisclosureYear), CStr(opened.FiscalYearEndMonth), opened.AccountingStandard.ToString(), opened.ConsolidatedLevel.ToString(), opened.LeaseLevel.ToString()})
        Assert.Equal(Path.GetFileNameWithoutExtension(_file), opened.BaseName)
        Assert.Equal(2, opened.Leases.Count)
        For index As Integer = 0 To 1
            Assert.True(ScheduleModule.AreLeasesEqual(page.Leases(index), opened.Leases(index)))
        Next
        opened.FileHandle.Dispose()
    End Sub

    <Fact>
    Public Sub Open_ReadsTheVersionOneLayout()
        Using memory As New MemoryStream(), writer As New BinaryWriter(memory)
            writer.Write(1.0F)
            writer.Write(0)                         ' selected lease
            writer.Write("Old")
            writer.Write(1)                         ' one lease
            writer.Write("Lease A")
            writer.Write(#1/31/2024#.Ticks)
            writer.Write(#4/30/2024#.Ticks)
            writer.Write(1)                         ' one payment line
            writer.Write(#2/29/2024#.Ticks)
            writer.Write(1010D)
            writer.Write(3)
            writer.Write(CInt(ScheduleModule.Frequency.Monthly))
            writer.Write(3030D)                     ' total payments
            writer.Write(0.12D)                     ' rate
            writer.Write(2970.4D)                   ' present value
            writer.Write("Buildings")
            writer.Write(True)                      ' yearly grouping
            writer.Write(CInt(ScheduleModule.AccountCategory.Operating))
            writer.Write(2024)
            writer.Write(3)
            writer.Write(True)                      ' frequency On
            writer.Write("Elsewhere")
            writer.Write("/nowhere")
            writer.Write("/nowhere/Elsewhere.lpf")
            writer.Flush()
            Using target = File.Create(_file), compressor As New Compression.DeflateStream(target, Compression.CompressionMode.Compress)
                compressor.Write(memory.ToArray(), 0, CInt(memory.Length))
            End Using
        End Using
        NewPortfolio()
        ProjectFile.Open(_file)
        Dim opened = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Assert.Equal("Old", opened.Name)
        Assert.Equal(ScheduleModule.Frequency2.On, opened.AccountingStandard)
        Assert.Equal(3, opened.FiscalYearEndMonth)
        ' The stored paths give way to where the file was opened from.
        Assert.Equal(_file, opened.FilePath)
        Dim lease = opened.Leases.Single()
        Assert.Equal({"Lease A", "Buildings", "Yearly", "Operating"}, {lease.LeaseName, lease.AssetClass, lease.CompoundingPeriod.ToString(), lease.LeaseType.ToString()})
        Assert.True(lease.UsefulLifeIsLeaseTerm)
        Assert.Equal(#4/30/2024#, lease.UsefulLifeEndDate)
        Assert.Equal(1010D, lease.Payments.Single().Amount)
        opened.FileHandle.Dispose()

        ' A version this program does not know is refused, not read as an empty portfolio.
        Using memory As New MemoryStream(), writer As New BinaryWriter(memory)
            writer.Write(3.0F)
            writer.Flush()
            memory.Position = 0
            GetType(ProjectFile).GetField("reader", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New BinaryReader(memory))
            Assert.Throws(Of InvalidDataException)(Function() ProjectFile.TransferState(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub PageAndLeaseRules()
        NewPortfolio()
        ' Names stay unique even where the hidden base names read as empty text.
        ScheduleModule.AddPortfolio()
        ScheduleModule.AddPortfolio()
        Assert.Equal(3, ScheduleModule.Portfolios.Select(Function(p) p.Name).Distinct().Count())
        AddWorkedLease()
        AddWorkedLease()
        AddWorkedLease()
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Assert.Equal(3, page.Leases.Select(Function(a) a.LeaseName).Distinct().Count())

        ' Lines in another order are another schedule.
        Dim reordered = ScheduleModule.CloneLease(page.Leases(0))
        Assert.True(ScheduleModule.AreLeasesEqual(page.Leases(0), reordered))
        reordered.Payments.Insert(0, New ScheduleModule.EntryLine With {.Date = #1/31/2024#, .Amount = 5D, .Repeats = 1})
        page.Leases(0).Payments.Add(reordered.Payments(0))
        reordered.Payments.RemoveAt(reordered.Payments.Count - 1)
        Assert.False(ScheduleModule.AreLeasesEqual(page.Leases(0), reordered))

        ' Removing a lease moves the selection only when it would point past the end.
        Assert.Equal(2, ScheduleModule.GetCurrentLeaseIndex())
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).RemoveLeaseAt(0)
        Assert.Equal(1, ScheduleModule.GetCurrentLeaseIndex())
        ScheduleModule.SetCurrentLeaseIndex(0)
        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).RemoveLeaseAt(1)
        Assert.Equal(0, ScheduleModule.GetCurrentLeaseIndex())
    End Sub

End Class
