' Drives one docking cradle over a serial port with a framed text command protocol, and watches
' the instrument placed in it. Every command method builds its request through
' MakeCmdStrAndSendCmdStr, which frames, checksums, sends, checks and retries the exchange. Most
' methods then cut their field out of the reply at a fixed data offset into an m_ result field.
' The constructor reads the cradle and starts a background Polling thread. While m_Polling is True
' that thread runs ConfirmCommPort and CradleCheck at each inquiry interval; while it is False it
' carries out the Download, GoOff, Reload or ClearLogs action requested through the docked
' device's Status. CradleCheck compares the slot state and the instrument serial number with the
' device already attached, to decide whether to attach, replace, finish a download or detach, and
' it counts consecutive failures toward an error status.
Imports System.IO.Ports
Imports System.Management
Imports System.Threading
Imports Microsoft.Win32
Imports DockingE2.General

''' <summary>
''' Each instance handles the one port passed to its constructor and runs its own polling thread,
''' which calls the command methods below and reads the result fields they fill.
''' </summary>
Public Class CradleGX2012
    Inherits BaseCradle


    ' Frame characters, slot states of the RC reply, and the result codes of
    ' MakeCmdStrAndSendCmdStr (the codes the other cradle classes return).
    Private Const cSTX As String = STX
    ''' <summary>
    ''' ChechSum sums the reply only up to the first ETX, so the two checksum characters and the
    ''' terminator must follow it.
    ''' </summary>
    Private Const cETX As Char = ETX
    Private Const cSeparater As String = COMMA
    Private Const cNAK As Char = NAK
    Private Const cAck As Char = ACK
    ''' <summary>
    ''' Compared with the trimmed seven characters that DeviceConnectionConfirmRead stores;
    ''' CradleCheck takes any other slot text to mean an instrument is docked.
    ''' </summary>
    Private Const cNOTUSED As String = "NOTUSED"
    Private Const cBUSY As String = "BUSY"
    ''' <summary>
    ''' 0 means success. Any other value SendCommand returns passes through unchanged and is
    ''' reported as a COM error.
    ''' </summary>
    Private Const E_TMOUT As Integer = -1
    Private Const E_ChkSum As Integer = -2
    Private Const E_RSPNS As Integer = -3
    Private Const E_HEADER As Integer = -4
    Private Const E_BUSY As Integer = -5
    Private Const E_EXCEPTION As Integer = -9

    ''' <summary>
    ''' Levels of frmMain.WriteLogList: 1 is always listed, 2 (communication) only in the debug list mode.
    ''' </summary>
    Private Enum LOG_CODE As Short
        LOG_TYPE_CRADLE_OK = 1
        LOG_TYPE_COMMUNICATION = 2
    End Enum

    ' Commandsets
    '   200913  Old
    '   201006  SerialNumber length

    Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_Model = "SDM-2012"
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")

        ' ReadCradle runs once before polling starts. Polling calls it again whenever
        ' SerialNumber, RomNumber or SUMValue still reads Nothing.
        ReadCradle()

        m_Cnt = m_Cnt + 1

        m_SolenoidCount = 2 ' Default 
        ' m_Polling must be True before the thread starts, otherwise the first pass would take the
        ' device-action branch instead of the periodic inquiry.
        m_Polling = True

        m_PollingThread = New Thread(AddressOf Polling)
        ' A background thread does not keep the process alive once the foreground threads end; the
        ' polling loop itself never exits on its own.
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & m_Address
        m_PollingThread.Start()
    End Sub

    ''' <summary>
    ''' Frames one command, sends it and checks the reply, making up to g_Setting.MaxRetry attempts.
    ''' The request is STX, channel 00, sub-channel 01, the command, separator, sub-command,
    ''' separator, data and ETX, followed by CalculateSum over all of that and then endStr. It
    ''' returns 0 with retStr holding the full reply, returns E_BUSY at once, or returns the code of
    ''' the last attempt, which is also logged in words. retStr is cleared before each attempt, so
    ''' after a failure it holds only the last reply.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) _
            As Integer
        Dim cmdStr As String, cnt As Integer, ret As Integer, retString As String
        Dim channel As String = "00"
        Dim subChannel As String = "01"

        ' Example: with cmd RC, sub-command R, empty data and a one-character separator, the body
        ' is STX, 0001RC,R, and ETX. The data field therefore starts at index 10, the offset every
        ' reply parser below uses.
        cmdStr = cSTX & channel & subChannel & cmd & CSeparater & subcmd & CSeparater & data & cETX
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        ' If MaxRetry is below 1 the loop never runs. In that case ret keeps its default 0, and
        ' the method logs the Case Else text and returns 0 without sending anything.
        For cnt = 1 To g_Setting.MaxRetry
            If cnt > 1 Then g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_COMMUNICATION, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") ]")
            retStr = ""
            ' Sends a command string
            g_MainForm.SetPortSignal = True
            ' SetPortSignal is held True only while this send is in progress.
            ret = SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False

            ' Each timeout is logged as it happens, in addition to the summary written after the
            ' last attempt.
            If ret = E_TMOUT Then
                retString = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, retString)
            End If

            If ret = 0 Then
                ' Check return string's length
                If retStr.Length < Len(cSTX) + 8 + Len(cSeparater) Then
                    ret = E_HEADER
                End If
                ' Check response begin
                If retStr.Substring(0, 1) <> cSTX Then ret = E_HEADER

                ' Header check
                If retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then ret = E_HEADER
            End If

            ' Check return string's check sum character
            If ret = 0 Then If ChechSum(retStr) = False Then ret = E_ChkSum

            'If response is NG
            If ret = 0 Then
                ' Index 10 is the first data character. A NAK there gives E_RSPNS, and the Chr(26)
                ' character gives E_BUSY.
                If retStr.Substring(10, 1) = cNAK Then ret = E_RSPNS
                ' BUSY
                If retStr.Substring(10, 1) = Chr(26) Then ret = E_BUSY
            End If

            ' Every repeated attempt and every failing attempt is written both to the on-screen
            ' list at communication level and to the error log.
            If cnt > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_COMMUNICATION, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") -> " & ret & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.ERR, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & cnt & ") -> " & ret & " ]")
            End If
            '
            ' ret = ( E_NOERROR, E_RSPNS, E_BUSY, E_TMOUT, ... )

            If ret = 0 Or ret = E_BUSY Then
                Return ret
            End If

            ' command was sent, but error
            If ret < 0 And ret <> E_TMOUT And ret <> E_RSPNS And ret <> E_HEADER Then
                cmdStr = cSTX & channel & subChannel & cmd & CSeparater & subcmd & CSeparater & cNAK & cETX
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = cSTX & channel & subChannel & cmd & CSeparater & subcmd & CSeparater & data & cETX
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If
        Next

        ' Only the code of the last attempt is reported here; 0 and E_BUSY never reach this point
        ' because they return from inside the loop.
        retString = "Command " & cmd & " "
        Select Case ret
            Case E_TMOUT
                retString = retString & "Timeout error"
            Case E_ChkSum
                retString = retString & "Check sum error"
            Case E_RSPNS
                retString = retString & "Response error"
            Case E_HEADER
                retString = retString & "Header error"
            Case Else
                retString = retString & "COM error"
        End Select
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, retString)

        Return ret

    End Function

    ''' <summary>
    ''' Recomputes CalculateSum over the reply up to and including the first ETX, and compares it
    ''' with the two characters just before the final terminator character. InStr is 1-based, so its
    ''' result is the length through ETX. Example: a 20-character reply with ETX at index 16 is
    ''' summed over indexes 0 to 16 and compared with indexes 17 and 18, leaving index 19 for the
    ''' Chr(4) terminator.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim retStr As String, reqCheck As String

        retStr = cmdStr.Substring(0, InStr(cmdStr, cETX))
        reqCheck = cmdStr.Substring(cmdStr.Length - 3, 2)
        If CalculateSum(retStr) = reqCheck Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the instrument display with EX R and keeps the data field in m_InstrumentDisplayData,
    ''' which CradleCheck passes to the device's RefreshDisplay. The field length is the reply
    ''' length minus 14: the 10 prefix characters plus ETX, two checksum characters and the
    ''' terminator. A 30-character reply therefore gives 16 data characters. On failure the previous
    ''' display text stays in place.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try

            ' Every command method sets m_CommTimeOut from TimeOutA before its exchange, and no
            ' method here sets any other value.
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "EX"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_InstrumentDisplayData = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), Len(retStr) - 4 - 10)

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Writes dat with EX W and requires ACK as the first data character of the reply. Each
    ''' mismatch repeats the whole exchange. cnt starts at 1, and E_BUSY is returned at the first
    ''' mismatch with cnt above MaxRetry, so MaxRetry 3 allows four exchanges, each of which may
    ''' retry again inside MakeCmdStrAndSendCmdStr.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional dat As String = "01") As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "EX"
            subcmd = "W"
            data = dat
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            ' A transport or frame failure ends the method at once; only a well-formed reply
            ' without ACK leads to the outer retry.
            If ret <> 0 Then Return ret

            If cAck <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ' BC
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            ' Cleared first, so a failed exchange leaves Nothing instead of the previous reply.
            m_ElectromagneticValveControl.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BC"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            ' Unlike the other readers, this keeps the whole reply frame, including STX, header,
            ' ETX, checksum and terminator, rather than just the data field.
            m_ElectromagneticValveControl.Read = retStr

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Sends valveOpenFlag with BC W and repeats the exchange until the reply's data field begins
    ''' with the same text, for up to MaxRetry+1 exchanges before E_BUSY. On success
    ''' m_ElectromagneticValveControl.Write holds the full reply frame.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try

            ' Cleared first, so any failure leaves Nothing in the Write result.
            m_ElectromagneticValveControl.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BC"
            subcmd = "W"
            data = valveOpenFlag
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If data <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), data.Length) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            m_ElectromagneticValveControl.Write = retStr

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Asks for the slot state with RC R and stores the first seven data characters, trimmed.
    ''' CradleCheck compares this text with NOTUSED and BUSY.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            ' Cleared first, so a failed read leaves Nothing instead of the previous slot state.
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "RC"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_DeviceConnectionConfirm.Read = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 7).Trim()

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads one LED position with RK R, sending the numeric value of position as data, and stores
    ''' the single reply digit as a Short. A non-digit makes CShort throw, which returns
    ''' E_EXCEPTION.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "RK"
            subcmd = "R"
            data = CStr(position)
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_CradleLED.Read = CShort(retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1))

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Sets the LED at position with RK W. The data is position and Led as numbers joined by a
    ''' comma, for example values 1 and 2 send "1,2". The exchange repeats until the echoed data
    ''' matches, for up to MaxRetry+1 exchanges before E_BUSY.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "RK"
            subcmd = "W"
            data = CStr(position) & "," & CStr(Led)
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If data <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), data.Length) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            m_CradleLED.Read = CShort(retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1))

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads BP and stores the first data character as an Integer. Read is reset to 0 first, so 0
    ''' is also what a failed read leaves.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BP"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_BalvePompCradle.Read = CInt(retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1).Trim())

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Writes value with BP W without comparing the echo, then stores only the first data character
    ''' of the reply as the new Read value.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BP"
            subcmd = "W"
            data = CStr(value)
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_BalvePompCradle.Read = CInt(retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1).Trim())

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads the 20-character serial field. A field of only spaces is stored as twenty dashes, and
    ''' any other field is kept untrimmed with its padding. Either way the value is no longer
    ''' Nothing after a successful read.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "IN"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 20).Trim() = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 20)
            End If

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Pads sno to 20 characters with spaces. PadRight leaves a longer value unchanged, so more
    ''' than 20 characters are then sent and compared against the echo. The exchange repeats until
    ''' the echo matches, for up to MaxRetry+1 exchanges before E_BUSY. The echoed 20 characters
    ''' then become the serial number without another IN R.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "IN"
            subcmd = "W"
            data = sno.PadRight(20)
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If data <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), data.Length) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            ' SerialNumber set instrument set data 
            m_SerialNumber.Read = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 20)


            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads VP and keeps the first five data characters, trimmed; the field is cleared first so a
    ''' failure leaves Nothing.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "VP"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            m_RomNumber.Read = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 5).Trim()

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Reads VS. If the first data character is ACK the value is stored as four dashes; otherwise
    ''' the first four data characters are kept as text.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "VS"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1) <> cAck Then
                m_SUMValue.Read = retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ' Command JB
    Public Overrides Function ChargeStateRead() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "JB"
            subcmd = "R"
            data = ""
            retStr = ""

            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            ' LastState receives the previous State before it is overwritten. State is the first
            ' data digit, and Sec is four hexadecimal digits read after the character that follows
            ' it. For example, data "1,003C" gives State 1 and Sec 60. A failed read changes
            ' neither value.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), 1))
            m_ChargeState.Sec = CInt("&H" & retStr.Substring(Len(cSTX) + 8 + Len(cSeparater) + 2, 4))

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Sends JB S with empty data. With empty data the echo comparison takes zero characters and
    ''' always matches, so any reply that MakeCmdStrAndSendCmdStr accepts returns 0 on the first
    ''' exchange.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "JB"
            subcmd = "S"
            data = ""
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If data <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), data.Length) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Sends JB E. As in ChargeStart, the empty data makes the echo comparison always match.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Dim ret As Integer, cmd As String, data As String, retStr As String, subcmd As String, cnt As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "JB"
            subcmd = "E"
            data = ""
            retStr = ""

            cnt = 1
Retry:
            ' Sends a command string
            ret = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, Chr(4), retStr)
            If ret <> 0 Then Return ret

            If data <> retStr.Substring(Len(cSTX) + 8 + Len(cSeparater), data.Length) Then
                If cnt > g_Setting.MaxRetry Then
                    Return E_BUSY
                End If
                cnt = cnt + 1
                GoTo Retry
            End If

            Return 0
        Catch ex As Exception
            Return E_EXCEPTION
        End Try
    End Function

    ''' <summary>
    ''' Body of the polling thread. It loops until the process ends or an exception escapes the
    ''' loop; such an exception is logged and ends the thread. Each pass sleeps 100 ms. With
    ''' m_Polling True it runs the periodic inquiry. With m_Polling False it acts on Device.Status,
    ''' and each handled status sets m_Polling back to True in its Finally.
    ''' </summary>
    Friend Sub Polling()
        ' Wait before the first inquiry
        Thread.Sleep(3000)
        Dim retString As String, ret As Integer
        Try
            ' nextTime starts at the current time, so the first inquiry runs on the first pass
            ' after the initial three-second wait.
            Dim nextTime As Date = Now

            While 1 = 1
                If m_Polling = True Then

                    ' The interval is counted from the end of the previous inquiry, because
                    ' nextTime is only set after CradleCheck returns.
                    If Now >= nextTime Then
                        ' CradleCheck runs only while m_CommPort is found under the expected USB
                        ' device; otherwise this pass just schedules the next inquiry. Any
                        ' identity value still Nothing, for example after a failed read, triggers
                        ' a full ReadCradle before the check.
                        If ConfirmCommPort() Then
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then ReadCradle()
                            CradleCheck()
                        End If
                        nextTime = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else

                    ' Device actions run here, on the same thread as the periodic CradleCheck, so
                    ' the two never run at the same time.
                    If Device IsNot Nothing Then

                        ' Both LEDs are set to blinking orange, with a failure only logged, and
                        ' then DownloadLogs runs on this thread. Any exception is dropped without
                        ' a log entry, and polling resumes.
                        If Device.Status = BaseDevice.EnumStatus.Download Then

                            Try
                                g_MainForm.RefreshDeviceList()

                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                Device.DownloadLogs()
                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            ' When PowerOffWrite succeeds, the device is removed from g_Cradles by
                            ' its ID, the list is refreshed and both LEDs are switched off. When
                            ' it fails, only Message061 is logged and the device stays attached.
                            ' Polling resumes in either case.
                            Try
                                ret = Device.PowerOffWrite()
                                If ret <> 0 Then
                                    retString = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                Else
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    Debug.Print("Device = " & (Device Is Nothing))

                                    g_MainForm.RefreshDeviceList()

                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                    If ret <> 0 Then
                                        retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                    End If
                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                    If ret <> 0 Then
                                        retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                    End If
                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try

                        ElseIf Device.Status = BaseDevice.EnumStatus.Reload Then
                            ' The LEDs blink orange while getAllParameter runs. On success the
                            ' next periodic inquiry is pushed back by a full interval. Whatever
                            ' the result, Status returns to Standby and both LEDs are switched
                            ' off.
                            Try
                                g_MainForm.RefreshDeviceListStatus()
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                ret = Device.getAllParameter()
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Device.SerialNo, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                Else
                                    nextTime = Now.AddSeconds(g_Setting.InquiryInterval)

                                    g_MainForm.RefreshDeviceList()
                                End If

                                Device.Status = BaseDevice.EnumStatus.Standby
                                ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                End If

                                ' Here - Clear Data in Instrument
                                retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)

                                ' If the clear command fails, Status becomes Standby, so the wait
                                ' loop below ends after one pass.
                                ret = Device.DataLogClearExec()
                                If ret <> 0 Then
                                    retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)

                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If

                                ' Checks CheckComplete("XC") once a second. On completion it sets
                                ' the auto power-off deadline WaitingTimeForAutoPowerOff seconds
                                ' ahead, sets Status to Standby and turns both LEDs orange. The
                                ' loop ends only when Status is no longer ClearLogs.
                                Do
                                    If Device.CheckComplete("XC") Then
                                        retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                        ' Led Ligth in Orange
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                        If ret <> 0 Then
                                            retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                        End If
                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                        If ret <> 0 Then
                                            retString = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, retString)
                                        End If
                                    End If
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then Exit Do
                                    Thread.Sleep(1000)
                                Loop


                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try
                        End If


                        ' Runs on every pass while m_Polling is False and a device is present,
                        ' including right after one of the actions above. When no command has gone
                        ' out for 58 seconds, the idle time and nine characters of LastCommand
                        ' after its first are logged, and an RC read is sent.
                        If LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_COMMUNICATION, "Idole " & (Now - LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                            ret = DeviceConnectionConfirmRead()

                        End If

                    End If

                End If
                Thread.Sleep(100)
            End While
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ' Detects a new Cradle is connected
    Friend Sub CradleCheck()
        ' Runs one inquiry of the slot and reconciles it with Me.Device. Failures are signalled
        ' with Err.Raise so that they reach the inner Catch, which drops a half-built device,
        ' reads the slot state again and may count a consecutive error. The inner Finally turns
        ' that count into STS_ERROR once it exceeds TimeOutB. An Exit Sub inside the inner Try
        ' still runs that Finally.
        Dim device As BaseDevice, cradle As BaseCradle, ret As Integer, errMsg As String
        Dim oldCradleSN As String
        Dim cradleSts As String, deviceTMPSno As String

        Dim devMDL As BaseDevice
        Try
            devMDL = Nothing
            device = Nothing
            cradle = Nothing
            oldCradleSN = ""
            deviceTMPSno = ""
            cradleSts = ""

            Try
                ' only in RT device scan
                If Me.Device IsNot Nothing Then
                    devMDL = Me.Device
                    oldCradleSN = devMDL.SerialNo
                    ' version 0.6.7
                    If devMDL.Status = BaseDevice.EnumStatus.Download Then
                        cradleSts = devMDL.Model
                    Else
                        cradleSts = ""
                    End If
                Else
                    devMDL = Nothing
                    oldCradleSN = ""
                    cradleSts = ""
                End If


                ' USB is disconnected 
                Dim myErrString As EnumErrString = CradleErrString
                ' CradleErrString is reset to Standby at every inquiry; only the duplicate-serial
                ' branch below sets it to another value.
                CradleErrString = EnumErrString.Standby

                ' If the cradle powered off (e.g. power off within standby submenu)
                If EnablePolling = False Then Exit Sub

                ' An RC read failure is raised with Message573 and handled by the inner Catch.
                If cradleSts = "" Then
                    ret = DeviceConnectionConfirmRead()
                    If ret <> 0 Then
                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        Err.Raise(vbObjectError + 513, , errMsg)
                    End If
                    cradleSts = DeviceConnectionConfirm.Read
                End If

                ' Any slot state other than NOTUSED or BUSY is taken as an instrument in the slot.
                ' A new GX2012 with the temporary ID -1 is built so that its serial number can be
                ' read through this cradle.
                If cradleSts <> cNOTUSED And cradleSts <> cBUSY Then
                    If EnablePolling = False Then Exit Sub
                    ' Of there is instrument is connected
                    device = New GX2012()
                    device.Cradle = Me
                    device.ID = -1 'MeasureID
                    device.datetimeTmp = Now
                    ret = device.SerialNumberRead()    '800
                    If ret <> 0 Then
                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(m_Address)), "", "")
                        Err.Raise(vbObjectError + 513, , errMsg)
                    End If
                    '------------------------------------------------------
                    cradle = g_Cradles.cradleByDeviceSerialNo(device.SerialNumber.Read)
                    ' A serial number already held by a cradle on another port is refused. The
                    ' device is dropped, this cradle's Device is cleared, CradleErrString becomes
                    ' DuplicateSerialNo, and the error is raised so the inner Catch handles it.
                    If cradle IsNot Nothing AndAlso cradle.PortName <> PortName Then
                        ' Delete device from MeasureID hash
                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(device.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
                        device = Nothing
                        Me.Device = device
                        cradle = Nothing
                        CradleErrString = EnumErrString.DuplicateSerialNo
                        g_MainForm.RefreshDeviceList()

                        Err.Raise(vbObjectError + 513, , errMsg)
                    Else
                        device.SerialNo = device.SerialNumber.Read
                        deviceTMPSno = device.SerialNumber.Read
                    End If
                    If EnablePolling = False Then Exit Sub
                    ' Cradle is used
                    If (oldCradleSN = "") And (deviceTMPSno <> "") Then
                        Me.Device = device
                        device.Prepare_read()
                        ret = InstrumentDisplayRead()
                        If ret = 0 Then
                            device.RefreshDisplay(m_InstrumentDisplayData)
                        End If
                    ElseIf (oldCradleSN <> "") And (deviceTMPSno <> "") And (deviceTMPSno <> oldCradleSN) Then
                        ' The Device in Instrument Changed 
                        Delete_object(oldCradleSN)
                    ElseIf (oldCradleSN <> "") And (deviceTMPSno <> "") And (deviceTMPSno = oldCradleSN) Then
                        ' Same instrument: the newly built device is discarded and devMDL is kept.
                        ' If devMDL's Status is Download, the sequence below runs; otherwise only
                        ' the battery and auto power-off checks run.
                        device = Nothing
                        If m_Polling And devMDL.Status = BaseDevice.EnumStatus.Download Then
                            ' Only the minutes and seconds parts of the elapsed time are logged,
                            ' so 1 h 2 min 5 s logs as 02:05.
                            Dim ts As TimeSpan = Now - devMDL.datetimeTmp
                            g_AppLog.WriteLine(AppLog.EnumLogMode.ACTIVITY, "Download GX->DM (" & devMDL.SerialNo & ") " & Format(ts.Minutes, "00") & ":" & Format(ts.Seconds, "00"))
                            ' A failure here, or in getAllParameter, is raised before the
                            ' remaining steps and leaves the error count to the inner Catch.
                            ret = devMDL.BalvePompWrite(0)
                            If ret <> 0 Then
                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(CInt(m_Address)), "", "")
                                Err.Raise(vbObjectError + 513, , errMsg)
                            End If
                            ret = InstrumentDisplayRead()
                            If ret = 0 Then
                                devMDL.RefreshDisplay(m_InstrumentDisplayData)
                            End If
                            ret = devMDL.getAllParameter()
                            If ret <> 0 Then
                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), oldCradleSN, "", "")
                                Err.Raise(vbObjectError + 513, , errMsg)
                            Else
                                ' When both Downloaded and ClearLogAfterStored are set, the logs
                                ' are cleared at once. This thread then checks CheckComplete("XC")
                                ' once a second and leaves the wait only on completion, after
                                ' which Status returns to Standby.
                                If devMDL.Downloaded And g_Setting.ClearLogAfterStored Then
                                    errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), deviceTMPSno, "", "")
                                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
                                    devMDL.Status = BaseDevice.EnumStatus.ClearLogs
                                    ret = devMDL.DataLogClearExec()
                                    If ret <> 0 Then
                                        errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), devMDL.SerialNo, "", "")
                                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
                                    Else
                                        Do
                                            If devMDL.CheckComplete("XC") Then
                                                errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), devMDL.SerialNo, "", "")
                                                g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
                                                Exit Do
                                            End If
                                            Thread.Sleep(1000)
                                        Loop
                                        devMDL.Status = BaseDevice.EnumStatus.Standby

                                    End If

                                End If
                                AutoCheck(devMDL)
                            End If
                            ' Charge State Read
                            ret = ChargeStateRead()
                            If ChargeState.State = 2 Then
                                devMDL.Status = BaseDevice.EnumStatus.Charge ' Dissimulate Charging Mode
                                devMDL.intTmp = 0 ' Dissimulate Charging Timer ( to set Top)
                            End If

                            ' A completed post-download pass clears the error count and moves any
                            ' status except STS_FAILURE to STS_NORMAL.
                            If CradleStatus <> EnumStatus.STS_FAILURE Then
                                CradleStatus = EnumStatus.STS_NORMAL
                            End If
                            CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()

                        Else
                            ' EnablePolling is checked again between steps, so turning polling off
                            ' stops the inquiry between device calls.
                            If EnablePolling = False Then Exit Sub
                            BatteryCheck(devMDL)
                            If EnablePolling = False Then Exit Sub
                            AutoPowerOff(devMDL)
                            If EnablePolling = False Then Exit Sub
                        End If
                    End If
                Else
                    ' The slot reports NOTUSED or BUSY. A previously attached device is deleted
                    ' and the cradle is counted healthy; an empty slot is only logged at
                    ' communication level.
                    If oldCradleSN <> "" Then

                        Delete_object(oldCradleSN)
                        CradleStatus = EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()
                    Else
                        g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_COMMUNICATION, "Cradle " & m_CommPort & " Not Used")
                    End If
                    ' Reset Led on bti or bump if off
                    CradleLEDRead(EnumLEDPosition.BUMP)
                    ' Both LEDs are switched off only when both positions report BLINK_ORANGE (as docking left them). The
                    ' results of these reads and writes are not checked.
                    If CradleLED.Read = EnumLED.BLINK_ORANGE Then
                        CradleLEDRead(EnumLEDPosition.CAL)
                        If CradleLED.Read = EnumLED.BLINK_ORANGE Then
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        End If
                    End If

                End If

                ' Any inquiry that reaches this point without raising an error clears an earlier
                ' STS_ERROR together with its count.
                If CradleStatus = EnumStatus.STS_ERROR Then
                    CradleStatus = EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2012")
                End If
            Catch ex1 As Threading.ThreadAbortException
                ' A thread abort during the check removes whatever g_Cradles holds under the
                ' temporary ID -1 if a device had been built.
                If device IsNot Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    device = Nothing
                End If
            Catch ex As Exception


                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                If device IsNot Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    device = Nothing
                End If

                If EnablePolling = False Then Exit Sub
                ' LastCommand is saved and restored around the confirming RC read, so the command
                ' that failed, rather than this read, stays recorded.
                Dim cmd = LastCommand
                ret = DeviceConnectionConfirmRead()
                cradleSts = DeviceConnectionConfirm.Read
                LastCommand = cmd

                ' If the slot still reads as occupied, one more consecutive error is counted.
                ' Otherwise no error is counted and the attached device is set back to Standby.
                If cradleSts <> cNOTUSED And cradleSts <> cBUSY Then
                    CradleErrorCount = CradleErrorCount + 1
                Else
                    If IsNothing(devMDL) = False Then
                        devMDL.Status = BaseDevice.EnumStatus.Standby
                    End If
                    If IsNothing(device) = False Then
                        device.Status = BaseDevice.EnumStatus.Standby
                    End If
                End If

            Finally
                ' The count is capped at TimeOutB+1. With TimeOutB 3, the fourth consecutive
                ' failure sets STS_ERROR, and every later failing inquiry keeps the count at 4 and
                ' repeats the log and refresh.
                If CradleErrorCount > g_Setting.TimeOutB Then
                    CradleErrorCount = g_Setting.TimeOutB + 1
                    errMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")
                    g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
                    CradleStatus = EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2012")
                End If
            End Try
        Catch ex1 As Threading.ThreadAbortException
        Catch ex As Exception
            ' Errors raised inside the inner handlers end up here; they are logged and Message000
            ' is shown. A thread abort is ignored.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            errMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, errMsg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when an entry from UsbDependents() contains the \VID_23B1&amp;PID_0003\
    ''' identifier and its Device Parameters registry key under HKLM has a PortName value equal to
    ''' m_CommPort. Any exception leaves result as it stood, so a failure before a match returns
    ''' False, and Polling then skips CradleCheck for that interval.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim prm As String
        Dim searcher As ManagementObjectSearcher, obj As ManagementObject
        Dim result As Boolean = False
        Dim registryKey As String = ""

        Try
            '   Get PortName value on Registory
            Dim serialId As String, id As Integer, prmPort As String

            Try
                '  ,,USB\VID_03EB&PID_2150\5&77604e6&0&6
                '    Check a serial port "VID_23B1&PID_0003"
                ' Retrieve a serial number for port to compare to the param
                SyncLock UsbRegistryLock
                    For Each dependent As String In UsbDependents()
                        prm = dependent.ToUpper
                        id = InStr(prm, "\VID_23B1&PID_0003\")
                        If id <> 0 Then
                            'get serial number
                            serialId = Mid(prm, id + Len("\VID_23B1&PID_0003\") + 1)
                            serialId = Mid(serialId, 1, Len(serialId) - 1)
                            registryKey = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0003\\" & serialId & "\Device Parameters"
                            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(registryKey)
                            If regKey IsNot Nothing Then
                                Dim valueList() As String = regKey.GetValueNames()
                                ' id is reused as the value index. A matching PortName sets
                                ' result, and nothing sets it back to False, so one match among
                                ' several entries is enough.
                                For id = 0 To valueList.GetUpperBound(0)
                                    If valueList(id) = "PortName" Then
                                        prmPort = CStr(regKey.GetValue(valueList(id)))
                                        If m_CommPort = prmPort Then result = True
                                    End If
                                Next
                                regKey.Close()
                            End If
                        End If
                    Next
                End SyncLock

            Catch ex As UnauthorizedAccessException
                'Resolved "UnauthorizedAccessException" error in WMI
                'Make sure login as administrator
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
            Catch ex As ManagementException
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                prm = g_ClsAppMessage.GetMessage("Message000")
                g_MainForm.WriteLogList(LOG_CODE.LOG_TYPE_CRADLE_OK, prm)
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            End Try

            ' A port that is not found is logged only at debug level.
            If Not result Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & CInt(m_Address) & " Not found ???")
            End If
            Return result
        Finally

        End Try
    End Function

End Class
