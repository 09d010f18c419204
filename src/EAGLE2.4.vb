' Reads and writes the device's setup parameters over a text command protocol, and caches what the
' device reports in the Read member of the matching m_ field. Each method sets the shared
' m_CommTimeOut, builds the command data and passes it, with a two-letter command name and read or
' write mode, to MakeCmdStrAndSendCmdStr, then cuts fixed-width fields out of the response. Most
' writes resend until the device echoes the sent data back. Some parses depend on earlier calls:
' decimal points in m_Point, the station and user lists, and the m_invalidGN flag set by
' GasNameRead. Send errors are returned as they are, and parse exceptions become
' SDM_INCORRECT_FORMAT.
Imports DockingE2.General
Imports System.Data.OleDb
Partial Public Class EAGLE2
    Inherits BaseDevice

#Region " Public Method "
#Region " Setup Parameter "
    ''' <summary>
    ''' Writes one preset conversion entry (index, long name, short name, factor) with the LB
    ''' command, then reloads m_PreDefConv.Read(No) from the device's echo so the cache holds what
    ''' the device accepted rather than what was requested.
    ''' </summary>
    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        Const LabelLog As String = "CMD Send : LB(Preset Conv) - Write "


        Try
            ' When either flag marks LB as unsupported or invalid, nothing is sent and success is
            ' returned, so callers cannot tell a skipped write from a real one.
            If NAK_LB = True OrElse m_invalidLB = True Then
                Return SDM_NO_ERROR
            End If

            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "LB"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim C_factor As String
            Dim seperator As String = ","
            ' The entry index goes out as uppercase hex padded to two digits, e.g. No = 10 gives
            ' "0A", and No = 3 gives "03".
            Dim sendData As String = Hex(No).PadLeft(2, "0"c)
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String

            CommandData &= sendData
            CommandData &= seperator & lname
            CommandData &= seperator & sname
            ' The factor is always formatted with two decimal places here, independent of any
            ' per-sensor point setting, then left-padded with zeros to four characters.
            C_factor = g_ClsOther.GasValueAtFormatSendPoint(factor, 2S)
            CommandData &= seperator & C_factor.PadLeft(4, "0"c)
            recvData = ""

            ' Retry rule: RetryCount starts at 1 and is checked only after a mismatch, so the
            ' command is sent MaxRetry + 1 times at most; with MaxRetry = 2 the sends happen at
            ' counts 1, 2 and 3, and the third mismatch returns SDM_NACK_ERROR.
            RetryCount = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If

                ' The echoed data is expected from response offset 10; a response too short for
                ' this Substring throws and ends as SDM_INCORRECT_FORMAT instead of a retry.
                If CommandData = recvData.Substring(10, CommandData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If

                RetryCount += 1
            Loop

            ' Offsets follow the echoed layout from 10: two index characters, comma at 12,
            ' 20-character long name at 13 to 32, comma at 33, 3-character short name at 34 to 36,
            ' comma at 37, and 4 hex digits of factor from 38, rescaled with two decimals.
            m_PreDefConv.Read(No).Lname = recvData.Substring(13, 20)
            m_PreDefConv.Read(No).Sname = recvData.Substring(34, 3)
            m_PreDefConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" & recvData.Substring(38, 4), 2S)


            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Reads the gas name table with the GN command into m_name.Read.Data, reorders the slots, and
    ''' sets m_invalidGN according to the response length.
    ''' </summary>
    Public Overrides Function GasNameRead() As Integer
        Const LabelLog As String = "CMD Send : GN(Gas Name) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "GN"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String


            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            Dim seq As Integer
            ' Each name is three characters followed by one separator, so name seq starts at
            ' cResCmdData + (seq - 1) * 4, e.g. seq 3 starts at cResCmdData + 8.
            Const position As Integer = 3
            'H, D - O2, MB - TCS2, EG - THT3, TK - Stability Factor, 1C
            For seq = 1 To 8
                m_name.Read.Data(seq - 1) = recvData.Substring(cResCmdData + ((seq - 1) * (position + 1)), position)
            Next

            'to fix firmware correspond TK then 1C ========================================================================
            Dim iTemp As String = m_name.Read.Data(1)
            ' The second name received is moved to slot 7 and slots 2 to 7 shift down one place;
            ' received A B C D E F G H end up stored as A C D E F G H B.
            For seq = 1 To 6
                m_name.Read.Data(seq) = m_name.Read.Data(seq + 1)
            Next
            m_name.Read.Data(7) = iTemp
            '==============================================================================================================

            If recvData.Length - 14 > 32 Then
                ' Slot 8 is filled only when the response is longer than 46 characters; a shorter
                ' response sets m_invalidGN, which makes GasNameWrite return success without
                ' sending.
                m_name.Read.Data(8) = recvData.Substring(42, 3)
                m_invalidGN = False
            Else
                m_invalidGN = True
            End If
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function

    ''' <summary>
    ''' Sends six gas names with the GN command, taken from sensorValue indexes 0, 1, 5, 6, 7 and 8
    ''' in that order, and stores the echoed names back into m_name.Read.Data.
    ''' </summary>
    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer
        Const LabelLog As String = "CMD Send : GN(Gas Name) - Write "

        Try
            ' This flag comes from the most recent GasNameRead, so that read must run first for
            ' the write to be sent on a device that supports it.
            If m_invalidGN = True Then
                Return SDM_NO_ERROR
            End If
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "GN"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim argLog As String = ""

            ' The array needs at least nine elements; indexes 2, 3 and 4 are not sent. A shorter
            ' array throws and returns SDM_INCORRECT_FORMAT before anything is sent.
            CommandData &= sensorValue(0) & ","
            CommandData &= sensorValue(1) & ","
            CommandData &= sensorValue(5) & ","
            CommandData &= sensorValue(6) & ","
            CommandData &= sensorValue(7) & ","
            CommandData &= sensorValue(8)

            recvData = ""
            RetryCount = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If

                If CommandData = recvData.Substring(cResCmdData, CommandData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If
                RetryCount += 1
            Loop


            ' Echoed fields are three characters at a stride of four from offset 10 and land in
            ' slots 0, 7, 4, 5, 6 and 8, so the second field sent goes to slot 7, the same slot
            ' GasNameRead moves the second received name to.
            m_name.Read.Data(0) = recvData.Substring(10, 3)
            m_name.Read.Data(7) = recvData.Substring(10 + 1 + 3, 3)
            m_name.Read.Data(4) = recvData.Substring(10 + 2 * (1 + 3), 3)
            m_name.Read.Data(5) = recvData.Substring(10 + 3 * (1 + 3), 3)
            m_name.Read.Data(6) = recvData.Substring(10 + 4 * (1 + 3), 3)

            m_name.Read.Data(8) = recvData.Substring(10 + 5 * (1 + 3), 3)
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function

    ''' <summary>
    ''' Reads the 20-character serial number with the IN command into m_SerialNumber.Read.
    ''' </summary>
    Public Overrides Function SerialNumberRead() As Integer
        Const LabelLog As String = "CMD Send : IN(Serial Number) - Read "


        Try
            ' The cache is cleared first, so after a send error or a parse exception it stays
            ' Nothing rather than keeping a stale number.
            m_SerialNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "IN"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String


            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            ' An all-blank serial is stored as twenty dashes so the cache never holds only
            ' whitespace after a successful read.
            If recvData.Substring(cResCmdData, 20).Trim = "" Then
                m_SerialNumber.Read = "--------------------"
            Else
                m_SerialNumber.Read = recvData.Substring(cResCmdData, 20)
            End If


            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Writes the serial number with the IN command, retries until the device echoes it, then
    ''' caches the 20 echoed characters.
    ''' </summary>
    Public Overrides Function SerialNumberWrite(sno As String) As Integer
        Const LabelLog As String = "CMD Send : IN(Serial Number) - Write "

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "IN"
            Dim CommandMode As String = cWrite
            ' PadRight only lengthens, so a number shorter than 20 characters is space-filled, and
            ' a longer one is sent whole and compared whole, but only its first 20 characters are
            ' cached.
            Dim CommandData As String = sno.PadRight(20)
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String


            recvData = ""
            RetryCount = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If

                ' Same echo and retry rule as the other writes: at most MaxRetry + 1 sends before
                ' SDM_NACK_ERROR.
                If CommandData = recvData.Substring(10, CommandData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If

                RetryCount += 1
            Loop

            m_SerialNumber.Read = recvData.Substring(10, 20)
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function

    ''' <summary>
    ''' Reads the 20-character manufacture number with the HN command. Unlike SerialNumberRead, a
    ''' blank value is stored as it is, and the cache is cleared first so a failure leaves Nothing.
    ''' </summary>
    Public Overrides Function ManufactureNumberRead() As Integer
        Const LabelLog As String = "CMD Send : HN(Manufacture Number) - Read "


        Try
            m_ManufactureNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "HN"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim cmdLog As String

            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If

            m_ManufactureNumber.Read = recvData.Substring(10, 20)


            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Writes the manufacture number with the HN command using the same 20-character padding, echo
    ''' check and retry limit as SerialNumberWrite.
    ''' </summary>
    Public Overrides Function ManufactureNumberWrite(sno As String) As Integer
        Const log As String = "CMD Send : HN(Manufacture Number) - Write "

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "HN"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = sno.PadRight(20)
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String


            recvData = ""
            RetryCount = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If

                If CommandData = recvData.Substring(10, CommandData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If

                RetryCount += 1
            Loop

            m_ManufactureNumber.Read = recvData.Substring(10, 20)
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function

    ''' <summary>
    ''' Reads the 128-entry station ID table with two XS requests, each returning 64 entries of 16
    ''' characters.
    ''' </summary>
    Public Overrides Function StationIDRead() As Integer
        Const LabelLog As String = "CMD Send : XS(Station ID) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XS"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim sum As String
            Dim totalLength As Integer
            Dim nullCheck As Integer
            Dim position As Integer
            ' The data "00" selects the first half of the table, which fills List indexes 0 to 63;
            ' "FF" below selects the second half.
            CommandData = "00"
            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If


            ' Entries sit 17 characters apart (16 text plus one separator) after a 3-character
            ' lead, so entry 2 starts at cResCmdData + 20.
            For position = 1 To 64
                m_StationID.Read.List(position - 1) = recvData.Substring(cResCmdData + 3 + ((position - 1) * 17), 16)
            Next

            ' A failure on this second request returns early and leaves List 0 to 63 already
            ' replaced with the first response.
            CommandData = "FF"
            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If

            For position = 1 To 64
                m_StationID.Read.List(64 + position - 1) = recvData.Substring(cResCmdData + 3 + ((position - 1) * 17), 16)
            Next

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Writes every station ID in lst, one XS command per entry, each with its own echo check and
    ''' retry count, and caches each echoed entry as it goes.
    ''' </summary>
    Public Overrides Function StationIDWrite(lst() As String) As Integer
        Const log As String = "CMD Send : XS(Station ID) - Write "

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XS"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim sum As String
            Dim totalLength As Integer
            Dim nullCheck As Integer
            recvData = ""
            For i As Integer = 1 To lst.Length

                ' Entry numbers are 1-based hex: i = 1 gives "01", i = 16 gives "10". Names are
                ' right-padded to 16 characters; longer ones are sent whole.
                CommandData = Hex(i).PadLeft(2, "0"c) & "," & lst(i - 1).PadRight(16)
                RetryCount = 1
                Do
                    ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                    If ret <> SDM_NO_ERROR Then
                        Return ret ' Error
                    End If

                    If CommandData = recvData.Substring(cResCmdData, CommandData.Length) Then
                        Exit Do
                    End If

                    If RetryCount > g_Setting.MaxRetry Then
                        Return SDM_NACK_ERROR
                    End If

                    RetryCount += 1
                Loop


                ' The cache is updated per entry, so a failure partway through leaves the earlier
                ' entries written to the device and cached, and the later ones untouched.
                m_StationID.Read.List(i - 1) = recvData.Substring(cResCmdData + 3, 16)
            Next

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function


    ''' <summary>
    ''' Reads the user ID table with one XZ request ("00") holding 32 entries, using the same
    ''' 17-character stride and 3-character lead as StationIDRead.
    ''' </summary>
    Public Overrides Function UserIDRead() As Integer
        Const log As String = "CMD Send : XZ(User ID) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XZ"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim sum As String
            Dim totalLength As Integer
            Dim nullCheck As Integer
            Dim position As Integer
            CommandData = "00"
            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If

            ' Entry 32 is read at cResCmdData + 3 + 31 * 17 = cResCmdData + 530, so a response
            ' shorter than that throws and returns SDM_INCORRECT_FORMAT after the earlier entries
            ' are already stored.
            For position = 1 To 32
                m_UserID.Read.List(position - 1) = recvData.Substring(cResCmdData + 3 + ((position - 1) * 17), 16)
            Next

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Writes the user ID table entry by entry with XZ, using the same numbering, padding, retry
    ''' and per-entry caching as StationIDWrite.
    ''' </summary>
    Public Overrides Function UserIDWrite(lst() As String) As Integer
        Const log As String = "CMD Send : XZ(User ID) - Write "

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XZ"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim sum As String
            Dim totalLength As Integer
            Dim nullCheck As Integer

            recvData = ""
            For i As Integer = 1 To lst.Length

                CommandData = Hex(i).PadLeft(2, "0"c) & "," & lst(i - 1).PadRight(16)
                RetryCount = 1
                Do
                    ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                    If ret <> SDM_NO_ERROR Then
                        Return ret ' Error
                    End If

                    If CommandData = recvData.Substring(cResCmdData, CommandData.Length) Then
                        Exit Do
                    End If

                    If RetryCount > g_Setting.MaxRetry Then
                        Return SDM_NACK_ERROR
                    End If

                    RetryCount += 1
                Loop

                m_UserID.Read.List(i - 1) = recvData.Substring(cResCmdData + 3, 16)
            Next

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function


    ''' <summary>
    ''' Reads the selected station and user numbers with the XV command and resolves them to names
    ''' through the cached station and user lists, so StationIDRead and UserIDRead need to run
    ''' first.
    ''' </summary>
    Public Overrides Function Station_UserRead() As Integer
        Const LabelLog As String = "CMD Send : XV(Station User) - Read "


        Try
            ' Both numbers are reset to 0 first, so a send error leaves 0 in both rather than the
            ' previous selection.
            m_station_user.Read.Station = 0
            m_station_user.Read.User = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XV"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String


            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            ' Each number is two hex digits, the user starting three characters after the station;
            ' "0A,03" gives Station = 10 and User = 3.
            m_station_user.Read.Station = CInt("&H" & recvData.Substring(cResCmdData, 2))
            m_station_user.Read.User = CInt("&H" & recvData.Substring(cResCmdData + 3, 2))

            ' The numbers are 1-based list positions: station 10 resolves to List(9). A value of 0
            ' indexes -1 and throws, which returns SDM_INCORRECT_FORMAT without logging while the
            ' numbers just stored stay in place.
            m_Station = StationID.Read.List(m_station_user.Read.Station - 1)
            m_User = UserID.Read.List(m_station_user.Read.User - 1)

            Return SDM_NO_ERROR
        Catch ex As Exception
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Sends a station and user pair as two hex digits each, e.g. 10 and 3 become "0A,03", and
    ''' stores the numbers the device returns.
    ''' </summary>
    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
        Const LabelLog As String = "CMD Send : XV(Station User) - Write "
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "XV"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim sendData1 As String = Hex(Station).PadLeft(2, "0"c) ' Station
            Dim sendData2 As String = Hex(User).PadLeft(2, "0"c) ' User
            Dim seperator As String = ","
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String

            CommandData &= sendData1
            CommandData &= seperator & sendData2

            recvData = ""

            ' Unlike the other writes, this sends once with no echo comparison or retry, and
            ' m_Station and m_User are not re-resolved from the lists.
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            m_station_user.Read.Station = CInt("&H" & recvData.Substring(cResCmdData, 2))
            m_station_user.Read.User = CInt("&H" & recvData.Substring(cResCmdData + 3, 2))

            Return SDM_NO_ERROR
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function

    ''' <summary>
    ''' Reads one gas combination digit per sensor for SensorCmdCount sensors with the UG command
    ''' into m_GasCombination.Read.Sensor.
    ''' </summary>
    Public Overrides Function GasCombinationRead() As Integer
        Const log As String = "CMD Send : UG(Gas Combination) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "UG"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim cmdLog As String

            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            For position As Integer = 1 To SensorCmdCount
                ' Each value is one character at a stride of two, converted by subtracting the
                ' character code of "0": "3" is 51 - 48 = 3.
                m_GasCombination.Read.Sensor(position - 1) = Asc(recvData.Substring(cResCmdData + (position - 1) * 2, 1)) - &H30
            Next

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function
    ''' <summary>
    ''' Writes the gas combination list with UG, retries until the device echoes it, then reloads
    ''' the cached values from the echo.
    ''' </summary>
    Public Overrides Function GasCombinationWrite(lst() As Integer) As Integer
        Const LabelLog As String = "CMD Send : UG(Gas Combination) - Write "

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "UG"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim RetryCount As Integer
            Dim Ret_String As String = ""
            Dim cmdLog As String
            Dim argLog As String = ""

            For i As Integer = 1 To lst.Length
                ' Each value is encoded as Chr(value + 48) and joined with commas and no trailing
                ' comma, so {1, 0, 2} becomes "1,0,2".
                CommandData &= Chr(lst(i - 1) + &H30) & IIf(i = lst.Length, "", ",")
            Next

            RetryCount = 1
            recvData = ""
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If
                If CommandData = recvData.Substring(cResCmdData, CommandData.Length) Then
                    Exit Do
                End If
                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If

                RetryCount += 1
            Loop

            For position As Integer = 1 To SensorCmdCount
                m_GasCombination.Read.Sensor(position - 1) = Asc(recvData.Substring(cResCmdData + (position - 1) * 2, 1)) - &H30
            Next
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function


    ''' <summary>
    ''' Reads full scale values for SensorCmdCount sensors with the GF command; parse exceptions
    ''' return SDM_INCORRECT_FORMAT without logging.
    ''' </summary>
    Public Overrides Function GasFullScaleRead() As Integer
        Const LabelLog As String = "CMD Send : GF(Gas Full Scale) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "GF"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim cmdLog As String
            Dim res_format As String

            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            For position As Integer = 1 To SensorCmdCount
                res_format = recvData.Substring(cResCmdData + (position - 1) * 5, 4)
                ' Each field is four hex digits at a stride of five and is scaled by that sensor's
                ' decimal point from m_Point.Read.Point, so the point values must already be read.
                m_FullScale.Read.Data(position - 1) = g_ClsOther.CheckToGasValuePoint("&H" & res_format, m_Point.Read.Point(position - 1))
            Next
            Return SDM_NO_ERROR

        Catch ex As Exception
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function
    ''' <summary>
    ''' Writes full scale values for sensors 0, 4, 5 and 6 only, with GF, and refreshes those four
    ''' cached values from the device's echo.
    ''' </summary>
    Public Overrides Function GasFullScaleWrite(sensorValue() As Single) As Integer
        Const LabelLog As String = "CMD Send : GF(Gas Full Scale) - Write "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "GF"
            Dim CommandMode As String = cWrite
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim RetryCount As Integer
            Dim cmdLog As String
            Dim argLog As String = ""

            ' Each value is formatted with the cached decimal point of its own sensor, so stale
            ' m_Point data changes what is sent as well as how the echo is read back.
            CommandData &= g_ClsOther.GasValueAtFormatSendPoint(sensorValue(0), m_Point.Read.Point(0)) & ","
            CommandData &= g_ClsOther.GasValueAtFormatSendPoint(sensorValue(4), m_Point.Read.Point(4)) & ","
            CommandData &= g_ClsOther.GasValueAtFormatSendPoint(sensorValue(5), m_Point.Read.Point(5)) & ","
            CommandData &= g_ClsOther.GasValueAtFormatSendPoint(sensorValue(6), m_Point.Read.Point(6))

            recvData = ""
            RetryCount = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
                If ret <> SDM_NO_ERROR Then
                    Return ret ' Error
                End If

                If CommandData = recvData.Substring(cResCmdData, CommandData.Length) Then
                    Exit Do
                End If

                If RetryCount > g_Setting.MaxRetry Then
                    Return SDM_NACK_ERROR
                End If

                RetryCount += 1
            Loop


            ' Echoed fields are four hex digits at a stride of five from offset 10, read back in
            ' the order they were sent; the other sensors' cached values stay as they were.
            m_FullScale.Read.Data(0) = g_ClsOther.CheckToGasValuePoint("&H" & recvData.Substring(10, 4), m_Point.Read.Point(0))
            m_FullScale.Read.Data(4) = g_ClsOther.CheckToGasValuePoint("&H" & recvData.Substring(10 + 5, 4), m_Point.Read.Point(4))
            m_FullScale.Read.Data(5) = g_ClsOther.CheckToGasValuePoint("&H" & recvData.Substring(10 + 2 * 5, 4), m_Point.Read.Point(5))
            m_FullScale.Read.Data(6) = g_ClsOther.CheckToGasValuePoint("&H" & recvData.Substring(10 + 3 * 5, 4), m_Point.Read.Point(6))

            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try

    End Function

    ''' <summary>
    ''' Reads the digit setting for SensorCmdCount sensors with the GD command into
    ''' m_digit.Read.Data.
    ''' </summary>
    Public Overrides Function GasDigitRead() As Integer
        Const LabelLog As String = "CMD Send : GD(Gas Full Scale) - Read "


        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim CommandName As String = "GD"
            Dim CommandMode As String = cRead
            Dim CommandData As String = ""
            Dim recvData As String
            Dim ret As Integer
            Dim Ret_String As String = ""
            Dim cmdLog As String
            Dim res_format As String

            recvData = ""
            ret = MakeCmdStrAndSendCmdStr(CommandName, CommandMode, CommandData, vbEot, recvData, cResCmdLength)
            If ret <> SDM_NO_ERROR Then
                Return ret
            End If
            For position As Integer = 1 To SensorCmdCount
                ' Each field is two hex digits at a stride of three and, like the full scale
                ' values, is scaled by that sensor's cached decimal point.
                res_format = recvData.Substring(cResCmdData + (position - 1) * 3, 2)
                m_digit.Read.Data(position - 1) = g_ClsOther.CheckToGasValuePoint("&H" & res_format, m_Point.Read.Point(position - 1))
            Next
            Return SDM_NO_ERROR

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Return SDM_INCORRECT_FORMAT
        End Try
    End Function


#End Region

#End Region
End Class
