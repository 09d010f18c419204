' Implements part of the GX2012 device's command set on top of MakeCmdStrAndSendCmdStr. Each
' request is built from a two-letter command code, a control letter (R, W or C) and a data string,
' with character code 4 and the number 10 passed as the remaining arguments. Read methods take
' fixed positions of the reply, starting at offset 10, and store them in member fields that
' read-only properties expose. Several write methods resend until the reply echoes the data,
' bounded by g_Setting.MaxRetry. The implemented methods set the shared m_CommTimeOut from
' g_Setting.TimeOutA before each exchange and return 0 on success, the transport's code on
' failure, -5 when retries run out and -9 on an exception. DownloadLogs dumps flash memory to a
' file and imports its sections into the database in one locked transaction, and threadFlashRead
' runs a partial flash read on a background thread.
Imports DockingE2.General
Imports System.Threading

Partial Public Class GX2012
    Inherits BaseDevice


    ''' <summary>
    ''' Sends "SQ" with control "W" and isDry as decimal text, then resends until the reply's data
    ''' at offset 10 echoes it. A reply too short for that Substring throws, and the method returns
    ''' -9.
    ''' </summary>
    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
        Try
            ' The timeout lives in a shared field, so each method sets it before its own exchange
            ' instead of relying on the value a previous call left.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "SQ"

            Dim Ctl As String = "W"

            Dim DatSend As String = CStr(isDry)
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                ' For example, isDry = 1 gives DatSend "1", so the single character at offset 10
                ' must be "1" to stop retrying.
                If DatSend = DatRecv.Substring(10, DatSend.Length) Then
                    Exit Do
                End If

                ' i starts at 1 and is tested only after a mismatch. With MaxRetry = 3 the command
                ' goes out at most four times, and the fourth mismatch returns -5.
                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            ' The confirmed digit is parsed back from the reply, so the field holds what the
            ' device echoed rather than the argument.
            m_ShDry.Read = CInt(DatRecv.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property ShDryAir() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_ShDryAir
        End Get
    End Property

    ''' <summary>
    ''' Reads "SP" with empty data. The echo test then compares zero characters, so the loop exits
    ''' on the first reply that is at least 10 characters long.
    ''' </summary>
    Public Function ShDryAirRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "SP"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                If DatSend = DatRecv.Substring(10, DatSend.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            Dim temp As String
            ' Eight characters from offset 10 hold the value as hex text for Hex2Single, and
            ' surrounding spaces are trimmed first.
            temp = DatRecv.Substring(10, 8).Trim
            ' A field of eight "D" characters is stored as -100 instead of being converted.
            If temp = "DDDDDDDD" Then
                m_ShDry.Read = -100
            Else
                m_ShDry.Read = Hex2Single(temp)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads "MP" once, with no retry. The reply carries an on/off digit at offset 10 and a
    ''' four-character password at offsets 12 to 15, the same layout that PasswordSetWrite sends.
    ''' </summary>
    Public Function PasswordSetRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "MP"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            m_PasswordOnOff.Read = CInt(DatRecv.Substring(10, 1))
            m_Password.Read = DatRecv.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "MP"

            Dim Ctl As String = "W"

            ' For example, isOn = 1 and dat "1234" send "1,1234". The reply is parsed like
            ' PasswordSetRead, with no echo comparison or retry.
            Dim DatSend As String = CStr(isOn) & "," & dat
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            m_PasswordOnOff.Read = CInt(DatRecv.Substring(10, 1))
            m_Password.Read = DatRecv.Substring(12, 4)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public ReadOnly Property CalLimitChekALL() As Short
        Get
            Return m_CalLimitChekALL
        End Get
    End Property
    ''' <summary>
    ''' The field is cleared to 0 first, so a thrown exception leaves 0 behind. The method returns 0
    ''' unless reading the reply throws.
    ''' </summary>
    Public Function CalLimitChekALLRead() As Integer
        Try
            m_CalLimitChekALL = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "SW"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            ' Character code 21 at offset 10 is stored as -1. Any other character is converted
            ' implicitly to Short, so "1" becomes 1, while a non-digit throws and gives -9.
            If DatRecv.Substring(10, 1) = ChrW(21) Then
                m_CalLimitChekALL = -1
            Else
                m_CalLimitChekALL = DatRecv.Substring(10, 1)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Echo-and-retry write like ShDryWrite, using "SW". The confirmed digit replaces
    ''' m_CalLimitChekALL, so after -5 or -9 the earlier value stays.
    ''' </summary>
    Public Function CalLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "SW"

            Dim Ctl As String = "W"

            Dim DatSend As String = CStr(isOn)
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                If DatSend = DatRecv.Substring(10, DatSend.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            m_CalLimitChekALL = CInt(DatRecv.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public ReadOnly Property BumpLimitChekALL() As Short
        Get
            Return m_BumpLimitChekALL
        End Get
    End Property
    ''' <summary>
    ''' Follows the CalLimitChekALLRead rules with command "BW": 0 before the exchange, -1 for
    ''' character code 21, otherwise the digit at offset 10.
    ''' </summary>
    Public Function BumpLimitChekALLRead() As Integer
        Try
            m_BumpLimitChekALL = 0

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "BW"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If DatRecv.Substring(10, 1) = ChrW(21) Then
                m_BumpLimitChekALL = -1
            Else
                m_BumpLimitChekALL = DatRecv.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Echo-and-retry write of "BW". The returned digit becomes m_BumpLimitChekALL only after a
    ''' matching echo.
    ''' </summary>
    Public Function BumpLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "BW"

            Dim Ctl As String = "W"

            Dim DatSend As String = CStr(isOn)
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                If DatSend = DatRecv.Substring(10, DatSend.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop

            m_BumpLimitChekALL = CInt(DatRecv.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public ReadOnly Property PumpOffDisplay() As Short
        Get
            Return m_PumpOffDisplay
        End Get
    End Property
    ''' <summary>
    ''' Reads "X8" under the same rules as the "SW" and "BW" reads: 0 before the exchange, -1 for
    ''' character code 21, otherwise the digit at offset 10.
    ''' </summary>
    Public Function PumpOffDisplayRead() As Integer
        Try
            m_PumpOffDisplay = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "X8"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If DatRecv.Substring(10, 1) = ChrW(21) Then
                m_PumpOffDisplay = -1
            Else
                m_PumpOffDisplay = DatRecv.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Echo-and-retry write of "X8". Like the other such writes, it gives up with -5 only after
    ''' MaxRetry + 1 mismatching replies.
    ''' </summary>
    Public Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "X8"

            Dim Ctl As String = "W"

            Dim DatSend As String = CStr(isOn)
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                If DatSend = DatRecv.Substring(10, DatSend.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop

            m_PumpOffDisplay = CInt(DatRecv.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' m_battery.Read is zeroed before the exchange, so a transport failure or an exception leaves
    ''' 0. The single character at offset 10 is read as a hex digit through the "&amp;H" prefix, so
    ''' "A" gives 10 and "F" gives 15.
    ''' </summary>
    Public Overrides Function BatteryRead() As Integer
        Try
            m_battery.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "HB"

            Dim Ctl As String = "R"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            m_battery.Read = CInt("&H" & DatRecv.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends "HB" once, with no retry or echo check.
    ''' </summary>
    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "HB"

            Dim Ctl As String = "W"

            ' Hex produces uppercase hex text, so 10 becomes "A" and 26 becomes "1A". Only one
            ' reply character is parsed back, so m_battery.Read ends between 0 and 15.
            Dim DatSend As String = Hex(dat)
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            m_battery.Read = CInt("&H" & DatRecv.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CATAlarmRead() As Integer

    End Function

    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer

    End Function

    Public Overrides Function LCDContrastRead() As Integer

    End Function

    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer

    End Function

    Public Overrides Function SubADValueRead() As Integer

    End Function

    Public Overrides Function Station_UserRead() As Integer

    End Function

    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer

    End Function

    Public Overrides Function GasCombinationRead() As Integer

    End Function

    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer

    End Function

    Public Overrides Function GasFullScaleRead() As Integer

    End Function

    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer

    End Function

    Public Overrides Function GasDigitRead() As Integer

    End Function

    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer

    End Function

    Public Overrides Function GasUnitRead() As Integer

    End Function

    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function ConversionOnOffRead() As Integer

    End Function

    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function PasswordOnOffRead() As Integer

    End Function

    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function PasswordRead() As Integer

    End Function

    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer

    End Function

    Public Overrides Function IRAutoRangeRead() As Integer

    End Function

    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer

    End Function

    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer

    End Function

    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer

    End Function

    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

    End Function

    Public Overrides Function GasRatioRead() As Integer

    End Function

    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function ConvCntRead() As Integer

    End Function

    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer

    End Function

    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer

    End Function

    Public Overrides Function GasNameRead() As Integer

    End Function

    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer

    End Function

    Public Overrides Function GasSensorTypeRead() As Integer

    End Function

    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function GasPointRead() As Integer

    End Function

    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function ZeroSuppressRead() As Integer

    End Function

    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function CatMeEVRead() As Integer

    End Function

    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer

    End Function

    Public Overrides Function CatMeH2DARead() As Integer

    End Function

    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer

    End Function

    Public Overrides Function CatMeZeroDARead() As Integer

    End Function

    Public Overrides Function MEZeroSpanRead() As Integer

    End Function

    Public Overrides Function FactorySaveSetWrite() As Integer
    End Function

    Public Overrides Function FactoryRestoreWrite() As Integer

    End Function

    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

    End Function

    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

    End Function

    Public Overrides Function MEDispAliveDispRead() As Integer

    End Function

    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer

    End Function

    Public Overrides Function LogaRemainDispRead() As Integer

    End Function

    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function LoggerPointerRead() As Integer

    End Function

    Public Overrides Function SubBoardWrite() As Integer

    End Function

    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer

    End Function

    Public Overrides Function OtherEVRead() As Integer

    End Function

    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function LogoDispRead() As Integer

    End Function

    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function GasNameDispRead() As Integer

    End Function

    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function DateTimeDispRead() As Integer

    End Function

    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function UserLogoRead() As Integer

    End Function

    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer

    End Function

    Public Overrides Function FlowVolumeRead() As Integer

    End Function

    ''' <summary>
    ''' Sends "RC" once, with the text padded on the right with spaces to seven characters. "AB12"
    ''' gains three spaces, and longer text is sent unchanged. The reply data is not read, so only
    ''' the transport code decides the result, and a Nothing argument throws in PadRight and gives
    ''' -9.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "RC"

            Dim Ctl As String = "R"

            Dim DatSend As String = dat.PadRight(7, " "c)
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
            If iRet <> 0 Then
                Return iRet
            Else
                Return 0
            End If
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends "EX" with the caller's data and retries until character code 6 appears at offset 10.
    ''' It uses the same MaxRetry bound and -5 result as the echo-checked writes.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CMD As String = "EX"

            Dim Ctl As String = "W"

            Dim DatSend As String = dat
            Dim DatRecv As String = ""

            Dim i As Integer = 1
            Dim iRet As Integer
            Do
                iRet = MakeCmdStrAndSendCmdStr(CMD, Ctl, DatSend, ChrW(4), DatRecv, 10)
                If iRet <> 0 Then
                    Return iRet
                End If

                If ChrW(6) = DatRecv.Substring(10, 1) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function catOnOffRead() As Integer

    End Function

    Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer

    End Function
    ''' <summary>
    ''' Sends the caller's command code with control "C" and empty data. The transport code is kept
    ''' in m_Complete.Ret, and Complete is True only when that code is 0, so callers can read the
    ''' detail after the Boolean.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim Ctl As String = "C"

            Dim DatSend As String = ""
            Dim DatRecv As String = ""

            Dim iRet As Integer
            iRet = MakeCmdStrAndSendCmdStr(cmd, Ctl, DatSend, ChrW(4), DatRecv, 10)
            m_Complete.Ret = iRet
            If iRet = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
            ' An exception returns True and leaves m_Complete as the previous call set it.
            Return True
        End Try
    End Function

    Friend Overrides Function DownloadLogs() As Integer
        Dim logFile As String = ""

        Dim dbCon As OleDbCon = Nothing
        Try
            Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)

            ' The dump file is named from the cleaned serial number and the model, and every
            ' import step below reads this same file.
            logFile = StartupDirectory & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"
            Downloaded = True
            Dim iRet As Integer = FlashMemoryDumpRead(logFile)
            ' If on an Integer treats any nonzero code as failure. This return happens before the
            ' database is opened, so the Finally sees dbCon as Nothing, and status and cradle LEDs
            ' stay as they were.
            If iRet Then
                Downloaded = False
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)

                Return iRet
            End If
            ' Status becomes Busy and cradle polling is switched on only after the dump succeeds.
            Status = BaseDevice.EnumStatus.Busy
            Cradle.EnablePolling = True

            dbCon = New OleDbCon(g_Setting.DataLocation, C_DB_PWD, 1000, 10)
            Dim ID As Integer = Me.ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' Locking on C_DB_PWD makes imports from separate instances of this class, and any
            ' other code locking the same string, run one at a time.
            SyncLock C_DB_PWD
                Try
                    dbCon.BeginTrans()
                    ' The first import sets Downloaded from its own result, and each later step
                    ' can only clear it. Downloaded stays True only when all seven imports return
                    ' 0.
                    iRet = IntervalTrendFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    Else
                        Downloaded = True
                    End If

                    iRet = SnapShotFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    End If

                    iRet = AlarmTrendFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    End If
                    iRet = AlarmEventFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    End If
                    iRet = TroubleEventFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    End If
                    ' This import receives an empty string, a fixed early DateTime and True
                    ' instead of the device ID.
                    iRet = CalibrationHistoryFileRead("", New DateTime(1899, 12, 31), dbCon, logFile, True)
                    If iRet Then
                        Downloaded = False
                    End If
                    iRet = PowerOnOffEventFileRead(ID, dbCon, logFile)
                    If iRet Then
                        Downloaded = False
                    End If
                    ' The transaction is committed even when some imports returned nonzero, and
                    ' only an exception rolls it back. Failures then show only through Downloaded
                    ' and the absent completion message.
                    dbCon.CommitTrans()
                    If Downloaded Then
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)
                    End If

                Catch ex As ThreadAbortException
                Catch ex As Exception
                    ' A ThreadAbortException is taken by the empty handler above, so it skips
                    ' rollback and logging. The runtime raises it again when that handler ends,
                    ' and the Finally still disconnects.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                    dbCon.RollbackTrans()
                    Downloaded = False
                    msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)

                    ' Returning here releases the lock and runs the Finally but skips the block
                    ' below, so status stays Busy and the LEDs and auto power-off time are left as
                    ' they were.
                    Return -9
                End Try
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
        Finally
            ' Once the connection exists, it is disconnected on every exit from the first Try,
            ' including the returns inside it.
            If Not dbCon Is Nothing Then
                dbCon.Disconnect()
                dbCon = Nothing
            End If
        End Try
        Try

            ' Runs after the import finishes without an exception, whether or not Downloaded is
            ' True. The device returns to Standby, both cradle LED positions go orange, and each
            ' failed LED write is logged with the cradle's port.
            Status = BaseDevice.EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
            Dim iRet As Integer = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If iRet Then
                Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)
            End If

            iRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If iRet Then
                Dim msg As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(MainForm.enumLogLevl.NORMAK, msg)
            End If
            ' Auto power-off is rescheduled from the current time, so with
            ' WaitingTimeForAutoPowerOff = 60 it falls one minute after the download ends.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            ' Errors here are only logged, and execution falls through to End Function, which
            ' returns 0.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Starts FlashMemoryPartRead on a new background thread and returns 0 at once without waiting.
    ''' Because it is a background thread, it does not keep the process alive. The thread is stored
    ''' in threadFlashMemoryPartRead, replacing any reference held there before.
    ''' </summary>
    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As DateTime) As Integer
        threadFlashMemoryPartRead = New Threading.Thread(AddressOf Parameterized)
        Dim param As Object
        ' The three arguments travel in an Object array whose order Parameterized relies on: file
        ' path, cradle, then date.
        param = New Object() {FilePath, cradle, calDatePc}
        threadFlashMemoryPartRead.IsBackground = True
        threadFlashMemoryPartRead.Start(param)
    End Function

    ''' <summary>
    ''' Unpacks the array back to a string, a string and a date and runs the read on the worker
    ''' thread. Any exception, including a failed cast, ends the thread without being reported.
    ''' </summary>
    Private Sub Parameterized(ByVal obj As Object)
        Try
            Dim [paramArray]() As Object
            [paramArray] = DirectCast(obj, Array)
            FlashMemoryPartRead(CStr([paramArray](0)), CStr([paramArray](1)), CDate([paramArray](2)))
        Catch ex As Exception
        End Try
    End Sub
End Class
