' Exchanges two-letter commands with the instrument. Each method sets m_CommTimeOut, builds a
' command with type "R" or "W" and a data payload, and sends it through MakeCmdStrAndSendCmdStr,
' which fills responseData; every payload field is read from character index 10 onward. Most read
' methods reset their cached value before sending, so a failed exchange leaves a default, then
' parse fixed positions into the m_ structures. Most write methods resend until the reply echoes
' the payload, give -5 once the counter passes g_Setting.MaxRetry, then refresh the same cache the
' matching read fills. Nonzero send codes are returned unchanged, and exceptions inside Try blocks
' become -9.
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Cache for the "BJ" setting, filled by BumpReminderRead and BumpReminderWrite and exposed
    ''' read-only through the BumpReminder property.
    ''' </summary>
    Protected m_BumpReminder As BaseCommunication.StructureCommandResponse4


    ''' <summary>
    ''' Sends every sensor's name, full scale, digit and unit in one "GJ" write, then rebuilds all
    ''' per-sensor caches from the reply. unit, fullscale and digit must be at least as long as gas;
    ''' a shorter array throws in the loop and the method returns -9.
    ''' </summary>
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, _
                                               ByVal unit() As String, _
                                               ByVal fullscale() As String, _
                                               ByVal digit() As String) As Integer
        Try

            ' ReDim without Preserve discards earlier contents, so each call starts from fresh
            ' arrays sized to SensorCmdCount.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "GJ"

            Dim cmdType As String = "W"

            Dim data As String = ""
            Dim d_temp As String = ""
            ' Each entry pads the name right to 4, full scale and digit left to 5, and the unit
            ' right to 4: gas "CH4", fullscale "100", digit "1", unit "%LEL" gives "CH4 " & "
            ' 100" & "    1" & "%LEL", 18 characters. Padding never truncates, so a longer value
            ' widens its field.
            For y As Integer = 0 To gas.GetUpperBound(0)
                data &= d_temp & gas(y).PadRight(4)
                data &= fullscale(y).PadLeft(5)
                data &= digit(y).PadLeft(5)
                data &= unit(y).PadRight(4)
                ' d_temp is empty for the first entry, so commas go only between entries, never
                ' before the first.
                d_temp = ","
            Next

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            ' The reply is read as 18-character records starting at index 10 with a stride of 19,
            ' a record plus one separator. Sensor 1 starts at 10, sensor 2 at 29 and sensor 3 at
            ' 48, so the reply needs at least 9 + 19 × SensorCmdCount characters, or Substring
            ' throws and -9 is returned.
            For i As Integer = 1 To Me.SensorCmdCount
                Dim result As String = responseData.Substring(10 + (i - 1) * 19, 18)

                ' A record of 18 asterisks marks an empty slot. It gets the placeholders "---",
                ' -101 and 0 in both cache sets, so callers can tell it apart from a configured
                ' sensor.
                If result = "".PadRight(18, "*"c) Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101

                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = 0
                    m_SensorType.Read.Type(i - 1) = 0
                Else

                    ' Mid is 1-based: name 1–3, full scale 5–9, digit 10–14, unit 15–18. The
                    ' decimal-point position comes from the digit field and then scales both the
                    ' full-scale and digit values below.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(result, 10, 5))

                    ' Only three characters of the name are kept, though the write padded names to
                    ' four.
                    m_AllGasData.Read.GasName(i - 1) = Mid(result, 1, 3).Trim

                    ' m_AllGasData and the separate m_FullScale, m_digit and m_name caches get the
                    ' same parsed values, so both views stay consistent after this call.
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(result, 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(result, 10, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(result, 15, 4).Trim


                    ' Present sensors are numbered from 1 in the gas combination; empty slots were
                    ' set to 0 above.
                    m_GasCombination.Read.Sensor(i - 1) = i
                    m_name.Read.Data(i - 1) = Mid(result, 1, 3).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(result, 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(result, 10, 5), m_Point.Read.Point(i - 1))
                    ' m_unit keeps the numeric code from StrUnitCode, while m_AllGasData.Read.Unit
                    ' keeps the trimmed unit text.
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(result, 15, 4).Trim)
                    ' The type depends only on the slot: slot 0 gives 0, slot 1 gives 1, and slots
                    ' 2 and 3 give 2. Any later slot keeps whatever value the array already held.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = 0
                        Case 1
                            m_SensorType.Read.Type(i - 1) = 1
                        Case 2
                            m_SensorType.Read.Type(i - 1) = 2
                        Case 3
                            m_SensorType.Read.Type(i - 1) = 2
                    End Select

                End If

            Next

            Return 0

        Catch ex As Exception
            ' An exception can come after some slots were written, so the caches may be partly
            ' updated when -9 is returned.
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Sends "DW" with an empty payload. Success means only that the exchange returned 0; the reply
    ''' content is not inspected.
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer

        Try
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "DW"

            Dim cmdType As String = "W"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function OxyAlarmTypeRead() As Integer

        Try

            ' Resetting first means any early return or exception leaves the cache at 0, not at a
            ' stale value.
            m_OxyAlarmType.Read = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "AT"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode
            ' An ACK as the first payload character means the reply carries no value, and the
            ' cache stays 0. Any other character is converted to Integer, and a non-digit throws,
            ' giving -9.
            If responseData.Substring(10, 1) <> ASCII.ACK Then
                m_OxyAlarmType.Read = CType(responseData.Substring(10, 1), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' This method has no Try, so a short reply or a failed conversion raises an exception to the
    ''' caller instead of returning -9.
    ''' </summary>
    Public Overrides Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer

        Dim retCode As Integer

        m_CommTimeOut = g_Setting.TimeOutA

        Dim command As String = "AT"

        Dim cmdType As String = "W"

        ' The Integer is converted implicitly to its text, for example 2 becomes "2". The echo
        ' check compares the reply against this exact text.
        Dim data As String = OxyAlarmType
        Dim responseData As String = ""

        Dim i As Integer = 1
        ' The counter starts at 1 and is tested only after a mismatch, so the command goes out
        ' MaxRetry + 1 times. With MaxRetry 3, the fourth mismatch finds 4 > 3 and returns -5;
        ' with MaxRetry 0, one mismatch ends it.
        Do
            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode
            ' A reply shorter than 10 + data.Length makes Substring throw here.
            If data = responseData.Substring(10, data.Length) Then
                Exit Do
            End If
            If i > g_Setting.MaxRetry Then Return -5
            i += 1
        Loop

        ' The cache takes the value the device echoed, not the argument, and reads only one
        ' character.
        m_OxyAlarmType.Read = CType(responseData.Substring(10, 1), Integer)

        Return 0

    End Function

    Public Overrides Function AutoZeroRead() As Integer

        Try
            ' Reset so a failed or non-numeric reply leaves 0.
            m_AutoZero.Read = 0

            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "SJ"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode
            ' The IsNumeric guard makes a non-digit first character leave 0 instead of throwing.
            If IsNumeric(responseData.Substring(10, 1)) Then
                m_AutoZero.Read = CType(responseData.Substring(10, 1), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Uses the same echo-and-retry pattern as OxyAlarmTypeWrite, but inside Try, so parse errors
    ''' give -9.
    ''' </summary>
    Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "SJ"

            Dim cmdType As String = "W"

            Dim data As String = AutoZero
            Dim responseData As String = ""

            Dim i As Integer = 1
            Do
                Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
                If retCode <> 0 Then Return retCode
                If data = responseData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_AutoZero.Read = CType(responseData.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' The value is one hexadecimal digit, so the cache holds 0–15.
    ''' </summary>
    Public Overrides Function DemandZeroSpanFCDispRead() As Integer

        Try
            m_DemandZeroSpanFCDisp.Data1 = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "SG"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            ' Prefixing "&H" makes the conversion read hexadecimal: "B" becomes 11.
            m_DemandZeroSpanFCDisp.Data1 = CType("&H" + responseData.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, _
                                                           ByVal SpanFCDisp As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "SG"

            Dim cmdType As String = "W"

            ' Hex gives uppercase text without padding: 11 becomes "B" and 16 becomes "10". The
            ' echo check compares the whole string, but the cache below reads only the first
            ' character.
            Dim data As String = Hex(DemandZero)
            Dim responseData As String = ""

            Dim i As Integer = 1
            Do
                Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
                If retCode <> 0 Then Return retCode
                If data = responseData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_DemandZeroSpanFCDisp.Data1 = CType("&H" + responseData.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Reads an on/off flag at index 10 and a four-character password at 12–15; index 11 is
    ''' skipped. Nothing is reset first, so a failed exchange keeps the previous values.
    ''' </summary>
    Function PasswordSetRead() As Integer
        Try
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "MP"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            m_PasswordOnOff.Read = responseData.Substring(10, 1)
            m_Password.Read = responseData.Substring(12, 4)
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Joins the flag and text with a comma: 1 and "1234" give "1,1234". It sends once with no echo
    ''' check, and the caches are taken from the reply.
    ''' </summary>
    Function PasswordSetWrite(ByVal isOn As Integer, ByVal dat As String) As Integer
        Try
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "MP"

            Dim cmdType As String = "W"

            Dim data As String = isOn & "," & dat
            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            ' The reply uses the same layout as the read, so both methods leave the caches in the
            ' same form.
            m_PasswordOnOff.Read = responseData.Substring(10, 1)
            m_Password.Read = responseData.Substring(12, 4)
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Uses the same guarded single-digit parse as AutoZeroRead.
    ''' </summary>
    Public Overrides Function LanguageRead() As Integer

        Try
            m_language.Read = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "UJ"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode
            If IsNumeric(responseData.Substring(10, 1)) Then
                m_language.Read = CType(responseData.Substring(10, 1), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Uses the same echo-and-retry loop as AutoZeroWrite; the cache comes from the first echoed
    ''' character.
    ''' </summary>
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "UJ"

            Dim cmdType As String = "W"

            Dim data As String = language
            Dim responseData As String = ""

            Dim i As Integer = 1
            Do
                Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
                If retCode <> 0 Then Return retCode
                If data = responseData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_language.Read = CType(responseData.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' This and the other "BP", "CP" and "DD" exchanges pass "01" instead of "02" as the last
    ''' argument.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer
        Try
            m_BalvePomp.Read = 0

            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "BP"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "01")
            If retCode <> 0 Then Return retCode

            ' A blank character trims to "", and converting it throws, so the method returns -9
            ' rather than 0.
            m_BalvePomp.Read = CType(responseData.Substring(10, 1).Trim, Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends once with no echo comparison. The cache is still taken from the reply's first
    ''' character.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "BP"
            Dim cmdType As String = "W"
            Dim data As String = value
            Dim responseData As String = ""

            Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "01")
            If retCode <> 0 Then Return retCode

            m_BalvePomp.Read = CType(responseData.Substring(10, 1).Trim, Integer)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function FlowValueThresholdRead() As Integer

        Try

            m_FlowValueThreshold.Read = 0
            ' OptRead is reset here but never set from the reply, so after this call it is always
            ' 0.
            m_FlowValueThreshold.OptRead = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "CP"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "01")
            If retCode <> 0 Then Return retCode
            ' Four characters at index 10 are trimmed. All blanks leave the cache at 0, and any
            ' other non-numeric text throws, giving -9.
            Dim tmpv As String = responseData.Substring(10, 4).Trim
            If tmpv <> "" Then
                m_FlowValueThreshold.Read = CType(tmpv, Integer)
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function


    ''' <summary>
    ''' Uses the same four-character parse as FlowValueThresholdRead. It is the only method here
    ''' that logs the exception message and stack trace before returning -9.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer
        Try
            m_FlowVolume.Read = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "DD"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "01")
            If retCode <> 0 Then Return retCode
            Dim tmpv As String = responseData.Substring(10, 4).Trim
            If tmpv <> "" Then
                m_FlowVolume.Read = CType(tmpv, Integer)
            End If
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    Function BumpCondRead() As Integer

        Try
            Dim retCode As Integer
            ' m_BumpCond is cleared before the exchange so a failure does not leave the previous
            ' settings.
            m_BumpCond = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "BU"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            ' The reply is comma-separated single-digit codes at 10, 12, 14 and 16. A reply
            ' "2,1,0,1" decodes to bump time 60, threshold 20, fail-cal time 90 and BumpFailCal 1;
            ' unknown codes fall back to 30, 10 and 90.
            Select Case CType(responseData.Substring(10, 1).Trim, Integer)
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
            Select Case CType(responseData.Substring(12, 1).Trim, Integer)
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
            Select Case CType(responseData.Substring(14, 1).Trim, Integer)
                Case 0
                    m_BumpCond.BumpFailCalTime = 90
                Case 1
                    m_BumpCond.BumpFailCalTime = 120
                Case Else
                    m_BumpCond.BumpFailCalTime = 90
            End Select


            ' BumpFailCal is stored as the raw digit with no mapping or fallback, so a non-digit
            ' throws and gives -9.
            m_BumpCond.BumpFailCal = CType(responseData.Substring(16, 1).Trim, Integer)


            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' This method encodes in reverse order of BumpCondRead: 60, 20, 90 and 1 give "2,1,0,1". A
    ''' value not listed in a Select adds nothing for that field, so the payload gets shorter. There
    ''' is no Try, so exceptions reach the caller.
    ''' </summary>
    Function BumpCondWrite(ByVal BumpTime As Integer, _
                           ByVal threshold As Integer, _
                           ByVal BumpFailCalTime As Integer, _
                           ByVal BumpFailCal As Integer) As Integer

        m_CommTimeOut = g_Setting.TimeOutA

        Dim command As String = "BU"

        Dim cmdType As String = "W"

        Dim data As String = ""
        Dim responseData As String = ""
        'BumpTime
        Select Case BumpTime
            Case 30
                data = "0"
            Case 45
                data = "1"
            Case 60
                data = "2"
            Case 90
                data = "3"
        End Select
        'threshold
        Select Case threshold
            Case 10
                data &= ",0"
            Case 20
                data &= ",1"
            Case 30
                data &= ",2"
            Case 40
                data &= ",3"
            Case 50
                data &= ",4"
        End Select
        'BumpFailCalTime
        Select Case BumpFailCalTime
            Case 90
                data &= ",0"
            Case 120
                data &= ",1"
        End Select
        ' BumpFailCal is appended as its plain decimal text, with no mapping.
        data &= "," & BumpFailCal


        ' Uses the same resend loop as the other writes: up to MaxRetry + 1 sends, then -5.
        Dim i As Integer = 1
        Do
            Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode
            If data = responseData.Substring(10, data.Length) Then
                Exit Do
            End If
            If i > g_Setting.MaxRetry Then Return -5
            i += 1
        Loop

        ' Decodes the echoed reply with the same tables and fallbacks as BumpCondRead, so the
        ' cache reflects what the device echoed.
        Select Case CType(responseData.Substring(10, 1).Trim, Integer)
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
        Select Case CType(responseData.Substring(12, 1).Trim, Integer)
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

        Select Case CType(responseData.Substring(14, 1).Trim, Integer)
            Case 0
                m_BumpCond.BumpFailCalTime = 90
            Case 1
                m_BumpCond.BumpFailCalTime = 120
            Case Else
                m_BumpCond.BumpFailCalTime = 90
        End Select


        m_BumpCond.BumpFailCal = CType(responseData.Substring(16, 1).Trim, Integer)


        Return 0
    End Function

    Public ReadOnly Property BumpReminder() As BaseCommunication.StructureCommandResponse4
        Get
            Return m_BumpReminder
        End Get
    End Property
    ''' <summary>
    ''' Resets to 0, then applies the same ACK test as OxyAlarmTypeRead to the first payload
    ''' character.
    ''' </summary>
    Function BumpReminderRead() As Integer
        Try
            m_BumpReminder.Read = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "BJ"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            If responseData.Substring(10, 1) <> ASCII.ACK Then
                m_BumpReminder.Read = CType(responseData.Substring(10, 1), Integer)
            End If

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Resends until the device echoes the flag text, then caches the echoed digit.
    ''' </summary>
    Function BumpReminderWrite(ByVal isOn As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA

            Dim command As String = "BJ"

            Dim cmdType As String = "W"

            Dim data As String = isOn
            Dim responseData As String = ""

            Dim i As Integer = 1
            Do
                Dim retCode As Integer = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
                If retCode <> 0 Then Return retCode
                If data = responseData.Substring(10, data.Length) Then
                    Exit Do
                End If
                If i > g_Setting.MaxRetry Then Return -5
                i += 1
            Loop

            m_BumpReminder.Read = CType(responseData.Substring(10, 1), Integer)

            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Resets to 0 before the exchange so a failure leaves 0.
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer

        Try
            m_BumpInterval.Read = 0
            Dim retCode As Integer

            m_CommTimeOut = g_Setting.TimeOutA


            Dim command As String = "BK"

            Dim cmdType As String = "R"

            Dim data As String = ""

            Dim responseData As String = ""

            retCode = MakeCmdStrAndSendCmdStr(command, cmdType, data, ASCII.EOT, responseData, 10, "02")
            If retCode <> 0 Then Return retCode

            ' The ACK test checks only the first character. Otherwise four hexadecimal digits are
            ' parsed: "00B4" becomes 180, and a non-hex character throws, giving -9.
            If responseData.Substring(10, 1) <> ASCII.ACK Then
                m_BumpInterval.Read = CType("&H" + responseData.Substring(10, 4), Integer)
            End If
            Return 0

        Catch ex As Exception
            Return -9
        End Try

    End Function


End Class
