' Implements device commands and log-download buffers for the CX2 device over a command and
' response link. Each command method sets m_CommTimeOut, builds a command, subcommand and data
' string, and calls MakeCmdStrAndSendCmdStr. It then parses the payload that starts at offset 10
' of the reply into a Read field. These methods return 0 on success, the send result when it is
' nonzero, -5 when echo or ACK retries run out, and -9 on an exception. DownloadLogs and
' FlashMemoryPartRead run their database reads inside one transaction under a shared lock. The
' buffer routines reset or fill the header, history and event buffers, using -101 and 1900-01-01
' as unset markers and ch2port to map a channel to a port, where -1 means no port.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

    '2008.06.06

    '2008.06.06
    'ログ用構造体

    '2008.06.06
    'ガスイベントリスト

    '2007.08.30
    'ログ用構造体

    '2008.01.16
    'ログ用構造体

    'v3.1.0.0_13
    'Warm Up Time
    Public Function WarmUpTimeRead() As Integer

        ' Read is reset to 0 first, so a failed or thrown call leaves 0 in m_WarmUpTime.Read
        ' instead of a stale value.
        Try
            'Struct に初期値を代入
            m_WarmUpTime.Read = 0

            'タイムアウトを設定
            m_CommTimeOut = g_Setting.TimeOutA

            '送信コマンド (送信する文字列を代入してください)
            Dim cmd As String = "WT"
            ' An empty data field makes this a plain read request with no payload.
            Dim subcmd As String = "R"
            Dim dat As String = ""

            '受信文字列 (必要に応じて初期化してください)
            Dim datRcv As String = ""

            '通信処理
            Dim lngRet As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "02")

            ' A nonzero send result is passed straight back to the caller, and Read stays at 0.
            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                WarmUpTimeRead = lngRet
                Exit Function
            End If
            ' The payload is two hex characters at offset 10, so "1E" gives CInt("&H1E") = 30. A
            ' reply shorter than 12 characters throws, and the method returns -9.
            m_WarmUpTime.Read = CInt("&H" & datRcv.Substring(10, 2))
            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。

            '正常終了
            WarmUpTimeRead = 0
        Catch ex As Exception
            ' Any parse or substring exception becomes -9, and the exception detail is not logged
            ' here.
            WarmUpTimeRead = -9
        End Try

    End Function

    'v3.1.0.0_13
    'Warm Up Time
    Public Function WarmUpTimeWrite(ByVal time As Integer) As Integer

        ' Writes the warm-up time as two hex digits and retries until the device echoes the same
        ' digits back.
        Try
            '通信タイムアウトを設定します。
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "WT"
            Dim subcmd As String = "W"
            ' Hex then left pad, so time = 10 gives "A" and then "0A". Values above 255 yield
            ' three or more digits, because PadLeft never truncates.
            Dim dat As String = Hex(time).PadLeft(2, "0"c)

            Dim datRcv As String = ""
            Dim lngRet As Integer

            ' TryLimit counts attempts from 1. With MaxRetry = 3 the loop sends at most 4 times
            ' before returning -5.
            Dim TryLimit As Integer = 1
            Do
                ' Each retry resends the same command and overwrites datRcv with the newest reply.
                lngRet = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "02")

                If lngRet <> 0 Then
                    WarmUpTimeWrite = lngRet
                    Exit Function
                End If

                ' The echo check compares as many characters as were sent, starting at reply
                ' offset 10. A match is the only way out of the loop besides an error return.
                If dat = datRcv.Substring(10, dat.Length) Then
                    Exit Do
                End If

                ' The limit is checked only after a mismatch, so a correct echo on the last
                ' allowed attempt still succeeds.
                If TryLimit > g_Setting.MaxRetry Then
                    WarmUpTimeWrite = -5
                    Exit Function
                Else
                    TryLimit += 1
                End If
            Loop

            ' After a confirmed echo, the echoed value is stored as the current Read, so "0A"
            ' stores 10.
            m_WarmUpTime.Read = CInt("&H" & datRcv.Substring(10, 2).Trim())

            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。

            '正常終了
            WarmUpTimeWrite = 0
        Catch ex As Exception
            ' Exceptions, including a reply too short for Substring, end as -9.
            WarmUpTimeWrite = -9
        End Try

    End Function

