' Implements one device model's setting, measurement and flash-dump commands as overrides of
' BaseDevice. Each command method sets the timeout, sends a two-letter command with "R" or "W"
' through MakeCmdStrAndSendCmdStr, and parses the reply from character index 10 into the matching
' m_ field. The result is 0 on success, the transport's nonzero code unchanged, -5 when a write is
' not echoed back or a reading is refused, and -9 when any exception is thrown.
' FlashMemoryDumpRead copies flash blocks into a binary file through GetBinDump2, and inRecord
' inspects blocks already written to that file to decide how far each sector still needs to be
' read.
Option Explicit On
Imports SDM.Common
Imports SDM.Common.mdlData
Imports System.IO
Imports DockingE2.BaseCommunication

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Declaration of method variable(2.1.3.2)"

#End Region

#Region "Command methods"

    ''' <summary>
    ''' Writes the interval trend cycle as four hex digits and resends until the device echoes the
    ''' same digits back. On success it stores the echoed value in m_IntervalTrendCycle.Read.
    ''' </summary>
    Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
        Dim mCommandCharacter As String        '指令文字
        Dim mRetry As Integer                  'リトライ回数
        Dim mCommandParameter As String        '指令パラメータ
        Dim mCommandResult As Integer          '関数の返り値
        Dim mReceiveData, mReadWrite As String

        Try
            ' Cleared first so that a failed exchange leaves 0 instead of a value from an earlier
            ' call.
            m_IntervalTrendCycle.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "XP"
            mReadWrite = "W"
            ' For example 300 becomes "12C" and then "012C". PadLeft only pads, so values above
            ' 65535 give more than four digits.
            mCommandParameter = Hex(intervalTrendCycle).PadLeft(4, "0"c)
            mReceiveData = ""
            ' The counter starts at 1 and fails only once it exceeds MaxRetry, so MaxRetry = 3
            ' allows four sends in all.
            mRetry = 1
            Do
                ' A nonzero transport result ends the method at once and is returned as is,
                ' without a retry.
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                ' The reply carries the written value from index 10. A reply too short for this
                ' Substring throws and gives -9.
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            ' The echoed hex digits are parsed back, so "012C" stores 300.
            m_IntervalTrendCycle.Read = CInt("&H" & mReceiveData.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the calibration reminder flag with command "SD" into m_CalibrationReminder.Read. The
    ''' field stays 0 when the reply has no value.
    ''' </summary>
    Public Overrides Function CalibrationReminderRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CalibrationReminder.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SD"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            ' An ACK character (Chr(6)) at index 10 means there is no data. Skipping it keeps CInt
            ' from throwing on that control character.
            If mReceiveData.Substring(10, 1) <> Chr(6) Then m_CalibrationReminder.Read = CInt(mReceiveData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the reminder flag as its decimal text and retries until it is echoed, using the same
    ''' retry count as the other writes.
    ''' </summary>
    Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
        Dim mCommandCharacter As String
        Dim mRetry As Integer
        Dim mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SD"
            mReadWrite = "W"
            mCommandParameter = CStr(isOn)
            mReceiveData = ""
            mRetry = 1
            Do
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            ' Only the first echoed character is parsed, so Read equals isOn only for values 0 to
            ' 9.
            m_CalibrationReminder.Read = CInt(mReceiveData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the calibration period check method with "SM". It uses the same ACK test and zero
    ''' default as the other single-digit reads.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CalibrationPeriodCheckMethod.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SM"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            ' Trim turns a blank character into an empty string, and CInt then throws, which
            ' returns -9.
            If mReceiveData.Substring(10, 1) <> Chr(6) Then m_CalibrationPeriodCheckMethod.Read = CInt(mReceiveData.Substring(10, 1).Trim())
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the check method as decimal text with "SM", retries until the echo matches, then
    ''' stores the echoed first digit.
    ''' </summary>
    Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
        Dim mCommandCharacter As String
        Dim mRetry As Integer
        Dim mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SM"
            mReadWrite = "W"
            mCommandParameter = CStr(checkMethod)
            mReceiveData = ""
            mRetry = 1
            Do
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            m_CalibrationPeriodCheckMethod.Read = CInt(mReceiveData.Substring(10, 1).Trim())
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the calibration interval with "SC" as four hex digits. Only the first character is
    ''' tested for ACK before the whole field is parsed.
    ''' </summary>
    Public Overrides Function CalibrationIntervalRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SC"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            ' For example "00B4" stores 180. A non-hex character makes CInt throw and returns -9.
            If mReceiveData.Substring(10, 1) <> Chr(6) Then m_CalibrationInterval.Read = CInt("&H" & mReceiveData.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the calibration interval as zero-padded hex with "SC", using the same echo check and
    ''' retry limit as IntervalTrendCycleWrite.
    ''' </summary>
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Dim mCommandCharacter As String
        Dim mRetry As Integer
        Dim mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "SC"
            mReadWrite = "W"
            mCommandParameter = Hex(calibrationPeriod).PadLeft(4, "0"c)
            mReceiveData = ""
            mRetry = 1
            Do
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            ' The stored value comes from the device's echo, not from the calibrationPeriod
            ' argument.
            m_CalibrationInterval.Read = CInt("&H" & mReceiveData.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the data-log overwrite flag with "XW". The field stays 0 when the reply is only an
    ''' ACK.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_DataLogOverwriteOnOff.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "XW"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            If mReceiveData.Substring(10, 1) <> Chr(6) Then m_DataLogOverwriteOnOff.Read = CInt(mReceiveData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the overwrite flag as decimal text and stores the first echoed character after the
    ''' echo matches.
    ''' </summary>
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Dim mCommandCharacter As String
        Dim mRetry As Integer
        Dim mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "XW"
            mReadWrite = "W"
            mCommandParameter = CStr(isOn)
            mReceiveData = ""
            mRetry = 1
            Do
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            m_DataLogOverwriteOnOff.Read = CInt(mReceiveData.Substring(10, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the backlight time with "XT" as four hex digits. There is no ACK test here, so an
    ''' ACK-only reply makes CInt throw and returns -9 with Read left at 0.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeRead() As Integer
        Try
            m_LCDBacklightTime.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim mCommandCharacter As String = "XT"
            Dim mCommandParameter As String
            Dim mCommandResult As Integer
            Dim mReceiveData As String
            Dim mReadWrite As String = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            m_LCDBacklightTime.Read = CInt("&H" & mReceiveData.Substring(10, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the backlight time as zero-padded hex with "XT" and resends until the echo matches.
    ''' </summary>
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
        Dim mCommandCharacter As String
        Dim mRetry As Integer
        Dim mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "XT"
            mReadWrite = "W"
            mCommandParameter = Hex(time).PadLeft(4, "0"c)
            mReceiveData = ""
            mRetry = 1
            Do
                mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
                If mCommandResult <> 0 Then
                    Return mCommandResult
                End If
                If mCommandParameter = mReceiveData.Substring(10, mCommandParameter.Length) Then
                    Exit Do
                End If
                If mRetry > mdlCalibrationStation.g_Setting.MaxRetry Then
                    Return -5
                End If
                mRetry = mRetry + 1
            Loop
            ' Trim removes only outer spaces before "&H" is prefixed, so a blank inside the digits
            ' still throws.
            m_LCDBacklightTime.Read = CInt("&H" & mReceiveData.Substring(10, 4).Trim())
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the current value of every sensor with "DN" into m_NowDensityValue.Read.SensorValue.
    ''' Values are not cleared first, so on any failure the earlier contents remain.
    ''' </summary>
    Public Overrides Function NowDensityValueRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String
        Dim i As Integer
        Dim mSensorValue As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "DN"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            If mReceiveData.Substring(10, 1) <> Chr(6) Then
                ' Sensor fields are six characters apart and five characters wide. For example
                ' sensor 3 starts at 10 + 2 * 6 = 22.
                For i = 1 To SensorCmdCount
                    mSensorValue = mReceiveData.Substring(10 + (i - 1) * 6, 5).Trim()
                    If mSensorValue <> "*****" Then
                        ' The conversion uses the point setting at the same index in
                        ' m_Point.Read.Point, so that array must hold an entry for every sensor up
                        ' to SensorCmdCount.
                        m_NowDensityValue.Read.SensorValue(i - 1) = mdlCalibrationStation.g_ClsOther.CheckToGasValuePoint(True, mSensorValue, m_Point.Read.Point(i - 1))
                    Else
                        ' A field of five asterisks is not converted; the fixed value 56797 is
                        ' stored in its place.
                        m_NowDensityValue.Read.SensorValue(i - 1) = 56797
                    End If
                Next i
            Else
                ' An ACK in place of data is reported as -5, and no sensor value is changed.
                Return -5
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the ROM number with "VP" as five characters, trimmed. There is no ACK test, so the raw
    ''' characters are stored whatever they are.
    ''' </summary>
    Public Overrides Function RomNumberRead() As Integer
        Try
            ' Set to Nothing first so a failure leaves no earlier number behind.
            m_RomNumber.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            Dim mCommandCharacter As String = "VP"
            Dim mCommandParameter As String
            Dim mCommandResult As Integer
            Dim mReceiveData As String
            Dim mReadWrite As String = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            m_RomNumber.Read = mReceiveData.Substring(10, 5).Trim()
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the checksum with "VS" and keeps it as four raw characters without parsing them as a
    ''' number.
    ''' </summary>
    Public Overrides Function SUMValueRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "VS"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            If mReceiveData.Substring(10, 1) <> Chr(6) Then
                m_SUMValue.Read = mReceiveData.Substring(10, 4)
            Else
                ' "----" marks an ACK-only reply, so callers receive a displayable string either
                ' way.
                m_SUMValue.Read = "----"
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads raw A/D values with "HA": seven hex channels, then one 8-digit value decoded by
    ''' Hex2Single, then two more hex words. The reply must reach index 62, or Substring throws and
    ''' the result is -9.
    ''' </summary>
    Public Overrides Function ADValueRead() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite, mValue As String
        Dim j As Integer

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "HA"
            mReadWrite = "R"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            For j = 0 To 6
                ' Channel fields start at 10, 15, ... 40 (five apart) and are four characters
                ' wide.
                mValue = mReceiveData.Substring(10 + j * 5, 4).Trim()
                ' Channels are stored as decimal text, so "01F4" becomes "500".
                m_ADValue.Read.Ch(j) = CStr(CInt("&H" & mValue))
            Next j
            ' These offsets follow the last channel field: index 45 for eight digits, then 54 and
            ' 59 for four digits each.
            m_ADValueAdd.externalAd = modHexSingle.Hex2Single(mReceiveData.Substring(45, 8))
            m_ADValueAdd.data1 = CInt("&H" & mReceiveData.Substring(54, 4))
            m_ADValueAdd.data2 = CInt("&H" & mReceiveData.Substring(59, 4))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the data-log clear command "XC". Complete becomes True only when an ACK comes back,
    ''' but the method returns 0 either way, so callers must check Complete.
    ''' </summary>
    Public Overrides Function DataLogClearExec() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_DataLogClear.Complete = False
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "XC"
            mReadWrite = "W"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            If mReceiveData.Substring(10, 1) = Chr(6) Then m_DataLogClear.Complete = True
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the power-off command "RO". m_PowerOff.Write records whether the device answered with
    ''' ACK, while a completed exchange always returns 0.
    ''' </summary>
    Public Overrides Function PowerOffWrite() As Integer
        Dim mCommandCharacter, mCommandParameter As String
        Dim mCommandResult As Integer
        Dim mReceiveData, mReadWrite As String

        Try
            m_PowerOff.Write = False
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA
            mCommandCharacter = "RO"
            mReadWrite = "W"
            mCommandParameter = ""
            mReceiveData = ""
            mCommandResult = MakeCmdStrAndSendCmdStr(mCommandCharacter, mReadWrite, mCommandParameter, Chr(4), mReceiveData, 10)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            If mReceiveData.Substring(10, 1) = Chr(6) Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

#End Region
    '2.1.0.0
#Region "flash bin output (working file) (2.1.3.2)"

    ''' <summary>
    ''' Dumps each log and calibration sector of flash into the file at FilePath, block by block
    ''' through GetBinDump2. It reads the first block of a sector, checks it with inRecord, and
    ''' reads further only where the sector holds data. Blocks that are never requested keep
    ''' whatever InitializeBinary put there.
    ''' </summary>
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        Dim sn, en As Integer
        Dim CurrentSn, CurrentEn As Integer

        '初期化
        mBinDumpPath = FilePath
        ' This must run before any GetBinDump2 call, because that method opens the file with
        ' FileMode.Open. mBinDumpPath is set beforehand so that inRecord reads this same file.
        Call InitializeBinary(FilePath, FLASH_SIZE)

        Try
            '電源
            sn = PowerSectorSp / IRDA_GETN
            ' "/" yields a Double that is rounded on assignment to Integer, so the block numbers
            ' are exact only when the addresses are multiples of IRDA_GETN.
            en = PowerSectorEp / IRDA_GETN
            ' This is the last block of the sector. For example, a start of 8192 with 256-byte
            ' blocks and a size of 4096 gives sn = 32 and CurrentSn = 32 + 16 - 1 = 47.
            CurrentSn = sn + (PowerSectorSz / IRDA_GETN) - 1
            CurrentEn = en + (PowerSectorSz / IRDA_GETN) - 1
            ' Only the first block is read here, with no record size, so that inRecord has data in
            ' the file to inspect.
            Call GetBinDump2(FilePath, sn, sn, 0)
            ' On 1 the reading moves to the block range starting at PowerSectorEp. On 2 it
            ' continues with the rest of this range. Both stop at the first block that is not full
            ' of records, and 3 reads nothing more.
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ, False)
                Case 1
                    Call GetBinDump2(FilePath, en, CurrentEn, LG_POWER_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sn + 1, CurrentSn, LG_POWER_SZ)
                Case 3
            End Select

            'アラームサンプリング
            Dim loopLimit As Long = 1
            sn = AlarmTrendSectorSp / IRDA_GETN
            ' loopLimit starts at 1 and the loop exits once it passes 10, so ten consecutive alarm
            ' sub-sectors are visited.
            Do
                CurrentSn = sn + (AlarmTrendSectorSz / IRDA_GETN) - 1
                ' For example, with sn = 100 and 16 blocks per sub-sector, Middle = 108 and
                ' CurrentSn = 115. Blocks 101 to 108 are read in full, and blocks 109 to 115 only
                ' until one is not full of records.
                Dim Middle As Integer = sn + AlarmTrendSectorSz / IRDA_GETN / 2
                Call GetBinDump2(FilePath, sn, sn, 0)
                ' A result of 2 or 3 means the head block holds at least one record. Otherwise the
                ' rest of the sub-sector is skipped.
                If inRecord(sn * IRDA_GETN, LG_ALARM_HEAD_SZ, True) >= 2 Then
                    Call GetBinDump2(FilePath, sn + 1, Middle, 0)
                    Call GetBinDump2(FilePath, Middle + 1, CurrentSn, LG_ALARM_DATA_SZ)
                End If
                loopLimit = loopLimit + 1
                If loopLimit > 10 Then Exit Do
                sn = CurrentSn + 1
            Loop

            'スナップトレンド
            sn = SnapSectorSp / IRDA_GETN
            ' The span runs to SnapSectorEp plus one record. For example, Sp = 0, Ep = 3840, a
            ' record size of 256 and 256-byte blocks give CurrentSn = 0 + 4096 / 256 - 1 = 15.
            CurrentSn = sn + ((SnapSectorEp + LG_SNAP_REC_SZ - SnapSectorSp) / IRDA_GETN) - 1
            Call GetBinDump2(FilePath, CurrentSn, CurrentSn, 0)
            ' With recsize equal to IRDA_GETN the whole block counts as one record. A filled last
            ' block means the earlier blocks are read in full.
            If inRecord(CurrentSn * IRDA_GETN, IRDA_GETN) >= 2 Then
                Call GetBinDump2(FilePath, sn, CurrentSn - 1, 0)
            Else
                ' When the last block is empty, the earlier blocks are read only up to the first
                ' one that is not full of snap records.
                Call GetBinDump2(FilePath, sn, CurrentSn - 1, LG_SNAP_REC_SZ)
            End If

            '間隔
            sn = IntervalSectorSp / IRDA_GETN
            ' Same layout as the snap sector, with IntervalSectorSz used as the record size.
            CurrentSn = sn + ((IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN) - 1
            Call GetBinDump2(FilePath, CurrentSn, CurrentSn, 0)
            If inRecord(CurrentSn * IRDA_GETN, IRDA_GETN) >= 2 Then
                Call GetBinDump2(FilePath, sn, CurrentSn - 1, 0)
            Else
                ' Reading stops at the first block that is not completely filled with interval
                ' records.
                Call GetBinDump2(FilePath, sn, CurrentSn - 1, IntervalSectorSz)
            End If

            '警告エラーステータス(アラームイベント)
            sn = EventAlarmSectorSp / IRDA_GETN
            en = EventAlarmSectorEp / IRDA_GETN
            CurrentSn = sn + (EventAlarmSectorSz / IRDA_GETN) - 1
            CurrentEn = en + (EventAlarmSectorSz / IRDA_GETN) - 1
            Call GetBinDump2(FilePath, sn, sn, 0)
            ' Same three-way choice as the power sector, for the alarm event sector and its record
            ' size.
            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ, False)
                Case 1
                    Call GetBinDump2(FilePath, en, CurrentEn, LG_ALARM_EVENT_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sn + 1, CurrentSn, LG_ALARM_EVENT_SZ)
                Case 3
            End Select

            '警告エラーステータス（異常イベント）
            sn = EventTroubleSectorSp / IRDA_GETN
            en = EventTroubleSectorEp / IRDA_GETN
            CurrentSn = sn + (EventTroubleSectorSz / IRDA_GETN) - 1
            CurrentEn = en + (EventTroubleSectorSz / IRDA_GETN) - 1
            Call GetBinDump2(FilePath, sn, sn, 0)
            ' Same three-way choice, for the trouble event sector.
            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ, False)
                Case 1
                    Call GetBinDump2(FilePath, en, CurrentEn, LG_TROUBLE_EVENT_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sn + 1, CurrentSn, LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            'Calibration sector
            sn = CalibrationSectorSp / IRDA_GETN
            en = CalibrationSectorEp / IRDA_GETN
            CurrentSn = sn + (CalibrationSectorSz / IRDA_GETN) - 1
            CurrentEn = en + (CalibrationSectorSz / IRDA_GETN) - 1
            Call GetBinDump2(FilePath, sn, sn, 0)
            ' Same three-way choice, for the calibration sector.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    Call GetBinDump2(FilePath, en, CurrentEn, LG_CALIBRATION_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sn + 1, CurrentSn, LG_CALIBRATION_SZ)
                Case 3
            End Select

            ' Returns 0 whatever GetBinDump2 returned, so only a thrown exception changes the
            ' result, to -9.
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads blocks sb through eb with "EP" and writes each block at its own offset in the dump
    ''' file. With a nonzero recsize it stops after the first block that inRecord does not report as
    ''' all data.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, _
                                ByVal sb As Integer, _
                                ByVal eb As Integer, _
                                Optional ByVal recsize As Integer = 0) As Boolean

        'BinDump読み込み指令
        Dim mDataValue As Long                 '返信されるデータの論理置
        Dim mCommandCharacter As String        '指令文字
        Dim mCommandAddress As String          '指令アドレス
        Dim mCommandResult As Integer          '関数の返り値
        ' Holds exactly one block; SendStrReceiveBin fills it for each request.
        Dim mCommandByteArray(IRDA_GETN - 1) As Byte

        'タイムアウト時間のセット　赤外線でのリアル通信すべて同じ時間にしておけば有利
        m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

        mCommandCharacter = "EP"
        Do
            ' Byte offset of the block in the file, for example block 3 of 256 bytes is written at
            ' offset 768.
            mDataValue = IRDA_GETN * sb
            ' For example sb = 300 gives "012C". Right keeps only the last four hex digits.
            mCommandAddress = Right("0000" & Hex(sb), 4) 'アドレスの作成
            mCommandResult = SendStrReceiveBin(mCommandCharacter, "R", mCommandAddress, Chr(4), mCommandByteArray, IRDA_GETN)
            If mCommandResult <> 0 Then
                Return mCommandResult
            End If
            ' The file is opened and closed again for every block. inRecord opens it separately
            ' and must see the bytes just written.
            Dim st As New FileStream(FilePath, FileMode.Open)
            Dim bw As New BinaryWriter(st, System.Text.Encoding.ASCII)
            'バイナリファイルへのシーク
            bw.Seek(mDataValue, SeekOrigin.Begin)
            '書き込み
            bw.Write(mCommandByteArray)
            ' Closing the BinaryWriter also closes the FileStream, so the data reaches the file
            ' before inRecord reads it.
            bw.Close()

            'ブロッックに0x000000000000FFFFFFFF が続いているときに
            If recsize <> 0 Then
                ' 2 means only records with data were found, so the next block may also hold data.
                ' Any other result ends the range early.
                If inRecord(mDataValue, recsize, True) <> 2 Then
                    Exit Do
                End If
            End If
            sb = sb + 1
            ' The range is inclusive, so sb = eb reads exactly one block.
            If sb > eb Then
                Exit Do
            End If
        Loop

        ' The callers in this file ignore this value.
        Return True

    End Function

    ''' <summary>
    ''' ブロック内のレコードの状態を調べる
    '''   1   全レコードが0xFF(未使用)
    '''   2   データのあるレコードのみ
    '''   3   未使用とデータのあるレコードの両方
    ''' </summary>
    ''' <param name="address">読み込むアドレス</param>
    ''' <param name="recsize">一回書き込まれるレコードのバイトサイズ</param>
    ''' <param name="break">未使用レコードが見つかった時点で脱出</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer
        Dim bd As Byte()
        ' FreeFile picks an unused file number, and it is taken again just before the open.
        Dim ff As Integer = FreeFile()
        Dim m, dbyte As Integer
        Dim dummy As Boolean
        Dim dcount As Integer

        ff = FreeFile()
        ' Reads the dump file named by mBinDumpPath, so FlashMemoryDumpRead must have set it and
        ' GetBinDump2 must have closed its writer.
        FileOpen(ff, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        'リード
        bd = getFlashDump(ff, address, IRDA_GETN)
        ' Only the IRDA_GETN bytes at address are kept, and the file is closed before they are
        ' examined.
        FileClose(ff)

        ' Until the final line, the function result serves as the flag that an empty record was
        ' found, and dcount as the flag that data was found.
        inRecord = 0
        dcount = 0

        ' The block is stepped through in strides of recsize. For example 256-byte blocks with
        ' 32-byte records give 8 passes.
        For m = 0 To IRDA_GETN - 1 Step recsize
            dummy = False
            For dbyte = 0 To recsize - 1
                ' A record counts as empty only when every byte tested is &HFF. The first other
                ' byte marks it as holding data.
                If bd(dbyte) <> &HFF Then
                    dummy = True
                    Exit For
                End If
            Next dbyte
            If dummy = False Then
                inRecord = 1
                ' With break set, the first empty record ends the scan, so the result is 1 or 3.
                If break Then Exit For
            Else
                dcount = 1
            End If
            ' Once both flags are set, the result is fixed at 3, so scanning stops.
            If inRecord = 1 And dcount = 1 Then Exit For
        Next m

        ' Combines the two flags: 1 when only the empty flag is set, 2 when only the data flag is
        ' set, 3 when both are set.
        inRecord = dcount * 2 + inRecord

    End Function

#End Region

End Class
