' Downloads a connected instrument's whole parameter set through its cradle, saves it to the
' database and, when a member flag allows, also pulls its logs. getAllParameter calls a long fixed
' series of Read methods on the device, each returning 0 on success. A nonzero result marks the
' run as failed and checks the cradle link; the run stops only when that check also fails or the
' cradle reports the slot unused. After the reads it sets the device clock to the PC time, then
' replaces this device's stored rows inside one locked transaction and reports the outcome to the
' main form's log list and the cradle status.
Imports System.Math

Partial Public Class GX2012
    Inherits BaseDevice

#Region "Function"
    ''' <summary>
    ''' Returns 0 when the run finishes or is cut short by a lost cradle connection, -9 when the
    ''' database transaction fails or the thread is aborted, and -10 on any other exception. A
    ''' failed read alone does not change the return value; it only sets the cradle status to
    ''' failure after saving.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Int32
        Dim returnValue As Int32
        ' Set by any failed read or a serial number mismatch and never cleared. Saving still goes
        ' ahead when it is True; it only decides whether the failure status and Message598 are
        ' reported.
        Dim isError As Boolean = False
        Dim msg As String
        ' Stamped once the device clock has been read and passed to InsertDeviceLog as the time of
        ' this download.
        Dim dtLastDownload As DateTime

        Dim index As Int32
        Dim conn As General.OleDbCon = Nothing
        Dim datetimeNow As DateTime
        Dim intTmp As Int32
        Dim StrSql As String
        Dim tempLogItem As Integer

        Try
            ' Each block below follows the same pattern. A nonzero read result flags the error,
            ' then asks the cradle whether the device is still there. If that query fails or
            ' answers "NOTUSED", Exit Try leaves the outer Try, which skips every later read, the
            ' database save and the log download, and the function returns 0. Otherwise the next
            ' parameter is still read.
            intTmp = Me.StationIDRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.UserIDRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If


            ' The gas data must be read before the sensor labels below, because they are built
            ' from its names and units.
            intTmp = Me.AllGasDataRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' Builds one label per sensor slot as name followed by unit in parentheses, for
            ' example name "O2" and unit "vol%" give "O2(vol%)". A slot with an empty gas name
            ' gets an empty label, so its unit is ignored.
            For index = 0 To SensorCount - 1
                If AllGasData.Read.GasName(index) <> "" Then
                    Sensor(index) = AllGasData.Read.GasName(index) & "(" & AllGasData.Read.Unit(index) & ")"
                Else
                    Sensor(index) = ""
                End If
            Next

            intTmp = Me.RomNumberRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.SUMValueRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.FlowValueThresholdRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.PressureOffsetRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.ADValueRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' Channel 0 of the A/D values becomes the base flow. It is taken whatever result code
            ' ADValueRead returned just before.
            Me.BaseFlow = CInt(ADValue.Read.Ch(0))

            intTmp = Me.FlammablePatternRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.FlammableNewRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.AlarmPatternRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.CalibrationIntervalRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.CalibrationReminderRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.CalibrationPeriodCheckMethodRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.IntervalTrendCycleRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.IDVisibleOnOffRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LaunchBreakOnOffRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.AlarmSilenceOnOffRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.ConfirmationBeepRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.DataLogOverwriteOnOffRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LCDBacklightTimeRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.ZeroFollowerRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.OxyAlarmTypeRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.DemandZeroSpanFCDispRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LBModeRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.PasswordSetRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.AutoZeroRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LanguageRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BatteryRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpCondRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.STEL_TWAFunctionRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.AlarmFunctionRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.HcTableNoRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' Reads table entries 1 through 5 in turn. An Exit Try inside the loop still leaves
            ' the whole outer Try, not just the loop.
            For tempLogItem = 1 To 5
                intTmp = Me.HcTableRead(tempLogItem)
                If intTmp <> 0 Then
                    isError = True
                    intTmp = Cradle.DeviceConnectionConfirmRead()
                    If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next

            intTmp = Me.SPENoRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.DispPeakBarRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.ppmAutoRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.CustomizeRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpReminderRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpIntervalRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpPeriodCheckMethodRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpFuncRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.BumpLimitChekALLRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.CalLimitChekALLRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.PumpOffDisplayRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.DataLogClearRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.ShDryRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            ' The device clock is read here, before DateTimeWrite further down overwrites it with
            ' the PC time.
            intTmp = Me.DateTimeRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If


            ' Taken after the device time read and before the alarm and calibration history reads,
            ' so the log record gets this point of the sequence as its download time.
            dtLastDownload = Now

            intTmp = Me.FirstAlarmRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.SecondAlarmRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.STELAlarmRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.TWAAlarmRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.AutoCALDensityRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LastCalibrationRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.LastBumpRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            intTmp = Me.SerialNumberRead
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If
            ' The serial number just read must match the one this object was created for. A
            ' mismatch flags the run as failed but does not stop it.
            If Me.SerialNo <> Me.SerialNumber.Read Then isError = True

            ' Done last among the device calls so every earlier read sees the device's own clock.
            ' The same time value is passed to the write.
            datetimeNow = Now
            intTmp = Me.DateTimeWrite(datetimeNow)
            If intTmp <> 0 Then
                isError = True
                intTmp = Cradle.DeviceConnectionConfirmRead()
                If intTmp <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            Try
                ' The start and end log lines bracket the locked database section, so a missing
                ' "end" line for a serial points to a failure or abort inside it.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "SyncLock start " & Me.SerialNo)
                ' Locks on a string literal, so every thread locking the same literal waits here.
                ' This serializes database saves across devices handled at the same time.
                SyncLock ("<DB_PASSWORD>")
                    conn = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
                    ' The three deletes and the inserted log record are committed together. Any
                    ' exception before CommitTrans rolls all of them back, so the old rows for
                    ' this ID stay in place.
                    conn.BeginTrans()
                    Try
                        ' Removes this device's existing rows from all three tables by ID before
                        ' InsertDeviceLog writes the freshly read values, so each ID keeps only
                        ' one current set.
                        StrSql = "DELETE"
                        StrSql = StrSql & " FROM IDS"
                        StrSql = StrSql & " WHERE ID = " & ID
                        conn.ExecuteSql(StrSql)
                        StrSql = "DELETE"
                        StrSql = StrSql & " FROM SETUP2012"
                        StrSql = StrSql & " WHERE ID = " & ID
                        conn.ExecuteSql(StrSql)
                        StrSql = "DELETE"
                        StrSql = StrSql & " FROM FACTORY2012"
                        StrSql = StrSql & " WHERE ID = " & ID
                        conn.ExecuteSql(StrSql)

                        ' Uses the same open connection, so the insert belongs to the transaction
                        ' started above.
                        Me.InsertDeviceLog(0, ID, conn, dtLastDownload)
                        ' Even a run with failed reads is saved and committed. The cradle is
                        ' marked as failed and Message598 is logged with the trimmed serial
                        ' number, and then the normal Message100 is logged as well.
                        If isError = True Then
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, msg)
                        End If
                        msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, msg)
                        conn.CommitTrans()
                    Catch ex1 As Threading.ThreadAbortException
                    Catch ex As Exception
                        ' Any other failure inside the transaction rolls back, logs Message568 and
                        ' returns -9. The Finally below still runs, so the connection is closed
                        ' before the function returns.
                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
                        conn.RollbackTrans()

                        '// Write LOG MSG
                        msg = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, msg)

                        Return -9
                    End Try
                End SyncLock
                ' Reached only when the transaction committed, because the error branch returns
                ' from inside the lock.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "SyncLock end " & Me.SerialNo)
            Finally
                ' Runs on success, on the -9 return and on exceptions, so the connection is always
                ' disconnected and cleared before control leaves this block.
                If conn IsNot Nothing Then
                    conn.Disconnect()
                    conn = Nothing
                End If
            End Try


            ' This tests the class member intTmp, not the local of the same name used for read
            ' results above. Logs are downloaded only when that member equals 1.
            If Me.intTmp = 1 Then
                Dim timespanTmp As TimeSpan
                ' datetimeTmp is a member holding the download start time, used below to measure
                ' how long DownloadLogs took.
                datetimeTmp = Now
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "S " & Now)
                intTmp = DownloadLogs()
                timespanTmp = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, "E " & Now)
                ' Logs the elapsed time as minutes and seconds in two digits each. For example, 75
                ' seconds gives "01:15". The hours part is not shown, so 1 h 2 min 3 s also prints
                ' as "02:03".
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.NORMAL, "Download DM->PC (" & Trim(Me.SerialNo) & ") " & Format(timespanTmp.Minutes, "00") & ":" & Format(timespanTmp.Seconds, "00"))
            End If
        Catch ex1 As Threading.ThreadAbortException
            ' A thread abort at any point, including one raised again from the inner handler, is
            ' reported with Message571 combined with String171 and returns -9.
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, msg)

            Return -9
        Catch ex As Exception
            ' Any unexpected exception outside the database section writes its message and stack
            ' trace to the application log, shows Message000 and returns -10.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & ControlChars.CrLf & ex.StackTrace)
            '// Write LOG MSG
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)

            Return -10
        End Try

        ' returnValue is never assigned in this method, so every path that reaches here returns 0.
        ' That includes runs stopped early by Exit Try and runs saved with isError set.
        Return returnValue
    End Function
#End Region

End Class
