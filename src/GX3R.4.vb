' Implements the device's text command set for zero and gas calibration, parts dates, serial,
' manufacture and IRM numbers, user and station ID lists, SPE number, language and LCD backlight
' time. Each method sets the instance timeout, builds a two-letter command with a R, W or C flag
' and a payload, and exchanges it through MakeCmdStrAndSendCmdStr, which fills RcvStr. Replies are
' cut into fixed-width fields starting at index 10, and the results go into m_ fields that the
' properties expose. A result other than RCV_OK is passed back unchanged, any exception becomes
' SYSTEM_ERROR, and success returns 0. GasCalibrationWrite2 records which sensors it sent, and
' GasCalibrationCheck relies on those flags, so within one calibration the write must come first.
Imports DockingE2.BaseCommunication
Imports DockingE2.General
Imports System.Management


Partial Public Class GX3R
    Inherits BaseDevice



    ''' <summary>
    ''' Sends SZ with flag C and an empty payload, then reads one status character per sensor. A "1"
    ''' sets SensorIsOK to 0 and a "0" sets it to 1; any other character leaves that entry as it
    ''' was. For example, with SensorCmdCount 3 and the characters "101" after index 10, the entries
    ''' become 0, 1, 0.
    ''' </summary>
    Public Overrides Function ZeroCalibrationCheck() As Integer
        Try
            ' m_CommTimeOut is instance state shared by every command here, so each method sets it
            ' again before sending rather than relying on what the previous command left.
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "SZ", Flg As String = "C", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            ' Communication failures are returned as their own code instead of 0, so callers can
            ' tell them apart from SYSTEM_ERROR.
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            For i As Integer = 1 To SensorCmdCount
                ' The loop counter is 1-based, so sensor i-1's flag sits at 10+i-1. If the reply
                ' is shorter than 10+SensorCmdCount, Substring throws and the method returns
                ' SYSTEM_ERROR, with the earlier sensors already updated.
                If RcvStr.Substring(10 + (i - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf RcvStr.Substring(10 + (i - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    Public Overrides Function GasCalibrationWrite(isExec() As Boolean) As Integer
    End Function
    ''' <summary>
    ''' Payload layout is the cradle serial number padded to 20 characters, then one comma-separated
    ''' 8-character field per sensor. A value of -1 means the sensor is skipped and is sent as eight
    ''' asterisks. For two sensors holding -1 and a real value, this gives serial(20) &amp; ","
    ''' &amp; "********" &amp; "," &amp; formatted value.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "S2", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            Dim sWrk As String, TempStr2 As String, w As String

            SndStr = Cradle.SerialNumber.Read.PadRight(20)
            TempStr2 = ""
            w = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Skipped sensors leave m_SDMMailCal and m_SDMCal untouched, so flags set by an
                ' earlier call are not cleared here.
                If sensorValue(i) = -1 Then
                    TempStr2 = TempStr2 & w & "*".PadRight(8, "*"c)
                Else
                    ' The formatter receives the sensor's decimal point setting from m_Point and a
                    ' width of 8.
                    sWrk = mdlCalibrationStation.g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                    TempStr2 = TempStr2 & w & sWrk
                    ' The flag and applied value are recorded only when the formatter returned
                    ' something other than exactly five asterisks. GasCalibrationCheck later reads
                    ' the Yes flag to decide PASS.
                    If sWrk <> "*****" Then
                        m_SDMMailCal(i).Yes = True
                        m_SDMCal(i).Applied = sensorValue(i)
                    End If
                End If
                ' w starts empty so the first sensor field gets no leading comma. It is a comma
                ' for every later field.
                w = ","
            Next
            ' After at least one loop pass w is ",", which separates the serial block from the
            ' sensor fields. With SensorCmdCount 0 the serial is sent alone.
            SndStr = SndStr & w & TempStr2
            ' Unlike the identity writes below, the reply is not compared with the payload and
            ' there is no retry.
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Reads the gas calibration result with S2 and flag C, using the same one-character-per-sensor
    ''' layout as ZeroCalibrationCheck, but it writes m_GasCalibration and also sets each sensor's
    ''' PassFail.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "S2", Flg As String = "C", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            For i As Integer = 1 To SensorCmdCount
                ' "1" is a failed sensor (SensorIsOK 0, as the zero check and frmMain read it), "0" a
                ' passed one.
                If RcvStr.Substring(10 + (i - 1), 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                    ' A failed sensor becomes UNFITTED whether or not GasCalibrationWrite2 flagged
                    ' it.
                    m_SDMMailCal(i - 1).PassFail = EnumPassFail.UNFITTED
                ElseIf RcvStr.Substring(10 + (i - 1), 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                    ' Only sensors that GasCalibrationWrite2 flagged are marked PASS, so Write2 must
                    ' run before this check in the same calibration. Otherwise a passed sensor keeps
                    ' its earlier PassFail.
                    If m_SDMMailCal(i - 1).Yes = True Then
                        m_SDMMailCal(i - 1).PassFail = EnumPassFail.PASS
                    End If
                End If
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored calibration block: five 20-character SDM serial fields and nine 8-character
    ''' values, each field followed by one separator character. The first serial is taken at index
    ''' 10 before the string is re-based; all later offsets are relative to index 10.
    ''' </summary>
    Public Overrides Function GasCalibrationRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "S2", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_GasCalibration.SDMsno(0) = RcvStr.Substring(10, 20).Trim

            ' After this line the offsets count from the payload start. Serial 0 covers 0-19,
            ' separator 20, value 0 covers 21-28, separator 29, value 1 covers 30-37, separator
            ' 38, serial 1 covers 39-58, and the pattern continues in steps of 21 for serials and
            ' 9 for values.
            RcvStr = RcvStr.Substring(10)

            Dim sWrk As String
            sWrk = RcvStr.Substring(21, 8).Trim
            ' Values 0 to 7 are handed to CSngComma with "&H" prefixed, so a trimmed field such as
            ' "1A" is passed as "&H1A", a hexadecimal literal.
            m_GasCalibration.Read.SensorValue(0) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            sWrk = RcvStr.Substring(30, 8).Trim
            m_GasCalibration.Read.SensorValue(1) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            m_GasCalibration.SDMsno(1) = RcvStr.Substring(39, 20).Trim

            sWrk = RcvStr.Substring(60, 8).Trim
            m_GasCalibration.Read.SensorValue(2) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            m_GasCalibration.SDMsno(2) = RcvStr.Substring(69, 20).Trim

            sWrk = RcvStr.Substring(90, 8).Trim
            m_GasCalibration.Read.SensorValue(3) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            sWrk = RcvStr.Substring(99, 8).Trim
            m_GasCalibration.Read.SensorValue(4) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            m_GasCalibration.SDMsno(3) = RcvStr.Substring(108, 20).Trim

            sWrk = RcvStr.Substring(129, 8).Trim
            m_GasCalibration.Read.SensorValue(5) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            sWrk = RcvStr.Substring(138, 8).Trim
            m_GasCalibration.Read.SensorValue(6) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            m_GasCalibration.SDMsno(4) = RcvStr.Substring(147, 20).Trim

            sWrk = RcvStr.Substring(168, 8).Trim
            m_GasCalibration.Read.SensorValue(7) = mdlCalibrationStation.CSngComma("&H" & sWrk)

            ' Value 8 at 177-184 is passed without the "&H" prefix. A leading "+" is removed first
            ' and a "-" is kept, so "+12.5" is passed as "12.5". If the trimmed field is empty,
            ' Substring(0, 1) throws and the method returns SYSTEM_ERROR.
            sWrk = RcvStr.Substring(177, 8).Trim
            If sWrk.Substring(0, 1) = "+" Then

                sWrk = sWrk.Substring(1)
            End If
            m_GasCalibration.Read.SensorValue(8) = mdlCalibrationStation.CSngComma(sWrk)
            Return 0
        Catch ex As Exception
            ' Unlike most methods in this class, this one logs the message and stack trace before
            ' returning SYSTEM_ERROR. A reply shorter than 185 characters after the header ends up
            ' here.
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Returns the entry filled by PartsDateRead or PartsDateWrite. An index outside m_PartsDate
    ''' throws.
    ''' </summary>
    Public ReadOnly Property PartsDate(ByVal Index As Integer) As String
        Get
            Return m_PartsDate(Index)
        End Get
    End Property

    ''' <summary>
    ''' All six entries are cleared before sending, so any failure leaves Nothing instead of values
    ''' from an earlier read. Each 6-character field is followed by one separator, which gives a
    ''' stride of 7. For example, entry 2 is read from index 24 to 29.
    ''' </summary>
    Public Function PartsDateRead() As Integer
        Try
            For i As Integer = 0 To 6 - 1
                m_PartsDate(i) = Nothing
            Next
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "W9", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            For i As Integer = 0 To 6 - 1
                m_PartsDate(i) = RcvStr.Substring(10 + i * 7, 6)
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function
    ''' <summary>
    ''' Joins the first six entries of dat with commas and sends them with W9. dat needs at least
    ''' six elements, otherwise the exception becomes SYSTEM_ERROR. Entries are not padded, so the
    ''' stride-7 parse at the end lines up with the reply only when every entry is six characters
    ''' long.
    ''' </summary>
    Public Function PartsDateWrite(ByVal dat() As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "W9", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = ""
            Dim iRetry As Integer = 1, w As String = ""
            For i As Integer = 0 To 6 - 1
                SndStr = SndStr & w & dat(i)
                w = ","
            Next
RETRY:
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            ' The device echoes the payload after index 10. A mismatch resends the command. iRetry
            ' starts at 1, so with MaxRetry 2 the command goes out up to three times before
            ' CHECK_SUM_ERROR. Communication errors return at once without a retry. A reply
            ' shorter than the payload makes Substring throw, which gives SYSTEM_ERROR.
            If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                Else
                    iRetry = iRetry + 1
                    GoTo RETRY
                End If
            End If
            ' The stored dates come from the device's echo, not from dat.
            For i As Integer = 0 To 6 - 1
                m_PartsDate(i) = RcvStr.Substring(10 + i * 7, 6)
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function

    ''' <summary>
    ''' Clears the stored number first, so a failed read leaves Nothing. An all-blank 20-character
    ''' field is stored as twenty dashes. Any other field is kept with its padding and not trimmed.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "IN", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            If RcvStr.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = RcvStr.Substring(10, 20)
            End If
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function

    ''' <summary>
    ''' PadRight only lengthens, so a serial longer than 20 characters is sent whole and compared
    ''' over its full length, but only the first 20 echoed characters are stored.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(sno As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "IN", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = sno.PadRight(20)
            Dim iRetry As Integer = 1
RETRY:
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                Else
                    iRetry = iRetry + 1
                    GoTo RETRY
                End If
            End If
            ' The echoed 20 characters are stored untrimmed, as SerialNumberRead stores them, but
            ' a blank number is not turned into dashes.
            m_SerialNumber.Read = RcvStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function

    ''' <summary>
    ''' Same 20-character field as SerialNumberRead, but it uses HN and has no dash placeholder for
    ''' a blank value.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer
        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "HN", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_ManufactureNumber.Read = RcvStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pad, send, echo compare and retry steps as SerialNumberWrite, using HN. It
    ''' stores the echoed 20 characters.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(sno As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "HN", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = sno.PadRight(20)
            Dim iRetry As Integer = 1
RETRY:
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                Else
                    iRetry = iRetry + 1
                    GoTo RETRY
                End If
            End If
            m_ManufactureNumber.Read = RcvStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    Public ReadOnly Property IRMno() As String
        Get
            Return m_IRMno
        End Get
    End Property

    ''' <summary>
    ''' Clears m_IRMno first so a failure leaves Nothing. The 20-character WG field is stored
    ''' untrimmed.
    ''' </summary>
    Public Function IRMnoRead() As Integer
        Try
            m_IRMno = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "WG", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_IRMno = RcvStr.Substring(10, 20)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Sends one XZ request per slot, 128 in total, and each reply fills one entry of
    ''' m_UserID.Read.List, which must hold at least 128 entries. The reply carries the 2-character
    ''' slot number at 10-11 and a separator at 12, so the 16-character name starts at 13. The first
    ''' communication error ends the loop, leaving earlier slots new and later slots from before.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XZ", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = ""
            RcvStr = ""
            For i As Integer = 0 To 128 - 1
                ' The slot number is sent as two uppercase hex digits: 10 gives "A", padded to
                ' "0A", and 127 gives "7F".
                SndStr = Hex(i).PadLeft(2, "0")
                iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
                If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
                m_UserID.Read.List(i) = RcvStr.Substring(13, 16)
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Asks for the current user by sending "**" in place of a slot number and stores the
    ''' 16-character name in m_User. The Boolean parameter only separates this overload from the
    ''' list read.
    ''' </summary>
    Public Overloads Function UserIDRead(current As Boolean) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XZ", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = "**"
            RcvStr = ""
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_User = RcvStr.Substring(13, 16)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Writes each list entry to the slot matching its index as "NN," plus the name padded to 16.
    ''' For example, index 3 with "ABC" sends "03,ABC" followed by 13 spaces. iRetry is reset to 1
    ''' for every entry, so each slot gets its own retry allowance. The echoed name is copied into
    ''' the read list, which keeps it equal to what the device confirmed.
    ''' </summary>
    Public Overrides Function UserIDWrite(lst() As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XZ", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = ""
            Dim iRetry As Integer
            For i As Integer = 0 To lst.Length - 1
                SndStr = Hex(i).PadLeft(2, "0") & "," & lst(i).PadRight(16)
                iRetry = 1
RETRY:
                iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
                If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
                If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                    If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                        Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                    Else
                        iRetry = iRetry + 1
                        GoTo RETRY
                    End If
                End If
                m_UserID.Read.List(i) = RcvStr.Substring(13, 16)
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Sets the current user through slot "**". There is no echo compare or retry; m_User takes the
    ''' name field from the reply.
    ''' </summary>
    Public Overloads Function UserIDWrite(user As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XZ", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = "**" & "," & user.PadRight(16, " ")
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_User = RcvStr.Substring(13, 16)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Same 128-slot loop as UserIDRead, using XS and m_StationID. RcvStr is cleared before each
    ''' request, and exceptions are logged before SYSTEM_ERROR is returned.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XS", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = ""
            RcvStr = ""
            For i As Integer = 0 To 128 - 1
                SndStr = Hex(i).PadLeft(2, "0")
                RcvStr = ""
                iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
                If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
                m_StationID.Read.List(i) = RcvStr.Substring(13, 16)
            Next
            Return 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Reads the current station through slot "**" into m_Station. The Boolean only selects this
    ''' overload.
    ''' </summary>
    Public Overloads Function StationIDRead(current As Boolean) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XS", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = "**"
            RcvStr = ""
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_Station = RcvStr.Substring(13, 16)
            Return 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Follows the same per-slot format, echo check and per-entry retry as the list UserIDWrite,
    ''' using XS, and it fills m_StationID.Read.List.
    ''' </summary>
    Public Overrides Function StationIDWrite(lst() As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XS", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = ""
            Dim iRetry As Integer
            For i As Integer = 0 To lst.Length - 1
                SndStr = Hex(i).PadLeft(2, "0") & "," & lst(i).PadRight(16)
                iRetry = 1
RETRY:
                iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
                If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
                If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                    If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                        Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                    Else
                        iRetry = iRetry + 1
                        GoTo RETRY
                    End If
                End If
                m_StationID.Read.List(i) = RcvStr.Substring(13, 16)
            Next
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Sets the current station through slot "**" without an echo compare or retry, then stores the
    ''' reply's name field in m_Station.
    ''' </summary>
    Public Overloads Function StationIDWrite(Station As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XS", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = "**" & "," & Station.PadRight(16, " ")
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_Station = RcvStr.Substring(13, 16)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    Public ReadOnly Property SPENo() As StructureCommandResponse9
        Get
            Return m_SPENo
        End Get
    End Property

    ''' <summary>
    ''' The SPE number is a 10-character field and is stored trimmed, unlike the 20-character serial
    ''' fields.
    ''' </summary>
    Public Function SPENoRead() As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "BS", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_SPENo.Read = RcvStr.Substring(10, 10).Trim
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Pads the value to 10 characters and sends it with BS. The reply is not compared; the trimmed
    ''' 10-character field from the reply becomes m_SPENo.Read.
    ''' </summary>
    Public Function SPENoWrite(speno As String) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "BS", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = speno.PadRight(10, " ")
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_SPENo.Read = RcvStr.Substring(10, 10).Trim
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Clears the value first. The single character at index 10 is stored only if IsNumeric accepts
    ''' it. Otherwise Read stays Nothing and the method still returns 0.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer
        Try
            m_language.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "UJ", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            If IsNumeric(RcvStr.Substring(10, 1)) Then

                m_language.Read = RcvStr.Substring(10, 1)
            End If
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function
    ''' <summary>
    ''' SndStr = language converts the Integer to its decimal text, so 3 is sent as "3". The echo is
    ''' compared over the length of that text.
    ''' </summary>
    Public Overrides Function LanguageWrite(language As Integer) As Integer
        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "UJ", Flg As String = "W", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            SndStr = language
            Dim iRetry As Integer = 1
RETRY:
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            If SndStr <> RcvStr.Substring(10, SndStr.Length) Then
                If iRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return mdlCalibrationStation.EnumErrorCode.CHECK_SUM_ERROR
                Else
                    iRetry = iRetry + 1
                    GoTo RETRY
                End If
            End If
            ' Only one character is stored, the same width that LanguageRead uses.
            m_language.Read = RcvStr.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try

    End Function

    ''' <summary>
    ''' Clears the value, then stores the two characters after index 10 with "&amp;H" in front. For
    ''' example, "1E" is stored as "&amp;H1E", so the field is kept as a hexadecimal literal.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            m_LCDBacklightTime.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim CmdID As String = "XT", Flg As String = "R", SndStr As String = "", RcvStr As String = "", iRtn As Integer
            iRtn = MakeCmdStrAndSendCmdStr(CmdID, Flg, SndStr, ChrW(4), RcvStr, 10, "02")
            If iRtn <> mdlCalibrationStation.EnumErrorCode.RCV_OK Then Return iRtn
            m_LCDBacklightTime.Read = "&H" & RcvStr.Substring(10, 2)
            Return 0
        Catch ex As Exception
            Return EnumErrorCode.SYSTEM_ERROR
        End Try
    End Function

End Class
