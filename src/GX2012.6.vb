' Reads and writes individual device settings over a text command protocol, usually one setting
' per pair of methods. Each method sets the shared m_CommTimeOut and sends a two-letter command in
' R or W mode through MakeCmdStrAndSendCmdStr, which fills strRcvDat with the reply. The value is
' then sliced from index 10 of that reply and cached in an m_ field, which a read-only property or
' the base class exposes. Several writes resend until the reply echoes the sent data, and give up
' after g_Setting.MaxRetry extra tries. A method returns 0 on success, the exchange's own nonzero
' code when sending fails, -5 when echo retries run out, and -9 for any exception, including a
' reply too short to slice or a field that will not convert.
Option Strict Off
Option Explicit On

Imports DockingE2.BaseCommunication
Imports DockingE2.BaseMaster


Partial Public Class GX2012
    Inherits BaseDevice

    ''' <summary>
    ''' Returns the value cached by the most recent SPENoRead. Reading the property does not query
    ''' the device, so call SPENoRead first.
    ''' </summary>
    Public ReadOnly Property SPENo() As StructureCommandResponse9
        Get
            Return m_SPENo
        End Get
    End Property
    ''' <summary>
    ''' Sends BS in read mode and stores the ten characters at indexes 10 to 19 of the reply,
    ''' trimmed, as text. The cached value is not cleared first, so a failed exchange leaves the
    ''' previous number in place.
    ''' </summary>
    Public Function SPENoRead() As Integer
        Try
            ' Each exchange here sets m_CommTimeOut from TimeOutA just before sending.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "BS"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            ' The reply is only parsed when the exchange returns 0. Any other code is passed
            ' straight back to the caller.
            If rtn <> 0 Then
                Return rtn
            End If
            m_SPENo.Read = strRcvDat.Substring(10, 10).Trim()

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Holds the value cached by DispPeakBarRead or DispPeakBarWrite.
    ''' </summary>
    Public ReadOnly Property DispPeakBar() As StructureCommandResponse4
        Get
            Return m_DispPeakBar
        End Get
    End Property
    Public Function DispPeakBarRead() As Integer
        Try
            ' Cleared first, so a failed or thrown exchange leaves 0 rather than a stale setting.
            m_DispPeakBar.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "EB"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            ' Only one character is parsed, as a hex digit. For example, 'A' at index 10 gives 10.
            ' A non-hex character throws and the method returns -9.
            m_DispPeakBar.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends dat as unpadded uppercase hex and caches what the device sends back, not dat itself.
    ''' Only one reply character is parsed, so values 0 to 15 round-trip exactly. For example, 26
    ''' goes out as '1A' but only '1' is read back as 1. This write has no echo check or retry.
    ''' </summary>
    Public Function DispPeakBarWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "EB"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            strSendDat = Hex(dat)
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_DispPeakBar.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property ppmAuto() As StructureCommandResponse4
        Get
            Return m_ppmAuto
        End Get
    End Property
    ''' <summary>
    ''' Uses the same single-hex-digit read pattern as DispPeakBarRead, with command LE.
    ''' </summary>
    Public Function ppmAutoRead() As Integer
        Try
            m_ppmAuto.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "LE"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_ppmAuto.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Mirrors DispPeakBarWrite for command LE: the value goes out as hex and the first reply
    ''' character is cached.
    ''' </summary>
    Public Function ppmAutoWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "LE"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            strSendDat = Hex(dat)
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_ppmAuto.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property Customize() As StructureCommandResponse4
        Get
            Return m_Customize
        End Get
    End Property
    ''' <summary>
    ''' Uses the same single-hex-digit read pattern, with command XF.
    ''' </summary>
    Public Function CustomizeRead() As Integer
        Try
            m_Customize.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XF"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_Customize.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Uses the same hex write pattern as DispPeakBarWrite, with command XF and no echo check.
    ''' </summary>
    Public Function CustomizeWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XF"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            strSendDat = Hex(dat)
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_Customize.Read = CInt("&H" & strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Requests one PID entry by index, encoded as two-digit hex: No 5 sends '05' and No 26 sends
    ''' '1A'. The reply yields a 20-character long name from index 13 and a 3-character short name
    ''' from index 34. Both are stored untrimmed into the m_PIDtable.Read entry for No, so No must
    ''' already be a valid index there.
    ''' </summary>
    Public Overloads Overrides Function PIDNameRead(ByVal No As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strKind As String = "LS"
            Dim strSendDat As String
            Dim rtn As Integer
            Dim strRcvDat As String
            strSendDat = Hex(No).PadLeft(2, "0"c)
            strRcvDat = ""
            rtn = MakeCmdStrAndSendCmdStr(strKind, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_PIDtable.Read(No).LongName = strRcvDat.Substring(13, 20)
            m_PIDtable.Read(No).Name = strRcvDat.Substring(34, 3)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
    End Function
    Public Overloads Overrides Function AlrRangeOnOffRead() As Integer
    End Function
    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
    End Function
    ''' <summary>
    ''' Replaces m_ppmRange with a new instance before reading, so a failed exchange leaves a fresh
    ''' default object. The reply digit is parsed as decimal, not hex, so a letter at index 10
    ''' throws and the method returns -9.
    ''' </summary>
    Public Overrides Function ppmRangeRead() As Integer
        Try
            m_ppmRange = New StructureCommandResponse4()
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "LR"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_ppmRange.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the value as hex, then checks that the reply echoes it starting at index 10, resending
    ''' on each mismatch.
    ''' </summary>
    Public Overloads Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
        Dim strCmd As String = "LR"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = Hex(isppm)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                ' Compares the sent string with the same number of reply characters from index 10.
                ' A reply shorter than that throws and returns -9 instead of retrying.
                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    ' loopCounter starts at 1 and is tested before it is incremented. With
                    ' MaxRetry 3, attempts 1 to 4 are made before -5. With MaxRetry 0, the first
                    ' mismatch returns -5.
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            ' Reached only after a matching echo. The first reply character is parsed as decimal.
            m_ppmRange.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the X7 setting as a single decimal digit. If the character at index 10 has code 6,
    ''' nothing is parsed and Read stays at the 0 set above.
    ''' </summary>
    Public Overloads Overrides Function DataLogClearRead() As Integer
        Try
            m_DataLogClear.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "X7"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                m_DataLogClear.Read = CInt(strRcvDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the value as decimal text via CStr and uses the same echo-and-retry loop as
    ''' ppmRangeWrite. A multi-digit value is echo-checked in full, but only its first digit is
    ''' cached: 12 is stored as 1.
    ''' </summary>
    Public Overloads Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
        Dim strCmd As String = "X7"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = CStr(isOn)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_DataLogClear.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads two characters at index 10, trims them and parses them as hex, so '1F' gives 31. A
    ''' blank field leaves Read at 0 instead of throwing.
    ''' </summary>
    Public Function PressureOffsetRead() As Integer
        Try
            Dim strCmd As String
            Dim rtn As Integer
            Dim strSendDat As String
            Dim strRcvDat As String
            Dim strDat As String

            m_PressureOffset.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "HF"
            strSendDat = ""
            strRcvDat = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            strDat = strRcvDat.Substring(10, 2).Trim()
            If strDat <> "" Then
                m_PressureOffset.Read = CInt("&H" & strDat)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same code-6 guard as DataLogClearRead, with command XB.
    ''' </summary>
    Public Overloads Overrides Function ConfirmationBeepRead() As Integer
        Try
            m_ConfirmationBeep.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XB"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                m_ConfirmationBeep.Read = CInt(strRcvDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Performs a decimal write with echo retry, as in DataLogClearWrite, using command XB.
    ''' </summary>
    Public Overloads Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        Dim strCmd As String = "XB"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = CStr(typ)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_ConfirmationBeep.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads comma-separated hex digits at indexes 10, 12 and 14. The third is parsed only when the
    ''' reply is at least 18 characters long (Length - 14 &gt; 3). Otherwise Data3 stays 0 and
    ''' m_invalidWB is set to True, so a 17-character reply takes that path.
    ''' </summary>
    Public Overloads Overrides Function LBModeRead() As Integer
        Try
            m_LBMode.Data1 = 0
            m_LBMode.Data2 = 0
            m_LBMode.Data3 = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "WB"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            m_LBMode.Data1 = CInt("&H" & strRcvDat.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" & strRcvDat.Substring(12, 1))
            If strRcvDat.Length - 14 > 3 Then
                m_LBMode.Data3 = CInt("&H" & strRcvDat.Substring(14, 1))
                m_invalidWB = False
            Else
                m_invalidWB = True
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Builds the three arguments as comma-separated hex, so 1, 2 and 10 become '1,2,A', and
    ''' retries until the reply echoes them. Unlike LBModeRead, it parses the third field
    ''' unconditionally and leaves m_invalidWB untouched. Each field is read back as one digit, so
    ''' arguments above 15 are not cached whole.
    ''' </summary>
    Public Overloads Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        Dim strCmd As String = "WB"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = Hex(LBMenu) & "," & Hex(BarTime) & "," & Hex(LeakBuzzer)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_LBMode.Data1 = CInt("&H" & strRcvDat.Substring(10, 1))
            m_LBMode.Data2 = CInt("&H" & strRcvDat.Substring(12, 1))
            m_LBMode.Data3 = CInt("&H" & strRcvDat.Substring(14, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Uses the same code-6 guard as DataLogClearRead, with command XL.
    ''' </summary>
    Public Overloads Overrides Function LaunchBreakOnOffRead() As Integer
        Try
            m_LaunchBreakOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XL"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                m_LaunchBreakOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Performs an echo-and-retry decimal write, as in DataLogClearWrite, with command XL.
    ''' </summary>
    Public Overloads Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Dim strCmd As String = "XL"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = CStr(isOn)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_LaunchBreakOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Uses the same code-6 guard as DataLogClearRead, with command XA.
    ''' </summary>
    Public Overloads Overrides Function AlarmSilenceOnOffRead() As Integer
        Try
            m_AlarmSilenceOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XA"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                m_AlarmSilenceOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overloads Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        Dim strCmd As String = "XA"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            ' Cleared before sending, so a failure returns with Read at 0. The other echo-checked
            ' writes in this file keep the old value on failure.
            m_AlarmSilenceOnOff.Read = 0
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = CStr(isOn)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_AlarmSilenceOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads XI with the same code-6 guard.
    ''' </summary>
    Public Overloads Overrides Function IDVisibleOnOffRead() As Integer
        Try
            m_IDVisibleOnOff.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCmd As String = "XI"
            Dim rtn As Integer
            Dim strSendDat As String = ""
            Dim strRcvDat As String = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                m_IDVisibleOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes XI with the same echo-and-retry loop.
    ''' </summary>
    Public Overloads Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        Dim strCmd As String = "XI"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            strSendDat = CStr(isOn)
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_IDVisibleOnOff.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads five decimal digits at indexes 10 to 14 into Sensor(0) to Sensor(4). When index 10
    ''' holds code 6, nothing is written and the earlier sensor values remain, because this method
    ''' does not clear them first.
    ''' </summary>
    Public Overloads Overrides Function ZeroFollowerRead() As Integer
        Try
            Dim strCmd As String
            Dim rtn As Integer
            Dim strSendDat As String
            Dim strRcvDat As String
            Dim loopCounter As Integer

            'Read command
            m_CommTimeOut = g_Setting.TimeOutA

            strCmd = "UZ"
            strSendDat = ""
            strRcvDat = ""
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If
            If strRcvDat.Substring(10, 1) <> ChrW(6) Then
                For loopCounter = 10 To 14
                    m_ZeroFollower.Read.Sensor(loopCounter - 10) = CInt(strRcvDat.Substring(loopCounter, 1))
                Next
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Concatenates CStr of the first SensorCmdCount entries into one parameter string, so
    ''' {1,0,1,1,0} gives '10110'. sensorValue must hold at least that many entries, or the
    ''' exception returns -9. No echo check is made, and the five reply digits at indexes 10 to 14
    ''' are cached as the new values.
    ''' </summary>
    Public Overloads Overrides Function ZeroFollowerWrite(ByVal sensorValue As Integer()) As Integer
        Try
            Dim strCmd As String
            Dim rtn As Integer
            Dim strSendDat As String
            Dim strRcvDat As String
            Dim strPara As String

            m_CommTimeOut = g_Setting.TimeOutA
            strCmd = "UZ"
            strSendDat = ""
            strRcvDat = ""
            strPara = ""
            For loopCounter As Integer = 0 To SensorCmdCount - 1
                strPara &= CStr(sensorValue(loopCounter))
            Next
            ' strPara carries the data here, while strSendDat stays empty.
            rtn = MakeCmdStrAndSendCmdStr(strCmd, "W", strPara, ChrW(4), strRcvDat, 10)
            If rtn <> 0 Then
                Return rtn
            End If

            For loopCounter As Integer = 10 To 14
                m_ZeroFollower.Read.Sensor(loopCounter - 10) = CInt(strRcvDat.Substring(loopCounter, 1))
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads SQ inside the echo loop, but strSendDat stays empty, so the check compares two empty
    ''' strings. The loop therefore exits after the first successful exchange, and the first reply
    ''' character is cached as a decimal digit.
    ''' </summary>
    Public Overloads Overrides Function ShDryRead() As Integer
        Dim strCmd As String = "SQ"
        Dim rtn As Integer
        Dim strSendDat As String = ""
        Dim strRcvDat As String = ""
        Dim loopCounter As Integer
        Try
            loopCounter = 1
            m_CommTimeOut = g_Setting.TimeOutA
            Do
                rtn = MakeCmdStrAndSendCmdStr(strCmd, "R", strSendDat, ChrW(4), strRcvDat, 10)
                If rtn <> 0 Then
                    Return rtn
                End If

                If strSendDat = strRcvDat.Substring(10, strSendDat.Length) Then
                    Exit Do
                Else
                    If loopCounter > g_Setting.MaxRetry Then
                        Return -5
                    End If
                End If
                loopCounter += 1
            Loop
            m_ShDry.Read = CInt(strRcvDat.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
