' Implements the CX2 device's alarm, calibration, gas-setting, language, ROM, battery and A/D
' commands as overrides of BaseDevice. Each method wraps one exchange through
' MakeCmdStrAndSendCmdStr. Every method first sets m_CommTimeOut from g_Setting.TimeOutA and sends
' a two-letter command with a mode letter. It then reads the reply string left in flag at fixed
' character offsets, mostly starting at offset 10. Parsed values go into shared Read or Write
' structures, and the scaling in TWAAlarmWrite and the AutoCAL methods uses the decimal points
' held in m_Point.Read.Point, which AllGasDataRead and AllGasDataWrite fill from the device. A
' non-zero send result is passed back unchanged, a write whose echo never matches gives -5, and
' any exception gives -9.
Imports System.IO.Ports

Partial Public Class CX2
    Inherits BaseDevice


    ''************************************************************************************************
    ''Name:			TWAAlarmWrite
    ''Parameter:	sensorValue()
    ''							Single
    ''Description:	TWA超标浓度值比较点写入，数据未归一化，需要在函数实现归一化
    ''Return:			0									OK
    ''							-5								写入再读回比较不一样
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        ' Writes one TWA alarm value per sensor as a comma-separated list and repeats the send
        ' until the device echoes the same text. It then stores the echoed values, rescaled by
        ' each sensor's decimal point, in m_TWAAlarm.Read. sensorValue must hold at least
        ' SensorCmdCount entries, or the index fault is caught and -9 is returned.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "AW"
            Dim strMode As String = "W"
            Dim strData, strDelimiter As String
            Dim tempStr As String
            Dim i, result As Integer

            strData = ""
            strDelimiter = ""

            ' Each value is formatted with its own sensor's decimal point from m_Point.Read.Point.
            ' The delimiter starts empty, so the list has no leading comma; two sensors give
            ' "field1,field2".
            For k As Integer = 0 To SensorCmdCount - 1
                tempStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(k%), m_Point.Read.Point(k%))
                strData += strDelimiter & tempStr
                strDelimiter = ","
            Next

            Dim flag As String = ""

            'write again read back and redo if necessary
            i = 1
            ' i counts attempts, and -5 is returned once i passes MaxRetry. With MaxRetry = 3 the
            ' command is sent at most four times (i = 1 to 4). A transport error ends the loop at
            ' once with its own code instead of retrying.
            Do
                result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
                If result <> 0 Then Return result
                ' The echoed data is expected at offset 10 of the reply. A reply shorter than 10
                ' plus the data length makes Substring throw, which ends as -9.
                If strData = flag.Substring(10, strData.Length) Then Exit Do
                If g_Setting.MaxRetry < i Then Return -5 ' 读次数超过默认值
                i += 1
            Loop

            ' Each echoed field is taken as 4 characters on a stride of 5 (4 plus a comma), so
            ' sensor 2 is at offsets 15 to 18. The text gets the Visual Basic hex-literal prefix
            ' "&H" before CheckToGasValuePoint converts it with that sensor's decimal point.
            For j As Integer = 1 To SensorCmdCount                  '读回的信息比较
                Dim tempStr1 As String = ("&H" & flag.Substring(10 + (j% - 1) * 5, 4))
                Me.m_TWAAlarm.Read.SensorValue(j% - 1) = g_ClsOther.CheckToGasValuePoint(tempStr1, m_Point.Read.Point(j% - 1))
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			ZeroCalibrationRead
    ''Parameter:	无
    ''Description:	信号零点值读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function ZeroCalibrationRead() As Integer
        ' Reads the stored zero-point signal values, which the reply carries as hexadecimal text;
        ' the values are kept raw, without decimal-point scaling.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "SZ"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer
            Dim tempstr As String

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示读取不成功

            ' Exactly three fields are parsed whatever SensorCmdCount is. Each field is 4
            ' characters on a stride of 9 from offset 10, so field 2 sits at offsets 19 to 22, and
            ' "01F4" converts through CInt("&H01F4") to 500.
            For i = 1 To 3
                tempstr = flag.Substring(10 + (i - 1) * 9, 4).Trim
                ' A field of asterisks is stored as -100 instead of a number. Any other text that
                ' is not valid hex makes CInt throw, and the method returns -9.
                If tempstr = "****" Then
                    m_ZeroCalibration.Read.SensorValue(i - 1) = -100
                Else
                    m_ZeroCalibration.Read.SensorValue(i - 1) = CInt("&H" & tempstr)
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			ZeroCalibrationWrite
    ''Parameter:	无
    ''Description:	执行信号零点调整
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function ZeroCalibrationWrite() As Integer
        ' Triggers the zero-point adjustment with no data. Only the send result is used; the reply
        ' text is not inspected.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "SZ"
            Dim strMode As String = "E"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示写入与比较不成功
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function


    ''************************************************************************************************
    ''Name:			ZeroCalibrationCheck
    ''Parameter:	无
    ''Description:	信号零点检测
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function ZeroCalibrationCheck() As Integer
        ' Reads one status character per sensor starting at offset 10 and stores the result in
        ' m_ZeroCalibration.Write.SensorIsOK.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "SZ"
            Dim strMode As String = "C"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示读取不成功

            For i = 1 To SensorCmdCount
                ' The mapping is inverted: "1" stores 0 and "0" stores 1. Any other character
                ' leaves that sensor's previous entry unchanged.
                If flag.Substring(10 + (i - 1), 1) = "1" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf flag.Substring(10 + (i - 1), 1) = "0" Then
                    m_ZeroCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			GasCalibrationRead
    ''Parameter:	无
    ''Description:	校准值读取
    ''Return:			0								OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function GasCalibrationRead() As Integer
        ' Sends the same S1 read as AutoCALDensityRead but parses the reply differently, keeping
        ' raw hex calibration values in m_GasCalibration.Read.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "S1"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer
            Dim tempstr As String

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示读取不成功

            ' ChrW(6) is the ASCII ACK control character. When ACK sits at offset 10, no values
            ' are parsed, the stored array keeps its old contents, and 0 is still returned.
            If flag.Substring(10, 1) <> ChrW(6) Then
                For i = 1 To SensorCmdCount
                    ' Fields start at offset 15, 4 characters on a stride of 9, so sensor 2 is at
                    ' offsets 24 to 27. Asterisks become -100; otherwise CInt converts the hex
                    ' text.
                    tempstr = flag.Substring(15 + (i - 1) * 9, 4).Trim
                    If tempstr = "****" Then
                        m_GasCalibration.Read.SensorValue(i - 1) = -100
                    Else
                        m_GasCalibration.Read.SensorValue(i - 1) = CInt("&H" & tempstr)
                    End If
                Next
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			GasCalibrationWrite
    ''Parameter:	isExec()
    ''							Boolean
    ''Description:	执行所有通道校准调整
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function GasCalibrationWrite(ByVal isExec As Boolean()) As Integer
        ' Asks the device to run gas calibration on the sensors selected in isExec; the reply is
        ' not inspected beyond the send result.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "S1"
            Dim strMode As String = "E"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer

            ' Each flag is turned into text by Bool2OneZero and appended in sensor order with no
            ' delimiter. isExec needs at least SensorCmdCount entries, or the index fault ends as
            ' -9.
            For i = 0 To SensorCmdCount - 1
                strData += g_ClsStringHandler.Bool2OneZero(isExec(i))
            Next

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示写入与比较不成功
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			GasCalibrationCheck
    ''Parameter:	无
    ''Description:	校准检测
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function GasCalibrationCheck() As Integer
        ' Uses the same one-character-per-sensor layout and inverted mapping as
        ' ZeroCalibrationCheck, but for the S1 check command. Results go to
        ' m_GasCalibration.Write.SensorIsOK.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "S1"
            Dim strMode As String = "C"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            For i = 1 To SensorCmdCount
                If flag.Substring(10 + (i - 1), 1) = "1" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 0
                ElseIf flag.Substring(10 + (i - 1), 1) = "0" Then
                    m_GasCalibration.Write.SensorIsOK(i - 1) = 1
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			AutoCALDensityRead
    ''Parameter:	无
    ''Description:	标气浓度检测值读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function AutoCALDensityRead() As Integer
        ' Reads the calibration-gas concentration for each sensor and scales it with that sensor's
        ' decimal point from m_Point.Read.Point.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "S1"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer
            Dim tempstr As String

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示读取不成功

            ' Fields are 4 characters on a stride of 10 from offset 10, so sensor 2 starts at
            ' offset 20. The text is prefixed with "&H" before CheckToGasValuePoint converts it.
            For i = 1 To SensorCmdCount
                tempstr = "&H" & flag.Substring(10 + (i - 1) * 10, 4)
                If tempstr = "*****" Then  '可以根据返回值是否*来判断传感病未安装
                    m_AutoCALDensity.Read.SensorValue(i - 1) = -100
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(tempstr, m_Point.Read.Point(i - 1))
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			AutoCALDensityWrite
    ''Parameter:	Single(NOT INT OR DECIMAL)
    ''							sensorValue
    ''Description:	标气浓度检测值写入，数据未归一化，需要在函数实现归一化
    ''Return:			0									OK
    ''							-5								写入再读回比较不一样
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
        ' Writes calibration-gas concentrations with the S1 command. It follows the same build,
        ' echo-retry and read-back steps as TWAAlarmWrite and stores the results in
        ' m_AutoCALDensity.Read, the same store AutoCALDensityRead fills.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "S1"
            Dim strMode As String = "W"
            Dim strData, strDelimiter As String
            Dim tempStr As String
            Dim i, result As Integer

            strData = ""
            strDelimiter = ""

            '另外一种强制校准方式,只有打***不改变值
            For k As Integer = 0 To SensorCmdCount - 1
                ' -100 is the input sentinel, the same value the read methods store for an
                ' asterisk field. It is compared exactly as a Single, so only an exact -100 is
                ' sent as asterisks.
                If sensorValue(k%) = -100 Then
                    strData += strDelimiter & "*****"
                Else
                    tempStr = g_ClsOther.GasValueAtFormatSendPoint(sensorValue(k%), m_Point.Read.Point(k%))
                    strData += strDelimiter & tempStr
                End If
                strDelimiter = ","
            Next

            Dim flag As String = ""

            'write again read back and redo if necessary
            i = 1
            ' Uses the same retry rule as TWAAlarmWrite: with MaxRetry = 3 there are at most four
            ' sends before -5. The comparison includes any asterisk fields, so the device must
            ' echo them character for character.
            Do
                result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
                If result <> 0 Then Return result
                If strData = flag.Substring(10%, strData.Length) Then Exit Do
                If g_Setting.MaxRetry < i Then Return -5 ' 读次数超过默认值
                i += 1
            Loop

            ' Read-back uses width 4 on a stride of 5 from offset 10. The converted values
            ' overwrite whatever AutoCALDensityRead stored earlier.
            For j As Integer = 1 To SensorCmdCount                  '读回的信息比较
                Dim tempStr1 As String = "&H" & flag.Substring(10 + (j% - 1) * 5, 4).Trim
                If tempStr1 = "*****" Then
                    m_AutoCALDensity.Read.SensorValue(j% - 1) = -100
                Else
                    m_AutoCALDensity.Read.SensorValue(j% - 1) = g_ClsOther.CheckToGasValuePoint(tempStr1, m_Point.Read.Point(j% - 1))
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			DefaultSetWrite
    ''Parameter:	无
    ''Description:	初始设定命令
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function DefaultSetWrite() As Integer
        ' Sends the initial-setting command and reports the outcome through m_DefaultSet.Write.
        ' The flag is cleared first, so a send error or an exception leaves it False.
        Try
            m_DefaultSet.Write = False
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "UX"
            Dim strMode As String = "W"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result '表示写入与比较不成功

            ' Success needs ACK (ChrW(6)) at offset 10. A reply without ACK still returns 0, so
            ' callers must check m_DefaultSet.Write rather than the return code.
            If flag.Substring(10, 1) = ChrW(6) Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			AllGasDataRead
    ''Parameter:	无
    ''Description:	所有传感器信息读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function AllGasDataRead() As Integer
        ' Reads each sensor's gas name, full scale, minimum step and unit. It spreads the results
        ' across m_Point, m_AllGasData, m_GasCombination, m_name, m_FullScale, m_digit, m_unit and
        ' m_SensorType, whose arrays must already hold SensorCmdCount entries.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "GJ"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer
            Dim tempstr As String

            Dim result As Integer = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            For i = 1 To SensorCmdCount
                ' Each sensor record is 18 characters on a stride of 19 from offset 10, so sensor
                ' 2 occupies offsets 29 to 46. Mid is 1-based within a record: name 1-3, full
                ' scale 5-9, step 10-14, unit 15-18.
                tempstr = flag.Substring(10 + (i - 1) * 19, 18)
                ' A record of 18 asterisks marks an empty slot. It gets point 0, name "---", -101
                ' in the numeric fields, combination 0 and type 0.
                If tempstr = "".PadRight(18, "*"c) Then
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
                    ' The decimal point comes from the step field and must be stored before the
                    ' next lines run. The full-scale and step conversions below read
                    ' m_Point.Read.Point back for the same sensor.
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(tempstr, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(tempstr, 1, 3).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 10, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(tempstr, 15, 4).Trim

                    ' Combination holds the 1-based sensor number for a present sensor and 0 for
                    ' an empty slot.
                    m_GasCombination.Read.Sensor(i - 1) = i

                    m_name.Read.Data(i - 1) = Mid(tempstr, 1, 3).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 10, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(tempstr, 15, 4).Trim)

                    ' Only the first two slots get a sensor type: 2 for slot 0 and 1 for slot 1. A
                    ' present sensor in any higher slot keeps its previous type value.
                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = 2
                        Case 1
                            m_SensorType.Read.Type(i - 1) = 1
                    End Select
                End If

            Next

            Return 0

        Catch ex As Exception
            ' Unlike the other methods here, this one logs the exception message and stack trace
            ' before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)

            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			AllGasDataWrite
    ''Parameter:	需要设置的气体NAME及气体名
    ''							string()(未归一化)
    ''							unit()(未归一化)
    ''							fullscale()(未归一化)
    ''Description:	所有传感器的信息设定
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
        ' Sends new gas settings and then rebuilds the local tables from the device's reply, using
        ' the same record layout and fan-out as AllGasDataRead.
        Try
            ' ReDim without Preserve resets these four arrays to SensorCmdCount default entries. A
            ' failed send therefore leaves them cleared rather than holding old values.
            ReDim m_AllGasData.Read.GasName(SensorCmdCount - 1)  '重定义数组
            ReDim m_AllGasData.Read.Unit(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.FullScale(SensorCmdCount - 1)
            ReDim m_AllGasData.Read.Digit(SensorCmdCount - 1)

            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "GJ"
            Dim strMode As String = "W"
            ' The two-character prefix is "0" for an asterisk-named gas and "1" otherwise, for
            ' slots 0 and 1 only; gas = {"CO", "****"} gives "10". gas must have at least two
            ' entries.
            Dim strData As String = IIf(gas(0) = "****", "0", "1") & IIf(gas(1) = "****", "0", "1")
            Dim strDelimiter As String = ","
            Dim tempstr As String
            Dim flag As String = ""
            Dim i, result As Integer

            ' Each record is a comma, then the name padded right to 4, full scale and step padded
            ' left to 5, and the unit padded right to 4: 18 characters of fields. The record count
            ' follows gas.GetUpperBound, not SensorCmdCount, and unit, fullscale and digit need as
            ' many entries as gas.
            For i = 0 To gas.GetUpperBound(0)
                strData += strDelimiter & gas(i).PadRight(4)        '气体名称(3bytes)
                strData += fullscale(i).PadLeft(5)                  '测定量程(5bytes)
                strData += digit(i).PadLeft(5)                      '最小单位量(5bytes)
                strData += unit(i).PadRight(4)                      '测定单位(4bytes)
                strDelimiter = ","
            Next

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            For i = 1 To SensorCmdCount
                ' Reply records start at offset 13 instead of 10. They use the same 18-character
                ' record on a stride of 19, with the same field positions and empty-slot markers
                ' as AllGasDataRead.
                tempstr = flag.Substring(13 + (i - 1) * 19, 18)
                If tempstr = "".PadRight(18, "*"c) Then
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
                    m_Point.Read.Point(i - 1) = g_ClsOther.CheckPointPos(Mid(tempstr, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = Mid(tempstr, 1, 3).Trim
                    m_AllGasData.Read.FullScale(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 10, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = Mid(tempstr, 15, 4).Trim

                    m_GasCombination.Read.Sensor(i - 1) = i

                    m_name.Read.Data(i - 1) = Mid(tempstr, 1, 3).Trim
                    m_FullScale.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = g_ClsOther.CheckToGasValuePoint(True, Mid(tempstr, 10, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = g_ClsOther.StrUnitCode(Mid(tempstr, 15, 4).Trim)

                    Select Case i - 1
                        Case 0
                            m_SensorType.Read.Type(i - 1) = 2
                        Case 1
                            m_SensorType.Read.Type(i - 1) = 1
                    End Select
                End If
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			ADValueRead
    ''Parameter:	无
    ''Description:	AD值读取(一般值与检测值)
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function ADValueRead() As Integer
        ' Reads raw A/D values for five fixed channels, independent of SensorCmdCount;
        ' m_ADValue.Read.Ch needs at least five entries.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "HA"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim i As Integer
            Dim tempstr As String
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            ' Each channel is 4 hex characters on a stride of 5 from offset 10, so index 1 is at
            ' offsets 15 to 18. A value that is not valid hex throws and returns -9.
            For i = 0 To 4
                tempstr = flag.Substring(10 + i * 5, 4).Trim
                Me.m_ADValue.Read.Ch(i) = CInt("&H" & tempstr)
            Next

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			LanguageRead
    ''Parameter:	无
    ''Description:	语言读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function LanguageRead() As Integer
        ' Clears m_language.Read first, so a failed call or an exception leaves 0.
        Try
            m_language.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "UJ"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            ' Only the first character is tested for a digit, but two characters are stored.
            ' LanguageWrite's code for 2 is sent as "02".
            If IsNumeric(flag.Substring(10, 1)) Then
                m_language.Read = flag.Substring(10, 2)
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			LanguageWrite
    ''Parameter:	0-English
    ''							1-Japan
    ''							2-China
    ''Description:	语言写入
    ''Return:			0									OK
    ''							-5								写入再读回比较不一样
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        ' Writes a language code, confirms it by echo, and then stores the echoed code as the
        ' current language.
        Try
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "UJ"
            Dim strMode As String = "W"
            ' The code is prefixed with "0", so 2 becomes "02". A value of 10 or more gives three
            ' characters, while only two are read back into m_language.Read.
            Dim strData As String = "0" & language
            Dim flag As String = ""
            Dim result As Integer

            'write again read back and redo if necessary
            Dim i As Integer = 1
            ' Uses the same retry rule as TWAAlarmWrite: at most MaxRetry + 1 sends before -5 is
            ' returned.
            Do
                result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
                If result <> 0 Then Return result
                If strData = flag.Substring(10%, strData.Length) Then Exit Do
                If g_Setting.MaxRetry < i Then Return -5 ' 读次数超过默认值
                i += 1
            Loop

            ' This line is reached only after a matching echo, so for a single-digit code the
            ' stored two characters equal strData.
            m_language.Read = flag.Substring(10, 2)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			RomNumberRead
    ''Parameter:	无
    ''Description:	ROM编号读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function RomNumberRead() As Integer
        ' Clears both values first, so a failed call or an exception leaves them as Nothing.
        Try
            Me.m_RomNumber.Read = Nothing   'ROM编号清空
            Me.m_SUMValue.Read = Nothing
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "VP"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            ' The ROM number is at offsets 10 to 14 and the SUM value at offsets 16 to 19, with
            ' offset 15 skipped. Both are stored as trimmed text, not numbers.
            Me.m_RomNumber.Read = flag.Substring(10, 5).Trim
            Me.m_SUMValue.Read = flag.Substring(16, 4).Trim
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''************************************************************************************************
    ''Name:			BatteryRead
    ''Parameter:	无
    ''Description:	电池电压读取
    ''Return:			0									OK
    ''							-9								捕获到异常
    ''************************************************************************************************
    Public Overrides Function BatteryRead() As Integer
        ' Clears the reading first, so a failed call or an exception leaves 0.
        Try
            Me.m_battery.Read = 0
            Me.m_CommTimeOut = g_Setting.TimeOutA
            Dim strCmdOrder As String = "HB"
            Dim strMode As String = "R"
            Dim strData As String = ""
            Dim flag As String = ""
            Dim result As Integer

            result = MakeCmdStrAndSendCmdStr(strCmdOrder, strMode, strData, ChrW(4), flag, 10%, "02")
            If result <> 0 Then Return result

            ' The voltage is 4 hex characters at offset 10, stored as a raw count with no scaling;
            ' "0A1F" gives 2591.
            Me.m_battery.Read = CInt("&H" & flag.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

End Class
