' Implements the device's read and write commands over a text protocol. Each method sets the
' shared m_CommTimeOut, builds a two-letter command with an R or W subcommand and a parameter
' string, and sends it through MakeCmdStrAndSendCmdStr. It then copies fields from fixed offsets
' in the reply into the cached m_ structures. Write methods resend until the reply echoes the sent
' parameters, and LJ and LA reads set flags that later writes check, so a read must come before
' its write. Most methods log any exception and return -9; the two binary dump methods instead
' save the received bytes to a file.
Imports System.IO
Imports System.Text
Imports DockingE2.General
Partial Public Class EAGLE2
    Inherits DockingE2.BaseDevice

    ''' <summary>
    ''' Reads PID entry No with LJ R, sending No as two uppercase hex digits (No=10 gives "0A"). A
    ''' -3 result sets NAK_LJ and m_invalidLJ and still returns 0, so a batch of reads carries on
    ''' while PIDHighWrite later does nothing. Any other nonzero code is returned unchanged.
    ''' </summary>
    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer

        Try
            ' Every exchange in this class sets m_CommTimeOut from TimeOutA just before sending.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LJ"
            Dim subcmd As String = "R"
            Dim par1 As String = Hex(No).PadLeft(2, "0"c)
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                If errNo = -3 Then
                    NAK_LJ = True
                    m_invalidLJ = True
                    Return 0
                End If
                Return errNo
            End If

            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            Dim pt As Integer = rStr.Substring(18, 1)
            ' pt, the decimal-point count, is converted implicitly from the character at offset
            ' 18, so a non-digit there throws and the method returns -9. Every value below is
            ' scaled by pt except Factor.
            m_PIDtable.Read(No).Point(0) = pt
            ' The reply echoes the write layout after a 10-character header: No at 10-11,
            ' FullScale 13-16, Point 18, Unit 20, Digit 22-23, Warn 25-28, Alarm 30-33, Stel
            ' 35-38, Twa 40-43, AutoCal 45-48 and Factor 50-53, each field separated by one
            ' character.
            m_PIDtable.Read(No).FullScale(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(13, 4), pt)
            ' Unit arrives as one hex digit, and CodeUnitStr maps it to the stored unit value.
            m_PIDtable.Read(No).Unit(0) = g_ClsOther.CodeUnitStr(CInt("&H" + rStr.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(22, 2), pt)
            m_PIDtable.Read(No).Warn(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(25, 4), pt)
            m_PIDtable.Read(No).Alarm(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(30, 4), pt)
            m_PIDtable.Read(No).Stel(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(35, 4), pt)
            m_PIDtable.Read(No).Twa(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(40, 4), pt)
            m_PIDtable.Read(No).AutoCal(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(45, 4), pt)
            ' Factor is always scaled with 2 decimals, whatever pt is, matching the fixed 2 that
            ' PIDHighWrite uses when it sends Factor.
            m_PIDtable.Read(No).Factor(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(50, 4), 2)
            ' A successful parse clears m_invalidLJ, which lets PIDHighWrite and PIDNameWrite send
            ' again.
            m_invalidLJ = False
            Return 0
        Catch ex As Exception
            ' Any exception, including Substring on a reply too short for these offsets, ends up
            ' here.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 without sending when an earlier LJ read got a NAK or when LJ or LI is marked
    ''' invalid. Otherwise it sends the entry as comma-separated fields in the same order the read
    ''' parses them.
    ''' </summary>
    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer

        Try
            If NAK_LJ OrElse m_invalidLJ OrElse m_invalidLI Then
                Return 0
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LJ"
            Dim subcmd As String = "W"
            Dim par1 As String = ""
            Dim par As String = ""
            par = ","

            par1 += Hex(No).PadLeft(2, "0"c)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(FullScale, Point)
            ' Point and Unit are sent as unpadded hex. Only values 0-15 fit the single character
            ' that the reply parser reads at offsets 18 and 20.
            par1 = par1 + par + Hex(Point)
            par1 = par1 + par + Hex(Unit)
            ' Digit is turned into an integer count of decimal steps: Digit=0.5 with Point=1 gives
            ' 0.5/0.1=5, Hex rounds this to "5", and padding makes "05". Right keeps only the last
            ' two hex digits.
            par1 = par1 + par + Right("00" + Hex(Digit / (0.1 ^ Point)), 2)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Warn, Point)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Alarm, Point)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Stel, Point)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Twa, Point)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(AutoCal, Point)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Factor, 2)

            Dim rStr As String = ""

            ' resncnt starts at 1 and is checked before it is incremented. With MaxRetry=3 the
            ' command goes out at most 4 times before the method returns -5.
            Dim resncnt As Integer = 1
            Do
                Dim retcode As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
                If retcode <> 0 Then Return retcode
                ' The device must echo par1 starting at offset 10. A mismatch causes a resend, and
                ' a reply too short for the comparison throws, which returns -9.
                If par1 = rStr.Substring(10, par1.Length) Then
                    Exit Do
                End If
                If resncnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                resncnt = resncnt + 1
            Loop

            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            Dim pt As Integer = rStr.Substring(18, 1)
            ' After the echo matches, the reply is parsed with the same offsets as PIDHighRead, so
            ' the cache holds what the device accepted. m_invalidLJ is not changed here.
            m_PIDtable.Read(No).Point(0) = pt
            m_PIDtable.Read(No).FullScale(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(13, 4), pt)
            m_PIDtable.Read(No).Unit(0) = g_ClsOther.CodeUnitStr(CInt("&H" + rStr.Substring(20, 1)))
            m_PIDtable.Read(No).Digit(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(22, 2), pt)
            m_PIDtable.Read(No).Warn(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(25, 4), pt)
            m_PIDtable.Read(No).Alarm(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(30, 4), pt)
            m_PIDtable.Read(No).Stel(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(35, 4), pt)
            m_PIDtable.Read(No).Twa(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(40, 4), pt)
            m_PIDtable.Read(No).AutoCal(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(45, 4), pt)
            m_PIDtable.Read(No).Factor(0) = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(50, 4), 2)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the names of entry No with LS R. Unlike the LJ and LA reads, this method has no NAK
    ''' handling, so -3 is returned like any other error.
    ''' </summary>
    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LS"
            Dim subcmd As String = "R"
            Dim par1 As String = Hex(No).PadLeft(2, "0"c)
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            m_PIDtable.Read(No).LongName = rStr.Substring(13, 20)
            ' The long name is the 20 characters at 13-32 and the short name the 3 characters at
            ' 34-36. This is where PIDNameWrite places them after "NN,".
            m_PIDtable.Read(No).Name = rStr.Substring(34, 3)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Skips only when m_invalidLJ is set; NAK_LJ is not checked here.
    ''' </summary>
    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

        Try
            If m_invalidLJ = True Then
                Return 0
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LS"
            Dim subcmd As String = "W"
            Dim par1 As String = ""
            Dim par As String = ""

            par = ","

            par1 += Hex(No).PadLeft(2, "0"c)
            ' PadRight fills the names with spaces to 20 and 3 characters but never cuts them. A
            ' longer name makes par1 longer, which moves the fixed read-back offsets, and a
            ' Nothing name throws and returns -9.
            par1 = par1 + par + lname.PadRight(20)
            par1 = par1 + par + sname.PadRight(3)
            Dim rStr As String = ""

            ' Uses the same echo-and-retry loop as PIDHighWrite, sending at most MaxRetry+1 times.
            Dim resncnt As Integer = 1
            Dim retcode As Integer
            Do
                retcode = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
                If retcode <> 0 Then
                    Return retcode
                End If
                If par1 = rStr.Substring(10, par1.Length) Then
                    Exit Do
                End If
                If resncnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                resncnt = resncnt + 1
            Loop
            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            m_PIDtable.Read(No).LongName = rStr.Substring(13, 20)
            m_PIDtable.Read(No).Name = rStr.Substring(34, 3)
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Clears m_BalvePomp.Read first, so any early return leaves 0 in the cache.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer

        Try
            m_BalvePomp.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "BP"
            Dim subcmd As String = "R"
            Dim par1 As String = ""

            Dim rStr As String = ""
            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            ' The value is taken only when the character at offset 8 is not "A". In that case
            ' m_DataLogClear.Complete is also set, and the character at offset 10 must be a
            ' decimal digit. A blank trims to "", which CInt rejects, so the method returns -9.
            If rStr.Substring(8, 1) <> "A" Then
                m_DataLogClear.Complete = True
                m_BalvePomp.Read = CInt(rStr.Substring(10, 1).Trim())
            End If
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' value is sent in decimal through CStr, not in hex as the other writes do. The reply is not
    ''' checked for an echo; its offset-10 digit is cached directly.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "BP"
            Dim subcmd As String = "W"
            Dim par1 As String = CStr(value)
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            m_BalvePomp.Read = CInt(rStr.Substring(10, 1).Trim())
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so I/O and conversion exceptions reach the caller instead of becoming -9.
    ''' The path is also stored in mBinDumpPath.
    ''' </summary>
    Public Function GetBinFramDump(ByVal FilePath As String) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        ' With an upper bound of 8192 the array has 8193 elements, and w.Write(bin) writes all of
        ' them.
        Dim bin(8192) As Byte
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, 8192)

        Dim cmd As String = "EF"
        Dim subcmd As String = "R"
        Dim par1 As String = ""
        Dim rStrLen As Integer = 8192

        ' The EF R exchange fills bin through SendStrReceiveBin, with rStrLen telling it to expect
        ' 8192 bytes.
        Dim errCode = SendStrReceiveBin(cmd, subcmd, par1, ChrW(4), bin, rStrLen)
        If errCode <> 0 Then
            Return errCode
        End If

        ' FileMode.Open throws if the file is not there. The writer seeks to offset 0 and
        ' overwrites from the start, and Close also closes fs. The ASCII encoding affects only
        ' text writes, not byte arrays.
        Dim fs As New FileStream(FilePath, FileMode.Open)
        Dim w As New BinaryWriter(fs, Encoding.ASCII)
        w.Seek(0, SeekOrigin.Begin)
        w.Write(bin)
        w.Close()

        Return 0
    End Function

    Public Overrides Function SubBoardWrite() As Integer
        '//コマンド名	: ET                        
        '//パラメータ	: 無し（W）                       
        '//レスポンス	: 無し（W）    

        Try
            ' The ET W exchange sends no parameters. Only its status code matters; the reply text
            ' is not read.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "ET"
            Dim subcmd As String = "W"
            Dim par1 As String = ""
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function BatteryRead() As Integer

        Try
            ' Clears m_battery.Read first so a failed read leaves 0.
            m_battery.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "HB"
            Dim subcmd As String = "R"
            Dim par1 As String = ""
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If
            ' The setting is one hex digit at offset 10, so only 0-15 is read back.
            m_battery.Read = CInt("&H" + rStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "HB"
            Dim subcmd As String = "W"
            ' dat is sent as unpadded hex, so dat=10 is sent as "A". The device's reply, not dat,
            ' updates the cache.
            Dim par1 As String = Hex(dat)
            Dim rStr As String = ""

            Dim errNo = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If
            m_battery.Read = CInt("&H" + rStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads conversion entry No with LA R. A -3 result sets NAK_LA and m_invalidLA and returns 0,
    ''' mirroring the LJ handling, and ConvInfoWrite then does nothing.
    ''' </summary>
    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LA"
            Dim subcmd As String = "R"
            Dim par1 As String = Hex(No).PadLeft(2, "0"c)
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                If errNo = -3 Then
                    NAK_LA = True
                    m_invalidLA = True
                    Return 0
                End If
                Return errNo

            End If

            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            Dim rstr_ As String = rStr.Substring(10)
            ' Drops the 10-character header and the last 4 characters and then splits on commas.
            ' If the remainder is shorter than 4 characters, Left gets a negative length and
            ' throws, which returns -9.
            rstr_ = Left(rstr_, Len(rstr_) - 4)
            Dim arydat As String() = Split(rstr_, ",")
            m_invalidLA = False
            ' arydat(0) is the echoed No. For example "05,0064,00C8,01F4,1" gives Warn from
            ' 0x64=100, Alarm from 0xC8=200, Ratio from code 0x1F4=500 through code2ppm, and type
            ' 1. Warn and Alarm are scaled by the cached m_Point decimals, so that cache must be
            ' filled first.
            m_ConvInfo.Read(No).Warn = g_ClsOther.CheckToGasValuePoint("&H" + arydat(1), m_Point.Read.Point(0))

            m_ConvInfo.Read(No).Alarm = g_ClsOther.CheckToGasValuePoint("&H" + arydat(2), m_Point.Read.Point(0))

            m_ConvInfo.Read(No).Ratio = g_ClsOther.code2ppm(CInt("&H" + arydat(3)))

            ' type is parsed as decimal, not hex.
            m_ConvInfo.Read(No).type = CInt(arydat(4))

            ' Debug.Print output for entries 30 and above appears only in builds with DEBUG
            ' defined.
            If No >= 30 Then
                Debug.Print(CStr(m_ConvInfo.Read(No).Warn))
                Debug.Print(CStr(m_ConvInfo.Read(No).Alarm))
                Debug.Print(CStr(m_ConvInfo.Read(No).Ratio))
                Debug.Print(CStr(m_ConvInfo.Read(No).type))
            End If

            m_invalidLA = False
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 without sending after an LA NAK or while LA is invalid. It uses the same
    ''' echo-and-retry loop as the other writes.
    ''' </summary>
    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer

        Dim rStr As String = ""
        Try
            If NAK_LA OrElse m_invalidLA Then
                Return 0
            End If

            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "LA"
            Dim subcmd As String = "W"
            Dim par1 As String = ""
            Dim par As String = ""
            par = ","

            par1 += Hex(No).PadLeft(2, "0"c)
            ' Warn and Alarm use the cached m_Point decimals and are zero-padded to 4 characters,
            ' matching the fixed reply offsets read below.
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Warn, m_Point.Read.Point(0)).PadLeft(4, "0"c)
            par1 = par1 + par + g_ClsOther.GasValueAtFormatSendPoint(Alarm, m_Point.Read.Point(0)).PadLeft(4, "0"c)
            ' CInt rounds Ratio to the nearest integer, with halves going to even, before it is
            ' sent as 4 hex digits. The read-back value then goes through code2ppm.
            par1 = par1 + par + g_ClsOther.Hex4format(CInt(Ratio)).PadLeft(4, "0"c)
            par1 = par1 + par + Hex(type)
            Dim resncnt As Integer = 1
            Dim errCode As Integer
            Do
                errCode = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
                If errCode <> 0 Then
                    Return errCode
                End If
                If par1 = rStr.Substring(10, par1.Length) Then
                    Exit Do
                End If
                If resncnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                resncnt = resncnt + 1
            Loop
            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------

            m_ConvInfo.Read(No).Warn = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(13, 4), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Alarm = g_ClsOther.CheckToGasValuePoint("&H" + rStr.Substring(18, 4), m_Point.Read.Point(0))
            m_ConvInfo.Read(No).Ratio = g_ClsOther.code2ppm(CInt("&H" + rStr.Substring(23, 4)))
            m_ConvInfo.Read(No).type = CInt(rStr.Substring(28, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Saves the EP R flash dump the same way as GetBinFramDump. The buffer holds FLASH_SIZE+1
    ''' bytes, and InitializeBinary is not called, so FilePath must already exist.
    ''' </summary>
    Private Function GetBinDump(ByVal FilePath As String) As Integer
        m_CommTimeOut = g_Setting.TimeOutA

        Dim bin(FLASH_SIZE) As Byte

        Dim cmd As String = "EP"
        Dim subcmd As String = "R"
        Dim par1 As String = ""
        Dim rStrLen As Integer = FLASH_SIZE

        Dim errCode = SendStrReceiveBin(cmd, subcmd, par1, ChrW(4), bin, rStrLen)
        If errCode <> 0 Then
            Return errCode
        End If

        Dim fs As New FileStream(FilePath, FileMode.Open)
        Dim w As New BinaryWriter(fs, Encoding.ASCII)
        w.Seek(0, SeekOrigin.Begin)
        w.Write(bin)
        w.Close()

        Return 0
    End Function

    Public Overrides Function OtherEVRead() As Integer

        Try
            ' Clears the cached value first so a failed read leaves 0. The value itself is one hex
            ' digit at reply offset 10.
            m_OtherEV.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "FH"
            Dim subcmd As String = "R"
            Dim par1 As String = ""
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            m_OtherEV.Read = CInt("&H" + rStr.Substring(10, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "FH"
            Dim subcmd As String = "W"
            ' dat is sent as unpadded hex, and the cache is updated from the device's reply.
            Dim par1 As String = Hex(dat)
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            m_OtherEV.Read = CInt("&H" + rStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function

    Public Overrides Function LogoDispRead() As Integer

        Try
            ' Works like OtherEVRead but uses UV: the cache is cleared first, then one hex digit
            ' is read at offset 10.
            m_LogoDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UV"
            Dim subcmd As String = "R"
            Dim par1 As String = ""
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            m_LogoDisp.Read = CInt("&H" + rStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "UV"
            Dim subcmd As String = "W"
            ' dat is sent as unpadded hex, and the UV reply digit is cached.
            Dim par1 As String = Hex(dat)
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If

            m_LogoDisp.Read = CInt("&H" + rStr.Substring(10, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    Public Overrides Function DemandZeroSpanFCDispRead() As Integer

        Try
            ' Data1-3 are reset to Nothing first. This method never fills Data3, and Data1 stays
            ' Nothing unless its character is numeric.
            m_DemandZeroSpanFCDisp.Data1 = Nothing
            m_DemandZeroSpanFCDisp.Data2 = Nothing
            m_DemandZeroSpanFCDisp.Data3 = Nothing

            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "SG"
            Dim subcmd As String = "R"
            Dim par1 As String = ""
            Dim rStr As String = ""

            Dim errNo As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, par1, ChrW(4), rStr, 10)
            If errNo <> 0 Then
                Return errNo
            End If
            '//-------------------------------------------------------
            '//返信データ解析
            '//-------------------------------------------------------
            If IsNumeric(rStr.Substring(10, 1)) = True Then
                m_DemandZeroSpanFCDisp.Data1 = CInt("&H" + rStr.Substring(10, 1))
            End If
            m_DemandZeroSpanFCDisp.Data2 = CInt("&H" + rStr.Substring(12, 1))

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
