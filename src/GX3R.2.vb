' Reads and writes a gas detector's gas table and alarm settings through text commands. Each
' method sets the timeout, sends one command through MakeCmdStrAndSendCmdStr, and parses fixed
' offsets of the reply starting at character 10. GasTable fills LIData entry by entry through
' ReadGasTable, and AllGasIndexWrite then copies the entry chosen for each sensor into the
' per-sensor name, full scale, digit, point, unit and type arrays. The alarm read and write
' methods convert values using m_Point.Read.Point, so the point positions must be loaded before
' those methods run. Failures come back as the nonzero send status, -5 for a write the device
' never echoed, or -9 for any exception.
Partial Public Class GX3R
    Inherits BaseDevice

    'ガステーブル


    Public Function AllGasIndexWrite(ByVal dat As String) As Integer
        Try
            ' ReDim without Preserve drops old contents, so each call starts with empty arrays of
            ' SensorCmdCount elements, indexes 0 to SensorCmdCount - 1.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)    'センサー対応のガス名称(3文字)
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)    'センサー対応の単位
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)    'センサー対応のフルスケール
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)    '小数点位置

            m_CommTimeOut = g_Setting.TimeOutA

            'ガスインデックス 書き込み
            Dim ret As Integer
            Dim cmd As String = "GJ"
            Dim sub_cmd As String = "W"
            Dim cmd_param As String = dat
            Dim recvstr As String = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")

            If ret <> 0 Then Return ret

            'センサー数分処理をループする
            Dim i As Integer
            For i = 1 To SensorCmdCount
                'メーカーでのガス番号を求める
                Dim index As String = recvstr.Substring(10 + (i - 1) * 3, 2)
                Dim num As Integer = CInt("&H" & index)

                'センサー番号と対接するガス番号のテーブルを作成
                m_TableNo(i - 1) = num

                'メーカーテーブルから取得する。ガス名称(3文字)
                m_AllGasData.Read.GasName3(i - 1) = LIData(i - 1, num).Name3

                '     取得する。ガス名称
                m_AllGasData.Read.GasName(i - 1) = LIData(i - 1, num).Name

                '     取得する。フルスケール
                m_AllGasData.Read.FullScale(i - 1) = LIData(i - 1, num).FullScale

                '     取得する。小数点位置
                m_AllGasData.Read.Digit(i - 1) = LIData(i - 1, num).Digit

                m_Point.Read.Point(i - 1) = LIData(i - 1, num).Point
                '     取得する。単位
                m_AllGasData.Read.Unit(i - 1) = LIData(i - 1, num).Unit

                ' Gas number 0, or a name of ten asterisks (the name ReadGasTable stores for such
                ' an entry), marks an unused sensor, and every field for it is overwritten with
                ' the fixed placeholder values below.
                If num = 0 Or AllGasData.Read.GasName(i - 1) = "**********" Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.GasName3(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101.0F
                    m_AllGasData.Read.Digit(i - 1) = -101.0F
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101.0F
                    m_digit.Read.Data(i - 1) = -101.0F
                    m_unit.Read.Data(i - 1) = CStr(0)
                    ' Unused sensors get type -100, which is outside the SensorTypes choices set
                    ' in the other branch.
                    m_SensorType.Read.Type(i - 1) = -100
                Else
                    'ガス組合せ設定　現在はセンサーのまま
                    m_GasCombination.Read.Sensor(i - 1) = i
                    '     取得する。ガス名称
                    m_name.Read.Data(i - 1) = LIData(i - 1, num).Name
                    '     取得する。フルスケール
                    m_FullScale.Read.Data(i - 1) = LIData(i - 1, num).FullScale
                    '     取得する。小数点位置
                    m_digit.Read.Data(i - 1) = LIData(i - 1, num).Digit
                    '     取得する。単位
                    m_unit.Read.Data(i - 1) = CStr(g_ClsOther.StrUnitCode(LIData(i - 1, num).Unit.Trim()))

                    ' The type depends only on position: the first sensor is O2, the second is
                    ' Canister, and every later sensor is Gas, whatever gas number it holds.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = SensorTypes.O2
                        Case 1
                            m_SensorType.Read.Type(i - 1) = SensorTypes.Canister
                        Case Else
                            m_SensorType.Read.Type(i - 1) = SensorTypes.Gas
                    End Select
                End If

            Next i

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads one gas table entry for the sensor in Gas at position Index and stores the parsed
    ''' fields in LIData(Gas, Index). Returns 0, the send status, or -9 after logging any exception.
    ''' </summary>
    Friend Function ReadGasTable(ByVal Gas As Integer, ByVal Index As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim ret As Integer
            Dim cmd As String = "LI"
            Dim sub_cmd As String = "R"
            ' Both numbers are sent as two-digit uppercase hex joined by a comma, so Gas 1 and
            ' Index 26 give "01,1A".
            Dim cmdparam As String = Hex(Gas).PadLeft(2, "0"c) & "," & Hex(Index).PadLeft(2, "0"c)
            Dim recvstr As String = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmdparam, ChrW(4), recvstr, 10, "02")
            If (ret <> 0) Then Return ret
            'recvstrの中身 0 Gas番号１Byte(16進数) , 1 Index番号１Byte(16進数) , 2 ガス名(3文字) , 3 ガス名(10文字) , 4 フルスケール(5文字または8文字) , 5 小数点位置(1文字) , 6 単位(4文字) , 7 警報1(8文字) , 8 警報2(8文字) , 9 警報3(8文字) , 10 警報4(8文字) , 11 警報5(8文字) , 12 警報6(8文字) , 13 警報1の下限(8文字) , 14 警報1の上限(8文字) , 15 警報4の下限(8文字) , 16 警報4の上限(8文字) , 17 警報5の下限(8文字) , 18 警報5の上限(8文字) , 19 基準ガス下限(8文字) , 20 基準ガス上限(8文字)

            Dim StrTmp() As String = Split(recvstr.Substring(10), ",")
            ' The entry is stored under the numbers echoed in the reply, not the ones passed in,
            ' so the reply decides which LIData slot is written.
            Gas = CInt("&H" & StrTmp(0))
            Index = CInt("&H" & StrTmp(1))
            LIData(Gas, Index).Name3 = StrTmp(2)
            LIData(Gas, Index).Name = Trim(StrTmp(3))
            ' A name of ten asterisks means the reply holds no gas for this slot. Every numeric
            ' field then gets a fixed marker: -101 for scale, digit, point, unit and limits, and
            ' -121 for the six alarm values.
            If (StrTmp(3) = "**********") Then
                LIData(Gas, Index).FullScale = -101.0F
                LIData(Gas, Index).Digit = -101.0F
                LIData(Gas, Index).Point = -101
                LIData(Gas, Index).Unit = CStr(-101)
                LIData(Gas, Index).Warn = -121.0F
                LIData(Gas, Index).Alarm = -121.0F
                LIData(Gas, Index).AlarmH = -121.0F
                LIData(Gas, Index).Stel = -121.0F
                LIData(Gas, Index).Twa = -121.0F
                LIData(Gas, Index).AutoCal = -121.0F
                LIData(Gas, Index).AlarmLoLimit = -101.0F
                LIData(Gas, Index).AlarmHiLimit = -101.0F
                LIData(Gas, Index).StelLoLimit = -101.0F
                LIData(Gas, Index).StelHiLimit = -101.0F
                LIData(Gas, Index).TWALoLimit = -101.0F
                LIData(Gas, Index).TWAHiLimit = -101.0F
                LIData(Gas, Index).CalLoLimit = -101.0F
                LIData(Gas, Index).CalHiLimit = -101.0F
            Else
                LIData(Gas, Index).FullScale = CSngComma(StrTmp(4))
                LIData(Gas, Index).Digit = CSngComma(StrTmp(5))
                ' Digit keeps the parsed number, while Point gets the position that CheckPointPos
                ' computes from the same field.
                LIData(Gas, Index).Point = g_ClsOther.CheckPointPos(StrTmp(5))
                LIData(Gas, Index).Unit = Trim(StrTmp(6))
                LIData(Gas, Index).Warn = CheckToGasValue(StrTmp(7))
                ' CheckToGasValue returns -101 for some fields. Each alarm value turns that into
                ' -121, so alarm values always use the same marker as the no-gas branch.
                If LIData(Gas, Index).Warn = -101.0F Then LIData(Gas, Index).Warn = -121.0F
                LIData(Gas, Index).Alarm = CheckToGasValue(StrTmp(8))
                If LIData(Gas, Index).Alarm = -101.0F Then LIData(Gas, Index).Alarm = -121.0F
                LIData(Gas, Index).AlarmH = CheckToGasValue(StrTmp(9))
                If LIData(Gas, Index).AlarmH = -101.0F Then LIData(Gas, Index).AlarmH = -121.0F
                LIData(Gas, Index).Stel = CheckToGasValue(StrTmp(10))
                If LIData(Gas, Index).Stel = -101.0F Then LIData(Gas, Index).Stel = -121.0F
                LIData(Gas, Index).Twa = CheckToGasValue(StrTmp(11))
                If LIData(Gas, Index).Twa = -101.0F Then LIData(Gas, Index).Twa = -121.0F
                LIData(Gas, Index).AutoCal = CheckToGasValue(StrTmp(12))
                If LIData(Gas, Index).AutoCal = -101.0F Then LIData(Gas, Index).AutoCal = -121.0F

                ' A limit field of eight asterisks is stored as -101 instead of being parsed,
                ' because CSngComma is not given the asterisk text.
                If (StrTmp(13) = "********") Then
                    LIData(Gas, Index).AlarmLoLimit = -101.0F
                Else
                    LIData(Gas, Index).AlarmLoLimit = CSngComma(StrTmp(13))
                End If

                If (StrTmp(14) = "********") Then
                    LIData(Gas, Index).AlarmHiLimit = -101.0F
                Else
                    LIData(Gas, Index).AlarmHiLimit = CSngComma(StrTmp(14))
                End If

                If (StrTmp(15) = "********") Then
                    LIData(Gas, Index).StelLoLimit = -101.0F
                Else
                    LIData(Gas, Index).StelLoLimit = CSngComma(StrTmp(15))
                End If

                If (StrTmp(16) = "********") Then
                    LIData(Gas, Index).StelHiLimit = -101.0F
                Else
                    LIData(Gas, Index).StelHiLimit = CSngComma(StrTmp(16))
                End If

                If (StrTmp(17) = "********") Then
                    LIData(Gas, Index).TWALoLimit = -101.0F
                Else
                    LIData(Gas, Index).TWALoLimit = CSngComma(StrTmp(17))
                End If

                If (StrTmp(18) = "********") Then
                    LIData(Gas, Index).TWAHiLimit = -101.0F
                Else
                    LIData(Gas, Index).TWAHiLimit = CSngComma(StrTmp(18))
                End If

                ' The two calibration limits are parsed with no asterisk check, so a non-numeric
                ' field here throws and the method returns -9.
                LIData(Gas, Index).CalLoLimit = CSngComma(StrTmp(19))
                LIData(Gas, Index).CalHiLimit = CSngComma(StrTmp(20))
            End If

            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Loads LIData for every sensor from 0 to SensorCount - 1, with entries 1 to 29 for each.
    ''' Entry 0 is never read here.
    ''' </summary>
    Friend Function GasTable() As Integer
        Dim i As Integer
        Dim ret As Integer
        For i = 0 To SensorCount - 1
            'j : 1～29
            Dim j As Integer
            For j = 1 To 29
                ret = ReadGasTable(i, j)
                ' When an entry fails, the cradle connection is checked. Reading goes on only if
                ' that check returns 0 and does not report "NOTUSED". Otherwise the remaining
                ' entries are skipped.
                If ret <> 0 Then
                    ret = Cradle.DeviceConnectionConfirmRead()
                    If Not (ret = 0 AndAlso Cradle.DeviceConnectionConfirm.Read <> "NOTUSED") Then
                        Exit Function
                    End If
                End If
            Next
        Next
        ' ret holds the status of the last call made, which is the connection check when the last
        ' entry failed.
        Return ret
    End Function

    ''' <summary>
    ''' Exposes the table number last set by ReadHcTableNo or WriteHcTableNo.
    ''' </summary>
    Friend ReadOnly Property HcTableNo() As Integer
        Get
            Return m_HcTableNo
        End Get
    End Property

    ''' <summary>
    ''' Reads the isobutane index value for one table position into LP_IsobutaneNO(Index). Index is
    ''' sent as two hex digits.
    ''' </summary>
    Friend Function ReadIsobutaneNO(ByVal Index As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim ret As Integer
            'CMD:LP, SubCMD:G ,  イソブタンガスのインデックスNO 　読み込み
            Dim cmd As String = "LP"
            Dim sub_cmd As String = "G"
            Dim cmd_param As String = Hex(Index).PadLeft(2, "0"c)
            Dim recvstr As String = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            ' Only the single hex digit at offset 13 is used, so the stored value is 0 to 15. For
            ' example, "A" gives 10.
            LP_IsobutaneNO(Index) = CInt("&H" & recvstr.Substring(13, 1))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Reads positions 1 to 29 in order without stopping on a failure. The return value is only the
    ''' last read's status, so earlier failures are not reported.
    ''' </summary>
    Friend Function IsobutaneTable() As Integer
        Dim ret As Integer
        For i As Integer = 1 To 29
            ret = ReadIsobutaneNO(i)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Reads the table number with no parameters and caches it in m_HcTableNo for HcTableNo.
    ''' </summary>
    Friend Function ReadHcTableNo() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim ret As Integer
            'CMD:LP, SubCMD:R  ,  HC-SENSOR LIテーブルNO 読み込み
            Dim cmd As String = "LP"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            ' The table number is the two hex digits at offset 10 of the reply.
            m_HcTableNo = CInt("&H" & recvstr.Substring(10, 2))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends dat as hex, then caches the number the device sends back, not dat itself.
    ''' </summary>
    Friend Function WriteHcTableNo(ByVal dat As Integer) As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim ret As Integer
            'CMD:LP, SubCMD:W  ,  HC-SENSOR LIテーブルNO 書き込み
            Dim cmd As String = "LP"
            Dim sub_cmd As String = "W"
            ' PadLeft only adds digits, so values above 255 produce three or more hex digits. For
            ' example, 256 gives "100".
            Dim cmd_param As String = Hex(dat).PadLeft(2, "0"c)
            Dim recvstr As String = ""
            ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            m_HcTableNo = CInt("&H" & recvstr.Substring(10, 2))
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads each sensor's first alarm value from an A1 reply. Each value is eight characters wide
    ''' and fields repeat every nine characters from offset 10, so sensor 3 is read from
    ''' Substring(28, 8).
    ''' </summary>
    Public Overrides Function FirstAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A1"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                ' Text becomes a number using the sensor's decimal point position from m_Point,
                ' which AllGasIndexWrite sets. Without it, the same digits would scale
                ' differently.
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes one first alarm value per sensor, checks that the device echoes it, and then
    ''' refreshes m_FirstAlarm from the echo. sensorValue must hold at least SensorCmdCount
    ''' elements, or the exception path returns -9.
    ''' </summary>
    Public Overrides Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A1"
            Dim sub_cmd As String = "W"
            Dim cmd_param As String = ""
            Dim delim As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Each value is formatted to eight characters with that sensor's point position,
                ' and the values are joined by commas. This matches the nine-character stride used
                ' when parsing the reply.
                Dim val As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                cmd_param = cmd_param & delim & val
                delim = ","
            Next
            Dim recvstr As String = ""
            Dim ret As Integer
            Dim retryCount As Integer = 1
            ' The command is resent until the echoed parameters at offset 10 match exactly what
            ' was sent. retryCount starts at 1 and is tested after each mismatch, so with MaxRetry
            ' 2 the command is sent three times before -5 is returned.
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
                ' A send failure ends the loop at once with its own status, with no retry.
                If ret <> 0 Then Return ret
                If cmd_param = recvstr.Substring(10, cmd_param.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            ' The stored values are parsed from the echoed reply, not from sensorValue, so they
            ' reflect what the device holds after formatting.
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_FirstAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads each sensor's second alarm value from an A2 reply into m_SecondAlarm. It uses the same
    ''' nine-character stride and point-based conversion as the first alarm read.
    ''' </summary>
    Public Overrides Function SecondAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A2"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends all sensors' second alarm values as one comma-separated A2 write. It resends up to
    ''' MaxRetry extra times until the echo matches and returns -5 if it never does.
    ''' </summary>
    Public Overrides Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A2"
            Dim sub_cmd As String = "W"
            Dim cmd_param As String = ""
            Dim delim As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim val As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                cmd_param = cmd_param & delim & val
                delim = ","
            Next
            Dim recvstr As String = ""
            Dim ret As Integer
            Dim retryCount As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
                If ret <> 0 Then Return ret
                ' A reply shorter than offset 10 plus the parameter length makes Substring throw,
                ' which returns -9 instead of retrying.
                If cmd_param = recvstr.Substring(10, cmd_param.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            ' m_SecondAlarm is updated only after a matching echo, so a failed write leaves the
            ' previous values in place.
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_SecondAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Exposes the third alarm values that ThirdAlarmRead and ThirdAlarmWrite store.
    ''' </summary>
    Public ReadOnly Property ThirdAlarm() As StructureCommandResponse2
        Get
            Return m_ThirdAlarm
        End Get
    End Property
    ''' <summary>
    ''' Reads each sensor's third alarm value from an A3 reply into m_ThirdAlarm, eight characters
    ''' per sensor at offset 10 + (i - 1) * 9.
    ''' </summary>
    Public Function ThirdAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A3"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_ThirdAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes all sensors' third alarm values with A3 and follows the same echo check, retry count
    ''' and -5 result as the other alarm writes.
    ''' </summary>
    Public Function ThirdAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "A3"
            Dim sub_cmd As String = "W"
            Dim cmd_param As String = ""
            Dim delim As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' The point position is read from m_Point by zero-based sensor index, the same
                ' index used for sensorValue.
                Dim val As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                cmd_param = cmd_param & delim & val
                delim = ","
            Next
            Dim recvstr As String = ""
            Dim ret As Integer
            Dim retryCount As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
                If ret <> 0 Then Return ret
                If cmd_param = recvstr.Substring(10, cmd_param.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                ' Values are parsed back from the device echo, so the same text yields the same
                ' number as in ThirdAlarmRead.
                m_ThirdAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads each sensor's STEL alarm value from an AS reply into m_STELAlarm. Returns 0, the send
    ''' status, or -9 if parsing throws.
    ''' </summary>
    Public Overrides Function STELAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AS"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next
            Return 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Writes every sensor's STEL alarm value in one AS command. It retries until the echoed
    ''' parameters match and returns -5 after MaxRetry + 1 mismatched replies.
    ''' </summary>
    Public Overrides Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AS"
            Dim sub_cmd As String = "W"
            Dim cmd_param As String = ""
            Dim delim As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                Dim val As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                cmd_param = cmd_param & delim & val
                delim = ","
            Next
            Dim recvstr As String = ""
            Dim ret As Integer
            Dim retryCount As Integer = 1
            Do
                ret = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
                If ret <> 0 Then Return ret
                ' The comparison is an exact string match, so any difference in padding or
                ' formatting in the echo counts as a mismatch and triggers a resend.
                If cmd_param = recvstr.Substring(10, cmd_param.Length) Then Exit Do
                If retryCount > g_Setting.MaxRetry Then Return -5
                retryCount += 1
            Loop

            ' m_STELAlarm is refreshed from the echoed fields at the nine-character stride, using
            ' each sensor's point position.
            For i As Integer = 1 To SensorCmdCount
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_STELAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads each sensor's TWA alarm value from an AW reply into m_TWAAlarm, converting the
    ''' eight-character fields with each sensor's point position.
    ''' </summary>
    Public Overrides Function TWAAlarmRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "AW"
            Dim sub_cmd As String = "R"
            Dim cmd_param As String = ""
            Dim recvstr As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, sub_cmd, cmd_param, ChrW(4), recvstr, 10, "02")
            If ret <> 0 Then Return ret
            For i As Integer = 1 To SensorCmdCount
                ' Sensor 1's field starts at offset 10 and each later sensor starts nine
                ' characters further on, so the reply must hold at least 10 + SensorCmdCount * 9 -
                ' 1 characters.
                Dim str As String = recvstr.Substring(10 + (i - 1) * 9, 8).Trim()
                m_TWAAlarm.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, str, m_Point.Read.Point(i - 1))
            Next
            Return 0

        Catch ex As Exception
            ' Any exception, including a reply too short for these Substring calls or a value that
            ' fails to convert, returns -9, and nothing is logged here.
            Return -9
        End Try
    End Function

End Class