#Region "partial Function and Sub"
    ''' <summary>
    ''' Reads a one-character decimal setting with the BP command.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer

        Try
            'Struct に初期値を代入
            m_BalvePomp.Read = 0

            'タイムアウトを設定
            m_CommTimeOut = g_Setting.TimeOutA

            '送信コマンド (送信する文字列を代入してください)
            Dim cmd As String = "BP"
            ' Subcommand R asks for the stored value and sends no data.
            Dim subcmd As String = "R"
            Dim dat As String = ""

            '受信文字列 (必要に応じて初期化してください)
            Dim datRcv As String = ""

            '通信処理
            Dim lngRet As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "01")

            ' On a send failure Read keeps the 0 set at the start.
            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                BalvePompRead = lngRet
                Exit Function
            End If
            ' The value is a single decimal character at offset 10. A blank character makes
            ' CInt("") throw, which returns -9.
            m_BalvePomp.Read = CInt(datRcv.Substring(10, 1).Trim())
            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。

            '正常終了
            BalvePompRead = 0
        Catch ex As Exception
            ' Every exception maps to -9 without logging.
            BalvePompRead = -9
        End Try


    End Function

    ''' <summary>
    ''' Writes the BP setting once, with no echo comparison or retry, unlike WarmUpTimeWrite.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer

        Try
            '通信タイムアウトを設定します。
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmd As String = "BP"
            Dim subcmd As String = "W"
            ' The Integer is converted to its decimal text implicitly, which Option Strict Off
            ' allows, so 1 is sent as "1".
            Dim dat As String = value
            Dim datRcv As String = ""
            Dim lngRet As Integer

            ' "01" is passed where the warm-up and display commands pass "02". The same value is
            ' used by the other BP, CP and DD calls.
            lngRet = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "01")

            If lngRet <> 0 Then
                BalvePompWrite = lngRet
                Exit Function
            End If

            'コマンド解析
            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。
            m_BalvePomp.Read = CInt(datRcv.Substring(10, 1).Trim())

            '正常終了
            BalvePompWrite = 0
        Catch ex As Exception
            BalvePompWrite = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the CP value as up to four decimal characters and leaves both fields at 0 when the
    ''' field is blank.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer

        Try
            'Sturuct に初期値を代入
            m_FlowValueThreshold.Read = 0
            ' OptRead is cleared here but not set anywhere in this method, so callers see 0 for it
            ' after every call.
            m_FlowValueThreshold.OptRead = 0

            'タイムアウトを設定
            m_CommTimeOut = g_Setting.TimeOutA

            '送信コマンド (送信する文字列を代入してください)

            Dim cmd As String = "CP"
            ' R requests the stored value, and the payload is parsed from offset 10.
            Dim subcmd As String = "R"
            Dim dat As String = ""

            '受信文字列 (必要に応じて初期化してください)
            Dim datRcv As String = ""

            '通信処理
            Dim lngRet As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "01")

            ' On failure both Read and OptRead stay at 0.
            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                FlowValueThresholdRead = lngRet
                Exit Function
            End If
            ' Four characters are taken and trimmed, so "  50" gives "50" and then 50. Four blanks
            ' give "", and Read stays 0.
            Dim flow As String = datRcv.Substring(10, 4).Trim()
            If flow <> "" Then
                m_FlowValueThreshold.Read = CInt(flow)
            End If
            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。

            '正常終了
            FlowValueThresholdRead = 0
        Catch ex As Exception
            ' Non-numeric text in the four characters throws in CInt and is reported as -9.
            FlowValueThresholdRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Reads the DD value with the same four-character parse as FlowValueThresholdRead.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer

        Try
            'Sturuct に初期値を代入
            m_FlowVolume.Read = 0

            'タイムアウトを設定
            m_CommTimeOut = g_Setting.TimeOutA

            ' DD with subcommand R and no data is the read request for this value.
            Dim cmd As String = "DD"
            Dim subcmd As String = "R"
            Dim dat As String = ""

            '受信文字列 (必要に応じて初期化してください)
            Dim datRcv As String = ""

            '通信処理
            Dim lngRet As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "01")

            ' Send failures return the send code and leave Read at 0.
            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                FlowVolumeRead = lngRet
                Exit Function
            End If
            ' A blank field is treated as "no value" and keeps the 0 assigned above, rather than
            ' failing.
            Dim flow As String = datRcv.Substring(10, 4).Trim()
            If flow <> "" Then
                m_FlowVolume.Read = CInt(flow)
            End If
            'Readの左側はGet時に設定したRead,Writeプロパティ。StructureCommandResponseX型（Xは数値）から呼び出します。取得した値を代入してください。

            '正常終了
            FlowVolumeRead = 0
        Catch ex As Exception
            ' Unlike the other command methods, this one logs the exception message and stack
            ' trace before returning -9.
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & vbNewLine & ex.StackTrace)
            FlowVolumeRead = -9
        End Try

    End Function

    ''' <summary>
    ''' Sends caller-supplied text with EX W and repeats until the device answers with ACK at offset
    ''' 10.
    ''' </summary>
    Friend Overrides Function RefreshDisplay(ByVal dat As String) As Integer

        Try
            '通信タイムアウトを設定します。
            m_CommTimeOut = g_Setting.TimeOutA


            Dim cmd As String = "EX"
            Dim subcmd As String = "W"
            ' The text is sent unchanged; any formatting is the caller's job.
            Dim sendData As String = dat
            Dim datRcv As String = ""
            Dim lngRet As Integer

            ' This uses the same retry count as WarmUpTimeWrite: MaxRetry + 1 sends at most before
            ' -5.
            Dim TryLimit As Integer = 1
            Do
                lngRet = MakeCmdStrAndSendCmdStr(cmd, subcmd, sendData, EOT, datRcv, 10, "02")

                ' A transport error ends at once with that code and is not retried.
                If lngRet <> 0 Then
                    RefreshDisplay = lngRet
                    Exit Function
                End If

                ' Only the first payload character is checked. Any other character counts as a
                ' rejected send and triggers a retry.
                If ACK = datRcv.Substring(10, 1) Then
                    Exit Do
                End If

                ' When retries run out, -5 tells the caller the device never acknowledged.
                If TryLimit > g_Setting.MaxRetry Then
                    RefreshDisplay = -5
                    Exit Function
                Else
                    TryLimit += 1
                End If
            Loop

            '正常終了
            RefreshDisplay = 0
        Catch ex As Exception
            ' Exceptions, such as a reply shorter than 11 characters, return -9.
            RefreshDisplay = -9
        End Try

    End Function

    ''' <summary>
    ''' Sends subcommand C for the caller's command and reports whether the send call succeeded. The
    ''' raw code is kept in m_Complete.Ret.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Try
            'タイムアウトを設定
            m_CommTimeOut = g_Setting.TimeOutA

            '送信コマンド (送信する文字列を代入してください)
            Dim subcmd As String = "C"
            ' The completion query carries no data.
            Dim dat As String = ""

            '受信文字列 (必要に応じて初期化してください)
            Dim datRcv As String = ""

            '通信処理
            Dim lngRet As Integer = MakeCmdStrAndSendCmdStr(cmd, subcmd, dat, EOT, datRcv, 10, "02")
            ' The raw code is stored before the branch, so callers can see why the result was
            ' False.
            m_Complete.Ret = lngRet

            ' Success means only that MakeCmdStrAndSendCmdStr returned 0; the reply content is not
            ' examined.
            If lngRet = 0 Then
                m_Complete.Complete = True
            Else
                m_Complete.Complete = False
            End If

            '正常終了
            Return m_Complete.Complete
        Catch ex As Exception
            ' An exception returns True and leaves m_Complete unchanged from this call.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Downloads interval trend, alarm trend, calibration history and power event logs into the
    ''' database in one transaction. It then puts the device back to standby and lights the cradle
    ''' LEDs.
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer

        Dim Msg As String = ""
        Dim con As OleDbCon = Nothing

        Try

            ' The start message is written to the main form's log list before any database work.
            Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, Msg)

            ' Downloaded is set before the reads, so the success message below appears only if it
            ' is still True afterwards.
            Downloaded = True

            ' The connection is opened outside the lock, and the Finally below always disconnects
            ' it.
            con = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            Dim deviceId As Integer = ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "SyncLock start " & SerialNo)
            ' Every download that locks on this same string value runs one at a time, across
            ' devices and threads, for the duration of the transaction.
            SyncLock "DB_PASSWORD_PLACEHOLDER"
                Try

                    ' All four reads share this transaction, so a failure in any of them rolls
                    ' back every earlier insert.
                    con.BeginTrans()

                    ' The reads run in this order and share con. Each is given the device ID.
                    IntervalTrendDataRead(ID, con)

                    AlarmTrendDataRead(ID, con)

                    ' A fixed date in 1899 is passed here, where FlashMemoryPartRead passes a
                    ' caller-supplied date.
                    CalibrationHistoryRead(ID, #12/31/1899#, con)

                    PowerOnOffEventRead(ID, con)

                    con.CommitTrans()

                    ' The completion message is logged only when Downloaded is still True after
                    ' commit.
                    If Me.Downloaded = True Then
                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, Msg)
                    End If


                Catch tex As System.Threading.ThreadAbortException
                Catch ex As Exception
                    ' A failure is logged with its stack trace, the transaction is rolled back and
                    ' Downloaded is cleared. The early return still runs the outer Finally, which
                    ' disconnects.
                    g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & vbNewLine & ex.StackTrace)
                    con.RollbackTrans()

                    Downloaded = False
                    Msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, Msg)
                    ' Returning here skips the standby, LED and auto power-off steps below.
                    Return -9
                End Try
            End SyncLock
            ' A ThreadAbortException caught above is raised again by the runtime at the end of its
            ' handler, so an aborted download never reaches this line or the steps after it.
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "SyncLock end " & SerialNo)

        Finally
            ' The connection is checked for Nothing because the constructor itself may have
            ' thrown.
            If Not con Is Nothing Then
                con.Disconnect()
                con = Nothing
            End If
        End Try

        Try
            ' The status change is shown on the main form before the LED commands are sent.
            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()

            ' The LED write failures are only logged with the cradle port. The method still
            ' continues and falls through with the default return value 0.
            Dim lngRet As Integer = Cradle.CradleLEDWrite(BaseCradle.EnumLED.Orange, BaseCradle.EnumLEDPosition.CAL)

            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, Msg)
            End If

            ' The second LED is set independently of whether the first write succeeded.
            lngRet = Cradle.CradleLEDWrite(BaseCradle.EnumLED.Orange, BaseCradle.EnumLEDPosition.BUMP)

            If lngRet <> 0 Then
                'エラー処理1 (任意で編集してください)
                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, Msg)
            End If

            ' Starts the auto power-off countdown from now; with a 60-second setting, the deadline
            ' is one minute after this line.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            ' Errors in the post-download steps are logged and not reported through the return
            ' value.
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Starts FlashMemoryPartRead on a background thread and returns at once without waiting. The
    ''' thread's result is not passed back to the caller.
    ''' </summary>
    Friend Overrides Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer

        ' The array order must match the indexes Parameterized reads: path, cradle, then date.
        Dim args() As Object = {FilePath, cradle, calDatePc}
        '' 別スレッドへ渡す
        threadFlashMemoryPartRead = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf Me.Parameterized))

        ' バックグラウンドで実行する
        threadFlashMemoryPartRead.IsBackground = True

        ' スレッドスタート
        threadFlashMemoryPartRead.Start(args)

    End Function

    ''' <summary>
    ''' This is the thread entry point. It unpacks the object array and calls FlashMemoryPartRead.
    ''' </summary>
    Private Sub Parameterized(ByVal obj As Object)
        Try

            ' 変換
            Dim args() As Object = CType(obj, Object())
            ' Exceptions from the casts or the read are swallowed here, so a failure on this
            ' thread is silent except for the logging FlashMemoryPartRead does itself.
            FlashMemoryPartRead(CType(args(0), String), CType(args(1), String), CType(args(2), Date))

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Downloads only the calibration history, using calDatePc, under the same lock and transaction
    ''' pattern as DownloadLogs. FilePath and cradle are not used in the body.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer

        Dim Msg As String = ""
        Dim con As OleDbCon = Nothing


        Try

            Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")
            g_MainForm.WriteLogList(1, Msg)

            ' As in DownloadLogs, Downloaded is set before the read and cleared only if it fails.
            Downloaded = True

            con = New OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            Dim deviceId As Integer = ID
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "SyncLock start " & SerialNo)
            ' This locks on the same string value as DownloadLogs, so the two downloads cannot run
            ' their transactions at the same time.
            SyncLock "DB_PASSWORD_PLACEHOLDER"
                Try

                    con.BeginTrans()

                    ' calDatePc is passed through to CalibrationHistoryRead in place of the fixed
                    ' date DownloadLogs uses.
                    CalibrationHistoryRead(ID, calDatePc, con)

                    con.CommitTrans()

                    If Me.Downloaded = True Then
                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message088"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, Msg)
                    End If


                Catch tex As System.Threading.ThreadAbortException
                Catch ex As Exception
                    g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & vbNewLine & ex.StackTrace)
                    ' The rollback discards any partial calibration inserts before -9 is returned.
                    con.RollbackTrans()

                    Downloaded = False
                    Msg = g_ClsAppMessage.GetMessage("Message568")
                    g_MainForm.WriteLogList(1, Msg)
                    Return -9
                End Try
            End SyncLock
            ' Unlike DownloadLogs, this method does not change the status, the LEDs or the auto
            ' power-off time after a download.
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, "SyncLock end " & SerialNo)

        Finally
            If Not con Is Nothing Then
                con.Disconnect()
                con = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Resets the header first and then every gas event to zero counts, with 1900-01-01 as the base
    ''' and event date.
    ''' </summary>
    Private Sub ClearIntervalBuffer()
        ClearHeaderBuffer()

        For i As Integer = 0 To GasEvents.Length - 1
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = #1/1/1900#
            GasEvents(i).Dates = #1/1/1900#
            GasEvents(i).Gas1Event = 0
            GasEvents(i).Gas2Event = 0
        Next i
    End Sub

    ''' <summary>
    ''' Clears every snapshot entry, up to and including UBound.
    ''' </summary>
    Private Sub ClearSnapBuffer()

        For i As Integer = 0 To UBound(GasDatasSnap)
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = 0
            GasDatasSnap(i).Events = 0
        Next i
    End Sub

    ''' <summary>
    ''' Resets the event counter and clears the event entries' sequence number, event code, gas
    ''' number and date.
    ''' </summary>
    Private Sub ClearEventBuffer()
        mDataCount = 0
        For i As Integer = 0 To UBound(GasDatas) - 1
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = 0
            GasDatas(i).GasNo = 0
            GasDatas(i).Dates = #1/1/1900#
        Next i
    End Sub

    ''' <summary>
    ''' Resets the history count and marks each history slot as empty: SeqNo -1, numeric fields
    ''' -101, text fields "".
    ''' </summary>
    Private Sub ClearHistBuffer()
        mCount = 0
        For i As Integer = 0 To UBound(GasDataHist, 2) - 1

            ' The first dimension is handled as two rows, 0 and 1, for each column of the second
            ' dimension.
            For j As Integer = 0 To 1
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).After = -101
                GasDataHist(j, i).Before = -101
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Digit = 0
                GasDataHist(j, i).FullScale = 0
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = -101
                GasDataHist(j, i).LunchBreak = -101
                'v3.1.0.0_37
                GasDataHist(j, i).IR_Hi_Chg = -101
                GasDataHist(j, i).IR_Hi_FullScale = -101
                GasDataHist(j, i).IR_Hi_Point = -101
                GasDataHist(j, i).IR_Hi_Unit = -101
            Next

        Next i
    End Sub

    ''' <summary>
    ''' Returns the log header and per-gas list to unset values and zeroes the event counters that
    ''' go with them.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        ' ChkNulls is given a space and a width: 20 for the serial number, 16 for the station and
        ' user IDs.
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        ' Each gas list entry is marked disabled, with -101 in every numeric setting and
        ' statistic, and its TimeCount is reset to match.
        For i As Integer = 0 To GasLists.Length - 1

            With GasLists(i)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False
                .Warning = -101
                .Alarm = -101
                .Stel = -101
                .Twa = -101
                .Ratio = -101
                'v3.1.0.0_37
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = "" 'Not Equipped
            End With
            TimeCount(i) = 0
        Next i
        ' These counters are reset together with the header so that a new log starts counting
        ' events from zero.
        cntEvent = 0                '2007.08.30
        curDate = #1/1/1900#        '2007.08.30
        mUnitEventCount = 0         '2007.08.30
        mEventCount = 0             '2007.09.03
    End Sub

    ''' <summary>
    ''' Fills the header from the device's current settings for a new log. Each gas list slot is
    ''' filled from the port that ch2port maps it to.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()


        With GasBase
            ' LogNo is -1 here, while ClearHeaderBuffer uses 0. Dates and Last both take the
            ' current time.
            .LogNo = -1
            .Names = ""
            .Dates = Now
            .Last = Now
            .SerialNo = SerialNumber.Read
            .StationID = Me.Station
            .UserID = Me.User
            .FolderID = ""
            .Interval = Me.IntervalTrendCycle.Read
            .Sampling = 0
            .BarHole = False
            .Dcount = 0
            .LunchBreak = 0
            .LEL_lo = 0
            .LEL_hi = 0
            .ppm_lo = 0
            .ppm_hi = 0
            .vol_lo = 0
            .vol_hi = 0
        End With


        Dim copunt As Integer
        For i As Integer = 0 To GasLists.Length - 1
            ' ch2port returns -1 when slot i has no port; otherwise the port index selects the
            ' values read from the device.
            copunt = ch2port(i)

            With GasLists(i)
                'ＣＯＰ
                If copunt <> -1 Then

                    ' Settings are taken from the port index copunt, not from the slot index i.
                    .Names = Me.Name.Read.Data(copunt)
                    .FullScale = Me.FullScale.Read.Data(copunt)
                    .Digit = Me.Digit.Read.Data(copunt)
                    .Points = Me.Point.Read.Point(copunt)
                    .Units = g_ClsOther.CodeUnitStr(Me.Unit.Read.Data(copunt))
                    .Warning = Me.FirstAlarm.Read.SensorValue(copunt)
                    .Alarm = Me.SecondAlarm.Read.SensorValue(copunt)
                    .Stel = Me.STELAlarm.Read.SensorValue(copunt)
                    .Twa = Me.TWAAlarm.Read.SensorValue(copunt)
                    ' Ratio is copied only for port 0. For other ports, Ratio keeps whatever value
                    ' the slot already held.
                    If copunt = 0 Then
                        .Ratio = Me.Ratio.Read.Data(copunt)
                    End If
                    .Enabled = True
                Else
                    .Names = ""
                    .FullScale = -101
                    .Digit = -101
                    .Points = -101
                    .Units = ""
                    '2016.01.26
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                End If
                'センサー設定がありの場合の初期化
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                '_52 IRの初期化、追加
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = "" 'Not Equipped
            End With
            ' Each slot's TimeCount starts again at zero for the new header.
            TimeCount(i) = 0
        Next i

        ' Event counters are reset to zero, the same as in ClearHeaderBuffer.
        cntEvent = 0                'v4.5.2.0_9 2007.08.30
        curDate = #1/1/1900#        'v4.5.2.0_9 2007.08.30
        mUnitEventCount = 0         'v4.5.2.0_9 2007.08.30
        mEventCount = 0             'v4.5.2.0_9 2007.09.03

    End Sub

    ''' <summary>
    ''' Stores a bump result in history column 0. The row is chosen by the port that gasNo maps to,
    ''' and nothing is stored when there is no port.
    ''' </summary>
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)

        Dim copNo As Integer = ch2port(gasNo)

        If copNo <> -1 Then
            ' This expects setHistBuffer to have prepared column 0 already; writing here does not
            ' change mCount.
            GasDataHist(copNo, 0).After = after_result
            GasDataHist(copNo, 0).Before = defore_concentration
            GasDataHist(copNo, 0).BumpJudge = judge
        End If

    End Sub

    ''' <summary>
    ''' Starts a single-entry history at the given date. Column 0 is filled per sensor from the
    ''' current device settings.
    ''' </summary>
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        Try
            ' Clearing first leaves every field at its unset marker, so unmapped channels and
            ' non-zero ports keep -101 for Ratio.
            ClearHistBuffer()
            mDates(0) = dates
            ' mCount = 1 records that only column 0 is in use.
            mCount = 1

            Dim j As Integer
            ' Sensors run from 0 to m_SensorDataCount - 1. The history row is the sensor index i,
            ' and values come from port j.
            For i As Short = 0 To m_SensorDataCount - 1
                j = ch2port(i)
                If j <> -1 Then
                    GasDataHist(i, 0).GasName = Me.Name.Read.Data(j)
                    GasDataHist(i, 0).FullScale = Me.FullScale.Read.Data(j)

                    ' Ratio is filled only when the sensor maps to port 0, the same rule
                    ' setHeaderBuffer applies.
                    If j = 0 Then
                        GasDataHist(i, 0).Ratio = Me.Ratio.Read.Data(j)
                    End If
                    GasDataHist(i, 0).Digit = Me.Digit.Read.Data(j)
                    GasDataHist(i, 0).point = Me.Point.Read.Point(j)
                    GasDataHist(i, 0).unit = g_ClsOther.CodeUnitStr(Me.Unit.Read.Data(j))
                Else
                    GasDataHist(i, 0).GasName = ""
                    GasDataHist(i, 0).FullScale = -101
                    GasDataHist(i, 0).Ratio = -101
                    GasDataHist(i, 0).Digit = -101
                    GasDataHist(i, 0).point = -101
                    GasDataHist(i, 0).unit = ""
                End If
                ' LunchBreak is set to 0 for every sensor, replacing the -101 from the clear.
                GasDataHist(i, 0).LunchBreak = 0    'v4.0.0.0_19
                '_52 IR 初期化追加
                GasDataHist(i, 0).IR_Hi_Chg = -101
                GasDataHist(i, 0).IR_Hi_FullScale = -101
                GasDataHist(i, 0).IR_Hi_Point = -101
                GasDataHist(i, 0).IR_Hi_Unit = "" 'Not Equipped

            Next i

        Catch ex As Exception
            ' Errors, such as an index beyond the history array, are logged, and the buffer is
            ' left partly filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.Release, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

#End Region


End Class
