' Downloads the unit's logs. DownloadLogs dumps the whole flash into a .DAT file, then runs seven
' readers over that file inside one database transaction, and then returns the unit to standby
' with the cradle LEDs orange. threadFlashRead starts FlashMemoryPartRead on a background thread.
' That method fetches only the calibration area of the flash and stores its history.
' IntervalTrendFileRead joins the ring of interval sectors into one buffer and walks it from
' marker to marker. Both database paths take the same SyncLock and open and close their own
' connection.
Imports System.Threading
Imports DockingE2.General

Partial Public Class sereis03
    Inherits BaseDevice

    ''' <summary>
    ''' Results of the command helpers, as MakeCmdStrAndSendCmdStr returns them.
    ''' </summary>
    Private Const RTN_SUCCESS As Integer = 0
    Private Const RTN_ERR_TIMEOUT As Integer = -1
    Private Const RTN_ERR_CHECKSUM As Integer = -2
    Private Const RTN_ERR_RESPONSE As Integer = -3
    Private Const RTN_ERR_HEADER As Integer = -4
    ''' <summary>
    ''' SUB in the answer's first data character (MakeCmdStrAndSendCmdStr returns -5 for it), ACK of
    ''' an answer without data.
    ''' </summary>
    Private Const SUB_ As Char = Chr(&H1A)
    Private Const sACK As Char = Chr(&H6)

    ''' <summary>
    ''' Result codes of the commands: Success is 0 ("0: normal" in the command notes), the others are
    ''' the helper's codes or -9 after an exception, as everywhere in this class.
    ''' </summary>
    Private NotInheritable Class ModuleBase
        Public Enum SdmErrorNumber
            Success = RTN_SUCCESS
            ReceiveTimeout = RTN_ERR_TIMEOUT
            PacketError = RTN_ERR_HEADER
            ''' <summary>
            ''' -6 has no RTN_ constant here, while the codes -2, -3 and -5 have no member, so a
            ''' helper result with one of those values has no name in this enum.
            ''' </summary>
            DataError = -6
            OtherThanTheAbove = -9
        End Enum
    End Class

    ''' <summary>
    ''' Value stored for a reading the unit sends as "*****" (the other models store 56797).
    ''' </summary>
    Private NotInheritable Class ModuleSensor
        Public Enum ErrorData
            ERROR_5 = 56797
        End Enum
    End Class

    ''' <summary>
    ''' Dumps the unit's flash and stores its interval, alarm-trend, alarm-event, trouble-event,
    ''' snapshot, calibration-history and power logs in one transaction, as the other models do.
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer

        ' Declared outside the Try so the Finally can disconnect whatever connection was opened,
        ' on every way out including the Return -9 below.
        Dim logOleDb As OleDbCon = Nothing
        Dim FilePath As String = ""
        Dim ret As Integer
        Dim devId As Integer


        Try

            Dim msg As String
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, msg)

            ' For example, serial X12 of model M3 gives StartupDirectory\log\X12_M3.DAT, with the
            ' serial first passed through ValideName.
            FilePath = StartupDirectory & "\log\" & ValideName(SerialNo) & "_" & _
                     Model & ".DAT"

            ' Set before the dump so that a successful dump enters the transaction with Downloaded
            ' True. A failed dump clears it and returns the dump's own code, which skips the
            ' database work and the standby and LED steps.
            Downloaded = True
            ret = FlashMemoryDumpRead(FilePath)
            If ret <> 0 Then
                Downloaded = False
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(1, msg)
                Return ret
            End If

            Status = EnumStatus.Busy
            Cradle.EnablePolling = True
            logOleDb = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            devId = ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' The lock object is a string literal, and .NET interns literals, so this block, the
            ' one in FlashMemoryPartRead and any other SyncLock on the same literal exclude each
            ' other.
            SyncLock "<db-password>"
                Try
                    ' All seven readers share one transaction. A reader that returns non-zero clears
                    ' Downloaded but does not stop the commit. Only an exception rolls everything
                    ' back.
                    logOleDb.BeginTrans()

                    ret = IntervalTrendFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then
                        Downloaded = False
                    Else
                        ' Only the first reader's result sets Downloaded either way. Each later
                        ' reader can only clear it, so it ends True only when all seven return 0.
                        Downloaded = True
                    End If
                    ret = AlarmTrendFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ret = AlarmEventFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ret = TroubleEventFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ret = SnapShotFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ' Unlike FlashMemoryPartRead, which passes on the cradle and PC date it was
                    ' given with IsSinglePass False, this call passes an empty cradle, a fixed
                    ' date and True.
                    ret = CalibrationHistoryFileRead("", New DateTime(1899, 12, 31), logOleDb, FilePath, True)
                    If ret <> 0 Then Downloaded = False
                    ret = PowerOnOffEventFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    logOleDb.CommitTrans()
                    If Downloaded Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, msg)
                    End If
                Catch ex2 As System.Threading.ThreadAbortException

                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    logOleDb.RollbackTrans()
                    Downloaded = False
                    msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, msg)
                    ' Leaving here skips the standby and LED steps below, so Status stays Busy.
                    ' The Finally still disconnects.
                    Return -9
                End Try
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Finally
            If Not logOleDb Is Nothing Then
                logOleDb.Disconnect()
                logOleDb = Nothing
            End If
        End Try

        ' Nothing after this point sets the return value. The function ends without a Return, so
        ' once the database block completes it gives 0, whatever the readers or LED writes
        ' returned; a failed reader shows only in Downloaded.
        Try

            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
            ' Each LED write is tried even if the other one fails. A non-zero result only logs
            ' Message573 with the cradle's port.
            ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If ret <> 0 Then
                Dim msg As String
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If
            ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If ret <> 0 Then
                Dim msg As String
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If
            ' With a WaitingTimeForAutoPowerOff of 300, for example, the power-off time lands five
            ' minutes after this point.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Function


    ''' <summary>
    ''' Returns 0 at once, because ret is never assigned. The read runs on the thread kept in
    ''' threadFlashMemoryPartRead, and FlashMemoryPartRead's result does not come back to this
    ''' caller.
    ''' </summary>
    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        threadFlashMemoryPartRead = New Thread(AddressOf Parameterized)
        Dim Params As Object
        Dim ret As Integer
        ' The order FilePath, cradle, calDatePc must match Params(0), Params(1) and Params(2) in
        ' Parameterized.
        Params = New Object() {FilePath, cradle, calDatePc}
        ' A background thread does not keep the process alive, so the process can end while the
        ' read is still running.
        threadFlashMemoryPartRead.IsBackground = True
        threadFlashMemoryPartRead.Start(Params)
        Return ret
    End Function

    Private Sub Parameterized(ByVal obj As Object)
        Dim Params As Object()
        Try
            Params = obj

            ' The elements come back as Object and are converted late-bound to String and Date as
            ' they are passed.
            FlashMemoryPartRead(Params(0), Params(1), Params(2))
        Catch ex As Exception

        End Try
    End Sub
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer

        Dim calibrationSp, calibrationEp As Integer
        Dim calibrationSpA, calibrationEpA As Integer
        Dim ret As Integer = 0

        Dim logOleDb As OleDbCon = Nothing
        ' Records the dump path and prepares the file at the full flash size before any block is
        ' fetched.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            ' Byte addresses become block indices. The / operator gives a Double, and assigning it
            ' to an Integer rounds to the nearest value (halves go to even), so the block numbers
            ' are exact only when the addresses are multiples of IRDA_GETN.
            calibrationSp = CalibrationSectorSp / Me.IRDA_GETN
            calibrationEp = CalibrationSectorEp / Me.IRDA_GETN

            ' Last block index of each area. For example, a sector four blocks long gives
            ' calibrationSp to calibrationSp + 3.
            calibrationSpA = calibrationSp + CalibrationSectorSz / Me.IRDA_GETN - 1
            calibrationEpA = calibrationEp + CalibrationSectorSz / Me.IRDA_GETN - 1

            ' Only the first block of the area at CalibrationSectorSp is fetched before inRecord
            ' examines it at that area's start address.
            GetBinDump2(FilePath, calibrationSp, calibrationSp, 0)
            ' Case 1 fetches the whole area at CalibrationSectorEp. Case 2 fetches the rest of the
            ' first area, from the block after the one already read. Case 3 and any other value
            ' fetch nothing more.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    GetBinDump2(FilePath, calibrationEp, calibrationEpA, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, calibrationSp + 1, calibrationSpA, LG_CALIBRATION_SZ)
                Case 3
            End Select

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            SyncLock "<db-password>"
                ' The connection is opened inside the lock and closed in the Finally, so it is
                ' released even when CalibrationHistoryFileRead throws. Any exception in this
                ' method makes the result -9.
                logOleDb = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                Dim IsSinglePass As Boolean
                IsSinglePass = False
                ret = CalibrationHistoryFileRead(cradle, calDatePc, logOleDb, FilePath, IsSinglePass)
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Catch ex As Exception
            ret = -9

        Finally
            If Not logOleDb Is Nothing Then
                logOleDb.Disconnect()
                logOleDb = Nothing
            End If
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Interval trend logs: a header (EE EE, type &amp;H00/&amp;H40) starts a log, 4-byte records of
    ''' readings and events follow it (EE EE, other type), a trailer (type &amp;H20-&amp;H25 or
    ''' &amp;H60-&amp;H65) closes it; each log goes to its .Dat trend file and to LOG_HEAD and
    ''' INTERVAL_EVENT (InsertInterval). This model's sectors (IntervalSectorSz 64 bytes) are shorter
    ''' than a header, so the written sectors are read, oldest first, into one buffer and parsed there.
    ''' Returns 0, or -9 after an error (the sub-transaction is rolled back).
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fileNo As Integer
        Dim curPos, limitPos As Long
        Dim sectorCount As Integer
        Dim area() As Byte
        Dim sector() As Byte
        ' Number of sectors in the ring, with IntervalSectorEp being the start address of the last
        ' sector. For example, Sp &H1000, Ep &H1FC0 and a size of 64 give 4032 \ 64 + 1 = 64
        ' sectors.
        Dim ringSize As Long = (IntervalSectorEp - IntervalSectorSp) \ IntervalSectorSz + 1
        Dim Idx As Integer
        Dim WFlg As Boolean = False
        Dim isOnce As Boolean = True

        Try
            ' Opens the nested step that CommitSubTrans or RollbackSubTrans ends, so this reader's
            ' rows can be undone alone inside DownloadLogs' transaction.
            logOleDB.Begin()
            getAdderss(fpath, curPos, limitPos, sectorCount)
            ' Nothing has been written. The empty step is rolled back and 0 is returned, so
            ' DownloadLogs does not count this as a failure.
            If curPos = -1 Or sectorCount = 0 Then
                logOleDB.RollbackSubTrans()
                Return 0
            End If

            fileNo = FreeFile()
            FileOpen(fileNo, fpath, OpenMode.Binary, OpenAccess.Read)
            ReDim area(CInt(sectorCount * IntervalSectorSz) - 1)
            For k As Integer = 0 To sectorCount - 1
                ' Sector k after curPos's sector, wrapping around the ring. With a ring of 64
                ' sectors, a start at index 62 and sectorCount 4, the indices are 62, 63, 0 and 1,
                ' so the oldest data comes first in area.
                sector = getFlashDump(fileNo, IntervalSectorSp + (((curPos - IntervalSectorSp) \ IntervalSectorSz + k) Mod ringSize) * IntervalSectorSz, CInt(IntervalSectorSz))
                Array.Copy(sector, 0, area, k * CInt(IntervalSectorSz), CInt(IntervalSectorSz))
            Next

            ' &HFF is the unwritten rest of a sector; it is stepped over byte by byte.
            While Idx < area.Length - 4
                If area(Idx) = &HEE And area(Idx + 1) = &HEE Then
                    ' The record type sits four bytes after the EE EE marker.
                    Select Case area(Idx + 4)
                        Case &H0, &H40
                            ' A new header stores the log before it.
                            If Not isOnce Then InsertInterval(logOleDB)
                            ClearIntervalBuffer()
                            ' Here and in the trailer case, Idx moves only through SetHeader or
                            ' SetTrailer.
                            SetHeader(area, Idx, logOleDB, 0)
                            isOnce = False
                            WFlg = True
                        Case &H20 To &H25, &H60 To &H65
                            ' A trailer counts only after a header. Clearing WFlg makes any data
                            ' that follows it, up to the next header, be stepped over byte by
                            ' byte.
                            If WFlg Then SetTrailer(area, Idx, logOleDB) Else Idx += 1
                            WFlg = False
                        Case Else
                            If WFlg Then
                                Dim File2 As Integer = FreeFile()
                                ' The trend file path is built from GasBase's SerialNo, FolderID
                                ' and Names as they stand at this moment. The file is opened for
                                ' each data block and closed when the block ends.
                                FileOpen(File2, g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & _
                                         g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat", OpenMode.Binary, OpenAccess.Write)
                                ' Steps past the EE EE marker so that the inner loop does not stop
                                ' at once.
                                Idx += 2
                                ' The block ends at the next EE EE marker, which is left for the
                                ' outer loop to classify. Inside the block, Idx moves only through
                                ' SetData or the &HFF step.
                                Do While Idx < area.Length - 4 AndAlso Not (area(Idx) = &HEE And area(Idx + 1) = &HEE)
                                    If area(Idx) = &HFF Then
                                        Idx += 1
                                    Else
                                        SetData(area, Idx, logOleDB, File2)
                                    End If
                                Loop
                                FileClose(File2)
                            Else
                                Idx += 1
                            End If
                    End Select
                Else
                    Idx += 1
                End If
            End While

            ' The last log has no header after it, so it is stored here if any header was seen.
            If Not isOnce Then InsertInterval(logOleDB)
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' Only this reader's rows are undone. The -9 makes DownloadLogs clear Downloaded, but
            ' the other readers still run and the transaction still commits.
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fileNo)
        End Try
    End Function

End Class
