' Drives one SDM-E2 docking cradle over a serial port. Each command method builds a framed ASCII
' request through MakeCmdStrAndSendCmdStr, which appends a checksum, checks the reply's header,
' checksum and first payload character, and retries. Read methods store reply payload, which
' starts at character 10, in the matching m_… Read holder. Write methods repeat until the cradle
' echoes the sent data. The constructor reads the cradle identity and starts a background Polling
' thread, which confirms the USB port via ConfirmCommPort, runs CradleCheck to attach, replace,
' finish or drop the seated EAGLE2, and performs pending device tasks while m_Polling is False.
Imports DockingE2.General
Public Class CradleEAGLE2
    Inherits BaseCradle

    ''' <summary>
    ''' MyBase.New receives the port string before any command is sent, and the polling thread is
    ''' started last, after the identity read and field setup.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_Model = "SDM-E2"

        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        ' ReadCradle runs on the constructing thread before the polling thread exists, so the two
        ' cannot send commands at the same time during start-up.
        ReadCradle()
        m_Cnt += 1
        m_SolenoidCount = 2

        ' m_Polling True selects the periodic cradle-check branch of Polling; the device-task
        ' branch runs only while it is False.
        m_Polling = True
        m_PollingThread = New Threading.Thread(AddressOf Polling)

        ' A background thread does not keep the process alive, so the endless Polling loop needs
        ' no explicit stop when the application exits.
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & CInt(m_Address)

        m_PollingThread.Start()

    End Sub

    ''' <summary>
    ''' Sends one framed command and leaves the raw reply in retStr. Returns 0 on a good reply, or
    ''' -5 at once when the first payload character is ChrW(26). Once g_Setting.MaxRetry attempts
    ''' have failed it returns the last code: -1 timeout, -2 checksum mismatch, -3 NAK reply, -4
    ''' short reply or bad header, or another SendCommand code. For example, cmd "BC", subcmd "R"
    ''' and empty data give the frame STX "0001BC,R," ETX, then the sum, then endStr.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, _
                                             ByVal data As String, _
                                             ByVal endStr As String, _
                                             ByRef retStr As String) As Integer

        ' Fixed address and device fields. With STX, the two-letter command and its comma they
        ' form the 8-character prefix that the reply must repeat.
        Dim cmdAdr As String = "00"
        Dim device As String = "01"
        Dim cmdStr As String
        Dim retry As Integer
        Dim ret As Integer
        Dim err As String

        cmdStr = STX & cmdAdr & device & cmd & "," & subcmd & "," & data & ETX
        ' The sum covers everything from STX through ETX inclusive. ChechSum recomputes it over
        ' the same span of the reply.
        cmdStr &= CalculateSum(cmdStr) & endStr

        ' retry counts attempts from 1, and the test at the loop top allows exactly MaxRetry
        ' sends. For example, MaxRetry 3 sends at retry 1, 2 and 3 and returns at retry 4 with the
        ' third attempt's code.
        retry = 1

        While True

            ' ret still holds the previous attempt's code here, so the logged text names the last
            ' failure seen.
            If retry > g_Setting.MaxRetry Then
                err = "Command " & cmd & " "
                Select Case ret
                    Case -1 : err &= "Timeout error"
                    Case -2 : err &= "Check sum error"
                    Case -3 : err &= "Response error"
                    Case -4 : err &= "Header error"
                    Case Else : err &= "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
                Return ret
            End If

            ' Only repeated attempts appear in the form's log list, with the attempt number in
            ' parentheses.
            If retry > 1 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") ]")
            End If

            ' Clearing the reply first means a failed attempt never hands an earlier attempt's
            ' reply back to the caller through retStr.
            retStr = ""
            g_MainForm.SetPortSignal = True
            ret = SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False

            If ret = -1 Then
                err = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, err)
            End If

            ' Header check: the reply must be at least 10 characters long, start with STX and
            ' repeat the request's first 8 characters (STX, "00", "01", the command and its
            ' comma).
            If ret = 0 Then
                If retStr.Length < 10 Then ret = -4
                If Not retStr.Substring(0, 1) = STX Then ret = -4
                If Not retStr.Substring(0, 8) = cmdStr.Substring(0, 8) Then ret = -4
            End If

            ' The checksum is tested only after the header passed.
            If ret = 0 Then
                If Not ChechSum(retStr) Then ret = -2
            End If

            ' In the request layout index 8 is the subcommand and index 9 its comma, so index 10
            ' is where data begins. A NAK there is a refusal (-3). ChrW(26) gives -5, which the
            ' next test returns without any retry.
            If ret = 0 Then
                If retStr.Substring(10, 1) = NAK Then ret = -3
                If retStr.Substring(10, 1) = ChrW(26) Then ret = -5
            End If

            ' Every retried exchange and every non-zero result is written to both the form log
            ' list and the application log.
            If retry > 1 Or ret <> 0 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & retry & ") -> " & ret & " ]")
            End If

            ' -5 ends the loop just as success does, so the caller receives it as a distinct code,
            ' while 0 means the payload may be parsed.
            If ret = 0 Or ret = -5 Then
                Return ret
            End If

            ' Only a checksum mismatch (-2) or a SendCommand code below -5 makes the next attempt
            ' send NAK in place of the data. Timeouts, NAK replies, header errors and positive
            ' codes resend the original request.
            If Not (ret >= 0 OrElse ret = -1) And ret <> -3 And ret <> -4 Then
                cmdStr = STX & cmdAdr & device & cmd & "," & subcmd & "," & NAK & ETX
                cmdStr &= CalculateSum(cmdStr) & endStr
            Else
                cmdStr = STX & cmdAdr & device & cmd & "," & subcmd & "," & data & ETX
                cmdStr &= CalculateSum(cmdStr) & endStr
            End If

            retry += 1

        End While

    End Function

    ''' <summary>
    ''' Returns True when the two characters before the final terminator equal CalculateSum over the
    ''' reply from its start through the first ETX. InStr is 1-based, so its result is the length
    ''' that includes the ETX: with ETX at index 12, InStr gives 13, and Substring(0, 13) ends on
    ''' the ETX. The sum position assumes exactly one character follows the sum.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean

        Dim commmand As String
        Dim sum As String

        commmand = cmdStr.Substring(0, InStr(cmdStr, ETX))
        sum = cmdStr.Substring(cmdStr.Length - 3, 2)

        If CalculateSum(commmand) = sum Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Stores the whole reply frame, not only its payload, in m_ElectromagneticValveControl.Read.
    ''' The holder is reset to Nothing first, so a failed read leaves Nothing.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlRead() As Integer

        Try
            m_ElectromagneticValveControl.Read = Nothing
            ' m_CommTimeOut is a shared field, so each command method sets it before its own
            ' exchange instead of relying on an earlier value.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "BC"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_ElectromagneticValveControl.Read = retStr

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes valveOpenFlag and accepts the result only when the payload from index 10 repeats the
    ''' flag. A mismatching echo repeats the whole exchange, each with its own inner retries. After
    ''' MaxRetry + 1 mismatching exchanges it returns -5; with MaxRetry 3 that is the fourth. On
    ''' success the whole reply frame goes to m_ElectromagneticValveControl.Write.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer

        Try
            m_ElectromagneticValveControl.Write = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "BC"
            subCmd = "W"
            data = valveOpenFlag
            retStr = ""

            retryCnt = 1

            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                ' Substring throws when the reply is shorter than 10 plus the data length, and the
                ' Catch below turns that into -9.
                If data = retStr.Substring(10, data.Length) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            m_ElectromagneticValveControl.Write = retStr

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Asks the cradle what is seated in it. The first 7 payload characters, trimmed, become
    ''' DeviceConnectionConfirm.Read. CradleCheck treats "NOTUSED" and "BUSY" as no usable
    ''' instrument and any other value as a model name.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer

        Try
            m_DeviceConnectionConfirm.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "RC"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_DeviceConnectionConfirm.Read = retStr.Substring(10, 7).Trim

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads one LED position. The single payload digit is converted with CShort into
    ''' m_CradleLED.Read, which starts at 0, so a failed read leaves 0.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer

        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "RK"
            subCmd = "R"
            ' Assigning the enum to a String gives its numeric value as text.
            data = position
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_CradleLED.Read = CShort(retStr.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sets one LED. The request data is the numeric position, a comma and the numeric LED value,
    ''' and the cradle must echo that same text at index 10. For position 1 and LED 2 the data is
    ''' "1,2", accepted only if reply characters 10 to 12 read "1,2". Mismatches repeat the exchange
    ''' up to MaxRetry + 1 times, then return -5.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer

        Try
            m_CradleLED.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "RK"
            subCmd = "W"
            data = position & "," & Led
            retStr = ""

            retryCnt = 1

            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                If data = retStr.Substring(10, data.Length) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            m_CradleLED.Read = CShort(retStr.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the cradle's BalvePomp value as one payload digit. A failed read leaves 0.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer

        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "BP"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_BalvePompCradle.Read = CInt(retStr.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' data = value turns the Integer into its decimal text. Unlike the other writes, no echo
    ''' comparison is made; the first payload character is parsed back into m_BalvePompCradle.Read.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer

        Try
            m_BalvePompCradle.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "BP"
            subCmd = "W"
            data = value
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_BalvePompCradle.Read = CInt(retStr.Substring(10, 1).Trim)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the cradle serial as the 11 payload characters from index 10. An all-blank field is
    ''' stored as a row of 20 dashes; otherwise the untrimmed 11 characters are kept.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer

        Try
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "IN"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            If retStr.Substring(10, 11).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = retStr.Substring(10, 11)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' sno is padded with spaces to 20 characters because the echo check compares the full padded
    ''' text against the reply from index 10. For example, "AB12" is sent as "AB12" followed by 16
    ''' spaces. A longer sno is sent whole, since PadRight never truncates. On success the 20 echoed
    ''' characters become m_SerialNumber.Read.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "IN"
            subCmd = "W"
            data = sno.PadRight(20)
            retStr = ""
            retryCnt = 1

            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                If data = retStr.Substring(10, data.Length) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            m_SerialNumber.Read = retStr.Substring(10, 20)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' The ROM number is the first 5 payload characters, trimmed. Polling reruns ReadCradle while
    ''' RomNumber.Read is Nothing, which is the value a failed read leaves here.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "VP"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_RomNumber.Read = retStr.Substring(10, 5).Trim

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' An ACK as the first payload character is stored as "----". Otherwise the 4 characters from
    ''' index 10 are stored.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Try

            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "VS"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            If retStr.Substring(10, 1) <> ACK Then
                m_SUMValue.Read = retStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' The previous State moves to LastState before being overwritten. State is the digit at index
    ''' 10. Sec is the 4 characters from index 12 read as hexadecimal via the "&amp;H" prefix; for
    ''' example, "012C" gives 300. On failure the earlier values remain, and CradleCheck treats
    ''' State 2 as charging.
    ''' </summary>
    Public Overrides Function ChargeStateRead() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "JB"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

            If ret <> 0 Then
                Return ret
            End If

            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(retStr.Substring(10, 1))
            m_ChargeState.Sec = CInt("&H" & retStr.Substring(12, 4))

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' With empty data the echo check compares two empty strings and always passes, so a single
    ''' successful exchange completes the command.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "JB"
            subCmd = "S"
            data = ""
            retStr = ""

            retryCnt = 1
            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                If data = retStr.Substring(10, data.Length) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Same single-exchange behaviour as ChargeStart, using subcommand "E".
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "JB"
            subCmd = "E"
            data = ""
            retStr = ""

            retryCnt = 1
            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                If data = retStr.Substring(10, data.Length) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Drops the 10 header characters and the last 4 (ETX, two sum characters, terminator) and
    ''' keeps the rest in m_InstrumentDisplayData. For example, a 30-character reply yields 16
    ''' characters. CradleCheck passes this text to the device's RefreshDisplay.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd, subCmd, data, retStr As String
            Dim ret As Integer

            cmd = "EX"
            subCmd = "R"
            data = ""
            retStr = ""

            ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)
            If ret <> 0 Then
                Return ret
            End If

            m_InstrumentDisplayData = retStr.Substring(10, Len(retStr) - 14)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Writes display data, "01" by default. Success means an ACK as the first payload character,
    ''' not an echo. Repeated non-ACK replies return -5 after MaxRetry + 1 exchanges.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd, subCmd, data, retStr As String
            Dim ret, retryCnt As Integer

            cmd = "EX"
            subCmd = "W"
            data = dat
            retStr = ""
            retryCnt = 1

            While True

                ret = MakeCmdStrAndSendCmdStr(cmd, subCmd, data, EOT, retStr)

                If ret <> 0 Then
                    Return ret
                End If

                If ACK = retStr.Substring(10, 1) Then
                    Exit While
                End If

                If retryCnt > g_Setting.MaxRetry Then
                    Return -5
                End If

                retryCnt += 1

            End While

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Body of the polling thread: it waits 3 seconds, then loops every 100 ms. While m_Polling is
    ''' True it runs the cradle check at most once per InquiryInterval seconds. While it is False it
    ''' runs the attached device's pending task, and each task's Finally sets m_Polling back to
    ''' True. An exception reaching the outer Catch is logged and ends the loop, and with it the
    ''' thread.
    ''' </summary>
    Friend Sub Polling()

        System.Threading.Thread.Sleep(3000)

        Try

            Dim err As String
            Dim ret As Integer
            ' Starting at Now makes the first check run on the first pass after the initial sleep.
            Dim timeForSendingCommand As Date = Now
            While (True)
                If m_Polling Then
                    ' The due time advances even when ConfirmCommPort fails, so a missing port is
                    ' rechecked once per interval rather than every 100 ms.
                    If Not Now < timeForSendingCommand Then
                        If ConfirmCommPort() Then
                            ' Each identity read resets its holder to Nothing before sending, so
                            ' any holder still Nothing triggers ReadCradle again before the device
                            ' check.
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then ReadCradle()
                            CradleCheck()
                        End If
                        timeForSendingCommand = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else
                    If Not Device Is Nothing Then
                        ' Download: both LEDs blink orange, then Device.DownloadLogs runs. LED
                        ' failures are only logged and do not stop the download.
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try
                                g_MainForm.RefreshDeviceList()

                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, err)
                                End If

                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, err)
                                End If

                                Device.DownloadLogs()
                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try

                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            ' GoOff: the device is powered off. Only on success is it removed from
                            ' g_Cradles, detached from this cradle and both LEDs switched off. A
                            ' failed power-off leaves Device attached.
                            Try
                                ret = Device.PowerOffWrite()
                                If ret <> 0 Then
                                    err = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, err)
                                Else
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo))
                                    g_MainForm.WriteLogList(1, err)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    ' Clearing Device makes the next CradleCheck see an empty
                                    ' deviceSno for this cradle.
                                    Device = Nothing
                                    g_MainForm.RefreshDeviceList()

                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                    If ret <> 0 Then
                                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                        g_MainForm.WriteLogList(1, err)
                                    End If

                                    ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                    If ret <> 0 Then
                                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                        g_MainForm.WriteLogList(1, err)
                                    End If

                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try

                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try

                                ' ClearLogs: LEDs blink orange while DataLogClearExec runs, then
                                ' BalvePompRead is polled once per second until
                                ' DataLogClear.Complete. Completion restarts the auto power-off
                                ' deadline at now plus WaitingTimeForAutoPowerOff and turns both
                                ' LEDs solid orange.
                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If ret <> 0 Then
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, err)
                                End If

                                ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If ret <> 0 Then
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                    g_MainForm.WriteLogList(1, err)
                                End If

                                err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo))
                                g_MainForm.WriteLogList(1, err)

                                ret = Device.DataLogClearExec()
                                If ret <> 0 Then
                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo))
                                    g_MainForm.WriteLogList(1, err)
                                    ' Setting Standby on failure makes the wait loop below end
                                    ' after one pass, because it leaves only once the status is no
                                    ' longer ClearLogs.
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If

                                While (True)
                                    ret = Device.BalvePompRead()
                                    If ret <> 0 Then
                                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo))
                                        g_MainForm.WriteLogList(1, err)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                    End If

                                    If Device.DataLogClear.Complete Then
                                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo))
                                        g_MainForm.WriteLogList(1, err)
                                        Device.AutoPowerOffTime = Date.Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()

                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                        If ret <> 0 Then
                                            err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                            g_MainForm.WriteLogList(1, err)
                                        End If

                                        ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                        If ret <> 0 Then
                                            err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                                            g_MainForm.WriteLogList(1, err)
                                        End If

                                    End If

                                    ' The loop's exit depends on the status, not directly on
                                    ' completion. Both the read-failure path and the completion
                                    ' path set Standby.
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then Exit While
                                    System.Threading.Thread.Sleep(1000)
                                End While

                            Catch ex As Exception

                            Finally
                                m_Polling = True
                            End Try

                        End If

                        ' Idle keep-alive while a device task is pending: if at least 58 seconds
                        ' have passed since LastSendTime and the last command was not an "EP,R"
                        ' request, a connection-confirm read is sent. Substring(1, 9) logs the
                        ' frame without its leading STX.
                        If InStr(LastCommand, "EP,R") = 0 AndAlso LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString() & " " & LastCommand.Substring(1, 9))
                            ret = DeviceConnectionConfirmRead()
                        End If
                    End If
                End If
                ' This sleep sets how often m_Polling and the due time are examined.
                System.Threading.Thread.Sleep(100)
            End While

        Catch ex As Exception
            ' Reached only by exceptions outside the inner Try blocks. After logging, the While
            ' loop has been left and the thread returns.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' Reconciles the seated instrument with Device. It asks the cradle for the model, skipping
    ''' this while a download runs. "NOTUSED" or "BUSY" drops any attached device. Otherwise a
    ''' temporary EAGLE2 with ID -1 reads the instrument's serial, and the check attaches a new
    ''' device, deletes a different one, completes a download, or runs battery and auto power-off
    ''' checks on the same one. Failures are raised as exceptions; the handlers below count them in
    ''' CradleErrorCount, and above g_Setting.TimeOutB the cradle becomes STS_ERROR.
    ''' </summary>
    Friend Sub CradleCheck()

        Dim err As String = Nothing
        Dim deviceTmp, d As BaseDevice
        Dim cradleTmp As BaseCradle
        Dim deviceSno, serialNo As String
        Dim model As String
        Dim ret As Integer
        Dim pre_cradleErrString As EnumErrString

        Try

            d = Nothing
            deviceTmp = Nothing
            cradleTmp = Nothing

            deviceSno = ""
            serialNo = ""
            model = ""

            Try

                If Not Device Is Nothing Then
                    ' Device is copied into d once, so later steps work on the same object even
                    ' after Device is reassigned during the check.
                    d = Device
                    deviceSno = d.SerialNo

                    ' During a download the device's own Model stands in for the cradle's reply,
                    ' and the RC query below is skipped.
                    If d.Status = BaseDevice.EnumStatus.Download Then
                        model = d.Model
                    Else
                        model = ""
                    End If
                Else
                    d = Nothing
                    deviceSno = ""
                    model = ""
                End If

                ' CradleErrString is reset to Standby at the start of every check; only the
                ' duplicate-serial path below sets another value.
                pre_cradleErrString = CradleErrString
                CradleErrString = EnumErrString.Standby

                ' EnablePolling is rechecked before each stage, so a running check stops at the
                ' next stage boundary once polling is disabled.
                If Not EnablePolling Then Exit Sub

                If model = "" Then
                    ret = DeviceConnectionConfirmRead()
                    If ret <> 0 Then
                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read)
                        Throw New Exception(err)
                    End If

                    model = DeviceConnectionConfirm.Read
                End If

                ' Any reply other than "NOTUSED" or "BUSY" is taken as a model name, meaning an
                ' instrument is seated.
                If model <> "NOTUSED" And model <> "BUSY" Then

                    If Not EnablePolling Then Exit Sub

                    ' The temporary device gets ID -1, which the exception handlers remove from
                    ' g_Cradles. Its datetimeTmp stamp later yields the download duration logged
                    ' for this device.
                    deviceTmp = New EAGLE2
                    deviceTmp.Cradle = Me
                    deviceTmp.ID = -1
                    deviceTmp.datetimeTmp = Now

                    ret = deviceTmp.SerialNumberRead()

                    If ret <> 0 Then
                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address)
                        Throw New Exception(err)
                    End If

                    ' A serial already registered on a cradle with a different PortName is a
                    ' duplicate. It is logged, Device is cleared, CradleErrString becomes
                    ' DuplicateSerialNo, and the thrown exception sends control to the error
                    ' handler. A match on this same port is accepted.
                    cradleTmp = g_Cradles.cradleByDeviceSerialNo(deviceTmp.SerialNumber.Read)

                    If Not cradleTmp Is Nothing AndAlso cradleTmp.PortName <> PortName Then
                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(deviceTmp.SerialNumber.Read))
                        g_MainForm.WriteLogList(1, err)
                        deviceTmp = Nothing
                        Device = deviceTmp
                        cradleTmp = Nothing
                        CradleErrString = EnumErrString.DuplicateSerialNo
                        g_MainForm.RefreshDeviceList()
                        Throw New Exception(err)
                    Else
                        deviceTmp.SerialNo = deviceTmp.SerialNumber.Read
                        serialNo = deviceTmp.SerialNumber.Read
                    End If

                    If Not EnablePolling Then Exit Sub

                    'cradle.device=null and device in cradle
                    If deviceSno = "" And serialNo <> "" Then

                        ' New instrument: it becomes Device, is confirmed with "SM-EG2", receives
                        ' the cradle's display data through InstrumentDisplayRead and
                        ' RefreshDisplay, is confirmed again with an empty model, and then
                        ' Prepare_read is called.
                        Device = deviceTmp
                        ret = deviceTmp.DeviceConnectionConfirmRead("SM-EG2")
                        If ret <> 0 Then

                        End If

                        ret = InstrumentDisplayRead()
                        If ret = 0 Then deviceTmp.RefreshDisplay(m_InstrumentDisplayData)

                        ret = deviceTmp.DeviceConnectionConfirmRead("")

                        If ret <> 0 Then

                        End If

                        deviceTmp.Prepare_read()

                    ElseIf deviceSno <> "" And serialNo <> "" And serialNo <> deviceSno Then

                        ' A different instrument is seated than the one attached. Only the old
                        ' object is deleted in this pass; the newly read instrument is not
                        ' attached here.
                        Delete_object(deviceSno)

                    ElseIf deviceSno <> "" And serialNo <> "" And serialNo = deviceSno Then

                        ' Same instrument still seated: the temporary object is dropped and work
                        ' continues on d.
                        deviceTmp = Nothing

                        ' Download completion: the time since datetimeTmp is logged, the display
                        ' is refreshed, and getAllParameter reads the data. If d reports
                        ' Downloaded and ClearLogAfterStored is set, its logs are cleared before
                        ' AutoCheck. A getAllParameter failure throws and skips everything after
                        ' it.
                        If m_Polling And d.Status = BaseDevice.EnumStatus.Download Then

                            Dim spanTime As TimeSpan = Now.Subtract(d.datetimeTmp)

                            ' Minutes and Seconds are TimeSpan components, so spans over an hour
                            ' show only the remainder; for example, 1:02:05 is logged as 02:05.
                            g_AppLog.WriteLine(2, "Download GX->DM (" & d.SerialNo & ") " & Format(spanTime.Minutes, "00") & ":" & Format(spanTime.Seconds, "00"))

                            ret = d.DeviceConnectionConfirmRead("SM-EG2")
                            If ret <> 0 Then

                            End If

                            ret = InstrumentDisplayRead()
                            If ret = 0 Then d.RefreshDisplay(m_InstrumentDisplayData)

                            ret = d.DeviceConnectionConfirmRead("")

                            If ret <> 0 Then

                            End If

                            ret = d.getAllParameter()
                            If ret <> 0 Then

                                err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), deviceSno)
                                Throw New Exception(err)

                            Else
                                If d.Downloaded And g_Setting.ClearLogAfterStored Then

                                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), serialNo)
                                    g_MainForm.WriteLogList(1, err)

                                    d.Status = BaseDevice.EnumStatus.ClearLogs
                                    ret = d.DataLogClearExec()
                                    If ret <> 0 Then
                                        err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), d.SerialNo)
                                        g_MainForm.WriteLogList(1, err)
                                    Else
                                        ' Unlike the ClearLogs branch in Polling, this wait stops
                                        ' on the first read failure as well as on completion, and
                                        ' Standby is set either way.
                                        While (True)
                                            ret = d.BalvePompRead()
                                            If ret <> 0 Then
                                                err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), d.SerialNo)
                                                g_MainForm.WriteLogList(1, err)
                                                Exit While
                                            End If

                                            If d.DataLogClear.Complete Then
                                                err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), d.SerialNo)
                                                g_MainForm.WriteLogList(1, err)
                                                Exit While
                                            End If

                                            System.Threading.Thread.Sleep(1000)
                                        End While

                                        d.Status = BaseDevice.EnumStatus.Standby
                                    End If
                                End If

                                AutoCheck(d)

                            End If

                            ' Reached only after getAllParameter succeeded. A charge State of 2
                            ' marks the device as charging and resets its intTmp.
                            ret = ChargeStateRead()

                            If ChargeState.State = 2 Then
                                d.Status = BaseDevice.EnumStatus.Charge
                                d.intTmp = 0
                            End If

                            ' STS_FAILURE is kept as it is; any other status becomes STS_NORMAL
                            ' and the error count restarts at 0.
                            If Not CradleStatus = EnumStatus.STS_FAILURE Then
                                CradleStatus = EnumStatus.STS_NORMAL
                            Else

                            End If

                            CradleErrorCount = 0

                            g_MainForm.RefreshDeviceList()

                        Else
                            ' Same instrument, not downloading: battery and auto power-off checks
                            ' run, with EnablePolling rechecked around each.
                            If Not EnablePolling Then Exit Sub
                            BatteryCheck(d)
                            If Not EnablePolling Then Exit Sub
                            AutoPowerOff(d)
                            If Not EnablePolling Then Exit Sub
                        End If

                    End If

                Else

                    If deviceSno <> "" Then

                        ' The cradle is empty or busy, so the previously attached object is
                        ' deleted and the cradle status and error count are reset.
                        Delete_object(deviceSno)

                        CradleStatus = EnumStatus.STS_NORMAL
                        CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()

                    Else

                    End If

                    ' Both LEDs are switched off only when BUMP and then CAL both read RED. Each
                    ' result is taken from CradleLED.Read, which a failed read leaves at 0.
                    CradleLEDRead(BaseCradle.EnumLEDPosition.BUMP)
                    If CradleLED.Read = BaseCradle.EnumLED.RED Then
                        CradleLEDRead(BaseCradle.EnumLEDPosition.CAL)
                        If CradleLED.Read = BaseCradle.EnumLED.RED Then
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                            CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        End If
                    End If

                End If

                ' A check that reaches this point without an exception clears an earlier STS_ERROR
                ' and its error count.
                If CradleStatus = EnumStatus.STS_ERROR Then
                    CradleStatus = EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleEAGLE2")
                End If

            Catch exAbort As System.Threading.ThreadAbortException

                ' On a thread abort mid-check, any device registered under the temporary ID -1 is
                ' removed. The runtime re-raises the abort after this Catch, and the Finally still
                ' runs.
                If Not deviceTmp Is Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    deviceTmp = Nothing
                End If

            Catch ex3 As Exception

                ' Any other failure is logged, the temporary device is removed, and the cradle is
                ' queried once more to decide whether the failure counts.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex3.Message & vbNewLine & ex3.StackTrace)

                If Not deviceTmp Is Nothing Then
                    g_Cradles.RemoveDeviceByID(-1)
                    deviceTmp = Nothing
                End If

                If Not EnablePolling Then Exit Sub

                ' LastCommand is saved and restored around this diagnostic query so that it does
                ' not replace the value Polling's idle check reads.
                Dim lastcommandTemp As String = LastCommand

                ret = DeviceConnectionConfirmRead()
                model = DeviceConnectionConfirm.Read


                LastCommand = lastcommandTemp


                ' If an instrument is still seated, the failure counts toward the error threshold.
                ' An empty or busy cradle instead returns the device objects to Standby.
                If model <> "NOTUSED" And model <> "BUSY" Then
                    'Err. count up
                    CradleErrorCount += 1
                Else
                    If Not d Is Nothing Then
                        d.Status = BaseDevice.EnumStatus.Standby
                    End If

                    If Not deviceTmp Is Nothing Then
                        deviceTmp.Status = BaseDevice.EnumStatus.Standby
                    End If
                End If

            Finally

                ' Once CradleErrorCount exceeds TimeOutB it is held at TimeOutB + 1, so it stops
                ' growing but stays above the threshold. Each check that ends there logs the
                ' message and sets STS_ERROR again. For example, with TimeOutB 3 the fourth
                ' counted failure sets STS_ERROR.
                If CradleErrorCount > g_Setting.TimeOutB Then
                    CradleErrorCount = g_Setting.TimeOutB + 1

                    err = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort)
                    g_MainForm.WriteLogList(1, err)

                    CradleStatus = EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleEAGLE2")
                End If

            End Try

        Catch ex1 As System.UnauthorizedAccessException
            ' An UnauthorizedAccessException ends the check with only a debug log entry.
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
            Exit Sub

        Catch ex2 As System.Threading.ThreadAbortException
            ' A thread abort ends the check without logging, and the runtime re-raises it after
            ' this handler.
            Exit Sub

        Catch ex As Exception
            ' Anything escaping the inner handlers is logged in full and reported in the form log
            ' as Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            err = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, err)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a USB dependent entry contains "\DUMMYE2\" and its registry Device
    ''' Parameters hold a PortName equal to m_CommPort. If no entry matches, or a lookup fails
    ''' first, the cradle calls Dispose(True) and returns False, and Polling skips its check for
    ''' that interval.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim regValues() As String
        Dim rtn As Boolean = False
        Dim err As String
        Dim regKey As String = ""

        Try
            ' UsbRegistryLock serialises this scan with any other code holding the same lock
            ' object.
            SyncLock UsbRegistryLock
                For Each mo As String In UsbDependents()
                    ' Entries are upper-cased so the marker matches regardless of the case the
                    ' enumeration returns.
                    Dim dependent As String = mo.ToUpper
                    Dim strIndx As Integer = InStr(dependent, "\DUMMYE2\")

                    If strIndx Then

                        ' The text past the marker, minus its final character, becomes the
                        ' instance key in the registry path below.
                        Dim serialNum As String = Mid(dependent, strIndx + Len("\dummyE2\") + 1)
                        'Delete last char
                        serialNum = Mid(serialNum, 1, Len(serialNum) - 1)
                        regKey = "SYSTEM\CurrentControlSet\Enum\USB\\dummyE2\\" & serialNum & "\Device Parameters"
                        Dim rk As Microsoft.Win32.RegistryKey = _
                           Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey)
                        ' OpenSubKey returns Nothing for a missing key, which simply skips this
                        ' entry.
                        If Not rk Is Nothing Then

                            regValues = rk.GetValueNames
                            ' Every value name is examined. A match sets rtn, but scanning of the
                            ' remaining entries continues.
                            For idx As Integer = 0 To regValues.GetUpperBound(0)
                                If regValues(idx) = "PortName" Then
                                    Dim portName As String = rk.GetValue(regValues(idx))
                                    If m_CommPort = portName Then rtn = True
                                End If
                            Next

                            rk.Close()
                        End If
                    End If
                Next
            End SyncLock

        Catch ex As UnauthorizedAccessException
            ' Registry permission errors are only logged. rtn keeps its value, so a failure before
            ' any match leads to Dispose below.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")

        Catch ex As System.Management.ManagementException
            ' A ManagementException from System.Management is also reported in the form log as
            ' Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            err = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, err)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

        Finally

        End Try

        ' Without a matching port the cradle disposes itself. Exceptions from Dispose are
        ' swallowed, so the method still returns False.
        If Not rtn Then

            Try
                Call Dispose(True)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & m_Address & " Not found ???")

            Catch ex1 As System.UnauthorizedAccessException

            Catch ex As Exception

            End Try

        End If

        Return rtn

    End Function

End Class
