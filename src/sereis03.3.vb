' Reads and writes the device's settings, reads its live values, runs its one-shot commands and
' dumps its flash memory, all through a request/reply exchange with MakeCmdStrAndSendCmdStr or
' SendStrReceiveBin. Each method sets m_CommTimeOut to g_Setting.TimeOutA and sends a two-letter
' command with kind "R" or "W". Most methods then parse the reply from character index 10 into the
' matching m_... .Read field. Write methods resend until the reply echoes the option text they
' sent. The dump writes pages into a file whose path GetBinDump keeps in mBinDumpPath, and
' inRecord reads that same file back to judge record state.
Partial Public Class sereis03
    Inherits BaseDevice

#Region " Definition of Property "

#Region " BinDump Path "

#End Region

#Region " m_AutoStop_Time Property "

#End Region

#Region " m_AutoReset_Time Property "

#End Region

#End Region

#Region "Set Function"

    '＜AutoStop_Time＞
    '［写］
    '概要  ：オートストップタイム設定のデータライト
    '（シリアルNo. FK）
    '説明  ：オートストップタイムを設定する。
    '戻り値：0=正常
    '                -3=パケットエラー
    '                -4=受信タイムアウト
    '               -5=データエラー
    '                -9=その他エラー
    Public Function AutoStopTimeWrite(ByVal dat As Integer) As Integer

        ' Any exception is mapped to OtherThanTheAbove by the Catch. One example is a reply too
        ' short for Substring(10, 2), which needs at least 12 characters.
        Try

            ' Clearing Read first means a failed or abandoned write leaves Nothing here rather
            ' than the value from an earlier call.
            Me.m_AutoStopTime.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "AI"
            Dim commandKind As String = "W"
            ' The value is sent as upper-case hex padded to at least two digits: 5 becomes "05"
            ' and 30 becomes "1E".
            Dim commandOption As String = Hex(dat).PadLeft(2, "0"c)
            Dim receiveString As String = ""
            Dim length As Integer

            ' i counts attempts from 1, and the limit is tested only after a mismatch, so the
            ' command goes out up to MaxRetry + 1 times. With MaxRetry = 2, the first two
            ' mismatches resend and the third returns DataError; with MaxRetry = 0 there is a
            ' single attempt.
            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                ' A non-zero result from the sender is already an error code and is returned at
                ' once, with no retry.
                If (length <> 0) Then
                    Return length
                End If

                ' The write counts as accepted only when the reply repeats the option text exactly
                ' at index 10. A different echo triggers a resend.
                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            ' Read is taken from the echoed two hex digits, so an echo of "1E" stores 30.
            Me.m_AutoStopTime.Read = CInt("&H" + receiveString.Substring(10, 2))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    '＜AutoReset_Time＞
    '［読］
    '概要  ：オートリセットタイム設定のデータリード
    '（シリアルNo. FK）
    '説明  ：オートリセットタイムの設定状態を読み込む。
    '戻り値：0=正常
    '                -3=パケットエラー
    '                -4=受信タイムアウト
    '               -5=データエラー
    '                -9=その他エラー
    Public Function AutoResetRead() As Integer

        ' Reads the "AJ" setting once with no retry. The value is two hex digits at index 10, so
        ' "0A" gives 10.
        Try

            Me.m_AutoResetTime.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "AJ"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' There is no check for ChrW(6) here. Non-hex text makes CInt throw, and the Catch
            ' returns OtherThanTheAbove.
            Me.m_AutoResetTime.Read = CInt("&H" + receiveString.Substring(10, 2))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    '＜AutoReset_Time＞
    '［写］
    '概要  ：オートリセットタイム設定のデータライト
    '（シリアルNo. FK）
    '説明  ：オートリセットタイムを設定する。
    '戻り値：0=正常
    '                -3=パケットエラー
    '                -4=受信タイムアウト
    '               -5=データエラー
    '                -9=その他エラー
    Public Function AutoResetWrite(ByVal dat As Integer) As Integer

        ' Uses the same echo-and-retry exchange as AutoStopTimeWrite, on command "AJ", and stores
        ' the echoed value in m_AutoResetTime.Read.
        Try

            Me.m_AutoResetTime.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "AJ"
            Dim commandKind As String = "W"
            Dim commandOption As String = Hex(dat).PadLeft(2, "0"c)
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_AutoResetTime.Read = CInt("&H" + receiveString.Substring(10, 2))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "CalibrationInterval"

    '''<Summary>
    '''校正間隔妥当性チェック間隔のサポートのため
    '''</Summary>
    Public Overrides Function CalibrationIntervalRead() As Integer

        Try
            Me.m_CalibrationInterval.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "SC"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' When the first data character is ChrW(6), the reply carries no value. Read stays
            ' Nothing, yet the method still returns Success, so callers must test Read as well as
            ' the code.
            If receiveString.Substring(10, 1) <> ChrW(6) Then
                ' The interval arrives as four hex digits, so "00B4" stores 180.
                Me.m_CalibrationInterval.Read = CInt("&H" + receiveString.Substring(10, 4))
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    '＜校正間隔＞
    '［写］
    '概要  ：校正間隔設定のデータライト
    '（シリアルNo. FK）
    '説明  ：校正間隔を設定する。
    '戻り値：0=正常
    '                -3=パケットエラー
    '                -4=受信タイムアウト
    '               -5=データエラー
    '                -9=その他エラー
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer

        ' Unlike the read, this method does not clear Read beforehand, so Read keeps its previous
        ' value if the exchange fails.
        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "SC"
            Dim commandKind As String = "W"
            ' Padding is to four hex digits here, so 180 is sent as "00B4" and must be echoed the
            ' same way.
            Dim commandOption As String = Hex(calibrationPeriod).PadLeft(4, "0"c)
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_CalibrationInterval.Read = CInt("&H" + receiveString.Substring(10, 4))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "IntervalTrendCycle"

    '''<Summary>
    ''' 間欠トレンド間隔ゲット
    '''</Summary>
    Public Overrides Function IntervalTrendCycleRead() As Integer

        Try

            Me.m_IntervalTrendCycle.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XP"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' The reply is parsed without the ChrW(6) test used by other reads. Four hex digits
            ' such as "003C" give 60.
            Me.m_IntervalTrendCycle.Read = CInt("&H" + receiveString.Substring(10, 4))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    '''<Summary>
    ''' 間欠トレンド間隔セット
    '''</Summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer

        Try

            Me.m_IntervalTrendCycle.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XP"
            Dim commandKind As String = "W"
            ' The cycle goes out as four hex digits, and the retry loop below accepts only an
            ' identical echo.
            Dim commandOption As String = Hex(intervalTrendCycle).PadLeft(4, "0"c)
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_IntervalTrendCycle.Read = CInt("&H" + receiveString.Substring(10, 4))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "CalibrationReminder"

    '＜校正間隔リマインダ＞
    '［読］
    '概要  ：校正間隔リマインダリード
    '（シリアルNo. FK）
    '説明  ：校正間隔リマインダを読み込む
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function CalibrationReminderRead() As Integer

        Try

            Me.m_CalibrationReminder.Read = Nothing


            Me.m_CommTimeOut = g_Setting.TimeOutA


            Dim commandCode As String = "SD"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""


            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If


            ' A leading ChrW(6) means no value, leaving Read as Nothing while Success is still
            ' returned.
            If (receiveString.Substring(10, 1) <> ChrW(6)) Then
                ' The reminder state is one decimal character, so "1" stores 1.
                Me.m_CalibrationReminder.Read = CInt(receiveString.Substring(10, 1))
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception
            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove
        End Try

    End Function

    '＜校正間隔リマインダ＞
    '［書］
    '概要  ：校正間隔リマインダ
    '（シリアルNo. FK）
    '説明  ：校正間隔リマインダをする
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer

        Try

            ' Read is not cleared here, so after a failed write it still holds the last value read
            ' or written.
            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "SD"
            Dim commandKind As String = "W"
            ' Assigning the Integer to a String gives its decimal text, so 1 becomes "1". The echo
            ' comparison uses that text's length, but only one character is read back afterwards.
            Dim commandOption As String = isOn
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_CalibrationReminder.Read = CInt(receiveString.Substring(10, 1))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "CalibrationPeriodCheckMethod"

    '＜校正周期チェック方式＞
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer

        Try

            Me.m_CalibrationPeriodCheckMethod.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "SM"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = _
                Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            If receiveString.Substring(10, 1) <> ChrW(6) Then
                ' Trim turns a space character into "", and CInt("") throws, so a blank field ends
                ' as OtherThanTheAbove rather than Success.
                Me.m_CalibrationPeriodCheckMethod.Read = CInt(receiveString.Substring(10, 1).Trim())
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    ''' <summary>
    ''' Sends checkMethod as decimal text on "SM", using the same echo-and-retry loop as the other
    ''' writes. Read is not cleared first, so it keeps its old value if every attempt fails.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "SM"
            Dim commandKind As String = "W"
            Dim commandOption As String = checkMethod
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_CalibrationPeriodCheckMethod.Read = CInt(receiveString.Substring(10, 1).Trim())

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "DataLogOverwriteOnOffProcess"

    '＜上書き禁止＞
    '［読］
    '概要  ：上書き禁止
    '説明  ：上書き禁止設定状態をリードする
    '
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer

        Try

            Me.m_DataLogOverwriteOnOff.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XW"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""


            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")


            If (length <> 0) Then
                Return length
            End If

            ' A leading ChrW(6) leaves Read as Nothing. Otherwise the single decimal digit is
            ' stored.
            If (receiveString.Substring(10, 1) <> ChrW(6)) Then
                Me.m_DataLogOverwriteOnOff.Read = CInt(receiveString.Substring(10, 1))
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception
            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove
        End Try

    End Function

    '＜上書き禁止＞
    '［書］
    '概要  ：上書き禁止
    '説明  ：上書き禁止をセットする
    '
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XW"
            Dim commandKind As String = "W"
            ' The Integer becomes its decimal text, so 0 is sent as "0" and the device must echo
            ' "0".
            Dim commandOption As String = isOn
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            Me.m_DataLogOverwriteOnOff.Read = CInt(receiveString.Substring(10, 1))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "LCDBacklightTime"

    '''<Summary>
    '''LCDバックライト時間
    '''</Summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer

        Try

            Me.m_LCDBacklightTime.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XT"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' The time is four hex digits with no ChrW(6) test, so "001E" stores 30.
            Me.m_LCDBacklightTime.Read = CInt("&H" + receiveString.Substring(10, 4))

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

    '''<Summary>
    '''LCDバックライト時間
    '''</Summary>
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XT"
            Dim commandKind As String = "W"
            ' A value of 30 is sent as "001E". Values above FFFF hex produce more than four
            ' digits, and the echo is compared over that longer length.
            Dim commandOption As String = Hex(time).PadLeft(4, "0"c)
            Dim receiveString As String = ""
            Dim length As Integer

            Dim i As Integer = 1
            While True

                length = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

                If (length <> 0) Then
                    Return length
                End If

                If commandOption = receiveString.Substring(10, commandOption.Length) Then
                    Exit While
                End If

                If (i > g_Setting.MaxRetry) Then
                    Return ModuleBase.SdmErrorNumber.DataError
                End If

                i += 1
            End While

            ' Trim is applied before parsing. An echo containing spaces still fails in CInt and
            ' ends in the Catch.
            Me.m_LCDBacklightTime.Read = CInt("&H" + receiveString.Substring(10, 4).Trim)

            Return ModuleBase.SdmErrorNumber.Success


        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "NowDensityValue"

    '＜現在の濃度測定値＞
    Public Overrides Function NowDensityValueRead() As Integer

        Try

            ' Unlike the other reads, this one does not reset m_NowDensityValue.Read. Sensor
            ' values already filled in stay in place if parsing throws partway.
            Me.m_CommTimeOut = g_Setting.TimeOutA


            Dim commandCode As String = "DN"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = _
            Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' A leading ChrW(6) is reported as DataError here, whereas most reads in this class
            ' treat it as a valueless Success.
            If receiveString.Substring(10, 1) <> ChrW(6) Then

                Dim nowDensity As String

                Dim cnt As Integer

                ' Fields are six characters apart and each holds a five-character value. Sensor
                ' cnt = 3 therefore reads characters 22 to 26.
                For cnt = 1 To SensorCmdCount

                    nowDensity = receiveString.Substring(10 + (cnt - 1) * 6, 5).Trim()

                    ' A field of five asterisks is stored as ERROR_5 instead of being converted.
                    If nowDensity <> "*****" Then
                        ' The decimal point for each sensor comes from m_Point.Read.Point, so the
                        ' point setting must already have been read for the conversion to use
                        ' current data.
                        Me.m_NowDensityValue.Read.SensorValue(cnt - 1) = g_ClsOther.CheckToGasValuePoint(True, nowDensity, Me.m_Point.Read.Point(cnt - 1))
                    Else
                        Me.m_NowDensityValue.Read.SensorValue(cnt - 1) = ModuleSensor.ErrorData.ERROR_5
                    End If

                Next

            Else
                Return ModuleBase.SdmErrorNumber.DataError
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "RomNumberRead"

    '＜ROMバージョンM＞
    Public Overrides Function RomNumberRead() As Integer

        Try

            Me.m_RomNumber.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "VP"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' The ROM number is kept as text: five characters from index 10 with surrounding
            ' spaces trimmed.
            Me.m_RomNumber.Read = receiveString.Substring(10, 5).Trim()

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "SUMValueRead"

    '＜SUM値レスポンス＞
    Public Overrides Function SUMValueRead() As Integer

        Try
            Me.m_SUMValue.Read = Nothing

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "VS"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = _
            Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' The four characters are stored as raw text, not parsed as a number.
            If receiveString.Substring(10, 1) <> ChrW(6) Then
                Me.m_SUMValue.Read = receiveString.Substring(10, 4)
            Else
                ' "----" takes the place of a value when the reply starts with ChrW(6), so Read is
                ' never Nothing after a successful exchange.
                Me.m_SUMValue.Read = "----"
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception
            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove
        End Try

    End Function

