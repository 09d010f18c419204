' Stands in for a docking station ("cradle") of one model with an instrument of the matching model
' in its slot (SDM-3R with GX-3R, SDM-E2 with EAGLE2, SDM-2012 with GX-2012, SDM-2009 with GX-2009,
' SDM-CX2 with CX-2, SDM-03 with a 03-series instrument), as DockingE2's cradle and device classes
' talk to them: frames STX "00" channel command "," sub "," data ETX sum EOT on a serial link
' (channel 01 = cradle, 02 = instrument), or on TCP 127.0.0.1:1024 for the SDM-3R LAN cradle.
'
'   mono CradleSim.exe MODEL DEVICE [CONTROLFILE] [--tcp] [-v]
'       DEVICE is this side of the socat pty pair; DockingE2 opens the other side (/dev/ttyUSB<n>).
'   mono CradleSim.exe register MODEL PORTNAME N     registers PORTNAME as the model's USB device
'   mono CradleSim.exe unregister MODEL PORTNAME N   removes it again (the device is "unplugged")
'
' Control (stdin lines or lines appended to CONTROLFILE): dock [SERIAL [MODEL]] | undock | drift S F |
' zero S V | battery N | fault led|buzzer|none | set CH CMD[:SEL] PAYLOAD | logs N | test cal|bump | status
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Friend Verbose As Boolean

    Function Main(ByVal args() As String) As Integer
        If args.Length >= 4 AndAlso (args(0) = "register" OrElse args(0) = "unregister") Then
            Return Registration.Run(args(0) = "register", args(1).ToUpper, args(2), args(3))
        End If
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: CradleSim.exe MODEL DEVICE [CONTROLFILE] [--tcp] [-v]")
            Return 2
        End If
        Dim tcp As Boolean = False
        Dim ctl As String = Nothing
        For i As Integer = 2 To args.Length - 1
            If args(i) = "--tcp" Then
                tcp = True
            ElseIf args(i) = "-v" Then
                Verbose = True
            Else
                ctl = args(i)
            End If
        Next
        Dim st As New Station(args(0).ToUpper, args(1))
        Console.WriteLine(st.Describe())
        If tcp Then
            Dim t As New Thread(AddressOf st.ServeTcp) With {.IsBackground = True}
            t.Start()
        End If
        If ctl IsNot Nothing Then
            Dim t As New Thread(Sub() st.WatchControlFile(ctl)) With {.IsBackground = True}
            t.Start()
        End If
        Dim tin As New Thread(AddressOf st.ReadStdin) With {.IsBackground = True}
        tin.Start()
        st.ServeSerial(args(1))
        Return 0
    End Function
End Module

