' Reads and writes EAGLE2 device settings, and downloads its logs into the database. Each setting
' method resets its cached field and sets m_CommTimeOut to TimeOutA. It then sends a two-letter
' command with sub-code "R" (read), "W" (write) or "C" (check) through MakeCmdStrAndSendCmdStr and
' parses hex digits from character 10 of the reply into the field its property exposes.
' DownloadLogs dumps flash memory to a .DAT file, then parses each log section from that file into
' the database in one transaction under a shared lock, and finally returns the device to standby
' with cradle LEDs set. threadFlashRead runs FlashMemoryPartRead on a background thread, which
' dumps only the calibration area and stores calibration history under the same lock.
Option Strict Off
Option Explicit On

Imports DockingE2.General
Imports System.Threading
Partial Public Class EAGLE2
	Inherits BaseDevice

    ''' <summary>
    ''' On a failed exchange Read is set to m_FlowError rather than returning the error code, so
    ''' this returns LNG_OK unless an exception occurs. Callers must inspect Read to detect a
    ''' communication failure.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Try
            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HF"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If ret <> LNG_OK Then
                m_FlowValueThreshold.Read = m_FlowError
            Else
                ' The threshold is four hex characters at reply offsets 10 to 13. A reply shorter
                ' than 14 characters makes Substring throw, which the catch turns into -9.
                Dim tempStr As String = rspData.Substring(10, 4).Trim
                ' A field of only spaces trims to "" and leaves Read at 0. Otherwise "&H" plus the
                ' digits converts as a hex literal under Option Strict Off, so "1A" becomes 26
                ' when Read is numeric.
                If tempStr <> "" Then
                    m_FlowValueThreshold.Read = "&H" & tempStr
                End If
            End If

            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Unlike FlowValueThresholdRead, a failed exchange returns its error code and leaves Read at
    ''' the 0 set above.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer
        Try
            m_FlowVolume.Read = 0
            m_FlowVolume.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "DD"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Dim tempStr As String = rspData.Substring(10, 4).Trim
            If tempStr <> "" Then
                m_FlowVolume.Read = "&H" & tempStr
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the cached IF result. InertOnOffRead and InertOnOffWrite update only its Read member.
    ''' </summary>
    Public Property InertOnoff() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_InertOnoff
        End Get
        Set(ByVal Value As BaseCommunication.StructureCommandResponse4)
            m_InertOnoff = Value
        End Set
    End Property
    ''' <summary>
    ''' A failed exchange stores -1 in Read and still returns LNG_OK, so -1 in Read is the only sign
    ''' of a communication failure.
    ''' </summary>
    Public Function InertOnOffRead() As Integer
        Try
            m_InertOnoff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "IF"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then
                m_InertOnoff.Read = -1
            Else
                ' Only one untrimmed character is taken. A space there cannot convert as hex, and
                ' the exception ends in -9.
                m_InertOnoff.Read = "&H" & rspData.Substring(10, 1)
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' dat is sent as decimal text, e.g. 1 becomes "1". Read is then refreshed from the reply's
    ''' digit rather than from dat, so it shows the device's state after the write.
    ''' </summary>
    Public Function InertOnOffWrite(ByVal dat As Short) As Integer
        Try
            m_InertOnoff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "IF"
            Dim cmdSub As String = "W", data As String = CStr(dat)
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            m_InertOnoff.Read = "&H" & rspData.Substring(10, 1)
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Stores the value already scaled by the decimal point in m_Point.Read.Point(1). Inert1stRead
    ''' and Inert1stWrite both set it.
    ''' </summary>
    Public Property Inert1st() As Single
        Get
            Return m_Inert1st
        End Get
        Set(ByVal Value As Single)
            m_Inert1st = Value
        End Set
    End Property
    ''' <summary>
    ''' The reply carries a raw four-hex-digit count that CheckToGasValuePoint scales using
    ''' m_Point.Read.Point(1). m_Point should therefore be read before this, or the scaling uses
    ''' whatever point it holds.
    ''' </summary>
    Public Function Inert1stRead() As Integer
        Try
            m_Inert1st = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "I1"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Dim strNum As String = rspData.Substring(10, 4).Trim
            If strNum <> "" Then
                'GASVALUE GasPoint
                m_Inert1st = g_ClsOther.CheckToGasValuePoint("&H" & strNum, m_Point.Read.Point(1))
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' m_Inert1st is cleared first, so a failed write leaves 0 rather than the previous value. On
    ''' success it holds the value decoded from the reply, not dat.
    ''' </summary>
    Public Function Inert1stWrite(ByVal dat As Single) As Integer
        Try
            m_Inert1st = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "I1"
            Dim cmdSub As String = "W"
            Dim data As String = ""
            Dim tempStr As String = ""
            Dim rspData As String = ""
            ' Formats dat with the same decimal point used for decoding, so a write followed by a
            ' read round-trips through the same scale.
            tempStr = g_ClsOther.GasValueAtFormatSendPoint(dat, m_Point.Read.Point(1))
            ' Pads on the left to four characters, e.g. "A" becomes "000A". Longer text is sent as
            ' is, without truncation.
            data &= tempStr.PadLeft(4, "0")
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Dim strNum As String = rspData.Substring(10, 4).Trim
            If strNum <> "" Then
                'GASVALUE GasPoint
                m_Inert1st = g_ClsOther.CheckToGasValuePoint("&H" & strNum, m_Point.Read.Point(1))
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Property Inert2nd() As Single
        Get
            Return m_Inert2nd
        End Get
        Set(ByVal Value As Single)
            m_Inert2nd = Value
        End Set
    End Property
    ''' <summary>
    ''' Same exchange and decoding as Inert1stRead, but uses command I2. It also scales by
    ''' m_Point.Read.Point(1).
    ''' </summary>
    Public Function Inert2ndRead() As Integer
        Try
            m_Inert2nd = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "I2"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Dim strNum As String = rspData.Substring(10, 4).Trim
            If strNum <> "" Then
                m_Inert2nd = g_ClsOther.CheckToGasValuePoint("&H" & strNum, m_Point.Read.Point(1)) 'GASVALUE GasPoint
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Mirrors Inert1stWrite with command I2. The same Point(1) decimal point is used for encoding
    ''' and decoding.
    ''' </summary>
    Public Function Inert2ndWrite(ByVal dat As Single) As Integer
        Try
            m_Inert2nd = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "I2"
            Dim cmdSub As String = "W"
            Dim data As String = ""
            Dim tempStr As String = ""
            Dim rspData As String = ""
            tempStr = g_ClsOther.GasValueAtFormatSendPoint(dat, m_Point.Read.Point(1))
            data &= tempStr.PadLeft(4, "0")
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Dim strNum As String = rspData.Substring(10, 4).Trim
            If strNum <> "" Then
                m_Inert2nd = g_ClsOther.CheckToGasValuePoint("&H" & strNum, m_Point.Read.Point(1)) 'GASVALUE GasPoint
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the OC setting. After isCATOtherRead it is -1 on communication failure, otherwise a
    ''' single hex digit from 0 to 15.
    ''' </summary>
    Public Property isCATOther() As Short
        Get
            Return m_isCATOther
        End Get
        Set(ByVal Value As Short)
            m_isCATOther = Value
        End Set
    End Property
    ''' <summary>
    ''' Like InertOnOffRead, failure is reported through -1 in the field while the method still
    ''' returns LNG_OK.
    ''' </summary>
    Public Function isCATOtherRead() As Integer
        Try
            m_isCATOther = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "OC"
            Dim cmdSub As String = "R", data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then
                m_isCATOther = -1
            Else
                ' CInt converts the one-character hex literal explicitly, e.g. "B" becomes 11.
                m_isCATOther = CInt("&H" & rspData.Substring(10, 1))
            End If
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Returns the exchange error code on failure. In that case m_isCATOther keeps the 0 set above
    ''' rather than -1.
    ''' </summary>
    Public Function isCATOtherWrite(ByVal dat As Short) As Integer
        Try
            m_isCATOther = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "OC"
            Dim cmdSub As String = "W", data As String = CStr(dat)
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            m_isCATOther = CInt("&H" & rspData.Substring(10, 1))
            Return LNG_OK
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Repeats the EX write until character 10 of the reply is Chr(6), the ASCII acknowledge. Any
    ''' exchange error returns immediately.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "EX"
            Dim cmdSub As String = "W"
            Dim data As String = dat
            Dim rspData As String = ""
            ' The counter is checked after each send, so MaxRetry + 1 sends happen before -5 is
            ' returned. For example, with MaxRetry = 2, sends 1 and 2 raise the counter to 3, and
            ' send 3 fails the check.
            Dim securityBreak As Integer = 1
            Do
                Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
                If intRet <> LNG_OK Then Return intRet
                If rspData.Substring(10, 1) = Chr(6) Then Exit Do
                If securityBreak > g_Setting.MaxRetry Then Return -5
                securityBreak += 1
            Loop
            Return LNG_OK
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Only the exchange result matters; the reply content is ignored.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "RC"
            Dim cmdSub As String = "R"
            ' Pads the argument to six characters with spaces, e.g. "AB" becomes "AB    ". Longer
            ' text is not truncated.
            Dim data As String = dat.PadRight(6, " ")
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            Return LNG_OK
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function catOnOffRead() As Integer
        Try
            ' -100 marks "not read". It stays in m_catOnOff when the exchange fails, while the
            ' method still returns LNG_OK.
            m_catOnOff = -100
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LE"
            Dim cmdSub As String = "R"
            Dim data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet = LNG_OK Then m_catOnOff = "&H" & rspData.Substring(10, 1)
            Return LNG_OK
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' data1 is sent as decimal text. m_catOnOff is then taken from the reply's digit, not from
    ''' data1.
    ''' </summary>
    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LE"
            Dim cmdSub As String = "W"
            Dim data As String = CStr(data1)
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)
            If intRet <> LNG_OK Then Return intRet
            m_catOnOff = "&H" & rspData.Substring(10, 1)
            Return LNG_OK
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the caller's command with sub-code "C". Complete is True exactly when the exchange
    ''' returns LNG_OK, and Ret keeps the raw code for callers that need the reason.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdSub As String = "C"
            Dim data As String = ""
            Dim rspData As String = ""
            Dim intRet As Integer = MakeCmdStrAndSendCmdStr(cmd, cmdSub, data, Chr(4), rspData, 10)

            m_Complete.Ret = intRet
            If intRet = LNG_OK Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
            ' On an exception m_Complete is left unchanged and True is returned.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Dumps flash memory to StartupDirectory\log\&lt;ValideName(SerialNo)&gt;_&lt;Model&gt;.DAT,
    ''' then parses each log section of that file into the database. NAK_UA selects between
    ''' FlashMemoryDumpRead and GetBinDump.
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer
        Dim dlpath As String = ""
        Dim dbCon As OleDbCon = Nothing

        Try
            Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, msg)


            ' Bin format
            dlpath = StartupDirectory & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"

            ' Set optimistically here; every later failure clears it, and it decides whether the
            ' success message is logged.
            Downloaded = True
            Dim targetId As Integer
            If NAK_UA = False Then
                targetId = FlashMemoryDumpRead(dlpath)
            Else
                targetId = GetBinDump(dlpath)
            End If
            If targetId <> LNG_OK Then
                Downloaded = False
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(1, msg)
                ' Returning here skips the standby and LED block at the end. The Finally still
                ' runs, but dbCon is Nothing at this point.
                Return targetId
            End If

            ' The device is marked Busy and cradle polling is enabled before the database work
            ' starts.
            Status = BaseDevice.EnumStatus.Busy
            Cradle.EnablePolling = True

            dbCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            Dim pID As Integer = ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' FlashMemoryPartRead locks on the same string literal. String literals are interned,
            ' so the two paths never write to the database at the same time.
            SyncLock "<db-password>"
                Try
                    ' All six section parsers share one transaction. Each result overwrites
                    ' targetId, so only Downloaded records whether any of them failed.
                    dbCon.BeginTrans()
                    ' Interval History
                    targetId = IntervalTrendFileRead(pID, dbCon, dlpath)
                    ' The interval result sets Downloaded in both directions. The parsers after it
                    ' can only clear it.
                    If targetId <> LNG_OK Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If

                    ' Alarm Trend
                    targetId = AlarmTrendFileRead(pID, dbCon, dlpath)
                    If targetId <> LNG_OK Then Downloaded = False

                    ' Alarm Event
                    targetId = AlarmEventFileRead(pID, dbCon, dlpath)
                    If targetId <> LNG_OK Then Downloaded = False

                    ' Trouble Event
                    targetId = TroubleEventFileRead(pID, dbCon, dlpath)
                    If targetId <> LNG_OK Then Downloaded = False

                    ' CalibrationHistory
                    targetId = CalibrationHistoryFileRead("", #1/1/1900#, dbCon, dlpath, True)
                    If targetId <> LNG_OK Then Downloaded = False

                    ' Power On/Off
                    targetId = PowerOnOffEventFileRead(pID, dbCon, dlpath)
                    If targetId <> LNG_OK Then Downloaded = False

                    ' The commit happens even when some parsers returned errors. Only an exception
                    ' leads to the rollback below.
                    dbCon.CommitTrans()
                    If Downloaded Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, msg)
                    End If
                Catch exT As ThreadAbortException
                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
                    dbCon.RollbackTrans()
                    Downloaded = False
                    msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, msg)
                    ' Returning from inside SyncLock releases the lock. The Finally disconnects,
                    ' and the standby block below is skipped.
                    Return -9
                End Try
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        Finally
            ' Runs on every exit from the block above, including the early returns, so the
            ' connection is always closed.
            If dbCon IsNot Nothing Then
                dbCon.Disconnect()
                dbCon = Nothing
            End If
        End Try

        ' Reached only when the block above did not return, meaning after the transaction path or
        ' after an outer exception.
        Try
            Status = BaseDevice.EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
            Dim ledret As Integer
            ledret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)     ' Turn on LED
            ' A failure for each LED is logged separately with the cradle's port and does not stop
            ' the remaining steps.
            If ledret <> LNG_OK Then
                Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If
            ledret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)      ' Turn on LED
            If ledret <> LNG_OK Then
                Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If
            ' Schedules auto power-off WaitingTimeForAutoPowerOff seconds from now, e.g. 60 gives
            ' one minute. The function has no Return on this path, so it yields Integer's default
            ' of 0.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Starts FlashMemoryPartRead on a background thread and returns LNG_OK at once, so the caller
    ''' never sees the read's outcome. Being a background thread, it does not keep the process
    ''' alive.
    ''' </summary>
    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        threadFlashMemoryPartRead = New Thread(AddressOf Parameterized)
        ' The array order (path, cradle, date) must match the indexes Parameterized unpacks.
        Dim obj = New Object() {FilePath, cradle, calDatePc}
        threadFlashMemoryPartRead.IsBackground = True
        threadFlashMemoryPartRead.Start(obj)
        Return LNG_OK
    End Function

    ''' <summary>
    ''' Unpacks the thread argument and calls FlashMemoryPartRead. Any exception is discarded, so
    ''' failures on this thread leave no trace here.
    ''' </summary>
    Private Sub Parameterized(ByVal obj As Object)
        Try
            Dim args As Object() = CType(obj, Object())
            FlashMemoryPartRead(args(0), args(1), args(2))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Dumps into FilePath, then stores calibration history from it. mBinDumpPath and the file
    ''' initialization to FLASH_SIZE happen before the try, so an exception in InitializeBinary is
    ''' not caught here.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
        Dim dbCon As OleDbCon = Nothing
        Dim startEntry As Long
        Dim totalEntry As Integer
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
        Dim intretut As Integer

        Try
            If NAK_UA = False Then
                ' uc_calibration_sec_pnt picks the sector to read: 0 selects CalibrationSectorSp,
                ' and any other value selects CalibrationSectorEp.
                If m_LoggerPointer.uc_calibration_sec_pnt = 0 Then
                    startEntry = CalibrationSectorSp
                Else
                    startEntry = CalibrationSectorEp
                End If
                ' Ceiling division of the calibration bytes by IRDA_GETN. For example, with a
                ' count of 5, a size of 32 and a GETN of 64: 160 \ 64 = 2, and a nonzero remainder
                ' adds 1, giving 3 blocks.
                totalEntry = ((m_LoggerPointer.uc_calibration_cnt * LG_CALIBRATION_SZ) \ IRDA_GETN) + IIf(((m_LoggerPointer.uc_calibration_cnt * LG_CALIBRATION_SZ) Mod IRDA_GETN = 0), 0, 1)
                ' A zero count skips the dump, and calibration history is still parsed from the
                ' freshly initialized file.
                If totalEntry > 0 Then
                    intretut = GetBinDump2(FilePath, startEntry, totalEntry)
                    If intretut <> LNG_OK Then
                        Return intretut
                    End If
                End If
            Else
                ' With NAK_UA set, the whole dump is read instead of only the calibration area.
                intretut = GetBinDump(FilePath)
                If intretut <> LNG_OK Then
                    Return intretut
                End If
            End If

            ' Calibration history
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' Both the connection creation and the parse run inside the shared lock. No
            ' transaction is opened here, unlike DownloadLogs, and the connection is closed in the
            ' Finally after the lock is released.
            SyncLock "<db-password>"
                dbCon = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
                intretut = CalibrationHistoryFileRead(cradle, calDatePc, dbCon, FilePath, False)
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.NewLine & ex.StackTrace)
        Finally
            If dbCon IsNot Nothing Then
                dbCon.Disconnect()
                dbCon = Nothing
            End If
        End Try

    End Function

End Class
