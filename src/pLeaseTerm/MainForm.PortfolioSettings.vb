' Keeps the current portfolio's settings in step with the main form's controls for its name,
' fiscal year end month, disclosure year and accounting standard, and also handles export and two
' paint events. Each change handler stops when SuppressEvents is set. Otherwise it reads the batch
' at ScheduleModule.CurrentPortfolioIndex and acts only when the control's value differs from the
' stored one. It then writes the batch back into Portfolios, marks it modified, and refreshes the
' view through SelectLease(-1, True) or RefreshLayout. The paint handlers point the shared
' DateRangeHelper.Options at the paint event's Graphics before anything is drawn.
Imports Accounting

Namespace pLeaseTerm
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub OnPortfolioNameChanged(sender As System.Object, e As System.EventArgs) Handles txtPortfolioName.TextChanged

        If SuppressEvents Then Exit Sub

        ' The Count guard keeps the indexer from being reached when no portfolio exists.
        If ScheduleModule.Portfolios.Count > 0 Then
            With ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                ' The comparison uses the trimmed text, so adding only spaces (for example "Fleet
                ' " against a stored "Fleet") leaves the batch unmodified.
                If .Name = Trim(txtPortfolioName.Text) Then
                Else
                    Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex)
                    With batch
                        .Name = Trim(txtPortfolioName.Text)
                        ' This handler sets IsModified directly instead of calling
                        ' ScheduleModule.MarkCurrentModified, and it does not refresh the lease
                        ' view.
                        .IsModified = True
                        ' Store the edited batch back into Portfolios so the list holds the new name.
                        ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = batch
                    End With
                End If
            End With
        End If

    End Sub

    Private Sub OnPortfolioNameKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtPortfolioName.KeyDown

        If SuppressEvents Then Exit Sub

        ' Enter is swallowed so the control never processes it, and the key sequence read from
        ' string table entry 5719 is sent in its place. The other KeyDown handlers below repeat
        ' this pattern.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If

    End Sub


    Private Sub OnFiscalYearEndMonthChanged(sender As System.Object, e As System.EventArgs) Handles cmbFYEMonth.SelectedValueChanged

        If SuppressEvents Then Exit Sub

        Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        With batch
            ' The list index is zero-based and the stored month is one-based, so index 0 is stored
            ' as 1 and index 11 as 12.
            If .FiscalYearEndMonth = cmbFYEMonth.SelectedIndex + 1 Then
            Else
                .FiscalYearEndMonth = cmbFYEMonth.SelectedIndex + 1
                ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = batch
                ScheduleModule.MarkCurrentModified()
                ' The batch is written back before SelectLease(-1, True) runs, so the refresh sees
                ' the new month.
                SelectLease(-1, True)
            End If
        End With

    End Sub

    Private Sub OnFiscalYearEndMonthKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbFYEMonth.KeyDown

        If SuppressEvents Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If

    End Sub


    Private Sub OnDisclosureYearChanged(sender As System.Object, e As System.EventArgs) Handles cmbDisclosureYear.SelectedValueChanged

        If SuppressEvents Then Exit Sub

        Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        With batch
            ' Only a differing selection is stored, so picking the same year again neither marks
            ' the portfolio modified nor triggers RefreshLayout.
            If .DisclosureYear <> cmbDisclosureYear.SelectedItem Then
                .DisclosureYear = cmbDisclosureYear.SelectedItem
                ScheduleModule.Portfolios.Item(ScheduleModule.CurrentPortfolioIndex) = batch
                ScheduleModule.MarkCurrentModified()
                RefreshLayout()
            End If
        End With

    End Sub

    Private Sub OnDisclosureYearKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbDisclosureYear.KeyDown

        If SuppressEvents Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If

    End Sub

    Private Sub OnAccountingStandardChanged(sender As System.Object, e As System.EventArgs) Handles cmbAccountingStandard.SelectedValueChanged

        If SuppressEvents Then Exit Sub

        Dim batch As ScheduleModule.ExportBatch = ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
        With batch
            ' The combo text is matched against two string table entries. Entry 636 can only
            ' switch On to Off, entry 647 can only switch Off to On, and any other text changes
            ' nothing.
            If cmbAccountingStandard.Text = StringTable.ReadString(636) Then
                ' Switching to Off leaves every lease's LeaseType as it is.
                If .AccountingStandard = ScheduleModule.Frequency2.On Then
                    .AccountingStandard = ScheduleModule.Frequency2.Off
                    ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
                    ScheduleModule.MarkCurrentModified()
                    SelectLease(-1, True)
                End If
            ElseIf cmbAccountingStandard.Text = StringTable.ReadString(647) Then
                Dim blnProceed As Boolean = False
                ' If the batch is already On, nothing happens, and no prompt or lease conversion
                ' is repeated.
                If .AccountingStandard = ScheduleModule.Frequency2.Off Then
                    Dim iCountOperatingLeases As Integer = 0
                    For Each lease In .Leases
                        If lease.LeaseType = ScheduleModule.AccountCategory.Operating Then
                            iCountOperatingLeases = iCountOperatingLeases + 1
                        End If
                    Next

                    ' The user is asked to confirm only when Operating leases exist. For example,
                    ' with 3 Operating leases out of 5, the prompt shows 3, and answering No
                    ' leaves the standard and all leases unchanged. With 0 Operating leases, the
                    ' switch proceeds without asking.
                    If iCountOperatingLeases > 0 Then
                        If MsgBox("There are currently " & CStr(iCountOperatingLeases) & " operating leases in the system. Changing the reporting standard will change all leases to finance leases. Are you sure you want to continue?", MsgBoxStyle.YesNo, "Confirm change.") = MsgBoxResult.Yes Then
                            blnProceed = True
                        End If
                    Else
                        blnProceed = True
                    End If

                    If blnProceed = True Then
                        .AccountingStandard = ScheduleModule.Frequency2.On
                        ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex) = batch
                        ' Each account is read by index, changed and stored back at the same index
                        ' so the list holds the new LeaseType.
                        For i As Integer = 0 To .Leases.Count - 1
                            Dim lease As ScheduleModule.LedgerAccount = .Leases.Item(i)
                            ' Only Operating leases are converted to Finance, and leases of any
                            ' other category keep their type.
                            If lease.LeaseType = ScheduleModule.AccountCategory.Operating Then
                                lease.LeaseType = ScheduleModule.AccountCategory.Finance
                                .Leases.Item(i) = lease
                            End If
                        Next
                        ScheduleModule.MarkCurrentModified()
                        SelectLease(-1, True)
                    End If
                End If
            End If
        End With

    End Sub

    Private Sub OnAccountingStandardKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbAccountingStandard.KeyDown

        If SuppressEvents Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SendKeys.Send(StringTable.ReadString(5719))
        End If

    End Sub

    Private Sub OnExportClick(sender As System.Object, e As System.EventArgs) Handles btnExport.Click

        ' Once the current time passes a fixed cutoff, the message is shown and End terminates the
        ' whole application. This check runs before the SuppressEvents check, so it applies even
        ' while events are suppressed.
        If Now > #9/30/2023# Then
            Dim result As MsgBoxResult = MsgBox("The key usage date has expired. Please contact the administrator.", MsgBoxStyle.Critical, "Warning")
            End
        End If

        If SuppressEvents Then Exit Sub

        ' ShowDialog blocks until the export dialog closes, so ShadeForm(False) runs only after
        ' it.
        ShadeForm(True)
        My.Forms.frmExportToExcel.ShowDialog()
        ShadeForm(False)

    End Sub

    Private Sub OnCombinedAmortPaint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles pbCombinedAmort.Paint

        ' The options are shared state, so each paint sets the mode and canvas again before
        ' drawing onto this picture box's Graphics.
        If pnlCombinedAmort.Visible Then
            DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen
            DateRangeHelper.Options.Canvas = e.Graphics

            DateRangeHelper.Options.Canvas.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

            ' Nothing is drawn while the panel is hidden, there are no portfolios, or the current portfolio
            ' has no accounts.
            If ScheduleModule.Portfolios.Count > 0 Then
                With ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex)
                    If .Leases.Count > 0 Then
                        ' Only the current portfolio's Consolidated value is passed to
                        ' ExportSchedule, which draws it to the screen canvas set above.
                        DateRangeHelper.ExportSchedule(ScheduleModule.Portfolios(ScheduleModule.CurrentPortfolioIndex).Consolidated)
                    End If
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the amortization paint handler, this one has no visibility or portfolio-count check
    ''' before it calls PopulateDisclosures.
    ''' </summary>
    Private Sub OnDisclosuresPaint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles pbDisclosures.Paint

        DateRangeHelper.Options.Mode = DateRangeHelper.OutputMode.Screen
        DateRangeHelper.Options.Canvas = e.Graphics

        DateRangeHelper.Options.Canvas.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        ' PopulateDisclosures runs after the shared options have been set to screen mode with this
        ' event's Graphics.
        PopulateDisclosures()
    End Sub


End Class
End Namespace