#End Region

#Region "ADValueRead"

    '＜ADの現在値＞
    '［読］
    '概要  ：ADの現在値を読み込む
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function ADValueRead() As Integer

        Try

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "HA"
            Dim commandKind As String = "R"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            Dim cnt As Integer

            ' Four channels are read from fields five characters apart, each holding four hex
            ' digits. Channel 2 starts at index 20, and "03FF" there stores 1023.
            For cnt = 0 To 3
                Dim chvalue As String = receiveString.Substring(10 + (cnt * 5), 4).Trim()
                Me.m_ADValue.Read.Ch(cnt) = CInt("&H" + chvalue)
            Next cnt

            Return ModuleBase.SdmErrorNumber.Success


        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "Exec Function"

    '＜データログクリア＞
    'Return
    '  0  ：正常
    'ModuleBase.SdmErrorNumber.PacketError  ：　パケットエラー
    'ModuleBase.SdmErrorNumber.ReceiveTimeout ：　受信タイムアウト
    'ModuleBase.SdmErrorNumber.DataError  ：　データエラー
    'ModuleBase.SdmErrorNumber.OtherThanTheAbove  ：その他
    Public Overrides Function DataLogClearExec() As Integer

        Try

            ' Complete starts False, so it ends True only when this call's reply begins with
            ' ChrW(6).
            Me.m_DataLogClear.Complete = False

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "XC"
            Dim commandKind As String = "W"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            If (receiveString.Substring(10, 1) = ChrW(6)) Then
                Me.m_DataLogClear.Complete = True
            End If

            ' Success means only that the exchange finished. Whether the clear took effect is
            ' shown by m_DataLogClear.Complete.
            Return ModuleBase.SdmErrorNumber.Success


        Catch ex As Exception
            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove
        End Try
    End Function

    '＜電源OFF＞
    Public Overrides Function PowerOffWrite() As Integer

        Try

            Me.m_PowerOff.Write = False

            Me.m_CommTimeOut = g_Setting.TimeOutA

            Dim commandCode As String = "RO"
            Dim commandKind As String = "W"
            Dim commandOption As String = ""
            Dim receiveString As String = ""

            Dim length As Integer = _
            Me.MakeCmdStrAndSendCmdStr(commandCode, commandKind, commandOption, _
                                    ChrW(4), receiveString, 10, "02")

            If (length <> 0) Then
                Return length
            End If

            ' m_PowerOff.Write reflects whether the reply started with ChrW(6). The return value
            ' is Success in both branches.
            If receiveString.Substring(10, 1) = ChrW(6) Then
                Me.m_PowerOff.Write = True
            Else
                Me.m_PowerOff.Write = False
            End If

            Return ModuleBase.SdmErrorNumber.Success

        Catch ex As Exception

            Return ModuleBase.SdmErrorNumber.OtherThanTheAbove

        End Try

    End Function

