Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.IO

''' <summary>
''' SMTP Class
''' </summary>
Public Class Smtp
    Implements IDisposable

#Region " Member Variable "
#Region " User Setting Varialbe "
    ''' <summary>SMTP SERVER</summary>
    Private _smtpServer As String = ""
    ''' <summary>SMTP PORT</summary>
    Private _smtpPort As Integer = 25
    ''' <summary>AUTH USER</summary>
    Private _authUserName As String = ""
    ''' <summary>AUTH PASSWORD</summary>
    Private _authPassword As String = ""
    ''' <summary>AUTH METHOD</summary>
    Private _authMethod As SmtpAuthMethod = 0
    ''' <summary>TIME ZONE</summary>
    Private _zoneTime As String = ""
    ''' <summary>HELO NAME</summary>
    Private _heloName As String = Dns.GetHostName()
#End Region

#Region " Private Use Variable "
    ''' <summary>SOCKET</summary>
    Private _socket As TcpClient
    ''' <summary>SOCKET STREAM</summary>
    Private _stream As NetworkStream
    ''' <summary>STREAM READER</summary>
    Private _reader As StreamReader
    ''' <summary>STREAM WRITER</summary>
    Private _writer As StreamWriter

    ''' <summary>RECEIVED MESSAGE</summary>
    Private _receivedMessage As String
    ''' <summary>RECEIVED CODE</summary>
    Private _receivedCode As Integer

    ''' <summary>CHARACTER ENCODING</summary>
    Private _encoding As Text.Encoding
#End Region
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Smtp Server
    ''' </summary>
    ''' <value>Host Name / IP Address</value>
    Public Property SmtpServer() As String
        Get
            Return _smtpServer
        End Get
        Set(ByVal value As String)
            _smtpServer = value
        End Set
    End Property
    ''' <summary>
    ''' Smtp Port
    ''' </summary>
    ''' <value>1-65535</value>
    Public Property SmtpPort() As Integer
        Get
            Return _smtpPort
        End Get
        Set(ByVal value As Integer)
            _smtpPort = value
        End Set
    End Property
    ''' <summary>
    ''' Auth User
    ''' </summary>
    ''' <value>String</value>
    Public Property AuthUserName() As String
        Get
            Return _authUserName
        End Get
        Set(ByVal value As String)
            _authUserName = value
        End Set
    End Property
    ''' <summary>
    ''' Auth Password
    ''' </summary>
    ''' <value>String</value>
    Public Property AuthPassword() As String
        Get
            Return _authPassword
        End Get
        Set(ByVal value As String)
            _authPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Auth Method
    ''' </summary>
    ''' <value>AuthMethod Enum</value>
    Public Property AuthMethod() As SmtpAuthMethod
        Get
            Return _authMethod
        End Get
        Set(ByVal value As SmtpAuthMethod)
            _authMethod = value
        End Set
    End Property
    ''' <summary>
    ''' ZoneTime
    ''' </summary>
    ''' <value>+0900,-0430</value>
    Public Property ZoneTime() As String
        Get
            Return _zoneTime
        End Get
        Set(ByVal value As String)
            _zoneTime = value
        End Set
    End Property
    ''' <summary>
    ''' HELO Name
    ''' </summary>
    ''' <value>String</value>
    Public Property HeloName() As String
        Get
            Return _heloName
        End Get
        Set(ByVal value As String)
            _heloName = value
        End Set
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' SEND SMTP
    ''' </summary>
    ''' <param name="mail">SmtpMailMessage Object</param>
    Public Sub Send(ByVal mail As SmtpMailMessage)
        ' SET ENCODING CHARSET
        Me._encoding = mail.Encoding
        ' Each call runs one full session: connect, EHLO, optional AUTH, one sender, one
        ' recipient, message, QUIT. Finally closes the socket even when a reply check throws, so
        ' the instance can send again.
        Try
            ' CONNECT TO SERVER
            Me.Connect()
            ' SEND "HELO"
            Me.SendHeloCommand(Me.HeloName)
            ' SEND "AUTH"
            If Me.AuthMethod <> SmtpAuthMethod.None Then
                Me.Authenticate()
            End If
            ' SEND "MAIL FROM:"
            Me.SendMailFromCommand(mail.From)
            ' SEND "RCPT TO:"
            Me.SendRcptToCommand(mail.To)
            ' SEND "DATA"
            Me.SendDataCommand(mail)
            ' SEND "QUIT"
            Me.SendQuitCommand()
        Finally
            Me.Close() ' CLOSE
        End Try
    End Sub

    ''' <summary>
    ''' CONNECT TO SERVER
    ''' </summary>
    Public Sub Connect()
        ' ALREADY CONNECTED
        If _socket IsNot Nothing Then
            ' Drops any earlier session so a second Connect does not leave the old socket open.
            Me.Close()
        End If
        ' CREATE SOCKET
        _socket = New TcpClient
        _socket.Connect(Me.SmtpServer, Me.SmtpPort)
        ' GET STREAM
        _stream = _socket.GetStream
        ' CREATE READER/WRITER
        _reader = New StreamReader(_stream, _encoding)
        ' Reader and writer use the message encoding, so Send must set _encoding before Connect;
        ' headers, body and AUTH strings are all written with it.
        _writer = New StreamWriter(_stream, _encoding)
        ' RECEIVE DATA
        Me.ReceiveData()
        ' CHECK MESSAGE
        If _receivedCode <> 220 Then
            ' 220 is the server greeting; any other code stops before EHLO.
            Throw New SmtpException(_receivedMessage)
        End If
    End Sub

    ''' <summary>
    ''' SEND MESSAGE AND RECEIVE MESSAGE
    ''' </summary>
    ''' <param name="message"></param>
    ''' <returns></returns>
    Public Function SendAndReceiveData(ByVal message As String) As String
        'SOCKET IS NULL
        If _socket Is Nothing Then
            Throw New SmtpException("not connected to the server.")
        End If
        'SEND
        Me.SendData(message)
        'RECEIVE
        Me.ReceiveData()
        ' Returns the whole reply, possibly several lines; callers check _receivedCode instead.
        Return _receivedMessage
    End Function
#End Region

#Region " Shared Method "
    ''' <summary>
    ''' CLOSE STREAM / SOCKET
    ''' </summary>
    Public Sub Close()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' CLOSE STREAM / SOCKET
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only _socket is reset to Nothing; Connect and SendAndReceiveData look at _socket alone
        ' to decide whether a session is open.
        If _reader IsNot Nothing Then
            _reader.Close()
        End If
        If _writer IsNot Nothing Then
            _writer.Close()
        End If
        If _stream IsNot Nothing Then
            _stream.Close()
        End If
        If _socket IsNot Nothing Then
            _socket.Close()
        End If
        _socket = Nothing
    End Sub

    ''' <summary>
    ''' RECEIVE DATA
    ''' </summary>
    Private Sub ReceiveData()
        ' Reads one reply, which may span lines. A line of digits then "-" such as "250-SIZE"
        ' means more follows; "250 OK" ends it.
        Dim receive_str As New System.Text.StringBuilder
        While True
            ' READ LINE
            Dim line As String = _reader.ReadLine()

            ' Server closed the connection. If no line arrived at all, the message is empty and
            ' parsing the code below throws.
            If line Is Nothing Then
                Exit While
            End If
            ' SET RECEIVED MESSAGE
            receive_str.Append(line).Append(Constants.vbCrLf)
            ' FOR DEBUG OUTPUT
            System.Diagnostics.Debug.WriteLine("S: " & line)

            ' "XXX-"
            If Not Regex.IsMatch(line, "^\d+-") Then
                Exit While
            End If
        End While
        ' SET MESSAGE
        _receivedMessage = receive_str.ToString()
        ' SET CODE
        _receivedCode = Integer.Parse(_receivedMessage.Substring(0, 3))
    End Sub

    ''' <summary>
    ''' SEND DATA
    ''' </summary>
    ''' <param name="str">String</param>
    Private Sub SendData(ByVal str As String)
        ' WRITE DATA
        _writer.Write(str)
        ' Flush pushes the command out at once, because the reply is read right after.
        _writer.Flush()
        ' FOR DEBUG OUTPUT
        System.Diagnostics.Debug.Write("C: " & str)
    End Sub
    ''' <summary>
    ''' ENCODE TO BASE64 STRING
    ''' </summary>
    ''' <param name="str">String</param>
    ''' <returns>Base64 String</returns>
    Private Function GetBase64String(ByVal str As String) As String
        ' Encodes with the message charset, so non-ASCII user names and passwords depend on the
        ' mail's encoding.
        Return Convert.ToBase64String(_encoding.GetBytes(str))
    End Function
