' Drives one docking cradle over a serial port using a framed text protocol, and runs a background
' thread that keeps checking the cradle and the instrument docked in it. Each command method fills
' in a command code, a subcommand and data, then calls MakeCmdStrAndSendCmdStr, which builds the
' frame, sends it, validates the reply and retries. Payload fields are cut from the reply starting
' at character 10. The constructor reads the cradle's identity and solenoid type before it starts
' Polling, so those exchanges never overlap the thread. Polling either runs ConfirmCommPort and
' CradleCheck on a fixed interval or, while m_Polling is False, acts on the docked device's
' Status; each of its four status branches sets m_Polling back to True when it ends.
Imports DockingE2.General

Public Class CradleGX2009
    Inherits BaseCradle

    Protected m_ADValueAdd As StructureCommandResponse38

    ''' <summary>
    ''' Solenoid type reported by the cradle. SolenoidTypeRead starts it at 1 and sets
    ''' m_SolenoidCount to one more than it.
    ''' </summary>
    Protected m_SolenoidTypeValue As Integer

    ''' <summary>
    ''' pt goes to the base constructor and into the connect log line. The order matters: ReadCradle
    ''' and SolenoidTypeRead talk to the cradle on this thread before the polling thread exists, so
    ''' their exchanges cannot interleave with Polling's on the same port.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        MyBase.New(pt)
        m_Model = "SDM-2009"
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")
        ReadCradle()
        m_Cnt = m_Cnt + 1

        ' Default of two solenoids. It is kept when the UV reply does not start with a digit;
        ' otherwise SolenoidTypeRead replaces it with 1 plus the reported type.
        m_SolenoidCount = 2
        SolenoidTypeRead()


        ' m_Polling must be True before the thread starts so that its first pass runs the periodic
        ' inquiry. IsBackground lets the process exit without stopping this thread. The name
        ' includes m_Address so that the threads of several cradles can be told apart.
        m_Polling = True
        m_PollingThread = New Threading.Thread(AddressOf Polling)
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & m_Address
        m_PollingThread.Start()
    End Sub

    ''' <summary>
    ''' Builds the frame and sends it up to g_Setting.MaxRetry times. The frame is STX, "00", "01",
    ''' cmd, comma, subcmd, comma, data, ETX, followed by the CalculateSum checksum and endStr.
    ''' Returns 0 with the raw reply in retStr, or a negative code: -1 timeout, -2 checksum
    ''' mismatch, -3 NAK reply, -4 bad header, -5 when the reply's first payload character is
    ''' &amp;H1A. Other negative values come straight from SendCommand.
    ''' </summary>
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, _
    	ByVal endStr As String, ByRef retStr As String) As Integer

        Dim sndstr As String
        Dim i, ret As Integer
        Dim errstr As String
        Const h1 As String = "00"
        Const h2 As String = "01"

        ' With cmd "EX", subcmd "R" and empty data, the frame is STX, "0001EX,R,", ETX. Index 10
        ' is therefore the first data character, in the request and in the reply alike.
        sndstr = STX & h1 & h2 & cmd & "," & subcmd & "," & data & ETX

        ' The checksum covers everything from STX through ETX. ChechSum applies the same span when
        ' it verifies replies.
        sndstr = sndstr & CalculateSum(sndstr) & endStr

        For i = 1 To g_Setting.MaxRetry

            ' Attempts after the first are shown in the main form's log list with their attempt
            ' number before sending.
            If i > 1 Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") ]")
            End If

            ' retStr is cleared before each attempt, so the checks below never see a reply left
            ' over from an earlier attempt.
            retStr = ""
            g_MainForm.SetPortSignal = True
            ret = SendCommand(sndstr, retStr)
            g_MainForm.SetPortSignal = False

            If ret = -1 Then
                errstr = "Command " & cmd & " Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errstr)
            End If

            ' Header check. The reply must be at least 10 characters, start with STX, and repeat
            ' the first 8 request characters: STX, "0001", the two-letter command and its comma.
            ' The subcommand is not compared.
            If ret = 0 Then
                If retStr.Length < 10 Then
                    ret = -4
                ElseIf retStr.Substring(0, 1) <> STX Then
                    ret = -4
                ElseIf retStr.Substring(0, 8) <> sndstr.Substring(0, 8) Then
                    ret = -4
                End If
            End If
            ' The checksum is only verified once the header has passed.
            If ret = 0 Then
                If ChechSum(retStr) = False Then
                    ret = -2
                End If
            End If
            ' The first payload character decides the result: NAK becomes -3 and &H1A becomes -5.
            If ret = 0 Then
                If retStr.Substring(10, 1) = NAK Then
                    ret = -3
                End If
                If retStr.Substring(10, 1) = ChrW(&H1A) Then
                    ret = -5
                End If
            End If

            ' Any retry or failure is written to both the form log list and the application log,
            ' with the attempt number and result code.
            If (i > 1) Or (ret <> 0) Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(ret) & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.INFO, "#" & CommPort & " [ " & cmd & " " & subcmd & " (" & CStr(i) & ") -> " & CStr(ret) & " ]")
            End If

            ' -5 returns immediately without retrying, just like success. Callers still see it as
            ' a nonzero result.
            If (ret = 0) Or (ret = -5) Then
                Return ret
            End If


            ' After -2, or any other negative code except -1, -3 and -4, the next attempt sends
            ' the frame with NAK in place of the data. After a timeout, a NAK reply, a bad header
            ' or a positive value, the original frame is rebuilt unchanged.
            If (ret < 0 AndAlso ret <> -1) And (ret <> -3) And (ret <> -4) Then
                sndstr = STX & h1 & h2 & cmd & "," & subcmd & "," & NAK & ETX
                sndstr = sndstr & CalculateSum(sndstr) & endStr
            Else
                sndstr = STX & h1 & h2 & cmd & "," & subcmd & "," & data & ETX
                sndstr = sndstr & CalculateSum(sndstr) & endStr
            End If
        Next i

        ' Reached only when every attempt failed. ret holds the last attempt's code, and any code
        ' other than -1 to -4 is reported as a COM error.
        errstr = "Command " & cmd & " "
        Select Case ret
            Case -1
                errstr = errstr & "Timeout error"
            Case -2
                errstr = errstr & "Check sum error"
            Case -3
                errstr = errstr & "Response error"
            Case -4
                errstr = errstr & "Header error"
            Case Else
                errstr = errstr & "COM error"
        End Select
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errstr)

        Return ret

    End Function


    ''' <summary>
    ''' Recomputes the checksum over the reply from its first character through the first ETX and
    ''' compares it with the two characters just before the last one. InStr is 1-based, so its
    ''' result is a length that includes ETX. For a reply ending in ETX, "A", "B", EOT, the expected
    ''' value sck is "AB". The comparison only succeeds when CalculateSum returns exactly two
    ''' characters.
    ''' </summary>
    Private Function ChechSum(ByVal cmdStr As String) As Boolean
        Dim i As Integer
        Dim s, sum, sck As String

        s = cmdStr.Substring(0, InStr(cmdStr, ETX))
        sck = cmdStr.Substring(cmdStr.Length - 3, 2)
        sum = CalculateSum(s)

        If sum = sck Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the EX display payload into m_InstrumentDisplayData, which CradleCheck passes to the
    ''' device's RefreshDisplay. Any exception, including a reply too short to slice, is returned as
    ''' -9.
    ''' </summary>
    Friend Overrides Function InstrumentDisplayRead() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String = "EX"
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer

        Try
            ' Every command method in this class sets m_CommTimeOut itself before its exchange, so
            ' none depends on a value left by another method.
            m_CommTimeOut = g_Setting.TimeOutA

            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If
            ' Drops the 10 header characters and the last 4, which in the frame layout are ETX,
            ' the two checksum characters and the terminator. A 30-character reply gives 16
            ' display characters.
            m_InstrumentDisplayData = respData.Substring(10, Len(respData) - 14)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Writes dat with EX W and repeats the whole exchange until the reply's first payload
    ''' character is ACK. Each exchange has its own MakeCmdStrAndSendCmdStr retries, and any nonzero
    ''' result from it is returned at once.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(Optional ByVal dat As String = "01") As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String = "EX"
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retry As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            hsubcmd = "W"
            parameter = dat
            respData = ""

            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If ACK = respData.Substring(10, 1) Then
                    Exit Do
                End If
                ' retry starts at 1 and -5 is returned only after a mismatch with retry above
                ' MaxRetry, so up to MaxRetry + 1 exchanges are made. With MaxRetry 3 that is four
                ' exchanges.
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The stored read is cleared first, so a failure leaves Nothing. On success it holds the whole
    ''' raw BC reply frame, header and checksum included, not just the payload.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlRead() As Integer
        Dim ret As Integer
        Dim str As String
        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_ElectromagneticValveControl.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "BC"
            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If

            m_ElectromagneticValveControl.Read = respData
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends valveOpenFlag with BC W and repeats until the reply payload starts with the sent text.
    ''' It uses the same MaxRetry + 1 limit and -5 result as RefreshDisplay. Only on success is the
    ''' full raw reply stored in m_ElectromagneticValveControl.Write; on any failure it stays
    ''' Nothing.
    ''' </summary>
    Public Overrides Function ElectromagneticValveControlWrite(ByVal valveOpenFlag As String) As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retry As Integer
        Try
            m_ElectromagneticValveControl.Write = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "BC"
            hsubcmd = "W"
            parameter = valveOpenFlag
            respData = ""

            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If parameter = respData.Substring(10, parameter.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1

            Loop

            m_ElectromagneticValveControl.Write = respData
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends RC R and stores the connection status text. CradleCheck and its error handler compare
    ''' this status with "NOTUSED" and "BUSY", and treat any other text as a docked instrument.
    ''' Polling's idle check also uses this query so that the line does not go quiet. After a failed
    ''' exchange the stored value is Nothing.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_DeviceConnectionConfirm.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "RC"
            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If

            ' The status is a fixed 7-character field, trimmed so that shorter words compare
            ' equal.
            m_DeviceConnectionConfirm.Read = respData.Substring(10, 7).Trim
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the LED position as the RK R data and stores the first payload character. CradleCheck
    ''' switches both LEDs off when this reads 2 for BUMP and then for CAL. The value is reset to 0
    ''' first, so a failed read shows 0.
    ''' </summary>
    Public Overrides Function CradleLEDRead(ByVal position As EnumLEDPosition) As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_CradleLED.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "RK"
            hsubcmd = "R"
            parameter = position
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If

            m_CradleLED.Read = respData.Substring(10, 1)
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The data is the position and the LED state joined by a comma. The exchange repeats until the
    ''' reply payload starts with that same text, up to MaxRetry + 1 times, and otherwise returns
    ''' -5. Polling calls this for CAL and then BUMP, and logs Message573 for each nonzero result.
    ''' The echoed first character is stored as the read value.
    ''' </summary>
    Public Overrides Function CradleLEDWrite(ByVal Led As EnumLED, ByVal position As EnumLEDPosition) As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retry As Integer
        Try
            m_CradleLED.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "RK"
            hsubcmd = "W"
            parameter = position & "," & Led
            respData = ""

            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If parameter = respData.Substring(10, parameter.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop

            m_CradleLED.Read = respData.Substring(10, 1)
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Stores the first payload character as an integer. A blank or non-digit character makes CInt
    ''' throw, which is returned as -9.
    ''' </summary>
    Public Overrides Function BalvePompCradleRead() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_BalvePompCradle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "BP"
            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If

            m_BalvePompCradle.Read = CInt(respData.Substring(10, 1).Trim)
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends value as text with BP W. There is no echo loop: one successful exchange is enough, and
    ''' the reply's first payload character is stored as the read value.
    ''' </summary>
    Public Overrides Function BalvePompCradleWrite(ByVal value As Integer) As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_BalvePompCradle.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "BP"
            hsubcmd = "W"
            parameter = value
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If

            m_BalvePompCradle.Read = CInt(respData.Substring(10, 1).Trim)
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The payload is a fixed 20-character field. An all-blank field is replaced by 20 dashes, so a
    ''' successful read never stores a blank serial number. A failed read leaves Nothing.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_SerialNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "IN"
            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If
            If respData.Substring(10, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = respData.Substring(10, 20)
            End If

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' sno is padded with spaces to fill the 20-character field, and the echo check compares all 20
    ''' characters. A longer sno is sent whole and compared at its full length. After a matching
    ''' echo, the echoed field becomes the stored serial number.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(ByVal sno As String) As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Dim retry As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "IN"
            hsubcmd = "W"
            parameter = sno.PadRight(20)
            respData = ""
            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If parameter = respData.Substring(10, parameter.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1

            Loop

            m_SerialNumber.Read = respData.Substring(10, 20)
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The ROM number is the first five payload characters, trimmed. A failed exchange leaves
    ''' Nothing.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retMax As Integer
        Try
            m_RomNumber.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "VP"
            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If
            m_RomNumber.Read = respData.Substring(10, 5).Trim
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' If the first payload character is ACK, no value is taken and "----" is stored. Otherwise the
    ''' four characters after the header are stored.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Dim ret As Integer
        Dim str As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim hcmd As String = "VS"
        Dim hsubcmd As String

        Try
            m_SUMValue.Read = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If
            If respData.Substring(10, 1) <> ACK Then
                m_SUMValue.Read = respData.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The previous State is copied to LastState before it is overwritten, so a change between two
    ''' reads can be seen. The first payload character is the state digit. The four characters from
    ''' index 12, after the character at index 11, are read as hex into Sec: a payload of "1,003C"
    ''' gives State 1 and Sec 60. CradleCheck treats State 2 as charging.
    ''' </summary>
    Public Overrides Function ChargeStateRead() As Integer
        Dim ret As Integer
        Dim str As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim hcmd As String = "JB"
        Dim hsubcmd As String

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
            If ret <> 0 Then
                Return ret
            End If
            m_ChargeState.LastState = m_ChargeState.State
            m_ChargeState.State = CInt(respData.Substring(10, 1))
            m_ChargeState.Sec = CInt("&H" & respData.Substring(12, 4))
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The data is empty, so the echo check compares two empty strings and always passes. The loop
    ''' ends after the first successful exchange, and -5 is never returned here.
    ''' </summary>
    Public Overrides Function ChargeStart() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retry As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "JB"
            hsubcmd = "S"
            parameter = ""
            respData = ""
            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If parameter = respData.Substring(10, parameter.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Same single-pass behaviour as ChargeStart, using subcommand E.
    ''' </summary>
    Public Overrides Function ChargeStop() As Integer
        Dim ret As Integer
        Dim str As String

        Dim hcmd As String
        Dim hsubcmd As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer
        Dim retry As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            hcmd = "JB"
            hsubcmd = "E"
            parameter = ""
            respData = ""
            retry = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)
                If ret <> 0 Then
                    Return ret
                End If
                If parameter = respData.Substring(10, parameter.Length) Then
                    Exit Do
                End If
                If retry > g_Setting.MaxRetry Then
                    Return -5
                End If
                retry = retry + 1
            Loop
            Return 0

        Catch ex As Exception

            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Starts from type 1. If the UV reply's first payload character is a digit, that digit becomes
    ''' the type and m_SolenoidCount becomes one more; type 1 gives 2 solenoids, matching the
    ''' constructor's default. The return value does not depend on the exchange result. A reply too
    ''' short to slice throws, which returns -9 and keeps type 1; otherwise 0 is returned.
    ''' </summary>
    Public Function SolenoidTypeRead() As Integer
        Dim ret As Integer
        Dim str As String
        Dim parameter As String
        Dim respData As String
        Dim respDataLen As Integer

        Dim hcmd As String = "UV"
        Dim hsubcmd As String

        Try
            m_SolenoidTypeValue = 1

            m_CommTimeOut = g_Setting.TimeOutA

            hsubcmd = "R"
            parameter = ""
            respData = ""
            ret = MakeCmdStrAndSendCmdStr(hcmd, hsubcmd, parameter, EOT, respData)

            If IsNumeric(respData.Substring(10, 1)) Then
                m_SolenoidTypeValue = CShort(respData.Substring(10, 1))
                m_SolenoidCount = CShort(1 + m_SolenoidTypeValue)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Body of the background thread. After a 3 second start delay it loops every 100 ms. While
    ''' m_Polling is True it runs the periodic inquiry. While it is False it acts on the docked
    ''' Device's Status: Download, GoOff, Reload or ClearLogs, each of which sets m_Polling back to
    ''' True in its Finally. An exception that escapes the loop is logged and ends the thread.
    ''' </summary>
    Friend Sub Polling()
        Dim ret As Integer
        Dim errstr As String
        Dim DTOld As DateTime

        Threading.Thread.Sleep(3000)
        Try
            ' DTOld holds the time the next inquiry is due, not the time of the last one. Starting
            ' it at Now makes the first inquiry run at once.
            DTOld = Now
            While (True)
                If m_Polling = True Then
                    '**********************************************************************
                    '       1) DeviceConnectionConfirm
                    '**********************************************************************
                    If (Now >= DTOld) Then
                        ' The inquiry only proceeds if the cradle's USB registry entry maps to
                        ' this port. If the serial, ROM or SUM value is still Nothing, ReadCradle
                        ' and SolenoidTypeRead are run again before CradleCheck.
                        If ConfirmCommPort() Then
                            If (SerialNumber.Read Is Nothing) OrElse (RomNumber.Read Is Nothing) OrElse (SUMValue.Read Is Nothing) Then
                                ReadCradle()
                                SolenoidTypeRead()
                            End If

                            CradleCheck()

                        End If
                        ' The next due time is set from the end of the pass, and is set even when
                        ' ConfirmCommPort fails. With InquiryInterval 5, the next pass starts at
                        ' least 5 s after this one finished, so a slow CradleCheck pushes it back.
                        DTOld = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else

                    If Device IsNot Nothing Then

                        ' Download: the CAL and BUMP LEDs blink orange while Device.DownloadLogs
                        ' runs. Exceptions here are dropped without logging, and polling resumes
                        ' afterwards.
                        If Device.Status = BaseDevice.EnumStatus.Download Then

                            Try

                                g_MainForm.RefreshDeviceList()

                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If
                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If

                                Device.DownloadLogs()

                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then
                            Try

                                ' After a successful power off, the device is removed from
                                ' g_Cradles by its ID before Device is cleared, because the ID can
                                ' no longer be read once Device is Nothing. The LEDs are switched
                                ' off last. A failed power off keeps the device and only logs
                                ' Message061.
                                ret = Device.PowerOffWrite()
                                If (ret <> 0) Then
                                    errstr = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, errstr)
                                Else
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    Device = Nothing
                                    g_MainForm.RefreshDeviceList()

                                    ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                    If (ret <> 0) Then
                                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, errstr)

                                    End If
                                    ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                    If (ret <> 0) Then
                                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, errstr)
                                    End If

                                End If
                            Catch fal As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, fal.Message & vbCrLf & fal.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.Reload Then

                            ' Reload re-reads all parameters while the LEDs blink. On success the
                            ' next inquiry is pushed a full InquiryInterval ahead, so CradleCheck
                            ' does not run straight after this read.
                            Try

                                g_MainForm.RefreshDeviceListStatus()

                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If
                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If

                                ret = Device.getAllParameter()
                                If ret <> 0 Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Device.SerialNo, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                Else
                                    DTOld = Now.AddSeconds(g_Setting.InquiryInterval)
                                    g_MainForm.RefreshDeviceList()
                                End If

                                ' Standby is set and the LEDs are switched off whether or not
                                ' getAllParameter succeeded.
                                Device.Status = BaseDevice.EnumStatus.Standby
                                ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If
                                ret = Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If

                            Catch fal As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, fal.Message & vbCrLf & fal.StackTrace)
                            Finally
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try

                                ' ClearLogs: the LEDs blink orange, Message097 is logged, and the
                                ' clear is started.
                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.CAL)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If
                                ret = Me.CradleLEDWrite(EnumLED.BLINK_ORANGE, EnumLEDPosition.BUMP)
                                If (ret <> 0) Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                End If

                                errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, errstr)
                                ret = Device.DataLogClearExec()
                                If ret <> 0 Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                    ' A failed start sets Standby, so the wait loop below makes
                                    ' one completion check and exits.
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If
                                ' Checks once a second whether "XC" is complete. On completion,
                                ' the auto power off time is set WaitingTimeForAutoPowerOff
                                ' seconds ahead, the device returns to Standby and both LEDs turn
                                ' steady orange. The loop ends as soon as Status is no longer
                                ' ClearLogs.
                                While True
                                    If Device.CheckComplete("XC") Then
                                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, errstr)
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()
                                        ret = Me.CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.CAL)
                                        If (ret <> 0) Then
                                            errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, errstr)
                                        End If
                                        ret = Me.CradleLEDWrite(EnumLED.ORANGE, EnumLEDPosition.BUMP)
                                        If (ret <> 0) Then
                                            errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, errstr)
                                        End If
                                    End If
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then
                                        Exit While
                                    End If
                                    Threading.Thread.Sleep(1000)
                                End While
                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try
                        End If


                        ' Idle check: if no command has been sent in the last 58 seconds, a
                        ' connection query is sent. LastCommand.Substring(1, 9) logs the nine
                        ' characters after STX, for example "0001EX,R," for the EX read.
                        If LastSendTime.AddSeconds(58) <= Now Then
                            g_MainForm.WriteLogList(2, "Idole " & Now.Subtract(LastSendTime).ToString & " " & LastCommand.Substring(1, 9))
                            ret = DeviceConnectionConfirmRead()

                        End If
                    End If

                End If
                ' The 100 ms sleep paces the loop in both modes.
                Threading.Thread.Sleep(100)
            End While
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Runs one inquiry pass for this cradle, called from Polling. It takes a snapshot of the
    ''' current Device and asks the cradle whether an instrument is docked. It then attaches a new
    ''' instrument, removes a departed or swapped one, finishes a download for the same one, or runs
    ''' battery and auto power off checks. Err.Raise sends failures to the inner handler, which
    ''' counts them in CradleErrorCount. The Finally moves the cradle to STS_ERROR once that count
    ''' passes TimeOutB.
    ''' </summary>
    Friend Sub CradleCheck()
        Dim errstr As String
        Dim device As BaseDevice
        Dim device_tmp As BaseDevice
        Dim baseCradle As BaseCradle
        Dim sno As String
        Dim sno_dev As String
        Dim sts As String
        Dim model As String
        Dim ret As Integer
        Dim errString As EnumErrString
        Dim dtAfter As DateTime

        Try
            device_tmp = Nothing
            device = Nothing
            baseCradle = Nothing
            sno = ""
            sno_dev = ""
            sts = ""

            Try
                If (Me.Device Is Nothing) = False Then
                    device_tmp = Me.Device
                    sno = device_tmp.SerialNo
                    ' During a download, the device's Model is used as the status. When Model is
                    ' not empty, the RC query is skipped and the pass goes straight to reading the
                    ' docked serial number.
                    If (device_tmp.Status = BaseDevice.EnumStatus.Download) Then
                        sts = device_tmp.Model
                    Else
                        sts = ""
                    End If
                Else
                    device_tmp = Nothing
                    sno = ""
                    sts = ""
                End If

                ' The previous CradleErrString is kept in errString and the displayed value is
                ' reset to Standby. Only a problem found in this pass, such as a duplicate serial
                ' number, sets it again.
                errString = CradleErrString

                CradleErrString = EnumErrString.Standby

                ' EnablePolling is checked again before each long step. Exit Try leaves the pass
                ' but still runs the Finally error-count check.
                If (EnablePolling = False) Then
                    Exit Try
                End If
                If sts = "" Then
                    ' A failed query raises an error, so the pass jumps to the handler, where the
                    ' failure is counted.
                    ret = DeviceConnectionConfirmRead()
                    If ret <> 0 Then
                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                        Err.Raise(vbObjectError + 513, Nothing, errstr)
                    End If
                    sts = Me.DeviceConnectionConfirm.Read
                End If
                ' Any status other than NOTUSED or BUSY means an instrument is present. A
                ' temporary GX2009 with ID -1 is built to read the docked serial number. If the
                ' pass fails while it exists, the handlers remove ID -1 from g_Cradles.
                If sts <> "NOTUSED" And sts <> "BUSY" Then
                    If (EnablePolling = False) Then
                        Exit Try
                    End If
                    device = New GX2009
                    device.Cradle = Me
                    device.ID = -1
                    device.datetimeTmp = Now
                    ret = device.SerialNumberRead
                    If (ret <> 0) Then
                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                        Err.Raise(vbObjectError + 513, Nothing, errstr)
                    End If
                    ' If a cradle on a different port already holds an instrument with this serial
                    ' number, this one is rejected. Both device references are dropped,
                    ' DuplicateSerialNo is set, and the pass ends through the error path.
                    baseCradle = g_Cradles.cradleByDeviceSerialNo(device.SerialNumber.Read)
                    If (baseCradle IsNot Nothing) AndAlso (baseCradle.PortName <> Me.PortName) Then

                        errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message580"), Trim(device.SerialNumber.Read), "", "")
                        g_MainForm.WriteLogList(1, errstr)
                        device = Nothing
                        Me.Device = Nothing
                        baseCradle = Nothing
                        CradleErrString = EnumErrString.DuplicateSerialNo
                        g_MainForm.RefreshDeviceList()

                        Err.Raise(vbObjectError + 513, Nothing, errstr)

                    Else
                        device.SerialNo = device.SerialNumber.Read
                        sno_dev = device.SerialNumber.Read
                    End If
                    If (EnablePolling = False) Then
                        Exit Try
                    End If
                    ' Three cases follow from the stored serial sno and the docked serial sno_dev.
                    ' An empty sno means a newly docked instrument: it becomes Me.Device, receives
                    ' the cradle's display data, and is prepared for reading.
                    If (sno = "") And (sno_dev <> "") Then
                        Me.Device = device
                        ret = InstrumentDisplayRead()
                        If (ret = 0) Then
                            device.RefreshDisplay(m_InstrumentDisplayData)
                        End If
                        device.Prepare_read()

                    ElseIf (sno <> "") And (sno_dev <> "") And (sno_dev <> sno) Then

                        Delete_object(sno)
                    ElseIf (sno <> "") And (sno_dev <> "") And (sno_dev = sno) Then
                        device = Nothing

                        ' Finishes a download for the same instrument. The time since
                        ' device_tmp.datetimeTmp is logged as minutes and seconds: 125 s logs
                        ' 02:05, and whole hours are not shown. Then BalvePompWrite(0), a display
                        ' refresh and getAllParameter run. When Downloaded and ClearLogAfterStored
                        ' are both set, the logs are cleared, waiting once a second for "XC"
                        ' completion.
                        If (m_Polling = True) And (device_tmp.Status = BaseDevice.EnumStatus.Download) Then

                            dtAfter = Now
                            Dim lastTime As TimeSpan = dtAfter.Subtract(device_tmp.datetimeTmp)
                            g_AppLog.WriteLine(AppLog.EnumLogMode.INFO, "Download GX->DM (" & device_tmp.SerialNo & ") " & Format(lastTime.Minutes, "00") & ":" & Format(lastTime.Seconds, "00"))

                            ret = device_tmp.BalvePompWrite(0)
                            If (ret <> 0) Then
                                errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), CStr(m_Address), "", "")
                                Err.Raise(vbObjectError + 513, Nothing, errstr)
                            End If
                            ret = InstrumentDisplayRead()
                            If (ret = 0) Then
                                device_tmp.RefreshDisplay(m_InstrumentDisplayData)
                            End If

                            ret = device_tmp.getAllParameter()
                            If ret <> 0 Then
                                errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), CStr(sno), "", "")
                                Err.Raise(vbObjectError + 513, Nothing, errstr)

                            ElseIf device_tmp.Downloaded And g_Setting.ClearLogAfterStored Then
                                errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), CStr(sno_dev), "", "")
                                g_MainForm.WriteLogList(1, errstr)
                                device_tmp.Status = BaseDevice.EnumStatus.ClearLogs
                                ret = device_tmp.DataLogClearExec()
                                If ret <> 0 Then
                                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), device_tmp.SerialNo, "", "")
                                    g_MainForm.WriteLogList(1, errstr)
                                Else
                                    While True
                                        If device_tmp.CheckComplete("XC") Then
                                            errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), device_tmp.SerialNo, "", "")
                                            g_MainForm.WriteLogList(1, errstr)
                                            Exit While
                                        End If
                                        Threading.Thread.Sleep(1000)
                                    End While
                                    device_tmp.Status = BaseDevice.EnumStatus.Standby
                                End If
                            End If

                            ' After AutoCheck, a charge State of 2 puts the device into Charge and
                            ' clears intTmp. The cradle returns to STS_NORMAL unless it is in
                            ' STS_FAILURE, and the error count is reset.
                            Me.AutoCheck(device_tmp)

                            ret = Me.ChargeStateRead
                            If Me.ChargeState.State = 2 Then
                                device_tmp.Status = BaseDevice.EnumStatus.Charge
                                device_tmp.intTmp = 0
                            End If

                            If (Me.CradleStatus <> EnumStatus.STS_FAILURE) Then
                                Me.CradleStatus = EnumStatus.STS_NORMAL
                            End If
                            Me.CradleErrorCount = 0
                            g_MainForm.RefreshDeviceList()

                        Else
                            ' Same instrument with no finished download: the battery check runs,
                            ' then auto power off, with EnablePolling checked around each step.
                            If (EnablePolling = False) Then
                                Exit Try
                            End If
                            Me.BatteryCheck(device_tmp)
                            If (EnablePolling = False) Then
                                Exit Try
                            End If
                            Me.AutoPowerOff(device_tmp)
                            If (EnablePolling = False) Then
                                Exit Try
                            End If
                        End If
                    End If
                Else
                    ' NOTUSED or BUSY: a device object left from an earlier pass is deleted and
                    ' the cradle status reset. With no object, only a Not Used line is logged.
                    If sno <> "" Then

                        Me.Delete_object(sno)
                        Me.CradleStatus = EnumStatus.STS_NORMAL
                        Me.CradleErrorCount = 0
                        g_MainForm.RefreshDeviceList()

                    Else

                        g_MainForm.WriteLogList(2, "Cradle " & Me.m_CommPort & " Not Used")
                    End If
                    ' When the BUMP LED and then the CAL LED both read 2, both LEDs are switched
                    ' off.
                    Me.CradleLEDRead(EnumLEDPosition.BUMP)
                    If Me.CradleLED.Read = 2 Then
                        Me.CradleLEDRead(EnumLEDPosition.CAL)
                        If Me.CradleLED.Read = 2 Then
                            Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.CAL)
                            Me.CradleLEDWrite(EnumLED.OFF, EnumLEDPosition.BUMP)
                        End If
                    End If

                End If
                ' Reaching this point without an exception clears an earlier STS_ERROR.
                If Me.CradleStatus = EnumStatus.STS_ERROR Then

                    Me.CradleStatus = EnumStatus.STS_NORMAL
                    Me.CradleErrorCount = 0
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_NORMAL CradleGX2009")
                End If
            Catch ex As Threading.ThreadAbortException
                ' A thread abort only drops the temporary ID -1 device; nothing is counted.
                If (device IsNot Nothing) Then
                    g_Cradles.RemoveDeviceByID(-1)
                    device = Nothing
                End If
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                If (device IsNot Nothing) Then
                    g_Cradles.RemoveDeviceByID(-1)
                    device = Nothing
                End If
                If (EnablePolling = False) Then
                    Exit Sub
                End If
                ' The connection query decides whether the failure is counted. LastCommand is
                ' saved and put back, so it still holds the command from before this query.
                Dim prvCommand As String
                prvCommand = LastCommand
                ret = DeviceConnectionConfirmRead()
                sts = Me.DeviceConnectionConfirm.Read

                LastCommand = prvCommand


                ' A failure counts only while an instrument still appears to be docked. If the
                ' cradle reports NOTUSED or BUSY, the device states are set to Standby instead.
                If sts <> "NOTUSED" And sts <> "BUSY" Then
                    CradleErrorCount = CradleErrorCount + 1
                Else
                    If device_tmp IsNot Nothing Then
                        device_tmp.Status = BaseDevice.EnumStatus.Standby
                    End If
                    If (device IsNot Nothing) Then
                        device.Status = BaseDevice.EnumStatus.Standby
                    End If
                End If

            Finally
                ' With TimeOutB 5, the sixth counted failure gives 6 > 5 and sets STS_ERROR. The
                ' count is then held at 6 so it cannot grow further. This block, and its log
                ' lines, repeats on each later pass while the count stays above TimeOutB. It also
                ' runs after Exit Try and Exit Sub.
                If Me.CradleErrorCount > g_Setting.TimeOutB Then
                    Me.CradleErrorCount = g_Setting.TimeOutB + 1
                    errstr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.m_CommPort, "", "")
                    g_MainForm.WriteLogList(1, errstr)
                    Me.CradleStatus = EnumStatus.STS_ERROR
                    g_MainForm.RefreshDeviceList()
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "STS_ERROR CradleGX2009")
                End If
            End Try
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' Reached only for exceptions thrown by the inner handlers or the Finally themselves;
            ' these are logged and Message000 is shown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            errstr = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, errstr)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when some UsbDependents entry contains the text \VID_23B1&amp;PID_0004\ and
    ''' that device's registry Device Parameters key has a PortName equal to m_CommPort. Entries are
    ''' scanned under UsbRegistryLock, and every matching entry is checked. An exception is logged
    ''' and leaves the answer as it was: False, unless a match had already been found.
    ''' </summary>
    Friend Function ConfirmCommPort() As Boolean

        Dim Answer As Boolean = False
        Dim errString As String
        Dim regKeyPath As String = ""

        Try


            Const QUERY_STRING = "SELECT * FROM Win32_USBControllerDevice"


            Try
                SyncLock UsbRegistryLock
                    For Each obj As String In UsbDependents()

                        Dim antecedent As String = obj.ToUpper()

                        ' The search runs on the upper-cased entry, so the case of the source
                        ' string does not matter.
                        Dim index As Integer = InStr(antecedent, "\VID_23B1&PID_0004\")

                        If index <> 0 Then
                            Dim ss As String
                            Dim strkey As String
                            ' The key name starts one character past the end of the matched text,
                            ' and its last character is dropped. For an entry ending in
                            ' \VID_23B1&PID_0004\\ABC123" the key name is ABC123.
                            ss = Mid(antecedent, index + Len("\VID_23B1&PID_0004\") + 1)
                            strkey = Mid(ss, 1, Len(ss) - 1)

                            regKeyPath = "SYSTEM\CurrentControlSet\Enum\USB\\VID_23B1&PID_0004\\" & strkey & "\Device Parameters"

                            Dim Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKeyPath)

                            ' A missing key skips the entry. Otherwise each value name is compared
                            ' with PortName, and the key is closed after its values are read.
                            If Key IsNot Nothing Then
                                Dim arrValues() As String = Key.GetValueNames()

                                For n As Integer = 0 To arrValues.GetUpperBound(0)
                                    If arrValues(n) = "PortName" Then
                                        Dim com As String = CStr(Key.GetValue(arrValues(n)))
                                        If m_CommPort = com Then
                                            Answer = True
                                        End If
                                    End If
                                Next
                                Key.Close()
                            End If
                        End If
                    Next
                End SyncLock
            Catch ex As UnauthorizedAccessException
                ' UnauthorizedAccessException is only logged. A ManagementException is logged and
                ' also puts Message000 in the form's log list.
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Catch UnauthorizedAccessException")
            Catch ex As Management.ManagementException
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                errString = g_ClsAppMessage.GetMessage("Message000")
                g_MainForm.WriteLogList(1, errString)

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End Try
            If Answer = False Then
                ' A False answer is logged at DEBUG level with the cradle address.
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "★Cradle " & CStr(m_Address) & " Not found ???")

            End If

            Return Answer
        Finally

        End Try
    End Function

End Class