#End Region

#Region "FlashMemoryDumpRead"

    ''' <summary>
    ''' FLASHメモリデータ全てを読み込む
    ''' </summary>
    Private Function GetBinDump(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer) As Integer

        ' mBinDumpPath is stored here because inRecord reads the dump back from this path, not
        ' from a parameter.
        mBinDumpPath = FilePath

        ' The file is opened further down with FileMode.Open, which needs it to exist, and
        ' InitializeBinary receives this path before any page is written.
        Me.InitializeBinary(FilePath, FLASH_SIZE)
        Me.m_CommTimeOut = g_Setting.TimeOutA

        Dim fadr As Long, dpage As String, py As String, dr As String, dm() As Byte


        ' The buffer holds exactly one page of IRDA_GETN bytes and is reused for every page.
        ReDim dm(IRDA_GETN - 1)

        py = "EP"
        Dim RTC As Integer

        ' dpage is declared as String and holds the page number. The arithmetic and Hex below work
        ' on it through conversion.
        dpage = sb
        Dim bw As IO.BinaryWriter
        Dim filehandle As IO.FileStream

        Do
            ' Each page is written at its own offset. With IRDA_GETN of 64, page 26 lands at byte
            ' 1664.
            fadr = IRDA_GETN * dpage
            ' The page number is sent as four upper-case hex digits, so page 26 becomes "001A".
            dr = Right("0000" & Hex(dpage), 4)
            RTC = SendStrReceiveBin(py, "R", dr, ChrW(4), dm, IRDA_GETN)
            ' A failed page read returns its code at once. Pages before it are already in the
            ' file.
            If RTC <> 0 Then Return RTC
            ' The file is reopened for each page, and closing the writer releases it before the
            ' next request.
            filehandle = New IO.FileStream(FilePath, IO.FileMode.Open)
            bw = New IO.BinaryWriter(filehandle, System.Text.Encoding.ASCII)
            bw.Seek(fadr, IO.SeekOrigin.Begin)
            bw.Write(dm)
            bw.Close()
            dpage += 1

            ' eb is inclusive: with sb = 0 and eb = 2, pages 0, 1 and 2 are read.
            If dpage > eb Then Exit Do
        Loop

        Return 0

    End Function

    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' The last page is FLASH_SIZE \ IRDA_GETN - 1 by integer division, so only whole pages are
        ' read. With FLASH_SIZE 65536 and IRDA_GETN 64, pages 0 to 1023 are read.
        Return GetBinDump(FilePath, 0, CInt(FLASH_SIZE \ IRDA_GETN) - 1)
    End Function

    ''' <summary>
    ''' FLASHメモリデータ全てを読み込む（レコード単位）
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean

        ' This variant writes into an existing file and does not set mBinDumpPath. The record
        ' check reads mBinDumpPath, so FilePath must be the path last given to GetBinDump for the
        ' check to see the page just written.
        Me.m_CommTimeOut = g_Setting.TimeOutA

        Dim fadr As Long, dpage As String, py As String, dr As String, dm() As Byte
        ReDim dm(IRDA_GETN - 1)
        py = "EP"
        Dim RTC As Integer
        dpage = sb
        Dim bw As IO.BinaryWriter
        Dim filehandle As IO.FileStream
        Do
            fadr = IRDA_GETN * dpage
            dr = Right("0000" & Hex(dpage), 4)

            RTC = SendStrReceiveBin(py, "R", dr, ChrW(4), dm, IRDA_GETN)
            ' Any non-zero RTC leaves the loop through this line, returning the Boolean RTC <> 0
            ' with earlier pages already written.
            If RTC <> 0 Then Return (RTC <> 0)
            filehandle = New IO.FileStream(FilePath, IO.FileMode.Open)
            bw = New IO.BinaryWriter(filehandle, System.Text.Encoding.ASCII)
            bw.Seek(fadr, IO.SeekOrigin.Begin)
            bw.Write(dm)
            bw.Close()

            ' A recsize of 0, the default, is False here, so the dump runs through page eb with no
            ' record check.
            If (recsize) Then
                ' The dump continues only while the page just written is all data (result 2). A
                ' page with any blank record, giving 1 or 3, stops it after that page.
                If (inRecord(fadr, recsize, True) <> 2) Then
                    Exit Do
                End If
            End If

            dpage += 1

            If dpage > eb Then Exit Do
        Loop

        Return True

    End Function

    ''' <summary>
    ''' 1ページ分のFLASHメモリデータのレコード状態を調べる
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal [break] As Boolean = False) As Integer

        Dim blankFound As Integer
        Dim buffer() As Byte
        Dim hasData As Boolean
        Dim fileNumber As Integer = FreeFile()

        fileNumber = FreeFile()
        ' The page is read back from the file on disk, so it reflects whatever was last written at
        ' this address.
        FileOpen(fileNumber, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        buffer = getFlashDump(fileNumber, address, IRDA_GETN)
        Dim j As Integer, dataFound As Integer, i As Integer
        FileClose(fileNumber)

        blankFound = 0
        dataFound = 0

        ' recsize must be greater than zero and, when shorter than the page, divide IRDA_GETN. A
        ' record longer than the page (128-byte calibration records, 64-byte pages) is checked
        ' over the page alone.
        For i = 0 To IRDA_GETN - 1 Step recsize

            ' A record counts as data when any of its bytes differs from &HFF. Only records made
            ' entirely of &HFF bytes count as blank.
            hasData = False
            For j = 0 To Math.Min(recsize, IRDA_GETN) - 1
                If buffer(i + j) <> &HFF Then
                    hasData = True
                    Exit For
                End If
            Next

            If Not hasData Then
                blankFound = 1
                ' With break set, scanning stops at the first blank record. For example, with
                ' 16-byte records the pattern data, data, blank stops at offset 32 and returns 3.
                If [break] Then
                    Exit For
                End If
            Else
                dataFound = 1
            End If

            ' Without break, scanning ends as soon as both kinds have been seen, because later
            ' records cannot change the result.
            If blankFound = 1 And dataFound = 1 Then
                Exit For
            End If

        Next

        ' The result encodes both flags: 1 means blank records only, 2 means every checked record
        ' holds data, and 3 means both were found.
        Return dataFound * 2 + blankFound

    End Function

#End Region

End Class
