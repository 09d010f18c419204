' Reads and writes a set of device settings through one request/response exchange,
' MakeCmdStrAndSendCmdStr. Each method sets the timeout, builds a two-letter command code with
' type R, W or E and an optional payload, then parses the reply starting at character 10. Read
' methods first clear the cached Read value and then fill it from the reply. Write methods resend
' until the device echoes the payload, or until the retry limit gives -5; they then refresh the
' cached value from that echo. A nonzero send result is passed through unchanged, and caught
' exceptions become -9.
Imports System.Math
Partial Public Class CX2
    Inherits BaseDevice


#Region "Implements"
    Public Overrides Function ManufactureNumberRead() As Int32
        Try
            ' Clearing Read first means an early return, a failed exchange or an exception leaves
            ' the stored value as Nothing, not a value from an earlier call; the other read
            ' methods follow the same order.
            Me.m_ManufactureNumber.Read = Nothing
            ' The timeout is assigned from the shared settings before each exchange; every method
            ' here uses TimeOutA.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "HN"
            Dim cmdType As String = "R"  'command
            Dim sendData As String = ""   'sendingData
            Dim recvData As String = ""  'recieveData
            Dim result As Int32

            ' Every method in this file passes the same fixed arguments, ChrW(4), 10 and "02";
            ' only the command code, type and payload change. A nonzero result goes back to the
            ' caller unchanged, so callers see the send routine's own codes alongside -5 and -9
            ' from this file.
            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' The payload starts at character 10 of the reply, and the manufacture number is the
            ' 12 characters from there. A reply shorter than 22 characters makes Substring throw,
            ' which the Catch turns into -9.
            Me.m_ManufactureNumber.Read = recvData.Substring(10, 12)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "HN"
            Dim cmdType As String = "W"  'command
            ' PadRight fills with spaces to 12 but does not shorten: "ABC" becomes "ABC" plus nine
            ' spaces, while a 14-character value stays 14 characters and is compared at that
            ' length below.
            Dim sendData As String = sno.PadRight(12)   'sendingData
            Dim recvData As String = ""   'recieveData
            Dim result As Int32

            Dim retryCount As Int32 = 1
            ' In this write-verify loop the device must echo the written payload at offset 10.
            ' With MaxRetry = 2 the command is sent with retryCount 1, 2 and 3; a third mismatch
            ' finds 3 > 2 and returns -5, so at most MaxRetry + 1 sends occur. Each write method
            ' below that verifies an echo uses this same loop.
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                ' The comparison covers only sendData.Length characters of the reply, so trailing
                ' reply content beyond the payload does not affect the match.
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            ' On success the cached Read value is refreshed from the echo, so it holds what the
            ' device reported rather than only what was sent.
            Me.m_ManufactureNumber.Read = recvData.Substring(10, 12)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function SerialNumberRead() As Integer
        Try
            Me.m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "IN"
            Dim cmdType As String = "R"
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result
            ' An all-blank serial field is stored as twelve dashes, which keeps the stored value
            ' the same 12-character width as a real serial number.
            If recvData.Substring(10, 12).Trim = "" Then
                Me.m_SerialNumber.Read = "------------"
            Else
                Me.m_SerialNumber.Read = recvData.Substring(10, 12)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "IN"
            Dim cmdType As String = "W"
            ' The serial number uses the same 12-character space padding and echo check as the
            ' manufacture number.
            Dim sendData As String = sno.PadRight(12)
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            m_SerialNumber.Read = recvData.Substring(10, 12)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "ColdType"
    Public ReadOnly Property ColdType() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_ColdType
        End Get
    End Property
    Public Function ColdTypeRead() As Integer
        Try

            Me.m_ColdType.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmdCode As String = "UV"
            Dim cmdType As String = "R"  'command
            Dim sendData As String = ""   'sendingData
            Dim recvData As String = ""  'recieveData
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' The "&H" prefix makes CInt parse the two characters at offset 10 as hexadecimal:
            ' "0A" becomes 10. Characters that are not hex make CInt throw, and the method returns
            ' -9.
            Me.m_ColdType.Read = CInt("&H" & recvData.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function ColdTypeWrite(ByVal isOn As Int32) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "UV"
            Dim cmdType As String = "W"  'command
            ' The value is sent as "0" followed by its decimal digits, so 1 becomes "01". Only 0
            ' to 9 give the two-character field that is read back; 12 would send "012" and be
            ' compared at three characters.
            Dim sendData As String = "0" & isOn  'sendingData
            Dim recvData As String = ""  'recieveData
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            ' After a verified write the cached value is parsed from the echo the same way as in
            ' ColdTypeRead.
            Me.m_ColdType.Read = CInt("&H" & recvData.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "THC-0319 AlarmType"
    Public Overrides Function OxyAlarmTypeRead() As Int32
        Try

            Me.m_OxyAlarmType.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AP"
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' This field is parsed as decimal, unlike the hexadecimal fields: "10" becomes 10 here
            ' but would be 16 under the "&H" parse used by ColdTypeRead.
            Me.m_OxyAlarmType.Read = CInt(recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' This method has no Try block, unlike the others, so an exception from the exchange or from
    ''' Substring on a short reply reaches the caller instead of becoming -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        Dim cmdCode As String = "AP"
        Dim cmdType As String = "W"  'write
        Dim sendData As String = "0" & OxyAlarmType
        Dim recvData As String = ""
        Dim result As Int32

        Dim retryCount As Int32 = 1
        While True
            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result
            If sendData = recvData.Substring(10, sendData.Length) Then Exit While
            If retryCount > g_Setting.MaxRetry Then Return -5
            retryCount += 1
        End While

        ' The echoed value is parsed as decimal, matching OxyAlarmTypeRead.
        m_OxyAlarmType.Read = CInt(recvData.Substring(10, 2))
        Return 0
    End Function

#End Region

#Region "AlarmPattern"
    Public Overrides Function AlarmPatternRead() As Int32
        Try
            Me.m_AlarmPattern.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AT"
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' Decimal parse, as for the alarm type; a reply such as "0A" would make CInt throw and
            ' return -9.
            Me.m_AlarmPattern.Read = CInt(recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Int32) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AT"
            Dim cmdType As String = "W"  'write
            ' Same "0"-prefixed decimal encoding as the other switch writes: 1 becomes "01".
            Dim sendData As String = "0" & isOn
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            m_AlarmPattern.Read = CInt(recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "AlarmPattern-2nd"
    Public ReadOnly Property AlarmPattern2nd() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AlarmPattern2
        End Get
    End Property
    Public Function AlarmPattern2ndRead() As Integer
        Try
            Me.m_AlarmPattern2.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AU"
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result
            ' The second pattern is parsed as decimal like the first, while the vibration field
            ' below uses hex.
            Me.m_AlarmPattern2.Read = CInt(recvData.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function AlarmPattern2ndWrite(ByVal isOn As Int32) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AU"
            Dim cmdType As String = "W"  'write
            ' Uses the same encoding and verify loop as AlarmPatternWrite, but under command code
            ' AU.
            Dim sendData As String = "0" & isOn
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            m_AlarmPattern2.Read = CInt(recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Vibration"
    Public ReadOnly Property Vibration() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_Vibration
        End Get
    End Property
    Public Function VibrationRead() As Integer
        Try
            Me.m_Vibration.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AV"
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result
            ' Hexadecimal parse, so "0A" reads as 10 here, whereas the decimal-parsed pattern
            ' fields would reject it.
            Me.m_Vibration.Read = CInt("&H" & recvData.Substring(10, 2))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function VibrationWrite(ByVal isOn As Int32) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AV"
            Dim cmdType As String = "W"  'write
            Dim sendData As String = "0" & isOn
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            ' The echo is parsed back with the same hex rule as VibrationRead.
            m_Vibration.Read = CInt("&H" & recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

#Region "LCDBacklightTime"

    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            Me.m_LCDBacklightTime.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "XT"
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32
            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' The backlight time comes back as two hex digits, for example "1E" for 30.
            Me.m_LCDBacklightTime.Read = CInt("&H" & recvData.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "XT"
            Dim cmdType As String = "W"
            ' The time is sent as uppercase hex padded to two digits: 30 becomes "1E" and 5
            ' becomes "05". Values from 0 to 255 fit the two-digit field that is parsed back
            ' below.
            Dim sendData As String = Hex(time).PadLeft(2, "0"c)
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            ' The field is trimmed before the hex parse; an echoed "1E" gives 30 again.
            Me.m_LCDBacklightTime.Read = CInt("&H" & recvData.Substring(10, 2).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "PasswordOnOff"
    Public Overrides Function PasswordOnOffRead() As Int32
        Try
            Me.m_PasswordOnOff.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AL"  'command
            Dim cmdType As String = "R"  'read
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' CInt accepts the lowercase "&h" prefix the same as "&H", so this is also a
            ' hexadecimal parse.
            Me.m_PasswordOnOff.Read = CInt("&h" & recvData.Substring(10, 2))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function PasswordOnOffWrite(ByVal OnOff As Int32) As Int32
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "AL"  'command
            Dim cmdType As String = "W"  'write
            ' The on/off flag uses the "0"-prefixed decimal form, so 0 and 1 are sent as "00" and
            ' "01".
            Dim sendData As String = "0" & OnOff
            Dim recvData As String = ""
            Dim result As Int32

            Dim retryCount As Int32 = 1
            While True
                result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
                If result <> 0 Then Return result
                If sendData = recvData.Substring(10, sendData.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            End While

            Me.m_PasswordOnOff.Read = CInt("&h" & recvData.Substring(10, 2))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "PowerOff"
    Public Overrides Function PowerOffWrite() As Int32
        Try
            ' The flag is reset before sending, so it can end True only when this exchange returns
            ' an acknowledgement.
            Me.m_PowerOff.Write = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "RO"
            Dim cmdType As String = "W"  'write
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' ChrW(6) is the ASCII ACK control character. Any other first payload character sets
            ' the flag False while the method still returns 0, so callers must check
            ' m_PowerOff.Write to learn whether the device accepted the command.
            If recvData.Substring(10, 1) = ChrW(6) Then Me.m_PowerOff.Write = True Else Me.m_PowerOff.Write = False
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "DeviceConnectionConfirm"
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "RC"
            Dim cmdType As String = "R"  'read
            ' The argument is padded with spaces to six characters: "AB" becomes "AB" plus four
            ' spaces. Longer input is sent unchanged.
            Dim sendData As String = dat.PadRight(6, " "c)
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            ' The reply content is not examined; success depends only on the send routine's
            ' result.
            If result <> 0 Then Return result

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "EEPROM"
    Public Overrides Function EEPROMWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "DW"
            Dim cmdType As String = "W"  'write
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            ' The return value is the send result alone, with no check for an ACK byte in the
            ' reply.
            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "DataLog Clear Execute"
    Public Overrides Function DataLogClearExec() As Integer
        Try
            ' Complete starts False and becomes True only on ACK, so a failure or a non-ACK reply
            ' leaves it False; a non-ACK reply still returns 0.
            Me.m_DataLogClear.Complete = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmdCode As String = "XC"
            ' "E" is the only command type in this file besides R and W.
            Dim cmdType As String = "E"  'execute
            Dim sendData As String = ""
            Dim recvData As String = ""
            Dim result As Int32

            result = MakeCmdStrAndSendCmdStr(cmdCode, cmdType, sendData, ChrW(4), recvData, 10, "02")
            If result <> 0 Then Return result

            ' As with PowerOffWrite, only the first payload character at offset 10 is checked
            ' against ACK.
            If recvData.Substring(10, 1) = ChrW(6) Then Me.m_DataLogClear.Complete = True
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Flash Memory"
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        Dim result As Integer
        Return result
    End Function

#End Region

End Class
