' Sends the sereis03 device one command per call through MakeCmdStrAndSendCmdStr and stores parts
' of its reply. The commands cover auto wake-up, wake-up time, auto calibration time, alarm test,
' pump-off display, valve/pump, flow threshold and volume, model detection, screen refresh and
' completion checks. Each working method sets m_CommTimeOut from g_Setting.TimeOutA, sends a
' two-letter command with kind "R" (read), "W" (write) or "C" (check), and reads the reply's
' payload from character 10 into an m_ field. Return codes are 0 for success, a nonzero sender
' code passed straight through, -5 when echo retries run out, and -9 on any exception.
Option Strict Off
Option Explicit On

Partial Public Class sereis03
    Inherits BaseDevice
    ''' <summary>
    ''' Writes the auto wake-up setting as decimal text with command "JW". It resends until the
    ''' device echoes that text back, then stores the echoed first payload digit in
    ''' m_AutoWakeUP.Read.
    ''' </summary>
    Public Function AutoWakeUPWrite(ByVal typ As Integer) As Integer
        Try
            Dim wk_Cmd As String
            Dim i As Integer
            Dim wk_Dat As String
            Dim wk_Rc As Integer
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'オートウェイクアップ取得
            'コマンド送信・応答受信
            wk_Cmd = "JW"
            wk_Kind = "W"
            wk_Dat = CStr(typ)
            wk_Rec = ""
            ' i counts attempts, and the limit is checked only after a mismatch, so MaxRetry + 1
            ' sends are made in all; with MaxRetry = 3 the sends use i = 1 to 4, and the fourth
            ' mismatch returns -5.
            i = 1
            Do While True
                wk_Rc = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
                ' A nonzero code from the sender ends the method at once; only a reply that
                ' arrives but does not echo the data is retried.
                If wk_Rc <> 0 Then
                    Return wk_Rc
                End If
                ' The echo is compared over exactly the length of the sent text, from payload
                ' offset 10. For example, typ = 1 sends "1" and succeeds when character 10 of the
                ' reply is "1". A reply shorter than 10 + length makes Substring throw, which ends
                ' in -9.
                If wk_Dat = wk_Rec.Substring(10, wk_Dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            ' Only the single character at offset 10 is converted, so the stored value is that one
            ' digit.
            m_AutoWakeUP.Read = CInt(wk_Rec.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Holds the wake-up time as last reported by the device in AutoWakeUpTimeRead or
    ''' AutoWakeUpTimeWrite; it is not set from the caller's argument.
    ''' </summary>
    Public ReadOnly Property AutoWakeUpTime() As BaseCommunication.StructureCommandResponse9
        Get
            Return m_AutoWakeUpTime
        End Get
    End Property
    ''' <summary>
    ''' Reads the auto wake-up time with command "JH" kind "R" and stores the reply text in
    ''' m_AutoWakeUpTime.Read.
    ''' </summary>
    Public Function AutoWakeUpTimeRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'オートウェイクアップタイム読み込み
            'コマンド送信・応答受信
            wk_Cmd = "JH"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            ' Takes a 10-character field and trims its padding; the value stays a string. A reply
            ' under 20 characters throws and returns -9.
            m_AutoWakeUpTime.Read = wk_Rec.Substring(10, 10).Trim

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends dat unchanged with "JH" kind "W" in a single attempt, with no echo check or retry. The
    ''' device's reply field, not dat, becomes the stored value, so Read shows what the device
    ''' reports after the write.
    ''' </summary>
    Public Function AutoWakeUpTimeWrite(ByVal dat As String) As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'オートウェイクアップタイム書き込み
            'コマンド送信・応答受信
            wk_Cmd = "JH"
            wk_Kind = "W"
            wk_Dat = dat
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            m_AutoWakeUpTime.Read = wk_Rec.Substring(10, 10).Trim

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Holds the auto calibration time parsed from the device's hexadecimal reply by
    ''' AutoCalTimeRead or AutoCalTimeWrite.
    ''' </summary>
    Public ReadOnly Property AutoCalTime() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AutoCalTime
        End Get
    End Property
    ''' <summary>
    ''' Reads the auto calibration time with command "SE" and parses two hex digits from the reply.
    ''' </summary>
    Public Function AutoCalTimeRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            ' The reset happens before the send, so a failed exchange or an ACK-only reply leaves
            ' Read at 0 instead of a stale value.
            m_AutoCalTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            wk_Cmd = "SE"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            ' A payload that starts with ASCII ACK (6) carries no value, so Read keeps the 0 set
            ' above.
            If wk_Rec.Substring(10, 1) <> ChrW(6) Then
                ' The two payload characters are read as hexadecimal through the "&H" prefix, for
                ' example "1E" gives 30. Non-hex characters make CInt throw, which ends in -9.
                m_AutoCalTime.Read = CInt("&H" + wk_Rec.Substring(10, 2))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the auto calibration time as two uppercase hex digits with command "SE". It retries
    ''' until the echo matches, then stores the echoed value.
    ''' </summary>
    Public Function AutoCalTimeWrite(ByVal typ As Integer) As Integer
        Try
            Dim wk_Cmd As String
            Dim i As Integer
            Dim wk_Dat As String
            Dim wk_Rc As Integer
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'コマンド送信・応答受信
            wk_Cmd = "SE"
            wk_Kind = "W"
            ' The value is left-padded to two hex digits and only the last two are kept. For
            ' example 5 gives "05", 30 gives "1E", and 300 (hex "12C") gives "2C".
            wk_Dat = Right("00" + Hex(typ), 2)
            wk_Rec = ""
            i = 1
            Do While True
                wk_Rc = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
                If wk_Rc <> 0 Then
                    Return wk_Rc
                End If
                ' The comparison is case-sensitive, and Hex produces uppercase letters, so the
                ' echo must use uppercase letters too.
                If wk_Dat = wk_Rec.Substring(10, wk_Dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            ' Parses the device's echo, not typ, so the stored value is the one confirmed in the
            ' reply.
            m_AutoCalTime.Read = CInt("&H" + wk_Rec.Substring(10, 2))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends alarm test type typ as decimal text with command "RA" and retries until it is echoed.
    ''' Nothing is stored; the return code is the only result.
    ''' </summary>
    Public Function AlarmTest(ByVal typ As Integer) As Integer
        Try
            Dim wk_Cmd As String
            Dim i As Integer
            Dim wk_Dat As String
            Dim wk_Rc As Integer
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'コマンド送信・応答受信
            wk_Cmd = "RA"
            wk_Kind = "W"
            wk_Dat = CStr(typ)
            wk_Rec = ""
            i = 1
            Do While True
                wk_Rc = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
                If wk_Rc <> 0 Then
                    Return wk_Rc
                End If
                ' Success is judged only by the echo at offset 10; there is no value to parse
                ' afterwards.
                If wk_Dat = wk_Rec.Substring(10, wk_Dat.Length) Then Exit Do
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


    Public Overrides Function FlammablePatternRead() As Integer
    End Function


    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer

    End Function

    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer

    End Function
    ''' <summary>
    ''' Returns 0 without exchanging anything with the device.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function

    Public Overrides Function AlarmPointDispRead() As Integer

    End Function

    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    End Function

    Public Overrides Function LBModeRead() As Integer

    End Function

    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer

    End Function

    Public Overrides Function LaunchBreakOnOffRead() As Integer

    End Function

    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function AlarmSilenceOnOffRead() As Integer

    End Function

    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function IDVisibleOnOffRead() As Integer

    End Function

    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function ZeroFollowerRead() As Integer

    End Function

    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer

    End Function

    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer

    End Function

    Public Overrides Function ppmRangeRead() As Integer

    End Function

    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer

    End Function

    Public Overrides Function DataLogClearRead() As Integer

    End Function

    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer

    End Function

    Public Overrides Function ShDryRead() As Integer

    End Function

    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer

    End Function

    ''' <summary>
    ''' Holds the pump-off display setting: the digit the device reported, 0 after a reset, or -1
    ''' when the device answered with NAK.
    ''' </summary>
    Public ReadOnly Property PumpOffDisplay() As Short
        Get
            Return m_PumpOffDisplay
        End Get
    End Property
    ''' <summary>
    ''' Reads the pump-off display setting with command "X8".
    ''' </summary>
    Public Function PumpOffDisplayRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            ' The field is cleared before the exchange so an earlier value does not carry over.
            m_PumpOffDisplay = 0
            m_CommTimeOut = g_Setting.TimeOutA

            'ポンプＯＦＦ表示読み込み
            'コマンド送信・応答受信
            wk_Cmd = "X8"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            ' ASCII NAK (21) at offset 10 is stored as -1, which keeps it apart from a real
            ' setting of 0; otherwise the digit is stored, so "1" gives 1.
            If wk_Rec.Substring(10, 1) <> ChrW(21) Then
                m_PumpOffDisplay = CShort(wk_Rec.Substring(10, 1))
            Else
                m_PumpOffDisplay = -1
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the pump-off display flag as decimal text with "X8". It retries until the echo
    ''' matches, then stores the echoed digit.
    ''' </summary>
    Public Function PumpOffDisplayWrite(ByVal isOn As Integer) As Integer
        Try
            Dim wk_Cmd As String
            Dim i As Integer
            Dim wk_Dat As String
            Dim wk_Rc As Integer
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'ポンプＯＦＦ表示書き込み
            'コマンド送信・応答受信
            wk_Cmd = "X8"
            wk_Kind = "W"
            wk_Dat = CStr(isOn)
            wk_Rec = ""
            i = 1
            Do While True
                wk_Rc = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
                If wk_Rc <> 0 Then
                    Return wk_Rc
                End If
                If wk_Dat = wk_Rec.Substring(10, wk_Dat.Length) Then Exit Do
                If i > g_Setting.MaxRetry Then
                    Return -5
                End If
                i += 1
            Loop
            ' The echoed character goes through CInt and then CShort to fit the Short field.
            m_PumpOffDisplay = CShort(CInt(wk_Rec.Substring(10, 1)))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function BatteryRead() As Integer

    End Function

    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer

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

    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single,
                                          ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

    End Function

    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer

    End Function

    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single,
                                           ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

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


    ''' <summary>
    ''' Reads the valve/pump setting with command "BP". The last sender argument here is "01", where
    ''' most commands in this class pass "02".
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            ' The reset before sending means a failed exchange leaves Read at 0.
            m_BalvePomp.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            'バルブポンプ取得
            'コマンド送信・応答受信
            wk_Cmd = "BP"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "01")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            ' The single payload character is trimmed before conversion, so a space becomes an
            ' empty string, CInt throws, and the method returns -9.
            m_BalvePomp.Read = CInt(wk_Rec.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the valve/pump value with "BP" kind "W" in one attempt, with no echo comparison or
    ''' retry loop.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            'コマンド送信・応答受信
            wk_Cmd = "BP"
            wk_Kind = "W"
            wk_Dat = CStr(value)
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "01")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            ' Stores the device's reply digit, so Read matches value only if the device accepted
            ' it.
            m_BalvePomp.Read = CInt(wk_Rec.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the flow threshold with command "CP" and parses a 4-character decimal field.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String
            Dim wk_Val As String

            m_FlowValueThreshold.Read = 0
            ' OptRead is cleared here but not filled from this reply, so it reads 0 after this
            ' call.
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA

            'フロースレッショルド取得
            'コマンド送信・応答受信
            wk_Cmd = "CP"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "01")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            ' The 4-character field is trimmed, so "  25" gives 25. A blank field skips the
            ' conversion and leaves Read at 0 instead of throwing.
            wk_Val = wk_Rec.Substring(10, 4).Trim
            If wk_Val <> "" Then
                m_FlowValueThreshold.Read = CInt(wk_Val)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the flow volume with command "DD". It parses the same 4-character field layout as the
    ''' threshold read.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String
            Dim wk_Val As String

            m_FlowVolume.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            'フロー取得
            'コマンド送信・応答受信
            wk_Cmd = "DD"
            wk_Kind = "R"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "01")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            wk_Val = wk_Rec.Substring(10, 4).Trim
            If wk_Val <> "" Then
                m_FlowVolume.Read = CInt(wk_Val)
            End If

            Return 0

        Catch ex As Exception
            ' Before returning -9 this method writes the exception message and stack trace to
            ' g_AppLog, which the other methods here do not do.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends command "RC" with dat and sets m_Model from the name found in the 12-character reply
    ''' field. When the reply holds none of the known names, m_Model keeps its previous value.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Try
            Dim wk_Ret As Integer
            Dim wk_Cmd As String
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String
            Dim wk_Val As String

            m_CommTimeOut = g_Setting.TimeOutA

            '機種取得
            'コマンド送信・応答受信
            wk_Cmd = "RC"
            wk_Kind = "R"
            ' dat is padded with spaces to at least 7 characters, so "AB" is sent as "AB" followed
            ' by five spaces. Longer text is sent unchanged.
            wk_Dat = dat.PadRight(7, " "c)
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            If wk_Ret <> 0 Then
                Return wk_Ret
            End If
            wk_Val = wk_Rec.Substring(10, 12).Trim
            ' The checks run in order and the first match wins, so a reply containing both "GP"
            ' and "EC" selects "GP-03". The Binary comparison is case-sensitive, so "gp" does not
            ' match.
            If InStr(wk_Val, "GP", CompareMethod.Binary) <> 0 Then
                m_Model = "GP-03"
            ElseIf InStr(wk_Val, "EC", CompareMethod.Binary) <> 0 Then
                m_Model = "EC-03"
            ElseIf InStr(wk_Val, "OX", CompareMethod.Binary) <> 0 Then
                m_Model = "OX-03"
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends command "EX" with the caller's dat and retries until the device acknowledges it.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Try
            Dim wk_Cmd As String
            Dim i As Integer
            Dim wk_Dat As String
            Dim wk_Rc As Integer
            Dim wk_Rec As String
            Dim wk_Kind As String

            m_CommTimeOut = g_Setting.TimeOutA

            '画面リフレッシュ
            wk_Cmd = "EX"
            wk_Kind = "W"
            wk_Dat = dat
            wk_Rec = ""
            i = 1
            Do While True
                wk_Rc = MakeCmdStrAndSendCmdStr(wk_Cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
                If wk_Rc <> 0 Then
                    Return wk_Rc
                End If
                ' Success here is an ASCII ACK (6) at offset 10, not an echo of dat. Any other
                ' first payload character counts as a failed attempt.
                If ChrW(6) = wk_Rec.Substring(10, 1) Then Exit Do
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
    ''' Sends kind "C" for the caller-chosen command name with no data. It records the sender's code
    ''' in m_Complete.Ret and returns True exactly when that code is 0.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean

        Try
            Dim wk_Ret As Integer
            Dim wk_Dat As String
            Dim wk_Rec As String
            Dim wk_Kind As String
            Dim wk_comp As Boolean

            m_CommTimeOut = g_Setting.TimeOutA

            'コマンド送信・応答受信
            wk_Kind = "C"
            wk_Dat = ""
            wk_Rec = ""
            wk_Ret = MakeCmdStrAndSendCmdStr(cmd, wk_Kind, wk_Dat, ChrW(4), wk_Rec, 10, "02")
            ' The raw code is kept alongside the Boolean so callers can tell which failure
            ' occurred after a False result.
            m_Complete.Ret = wk_Ret
            If wk_Ret = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If
            wk_comp = m_Complete.Complete

            Return wk_comp

        Catch ex As Exception
            Return True
        End Try

    End Function
End Class
