' Implements the device commands for this model of BaseDevice. Each public method sends a
' two-letter command with "R" or "W" through MakeCmdStrAndSendCmdStr, parses the fixed-width reply
' from character 10 onward into the matching m_ field, and returns 0 on success, the send's own
' nonzero code on a send failure, -5 when the device keeps refusing or never echoes a write, or -9
' on any exception. FlashMemoryDumpRead builds a local image of the device flash. GetBinDump2
' fetches blocks of IRDA_GETN bytes and writes each one at its own offset in the file. inRecord
' then rereads that file to decide which further blocks are worth fetching, so every block must be
' written before it is tested.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Path of the flash image file. inRecord reads blocks back from this path, so
    ''' FlashMemoryDumpRead must set it before any block is tested.
    ''' </summary>
    Private mBinDumpPath As String

    Public Overrides Function CalibrationIntervalRead() As Integer
        Try
            ' Cleared first so that an ACK-only reply or a failed send leaves 0 rather than a
            ' stale interval.
            m_CalibrationInterval.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "SC"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""

            ' strCommand receives the device reply, and every field in it is read from character
            ' index 10 onward.
            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' An ACK at the data position means the device sent no value, so the field keeps the 0
            ' set above.
            If strCommand.Substring(10, 1) <> vbACK Then
                ' Four hex characters; for example "001E" gives 30.
                m_CalibrationInterval.Read = CInt("&H" & strCommand.Substring(10, 4))
            End If
            CalibrationIntervalRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String
            Dim strWrite As String
            Dim intRet As Integer
            Dim intCnt As Integer


            Const CMD_CMDNAME As String = "SC"
            Const CMD_RW As String = "W"

            ' Formats the value as upper-case hex padded to four digits; for example 30 gives
            ' "001E". PadLeft never shortens, so the echo comparison below uses the length of this
            ' string.
            strWrite = Hex(calibrationPeriod).PadLeft(4, "0"c)

            strCommand = ""
            intCnt = 1
            ' The device echoes the written value, so the loop resends until the echo matches.
            ' With MaxRetry = 3, attempts 1 to 4 run, and after a 4th mismatch intCnt is 4, which
            ' is greater than 3, so the method returns -5.
            Do
                intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, strWrite, vbEOT, strCommand, 10, "02")
                If intRet <> 0 Then Return intRet

                If strWrite = strCommand.Substring(10, strWrite.Length) Then
                    Exit Do
                End If
                If intCnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                intCnt += 1
            Loop
            ' The stored value is taken from the device echo, not from the argument, so it
            ' reflects what the device actually holds.
            m_CalibrationInterval.Read = CInt("&H" & strCommand.Substring(10, 4))

            CalibrationIntervalWrite = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DataLogOverwriteOnOffRead() As Integer
        Try
            m_DataLogOverwriteOnOff.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "XW"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' A single decimal digit at index 10; an ACK there leaves the 0 set above.
            If strCommand.Substring(10, 1) <> vbACK Then
                m_DataLogOverwriteOnOff.Read = CInt(strCommand.Substring(10, 1))
            End If
            DataLogOverwriteOnOffRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String
            Dim strWrite As String
            Dim intRet As Integer
            Dim intCnt As Integer


            Const CMD_CMDNAME As String = "XW"
            Const CMD_RW As String = "W"

            ' Written as plain decimal text, so 1 becomes "1" and only that one echoed character
            ' is compared.
            strWrite = CStr(isOn)
            strCommand = ""
            intCnt = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, strWrite, vbEOT, strCommand, 10, "02")
                If intRet <> 0 Then Return intRet

                If strWrite = strCommand.Substring(10, strWrite.Length) Then
                    Exit Do
                End If
                If intCnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                intCnt += 1
            Loop
            ' Like the calibration write, the stored state comes from the device echo after a
            ' match.
            m_DataLogOverwriteOnOff.Read = CInt(strCommand.Substring(10, 1))

            DataLogOverwriteOnOffWrite = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    Public Overrides Function LCDBacklightTimeRead() As Integer ' XTR
        Try
            m_LCDBacklightTime.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD_CMDNAME As String = "XT"
            Dim CMD_RW As String = "R"
            Dim CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' Unlike most reads here, the reply is not tested for ACK. Any non-hex text at index
            ' 10 makes the conversion throw, and the method then returns -9.
            m_LCDBacklightTime.Read = CInt("&H" & strCommand.Substring(10, 4))
            LCDBacklightTimeRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer ' XTW
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Const CMD_CMDNAME As String = "XT"
            Const CMD_RW As String = "W"

            ' Same four-digit hex form and echo-retry loop as CalibrationIntervalWrite.
            Dim strWrite As String = Hex(time).PadLeft(4, "0"c)
            Dim strCommand As String = ""
            Dim intRet As Integer
            Dim intCnt As Integer = 1
            Do
                intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, strWrite, vbEOT, strCommand, 10, "02")
                If intRet <> 0 Then Return intRet

                If strWrite = strCommand.Substring(10, strWrite.Length) Then
                    Exit Do
                End If
                If intCnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                intCnt += 1
            Loop
            m_LCDBacklightTime.Read = CInt("&H" & strCommand.Substring(10, 4).Trim)
            LCDBacklightTimeWrite = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Each sensor occupies a 6-character slot: a 5-character value plus one separator. Sensor 1
    ''' reads characters 10 to 14 and sensor 2 reads 16 to 20. Values are scaled by
    ''' m_Point.Read.Point, which AllGasDataRead fills, so that read must run first for the decimal
    ''' positions to be current.
    ''' </summary>
    Public Overrides Function NowDensityValueRead() As Integer ' DNR
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Const CMD_CMDNAME As String = "DN"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer
            Dim i As Integer
            Dim strBuf As String

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            If strCommand.Substring(10, 1) <> vbACK Then
                For i = 1 To SensorCmdCount
                    strBuf = strCommand.Substring(10 + (i - 1) * 6, 5).Trim
                    ' Five asterisks mark a sensor with no reading. That slot gets the fixed value
                    ' 56797 instead of a converted one.
                    If strBuf <> "*****" Then
                        m_NowDensityValue.Read.SensorValue(i - 1) = _
                        g_ClsOther.CheckToGasValuePoint(True, strBuf, m_Point.Read.Point(i - 1))
                    Else
                        m_NowDensityValue.Read.SensorValue(i - 1) = 56797
                    End If
                Next
            Else
                ' Here an ACK-only reply counts as a failure, whereas most other reads return 0
                ' and leave their field unchanged.
                Return -5
            End If

            NowDensityValueRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function RomNumberRead() As Integer
        Try
            m_RomNumber.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD_CMDNAME As String = "VP"
            Dim CMD_RW As String = "R"
            Dim CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' Five characters trimmed of padding, stored without an ACK test.
            m_RomNumber.Read = strCommand.Substring(10, 5).Trim
            RomNumberRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function SUMValueRead() As Integer
        Try
            m_SUMValue.Read = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "VS"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' When the device sends only an ACK, the literal "----" is stored so that callers
            ' always get a four-character value.
            If strCommand.Substring(10, 1) <> vbACK Then
                m_SUMValue.Read = strCommand.Substring(10, 4)
            Else
                m_SUMValue.Read = "----"
            End If

            SUMValueRead = 0

        Catch ex As Exception
            Return -9
        End Try

    End Function
    Public Overrides Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CMD_CMDNAME As String = "HA"
            Dim CMD_RW As String = "R"
            Dim CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer
            Dim strBuf As String
            Dim ch As Integer

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' Eight channels in 5-character slots, each holding 4 hex digits and a separator.
            ' Channel 0 reads characters 10 to 13 and channel 1 reads 15 to 18.
            For ch = 0 To 7
                strBuf = strCommand.Substring(10 + (ch * 5), 4).Trim
                ' Stored as decimal text; for example "03E8" is stored as "1000".
                m_ADValue.Read.Ch(ch) = CStr(CInt("&H" & strBuf))
            Next
            ADValueRead = 0

        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function DataLogClearExec() As Integer
        Try
            m_DataLogClear.Complete = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "XC"
            Const CMD_RW As String = "W"
            Const CMD_DATA As String = ""

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' Complete becomes True only on an ACK. Any other reply still returns 0, so callers
            ' must check Complete to know whether the clear happened.
            If strCommand.Substring(10, 1) = vbACK Then
                m_DataLogClear.Complete = True
            End If

            DataLogClearExec = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function PowerOffWrite() As Integer
        Try
            m_PowerOff.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "RO"
            Const CMD_RW As String = "W"
            Const CMD_DATA As String = ""

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' The same ACK test applies here: the return value only reports the communication
            ' result, and Write carries the device's answer.
            If strCommand.Substring(10, 1) = vbACK Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If

            PowerOffWrite = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' InitializeBinary sizes the file to FLASH_SIZE before any block is written, because
    ''' GetBinDump2 opens the file with FileMode.Open and seeks into it. InitializeBinary runs
    ''' outside the Try, so an exception from it reaches the caller instead of becoming -9.
    ''' </summary>
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)

        Dim sbHead As Integer '先頭ブロック
        Dim sbPost As Integer '後半ブロック
        Dim ebPost As Integer '後半ブロック
        Dim eb As Integer
        Dim cnt As Long
        Dim mid As Integer
        Try

            '電源履歴
            sbHead = PowerSectorSp / IRDA_GETN
            ' Sector addresses are turned into block numbers by dividing by IRDA_GETN. With Option
            ' Strict Off, the Double result is rounded into an Integer.
            sbPost = PowerSectorEp / IRDA_GETN

            ' Last block of each sector: the first block plus the sector's block count minus one.
            ' For example, a head at block 4 with 8 blocks per sector ends at block 11.
            eb = sbHead + PowerSectorSz / IRDA_GETN - 1
            ebPost = sbPost + PowerSectorSz / IRDA_GETN - 1

            ' Only the first block of the head sector is fetched first, so that inRecord has data
            ' on disk to classify.
            Call GetBinDump2(FilePath, sbHead, sbHead)


            ' Result 1 means the tested records were all 0xFF, so the post sector is fetched,
            ' stopping early at a block that is not all data. Result 2 means only non-0xFF records
            ' were seen, so the rest of the head sector is fetched. Result 3 means both kinds were
            ' seen, and nothing more is fetched.
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ)
                Case 1
                    Call GetBinDump2(FilePath, sbPost, ebPost, LG_POWER_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sbHead + 1, eb, LG_POWER_SZ)
                Case 3
            End Select


            '警報履歴
            '警報履歴は、全てサーチする。
            cnt = 1
            sbHead = AlarmTrendSectorSp / IRDA_GETN

            ' Walks through ten consecutive alarm sectors: cnt starts at 1, and the loop exits
            ' once it passes 10.
            Do
                eb = sbHead + AlarmTrendSectorSz / IRDA_GETN - 1
                ' Splits each sector at its midpoint. For example, with 8 blocks per sector,
                ' blocks 1 to 4 after the first are header blocks and blocks 5 to 7 are data
                ' blocks.
                mid = sbHead + AlarmTrendSectorSz / IRDA_GETN / 2

                Call GetBinDump2(FilePath, sbHead, sbHead)
                ' The break flag makes inRecord stop at the first all-0xFF record, so a result of
                ' 2 or more means a non-0xFF record was found before that point.
                Select Case inRecord(sbHead * IRDA_GETN, LG_ALARM_HEAD_SZ, True)
                    Case Is >= 2
                        Call GetBinDump2(FilePath, sbHead + 1, mid)    'ヘッダー部分
                        Call GetBinDump2(FilePath, mid + 1, eb, LG_ALARM_DATA_SZ)
                End Select

                cnt = cnt + 1
                If cnt > 10 Then Exit Do
                ' The next sector starts immediately after this one's last block.
                sbHead = eb + 1

            Loop

            'インターバル履歴
            '使っているところの頭と、空いているところのお尻をサーチする。
            sbHead = IntervalSectorSp / IRDA_GETN

            ' The block span covers everything from IntervalSectorSp up to the end of the sector
            ' that starts at IntervalSectorEp. The last block of that span is fetched and tested
            ' first.
            eb = sbHead + (IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN - 1
            Call GetBinDump2(FilePath, eb, eb)

            ' The whole block is tested as one record. If it holds any non-0xFF data, the Case Is
            ' >= 2 branch runs; otherwise the remaining blocks are fetched with IntervalSectorSz
            ' as the record size, so GetBinDump2 stops early.
            Select Case inRecord(eb * IRDA_GETN, IRDA_GETN)
                Case Is >= 2
                    Call GetBinDump2(FilePath, sbHead, eb - 1) '故障履歴は前後の区別がつかないので、全て落とす。
                Case Else
                    Call GetBinDump2(FilePath, sbHead, eb - 1, IntervalSectorSz)
            End Select

            '異常履歴(イベントアラーム)
            '使っているところの頭と、空いているところのお尻をサーチする。
            sbHead = EventAlarmSectorSp / IRDA_GETN
            sbPost = EventAlarmSectorEp / IRDA_GETN

            eb = sbHead + EventAlarmSectorSz / IRDA_GETN - 1
            ebPost = sbPost + EventAlarmSectorSz / IRDA_GETN - 1

            Call GetBinDump2(FilePath, sbHead, sbHead)

            ' Same three-way decision as the power history, using the event alarm record size.
            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ)
                Case 1
                    Call GetBinDump2(FilePath, sbPost, ebPost, LG_ALARM_EVENT_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sbHead + 1, eb, LG_ALARM_EVENT_SZ)
                Case 3
            End Select

            '故障履歴(イベントトラブル)
            '使っているところの頭と、空いているところのお尻をサーチする。
            sbHead = EventTroubleSectorSp / IRDA_GETN
            sbPost = EventTroubleSectorEp / IRDA_GETN

            eb = sbHead + EventTroubleSectorSz / IRDA_GETN - 1
            ebPost = sbPost + EventTroubleSectorSz / IRDA_GETN - 1

            Call GetBinDump2(FilePath, sbHead, sbHead)

            ' Same three-way decision, using the trouble event record size.
            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ)
                Case 1
                    Call GetBinDump2(FilePath, sbPost, ebPost, LG_TROUBLE_EVENT_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sbHead + 1, eb, LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            '校正履歴
            '校正個々において既に判断している。
            '使っているところの頭と、空いているところのお尻をサーチする。
            sbHead = CalibrationSectorSp / IRDA_GETN
            sbPost = CalibrationSectorEp / IRDA_GETN

            eb = sbHead + CalibrationSectorSz / IRDA_GETN - 1
            ebPost = sbPost + CalibrationSectorSz / IRDA_GETN - 1

            Call GetBinDump2(FilePath, sbHead, sbHead)

            ' Same three-way decision, using the calibration record size. Results from GetBinDump2
            ' are ignored throughout, so 0 is returned whenever no exception occurs.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ)
                Case 1
                    Call GetBinDump2(FilePath, sbPost, ebPost, LG_CALIBRATION_SZ)
                Case 2
                    Call GetBinDump2(FilePath, sbHead + 1, eb, LG_CALIBRATION_SZ)
                Case 3
            End Select

            Return 0


        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Fetches blocks sb through eb, inclusive, with the EP command and writes each one into the
    ''' image file at block number times IRDA_GETN. Because the test comes after the first transfer,
    ''' block sb is always fetched, even when sb is greater than eb. When recsize is nonzero,
    ''' fetching stops after the first block that inRecord does not classify as 2.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean
        m_CommTimeOut = g_Setting.TimeOutA
        Dim dmpadr As Long
        Dim strAdr As String
        Dim byWriteData(IRDA_GETN - 1) As Byte
        Dim ret As Integer

        Const CMD_RW As String = "R"
        Const CMD_CMDNAME As String = "EP"

        Dim i As String
        ' i is declared as a String but holds a block number; with Option Strict Off, VB converts
        ' it for the arithmetic and the Hex call.
        i = sb
        Do
            dmpadr = IRDA_GETN * i
            ' The address is sent as the last four hex digits. For example, block 26 gives
            ' "00001A", which is cut to "001A".
            strAdr = VB.Right("0000" & Hex(i), 4)
            ret = SendStrReceiveBin(CMD_CMDNAME, CMD_RW, strAdr, vbEOT, byWriteData, IRDA_GETN)
            If ret <> 0 Then Return ret
            Dim bw As System.IO.BinaryWriter
            Dim fs As System.IO.FileStream
            ' The file is opened and closed for each block, so the block is already on disk when
            ' inRecord opens the same path below.
            fs = New System.IO.FileStream(FilePath, IO.FileMode.Open)
            bw = New System.IO.BinaryWriter(fs, System.Text.Encoding.ASCII)
            bw.Seek(dmpadr, IO.SeekOrigin.Begin)
            bw.Write(byWriteData)
            bw.Close()
            ' The record test runs on the block just written, because dmpadr is that block's own
            ' offset.
            If recsize <> 0 Then
                If inRecord(dmpadr, recsize, True) <> 2 Then
                    Exit Do
                End If
            End If
            i = i + 1
            If i > eb Then
                Exit Do
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Reads IRDA_GETN bytes at address from the image file and classifies them. It returns
    ''' emptyFlg * 2 + dataFlg, where dataFlg is set by a record whose bytes are all 0xFF and
    ''' emptyFlg by a record with any other byte. So 1 means only all-0xFF records were seen, 2
    ''' means only records with data, and 3 means both. Despite its name, isEmpty becomes True when
    ''' a non-0xFF byte is found.
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal [break] As Boolean = False) As Integer
        Dim i As Integer
        Dim fileNo As Integer

        fileNo = FreeFile()

        '対象Addressから、データを一通り読み込む。
        Dim isEmpty As Boolean
        Dim RecordLen As Integer
        Dim buf() As Byte
        fileNo = FreeFile()
        FileOpen(fileNo, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        RecordLen = IRDA_GETN
        buf = getFlashDump(fileNo, address, RecordLen)
        FileClose(fileNo)
        Dim dataFlg As Integer
        Dim emptyFlg As Integer
        Dim add As Integer
        dataFlg = 0
        emptyFlg = 0
        ' The outer loop steps through the block one record size at a time. The inner test reads
        ' buf from index 0 through recsize - 1.
        For add = 0 To RecordLen - 1 Step recsize
            isEmpty = False
            For i = 0 To recsize - 1
                ' For example, with recsize 16 and all sixteen bytes equal to &HFF, isEmpty stays
                ' False and the method returns 1. If one of those bytes is &H00, the method
                ' returns 2.
                If buf(i) <> &HFF Then
                    isEmpty = True
                    Exit For
                End If
            Next
            If isEmpty = False Then
                dataFlg = 1
                If [break] Then Exit For
            Else
                emptyFlg = 1
            End If
            ' Once both kinds have been seen, the result is 3 no matter what follows, so the scan
            ' stops.
            If dataFlg = 1 And emptyFlg = 1 Then
                Exit For
            End If
        Next

        Return emptyFlg * 2 + dataFlg

    End Function
    Public Overrides Function DefaultSetWrite() As Integer
        Try
            m_DefaultSet.Write = False
            m_CommTimeOut = g_Setting.TimeOutA

            Dim strCommand As String = ""
            Dim intRet As Integer

            Const CMD_CMDNAME As String = "UX"
            Const CMD_RW As String = "W"
            Const CMD_DATA As String = ""

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' An ACK sets Write to True; the return value of 0 only means the exchange completed.
            If strCommand.Substring(10, 1) = vbACK Then
                m_DefaultSet.Write = True
            Else
                m_DefaultSet.Write = False
            End If

            DefaultSetWrite = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function LastCalibrationRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Const CMD_CMDNAME As String = "SO"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer
            Dim i As Integer
            Dim strBuf As String

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            ' Each sensor uses a 23-character slot: a 12-character yyMMddHHmmss timestamp, a
            ' 5-character before value, a 5-character after value and a separator. For sensor 2,
            ' these are characters 33 to 44, 45 to 49 and 50 to 54.
            For i = 1 To SensorCmdCount
                strBuf = strCommand.Substring(10 + (i - 1) * 23, 12)
                m_LastCalibration.Read.CalDate(i - 1) = yyMMddHHmmss2DateTime(strBuf)
                strBuf = strCommand.Substring(10 + (i - 1) * 23 + 12, 5)
                m_LastCalibration.Read.Before(i - 1) = _
                g_ClsOther.CheckToGasValuePoint(True, strBuf, m_Point.Read.Point(i - 1))
                strBuf = strCommand.Substring(10 + (i - 1) * 23 + 12 + 5, 5)
                m_LastCalibration.Read.After(i - 1) = _
                g_ClsOther.CheckToGasValuePoint(True, strBuf, m_Point.Read.Point(i - 1))
            Next
            LastCalibrationRead = 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Overrides Function AllGasDataRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA

            Const CMD_CMDNAME As String = "GJ"
            Const CMD_RW As String = "R"
            Const CMD_DATA As String = ""
            Dim strCommand As String = ""
            Dim intRet As Integer
            Dim i As Integer
            Dim strBuf As String

            intRet = MakeCmdStrAndSendCmdStr(CMD_CMDNAME, CMD_RW, CMD_DATA, vbEOT, strCommand, 10, "02")
            If intRet <> 0 Then Return intRet

            For i = 1 To SensorCmdCount

                Const olen As Integer = 18

                ' Each sensor uses an 18-character field followed by one separator, so sensor 2
                ' starts at character 29. The Mid positions below are 1-based: name at 1 to 3,
                ' full scale at 5 to 9, digit at 10 to 14, and unit at 15 to 18.
                strBuf = strCommand.Substring(10 + (i - 1) * (olen + 1), olen)

                ' An all-asterisk field marks an unused sensor. Every parallel array gets the
                ' fixed placeholders shown here, so readers see a consistent empty entry.
                If strBuf = "".PadRight(18, "*"c) Then
                    m_Point.Read.Point(i - 1) = 0
                    m_AllGasData.Read.GasName(i - 1) = "---"
                    m_AllGasData.Read.Unit(i - 1) = ""
                    m_AllGasData.Read.FullScale(i - 1) = -101
                    m_AllGasData.Read.Digit(i - 1) = -101
                    m_GasCombination.Read.Sensor(i - 1) = 0
                    m_name.Read.Data(i - 1) = "---"
                    m_FullScale.Read.Data(i - 1) = -101
                    m_digit.Read.Data(i - 1) = -101
                    m_unit.Read.Data(i - 1) = CStr(0)
                    m_SensorType.Read.Type(i - 1) = 0
                Else
                    ' The point position is taken from characters 10 to 14 and stored first,
                    ' because the full scale and digit conversions below read it back from
                    ' m_Point.
                    m_Point.Read.Point(i - 1) = _
                    g_ClsOther.CheckPointPos(VB.Mid(strBuf, 10, 5))
                    m_AllGasData.Read.GasName(i - 1) = VB.Mid(strBuf, 1, 3).Trim
                    m_AllGasData.Read.FullScale(i - 1) = _
                    g_ClsOther.CheckToGasValuePoint(True, VB.Mid(strBuf, 5, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Digit(i - 1) = _
                    g_ClsOther.CheckToGasValuePoint(True, VB.Mid(strBuf, 10, 5), m_Point.Read.Point(i - 1))
                    m_AllGasData.Read.Unit(i - 1) = VB.Mid(strBuf, 15, 4).Trim
                    ' The combination entry holds the 1-based sensor number.
                    m_GasCombination.Read.Sensor(i - 1) = i

                    m_name.Read.Data(i - 1) = VB.Mid(strBuf, 1, 3).Trim
                    m_FullScale.Read.Data(i - 1) = _
                    g_ClsOther.CheckToGasValuePoint(True, VB.Mid(strBuf, 5, 5), m_Point.Read.Point(i - 1))
                    m_digit.Read.Data(i - 1) = _
                    g_ClsOther.CheckToGasValuePoint(True, VB.Mid(strBuf, 10, 5), m_Point.Read.Point(i - 1))
                    m_unit.Read.Data(i - 1) = CStr(g_ClsOther.StrUnitCode(VB.Mid(strBuf, 15, 4).Trim))

                    ' Index 0 gets type 0, index 1 gets type 1, and indexes 2 and 3 both get type
                    ' 2. Any higher index keeps its existing type.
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
            AllGasDataRead = 0
        Catch ex As Exception
            ' Only this method logs the exception message and stack trace before returning -9.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

End Class
