' Exchanges settings and readings with a multi-sensor gas device over a command/response protocol
' and caches what it learns in the instance's Read/Write fields. Each method sets the shared
' m_CommTimeOut, passes a two-letter code, a type letter and data to MakeCmdStrAndSendCmdStr, and
' parses the reply from character index 10 onward. Single-value writes resend until the device
' echoes the sent data. Calibration parsing depends on m_Point decimal positions, which
' AllGasDataRead or AllGasDataWrite fill, so one of those must run first. Callers see 0 on
' success, the transport code unchanged when sending fails, -5 when echo retries run out and -9
' when an exception is caught.
Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Asks the device to apply its default settings and records in m_DefaultSet.Write whether it
    ''' acknowledged; the return value reports only transport or exception failures, not a refusal.
    ''' </summary>
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            ' Cleared before sending so that a transport error, a caught exception or a non-ACK
            ' reply all leave the flag False.
            m_DefaultSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "UX"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret

            ' The first character after the 10-character reply header is compared with the ASCII
            ' ACK control character (0x06), which the existing comment marks as success.
            If RecvData.Substring(10, 1) = ChrW(6) Then
                '성공
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            Return 0
        Catch ex As Exception
            ' Any exception, such as a reply shorter than 11 characters, is reduced to -9 without
            ' logging.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the last calibration record of every sensor slot into m_LastCalibration.Read,
    ''' converting the before and after values with each slot's decimal position from
    ''' m_Point.Read.Point.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "SO"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret

            Dim TempData As String

            For idx As Integer = 1 To SensorCmdCount
                ' Each slot takes 23 characters: a 12-character timestamp, two 5-character values
                ' and one separator. For idx = 2 the record starts at 10 + 23 = 33, the values sit
                ' at 45 and 50.
                TempData = RecvData.Substring(10 + (idx - 1) * 23, 12)
                m_LastCalibration.Read.CalDate(idx - 1) = yyMMddHHmmss2DateTime(TempData)

                TempData = RecvData.Substring(10 + (idx - 1) * 23 + 12, 5)
                ' The value string is scaled by this slot's decimal position, so stale or zero
                ' points from a missing AllGasDataRead give wrongly scaled numbers.
                m_LastCalibration.Read.Before(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, TempData, m_Point.Read.Point(idx - 1))

                TempData = RecvData.Substring(10 + (idx - 1) * 23 + 12 + 5, 5)
                m_LastCalibration.Read.After(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, TempData, m_Point.Read.Point(idx - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the gas name, full scale, digit field and unit of every slot, then fills both the
    ''' combined m_AllGasData arrays and the per-item m_name, m_FullScale, m_digit, m_unit, m_Point
    ''' and m_SensorType arrays from the same fields.
    ''' </summary>
    Public Overrides Function AllGasDataRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "GJ"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret

            Dim tempData As String
            For idx As Integer = 1 To SensorCmdCount
                ' Slots are 25-character records separated by one character, so slot idx starts at
                ' 10 + (idx - 1) * 26; e.g. slot 3 starts at 62.
                tempData = RecvData.Substring(10 + (idx - 1) * 26, 25)
                ' A slot made of 25 asterisks or whose name field is ten dashes counts as empty:
                ' its numeric fields get the sentinel -101, its names "---" and its combination
                ' entry 0.
                If tempData = "".PadRight(25, "*") Or Mid(tempData, 1, 10) = "----------" Then
                    m_Point.Read.Point(idx - 1) = 0
                    m_AllGasData.Read.GasName(idx - 1) = "---"
                    m_AllGasData.Read.Unit(idx - 1) = ""
                    m_AllGasData.Read.FullScale(idx - 1) = -101
                    m_AllGasData.Read.Digit(idx - 1) = -101

                    m_GasCombination.Read.Sensor(idx - 1) = 0

                    m_name.Read.Data(idx - 1) = "---"
                    m_FullScale.Read.Data(idx - 1) = -101
                    m_digit.Read.Data(idx - 1) = -101
                    m_unit.Read.Data(idx - 1) = 0
                    m_SensorType.Read.Type(idx - 1) = 0 'NoData
                Else
                    ' Mid is 1-based: name is characters 1 to 10, full scale 12 to 16, digit 17 to
                    ' 21 and unit 22 to 25. The decimal position comes from the digit field and is
                    ' set first because the two value conversions below use it.
                    m_Point.Read.Point(idx - 1) = g_ClsOther.CheckPointPos(Mid(tempData, 17, 5))
                    m_AllGasData.Read.GasName(idx - 1) = Mid(tempData, 1, 10).Trim
                    m_AllGasData.Read.FullScale(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 12, 5), m_Point.Read.Point(idx - 1))
                    m_AllGasData.Read.Digit(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 17, 5), m_Point.Read.Point(idx - 1))

                    m_AllGasData.Read.Unit(idx - 1) = Mid(tempData, 22, 4).Trim
                    ' A filled slot is tied to its own 1-based slot number, while empty slots get
                    ' 0.
                    m_GasCombination.Read.Sensor(idx - 1) = idx

                    m_name.Read.Data(idx - 1) = Mid(tempData, 1, 10).Trim
                    m_FullScale.Read.Data(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 12, 5), m_Point.Read.Point(idx - 1))
                    m_digit.Read.Data(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 17, 5), m_Point.Read.Point(idx - 1))
                    m_unit.Read.Data(idx - 1) = g_ClsOther.StrUnitCode(Mid(tempData, 22, 4).Trim)
                    'GX-2012 senser 별 type
                    Select Case idx - 1
                        ' Sensor type follows the slot position rather than the gas name, except
                        ' for slot 3; slots past index 4 match no case and keep whatever type they
                        ' held before.
                        Case 0
                            m_SensorType.Read.Type(idx - 1) = 0
                        Case 1
                            m_SensorType.Read.Type(idx - 1) = 1
                        Case 2
                            m_SensorType.Read.Type(idx - 1) = 2
                        Case 3
                            ' Slot 3 is type 7 unless its trimmed name is exactly "H2S", in which
                            ' case it shares type 2 with slot 2.
                            If m_name.Read.Data(idx - 1) <> "H2S" Then
                                m_SensorType.Read.Type(idx - 1) = 7
                            Else
                                m_SensorType.Read.Type(idx - 1) = 2
                            End If
                        Case 4
                            m_SensorType.Read.Type(idx - 1) = 6
                    End Select

                End If
            Next

            Return 0
        Catch ex As Exception
            ' Unlike most methods here, the exception is written to the application log before -9
            ' is returned.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends new gas name, unit, full scale and digit strings for all slots and, once the device
    ''' accepts the exchange, parses the sent data itself with the same layout AllGasDataRead uses,
    ''' so the cached values mirror what was sent.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        Try
            ' ReDim without Preserve replaces these four arrays with fresh ones sized to
            ' SensorCmdCount, dropping earlier values; the other per-item arrays are overwritten
            ' in place and must already be sized.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "GJ"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim tempStr As String = ""
            For idx As Integer = 0 To gas.GetUpperBound(0)
                ' Each record is name padded to 10, a flag character, full scale and digit
                ' right-aligned to 5, and unit padded to 4, giving 25 characters. A name of ten
                ' asterisks gets "*" as flag so an empty slot becomes 25 asterisks. PadRight and
                ' PadLeft never truncate, so longer inputs shift every later field.
                CmdData &= tempStr & gas(idx).PadRight(10) & IIf(gas(idx).PadRight(10) = "**********", "*", " ")
                CmdData &= fullscale(idx).PadLeft(5)
                CmdData &= digit(idx).PadLeft(5)
                CmdData &= unit(idx).PadRight(4)

                ' The comma goes before every record but the first, giving the 26-character stride
                ' the parse loop expects.
                tempStr = ","
            Next

            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            ' The reply's 10-character header is kept and everything after it is replaced by the
            ' sent data, so the loop below reads back what was sent, not what the device returned.
            RecvData = RecvData.Substring(0, 10) & CmdData

            Dim tempData As String

            For idx As Integer = 1 To SensorCmdCount
                ' gas must hold at least SensorCmdCount records; a shorter array leaves CmdData
                ' too short and Substring throws, ending in -9.
                tempData = RecvData.Substring(10 + (idx - 1) * 26, 25)
                If tempData = "".PadRight(25, "*") Or Mid(tempData, 1, 10) = "----------" Then
                    m_Point.Read.Point(idx - 1) = 0
                    m_AllGasData.Read.GasName(idx - 1) = "---"
                    m_AllGasData.Read.Unit(idx - 1) = ""
                    m_AllGasData.Read.FullScale(idx - 1) = -101
                    m_AllGasData.Read.Digit(idx - 1) = -101

                    m_GasCombination.Read.Sensor(idx - 1) = 0

                    m_name.Read.Data(idx - 1) = "---"
                    m_FullScale.Read.Data(idx - 1) = -101
                    m_digit.Read.Data(idx - 1) = -101
                    m_unit.Read.Data(idx - 1) = 0 'NoData
                    m_SensorType.Read.Type(idx - 1) = 0 'NoData
                Else
                    m_Point.Read.Point(idx - 1) = g_ClsOther.CheckPointPos(Mid(tempData, 17, 5))
                    m_AllGasData.Read.GasName(idx - 1) = Mid(tempData, 1, 10).Trim
                    m_AllGasData.Read.FullScale(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 12, 5), m_Point.Read.Point(idx - 1))
                    m_AllGasData.Read.Digit(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 17, 5), m_Point.Read.Point(idx - 1))

                    m_AllGasData.Read.Unit(idx - 1) = Mid(tempData, 22, 4).Trim
                    m_GasCombination.Read.Sensor(idx - 1) = idx

                    m_name.Read.Data(idx - 1) = Mid(tempData, 1, 10).Trim
                    m_FullScale.Read.Data(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 12, 5), m_Point.Read.Point(idx - 1))
                    m_digit.Read.Data(idx - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempData, 17, 5), m_Point.Read.Point(idx - 1))
                    m_unit.Read.Data(idx - 1) = g_ClsOther.StrUnitCode(Mid(tempData, 22, 4).Trim)
                    'GX-2012 senser 별 type
                    Select Case idx - 1
                        Case 0
                            m_SensorType.Read.Type(idx - 1) = 0
                        Case 1
                            m_SensorType.Read.Type(idx - 1) = 1
                        Case 2
                            m_SensorType.Read.Type(idx - 1) = 2
                        Case 3
                            If m_name.Read.Data(idx - 1) <> "H2S" Then
                                m_SensorType.Read.Type(idx - 1) = 7
                            Else
                                m_SensorType.Read.Type(idx - 1) = 2
                            End If
                        Case 4
                            m_SensorType.Read.Type(idx - 1) = 6
                    End Select
                End If

            Next

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends a store command and reports only the transport result; the reply content is not
    ''' inspected.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "DW"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the oxygen alarm type as a single digit; the cached value is reset to 0 first so an
    ''' ACK reply or a failed parse leaves 0.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeRead() As Integer
        Try
            m_OxyAlarmType.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "AT"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            ' A reply of ACK keeps 0; any other character goes through CInt, so a non-digit throws
            ' and becomes -9.
            If RecvData.Substring(10, 1) <> ChrW(6) Then m_OxyAlarmType.Read = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the oxygen alarm type and retries until the device echoes it. This method has no Try
    ''' block, so exceptions such as a too-short reply reach the caller instead of becoming -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        Dim CmdCode As String = "AT"
        Dim CmdType As String = "W"
        ' The integer is converted implicitly to its decimal text, e.g. 2 becomes "2", which is
        ' both sent and compared with the echo.
        Dim CmdData As String = OxyAlarmType
        Dim RecvData As String = ""
        Dim ret As Integer

        ' RetryCount starts at 1 and the check runs after each comparison, so up to MaxRetry + 1
        ' sends happen; with MaxRetry = 2 the third mismatch returns -5.
        Dim RetryCount As Integer = 1
        Do
            ret = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret

            ' The echo is read from the same position as read replies and must match the sent text
            ' exactly over its full length.
            If CmdData = RecvData.Substring(10, CmdData.Length) Then
                Exit Do
            End If

            If RetryCount > g_Setting.MaxRetry Then Return -5
            RetryCount += 1
        Loop

        ' The cache is updated from the confirmed echo, not from the argument.
        m_OxyAlarmType.Read = CInt(RecvData.Substring(10, 1))

        Return 0
    End Function

    ''' <summary>
    ''' Reads the auto-zero setting as one digit; IsNumeric keeps a non-digit reply from throwing
    ''' and leaves the reset value 0.
    ''' </summary>
    Public Overrides Function AutoZeroRead() As Integer
        Try
            m_AutoZero.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "SJ"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            If IsNumeric(RecvData.Substring(10, 1)) Then m_AutoZero.Read = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the auto-zero setting with the same echo-and-retry scheme as OxyAlarmTypeWrite, but
    ''' inside a Try block so exceptions return -9.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "SJ"
            Dim CmdType As String = "W"
            Dim CmdData As String = AutoZero
            Dim RecvData As String = ""
            Dim ret As Integer

            Dim RetryCount As Integer = 1
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
                If ret <> 0 Then Return ret

                If CmdData = RecvData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then Return -5
                RetryCount += 1
            Loop

            ' Only the first echoed character is stored, so only single-digit settings round-trip.
            m_AutoZero.Read = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the setting as one hexadecimal character, e.g. "A" gives 10, so the stored range is 0
    ''' to 15; a non-hex character throws and returns -9.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer
        Try
            m_DemandZeroSpanFCDisp.Data1 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "SG"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "SG"
            Dim CmdType As String = "W"
            ' The value is sent as uppercase hex text, e.g. 12 becomes "C", and the echo must
            ' match that text.
            Dim CmdData As String = Hex(DemandZero)
            Dim RecvData As String = ""
            Dim ret As Integer

            Dim RetryCount As Integer = 1
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
                If ret <> 0 Then Return ret

                If CmdData = RecvData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then Return -5
                RetryCount += 1
            Loop

            ' Data1 is rebuilt from the first echoed hex digit, so 12 sent as "C" is stored back
            ' as 12.
            m_DemandZeroSpanFCDisp.Data1 = CInt("&H" & RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the display language as one digit, keeping 0 when the reply character is not numeric.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer
        Try
            m_language.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "UJ"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            If IsNumeric(RecvData.Substring(10, 1)) Then m_language.Read = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the language with the echo-and-retry scheme and caches the first echoed digit on
    ''' success.
    ''' </summary>
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "UJ"
            Dim CmdType As String = "W"
            Dim CmdData As String = language
            Dim RecvData As String = ""
            Dim ret As Integer

            Dim RetryCount As Integer = 1
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
                If ret <> 0 Then Return ret

                If CmdData = RecvData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then Return -5
                RetryCount += 1
            Loop

            m_language.Read = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the "C" type of the LP command and sets m_FlammableNew from whether the reply
    ''' acknowledges; the method returns 0 whenever no exception occurs.
    ''' </summary>
    Public Function FlammableNewRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "LP"
            Dim CmdType As String = "C"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            ' The flag depends only on reply character 10 being ACK.
            If RecvData.Substring(10, 1) = ChrW(6) Then
                '성공
                m_FlammableNew = True
            Else
                m_FlammableNew = False
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the flammable pattern as one digit into Data1, leaving 0 for a non-numeric reply.
    ''' </summary>
    Public Overrides Function FlammablePatternRead() As Integer
        Try
            m_FlammablePattern.Data1 = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "LP"
            Dim CmdType As String = "R"
            Dim CmdData As String = ""
            Dim RecvData As String = ""

            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret
            If IsNumeric(RecvData.Substring(10, 1)) Then m_FlammablePattern.Data1 = CInt(RecvData.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the pattern as data1 with the echo-and-retry scheme; the cached pattern only changes
    ''' for values below 3.
    ''' </summary>
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "LP"
            Dim CmdType As String = "W"
            Dim CmdData As String = data1
            Dim RecvData As String = ""
            Dim ret As Integer

            Dim RetryCount As Integer = 1
            Do
                ret = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
                If ret <> 0 Then Return ret

                If CmdData = RecvData.Substring(10, CmdData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then Return -5
                RetryCount += 1
            Loop

            If data1 < 3 Then
                ' The previous Data1 is moved into Data2 before Data1 takes the echoed character,
                ' so Data2 holds the value from before this write.
                m_FlammablePattern.Data2 = m_FlammablePattern.Data1
                m_FlammablePattern.Data1 = RecvData.Substring(10, 1)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Starts a gas calibration in which a value of -1 skips a sensor. Builds one flag digit per
    ''' slot, then the comma-separated 5-character target values, and stores each slot's outcome in
    ''' m_GasCalibration.Write.SensorIsOK.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdCode As String = "S2"
            Dim CmdType As String = "W"
            Dim CmdData As String = ""

            Dim TempData1 As String = ""
            Dim TempData2 As String = ""
            Dim tempStr As String = ""
            For idx As Integer = 0 To SensorCmdCount - 1
                ' A skipped slot sends flag "0" and a placeholder "    0" so every slot still
                ' keeps its position in the value list.
                If sensorValue(idx) = -1 Then
                    CmdData &= "0"

                    TempData2 &= tempStr & "    0"
                Else
                    CmdData &= "1"
                    ' The target is formatted with the slot's decimal position from m_Point, so
                    ' AllGasDataRead or AllGasDataWrite must have run first.
                    TempData1 = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(idx), m_Point.Read.Point(idx), 5)
                    TempData2 &= tempStr & TempData1.PadLeft(5, " ")
                End If

                tempStr = ","
            Next

            ' After the loop tempStr is ",", so three slots with values -1, a and b give "011,"
            ' followed by "    0," then a and b, each padded to 5.
            CmdData &= tempStr & TempData2

            Dim RecvData As String = ""
            Dim ret As Integer = Me.MakeCmdStrAndSendCmdStr(CmdCode, CmdType, CmdData, ChrW(4), RecvData, 10)
            If ret <> 0 Then Return ret

            For idx As Integer = 1 To SensorCmdCount
                If sensorValue(idx - 1) = -1 Then
                    m_GasCalibration.Write.SensorIsOK(idx - 1) = -1
                Else
                    ' Reply character 10 + slot index is inverted into SensorIsOK: "1" stores 0,
                    ' "0" stores 1, skipped slots get -1, and any other character leaves the entry
                    ' unchanged.
                    If RecvData.Substring(10 + (idx - 1), 1) = "1" Then
                        m_GasCalibration.Write.SensorIsOK(idx - 1) = 0
                    ElseIf RecvData.Substring(10 + (idx - 1), 1) = "0" Then
                        m_GasCalibration.Write.SensorIsOK(idx - 1) = 1
                    End If
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 without any exchange with the device.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function

End Class
