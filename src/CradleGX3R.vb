' Drives one SDM-3R cradle over either a serial port or a TCP socket, and reads and writes its
' network settings. Every exchange goes through MakeCmdStrAndSendCmdStr. It builds a framed
' command with a checksum and sends it through the base class's SendCommand or through
' SendCommandTCP, depending on m_IPuse. It then checks the reply's header, checksum and status
' character and returns an integer result code. The serial constructor does its setup exchanges
' before it starts a background polling thread. On the LAN path the socket is opened only when the
' first TCP command is sent. Each Read and Write method clears its backing field, sets the
' timeout, sends one command and stores the value the cradle echoes back.
#Const DEBUG = True

Imports System.IO.Ports
Imports System.Net.Sockets
Imports DockingE2.General

Partial Public Class CradleGX3R : Inherits BaseCradle
#Region "Function and Sub"

    '-------------------------------------------------------------------------------
    '	Function Name: CradleGX3R
    '
    '	Purpose: Cradle Cummand Rotine.
    '
    '-------------------------------------------------------------------------------
    Sub New(ByVal pt As Integer)
        ' LAN constructor: it sets the model and selects TCP, but it opens no connection, sends
        ' nothing and starts no polling. The socket is created later by SendCommandTCP on the
        ' first command.
        m_Model = "SDM-3R"
        m_IPuse = True

        ' UInt16(15) allocates 16 elements, so A/D channels are indexed 0 to 15.
        m_ADValue.Read.Ch = New UInt16(15) {}

        'LAN Connection
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle LAN Connect")
    End Sub

    '-------------------------------------------------------------------------------
    '	Function Name: CradleGX3R
    '
    '	Purpose: Cradle Cummand Rotine.
    '
    '-------------------------------------------------------------------------------
    Public Sub New(ByVal pt As String)
        ' The baud rate and parity are constants, so they can be passed to the base constructor
        ' before this instance's own fields are set.
        MyBase.New(pt, m_BaudRate, m_Parity)
        m_Model = "SDM-3R"
        m_IPuse = False

        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "★Cradle " & pt & " Connect")

        ' Calls PCDisp(False), then PCDisp(True), and repeats the pair after a 500 ms pause for as
        ' long as PCDisp(True) returns True. There is no retry limit, so the constructor waits
        ' here until that call returns False.
        RETRY:
        Call PCDisp(False)
        If PCDisp(True) Then Threading.Thread.Sleep(500) : GoTo RETRY
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "PCDisp " & CStr(m_PCDisp))

        ' Same 16-channel array as the LAN constructor, allocated before the first cradle reads.
        m_ADValue.Read.Ch = New UInt16(15) {}
        ReadCradle()
        ReadCradle2()

        ' Sends the PC's current local time to the cradle once, during construction.
        DateTimeWrite(Now)

        m_Cnt += 1

        m_SolenoidCount = 3
        Call SolenoidTypeRead()

        'Polling Setting/Start
        m_Polling = True
        ' Polling begins only after every setup exchange above has returned, so those exchanges
        ' never run alongside the polling thread. As a background thread it does not keep the
        ' process alive, and the name carries m_Address so each cradle's thread can be told apart.
        m_PollingThread = New System.Threading.Thread(AddressOf Me.Polling)
        m_PollingThread.IsBackground = True
        m_PollingThread.Name = "Polling" & CStr(m_Address)
        m_PollingThread.Start()
    End Sub
    '-------------------------------------------------------------------------------
    '	Function Name: IPuse
    '
    '	Purpose: Set/Get IPuse
    '
    '-------------------------------------------------------------------------------
    'LAN Connection
    Private m_IPuse As Boolean
    ''' <summary>
    ''' Chooses the transport in MakeCmdStrAndSendCmdStr: False uses the serial SendCommand, True
    ''' uses SendCommandTCP.
    ''' </summary>
    Public Property IPuse() As Boolean
        Get
            Return m_IPuse
        End Get
        Set(ByVal value As Boolean)
            m_IPuse = value
        End Set
    End Property
    '-------------------------------------------------------------------------------
    '	Function Name: MakeCmdStrAndSendCmdStr
    '
    '	Purpose: Create Communication Command Line and Send the Line to Cradle
    '
    '-------------------------------------------------------------------------------
    Private Function MakeCmdStrAndSendCmdStr(ByVal cmd As String, ByVal subcmd As String, ByVal data As String, ByVal endStr As String, ByRef retStr As String) As Integer
        ' These fixed fields follow STX. With a two-character command, the first 8 characters of a
        ' frame are STX, "00", "01", the command and a comma (for example STX + "0001IP,"). The
        ' reply header check compares exactly those 8 characters.
        Dim z1 As String = "00"
        Dim z2 As String = "01"
        Dim cmdStr As String
        Dim i As Integer
        Dim rVal As Integer

        ' Frame layout is STX, "0001", command, comma, subcommand, comma, data and ETX.
        ' CalculateSum's result over all of that is appended, then endStr. For an IP read the
        ' frame is STX "0001IP,R," ETX, the sum, then EOT.
        cmdStr = StartChr & z1 & z2 & cmd & "," & subcmd & "," & data & EndChr
        cmdStr = cmdStr & CalculateSum(cmdStr) & endStr

        ' The limit is checked before each send, so at most g_Setting.MaxRetry attempts go out.
        ' With MaxRetry = 3, attempts 1 to 3 are sent, and on the pass where i is 4 the last
        ' attempt's code is logged and returned.
        i = 1
        Do
            If i > g_Setting.MaxRetry Then

                Dim errStr As String = "Command " & cmd & " "
                ' The message comes from the last attempt's code. EOF never gets here because it
                ' returns early. Codes without a case, such as CODE_ER_COM, are logged as "COM
                ' error".
                Select Case rVal
                    Case CODE_ER_TIMEOUT : errStr = errStr & "Timeout error"
                    Case CODE_ER_CHKSUM : errStr = errStr & "Check sum error"
                    Case CODE_ER_RESPONSE : errStr = errStr & "Response error"
                    Case CODE_ER_HEADER : errStr = errStr & "Header error"
                    Case Else : errStr = errStr & "COM error"
                End Select
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errStr)

                MakeCmdStrAndSendCmdStr = rVal
                Exit Function
            End If

            ' Repeat attempts are shown in the main form's list with their attempt number before
            ' they are sent.
            If i > 1 Then g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " " & "(" & CStr(i) & ") ]")
            retStr = ""
            ' SetPortSignal is True only while the send and receive call runs, and it is reset
            ' whatever code comes back.
            g_MainForm.SetPortSignal = True
            If m_IPuse = False Then
                rVal = Me.SendCommand(cmdStr, retStr)   'Serial
            Else
                rVal = Me.SendCommandTCP(cmdStr, retStr)    'LAN
            End If
            g_MainForm.SetPortSignal = False

            ' Each timed-out attempt is logged here, on top of the summary written when retries
            ' run out.
            If rVal = CODE_ER_TIMEOUT Then
                Dim errStr As String = "Command " & cmd & " " & "Timeout error"
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, errStr)
            End If
            ' All three header checks run in turn, and any of them turns success into
            ' CODE_ER_HEADER. The reply must be at least 10 characters long, start with STX and
            ' echo the sent frame's first 8 characters.
            If rVal = CODE_ER_NONE Then
                If retStr.Length < 10 Then rVal = CODE_ER_HEADER
                If retStr.Substring(0, 1) <> StartChr Then rVal = CODE_ER_HEADER
                If retStr.Substring(0, 8) <> cmdStr.Substring(0, 8) Then rVal = CODE_ER_HEADER
            End If

            If rVal = CODE_ER_NONE Then
                ' The checksum is verified only once the header has passed, so a header failure is
                ' never reported as a checksum error.
                If ChechSum(retStr) = False Then
                    rVal = CODE_ER_CHKSUM
                End If
            End If

            If rVal = CODE_ER_NONE Then
                ' Index 10 is the first character after the echoed subcommand and its comma (after
                ' "IP,R," in a read reply). A NAK there means the cradle refused the command, and
                ' SUBS marks end-of-file.
                If retStr.Substring(10, 1) = CODE_STC_NAK Then rVal = CODE_ER_RESPONSE
                If retStr.Substring(10, 1) = CODE_STC_EOF Then rVal = CODE_ER_EOF
            End If

            ' Any retry or failure is written both to the form list and to the application log as
            ' "#port [cmd sub (attempt) -> code]".
            If i > 1 Or rVal <> CODE_ER_NONE Then
                g_MainForm.WriteLogList(2, "#" & CommPort & " [ " & cmd & " " & subcmd & " " & "(" & CStr(i) & ") -> " & CStr(rVal) & " ]")
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "#" & CommPort & " [ " & cmd & " " & subcmd & " " & "(" & CStr(i) & ") -> " & CStr(rVal) & " ]")
            End If

            ' Both success and EOF end the loop with that code. The Read and Write methods shown
            ' treat any code other than CODE_ER_NONE as failure, EOF included.
            If rVal = CODE_ER_NONE Or rVal = CODE_ER_EOF Then
                MakeCmdStrAndSendCmdStr = rVal
                Exit Function
            End If

            ' Chooses the next frame. A negative code other than timeout, NAK response or header
            ' error (in practice a checksum error or COM error) puts NAK in the data field, so the
            ' cradle is asked to resend, for example STX "0001IP,R," NAK ETX, the sum, EOT. For
            ' the other codes the original frame is sent again.
            If (rVal < CODE_ER_NONE AndAlso rVal <> CODE_ER_TIMEOUT) And rVal <> CODE_ER_RESPONSE And rVal <> CODE_ER_HEADER Then
                cmdStr = StartChr & z1 & z2 & cmd & "," & subcmd & "," & CODE_STC_NAK & EndChr
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            Else
                cmdStr = StartChr & z1 & z2 & cmd & "," & subcmd & "," & data & EndChr
                cmdStr = cmdStr & CalculateSum(cmdStr) & endStr
            End If

            i += 1
        Loop
    End Function

    '-------------------------------------------------------------------------------
    '	Function Name: SocketOpen
    '
    '	Purpose: Socket Open
    '
    '-------------------------------------------------------------------------------
    'LAN Connection
    Private Socket As Socket = Nothing
    ''' <summary>
    ''' Fixed TCP port on the cradle, combined with the parsed IP address in SocketOpen.
    ''' </summary>
    Private Const LANPORT As Integer = 1024
    Protected Const m_BaudRate As Integer = 115200            'Communication Baud Rate
    Protected Const m_Parity As String = "EVEN"               'Communication Parity

    ' Frame characters, and the result codes of MakeCmdStrAndSendCmdStr (the codes the other
    ' cradle classes return: -1 timeout, -2 checksum, -3 NAK, -4 header, -5 EOF, -9 exception).
    Private Const StartChr As Char = STX
    Private Const EndChr As Char = ETX
    Private Const CODE_STC_EOT As Char = EOT
    Private Const CODE_STC_NAK As Char = NAK
    Private Const CODE_STC_EOF As Char = SUBS
    Private Const CODE_ER_NONE As Integer = 0
    Private Const CODE_ER_TIMEOUT As Integer = -1
    Private Const CODE_ER_CHKSUM As Integer = -2
    Private Const CODE_ER_RESPONSE As Integer = -3
    Private Const CODE_ER_HEADER As Integer = -4
    Private Const CODE_ER_EOF As Integer = -5
    Private Const CODE_ER_COM As Integer = -9

    ''' <summary>
    ''' Slot states the cradle's RC reply gives in place of an instrument model.
    ''' </summary>
    Private Enum EnumTnTsensor
        NOTUSED
        BUSY
    End Enum

    ''' <summary>
    ''' Connect failures and exceptions inside the Try are only logged, never thrown. An address
    ''' that cannot be parsed fails before the Try, and that exception reaches the caller
    ''' (SendCommandTCP turns it into CODE_ER_COM).
    ''' </summary>
    Friend Sub SocketOpen()
        'CradleのIPアドレス　　　　'LAN Connection
        Dim ipStr() As String
        If InStr(IPaddress, ",") Then
            ipStr = Split(IPaddress, ",")
        Else
            ipStr = Split(IPaddress, ".")
        End If
        Dim IPA As Net.IPAddress = Net.IPAddress.Parse(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3)))
        'CradleのIPアドレスとポート番号からIPEndPointを作成　　　'LAN Connection
        Dim remoteEP As New System.Net.IPEndPoint(IPA, LANPORT)
        'TcpClientを作成し、接続する　　 'LAN Connection
        Try
            Socket = New System.Net.Sockets.Socket(remoteEP.AddressFamily, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            Socket.Connect(remoteEP)
            If Not Socket.Connected Then
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen failed. " & CStr(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3))))
            Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen pass. " & CStr(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3))))
            End If
        Catch ex1 As System.UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen fail A" & CStr(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3))))
        Catch ex2 As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen fail B " & CStr(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3))))
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    '	Function Name: SocketClose
    '
    '	Purpose: Socket Close
    '
    '-------------------------------------------------------------------------------
    'LAN Connection
    Friend Sub SocketClose()
        ' Clearing the field makes the next SendCommandTCP open a new socket through SocketOpen.
        Socket.Close()
        Socket = Nothing
    End Sub


    '-------------------------------------------------------------------------------
    '	Function Name: SendCommandTCP
    '
    '	Purpose: Send Cummand and Receive Return from Cradle
    '
    '-------------------------------------------------------------------------------
    'LAN Connection
    Friend Function SendCommandTCP(ByVal cmdStr As String, ByRef retStr As String) As Integer

        ' Sends the frame as ASCII and appends received text until the last character is &H17 or
        ' EOT, or until the deadline passes. It returns CODE_ER_COM only on an exception.
        ' Otherwise the function value stays at Integer's default of 0 (CODE_ER_NONE), even when
        ' no terminator arrived, and the caller's header and checksum checks judge whatever text
        ' was collected.
        Dim sdatetime As Date
        Dim sdata As Byte()
        Dim firstSend As Boolean
        Dim edatetime As Date
        Try
            ' The socket is opened only when the field is Nothing, so one connection is reused
            ' across commands.
            If Socket Is Nothing Then SocketOpen()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            SendCommandTCP = CODE_ER_COM
            Exit Function
        End Try
        firstSend = True
        ' ASCII encoding turns any non-ASCII character in the frame into "?".
        sdata = System.Text.Encoding.ASCII.GetBytes(CStr(cmdStr))
        Socket.Send(sdata)
        sdatetime = Now
        ' The deadline starts right after the send and lasts m_CommTimeOut seconds. The Read and
        ' Write methods set it from g_Setting.TimeOutA before each command.
        edatetime = sdatetime.AddSeconds(CDbl(m_CommTimeOut))

        ' In DEBUG log mode each frame sent is appended to a daily file named
        ' StartupDirectory\log\SDM<ip>Command<yyyyMMdd>.log. The date part comes from the sortable
        ' "s" format with its dashes removed. If writing fails, CODE_ER_COM is returned after the
        ' frame has already gone out, and no reply is read.
        If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then

            Try
                'フォルダが存在しない時は例外発生（try-catchが必要）
                Dim ipStr() As String
                If InStr(IPaddress, ",") Then
                    ipStr = Split(IPaddress, ",")
                Else
                    ipStr = Split(IPaddress, ".")
                End If
                Dim filename As String = CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3))
                Dim path As String = StartupDirectory & "\log\SDM" & filename & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"

                'FileStream作成
                Dim fs As New IO.FileStream(path, _
                                                IO.FileMode.Append)

                Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.Default)
                'StreamWrite作成
                sw.WriteLine(Format(sdatetime, "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
                sw.Close()

                'リソースの解放
                sw = Nothing
                fs = Nothing
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                SendCommandTCP = CODE_ER_COM
                Exit Function
            End Try
        End If

        Try
            ' Byte(1044) gives a 1045-byte buffer, which is the most one Receive call can read.
            sdata = New Byte(1044) {}
            Dim rc As String = String.Empty
            retStr = ""

            ' The terminator is tested before each Receive, so the first pass always receives, and
            ' the deadline is compared only between Receive calls.
            Do While Now < edatetime
                ' ETB (&H17) or EOT ends reception normally. Exit Try leaves the block without an
                ' exception, and firstSend set to False records that the reply was terminated.
                If Right(retStr, 1) = ChrW(&H17) Or Right(retStr, 1) = CODE_STC_EOT Then
                    firstSend = False
                    Exit Try
                Else
                    Threading.Thread.Sleep(10)

                    'LAN Connection
                    Dim receiveLen As Integer = Socket.Receive(sdata, sdata.Length, Net.Sockets.SocketFlags.None)
                    Debug.Print(CStr(receiveLen))
                    ' Only the receiveLen bytes actually read are decoded. A zero-length receive
                    ' appends an empty string, and the loop continues until the deadline.
                    rc = System.Text.Encoding.ASCII.GetString(sdata, 0, receiveLen)
                    Debug.Print(rc)
                    retStr = retStr & rc
                End If
            Loop

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            SendCommandTCP = CODE_ER_COM
            Exit Function
        Finally

        End Try

        ' The reply is logged with "<" when a terminator ended reception and "<<" when the loop
        ' ended on the deadline. A failure here sets CODE_ER_COM but does not exit early.
        If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
            Try
                'フォルダが存在しない時は例外発生（try-catchが必要）
                Dim edatetime1 As Date = Now
                Dim ipStr() As String
                If InStr(IPaddress, ",") Then
                    ipStr = Split(IPaddress, ",")
                Else
                    ipStr = Split(IPaddress, ".")
                End If
                Dim filename As String = CStr(CInt(ipStr(0)) & "." & CInt(ipStr(1)) & "." & CInt(ipStr(2)) & "." & CInt(ipStr(3)))
                Dim path As String = StartupDirectory & "\log\SDM" & filename & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                'FileStream作成
                Dim fs As New IO.FileStream(path, _
                                                IO.FileMode.Append)

                Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.Default)
                'StreamWrite作成
                If firstSend Then
                    sw.WriteLine(Format(edatetime1, "HH:mm:ss.ff") & " << " & ReplaceEscStr(retStr))
                Else
                    sw.WriteLine(Format(edatetime1, "HH:mm:ss.ff") & " < " & ReplaceEscStr(retStr))
                End If

                'リソースの解放
                sw.Close()
                sw = Nothing
                fs = Nothing
            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                SendCommandTCP = CODE_ER_COM
            End Try
        End If

    End Function


#End Region

#Region "Standby Property"
    Protected m_DateTime As Date
#End Region

#Region "Sensor Property"


    ' A/D Reading Value
    Protected m_ADValue As StructureCommandResponse42
#End Region

#Region "Cover Property"


    ' COVER LEVER                                            'Cover property
    Protected m_CoverLever As String
#End Region

#Region "Power Property"

    ' -  Auto Power Off Time                                 'Power Property
    Protected m_AutoPowerOffTime As Integer


    ' - Pass Word Timeout Time                               'Power Property
    Protected m_PassPowerOffTime As Integer


#End Region

#Region "File Property"


    ' Auto Download                                         'File Property
    Protected m_AutoDownload As Integer


    ' -  Manual Download                                     'File Property
    Protected m_ManualDownload As Boolean


    ' Download Cycle                                        'File Property
    Protected m_DownloadCycle As Integer


    Protected m_AutoType As Integer
    Protected m_AutoTime As StructureCommandResponse29
    Protected m_AutoWeekly As String
#End Region

#Region "Alarm Property"

    ' Alarm Check Threshold                                 'Alarm Property
    Protected m_AlarmCheckThreshold As StructureCommandResponse29
#End Region

#Region "Gas Config Property"


    Protected m_DHCP, m_PasswordOnOff As Integer
    Protected m_Password As String = ""
#End Region

#Region "Calibration and Bump Test Property"
    Protected m_CalibrationAirTime1 As Integer
    Protected m_AutoCalibration As Integer
    Protected m_CalibrationGasTime, m_CalibrationAirTime2 As Integer
    Protected m_CheckAlarmAfterCalibration As Integer
    Protected m_ManualCal As Integer
    Protected m_AutoCalPastDue As Integer
    ''' <summary>
    ''' Declared with upper bound 3, so it holds four elements, indexed 0 to 3.
    ''' </summary>
    Protected m_GasTime23(3) As Integer
    Protected m_BumpTestAirTime1 As Integer
    Protected m_BumpTestGasTime As Integer
    Protected m_BumpTestAirTime2 As Integer
    Protected m_BumpTestThreshold As Integer
    Protected m_BumpTestFail2Cal As Integer
    Protected m_CheckAlarmAfterBumpTest As Integer
    Protected m_FastBump As Integer
    Protected m_AutoBumpPastDue As Integer
    Protected m_AutoBump As Integer
