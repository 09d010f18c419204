' Reads and writes single configuration values on an EAGLE2 sensor through
' MakeCmdStrAndSendCmdStr. Each call sends a two-letter command with "R" or "W", an argument and
' EOT. The helper's return code is checked first, then the reply left in Dat is parsed from offset
' 10. Most writes loop until the characters echoed at offset 10 equal the sent argument, and stop
' with -5 once the attempt count passes g_Setting.MaxRetry. Every method sets m_CommTimeOut to
' g_Setting.TimeOutA before the exchange and stores the device-reported value in the matching
' m_….Read field. Results are 0 on success, the helper's nonzero code, -5 when retries run out, or
' -9 when an exception is caught.
Imports System.IO.Ports
Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

#Region " Write a CMD (User) "

    'Turn Visible LED On/Off
    'isOn = 1 (on) or 0  (off)
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        ' The try block turns any parse or Substring failure on a short or malformed reply into
        ' the -9 result.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "XI"
            ' The implicit Integer-to-String conversion means 1 is sent as "1", so arg.Length is 1
            ' and the echo check below compares one reply character.
            Dim arg As String = isOn
            Dim Dat As String = ""
            Dim iRet As Integer
            ' The counter starts at 1 and is tested only after a mismatch, so MaxRetry + 1 sends
            ' are made at most; with MaxRetry = 3, attempts 1 to 3 retry and the fourth mismatch
            ' returns -5.
            Dim WriteAttempt As Integer = 1
            Do
                ' Dat is read right after this call, so the helper is relied on to fill it with
                ' the device reply. A nonzero result stops the method at once, with no retry.
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                ' The write counts as accepted only when the device echoes the argument at offset
                ' 10. A reply too short for that range makes Substring throw, which ends in the
                ' Catch with -9.
                If arg = Dat.Substring(10, arg.Length) Then
                    Exit Do
                End If
                If WriteAttempt > g_Setting.MaxRetry Then
                    Return -5
                End If
                WriteAttempt += 1
            Loop
            ' The cache takes the echoed character, not the isOn parameter, so Read holds what the
            ' device confirmed.
            m_IDVisibleOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            Return 0
        Catch ex As System.Exception
            ' This handler returns -9 without writing the exception to g_AppLog.
            Return -9
        End Try
    End Function

    'Read the calibration period check method of the sensor
    'Read value = 1 (Use Last Calibration Date) 
    '           = 0 (User Defined Number of days)
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Try
            ' Read is cleared before the exchange, so a failed send or an ACK-only reply leaves 0
            ' rather than a stale value.
            m_CalibrationPeriodCheckMethod.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "SM"
            Dim arg As String = ""
            Dim Dat As String = ""
            Dim iRet As Integer = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            ' An ACK at offset 10 means the reply carries no value, and Read keeps the 0 set
            ' above. Otherwise the single digit there is parsed; a "1" gives Read = 1.
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_CalibrationPeriodCheckMethod.Read = CType(Dat.Substring(10, 1).Trim(), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the calibration period check method to a sensor
    'Input checkMethod = 1 (Use Last Calibration Date) 
    '                or 0 (User Defined Number of Days)
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "SM"
            ' CStr gives the same text as the implicit conversion used by the other writes; 0
            ' becomes "0".
            arg = CStr(checkMethod)
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                ' This is the same echo-and-retry rule as the visible LED write: MaxRetry + 1
                ' sends at most, then -5.
                If arg = Dat.Substring(10, arg.Length) Then
                    Exit Do
                End If
                If Att > g_Setting.MaxRetry Then
                    Return -5
                End If
                Att = Att + 1
            Loop
            ' After a match, offset 10 holds the echoed argument, so Read becomes the first digit
            ' of what was sent.
            m_CalibrationPeriodCheckMethod.Read = CType(Dat.Substring(10, 1).Trim(), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the calibration reminder of the sensor
    'Read value = 1 (On), 0 (Off)
    Public Overrides Function CalibrationReminderRead() As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim iRet As Integer

        Try
            ' As in the other reads, Read is zeroed first so that early returns leave a defined 0.
            m_CalibrationReminder.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "SD"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            ' The ACK test looks at one character. A value reply must have its digit there, or
            ' CType throws and -9 is returned.
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_CalibrationReminder.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            Return -9
        End Try
    End Function

    'Write the calibration reminder to a sensor
    'Input isOn = 1 (On), 0 (Off)
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "SD"
            ' isOn goes to text implicitly. Only the first reply character is stored, but the echo
            ' check compares the full argument text.
            arg = isOn
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then
                    Return iRet
                End If
                If arg = Dat.Substring(10, arg.Length) Then
                    Exit Do
                End If
                If Att > g_Setting.MaxRetry Then
                    Return -5
                End If
                Att = Att + 1
            Loop
            ' CInt and CType(…, Integer) parse the echoed digit the same way here.
            m_CalibrationReminder.Read = CInt(Dat.Substring(10, 1))
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the launch break mode of the sensor
    'Read value 1 for LaunchBreak ON,  0 for LaunchBreak OFF
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            ' The launch break cache is reset before reading, following the same pattern as the
            ' reminder read.
            m_LaunchBreakOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XL"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_LaunchBreakOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            Return -9
        End Try
    End Function

    'Write the launch break mode to a sensor
    'Input Integer 1 for LaunchBreak ON,  0 for LaunchBreak OFF
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XL"
            arg = isOn
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then Return iRet
                ' Each mismatch falls through to the retry-limit test. A matching echo leaves the
                ' loop with Dat holding the accepted reply.
                If arg = Dat.Substring(10, arg.Length) Then Exit Do
                If Att > g_Setting.MaxRetry Then Return -5
                Att = Att + 1
            Loop
            m_LaunchBreakOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the alarm silence status of the sensor
    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            ' The alarm silence cache is reset, then filled from offset 10 unless the reply is
            ' only an ACK.
            m_AlarmSilenceOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XA"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_AlarmSilenceOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the alarm silence status to a sensor
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer
        Try
            ' Unlike most writes, this one clears Read before sending. Any early return, whether a
            ' helper error or -5, leaves the cached alarm silence value at 0 rather than its
            ' previous value.
            m_AlarmSilenceOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XA"
            arg = isOn
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then Return iRet
                If arg = Dat.Substring(10, arg.Length) Then Exit Do
                If Att > g_Setting.MaxRetry Then Return -5
                Att = Att + 1
            Loop
            m_AlarmSilenceOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the confirmation beep status of the sensor
    'Read values: 0 - off
    '             1 - on for pass/fail tests
    '             2 - always on

    Public Overrides Function ConfirmationBeepRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            ' A read of 0, 1 or 2 is stored as given; the parse itself does not check that range.
            m_ConfirmationBeep.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XB"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_ConfirmationBeep.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            Return -9
        End Try
    End Function

    'Sets the confirmation beep to on/off for pass/fail tests
    'Inputs: typ can be 0 - off
    '                   1 - on for pass/fail tests
    '                   2 - always on

    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XB"
            ' typ is sent as its decimal text, so 2 is sent as "2" and the device must echo "2" at
            ' offset 10 for the loop to end.
            arg = typ
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then Return iRet
                If arg = Dat.Substring(10, arg.Length) Then Exit Do
                If Att > g_Setting.MaxRetry Then Return -5
                Att = Att + 1
            Loop
            m_ConfirmationBeep.Read = CType(Dat.Substring(10, 1), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the Data log overwrite mode of the sensor
    'Read value 1 for Data log overwrite ON,  0 for Data log overwrite OFF
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            ' The overwrite mode cache is reset first; a failed exchange returns the helper code
            ' with Read left at 0.
            m_DataLogOverwriteOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XW"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_DataLogOverwriteOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the Data log overwrite mode to a sensor
    'Input Integer 1 for Data log overwrite ON,  0 for Data log overwrite OFF
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XW"
            ' The value is converted to text and retried as in the other on/off writes.
            arg = isOn
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then Return iRet
                If arg = Dat.Substring(10, arg.Length) Then Exit Do
                If Att > g_Setting.MaxRetry Then Return -5
                Att = Att + 1
            Loop
            m_DataLogOverwriteOnOff.Read = CType(Dat.Substring(10, 1), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the LCD backlight time of the sensor
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            m_LCDBacklightTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XT"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                ' The backlight time comes as two hex characters, and the "&H" prefix makes CType
                ' parse them as hex; "1E" gives 30. Only the first character is tested against
                ' ACK.
                m_LCDBacklightTime.Read = CType("&H" & Dat.Substring(10, 2), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the LCD backlight time to a sensor
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "XT"
            ' Hex is padded to two digits to match the two-character reply field: 5 becomes "05"
            ' and 30 becomes "1E". A value above 255 gives three or more digits, and the echo
            ' check then compares that many characters.
            arg = Hex(time).PadLeft(2, "0"c)
            Dat = ""
            Att = 1
            Do
                iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
                If iRet <> 0 Then Return iRet
                ' The echo must match the padded hex text exactly before Read is updated from the
                ' same two characters.
                If arg = Dat.Substring(10, arg.Length) Then Exit Do
                If Att > g_Setting.MaxRetry Then Return -5
                Att = Att + 1
            Loop
            ' The two echoed hex digits are parsed back, so Read matches the value the device
            ' accepted.
            m_LCDBacklightTime.Read = CType("&H" & Dat.Substring(10, 2).Trim(), Integer)
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    'Read the LCD contrast of the sensor
    Public Overrides Function LCDContrastRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Try
            m_LCDContrast.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "UL"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then Return iRet
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                ' Contrast is one hex digit, so the reply "A" gives 10 and the readable range is 0
                ' to 15.
                m_LCDContrast.Read = CType("&H" & Dat.Substring(10, 1), Integer)

            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the LCD contrast to a sensor
    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim Cmd As String = "UL"
            ' Hex is not padded here, and the reply is used once, with no echo comparison or
            ' retry. Whatever single hex digit the device returns becomes Read.
            Dim arg As String = Hex(contrast)
            Dim Dat As String = ""
            Dim iRet As Integer = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            ' Only one reply character is parsed. If contrast is 16, "10" is sent, and Read
            ' reflects only the first character of the reply.
            m_LCDContrast.Read = CInt("&H" & Dat.Substring(10, 1))
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the Zero Follower mode of each sensor
    'Read values 1 (on), 0 (off) 
    Public Overrides Function ZeroFollowerRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim i As Integer
        Dim j As Integer
        Dim By07 As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "UZ"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                ' Two hex characters are turned into a number, then into the string
                ' g_ClsOther.Dec2Bin returns, left-padded to seven characters. The entries in
                ' m_ZeroFollower.Read.Sensor are not cleared first, so an ACK-only reply leaves
                ' their earlier values in place.
                By07 = g_ClsOther.Dec2Bin(CInt("&H" & Dat.Substring(10, 2))).PadLeft(7, "0"c)
                i = 0
                ' The loop walks the padded string from its last character to its first, so
                ' Sensor(0) takes the rightmost digit. If Dec2Bin turns "05" into "101", the
                ' padded "0000101" gives Sensor(0)=1, Sensor(1)=0 and Sensor(2)=1, with the rest
                ' 0.
                For j = By07.Length To 1 Step -1
                    m_ZeroFollower.Read.Sensor(i) = CInt(By07.Substring(j - 1, 1))
                    i = i + 1
                Next
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the Zero Follower mode of each sensor
    'Input values 1 (on), 0 (off) 
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim i As Integer
        Dim j As Integer
        Dim By07 As String
        Dim tmp As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "UZ"
            tmp = ""
            arg = ""
            Dat = ""
            ' The loop concatenates from index SensorCmdCount-1 down to 0, so sensor 0 becomes the
            ' rightmost digit, matching the order the read side decodes. With SensorCmdCount 3 and
            ' values {1,1,0}, tmp is "011". sensorValue needs at least SensorCmdCount entries, or
            ' indexing throws and -9 is returned.
            For j = SensorCmdCount - 1 To 0 Step -1
                tmp = tmp & sensorValue(j)
            Next
            ' The digit string is converted by g_ClsOther.Bin2Dec and sent as two zero-padded hex
            ' characters; "011" is expected to become "03".
            arg = Hex(g_ClsOther.Bin2Dec(tmp)).PadLeft(2, "0"c)
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If

            ' There is no echo comparison or retry; the per-sensor cache is rebuilt from the reply
            ' exactly as ZeroFollowerRead decodes it.
            By07 = g_ClsOther.Dec2Bin(CInt("&H" & Dat.Substring(10, 2))).PadLeft(7, "0"c)
            i = 0
            For j = By07.Length To 1 Step -1
                m_ZeroFollower.Read.Sensor(i) = CInt(By07.Substring(j - 1, 1))
                i = i + 1
            Next
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Read the Oxygen alarm type of the sensor
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String

        Try
            ' The alarm type cache is cleared first, and a single digit at offset 10 becomes the
            ' stored type unless the reply is only an ACK.
            m_OxyAlarmType.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Cmd = "AT"
            arg = ""
            Dat = ""
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "R", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            If Dat.Substring(10, 1) <> g_ASCII.ACK Then
                m_OxyAlarmType.Read = CType(Dat.Substring(10, 1), Integer)
            End If
            Return 0
        Catch ex As System.Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    'Write the Oxygen alarm type to a sensor
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        Dim iRet As Integer
        Dim Cmd As String
        Dim arg As String
        Dim Dat As String
        Dim Att As Integer

        ' This method has no Try block, so a Substring or conversion failure on a bad reply
        ' reaches the caller as an exception instead of -9.
        m_CommTimeOut = g_Setting.TimeOutA
        Cmd = "AT"
        arg = OxyAlarmType
        Dat = ""
        Att = 1
        Do
            iRet = MakeCmdStrAndSendCmdStr(Cmd, "W", arg, g_ASCII.EOT, Dat, 10)
            If iRet <> 0 Then
                Return iRet
            End If
            ' The method uses the same echo check and MaxRetry limit as the other looping writes;
            ' a mismatch past the limit returns -5.
            If arg = Dat.Substring(10, arg.Length) Then
                Exit Do
            End If
            If Att > g_Setting.MaxRetry Then
                Return -5
            End If
            Att = Att + 1
        Loop
        ' Read takes the first echoed digit once the device has confirmed the alarm type.
        m_OxyAlarmType.Read = CInt(Dat.Substring(10, 1))
        Return 0
    End Function


#End Region

End Class
