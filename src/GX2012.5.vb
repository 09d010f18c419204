' Reads and writes bump-test, alarm, STEL/TWA and table settings on the GX2012 device. Each method
' sends a two-letter command in R or W mode through MakeCmdStrAndSendCmdStr and parses
' fixed-position fields of the reply, which start at index 10. Before sending, each method sets
' the shared m_CommTimeOut from g_Setting.TimeOutA. Decoded values go into the Read member of the
' matching m_* field, which the properties expose. Return codes are 0 on success, the send
' routine's nonzero code passed through, -5 when a write's echo still differs after the retry
' limit, and -9 when parsing throws inside a Try.
Imports JRO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice


#Region ""
    ''' <summary>
    ''' Clears Read to 0 before sending, so a failed exchange leaves 0 rather than an old value. On
    ''' success Read becomes the single digit at index 10 of the BP reply; a non-digit there throws
    ''' and becomes -9.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer        '//밸브 서브/메인 설정 읽기
        Try
            With Me
                .m_BalvePomp.Read = 0

                m_CommTimeOut = g_Setting.TimeOutA
                Dim ReceiveResponse As String = ""
                Dim err As Integer
                err = MakeCmdStrAndSendCmdStr("BP", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                .m_BalvePomp.Read = CInt(ReceiveResponse.Substring(10, 1).Trim())

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends value as decimal text and stores the digit the device returns at index 10. There is no
    ''' echo comparison or retry here, unlike the BJ, BK and BL writes, so whatever digit comes back
    ''' becomes the stored setting.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer '밸브 서브/메인 설정 설정
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim ReceiveResponse As String = ""
            Dim err As Integer
            err = MakeCmdStrAndSendCmdStr("BP", "W", CStr(value), vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_BalvePomp.Read = CInt(ReceiveResponse.Substring(10, 1).Trim())

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' The CP reply carries a four-character hexadecimal field at index 10, e.g. "0064" gives 100.
    ''' OptRead is reset to 0 here but is not set from the reply.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Dim cmd As String
        Dim Dr As String
        Dim err As Integer
        Try

            Me.m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "CP"
            Dim ReceiveResponse As String = ""

            err = MakeCmdStrAndSendCmdStr("CP", "R", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            Dr = ReceiveResponse.Substring(10, 4).Trim()
            ' A field of spaces trims to empty, which leaves Read at 0 instead of converting an
            ' empty hex string.
            If Dr <> "" Then
                Me.m_FlowValueThreshold.Read = CInt("&H" & Dr)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Starts from a fresh StructureCommandResponse40, so any field not reached when parsing fails
    ''' keeps its default. The BU reply holds comma-separated single-digit codes at indexes 10, 12,
    ''' 14 and 16. For example, "2,1,0,1" decodes to BumpTime 60, threshold 20, BumpFailCalTime 90
    ''' and BumpFailCal 1.
    ''' </summary>
    Public Function BumpCondRead() As Integer
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            With Me
                .m_BumpCond = New StructureCommandResponse40  '//구조체 초기화

                m_CommTimeOut = g_Setting.TimeOutA


                cmd = "BU"

                err = MakeCmdStrAndSendCmdStr("BU", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                ' Codes 0 to 3 map to 30, 45, 60 and 90; any other digit falls back to 30, the
                ' same as code 0.
                Select Case CInt(ReceiveResponse.Substring(10, 1).Trim)
                    Case 0
                        m_BumpCond.BumpTime = 30
                    Case 1
                        m_BumpCond.BumpTime = 45
                    Case 2
                        m_BumpCond.BumpTime = 60
                    Case 3
                        m_BumpCond.BumpTime = 90
                    Case Else
                        m_BumpCond.BumpTime = 30
                End Select

                ' Codes 0 to 4 map to 10 through 50 in steps of 10; any other digit falls back to
                ' 10.
                Select Case CInt(ReceiveResponse.Substring(12, 1).Trim)
                    Case 0
                        m_BumpCond.threshold = 10
                    Case 1
                        m_BumpCond.threshold = 20
                    Case 2
                        m_BumpCond.threshold = 30
                    Case 3
                        m_BumpCond.threshold = 40
                    Case 4
                        m_BumpCond.threshold = 50
                    Case Else
                        m_BumpCond.threshold = 10
                End Select

                Select Case CInt(ReceiveResponse.Substring(14, 1).Trim) 'TEST Fail BumpFailCalTime//시간
                    Case 0
                        m_BumpCond.BumpFailCalTime = 90
                    Case 1
                        m_BumpCond.BumpFailCalTime = 120
                    Case Else
                        m_BumpCond.BumpFailCalTime = 90
                End Select

                ' Stored as the raw digit with no mapping.
                m_BumpCond.BumpFailCal = CInt(ReceiveResponse.Substring(16, 1).Trim) '//true false 

            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Encodes each argument into the device code, the reverse of the tables in BumpCondRead, and
    ''' joins the codes with commas. For example, 45, 30, 120, 1 builds "1,2,1,1". An argument not
    ''' listed in its Select Case adds nothing for that field. There is no Try here, so a short
    ''' reply or a non-digit code raises an exception to the caller instead of returning -9.
    ''' </summary>
    Public Function BumpCondWrite(ByVal BumpTime As Integer, ByVal threshold As Integer, ByVal BumpFailCalTime As Integer, ByVal BumpFailCal As Integer) As Integer

        Dim cmd As String
        Dim ii As Integer
        Dim Dr As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer

        m_CommTimeOut = g_Setting.TimeOutA

        cmd = "BU"

        Dr = ""
        Select Case BumpTime    '//테스트 시간
            Case 30
                Dr = "0"
            Case 45
                Dr = "1"
            Case 60
                Dr = "2"
            Case 90
                Dr = "3"
        End Select

        Select Case threshold '//bumptest 농도
            Case 10
                Dr = Dr & ",0"
            Case 20
                Dr = Dr & ",1"
            Case 30
                Dr = Dr & ",2"
            Case 40
                Dr = Dr & ",3"
            Case 50
                Dr = Dr & ",4"
        End Select

        Select Case BumpFailCalTime '//fail 시 재교정 시간
            Case 90
                Dr = Dr & ",0"
            Case 120
                Dr = Dr & ",1"
        End Select

        Dr = Dr & "," & CStr(BumpFailCal) '//fail 시 재교정 시간 true false

        ' Resends until the reply echoes Dr at index 10. ii starts at 1, and -5 is returned on a
        ' mismatch once ii exceeds MaxRetry. With MaxRetry 3, the command is therefore sent at
        ' most 4 times.
        ii = 1
        Do
            err = MakeCmdStrAndSendCmdStr("BU", "W", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            ' Only Dr.Length characters are compared, so anything after the echoed data does not
            ' affect the match.
            If Dr = ReceiveResponse.Substring(10, Dr.Length) Then Exit Do
            If ii > g_Setting.MaxRetry Then Return -5
            ii += 1
        Loop

        ' After a matching echo, the reply is decoded with the same tables as BumpCondRead,
        ' updating m_BumpCond in place rather than replacing it.
        Select Case CInt(ReceiveResponse.Substring(10, 1).Trim)
            Case 0
                m_BumpCond.BumpTime = 30
            Case 1
                m_BumpCond.BumpTime = 45
            Case 2
                m_BumpCond.BumpTime = 60
            Case 3
                m_BumpCond.BumpTime = 90
            Case Else
                m_BumpCond.BumpTime = 30
        End Select

        Select Case CInt(ReceiveResponse.Substring(12, 1).Trim)
            Case 0
                m_BumpCond.threshold = 10
            Case 1
                m_BumpCond.threshold = 20
            Case 2
                m_BumpCond.threshold = 30
            Case 3
                m_BumpCond.threshold = 40
            Case 4
                m_BumpCond.threshold = 50
            Case Else
                m_BumpCond.threshold = 10
        End Select

        Select Case CInt(ReceiveResponse.Substring(14, 1).Trim)
            Case 0
                m_BumpCond.BumpFailCalTime = 90
            Case 1
                m_BumpCond.BumpFailCalTime = 120
            Case Else
                m_BumpCond.BumpFailCalTime = 90
        End Select

        m_BumpCond.BumpFailCal = CInt(ReceiveResponse.Substring(16, 1).Trim)

        Return 0
    End Function


#End Region

#Region ""

    Public ReadOnly Property BumpReminder() As StructureCommandResponse4
        Get
            Return Me.m_BumpReminder
        End Get
    End Property

    ''' <summary>
    ''' Read stays 0 when the character at index 10 is the vbAck marker; otherwise that single
    ''' character is parsed as a decimal digit.
    ''' </summary>
    Public Function BumpReminderRead() As Integer

        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            With Me
                .m_BumpReminder.Read = 0

                m_CommTimeOut = g_Setting.TimeOutA
                cmd = "BJ"
                err = MakeCmdStrAndSendCmdStr("BJ", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                If ReceiveResponse.Substring(10, 1) <> vbAck Then
                    .m_BumpReminder.Read = CInt(ReceiveResponse.Substring(10, 1))
                End If
            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Sends isOn as decimal text and repeats the echo-and-retry loop described in BumpCondWrite.
    ''' After a match, the stored value is the first echoed character.
    ''' </summary>
    Public Function BumpReminderWrite(ByVal isOn As Integer) As Integer


        Dim cmd, Dr As String
        Dim ii As Integer
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BJ"
            Dr = CStr(isOn)
            '//응답부 비교하기
            ii = 1
            Do
                err = MakeCmdStrAndSendCmdStr("BJ", "W", Dr, vbEot, ReceiveResponse, 10)
                If err Then Return err

                If Dr = ReceiveResponse.Substring(10, Dr.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then Return -5
                ii += 1
            Loop

            Me.m_BumpReminder.Read = CInt(ReceiveResponse.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function


    ''' <summary>
    ''' The BK value is a four-digit hexadecimal number at index 10, e.g. "001E" gives 30. A vbAck
    ''' marker in the first position leaves Read at 0.
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer

        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            With Me
                .m_BumpInterval.Read = 0

                m_CommTimeOut = g_Setting.TimeOutA
                cmd = "BK"
                err = MakeCmdStrAndSendCmdStr("BK", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                If ReceiveResponse.Substring(10, 1) <> vbAck Then
                    .m_BumpInterval.Read = CInt("&H" & ReceiveResponse.Substring(10, 4))
                End If
            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Formats the period as at least four hex digits, e.g. 30 becomes "1E" and then "001E",
    ''' matching the width BumpIntervalRead parses. The echo loop then works as in BumpCondWrite.
    ''' </summary>
    Public Function BumpIntervalWrite(ByVal calibrationPeriod As Integer) As Integer


        Dim cmd, Dr As String
        Dim ii As Integer
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BK"
            Dr = Hex(calibrationPeriod).PadLeft(4, "0"c)
            '//응답부 비교하기
            ii = 1
            Do
                err = MakeCmdStrAndSendCmdStr("BK", "W", Dr, vbEot, ReceiveResponse, 10)
                If err Then Return err

                If Dr = ReceiveResponse.Substring(10, Dr.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then Return -5
                ii += 1
            Loop

            Me.m_BumpInterval.Read = CInt("&H" & ReceiveResponse.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function


    Public ReadOnly Property BumpPeriodCheckMethod() As StructureCommandResponse4
        Get
            Return Me.m_BumpPeriodCheckMethod
        End Get
    End Property

    ''' <summary>
    ''' Same layout as BumpReminderRead, but the BL digit is trimmed before conversion.
    ''' </summary>
    Public Function BumpPeriodCheckMethodRead() As Integer

        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            With Me
                .m_BumpPeriodCheckMethod.Read = 0

                m_CommTimeOut = g_Setting.TimeOutA
                cmd = "BL"
                err = MakeCmdStrAndSendCmdStr("BL", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                If ReceiveResponse.Substring(10, 1) <> vbAck Then
                    .m_BumpPeriodCheckMethod.Read = CInt(ReceiveResponse.Substring(10, 1).Trim)
                End If
            End With
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Uses the echo-and-retry loop described in BumpCondWrite. checkMethod is sent in decimal, and
    ''' the first echoed character becomes Read.
    ''' </summary>
    Public Function BumpPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer


        Dim cmd, Dr As String
        Dim ii As Integer
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "BL"
            Dr = CStr(checkMethod)
            '//응답부 비교하기
            ii = 1
            Do
                err = MakeCmdStrAndSendCmdStr("BL", "W", Dr, vbEot, ReceiveResponse, 10)
                If err Then Return err

                If Dr = ReceiveResponse.Substring(10, Dr.Length) Then Exit Do
                If ii > g_Setting.MaxRetry Then Return -5
                ii += 1
            Loop

            Me.m_BumpPeriodCheckMethod.Read = CInt(ReceiveResponse.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Each sensor's record in the BO reply is 23 characters: a 12-character yyMMddHHmmss
    ''' timestamp, a 5-character value before the bump and a 5-character value after it, with the
    ''' remaining character skipped. For sensor 2, the timestamp starts at 33, before at 45 and
    ''' after at 50. The values are converted using the point entries in m_Point.Read, so those must
    ''' already hold this device's data.
    ''' </summary>
    Public Overrides Function LastBumpRead() As Integer

        Dim cmd As String
        Dim ii As Integer
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim ReadData As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BO"
            err = MakeCmdStrAndSendCmdStr(cmd, "R", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            For ii = 1 To SensorCmdCount
                ReadData = ReceiveResponse.Substring(10 + ((ii - 1) * 23), 12)  '//날짜0
                Me.m_LastBump.Read.CalDate(ii - 1) = yyMMddHHmmss2DateTime(ReadData)
                ReadData = ReceiveResponse.Substring(10 + ((ii - 1) * 23) + 12, 5)
                Me.m_LastBump.Read.Before(ii - 1) = g_ClsOther.CheckToGasValuePoint(True, ReadData, Me.m_Point.Read.Point(ii - 1))
                ReadData = ReceiveResponse.Substring(10 + ((ii - 1) * 23) + 12 + 5, 5)
                Me.m_LastBump.Read.After(ii - 1) = g_ClsOther.CheckToGasValuePoint(True, ReadData, Me.m_Point.Read.Point(ii - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Read is one hexadecimal digit at index 10, so only values 0 to 15 can be represented.
    ''' </summary>
    Public Overrides Function BumpFuncRead() As Integer         '//검교정서비스기능(해동시간설정)
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer

        Try
            With Me
                .m_BumpFunc.Read = 0

                m_CommTimeOut = g_Setting.TimeOutA

                cmd = "BV"
                err = MakeCmdStrAndSendCmdStr("BV", "R", "", vbEot, ReceiveResponse, 10)
                If err Then Return err

                .m_BumpFunc.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

                Return 0
            End With
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Hex(dat) is sent without padding, and the reply's single hex digit at index 10 is stored.
    ''' Only 0 to 15 therefore round-trip unchanged, and BV has no echo check or retry.
    ''' </summary>
    Public Function BumpFuncWrite(ByVal dat As Integer) As Integer
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dr As String
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "BV"
            Dr = Hex(dat)
            err = MakeCmdStrAndSendCmdStr("BV", "W", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_BumpFunc.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends D1 in write mode with no data, then parses per-sensor results. Judge codes are one
    ''' character each, starting at 10. Result and test values are 5-character numbers spaced every
    ''' 12 characters from 16 and from 22. For sensor 2 that means judge at 11, result at 28 and
    ''' test at 34. Every sensor gets the same execDate, taken from the 12 characters at 76.
    ''' </summary>
    Public Overrides Function BumpExec() As Integer             '//검교정실시
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "D1"

            err = MakeCmdStrAndSendCmdStr(cmd, "W", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            For ii As Integer = 1 To SensorCmdCount
                Me.m_BumpResult.Read.judge(ii - 1) = CInt(ReceiveResponse.Substring(10 + (ii - 1), 1))
                Me.m_BumpResult.Read.result(ii - 1) = CSngComma(ReceiveResponse.Substring(16 + ((ii - 1) * 12), 5))
                Me.m_BumpResult.Read.test(ii - 1) = CSngComma(ReceiveResponse.Substring(22 + ((ii - 1) * 12), 5))
                Me.m_BumpResult.Read.execDate(ii - 1) = yyMMddHHmmss2DateTime(ReceiveResponse.Substring(10 + 66, 12))
            Next
            Return 0

        Catch ex As Exception
            ' Here the exception is written to the application log before -9 is returned.
            Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try

    End Function
#End Region


#Region ""
    Public ReadOnly Property STEL_TWAFunction() As StructureCommandResponse4
        Get
            Return m_STEL_TWAFunction
        End Get
    End Property
    ''' <summary>
    ''' Read is the single hex digit at index 10 of the AM reply. It is cleared first, so a failed
    ''' exchange leaves 0.
    ''' </summary>
    Public Function STEL_TWAFunctionRead() As Integer   '//STEL_TWA기능(적용)
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            Me.m_STEL_TWAFunction.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "AM"
            err = MakeCmdStrAndSendCmdStr("AM", "R", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_STEL_TWAFunction.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as BumpFuncWrite: unpadded hex goes out, one echoed hex digit comes back in,
    ''' and there is no retry.
    ''' </summary>
    Public Function STEL_TWAFunctionWrite(ByVal dat As Integer) As Integer
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "AM"
            Dr = Hex(dat)
            err = MakeCmdStrAndSendCmdStr("AM", "W", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_STEL_TWAFunction.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region
#Region ""

    Public ReadOnly Property AlarmFunction() As StructureCommandResponse4
        Get
            Return m_AlarmFunction
        End Get
    End Property
    ''' <summary>
    ''' Same one-hex-digit layout as STEL_TWAFunctionRead, using the AF command.
    ''' </summary>
    Public Function AlarmFunctionRead() As Integer  '//경보기능(적용)
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Try
            Me.m_AlarmFunction.Read = 0

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "AF"
            err = MakeCmdStrAndSendCmdStr("AF", "R", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_AlarmFunction.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Mirrors STEL_TWAFunctionWrite, using the AF command.
    ''' </summary>
    Public Function AlarmFunctionWrite(ByVal dat As Integer) As Integer
        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dr As String
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            cmd = "AF"
            Dr = Hex(dat)
            err = MakeCmdStrAndSendCmdStr("AF", "W", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            Me.m_AlarmFunction.Read = CInt("&H" & ReceiveResponse.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

    Public Overrides Function AlarmPointDispRead() As Integer
    End Function
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    End Function


    ''' <summary>
    ''' This property has a setter as well as a getter, so callers can replace the whole structure,
    ''' including Read.
    ''' </summary>
    Public Property HcTableNo() As StructureCommandResponse4     '//부호화번호
        Get
            Return Me.m_HcTableNo
        End Get
        Set(ByVal value As StructureCommandResponse4)
            Me.m_HcTableNo = value
        End Set
    End Property

    ''' <summary>
    ''' The table number is two hex digits at index 10; when those read "00", the two characters at
    ''' index 50 are used instead. The 8 hex characters at 41 are decoded by Hex2Single into
    ''' m_Ratio.Read.Data(0), so one call updates both fields.
    ''' </summary>
    Public Function HcTableNoRead() As Integer

        Dim cmd As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dig As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "LS"
            err = MakeCmdStrAndSendCmdStr(cmd, "R", "", vbEot, ReceiveResponse, 10)
            If err Then Return err

            Dig = g_ClsOther.CheckPointPos(ReceiveResponse.Substring(30, 5))
            If ReceiveResponse.Substring(10, 2) <> "00" Then
                Me.m_HcTableNo.Read = CInt("&H" & ReceiveResponse.Substring(10, 2))
            Else
                Me.m_HcTableNo.Read = CInt("&H" & ReceiveResponse.Substring(50, 2))
            End If

            Me.m_Ratio.Read.Data(0) = Hex2Single(ReceiveResponse.Substring(41, 8))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the number as two hex digits, e.g. 12 becomes "0C". The reply is parsed exactly as in
    ''' HcTableNoRead, with no echo comparison.
    ''' </summary>
    Public Function HcTableNoWrite(ByVal Dat As Integer) As Integer
        Dim cmd As String
        Dim Dr As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dig As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "LS"
            Dr = Hex(Dat).PadLeft(2, "0"c)
            err = MakeCmdStrAndSendCmdStr(cmd, "W", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            Dig = g_ClsOther.CheckPointPos(ReceiveResponse.Substring(30, 5))
            If ReceiveResponse.Substring(10, 2) <> "00" Then
                Me.m_HcTableNo.Read = CInt("&H" & ReceiveResponse.Substring(10, 2))
            Else
                Me.m_HcTableNo.Read = CInt("&H" & ReceiveResponse.Substring(50, 2))
            End If

            Me.m_Ratio.Read.Data(0) = Hex2Single(ReceiveResponse.Substring(41, 8))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property HcTable() As StructureCommandResponse39
        Get
            Return m_HcTable
        End Get
    End Property
    ''' <summary>
    ''' No is 1-based, so entry No is stored at Read(No - 1); No 0 raises an index error that is
    ''' logged and returned as -9. No is sent as two hex digits. The reply holds two entries of the
    ''' same layout, 37 characters apart. Name, full scale, digit, unit and hex-encoded ratio start
    ''' at 13, 24, 30, 36 and 41 for the first entry and at 50, 61, 67, 73 and 78 for the second.
    ''' </summary>
    Public Function HcTableRead(ByVal No As Short) As Integer

        Dim cmd As String
        Dim Dr As String
        Dim ReceiveResponse As String = ""
        Dim err As Integer
        Dim Dig As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            cmd = "LI"
            Dr = Hex(No).PadLeft(2, "0"c)
            err = MakeCmdStrAndSendCmdStr(cmd, "R", Dr, vbEot, ReceiveResponse, 10)
            If err Then Return err

            Dig = g_ClsOther.CheckPointPos(ReceiveResponse.Substring(30, 5))
            Me.m_HcTable.Read(No - 1).Name(0) = ReceiveResponse.Substring(13, 10)
            Me.m_HcTable.Read(No - 1).FullScale(0) = CSngComma(ReceiveResponse.Substring(24, 5))
            Me.m_HcTable.Read(No - 1).Digit(0) = CSngComma(ReceiveResponse.Substring(30, 5))
            Me.m_HcTable.Read(No - 1).Unit(0) = ReceiveResponse.Substring(36, 4)
            Me.m_HcTable.Read(No - 1).Ratio(0) = Hex2Single(ReceiveResponse.Substring(41, 8))

            Me.m_HcTable.Read(No - 1).Name(1) = ReceiveResponse.Substring(50, 10)
            Me.m_HcTable.Read(No - 1).FullScale(1) = CSngComma(ReceiveResponse.Substring(61, 5))
            Me.m_HcTable.Read(No - 1).Digit(1) = CSngComma(ReceiveResponse.Substring(67, 5))
            Me.m_HcTable.Read(No - 1).Unit(1) = ReceiveResponse.Substring(73, 4)
            Me.m_HcTable.Read(No - 1).Ratio(1) = Hex2Single(ReceiveResponse.Substring(78, 8))

            Return 0
        Catch ex As Exception
            Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
