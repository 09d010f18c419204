' Reads and writes single device settings over a command channel, and caches each reply in a field
' that a read-only property exposes. Each setting pairs a Read method, which sends "R" with an
' empty payload, with a Write method, which sends "W" with an encoded value. Both go through
' MakeCmdStrAndSendCmdStr after setting the shared m_CommTimeOut, then parse the reply starting at
' character index 10 into the cached field. Callers invoke a Read or Write method and then read
' the matching property, because the properties never talk to the device themselves. Return codes
' are NO_ERROR, the send status passed through unchanged, -5 when echo retries run out, or -9 for
' any exception.
Option Strict Off
Option Explicit On

Imports DockingE2.BaseCommunication
Imports DockingE2.General

Partial Public Class GX3R
    Inherits BaseDevice


    ''' <summary>
    ''' Writes the value and checks that the device echoes it at reply index 10, resending on a
    ''' mismatch. On success the echoed value, not the argument, becomes m_LCDBacklightTime.Read; on
    ''' any failure the previous cached value is left untouched.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Try

            ' Every method here assigns the shared m_CommTimeOut before sending, so whatever value
            ' an earlier call left behind is replaced.
            m_CommTimeOut = g_Setting.TimeOutA
            Const COMMAND As String = "XT"
            Const sCOMMANDRW As String = "W"
            ' Encodes the value as at least two upper-case hex digits, for example 5 -> "05" and
            ' 30 -> "1E"; values above 255 give more digits, and the echo comparison uses that
            ' full length.
            Dim AAA As String = Hex(time).PadLeft(2, "0"c)
            Dim result As String = ""
            Dim retry As Integer = 1
            Dim status As Integer
