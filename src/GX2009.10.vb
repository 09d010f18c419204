' Reads a gas detector's whole parameter set through its cradle, replaces the device's stored rows
' in the database in one transaction, and downloads its logs when they are due. Prepare_read runs
' the preliminary reads, sets the cradle LEDs and chooses intTmp from the last stored log date via
' getLastLoadDate. getAllParameter then reads the fields one after another, fills Sensor and
' BaseFlow, writes the database, and downloads logs only when intTmp is 1. A failed read sets
' haveError and continues unless the cradle connection check fails too. When that check fails, the
' remaining reads and the database stage are skipped.
#Region "Imports"
Imports System.Threading
Imports DockingE2.General
#End Region

Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Returns -9 when the thread is aborted or the database transaction fails, and -10 for any
    ''' other exception. Every other exit, including the early Exit Try when the cradle check fails,
    ''' falls off the end and returns the Integer default of 0. Each read below returns 0 on
    ''' success.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer

        Dim sErr As String
        Dim haveError As Boolean = False
        Dim dtLastLoadDate As DateTime
        Dim funNo As Integer

        Dim nowTime As DateTime
        Dim cnt As OleDbCon = Nothing
        Dim nRecord As Integer
        Dim sSQL As String = ""
        Try
            ' Each read uses the same recovery pattern. A non-zero result marks haveError, then
            ' the cradle connection is confirmed. If that confirmation fails or reports "NOTUSED",
            ' Exit Try abandons every remaining read and the database write, and the function
            ' returns 0. Otherwise reading continues, and the error only turns the cradle status
            ' to failure later.
            funNo = StationIDRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = UserIDRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = AllGasDataRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' Builds display labels from the gas data just read, so AllGasDataRead must come
            ' before this loop. A gas name "X" with unit "ppm" becomes "X(ppm)". An empty gas name
            ' gives an empty label and the unit is dropped.
            For nRecord = 0 To SensorCount - 1
                If AllGasData.Read.GasName(nRecord) <> "" Then
                    Sensor(nRecord) = AllGasData.Read.GasName(nRecord) & "(" & AllGasData.Read.Unit(nRecord) & ")"
                Else
                    Sensor(nRecord) = ""
                End If
            Next
            funNo = RomNumberRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = SUMValueRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = ADValueRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' Channel 0 of the AD values becomes the base flow, so ADValueRead must run before
            ' this assignment.
            Me.BaseFlow = ADValue.Read.Ch(0)
            funNo = AlarmPatternRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = CalibrationIntervalRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = CalibrationReminderRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = CalibrationPeriodCheckMethodRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If

            funNo = IntervalTrendCycleRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = DataLogOverwriteOnOffRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If

            funNo = LCDBacklightTimeRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = OxyAlarmTypeRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = DemandZeroSpanFCDispRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = PasswordSetRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = AutoZeroRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = LanguageRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' The bump settings are read only when BumpFuncRead returns 0. A non-zero result here
            ' skips those four reads without setting haveError.
            funNo = BumpFuncRead()
            If funNo = 0 Then
                funNo = BumpCondRead()
                If funNo <> 0 Then
                    haveError = True
                    funNo = Cradle.DeviceConnectionConfirmRead()
                    If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Try
                    End If
                End If
                funNo = BumpReminderRead()
                If funNo <> 0 Then
                    haveError = True
                    funNo = Cradle.DeviceConnectionConfirmRead()
                    If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Try
                    End If
                End If
                funNo = BumpIntervalRead()
                If funNo <> 0 Then
                    haveError = True
                    funNo = Cradle.DeviceConnectionConfirmRead()
                    If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Try
                    End If
                End If
                funNo = BumpPeriodCheckMethodRead()
                If funNo <> 0 Then
                    haveError = True
                    funNo = Cradle.DeviceConnectionConfirmRead()
                    If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                        Exit Try
                    End If
                End If
            End If
            funNo = DateTimeRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' The load time is taken right after the device clock is read. It is later passed to
            ' InsertDeviceLog as the download timestamp.
            dtLastLoadDate = Now
            funNo = FirstAlarmRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = SecondAlarmRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = STELAlarmRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = TWAAlarmRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = AutoCALDensityRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            funNo = LastCalibrationRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' LastBumpRead's result is overwritten at once by the next call, so its failure never
            ' sets haveError.
            funNo = LastBumpRead()
            funNo = SerialNumberRead()
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If
            ' A serial number that differs from the one this object holds only flags an error. The
            ' database stage still runs.
            If SerialNo <> SerialNumber.Read Then
                haveError = True
            End If
            ' Writes the PC's current time to the device clock once all reads are done.
            nowTime = Now
            funNo = DateTimeWrite(nowTime)
            If funNo <> 0 Then
                haveError = True
                funNo = Cradle.DeviceConnectionConfirmRead()
                If funNo <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then
                    Exit Try
                End If
            End If

            Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
                ' The lock object is a string literal. Identical literals are interned, so every
                ' SyncLock on the same literal in the process shares one lock, and devices write
                ' the database one at a time.
                SyncLock "<database-password>"
                    cnt = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
                    cnt.BeginTrans()
                    Try
                        ' Deletes this device's rows from IDS, SETUP2012 and FACTORY2012 before
                        ' InsertDeviceLog writes fresh data. All of this happens inside one
                        ' transaction, so a failure part way rolls back the deletes as well. Me.ID
                        ' is concatenated directly into the SQL as a number.
                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM IDS"
                        sSQL = sSQL & " WHERE ID = " & Me.ID
                        cnt.ExecuteSql(sSQL)
                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM SETUP2012"
                        sSQL = sSQL & " WHERE ID = " & Me.ID
                        cnt.ExecuteSql(sSQL)

                        sSQL = "DELETE"
                        sSQL = sSQL & " FROM FACTORY2012"
                        sSQL = sSQL & " WHERE ID = " & Me.ID
                        cnt.ExecuteSql(sSQL)

                        InsertDeviceLog(0, Me.ID, cnt, dtLastLoadDate)
                        ' With any earlier read error, the cradle is marked as failed and a
                        ' failure message is logged. The completion message below is written in
                        ' either case, and the commit follows.
                        If haveError Then
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", "")
                            g_MainForm.WriteLogList(1, sErr)
                        End If
                        sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", "")
                        g_MainForm.WriteLogList(1, sErr)
                        cnt.CommitTrans()
                    Catch exThr As Threading.ThreadAbortException
                    Catch ex As Exception
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        cnt.RollbackTrans()
                        sErr = g_ClsAppMessage.GetMessage("Message568")
                        g_MainForm.WriteLogList(1, sErr)
                        ' Returning from inside SyncLock releases the lock, and the Finally below
                        ' still disconnects the connection.
                        Return -9

                    End Try
                End SyncLock
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
            Finally
                ' Runs on success and on the -9 return, so the connection opened for the
                ' transaction is always closed.
                If Not cnt Is Nothing Then
                    cnt.Disconnect()
                    cnt = Nothing
                End If
            End Try
            ' intTmp is set by Prepare_read. A value of 1 means logs are due. The elapsed time
            ' logged is built from the Minutes and Seconds components only, so 125 seconds prints
            ' "02:05".
            If Me.intTmp = 1 Then
                Me.datetimeTmp = Now
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "S " & Now)
                funNo = DownloadLogs()
                Dim dte As DateTime = Now
                Dim ts As TimeSpan = dte.Subtract(datetimeTmp)
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "E " & Now)
                g_AppLog.WriteLine(AppLog.EnumLogMode.INFO, _
                                   "Download DM->PC (" & Trim(SerialNo) & ") " & _
                                   Format$(ts.Minutes, "00") & ":" & _
                                   Format$(ts.Seconds, "00"))

            End If

        Catch exThr As Threading.ThreadAbortException
            sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, sErr)
            Return -9
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            sErr = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, sErr)
            Return -10
        End Try

    End Function

    ''' <summary>
    ''' Sets the device to the download state and blinks both cradle LEDs orange. It then reads the
    ''' station ID, user ID and manufacture number, decides whether logs must be downloaded,
    ''' pre-inserts the device log and reads the flow threshold. Non-zero read results are converted
    ''' to True by "If ret", but the message text they build is not logged.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Dim ret As Integer
        Dim sErr As String

        Status = EnumStatus.Download
        Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()
        g_MainForm.RefreshDeviceList()

        ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = StationIDRead()
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = UserIDRead()
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = ManufactureNumberRead()
        If ret Then
            sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        Else
            ' The time is recorded only when the manufacture number read succeeds.
            datetimeTmp = Now
        End If
        ' intTmp becomes 1 (download logs) only when log reading is enabled and the last stored
        ' load plus the interval lies in the past. For example, with a last load 10 days ago and a
        ' 7-day interval the date is 3 days past, so intTmp = 1. A device with no stored logs gets
        ' DateTime.MinValue and is always due. Otherwise intTmp = 2.
        If g_Setting.MustReadLogs Then
            Dim lLastLoadDate As Date
            lLastLoadDate = Me.getLastLoadDate(Me.SerialNo, Me.Station, Me.User)
            If lLastLoadDate.AddDays(g_Setting.DownLoadInterval) < Now Then
                intTmp = 1
            Else
                intTmp = 2
            End If
        Else
            intTmp = 2
        End If

        ret = PreInserDeviceLog(Me)
        If ret Then
            Debug.WriteLine("???")
        End If

        ret = FlowValueThresholdRead
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ' Clears the cradle's failure state and error count so this device starts from a normal
        ' status. getAllParameter may later set the status to STS_FAILURE.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()
        sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, sErr)
    End Sub

    ''' <summary>
    ''' Finds the newest LAST value in LOG_HEAD for the given serial, station and user triple.
    ''' Values are passed through Val2SqlStr before being placed in the SQL. With no matching rows,
    ''' MAX returns DBNull and the result is Nothing, which is DateTime.MinValue. On an exception
    ''' the error is logged and the function falls off the end, also returning DateTime.MinValue.
    ''' The connection is disconnected in every case.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As DateTime
        Dim lastDate As DateTime
        Dim cnt As OleDbCon = Nothing
        lastDate = Nothing
        Dim sErr As String
        Dim sSQL As String
        Dim result As Object
        Try
            cnt = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            sSQL = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE SERIALNO = " & cnt.Val2SqlStr(SerialNo)
            sSQL = sSQL & " AND STATIONID = " & cnt.Val2SqlStr(StationID)
            sSQL = sSQL & " AND USERID = " & cnt.Val2SqlStr(UserID)
            result = cnt.SelectSqlScalar(sSQL)
            If result Is DBNull.Value Then
                lastDate = Nothing
            Else
                lastDate = CDate(result)
            End If
            Return lastDate
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            sErr = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, sErr)
        Finally
            If Not cnt Is Nothing Then
                cnt.Disconnect()
                cnt = Nothing
            End If
        End Try
    End Function

End Class
