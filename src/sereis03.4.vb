' Implements the read and write commands that a docking station exchanges with an attached gas
' detector. Each method sets the communication timeout, sends a two-letter command with an "R" or
' "W" operation and a payload through MakeCmdStrAndSendCmdStr, then reads fixed character offsets
' of the reply into the matching m_ member's Read state. The return codes are shared: 0 means
' success, a nonzero result from the send is passed straight back, -5 means the echo retries ran
' out, and -9 means an exception was caught. AllGasDataRead and AllGasDataWrite fill the
' per-sensor decimal point positions that LastCalibrationRead uses to scale its values, so gas
' data must be loaded before calibration data is read. Because Option Strict is Off, Integer
' arguments are converted implicitly where they are assigned to String payloads.
Option Strict Off
Option Explicit On

Imports DockingE2.General

Partial Public Class sereis03
    Inherits BaseDevice

    '--------------------------------------------------------------------------------
    '   VARIABELS
    '* R&D 2006,05.23

    '--- SET --------------------------------------------------------------------------
    Public Overrides Function DefaultSetWrite() As Integer
        ' between docking and device, communication operation returns code

        Try
            ' The flag is cleared first, so any failed send or exception leaves it False.
            m_DefaultSet.Write = False

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "UX"
            Dim oper As String = "W"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim iRet As Integer

            ' The reply is left in rec, and its first 10 characters come before the payload.
            iRet = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If iRet <> 0 Then
                Return iRet
            End If

            ' The write counts as accepted only when the first payload character is Chr(6); any
            ' other character leaves the flag False.
            If rec.Substring(10, 1) = Chr(6) Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Each sensor block in the reply is 23 characters: a 12-character timestamp, a 5-character
    ''' "before" value, a 5-character "after" value, and one more character that is never read. The
    ''' values are scaled with m_Point.Read.Point, which only the gas data methods fill, so
    ''' AllGasDataRead must run first.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "SO"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer
            Dim nTmp As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            Dim Count As Integer = 1
            Dim Tmp As String
            For Count = 1 To SensorCmdCount
                ' Example: sensor 2 starts at 10 + 1 * 23 = 33, so its timestamp is 33–44, its
                ' "before" value is 45–49 and its "after" value is 50–54.
                nTmp = 10 + (Count - 1) * 23
                Tmp = rec.Substring(nTmp, 12)
                '* R&D 2006.05.23
                m_LastCalibration.Read.CalDate(Count - 1) = yyMMddHHmmss2DateTime(Tmp)

                nTmp = 10 + (Count - 1) * 23 + 12
                Tmp = rec.Substring(nTmp, 5)
                ' The raw 5-character field is converted using the same sensor's decimal point
                ' position.
                m_LastCalibration.Read.Before(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Tmp, m_Point.Read.Point(Count - 1))

                nTmp = 10 + (Count - 1) * 23 + 12 + 5
                Tmp = rec.Substring(nTmp, 5)
                m_LastCalibration.Read.After(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Tmp, m_Point.Read.Point(Count - 1))
            Next Count

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Parses one 19-character slot per sensor, which is an 18-character record plus a separator.
    ''' In each record, characters 1–4 are the gas name, 5–9 the full scale, 10–14 the digit field
    ''' and 15–18 the unit. A reply shorter than SensorCmdCount slots makes Substring throw, which
    ''' is logged and returned as -9.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "GJ"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            Dim Count As Integer
            Dim sTmp As String
            '* 2006.07.03 OX-03 Sensor type addition
            For Count = 1 To SensorCmdCount
                ' Example: sensor 3 starts at 10 + 2 * 19 = 48 and spans 18 characters.
                sTmp = rec.Substring(10 + ((Count - 1) * 19), 18)

                ' A record of 18 asterisks, or a name beginning with "----", marks an empty slot.
                ' Such a slot gets sentinel values: "---" for the name, -101 for the numbers, and
                ' 0 for the point, combination and unit code.
                If sTmp = "".PadRight(18, "*"c) Or Mid(sTmp, 1, 4) = "----" Then
                    m_Point.Read.Point(Count - 1) = 0
                    '* R&D 2006.05.13
                    m_AllGasData.Read.GasName(Count - 1) = "---"
                    m_AllGasData.Read.Unit(Count - 1) = ""
                    m_AllGasData.Read.FullScale(Count - 1) = -101
                    m_AllGasData.Read.Digit(Count - 1) = -101
                    m_GasCombination.Read.Sensor(Count - 1) = 0
                    '
                    m_name.Read.Data(Count - 1) = "---"
                    m_FullScale.Read.Data(Count - 1) = -101
                    m_digit.Read.Data(Count - 1) = -101
                    m_unit.Read.Data(Count - 1) = CStr(0) 'NONE -> 0
                    m_SensorType.Read.Type(Count - 1) = 0
                Else
                    ' The decimal point position is taken from the digit field, and this position
                    ' is then used to scale both the full scale and the digit values.
                    m_Point.Read.Point(Count - 1) = g_ClsOther.CheckPointPos(Mid(sTmp, 10, 5))
                    m_AllGasData.Read.GasName(Count - 1) = Mid(sTmp, 1, 4).Trim
                    m_AllGasData.Read.FullScale(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 5, 5), m_Point.Read.Point(Count - 1))
                    m_AllGasData.Read.Digit(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 10, 5), m_Point.Read.Point(Count - 1))
                    m_AllGasData.Read.Unit(Count - 1) = Mid(sTmp, 15, 4).Trim
                    '
                    m_GasCombination.Read.Sensor(Count - 1) = Count
                    '
                    m_name.Read.Data(Count - 1) = Mid(sTmp, 1, 4).Trim
                    m_FullScale.Read.Data(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 5, 5), m_Point.Read.Point(Count - 1))
                    m_digit.Read.Data(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 10, 5), m_Point.Read.Point(Count - 1))
                    ' The unit is stored as a numeric code held in a string, and an empty slot
                    ' stores "0" in the same field.
                    m_unit.Read.Data(Count - 1) = CStr(g_ClsOther.StrUnitCode(Mid(sTmp, 15, 4).Trim))
                    '* R&D 2006.07.03
                    m_Model = Cradle.Model

                    ' Model is compared here, just after m_Model was reloaded from Cradle.Model.
                    ' For any model other than the two listed, each non-empty sensor rewrites
                    ' m_Model, so the last non-empty sensor decides the final value.
                    If Model = "GP-03" Then
                        m_SensorType.Read.Type(Count - 1) = 0           ' I.S
                    ElseIf Model = "OX-03" Then
                        m_SensorType.Read.Type(Count - 1) = 1           ' No I.S
                    Else
                        m_SensorType.Read.Type(Count - 1) = 2           ' TOX
                        If m_AllGasData.Read.GasName(Count - 1) = "H2S" Then
                            m_Model = "HS-03"
                        Else
                            ' Example: a gas name of "CO" gives "CO-03", while "H2S" is handled
                            ' separately as "HS-03".
                            m_Model = Left(m_AllGasData.Read.GasName(Count - 1), 2) + "-03"
                        End If
                    End If
                End If


            Next Count

            'success
            Return 0

        Catch ex As Exception
            ' The exception is logged before the -9 return, which the shorter methods in this
            ' class do not do.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message() & vbCrLf & ex.StackTrace)
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends one 18-character record per array element, with records joined by commas. The four
    ''' arrays must be the same length, and gas sets that length. The cached state is then rebuilt
    ''' from the payload that was sent, not from the device reply.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        'between docking and device, communication operation returns code
        Try
            ' The Read arrays are resized to SensorCmdCount entries before parsing, which also
            ' clears their earlier contents.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "GJ"
            Dim oper As String = "W"
            Dim dat As String = ""
            Dim seperator As String = ""
            Dim rec As String
            Dim com As String = Chr(4)
            Dim ret As Integer
            Dim Count As Integer
            Dim sTmp As String

            For Count = 0 To gas.GetUpperBound(0)
                ' Names and units are padded on the right to 4 characters, and numbers on the left
                ' to 5. Values that are already longer are not cut, which would shift every later
                ' slot.
                dat = dat & seperator & gas(Count).PadRight(4)
                dat = dat & fullscale(Count).PadLeft(5)
                dat = dat & digit(Count).PadLeft(5)
                dat = dat & unit(Count).PadRight(4)
                ' The first record has no leading comma, so every record starts on a 19-character
                ' stride, just as in AllGasDataRead's reply.
                seperator = ","
            Next Count

            rec = ""
            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Only the 10-character header of the reply is kept, and the sent payload is added
            ' after it so that the same slot parser can be reused. If fewer than SensorCmdCount
            ' records were sent, Substring throws and -9 is returned.
            rec = rec.Substring(0, 10) & dat

            '5월 26일 수정
            For Count = 1 To SensorCmdCount
                sTmp = rec.Substring(10 + ((Count - 1) * 19), 18)
                If sTmp = "".PadRight(18, "*"c) Or Mid(sTmp, 1, 4) = "----" Then
                    m_Point.Read.Point(Count - 1) = 0
                    m_AllGasData.Read.GasName(Count - 1) = "---"
                    m_AllGasData.Read.Unit(Count - 1) = ""
                    m_AllGasData.Read.FullScale(Count - 1) = -101
                    m_AllGasData.Read.Digit(Count - 1) = -101
                    m_GasCombination.Read.Sensor(Count - 1) = 0

                    m_name.Read.Data(Count - 1) = "---"
                    m_FullScale.Read.Data(Count - 1) = -101
                    m_digit.Read.Data(Count - 1) = -101
                    m_unit.Read.Data(Count - 1) = CStr(0)
                    m_SensorType.Read.Type(Count - 1) = 0
                Else
                    m_Point.Read.Point(Count - 1) = g_ClsOther.CheckPointPos(Mid(sTmp, 10, 5))
                    m_AllGasData.Read.GasName(Count - 1) = Mid(sTmp, 1, 4).Trim
                    m_AllGasData.Read.FullScale(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 5, 5), m_Point.Read.Point(Count - 1))
                    m_AllGasData.Read.Digit(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 10, 5), m_Point.Read.Point(Count - 1))
                    m_AllGasData.Read.Unit(Count - 1) = Mid(sTmp, 15, 4).Trim
                    '
                    m_GasCombination.Read.Sensor(Count - 1) = Count
                    '
                    m_name.Read.Data(Count - 1) = Mid(sTmp, 1, 4).Trim
                    m_FullScale.Read.Data(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 5, 5), m_Point.Read.Point(Count - 1))
                    m_digit.Read.Data(Count - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(sTmp, 10, 5), m_Point.Read.Point(Count - 1))
                    m_unit.Read.Data(Count - 1) = CStr(g_ClsOther.StrUnitCode(Mid(sTmp, 15, 4).Trim))

                    ' Unlike AllGasDataRead, m_Model is not first reloaded from Cradle.Model here,
                    ' so Model keeps whatever value it already had.
                    If Model = "GP-03" Then
                        m_SensorType.Read.Type(Count - 1) = 0           ' I.S
                    ElseIf Model = "OX-03" Then
                        m_SensorType.Read.Type(Count - 1) = 1           ' No I.S
                    Else
                        m_SensorType.Read.Type(Count - 1) = 2           ' TOX
                        If m_AllGasData.Read.GasName(Count - 1) = "H2S" Then
                            m_Model = "HS-03"
                        Else
                            m_Model = Left(m_AllGasData.Read.GasName(Count - 1), 2) + "-03"
                        End If
                    End If
                End If

            Next Count

            'success
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message() & vbCrLf & ex.StackTrace)
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The reply is not examined here, so 0 is returned whenever the send itself returns 0.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer
        'between docking and device, communication operation returns code
        Try
            Dim gaugeid As String
            Dim oper As String
            Dim dat As String
            Dim rec As String
            Dim com As String
            Dim retval As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            'EEPROM write
            gaugeid = "DW"
            oper = "W"
            dat = ""
            rec = ""
            com = Chr(4)
            retval = MakeCmdStrAndSendCmdStr(gaugeid, oper, dat, com, rec, 10, "02")
            If retval <> 0 Then
                Return retval
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function

    Public Overrides Function OxyAlarmTypeRead() As Integer
        'between docking and device, communcation operation returns code
        Try
            ' The value is reset so that a failed read leaves 0 rather than an old value.
            m_OxyAlarmType.Read = 0                  'nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "AT"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' A Chr(6) reply leaves the value at 0. Any other character goes through CInt, and a
            ' non-digit there throws, which returns -9.
            If rec.Substring(10, 1) <> Chr(6) Then
                m_OxyAlarmType.Read = CInt(rec.Substring(10, 1))
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other writes, this method has no Try block, so a reply that is too short makes
    ''' Substring throw to the caller instead of returning -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        'between docking and device, communication operation returns code

        'timeout
        m_CommTimeOut = g_Setting.TimeOutA

        Dim gaugeid As String = "AT"
        Dim oper As String = "W"
        Dim dat As String = CStr(OxyAlarmType)
        Dim rec As String = ""
        Dim com As String = Chr(4)
        ' Count is the number of the current attempt, starting at 1.
        Dim Count As Integer = 1
        Dim ret As Integer

        ' The command is resent until the reply echoes dat at offset 10. Example: with MaxRetry =
        ' 3, attempts 1 to 4 are made, and a mismatch on attempt 4 returns -5.
        Do
            'send command string
            ret = MakeCmdStrAndSendCmdStr(gaugeid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then Return ret

            'check sucess ...
            If dat = rec.Substring(10, dat.Length) Then
                Exit Do
            End If
            If Count > g_Setting.MaxRetry Then
                Return -5
            End If
            Count += 1
        Loop

        ' The cached value comes from the echoed character, not from the argument.
        m_OxyAlarmType.Read = CInt(rec.Substring(10, 1))

        'success
        Return 0

    End Function

    ''' <summary>
    ''' IsNumeric guards the conversion, so a non-digit reply leaves 0 instead of throwing.
    ''' </summary>
    Public Overrides Function AutoZeroRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_AutoZero.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "SJ"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            If IsNumeric(rec.Substring(10, 1)) Then
                m_AutoZero.Read = CInt(rec.Substring(10, 1))
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' This uses the same echo-and-retry scheme as OxyAlarmTypeWrite, but an exception here is
    ''' caught and returned as -9.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "SJ"
            Dim oper As String = "W"
            ' The Integer is converted to its decimal string, for example 1 becomes "1".
            Dim dat As String = AutoZero
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim Count As Integer = 1
            Dim ret As Integer

            Do
                ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                ' The comparison covers only as many reply characters as dat has, so any extra
                ' trailing reply content is ignored.
                If dat = rec.Substring(10, dat.Length) Then
                    Exit Do
                End If
                If Count > g_Setting.MaxRetry Then
                    Return -5
                End If
                Count += 1
            Loop

            ' Only the first echoed character is stored, so a value with more than one digit would
            ' be cached as its first digit only.
            m_AutoZero.Read = CInt(rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' The payload character is read as a single hexadecimal digit, so "A" gives 10 and "F" gives
    ''' 15. A character that is not a hex digit makes CInt throw, which returns -9.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_DemandZeroSpanFCDisp.Data1 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "SG"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Data1 was reset above, so a failure before this line leaves it at 0.
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" + rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Only DemandZero goes into the payload. It is sent as hexadecimal, so 10 becomes "A", and it
    ''' is echo-checked and retried like the other writes.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "SG"
            Dim oper As String = "W"
            ' Values of 16 or more give two hex digits; the echo check compares both, but only the
            ' first digit is stored afterward.
            Dim dat As String = Hex(DemandZero)
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim Count As Integer = 1
            Dim ret As Integer

            Do
                ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If dat = rec.Substring(10, dat.Length) Then
                    Exit Do
                End If
                If Count > g_Setting.MaxRetry Then
                    Return -5
                End If
                Count += 1
            Loop

            ' Example: an echo of "A" stores CInt("&HA") = 10.
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" + rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The reply carries the on/off flag at offset 10 and a 4-character password at 12–15. Offset
    ''' 11 is skipped, which matches the comma that PasswordSetWrite places between the two fields.
    ''' </summary>
    Public Function PasswordSetRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "MP"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' A non-digit flag character throws and returns -9 before the password is read.
            m_PasswordOnOff.Read = CInt(rec.Substring(10, 1))
            m_Password.Read = rec.Substring(12, 4)

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' There is no echo check or retry here; whatever state the reply reports is cached as it
    ''' stands.
    ''' </summary>
    Public Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "MP"
            Dim oper As String = "W"
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ' Example: isOn = 1 and dat = "1234" give the payload "1,1234".
            dat = isOn & "," & dat

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The reply is parsed at the same offsets as in PasswordSetRead, so a reply shorter
            ' than 16 characters makes Substring throw and returns -9.
            m_PasswordOnOff.Read = CInt(rec.Substring(10, 1))
            m_Password.Read = rec.Substring(12, 4)

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Exposes the state that PasswordProtectionRead and PasswordProtectionWrite fill; it is not
    ''' refreshed from the device.
    ''' </summary>
    Public ReadOnly Property PasswordProtection() As StructureCommandResponse20
        Get
            Return m_PasswordProtection
        End Get
    End Property
    ''' <summary>
    ''' Only the flag at offset 10 is read, and the rest of the reply is ignored.
    ''' </summary>
    Public Function PasswordProtectionRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "PG"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_PasswordProtection.Read.Used = CInt(rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' The payload uses the same "flag,data" form as PasswordSetWrite. Only the returned flag is
    ''' cached, and no echo check is made.
    ''' </summary>
    Public Function PasswordProtectionWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "PG"
            Dim oper As String = "W"
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            dat = isOn & "," & dat

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            m_PasswordProtection.Read.Used = CInt(rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Resets the value first and guards the conversion with IsNumeric, so a failed or non-digit
    ''' reply leaves 0.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_language.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "UJ"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            If IsNumeric(rec.Substring(10, 1)) Then
                m_language.Read = CInt(rec.Substring(10, 1))
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' This uses the same echo-and-retry scheme as the other single-value writes, returning -5
    ''' after MaxRetry + 1 mismatched attempts.
    ''' </summary>
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "UJ"
            Dim oper As String = "W"
            ' The Integer is converted implicitly to its decimal string, and the echo is compared
            ' against that string.
            Dim dat As String = language
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim Count As Integer = 1
            Dim ret As Integer

            Do
                ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If dat = rec.Substring(10, dat.Length) Then
                    Exit Do
                End If
                If Count > g_Setting.MaxRetry Then
                    Return -5
                End If
                Count += 1
            Loop

            ' The cache is set from the first echoed character, after the loop has confirmed the
            ' echo matched.
            m_language.Read = CInt(rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Returns the value cached by BumpReminderRead or BumpReminderWrite, without contacting the
    ''' device.
    ''' </summary>
    Public ReadOnly Property BumpReminder() As StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property
    ''' <summary>
    ''' A Chr(6) reply leaves the cached value at 0. Any other character must be a digit, or CInt
    ''' throws and -9 is returned.
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        'between docking and device, communication operation returns code

        Try
            m_BumpReminder.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "BJ"
            Dim oper As String = "R"
            Dim dat As String = ""
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim ret As Integer

            ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            If rec.Substring(10, 1) <> Chr(6) Then
                m_BumpReminder.Read = CInt(rec.Substring(10, 1))
            End If

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try

    End Function

    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        'between docking and device, communication operation returns code

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim gasid As String = "BJ"
            Dim oper As String = "W"
            ' The Integer is converted implicitly to its decimal string, for example 0 becomes
            ' "0".
            Dim dat As String = isOn
            Dim rec As String = ""
            Dim com As String = Chr(4)
            Dim Count As Integer = 1
            Dim ret As Integer

            ' The command is resent until the reply echoes the value. After MaxRetry + 1
            ' mismatched attempts the method returns -5, and the cache is left unchanged.
            Do
                ret = MakeCmdStrAndSendCmdStr(gasid, oper, dat, com, rec, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If

                If dat = rec.Substring(10, dat.Length) Then
                    Exit Do
                End If
                If Count > g_Setting.MaxRetry Then
                    Return -5
                End If
                Count += 1
            Loop

            ' The value is stored only after a confirmed echo, so any earlier return leaves the
            ' previous cached value in place.
            m_BumpReminder.Read = CInt(rec.Substring(10, 1))

            'success
            Return 0

        Catch ex As Exception
            'system error
            Return -9
        End Try
    End Function
End Class
