' Reads a device's full parameter set through its cradle one read routine at a time, stores the
' device's record in the local database, and can then download the device's logs. Each read
' routine returns 0 on success. A nonzero result marks the run as failed, but reading goes on
' unless the cradle's connection check also fails or reports "NOTUSED". In that case control jumps
' to the end label, and the database and download steps are skipped. The reads fill shared members
' such as AllGasData, ADValue and SerialNumber, and later steps depend on them. The database work
' runs under a SyncLock in a single transaction, so threads handling other devices do not
' interleave with it.
#Region "Option and Imports"

Option Strict Off
Option Explicit On 

Imports System.Threading
Imports DockingE2.General

#End Region

Partial Public Class sereis03
    Inherits DockingE2.BaseDevice

#Region "Public Function "
    ''' <summary>
    ''' Returns -9 when the database transaction throws or the thread is aborted, and -10 for any
    ''' other exception. Every other path, including a successful run and a jump to CPHASE_ERR after
    ''' losing the device, ends without a Return statement, so the caller gets the Integer default
    ''' of 0.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer

        Dim lngResult As Integer
        ' Once set, blnFailed is never cleared. It causes the failure status and the failure
        ' message during the database step, but it does not stop the later reads.
        Dim blnFailed As Boolean = False
        Dim strMessage As String
        ' dtmStart is set after the device clock read, not at entry. It is the start time passed
        ' to InsertDeviceLog.
        Dim dtmStart As DateTime
        Dim intIndex As Integer
        ' objConDB starts as Nothing so the Finally block can tell whether a connection was ever
        ' opened before it disconnects.
        Dim objConDB As OleDbCon = Nothing
        Dim dtmNow As DateTime
        Dim strSQL As String

        Try

            'StationID Read
            lngResult = StationIDRead()
            ' Every read below follows this pattern: a failed read flags the run, then asks the
            ' cradle whether the device is still connected. Only a failed check or a "NOTUSED"
            ' answer abandons the run. Otherwise a single bad parameter is tolerated and reading
            ' continues.
            If lngResult <> 0 Then
                blnFailed = True
                ' lngResult is reused for the connection check, so the failing read's own code is
                ' lost once this call returns.
                lngResult = Cradle.DeviceConnectionConfirmRead()
                ' OrElse skips the "NOTUSED" comparison when the check itself failed, so a stale
                ' DeviceConnectionConfirm.Read value is not inspected in that case.
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'UserID Read
            lngResult = UserIDRead
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Read Gas Setting Table
            lngResult = AllGasDataRead()
            ' The gas table must be read before the sensor loop below, because the loop builds its
            ' labels from AllGasData.Read.
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Sensor
            For intIndex = 0 To SensorCount - 1
                ' The label joins the gas name and its unit. For example, the name "CO" with the
                ' unit "ppm" gives "CO(ppm)".
                If AllGasData.Read.GasName(intIndex) <> "" Then
                    Sensor(intIndex) = AllGasData.Read.GasName(intIndex) & "(" & AllGasData.Read.Unit(intIndex) & ")"
                Else
                    ' Slots with no gas name are set to an empty string rather than skipped, so
                    ' Sensor stays aligned index for index with the gas table over all SensorCount
                    ' entries.
                    Sensor(intIndex) = ""
                End If
            Next

            'ROM Number Read
            lngResult = RomNumberRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'SUM Read
            lngResult = SUMValueRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AD Value Read
            lngResult = ADValueRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If
            ' BaseFlow takes channel 0 of the AD reading. This line also runs when ADValueRead
            ' failed but the device is still connected, and then it copies whatever ADValue.Read
            ' already holds.
            BaseFlow = ADValue.Read.Ch(0)

            'Alarm pattern read
            lngResult = AlarmPatternRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Alarm pattern read for the STEL,TWA
            lngResult = AlarmPattern2ndRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoStopTime Read 
            lngResult = AutoStopTimeRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoReturn  Read 
            lngResult = AutoResetRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Cal Interval Read  
            lngResult = CalibrationIntervalRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If


            'CalReminder Read
            lngResult = CalibrationReminderRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'CalTimeCheckingMethod Read
            lngResult = CalibrationPeriodCheckMethodRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'IntervalTrendCycle Read
            lngResult = IntervalTrendCycleRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'ConfirmationBeep
            lngResult = ConfirmationBeepRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'DataLogOverWright
            lngResult = DataLogOverwriteOnOffRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'LCDBackLightMode Read
            lngResult = LCDBacklightTimeRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            ' Only the "OX-03" model reads the oxygen alarm type. Other models skip the read and
            ' its connection check entirely.
            If Model = "OX-03" Then
                'OxyAlarmType
                lngResult = OxyAlarmTypeRead()
                If lngResult <> 0 Then
                    blnFailed = True
                    lngResult = Cradle.DeviceConnectionConfirmRead()
                    If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        'Connection confirmation
                        GoTo CPHASE_ERR
                    End If
                End If
            End If

            'StandardZeroSpanMode Read
            lngResult = DemandZeroSpanFCDispRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoZero Read
            lngResult = AutoZeroRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Password Protection Set
            lngResult = PasswordSetRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Password Protection Read
            lngResult = PasswordProtectionRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Language Read
            lngResult = LanguageRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'SPENo Read
            lngResult = SPENoRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'BumpCond Read
            lngResult = BumpCondRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'BumpReminder Read
            lngResult = BumpReminderRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'BumpCycle Read
            lngResult = BumpIntervalRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Bump CheckMethod Read
            lngResult = BumpPeriodCheckMethodRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'BumpFunc Read
            lngResult = BumpFuncRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'BuzzerSelect Read
            lngResult = BuzzerSelectionRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'SpanAllow Read
            lngResult = SpanAllowDispRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AfterFail Read
            lngResult = AfterFailRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'StartDate Read
            lngResult = StartDateRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            ' Only "HS-03" and "CO-03" read the TWA and IS amounts. For any other Model value this
            ' block is skipped.
            If Model = "HS-03" Or Model = "CO-03" Then
                'TWA,IS Amount Read
                lngResult = TWAisAmountRead()
                If lngResult <> 0 Then
                    blnFailed = True
                    lngResult = Cradle.DeviceConnectionConfirmRead()
                    If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        'Connection confirmation
                        GoTo CPHASE_ERR
                    End If
                End If
            End If

            'AutoWake Read
            lngResult = AutoWakeUPRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoWakeTime Read
            lngResult = AutoWakeUpTimeRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoCalTime Read
            lngResult = AutoCalTimeRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Date and Time Read
            lngResult = DateTimeRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            ' Now is taken right after the device's date and time are read, before the alarm,
            ' calibration and serial number reads. It becomes the start time recorded by
            ' InsertDeviceLog.
            dtmStart = Now

            'FirstAlarmAmount Read
            lngResult = FirstAlarmRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'SecondAlarmAmount Read
            lngResult = SecondAlarmRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'STELAmount Read
            lngResult = STELAlarmRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'TWAAmount Read
            lngResult = TWAAlarmRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'AutoCALDensity Read
            lngResult = AutoCALDensityRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Last Calibration Read
            lngResult = LastCalibrationRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'Last Bump Read
            lngResult = LastBumpRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            'SerialNumber Read
            lngResult = SerialNumberRead()
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If
            ' A mismatch between the expected SerialNo and the serial number read from the device
            ' only flags the run. The clock write and the database update still go ahead for this
            ' ID.
            If SerialNo <> SerialNumber.Read Then
                blnFailed = True
            End If

            dtmNow = Now
            ' The PC's current time is written to the device after all the reads. Values read
            ' earlier, including the DateTimeRead result, reflect the device clock before this
            ' sync.
            lngResult = DateTimeWrite(dtmNow)
            If lngResult <> 0 Then
                blnFailed = True
                lngResult = Cradle.DeviceConnectionConfirmRead()
                If lngResult <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    'Connection confirmation
                    GoTo CPHASE_ERR
                End If
            End If

            ' The Finally block of this inner Try disconnects the database connection on every
            ' exit, including the Return -9 below and exceptions passed on to the outer handlers.
            Try
                ' The start and end log lines carry the serial number, so lock waits by concurrent
                ' devices can be matched in the application log.
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
                ' String literals are interned in .NET, so every SyncLock in the process on this
                ' same literal shares one lock. Only one thread at a time can run this
                ' delete-and-insert sequence.
                SyncLock ("<database-password>")

                    objConDB = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

                    ' The three deletes and the log insert run in one transaction, so the old rows
                    ' are removed only if the new record is committed with them.
                    Call objConDB.BeginTrans()
                    Try
                        'Start by deleting record in IDS table
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM IDS"
                        ' ID is concatenated into the statement as text. For example, ID 12 gives
                        ' "DELETE FROM IDS WHERE ID = 12". Each of the three deletes targets the
                        ' same ID.
                        strSQL = strSQL & " WHERE ID = " & CStr(ID)
                        Call objConDB.ExecuteSql(strSQL)

                        'Next by deleting record in SETUP2012 table
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM SETUP2012"
                        strSQL = strSQL & " WHERE ID = " & CStr(ID)
                        Call objConDB.ExecuteSql(strSQL)

                        'Next by deleting record in FACTORY2012 table
                        strSQL = "DELETE"
                        strSQL = strSQL & " FROM FACTORY2012"
                        strSQL = strSQL & " WHERE ID = " & CStr(ID)
                        Call objConDB.ExecuteSql(strSQL)

                        ' InsertDeviceLog receives the open connection, so its writes join this
                        ' transaction, and it is stamped with the dtmStart captured earlier.
                        Call InsertDeviceLog(0, ID, objConDB, dtmStart)
                        ' A flagged run still stores its record, but it sets the cradle to
                        ' STS_FAILURE and logs Message598 with the trimmed serial number before
                        ' the completion message.
                        If blnFailed = True Then
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, strMessage)
                        End If

                        ' Message100 is logged on both failed and clean runs, so it marks
                        ' completion of the database step, not success of every read.
                        strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, strMessage)

                        ' The commit is the last step inside the Try, so any exception raised
                        ' while logging the messages above leads to a rollback instead.
                        Call objConDB.CommitTrans()
                    Catch exThread As ThreadAbortException

                    Catch ex As Exception
                        ' This path rolls back the transaction. A thread abort caught by the empty
                        ' handler above does not roll back: the runtime re-raises
                        ' ThreadAbortException at the end of that handler, so the outer handler
                        ' returns -9 while the Finally still disconnects.
                        Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        Call objConDB.RollbackTrans()
                        strMessage = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, strMessage)
                        ' Returning from inside the SyncLock releases the lock, and the enclosing
                        ' Finally then disconnects the connection before the method exits.
                        Return -9
                    End Try

                End SyncLock
                ' The end-of-lock log line is written only when the transaction block finished
                ' without throwing.
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
            Finally
                ' The connection is set back to Nothing after Disconnect so the field cannot be
                ' reused by mistake later in the method.
                If objConDB IsNot Nothing Then
                    Call objConDB.Disconnect()
                    objConDB = Nothing
                End If
            End Try

            ' The log download runs only when intTmp is 1, and only after the database step has
            ' committed. Whatever DownloadLogs returns in lngResult, the method's return value
            ' does not change.
            If intTmp = 1 Then
                datetimeTmp = Now
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & CStr(Now))
                lngResult = DownloadLogs()
                Dim dt As DateTime = Now
                ' The elapsed time is measured from datetimeTmp, which is set just before the
                ' download, so it covers only DownloadLogs and not the parameter reads.
                Dim ts As TimeSpan = dt.Subtract(datetimeTmp)
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & CStr(Now))
                ' Only the Minutes and Seconds components are printed, each padded to two digits.
                ' For example, 75 seconds shows as "01:15", and hours do not appear, so 1 hour 5
                ' minutes shows as "05:00".
                Call g_AppLog.WriteLine(AppLog.EnumLogMode.PROGRESS, "Download DM->PC (" & Trim(SerialNo) & ") " _
                                        & Format(ts.Minutes, "00") & ":" & Format(ts.Seconds, "00"))
            End If

        Catch exThread As ThreadAbortException
            ' This handler catches an abort raised anywhere in the read sequence, and also an
            ' abort re-raised from the inner transaction handler. It logs Message571 with
            ' String171 as the argument before returning -9.
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, strMessage)
            Return -9
        Catch ex As Exception
            Call g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMessage)
            ' -10 is kept distinct from the -9 used for aborts and database failures, so callers
            ' can tell an unexpected exception apart from those cases.
            Return -10
        End Try

' Every lost-connection check jumps here, past the database and download steps. The label is
' followed directly by the end of the function, so the result is the Integer default of 0.
CPHASE_ERR:

    End Function
#End Region

End Class
