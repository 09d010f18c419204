' Prepares a docked gas detector for download and then records what was downloaded. Prepare_read
' reads the device's gas data, IDs and manufacture number, blinks the cradle's CAL and BUMP LEDs
' orange, and picks a read mode from the last stored log date. It then reserves a database ID for
' the serial number, reads the flow threshold and resets the cradle status. Later, InsertDeviceLog
' writes the device state under a supplied ID through a connection the caller opens and closes.
' getLastLoadDate and PreInserDeviceLog open their own connections and disconnect them in Finally.
Imports System.Threading
Imports System.Data.OleDb
Imports DockingE2.General
Partial Public Class sereis03
    Inherits BaseDevice
    Friend Overrides Sub Prepare_read()
        ' Status is set to Download before the device list is refreshed, so the list shows the
        ' downloading state while the reads run.
        Status = EnumStatus.Download
        Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()
        Dim Message As String
        Dim result As Integer
        ' Each read returns nonzero on failure. A failure only formats Message573 with the cradle
        ' address, and the flow goes on to the next read, so one failed read does not stop the
        ' rest.
        result = AllGasDataRead()
        If result <> 0 Then
            '讀取所有設定檔失敗
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        g_MainForm.RefreshDeviceList()
        ' The LED writes go through the same cradle link as the reads, and their results are
        ' checked the same way.
        result = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        result = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        result = StationIDRead()
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        result = UserIDRead()
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        result = ManufactureNumberRead()
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        Else
            ' datetimeTmp is stamped only when the manufacture number read succeeds.
            datetimeTmp = Now
        End If

        Dim readMode As Short
        Dim lastDate As Date
        ' Mode 1 is chosen only when logs must be read and the last load is older than
        ' DownLoadInterval days. For example, with a last load 10 days ago and an interval of 7,
        ' lastDate plus 7 falls 3 days ago, which is before Now, so the mode is 1. When there is
        ' no earlier load, lastDate is the default Date, which also gives mode 1. Every other case
        ' gives mode 2.
        If g_Setting.MustReadLogs Then
            lastDate = getLastLoadDate(SerialNo, Station, User)
            If lastDate.AddDays(g_Setting.DownLoadInterval) < Now Then
                readMode = 1
            Else
                readMode = 2
            End If
        Else
            readMode = 2
        End If
        ' The chosen mode is kept in the shared field intTmp.
        intTmp = readMode
        'Start here, to insert a new record while something is wrong, it's bad to analysis DB.(Check debug message following)
        result = PreInserDeviceLog(Me)
        If result <> 0 Then
            Debug.WriteLine("???")
        End If
        ' Flow Value Threshold
        result = FlowValueThresholdRead()
        If result <> 0 Then
            Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.Address, "", "")
        End If
        ' The cradle is set back to normal and its error count is cleared after all reads,
        ' whatever the earlier results were.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0
        g_MainForm.RefreshDeviceList()

        ' The log line uses the trimmed serial number and the cradle's comm port.
        Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(SerialNumber.Read), Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, Message)
    End Sub
    ''' <summary>
    ''' Returns the latest LAST value in LOG_HEAD for the same serial, station and user. MAX over no
    ''' matching rows yields DBNull, which becomes the default Date. If an exception is raised, it
    ''' is logged and the function falls through to return the default Date.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim rtnDate As Date

        Dim mcls_OleDB As OleDbCon = Nothing
        rtnDate = Nothing

        Dim strLogMessage, strSql As String
        Dim objTmpValue As Object
        Dim blnTb As Boolean

        Try
            mcls_OleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)

            ' 建立查詢字串
            strSql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            strSql += " FROM LOG_HEAD"
            ' Val2SqlStr turns each value into an SQL literal before it is joined into the query
            ' text.
            strSql += " WHERE SERIALNO = " + mcls_OleDB.Val2SqlStr(SerialNo)
            strSql += " AND STATIONID = " + mcls_OleDB.Val2SqlStr(StationID)
            strSql += " AND USERID = " + mcls_OleDB.Val2SqlStr(UserID)
            ' 指定查詢結果
            objTmpValue = mcls_OleDB.SelectSqlScalar(strSql)
            ' DBNull is checked first because assigning it straight to a Date would raise an
            ' error.
            blnTb = (objTmpValue Is DBNull.Value)
            If blnTb Then
                rtnDate = Nothing
            Else
                ' The scalar Object is converted implicitly to Date here.
                rtnDate = objTmpValue
            End If
            Return rtnDate
        Catch Exc As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Exc.Message + ControlChars.NewLine + Exc.StackTrace)
            strLogMessage = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strLogMessage)
        Finally
            ' Finally runs on both success and failure, so the connection is always released.
            If mcls_OleDB IsNot Nothing Then
                mcls_OleDB.Disconnect()
                mcls_OleDB = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Takes the next value of the global counter g_deviceID for the device. It creates IDS,
    ''' SETUP2012 and FACTORY2012 rows only when the serial number has no IDS row yet. It returns
    ''' -10 when an exception is caught; otherwise it ends without a Return and yields 0.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim mcls_OleDB As OleDbCon = Nothing
        Dim message As String
        Dim strSql As String

        Try
            mcls_OleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' 開始異動
            mcls_OleDB.BeginTrans()
            Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " + SerialNo)
                ' The lock is on a string literal. Literals are interned, so every SyncLock on
                ' this same literal shares one object. This makes the counter increment and the
                ' check-then-insert run one thread at a time, and two devices cannot take the same
                ' newID.
                SyncLock "<db-password>"
                    Dim newID As Integer
                    newID = g_deviceID
                    ' 編號加一
                    g_deviceID += 1
                    strSql = "SELECT COUNT(*) AS NEW_ONE"
                    strSql += " FROM IDS WHERE SERIALNO = " & mcls_OleDB.Val2SqlStr(dev.SerialNo)
                    ' 紀錄不存在
                    If mcls_OleDB.SelectSqlScalar(strSql) = 0 Then
                        ' 寫資料
                        strSql = "INSERT INTO IDS"
                        strSql += " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                        strSql += " VALUES ("
                        strSql += " " & newID & ""
                        ' TYPE, STATIONID and USERID are written as -1 in this first row; STATION
                        ' and USER come from the device.
                        strSql += " ,-1 " ' TYPE
                        strSql += " ," & mcls_OleDB.Val2SqlStr(dev.Model)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(dev.SerialNo)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(-1)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(-1)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(dev.Station)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(dev.User)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(Now)
                        strSql += " ," & mcls_OleDB.Val2SqlStr(Now)
                        strSql += ")"
                        mcls_OleDB.ExecuteSql(strSql)
                        ' Setup
                        strSql = "INSERT INTO SETUP2012 (ID) VALUES (" & newID & ")"
                        mcls_OleDB.ExecuteSql(strSql)
                        ' Factory
                        strSql = "INSERT INTO FACTORY2012 (ID) VALUES (" & newID & ")"
                        mcls_OleDB.ExecuteSql(strSql)
                    End If
                    mcls_OleDB.CommitTrans()
                    ' 設定編號
                    dev.ID = newID
                End SyncLock
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " + SerialNo)
            Finally
                ' This inner Finally disconnects even if the commit throws; the outer Catch then
                ' logs the error and returns -10.
                If mcls_OleDB IsNot Nothing Then
                    mcls_OleDB.Disconnect()
                    mcls_OleDB = Nothing
                End If
            End Try
        Catch thdAbt As ThreadAbortException
        Catch Exc As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Exc.Message + ControlChars.NewLine + Exc.StackTrace)
            message = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, message)
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Writes the downloaded data under newID through logOleDB, which this method neither opens nor
    ''' closes. The IDS row is written first, then the bump values are optionally reloaded, then
    ''' port, calibration history, setup, factory, other and internal data are written. It returns
    ''' 0, or -1 if any step throws. Steps that already ran are not undone here.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date) As Integer
        Dim bumpReader As System.Data.Common.DbDataReader
        Dim i As Integer
        Dim strSql As String
        Dim flgBump As Boolean

        InsertDeviceLog = 0
        Try
            Insert_ids(typ, newID, logOleDB, GetTime)
            ' When BumpFunc.Read is 0, the bump values come from the newest PORT row (the highest
            ' ID) instead of the device. Insert_port then carries them forward into the new row.
            If BumpFunc.Read = 0 Then
                strSql = "SELECT "
                For i = 1 To SensorCmdCount
                    strSql += "BUMP_DATE" & i & ","
                    strSql += "BUMP_RESULT" & i & ","
                    ' With SensorCmdCount = 2 the query becomes "SELECT
                    ' BUMP_DATE1,BUMP_RESULT1,BUMP_CONCENTRATION1,BUMP_DATE2,BUMP_RESULT2,BUMP_CONCENTRATION2
                    ' FROM PORT ORDER BY ID DESC". The comma is left off after the last sensor.
                    strSql += "BUMP_CONCENTRATION" & i & IIf(i = SensorCmdCount, "", ",")
                Next
                strSql += " FROM PORT"
                strSql += "  ORDER BY ID DESC"

                ' 讀取資料 
                bumpReader = logOleDB.SelectSql(strSql)
                flgBump = bumpReader.Read
                If flgBump Then
                    For i = 1 To SensorCmdCount
                        ' Sensor i starts at column (i-1)*3, so sensor 2 reads columns 3, 4 and 5.
                        ' DBNull becomes the initial date or zero. Before receives BUMP_RESULT and
                        ' After receives BUMP_CONCENTRATION.
                        LastBump.Read.CalDate(i - 1) = g_ClsStringHandler.DBNull2InitialDate(bumpReader.GetValue(0 + (i - 1) * 3))
                        LastBump.Read.Before(i - 1) = g_ClsStringHandler.DBNull2Zero(bumpReader.GetValue(1 + (i - 1) * 3))
                        LastBump.Read.After(i - 1) = g_ClsStringHandler.DBNull2Zero(bumpReader.GetValue(2 + (i - 1) * 3))
                    Next
                End If
                ' The reader is closed before the following inserts run on the same connection.
                bumpReader.Close()
            End If
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            ' m_ID changes only when every insert above has succeeded.
            m_ID = newID
        Catch Exc As Exception
            InsertDeviceLog = -1
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, Exc.Message + ControlChars.NewLine + Exc.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' NOTE and OPERATOR are copied from this serial's IDS row with the latest LOAD_DATE, so the
    ''' new row keeps the values entered earlier. When no row exists, both stay empty.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As Date)
        Dim strNote, strOperator, strSql As String
        Dim idsReader As System.Data.Common.DbDataReader

        strNote = ""
        strOperator = ""
        strSql = "SELECT ID, NOTE, OPERATOR"
        strSql += " FROM IDS "
        strSql += " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        ' Only the first row is read, and the descending order makes it the newest load.
        strSql += " ORDER BY LOAD_DATE DESC "
        idsReader = logOleDB.SelectSql(strSql)

        If idsReader.Read Then
            ' DBNull columns become empty strings, so the insert below always has a string value
            ' to quote.
            If idsReader.GetValue(1) IsNot DBNull.Value Then
                strNote = idsReader.GetValue(1)
            Else
                strNote = ""
            End If
            If idsReader.GetValue(2) IsNot DBNull.Value Then
                strOperator = idsReader.GetValue(2)
            Else
                strOperator = ""
            End If
        End If
        idsReader.Close()

        strSql = "INSERT INTO IDS ("
        strSql += "ID, "
        strSql += "TYPE, "
        strSql += "MODEL, "
        strSql += "SERIALNO, "
        strSql += "STATIONID, "
        strSql += "USERID, "
        strSql += "STATION, "
        strSql += "[USER], "
        strSql += "DATE_TIME, "
        strSql += "LOAD_DATE, "
        strSql += "OPERATOR, "
        strSql += "[NOTE], "
        strSql += "TREND_CYCLE, "
        strSql += "ROMNO, "
        strSql += "[SUM],"
        strSql += "CRADLE_ROMNO, "
        strSql += "CRADLE_SUM, "
        strSql += "CRADLE_SERIALNO"
        strSql += ") VALUES ("
        strSql += " " & newID & ""
        strSql += " , " & typ
        strSql += " ," & logOleDB.Val2SqlStr(Model)
        strSql += " ," & logOleDB.Val2SqlStr(SerialNo)
        strSql += " ," & logOleDB.Val2SqlStr(-1)
        strSql += " ," & logOleDB.Val2SqlStr(-1)
        strSql += " ," & logOleDB.Val2SqlStr(Station)
        strSql += " ," & logOleDB.Val2SqlStr(User)
        ' DATE_TIME takes the device clock, while LOAD_DATE takes GetTime from the caller.
        strSql += " ," & logOleDB.Val2SqlStr(DateTime.Read)
        strSql += " ," & logOleDB.Val2SqlStr(GetTime)
        strSql += " ," & logOleDB.Val2SqlStr(strOperator)
        strSql += " ," & logOleDB.Val2SqlStr(strNote)
        strSql += " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        strSql += " ," & logOleDB.Val2SqlStr(RomNumber.Read)
        strSql += " ," & logOleDB.Val2SqlStr(SUMValue.Read)
        ' The last three values come from the cradle, not the device.
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.RomNumber.Read)
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.SUMValue.Read)
        strSql += " ," & logOleDB.Val2SqlStr(Cradle.SerialNumber.Read)
        strSql += ")"
        logOleDB.ExecuteSql(strSql)
    End Sub
    ''' <summary>
    ''' Inserts one wide row: the ID followed by 20 columns per sensor. The column list and the
    ''' value list are built in the same loop order, so their positions line up.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim i As Integer
        Dim strSql As String

        strSql = "INSERT INTO PORT("
        strSql += "ID, "
        For i = 1 To SensorCmdCount
            strSql += "GASNAME" & i & ","
            strSql += "SENSOR_TYPE" & i & ","
            strSql += "POINT" & i & ","
            strSql += "ZERO_SUPPRESS" & i & ","
            strSql += "FULL_SCALE" & i & ","
            strSql += "DIGIT" & i & ","
            strSql += "UNIT" & i & ","
            strSql += "WARNING" & i & ","
            strSql += "ALARM" & i & ","
            strSql += "STEL" & i & ","
            strSql += "TWA" & i & ","
            strSql += "CAL_DATE" & i & ","
            strSql += "CAL_BEFORE" & i & ","
            strSql += "CAL_AFTER" & i & ","
            strSql += "BUMP_DATE" & i & ","
            strSql += "BUMP_RESULT" & i & ","
            strSql += "BUMP_CONCENTRATION" & i & ","
            strSql += "AUTO_CAL" & i & ","
            strSql += "ZERO_FOLLOWER" & i & ","
            ' The comma is left off after the last sensor's columns, just before the closing
            ' parenthesis.
            strSql += "CHANNEL_MAP" & i & IIf(i < SensorCmdCount, ",", "")
        Next
        strSql += ") VALUES ("
        strSql += " " & newID & ", "
        For i = 1 To SensorCmdCount
            ' A channel whose gas name is "---" gets SENSOR_TYPE -1 and CHANNEL_MAP 0. Every other
            ' channel gets its sensor type and its 1-based index as CHANNEL_MAP.
            If AllGasData.Read.GasName(i - 1) <> "---" Then
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) + ","
                ' The stored unit is the code string returned by StrUnitCode for the device's unit
                ' value.
                strSql += logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) + ","
                ' WARNING is filled from FirstAlarm and ALARM from SecondAlarm.
                strSql += logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) + ","
                ' For example, sensor 3 of 4 writes CHANNEL_MAP 3 followed by a comma, and sensor
                ' 4 writes 4 with no comma.
                strSql += logOleDB.Val2SqlStr(i) + IIf(i < SensorCmdCount, ",", "")
            Else
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(-1) + ","
                strSql += logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) + ","
                strSql += logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) + ","
                strSql += logOleDB.Val2SqlStr(0) + IIf(i < SensorCmdCount, ",", "")
            End If
        Next
        strSql += ")"
        logOleDB.ExecuteSql(strSql)
    End Sub
End Class