#End Region

#Region " SMTP COMMAND "
    ''' <summary>
    ''' SEND "HELO"
    ''' </summary>
    ''' <param name="domainName">Domain Name</param>
    Private Sub SendHeloCommand(ByVal domainName As String)
        'send & receive
        Me.SendAndReceiveData("EHLO " & domainName & Constants.vbCrLf)
        'check
        If Me._receivedCode <> 250 Then
            ' EHLO is sent even though the method is named HELO; anything but 250 ends the
            ' session.
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
    ''' <summary>
    ''' SEND "MAIL FROM:"
    ''' </summary>
    ''' <param name="fromAddress">From Address</param>
    Private Sub SendMailFromCommand(ByVal fromAddress As String)
        'send & receive
        Me.SendAndReceiveData("MAIL FROM:<" & fromAddress & ">" & Constants.vbCrLf)
        'check
        If Me._receivedCode <> 250 Then
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
    ''' <summary>
    ''' SEND "RCPT TO:"
    ''' </summary>
    ''' <param name="toAddress">To Address</param>
    Private Sub SendRcptToCommand(ByVal toAddress As String)
        'send & receive
        Me.SendAndReceiveData("RCPT TO:<" & toAddress & ">" & Constants.vbCrLf)
        'check
        If Me._receivedCode < 250 OrElse 251 < Me._receivedCode Then
            ' 250 (accepted) and 251 (will forward) both count as success.
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
    ''' <summary>
    ''' SEND "DATA"
    ''' </summary>
    ''' <param name="mail">SmtpMail Object</param>
    Private Sub SendDataCommand(ByVal mail As SmtpMailMessage)
        Dim data As String

        ' SEND "DATA"
        Me.SendAndReceiveData("DATA" & Constants.vbCrLf)
        '
        If Me._receivedCode <> 354 Then
            ' 354 means the server now takes message text until a line holding only ".".
            Throw New SmtpException(Me._receivedMessage)
        End If

        ' SEND "MESSAGE"
        data = Me.CreateSendStringDataFromMessage(mail)
        ' Headers, body and the end line go out in one write; the reply comes only after the end
        ' line.
        Me.SendAndReceiveData(data)
        '
        If Me._receivedCode <> 250 Then
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub

    Private Function CreateSendStringDataFromMessage(ByVal mail As SmtpMailMessage) As String
        Dim send_str As New StringBuilder

        'From:

        send_str.Append("From: ").Append(mail.From).Append(Constants.vbCrLf)

        'To:

        send_str.Append("To: ").Append(mail.To).Append(Constants.vbCrLf)

        'Date:

        If Me.ZoneTime.Length = 5 Then
            ' Only "+HHMM" or "-HHMM" with HH below 24 and MM below 60 adds a Date header; e.g.
            ' "+9" or "0900" omit it.
            If Me.ZoneTime.Substring(0, 1) = "+" Or Me.ZoneTime.Substring(0, 1) = "-" Then
                If IsNumeric(Me.ZoneTime.Substring(1, 4)) Then
                    If Integer.Parse(Me.ZoneTime.Substring(1, 2)) < 24 And Integer.Parse(Me.ZoneTime.Substring(3, 2)) < 60 Then
                        ' Uses the local clock with the configured offset; the offset is not
                        ' compared with the machine's own time zone.
                        send_str.Append("Date: " & DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss", DateTimeFormatInfo.InvariantInfo) & " " & Me.ZoneTime & Constants.vbCrLf)
                    End If
                End If
            End If
        End If

        'Subject:

        send_str.Append("Subject: " & mail.Subject & Constants.vbCrLf)

        'Other Header

        send_str.Append("MIME-Version: 1.0" & Constants.vbCrLf) ' 1.0 only
        ' No charset parameter is written; body bytes follow the encoding chosen in Send.
        send_str.Append("Content-Type: text/plain" & Constants.vbCrLf) ' text only

        'Body

        send_str.Append(Constants.vbCrLf).Append(mail.Body.Replace(Constants.vbCrLf & "." & Constants.vbCrLf, Constants.vbCrLf & ".." & Constants.vbCrLf)) ' body
        ' The body replacement above doubles lines made of a single dot (matched only with CRLF
        ' endings), so only this line ends DATA.
        send_str.Append(Constants.vbCrLf & "." & Constants.vbCrLf) ' end

        Return send_str.ToString()
    End Function
    ''' <summary>
    ''' SEND "QUIT"
    ''' </summary>
    Private Sub SendQuitCommand()
        Me.SendAndReceiveData("QUIT" & Constants.vbCrLf)
        'check
        If Me._receivedCode <> 221 Then
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
#End Region

#Region " Authentication "
    ''' <summary>
    ''' AUTHENTICATION
    ''' </summary>
    Private Sub Authenticate()
        ' None matches no case and does nothing; Send skips this call for None anyway.
        Select Case Me.AuthMethod
            Case SmtpAuthMethod.Plain
                Me.AuthenticateWithAuthPlain()
            Case SmtpAuthMethod.Login
                Me.AuthenticateWithAuthLogin()
            Case SmtpAuthMethod.CramMd5
                Me.AuthenticateWithCramMd5()
        End Select
    End Sub
    ''' <summary>
    ''' AUTHENTICATION (Auth Plain)
    ''' </summary>
    Private Sub AuthenticateWithAuthPlain()
        'send "AUTH PLAIN"
        Me.SendAndReceiveData("AUTH PLAIN" & Constants.vbCrLf)
        '
        If Me._receivedCode = 334 Then
            ' AUTH PLAIN payload is authorization id, user and password joined by NUL, e.g. "u"
            ' NUL "u" NUL "p", then Base64.
            Dim plain_auth_str As String = Me.AuthUserName & Constants.vbNullChar & Me.AuthUserName & Constants.vbNullChar & Me.AuthPassword
            'send auth strings(base64 string)
            Me.SendAndReceiveData(Me.GetBase64String(plain_auth_str) & Constants.vbCrLf)
            '
            If Me._receivedCode <> 235 Then
                Throw New SmtpException(Me._receivedMessage)
            End If
        ElseIf Me._receivedCode = 502 Then
            ' 502 (not implemented) is taken as no login needed, and the session continues
            ' unauthenticated.
            Return
        Else
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
    ''' <summary>
    ''' AUTHENTICATION (Auth Login)
    ''' </summary>
    Private Sub AuthenticateWithAuthLogin()
        'send "AUTH LOGIN"
        Me.SendAndReceiveData("AUTH LOGIN" & Constants.vbCrLf)
        '
        If Me._receivedCode = 334 Then
            'send user name
            Me.SendAndReceiveData(Me.GetBase64String(Me.AuthUserName) & Constants.vbCrLf)
            '
            If Me._receivedCode <> 334 Then
                Throw New SmtpException(Me._receivedMessage)
            End If
            'send password
            Me.SendAndReceiveData(Me.GetBase64String(Me.AuthPassword) & Constants.vbCrLf)
            '
            If Me._receivedCode <> 235 Then
                Throw New SmtpException(Me._receivedMessage)
            End If
        ElseIf Me._receivedCode = 502 Then
            ' Same as AUTH PLAIN: 502 lets the session continue without login.
            Return
        Else
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub

    ''' <summary>
    ''' AUTHENTICATION (Auth CRAM-MD5)
    ''' </summary>
    Private Sub AuthenticateWithCramMd5()
        'send "AUTH CRAM-MD5"
        Me.SendAndReceiveData("AUTH CRAM-MD5" & Constants.vbCrLf)
        '
        If Me._receivedCode = 334 Then
            'send cram-md5 strings(base64 string)
            Me.SendAndReceiveData(CreateCramMd5ResponseString(_receivedMessage.Substring(4), AuthUserName, AuthPassword) & Constants.vbCrLf)
            '
            If Me._receivedCode <> 235 Then
                Throw New SmtpException(Me._receivedMessage)
            End If
        ElseIf Me._receivedCode = 502 Then
            ' Same as AUTH PLAIN: 502 lets the session continue without login.
            Return
        Else
            Throw New SmtpException(Me._receivedMessage)
        End If
    End Sub
    ''' <summary>
    ''' Create Cram-MD5 Auth Response String
    ''' </summary>
    ''' <param name="challenge">Challenge String</param>
    ''' <param name="username">User Name</param>
    ''' <param name="password">Password</param>
    ''' <returns></returns>
    Private Shared Function CreateCramMd5ResponseString(ByVal challenge As String, ByVal username As String, ByVal password As String) As String
        ' GET UTF-8 ENCODING KEY
        Dim key As Byte() = System.Text.Encoding.UTF8.GetBytes(password)

        ' HMAC-MD5 ENCODE
        Dim hmacmd5obj As New HMACMD5(key)
        ' The challenge still has the CRLF that ReceiveData appended; FromBase64String ignores
        ' that whitespace. The key is the UTF-8 password whatever the mail encoding.
        Dim digest As Byte() = hmacmd5obj.ComputeHash(Convert.FromBase64String(challenge))
        hmacmd5obj.Clear()

        ' BYTE -> HEX
        Dim authenticated_message As String = BitConverter.ToString(digest).Replace("-", "").ToLower()
        ' Response is "user " plus 32 lowercase hex digits of HMAC-MD5, then Base64 of its UTF-8
        ' bytes.
        authenticated_message = username & " " & authenticated_message

        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(authenticated_message))
    End Function
#End Region

End Class
