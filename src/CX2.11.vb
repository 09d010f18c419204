Imports DockingE2.General

''' <summary>
''' The CX-2's pieces that its readers and the cradle call: the header lookup, the interval,
''' alarm-trend and power-event inserts, the settings read that runs after docking, and the
''' calibration-error header.
''' </summary>
Partial Public Class CX2
    Inherits BaseDevice

    ''' <summary>
    ''' Results of Cradle.SendCommand.
    ''' </summary>
    Private NotInheritable Class Cls_Cradle
        Public Const COMM_SUCCEED As Integer = 0
        Public Const COMM_TIMEOUT As Integer = -1
    End Class

    ''' <summary>
    ''' Returns the SEQNO of the Log_Head row of this serial, user and station that the header in
    ''' GasBase would duplicate, or -1 when there is none. Interval and alarm-trend headers are told
    ''' apart by their date; the other kinds keep one header per type.
    ''' </summary>
    Private Function CheckDuplicate(ByVal logOleDB As OleDbCon, ByVal typ As HeaderTypeEnums) As Long
        Dim dReader As System.Data.Common.DbDataReader
        Dim Fcount As Long
        Dim SQL As String = "Select SEQNO From Log_Head Where SerialNo=@p0 And UserID=@p1 And StationID=@p2 And Types=@p3"
        Dim types As Integer = typ

        Select Case typ
            Case HeaderTypeEnums.enumHeadInterval
                ' Interval headers are written with Types 1 (Sampling 0) or 9, as InsertInterval does.
                If GasBase.Sampling = 0 Then types = 1
                SQL &= " And Dates=@p4"
            Case HeaderTypeEnums.enumHeadAlarm, HeaderTypeEnums.enumHeadAlarmEvent
                SQL &= " And Dates=@p4"
        End Select

        dReader = logOleDB.SelectSql(SQL, g_ClsOther.ChkNulls(GasBase.SerialNo, 20), g_ClsOther.ChkNulls(GasBase.UserID, 16), _
                                     g_ClsOther.ChkNulls(GasBase.StationID, 16), types, GasBase.Dates)
        If dReader.Read Then
            Fcount = CLng(dReader.GetValue(0))
        Else
            Fcount = -1
        End If
        dReader.Close()
        Return Fcount
    End Function

    ''' <summary>
    ''' Writes a Log_Head row for the header in GasBase and the gases in GasLists, and returns its
    ''' new SEQNO.
    ''' </summary>
    Private Function InsertLogHead(ByVal logOleDB As OleDbCon, ByVal names As String, ByVal types As Integer, ByVal folderID As String) As Long
        Dim cols As String = "SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi"
        Dim vals As New List(Of Object)
        Dim logNo As Long
        Dim ret As Object = ScalarOf(logOleDB, "SELECT MAX(SEQNO)+1 FROM Log_Head")
        If ret Is DBNull.Value Then logNo = 1 Else logNo = CLng(ret)

        vals.AddRange(New Object() {logNo, IIf(Len(names) > 0, names, " "), GasBase.Dates, GasBase.Last, g_ClsOther.ChkNulls(GasBase.UserID, 16), _
            g_ClsOther.ChkNulls(GasBase.StationID, 16), g_ClsOther.ChkNulls(GasBase.SerialNo, 20), types, Model, RomNumber.Read, GasBase.Interval, _
            GasBase.Sampling, IIf(Len(folderID) > 0, folderID, " "), GasBase.Dcount, GasBase.LunchBreak, _
            GasBase.LEL_lo, GasBase.LEL_hi, GasBase.ppm_lo, GasBase.ppm_hi, GasBase.vol_lo, GasBase.vol_hi})
        For l As Integer = 0 To SensorCount - 1
            cols &= String.Format(",Gas{0}Name,Gas{0}Full,Gas{0}DESIT,Gas{0}Enable,Gas{0}Point,Gas{0}Unit,Gas{0}Max,Gas{0}Avr,Gas{0}Min,Gas{0}MaxDate,Gas{0}MinDate," & _
                                  "Gas{0}Warning,Gas{0}Alarm,Gas{0}Stel,Gas{0}Twa,Gas{0}Ratio,Gas{0}_IRHiFs,Gas{0}_IRHiChg,Gas{0}_IRHiPnt,Gas{0}_IRHiUnit", l + 1)
            With GasLists(l)
                ' Text columns take the values as text, as the other models write them.
                vals.AddRange(New Object() {IIf(Len(.Names) > 0, .Names, " "), CStr(.FullScale), CStr(.Digit), .Enabled, .Points, IIf(Len(.Units) > 0, .Units, " "), _
                    CStr(.Max), CStr(.Avr), CStr(.Min), .MaxDate, .MinDate, CStr(.Warning), CStr(.Alarm), CStr(.Stel), CStr(.Twa), .Ratio, _
                    .IR_Hi_FullScale, .IR_Hi_Chg, .IR_Hi_Point, .IR_Hi_Unit})
            End With
        Next
        logOleDB.ExecuteSql("Insert Into Log_Head(" & cols & ") Values (" & ParamList(vals.Count) & ")", vals.ToArray())
        Return logNo
    End Function

    ''' <summary>
    ''' Puts an event into the event row of its time: the first row with the same date whose column
    ''' for this gas is still -101, else a new row (all columns -101). Returns the row index.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer
        Dim ret As Integer = -1
        For lp As Integer = 0 To mEventCount - 1
            If GasEvents(lp).Dates = Dates Then
                If (GasNo = 0 AndAlso GasEvents(lp).Gas1Event = -101) OrElse (GasNo = 1 AndAlso GasEvents(lp).Gas2Event = -101) Then
                    ret = lp
                    Exit For
                End If
            End If
        Next lp
        If ret < 0 Then
            ret = mEventCount
            GasEvents(ret).Gas1Event = -101
            GasEvents(ret).Gas2Event = -101
            mEventCount = mEventCount + 1
        End If
        Select Case GasNo
            Case 0 : GasEvents(ret).Gas1Event = EventNo
            Case 1 : GasEvents(ret).Gas2Event = EventNo
        End Select
        GasEvents(ret).Dates = Dates
        GasEvents(ret).BaseDate = BaseDate
        GasEvents(ret).CommonData = CommonDat
        Return ret
    End Function

    ''' <summary>
    ''' Stores the interval read by IntervalTrendDataRead (header in GasBase/GasLists, Dcount as the
    ''' reader counted it, events in GasEvents) unless its header is already stored.
    ''' </summary>
    Private Sub InsertInterval(ByVal logOleDB As OleDbCon)
        Dim sql As String
        Dim logNo As Long
        Dim evNo As Long
        Dim ret As Object

        If GasBase.Sampling = 1 And GasBase.BarHole = False Then Exit Sub
        ' IntervalTrendDataRead calls this on its last frame also when the instrument had no
        ' interval (no AB row gave a serial): then there is nothing to store.
        If Trim(GasBase.SerialNo) = "" Then Exit Sub
        If CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadInterval) >= 0 Then Exit Sub

        logNo = InsertLogHead(logOleDB, GasBase.Names, IIf(GasBase.Sampling = 0, 1, 9), GasBase.FolderID)

        ret = ScalarOf(logOleDB, "SELECT MAX(SEQNO)+1 FROM INTERVAL_EVENT")
        If ret Is DBNull.Value Then evNo = 1 Else evNo = CLng(ret)
        sql = "Insert Into Interval_Event(SeqNo,RelNo,Datetimes,BaseDate,Gas1Event,Gas2Event,COMMONDATA) Values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)"
        For l As Integer = 0 To mEventCount - 1
            logOleDB.ExecuteSql(sql, evNo, logNo, GasEvents(l).Dates, GasEvents(l).BaseDate, GasEvents(l).Gas1Event, GasEvents(l).Gas2Event, GasEvents(l).CommonData)
            evNo += 1
        Next l
    End Sub

    ''' <summary>
    ''' Writes the header of the alarm trend in GasBase unless it is already stored. Returns
    ''' CheckDuplicate's result: -1 when the header was new (AlarmTrendDataRead then writes the trend
    ''' points), else the SEQNO of the stored header.
    ''' </summary>
    Private Function InsertAlarmTrend(ByVal logOleDB As OleDbCon) As Long
        Dim SelCount As Long = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarm)
        If SelCount < 0 Then
            InsertLogHead(logOleDB, GasBase.Names, HeaderTypeEnums.enumHeadAlarm, GasBase.FolderID)
        End If
        Return SelCount
    End Function

    ''' <summary>
    ''' Stores the power on/off events in GasDatas under the serial's Power Events header (made on
    ''' first use, else its [Last] moves to now). An event already stored at the same time is
    ''' skipped.
    ''' </summary>
    Private Sub InsertPowerEvent(ByVal logOleDB As OleDbCon)
        Dim sql As String
        Dim SeqNo As Long, PowerSeqNo As Long
        Dim sqlScalar As Object

        SeqNo = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadPower)
        If SeqNo < 0 Then
            GasBase.Dates = Now
            GasBase.Last = Now
            GasBase.Interval = 0
            GasBase.Sampling = 0
            GasBase.Dcount = 0
            SeqNo = InsertLogHead(logOleDB, "Power Events", HeaderTypeEnums.enumHeadPower, "-----")
        Else
            logOleDB.ExecuteSql("UPDATE LOG_HEAD SET [LAST] = @p0 where SeqNo = @p1", Now, SeqNo)
        End If

        For i As Long = 0 To mDataCount - 1
            If ScalarOf(logOleDB, "SELECT count(*) FROM Power_Event Where RelNo=@p0 And Dates=@p1", SeqNo, GasDatas(i).Dates) = 0 Then
                sqlScalar = ScalarOf(logOleDB, "SELECT MAX(SEQNO)+1 FROM Power_Event")
                If sqlScalar Is DBNull.Value Then PowerSeqNo = 1 Else PowerSeqNo = CLng(sqlScalar)
                sql = "Insert Into Power_Event(SeqNo,RelNo,LogCnt,Dates,Power_Type) Values (@p0, @p1, @p2, @p3, @p4)"
                logOleDB.ExecuteSql(sql, PowerSeqNo, SeqNo, GasDatas(i).GasNo, GasDatas(i).Dates, GasDatas(i).Events)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Header of a calibration that failed on the station, as the other models make it.
    ''' </summary>
    Friend Overrides Sub MakeCalErrHeader(ByVal dates As Date)
        GasBase.LogNo = 0
        GasBase.UserID = User
        GasBase.StationID = Station
        GasBase.SerialNo = SerialNo
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Dates = dates
        GasBase.LunchBreak = 0
        mDates(0) = dates
        mCount = 1
    End Sub

    ''' <summary>
    ''' Runs when the unit is docked: shows Download, reads the IDs, decides whether the logs are due
    ''' (intTmp 1 = download, 2 = not due) and makes sure the serial has its IDS rows.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Dim ret As Integer
        Dim sErr As String

        Status = EnumStatus.Download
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
            datetimeTmp = Now
        End If

        If g_Setting.MustReadLogs Then
            If getLastLoadDate(Me.SerialNo, Me.Station, Me.User).AddDays(g_Setting.DownLoadInterval) < Now Then
                intTmp = 1
            Else
                intTmp = 2
            End If
        Else
            intTmp = 2
        End If

        PreInserDeviceLog(Me)

        ret = FlowValueThresholdRead()
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()
        sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, sErr)
    End Sub

    ''' <summary>
    ''' Reads the unit's settings, sets its clock, replaces its rows in the log database and, when
    ''' Prepare_read found the logs due, downloads them. A failed read marks the cradle as failed
    ''' and reading goes on while the cradle still has the unit; returns -9 after a database error
    ''' or abort and -10 after any other exception.
    ''' </summary>
    Friend Overrides Function getAllParameter() As Integer
        Dim reads() As Func(Of Integer) = { _
            AddressOf StationIDRead, AddressOf UserIDRead, AddressOf AllGasDataRead, AddressOf RomNumberRead, _
            AddressOf ADValueRead, AddressOf BatteryRead, AddressOf AlarmPatternRead, AddressOf AlarmPattern2ndRead, _
            AddressOf ColdTypeRead, AddressOf VibrationRead, AddressOf LCDBacklightTimeRead, AddressOf PasswordOnOffRead, _
            AddressOf LanguageRead, AddressOf OxyAlarmTypeRead, AddressOf DispWarmUpTimeRead, AddressOf WarmUpTimeRead, _
            AddressOf DateTimeRead, AddressOf FirstAlarmRead, AddressOf SecondAlarmRead, AddressOf STELAlarmRead, _
            AddressOf TWAAlarmRead, AddressOf AutoCALDensityRead, AddressOf LastCalibrationRead, AddressOf SerialNumberRead}
        Dim haveError As Boolean = False
        Dim dtLastLoadDate As Date
        Dim DB As OleDbCon = Nothing
        Dim sErr As String
        Dim ts As TimeSpan

        Try
            For Each read As Func(Of Integer) In reads
                If read() <> 0 Then
                    haveError = True
                    If Cradle.DeviceConnectionConfirmRead() <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
                End If
            Next
            For i As Integer = 0 To SensorCount - 1
                If AllGasData.Read.GasName(i) <> "" Then
                    Sensor(i) = AllGasData.Read.GasName(i) & "(" & AllGasData.Read.Unit(i) & ")"
                Else
                    Sensor(i) = ""
                End If
            Next
            Me.BaseFlow = CInt(ADValue.Read.Ch(0))
            dtLastLoadDate = Now
            If SerialNo <> SerialNumber.Read Then haveError = True
            If DateTimeWrite(Now) <> 0 Then
                haveError = True
                If Cradle.DeviceConnectionConfirmRead() <> 0 OrElse Cradle.DeviceConnectionConfirm.Read = "NOTUSED" Then Exit Try
            End If

            Try
                DB = New OleDbCon(g_Setting.DataLocation)
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
                SyncLock g_psDataLocation
                    DB.BeginTrans()
                    Try
                        DB.ExecuteSql("DELETE FROM IDS WHERE ID = @p0", Me.ID)
                        DB.ExecuteSql("DELETE FROM SETUP2012 WHERE ID = @p0", Me.ID)
                        DB.ExecuteSql("DELETE FROM FACTORY2012 WHERE ID = @p0", Me.ID)
                        InsertDeviceLog(0, Me.ID, DB, dtLastLoadDate)
                        If haveError Then
                            Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE
                            g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message598"), Trim(SerialNo), "", ""))
                        End If
                        g_MainForm.WriteLogList(1, g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message100"), Trim(SerialNo), "", ""))
                        DB.CommitTrans()
                    Catch exThr As Threading.ThreadAbortException
                    Catch ex As Exception
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
                        DB.RollbackTrans()
                        g_MainForm.WriteLogList(1, g_ClsAppMessage.GetMessage("Message568"))
                        Return -9
                    End Try
                End SyncLock
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
            Finally
                If DB IsNot Nothing Then DB.Disconnect()
            End Try

            If Me.intTmp = 1 Then
                Me.datetimeTmp = Now
                DownloadLogs()
                ts = Now.Subtract(datetimeTmp)
                g_AppLog.WriteLine(AppLog.EnumLogMode.INFO, "Download DM->PC (" & Trim(SerialNo) & ") " & Format$(ts.Minutes, "00") & ":" & Format$(ts.Seconds, "00"))
            End If
        Catch exThr As Threading.ThreadAbortException
            sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message571"), g_ClsAppMessage.GetMessage("String171"), "", "")
            g_MainForm.WriteLogList(1, sErr)
            Return -9
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            g_MainForm.WriteLogList(1, g_ClsAppMessage.GetMessage("Message000"))
            Return -10
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' "@p0, @p1, ..." for n values.
    ''' </summary>
    Private Shared Function ParamList(ByVal n As Integer) As String
        Dim names(n - 1) As String
        For i As Integer = 0 To n - 1
            names(i) = "@p" & i
        Next
        Return String.Join(", ", names)
    End Function

    ''' <summary>
    ''' First column of the first row of a query whose values are the parameters @p0, @p1, ...
    ''' </summary>
    Private Shared Function ScalarOf(ByVal db As OleDbCon, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using dr As System.Data.Common.DbDataReader = db.SelectSql(sql, values)
            If dr.Read() Then Return dr.GetValue(0)
        End Using
        Return Nothing
    End Function
End Class
