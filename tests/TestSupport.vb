' The program keeps its portfolios in shared module state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds portfolios and leases the way the program's own New buttons do.
''' </summary>
Friend Module TestSupport

    ''' <summary>Closes every portfolio and opens one new, empty one.</summary>
    Friend Function NewPortfolio() As ScheduleModule.ExportBatch
        For Each page In ScheduleModule.Portfolios
            If page.FileHandle IsNot Nothing Then page.FileHandle.Dispose()
        Next
        ScheduleModule.Portfolios.Clear()
        If My.MySettings.Default.LastFileOpenFolder = "" Then My.MySettings.Default.LastFileOpenFolder = Path.GetTempPath()
        ScheduleModule.AddPortfolio()
        Return ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
    End Function

    ''' <summary>
    ''' Adds a lease through AddLease, then sets its dates, rate and one payment line.
    ''' </summary>
    Friend Sub AddLease(category As ScheduleModule.AccountCategory, startDate As Date, endDate As Date, rate As Decimal,
                        firstPayment As Date, repeats As Integer, amount As Decimal)
        Dim page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        page.AddLease()
        page = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        Dim lease = page.Leases.Last()
        lease.LeaseType = category
        lease.StartDate = startDate
        lease.EndDate = endDate
        lease.UsefulLifeEndDate = endDate
        lease.DiscountRate = rate
        lease.Payments(0) = New ScheduleModule.EntryLine With {.Date = firstPayment, .Repeats = repeats, .Amount = amount, .Frequency = ScheduleModule.Frequency.Monthly}
        page.Leases(page.Leases.Count - 1) = lease
        page.ProcessSchedules(page.Leases.Count - 1)
    End Sub

    Friend Function Lease(index As Integer) As ScheduleModule.LedgerAccount
        Return ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Leases(index)
    End Function

    ''' <summary>
    ''' The worked lease: finance, 31 Jan to 30 Apr 2024 at 12%, three month-end payments of 1010.
    ''' </summary>
    Friend Sub AddWorkedLease()
        AddLease(ScheduleModule.AccountCategory.Finance, #1/31/2024#, #4/30/2024#, 0.12D, #2/29/2024#, 3, 1010D)
    End Sub

End Module

''' <summary>
''' Runs a form's own event handler, as a click or a load would, and its other private methods.
''' </summary>
Friend Module Handlers

    Friend Sub Raise(target As Object, handler As String, Optional args As EventArgs = Nothing, Optional sender As Object = Nothing)
        RunMethod(target, handler, sender, If(args, EventArgs.Empty))
    End Sub

    ''' <summary>Runs a form's Paint handler onto a white square bitmap, as its Paint event would.</summary>
    Friend Function PaintToBitmap(target As Object, handler As String, size As Integer) As Bitmap
        Dim picture As New Bitmap(size, size)
        Using canvas = Graphics.FromImage(picture)
            canvas.Clear(Color.White)
            Raise(target, handler, New PaintEventArgs(canvas, New Rectangle(0, 0, size, size)))
        End Using
        Return picture
    End Function

    Friend Function RunMethod(target As Object, name As String, ParamArray arguments() As Object) As Object
        Dim method = target.GetType().GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        Try
            Return method.Invoke(target, arguments)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Whether the code made a control visible. Control.Visible also asks that the window be
    ''' shown, and showing it would run its Load handler's expiry check, so Mono's own flag is read.
    ''' </summary>
    Friend Function MadeVisible(control As Control) As Boolean
        Return CBool(GetType(Control).GetField("is_visible", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(control))
    End Function

End Module
