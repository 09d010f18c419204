' Reads and writes the cradle's configuration settings through a command and response exchange.
' Each Read/Write pair sends a two-letter command code with "R" or "W" and a text payload through
' MakeCmdStrAndSendCmdStr. It then parses fixed-position fields of the response, starting at index
' 10, into member fields that the rest of the partial class shares. Every method returns 0 on
' success, passes back any nonzero code from the send unchanged, and returns -9 when any exception
' occurs, including a response too short to parse. Option Strict Off is needed here because
' several lines convert Object or String results implicitly.
Option Strict Off
Option Explicit On
Partial Public Class CradleGX3R
    Inherits BaseCradle

    'StructureA16 - G3Rのコマンド追加　Auto Power Off Time 2011.12.02

    'StructureA19 - G3R用　Pass時　パワーオフ設定の追加 2012.04.23

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end


    '@サポート	BumpSettingRead
    '@備考      ガスバンプの項目でセットしたRead/Write
    '2014.05.08 RevUP code start
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    Friend Function BumpSettingRead() As Integer
        ' Clears all nine bump fields before sending "BU" with "R" and an empty payload, so any
        ' failed exchange leaves them at 0 instead of holding stale values.
        Try
            m_BumpTestAirTime1 = 0
            m_BumpTestGasTime = 0
            m_BumpTestAirTime2 = 0
            m_BumpTestThreshold = 0
            m_BumpTestFail2Cal = 0
            m_FastBump = 0
            m_CheckAlarmAfterBumpTest = 0
            m_AutoBumpPastDue = 0
            m_AutoBump = 0

            ' Resets the shared timeout field before the exchange, so whatever value an earlier
            ' call left there is replaced; every method in this file does the same.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "BU"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            ' On a nonzero send code that code is returned as-is and the bump fields stay at the
            ' zeros set above.
            If responseCode <> 0 Then
                Return responseCode
            End If

            ' The response fields use the same comma-separated layout that BumpSettingWrite sends,
            ' starting at index 10. The three-digit fields sit at 10, 14 and 18, with each comma
            ' skipped. For example, a payload "005,030,010,50,1,0,1,0,1" gives 5, 30 and 10 here.
            m_BumpTestAirTime1 = CInt(response.Substring(10, 3))
            m_BumpTestGasTime = CInt(response.Substring(14, 3))
            m_BumpTestAirTime2 = CInt(response.Substring(18, 3))
            ' The two-digit threshold occupies indexes 22-23. Each later flag is one character at
            ' an odd index (25 through 33), because a comma follows every field.
            m_BumpTestThreshold = CInt(response.Substring(22, 2))
            ' CInt throws on a non-digit or a blank character, which sends control to the catch
            ' and returns -9 with some fields possibly already set.
            m_BumpTestFail2Cal = CInt(response.Substring(25, 1))
            m_FastBump = CInt(response.Substring(27, 1))
            m_CheckAlarmAfterBumpTest = CInt(response.Substring(29, 1))
            m_AutoBumpPastDue = CInt(response.Substring(31, 1))
            m_AutoBump = CInt(response.Substring(33, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Builds the same layout that BumpSettingRead parses. For example, 5, 30, 10, 50, 1, 0, 1, 0,
    ''' 1 becomes "005,030,010,50,1,0,1,0,1".
    ''' </summary>
    Friend Function BumpSettingWrite(ByVal dat1 As Integer, ByVal dat2 As Integer, _
        ByVal dat3 As Integer, ByVal dat4 As Integer, ByVal dat5 As Integer, ByVal dat6 As Integer, _
        ByVal dat7 As Integer, ByVal dat8 As Integer, ByVal dat9 As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "BU"
            Dim strSendData As String = dat1.ToString.PadLeft(3, "0")
            strSendData &= "," & dat2.ToString.PadLeft(3, "0")
            strSendData &= "," & dat3.ToString.PadLeft(3, "0")
            strSendData &= "," & dat4.ToString.PadLeft(2, "0")
            ' dat5 through dat9 are written as plain digits with no padding, matching the
            ' single-character fields that BumpSettingRead reads back.
            strSendData &= "," & dat5.ToString
            strSendData &= "," & dat6.ToString
            strSendData &= "," & dat7.ToString
            strSendData &= "," & dat8.ToString
            strSendData &= "," & dat9.ToString
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            ' The character at index 10 is compared with ASCII ACK. The cached fields take the new
            ' values only then, and they are not cleared beforehand. On any other reply they keep
            ' their earlier values, and the method still returns 0.
            If response.Substring(10, 1) = ChrW(6) Then
                m_BumpTestAirTime1 = dat1
                m_BumpTestGasTime = dat2
                m_BumpTestAirTime2 = dat3
                m_BumpTestThreshold = dat4
                m_BumpTestFail2Cal = dat5
                m_FastBump = dat6
                m_CheckAlarmAfterBumpTest = dat7
                m_AutoBumpPastDue = dat8
                m_AutoBump = dat9
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>Auto Power Off自動電源OFF設定　Read</summary>
    Friend Function AutoPowerOffTimeRead() As Integer
        Try
            ' Reads the "LC" value, a five-digit decimal at response index 10. The field is
            ' cleared first so that a failure leaves it at 0.
            m_AutoPowerOffTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "LC"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoPowerOffTime = CInt(response.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>Auto Power Off自動電源OFF設定　Write</summary>
    Friend Function AutoPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            m_AutoPowerOffTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "LC"
            ' Pads the value to five digits, so 300 is sent as "00300".
            Dim strSendData As String = data.ToString.PadLeft(5, "0")
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            ' Stores the value the device echoes back, not the argument, so the cache reflects
            ' what the device actually holds.
            m_AutoPowerOffTime = CInt(response.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>Pass時　Auto Power Off自動電源OFF設定　Read</summary>
    Friend Function PassPowerOffTimeRead() As Integer
        Try
            ' "PO" uses the same five-digit layout at index 10 as the "LC" command above.
            m_PassPowerOffTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "PO"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_PassPowerOffTime = CInt(response.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>Pass時　Auto Power Off自動電源OFF設定　Write</summary>
    Friend Function PassPowerOffTimeWrite(ByVal data As Integer) As Integer
        Try
            m_PassPowerOffTime = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "PO"
            ' Pads to five digits in the same way as AutoPowerOffTimeWrite. The echoed value is
            ' stored below.
            Dim strSendData As String = data.ToString.PadLeft(5, "0")
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_PassPowerOffTime = CInt(response.Substring(10, 5))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "DF" carries a single decimal digit at response index 10.
    ''' </summary>
    Friend Function AutoDownloadRead() As Integer
        Try
            m_AutoDownload = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DF"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoDownload = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function AutoDownloadWrite(ByVal data As Integer) As Integer
        Try
            m_AutoDownload = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DF"
            ' Sent unpadded. Only the first character of the echoed field is read back into
            ' m_AutoDownload.
            Dim strSendData As String = data.ToString
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoDownload = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "MD" returns one digit at index 10. Only "1" maps to True, any other digit maps to False,
    ''' and a non-digit throws, so the method returns -9.
    ''' </summary>
    Friend Function ManualDownloadRead() As Integer
        Try
            m_ManualDownload = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "MD"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            ' IIf returns Object. Assigning it to the Boolean field relies on the implicit
            ' conversion that Option Strict Off permits.
            m_ManualDownload = IIf(CInt(response.Substring(10, 1)) = 1, True, False)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function ManualDownloadWrite(ByVal data As Boolean) As Integer
        Try
            m_ManualDownload = False
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "MD"
            ' IIf yields a boxed 1 or 0, which converts implicitly to the payload string "1" or
            ' "0".
            Dim strSendData As String = IIf(data, 1, 0)
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_ManualDownload = IIf(CInt(response.Substring(10, 1)) = 1, True, False)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "DC" returns a two-digit decimal at response index 10.
    ''' </summary>
    Friend Function DownloadCycleRead() As Integer
        Try
            m_DownloadCycle = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DC"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_DownloadCycle = CInt(response.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function DownloadCycleWrite(ByVal data As Integer) As Integer
        Try
            m_DownloadCycle = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DC"
            ' Pads to two digits, so 5 is sent as "05". The echoed value is read back from the
            ' same two positions.
            Dim strSendData As String = data.ToString.PadLeft(2, "0")
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_DownloadCycle = CInt(response.Substring(10, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "AL" returns three four-digit hexadecimal fields at indexes 10, 15 and 20, with one
    ''' separator character between them.
    ''' </summary>
    Friend Function AlarmCheckThresholdRead() As Integer
        Try
            m_AlarmCheckThreshold = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AL"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            ' The "&H" prefix makes CInt parse the text as hexadecimal. For example, "012C"
            ' becomes 300.
            m_AlarmCheckThreshold.Data1 = CInt("&H" & response.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & response.Substring(15, 4))
            m_AlarmCheckThreshold.Data3 = CInt("&H" & response.Substring(20, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function AlarmCheckThresholdWrite(ByVal data1 As Integer, ByVal data2 As Integer, ByVal data3 As Integer) As Integer
        Try
            m_AlarmCheckThreshold = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AL"
            ' Hex gives uppercase hexadecimal padded to four digits, so 300, 16 and 4095 are sent
            ' as "012C,0010,0FFF".
            Dim strSendData As String = Hex(data1).PadLeft(4, "0") & "," & Hex(data2).PadLeft(4, "0") & "," & Hex(data3).PadLeft(4, "0")
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AlarmCheckThreshold.Data1 = CInt("&H" & response.Substring(10, 4))
            m_AlarmCheckThreshold.Data2 = CInt("&H" & response.Substring(15, 4))
            m_AlarmCheckThreshold.Data3 = CInt("&H" & response.Substring(20, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "AS" carries a single decimal digit at response index 10.
    ''' </summary>
    Friend Function AutoTypeRead() As Integer
        Try
            m_AutoType = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AS"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoType = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function AutoTypeWrite(ByVal data As Integer) As Integer
        Try
            m_AutoType = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AS"
            ' Sent unpadded. Only one character of the echo is read back.
            Dim strSendData As String = data.ToString
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoType = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "AT" returns two two-digit decimals at indexes 10 and 13, split by one separator character.
    ''' </summary>
    Friend Function AutoTimeRead() As Integer
        Try
            m_AutoTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AT"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoTime.Data1 = CInt(response.Substring(10, 2))
            m_AutoTime.Data2 = CInt(response.Substring(13, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function AutoTimeWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        Try
            m_AutoTime = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AT"
            ' Each value is padded to two digits, so 8 and 30 become "08,30". This matches the
            ' read offsets.
            Dim strSendData As String = data1.ToString.PadLeft(2, "0") & "," & data2.ToString.PadLeft(2, "0")
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoTime.Data1 = CInt(response.Substring(10, 2))
            m_AutoTime.Data2 = CInt(response.Substring(13, 2))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "AW" returns a 13-character field at index 10. It is kept as raw text with no parsing or
    ''' validation.
    ''' </summary>
    Friend Function AutoWeeklyRead() As Integer
        Try
            m_AutoWeekly = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AW"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoWeekly = response.Substring(10, 13)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function AutoWeeklyWrite(ByVal data As String) As Integer
        Try
            m_AutoWeekly = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "AW"
            Dim response As String = ""
            ' The caller's string goes to the device unchanged, so the caller must build the
            ' layout itself. The cache is then set from the 13 characters echoed back.
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", data, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_AutoWeekly = response.Substring(10, 13)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' "DH" carries a single decimal digit at response index 10.
    ''' </summary>
    Friend Function DHCPRead() As Integer
        Try
            m_DHCP = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DH"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_DHCP = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function DHCPWrite(ByVal data As Integer) As Integer
        Try
            m_DHCP = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "DH"
            ' Sent unpadded. The echoed digit is stored below.
            Dim strSendData As String = data.ToString
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_DHCP = CInt(response.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Unlike most readers here, this one does not clear m_PasswordOnOff or m_Password first, so a
    ''' failed exchange leaves their previous values in place. The on/off digit is at index 10 and a
    ''' four-character password is at index 12.
    ''' </summary>
    Friend Function PasswordSetRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "MP"
            Dim strSendData As String = ""
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_PasswordOnOff = CInt(response.Substring(10, 1))
            m_Password = response.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Friend Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "MP"
            ' Joins the flag and the text with a comma, so 1 and "1234" become "1,1234". dat is
            ' sent as given, with no padding or length check, and four characters of it are read
            ' back from index 12.
            Dim strSendData As String = isOn & "," & dat
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "W", strSendData, ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            m_PasswordOnOff = CInt(response.Substring(10, 1))
            m_Password = response.Substring(12, 4)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    '2014.05.08 RevUP code end

    '2014.05.08 RevUP code start
    ''' <summary>Mail Setting</summary>
    Public Property MailSetting() As StructureCommandResponse51
        Get
            ' Exposes the structure that MailSettingRead fills. The setter only replaces the
            ' cached copy and sends nothing to the device.
            Return m_MailSetting
        End Get
        Set(ByVal Value As StructureCommandResponse51)
            m_MailSetting = Value
        End Set
    End Property
    '2014.05.08 RevUP code end

    Friend Function MailSettingRead() As Integer
        Try
            ' "XR" is sent with "R" and an empty payload. The mail fields are not cleared first,
            ' so on failure they keep earlier values, or partially updated ones if parsing throws
            ' midway.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim strDeviceCode As String = "XR"
            Dim response As String = ""
            Dim responseCode As Integer = MakeCmdStrAndSendCmdStr(strDeviceCode, "R", "", ChrW(4), response)
            If responseCode <> 0 Then
                Return responseCode
            End If
            ' Four characters are converted to Integer implicitly under Option Strict Off. For
            ' example, "0003" becomes 3, and text that is not numeric throws, so the method
            ' returns -9.
            Dim dat1 As Integer = response.Substring(10, 4)
            ' Bit 0 sets SendMail and bit 1 sets OnlyFail. A value of 3 sets both, 2 sets only
            ' OnlyFail, and 0 clears both.
            m_MailSetting.SendMail = IIf((dat1 And &H1) = &H1, True, False)
            m_MailSetting.OnlyFail = IIf((dat1 And &H2) = &H2, True, False)
            ' Takes a fixed 32-character field at index 15 as-is, including any padding the device
            ' sends.
            m_MailSetting.SeverDomain = response.Substring(15, 32)
            ' Everything from index 48 is split on commas. At least five pieces are needed, and
            ' fewer makes the indexing below throw, so the method returns -9.
            Dim result As Array = Split(response.Substring(48), ",")
            m_MailSetting.ServerIP = Val(result(0)) & "." & Val(result(1)) & "." & Val(result(2)) & "." & Val(result(3))
            ' Mid keeps at most the first five characters of the fifth piece. A shorter piece is
            ' kept whole.
            m_MailSetting.TimeZone = Mid(result(4).ToString, 1, 5)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
