Public Class Cradle03
    Inherits BaseCradle

    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        ' Starts as SDM-03. DeviceConnectionConfirmRead later switches it to GP-03, EC-03 or OX-03
        ' when the connection reply names one, and back to SDM-03 on a short reply.
        m_Model = "SDM-03"
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        ' ReadCradle runs before the polling thread exists, so the first poll starts with the
        ' cradle already read. Polling calls ReadCradle again whenever SerialNumber, RomNumber or
        ' SUMValue still holds Nothing.
        ReadCradle()
        m_Cnt += 1

        m_SolenoidCount = 1

        ' m_Polling must be True before the thread starts, because Polling treats False as a
        ' request to service the device's current Status instead of polling.
        m_Polling = True
        m_PollingThread = New System.Threading.Thread(AddressOf Polling)
        ' The loop in Polling never returns on its own, so a background thread is needed;
        ' otherwise it would keep the process alive at shutdown.
        m_PollingThread.IsBackground = True
        ' The thread name carries the cradle address, so each cradle's polling thread can be told
        ' apart.
        m_PollingThread.Name = "Polling" & CStr(m_Address)
        m_PollingThread.Start()

    End Sub

    ''' <summary>
    ''' Frames one command, sends it, and checks the reply, which is left in retStr. Return codes: 0
    ''' is success, -1 is a SendCommand timeout, -2 a checksum mismatch, -3 a NAK, -4 a short reply
    ''' or wrong header, and -5 means the first payload character is 0x1A. Other values come
    ''' straight from SendCommand and are logged as COM errors. For example, "EX","R","" becomes STX
    ''' "0001EX,R," ETX, then the CalculateSum text, then endStr.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        Dim addressStr As String
        Dim typeStr As String
        Dim cmdStr As String
        Dim strTmp As String
        Dim retErrTyp As Integer
        Dim retErr As Integer

        ' The address "00" and type "01" are fixed. With a two-character command the frame reads
        ' STX(0) address(1-2) type(3-4) cmd(5-6) comma(7) subcmd(8) comma(9), so the payload
        ' always starts at index 10, which is where every parser in this class reads.
        addressStr = "00"
        typeStr = "01"

        cmdStr = STX & addressStr & typeStr & cmd & "," & subcmd & "," & data & ETX
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        ' The exhaustion check sits at the top of the loop, so there are MaxRetry attempts in
        ' total. With MaxRetry 3, attempts run with errCount 1, 2 and 3; at 4 the last code is
        ' logged and returned.
        Dim errCount As Integer = 1

        Do
            If errCount > g_Setting.MaxRetry Then
                strTmp = "Command " & cmd & " "
                ' Turns the last attempt's code into log text. -5 never reaches this point,
                ' because it is returned as soon as it appears.
                Select Case retErrTyp
                    Case Is = -1
                        strTmp = strTmp & "Timeout error"
                    Case Is = -2
                        strTmp = strTmp & "Check sum error"
                    Case Is = -3
                        strTmp = strTmp & "Response error"
                    Case Is = -4
                        strTmp = strTmp & "Header error"
                    Case Else
                        strTmp = strTmp & "COM error"
                End Select

                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, strTmp)
                Return retErrTyp
            End If

            If errCount > 1 Then
                ' The attempt number is shown in the UI log only for retries, not for the first
                ' send.
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(errCount) & ") ]")
            End If

            ' Cleared before each send so that a failed exchange cannot leave the previous
            ' attempt's reply behind for the checks below.
            retStr = ""
            ' The port signal is raised only for the duration of SendCommand and lowered straight
            ' after, whatever the result.
            g_MainForm.SetPortSignal = True
            retErrTyp = SendCommand(cmdStr, retStr)
            g_MainForm.SetPortSignal = False

            If retErrTyp = -1 Then
                strTmp = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, strTmp)
            End If

            If retErrTyp = 0 Then
                ' The checks run in stages: header first, then checksum, then status character.
                ' Each later stage runs only while the code is still 0, so the first failure
                ' decides the code.
                If retStr.Length < 10 Then
                    retErrTyp = -4
                End If
                If Not retStr.Substring(0, 1) = STX Then
                    retErrTyp = -4
                End If

                ' The reply must echo the first eight characters of the frame just sent: STX,
                ' address, type, the two-character command and the comma. A reply to a different
                ' command therefore counts as a header error.
                If Not retStr.Substring(0, 8) = cmdStr.Substring(0, 8) Then
                    retErrTyp = -4
                End If
            End If

            If retErrTyp = 0 Then
                If Not ChechSum(retStr) Then
                    retErrTyp = -2
                End If
            End If

            If retErrTyp = 0 Then
                ' Index 10 is the first payload character. A NAK there means the cradle rejected
                ' the command.
                If retStr.Substring(10, 1) = NAK Then
                    retErrTyp = -3
                End If
                If retStr.Substring(10, 1) = Chr(&H1A) Then
                    ' Unlike the other errors, -5 ends the loop at once and goes back to the
                    ' caller without any retry.
                    retErrTyp = -5
                End If
            End If


            ' Every retry, and every failed attempt, is written both to the UI list and to the
            ' debug log, with its attempt number and code.
            If errCount > 1 Or Not retErrTyp = 0 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(errCount) & ") -> " & retErrTyp & " ]")
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(errCount) & ") -> " & retErrTyp & " ]")
            End If

            If retErrTyp = 0 Or retErrTyp = -5 Then
                Return retErrTyp
            End If

            ' After a checksum error (-2), or a negative COM code other than -1, -3 or -4, the
            ' next attempt sends the same command with NAK in place of the data. After a timeout,
            ' NAK, header error or positive code, the original frame is sent again.
            If (retErrTyp < 0 AndAlso Not retErrTyp = -1) And Not retErrTyp = -3 And Not retErrTyp = -4 Then
                cmdStr = STX & addressStr & typeStr & cmd & "," & subcmd & "," & NAK & ETX
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = STX & addressStr & typeStr & cmd & "," & subcmd & "," & data & ETX
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If
            errCount += 1
        Loop

    End Function

    ''' <summary>
    ''' Recomputes the checksum over the reply from its start through ETX, then compares it with the
    ''' two characters just before the last one. InStr is 1-based, so its result equals the length
    ''' up to and including ETX: with ETX at index 12, InStr gives 13 and Substring(0,13) keeps ETX.
    ''' For a 20-character reply the sum is read from indexes 17-18, which assumes exactly one end
    ''' character follows it.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim cmd As String
        Dim Sum As String

        cmd = cmdStr.Substring(0, InStr(cmdStr, ETX))

        Sum = cmdStr.Substring(cmdStr.Length - 2 - 1, 2)

        If Not CalculateSum(cmd) = Sum Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the instrument display text with EX R. The payload runs from index 10 and leaves off
    ''' the last four characters (ETX, two sum characters, end character). A 30-character reply
    ''' gives Substring(10,16).
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Try
            ' Each command method sets the shared m_CommTimeOut to TimeOutA before sending.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "EX"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            m_InstrumentDisplayData = retStr.Substring(10, Len(retStr) - 10 - 4)

            Return 0

        Catch ex As Exception
            ' Any exception, including a Substring on a reply too short for the expected field,
            ' becomes -9 here instead of reaching the polling thread.
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the display with EX W. The whole exchange is repeated until the first payload
    ''' character is ACK. With MaxRetry 3 it is sent up to four times, each send with its own inner
    ''' retries, and -5 is returned if ACK never comes.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "EX"
            Dim subcmd As String = "W"
            Dim data As String = dat
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If ACK = retStr.Substring(10, 1) Then
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Try
            ' Cleared first, so a failed or thrown read leaves Nothing rather than the previous
            ' value.
            m_ElectromagneticValveControl.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "BC"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' The whole raw reply is stored, framing and checksum included, not only the payload.
            m_ElectromagneticValveControl.Read = retStr

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends BC W with the given flag text. The cradle must echo that text at the start of the
    ''' payload. The empty Then branch means a mismatch simply falls through to the retry count, and
    ''' only a matching echo leaves the loop.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Try
            m_ElectromagneticValveControl.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "BC"
            Dim subcmd As String = "W"
            Dim data As String = valveOpenFlag
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If Not data = retStr.Substring(10, data.Length) Then
                Else
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop

            ' Set only after an echo has matched; on any failure it stays Nothing.
            m_ElectromagneticValveControl.Write = retStr

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Asks the cradle with RC R what is seated in it. CradleCheck treats the trimmed results
    ''' "NOTUSED" and "BUSY" as no instrument, and any other text as an instrument to identify.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Try
            m_DeviceConnectionConfirm.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "RC"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' A reply of 22 or more characters carries a 12-character field at indexes 10-21. The
            ' model is taken from the first of GP, EC or OX found in it, checked in that order. If
            ' none is found, the model stays as it was.
            If retStr.Length > 21 Then
                m_DeviceConnectionConfirm.Read = retStr.Substring(10, 12).Trim

                If InStr(m_DeviceConnectionConfirm.Read, "GP") Then
                    m_Model = "GP-03"
                ElseIf InStr(m_DeviceConnectionConfirm.Read, "EC") Then
                    m_Model = "EC-03"
                ElseIf InStr(m_DeviceConnectionConfirm.Read, "OX") Then
                    m_Model = "OX-03"
                End If
            Else
                ' A shorter reply has a 7-character field, and the model falls back to SDM-03.
                m_DeviceConnectionConfirm.Read = retStr.Substring(10, 7).Trim
                m_Model = "SDM-03"
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Try
            m_CradleLED.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "RK"
            Dim subcmd As String = "R"
            ' The position enum turns into its numeric text through implicit conversion, which
            ' forms the data field.
            Dim data As String = position
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' Only the first payload character is parsed as a Short. CradleCheck compares this
            ' value with 2 to decide whether to switch the LEDs off.
            m_CradleLED.Read = CShort(retStr.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Try
            m_CradleLED.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "RK"
            Dim subcmd As String = "W"
            ' The data is "position,led" in numeric form, and the echo check below compares the
            ' whole string at the payload start.
            Dim data As String = position & "," & Led
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If Not data = retStr.Substring(10, data.Length) Then
                Else
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop


            ' After an echo has matched, the first payload character is stored in
            ' m_CradleLED.Read.
            m_CradleLED.Read = CShort(retStr.Substring(10, 1))

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads BP and stores the first payload character, trimmed, as an Integer. A non-numeric
    ''' character throws and yields -9.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Try
            m_BalvePompCradle.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "BP"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            m_BalvePompCradle.Read = CInt(retStr.Substring(10, 1).Trim())


            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function

    ''' <summary>
    ''' Sends the value as BP W data once, with no echo loop; only MakeCmdStrAndSendCmdStr's own
    ''' retries apply. The stored value is then parsed from the reply's first payload character.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Try
            m_BalvePompCradle.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "BP"
            Dim subcmd As String = "W"
            Dim data As String = value
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            m_BalvePompCradle.Read = CInt(retStr.Substring(10, 1).Trim)


            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function

    Public Overrides Function SerialNumberRead() As Integer
        Try
            m_SerialNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "IN"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' The serial number is a fixed 20-character field. A blank field is stored as twenty
            ' dashes instead of empty text; otherwise the untrimmed field is kept, trailing spaces
            ' included.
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
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "IN"
            Dim subcmd As String = "W"
            ' Padding to 20 makes the sent data match the fixed field that the echo check
            ' compares. "AB12" is sent as "AB12" followed by 16 spaces.
            Dim data As String = sno.PadRight(20)
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If Not data = retStr.Substring(10, data.Length) Then
                Else
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop


            ' The confirmed 20-character field replaces the stored serial number, so no separate
            ' read is needed afterward.
            m_SerialNumber.Read = retStr.Substring(10, 20)

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "VP"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' The ROM number is a 5-character field, stored trimmed.
            m_RomNumber.Read = retStr.Substring(10, 5).Trim

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "VS"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' An ACK as the first payload character means the reply carries no sum value, and
            ' "----" is stored instead. Otherwise a 4-character field is kept as is.
            If Not retStr.Substring(10, 1) = ACK Then
                m_SUMValue.Read = retStr.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"

            End If

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    Public Overrides Function ChargeStateRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "JB"
            Dim subcmd As String = "R"
            Dim data As String = ""
            Dim retStr As String = ""

            retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

            If Not retErr = 0 Then
                Return retErr
            End If

            ' The previous State is saved before it is overwritten, so LastState and State
            ' together show a change between two polls.
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(retStr.Substring(10, 1))
            ' State is the decimal digit at index 10, and Sec is four hex digits at indexes 12-15,
            ' with index 11 skipped. A payload "1,012C" gives State 1 and Sec 300.
            m_ChargeState.Sec = CInt("&H" & retStr.Substring(12, 4))

            Return 0

        Catch ex As Exception
            Return -9

        End Try

    End Function

    ''' <summary>
    ''' Sends JB S. With empty data the echo comparison takes a zero-length substring, so any reply
    ''' that passed validation ends the loop on the first round.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "JB"
            Dim subcmd As String = "S"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If Not data = retStr.Substring(10, data.Length) Then
                Else
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop

            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function

    ''' <summary>
    ''' Sends JB E, following the same empty-data echo pattern as ChargeStart.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim retErr As Integer
            Dim cmd As String = "JB"
            Dim subcmd As String = "E"
            Dim data As String = ""
            Dim retStr As String = ""
            Dim errCount As Integer = 1

            Do
                retErr = MakeCmdStrAndSendCmdStr(cmd, subcmd, data, EOT, retStr)

                If Not retErr = 0 Then
                    Return retErr
                End If

                If Not data = retStr.Substring(10, data.Length) Then
                Else
                    Exit Do
                End If

                If errCount > g_Setting.MaxRetry Then
                    Return -5
                End If
                errCount += 1
            Loop


            Return 0

        Catch ex As Exception
            Return -9

        End Try
    End Function

    Friend Sub Polling()
        ' The first pass waits three seconds after the thread starts.
        System.Threading.Thread.Sleep(3000)

        Try
            ' Initialised to Now, so the first poll runs as soon as the delay ends; after that,
            ' lastPollTime holds the next due time.
            Dim lastPollTime As Date = Now

            While True
                If m_Polling Then
                    If Now >= lastPollTime Then

                        ' When the port can no longer be matched to a USB device, CradleCheck is
                        ' skipped, but the next due time is still pushed out, so the check repeats
                        ' only once per interval.
                        If ConfirmCommPort() Then
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then
                                ReadCradle()
                            End If
                            CradleCheck()
                        End If
                        ' The interval is measured from the end of this pass, so a slow
                        ' CradleCheck delays the next one.
                        lastPollTime = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else

                    ' m_Polling is False here, meaning the device's Status asks for service. Each
                    ' handled status resets m_Polling to True in its Finally block, so one pass
                    ' handles it once even if an exception occurs.
                    If Not (Device Is Nothing) Then
                        ' Download: refreshes the list, sets both LEDs blinking orange, then runs
                        ' the device's log download on this thread. Exceptions from this branch
                        ' are swallowed without logging.
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try

                                g_MainForm.RefreshDeviceList()

                                Dim retErr As Integer
                                Dim strTmp As String
                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                Device.DownloadLogs()

                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            Try

                                Dim retErr As Integer
                                Dim strTmp As String
                                ' On a confirmed power-off the device is removed by ID, the model
                                ' goes back to SDM-03, and both LEDs are switched off. On failure
                                ' only a message is logged and the device stays listed.
                                retErr = Device.PowerOffWrite()

                                If Not retErr = 0 Then
                                    strTmp = g_ClsAppMessage.GetMessage("Message061")

                                    g_MainForm.WriteLogList(1, strTmp)
                                Else
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    m_Model = "SDM-03"
                                    Debug.Print("Device = " & CStr(Device Is Nothing))

                                    g_MainForm.RefreshDeviceList()

                                    retErr = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                    If Not retErr = 0 Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                    End If

                                    retErr = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                    If Not retErr = 0 Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                    End If

                                End If
                            Catch ex As Exception
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.Reload Then
                            ' Reload: LEDs blink while getAllParameter runs. A success pushes the
                            ' next poll a full interval out. Status becomes Standby whether or not
                            ' the reload succeeded.
                            Try
                                g_MainForm.RefreshDeviceListStatus()

                                Dim retErr As Integer
                                Dim strTmp As String

                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If


                                retErr = Device.getAllParameter()

                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Device.SerialNo, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                Else
                                    lastPollTime = Now.AddSeconds(g_Setting.InquiryInterval)
                                    g_MainForm.RefreshDeviceList()
                                End If


                                Device.Status = BaseDevice.EnumStatus.Standby

                                retErr = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                retErr = CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If


                            Catch ex As Exception
                                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            ' ClearLogs: starts the log clear, then checks CheckComplete("XC")
                            ' once a second. When it completes, the auto power-off time is set
                            ' from now and the LEDs turn solid orange.
                            Try
                                Dim retErr As Integer
                                Dim strTmp As String

                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                retErr = CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                End If

                                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")

                                g_MainForm.WriteLogList(1, strTmp)
                                retErr = Device.DataLogClearExec
                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                    ' Setting Standby on a failed clear command makes the wait
                                    ' loop below exit after its first check.
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If

                                Do
                                    If Device.CheckComplete("XC") Then
                                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, strTmp)
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()

                                        retErr = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
                                        If Not retErr = 0 Then
                                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strTmp)
                                        End If

                                        retErr = CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
                                        If Not retErr = 0 Then
                                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, strTmp)
                                        End If

                                    End If
                                    ' The wait ends as soon as Status leaves ClearLogs, whether
                                    ' through completion above or through another change.
                                    If Not Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                                        Exit Do
                                    End If
                                    System.Threading.Thread.Sleep(1000)
                                Loop

                            Catch ex As Exception

                            Finally
                                m_Polling = True
                            End Try
                        End If

                        ' An idle keepalive, run only in this branch: when nothing has been sent
                        ' for 58 seconds, an RC query is issued. The log shows the gap and
                        ' LastCommand's characters 1-9 (address, type, command, comma,
                        ' subcommand).
                        If Not LastSendTime.AddSeconds(58) > Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                            Dim retErr As Integer
                            retErr = DeviceConnectionConfirmRead()
                        End If
                    End If
                End If

                ' The 100 ms sleep only sets how fast the loop spins; the InquiryInterval check
                ' decides when a poll actually runs.
                System.Threading.Thread.Sleep(100)
            End While
        Catch ex As Exception
            ' An exception that gets this far ends the loop, and with it the thread, after being
            ' logged.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs one poll cycle. Failures are signalled with Err.Raise so control jumps to the Catch
    ''' block. That block raises CradleErrorCount unless the cradle reports no instrument, and
    ''' Finally sets STS_ERROR once the count passes TimeOutB.
    ''' </summary>
    Friend Sub CradleCheck()

        Dim strTmp As String
        Dim dev As BaseDevice = Nothing
        Dim device2 As BaseDevice = Nothing
        Dim cradle2 As BaseCradle = Nothing
        Dim serialNoBefore As String = ""
        Dim connectionRead As String = ""
        Dim serialNoRead As String = ""
        Dim sts As Short = 0

        Dim retErr As Integer


        Try
            If Not (Device Is Nothing) Then
                dev = Device
                serialNoBefore = dev.SerialNo

                ' During a download the device's model is used as the connection answer, so the RC
                ' query below is skipped for that cycle.
                If dev.Status = BaseDevice.EnumStatus.Download Then
                    connectionRead = dev.Model
                Else
                    connectionRead = ""
                End If
            Else
                dev = Nothing
                serialNoBefore = ""
                connectionRead = ""
            End If

            Dim oldCradleErrorString As EnumErrString = CradleErrString
            ' The error string is reset to Standby every cycle, and only the duplicate-serial case
            ' below sets it again.
            CradleErrString = EnumErrString.Standby

            ' EnablePolling is checked again between steps so that the cycle can stop early.
            ' Finally still runs on each of these exits.
            If Not Me.EnablePolling Then
                Exit Sub
            End If

            If connectionRead = "" Then
                retErr = DeviceConnectionConfirmRead()
                If Not retErr = 0 Then
                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                    Err.Raise(vbObjectError + 513, , strTmp)
                End If
                connectionRead = DeviceConnectionConfirm.Read
            End If


            If connectionRead <> "NOTUSED" And connectionRead <> "BUSY" Then
                If Not Me.EnablePolling Then
                    Exit Sub
                End If

                ' A temporary device with ID -1 is made only to read the serial number through
                ' this cradle. The error handlers remove ID -1 if the cycle fails.
                device2 = New sereis03
                device2.Cradle = Me
                device2.ID = -1
                device2.datetimeTmp = Now

                retErr = device2.SerialNumberRead

                If Not retErr = 0 Then
                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                    Err.Raise(vbObjectError + 513, , strTmp)
                End If

                ' Looks for another cradle that already holds this serial number. A match on a
                ' different port is reported as a duplicate: this cradle's Device is cleared and
                ' the cycle fails.
                cradle2 = g_Cradles.cradleByDeviceSerialNo(device2.SerialNumber.Read)

                If Not (cradle2 Is Nothing) Then
                    If Not cradle2.PortName = Me.PortName Then
                        strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(device2.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(1, strTmp)
                        device2 = Nothing
                        Device = device2

                        cradle2 = Nothing

                        CradleErrString = EnumErrString.DuplicateSerialNo

                        g_MainForm.RefreshDeviceList()


                        Err.Raise(vbObjectError + 513, , strTmp)
                    End If
                    device2.SerialNo = device2.SerialNumber.Read
                    serialNoRead = device2.SerialNumber.Read
                Else
                    device2.SerialNo = device2.SerialNumber.Read
                    serialNoRead = device2.SerialNumber.Read
                End If

                If Not Me.EnablePolling Then
                    Exit Sub
                End If


                ' Compares the serial number before with the one read now. Empty before and
                ' non-empty now attaches device2 and reads its display. Two different non-empty
                ' values delete the old device. Equal values drop device2 and keep working with
                ' dev.
                If serialNoBefore = "" And Not serialNoRead = "" Then

                    Device = device2
                    device2.Prepare_read()

                    retErr = InstrumentDisplayRead()
                    If retErr = 0 Then
                        device2.RefreshDisplay(m_InstrumentDisplayData)
                    End If

                ElseIf Not serialNoBefore = "" And Not serialNoRead = "" And Not serialNoRead = serialNoBefore Then
                    Delete_object(serialNoBefore)
                ElseIf Not serialNoBefore = "" And Not serialNoRead = "" And serialNoRead = serialNoBefore Then

                    device2 = Nothing

                    ' Download GX->PC
                    If m_Polling And dev.Status = BaseDevice.EnumStatus.Download Then

                        Dim t As TimeSpan = Now.Subtract(dev.datetimeTmp)

                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "Download GX->DM (" & dev.SerialNo & ") " & Format(t.Minutes, "00") & ":" & Format(t.Seconds, "00"))

                        ' Download handling: writes 0 through BalvePompWrite, refreshes the
                        ' display, then re-reads all parameters. Logs are cleared only when the
                        ' device was downloaded and ClearLogAfterStored is set, and
                        ' CheckComplete("XC") is then awaited once a second.
                        retErr = dev.BalvePompWrite(0)
                        If Not retErr = 0 Then
                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_Address, "", "")
                            Err.Raise(vbObjectError + 513, , strTmp)
                        End If

                        retErr = InstrumentDisplayRead()
                        If retErr = 0 Then
                            dev.RefreshDisplay(m_InstrumentDisplayData)
                        End If

                        retErr = dev.getAllParameter

                        If Not retErr = 0 Then
                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), serialNoBefore, "", "")
                            Err.Raise(vbObjectError + 513, , strTmp)
                        Else
                            If dev.Downloaded And g_Setting.ClearLogAfterStored Then
                                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), serialNoRead, "", "")
                                g_MainForm.WriteLogList(1, strTmp)

                                dev.Status = BaseDevice.EnumStatus.ClearLogs
                                retErr = dev.DataLogClearExec

                                If Not retErr = 0 Then
                                    strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), dev.SerialNo, "", "")
                                    g_MainForm.WriteLogList(1, strTmp)
                                Else
                                    Do
                                        If dev.CheckComplete("XC") Then
                                            strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), dev.SerialNo, "", "")
                                            g_MainForm.WriteLogList(1, strTmp)
                                            Exit Do
                                        End If
                                        System.Threading.Thread.Sleep(1000)
                                    Loop
                                    dev.Status = BaseDevice.EnumStatus.Standby
                                End If
                            End If

                            AutoCheck(dev)
                        End If

                        ' A charge state of 2 marks the device as Charge and resets its intTmp
                        ' counter.
                        retErr = ChargeStateRead()
                        If Me.ChargeState.State = 2 Then
                            dev.Status = BaseDevice.EnumStatus.Charge
                            dev.intTmp = 0
                        End If

                        ' A successful download cycle clears the error count and sets the status
                        ' to normal, unless the cradle is in STS_FAILURE, which is kept.
                        If Not CradleStatus = EnumStatus.STS_FAILURE Then
                            CradleStatus = EnumStatus.STS_NORMAL
                        End If
                        CradleErrorCount = 0

                        g_MainForm.RefreshDeviceList()
                    Else

                        If Not (Me.EnablePolling) Then
                            Exit Sub
                        End If

                        ' Battery state check
                        BatteryCheck(dev)

                        If Not (Me.EnablePolling) Then
                            Exit Sub
                        End If

                        AutoPowerOff(dev)

                        If Not (Me.EnablePolling) Then
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ' NOTUSED or BUSY with a device still recorded means it was taken out, so it is
                ' deleted and the cradle status is reset to normal.
                If Not serialNoBefore = "" Then

                    Delete_object(serialNoBefore)

                    CradleStatus = EnumStatus.STS_NORMAL
                    CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()

                Else
                    g_MainForm.WriteLogList(2, "Cradle " & m_CommPort & " Not Used")
                End If

                ' Both LEDs are switched off only when BUMP reads 2 and CAL also reads 2.
                CradleLEDRead(EnumLEDPosition.BUMP)
                If CradleLED.Read = 2 Then
                    CradleLEDRead(EnumLEDPosition.CAL)
                    If CradleLED.Read = 2 Then
                        CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                        CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                    End If
                End If

            End If


            ' A cycle that reaches this point without error clears a latched STS_ERROR.
            If CradleStatus = EnumStatus.STS_ERROR Then
                CradleStatus = EnumStatus.STS_NORMAL
                CradleErrorCount = 0
                g_MainForm.RefreshDeviceList()
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2012")
            End If

        Catch ex1 As System.Threading.ThreadAbortException
            If Not device2 Is Nothing Then
                ' On thread abort, only the temporary device (ID -1) is removed; the error count
                ' is left unchanged.
                g_Cradles.RemoveDeviceByID(-1)
                device2 = Nothing
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            If Not device2 Is Nothing Then
                g_Cradles.RemoveDeviceByID(-1)
                device2 = Nothing
            End If

            If Not Me.EnablePolling Then
                Exit Sub
            End If

            ' LastCommand is saved and restored around this extra RC query, so it still holds the
            ' value it had before the query.
            Dim lastcmd As String = LastCommand

            retErr = DeviceConnectionConfirmRead()
            connectionRead = DeviceConnectionConfirm.Read

            LastCommand = lastcmd

            ' The error count rises only when an instrument is still reported. NOTUSED or BUSY
            ' instead puts the recorded device back to Standby.
            If Not connectionRead = "NOTUSED" And Not connectionRead = "BUSY" Then
                CradleErrorCount += 1
            Else
                If Not (dev Is Nothing) Then
                    dev.Status = BaseDevice.EnumStatus.Standby
                End If

                If Not (device2 Is Nothing) Then
                    device2.Status = BaseDevice.EnumStatus.Standby
                End If
            End If


        Finally

            ' Finally runs on every exit, Exit Sub included. The count is capped at TimeOutB+1, so
            ' it stops growing. With TimeOutB 5, the sixth failing cycle brings the count to 6,
            ' which sets STS_ERROR, and it stays at 6.
            If CradleErrorCount > g_Setting.TimeOutB Then
                CradleErrorCount = g_Setting.TimeOutB + 1


                strTmp = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), m_CommPort, "", "")

                g_MainForm.WriteLogList(1, strTmp)
                CradleStatus = EnumStatus.STS_ERROR
                g_MainForm.RefreshDeviceList()
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2012")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when some USB device entry in the registry, under the fixed VID/PID text,
    ''' has a PortName equal to this cradle's m_CommPort. Any exception is logged and the result is
    ''' whatever was found before it was thrown.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean
        Dim found As Boolean = False
        Dim msg As String
        Dim subkey As String = ""
        Try

            ' The lock keeps cradles from reading the USB registry at the same time.
            SyncLock UsbRegistryLock
                For Each queryObj As String In UsbDependents()
                    Dim dependent As String = queryObj.ToUpper
                    Dim i As Integer = InStr(dependent, "\VID_23B1&PID_0006\")
                    If Not i = 0 Then
                        ' Takes the text after the marker, skipping the first character that
                        ' follows it, then drops the last character. The remainder is the instance
                        ' key placed into the Device Parameters path.
                        Dim t As String = Mid(dependent, i + Len("\VID_23B1&PID_0006\") + 1)
                        t = Mid(t, 1, Len(t) - 1)
                        subkey = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0006\\" & t & "\Device Parameters"
                        Dim sKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(subkey)
                        If Not sKey Is Nothing Then
                            Dim list() As String = sKey.GetValueNames
                            Dim j As Integer
                            For j = 0 To list.GetUpperBound(0)
                                If list(j) = "PortName" Then
                                    Dim PortName As String = CStr(sKey.GetValue(list(j)))
                                    ' Another matching entry does not end the search; every
                                    ' dependent is still checked, and a single match is enough.
                                    If m_CommPort = PortName Then
                                        found = True
                                    End If
                                End If
                            Next
                            sKey.Close()
                        End If
                    End If
                Next
            End SyncLock

        Catch ex1 As UnauthorizedAccessException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
        Catch ex2 As Management.ManagementException
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex2.Message & vbCrLf & ex2.StackTrace)
            ' A ManagementException also shows a message in the UI list, while the other
            ' exceptions are only logged.
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        If Not found Then
            ' A miss is logged at debug level, and Polling then skips CradleCheck for that
            ' interval.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "★Cradle " & m_Address & " Not found ???")
        End If
        Return found
    End Function
End Class
