Imports DockingE2.General

Partial Public Class GX2012
    Inherits BaseDevice

#Region " Types "
    ''' <summary>
    ''' Results of the command helpers. SUCCESS is the 0 that MakeCmdStrAndSendCmdStr returns on a
    ''' good reply; UNDEFINED is the -9 this class returns after an exception.
    ''' </summary>
    Public Enum RTNTYPE
        SUCCESS = 0
        VERIFY_CMD_ERROR = -6
        UNDEFINED = -9
    End Enum

    ''' <summary>
    ''' Results of the log readers: 0 when the records are stored, non-zero after a database error
    ''' (DownloadLogs clears Downloaded on any non-zero result).
    ''' </summary>
    Private Enum CommTxRx
        enumRxConfirm = 0
        enumRxErrorDb = -1
    End Enum

    ''' <summary>
    ''' The Customize (CU) setting; 1 is the multi-calibration model (GX2012.11.vb reads it as 1).
    ''' </summary>
    Private Enum enumModelCalibDef
        enumModelStandard = 0
        enumModelMultiClb = 1
    End Enum

    ''' <summary>
    ''' LOG_HEAD.TYPES of the alarm-trend header, as the other models write it.
    ''' </summary>
    Private Enum enumUserTypes
        SysDefault = HeaderTypeEnums.enumHeadAlarm
    End Enum

    ''' <summary>
    ''' Log level of frmMain.WriteLogList for the download messages.
    ''' </summary>
    Private NotInheritable Class MainForm
        Public Enum enumLogLevl As Short
            NORMAK = 1
        End Enum
    End Class
#End Region

    ''' <summary>
    ''' Password of the log database and lock of the download's database import (the same literal
    ''' GX2012.8.vb locks on).
    ''' </summary>
    Private Const C_DB_PWD As String = "<db-password>"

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
        ret = StationIDRead(True)
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = UserIDRead(True)
        If ret Then sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        ret = ManufactureNumberRead()
        If ret Then
            sErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        Else
            datetimeTmp = Now
        End If

        If g_Setting.MustReadLogs Then
            Dim lLastLoadDate As Date = getLastLoadDate(Me.SerialNo, Me.Station, Me.User)
            If lLastLoadDate.AddDays(g_Setting.DownLoadInterval) < Now Then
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
    ''' Latest LOG_HEAD.LAST of this serial, station and user; Nothing when there is none.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim cnt As OleDbCon = Nothing
        Dim result As Object
        Try
            cnt = New OleDbCon(g_Setting.DataLocation, C_DB_PWD, 1000, 10)
            result = ScalarOf(cnt, "SELECT MAX([LAST]) AS LAST_LOAD_DATE FROM LOG_HEAD WHERE SERIALNO = @p0 AND STATIONID = @p1 AND USERID = @p2", _
                              SerialNo, StationID, UserID)
            If result Is DBNull.Value Then Return Nothing
            Return CDate(result)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            g_MainForm.WriteLogList(1, g_ClsAppMessage.GetMessage("Message000"))
        Finally
            If cnt IsNot Nothing Then cnt.Disconnect()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the device the next ID and, for a serial not yet in IDS, writes its IDS (TYPE -1),
    ''' SETUP2012 and FACTORY2012 rows. Returns 0, or -10 after an error.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim sql As OleDbCon = Nothing
        Dim sqlstr As String
        Try
            sql = New OleDbCon(g_Setting.DataLocation, C_DB_PWD, 1000, 10)
            sql.BeginTrans()
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & Me.SerialNo)
            SyncLock C_DB_PWD
                Dim ID As Integer = g_deviceID
                g_deviceID = g_deviceID + 1
                If ScalarOf(sql, "SELECT COUNT(*) AS NEW_ONE FROM IDS WHERE SERIALNO = @p0", dev.SerialNo) = 0 Then
                    sqlstr = "INSERT INTO IDS (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                    sqlstr &= " VALUES (@p0, -1, @p1, @p2, -1, -1, @p3, @p4, @p5, @p5)"
                    sql.ExecuteSql(sqlstr, ID, dev.Model, dev.SerialNo, dev.Station, dev.User, Now)
                    sql.ExecuteSql("INSERT INTO SETUP2012 (ID) VALUES (@p0)", ID)
                    sql.ExecuteSql("INSERT INTO FACTORY2012 (ID) VALUES (@p0)", ID)
                End If
                sql.CommitTrans()
                dev.ID = ID
            End SyncLock
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & Me.SerialNo)
            Return 0
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            g_MainForm.WriteLogList(1, g_ClsAppMessage.GetMessage("Message000"))
            Return -10
        Finally
            If sql IsNot Nothing Then sql.Disconnect()
        End Try
    End Function

    ''' <summary>
    ''' Writes this docking's rows into IDS, PORT, CLATESTHIST, SETUP2012, FACTORY2012, OTHER2012,
    ''' INTERNAL2012 and TABLE_DATA2012 under newID, on the caller's connection. Returns 0, or -1
    ''' after logging an error.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date) As Integer
        Try
            Insert_ids(typ, newID, logOleDB, GetTime)
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_table_data(newID, logOleDB)
            m_ID = CInt(newID)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        End Try
        Return 0
    End Function

    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date)
        Dim strNote As String = ""
        Dim strOperator As String = ""
        Dim strSql As String
        ' NOTE and OPERATOR are carried over from the serial's latest IDS row.
        Dim dr As System.Data.Common.DbDataReader = logOleDB.SelectSql("SELECT ID, NOTE, OPERATOR FROM IDS WHERE SERIALNO = @p0 ORDER BY LOAD_DATE DESC", Me.SerialNo)
        If dr.Read Then
            If Not dr.GetValue(1) Is DBNull.Value Then strNote = CStr(dr.GetValue(1))
            If Not dr.GetValue(2) Is DBNull.Value Then strOperator = CStr(dr.GetValue(2))
        End If
        dr.Close()

        strSql = "INSERT INTO IDS (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE, OPERATOR, [NOTE], "
        strSql &= "TREND_CYCLE, ROMNO, [SUM], CRADLE_ROMNO, CRADLE_SUM, CRADLE_SERIALNO)"
        strSql &= " VALUES (@p0, @p1, @p2, @p3, -1, -1, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15)"
        logOleDB.ExecuteSql(strSql, newID, typ, Me.Model, Me.SerialNo, Me.Station, Me.User, Me.DateTime.Read, GetTime, strOperator, strNote, _
                            Me.IntervalTrendCycle.Read, Me.RomNumber.Read, Me.SUMValue.Read, Me.Cradle.RomNumber.Read, Me.Cradle.SUMValue.Read, Me.Cradle.SerialNumber.Read)
    End Sub

    ''' <summary>
    ''' One PORT row: 20 columns per sensor. A sensor named "---" gets SENSOR_TYPE -1 and
    ''' CHANNEL_MAP 0, any other its type and its 1-based number.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim cols As String = "ID"
        Dim vals As New List(Of Object)
        Dim used As Boolean
        vals.Add(newID)
        For s As Integer = 1 To SensorCmdCount
            For Each c As String In New String() {"GASNAME", "SENSOR_TYPE", "POINT", "ZERO_SUPPRESS", "FULL_SCALE", "DIGIT", "UNIT", "WARNING", "ALARM", "STEL", "TWA", _
                                                  "CAL_DATE", "CAL_BEFORE", "CAL_AFTER", "BUMP_DATE", "BUMP_RESULT", "BUMP_CONCENTRATION", "AUTO_CAL", "ZERO_FOLLOWER", "CHANNEL_MAP"}
                cols &= ", " & c & CStr(s)
            Next
            used = (AllGasData.Read.GasName(s - 1) <> "---")
            vals.AddRange(New Object() {AllGasData.Read.GasName(s - 1), IIf(used, SensorType.Read.Type(s - 1), -1), Point.Read.Point(s - 1), ZeroSuppress.Data(s - 1), _
                AllGasData.Read.FullScale(s - 1), AllGasData.Read.Digit(s - 1), g_ClsOther.StrUnitCode(AllGasData.Read.Unit(s - 1)), _
                FirstAlarm.Read.SensorValue(s - 1), SecondAlarm.Read.SensorValue(s - 1), STELAlarm.Read.SensorValue(s - 1), TWAAlarm.Read.SensorValue(s - 1), _
                LastCalibration.Read.CalDate(s - 1), LastCalibration.Read.Before(s - 1), LastCalibration.Read.After(s - 1), _
                LastBump.Read.CalDate(s - 1), LastBump.Read.Before(s - 1), LastBump.Read.After(s - 1), _
                AutoCALDensity.Read.SensorValue(s - 1), ZeroFollower.Read.Sensor(s - 1), IIf(used, s, 0)})
        Next
        logOleDB.ExecuteSql("INSERT INTO PORT(" & cols & ") VALUES (" & ParamList(vals.Count) & ")", vals.ToArray())
    End Sub

    ''' <summary>
    ''' Replaces the serial/user/station's CLATESTHIST row with the last calibration of every
    ''' sensor. Only sensor 1 has a ratio; the others and the IR-high columns get -101.
    ''' </summary>
    Public Overrides Sub InsertLastCalHist(ByVal logOleDB As OleDbCon)
        Dim seqNo As Long
        Dim obj As Object
        Dim cols As String = "SeqNo,UserID,SerialNo,StationID,WriteDates,CalLimit"
        Dim vals As New List(Of Object)

        logOleDB.ExecuteSql("Delete From cLatestHist Where SerialNo=@p0 And UserID=@p1 And StationID=@p2", Me.SerialNo, Me.User, Me.Station)
        obj = ScalarOf(logOleDB, "SELECT MAX(SEQNO)+1 FROM cLatestHist")
        If obj Is DBNull.Value Then seqNo = 1 Else seqNo = CLng(obj)

        vals.AddRange(New Object() {seqNo, User, SerialNo, Station, Now, CalibrationPeriodCheckMethod.Read})
        For k As Integer = 0 To SensorCmdCount - 1
            cols &= String.Format(",Gas{0}Name,Gas{0}Full,Gas{0}Desit,Gas{0}Point,Gas{0}Unit,Gas{0}Ratio,Gas{0}Enable,Gas{0}AutoCal,Gas{0}CalDate,Gas{0}Before,Gas{0}After," & _
                                  "Gas{0}_IRHiFs,Gas{0}_IRHiChg,Gas{0}_IRHiPnt,Gas{0}_IRHiUnit", k + 1)
            vals.AddRange(New Object() {Name.Read.Data(k), FullScale.Read.Data(k), Digit.Read.Data(k), Point.Read.Point(k), Unit.Read.Data(k), _
                IIf(k = 0, Ratio.Read.Data(0), -101), ch2port(CShort(k)) <> -1, AutoCALDensity.Read.SensorValue(k), LastCalibration.Read.CalDate(k), _
                LastCalibration.Read.Before(k), LastCalibration.Read.After(k), -101, -101, -101, "-101"})
        Next
        logOleDB.ExecuteSql("Insert Into cLatestHist (" & cols & ") Values (" & ParamList(vals.Count) & ")", vals.ToArray())
    End Sub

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