''' <summary>Writes or removes the registry keys Windows makes for a plugged-in cradle.</summary>
Module Registration
    Function KeyPath(ByVal model As String, ByVal n As String) As String
        Dim inst As String = "SIM" & n.PadLeft(4, "0"c)
        Select Case model
            Case "SDM-3R" : Return "SYSTEM\CurrentControlSet\Enum\FTDIBUS\VID_0403+PID_6001+" & inst & "A\0000"
            Case "SDM-2012" : Return "SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0003\" & inst
            Case "SDM-2009" : Return "SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0004\" & inst
            Case "SDM-CX2" : Return "SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0005\" & inst
            Case "SDM-03" : Return "SYSTEM\CurrentControlSet\Enum\USB\VID_23B1&PID_0006\" & inst
            Case "SDM-E2" : Return "SYSTEM\CurrentControlSet\Enum\USB\DUMMYE2\" & inst
        End Select
        Throw New ArgumentException("unknown model " & model)
    End Function

    Function Run(ByVal add As Boolean, ByVal model As String, ByVal port As String, ByVal n As String) As Integer
        Dim path As String = KeyPath(model, n)
        If add Then
            ' Only the PortName value under Device Parameters is written in this stub. When
            ' Windows installs a plugged-in device, it also fills the instance key with values
            ' such as HardwareID, Service and Driver.
            Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(path & "\Device Parameters")
                k.SetValue("PortName", port)
            End Using
            Console.WriteLine("HKLM\" & path & "\Device Parameters  PortName=" & port)
        Else
            ' the device's key goes: for FTDI the VID_0403+PID_6001+<serial> key above the instance
            If model = "SDM-3R" Then path = path.Substring(0, path.LastIndexOf("\"c))
            ' Deleting the device's key tree is how this stub shows an unplugged cradle. Windows
            ' itself keeps the Enum key of a removed device and only treats the device as not
            ' present.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(path, False)
        End If
        Return 0
    End Function
End Module

''' <summary>One sensor of the docked instrument.</summary>
Friend Class Sensor
    Public Short3 As String, Name As String, Unit As String
    Public FullScale As Double, Resolution As Double, Decimals As Integer
    Public Air As Double          ' reading in clean air (20.9 for oxygen, 0 otherwise)
    Public CalGas As Double       ' concentration of the calibration gas (the instrument's SA value)
    Public Span As Double = 1.0   ' sensitivity: reading = concentration * Span + Offset
    Public Offset As Double = 0.0 ' zero drift
    Public Alarms() As Double     ' A1, A2, A3, STEL, TWA

    Public Function Reading(ByVal conc As Double) As Double
        Dim v As Double = conc * Span + Offset
        If v < 0 Then v = 0
        If v > FullScale Then v = FullScale
        Return Math.Round(v, Decimals)
    End Function

    Public Function Fmt(ByVal v As Double) As String
        Return v.ToString("F" & Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(8)
    End Function
End Class

Partial Friend Class Station
    Friend Const STX As Char = ChrW(2), ETX As Char = ChrW(3), EOT As Char = ChrW(4), ACK As Char = ChrW(6)
    Friend Const NAK As Char = ChrW(&H15), ETB As Char = ChrW(&H17), SUBC As Char = ChrW(&H1A)
    Friend ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public CradleModel As String, InstModel As String, InstRc As String
    Public CradleSerial As String, InstSerial As String
    Public Docked As Boolean = True
    Public Sensors As New List(Of Sensor)
    Public Values As New Dictionary(Of String, String)
    Public AckWrites As New HashSet(Of String)     ' "ch cmd sub" whose reply is ACK, not an echo
    Public FlashSize As Integer, BlockSize As Integer, Flash() As Byte
    Public PumpOn As Boolean, Valve As Integer
    Public InstClockOffset As TimeSpan, CradleClockOffset As TimeSpan
    Public Battery As Integer = 4000
    Public LedOn As Boolean, BuzzerOn As Boolean, FaultLed As Boolean, FaultBuzzer As Boolean
    Public ChargeStart As Date = Date.MinValue
    Public LogCount As Integer = 3
    Private m_last As Byte()
    Private ReadOnly m_lock As New Object
    Private m_out As Stream

    Public Sub New(ByVal model As String, ByVal device As String)
        CradleModel = model
        Dim n As String = New String(IO.Path.GetFileName(device).Where(Function(c) Char.IsDigit(c)).ToArray())
        If n = "" Then n = "0"
        n = n.Substring(Math.Max(0, n.Length - 4)).PadLeft(4, "0"c)
        Select Case model
            Case "SDM-3R" : SetupGX3R(n)
            Case "SDM-E2" : SetupEAGLE2(n)
            Case "SDM-2012" : SetupGX2012(n)
            Case "SDM-2009" : SetupGX2009(n)
            Case "SDM-CX2" : SetupCX2(n)
            Case "SDM-03" : SetupS03(n)
            Case Else : Throw New ArgumentException("unknown model " & model & " (SDM-3R, SDM-E2, SDM-2012, SDM-2009, SDM-CX2, SDM-03)")
        End Select
        LoadTable(model)
        BuildFlash()
    End Sub

    ''' <summary>Reads the model's default replies: lines "CH|CMD[:SEL]|payload" (# starts a comment).</summary>
    Private Sub LoadTable(ByVal model As String)
        Dim f As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, model & ".txt")
        If Not File.Exists(f) Then Return
        For Each line As String In File.ReadAllLines(f, Latin1)
            If line.StartsWith("#") OrElse line.Trim = "" Then Continue For
            Dim p() As String = line.Split("|"c)
            If p.Length < 3 Then Continue For
            Dim payload As String = String.Join("|", p, 2, p.Length - 2)
            If p(1).StartsWith("ACK ") Then
                AckWrites.Add(p(0) & " " & p(1).Substring(4) & " " & payload)
            ElseIf Not Values.ContainsKey(p(0) & p(1)) Then
                Values(p(0) & p(1)) = payload.Replace("\x06", ACK)
            End If
        Next
    End Sub

    Public Function Describe() As String
        Return CradleModel & " serial " & CradleSerial.Trim & ", " & If(Docked, InstModel & " " & InstSerial.Trim & " docked", "slot empty") &
            ", sensors " & String.Join(" ", Sensors.Select(Function(s) s.Short3.Trim))
    End Function

    ' ---------------------------------------------------------------- transport
    Public Sub ServeSerial(ByVal device As String)
        Dim fs As New FileStream(device, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        m_out = fs
        Dim buf(4095) As Byte
        Dim acc As New StringBuilder
        Do
            Dim n As Integer = fs.Read(buf, 0, buf.Length)
            If n <= 0 Then Thread.Sleep(20) : Continue Do
            acc.Append(Latin1.GetString(buf, 0, n))
            For Each reply In TakeFrames(acc)
                fs.Write(reply, 0, reply.Length)
                fs.Flush()
            Next
        Loop
    End Sub

    Public Sub ServeTcp()
        Dim l As New TcpListener(IPAddress.Loopback, 1024)
        l.Start()
        Do
            Dim c As TcpClient = l.AcceptTcpClient()
            Dim t As New Thread(Sub()
                                    Try
                                        Using c
                                            Dim s As NetworkStream = c.GetStream()
                                            Dim buf(4095) As Byte
                                            Dim acc As New StringBuilder
                                            Do
                                                Dim n As Integer = s.Read(buf, 0, buf.Length)
                                                If n <= 0 Then Exit Do
                                                acc.Append(Latin1.GetString(buf, 0, n))
                                                For Each reply In TakeFrames(acc)
                                                    s.Write(reply, 0, reply.Length)
                                                Next
                                            Loop
                                        End Using
                                    Catch ex As IOException
                                    End Try
                                End Sub) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>Cuts complete frames (STX ... ETX sum EOT/ETB) off acc and answers each.</summary>
    Private Function TakeFrames(ByVal acc As StringBuilder) As List(Of Byte())
        Dim replies As New List(Of Byte())
        Do
            Dim s As String = acc.ToString()
            Dim st As Integer = s.IndexOf(STX)
            If st < 0 Then acc.Clear() : Exit Do
            Dim e As Integer = s.IndexOf(ETX, st)
            If e < 0 OrElse s.Length < e + 4 Then
                If st > 0 Then acc.Remove(0, st)
                Exit Do
            End If
            Dim frame As String = s.Substring(st, e + 4 - st)
            acc.Remove(0, e + 4)
            Dim r As Byte()
            SyncLock m_lock
                r = Handle(frame)
            End SyncLock
            If r IsNot Nothing Then replies.Add(r)
        Loop
        Return replies
    End Function

    Public Shared Function Sum(ByVal s As String) As String
        Dim t As Integer = 0
        For Each c As Char In s
            t += AscW(c) And &HFF
        Next
        Return Hex((-t) And &HFF).PadLeft(2, "0"c)
    End Function

    Friend Function Frame(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal payload As String, Optional ByVal term As Char = EOT) As Byte()
        Dim s As String = STX & "00" & ch & cmd & "," & subc & "," & payload & ETX
        Return Latin1.GetBytes(s & Sum(s) & term)
    End Function

    Private Function Handle(ByVal f As String) As Byte()
        Dim e As Integer = f.IndexOf(ETX)
        If e < 9 Then Return Nothing
        Dim ch As String = f.Substring(3, 2), cmd As String = f.Substring(5, 2)
        Dim subc As String = f.Substring(8, 1), data As String = f.Substring(10, e - 10)
        Dim term As Char = f(e + 3)
        If Verbose Then Console.WriteLine("> " & Esc(f))
        Dim r As Byte()
        If f.Substring(e + 1, 2) <> Sum(f.Substring(0, e + 1)) Then
            r = Frame(ch, cmd, subc, NAK)
        ElseIf data = NAK AndAlso m_last IsNot Nothing Then
            r = m_last
        Else
            Try
                r = Dispatch(ch, cmd, subc, data, term)
            Catch ex As Exception
                Console.WriteLine("! " & cmd & "," & subc & ": " & ex.Message)
                r = Frame(ch, cmd, subc, NAK)
            End Try
        End If
        If r IsNot Nothing Then
            m_last = r
            If Verbose Then Console.WriteLine("< " & If(r.Length > 0 AndAlso r(0) = 2, Esc(Latin1.GetString(r)), "(" & r.Length & " binary bytes)"))
        End If
        Return r
    End Function

    Friend Shared Function Esc(ByVal s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In s
            Select Case AscW(c)
                Case 2 : sb.Append("[STX]")
                Case 3 : sb.Append("[ETX]")
                Case 4 : sb.Append("[EOT]")
                Case 6 : sb.Append("[ACK]")
                Case &H15 : sb.Append("[NAK]")
                Case &H17 : sb.Append("[ETB]")
                Case &H1A : sb.Append("[SUB]")
                Case Is < 32, Is > 126 : sb.Append("[" & Hex(AscW(c)) & "]")
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    ' ---------------------------------------------------------------- replies
    Private Function Dispatch(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal data As String, ByVal term As Char) As Byte()
        ' The instrument answers only while it sits in the slot; the cradle says NAK for it otherwise.
        If ch = "02" AndAlso Not Docked Then Return Frame(ch, cmd, subc, NAK)
        Dim bin As Byte() = Binary(ch, cmd, subc, data)
        If bin IsNot Nothing Then Return bin
        Dim p As String = Special(ch, cmd, subc, data, term)
        If p IsNot Nothing Then Return Frame(ch, cmd, subc, p)
        Return Frame(ch, cmd, subc, Generic(ch, cmd, subc, data))
    End Function

    ''' <summary>Reads answer the stored value (a selector in the data is echoed before it);
    ''' writes store the data and echo it, or answer ACK where the program waits for ACK.</summary>
    Private Function Generic(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal data As String) As String
        Dim key As String = ch & cmd
        If ch = "00" Then key = "01" & cmd
        Select Case subc
            Case "W"
                Dim sel As String = If(data.Contains(","), data.Substring(0, data.IndexOf(","c)), "")
                If sel <> "" AndAlso (Values.ContainsKey(key & ":" & sel) OrElse Values.ContainsKey(key & ":*")) Then
                    Values(key & ":" & sel) = data.Substring(sel.Length + 1)
                Else
                    Values(key) = data
                End If
                If data = "" OrElse AckWrites.Contains(ch & " " & cmd & " W") Then Return ACK
                Return data
            Case "R", "G"
                If data <> "" Then
                    Dim v As String = Nothing
                    If Values.TryGetValue(key & ":" & data, v) Then Return data & "," & v
                    If Values.TryGetValue(key & ":*", v) Then Return data & "," & v
                End If
                Dim r As String = Nothing
                If Values.TryGetValue(key, r) Then Return r
                Return Fallback()
            Case Else
                If AckWrites.Contains(ch & " " & cmd & " " & subc) OrElse data = "" Then Return ACK
                Return data
        End Select
    End Function

    Friend Function InstNow() As Date
        Return Date.Now + InstClockOffset
    End Function

    Friend Shared Function Stamp(ByVal d As Date) As String
        Return d.ToString("yyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function ParseStamp(ByVal s As String) As Date
        Return Date.ParseExact(s.Substring(0, 12), "yyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Concentration at the sensors: the calibration gas while the cradle pump runs, clean air otherwise.</summary>
    Friend Function Concentration(ByVal s As Sensor) As Double
        If PumpOn AndAlso Valve > 0 Then Return s.CalGas
        Return s.Air
    End Function

    Friend Shared Function Num(ByVal s As String) As Double
        Return Double.Parse(s.Replace("+", "").Trim, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Per-sensor fields of 8 characters joined by commas, "********" for an empty slot.</summary>
    Friend Function PerSensor(ByVal slots As Integer, ByVal f As Func(Of Sensor, String)) As String
        Dim l As New List(Of String)
        For i As Integer = 0 To slots - 1
            l.Add(If(i < Sensors.Count, f(Sensors(i)), "********"))
        Next
        Return String.Join(",", l)
    End Function

    ' ---------------------------------------------------------------- control
    Public Sub ReadStdin()
        Try
            Do
                Dim l As String = Console.In.ReadLine()
                If l Is Nothing Then Exit Do
                Control(l)
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Public Sub WatchControlFile(ByVal file As String)
        Dim pos As Long = 0
        If IO.File.Exists(file) Then pos = New FileInfo(file).Length
        Do
            Thread.Sleep(300)
            Try
                If Not IO.File.Exists(file) Then pos = 0 : Continue Do
                Dim len As Long = New FileInfo(file).Length
                If len < pos Then pos = 0
                If len = pos Then Continue Do
                Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    fs.Seek(pos, SeekOrigin.Begin)
                    Using r As New StreamReader(fs)
                        Dim text As String = r.ReadToEnd()
                        Dim last As Integer = text.LastIndexOf(ChrW(10))
                        If last < 0 Then Continue Do
                        pos += Encoding.UTF8.GetByteCount(text.Substring(0, last + 1))
                        For Each l As String In text.Substring(0, last).Split(ChrW(10))
                            Control(l)
                        Next
                    End Using
                End Using
            Catch ex As IOException
            End Try
        Loop
    End Sub

    Public Sub Control(ByVal line As String)
        Dim p() As String = line.Trim.Split({" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
        If p.Length = 0 Then Return
        SyncLock m_lock
            Try
                Select Case p(0).ToLower
                    Case "dock"
                        ' dock [SERIAL [MODEL]]: MODEL is what the instrument answers RC with,
                        ' e.g. GX-3RPro for a GX-3R Pro, EC-03 or OX-03 for the 03 series
                        If p.Length > 1 Then InstSerial = p(1).PadRight(20)
                        If p.Length > 2 Then InstRc = If(CradleModel = "SDM-3R", p(2).PadRight(8), p(2)) : InstModel = p(2)
                        Docked = True
                    Case "undock" : Docked = False : PumpOn = False
                    Case "drift" : Sensors(CInt(p(1)) - 1).Span = Num(p(2))
                    Case "zero" : Sensors(CInt(p(1)) - 1).Offset = Num(p(2))
                    Case "battery" : Battery = CInt(p(1))
                    Case "fault"
                        FaultLed = (p(1) = "led") : FaultBuzzer = (p(1) = "buzzer")
                    Case "set" : Values(p(1) & p(2)) = If(p.Length > 3, p(3), "")
                    Case "logs" : LogCount = CInt(p(1)) : BuildFlash()
                    Case "test"
                        ' test cal|bump: the station tests the docked instrument by itself with each sensor's calibration gas
                        Dim gases As String = CradleSerial & "," & If(p(1) = "bump", "50,", "") & String.Join(",", Sensors.Select(Function(s) s.Fmt(s.CalGas)))
                        If p(1) = "bump" Then Bump(gases) Else SpanCalibration(gases, 20)
                    Case "status"
                    Case Else
                        Console.WriteLine("? dock [SERIAL [MODEL]] | undock | drift S F | zero S V | battery N | fault led|buzzer|none | set CH CMD[:SEL] PAYLOAD | logs N | test cal|bump | status")
                        Return
                End Select
            Catch ex As Exception
                Console.WriteLine("! " & ex.Message)
            End Try
            Console.WriteLine(Describe())
        End SyncLock
    End Sub
End Class
