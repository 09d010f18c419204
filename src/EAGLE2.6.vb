' Reads and writes the alarm thresholds, calibration settings and display options of an EAGLE2 gas
' detector through a text command protocol. Each method sets the comm timeout, builds a two-letter
' command with an R (read) or W (write) action and a comma-separated argument, and sends it
' through MakeCmdStrAndSendCmdStr. Data fields in the reply start at character 10. Writes resend
' until the device echoes the argument back, then parse that echo into the matching m_*.Read
' field. Per-sensor decimal places (m_Point), sensor types, full scale and ratio must already be
' loaded, because the conversions use them. Results are 0 for success, the send error code, -5
' when the echo never matches, or -9 on any exception.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO.Ports
Imports ModbusRTU

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Writes four CAT alarm values with fixed decimal places (0 for gas 1 and 2, 2 for gas 3 and
    ''' 4) rather than m_Point, then reads the echoed values back into m_CATAlarm.Read.
    ''' </summary>
    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            ' Every method sets the timeout before sending, so a method called after another one
            ' never runs with a stale timeout.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AC"
            Dim act = "W"
            Dim argument = "", spliter As String = ""
            Dim responseCmdStr As String = "", inputValue As String

            spliter = ","
            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            '새로운(2011) 장비에서는 g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)
            '소수점 자리수 지정 명령 2개(FF22, FF23)가 없음. 소수점 1자리로 값을 주더라도 장비해당 측정범위가 소수점
            '2자리수이면 내장된 값을 장착하므로 문제 없음
            inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), 0)
            ' PadLeft only widens short values to four characters and never trims long ones, so a
            ' five-character value shifts every later field and breaks the fixed-offset parse
            ' below.
            argument &= inputValue.PadLeft(4, "0"c)

            inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(1), 0)
            argument = argument & spliter & inputValue.PadLeft(4, "0"c)

            inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(2), 2)
            argument = argument & spliter & inputValue.PadLeft(4, "0"c)

            inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(3), 2)
            argument = argument & spliter & inputValue.PadLeft(4, "0"c)

            Dim retVal As Integer
            Dim i As Integer = 1
            ' Sends up to MaxRetry + 1 times. With MaxRetry = 3 the attempts run at i = 1..4 and
            ' the fourth mismatch returns -5. A nonzero send result returns at once without a
            ' retry.
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                ' The device must echo the argument verbatim from offset 10. A reply shorter than
                ' 10 + argument.Length makes Substring throw, which the Catch turns into -9.
                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If i > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                i = i + 1
            Loop

            Dim code As Integer
            Dim stringCodeValue As String
            ' Fields are four characters plus one comma, so field i starts at 10 + (i - 1) * 5.
            ' For example, gas 3 occupies characters 20 to 23.
            For i = 1 To 4
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim

                ' These decimal places must match the ones used when the argument was built, so
                ' that the stored values keep the scale they were sent with.
                If i < 3 Then
                    code = 0
                Else
                    code = 2
                End If

                ' The field is passed with the VB "&H" prefix, so CheckToGasValuePoint receives it
                ' as a hexadecimal code string.
                m_CATAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, code)
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads one STEL alarm field per sensor. The reply must hold at least 9 + SensorCmdCount * 5
    ''' characters, which is 29 for four sensors, or Substring throws.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retVal As Integer
            Dim cmd As String = "AS", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""
            Dim stringCodeValue As String

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim

                ' Unlike CATAlarmWrite, each sensor uses its own decimal places from
                ' m_Point.Read.Point.
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes SensorCmdCount STEL values and refreshes m_STELAlarm.Read from the device's echo.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AS"
            Dim act = "W"
            Dim argument = "", spliter As String = ""
            Dim responseCmdStr As String = "", inputValue As String

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            '새로운(2011) 장비에서는 g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)
            '소수점 자리수 지정 명령 2개(FF22, FF23)가 없음. 소수점 1자리로 값을 주더라도 장비해당 측정범위가 소수점
            '2자리수이면 내장된 값을 장착하므로 문제 없음
            For i As Integer = 0 To SensorCmdCount - 1
                ' The separator is empty for the first value and then becomes a comma, so the
                ' argument has no leading comma, e.g. "0050,0100".
                inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                argument = argument & spliter & inputValue.PadLeft(4, "0"c)
                spliter = ","
            Next i

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                ' The whole argument is compared at once, so a mismatch in any sensor's field
                ' triggers a resend of all values.
                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            Dim stringCodeValue As String
            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim

                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            ' Unlike the other methods, this Catch returns -9 without writing to the application
            ' log.
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads the TWA alarm values per sensor, using the same 5-character field layout and
    ''' per-sensor decimal places as the STEL read.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retVal As Integer
            Dim cmd As String = "AW", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""
            Dim stringCodeValue As String

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If
            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim

                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes SensorCmdCount TWA values with per-sensor decimal places and stores the echoed values
    ''' in m_TWAAlarm.Read.
    ''' </summary>
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AW"
            Dim act = "W"
            Dim argument = "", spliter As String = ""
            Dim responseCmdStr As String = "", inputValue As String

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            '새로운(2011) 장비에서는 g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)
            '소수점 자리수 지정 명령 2개(FF22, FF23)가 없음. 소수점 1자리로 값을 주더라도 장비해당 측정범위가 소수점
            '2자리수이면 내장된 값을 장착하므로 문제 없음
            For i As Integer = 0 To SensorCmdCount - 1
                ' sensorValue must hold at least SensorCmdCount entries. A shorter array throws
                ' IndexOutOfRange, which the Catch turns into -9.
                inputValue = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                argument = argument & spliter & inputValue.PadLeft(4, "0"c)
                spliter = ","
            Next i

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            Dim stringCodeValue As String
            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim

                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Reads the last calibration record of each sensor: timestamp, value before and value after.
    ''' The argument "0" is sent as the request parameter.
    ''' </summary>
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "SO", act As String = "R"
            Dim argument As String = "0", responseCmdStr As String = ""
            Dim stringCodeValue As String

            'argument(Gas 1)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            ' Calibration records are 23 characters wide, starting at offset 12: a 12-character
            ' yyMMddHHmmss stamp, a separator, a 4-character before value at +13, a separator, and
            ' a 4-character after value at +18. Sensor 2's record starts at 35, its before value
            ' at 48 and its after value at 53.
            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(12 + (i - 1) * 23, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(stringCodeValue)

                stringCodeValue = responseCmdStr.Substring(12 + (i - 1) * 23 + 13, 4)
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))

                ' For DOUBLE_RATIO sensors the device reports values on the ratio scale, so
                ' positive values are multiplied by FullScale(i) / Ratio(0). With FullScale 100
                ' and Ratio 50, a value of 20 becomes 40. Zero and negative values are kept
                ' unscaled.
                If m_SensorType.Read.Type(i - 1) = clsModel.enmSensorType.DOUBLE_RATIO Then
                    If m_LastCalibration.Read.Before(i - 1) > 0 Then
                        ' The ratio always comes from index 0, whichever sensor is being
                        ' converted.
                        m_LastCalibration.Read.Before(i - 1) = m_LastCalibration.Read.Before(i - 1) * (m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0))
                    End If
                End If

                stringCodeValue = responseCmdStr.Substring(12 + (i - 1) * 23 + 13 + 5, 4)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))

                ' The after value gets the same positive-only ratio scaling as the before value.
                If m_SensorType.Read.Type(i - 1) = clsModel.enmSensorType.DOUBLE_RATIO Then
                    If m_LastCalibration.Read.After(i - 1) > 0 Then
                        m_LastCalibration.Read.After(i - 1) = m_LastCalibration.Read.After(i - 1) * (m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0))
                    End If
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the auto-calibration gas density of each sensor. DOUBLE_RATIO sensors are rescaled
    ''' from the ratio scale to their own full scale.
    ''' </summary>
    Public Overrides Function AutoCALDensityRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "SA", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""
            Dim stringCodeValue As String

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            For i As Integer = 1 To SensorCmdCount
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim
                ' The code "DDDD" always takes the plain path, even for a DOUBLE_RATIO sensor, so
                ' it reaches CheckToGasValuePoint without code2ppm or scaling.
                If m_SensorType.Read.Type(i - 1) <> clsModel.enmSensorType.DOUBLE_RATIO OrElse stringCodeValue = "DDDD" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
                Else
                    Dim tmp As Single
                    ' The field is parsed as hex into an integer, converted by code2ppm, and then
                    ' scaled. With FullScale 100 and Ratio 50, a converted 20 becomes 40.
                    tmp = g_ClsOther.code2ppm(CInt("&H" & stringCodeValue))
                    tmp *= m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0)
                    ' This call passes the already-converted Single instead of an "&H" string.
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(tmp, m_Point.Read.Point(i - 1))
                End If
            Next i
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes the auto-calibration densities, undoing the DOUBLE_RATIO scaling that the read
    ''' applies, and stores the device's echo through the same conversion as AutoCALDensityRead.
    ''' </summary>
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SA"
            Dim act = "W"
            Dim argument = "", spliter As String = ""
            Dim responseCmdStr As String = ""

            'argument(Gas 1),argument(Gas 2),argument(Gas 3),argument(Gas 4)
            '새로운(2011) 장비에서는 g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)
            '소수점 자리수 지정 명령 2개(FF22, FF23)가 없음. 소수점 1자리로 값을 주더라도 장비해당 측정범위가 소수점
            '2자리수이면 내장된 값을 장착하므로 문제 없음
            For i As Integer = 0 To SensorCmdCount - 1
                ' The value -121 is sent unscaled even for a DOUBLE_RATIO sensor, matching the
                ' read side, which keeps "DDDD" unscaled.
                If m_SensorType.Read.Type(i) <> clsModel.enmSensorType.DOUBLE_RATIO OrElse sensorValue(i) = -121 Then
                    ' Unlike the alarm writes, the formatted value is not left-padded, so field
                    ' widths depend entirely on GasValueAtFormatSendPoint.
                    argument = argument & spliter & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i), m_Point.Read.Point(i))
                Else
                    ' Dividing by FullScale(i) / Ratio(0) inverts the read scaling. With FullScale
                    ' 100 and Ratio 50, a density of 40 is sent as 20.
                    argument = argument & spliter & g_ClsOther.GasValueAtFormatSendPoint(sensorValue(i) / (m_FullScale.Read.Data(i) / m_Ratio.Read.Data(0)), m_Point.Read.Point(i))
                End If
                spliter = ","
            Next i

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            Dim stringCodeValue As String
            For i As Integer = 1 To SensorCmdCount
                ' The echo is parsed on the fixed 5-character grid, which assumes each sent field
                ' was four characters wide.
                stringCodeValue = responseCmdStr.Substring(10 + (i - 1) * 5, 4).Trim
                If m_SensorType.Read.Type(i - 1) <> clsModel.enmSensorType.DOUBLE_RATIO OrElse stringCodeValue = "DDDD" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & stringCodeValue, m_Point.Read.Point(i - 1))
                Else
                    Dim tmp As Single
                    tmp = g_ClsOther.code2ppm(CInt("&H" & stringCodeValue))
                    tmp *= m_FullScale.Read.Data(i - 1) / m_Ratio.Read.Data(0)
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(tmp, m_Point.Read.Point(i - 1))
                End If
            Next i

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the single-character alarm pattern setting into m_AlarmPattern.Read.
    ''' </summary>
    Public Overrides Function AlarmPatternRead() As Integer
        Try
            ' The field is cleared first, so a failed send or an ACK-only reply leaves it at 0
            ' instead of a stale value.
            m_AlarmPattern.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "AP", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""

            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            ' If the device answers with ACK instead of data, nothing is parsed. Otherwise the
            ' first data character is read as a decimal digit.
            If responseCmdStr.Substring(10, 1) <> ACK Then
                m_AlarmPattern.Read = CInt(responseCmdStr.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends isOn as a decimal string, resends until it is echoed, and then stores the echoed first
    ''' character.
    ''' </summary>
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "AP"
            Dim act = "W"
            Dim argument = CStr(isOn), responseCmdStr As String = ""

            'argument(isOn)

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            ' Only one character is read back, so the stored value is the echo's first digit.
            m_AlarmPattern.Read = CInt(responseCmdStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads the calibration interval, which the device returns as four hexadecimal digits.
    ''' </summary>
    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            ' The field is reset to 0 so that a failed or ACK-only read does not leave the
            ' previous value.
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "SC", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""

            'argument(Operation Time Setting value)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            If responseCmdStr.Substring(10, 1) <> ACK Then
                ' All four characters are parsed as hex, so "001E" becomes 30.
                m_CalibrationInterval.Read = CInt("&H" & responseCmdStr.Substring(10, 4))
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the calibration period as four hex digits and stores the echoed value.
    ''' </summary>
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "SC"
            Dim act = "W"
            ' Hex and PadLeft together turn 30 into "1E" and then "001E". Values above &HFFFF
            ' produce more than four digits.
            Dim argument = Hex(calibrationPeriod).PadLeft(4, "0"c), responseCmdStr As String = ""

            'argument(Operation Time Setting value)

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            ' The stored value comes from the device's echo rather than from the argument, so it
            ' reflects what the device accepted.
            m_CalibrationInterval.Read = CInt("&H" & responseCmdStr.Substring(10, 4))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the interval trend cycle, which the device stores as a one-digit code, and converts
    ''' that code to the corresponding value from the table below.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer
        Try
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "XP", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""
            Dim tmp As Integer

            'argument(Operation Time Setting value)
            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            If responseCmdStr.Substring(10, 1) <> ACK Then
                ' Codes 0 to 7 map to 5, 10, 20, 30, 60, 180, 300 and 600. Any other hex digit
                ' matches no case, so tmp stays 0 and the stored value is 0.
                Select Case CInt("&H" & responseCmdStr.Substring(10, 1))
                    Case 0
                        tmp = 5
                    Case 1
                        tmp = 10
                    Case 2
                        tmp = 20
                    Case 3
                        tmp = 30
                    Case 4
                        tmp = 60
                    Case 5
                        tmp = 180
                    Case 6
                        tmp = 300
                    Case 7
                        tmp = 600
                End Select
                m_IntervalTrendCycle.Read = tmp
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Translates a cycle value into the device's one-digit code, sends it, and stores the echoed
    ''' code translated back to its value.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Try
            ' The field is cleared before sending, so any early return leaves it at 0.
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "XP"
            Dim act = "W"
            Dim argument As String = "", responseCmdStr As String = ""
            Dim tmp As Integer

            'argument(Operation Time Setting value)
            Select Case intervalTrendCycle
                Case 5
                    argument = CStr(0)
                Case 10
                    argument = CStr(1)
                Case 20
                    argument = CStr(2)
                Case 30
                    argument = CStr(3)
                Case 60
                    argument = CStr(4)
                Case 180
                    argument = CStr(5)
                Case 300
                    argument = CStr(6)
                Case 600
                    argument = CStr(7)
                Case Else
                    ' Any value not in the table is sent as code 6, so a request for 45 is stored
                    ' as 300 after the echo.
                    argument = CStr(6)
            End Select

            Dim retVal As Integer
            Dim j As Integer = 1
            Do While True
                retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
                If retVal <> 0 Then
                    Return retVal
                End If

                If argument = responseCmdStr.Substring(10, argument.Length) Then
                    Exit Do
                End If

                If j > g_Setting.MaxRetry Then
                    Return (-5)
                End If
                j = j + 1
            Loop

            ' The echo is decoded with the same table as the read, so m_IntervalTrendCycle.Read
            ' ends up holding the value the device confirmed.
            If responseCmdStr.Substring(10, 1) <> ACK Then
                Select Case CInt("&H" & responseCmdStr.Substring(10, 1))
                    Case 0
                        tmp = 5
                    Case 1
                        tmp = 10
                    Case 2
                        tmp = 20
                    Case 3
                        tmp = 30
                    Case 4
                        tmp = 60
                    Case 5
                        tmp = 180
                    Case 6
                        tmp = 300
                    Case 7
                        tmp = 600
                End Select
                m_IntervalTrendCycle.Read = tmp
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads the ID display on/off flag as a single decimal digit, in the same way as
    ''' AlarmPatternRead.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Try
            ' The flag is reset to 0 first, so a send error or an ACK-only reply reads as 0.
            m_IDVisibleOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim retVal As Integer
            Dim cmd As String = "XI", act As String = "R"
            Dim argument As String = "", responseCmdStr As String = ""

            retVal = MakeCmdStrAndSendCmdStr(cmd, act, argument, EOT, responseCmdStr, 10)
            If retVal <> 0 Then
                Return retVal
            End If

            ' Only the first data character is examined. A non-digit other than ACK makes CInt
            ' throw, and the method returns -9.
            If responseCmdStr.Substring(10, 1) <> ACK Then
                m_IDVisibleOnOff.Read = CInt(responseCmdStr.Substring(10, 1))
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


End Class
