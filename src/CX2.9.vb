' Records a CX2 device's readings in a log database through OleDbCon and answers several device
' commands. getLastLoadDate reads the latest LAST value in LOG_HEAD for one serial, station and
' user. PreInserDeviceLog takes the next number from the shared g_deviceID counter under a lock
' and gives it to the device. It also creates IDS, SETUP2012 and FACTORY2012 rows when the serial
' has no IDS row yet. InsertDeviceLog uses a connection and ID from its caller and writes one row
' per table: IDS, PORT, SETUP2012, FACTORY2012, OTHER2012, INTERNAL2012 and TABLE_DATA2012. The
' command overrides at the end have no bodies.
Imports DockingE2.General

Partial Public Class CX2
    Inherits BaseDevice

#Region "PropertyVariable"
#End Region


#Region "End-Of-Density-Calibration"
#End Region

#Region "Method"
#Region "Device Log Table"

    ''' <summary>
    ''' Returns the newest LAST date for the serial, station and user. It returns Nothing, the Date
    ''' default, when no row matches and MAX gives DBNull. On an exception it logs the error, shows
    ''' Message000 in the main form's list and leaves the function without a Return, so the caller
    ''' also gets the Date default. The Finally block disconnects on both paths, including after the
    ''' Return inside Try.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim DB As OleDbCon = Nothing
        Dim strSql As String
        Dim ret As Date = Nothing
        Try
            DB = New OleDbCon(g_Setting.DataLocation)
            strSql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            strSql += " FROM LOG_HEAD"
            strSql += " WHERE SERIALNO = " & DB.Val2SqlStr(SerialNo)
            strSql += " AND STATIONID = " & DB.Val2SqlStr(StationID)
            strSql += " AND USERID = " & DB.Val2SqlStr(UserID)

            'Return Value
            ' DBNull：データなし
            ' Date　：最終読込年月日
            Dim iRet As Object = DB.SelectSqlScalar(strSql)
            ' MAX over zero rows gives one row holding DBNull rather than no row, so this check is
            ' the "no data" case.
            If iRet Is DBNull.Value Then
                ret = Nothing
            Else
                ret = CDate(iRet)
            End If

            Return ret
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
        Finally
            If Not DB Is Nothing Then
                DB.Disconnect()
                DB = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Gives dev an ID from the global counter and returns 0, or -10 if an exception is logged.
    ''' When the serial has no IDS row, it also inserts placeholder IDS, SETUP2012 and FACTORY2012
    ''' rows under that ID in its own transaction on a fresh connection. The inner Finally
    ''' disconnects whether or not the commit is reached.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim DB As OleDbCon = Nothing
        Dim ret As Integer

        Dim msg As String
        Dim strSql As String
        Try
            DB = New OleDbCon(g_Setting.DataLocation)
            ' The transaction starts before the lock, but the commit happens inside it. The count
            ' check and the inserts therefore finish before another thread can run the same check.
            DB.BeginTrans()

            Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
                ' Locking on g_psDataLocation makes reading and incrementing g_deviceID a single
                ' step across threads, so no two devices get the same id. The counter advances
                ' even when the serial already exists and nothing is inserted.
                SyncLock g_psDataLocation 'Synchronizedより効果的
                    Dim id As Integer = g_deviceID
                    g_deviceID += 1

                    strSql = "SELECT COUNT(*) AS NEW_ONE"
                    strSql += " FROM IDS WHERE SERIALNO = " & DB.Val2SqlStr(dev.SerialNo)
                    ' Rows are seeded only for a serial with no IDS row. For a serial already
                    ' present, no row is inserted, but dev.ID still receives the new id below.
                    If DB.SelectSqlScalar(strSql) = 0 Then
                        strSql = "INSERT INTO IDS"
                        strSql += " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                        strSql += " VALUES ("
                        ' TYPE, STATIONID and USERID are -1 in this seed row. InsertDeviceLog
                        ' later writes the full record under the ID its caller supplies.
                        strSql &= " " & id & ""
                        strSql += " ,-1 "
                        strSql += " ," & DB.Val2SqlStr(dev.Model)
                        strSql += " ," & DB.Val2SqlStr(dev.SerialNo)
                        strSql += " ," & DB.Val2SqlStr(-1)
                        strSql += " ," & DB.Val2SqlStr(-1)
                        strSql += " ," & DB.Val2SqlStr(dev.Station)
                        strSql += " ," & DB.Val2SqlStr(dev.User)
                        strSql += " ," & DB.Val2SqlStr(Now)
                        strSql += " ," & DB.Val2SqlStr(Now)
                        strSql += ")"
                        DB.ExecuteSql(strSql)

                        ' Only ID is given for SETUP2012 and FACTORY2012, so their other columns
                        ' take whatever defaults the tables define.
                        strSql = "INSERT INTO SETUP2012 (ID) VALUES (" & id & ")"
                        DB.ExecuteSql(strSql)

                        strSql = "INSERT INTO FACTORY2012 (ID) VALUES (" & id & ")"
                        DB.ExecuteSql(strSql)
                    End If

                    DB.CommitTrans()
                    ' dev.ID is set only after CommitTrans returns, so an exception during any
                    ' insert leaves dev.ID unchanged.
                    dev.ID = id
                End SyncLock
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
            Finally
                If Not DB Is Nothing Then
                    DB.Disconnect()
                    DB = Nothing
                End If
            End Try
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, msg)
            ' -10 marks failure. Success returns 0 because ret is never assigned on that path. A
            ' ThreadAbortException skips the logging and returns no error code.
            ret = -10 'error
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Writes a full snapshot of the device under newID on the caller's connection. The order is
    ''' IDS, PORT, the last-calibration history, SETUP2012, FACTORY2012, OTHER2012, INTERNAL2012,
    ''' then TABLE_DATA2012. Any exception stops the sequence and returns -1, and rows already
    ''' written stay as they are on logOleDB. m_ID is updated only when every step succeeds. Success
    ''' returns 0.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, _
                            ByVal logOleDB As OleDbCon, ByVal GetTime As Date _
                        ) As Integer

        Dim iRet As Integer = 0
        Try
            ' Insert_ids runs first because it reads earlier IDS rows for this serial before
            ' adding the new one.
            Insert_ids(typ, newID, logOleDB, GetTime)

            Insert_port(newID, logOleDB)

            'もとオリジナルのヨコモジュールで追加すべき処理があるので関数呼び出し
            InsertLastCalHist(logOleDB)

            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_table_data(newID, logOleDB)

            ' newID is a Long but m_ID takes CInt, so a value above Integer.MaxValue raises an
            ' overflow exception. That lands in the Catch and returns -1.
            m_ID = CInt(newID)
        Catch ex As Exception
            iRet = -1
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return iRet
    End Function

    ''' <summary>
    ''' Adds the IDS header row for newID. NOTE and OPERATOR are copied from this serial's most
    ''' recent row by LOAD_DATE, and the rest comes from the device's current values. TYPE is typ,
    ''' DATE_TIME is the device clock, and LOAD_DATE is GetTime.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, _
                            ByVal logOleDB As OleDbCon, ByVal GetTime As Date _
                          )
        Dim dr As System.Data.Common.DbDataReader
        Dim strSql As String
        Dim note As String = ""
        Dim operator1 As String = ""

        strSql = "SELECT ID, NOTE, OPERATOR"
        strSql += " FROM IDS "
        strSql += " WHERE SERIALNO = " & logOleDB.Val2SqlStr(Me.SerialNo)
        strSql += " ORDER BY LOAD_DATE DESC "
        dr = logOleDB.SelectSql(strSql)
        '過去データを参照し引継ぐ
        If dr.Read Then
            If Not dr.GetValue(1) Is DBNull.Value Then
                note = dr.GetValue(1)
            Else
                note = ""
            End If
            If Not dr.GetValue(2) Is DBNull.Value Then
                operator1 = dr.GetValue(2)
            Else
                operator1 = ""
            End If
        End If
        ' The reader is closed before ExecuteSql reuses the same connection for the insert.
        dr.Close()

        strSql = "INSERT INTO IDS ("
        strSql &= "ID, "
        strSql &= "TYPE, "
        strSql &= "MODEL, "
        strSql &= "SERIALNO, "
        strSql &= "STATIONID, "
        strSql &= "USERID, "
        strSql &= "STATION, "
        strSql &= "[USER], "
        strSql &= "DATE_TIME, "
        strSql &= "LOAD_DATE, "
        strSql &= "OPERATOR, "
        strSql &= "[NOTE], "
        strSql &= "TREND_CYCLE, "
        strSql &= "ROMNO, "
        strSql &= "[SUM],"
        strSql &= "CRADLE_ROMNO, "
        strSql &= "CRADLE_SUM, "
        strSql &= "CRADLE_SERIALNO"


        ' Values are placed by position and must match the eighteen names above one for one. The
        ' Cradle values fill the last three columns.
        strSql &= ") VALUES ("
        strSql &= " " & newID & ""
        strSql &= " , " & typ
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Model)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.SerialNo)
        strSql &= " ," & logOleDB.Val2SqlStr(-1)
        strSql &= " ," & logOleDB.Val2SqlStr(-1)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Station)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.User)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.DateTime.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(GetTime)
        strSql &= " ," & logOleDB.Val2SqlStr(operator1)
        strSql &= " ," & logOleDB.Val2SqlStr(note)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.IntervalTrendCycle.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.RomNumber.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.SUMValue.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Cradle.RomNumber.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Cradle.SUMValue.Read)

        strSql &= " ," & logOleDB.Val2SqlStr(Me.Cradle.SerialNumber.Read)


        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Writes one wide PORT row: ID, then twenty columns per sensor, with the sensor number as a
    ''' suffix. With SensorCmdCount = 2 the columns run GASNAME1 through CHANNEL_MAP1, then GASNAME2
    ''' through CHANNEL_MAP2, for 41 columns in total. Column suffixes start at 1, while the device
    ''' arrays start at 0, hence idx - 1.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String
        Dim idx As Integer

        'ヘッダー部
        strSql = "INSERT INTO PORT("
        strSql &= "ID, "
        For idx = 1 To Me.SensorCmdCount
            strSql &= "GASNAME" & idx & ","
            strSql &= "SENSOR_TYPE" & idx & ","
            strSql &= "POINT" & idx & ","
            strSql &= "ZERO_SUPPRESS" & idx & ","
            strSql &= "FULL_SCALE" & idx & ","
            strSql &= "DIGIT" & idx & ","
            strSql &= "UNIT" & idx & ","
            strSql &= "WARNING" & idx & ","
            strSql &= "ALARM" & idx & ","
            strSql &= "STEL" & idx & ","
            strSql &= "TWA" & idx & ","
            strSql &= "CAL_DATE" & idx & ","
            strSql &= "CAL_BEFORE" & idx & ","
            strSql &= "CAL_AFTER" & idx & ","
            strSql &= "BUMP_DATE" & idx & ","
            strSql &= "BUMP_RESULT" & idx & ","
            strSql &= "BUMP_CONCENTRATION" & idx & ","
            strSql &= "AUTO_CAL" & idx & ","
            strSql &= "ZERO_FOLLOWER" & idx & ","
            ' The comma after the last column is left off so the list closes cleanly before ")
            ' VALUES (".
            strSql &= "CHANNEL_MAP" & idx & IIf(idx < Me.SensorCmdCount, ",", "")
        Next
        strSql &= ") VALUES ("
        strSql &= " " & newID & ", "


        For idx = 1 To Me.SensorCmdCount
            ' A gas name of "---" marks an empty channel. That channel stores -1 for SENSOR_TYPE
            ' and 0 for CHANNEL_MAP, while a used channel stores its type and its 1-based index.
            ' Both branches emit twenty values in the same order as the column list.
            If AllGasData.Read.GasName(idx - 1) <> "---" Then
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(SensorType.Read.Type(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(Me.Point.Read.Point(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(ZeroSuppress.Data(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(idx - 1)) & ","
                ' The unit code is stored as the string from g_ClsOther.StrUnitCode, not as the
                ' raw code.
                strSql &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(idx - 1))) & ","
                strSql &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.After(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(idx - 1)) & ","
                ' BUMP_RESULT and BUMP_CONCENTRATION take LastBump's Before and After values.
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.Before(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.After(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(idx - 1)) & ","

                strSql &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(idx) & IIf(idx < Me.SensorCmdCount, ",", "")

            Else
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(-1) & ","
                strSql &= logOleDB.Val2SqlStr(Me.Point.Read.Point(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(ZeroSuppress.Data(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(idx - 1))) & ","
                strSql &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastCalibration.Read.After(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.Before(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(LastBump.Read.After(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(idx - 1)) & ","
                strSql &= logOleDB.Val2SqlStr(0) & IIf(idx < Me.SensorCmdCount, ",", "")

            End If
        Next
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Writes the SETUP2012 row. Only LCD backlight time and password on/off come from the device.
    ''' The other thirteen settings are -1 and PASSWORD is an empty string.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String

        strSql = "INSERT INTO SETUP2012("
        strSql &= "ID, "
        strSql &= "BUMP_TIME,"
        strSql &= "BUMP_TOLERANCE,"
        strSql &= "BUMP_CAL_TIME,"
        strSql &= "BUMP_FAIL_CAL,"
        strSql &= "CONFIRMATION_BEEP,"
        strSql &= "OVERWRITE,"
        strSql &= "CAL_LIMIT,"
        strSql &= "CAL_REMINDER,"
        strSql &= "CAL_PAST_DUE_ACT,"
        strSql &= "ID_DISP,"
        strSql &= "BACKLIGHT_TIME,"
        strSql &= "AUTO_ZERO,"
        strSql &= "DEMAND_ZERO,"
        strSql &= "PASSWORD_ONOFF,"
        strSql &= "[PASSWORD]"
        strSql &= ") VALUES ("
        strSql &= newID & ","
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        ' Ten -1 values fill BUMP_TIME through ID_DISP, so this value lands in BACKLIGHT_TIME.
        ' Adding or removing a column means shifting these positions.
        strSql &= logOleDB.Val2SqlStr(Me.LCDBacklightTime.Read) & ","
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= logOleDB.Val2SqlStr(Me.PasswordOnOff.Read) & ","
        strSql &= "''"
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Writes the OTHER2012 row. SPEC_NO is empty and BOARD_TYPE, ALARM_FUNC, STEL_TWA_FUNC,
    ''' BATTERY and PEAK_BAR_DISP are -1. The remaining columns come from device reads.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String

        strSql = "INSERT INTO OTHER2012("
        strSql &= "ID, "
        strSql &= "SPEC_NO,"
        strSql &= "FACTORY_SERIAL,"
        strSql &= "BOARD_TYPE,"
        strSql &= "BUMP_FUNC,"
        strSql &= "OXY_ALARM_TYPE,"
        strSql &= "ALARM_FUNC,"
        strSql &= "STEL_TWA_FUNC,"
        strSql &= "DESTINATION,"
        strSql &= "BATTERY,"
        strSql &= "COLD_DISTRICTS,"
        strSql &= "DISP_WARMUP_TIME,"
        strSql &= "WARMUP_TIME,"
        strSql &= "VIBRATION,"
        strSql &= "PEAK_BAR_DISP"
        strSql &= ") VALUES ("
        strSql &= newID & ","
        strSql &= "'',"
        strSql &= logOleDB.Val2SqlStr(Me.ManufactureNumber.Read) & ","
        strSql &= "-1,"
        strSql &= logOleDB.Val2SqlStr(Me.BumpFunc.Read) & ","
        strSql &= logOleDB.Val2SqlStr(Me.OxyAlarmType.Read) & ","
        strSql &= "-1,"
        strSql &= "-1,"
        ' The Language value is stored in the DESTINATION column, and ColdType goes to
        ' COLD_DISTRICTS two lines below.
        strSql &= logOleDB.Val2SqlStr(Me.Language.Read) & ","
        strSql &= "-1,"
        strSql &= logOleDB.Val2SqlStr(Me.ColdType.Read) & ","
        strSql &= logOleDB.Val2SqlStr(Me.DispWarmUpTime.Read) & ","
        strSql &= logOleDB.Val2SqlStr(Me.WarmUpTime.Read) & ","
        strSql &= logOleDB.Val2SqlStr(Me.Vibration.Read) & ","
        strSql &= "-1"
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Writes the FACTORY2012 row. Only the two alarm patterns come from the device, and the eight
    ''' other settings are -1.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String

        strSql = "INSERT INTO FACTORY2012("
        strSql &= "ID, "
        strSql &= "HC_MODE,"
        strSql &= "ALARM_PATTERN,"
        strSql &= "ALARM_PATTERN2ND,"
        strSql &= "LBMODE,"
        strSql &= "BARHOLE_TIME,"
        strSql &= "LEAK_BUZZER,"
        strSql &= "PPM_AUTO,"
        strSql &= "ALARM_SILENCE,"
        strSql &= "LUNCH_BREAK,"
        strSql &= "DATA_LOG_CLEAR"
        strSql &= ") VALUES ("
        strSql &= newID & ","
        strSql &= "-1,"
        strSql &= logOleDB.Val2SqlStr(Me.AlarmPattern.Read) & ","
        strSql &= logOleDB.Val2SqlStr(Me.AlarmPattern2nd.Read) & ","
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1"
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub
    ''' <summary>
    ''' Writes the INTERNAL2012 row with -1 in all thirteen flow, zero and span columns. A row must
    ''' exist for newID even though the device supplies none of these values.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String

        strSql = "INSERT INTO INTERNAL2012("
        strSql &= "ID, "
        strSql &= "FLOW_OFFSET,"
        strSql &= "FLOW_THRESHOLD,"
        strSql &= "LEL_ZERO,"
        strSql &= "OXY_ZERO,"
        strSql &= "H2S_ZERO,"
        strSql &= "CO_ZERO,"
        strSql &= "VOL_ZERO,"
        strSql &= "PPM_ZERO,"
        strSql &= "LEL_SPAN,"
        strSql &= "OXY_SPAN,"
        strSql &= "H2S_SPAN,"
        strSql &= "CO_SPAN,"
        strSql &= "VOL_SPAN"
        strSql &= ") VALUES ("
        strSql &= newID & ","
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1"
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub
    ''' <summary>
    ''' Writes the TABLE_DATA2012 row with -1 for USER, STATION, HC_NO and HC_LIST.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim strSql As String
        Dim HCList As String = ""

        strSql = "INSERT INTO TABLE_DATA2012("
        strSql &= "ID, "
        strSql &= "[USER],"
        strSql &= "STATION,"
        strSql &= "HC_NO,"
        strSql &= "HC_LIST"
        strSql &= ") VALUES ("
        strSql &= newID & ","
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1,"
        strSql &= "-1"
        strSql &= ")"
        logOleDB.ExecuteSql(strSql)
    End Sub

    ''' <summary>
    ''' Turns a 0-based channel into a port number. It returns ch when ch is below m_SensorCmdCount
    ''' and that channel's name is not "---", and -1 otherwise. With four sensors, ch = 5 gives -1,
    ''' and ch = 2 named "CO" gives 2.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim ret As Short
        Dim port As Short = -1

        If ch > (Me.m_SensorCmdCount - 1) Then
            Return port
        End If

        If Me.m_name.Read.Data(ch) <> "---" Then
            port = ch
        End If

        ret = port
        Return ret
    End Function

#End Region




#Region "Command Result Function"

    ''' <summary>
    ''' These overrides have no Return, so each hands back the Integer default of 0 without doing
    ''' anything.
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer

    End Function
    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    End Function
    Public Overrides Function FlammablePatternRead() As Integer

    End Function
    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer

    End Function
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer

    End Function
    ''' <summary>
    ''' Returns 0 directly, the same value the body-less overrides give by default.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function

    Public Overrides Function ConfirmationBeepRead() As Integer

    End Function
    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer

    End Function
    Public Overrides Function LBModeRead() As Integer

    End Function
    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer

    End Function

    ''' <summary>
    ''' Also returns 0, as no body is present.
    ''' </summary>
    Public Overrides Function LaunchBreakOnOffRead() As Integer

    End Function
    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function AlarmSilenceOnOffRead() As Integer

    End Function
    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    Public Overrides Function IDVisibleOnOffRead() As Integer

    End Function
    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer

    End Function
    ' #### 2015/1/27 Add ZERO-FOLLOWER (e2PLUS)-------------- 
    Public Overrides Function ZeroFollowerRead() As Integer

    End Function
    ''' <summary>
    ''' The sensorValue array is not read, and the result is 0.
    ''' </summary>
    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    ''' <summary>
    ''' Neither PID name override uses its arguments, and both return 0.
    ''' </summary>
    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer

    End Function
    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer

    End Function

#End Region
#End Region

End Class
