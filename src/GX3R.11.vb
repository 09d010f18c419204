' Loads a device's flash dump file into the database. ReadLog runs the interval-trend, alarm,
' event, calibration, power and setting readers in a fixed order inside one database transaction,
' holding a lock on ConstCryptPW2, and sets Downloaded from their return codes. threadFlashRead
' runs FlashMemoryPartRead on a background thread. FlashMemoryPartRead pulls the calibration
' sectors into a binary dump and hands it to CalibrationHistoryFileRead. IntervalTrendFileRead
' scans the dump for marker-delimited header, data and trailer records, writes data bytes to a
' .Dat file whose path comes from GasBase, and inserts each finished record inside a
' sub-transaction.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports DockingE2.General

Partial Public Class GX3R

    Inherits BaseDevice

#Region "ReadLog"
    ''' <summary>
    ''' Returns 0 on success, which is the Integer default because nothing else is assigned on that
    ''' path. Returns -9 when any reader throws. A reader that returns a nonzero code does not stop
    ''' the sequence or prevent the commit; it only clears Downloaded.
    ''' </summary>
    Friend Function ReadLog(ByVal filename As String) As Integer
        Dim MsgStr As String
        Dim FuncRC As Integer
        Dim oDB As OleDbCon = Nothing

        Try

            ' Gives m_RomNumber.Read a value when it is Nothing, so it is never Nothing during the
            ' reads that follow.
            If m_RomNumber.Read Is Nothing Then m_RomNumber.Read = "99999"
            ' connect database
            oDB = New OleDbCon(g_Setting.DataLocation, ConstCryptPW2, 1000, 10)
            Dim myID As Integer = ID
            ' Locking on the ConstCryptPW2 string serializes this block against every other block
            ' that locks the same constant, across all device instances and threads.
            SyncLock ConstCryptPW2
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start" & " " & "ReadLog" & " " & SerialNo)

                Try
                    ' All readers share this one transaction, so an exception in any of them rolls
                    ' back the rows written by the earlier readers.
                    oDB.BeginTrans()

                    ' Downloaded is set here from the first reader, and later readers can only
                    ' clear it. It therefore ends True only if every reader returns 0.
                    ' IntervalTrendFileRead also returns 0 when it finds nothing to read.
                    FuncRC = IntervalTrendFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If

                    FuncRC = AlarmTrendFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then Downloaded = False

                    FuncRC = AlarmEventFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then Downloaded = False

                    FuncRC = TroubleEventFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then Downloaded = False

                    ' This reader takes no ID. It gets an empty cradle, a fixed date and True for
                    ' the flag that FlashMemoryPartRead passes as updateCRC.
                    FuncRC = CalibrationHistoryFileRead("", #12/31/1899#, oDB, filename, True)
                    If FuncRC <> 0 Then Downloaded = False
                    FuncRC = PowerOnOffEventFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then Downloaded = False

                    FuncRC = SettingEventFileRead(myID, oDB, filename)
                    If FuncRC <> 0 Then Downloaded = False


                    ' Commits even when some reader returned nonzero. IntervalTrendFileRead has
                    ' already rolled back its own sub-transaction in that case.
                    oDB.CommitTrans()

                    ' The success message is written only when every reader returned 0.
                    If Downloaded Then
                        MsgStr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, MsgStr)
                    End If


                Catch ex As ThreadAbortException ' When Terminate
                Catch ex As Exception
                    ' ThreadAbortException is caught above with an empty handler, and the runtime
                    ' rethrows it when that handler ends. This rollback path therefore covers only
                    ' other exceptions.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    oDB.RollbackTrans()
                    Downloaded = False
                    MsgStr = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, MsgStr)
                    ' Leaving here releases the lock, and Finally still disconnects the connection
                    ' before -9 reaches the caller.
                    Return -9
                End Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end" & " " & "ReadLog" & " " & SerialNo)
            End SyncLock
        Finally
            ' Runs on every exit path, so the connection opened before the lock is always
            ' disconnected.
            If Not oDB Is Nothing Then
                oDB.Disconnect()
                oDB = Nothing
            End If
        End Try
    End Function
#End Region

#Region "FlashMemoryPartRead"
    ''' <summary>
    ''' Returns immediately with the Integer default 0. The outcome of the background read is never
    ''' passed back to the caller.
    ''' </summary>
    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        threadFlashMemoryPartRead = New Thread(New ParameterizedThreadStart(AddressOf Parameterized))
        Dim obj As Object
        ' The array order FilePath, cradle, calDatePc must match the indexes that Parameterized
        ' unpacks.
        obj = New Object() {FilePath, cradle, calDatePc}
        ' Marked as background so that an unfinished read does not keep the process alive at
        ' shutdown.
        threadFlashMemoryPartRead.IsBackground = True
        threadFlashMemoryPartRead.Start(obj)
    End Function
    Private Sub Parameterized(ByVal obj As Object)
        ' Any exception that escapes FlashMemoryPartRead is swallowed here; otherwise an unhandled
        ' exception on this thread would end the process.
        Try
            Dim data As Object() = DirectCast(obj, Object())
            FlashMemoryPartRead(CStr(data(0)), CStr(data(1)), CDate(data(2)))


        Catch ex As Exception

        End Try
    End Sub
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        Dim FuncRC As Integer
        Dim oDB As OleDbCon = Nothing
        ' Stores the dump path in a member before the dump is initialized and filled.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)

        Try

            ' With Option Strict Off, / produces a Double, and assigning it to Integer rounds to
            ' the nearest even value rather than truncating. For example, a start of 4096 with
            ' IRDA_GETN 256 gives block 16. With a sector size of 4096, spOrg = 16 + 16 - 1 = 31,
            ' the last block of that sector.
            Dim sp As Integer = CalibrationSectorSp / IRDA_GETN
            Dim ep As Integer = CalibrationSectorEp / IRDA_GETN
            Dim spOrg As Integer = sp + CalibrationSectorSz / IRDA_GETN - 1
            Dim epOrg As Integer = ep + CalibrationSectorSz / IRDA_GETN - 1

            ' Only the first block of the primary sector is read at first, so that inRecord can
            ' inspect it.
            GetBinDump2(FilePath, sp, sp, 0)


            ' The inRecord result decides what else is read: 1 reads the whole other sector from
            ' ep to epOrg, 2 reads the remaining blocks sp+1 to spOrg, and 3 reads nothing more.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    GetBinDump2(FilePath, ep, epOrg, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, sp + 1, spOrg, LG_CALIBRATION_SZ)
                Case 3
            End Select


            ' Unlike ReadLog, this method opens the connection inside the lock and uses no
            ' transaction.
            SyncLock ConstCryptPW2
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start" & " " & "FlashMemoryPartRead" & " " & SerialNo)
                Try
                    oDB = New OleDbCon(g_Setting.DataLocation, ConstCryptPW2, 1000, 10)
                    Dim updateCRC As Boolean = False
                    ' ReadLog passes True for this flag, but this path passes False.
                    FuncRC = CalibrationHistoryFileRead(cradle, calDatePc, oDB, FilePath, updateCRC)

                Catch ex As ThreadAbortException
                    ' The "1" marker in the log separates database-stage failures from the
                    ' dump-stage failures, which are logged with "2".
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "FlashMemoryPartRead 1")
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "FlashMemoryPartRead 1")
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                End Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end" & " " & "FlashMemoryPartRead" & " " & SerialNo)
            End SyncLock

        Catch ex As ThreadAbortException
            ' Failures while reading the dump blocks, before the lock is taken, are logged here.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "FlashMemoryPartRead 2")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "FlashMemoryPartRead 2")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Not oDB Is Nothing Then
                oDB.Disconnect()
                oDB = Nothing
            End If
        End Try
    End Function
#End Region

#Region "Interval trend"
    ''' <summary>
    ''' Returns 0 when the scan completes or when there is nothing to read, and -9 on an exception.
    ''' All of its rows are confined to a sub-transaction on the shared connection.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer


        Dim FileNo As Integer
        Dim startAddress As Long
        Dim startIdx As Long
        Dim cntr As Integer
        Dim EndOfFileExist As Boolean
        Dim FlashData() As Byte

        Try

            Const typeAddressOffset As Integer = 4

            ' Every exit path below either commits or rolls back this sub-transaction.
            logOleDB.Begin()

            Call getAdderss(fpath, startAddress, startIdx, cntr)


            ' When there is no start address or no count, the sub-transaction is rolled back and
            ' the function exits with the default value 0.
            If startAddress = -1 Or cntr = 0 Then
                EndOfFileExist = False
                logOleDB.RollbackSubTrans()
                Exit Function
            End If

            FileNo = FreeFile()
            FileOpen(FileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            Dim dumpSize As Integer
            Dim spa As Long
            Dim ep As Long
            dumpSize = IntervalSectorSz
            spa = startAddress
            ep = startIdx + IntervalSectorSz - 1
            Dim pos As Integer = 0
            Dim dataFound As Boolean = False

            ' Loads IntervalSectorSz bytes from spa into the working buffer.
            FlashData = getFlashDump(FileNo, spa, dumpSize)

            ' When firstSector is False, a header has been parsed but its record is not yet
            ' inserted. The loop never moves pos itself, so progress depends on SetHeader,
            ' SetTrailer, SetData and NextOne.
            Dim firstSector As Boolean = True
            Do
                ' Two 238 bytes mark the start of a record. The byte four positions after the
                ' marker holds the record type.
                If FlashData(pos) = 238 And FlashData(pos + 1) = 238 Then
                    Select Case FlashData(pos + typeAddressOffset)
                        Case 0, 64
                            ' A new header first inserts the record still open from the previous
                            ' header, then clears the buffer.
                            If firstSector = False Then
                                InsertInterval(logOleDB)
                                firstSector = True
                            End If
                            ClearIntervalBuffer()
                            SetHeader(FlashData, pos, logOleDB, 0)
                            firstSector = False
                            dataFound = True
                        Case 32, 33, 34, 35, 36, 37
                            ' A trailer is applied only while dataFound is set after a header;
                            ' otherwise it is skipped through NextOne.
                            If dataFound = True Then
                                SetTrailer(FlashData, pos, logOleDB)
                            Else
                                If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then
                                    Exit Do
                                End If
                            End If
                            dataFound = False
                        Case 96, 97, 98, 99, 100, 101
                            If dataFound = True Then
                                SetTrailer(FlashData, pos, logOleDB)
                            Else
                                If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then
                                    Exit Do
                                End If
                            End If
                            dataFound = False
                        Case Else

                            ' Any other type is a data body, and it is written only when a header
                            ' preceded it. dataFound stays True afterwards, so a following trailer
                            ' is still accepted.
                            If dataFound = True Then
                                Dim data_fp As Integer
                                Dim temp_fpath As String
                                temp_fpath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                data_fp = FreeFile()
                                FileOpen(data_fp, temp_fpath, OpenMode.Binary, OpenAccess.Write)
                                'Skip header
                                pos = pos + 2


                                ' Copies data until the next 238 238 marker. Exit Do leaves only
                                ' this inner loop, and the outer end-of-buffer check then asks
                                ' NextOne again.
                                Do Until FlashData(pos) = 238 And FlashData(pos + 1) = 238
                                    SetData(FlashData, pos, logOleDB, data_fp)

                                    If pos > UBound(FlashData) Then
                                        If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then

                                            Exit Do
                                        End If
                                    Else
                                        ' A 255 byte at the current position ends use of this
                                        ' buffer, and NextOne decides whether scanning continues.
                                        If FlashData(pos) = 255 Then
                                            If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then

                                                Exit Do
                                            End If
                                        End If
                                    End If
                                Loop
                                FileClose(data_fp)
                            Else
                                If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then
                                    Exit Do
                                End If
                            End If


                    End Select
                Else
                    ' Bytes that are not a marker are skipped by handing control to NextOne.
                    If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then
                        Exit Do
                    End If
                End If

                ' After each record, reaching the end of the buffer or a 255 byte passes control
                ' to NextOne; a False result ends the scan.
                If pos > UBound(FlashData) Then
                    If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then

                        Exit Do
                    End If
                Else
                    If FlashData(pos) = 255 Then
                        If NextOne(cntr, FileNo, startIdx, spa, pos, dumpSize, FlashData) = False Then

                            Exit Do
                        End If
                    End If
                End If
            Loop

            ' The last open record has no following header to flush it, so it is inserted here.
            If firstSector = False Then
                InsertInterval(logOleDB)
                firstSector = True
            End If

            logOleDB.CommitSubTrans()
            IntervalTrendFileRead = 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            IntervalTrendFileRead = -9
        Finally
            ' Closes the dump file on every path, including the early exit and the exception path.
            FileClose(FileNo)
        End Try


    End Function

#End Region

End Class
