' Configuration commands for the GX-2009 instrument: zero and gas calibration, serial and
' manufacture numbers, station ID and user ID. The implemented methods set m_CommTimeOut to
' g_Setting.TimeOutA, send a two-letter command with an R, W or C subcommand through
' MakeCmdStrAndSendCmdStr, and parse the reply from index 10, where the data field starts after
' the echoed header. Results go into the shared fields m_ZeroCalibration, m_GasCalibration,
' m_SerialNumber, m_ManufactureNumber, m_Station and m_User. The array members of these fields
' must already be sized by the constructor in the main part. A nonzero transport code is passed
' straight back, and any exception becomes -9.
Imports System.Int64
Imports DockingE2.Cls_Math
Imports DockingE2.General

Partial Class GX2009

#Region "General Functions"
    '--------------- General Functions -----------------
    Public Overrides Function ZeroCalibrationRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer
        Dim tmpString As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            subCmd = "R"
            data = ""
            retStr = ""
            ' The reply echoes the request header, so with "SZ" and "R" index 10 is the first data
            ' character: STX at 0, address at 1-2, channel at 3-4, SZ at 5-6, comma at 7, R at 8
            ' and comma at 9. Chr(&H4) is the terminator written after the checksum.
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)

            ' Transport codes (-1 to -5, or any other code from Cradle.SendCommand) are returned
            ' unchanged, so callers can see why the exchange failed.
            If rtn <> 0 Then Return rtn
            For i = 1 To SensorCmdCount
                ' Each sensor has a 9-character slot whose first 4 characters hold a hex value.
                ' Sensor 3 starts at 10 + 2 * 9 = 28. A reply too short for the last slot throws,
                ' and the method returns -9.
                tmpString = retStr.Substring(10 + (i - 1) * 9, 4).Trim
                ' "****" marks a sensor with no reading, and -100 is stored in its place.
                If tmpString = "****" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -100
                Else
                    ' The &H prefix makes CInt read the text as hexadecimal, so "01F4" becomes
                    ' 500.
                    m_ZeroCalibration.Read.SensorValue(i - 1) = CInt("&H" & tmpString)
                End If


            Next i
            Return 0
        Catch ex As Exception
            ' A short reply or non-hex text ends here as -9, with nothing logged.
            Return -9
        End Try
    End Function

    Public Overrides Function ZeroCalibrationWrite() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim rtn As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            subCmd = "W"
            data = ""
            retStr = ""
            ' The W subcommand carries no data, and the reply is not parsed; only the transport
            ' result is returned.
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ZeroCalibrationCheck() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SZ"
            subCmd = "C"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            For i = 1 To SensorCmdCount
                ' The check reply has one character per sensor, not a 9-character slot, so sensor
                ' i sits at index 9 + i.
                If (retStr.Substring(10 + (i - 1), 1) = "1") Then
                    ' A "1" stores 0 in SensorIsOK and a "0" stores 1. Any other character leaves
                    ' the previous value in place.
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf (retStr.Substring(10 + (i - 1), 1) = "0") Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer
        Dim tmpString As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "S1"
            subCmd = "R"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' When the first data character is ACK (0x06), parsing is skipped, and the SensorValue
            ' entries keep whatever they held before.
            If retStr.Substring(10, 1) <> Chr(&H6) Then
                For i = 1 To SensorCmdCount
                    ' The layout is the same 9-character slot used by the zero-calibration read.
                    tmpString = retStr.Substring(10 + (i - 1) * 9, 4).Trim
                    If tmpString = "****" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -100
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = CInt("&H" & tmpString)
                    End If

                Next i
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationWrite(ByVal isExec() As Boolean) As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "S1"
            subCmd = "W"
            data = ""
            retStr = ""
            ' One flag character per sensor is built from isExec. isExec needs at least
            ' SensorCmdCount entries, or indexing throws and the method returns -9.
            For i = 0 To SensorCmdCount - 1
                data &= g_ClsStringHandler.Bool2OneZero(isExec(i))
            Next i
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' The reply uses the same one-character-per-sensor flags and the same inverted 1/0
            ' mapping as ZeroCalibrationCheck.
            For i = 1 To SensorCmdCount
                If retStr.Substring(10 + (i - 1), 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf retStr.Substring(10 + (i - 1), 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function GasCalibrationCheck() As Integer

    End Function

    Public Overrides Function SerialNumberRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            ' The field is cleared first, so a failed or thrown exchange leaves Nothing rather
            ' than a stale number.
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            subCmd = "R"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' A blank 20-character field is stored as 20 dashes instead of spaces.
            If retStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(10, 20)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IN"
            subCmd = "W"
            ' PadRight fills the number to 20 characters but does not cut longer input, and the
            ' echo check compares the full padded length.
            data = sno.PadRight(20)
            retStr = ""
            i = 1
            While (True)
                rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
                If rtn <> 0 Then Return rtn
                ' The loop resends until the instrument's echo matches the data. With MaxRetry 3,
                ' the command is sent at most 4 times before -5 is returned, and each send also
                ' has its own inner retries.
                If data = retStr.Substring(10, data.Length) Then Exit While
                If i > g_Setting.MaxRetry Then Return -5
                i = i + 1
            End While
            ' The echoed field becomes the cached Read value, not the argument.
            m_SerialNumber.Read = retStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ManufactureNumberRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "HN"
            subCmd = "R"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' Unlike SerialNumberRead, a blank field is stored as spaces with no substitution.
            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ManufactureNumberWrite(ByVal sno As String) As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim i, rtn As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "HN"
            subCmd = "W"
            data = sno.PadRight(20)
            retStr = ""
            i = 1
            While (True)
                rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
                If rtn <> 0 Then Return rtn
                ' This is the same echo-and-resend loop as SerialNumberWrite; it returns -5 once
                ' the attempt count passes MaxRetry.
                If data = retStr.Substring(10, data.Length) Then Exit While
                If i > g_Setting.MaxRetry Then Return -5 'error
                i = i + 1
            End While
            m_ManufactureNumber.Read = retStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function StationIDRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim rtn As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "XS"
            subCmd = "R"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' The station ID is a fixed 16-character field that starts at index 10.
            m_Station = retStr.Substring(10, 16)
            Return 0
        Catch ex As Exception
            ' This is the only method in this part that logs the exception before returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overloads Function StationIDRead(ByVal current As Boolean) As Integer

    End Function

    Public Overrides Function StationIDWrite(ByVal lst() As String) As Integer

    End Function

    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim rtn As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "XS"
            subCmd = "W"
            ' The station ID is padded with spaces to the 16-character field; longer text is sent
            ' whole.
            data = Station.PadRight(16, " ")
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' The 16 characters of the reply replace m_Station. No echo comparison is made, unlike
            ' the number writes.
            m_Station = retStr.Substring(10, 16)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function UserIDRead() As Integer
        Dim cmd, subCmd, data, retStr As String
        Dim rtn As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "XZ"
            subCmd = "R"
            data = ""
            retStr = ""
            rtn = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, Chr(&H4), retStr)
            If rtn <> 0 Then Return rtn
            ' The user ID uses the XZ command and the same 16-character layout as the station ID.
            m_User = retStr.Substring(10, 16)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Function UserIDRead(ByVal current As Boolean) As Integer

    End Function

    Public Overrides Function UserIDWrite(ByVal lst() As String) As Integer

    End Function

#End Region

End Class