#End Region

#Region "Communication and Sensor setting"


    'Communication and Sensor setting                      'Communication and Sensor setting
    Friend m_MailSetting As StructureCommandResponse51
    Friend m_MailFromTo As StructureCommandResponse52
    Friend m_NetTimeSetting As StructureCommandResponse50

    Friend m_DatStatus As StructureCommandResponse53

    ''' <summary>
    ''' Upper bound 29 gives 30 CorrectType entries, indexed 0 to 29.
    ''' </summary>
    Friend m_AdsorbedGas(29) As CorrectType
#End Region

#Region "DoWork Property"
    Friend m_e As System.ComponentModel.DoWorkEventArgs
#End Region

#Region "Firmup Property"
    Protected m_LT As Integer
    Protected m_MIPaddress As String
    Protected m_MT As Integer
#End Region

#Region "IP Address read/write"

    'IP Address read/write
    Protected m_IPaddress As String

    '-------------------------------------------------------------------------------
    '	Function Name: IPaddress
    '
    '	Purpose: Set/Get IPaddress
    '
    '-------------------------------------------------------------------------------
    Public Property IPaddress() As String
        Get
            ' Holds the comma- or dot-separated form that SocketOpen and the debug log file names
            ' parse. The Read and Write methods overwrite it with Cmd2Ip's result.
            Return m_IPaddress
        End Get
        Set(ByVal value As String)
            m_IPaddress = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    '	Function Name: IPaddressRead
    '
    '	Purpose: Read Cradle IPaddress
    '
    '-------------------------------------------------------------------------------
    Friend Function IPaddressRead() As Integer

        Dim cmd, cmd1, cmd2 As String
        Dim indata As String
        Dim rVal As Integer

        Try
            ' Cleared first, so after any failure the property returns Nothing instead of a stale
            ' address.
            m_IPaddress = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IP"
            cmd1 = "R"
            cmd2 = ""
            indata = ""
            ' A read sends an empty data field, and the frame ends with EOT.
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, cmd2, CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                IPaddressRead = rVal
                Exit Function
            End If
            ' Mid$ is 1-based, so starting at 11 drops the first 10 characters (the echoed header,
            ' subcommand and comma). The next line drops the last four characters, leaving the
            ' address field for Cmd2Ip. A reply too short for this throws, and the Catch returns
            ' CODE_ER_COM.
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_IPaddress = Cmd2Ip(indata)
            IPaddressRead = CODE_ER_NONE
        Catch ex As Exception
            IPaddressRead = CODE_ER_COM
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '	Function Name: IPaddressWrite
    '
    '	Purpose: Write Cradle IPaddress
    '
    '-------------------------------------------------------------------------------
    Friend Function IPaddressWrite(ByVal data As String) As Integer

        Dim cmd, cmd1, indata As String
        Dim rVal As Integer

        Try
            ' The stored value is the address the cradle echoes back, not the argument. After a
            ' successful write the property shows what the cradle reports.
            m_IPaddress = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "IP"
            cmd1 = "W"
            indata = ""
            ' Ip2Cmd converts the caller's address into the command's data format before framing.
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, Ip2Cmd(data), CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                IPaddressWrite = rVal
                Exit Function
            End If
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_IPaddress = Cmd2Ip(indata)
            IPaddressWrite = CODE_ER_NONE
        Catch ex As Exception
            IPaddressWrite = CODE_ER_COM
        End Try
    End Function

#End Region

#Region "Subnet musk read/write"

    'Subnet musk read/write
    Protected m_Subnetmusk As String
    '-------------------------------------------------------------------------------
    '	Function Name: Subnetmusk
    '
    '	Purpose: Set/Get Subnetmusk
    '
    '-------------------------------------------------------------------------------
    Public Property Subnetmusk() As String
        Get
            Return m_Subnetmusk
        End Get
        Set(ByVal value As String)
            m_Subnetmusk = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    '	Function Name: SubnetmuskRead
    '
    '	Purpose: Read Cradle Subnetmusk
    '
    '-------------------------------------------------------------------------------
    Friend Function SubnetmuskRead() As Integer

        Dim cmd, cmd1, cmd2 As String
        Dim indata As String
        Dim rVal As Integer

        Try
            ' Same flow as IPaddressRead using the "SN" command: cleared first, then the trimmed
            ' reply is converted by Cmd2Ip.
            m_Subnetmusk = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SN"
            cmd1 = "R"
            cmd2 = ""
            indata = ""
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, cmd2, CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                SubnetmuskRead = rVal
                Exit Function
            End If
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_Subnetmusk = Cmd2Ip(indata)
            SubnetmuskRead = CODE_ER_NONE
        Catch ex As Exception
            SubnetmuskRead = CODE_ER_COM
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '	Function Name: SubnetmuskWrite
    '
    '	Purpose: Write Cradle Subnetmusk
    '
    '-------------------------------------------------------------------------------
    Friend Function SubnetmuskWrite(ByVal data As String) As Integer

        Dim cmd, cmd1, indata As String
        Dim rVal As Integer

        Try
            ' Same flow as IPaddressWrite: the argument is converted by Ip2Cmd, and the field
            ' takes the cradle's echoed value.
            m_Subnetmusk = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "SN"
            cmd1 = "W"
            indata = ""
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, Ip2Cmd(data), CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                SubnetmuskWrite = rVal
                Exit Function
            End If
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_Subnetmusk = Cmd2Ip(indata)
            SubnetmuskWrite = CODE_ER_NONE
        Catch ex As Exception
            SubnetmuskWrite = CODE_ER_COM
        End Try
    End Function
#End Region

#Region "Default Gateway read/write"

    'Default Gateway read/write
    Protected m_DefaultGateway As String
    '-------------------------------------------------------------------------------
    '	Function Name: DefaultGateway
    '
    '	Purpose: Set/Get DefaultGateway
    '
    '-------------------------------------------------------------------------------
    Public Property DefaultGateway() As String
        Get
            Return m_DefaultGateway
        End Get
        Set(ByVal value As String)
            m_DefaultGateway = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    '	Function Name: DefaultGatewayRead
    '
    '	Purpose: Read Cradle DefaultGateway
    '
    '-------------------------------------------------------------------------------
    Friend Function DefaultGatewayRead() As Integer

        Dim cmd, cmd1, cmd2 As String
        Dim indata As String
        Dim rVal As Integer

        Try
            ' Same flow as IPaddressRead using the "GW" command, with the same 10-character head
            ' and 4-character tail trimmed.
            m_DefaultGateway = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "GW"
            cmd1 = "R"
            cmd2 = ""
            indata = ""
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, cmd2, CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                DefaultGatewayRead = rVal
                Exit Function
            End If
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_DefaultGateway = Cmd2Ip(indata)
            DefaultGatewayRead = CODE_ER_NONE
        Catch ex As Exception
            DefaultGatewayRead = CODE_ER_COM
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '	Function Name: DefaultGatewayWrite
    '
    '	Purpose: Write Cradle DefaultGateway
    '
    '-------------------------------------------------------------------------------
    Friend Function DefaultGatewayWrite(ByVal data As String) As Integer

        Dim cmd, cmd1, indata As String
        Dim rVal As Integer

        Try
            ' Same flow as IPaddressWrite using "GW": the field is Nothing after any failure and
            ' holds the echoed value after success.
            m_DefaultGateway = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "GW"
            cmd1 = "W"
            indata = ""
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, Ip2Cmd(data), CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                DefaultGatewayWrite = rVal
                Exit Function
            End If
            indata = Mid$(indata, 11)
            indata = Mid$(indata, 1, Len(indata) - 4)
            m_DefaultGateway = Cmd2Ip(indata)
            DefaultGatewayWrite = CODE_ER_NONE
        Catch ex As Exception
            DefaultGatewayWrite = CODE_ER_COM
        End Try
    End Function
#End Region

#Region "MACaddress read/write"

    'MACaddress read/write
    Protected m_MACaddress As String
    '-------------------------------------------------------------------------------
    '	Function Name: MACaddress
    '
    '	Purpose: Set/Get MACaddress
    '
    '-------------------------------------------------------------------------------
    Public Property MACaddress() As String
        Get
            Return m_MACaddress
        End Get
        Set(ByVal value As String)
            m_MACaddress = value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    '	Function Name: MACaddressRead
    '
    '	Purpose: Read Cradle MACaddress
    '
    '-------------------------------------------------------------------------------
    Friend Function MACaddressRead() As Integer

        Dim cmd, cmd1, cmd2 As String
        Dim indata As String
        Dim rVal As Integer

        Try
            m_MACaddress = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "MA"
            cmd1 = "R"
            cmd2 = ""
            indata = ""
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, cmd2, CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                MACaddressRead = rVal
                Exit Function
            End If
            ' Takes a fixed 17-character field starting at index 10, after the header, subcommand
            ' and comma, with no Cmd2Ip conversion. A shorter reply throws and returns
            ' CODE_ER_COM.
            m_MACaddress = indata.Substring(10, 17)
            MACaddressRead = CODE_ER_NONE
        Catch ex As Exception
            MACaddressRead = CODE_ER_COM
        End Try
    End Function

    '-------------------------------------------------------------------------------
    '	Function Name: MACaddressWrite
    '
    '	Purpose: Write Cradle MACaddress
    '
    '-------------------------------------------------------------------------------
    Friend Function MACaddressWrite(ByVal data As String) As Integer

        Dim cmd, cmd1, indata As String
        Dim rVal As Integer

        Try
            m_MACaddress = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "MA"
            cmd1 = "W"
            indata = ""
            ' Unlike the IP-style writes, the data is sent exactly as given, with no Ip2Cmd
            ' conversion.
            rVal = MakeCmdStrAndSendCmdStr(cmd, cmd1, data, CODE_STC_EOT, indata)
            If rVal <> CODE_ER_NONE Then
                MACaddressWrite = rVal
                Exit Function
            End If
            ' Stores the same fixed 17-character slice of the echoed reply that MACaddressRead
            ' uses.
            m_MACaddress = indata.Substring(10, 17)
            MACaddressWrite = CODE_ER_NONE
        Catch ex As Exception
            MACaddressWrite = CODE_ER_COM
        End Try
    End Function
#End Region

#Region "Screen Display read/write"
    'Screen Display read/write
    Protected m_PCDisp As Boolean
#End Region

End Class
