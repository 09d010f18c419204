' Implements the GX3R's commands for reading and writing alarm limits, AUTOCAL densities,
' calibration groups, serial numbers, maintenance dates and zero calibration. Each method sets the
' communication timeout and sends a two-letter command with "R" or "W" through
' MakeCmdStrAndSendCmdStr. It then cuts fixed-width fields out of the response string into member
' fields that read-only properties expose. Writes repeat the send until the device echoes back
' exactly the payload sent, then parse that echo as the new stored state. Gas values are converted
' in both directions by g_ClsOther using each sensor's m_Point.Read.Point setting, so that setting
' must already hold the right values. A non-NormalEnd code from the exchange is passed back
' unchanged, and any exception, including a response too short for a Substring, becomes err_other.
Option Explicit On
Imports DockingE2.BaseCommunication
Imports DockingE2.BaseCommunication.ModbusRtu
Imports DockingE2.SDM
Imports DockingE2.GX3R.KindCommand

Partial Public Class GX3R
    Inherits BaseDevice

    '-----------------------------------------------------------------------------
    Overrides Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
        'TWA設定書き込み

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        ' Counts sends made so far. Because it starts at 1 and is checked before it is
        ' incremented, a write whose echo keeps mismatching gives up after MaxRetry+1 sends. For
        ' example, with MaxRetry = 2, sends 1 and 2 loop and send 3 returns err_DRDataCheck.
        Dim retryCounter As Integer
        Try
            ' m_CommTimeOut is a shared member field, so the TimeOutA value stays set after this
            ' method returns.
            m_CommTimeOut = g_Setting.TimeOutA
            'TWA設定書き込み
            CmdCode = "AW"
            Dim cmd2 As String = "W"
            dat = ""
            Dim stx As String = ""
            ' Builds one 8-character formatted field per sensor, joined by commas. With 4 sensors
            ' the payload is 4*8+3 = 35 characters. sensorValue must hold at least SensorCmdCount
            ' entries, or the index throws and the method returns err_other.
            For i As Integer = 0 To SensorCmdCount - 1
                Dim s As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                dat &= stx & s
                ' The separator is empty only for the first field, so the payload has no leading
                ' comma.
                stx = ","
            Next
            Dim res As String = ""
            retryCounter = 1
            Do
                ' res is filled by the call. Every command in this class passes the same 10 and
                ' "02" arguments.
                nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
                If nRet <> ErrorCodeTypes.NormalEnd Then
                    'DOWNLOADエラー
                    TWAAlarmWrite = nRet
                    Exit Function
                End If
                'DOWNLOADした値と送られてきた値が違っていたら、再DOWNLOAD
                If dat = res.Substring(10, dat.Length) Then
                    ' The echo starts at offset 10 of the response and must equal the payload
                    ' character for character. A response shorter than 10 plus the payload length
                    ' makes Substring throw, which ends in err_other without a retry.
                    Exit Do '一致した時
                Else
                    '一致しない時
                    If retryCounter > g_Setting.MaxRetry Then
                        ' Every allowed attempt came back with a different echo, so the stored TWA
                        ' values are left untouched.
                        TWAAlarmWrite = ErrorCodeTypes.err_DRDataCheck
                        Exit Function   'リトライオーバーしたので終了
                    End If
                End If
                retryCounter = retryCounter + 1
            Loop
            Dim i2 As Integer
            For i2 = 1 To SensorCmdCount
                ' Reads the stored values back from the device's echo rather than from
                ' sensorValue. Each field is 8 characters plus a comma, so field i2 starts at
                ' 10+(i2-1)*9. For example, i2 = 3 covers characters 28 to 35.
                Dim tmp As String = res.Substring(10 + (i2 - 1) * 9, 8).Trim
                m_TWAAlarm.Read.SensorValue(i2 - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i2 - 1))
            Next i2
            ' Only reached after every sensor field parsed without an exception.
            TWAAlarmWrite = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    ReadOnly Property LimitAlarm() As StructureCommandResponse5
        Get
            Return (m_LimitAlarm)
        End Get
    End Property
    Function LimitAlarmRead() As Integer
        'Alarm濃度読込

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' All limit reads use the same timeout and command pattern: selector "0" fetches the
            ' lower limits into Under and "1" fetches the upper limits into Upper.
            m_CommTimeOut = g_Setting.TimeOutA
            'Alarm下限濃度
            CmdCode = "B9"
            Dim cmd2 As String = "R"
            dat = "0"
            Dim res As String = ""
            ' First request, lower limits.
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitAlarmRead = nRet
                Exit Function
            End If
            Dim i As Integer
            For i = 1 To SensorCmdCount
                ' Values start at offset 12 here, two characters later than in the echo-based
                ' responses, with the same 9-character stride. For example, sensor 2 covers
                ' characters 21 to 28.
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitAlarm.Under.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            'Alarm上限濃度
            dat = "1"
            ' Reuses res. If this second request fails, Under already holds the new lower limits
            ' while Upper keeps its previous values.
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitAlarmRead = nRet
                Exit Function
            End If
            For i = 1 To SensorCmdCount
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitAlarm.Upper.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            ' Both halves of m_LimitAlarm are now current.
            LimitAlarmRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    ReadOnly Property LimitSTEL() As StructureCommandResponse5
        Get
            Return (m_LimitSTEL)
        End Get
    End Property
    Function LimitSTELRead() As Integer
        'STEL濃度読込

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Same two-request pattern as the alarm limits, with command "B8" and results stored
            ' in m_LimitSTEL.
            m_CommTimeOut = g_Setting.TimeOutA
            'STEL下限濃度
            CmdCode = "B8"
            Dim cmd2 As String = "R"
            dat = "0"
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitSTELRead = nRet
                Exit Function
            End If
            Dim i As Integer
            For i = 1 To SensorCmdCount
                ' Offset 12 with a 9-character stride, identical to the alarm limit layout.
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitSTEL.Under.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            'STEL上限濃度

            dat = "1"
            ' A failure here leaves m_LimitSTEL.Under updated and Upper stale.
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitSTELRead = nRet
                Exit Function
            End If
            For i = 1 To SensorCmdCount
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitSTEL.Upper.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            LimitSTELRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    ReadOnly Property LimitTWA() As StructureCommandResponse5
        Get
            Return (m_LimitTWA)
        End Get
    End Property
    Function LimitTWARead() As Integer
        'TWA濃度読込

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Same two-request pattern with command "B7", stored in m_LimitTWA.
            m_CommTimeOut = g_Setting.TimeOutA
            'TWA下限濃度
            CmdCode = "B7"
            Dim cmd2 As String = "R"
            dat = "0"
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitTWARead = nRet
                Exit Function
            End If
            Dim i As Integer
            For i = 1 To SensorCmdCount
                ' Lower TWA limit for sensor i, parsed with that sensor's point setting.
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitTWA.Under.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            'TWA上限濃度
            dat = "1"
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitTWARead = nRet
                Exit Function
            End If
            For i = 1 To SensorCmdCount
                ' Upper TWA limit, read from the second response at the same offsets.
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitTWA.Upper.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            LimitTWARead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------

    'AUTOCAL濃度読込
    Public Overrides Function AutoCALDensityRead() As Integer
        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            ' The same "SA" code serves both the read and the write, distinguished only by cmd2.
            CmdCode = "SA"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                AutoCALDensityRead = nRet
                Exit Function
            End If

            For i As Integer = 1 To SensorCmdCount
                ' Fields start at offset 10 with a 9-character stride, the same layout the write
                ' path gets back as its echo.
                Dim tmp As String = res.Substring(10 + (i - 1) * 9, 8).Trim
                ' A field of eight asterisks is not parsed. The fixed value -121 is stored
                ' instead, so the conversion routine never sees that text.
                If tmp = "********" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = CSng(-121)   'SDM ST6
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                End If
            Next i

            AutoCALDensityRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '================================================================================
    '機能      : AUTOCAL濃度書込み
    '================================================================================
    Public Overrides Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Dim retryCounter As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA

            'AUTOCAL濃度書込み
            CmdCode = "SA"
            Dim cmd2 As String = "W"
            dat = ""
            Dim stx As String = ""
            For i As Integer = 0 To SensorCmdCount - 1
                ' Each value is formatted to 8 characters with the sensor's point setting, giving
                ' the same field width that the echo comparison and the readback expect.
                Dim s As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(i), m_Point.Read.Point(i), 8)
                dat &= stx & s
                stx = ","
            Next
            Dim res As String = ""
            retryCounter = 1
            Do
                ' Up to MaxRetry+1 sends, the same as the TWA write.
                nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
                If nRet <> ErrorCodeTypes.NormalEnd Then
                    'DOWNLOADエラー
                    AutoCALDensityWrite = nRet
                    Exit Function
                End If
                'DOWNLOADした値と送られてきた値が違っていたら、再DOWNLOAD
                If dat = res.Substring(10, dat.Length) Then
                    Exit Do '一致した時

                Else
                    '一致しない時
                    If retryCounter > g_Setting.MaxRetry Then
                        AutoCALDensityWrite = ErrorCodeTypes.err_DRDataCheck
                        Exit Function   'リトライオーバーしたので終了
                    End If
                End If

                retryCounter = retryCounter + 1

            Loop
            ' Refreshes m_AutoCALDensity from the echo, with the same asterisk handling as the
            ' read. A caller can therefore use the stored values straight after a write without
            ' calling AutoCALDensityRead.
            For i As Integer = 1 To SensorCmdCount
                Dim tmp As String = res.Substring(10 + (i - 1) * 9, 8).Trim
                If tmp = "********" Then
                    m_AutoCALDensity.Read.SensorValue(i - 1) = CSng(-121)
                Else
                    m_AutoCALDensity.Read.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                End If
            Next i

            '
            '終了処理
            '
            AutoCALDensityWrite = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    ReadOnly Property LimitCalCons() As StructureCommandResponse5
        Get
            Return (m_LimitCalCons)
        End Get
    End Property
    Function LimitCalConsRead() As Integer
        'Cal Cons濃度 読込

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Same lower and upper two-request pattern with command "S4", stored in
            ' m_LimitCalCons.
            m_CommTimeOut = g_Setting.TimeOutA
            'Cal Cons 下限濃度
            CmdCode = "S4"
            Dim cmd2 As String = "R"
            dat = "0"
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitCalConsRead = nRet
                Exit Function
            End If
            Dim i As Integer
            For i = 1 To SensorCmdCount
                ' Offset 12 with a 9-character stride, as for the other limit reads.
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitCalCons.Under.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            'Cal Cons 上限濃度
            dat = "1"
            ' If the upper request fails, the lower Cal Cons limits are already overwritten.
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LimitCalConsRead = nRet
                Exit Function
            End If
            For i = 1 To SensorCmdCount
                Dim tmp As String = res.Substring(12 + (i - 1) * 9, 8).Trim
                m_LimitCalCons.Upper.SensorValue(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i
            LimitCalConsRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    ''' <summary>
    ''' Index must lie within m_CalGroup. Entries hold the last successful read or echoed write, or
    ''' 0 after a failed read.
    ''' </summary>
    ReadOnly Property CalGroup(ByVal Index As Integer) As Integer
        Get
            Return (m_CalGroup(Index))
        End Get
    End Property
    Function CalGroupRead() As Integer
        'CalGroup読込

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Cleared before the exchange, so a failed read leaves zeros rather than earlier
            ' values.
            For i As Integer = 0 To SensorCmdCount - 1
                m_CalGroup(i) = 0
            Next i
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "LQ"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                CalGroupRead = nRet
                Exit Function
            End If
            For i As Integer = 0 To SensorCmdCount - 1
                ' One character per sensor at a stride of 2, starting at offset 10. For example,
                ' sensor index 3 reads character 16. A non-digit makes CInt throw, leaving the
                ' earlier entries set and the rest zero, and the method returns err_other.
                m_CalGroup(i) = CInt(res.Substring(10 + i * 2, 1))
            Next i
            CalGroupRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    '-----------------------------------------------------------------------------
    Function CalGroupWrite(ByVal dat() As Integer) As Integer
        'CalGroup書込み

        Dim CmdCode As String
        Dim dat2 As String
        Dim nRet As Integer
        Dim retryCounter As Integer
        Try
            ' Unlike CalGroupRead, m_CalGroup is not cleared here, so a failed write keeps the
            ' last known groups.
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "LQ"
            Dim cmd2 As String = "W"
            dat2 = ""
            Dim res As String = ""
            retryCounter = 1
            Dim stx As String = ""
            ' Joins exactly five entries of dat, whatever SensorCmdCount is, so dat needs at least
            ' five elements. Each value is expected to be one digit to fit the one-character,
            ' stride-2 layout read back after the echo. For example, {1,2,1,3,2} gives
            ' "1,2,1,3,2".
            For i As Integer = 0 To 4
                dat2 = dat2 & stx & CStr(dat(i))
                stx = ","
            Next i
            Do
                nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat2, CStr(EOT), res, 10, "02")
                If nRet <> ErrorCodeTypes.NormalEnd Then
                    'DOWNLOADエラー
                    CalGroupWrite = nRet
                    Exit Function
                End If
                'DOWNLOADした値と送られてきた値が違っていたら、再DOWNLOAD
                If dat2 = res.Substring(10, dat2.Length) Then
                    Exit Do '一致した時

                Else
                    '一致しない時
                    If retryCounter > g_Setting.MaxRetry Then
                        CalGroupWrite = ErrorCodeTypes.err_DRDataCheck
                        Exit Function   'リトライオーバーしたので終了
                    End If
                End If
                retryCounter = retryCounter + 1
            Loop
            ' The stored groups come from the device's echo, parsed the same way as in
            ' CalGroupRead.
            For i As Integer = 0 To SensorCmdCount - 1
                m_CalGroup(i) = CInt(res.Substring(10 + i * 2, 1))
            Next i
            '終了処理
            CalGroupWrite = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    Public Overrides Function LastCalibrationRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer

        Try
            ' "SO" returns one 31-character record per sensor.
            m_CommTimeOut = g_Setting.TimeOutA

            'LastCalibrationRead読込
            CmdCode = "SO"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                LastCalibrationRead = nRet
                Exit Function
            End If

            For i As Integer = 1 To SensorCmdCount

                ' Each record holds a 12-character timestamp at +0, a separator, the 8-character
                ' Before value at +13, a separator and the 8-character After value at +22. For
                ' example, sensor 2's record starts at 41: date 41 to 52, Before 54 to 61, After
                ' 63 to 70, and the next record starts at 72.
                Dim tmp As String = res.Substring(10 + (i - 1) * 31, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(tmp)


                tmp = res.Substring(10 + (i - 1) * 31 + 13, 8)
                ' Before and After are not trimmed before conversion, unlike the fields in the
                ' limit reads.
                m_LastCalibration.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                tmp = res.Substring(10 + (i - 1) * 31 + 13 + 9, 8)
                m_LastCalibration.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
            Next i


            LastCalibrationRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    ReadOnly Property SDMSno(ByVal Index As Integer) As String
        Get
            ' Returns Nothing if SDMSnoRead has not filled this slot or the last read failed.
            Return (m_SDMSno(Index))
        End Get
    End Property
    Function SDMSnoRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Always five slots, independent of SensorCmdCount. They are set to Nothing first, so
            ' a failed exchange leaves no earlier serials behind.
            For i As Integer = 0 To 4
                m_SDMSno(i) = Nothing
            Next i
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "H1"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                SDMSnoRead = nRet
                Exit Function
            End If
            For i As Integer = 0 To 4
                ' 20-character fields at a stride of 21, kept untrimmed. For example, slot 4
                ' covers characters 94 to 113.
                m_SDMSno(i) = res.Substring(10 + i * 21, 20)
            Next i
            SDMSnoRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function


    Public Overrides Function LastBumpRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer

        Try
            ' "BO" uses the same 31-character record layout as "SO".
            m_CommTimeOut = g_Setting.TimeOutA

            'LastBump読込
            CmdCode = "BO"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー

                'F2等で、Bump未実施の場合、LastBumpはLastCalibrationを置き換える
                For i As Integer = 1 To SensorCmdCount
                    ' On a failed exchange the error code is dropped, and the bump data becomes a
                    ' copy of whatever m_LastCalibration holds. Its meaning therefore depends on
                    ' LastCalibrationRead having run first.
                    m_LastBump.Read.CalDate(i - 1) = m_LastCalibration.Read.CalDate(i - 1)
                    m_LastBump.Read.Before(i - 1) = m_LastCalibration.Read.Before(i - 1)
                    m_LastBump.Read.After(i - 1) = m_LastCalibration.Read.After(i - 1)
                Next i

            Else


                For i As Integer = 1 To SensorCmdCount

                    ' Same offsets as LastCalibrationRead: timestamp at +0, Before at +13, After
                    ' at +22 within each 31-character record.
                    Dim tmp As String = res.Substring(10 + (i - 1) * 31, 12)
                    m_LastBump.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(tmp)


                    tmp = res.Substring(10 + (i - 1) * 31 + 13, 8)
                    m_LastBump.Read.Before(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                    tmp = res.Substring(10 + (i - 1) * 31 + 13 + 9, 8)
                    m_LastBump.Read.After(i - 1) = g_ClsOther.CheckToGasValuePoint(True, tmp, m_Point.Read.Point(i - 1))
                Next i

            End If

            ' Reached on both the success and the fallback path, so this method reports NormalEnd
            ' even when the device rejected "BO".
            LastBumpRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    ReadOnly Property SDMSnoBump(ByVal Index As Integer) As String
        Get
            ' Holds 20 spaces, not Nothing, after a failed SDMSnoBumpRead.
            Return (m_SDMSnoBump(Index))
        End Get
    End Property
    Function SDMSnoBumpRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Unlike SDMSnoRead, the slots are reset to 20 spaces, the same width as a parsed
            ' field. A failed read then yields blanks instead of Nothing.
            For i As Integer = 0 To 4
                m_SDMSnoBump(i) = Space(20)
            Next i
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "H3"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                SDMSnoBumpRead = nRet
                Exit Function
            End If
            For i As Integer = 0 To 4
                ' Same 20-character, stride-21 layout as the "H1" serial read.
                m_SDMSnoBump(i) = res.Substring(10 + i * 21, 20)
            Next i
            SDMSnoBumpRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    ReadOnly Property MainteDate(ByVal Index As Integer) As String
        Get
            ' Each entry is the raw 6-character text from "PS", or Nothing before a read and after
            ' a failed read.
            Return (m_MainteDate(Index))
        End Get
    End Property
    Function MainteDateRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer
        Try
            ' Uses the m_SensorCmdCount field directly, not the SensorCmdCount property used
            ' elsewhere.
            For i As Integer = 0 To m_SensorCmdCount - 1
                m_MainteDate(i) = Nothing
            Next i
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "PS"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                MainteDateRead = nRet
                Exit Function
            End If
            For i As Integer = 0 To m_SensorCmdCount - 1
                ' 6-character fields at a stride of 7. For example, i = 2 covers characters 24 to
                ' 29, stored untrimmed.
                m_MainteDate(i) = res.Substring(10 + i * 7, 6)
            Next i
            MainteDateRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            'エラー処理
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    Function MainteDateWrite(ByVal dat() As String) As Integer

        Dim CmdCode As String
        Dim dat2 As String
        Dim nRet As Integer
        Dim retryCounter As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "PS"
            Dim cmd2 As String = "W"
            dat2 = ""
            Dim res As String = ""
            retryCounter = 1
            Dim stx As String = ""
            ' Joins six entries of dat, so the caller must pass at least six strings. Each is
            ' expected to be 6 characters wide to line up with the stride-7 echo layout.
            For i As Integer = 0 To 5
                dat2 = dat2 & stx & dat(i)
                stx = ","
            Next i
            Do
                nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat2, CStr(EOT), res, 10, "02")
                If nRet <> ErrorCodeTypes.NormalEnd Then
                    'DOWNLOADエラー
                    MainteDateWrite = nRet
                    Exit Function
                End If
                'DOWNLOADした値と送られてきた値が違っていたら、再DOWNLOAD
                If dat2 = res.Substring(10, dat2.Length) Then
                    Exit Do '一致した時
                Else
                    '一致しない時
                    If retryCounter > g_Setting.MaxRetry Then
                        MainteDateWrite = ErrorCodeTypes.err_DRDataCheck
                        Exit Function   'リトライオーバーしたので終了
                    End If
                End If
                retryCounter = retryCounter + 1
            Loop
            ' Refreshes five stored dates from the echo at the same stride-7 offsets used by
            ' MainteDateRead.
            For i As Integer = 0 To 4
                m_MainteDate(i) = res.Substring(10 + i * 7, 6)
            Next i
            MainteDateWrite = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
    Public Overrides Function ZeroCalibrationRead() As Integer

        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer

        Try
            m_CommTimeOut = g_Setting.TimeOutA
            ' "SZ" returns eight fields regardless of SensorCmdCount, so
            ' m_ZeroCalibration.Read.SensorValue must have at least eight slots.
            CmdCode = "SZ"
            Dim cmd2 As String = "R"
            dat = ""
            Dim res As String = ""
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                ZeroCalibrationRead = nRet
                Exit Function
            End If

            For i As Integer = 1 To 6
                Dim tmp As String = res.Substring(10 + (i - 1) * 9, 8).Trim
                ' The first six fields are prefixed with "&H", so CSngComma receives them as
                ' hexadecimal text.
                m_ZeroCalibration.Read.SensorValue(i - 1) = CSngComma("&H" + tmp)
            Next i

            For i As Integer = 7 To 8

                Dim tmp As String = res.Substring(10 + (i - 1) * 9, 8).Trim

                ' Fields 7 and 8 are decimal and may carry a leading plus sign, which is stripped
                ' before conversion. A field that is empty after Trim makes Substring throw,
                ' ending in err_other.
                If tmp.Substring(0, 1) = "+" Then
                    tmp = tmp.Substring(1)
                End If

                m_ZeroCalibration.Read.SensorValue(i - 1) = CSngComma(tmp)
            Next i

            ZeroCalibrationRead = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function

    Public Overrides Function ZeroCalibrationWrite() As Integer
        Dim CmdCode As String
        Dim dat As String
        Dim nRet As Integer

        Try
            'ZeroCalibration書込み
            m_CommTimeOut = g_Setting.TimeOutA
            CmdCode = "SZ"
            Dim cmd2 As String = "W"
            dat = ""
            Dim res As String = ""
            ' The write sends an empty payload, so there is no echo to compare and no retry loop.
            nRet = MakeCmdStrAndSendCmdStr(CmdCode, cmd2, dat, CStr(EOT), res, 10, "02")
            If nRet <> ErrorCodeTypes.NormalEnd Then
                'DOWNLOADエラー
                ZeroCalibrationWrite = nRet
                Exit Function
            End If
            ' Runs only after a successful exchange. It resets AppliedZero over SensorCount
            ' entries, which is not the SensorCmdCount used by the other methods.
            For i As Integer = 0 To SensorCount - 1
                m_SDMCal(i).AppliedZero = 0
            Next i

            ' Overrides the reset for index 1 only. Every other entry keeps 0.
            m_SDMCal(1).AppliedZero = 20.9

            ZeroCalibrationWrite = ErrorCodeTypes.NormalEnd
        Catch ex As Exception
            Return ErrorCodeTypes.err_other
        End Try
    End Function
End Class
