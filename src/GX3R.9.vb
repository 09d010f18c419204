' Drives the instrument over the cradle's command link: most public methods set the common
' timeout, send one two-letter command with a read, write, check or status type through
' MakeCmdStrAndSendCmdStr, and read fields from the reply after its 10-character header, returning
' 0 on success, the send code on a link failure and -9 on an exception. FlashMemoryDumpRead is the
' larger path: it creates the dump file, then for each log sector pulls IRDA_GETN-byte blocks
' through GetBinDump2, which writes each block into the file at its own offset, while inRecord
' rereads those bytes from the file to decide how far to keep reading. State is shared through
' member fields such as mBinDumpPath, which inRecord needs set before it runs, and result
' structures such as m_BumpResult and m_SDMMailBump that BumpExec fills for later use.
Option Explicit On
Imports DockingE2.General
Partial Public Class GX3R
    Inherits BaseDevice

    'バンプテストの対象ガスの判定結果をメールする時に使う構造体
    'N2キャリブレーションの許可を設定する
    'N2キャリブレーション結果
    'アラームポイントチェック

    ''' <summary> フラッシュメモリ更新 </summary>
    Public Overrides Function EEPROMWrite() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "DW"
            Const stype As String = "W"
            Dim scon As String = ""
            Dim rdat As String = ""
            ' Sends DW with an empty parameter; a nonzero send code is passed back unchanged and
            ' the reply body is not inspected, so 0 only means the exchange completed.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            ' -9 marks any exception and is kept apart from the nonzero codes that come from the
            ' send helper.
            Return -9
        End Try
    End Function

    ''' <summary> フラッシュメモリダンプリード </summary>
    Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' inRecord reads from mBinDumpPath, so it must be set before any call below;
        ' InitializeBinary sizes the file to FLASH_SIZE so GetBinDump2 can open it with
        ' FileMode.Open, which needs an existing file, and seek to any block offset.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)  'Binaryファイル初期化
        Dim st, ed As Integer
        Try
            ' Sector bounds are byte addresses divided by the block size IRDA_GETN, giving block
            ' numbers; Math.Round uses banker's rounding, so a half block such as 2.5 becomes 2.
            st = system.Math.Round(PowerSectorSp / IRDA_GETN)
            ed = system.Math.Round(PowerSectorEp / IRDA_GETN)

            Dim st2, ed2 As Integer
            Dim ret As Boolean
            ' st2 and ed2 are the last blocks of the sectors starting at st and ed: e.g. with
            ' 256-byte blocks and a 4096-byte sector, Sz / IRDA_GETN is 16, so a sector starting
            ' at block 8 ends at block 23.
            st2 = system.Math.Round(st + PowerSectorSz / IRDA_GETN - 1)
            ed2 = system.Math.Round(ed + PowerSectorSz / IRDA_GETN - 1)
            ' Only the head block is fetched first, because inRecord below inspects the file bytes
            ' just written to choose which range to read next.
            ret = GetBinDump2(FilePath, st, st)
            If ret = False Then Return -8

            ' inRecord gives 1 when only blank (&HFF) records were seen, 2 when only filled ones,
            ' 3 when both; blank head reads the sector at ed through ed2, a filled head reads the
            ' rest of this sector, and a mixed head reads nothing more, so ret still holds the
            ' head-block result.
            Select Case inRecord(PowerSectorSp, LG_POWER_SZ)
                Case 1 '１レコードも存在しないとき
                    ret = GetBinDump2(FilePath, ed, ed2, LG_POWER_SZ)
                Case 2 'レコードがすべて存在するとき
                    ret = GetBinDump2(FilePath, st + 1, st2, LG_POWER_SZ)
                Case 3 'レコードタイプに不整合があるとき
            End Select

            If ret = False Then Return -8

            ' The alarm trend area is walked as consecutive sectors; cnt starts at 1 and the loop
            ' exits once it passes 10, so exactly ten sectors are visited.
            Dim cnt As Long = 1
            st = system.Math.Round(AlarmTrendSectorSp / IRDA_GETN)
            Do
                st2 = system.Math.Round(st + AlarmTrendSectorSz / IRDA_GETN - 1)
                ' ed is the block halfway through the sector: blocks st+1 to ed are copied whole,
                ' and ed+1 to st2 with LG_ALARM_DATA_SZ records so copying stops after the first
                ' block that is not fully filled.
                ed = system.Math.Round(st + AlarmTrendSectorSz / IRDA_GETN / 2)
                ret = GetBinDump2(FilePath, st, st)
                If ret = False Then Return -8

                ' With break set, inRecord stops at the first blank record, so a result of 2 or
                ' more means the head block begins with data; a sector whose head starts blank
                ' keeps only its head block in the file.
                If inRecord(st * IRDA_GETN, LG_ALARM_HEAD_SZ, True) >= 2 Then
                    ret = GetBinDump2(FilePath, st + 1, ed)
                    If ret = False Then Return -8
                    ret = GetBinDump2(FilePath, ed + 1, st2, LG_ALARM_DATA_SZ)
                    If ret = False Then Return -8
                End If

                cnt = cnt + 1
                If cnt > 10 Then
                    Exit Do
                End If
                ' The next sector begins at the block right after this one's last block.
                st = st2 + 1
            Loop

            st = system.Math.Round(IntervalSectorSp / IRDA_GETN)
            ' Here st2 is the last block of the span from IntervalSectorSp to IntervalSectorEp
            ' plus one sector size, and that last block is read first as a probe.
            st2 = system.Math.Round(st + (IntervalSectorEp + IntervalSectorSz - IntervalSectorSp) / IRDA_GETN - 1)
            ret = GetBinDump2(FilePath, st2, st2)
            If ret = False Then Return -8
            ' If the probe block holds data, every block before it is copied; otherwise
            ' IntervalSectorSz is passed as record size and copying stops after the first block
            ' that is not fully filled.
            If inRecord(st2 * IRDA_GETN, IRDA_GETN) >= 2 Then
                ret = GetBinDump2(FilePath, st, st2 - 1)
            Else
                ret = GetBinDump2(FilePath, st, st2 - 1, IntervalSectorSz)
            End If
            If ret = False Then Return -8
            'イベントアラーム
            st = system.Math.Round(EventAlarmSectorSp / IRDA_GETN)
            ed = system.Math.Round(EventAlarmSectorEp / IRDA_GETN)
            st2 = system.Math.Round(st + EventAlarmSectorSz / IRDA_GETN - 1)
            ed2 = system.Math.Round(ed + EventAlarmSectorSz / IRDA_GETN - 1)
            ' The event alarm, trouble event, calibration and setting sectors below repeat the
            ' power sector's pattern: probe the head block, then take the sector at ed, the rest
            ' of this sector, or nothing, by inRecord's result.
            ret = GetBinDump2(FilePath, st, st)
            If ret = False Then Return -8

            Select Case inRecord(EventAlarmSectorSp, LG_ALARM_EVENT_SZ)
                Case 1 '１レコードも存在しないとき
                    ret = GetBinDump2(FilePath, ed, ed2, LG_ALARM_EVENT_SZ)
                Case 2 'レコードがすべて存在するとき
                    ret = GetBinDump2(FilePath, st + 1, st2, LG_ALARM_EVENT_SZ)
                Case 3 'レコードタイプに不整合があるとき
            End Select
            If ret = False Then Return -8
            'トラブルイベント
            st = system.Math.Round(EventTroubleSectorSp / IRDA_GETN)
            ed = system.Math.Round(EventTroubleSectorEp / IRDA_GETN)
            st2 = system.Math.Round(st + EventTroubleSectorSz / IRDA_GETN - 1)
            ed2 = system.Math.Round(ed + EventTroubleSectorSz / IRDA_GETN - 1)
            ret = GetBinDump2(FilePath, st, st)
            If ret = False Then Return -8

            Select Case inRecord(EventTroubleSectorSp, LG_TROUBLE_EVENT_SZ)
                Case 1
                    ret = GetBinDump2(FilePath, ed, ed2, LG_TROUBLE_EVENT_SZ)
                Case 2
                    ret = GetBinDump2(FilePath, st + 1, st2, LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            If ret = False Then Return -8
            'キャリブレーション
            st = system.Math.Round(CalibrationSectorSp / IRDA_GETN)
            ed = system.Math.Round(CalibrationSectorEp / IRDA_GETN)
            st2 = system.Math.Round(st + CalibrationSectorSz / IRDA_GETN - 1)
            ed2 = system.Math.Round(ed + CalibrationSectorSz / IRDA_GETN - 1)
            ret = GetBinDump2(FilePath, st, st)
            If ret = False Then Return -8

            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ)
                Case 1
                    ret = GetBinDump2(FilePath, ed, ed2, LG_CALIBRATION_SZ)
                Case 2
                    ret = GetBinDump2(FilePath, st + 1, st2, LG_CALIBRATION_SZ)
                Case 3
            End Select

            If ret = False Then Return -8
            'セッティング
            st = system.Math.Round(SettingSectorSp / IRDA_GETN)
            ed = system.Math.Round(SettingSectorEp / IRDA_GETN)
            st2 = system.Math.Round(st + SettingSectorSz / IRDA_GETN - 1)
            ed2 = system.Math.Round(ed + SettingSectorSz / IRDA_GETN - 1)
            ret = GetBinDump2(FilePath, st, st)
            If ret = False Then Return -8

            Select Case inRecord(SettingSectorSp, LG_SETTING_REC_SZ)
                Case 1
                    ret = GetBinDump2(FilePath, ed, ed2, LG_SETTING_REC_SZ)
                Case 2
                    ret = GetBinDump2(FilePath, st + 1, st2, LG_SETTING_REC_SZ)
                Case 3
            End Select

            If ret = False Then Return -8

            Return 0
        Catch ex As Exception
            ' The exception is logged with its stack trace before -9 is returned; -8 earlier means
            ' a block transfer failed.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary> フラッシュメモリを０にするか確認する </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, _
                                 Optional ByVal recsize As Integer = 0) As Boolean
        ' Copies blocks sb through eb inclusive from the device into the dump file, one
        ' IRDA_GETN-byte block per EP read; with recsize set it stops after writing the first
        ' block inRecord does not report as fully filled, and it returns True then and after eb,
        ' False only when a read fails.
        m_CommTimeOut = g_Setting.TimeOutA 'タイムアウト設定
        Dim address As Long
        Dim cnt As String
        Dim rdat(IRDA_GETN - 1) As Byte
        Dim scom As String = "EP"
        Dim ret As Integer

        Const stype As String = "R"
        cnt = sb
        Dim cntb As String
        Do
            ' Byte offset of the block in the file is block number times block size, e.g. block 26
            ' with 256-byte blocks lands at byte 6656.
            address = system.Math.Round(IRDA_GETN * cnt)
            ' The block number goes out as four upper-case hex digits, zero-padded: block 26
            ' becomes 001A; numbers above &HFFFF keep only their low four digits.
            cntb = Right("0000" & Hex(cnt), 4)
            Dim flg As Boolean = True
            ' Waits while another send is pending; WaitSendControl is cleared on the first pass
            ' only, and the 10 ms sleeps with DoEvents keep the UI responsive while WaitSendStatus
            ' stays set.
            Do While WaitSendControl = True Or WaitSendStatus = True
                If flg = True Then
                    debugCommanIn("停止")
                    flg = False
                    WaitSendControl = False
                End If

                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
            Loop
            ' The binary reply fills rdat, which is sized to exactly one block.
            ret = SendStrReceiveBin(scom, stype, cntb, ChrW(4), rdat, IRDA_GETN)
            If ret <> 0 Then
                debugCommanIn("ret= " & ret)
                ' After a failed read a connection check is sent and its result ignored, and the
                ' copy reports failure, which the caller turns into -8.
                ret = Cradle.DeviceConnectionConfirmRead()
                Return False
            End If

            ' The file is opened and closed for every block, so the bytes are on disk before
            ' inRecord opens the same file separately.
            Dim fs As New System.IO.FileStream(FilePath, System.IO.FileMode.Open)
            Dim bw As New System.IO.BinaryWriter(fs, System.Text.Encoding.ASCII)
            bw.Seek(address, System.IO.SeekOrigin.Begin)
            bw.Write(rdat)
            bw.Close()
            If recsize <> 0 Then
                ' Break mode is used, so a blank record among the checked bytes ends the copy once
                ' this block has been written.
                If inRecord(address, recsize, True) <> 2 Then
                    debugCommanIn("全て実でない " & cnt & ":" & eb)
                    Exit Do
                End If
            End If
            cnt = cnt + 1

            If cnt > eb Then
                Exit Do
            End If
        Loop
        debugCommanIn("完了　" & cnt & ":" & eb)
        Return True

    End Function

    ''' <summary>指定した範囲にレコードが存在するか否か検査する</summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer
        ' Reads one IRDA_GETN-byte block at address back from the dump file and classifies it:
        ' sts1 flags a record with no byte other than &HFF, sts2 a record with data, and
        ' sts2*2+sts1 gives 1 for blank only, 2 for data only and 3 for both.
        Dim sts1 As Integer
        Dim sts2 As Integer
        Dim filechk As Integer
        filechk = FreeFile()
        filechk = FreeFile()
        FileOpen(filechk, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
        Dim rdat As Byte()
        ' The bytes come from the file, not the device, so GetBinDump2 must already have written
        ' this block.
        rdat = getFlashDump(filechk, address, IRDA_GETN)
        FileClose(filechk)
        sts1 = 0
        sts2 = 0
        Dim flg As Boolean
        Dim ito1, ito2 As Integer
        ' Steps through the block in recsize strides; with break set it stops at the first blank
        ' record, and it also stops once both kinds have been seen, since the result is then fixed
        ' at 3.
        For ito2 = 0 To IRDA_GETN - 1 Step recsize
            flg = False
            For ito1 = 0 To recsize - 1
                If rdat(ito1) <> &HFF Then
                    flg = True
                    Exit For
                End If
            Next
            If flg = False Then
                sts1 = 1  '非読込み
                If break = True Then Exit For
            Else
                sts2 = 1  '読込み済み
            End If
            If sts1 = 1 And sts2 = 1 Then
                'レコードタイプが不整合
                Exit For
            End If
        Next
        Return sts2 * 2 + sts1
    End Function

    ''' <summary> データログ消去実行 </summary>
    Public Overrides Function DataLogClearExec() As Integer
        Try
            ' Complete is cleared first and set only when the first data character at offset 10 is
            ' ACK (ChrW(6)); any other reply leaves it False while the method still returns 0.
            m_DataLogClear.Complete = False
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "XC"
            Const stype As String = "W"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            If rdat.Substring(10, 1) = ChrW(6) Then
                m_DataLogClear.Complete = True
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> 工場出荷設定の復旧(読込み) </summary>
    Public Function RecoveryFactorySettings() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "FB"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""
            ' Same FB command as SaveFactorySettings but with the R type instead of W; the reply
            ' is not inspected.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> 工場出荷設定の保存(書き込み) </summary>
    Public Function SaveFactorySettings() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "FB"
            Const stype As String = "W"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> アラーム設定オール0の復旧(読込み) </summary>
    Public Function RecoveryAlarmSettings() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "AJ"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""
            ' Same AJ command as SaveAlarmSettings but with the R type; only the send result
            ' decides the return value.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> アラーム設定オール0の保存(書き込み) </summary>
    Public Function SaveAlarmSettings() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "AJ"
            Const stype As String = "W"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>電源OFF</summary>
    Public Overrides Function PowerOffWrite() As Integer
        Try
            ' Cleared first so that a send failure, an exception or a reply without ACK all leave
            ' Write False.
            m_PowerOff.Write = False
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "RO"
            Const stype As String = "W"
            Dim scon As String = ""
            Dim rdat As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            If rdat.Substring(10, 1) = ChrW(6) Then
                m_PowerOff.Write = True
            Else
                m_PowerOff.Write = False
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>N2キャリブレーション許可</summary>
    Public ReadOnly Property N2CalEnable() As Boolean
        Get
            ' Holds the result of the last ReadN2CalEnable, which clears it before each read.
            Return m_N2CalEnable
        End Get
    End Property

    ''' <summary>指定キャリブレーション結果確認</summary>
    Public Property N2CalResult() As Integer
        Get
            ' Filled by ExecN2CalCheck from the reply and also writable from outside.
            Return m_N2CalResult
        End Get
        Set(ByVal value As Integer)
            m_N2CalResult = value
        End Set
    End Property

    ''' <summary>N2キャリブレーション実行</summary>
    Public Function ExecN2Cal() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "SN"
            Const stype As String = "W"
            ' The parameter is the cradle's serial number padded with spaces to 20 characters.
            Dim scon As String = Cradle.SerialNumber.Read.PadRight(20, " ")
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>N2キャリブレーション確認</summary>
    Public Function ExecN2CalCheck() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "SN"
            Const stype As String = "C"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' One reply character is stored as an Integer by implicit conversion; a non-digit
            ' there throws, so -9 is returned and the previous result is kept.
            m_N2CalResult = rdat.Substring(10, 1)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>N2キャリブレーションEnable読込み</summary>
    Public Function ReadN2CalEnable() As Integer
        Try
            m_N2CalEnable = False
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "SN"
            Const stype As String = "S"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Enabled only when the trimmed character at offset 10 converts to 1; a non-numeric
            ' character throws, leaving the flag False from above and returning -9.
            m_N2CalEnable = IIf(CInt(rdat.Substring(10, 1).Trim) = 1, True, False)
            ' When N2 calibration is not allowed, m_IRAir is forced to 1.
            If m_N2CalEnable = False Then
                m_IRAir = 1
            End If
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> バンプテストを実行する </summary>
    Public Overrides Function BumpExec() As Integer
    End Function

    ''' <summary>
    ''' Sends the bump test and reads back judgements, values and time per sensor; the parameter is
    ''' serial (20 chars), a comma, the threshold as two characters, then one 8-character field per
    ''' sensor, so two sensors give serial,threshold,value1,value2.
    ''' </summary>
    Public Overloads Function BumpExec(ByVal sensorValue() As Single) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "D2"
            Const stype As String = "W"
            Dim scon As String = Cradle.SerialNumber.Read.PadRight(20) & "," & CStr(CInt(g_Setting.BumpTestThreshold)).PadLeft(2, " ")
            Dim st As String = ""
            Dim vs As String = ""
            Dim rdat As String = ""
            For ito As Integer = 0 To SensorCmdCount - 1
                ' A value of -1 goes out as eight asterisks; otherwise the value is formatted with
                ' the sensor's decimal point, and any result other than five asterisks marks that
                ' sensor for the bump mail.
                If sensorValue(ito) = -1 Then
                    st = st & vs & "*".PadRight(8, "*")
                Else
                    'ガス濃度フォーマット変換
                    Dim sensorValueA As String = g_ClsOther.GasValueAtFormatSendPoint(True, sensorValue(ito), m_Point.Read.Point(ito), 8)
                    st = st & vs & sensorValueA
                    If sensorValueA = "*****" Then

                    Else
                        m_SDMMailBump(ito).Yes = True
                    End If
                End If
                ' vs is empty on the first pass so st has no leading comma; after the loop it is a
                ' comma that separates the threshold from the first value.
                vs = ","
            Next
            'コマンド送信
            scon = scon & vs & st
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Judge characters sit one per sensor from offset 10; the mail copy is taken only for
            ' sensors marked while building the command.
            For ito1 As Integer = 1 To SensorCmdCount
                m_BumpResult.Read.judge(ito1 - 1) = rdat.Substring(10 + ito1 - 1, 1)
                If m_SDMMailBump(ito1 - 1).Yes = True Then
                    m_SDMMailBump(ito1 - 1).PassFail = m_BumpResult.Read.judge(ito1 - 1)
                End If
            Next
            For ito1 As Integer = 1 To SensorCmdCount

                ' Each sensor has an 18-character slot: result at 16+i*18 and test value at
                ' 25+i*18 with i from 0, e.g. the second sensor's result at 34 and test value at
                ' 43.
                st = rdat.Substring(16 + (ito1 - 1) * 18, 8)

                ' Eight asterisks in either field are stored as -121.0F instead of parsed.
                If st = "********" Then
                    m_BumpResult.Read.result(ito1 - 1) = -121.0F
                Else
                    m_BumpResult.Read.result(ito1 - 1) = CSngComma(rdat.Substring(16 + (ito1 - 1) * 18, 8))
                End If
                If m_SDMMailBump(ito1 - 1).Yes = True Then
                    m_SDMMailBump(ito1 - 1).After_TestResult = m_BumpResult.Read.result(ito1 - 1)
                End If
                st = rdat.Substring(25 + (ito1 - 1) * 18, 8)

                If st = "********" Then
                    m_BumpResult.Read.test(ito1 - 1) = -121.0F
                Else
                    m_BumpResult.Read.test(ito1 - 1) = CSngComma(rdat.Substring(25 + (ito1 - 1) * 18, 8))
                End If

                If m_SDMMailBump(ito1 - 1).Yes = True Then
                    m_SDMMailBump(ito1 - 1).Before_TestGas = m_BumpResult.Read.test(ito1 - 1)
                End If

            Next
            For ito1 As Integer = 1 To SensorCmdCount
                ' Every sensor gets the same execution time, parsed from the 12 yyMMddHHmmss
                ' characters at offset 106.
                m_BumpResult.Read.execDate(ito1 - 1) = yyMMddHHmmss2DateTime(rdat.Substring(106, 12))
                If m_SDMMailBump(ito1 - 1).Yes = True Then
                    m_SDMMailBump(ito1 - 1).ResultTime = m_BumpResult.Read.execDate((ito1 - 1))
                End If
            Next
            Return 0
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>新濃度リアルタイム表示データ送出</summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "EX"
            Const stype As String = "W"
            Dim scon As String = dat
            Dim rdat As String = ""
            'コマンド送信
            Dim cnt As Integer = 1
            Dim ret As Integer
            Do While True
                ret = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
                If ret <> 0 Then
                    Return ret
                End If
                If ChrW(6) = rdat.Substring(10, 1) Then
                    Exit Do
                End If
                If cnt > g_Setting.MaxRetry Then
                    Return -5
                End If
                cnt = cnt + 1
            Loop

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> 新濃度 </summary>
    Public Overrides Function NowDensityValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "DN"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Data are parsed only when the first data character is not ACK; a bare ACK reply
            ' returns -5.
            If rdat.Substring(10, 1) <> ChrW(6) Then
                Dim st As String
                For ito As Integer = 1 To SensorCmdCount
                    'ガス濃度のフォーマットを汎用表示値へ変換
                    'デバイスから読み込んだガス濃度データは、各ガス種の小数点表示と桁表示を行っている。
                    'このフォーマットを汎用表示用(New)に変換する
                    st = rdat.Substring(10 + (ito - 1) * 9, 8).Replace("+", "").Trim
                    If st <> "********" Then
                        m_NowDensityValue.Read.SensorValue(ito - 1) = g_ClsOther.CheckToGasValuePoint(True, st, m_Point.Read.Point(ito - 1))
                    Else
                        ' A field of eight asterisks is stored as the fixed value 56797.0F rather
                        ' than converted.
                        m_NowDensityValue.Read.SensorValue(ito - 1) = 56797.0F
                    End If
                Next
            Else
                Return -5
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> フォトダイオード電圧値読込み </summary>
    Public Overrides Function ADValueRead() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "HA"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            ' Drops the 10-character header and splits the rest on commas; channels 0 through 17
            ' are copied with plus signs turned into spaces, and fewer than 18 fields throws and
            ' returns -9.
            rdat = rdat.Substring(10)
            Dim wk() As String = rdat.Split(",")
            For ito As Integer = 0 To 17
                m_ADValue.Read.Ch(ito) = wk(ito).Replace("+", " ")
            Next
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> デバイス接続確認読込み </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "RC"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If

            ' The model name is the 8 characters after the header; containing the Pro model string
            ' selects the Pro name, anything else falls back to the base model name.
            Dim model As String = rdat.Substring(10, 8).Trim
            If InStr(model, "GX-3RPro") <> 0 Then
                m_Model = "GX-3R Pro"
            Else
                m_Model = "GX-3R"
            End If

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary> パワーステータス電池読込み </summary>
    Public Overrides Function BatteryRead() As Integer
        Try
            ' Reset to 0 so a failed read leaves 0 instead of the last level; the level is the
            ' single trimmed character at offset 10.
            m_battery.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Const scom As String = "HB"
            Const stype As String = "R"
            Dim scon As String = ""
            Dim rdat As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(scom, stype, scon, ChrW(4), rdat, 10, "02")
            If ret <> 0 Then
                Return ret
            End If
            m_battery.Read = rdat.Substring(10, 1).Trim

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function

    ''' <summary>アラームポイントチェック</summary>
    Public ReadOnly Property AlarmCheck() As BaseCommunication.StructureCommandResponse29
        Get
            ' Returns the stored structure as it is; reading the property sends nothing to the
            ' device.
            Return m_AlarmCheck
        End Get
    End Property

End Class
