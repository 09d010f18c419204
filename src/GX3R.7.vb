' Reads and writes single GX3R settings over the device command channel. Each setting is kept in a
' cached field: its Read and Write methods fill that field from the device's reply, and its
' read-only property returns it. Every method sends a two-letter command ID, mode "R" or "W" and a
' payload through MakeCmdStrAndSendCmdStr, then parses the reply from character offset 10. All
' write methods except BumpCondWrite resend until the reply echoes the payload at offset 10, and
' give up with -5. The return value is 0 on success, the send routine's nonzero code unchanged, -5
' on echo mismatch, or -9 for any exception, such as a reply too short for a Substring call or a
' non-numeric field.
Imports DockingE2.General
Partial Public Class GX3R
    Inherits BaseDevice

    '------------------------------------------------------------------------------------------------------
    'Index Name m_BumpInterval BK Read Write (3) 0001-0999 1 50 minutes 0 to 16 Hexdecimal numbers 
    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        ' The interval is sent as hexadecimal padded to at least four digits, so 50 becomes
        ' "0032". After the echo matches, the four hex digits at offset 10 are parsed back (&H0032
        ' = 50) into m_BumpInterval.Read. Four digits cover 0 to 65535.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BK"
            Dim _mode As String = "W"
            Dim _CommandStr As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ' RetryCNT starts at 1 and is tested only after a mismatch, so with MaxRetry = 2 the
            ' command is sent up to three times before -5 is returned. A nonzero send code leaves
            ' the loop at once with no retry.
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                ' The payload is compared with the reply text of the same length at offset 10. A
                ' reply shorter than that throws, which is reported as -9 rather than retried.
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            ' The cache is parsed from the device's echo, not from the argument.
            Me.m_BumpInterval.Read = CInt("&H" & _ResponseStr.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    'Index Name BumpReminder MMJ Read Write (4) 0 or 1 0 Off 1 On 0 Off 1 On 

    ''' <summary>galSetupXGMTR (4)      BumpReminder</summary>
    Public ReadOnly Property BumpReminder() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property
    ''' <summary>
    ''' The cached value is cleared before the request, so any failure leaves BumpReminder.Read at
    ''' 0.
    ''' </summary>
    Public Function BumpReminderRead() As Integer
        Try
            Me.m_BumpReminder.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BJ"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            ' A payload that starts with the ASCII ACK control character Chr(6) carries no value,
            ' so the cleared 0 is kept. Otherwise the single character is converted to a number,
            ' and a non-digit throws and yields -9.
            If _ResponseStr.Substring(10, 1) <> CChar(Chr(6)) Then Me.m_BumpReminder.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' isOn is sent as decimal text. Only 0 to 9 survive intact, because a single echoed character
    ''' is read back into the cache after the echo check passes.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BJ"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_BumpReminder.Read = CInt(_ResponseStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>galSetupXGMTR(5)       check period according to        m_BumpPeriodCheckMethod</summary>
    Public ReadOnly Property BumpPeriodCheckMethod() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpPeriodCheckMethod
        End Get
    End Property
    ''' <summary>
    ''' Works like BumpReminderRead but with command BL: a leading Chr(6) keeps the cleared 0, and
    ''' otherwise one decimal digit at offset 10 is cached.
    ''' </summary>
    Public Function BumpPeriodCheckMethodRead() As Integer
        Try
            Me.m_BumpPeriodCheckMethod.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BL"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            If _ResponseStr.Substring(10, 1) <> CChar(Chr(6)) Then Me.m_BumpPeriodCheckMethod.Read = CInt(_ResponseStr.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' checkMethod is sent as decimal text through the same echo-and-retry loop. The cached value
    ''' is the single digit echoed at offset 10.
    ''' </summary>
    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BL"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(checkMethod)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_BumpPeriodCheckMethod.Read = CInt(_ResponseStr.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'Index Name BumpLimitChekALL MBW Read Write (5) 0 or 1 0 Off 1 On 0 Off 1 On () 
    ''' <summary>galTestInterrupt(16)     BumpLimitChekALL</summary>
    Public ReadOnly Property BumpLimitChekALL() As Short
        Get
            Return Me.m_BumpLimitChekALL
        End Get
    End Property
    ''' <summary>
    ''' Unlike BumpReminderRead there is no Chr(6) test, so a reply without a digit at offset 10
    ''' throws and returns -9, with the field left at 0. The value is stored as a Short.
    ''' </summary>
    Public Function BumpLimitChekALLRead() As Integer
        Try
            Me.m_BumpLimitChekALL = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BW"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_BumpLimitChekALL = CShort(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' After the BW echo matches, the echoed digit is converted through CInt and cached as a Short.
    ''' </summary>
    Public Function BumpLimitChekALLWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BW"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_BumpLimitChekALL = CShort(CInt(_ResponseStr.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Returns one cached notice field. NoticeRead and NoticeWrite fill indexes 0 to 3.
    ''' </summary>
    Public ReadOnly Property Notice(ByVal Index As Integer) As Integer
        Get
            Return Me.m_Notice(Index)
        End Get
    End Property
    ''' <summary>
    ''' All four cached fields are zeroed before the request, so a failed read never leaves values
    ''' from an earlier call.
    ''' </summary>
    Public Function NoticeRead() As Integer
        Try
            For _ii As Integer = 0 To 3 '修正M F 又读写 都是 00 引起的混淆
                Me.m_Notice(_ii) = 0
            Next
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "MR"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")

            If ErrCode <> 0 Then Return ErrCode

            'Index Name Class (Format) m_Notice [Ma]MR Read Write (14) 00FF-FF10000000 or 00FF-FF14010010 0 to 12 Expression owner selection Problem Occurred current date recorded in CalSys 32 alphanumeric 


            m_Notice(0) = CInt("&H" & _ResponseStr.Substring(10, 4))
            ' After four hex digits at offset 10, the reply holds three single decimal digits,
            ' each one separator character apart, read at offsets 15, 17 and 19. For example, a
            ' payload "00FF,1,0,1" gives 255, 1, 0 and 1.
            m_Notice(1) = CInt(_ResponseStr.Substring(15, 1))
            m_Notice(2) = CInt(_ResponseStr.Substring(17, 1))
            m_Notice(3) = CInt(_ResponseStr.Substring(19, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' dat must hold at least four elements. Element 0 is sent as hex padded to four digits and
    ''' elements 1 to 3 as decimal text, all joined by commas, so {255, 1, 0, 1} becomes
    ''' "00FF,1,0,1" and the echo is compared over those 10 characters. The fixed parse offsets line
    ''' up only when element 0 fits four hex digits and elements 1 to 3 are single digits.
    ''' </summary>
    Public Function NoticeWrite(ByVal dat() As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "MR"
            Dim _mode As String = "W"
            Dim _CommandStr As String = "" 'deviceNoticeCode, selection, Alarm
            _CommandStr = Hex(dat(0)).PadLeft(4, "0"c) & "," & CStr(dat(1)) & "," & CStr(dat(2)) & "," & CStr(dat(3))
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop

            ' The echo is parsed exactly as in NoticeRead, so both methods leave m_Notice in the
            ' same shape.
            m_Notice(0) = CInt("&H" & _ResponseStr.Substring(10, 4))
            m_Notice(1) = CInt(_ResponseStr.Substring(15, 1))
            m_Notice(2) = CInt(_ResponseStr.Substring(17, 1))
            m_Notice(3) = CInt(_ResponseStr.Substring(19, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    'BU =39    ‘Index Name Class (Format) m_BumpCond [Bu]BU Read Write (1 Dec, 2Hex, 2Hex, 1Dec) 1 to 36 1 to 36 1 to 36 0, 1 1 36 36 0~F0 (Read from 00 to 1F, write from 00 to F0 ) 1 1 Bump check every (1-36 hours) Bump Error if (1-36 hours) Cal error if bump error in (1-36 hours) 0=OFF 1=ON

    Public Function BumpCondRead() As Integer
        ' A fresh StructureCommandResponse40 replaces m_BumpCond before the request, so after any
        ' failure the earlier values are gone and only the new structure's defaults remain.
        Try
            m_BumpCond = New BaseCommunication.StructureCommandResponse40

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BU"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            ' The first three fields are two hex digits at offsets 10, 13 and 16, and the last is
            ' one decimal digit at offset 19. A payload "24,24,24,1" yields 36, 36, 36 and 1. Trim
            ' lets a field padded with a space still parse.
            m_BumpCond.BumpTime = CInt("&H" & _ResponseStr.Substring(10, 2).Trim)
            m_BumpCond.threshold = CInt("&H" & _ResponseStr.Substring(13, 2).Trim)
            m_BumpCond.BumpFailCalTime = CInt("&H" & _ResponseStr.Substring(16, 2).Trim)
            m_BumpCond.BumpFailCal = CInt(_ResponseStr.Substring(19, 1).Trim)

            Return 0
        Catch ex As Exception
            ' Besides returning -9, this method writes the exception message and stack trace to
            ' the application log at RELEASE level.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The first three values are sent as hex padded to two digits and the flag as decimal text, so
    ''' (36, 36, 36, 1) becomes "24,24,24,1". The command is sent once, with no echo comparison or
    ''' retry. The cache is rebuilt from whatever the reply holds at the offsets BumpCondRead uses.
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer
        Try
            m_BumpCond = New BaseCommunication.StructureCommandResponse40

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "BU"
            Dim _mode As String = "W"
            Dim _CommandStr As String = Hex(BumpTime).PadLeft(2, "0"c) & "," & Hex(threshold).PadLeft(2, "0"c) & "," & Hex(BumpFailCalTime).PadLeft(2, "0"c) & "," & CStr(BumpFailCal)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            m_BumpCond.BumpTime = CInt("&H" & _ResponseStr.Substring(10, 2).Trim)
            m_BumpCond.threshold = CInt("&H" & _ResponseStr.Substring(13, 2).Trim)
            m_BumpCond.BumpFailCalTime = CInt("&H" & _ResponseStr.Substring(16, 2).Trim)
            m_BumpCond.BumpFailCal = CInt(_ResponseStr.Substring(19, 1).Trim)

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    ''' <summary>galSetupProximPORT(3)  GX3R BLE only</summary>
    Public ReadOnly Property BLE() As Short
        Get
            Return Me.m_BLE
        End Get
    End Property
    ''' <summary>
    ''' The field is zeroed first, then the digit at offset 10 of the U0 reply is cached as a Short.
    ''' A reply without a digit there returns -9 and keeps the 0.
    ''' </summary>
    Public Function BLERead() As Integer
        Try
            Me.m_BLE = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U0"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_BLE = CShort(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' isOn goes out as decimal text under command U0 through the echo-and-retry loop. The echoed
    ''' digit becomes the cached Short.
    ''' </summary>
    Public Function BLEWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U0"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_BLE = CShort(CInt(_ResponseStr.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public ReadOnly Property AnyTimeIrDA() As Short
        Get
            Return Me.m_AnyTimeIrDA
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as BLERead with command U7: the field is cleared first, then set from the
    ''' single digit at offset 10.
    ''' </summary>
    Public Function AnyTimeIrDARead() As Integer
        Try
            Me.m_AnyTimeIrDA = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U7"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            m_AnyTimeIrDA = CShort(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' After the U7 echo matches, the echoed digit, not isOn itself, is what ends up in
    ''' m_AnyTimeIrDA.
    ''' </summary>
    Public Function AnyTimeIrDAWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U7"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_AnyTimeIrDA = CShort(CInt(_ResponseStr.Substring(10, 1)))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Overrides the base read for command XI. m_IDVisibleOnOff.Read is zeroed first, then set from
    ''' the digit at offset 10, with no Chr(6) test.
    ''' </summary>
    Public Overrides Function IDVisibleOnOffRead() As Integer
        Try
            Me.m_IDVisibleOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "XI"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_IDVisibleOnOff.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ' m_IDVisibleOnOff    IDVisibleOnOff
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
        ' Overrides the base write for XI. Once the echo matches, the echoed digit is stored in
        ' m_IDVisibleOnOff.Read, so the cache reflects the device's reply.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "XI"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            'save 
            Me.m_IDVisibleOnOff.Read = CInt(_ResponseStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Overrides the base read for command XL. m_LaunchBreakOnOff.Read is cleared before the
    ''' request, so it stays 0 on any failure.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffRead() As Integer
        Try
            Me.m_LaunchBreakOnOff.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "XL"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_LaunchBreakOnOff.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Overrides the base write for XL. The value cached after a matching echo comes from the reply
    ''' at offset 10.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "XL"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(isOn)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            'save 
            Me.m_LaunchBreakOnOff.Read = CInt(_ResponseStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>galsetupDispArrows(4)      Key Sound    (0 Off, 1on)KeySound</summary>
    Public ReadOnly Property KeySound() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_KeySound
        End Get
    End Property
    ''' <summary>
    ''' Command JZ with no Chr(6) test, so any non-digit at offset 10 ends in -9, with
    ''' m_KeySound.Read left at 0.
    ''' </summary>
    Public Function KeySoundRead() As Integer
        Try
            Me.m_KeySound.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "JZ"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_KeySound.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' OnOff is sent as decimal text. After the echo matches, the echoed single digit is cached in
    ''' m_KeySound.Read.
    ''' </summary>
    Public Function KeySoundWrite(ByVal OnOff As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "JZ"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(OnOff)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_KeySound.Read = CInt(_ResponseStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>galsetupDispArrows(5)      DispSetting ID Or LIRL (0 ID, 1 LIRL BT210)</summary>
    Public ReadOnly Property DispSetting() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_DispSetting
        End Get
    End Property
    ''' <summary>
    ''' Command U8. The cleared m_DispSetting.Read is set from the digit at offset 10 only when the
    ''' exchange and the conversion both succeed.
    ''' </summary>
    Public Function DispSettingRead() As Integer
        Try
            Me.m_DispSetting.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U8"
            Dim _mode As String = "R"
            Dim _CommandStr As String = ""
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
            If ErrCode <> 0 Then Return ErrCode

            Me.m_DispSetting.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' OnOff goes out as decimal text under U8 through the same retry loop. The cached value is the
    ''' digit the device echoed back.
    ''' </summary>
    Public Function DispSettingWrite(ByVal OnOff As Integer) As Integer
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim CmdID As String = "U8"
            Dim _mode As String = "W"
            Dim _CommandStr As String = CStr(OnOff)
            Dim _ResponseStr As String = ""
            Dim ErrCode As Integer
            Dim RetryCNT As Integer = 1
            Do
                ErrCode = Me.MakeCmdStrAndSendCmdStr(CmdID, _mode, _CommandStr, Chr(4), _ResponseStr, 10, "02")
                If ErrCode <> 0 Then Return ErrCode
                If _CommandStr = _ResponseStr.Substring(10, _CommandStr.Length) Then Exit Do
                If RetryCNT > g_Setting.MaxRetry Then Return -5

                RetryCNT += 1
            Loop
            Me.m_DispSetting.Read = CInt(_ResponseStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
End Class
