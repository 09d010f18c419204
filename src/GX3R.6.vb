' Reads and writes single device settings over the serial command channel. Each setting has a
' two-letter command code, sent with "R" to read or "W" plus a text payload to write through
' MakeCmdStrAndSendCmdStr; the reply's value fields start at character index 10. Most reads clear
' their cached member first, set m_CommTimeOut from g_Setting.TimeOutA, then parse decimal or hex
' characters into the member, which a read-only property exposes. Most writes resend until the
' device echoes the payload back, and then refresh the cache from that echo. Results are 0 on
' success, the sender's nonzero code unchanged, -5 when the echo never matched, or -9 for any
' exception.
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class GX3R
    Inherits BaseDevice

    '警報動作


#Region "警報パターン読込"


    Public Overrides Function AlarmPatternRead() As Integer
        Try
            ' Cleared before sending, so a failed send or an exception leaves 0 rather than the
            ' previous value.
            m_AlarmPattern.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AP"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            ' Same call shape everywhere in the class: command code, R or W, payload (empty for
            ' reads), Chr(4), then rcvDat, which receives the reply that is parsed by index
            ' afterwards.
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            ' The sender's own error code passes through untouched, so callers can tell a
            ' transport failure apart from the -5 and -9 codes produced here.
            If rt <> 0 Then Return rt

            ' Chr(6) is the ASCII ACK control character. When it sits where the digit belongs, no
            ' value is parsed and Read stays 0.
            If rcvDat.Substring(10, 1) <> Chr(6) Then
                m_AlarmPattern.Read = CInt(rcvDat.Substring(10, 1))
            End If

            Return 0 'rtNormalEnd

        Catch ex As Exception

            ' Catches a reply too short for Substring or a non-digit character given to CInt,
            ' among any other exception.
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' isOn goes out as its decimal text, so 1 becomes payload "1", and the echo check compares
    ''' against that text.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AP"
            Dim pin As String = "W"
            Dim dat As String = CStr(isOn)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            ' retry starts at 1 and is tested only after a mismatch, so there are MaxRetry+1 sends
            ' in all. With MaxRetry = 2, mismatches on retry 1 and 2 resend, and a third mismatch
            ' gives retry 3 > 2, so the method returns -5. With MaxRetry = 0, one mismatch ends
            ' it.
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                ' The device must echo the exact payload text at index 10. If the reply is shorter
                ' than 10 + dat.Length characters, Substring throws and the method returns -9
                ' rather than retrying.
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' The cache is refreshed from the device's echo, not from isOn, so it holds what the
            ' device confirmed.
            m_AlarmPattern.Read = CInt(rcvDat.Substring(10, 1))

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

#End Region

#Region "TWA_A1警報動作 2007.8.10 AF No.16"
    Public ReadOnly Property TWA_A1H() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_TWA_A1H
        End Get

    End Property
    ''' <summary>
    ''' Reads one hexadecimal digit at index 10, so "A" gives 10 and "F" gives 15. Values above 15
    ''' cannot be represented by this single-character field.
    ''' </summary>
    Public Function TWA_A1HRead() As Integer

        Try
            m_TWA_A1H.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AM"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            m_TWA_A1H.Read = CInt("&H" & rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd
        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Unlike the looping writes, this sends once and does not compare the echo. Any reply without
    ''' an error code is taken as success.
    ''' </summary>
    Public Function TWA_A1HWrite(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim pout As String = "AM"
            Dim pin As String = "W"
            Dim data As String = Hex(dat)
            Dim rcvDat As String = ""
            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, data, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt
            ' The cache takes the device's reply digit at index 10, which may differ from dat if
            ' the device adjusted it.
            m_TWA_A1H.Read = CInt("&H" & rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd
        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region
#Region "AlarmFunction アラームファンクション 2007.8.10 AF No.16"
    Public ReadOnly Property AlarmFunction() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AlarmFunction
        End Get

    End Property
    ''' <summary>
    ''' Same single-hex-digit read as the AM command, but with command code AF and its own cached
    ''' member.
    ''' </summary>
    Public Function AlarmFunctionRead() As Integer

        Try
            m_AlarmFunction.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AF"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            m_AlarmFunction.Read = CInt("&H" & rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Single send with no echo check or retry, as in TWA_A1HWrite. dat is sent as unpadded hex.
    ''' </summary>
    Public Function AlarmFunctionWrite(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim pout As String = "AF"
            Dim pin As String = "W"
            Dim data As String = Hex(dat)
            Dim rcvDat As String = ""
            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, data, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt
            m_AlarmFunction.Read = CInt("&H" & rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd
        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region
#Region "ステルス・バーグラフ"
    ''' <summary>ステルス・バーグラフ読込  2007.8.10 AF No.16</summary> 
    ''' <returns>
    ''' 0:ステルス  0～1:OFF,ON
    ''' 1:バーグラフ 0～1:下半身・上半身
    ''' </returns>
    Public ReadOnly Property Stealth(ByVal Index As Integer) As Integer
        Get
            ' StealthRead and StealthWrite fill only indexes 0 and 1.
            Return m_Stealth(Index)
        End Get
    End Property
    Public Function StealthRead() As Integer
        Try
            ' Both slots are cleared together, so a failed read leaves 0,0 rather than a mix of
            ' old and new values.
            m_Stealth(0) = 0 ' 2007.08.15 initial stealth & bar 
            m_Stealth(1) = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "B0"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""
            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt

            ' The reply holds two one-character decimal fields at indexes 10 and 12, with a
            ' separator at 11. For "1,0", slot 0 gets 1 and slot 1 gets 0.
            m_Stealth(0) = CInt(rcvDat.Substring(10, 1))
            m_Stealth(1) = CInt(rcvDat.Substring(12, 1))
            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>ステルス・バーグラフ設定  2007.8.10 AF No.16</summary>
    ''' <param name="typ">ステルス　0～1:OFF,ON</param>
    ''' <param name="moter">バーグラフ 0～1:下半身・上半身</param>
    Public Function StealthWrite(ByVal typ As Integer, ByVal moter As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "B0"
            Dim pin As String = "W"
            ' Builds the same comma layout the read parses. For typ=1 and moter=0 the payload is
            ' "1,0", and both fields must stay single digits for the index 12 parse to line up.
            Dim dat As String = CStr(typ) & "," & CStr(moter)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' Refreshed from the echoed reply using the same offsets as StealthRead.
            m_Stealth(0) = CInt(rcvDat.Substring(10, 1))
            m_Stealth(1) = CInt(rcvDat.Substring(12, 1))
            Return 0 'rtNormalEnd

        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region
#Region "ブザー"
    Public ReadOnly Property Buzzer() As Integer
        Get
            Return m_buzzer
        End Get
    End Property
    ''' <summary>
    ''' One decimal digit at reply index 10, with no ACK check. Any non-digit there makes CInt
    ''' throw, giving -9.
    ''' </summary>
    Public Function BuzzerRead() As Integer
        Try
            m_buzzer = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AB"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""
            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt

            m_buzzer = CInt(rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function BuzzerWrite(ByVal typ As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AB"
            Dim pin As String = "W"
            Dim dat As String = CStr(typ)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            m_buzzer = CInt(rcvDat.Substring(10, 1))
            Return 0 'rtNormalEnd
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region
#Region "SetConfirmationBeep 警報停止指令"
    Public ReadOnly Property SetConfirmationBeep(ByVal Index As Integer) As Integer
        Get
            Return m_SetConfirmationBeep(Index)
        End Get
    End Property
    ''' <summary>
    ''' Slot 0 is a one-digit decimal field at index 10, and slot 1 is a two-digit hex field at
    ''' indexes 12 and 13.
    ''' </summary>
    Public Function SetConfirmationBeepRead() As Integer
        Try
            m_ConfirmationBeep.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "XB"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt

            m_SetConfirmationBeep(0) = CInt(rcvDat.Substring(10, 1))
            ' Two hex characters cover 0 to 255. For example, "1E" parses as 30.
            m_SetConfirmationBeep(1) = CInt("&H" & rcvDat.Substring(12, 2))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function SetConfirmationBeepWrite(ByVal typ As Integer, ByVal sec As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "XB"
            Dim pin As String = "W"
            ' Example: typ=1 and sec=30 gives Hex "1E", so the payload is "1,1E". sec=5 gives "5",
            ' which PadLeft turns into "05" so the field stays two characters wide.
            Dim dat As String = CStr(typ) & "," & Hex(sec).PadLeft(2, "0")
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' Parsed from the echo with the same offsets as the read, so the cache shows the
            ' confirmed values.
            m_SetConfirmationBeep(0) = CInt(rcvDat.Substring(10, 1))
            m_SetConfirmationBeep(1) = CInt("&H" & rcvDat.Substring(12, 2))

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region
#Region "マンダウンモード"
    Public ReadOnly Property ManDownSettings(ByVal Index As Integer) As Integer
        Get
            Return m_ManDownSettings(Index)
        End Get
    End Property
    ''' <summary>
    ''' Five fields: two one-digit decimals at indexes 10 and 12, then three two-digit hex values at
    ''' 14–15, 17–18 and 20–21, each separated by one character.
    ''' </summary>
    Public Function ManDownSettingsRead() As Integer
        Try
            ' All five slots are zeroed up front, so any early return leaves zeros rather than
            ' stale values.
            For i As Integer = 0 To 4
                m_ManDownSettings(i) = 0
            Next
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AN"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""
            Dim rt As Integer

            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
            If rt <> 0 Then Return rt

            m_ManDownSettings(0) = CInt(rcvDat.Substring(10, 1))
            m_ManDownSettings(1) = CInt(rcvDat.Substring(12, 1))
            m_ManDownSettings(2) = CInt("&H" & rcvDat.Substring(14, 2))
            m_ManDownSettings(3) = CInt("&H" & rcvDat.Substring(17, 2))
            m_ManDownSettings(4) = CInt("&H" & rcvDat.Substring(20, 2))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function ManDownSettingsWrite(ByVal dat() As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "AN"
            Dim pin As String = "W"
            Dim data As String = ""
            ' dat needs at least five elements, or indexing throws and the method returns -9.
            ' Example: {1,0,10,20,255} becomes "1,0,0A,14,FF", which is 12 characters and matches
            ' the offsets the read uses.
            data = CStr(dat(0)) & "," & CStr(dat(1)) & "," & Hex(dat(2)).PadLeft(2, "0") & "," & Hex(dat(3)).PadLeft(2, "0") & "," & Hex(dat(4)).PadLeft(2, "0")
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, data, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                ' The whole 12-character payload must come back verbatim at index 10 before the
                ' loop exits.
                If data = rcvDat.Substring(10, data.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' Cache refreshed from the echo, with the same field positions as ManDownSettingsRead.
            m_ManDownSettings(0) = CInt(rcvDat.Substring(10, 1))
            m_ManDownSettings(1) = CInt(rcvDat.Substring(12, 1))
            m_ManDownSettings(2) = CInt("&H" & rcvDat.Substring(14, 2))
            m_ManDownSettings(3) = CInt("&H" & rcvDat.Substring(17, 2))
            m_ManDownSettings(4) = CInt("&H" & rcvDat.Substring(20, 2))
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function


#End Region

    ''' <summary>計測時間更新カレンダ(Read) AF No.108 2013.08.02</summary>
    '''<remarks>0000h～28D0h</remarks> 
    Public Overrides Function CalibrationIntervalRead() As Integer
        ' Reads a four-hex-digit value at indexes 10 to 13 unless the first character is ACK, in
        ' which case it stays 0.
        Try
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SC"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            If rcvDat.Substring(10, 1) <> Chr(6) Then
                ' Example: reply characters "016D" are parsed as &H016D, which is 365.
                m_CalibrationInterval.Read = CInt("&H" & rcvDat.Substring(10, 4))
            End If

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>計測時間更新カレンダ(Write) AF No.108 2013.08.02</summary>
    '''<remarks>計測時間更新カレンダ(Write)</remarks> 
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SC"
            Dim pin As String = "W"
            Dim dat As String = Hex(calibrationPeriod).PadLeft(4, "0")
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            m_CalibrationInterval.Read = CInt("&H" & rcvDat.Substring(10, 4))

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>計測時間経過でリマインダ</summary>
    '''<remarks>計測時間経過でリマインダ(Read) AF No.108 2013.08.02</remarks> 
    Public Overrides Function CalibrationReminderRead() As Integer
        ' Same ACK-guarded one-digit decimal read as AlarmPatternRead, using command code SD.
        Try
            m_CalibrationReminder.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SD"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            If rcvDat.Substring(10, 1) <> Chr(6) Then
                m_CalibrationReminder.Read = CInt(rcvDat.Substring(10, 1))
            End If

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>計測時間経過でリマインダ(Write) AF No.108 2013.08.02</summary>
    ''' <remarks>0(disable)/1(enable)</remarks>
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SD"
            Dim pin As String = "W"
            ' Sent as plain decimal text, so 0 or 1 becomes "0" or "1".
            Dim dat As String = CStr(isOn)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            m_CalibrationReminder.Read = CInt(rcvDat.Substring(10, 1))

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

#Region "計測日時経過でリマインダ"
    ''' <summary>計測時間更新カレンダの選択(Read) AF No.108 2013.08.02</summary>
    '''<remarks>0(Date)/1(OID)</remarks> 
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        ' Single decimal digit at index 10, skipped when it is ACK.
        Try
            m_CalibrationPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SM"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            If rcvDat.Substring(10, 1) <> Chr(6) Then
                ' Trim lets a space in the digit position become an empty string, which CInt
                ' rejects, so that case returns -9.
                m_CalibrationPeriodCheckMethod.Read = CInt(rcvDat.Substring(10, 1).Trim)
            End If

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>計測時間更新カレンダの選択(Write) AF No.108 2013.08.02</summary>
    '''<remarks>0(Date)/1(OID)</remarks> 
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SM"
            Dim pin As String = "W"
            Dim dat As String = CStr(checkMethod)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                ' Same retry rules as the other writes, written on single lines: MaxRetry+1 sends
                ' at most, then -5.
                If rt <> 0 Then Return rt
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
            Loop

            m_CalibrationPeriodCheckMethod.Read = CInt(rcvDat.Substring(10, 1).Trim)

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function
#End Region

    ''' <summary>
    ''' 警報上下限閾値確認全て(Read)：RS
    ''' </summary>
    ''' <returns>0:全て確認しない -1:全て確認する</returns>
    Public ReadOnly Property CalLimitChekALL() As Short
        Get
            Return m_CalLimitChekALL
        End Get
    End Property

    ''' <summary>
    ''' Decodes the first reply character as a signed flag. The property's documented values are 0
    ''' and -1.
    ''' </summary>
    Public Function CalLimitChekALLRead() As Integer
        Try
            m_CalLimitChekALL = 0 ' 0:全て確認しない -1:全て確認する
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SW"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            ' Chr(21) is the ASCII NAK control character. When it appears at index 10 the cache is
            ' set to -1; otherwise that character is converted as a decimal digit.
            If rcvDat.Substring(10, 1) <> Chr(21) Then
                m_CalLimitChekALL = CShort(rcvDat.Substring(10, 1))
            Else
                m_CalLimitChekALL = -1
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function CalLimitChekALLWrite(ByVal isOn As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "SW"
            Dim pin As String = "W"
            Dim dat As String = CStr(isOn)
            Dim rcvDat As String = ""

            Dim retry As Integer = 1
            Dim rt As Integer
            Do While True
                rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")
                If rt <> 0 Then
                    Return rt
                End If
                If dat = rcvDat.Substring(10, dat.Length) Then Exit Do
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry += 1
            Loop

            ' Converts through Integer to Short, so a non-digit echo throws and returns -9 instead
            ' of being stored.
            m_CalLimitChekALL = CShort(CInt(rcvDat.Substring(10, 1)))

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Four hex digits at indexes 10 to 13, skipped when the first is ACK, as in
    ''' CalibrationIntervalRead.
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer
        Try
            m_BumpInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim pout As String = "BK"
            Dim pin As String = "R"
            Dim dat As String = ""
            Dim rcvDat As String = ""

            Dim rt As Integer
            rt = MakeCmdStrAndSendCmdStr(pout, pin, dat, Chr(4), rcvDat, 10, "02")

            If rt <> 0 Then Return rt

            If rcvDat.Substring(10, 1) <> Chr(6) Then
                ' Example: reply "001E" gives 30. A reply shorter than 14 characters makes
                ' Substring throw, so the method returns -9 and Read stays 0.
                m_BumpInterval.Read = CInt("&H" & rcvDat.Substring(10, 4))
            End If

            Return 0 'rtNormalEnd

        Catch ex As Exception

            Return -9
        End Try
    End Function

End Class
