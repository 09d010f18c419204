' Implements the bump-test, display and log-download commands of a GX2009 device over the shared
' command link, and parses the device's flash dump into the database. Most command methods set the
' communication timeout, call MakeCmdStrAndSendCmdStr with a two-letter command and a type of "R",
' "W" or "C", then read the reply from character 10 onward into an m_ cache. Nonzero link results
' are passed up, and most exceptions become -9. Writers that check their echo resend until the
' reply matches, or return -5 once MaxRetry is passed. DownloadLogs dumps the whole flash to a
' .DAT file and parses it in one database transaction, while FlashMemoryPartRead fetches only the
' calibration sectors on a background thread started by threadFlashRead.
Imports System.Threading
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports DockingE2.General

Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Holds the interval-log header whose SerialNo, FolderID and Names build the per-block trend
    ''' file path in IntervalTrendFileRead.
    ''' </summary>
    Private GasBase As GasIntervalBaseInfoType

    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer

        Dim Cmd As String
        Dim RetryCount As Integer
        Dim tempCalibrationPeriod As String
        Dim CalibrationPeriodStr, Res As String
        Dim ret As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "BK"
            ' The period is sent as at least four upper-case hex digits, e.g. 30 becomes "1E" and
            ' then "001E"; PadLeft never truncates, so values above &HFFFF give a longer string.
            tempCalibrationPeriod = Hex(calibrationPeriod).PadLeft(4, "0"c)
            CalibrationPeriodStr = tempCalibrationPeriod

            Res = ""
            RetryCount = 1
            ' Resends until the device echoes the same digits at reply offset 10; RetryCount
            ' starts at 1, so with MaxRetry = 3 up to four sends are made before -5 is returned.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(Cmd, "W", CalibrationPeriodStr, Chr(4), Res, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    ' Substring throws if the reply is shorter than 10 plus the sent length, and
                    ' the Catch turns that into -9.
                    If CalibrationPeriodStr = Res.Substring(10, CalibrationPeriodStr.Length) Then
                        Exit Do
                    End If
                    If RetryCount > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                RetryCount = RetryCount + 1
            Loop

            ' The cache is refreshed from the echoed four hex digits rather than from the
            ' argument, so an echo of "001E" stores 30.
            m_BumpInterval.Read = CInt("&H" & Res.Substring(10, 4))

        Catch ex As Exception
            Return -9

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Cached bump-period check method, filled by both the read and the write method below; only
    ''' .Read is used here.
    ''' </summary>
    Protected m_BumpPeriodCheckMethod As StructureCommandResponse4
    Public ReadOnly Property BumpPeriodCheckMethod() As StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property

    Public Function BumpPeriodCheckMethodRead() As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim CmdStr As String
        Dim ret As Integer

        Try
            ' Reset first, so a failed read or an ACK-only reply leaves 0 instead of a stale
            ' value.
            m_BumpPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Cmd = "BL"
            CmdType = "R"
            CmdStr = ""
            Dim Res As String
            Res = ""

            ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' An ASCII ACK (Chr(6)) at offset 10 means no value came back and the cache stays 0;
            ' otherwise the single character there is parsed as a decimal digit.
            If Not Res.Substring(10, 1) = Chr(6) Then
                m_BumpPeriodCheckMethod.Read = CInt(Res.Substring(10, 1).Trim)
            End If
        Catch ex As Exception
            Return -9

        End Try

        Return 0

    End Function

    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer

        Dim Cmd As String
        Dim RetryCount As Integer
        Dim CheckMethodStr, Res As String
        Dim ret As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "BL"
            ' Implicit conversion turns the integer into its decimal text, e.g. 2 becomes "2", and
            ' that text's length sets how much of the echo is compared.
            CheckMethodStr = checkMethod
            Res = ""
            RetryCount = 1
            ' Same echo-and-retry loop as BumpIntervalWrite: resends until the reply echoes the
            ' text, returning -5 once RetryCount exceeds MaxRetry.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(Cmd, "W", CheckMethodStr, Chr(4), Res, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    If CheckMethodStr = Res.Substring(10, CheckMethodStr.Length) Then
                        Exit Do
                    End If
                    If RetryCount > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                RetryCount = RetryCount + 1
            Loop

            ' Only one character is read back, so the cache holds the first character of the echo.
            m_BumpPeriodCheckMethod.Read = CInt(Res.Substring(10, 1).Trim)
        Catch ex As Exception
            Return -9

        End Try
        Return 0
    End Function

    '==========================================================================
    ' Get Data
    '==========================================================================
    Public Overrides Function LastBumpRead() As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim Res As String
        Dim CmdStr As String
        Dim ii As Integer
        Dim ret As Integer
        Dim Str As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Cmd = "BO"
            CmdType = "R"
            CmdStr = ""

            Res = ""
            ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
            ' When the BO read fails, the last calibration record is copied into the last bump
            ' record for every sensor and the method still returns 0.
            If ret <> 0 Then
                For ii = 1 To SensorCmdCount
                    m_LastBump.Read.CalDate(ii - 1) = m_LastCalibration.Read.CalDate(ii - 1)
                    m_LastBump.Read.Before(ii - 1) = m_LastCalibration.Read.Before(ii - 1)
                    m_LastBump.Read.After(ii - 1) = m_LastCalibration.Read.After(ii - 1)
                Next
            Else
                ' Each sensor occupies a 23-character slot from offset 10: a 12-character
                ' yyMMddHHmmss date, then two 5-character gas values; for sensor 2 these fields
                ' start at 33, 45 and 50.
                For ii = 1 To SensorCmdCount
                    Str = Res.Substring(10 + (ii - 1) * 23, 12)
                    m_LastBump.Read.CalDate(ii - 1) = yyMMddHHmmss2DateTime(Str)
                    Str = Res.Substring(10 + (ii - 1) * 23 + 12, 5)
                    ' The raw values are scaled by CheckToGasValuePoint using this sensor's
                    ' decimal-point setting from whatever m_Point currently holds.
                    m_LastBump.Read.Before(ii - 1) = g_ClsOther.CheckToGasValuePoint(True, Str, m_Point.Read.Point(ii - 1))
                    Str = Res.Substring(10 + (ii - 1) * 23 + 12 + 5, 5)
                    m_LastBump.Read.After(ii - 1) = g_ClsOther.CheckToGasValuePoint(True, Str, m_Point.Read.Point(ii - 1))
                Next
            End If


        Catch ex As Exception
            Return -9

        End Try
        Return 0
    End Function

    Public Overrides Function BumpFuncRead() As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim Res, CmdStr As String
        Dim ret As Integer

        Try
            ' Cleared first so a failed read leaves 0.
            m_BumpFunc.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "BV"
            CmdType = "R"
            CmdStr = ""
            Res = ""

            ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The function level is one hex digit, e.g. "A" gives 10; BumpVer is set only after
            ' this parse succeeds.
            m_BumpFunc.Read = CInt("&H" & Res.Substring(10, 1))
            BumpVer = True

        Catch ex As Exception
            Return -9

        End Try

        Return 0
    End Function

    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim Res, CmdStr As String
        Dim ret As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "BV"
            CmdType = "W"
            ' Written as unpadded hex, e.g. 10 is sent as "A"; there is no echo comparison or
            ' retry, and the cache is taken from the reply's first data character.
            CmdStr = Hex(dat)
            Res = ""

            ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_BumpFunc.Read = CInt("&H" & Res.Substring(10, 1))

        Catch ex As Exception
            Return -9

        End Try

        Return 0

    End Function

    Public Overrides Function BumpExec() As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim CmdStr, Res As String
        Dim ii As Integer
        Dim ret As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "D1"
            CmdType = "W"
            CmdStr = ""
            Res = ""
            ' Sends D1 and, on success, fills m_BumpResult for every sensor from the reply.
            ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' For sensor ii the judge is one character at 9+ii, the result at 15+(ii-1)*12 and the
            ' test value at 21+(ii-1)*12, so sensor 2 reads offsets 11, 27 and 33; the execution
            ' date always comes from offset 63 (115-52), the same for every sensor.
            For ii = 1 To SensorCmdCount
                m_BumpResult.Read.judge(ii - 1) = Res.Substring(10 + (ii - 1), 1)
                m_BumpResult.Read.result(ii - 1) = CSngComma(Res.Substring(10 + 5 + (ii - 1) * 12, 5))
                m_BumpResult.Read.test(ii - 1) = CSngComma(Res.Substring(10 + 11 + (ii - 1) * 12, 5))
                m_BumpResult.Read.execDate(ii - 1) = yyMMddHHmmss2DateTime(Res.Substring(115 - 52, 12))
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function

    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer

        Dim Cmd As String
        Dim CmdType As String
        Dim CmdStr, Res As String
        Dim RetryCount As Integer
        Dim ret As Integer

        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "EX"
            CmdType = "W"
            CmdStr = dat
            Res = ""
            RetryCount = 1
            ' Resends the caller's text unchanged until the reply has an ASCII ACK at offset 10,
            ' returning -5 once RetryCount exceeds MaxRetry.
            Do While True
                ret = MakeCmdStrAndSendCmdStr(Cmd, CmdType, CmdStr, Chr(4), Res, 10, "02")
                If ret <> 0 Then
                    Return ret
                Else
                    If Chr(6) = Res.Substring(10, 1) Then
                        Exit Do
                    End If
                    If RetryCount > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                RetryCount = RetryCount + 1
            Loop
        Catch ex As Exception
            Return -9

        End Try
        Return 0
    End Function

    Public Overrides Function catOnOffRead() As Integer
    End Function

    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
    End Function

    '==================================================================================================
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Dim CmdStr, Res As String
        Dim ret As Integer

        '------------------------------------------------------------------------
        '   Done / Not Done Check
        '------------------------------------------------------------------------
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            CmdStr = ""
            Res = ""
            ' The command name comes from the caller and is sent with type "C" and no data; only
            ' the link result is used, not the reply text.
            ret = MakeCmdStrAndSendCmdStr(cmd, "C", CmdStr, Chr(4), Res, 10, "02")

            ' Both the raw result and the flag are kept in m_Complete, so callers can read the
            ' code behind a not-complete answer.
            m_Complete.Ret = ret
            If ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete

        Catch ex As Exception
            Return True
        End Try


    End Function

    '**************************************************************************************************
    Friend Overrides Function DownloadLogs() As Integer

        Dim logOleDb As OleDbCon = Nothing
        Dim FilePath As String = ""
        Dim ret As Integer
        Dim devId As Integer


        Try

            Dim msg As String
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, msg)

            ' The dump path is StartupDirectory\log\<serial>_<model>.DAT, so a given serial and
            ' model always map to the same file name.
            FilePath = StartupDirectory & "\log\" & ValideName(SerialNo) & "_" & _
                     Model & ".DAT"

            ' Downloaded is set before the dump and cleared on any failure; the messages below
            ' report the outcome.
            Downloaded = True
            ret = FlashMemoryDumpRead(FilePath)
            If ret <> 0 Then
                Downloaded = False
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(1, msg)
                Return ret
            End If

            ' The device is marked Busy and cradle polling is enabled while the database work
            ' runs; Standby is restored after the Finally.
            Status = EnumStatus.Busy
            Cradle.EnablePolling = True
            logOleDb = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            devId = ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' FlashMemoryPartRead locks the same string literal, and literals are interned, so
            ' full and partial downloads cannot run their database sections at the same time.
            SyncLock "<db-password>"
                Try
                    logOleDb.BeginTrans()

                    ' Each parser reads the same dump file in turn inside one transaction; the
                    ' first result sets Downloaded, later failures only clear it, and all parsers
                    ' still run and the transaction is committed even when some failed.
                    ret = IntervalTrendFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If
                    ret = AlarmTrendFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ret = AlarmEventFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ret = TroubleEventFileRead(devId, logOleDb, FilePath)
                    If ret <> 0 Then Downloaded = False
                    ' Unlike FlashMemoryPartRead, the calibration history is read here with an
                    ' empty cradle, a fixed date and True as the last flag.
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
                    ' An exception in any parser rolls back everything written in this transaction
                    ' and returns -9.
                    logOleDb.RollbackTrans()
                    Downloaded = False
                    msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, msg)
                    Return -9
                End Try
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Finally
            ' Disconnect runs whether or not the method returned early; the connection exists only
            ' after a successful dump.
            If Not logOleDb Is Nothing Then
                logOleDb.Disconnect()
                logOleDb = Nothing
            End If
        End Try

        ' Reached only when the first block did not return: restores Standby, sets both cradle
        ' LEDs orange and logs a message for each LED write that fails, without changing the
        ' result.
        Try

            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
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
            ' Schedules the automatic power-off WaitingTimeForAutoPowerOff seconds from now.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

        End Try
    End Function


    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        ' A parameterized thread start takes one Object, so the three arguments travel as an
        ' Object array and are unpacked in Parameterized.
        threadFlashMemoryPartRead = New Thread(AddressOf Parameterized)
        Dim Params As Object
        Dim ret As Integer
        Params = New Object() {FilePath, cradle, calDatePc}
        threadFlashMemoryPartRead.IsBackground = True
        threadFlashMemoryPartRead.Start(Params)
        ' ret is never assigned, so the caller gets 0 at once without waiting for the thread.
        Return ret
    End Function

    Private Sub Parameterized(ByVal obj As Object)
        Dim Params As Object()
        Try
            Params = obj

            ' Late-bound call: the array elements are converted to String, String and Date as the
            ' parameters require, and any exception is swallowed here.
            FlashMemoryPartRead(Params(0), Params(1), Params(2))
        Catch ex As Exception

        End Try
    End Sub
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer

        Dim calibrationSp, calibrationEp As Integer
        Dim calibrationSpA, calibrationEpA As Integer
        Dim ret As Integer = 0

        Dim logOleDb As OleDbCon = Nothing
        mBinDumpPath = FilePath
        ' The binary image of FLASH_SIZE is initialized at FilePath before any block is fetched.
        InitializeBinary(FilePath, FLASH_SIZE)
        Try
            ' Sector addresses are divided by IRDA_GETN to get block indexes; for example, with
            ' IRDA_GETN = 256 and CalibrationSectorSz = 4096, a start of 8192 gives block 32 and
            ' the last block of that sector is 32 + 16 - 1 = 47.
            calibrationSp = CalibrationSectorSp / Me.IRDA_GETN
            calibrationEp = CalibrationSectorEp / Me.IRDA_GETN

            calibrationSpA = calibrationSp + CalibrationSectorSz / Me.IRDA_GETN - 1
            calibrationEpA = calibrationEp + CalibrationSectorSz / Me.IRDA_GETN - 1

            ' Only the first block of the start sector is fetched at first, so inRecord can decide
            ' how much more is needed: the whole end sector for Beginning, the rest of the start
            ' sector for Middle, nothing more for Ending.
            GetBinDump2(FilePath, calibrationSp, calibrationSp, 0)
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case EnumInRecord.Beginning
                    GetBinDump2(FilePath, calibrationEp, calibrationEpA, LG_CALIBRATION_SZ)
                Case EnumInRecord.Middle
                    GetBinDump2(FilePath, calibrationSp + 1, calibrationSpA, LG_CALIBRATION_SZ)
                Case EnumInRecord.Ending
            End Select

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' Shares the lock with DownloadLogs; the connection is created inside it and closed in
            ' the Finally.
            SyncLock "<db-password>"
                logOleDb = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                Dim IsSinglePass As Boolean
                IsSinglePass = False
                ' No transaction is opened here, and the last flag is False, unlike the full
                ' download.
                ret = CalibrationHistoryFileRead(cradle, calDatePc, logOleDb, FilePath, IsSinglePass)
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Catch ex As Exception
            ' Any failure, including in the block fetches, returns -9.
            ret = -9

        Finally
            If Not logOleDb Is Nothing Then
                logOleDb.Disconnect()
                logOleDb = Nothing
            End If
        End Try

        Return ret

    End Function

    ''==============================================================================================
    ''
    ''       Name:   Download Trend File to MS Access
    ''
    ''       Work: Remove interval address on Flash ROM.
    ''             Get interval data from each block on Flash ROM.
    ''             See the details of header, main body and trailer to general.vb.
    ''
    ''               File Name
    ''               Header Data
    ''               Main Body Data
    ''                   Current Gas Data
    ''                   Reference Data
    ''               Trailer Data
    ''==============================================================================================
    Private Function IntervalTrendFileRead(ByVal id As Integer, _
                                           ByVal logOleDB As OleDbCon, _
                                           ByVal fpath As String) As Integer
        Dim fileNo As Integer
        Dim ret As Integer
        Dim curPos As Long
        Dim limitPos As Long
        Dim maxRec As Integer
        Dim sectorCount As Integer

        Dim area() As Byte = Nothing

        Try
            ' Opens a nested unit on the caller's connection, which is committed after the scan or
            ' rolled back on error or when there is nothing to read.
            logOleDB.Begin()

            getAdderss(fpath, curPos, limitPos, sectorCount)
            ' curPos = -1 or zero sectors means getAdderss found no interval data, which counts as
            ' success.
            If curPos = -1 Or sectorCount = 0 Then
                logOleDB.RollbackSubTrans()
                Return 0
            End If

            fileNo = FreeFile()
            FileOpen(fileNo, fpath, OpenMode.Binary, OpenAccess.Read)

            ' The dump is read one interval sector at a time; NextOne is relied on to load the
            ' following sector and returns False to end the scan.
            maxRec = IntervalSectorSz
            Dim Pos, NPos As Long
            Dim Idx As Integer
            Dim WFlg As Boolean
            Pos = curPos
            NPos = limitPos + IntervalSectorSz - 1
            Idx = 0

            WFlg = False

            area = getFlashDump(fileNo, Pos, maxRec)

            ' isOnce False means a header has been buffered but not yet inserted; it is flushed at
            ' the next header and after the scan.
            Dim isOnce As Boolean
            isOnce = True

            While True

                ' Records begin with the bytes EE EE, and the byte four past the marker selects
                ' the kind; anything without the marker goes to NextOne.
                If area(Idx) = &HEE And area(Idx + 1) = &HEE Then
                    Select Case area(Idx + 4)
                        ' Kinds &H00 and &H40 start a new interval block: any buffered block is
                        ' inserted first, then the buffer is cleared and filled from this header.
                        Case &H0 To &H0, &H40 To &H40
                            'first time in
                            If isOnce = False Then
                                InsertInterval(logOleDB)
                                isOnce = True
                            End If
                            ClearIntervalBuffer()
                            SetHeader(area, Idx, logOleDB, 0)
                            isOnce = False
                            ' WFlg marks that the previous record was a header, so the next record
                            ' is read as its trailer or its data.
                            WFlg = True
                        ' These kinds are read as a trailer only directly after a header;
                        ' otherwise NextOne is called.
                        Case &H20 To &H22, &H23 To &H25 ' Current and Maintenance, Refference
                            If WFlg Then
                                SetTrailer(area, Idx, logOleDB)
                            Else
                                If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                                    Exit While
                                End If
                            End If
                            WFlg = False
                        Case &H60 To &H62, &H63 To &H65 ' Fault and Event, Calibration
                            If WFlg Then
                                SetTrailer(area, Idx, logOleDB)
                            Else
                                If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                                    Exit While
                                End If
                            End If
                            WFlg = False
                        ' Any other kind directly after a header is the data body, written both to
                        ' the database by SetData and to a per-block .Dat file.
                        Case Else
                            If WFlg Then
                                Dim outputFile As String
                                Dim pathDir As String
                                pathDir = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                                ' The output path is the data location's main file name plus
                                ' "_Trend", then the serial, then FolderID passed through
                                ' SwitchRL, then Names with ".Dat".
                                outputFile = pathDir & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Dat"
                                Dim File2 As Integer
                                File2 = FreeFile()
                                FileOpen(File2, outputFile, OpenMode.Binary, OpenAccess.Write)
                                '----------------------------------------------------------------------
                                Idx = Idx + 2 ' bypass EEEE header on GX2009 ver 0101 data
                                ' SetData advances Idx; the loop stops at the next EE EE marker,
                                ' and when Idx passes the buffer or hits an &HFF byte the next
                                ' sector is loaded, stopping if none is left.
                                Do While (True)
                                    If area(Idx) = &HEE And area(Idx + 1) = &HEE Then
                                        Exit Do
                                    End If

                                    SetData(area, Idx, logOleDB, File2)
                                    If Idx > UBound(area) Then
                                        If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                                            Exit Do
                                        End If
                                    ElseIf area(Idx) = &HFF Then
                                        If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                                            Exit Do
                                        End If
                                    End If
                                Loop
                                FileClose(File2)
                                '----------------------------------------------------------------------

                            Else
                                If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                                    Exit While
                                End If
                            End If
                    End Select
                Else
                    If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                        Exit While
                    End If
                End If

                ' After each record the same end-of-buffer or &HFF test decides whether to load
                ' the next sector; the scan ends when NextOne returns False.
                If Idx > UBound(area) Then
                    If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                        Exit While
                    End If
                ElseIf area(Idx) = &HFF Then
                    If NextOne(sectorCount, fileNo, limitPos, Pos, Idx, maxRec, area) = False Then
                        Exit While
                    End If
                End If
            End While

            ' Flushes the last buffered block, which no later header would insert.
            If isOnce = False Then
                InsertInterval(logOleDB)
                isOnce = True
            End If
            logOleDB.CommitSubTrans()
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            ' An exception rolls back only this nested unit and returns -9, so DownloadLogs clears
            ' Downloaded and carries on with the other parsers.
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(fileNo)

        End Try

    End Function

End Class