TryAgain:
            ' result is filled by the call and read afterwards. A non-NO_ERROR status is returned
            ' immediately, without retrying.
            status = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If status <> NO_ERROR Then
                Return status
            End If

            ' If the reply is shorter than 10 + AAA.Length characters, Substring throws and the
            ' method returns -9 instead of retrying.
            If AAA <> result.Substring(10, AAA.Length) Then
                ' retry starts at 1 and is tested before being raised, so the command is sent
                ' MaxRetry + 1 times in total; with MaxRetry = 3, the fourth mismatch returns -5.
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
                GoTo TryAgain
            End If

            ' Reads exactly two hex characters, so an echo longer than two digits is cached only
            ' by its first two.
            m_LCDBacklightTime.Read = CInt("&H" & result.Substring(10, 2).Trim)
            Return NO_ERROR

        Catch ex As Exception
            ' Covers short or non-hex replies as well as failures inside the send.
            Return -9
        End Try
    End Function

    '2012/10/05 SDM-3R
    Public ReadOnly Property BackLight() As StructureCommandResponse4
        Get
            ' Returns the value cached by BackLightRead or BackLightWrite; no command is sent.
            BackLight = m_BackLight
        End Get
    End Property

    ''' <summary>
    ''' Clears the cached value to 0 first, so a failed send or a parse exception leaves 0 rather
    ''' than a stale reading.
    ''' </summary>
    Public Function BackLightRead() As Integer
        Try

            m_BackLight.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "U6"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            ' A read sends an empty payload; the setting comes back at reply index 10.
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' Only one hex character is parsed, which gives a range of 0 to 15.
            m_BackLight.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function BackLightWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "U6"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Not padded, for example 10 -> "A" and 16 -> "10". No echo check is done, and the
            ' reply's single character at index 10 becomes the cached value.
            AAA = Hex(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_BackLight.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property LangFlag() As String
        Get
            ' One character per locale index, spliced in by LocaleListRead; the string must
            ' already be long enough for each index used.
            LangFlag = m_LangFlag
        End Get
    End Property

    ''' <summary>
    ''' Queries a single index and writes one character into m_LangFlag at position idx, leaving the
    ''' other positions unchanged. The send status is not checked, and every path without an
    ''' exception returns NO_ERROR, so the outcome is visible only in LangFlag.
    ''' </summary>
    Public Function LocaleListRead(ByVal idx As Integer) As Integer
        Try

            Dim COMMAND As String
            Dim sCOMMANDRW As String
            Dim AAA As String
            Dim result As String
            Dim stat As Integer

            m_CommTimeOut = g_Setting.TimeOutA
            COMMAND = "EJ"
            sCOMMANDRW = "G"
            ' The index goes out as two hex digits, for example 11 -> "0B".
            AAA = Hex(idx).PadLeft(2, "0"c)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")

            ' A reply is accepted only if it is exactly 18 characters long and index 10 is not
            ' character &H15 (ASCII NAK). An empty result after a failed send goes to the fallback
            ' branch.
            If Not ((result.Length <> 18) OrElse (result.Substring(10, 1) = Chr(&H15))) Then
                If idx = 0 Then
                    ' Replaces position 0 with the reply's character at index 13.
                    m_LangFlag = result.Substring(13, 1) _
                               & m_LangFlag.Substring(idx + 1)
                Else
                    ' Splices the character in, for example idx = 3, LangFlag "1111", reply
                    ' character "0" gives "111" & "0" & "" = "1110". If idx + 1 exceeds the string
                    ' length, Substring throws and the method returns -9.
                    m_LangFlag = m_LangFlag.Substring(0, idx) _
                                & result.Substring(13, 1) _
                                & m_LangFlag.Substring(idx + 1)
                End If
            Else
                ' Fallback when there is no usable reply: positions 0 through 10 are set to "1"
                ' and higher positions to "0".
                If idx = 0 Then
                    m_LangFlag = "1" & m_LangFlag.Substring(idx + 1)
                Else
                    If idx <= 10 Then
                        m_LangFlag = m_LangFlag.Substring(0, idx) _
                                   & "1" _
                                   & m_LangFlag.Substring(idx + 1)
                    Else
                        m_LangFlag = m_LangFlag.Substring(0, idx) _
                                   & "0" _
                                   & m_LangFlag.Substring(idx + 1)

                    End If
                End If
            End If

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property Locale() As StructureCommandResponse4
        Get
            Locale = m_Locale
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache to 0 before sending, so a failed read leaves 0.
    ''' </summary>
    Public Function LocaleRead() As Integer
        Try

            m_Locale.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "EJ"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' Two hex characters, giving a range of 0 to 255.
            m_Locale.Read = CInt("&H" & result.Substring(10, 2))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function LocaleWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "EJ"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Padded to two hex digits to match the two characters parsed back from the reply.
            AAA = Hex(dat).PadLeft(2, "0"c)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_Locale.Read = CInt("&H" & result.Substring(10, 2))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property DateFormat() As StructureCommandResponse4
        Get
            DateFormat = m_DateFormat
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache to 0 first, in the same way as the other Read methods.
    ''' </summary>
    Public Function DateFormatRead() As Integer
        Try

            m_DateFormat.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UW"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' Parsed as a decimal digit, not hex, so a letter at index 10 throws and the method
            ' returns -9.
            m_DateFormat.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function DateFormatWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UW"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Sent as decimal text, for example 12 -> "12", while only the first reply character
            ' is cached.
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_DateFormat.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property LCDInverseUpDown() As StructureCommandResponse4
        Get
            LCDInverseUpDown = m_LCDInverseUpDown
        End Get
    End Property

    ''' <summary>
    ''' Resets the cache to 0, then parses one hex character from reply index 10.
    ''' </summary>
    Public Function LCDInverseUpDownRead() As Integer
        Try

            m_LCDInverseUpDown.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "KL"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDInverseUpDown.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function LCDInverseUpDownWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "KL"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Unpadded hex, with no echo check; the cache takes the reply's first payload
            ' character.
            AAA = Hex(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDInverseUpDown.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property LCDInverseVideo() As StructureCommandResponse4
        Get
            LCDInverseVideo = m_LCDInverseVideo
        End Get
    End Property

    Public Function LCDInverseVideoRead() As Integer
        Try

            ' Clears the cache, then reads one hex character from reply index 10, using the same
            ' pattern as the other single-character reads.
            m_LCDInverseVideo.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "U5"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDInverseVideo.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends Hex(dat) unpadded and caches the one-character reply rather than dat.
    ''' </summary>
    Public Function LCDInverseVideoWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "U5"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            AAA = Hex(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDInverseVideo.Read = CInt("&H" & result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Overrides the base read. It resets the cache to 0 and parses two hex characters, for a range
    ''' of 0 to 255.
    ''' </summary>
    Public Overrides Function LCDContrastRead() As Integer
        Try

            m_LCDContrast.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UL"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDContrast.Read = CInt("&H" & result.Substring(10, 2))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UL"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Example: contrast 7 -> "07", which matches the two characters parsed from the reply.
            AAA = Hex(contrast).PadLeft(2, "0"c)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LCDContrast.Read = CInt("&H" & result.Substring(10, 2))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Unlike the single-value reads, this does not clear m_ZeroSuppress.Data first, so a failed
    ''' send leaves the previous values in place.
    ''' </summary>
    Public Overrides Function ZeroSuppressRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "US"
            Dim sCOMMANDRW As String = "R"
            Dim AAA As String = ""
            Dim result As String = ""
            Dim i As Integer
            Dim stat As Integer
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' The reply holds one digit per sensor at every second character, skipping separators:
            ' indexes 10, 12, ..., 20. For example, a payload "1,0,1,1,0,0" gives Data =
            ' 1,0,1,1,0,0. Six values are always read, and a reply shorter than 21 characters
            ' throws.
            For i = 0 To 5
                m_ZeroSuppress.Data(i) = CInt(result.Substring(10 + (i * 2), 1))
            Next

            Return NO_ERROR

        Catch ex As Exception
            ' Unlike most methods here, the exception is logged before -9 is returned.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & _
                                                          ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends a comma-separated list of per-sensor values and resends until the device echoes the
    ''' exact list at reply index 10, then caches six digits from that echo.
    ''' </summary>
    Public Overrides Function ZeroSuppressWrite(ByVal sensorPlusOne() As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Const COMMAND As String = "US"
            Const sCOMMANDRW As String = "W"
            Dim AAA As String = ""
            Dim delimiter As String = ""
            Dim result As String = ""
            Dim i As Integer
            Dim retry As Integer = 1
            Dim status As Integer

            ' The bound is inclusive, so sensorPlusOne needs at least SensorCmdCount + 1 elements,
            ' or the loop throws and returns -9. Values {1,0,1} give "1,0,1".
            For i = 0 To Me.SensorCmdCount
                AAA = AAA & delimiter & sensorPlusOne(i)
                delimiter = ","
            Next

TryAgain:
            status = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If status <> NO_ERROR Then Return status

            ' Retries follow the same pattern as LCDBacklightTimeWrite, with MaxRetry + 1 sends
            ' before -5 is returned.
            If AAA <> result.Substring(10, AAA.Length) Then
                If retry > g_Setting.MaxRetry Then Return -5
                retry += 1
                GoTo TryAgain
            End If

            ' Parsing always takes six single digits at even offsets from index 10, whatever
            ' SensorCmdCount is.
            For i = 0 To 5
                m_ZeroSuppress.Data(i) = CInt(result.Substring(10 + (i * 2), 1))
            Next
            Return NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & _
                                                           ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Does not clear the cached sensors before sending; on success it fills Read.Sensor(0..5) from
    ''' every second character starting at reply index 10.
    ''' </summary>
    Public Overrides Function ZeroFollowerRead() As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UZ"
            Dim sCOMMANDRW As String = "R"
            Dim AAA As String = ""
            Dim result As String = ""
            Dim i As Integer
            Dim stat As Integer
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            For i = 0 To 5
                m_ZeroFollower.Read.Sensor(i) = CInt(result.Substring(10 + (i * 2), 1))
            Next

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function ZeroFollowerWrite(ByVal sensorPlusOne() As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "UZ"
            Dim sCOMMANDRW As String = "W"
            Dim val As String = ""
            Dim result As String = ""
            Dim delimiter As String = ""
            Dim i As Integer

            ' Builds the same comma list as ZeroSuppressWrite, indexes 0 through SensorCmdCount
            ' inclusive.
            For i = 0 To Me.SensorCmdCount
                val &= delimiter & sensorPlusOne(i)
                delimiter = ","
            Next
            Dim stat As Integer
            ' Unlike ZeroSuppressWrite, there is no echo comparison or retry; the reply is parsed
            ' directly.
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, val, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            For i = 0 To 5
                m_ZeroFollower.Read.Sensor(i) = CInt(result.Substring(10 + (i * 2), 1))
            Next
            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property HCLongLifeDisp() As StructureCommandResponse4
        Get
            HCLongLifeDisp = m_HCLongLifeDisp
        End Get
    End Property

    ''' <summary>
    ''' Resets the cache to 0, but sets -1 when the send returns -3, so callers can tell that status
    ''' apart from a reply of 0. Other failures leave 0.
    ''' </summary>
    Public Function HCLongLifeDispRead() As Integer
        Try

            m_HCLongLifeDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GY"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then
                If stat = -3 Then
                    m_HCLongLifeDisp.Read = -1
                End If
                Return stat
            End If

            m_HCLongLifeDisp.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function HCLongLifeDispWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GY"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            ' Sent as decimal text; the cache takes the single decimal digit at reply index 10.
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_HCLongLifeDisp.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property HCLongLife() As StructureCommandResponse4
        Get
            HCLongLife = m_HCLongLife
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache to 0, then parses one decimal digit; a non-digit reply gives -9.
    ''' </summary>
    Public Function HCLongLifeRead() As Integer
        Try

            m_HCLongLife.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GT"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_HCLongLife.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the decimal text of dat and caches the device's one-digit reply, not the argument.
    ''' </summary>
    Public Function HCLongLifeWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GT"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_HCLongLife.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property LELType() As StructureCommandResponse4
        Get
            LELType = m_LELType
        End Get
    End Property

    ''' <summary>
    ''' Single decimal digit read, with the cache reset to 0 before the send.
    ''' </summary>
    Public Function LELTypeRead() As Integer
        Try

            m_LELType.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "LJ"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_LELType.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function LELTypeWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "LJ"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' Caches the reply digit, so a multi-digit dat is reflected only by its first returned
            ' character.
            m_LELType.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property SpanDisp() As StructureCommandResponse4
        Get
            SpanDisp = m_SpanDisp
        End Get
    End Property

    ''' <summary>
    ''' Resets the cache to 0, then parses one decimal digit from reply index 10.
    ''' </summary>
    Public Function SpanDispRead() As Integer
        Try

            m_SpanDisp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "PN"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_SpanDisp.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Function SpanDispWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "PN"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' The cached value comes from the reply, not from dat.
            m_SpanDisp.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public ReadOnly Property IRUnit() As StructureCommandResponse4
        Get
            IRUnit = m_IRUnit
        End Get
    End Property

    ''' <summary>
    ''' Resets the cache to 0, then parses one decimal digit; a failed send returns its status with
    ''' 0 cached.
    ''' </summary>
    Public Function IRUnitRead() As Integer
        Try

            m_IRUnit.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GU"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "R"
            AAA = ""
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            m_IRUnit.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends dat as decimal text; on a non-NO_ERROR status the previous cached value is kept.
    ''' </summary>
    Public Function IRUnitWrite(ByVal dat As Integer) As Integer
        Try

            m_CommTimeOut = g_Setting.TimeOutA
            Dim COMMAND As String = "GU"
            Dim AAA As String
            Dim stat As Integer
            Dim result As String
            Dim sCOMMANDRW As String = "W"
            AAA = CStr(dat)
            result = ""
            stat = Me.MakeCmdStrAndSendCmdStr(COMMAND, sCOMMANDRW, AAA, EOT, result, 10, "02")
            If stat <> NO_ERROR Then Return stat

            ' Caches the device's reply digit, in the same way as every other Write method in the
            ' class.
            m_IRUnit.Read = CInt(result.Substring(10, 1))

            Return NO_ERROR

        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
