' Base class for talking to a device over one serial port, using a text command followed by a
' reply. A constructor creates a clsSerial, applies the port settings and polls the port open for
' about a second. ReOpen repeats that polling whenever a SendCommand overload finds the port
' closed. Each SendCommand flushes both buffers, writes the command, records it with its send
' time, then polls every 10 ms until the reply is complete: ending in ETB, EOT or CR for the text
' form, or reaching an exact byte count for the binary form. It returns 0 on success, -1 on
' timeout, or an error number. CalculateSum builds a one-byte checksum, and ReplaceEscStr makes
' control characters readable in the per-port log written when the app log is in DEBUG mode.
Imports System.IO
Imports DockingE2.General
Public MustInherit Class BaseCommunication
    Inherits Object


    ''' <summary>
    ''' Framing control characters. ETB, EOT and CR are the only characters that end a text reply in
    ''' SendCommand. ReplaceEscStr turns all of these except CR into bracketed names for the log.
    ''' </summary>
    Protected Const STX As Char = Chr(&H2)
    Protected Const ETX As Char = Chr(&H3)
    Protected Const ETB As Char = Chr(&H17)
    Protected Const EOT As Char = Chr(&H4)
    Protected Const ACK As Char = Chr(&H6)
    Protected Const NAK As Char = Chr(&H15)
    Protected Const CR As Char = Chr(&HD)
    Protected Const SUBS As Char = Chr(&H1A)
    Protected Const COMMA As Char = ","

    ''' <summary>
    ''' OK and NO_ERROR are 0, the value of err that means no error.
    ''' </summary>
    Public Enum EnumError
        OK = 0
        NO_ERROR = 0
        ''' <summary>
        ''' SendCommand returns -1 when its deadline passes before the reply is complete.
        ''' </summary>
        NO_RESPONSE = -1
    End Enum

    ''' <summary>
    ''' The data of the cradle pump command (BP,W: 1 on, 0 off) and the result that means success.
    ''' </summary>
    Public Class CradleInformation
        Public Enum BalvePompCradleState
            CommandReset = 0
            CommandSet = 1
        End Enum
        Public Enum CommandStatus
            Success = 0
        End Enum
    End Class

    ''' <summary>
    ''' Only the two constructors that take a port name create this object. With the parameterless
    ''' constructor it stays Nothing, and ReOpen, SendCommand, SerialClose and Dispose then end in
    ''' their Catch blocks.
    ''' </summary>
    Private m_Serial As clsSerial
    Private m_PortName As String
    ''' <summary>
    ''' Only the three-argument constructor copies these settings onto m_Serial. Setting the
    ''' matching properties later changes only these fields, not an already configured port.
    ''' </summary>
    Private m_BaudRate As Integer = 115200
    Private m_Parity As String = "Even"
    Private m_DataBits As Integer = 8
    Private m_StopBits As String = "One"

    ''' <summary>
    ''' 1/1/1900 stands for "nothing sent yet" until the first SendCommand overwrites it.
    ''' </summary>
    Private m_LastSendTime As Date = #1/1/1900#
    Private m_LastCommand As String = ""
    Private m_LastReceiveTime As Date = #1/1/1900#

    ''' <summary>
    ''' Seconds. The text SendCommand uses it as the whole reply deadline. The binary SendCommand
    ''' uses it as the allowed gap after each received chunk.
    ''' </summary>
    Protected m_CommTimeOut As Single = 3.0
    Protected m_CommMaxRetry As Short = 3

    ''' <summary>
    ''' The numbered response structures are plain data holders; nothing in this class reads or
    ''' fills them.
    ''' </summary>
    Public Structure StructureCommandResponse1
        Structure StructureRead
            Dim SensorValue() As Single
        End Structure
        Structure StructureWrite
            Dim SensorIsOK() As Integer
        End Structure
        Dim Read As StructureRead
        Dim Write As StructureWrite
        Dim SDMsno() As String
    End Structure
    Public Structure StructureCommandResponse2
        Structure StructureRead
            Dim SensorValue() As Single
        End Structure
        Structure StructureWrite
            Dim SensorValue() As Single
        End Structure
        Dim Read As StructureRead
        Dim Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse3
        Dim Read As String
        Dim Write As String
    End Structure
    Public Structure StructureCommandResponse4
        Dim Read As Integer
    End Structure
    Public Structure StructureCommandResponse5
        Structure StructureRead
            Dim SensorValue() As Single
        End Structure
        Dim Under As StructureRead
        Dim Upper As StructureRead
    End Structure
    Public Structure StructureCommandResponse6
        Dim Read As Date
        Dim Write As Date
    End Structure
    Public Structure StructureCommandResponse7
        Structure StructureRead
            Dim Sensor() As Integer
        End Structure
        Structure StructureWrite
            Dim Sensor() As Integer
        End Structure
        Dim Read As StructureRead
        Dim keep As StructureWrite
    End Structure
    Public Structure StructureCommandResponse8
        Structure StructureRead
            Dim SensorValue() As Single
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse9
        Dim Read As String
    End Structure
    Public Structure StructureCommandResponse10
        Structure StructureRead
            Dim Ch() As String
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse11
        Dim Read As Integer
        Dim Write As Boolean
        Dim Complete As Boolean
    End Structure
    Public Structure StructureCommandResponse12
        Dim Read As Integer
    End Structure
    Public Structure StructureCommandResponse13
        Dim Write As Integer
    End Structure
    Public Structure StructureCommandResponse14
        Structure StructureWrite
            Dim LED1 As Integer
            Dim LED2 As Integer
        End Structure
        Dim Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse15
        Structure StructureRead
            Dim GasName3() As String
            Dim GasName() As String
            Dim Unit() As String
            Dim FullScale() As Single
            Dim Digit() As Single
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse16
        Structure StructureRead
            Dim TimeOutA As Short
            Dim TimeOutB As Short
        End Structure
        Structure StructureWrite
            Dim TimeOutA As Short
            Dim TimeOutB As Short
        End Structure
        Dim Read As StructureWrite
        Dim Write As StructureWrite
    End Structure
    Public Structure StructureCommandResponse17
        Dim Read As Boolean
    End Structure
    Public Structure StructureCommandResponse18
        Dim Complete As Boolean
        Dim Ret As Integer
    End Structure
    Public Structure StructureCommandResponse19
        Structure StructureRead
            Dim Before() As Single
            Dim After() As Single
            Dim CalDate() As Date
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse20
        Structure StructureData
            Dim Used As Integer
            Dim Passwd As String
        End Structure
        Dim Read As StructureData
        Dim Write As StructureData
    End Structure
    Public Structure StructureCommandResponse21
        Dim Read As Integer
        Dim OptRead As Integer
    End Structure
    Public Structure StructureCommandResponse22
        Structure StructureRead
            Dim Point() As Integer
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse23
        Structure StructureBuff
            Dim List() As String
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse24
        Structure StructureBuff
            Dim Station As Integer
            Dim User As Integer
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse25
        Structure StructureBuff
            Dim List() As String
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse26
        Structure StructureBuff
            Dim Type() As Integer
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse27
        Structure StructureBuff
            Dim Data() As Single
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse28
        Structure StructureBuff
            Dim Data() As String
        End Structure
        Dim Read As StructureBuff
    End Structure
    Public Structure StructureCommandResponse29
        Dim Data1 As Integer
        Dim Data2 As Integer
        Dim Data3 As Integer
    End Structure
    Public Structure StructureCommandResponse30
        Dim Data1 As Boolean
        Dim Data2 As Boolean
    End Structure
    Public Structure StructureCommandResponse31
        Dim Data() As Integer
    End Structure
    Public Structure StructureCommandResponse32
        Structure StructureRead
            Dim AutoRange As Integer
            Dim SubAutoRange() As Integer
            Dim IR_HiUnit() As Integer
            Dim IR_HiFullScale() As Single
            Dim IR_HiPoint() As Single
            Dim changeDenst() As Single
            Dim PIDLowRange() As Integer
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse33
        Public ui_logger_count As Integer
        Public ui_power_count As Integer
        Public uc_interval_pnt As Byte
        Public ui_interval_offset As Integer
        Public uc_alarm_head_page_pnt As Byte
        Public ui_power_cnt As Integer
        Public uc_calibration_cnt As Byte
        Public uc_alarm_event_cnt As Byte
        Public uc_trouble_cnt As Byte
        Public uc_over_write As Byte
        Public uc_power_sec_pnt As Byte
        Public uc_calibration_sec_pnt As Byte
        Public uc_alarm_event_sec_pnt As Byte
        Public uc_trouble_sec_pnt As Byte
    End Structure
    Public Structure StructureCommandResponse34
        Structure StructureRead
            Dim Sname As String
            Dim Lname As String
            Dim factor As Single
        End Structure
        Dim Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse35
        Structure StructureRead
            Dim Warn As Single
            Dim Alarm As Single
            Dim Ratio As Single
            Dim type As Integer
        End Structure
        Dim Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse36
        Structure StructureRead
            Dim LongName As String
            Dim Name As String
            Dim Digit() As Single
            Dim Point() As Integer
            Dim Unit() As String
            Dim FullScale() As Single
            Dim Warn() As Single
            Dim Alarm() As Single
            Dim Stel() As Single
            Dim Twa() As Single
            Dim AutoCal() As Single
            Dim Factor() As Single
        End Structure
        Dim Read() As StructureRead
    End Structure

    Public Structure StructureCommandResponse37
        Dim State As Integer
        Dim Sec As Integer
        Dim LastState As Integer
    End Structure
    Public Structure StructureCommandResponse38
        Dim externalAd As Single
        Public data1 As Integer
        Public data2 As Integer
    End Structure
    Public Structure StructureCommandResponse39
        Structure StructureRead
            Dim Name() As String
            Dim FullScale() As Single
            Dim Digit() As Single
            Dim Unit() As String
            Dim Ratio() As Single
        End Structure
        Dim Read() As StructureRead
    End Structure
    Public Structure StructureCommandResponse40
        Dim BumpTime As Integer
        Dim threshold As Integer
        Dim BumpFailCalTime As Integer
        Dim BumpFailCal As Integer
    End Structure
    Public Structure StructureCommandResponse41
        Structure StructureRead
            Dim judge() As Integer
            Dim result() As Single
            Dim test() As Single
            Dim execDate() As Date
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse42
        Structure StructureRead
            Dim Ch() As UInt16
        End Structure
        Dim Read As StructureRead
    End Structure
    Public Structure StructureCommandResponse47
        Dim Data1 As Single
        Dim Data2 As Single
    End Structure
    Public Structure StructureCommandResponse50
        Dim Enabled As Boolean
        Dim ServerIP As String
        Dim TimeZone As String
        Dim hour As Integer
        Dim min As Integer
    End Structure
    Public Structure StructureCommandResponse51
        Dim SendMail As Boolean
        Dim SeverDomain As String
        Dim ServerIP As String
        Dim TimeZone As String
        Dim OnlyFail As Boolean
    End Structure
    Public Structure StructureCommandResponse52
        Dim SendFrom As String
        Dim SendTo As String
    End Structure
    Public Structure StructureCommandResponse53
        Public Exist As Integer
        Public GXType As Integer
        Public DDate As String
        Public Sno As String
    End Structure

    ''' <summary>
    ''' Set after the first Dispose call so a later call skips closing the port again.
    ''' </summary>
    Protected disposed As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the settings, configures a new clsSerial with them and tries to open it. If the port
    ''' is still closed after about a second, the object is still built and the next SendCommand
    ''' calls ReOpen.
    ''' </summary>
    Public Sub New(ByVal pt As String, ByVal BaudRate As Integer, ByVal parity As String)
        m_BaudRate = BaudRate
        m_PortName = pt
        m_Parity = parity
        Try
            m_Serial = New clsSerial()
            m_Serial.PortName = pt
            m_Serial.BaudRate = m_BaudRate
            m_Serial.DataBits = m_DataBits
            ' ParityN and StopBitsN turn the setting strings into the integer values of the
            ' System.IO.Ports enums. For example, the default "Even" becomes 2, which is
            ' Parity.Even.
            m_Serial.Parity = CType(ParityN, System.IO.Ports.Parity)
            m_Serial.StopBits = CType(StopBitsN, System.IO.Ports.StopBits)
            ' The open is retried every 10 ms until it succeeds or one second passes, so a port
            ' that is briefly busy can still be opened.
            Dim timeExpired As Date = Now(). _
                AddSeconds(1)
            Do
                m_Serial.SerialOpen()
                If m_Serial.IsOpen() Then Exit Do
                System.Threading.Thread.Sleep(10)
                ' DoEvents keeps the message loop running while the constructor waits, so a UI
                ' thread is not frozen for the second of retries.
                Application.DoEvents()
                If Now() > timeExpired Then Exit Do
            Loop
        Catch ex As Exception
            ' Exceptions are only logged, so a caller cannot tell from construction whether the
            ' port opened.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Sets only the port name before opening. Baud rate, data bits, parity and stop bits are not
    ''' applied to m_Serial here.
    ''' </summary>
    Public Sub New(ByVal pt As String)
        Try
            m_Serial = New clsSerial()
            m_Serial.PortName = pt
            Dim timeExpired As Date = Now(). _
                AddSeconds(1)
            Do
                m_Serial.SerialOpen()
                If m_Serial.IsOpen() Then Exit Do
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                If Now() > timeExpired Then Exit Do
            Loop
            ' Assigned after the open loop, so if clsSerial throws first, m_PortName is left
            ' unset.
            m_PortName = pt
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' The port is closed only when disposing is True and the port is open. disposed becomes True
    ''' even when disposing is False, so a later call with True will not close it either.
    ''' </summary>
    Friend Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            ' This log line reads m_Serial.IsOpen before the disposed check, so it runs on every
            ' call, including repeats.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "In Dispose " & disposed & " - " & disposing & " - " & m_Serial.IsOpen())
            If disposed = False Then
                If disposing Then
                    If m_Serial.IsOpen() Then
                        m_Serial.Close()
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "Serial Close")
                    End If
                End If
            End If
            disposed = True
        Catch ex1 As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex1.Message & vbCrLf & ex1.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Polls the existing clsSerial open for up to one second, with the same 10 ms retry as the
    ''' constructors, and logs whether it succeeded. Both SendCommand overloads call it when the
    ''' port is found closed.
    ''' </summary>
    Public Sub ReOpen()
        Dim timeExpired As Date = Now(). _
            AddSeconds(1)

        Try
            Do
                m_Serial.SerialOpen()
                If m_Serial.IsOpen() Then Exit Do
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                If Now() > timeExpired Then Exit Do
            Loop
            If m_Serial.IsOpen() = False Then

                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen failed." & m_Serial.PortName)
            Else
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen pass." & m_Serial.PortName)
            End If
        Catch ex1 As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen fail a " & m_Serial.PortName)
            ' On an exception, the error count of the cradle found by this port name is set to one
            ' more than g_Setting.TimeOutB.
            g_Cradles.DeviceByPort(m_PortName).Cradle.CradleErrorCount = g_Setting.TimeOutB + 1
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "ReOpen fail b " & m_Serial.PortName)
            g_Cradles.DeviceByPort(m_PortName).Cradle.CradleErrorCount = g_Setting.TimeOutB + 1
        End Try
    End Sub
    Public Property PortName() As String
        Get
            Return m_PortName
        End Get
        Set(ByVal Value As String)
            m_PortName = Value
        End Set
    End Property
    Public Property DataBits() As Integer
        Get
            Return m_DataBits
        End Get
        Set(ByVal Value As Integer)
            m_DataBits = Value
        End Set
    End Property
    Public Property BaudRate() As Integer
        Get
            Return m_BaudRate
        End Get
        Set(ByVal Value As Integer)
            m_BaudRate = Value

        End Set
    End Property
    Public Property Parity() As String
        Get
            Return m_Parity
        End Get
        Set(ByVal Value As String)
            m_Parity = Value
        End Set
    End Property

    ''' <summary>
    ''' A string outside the five cases falls through the Select, and the getter returns the Integer
    ''' default of 0, which is Parity.None.
    ''' </summary>
    Private ReadOnly Property ParityN() As Integer
        Get
            Select Case m_Parity.ToUpper
                Case "NONE"
                    Return 0
                Case "ODD"
                    Return 1
                Case "EVEN"
                    Return 2
                Case "MARK"
                    Return 3
                Case "SPACE"
                    Return 4
            End Select
        End Get
    End Property
    Public Property StopBits() As String
        Get
            Return m_StopBits
        End Get
        Set(ByVal Value As String)
            m_StopBits = Value

        End Set

    End Property
    ''' <summary>
    ''' A string outside the four cases falls through and returns 0, which is StopBits.None.
    ''' </summary>
    Public ReadOnly Property StopBitsN() As Integer
        Get
            Select Case m_StopBits.ToUpper
                Case "NONE"
                    Return 0
                Case "ONE"
                    Return 1
                Case "TWO"
                    Return 2
                Case "ONEPOINTFIVE"
                    Return 3
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Written by both SendCommand overloads just after the command is sent.
    ''' </summary>
    Public Property LastSendTime() As Date
        Get
            Return m_LastSendTime
        End Get
        Set(ByVal Value As Date)
            m_LastSendTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the exact command string last written, control characters included.
    ''' </summary>
    Public Property LastCommand() As String
        Get
            Return m_LastCommand
        End Get
        Set(ByVal Value As String)
            m_LastCommand = Value
        End Set
    End Property
    Public Property CommMaxRetry() As Short
        Get
            Return m_CommMaxRetry
        End Get
        Set(ByVal value As Short)
            m_CommMaxRetry = value
        End Set
    End Property
    ''' <summary>
    ''' Seconds, read from the Single field m_CommTimeOut.
    ''' </summary>
    Public Property CommTimeOut() As Short
        Get
            Return m_CommTimeOut
        End Get
        Set(ByVal value As Short)
            m_CommTimeOut = value
        End Set
    End Property
    ''' <summary>
    ''' 0x00 - 0xFF 的檢查碼
    ''' </summary>
    Public Function CalculateSum(ByVal calStr As String) As String
        ' Adds up the character codes from Asc, negates the total and keeps the low byte as two
        ' uppercase hex digits, so the string's sum plus the checksum is a multiple of 256.
        Dim sum As Integer = 0
        Dim i As Integer
        Dim strLen As Integer
        strLen = calStr.Length
        For i = 1 To strLen
            sum += Asc(calStr.Substring(i - 1, 1))
        Next
        ' For example, "AB" gives 65+66=131, and -131 And &HFF is 125, returned as "7D". A sum of
        ' 250 gives 6, where Hex returns "6" and PadLeft makes it "06". An empty string gives
        ' "00".
        Return Right(Hex((-sum) And &HFF), 2).PadLeft(2, "0")
    End Function

    ''' <summary>
    ''' 以字串方式傳送指令
    ''' </summary>
    Friend Function SendCommand(ByVal cmdStr As String, ByRef retStr As String) As Integer
        ' Sends a text command and collects the reply until it ends in ETB, EOT or CR. It returns
        ' 0 with retStr holding the reply, or -1 with retStr holding whatever arrived before
        ' m_CommTimeOut seconds passed.
        Dim cmdLastText As String
        Dim timeoutTime As Date
        Dim waiting As Boolean = True
        Try
            If m_Serial.IsOpen = False Then

                ReOpen()
            End If
            ' Both buffers are flushed before writing so that leftover bytes from an earlier
            ' exchange are not read as this command's reply.
            m_Serial.DiscardOutBuffer()
            m_Serial.DiscardInBuffer()
            cmdLastText = Microsoft.VisualBasic.Right(cmdStr, 1)
            m_Serial.Write(cmdStr)
            m_LastSendTime = Now
            m_LastCommand = cmdStr
            ' The deadline is fixed once and is not extended when data arrives, so a long reply
            ' must arrive in full within m_CommTimeOut.
            timeoutTime = Now().AddSeconds(m_CommTimeOut)


            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                Try
                    ' Format(Now, "s") gives "yyyy-MM-ddTHH:mm:ss". The first 10 characters
                    ' without hyphens make one log file per port per day, such as "SDMCOM3Command"
                    ' plus yyyyMMdd plus ".log".
                    Dim LogPath = StartupDirectory & "\log\SDM" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                    Dim f2 As New System.IO.FileStream(LogPath, IO.FileMode.Append)
                    Dim t As New System.IO.StreamWriter(f2, System.Text.Encoding.Default)
                    t.WriteLine(Format(Now(), "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
                    t.Close()
                    t = Nothing
                    f2 = Nothing
                Catch ex As Exception

                End Try
            End If

            ' retStr is cleared here, so anything the caller passed in is discarded.
            retStr = ""
            Do While Now() < timeoutTime
                ' Only the last character of the text read so far is tested. A terminator followed
                ' by more data in the same read does not end the wait.
                If Right(retStr, 1) = ETB Or Right(retStr, 1) = EOT Or Right(retStr, 1) = CR Then
                    waiting = False
                    Exit Do
                End If
                System.Threading.Thread.Sleep(10)
                If m_Serial.BytesToRead > 0 Then
                    ' ReadExisting takes everything buffered, so one pass may append several bytes
                    ' or a whole reply.
                    retStr &= m_Serial.ReadExisting
                    m_LastReceiveTime = Now
                End If


            Loop


            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                Try
                    Dim LogPath = StartupDirectory & "\log\SDM" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                    Dim f2 As New System.IO.FileStream(LogPath, IO.FileMode.Append)
                    Dim t As New System.IO.StreamWriter(f2, System.Text.Encoding.Default)

                    ' "<" marks a reply that ended with a terminator, and "<<" marks one cut off
                    ' by the deadline. Sent commands are marked ">".
                    If waiting Then
                        t.WriteLine(Format(Now(), "HH:mm:ss.ff") & " << " & ReplaceEscStr(retStr))
                    Else
                        t.WriteLine(Format(Now(), "HH:mm:ss.ff") & " < " & ReplaceEscStr(retStr))
                    End If

                    t.Close()
                    t = Nothing
                    f2 = Nothing
                Catch ex As Exception

                End Try
            End If



            If waiting Then
                Return -1
            Else

                ' A trailing CR is turned into EOT, so callers can treat EOT as the single end
                ' marker whichever terminator the device used.
                retStr = retStr.Replace(CR, EOT)
                Return 0

            End If

        Catch ex1 As Threading.ThreadAbortException

            ' A thread abort returns 0, the success value, with retStr holding only what was read
            ' so far.
            Return 0

        Catch ex2 As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex2.Message & vbCrLf & ex2.StackTrace)
            ' Err.Number is filled by Visual Basic from the exception being handled.
            Return Err.Number
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Err.Number
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Sends a text command and reads a binary reply of exactly bytelen bytes into retBin. It
    ''' returns 0 when the count is met, -1 on timeout, -2 when more bytes arrive than expected, or
    ''' Err.Number on an exception. The caller must size retBin, because a chunk that runs past its
    ''' end throws and returns Err.Number instead of -2.
    ''' </summary>
    Public Function SendCommand(ByVal cmdStr As String, ByRef retBin() As Byte, ByVal bytelen As Integer) As Integer
        Dim cmdLastText As String
        Dim timeoutTime As Date
        Dim waiting As Boolean = True
        Dim curBytesToRead As Integer
        Dim readByte() As Byte
        Dim usedByte As Integer

        Try

            If m_Serial.IsOpen = False Then

                ReOpen()
            End If
            m_Serial.DiscardOutBuffer()
            m_Serial.DiscardInBuffer()
            cmdLastText = Microsoft.VisualBasic.Right(cmdStr, 1)
            m_Serial.Write(cmdStr)
            m_LastSendTime = Now
            m_LastCommand = cmdStr

            Dim cmdTimeOut As Integer
            ' The first deadline gives one second plus one per 20480 bytes, rounded by CInt with
            ' banker's rounding. For example, 10000 bytes gives 1.49, so 1 second; 30720 gives
            ' 2.5, so 2; and 40960 gives 3.
            cmdTimeOut = CInt(bytelen / 20480 + 1)


            timeoutTime = Now().AddSeconds(cmdTimeOut)


            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                Try
                    Dim LogPath = StartupDirectory & "\log\SDM" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                    Dim f2 As New System.IO.FileStream(LogPath, IO.FileMode.Append)
                    Dim t As New System.IO.StreamWriter(f2, System.Text.Encoding.Default)
                    t.WriteLine(Format(Now(), "HH:mm:ss.ff") & " > " & ReplaceEscStr(cmdStr))
                    t.Close()
                    t = Nothing
                    f2 = Nothing
                Catch ex As Exception

                End Try
            End If

            ' usedByte counts the bytes already copied and is the write offset into retBin for the
            ' next chunk.
            usedByte = 0
            Do While Now() < timeoutTime
                System.Threading.Thread.Sleep(10)
                curBytesToRead = m_Serial.BytesToRead
                If curBytesToRead > 0 Then
                    ' The temporary array is sized to exactly the bytes buffered at this moment,
                    ' so each pass copies one whole chunk.
                    ReDim readByte(curBytesToRead - 1)
                    m_Serial.Read(readByte, 0, curBytesToRead)
                    Dim s As String = ""
                    For i As Integer = 0 To readByte.GetUpperBound(0)
                        retBin(usedByte + i) = readByte(i)
                    Next
                    usedByte += readByte.GetLength(0)
                    ' Completion needs an exact match. For example, with bytelen 100, chunks of 60
                    ' and 40 succeed, while chunks of 60 and 50 reach 110 and return -2.
                    If usedByte = bytelen Then
                        waiting = False
                        Exit Do
                    Else
                        If usedByte > bytelen Then
                            ' This return skips the debug logging below, so an oversized reply
                            ' leaves only the ">" line in the log.
                            Return -2
                        Else
                            ' After each partial chunk, the deadline moves to m_CommTimeOut
                            ' seconds from now, so a long transfer only has to keep data flowing
                            ' rather than finish within the first deadline.
                            timeoutTime = Now().AddSeconds(m_CommTimeOut)
                        End If

                    End If

                End If



            Loop

            If g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
                Try
                    Dim LogPath = StartupDirectory & "\log\SDM" & m_PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                    Dim f2 As New System.IO.FileStream(LogPath, IO.FileMode.Append)
                    Dim t As New System.IO.StreamWriter(f2, System.Text.Encoding.Default)
                    Dim s As String = ""


                    If waiting Then
                        s = Format(Now(), "HH:mm:ss.ff") & " << "
                    Else
                        s = Format(Now(), "HH:mm:ss.ff") & " < "
                        ' The binary data itself is not logged; a successful reply is marked only
                        ' with "(binary)".
                        s &= " (binary) "

                    End If

                    t.WriteLine(s)
                    t.Close()
                    t = Nothing
                    f2 = Nothing
                Catch ex As Exception

                End Try
            End If

            If waiting Then
                Return -1
            Else

                Return 0

            End If

        Catch ex1 As Threading.ThreadAbortException

            ' As in the text overload, a thread abort returns the success value 0 even though
            ' retBin may be incomplete.
            Return 0

        Catch ex2 As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex2.Message & vbCrLf & ex2.StackTrace)
            Return Err.Number
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return Err.Number
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Closes the port without setting disposed, so ReOpen or the next SendCommand can open it
    ''' again.
    ''' </summary>
    Public Sub SerialClose()
        Try
            m_Serial.Close()
        Catch ex As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Makes a buffer readable in the debug log by replacing control characters with bracketed
    ''' names. CR and COMMA are left as they are.
    ''' </summary>
    Public Function ReplaceEscStr(ByVal buf As String) As String
        buf = buf.Replace(STX, "[STX]")
        buf = buf.Replace(ETX, "[ETX]")
        buf = buf.Replace(ETB, "[ETB]")
        buf = buf.Replace(EOT, "[EOT]")
        buf = buf.Replace(ACK, "[ACK]")
        buf = buf.Replace(NAK, "[NAK]")
        buf = buf.Replace(SUBS, "[SUB]")
        Return buf
    End Function

End Class
