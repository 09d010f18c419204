' Adds to the partial sereis03 class the device commands for station and user IDs, date and time,
' the FirstAlarm, SecondAlarm, STELAlarm and TWAAlarm sensor values, the AutoCALDensity values,
' two alarm-pattern settings and AutoStopTime. Each method sets the shared m_CommTimeOut from
' g_Setting.TimeOutA and builds a two-letter command with an "R" or "W" action. It hands that to
' MakeCmdStrAndSendCmdStr, which fills the reply string, and the payload in the reply is read from
' character offset 10. Most write methods confirm the write by comparing the reply at that offset
' with what was sent, resending until it matches or the retry limit passes, then parse that same
' reply into the matching Read field so the cache holds what the device echoed. A nonzero result
' from the send helper is returned unchanged, a failed echo check returns -5, any exception
' (including a reply too short to slice) returns -9, and 0 means success.
Imports System.Data.OleDb
Imports SubSystem.SerialPortProgram
Partial Public Class sereis03
    Inherits BaseDevice

#Region " constant "

#End Region

#Region " enumeration "

#End Region

#Region " structure "

#End Region

#Region " member variable "
#End Region

#Region " constructor and destructor "
#End Region

#Region " private function "
#End Region

#Region " protected function and sub "
#End Region

#Region " public function and sub "
#Region " IDevice Members "
    'メーカー
    'public interface
    Public Overloads Overrides Function StationIDWrite(ByVal lst() As String) As Integer
        ' Writes each entry of lst to the device as its own indexed record and caches the echoed
        ' names in m_StationID.Read.List, which must have at least lst.Length slots. An empty
        ' array sends nothing and returns 0. The first failing send result or failed echo check
        ' ends the loop, so earlier entries stay written and later ones are not sent.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "XS"
            Dim action As String = "W"
            Dim responseText As String = ""
            For i As Integer = 0 To lst.Length - 1
                ' Record index in four hex digits, a comma, then the name padded to 16; for i = 10
                ' and the name "A" this gives "000A,A" plus 15 spaces, 21 characters. A name
                ' longer than 16 is not cut, so the record grows.
                Dim Send As String = Hex(i).PadLeft(4, "0"c) & "," & lst(i).PadRight(16)
                Dim retryCount As Integer = 1
                While True
                    ' responseText is filled by the call and reused across records and attempts.
                    Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), responseText, 10, "02")
                    If res <> 0 Then Return res
                    ' The write counts as accepted only when the reply from offset 10 repeats the
                    ' record exactly.
                    If Send = responseText.Substring(10, Send.Length) Then Exit While
                    ' retryCount starts at 1 and is tested before it is incremented, so the
                    ' command is sent at most MaxRetry + 1 times: with MaxRetry = 2 the third
                    ' mismatch returns -5, and with MaxRetry = 0 the first one does.
                    If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                    retryCount += 1
                End While
                ' Offset 15 skips the 10-character reply header and the five-character index
                ' prefix such as "000A,", leaving the 16-character name as the device echoed it.
                m_StationID.Read.List(i) = responseText.Substring(15, 16)
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overloads Function StationIDWrite(ByVal Station As String) As Integer
        ' Sends one station name padded to 16 characters with the same XS write command, but with
        ' no index and no echo check, and stores the device's 16-character reply field in
        ' m_Station instead of the list cache.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "XS"
            Dim action As String = "W"
            Dim send As String = Station.PadRight(16, " "c)
            Dim receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, send, ChrW(4), receive, 10, "02")
            If res <> 0 Then Return res
            m_Station = receive.Substring(10, 16)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    'USER1
    'public interface
    Public Overrides Function UserIDRead() As Integer
        ' Reads the 16-character user field into m_User; a reply shorter than 26 characters makes
        ' Substring throw, which returns -9.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "XZ"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            m_User = Receive.Substring(10, 16)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overloads Overrides Function UserIDWrite(ByVal lst() As String) As Integer
        ' Same indexed-record scheme, echo check and retry limit as the list overload of
        ' StationIDWrite, using the XZ command and caching into m_UserID.Read.List.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "XZ"
            Dim action As String = "W"
            Dim responseText As String = ""
            For i As Integer = 0 To lst.Length - 1
                Dim Send As String = Hex(i).PadLeft(4, "0"c) & "," & lst(i).PadRight(16)
                Dim retryCount As Integer = 1
                While True
                    Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), responseText, 10, "02")
                    If res <> 0 Then Return res
                    If Send = responseText.Substring(10, Send.Length) Then Exit While
                    If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                    retryCount += 1
                End While
                m_UserID.Read.List(i) = responseText.Substring(15, 16)
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overloads Function UserIDWrite(ByVal user As String) As Integer
        ' Single-value XZ write with no echo check; the reply field lands in m_User, the same
        ' field UserIDRead fills, so either call leaves the latest device value there.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "XZ"
            Dim action As String = "W"
            Dim send As String = user.PadRight(16, " "c)
            Dim receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, send, ChrW(4), receive, 10, "02")
            If res <> 0 Then Return res
            m_User = receive.Substring(10, 16)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'DATE AND TIME
    Public Overrides Function DateTimeRead() As Integer
        Try
            ' Preset so that on any failure after this point m_DateTime.Read holds this fixed date
            ' rather than an earlier reading.
            m_DateTime.Read = #4/1/2000#
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "HC"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            ' Twelve digits start at offset 10, two each for year, month, day, hour, minute and
            ' second, matching the pattern the converter expects.
            Dim dateTimeString As String = Receive.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(dateTimeString)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DateTimeWrite(ByVal dateTimeData As System.DateTime) As Integer
        Try
            ' m_DateTime.Write is reset to its default; the value the device reports back is
            ' stored in m_DateTime.Read, not in Write.
            m_DateTime.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "HC"
            Dim action As String = "W"
            ' This pattern yields 12 digits with a two-digit year, the same layout the reply is
            ' parsed with; no echo comparison is made.
            Dim Send As String = Format(dateTimeData, "yyMMddHHmmss")
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            Dim dateTimeString As String = Receive.Substring(10, 12)
            m_DateTime.Read = yyMMddHHmmss2DateTime(dateTimeString)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'FIRST ALARM
    'public interface
    Public Overrides Function FirstAlarmRead() As Integer
        ' Reads one value per sensor for the A1 command. Reply fields are five characters wide at
        ' a six-character stride (value plus one separator), so sensor i, counted from 1, starts
        ' at 10 + (i - 1) * 6; sensor 3 starts at offset 22.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "A1"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim s As String
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")

            If res <> 0 Then Return res

            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                ' Conversion uses the matching m_Point.Read.Point entry, so whatever that cache
                ' holds at call time shapes the stored value.
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Builds one comma-separated payload for all SensorCmdCount sensors, so sensorValue needs at
    ''' least that many elements; with 4 sensors the payload is four five-character fields and three
    ''' commas, 23 characters.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "A1"
            Dim command As String = "W"
            Dim Send As String = ""
            Dim SendTemp As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim s As String
                s = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                ' SendTemp is empty for the first field and a comma afterwards, which puts
                ' separators only between fields.
                Send += SendTemp + s.PadLeft(5, " "c)
                SendTemp = ","
            Next i
            Dim Receive As String = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, command, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                ' Same echo check and MaxRetry + 1 attempt limit as the ID writes, applied to the
                ' whole payload at once.
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While

            'GETTING
            Dim ss As String
            ' Parses the echoed reply with the read layout, so m_FirstAlarm.Read reflects what the
            ' device accepted without a separate read call.
            For i As Integer = 1 To SensorCmdCount
                ss = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'SECOND ALARM
    'public interface
    Public Overrides Function SecondAlarmRead() As Integer
        ' A2 counterpart of FirstAlarmRead; values go to m_SecondAlarm.Read.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "A2"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            Dim s As String
            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        ' A2 counterpart of FirstAlarmWrite; on success m_SecondAlarm.Read is refreshed from the
        ' echo.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "A2"
            Dim command As String = "W"
            Dim Send As String = ""
            Dim SendTemp As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim s As String
                s = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                Send += SendTemp + s.PadLeft(5, " "c)
                SendTemp = ","
            Next i
            Dim Receive As String = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, command, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While

            'GETTING
            Dim ss As String
            For i As Integer = 1 To SensorCmdCount
                ss = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    'STEL ALARM
    'public interface
    Public Overrides Function STELAlarmRead() As Integer
        ' AS command with the same five-character fields at a six-character stride, stored in
        ' m_STELAlarm.Read.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AS"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            Dim s As String

            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        ' AS write with the same payload build, echo check and read-back, into m_STELAlarm.Read.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AS"
            Dim command As String = "W"
            Dim Send As String = ""
            Dim SendTemp As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim s As String
                s = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                Send += SendTemp + s.PadLeft(5, " "c)
                SendTemp = ","
            Next i
            Dim Receive As String = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, command, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While

            'GETTING
            Dim ss As String
            For i As Integer = 1 To SensorCmdCount
                ss = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'TWA ALARM
    'public interface
    Public Overrides Function TWAAlarmRead() As Integer
        ' AW command read into m_TWAAlarm.Read using the shared field layout.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AW"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res

            Dim s As String
            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        ' Same build, echo check and read-back as the other alarm writes, targeting
        ' m_TWAAlarm.Read.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AW"
            Dim command As String = "W"
            Dim Send As String = ""
            Dim SendTemp As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim s As String
                s = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                Send += SendTemp + s.PadLeft(5, " "c)
                SendTemp = ","
            Next i
            Dim Receive As String = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, command, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While

            'GETTING
            Dim ss As String
            For i As Integer = 1 To SensorCmdCount
                ss = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, ss, m_Point.Read.Point(i - 1))
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    'AutoCAL BASE GAS DENSITY
    'public interface
    Public Overrides Function AutoCALDensityRead() As Integer
        ' SA command read into m_AutoCALDensity.Read with the same field layout.
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "SA"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            Dim s As String
            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "SA"
            Dim command As String = "W"
            Dim Send As String = ""
            Dim SendTemp As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Unlike the alarm writes, the formatter output is appended without PadLeft, so
                ' each field is as wide as GasValueAtFormatSendPoint returns; the echo check
                ' covers Send.Length, while the read-back below still takes five characters at a
                ' six-character stride.
                Send += SendTemp + g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 5)
                SendTemp = ","
            Next i
            Dim Receive As String = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, command, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While

            'GETTING
            Dim s As String
            For i As Integer = 1 To SensorCmdCount
                s = Receive.Substring(10 + (i - 1) * 6, 5).Trim
                m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, s, m_Point.Read.Point(i - 1))
            Next i
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    Public Overrides Function AlarmPatternRead() As Integer
        Dim Send As String
        Dim Receive As String
        Try
            ' Reset first so that a failed call, or a reply whose character at offset 10 has code
            ' 6, leaves 0.
            m_AlarmPattern.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AP"
            Dim action As String = "R"
            Send = ""
            Receive = ""

            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            ' Only one character is read; a non-digit there makes CInt throw and the method return
            ' -9.
            If Receive.Substring(10, 1) <> ChrW(6) Then
                m_AlarmPattern.Read = CInt(Receive.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
        Dim Send As String
        Dim Receive As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AP"
            Dim action As String = "W"
            ' isOn becomes its decimal text, e.g. 1 gives "1"; a value of 10 or more sends two or
            ' more characters, and all of them are echo-checked.
            Send = CStr(isOn)
            Receive = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While
            ' Only the first echoed character is stored, so for isOn = 12 the cached value is 1.
            m_AlarmPattern.Read = CInt(Receive.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Returns the AU value cached by AlarmPattern2ndRead and AlarmPattern2ndWrite.
    ''' </summary>
    Public ReadOnly Property AlarmPattern2() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_AlarmPattern2
        End Get
    End Property
    Public Function AlarmPattern2ndRead() As Integer
        Dim Send As String
        Dim Receive As String
        Try
            ' Same reset and code-6 check as AlarmPatternRead, for the AU command and
            ' m_AlarmPattern2.
            m_AlarmPattern2.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AU"
            Dim action As String = "R"
            Send = ""
            Receive = ""

            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            If Receive.Substring(10, 1) <> ChrW(6) Then
                m_AlarmPattern2.Read = CInt(Receive.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function AlarmPattern2ndWrite(ByVal isOn As Integer) As Integer
        Dim Send As String
        Dim Receive As String
        Try
            ' Same decimal-text encoding, echo check and one-character read-back as
            ' AlarmPatternWrite, stored in m_AlarmPattern2.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AU"
            Dim action As String = "W"
            Send = CStr(isOn)
            Receive = ""
            Dim retryCount As Integer = 1
            Dim res As Integer
            While True
                res = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
                If res <> 0 Then Return res
                If Send = Receive.Substring(10, Send.Length) Then Exit While
                If retryCount > g_Setting.MaxRetry Then Return -5  'error;
                retryCount += 1
            End While
            m_AlarmPattern2.Read = CInt(Receive.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function AutoStopTimeRead() As Integer
        Try
            ' Reset to 0 so a failed read leaves 0 rather than the previous value.
            m_AutoStopTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim commandforText As String = "AI"
            Dim action As String = "R"
            Dim Send As String = ""
            Dim Receive As String = ""
            Dim res As Integer = MakeCmdStrAndSendCmdStr(commandforText, action, Send, ChrW(4), Receive, 10, "02")
            If res <> 0 Then Return res
            ' Two hex digits at offset 10 are parsed through the "&H" prefix, e.g. "1E" gives 30,
            ' so results range from 0 to 255; non-hex text throws and returns -9.
            m_AutoStopTime.Read = CInt("&H" & Receive.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


#End Region
#End Region

#Region " base property "
#End Region

End Class
