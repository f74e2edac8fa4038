' Saves a lease portfolio (ExportBatch) to disk as a Deflate-compressed binary stream and loads it
' back. TransferFile sets the module-level isWriting flag and the shared writer or reader, and
' then calls TransferState. TransferState calls TransferLeases, which calls TransferPayments for
' each lease, so one nested walk serves both directions. Writing serializes into a MemoryStream
' first and compresses it to the file only if that succeeds. Reading inflates the whole file into
' memory and then parses it by the version number stored at its start. After a load or a save, the
' batch keeps its FileStream open.
Namespace Accounting
Module ProjectFile

    ''' <summary>
    ''' Only one of these is live during a TransferFile call, chosen by isWriting; the Transfer*
    ''' routines use whichever one TransferFile has just set up.
    ''' </summary>
    Private writer As IO.BinaryWriter
    Private reader As IO.BinaryReader

    Private isWriting As Boolean = False             'true when saving, false when loading
    ''' <summary>
    ''' The version number read from the start of the file being loaded; TransferLeases and
    ''' TransferPayments branch on it, so TransferState must set it before they run.
    ''' </summary>
    Private fileVersion As Single = 0            ' file version

    ''' <summary>
    ''' Returns True only if every step of the write succeeded; failures are reported by message box
    ''' rather than thrown.
    ''' </summary>
    Friend Function Save(ByRef batch As ScheduleModule.ExportBatch, filePath As String) As Boolean

        Return TransferFile(batch, filePath, True)

    End Function

    ''' <summary>
    ''' Nothing is added to the open portfolios if any read step fails, since TransferFile then
    ''' returns False.
    ''' </summary>
    Friend Sub Open(filePath As String)

        Dim batch As ScheduleModule.ExportBatch

        ' On success, the loaded batch is appended and becomes the current portfolio, being the
        ' last item in Portfolios.
        If TransferFile(batch, filePath, False) Then
            ScheduleModule.Portfolios.Add(batch)                'add to list of open files
            ScheduleModule.CurrentPortfolioIndex = ScheduleModule.Portfolios.Count - 1
        End If
    End Sub

    ''' <summary>
    ''' Reads and writes go through one routine. The module-level isWriting flag set here decides
    ''' the direction of TransferState, TransferLeases and TransferPayments, so those should only run
    ''' inside this call. Each step runs only if the one before it succeeded. The result is True
    ''' only when no step failed.
    ''' </summary>
    Friend Function TransferFile(ByRef batch As ScheduleModule.ExportBatch, filePath As String, saving As Boolean) As Boolean

        ' Must be set before any Transfer* call, because each of them reads this flag to decide
        ' whether to write or to read.
        isWriting = saving

        ' Serves as the staging buffer in both directions: the serialized bytes before
        ' compression, or the decompressed bytes before parsing.
        Dim memory As New IO.MemoryStream
        Dim hadError As Boolean = False

        If isWriting Then
            'writing file

            writer = New IO.BinaryWriter(memory)                     'open binary writer for output

            Dim memoryOk As Boolean = True                 'if false means issues with writing to memory

            Try
                TransferState(batch)                                'write file to memory stream
            Catch ex As Exception
                memoryOk = False
                hadError = True
                MsgBox(StringTable.ReadString(94) & ex.Message)
            End Try

            ' The file on disk is only touched after the whole batch has serialized without error,
            ' so a failed serialization leaves the existing file as it was.
            If memoryOk Then
                Dim diskOk As Boolean = True             'if false means issues with writing to disk

                'open file stream
                Try
                    ' Both statements after Then belong to the single-line If, so the old handle
                    ' is closed only when saving under a different path; saving to the same path
                    ' reuses the open handle.
                    If batch.IsFileOpen AndAlso filePath <> batch.FilePath Then batch.FileHandle.Close() : batch.IsFileOpen = False
                    If batch.IsFileOpen = False Then                 'file may already be open, do not open it again
                        ' FileShare.None keeps the file locked to this program for as long as the
                        ' handle stays open in the batch.
                        batch.FileHandle = New IO.FileStream(filePath, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
                        batch.IsFileOpen = True
                    End If
                Catch ex As Exception
                    diskOk = False
                    hadError = True
                    MsgBox(StringTable.ReadString(163) & ex.Message)
                End Try

                If diskOk Then
                    Dim compressOk As Boolean = True             'if false means issues with compressing data and/or write to disk

                    Try
                        ' OpenOrCreate does not truncate, so the length is cut to zero here;
                        ' otherwise a shorter save would leave stale bytes from the old file after
                        ' the new data.
                        batch.FileHandle.SetLength(0)
                        ' The True argument keeps the underlying FileStream open when the
                        ' compressor is closed, so the batch can keep holding the file.
                        Dim compressor As New IO.Compression.DeflateStream(batch.FileHandle, IO.Compression.CompressionMode.Compress, True)

                        compressor.Write(memory.ToArray, 0, CInt(memory.Length))

                        ' Closing the compressor is what writes its final compressed block into
                        ' the file stream; Flush then pushes it to disk.
                        compressor.Close()
                        batch.FileHandle.Flush()                      'need this to save data

                        writer.Close()
                        writer.Dispose()
                        memory.Close()
                        memory.Dispose()
                    Catch ex As Exception
                        compressOk = False
                        hadError = True
                        MsgBox(StringTable.ReadString(220) & ex.Message)
                    End Try

                    ' The batch's name and path fields are updated only after the data reaches
                    ' disk, so a failed save keeps the previous path.
                    If compressOk Then
                        'set properties
                        batch.BaseName = IO.Path.GetFileNameWithoutExtension(filePath)
                        batch.FolderPath = IO.Path.GetDirectoryName(filePath)
                        batch.FilePath = filePath
                    End If
                End If
            End If

        Else
            'read file

            Dim baseName As String = IO.Path.GetFileNameWithoutExtension(filePath)
            Dim folderPath As String = IO.Path.GetDirectoryName(filePath)
            Dim fullPath As String = filePath
            Dim isFileOpen As Boolean = True
            Dim fileHandle As IO.FileStream = Nothing
            Dim isModified As Boolean = False
            Dim openedOk As Boolean = True                 'indicates opened file stream successfully

            'open file
            Try
                ' Read-write access is tried first so that a later save can reuse this same
                ' handle.
                fileHandle = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            Catch ex As Exception
                '1st time try not to open as read only

                Dim firstMessage As String = ex.Message
                Try
                    ' If read-write access fails, for example on a read-only file, the file is
                    ' opened for reading only.
                    fileHandle = New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
                Catch ex2 As Exception
                    openedOk = False
                    hadError = True
                    ' The message shows the error from the first, read-write attempt, not from the
                    ' read-only attempt.
                    MsgBox(StringTable.ReadString(289) & firstMessage)
                End Try
            End Try

            If openedOk Then

                Dim streamOk As Boolean = True

                Dim decompressor As IO.Compression.DeflateStream = Nothing
                Try
                    ' As when saving, leaveOpen is True, so the file handle survives the
                    ' decompressor and is stored in the batch.
                    decompressor = New IO.Compression.DeflateStream(fileHandle, IO.Compression.CompressionMode.Decompress, True)
                Catch ex As Exception
                    streamOk = False
                    hadError = True
                    MsgBox(StringTable.ReadString(326) & ex.Message)
                End Try

                If streamOk Then

                    Dim decompressOk As Boolean = True

                    Try
                        Dim buffer(4096) As Byte
                        While True
                            ' Reads until Read returns 0. A zero-length Write on that last pass
                            ' adds nothing, so the memory stream holds exactly the inflated bytes.
                            Dim bytesRead As Integer = decompressor.Read(buffer, 0, buffer.Length)
                            memory.Write(buffer, 0, bytesRead)
                            If bytesRead <= 0 Then Exit While
                        End While
                    Catch ex As Exception
                        decompressOk = False
                        hadError = True
                        MsgBox(StringTable.ReadString(377) & ex.Message)
                    End Try

                    If decompressOk Then

                        Dim readOk As Boolean = True                     'if false means issues with reading from memory
                        Try
                            ' The copy loop leaves the position at the end of the stream, so it is
                            ' rewound before the reader parses from byte 0.
                            memory.Seek(0, IO.SeekOrigin.Begin)

                            'create new binary reader
                            reader = New IO.BinaryReader(memory)
                            My.Forms.MainForm.Cursor = Cursors.WaitCursor
                            ' An unknown version or a truncated stream throws inside
                            ' TransferState. That is caught below with message 428, so
                            ' TransferFile returns False.
                            batch = TransferState(Nothing)                  'read the file to memory
                            My.Forms.MainForm.Cursor = Cursors.Default

                            reader.Close()
                            reader.Dispose()
                            memory.Close()
                            memory.Dispose()

                        Catch ex As Exception
                            readOk = False
                            hadError = True
                            MsgBox(StringTable.ReadString(428) & ex.Message)
                        End Try

                        ' These values replace anything TransferState read; for example, a version
                        ' 1 file's stored paths give way to the path actually opened.
                        If readOk Then
                            'set properties
                            batch.BaseName = baseName
                            batch.FolderPath = folderPath
                            batch.FilePath = fullPath
                            batch.IsFileOpen = isFileOpen
                            batch.FileHandle = fileHandle
                            batch.IsModified = isModified
                        End If
                    End If
                End If
            End If

            ' The cleanup only runs on the reading branch; it closes whichever of the batch
            ' handle, the memory stream and the local handle exist, and ignores errors while
            ' closing.
            If hadError Then
                'something went wrong  close file stream/memory stream

                Try
                    If Not IsNothing(batch.FileHandle) Then
                        batch.FileHandle.Close()
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsNothing(memory) Then
                        memory.Close()
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsNothing(fileHandle) Then
                        fileHandle.Close()
                    End If
                Catch ex As Exception

                End Try

            End If

        End If

        Return Not hadError
    End Function

    ''' <summary>
    ''' When writing, it serializes source and returns Nothing; when reading, it ignores source and
    ''' returns a new batch built from the stream.
    ''' </summary>
    Friend Function TransferState(source As ScheduleModule.ExportBatch) As ScheduleModule.ExportBatch

        Dim batch As New ScheduleModule.ExportBatch
        ' Write order is: version, name, accounting standard as Int32, the leases, disclosure
        ' year, fiscal year-end month, then the two levels as Int32. The version 2 read case below
        ' expects fields in this same order after the version.
        If isWriting Then
            'writing file
            writer.Write(source.FileVersion)
            writer.Write(source.Name)
            writer.Write(CInt(source.AccountingStandard))

            ' The leases are written in place at this point in the stream, between the accounting
            ' standard and the year.
            TransferLeases(source.Leases)
            writer.Write(source.DisclosureYear)
            writer.Write(source.FiscalYearEndMonth)
            writer.Write(CInt(source.ConsolidatedLevel))
            writer.Write(CInt(source.LeaseLevel))

            Return Nothing
        Else
            'reading file

            batch.Consolidated = New ScheduleModule.LedgerAccount                         ' blank row
            ' Consolidated is created empty with an empty schedule; it is not read from the file
            ' in any version.
            batch.Consolidated.Schedule = New List(Of ScheduleModule.DailyEntry)

            'read version
            fileVersion = reader.ReadSingle

            ' FileVersion is not taken from the file. It always comes from DateRangeHelper.CurrentFileVersion.
            batch.FileVersion = DateRangeHelper.CurrentFileVersion

            'read file 
            '=====================
            Select Case fileVersion
                ' Case 1.0 compares the Single read from the file against an exact literal, so
                ' only the values 1 and 2 select a layout.
                Case 1.0

                    ' Version 1 stored a selected lease index ahead of the name; version 2 does
                    ' not store it.
                    batch.SelectedLeaseIndex = reader.ReadInt32
                    batch.Name = reader.ReadString
                    batch.Leases = TransferLeases(Nothing)

                    batch.DisclosureYear = reader.ReadInt32
                    batch.FiscalYearEndMonth = reader.ReadInt32

                    ' Version 1 stored the accounting standard as a Boolean: True maps to On, False to Off.
                    If reader.ReadBoolean Then batch.AccountingStandard = ScheduleModule.Frequency2.[On] Else batch.AccountingStandard = ScheduleModule.Frequency2.Off

                    ' Version 1 also stored base name, folder and full path strings, which must be
                    ' read here to keep the stream aligned even though TransferFile overwrites
                    ' them after loading.
                    batch.BaseName = reader.ReadString
                    batch.FolderPath = reader.ReadString                 ' folder path
                    batch.FilePath = reader.ReadString                 ' file path

                ' Version 2 stores the accounting standard as an Int32 enum and adds the consolidated
                ' and lease reporting levels.
                Case 2.0

                    batch.Name = reader.ReadString
                    ' The Int32 is cast straight to the enum without checking the range, so an
                    ' out-of-range number is kept as it is.
                    batch.AccountingStandard = CType(reader.ReadInt32, ScheduleModule.Frequency2)
                    batch.Leases = TransferLeases(Nothing)

                    batch.DisclosureYear = reader.ReadInt32
                    batch.FiscalYearEndMonth = reader.ReadInt32

                    batch.ConsolidatedLevel = CType(reader.ReadInt32, ScheduleModule.AdjustmentRule)
                    batch.LeaseLevel = CType(reader.ReadInt32, ScheduleModule.AdjustmentRule)

                ' Any other version aborts the read; TransferFile catches the exception and
                ' reports a read failure.
                Case Else
                    Throw New IO.InvalidDataException()

            End Select

            batch.FileVersion = DateRangeHelper.CurrentFileVersion

            Return batch

        End If

    End Function

    ''' <summary>
    ''' Writes a count-prefixed list of leases and returns Nothing, or reads one and returns the
    ''' list; it relies on isWriting and on the writer or reader set up by TransferFile.
    ''' </summary>
    Friend Function TransferLeases(accounts As List(Of ScheduleModule.LedgerAccount)) As List(Of ScheduleModule.LedgerAccount)


        If isWriting Then
            ' An Int32 count comes first, so an empty list is stored as just the count 0, and
            ' reading it yields an empty list.
            writer.Write(accounts.Count)
            For index As Integer = 0 To accounts.Count - 1
                writer.Write(accounts(index).LeaseName)
                writer.Write(CInt(accounts(index).LeaseType))
                writer.Write(accounts(index).StartDate.Ticks)
                writer.Write(accounts(index).EndDate.Ticks)
                writer.Write(accounts(index).UsefulLifeIsLeaseTerm)
                writer.Write(accounts(index).UsefulLifeEndDate.Ticks)
                writer.Write(accounts(index).IsTerminated)
                writer.Write(accounts(index).TerminationDate.Ticks)
                writer.Write(accounts(index).Consideration)
                ' Each lease's payment lines are nested between its consideration and its discount rate.
                TransferPayments(accounts(index).Payments)
                writer.Write(accounts(index).DiscountRate)
                writer.Write(accounts(index).AssetClass)
                writer.Write(CInt(accounts(index).CompoundingPeriod))
            Next
            Return Nothing
        Else
            'reading values

            Dim result As New List(Of ScheduleModule.LedgerAccount)
            ' The count read here controls the loop; a count of 0 or less returns an empty list.
            Dim count As Integer = reader.ReadInt32

            Dim account As New ScheduleModule.LedgerAccount
            For index As Integer = 0 To count - 1

                ' The schedule is always reset to an empty list on load; schedules are not saved.
                account.Schedule = New List(Of ScheduleModule.DailyEntry)

                Select Case fileVersion
                    Case 1.0

                        account.LeaseName = reader.ReadString
                        account.StartDate = New Date(reader.ReadInt64)
                        account.EndDate = New Date(reader.ReadInt64)
                        account.Payments = TransferPayments(Nothing)
                        account.Schedule = New List(Of ScheduleModule.DailyEntry)
                        account.TotalPayments = reader.ReadDecimal
                        account.DiscountRate = reader.ReadDecimal
                        account.DiscountedValue = reader.ReadDecimal
                        account.AssetClass = reader.ReadString

                        ' Version 1 stored compounding as a Boolean: True means Yearly and False
                        ' means Monthly.
                        If reader.ReadBoolean Then account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Yearly Else account.CompoundingPeriod = ScheduleModule.AccrualPeriod.Monthly
                        account.LeaseType = CType(reader.ReadInt32, ScheduleModule.AccountCategory)
                        ' Version 1 files lack these fields, so they get defaults: a useful life equal
                        ' to the lease term, not terminated, and a termination date of today.
                        account.UsefulLifeIsLeaseTerm = True
                        account.UsefulLifeEndDate = account.EndDate
                        account.IsTerminated = False
                        account.TerminationDate = Date.Today
                    Case 2.0
                        ' Version 2 field order matches the write loop above field for field,
                        ' including the payments nested after Consideration.
                        account.LeaseName = reader.ReadString

                        account.LeaseType = CType(reader.ReadInt32, ScheduleModule.AccountCategory)
                        account.StartDate = New Date(reader.ReadInt64)
                        account.EndDate = New Date(reader.ReadInt64)

                        account.UsefulLifeIsLeaseTerm = reader.ReadBoolean
                        account.UsefulLifeEndDate = New Date(reader.ReadInt64)
                        account.IsTerminated = reader.ReadBoolean
                        account.TerminationDate = New Date(reader.ReadInt64)

                        account.Consideration = reader.ReadDecimal
                        account.Payments = TransferPayments(Nothing)

                        account.DiscountRate = reader.ReadDecimal
                        account.AssetClass = reader.ReadString
                        account.CompoundingPeriod = CType(reader.ReadInt32, ScheduleModule.AccrualPeriod)
                End Select

                result.Add(account)                  'add to collection

            Next

            Return result

        End If

    End Function

    ''' <summary>
    ''' Same pattern as TransferLeases: a count-prefixed list written when isWriting is True, or
    ''' read and returned otherwise.
    ''' </summary>
    Friend Function TransferPayments(lines As List(Of ScheduleModule.EntryLine)) As List(Of ScheduleModule.EntryLine)

        If isWriting Then

            ' When read back, each line takes 8 bytes of ticks, 16 of Decimal and 4 and 4 of
            ' Int32, which is 32 bytes; three lines plus the count therefore take 4 + 96 = 100
            ' bytes.
            writer.Write(lines.Count)
            For index As Integer = 0 To lines.Count - 1
                writer.Write(lines(index).Date.Ticks)
                writer.Write(lines(index).Amount)
                writer.Write(lines(index).Repeats)
                writer.Write(CInt(lines(index).Frequency))
            Next

            Return Nothing

        Else
            'reading values

            Dim result As New List(Of ScheduleModule.EntryLine)

            ' Payment lines use the same layout in versions 1 and 2, hence the shared Case below.
            Dim count As Integer = reader.ReadInt32

            Dim line As New ScheduleModule.EntryLine
            For index As Integer = 0 To count - 1

                Select Case fileVersion
                    Case 1.0, 2.0
                        ' Dates are stored as ticks only, so after loading, the DateTimeKind is
                        ' Unspecified whatever it was before saving.
                        line.Date = New Date(reader.ReadInt64)
                        line.Amount = reader.ReadDecimal
                        line.Repeats = reader.ReadInt32
                        line.Frequency = CType(reader.ReadInt32, ScheduleModule.Frequency)
                End Select

                result.Add(line)

            Next

            Return result

        End If

    End Function


End Module
End Namespace
