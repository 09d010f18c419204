' Reads and writes device settings for this cradle over a text command protocol: mail server and
' addresses, network time sync, data-file status, and a 30-slot calibration-gas table. Each
' function sets m_CommTimeOut from g_Setting.TimeOutA, builds a comma-separated payload of
' fixed-width fields, and passes a two-letter command code with R or W to MakeCmdStrAndSendCmdStr.
' The reply is parsed at fixed character offsets into the m_ fields that the properties expose,
' and write functions fill those fields from the device's echo rather than from their arguments.
' Results are 0 on success, the sender's nonzero code passed through, -8 for a mismatched echo in
' MailFromToRead, or -9 for any exception.
Imports System.Management
Imports System.IO.Ports


Partial Public Class CradleGX3R
    Inherits BaseCradle

#Region "ststemSetup"

    ''' <summary> 寫入郵件的伺服器設定 </summary>
    Friend Function MailSettingWrite(ByVal MailSetting As BaseCommunication.StructureCommandResponse51) As Integer
        ' Sends the mail-server settings with command XR/W, then refills m_MailSetting from the
        ' echoed reply, so the cache holds what the device reports back. Any exception returns -9,
        ' including a reply too short for the fixed offsets below.
        Try
            Dim RecvCmd As String
            Dim ReadVal As Integer
            Dim strTemp As String
            Dim intTemp As Integer
            Dim strServerIP As String
            Dim strSplit As Array
            Dim sTemp As String
            Dim strReadVal As String


            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 寫入郵件的伺服器設定 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:XR,W,0000,伺服器版,<IP>,+8000<CR>
            'res:XR,W,0000,伺服器版,<IP>,+8000<CR>
            strTemp = "XR"
            sTemp = "W"
            strServerIP = Ip2Cmd(MailSetting.ServerIP)
            ' Flag word: bit 1 means send mail and bit 2 means only on failure. OnlyFail counts
            ' only when SendMail is set. For example, SendMail and OnlyFail both true give 3, sent
            ' as "0003", and SendMail false gives "0000".
            intTemp = 0
            If MailSetting.SendMail = True Then
                intTemp = 1
                If MailSetting.OnlyFail = True Then
                    intTemp = intTemp + 2
                End If
            Else
                intTemp = 0
            End If
            ' Fields have fixed widths so the reply offsets line up: 4-digit flags, then the
            ' domain trimmed and padded to 32, then the IP, then the time zone.
            RecvCmd = CStr(intTemp).PadLeft(4, "0") + "," + Trim(MailSetting.SeverDomain).PadRight(32) + "," + strServerIP + "," + MailSetting.TimeZone
            strReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), strReadVal)
            If intTemp <> 0 Then Return intTemp
            ' Reply layout: flags at offset 10 (4 chars), a comma, the domain at 15 (32 chars), a
            ' comma, then from 48 the comma-separated IP octets and time zone (10+4+1=15,
            ' 15+32+1=48).
            ReadVal = CInt(strReadVal.Substring(10, 4))
            m_MailSetting.SendMail = IIf((ReadVal And 1) = 1, True, False)
            m_MailSetting.OnlyFail = IIf((ReadVal And 2) = 2, True, False)
            m_MailSetting.SeverDomain = Trim(strReadVal.Substring(15, 32))
            strSplit = Split(strReadVal.Substring(48), ",")
            With m_MailSetting
                ' Val drops leading zeros of each octet, so "192","168","001","010" become
                ' 192.168.1.10. The time zone keeps only its first 5 characters, as in "+8000".
                .ServerIP = Val(strSplit(0)) & "." & Val(strSplit(1)) & "." & Val(strSplit(2)) & "." & Val(strSplit(3))
                .TimeZone = Mid(strSplit(4).ToString, 1, 5)
            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary> 取得寄件或是收件者資料 </summary>
    Public Property MailFromTo() As BaseCommunication.StructureCommandResponse52
        Get
            Return m_MailFromTo
        End Get
        Set(ByVal value As BaseCommunication.StructureCommandResponse52)
            m_MailFromTo = value
        End Set
    End Property

    ''' <summary> 讀取寄件及收件者 </summary>
    Friend Function MailFromToRead(ByVal isTo As Boolean) As Integer
        ' Reads one mail address field: selector "00" returns the sender and "01" the recipients.
        ' The selector echoed at offset 10 must match the request, otherwise the result is -8. The
        ' 128-character field after it is trimmed into SendFrom or SendTo.
        Try
            Dim RecvCmd As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim sTemp As String
            Dim ReadVal As String


            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 讀取傳送郵件(寄件:00;收件:01) >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:X1,R,00<CR>
            'res:X1,R,00,<address><CR>
            'cmd:X1,R,01<CR>
            'res:X1,R,01,<address>,<address><CR>
            strTemp = "X1"
            sTemp = "R"
            RecvCmd = CStr(IIf(isTo, "01", "00"))
            ReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
            If intTemp <> 0 Then Return intTemp
            If RecvCmd <> ReadVal.Substring(10, 2) Then Return -8
            If ReadVal.Substring(10, 2) = "00" Then
                m_MailFromTo.SendFrom = Trim(ReadVal.Substring(13, 128))
            Else
                m_MailFromTo.SendTo = Trim(ReadVal.Substring(13, 128))
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> 寫入寄件或是收件位置 </summary>
    Friend Function MailFromToWrite(ByVal isTo As Boolean, ByVal address As String) As Integer
        ' Writes the sender ("00") or the recipients ("01") padded to 128 characters, then stores
        ' the echoed field at offset 13. Unlike the read, the echo's selector is not compared and
        ' the field is not trimmed, so the stored value keeps its padding spaces.
        Try
            Dim RecvCmd As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim sTemp As String
            Dim ReadVal As String


            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 寫入傳送郵件(寄件:00;收件:01) >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:X1,W,00,<address><CR>
            'res:X1,W,00,<address><CR>
            'cmd:X1,W,01,<address>,<address><CR>
            'res:X1,W,01,<address>,<address><CR>
            strTemp = "X1"
            sTemp = "W"
            RecvCmd = CStr(IIf(isTo, "01", "00") & "," & address.PadRight(128))
            ReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
            If intTemp <> 0 Then Return intTemp
            If ReadVal.Substring(10, 2) = "00" Then
                m_MailFromTo.SendFrom = ReadVal.Substring(13, 128)
            Else
                m_MailFromTo.SendTo = ReadVal.Substring(13, 128)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary> 取出校時的伺服器設定 </summary>
    Public Property NetTimeSetting() As BaseCommunication.StructureCommandResponse50
        Get
            Return m_NetTimeSetting
        End Get
        Set(ByVal value As BaseCommunication.StructureCommandResponse50)
            m_NetTimeSetting = value
        End Set
    End Property

    ''' <summary> 讀取校時的伺服器設定 </summary>
    Friend Function NetTimeSettingRead() As Integer
        ' Reads the time-sync setting with WN/R. Offset 10 holds the enable flag, where only "0"
        ' means disabled. From offset 12 the reply splits on commas into four IP octets, time
        ' zone, hour and minute.
        Try
            Dim RecvCmd As String
            Dim ReadVal As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim strSplit As Array
            Dim sTemp As String

            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 讀取校時的伺服器設定 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:WN,R<CR>
            'res:WN,R,0,<IP>,+8000,00,00<CR>
            strTemp = "WN"
            sTemp = "R"
            RecvCmd = ""
            ReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
            If intTemp <> 0 Then Return intTemp
            m_NetTimeSetting.Enabled = IIf(ReadVal.Substring(10, 1) = "0", False, True)
            strSplit = Split(ReadVal.Substring(12), ",")
            With m_NetTimeSetting
                .ServerIP = Val(strSplit(0)) & "." & Val(strSplit(1)) & "." & Val(strSplit(2)) & "." & Val(strSplit(3))
                .TimeZone = Mid(strSplit(4).ToString, 1, 5)
                .hour = strSplit(5)
                ' The minute is cut to 2 characters, so any trailing characters in the last field
                ' are dropped.
                .min = Mid(strSplit(6).ToString, 1, 2)
            End With

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> 設定校時的伺服器設定 </summary>
    Friend Function NetTimeSettingWrite(ByVal Setting As BaseCommunication.StructureCommandResponse50) As Integer
        ' Writes the time-sync setting as enable flag "1"/"0", IP, time zone, and zero-padded hour
        ' and minute; hour 7 and minute 5 go out as "07,05". The cache is then refilled from the
        ' echo with the same offsets as NetTimeSettingRead, except that the minute field is taken
        ' whole.
        Try
            Dim RecvCmd As String
            Dim ReadVal As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim strServerIP As String
            Dim strSplit As Array
            Dim sTemp As String


            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 設定校時的伺服器設定 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:WN,W,0,<IP>,+8000,00,00<CR>
            'res:WN,W,0,<IP>,+8000,00,00<CR>
            strTemp = "WN"
            sTemp = "W"
            strServerIP = Ip2Cmd(Setting.ServerIP)
            RecvCmd = IIf(Setting.Enabled, "1", "0") & "," & strServerIP & "," & Setting.TimeZone & "," & CStr(Setting.hour).PadLeft(2, "0") & "," & CStr(Setting.min).PadLeft(2, "0")
            ReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
            If intTemp <> 0 Then Return intTemp
            m_NetTimeSetting.Enabled = IIf(ReadVal.Substring(10, 1) = "0", False, True)
            strSplit = Split(ReadVal.Substring(12), ",")
            With m_NetTimeSetting
                .ServerIP = Val(strSplit(0)) & "." & Val(strSplit(1)) & "." & Val(strSplit(2)) & "." & Val(strSplit(3))
                .TimeZone = Mid(strSplit(4).ToString, 1, 5)
                .hour = strSplit(5)
                .min = strSplit(6)
            End With

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function


    ''' <summary> 是否有檔案系統 </summary>
    Public ReadOnly Property DatStatus() As BaseCommunication.StructureCommandResponse53
        Get
            Return m_DatStatus
        End Get
    End Property

    ''' <summary> 是否有檔案系統 </summary>
    ''' <returns>0:無;1:有</returns>
    Friend Function DatStatusRead() As Integer
        ' Queries data-file status with ET/R and copies fixed-position fields into m_DatStatus:
        ' existence flag at 10, type digit at 12, a 6-character date at 14 and a 20-character
        ' serial at 21. The return value is the exchange status (0, the sender's code or -9), not
        ' the existence flag, which callers read from DatStatus.
        Try
            Dim RecvCmd As String
            Dim ReadVal As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim sTemp As String

            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> "'是否存在重要資料檔案 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:ET,R<CR>
            'res:ET,R,0,1,011210,05622009090909301180<CR>
            'res:ET,R,0,AAAAAAAA<CR>; 0:檔案不存在

            strTemp = "ET"
            sTemp = "R"
            RecvCmd = ""
            ReadVal = ""
            intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
            If intTemp <> 0 Then Return intTemp
            With m_DatStatus
                ' CInt throws on a non-digit at offset 10 or 12, which ends as -9.
                .Exist = CInt(ReadVal.Substring(10, 1))
                .GXType = CInt(ReadVal.Substring(12, 1))
                .DDate = ReadVal.Substring(14, 6)
                .Sno = ReadVal.Substring(21, 20)
            End With
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region

    ''' <summary> 取得欲吸附的校正氣體資料 </summary>
    Friend Property AdsorbedGas(ByVal Index As Integer) As mdlCalibrationStation.CorrectType
        Get
            ' Index goes straight into m_AdsorbedGas with no range check. The read and write loops
            ' fill slots 0 to 29.
            Return m_AdsorbedGas(Index)
        End Get

        Set(ByVal Value As mdlCalibrationStation.CorrectType)
            m_AdsorbedGas(Index) = Value
        End Set
    End Property

    ''' <summary> 取得校正氣體列表 </summary>
    Friend Function AdsorbedGasRead() As Integer
        ' Reads the calibration-gas table one slot per GL/R exchange, 30 exchanges in order. The
        ' first failing exchange returns at once, so slots read before it keep their new values
        ' and later slots keep their old ones.
        Try
            Dim RecvCmd As String
            Dim ReadVal As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim idx As Integer
            Dim strSplit As Array
            Dim sTemp As String

            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 取得校正氣體列表 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:GL,R,00<CR>
            'res:GL,R,00, CO, %, 054, 1:正常; 2:異常, 003, N<CR>
            'res:GL,R,01, CO, %, 054, 1:正常; 2:異常, 003, N<CR>
            strTemp = "GL"
            sTemp = "R"

            For idx = 0 To 29
                RecvCmd = CStr(idx).PadLeft(2, "0")
                ReadVal = ""
                intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
                If intTemp <> 0 Then Return intTemp

                ' 35 characters from offset 10 cover exactly one fixed-width record: index 2, name
                ' 10, unit 4, low value 3, boundary 8, high value 3, plus five commas
                ' (2+10+4+3+8+3+5=35).
                ReadVal = ReadVal.Substring(10, 35)
                strSplit = Split(ReadVal, ",")
                ' The slot is chosen by the index text echoed in the reply, converted to a number,
                ' not by the loop counter.
                With m_AdsorbedGas(strSplit(0))
                    .GasName = strSplit(1)
                    .GasUnit = strSplit(2)
                    .LowFc = strSplit(3)
                    .Boundary = strSplit(4)
                    .HighFc = strSplit(5)
                End With
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary> 設定校正氣體資料 </summary>
    Friend Function AdsorbedGasWrite(ByVal sendData As mdlCalibrationStation.CorrectType()) As Integer
        ' Writes all 30 calibration-gas slots, one GL/W exchange each, and refreshes the cache
        ' from each echo. sendData needs at least 30 entries; a shorter array throws inside the
        ' loop and returns -9 after the earlier slots were already sent.
        Try
            Dim RecvCmd As String
            Dim ReadVal As String
            Dim strTemp As String
            Dim intTemp As Integer
            Dim idx As Integer
            Dim strSplit As Array
            Dim sTemp As String

            m_CommTimeOut = g_Setting.TimeOutA

            '>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>> 設定校正氣體資料 >>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>
            'cmd:GL,W,00,CO,%,054,1:正常;2:異常,003,N<CR>
            'res:GL,W,00,CO,%,054,1:正常;2:異常,003,N<CR>
            strTemp = "GL"
            sTemp = "W"

            For idx = 0 To 29
                ' Each field is padded and then cut with Mid to its exact width, so the reply
                ' parse at offset 10 stays aligned. Name and unit are left-aligned in 10 and 4;
                ' the numbers are right-aligned in 3, 8 and 3. For example, GasName "CO" becomes
                ' "CO" plus 8 spaces, and LowFc "54" becomes " 54".
                RecvCmd = CStr(idx).PadLeft(2, "0") + "," + Mid(sendData(idx).GasName.PadRight(10), 1, 10) + "," + Mid(sendData(idx).GasUnit.PadRight(4), 1, 4) + "," + Mid(sendData(idx).LowFc.PadLeft(3), 1, 3) + "," + Mid(sendData(idx).Boundary.PadLeft(8), 1, 8) + "," + Mid(sendData(idx).HighFc.PadLeft(3), 1, 3)
                ReadVal = ""
                intTemp = MakeCmdStrAndSendCmdStr(strTemp, sTemp, RecvCmd, Chr(4), ReadVal)
                If intTemp <> 0 Then Return intTemp

                ReadVal = ReadVal.Substring(10, 35)
                strSplit = Split(ReadVal, ",")
                With m_AdsorbedGas(strSplit(0))
                    .GasName = strSplit(1)
                    .GasUnit = strSplit(2)
                    .LowFc = strSplit(3)
                    .Boundary = strSplit(4)
                    .HighFc = strSplit(5)
                End With
            Next

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

#Region "Error"

    ''' <summary> Control error status </summary>
    Public ReadOnly Property BackgroundWorkerSts() As System.ComponentModel.DoWorkEventArgs
        Get
            ' Exposes m_e as the error status; nothing shown here assigns it.
            Return m_e
        End Get
    End Property

#End Region
End Class
