' Writes a device's state into the log database as rows that share one numeric ID. IDS holds
' identity and firmware data, PORT holds per-channel gas settings, and SETUP2012, FACTORY2012,
' OTHER2012, INTERNAL2012 and TABLE_DATA2012 hold settings, many of them filled with fixed -1
' values. PreInserDeviceLog reserves an ID from the shared g_deviceID counter and, for a serial
' number not yet in IDS, inserts stub rows in its own transaction. InsertDeviceLog is the full
' write: it calls Insert_ids, may refresh LastBump from PORT, calls the per-table inserters in a
' fixed order, and then records the ID in m_ID. Each statement is built as text, with device
' values formatted by Val2SqlStr and run through ExecuteSql.
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 once the ID is reserved and the transaction has committed. Any other exception is
    ''' logged with its stack trace, reported in the main form's log list as message Message000, and
    ''' gives -10. A ThreadAbortException is caught without any log or message.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim sql As DockingE2.General.OleDbCon = Nothing
        Dim MST As String
        Try
            '受け皿DB側にIDに対応する機器が存在しない場合、
            'データベースの値を更新（IDSテーブルのみ）する
            sql = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            ' The transaction is opened before the lock is taken and committed inside it, so the
            ' count check and the inserts for one serial complete before another caller of this
            ' method enters the block.
            sql.BeginTrans()
            Dim sqlstr As String
            Dim ret As Boolean


            ' Once this inner Try is entered, the Finally disconnects and clears the connection,
            ' whether the SELECT or an INSERT throws. The outer Catch then still sees the
            ' exception.
            Try
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "SyncLock start " & Me.SerialNo)
                '取得したシリアル番号を元に古いデータが既に登録済みかを調べる（古いデータの復活対策）
                SyncLock "YOUR_DB_PASSWORD" 'SQL文実効中ロック開始
                    ' The shared counter is read and advanced inside the lock, so concurrent
                    ' callers of this method each get a different value. It advances on every
                    ' call, including for a serial already in IDS: with g_deviceID at 100, this
                    ' device gets 100 and the next caller gets 101 either way.
                    Dim ID As Integer = g_deviceID
                    g_deviceID = g_deviceID + 1

                    sqlstr = "SELECT COUNT(*) AS NEW_ONE"
                    sqlstr &= " FROM IDS WHERE SERIALNO = " & sql.Val2SqlStr(dev.SerialNo)
                    ' ret is True only when no IDS row has this serial number. Only in that case
                    ' are the three stub rows written. Otherwise nothing is inserted, but the
                    ' reserved ID is still assigned to dev.
                    ret = (sql.SelectSqlScalar(sqlstr) = 0)
                    If ret Then '新規　（No SERIALNO in IDS）　なので全テーブルに対して新規挿入する 
                        'IDS Table new
                        sqlstr = "INSERT INTO IDS"
                        sqlstr &= " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                        sqlstr &= " VALUES ("
                        sqlstr &= " " & CStr(ID) & ""    'ID
                        sqlstr &= " ,-1 "                             '種別 -1=新品 0=登録済み 1=履歴
                        sqlstr &= " ," & sql.Val2SqlStr(dev.Model)
                        sqlstr &= " ," & sql.Val2SqlStr(dev.SerialNo)
                        ' STATIONID and USERID are fixed at -1, while STATION and USER take the
                        ' device's Station and User values.
                        sqlstr &= " ," & sql.Val2SqlStr(-1)
                        sqlstr &= " ," & sql.Val2SqlStr(-1)
                        sqlstr &= " ," & sql.Val2SqlStr(dev.Station)
                        sqlstr &= " ," & sql.Val2SqlStr(dev.User)
                        ' Here DATE_TIME and LOAD_DATE both get the current time. Insert_ids
                        ' instead takes DATE_TIME from the device clock and LOAD_DATE from its
                        ' caller.
                        sqlstr &= " ," & sql.Val2SqlStr(Now)
                        sqlstr &= " ," & sql.Val2SqlStr(Now)
                        sqlstr &= ")"   'DATE_TIME, LOAD_DATE
                        sql.ExecuteSql(sqlstr)

                        'SETUP Table new
                        sqlstr = "INSERT INTO SETUP2012 (ID) VALUES (" & CStr(ID) & ")"
                        sql.ExecuteSql(sqlstr)

                        'FACTORY Table new
                        sqlstr = "INSERT INTO FACTORY2012 (ID) VALUES (" & CStr(ID) & ")"
                        sql.ExecuteSql(sqlstr)

                    End If
                    ' The commit runs in both branches, so a serial that already exists still ends
                    ' the transaction normally. dev.ID is set only after CommitTrans returns.
                    sql.CommitTrans()
                    dev.ID = ID
                End SyncLock

                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "SyncLock end " & Me.SerialNo)
            Finally
                If Not sql Is Nothing Then
                    sql.Disconnect()
                    sql = Nothing
                End If
            End Try

            Return 0
        Catch ex As Threading.ThreadAbortException
            'do nothing

        Catch ex As Exception
            ' Logging happens before the message lookup, so the stack trace is recorded even if
            ' writing to the form fails.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MST = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, MST)

            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 on success. If any step throws, it returns -1 and logs the exception, the
    ''' remaining inserts are skipped, and m_ID keeps its previous value. typ becomes IDS.TYPE,
    ''' newID becomes the ID in every table, and GetTime becomes IDS.LOAD_DATE.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal GetTime As DateTime) As Integer
        Dim ret As Integer = 0
        Try
            '<2015.04.28 Change Start>
            'IDS,SETUP,FACTORY,OTHER,INTERNAL,TABLE_DATA,PORT,LASTCAL,LAST_CAL_HIST,BUMPTESTテーブル更新（既存IDだと削除、復活の対応があるので1つのDB処理でなく複数のDB処理に分割）
            Insert_ids(typ, newID, logOleDB, GetTime)

            Dim max As Integer
            Dim dr As System.Data.Common.DbDataReader
            ' Only when BumpVer is set and BumpFunc reads 0 are the LastBump values replaced. They
            ' are taken from the stored PORT row with the highest ID, and Insert_port then writes
            ' those replaced values into this device's BUMP columns.
            If BumpVer AndAlso BumpFunc.Read = 0 Then
                'Last Bumpの日付取得
                Dim strSql As String = "SELECT "
                ' With max = 4 the select lists BUMP_DATE1, BUMP_RESULT1, BUMP_CONCENTRATION1 and
                ' so on up to BUMP_CONCENTRATION4, twelve columns in all. The separator is left
                ' out only after channel 4's last column.
                max = SensorCmdCount
                For s As Integer = 1 To max
                    strSql &= "BUMP_DATE" & CStr(s) & ","
                    strSql &= "BUMP_RESULT" & CStr(s) & ","
                    strSql &= "BUMP_CONCENTRATION" & CStr(s) & IIf(s = 4, "", ",")
                Next
                strSql &= " FROM PORT"
                strSql &= "  ORDER BY ID DESC"
                dr = logOleDB.SelectSql(strSql)

                ' Only the first row is read. If PORT is empty, LastBump keeps whatever it held
                ' before.
                If dr.Read Then
                    For s As Integer = 1 To max
                        ' Each channel owns three consecutive reader columns, so channel s reads
                        ' indexes (s-1)*3, +1 and +2; for s = 2 that is 3, 4 and 5. A null date
                        ' becomes the initial date and null numbers become 0. RESULT goes into
                        ' Before and CONCENTRATION into After, the same pairing Insert_port uses
                        ' when writing them back.
                        LastBump.Read.CalDate(s - 1) = g_ClsStringHandler.DBNull2InitialDate(dr.GetValue((s - 1) * 3 + 0))
                        LastBump.Read.Before(s - 1) = g_ClsStringHandler.DBNull2Zero(dr.GetValue((s - 1) * 3 + 1))
                        LastBump.Read.After(s - 1) = g_ClsStringHandler.DBNull2Zero(dr.GetValue((s - 1) * 3 + 2))
                    Next
                End If
                ' The reader is closed before the next statement runs on the same connection.
                dr.Close()
            End If
            ' Must run after the LastBump refresh above, because it writes LastBump into PORT.
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_table_data(newID, logOleDB)
            ' Reached only when every insert above returned without throwing.
            m_ID = CInt(newID)

            '<2015.04.28 Change End>

        Catch ex As Exception
            ret = -1
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Carries NOTE and OPERATOR forward from the IDS row for this serial with the latest
    ''' LOAD_DATE. A NULL value becomes an empty string, and with no earlier row both stay empty. It
    ''' then inserts the new IDS row, including the ROM number and SUM values of both the device and
    ''' its cradle.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal GetTime As DateTime)
        Dim dr As System.Data.Common.DbDataReader

        Dim strNote As String = ""
        Dim strOperator As String = ""

        Dim strSql As String = "SELECT ID, NOTE, OPERATOR"
        strSql &= " FROM IDS "
        strSql &= " WHERE SERIALNO = " & logOleDB.Val2SqlStr(Me.SerialNo)
        strSql &= " ORDER BY LOAD_DATE DESC "
        dr = logOleDB.SelectSql(strSql)

        ' Only the first row of the descending order is used, that is the most recently loaded
        ' entry for this serial.
        If dr.Read = True Then
            If Not dr.GetValue(1) Is System.DBNull.Value Then
                strNote = CStr(dr.GetValue(1))
            Else
                strNote = ""
            End If
            If Not dr.GetValue(2) Is System.DBNull.Value Then
                strOperator = CStr(dr.GetValue(2))
            Else
                strOperator = ""
            End If

        End If
        dr.Close()

        'IDS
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
        strSql &= ") VALUES ("
        ' ID and TYPE are appended as bare numbers through CStr, while every other value goes
        ' through Val2SqlStr. The 18 values must stay in the same order as the 18 column names.
        strSql &= " " & CStr(newID) & ""        'ID
        strSql &= " , " & CStr(typ)             'Type --> 機器種別による
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Model)      'Model
        strSql &= " ," & logOleDB.Val2SqlStr(Me.SerialNo)
        strSql &= " ," & logOleDB.Val2SqlStr(-1)
        strSql &= " ," & logOleDB.Val2SqlStr(-1)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.Station)
        strSql &= " ," & logOleDB.Val2SqlStr(Me.User)
        ' DATE_TIME is the device's own clock reading, while LOAD_DATE is the GetTime passed in by
        ' InsertDeviceLog.
        strSql &= " ," & logOleDB.Val2SqlStr(Me.DateTime.Read)
        strSql &= " ," & logOleDB.Val2SqlStr(GetTime)
        strSql &= " ," & logOleDB.Val2SqlStr(strOperator)
        strSql &= " ," & logOleDB.Val2SqlStr(strNote)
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
    ''' Writes one PORT row with 20 columns for each of SensorCmdCount channels plus ID; with 4
    ''' channels that is 81 columns. The column loop and the value loop must append fields in the
    ''' same order, because values are matched to columns by position only.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSQL As String
        Dim max As Integer

        'PORT
        strSQL = "INSERT INTO PORT("
        strSQL &= "ID, "
        max = SensorCmdCount
        For s As Integer = 1 To max
            strSQL &= "GASNAME" & CStr(s) & ","
            strSQL &= "SENSOR_TYPE" & CStr(s) & ","
            strSQL &= "POINT" & CStr(s) & ","
            strSQL &= "ZERO_SUPPRESS" & CStr(s) & ","
            strSQL &= "FULL_SCALE" & CStr(s) & ","
            strSQL &= "DIGIT" & CStr(s) & ","
            strSQL &= "UNIT" & CStr(s) & ","
            strSQL &= "WARNING" & CStr(s) & ","
            strSQL &= "ALARM" & CStr(s) & ","
            strSQL &= "STEL" & CStr(s) & ","
            strSQL &= "TWA" & CStr(s) & ","
            strSQL &= "CAL_DATE" & CStr(s) & ","
            strSQL &= "CAL_BEFORE" & CStr(s) & ","
            strSQL &= "CAL_AFTER" & CStr(s) & ","
            strSQL &= "BUMP_DATE" & CStr(s) & ","
            strSQL &= "BUMP_RESULT" & CStr(s) & ","
            strSQL &= "BUMP_CONCENTRATION" & CStr(s) & ","
            strSQL &= "AUTO_CAL" & CStr(s) & ","
            strSQL &= "ZERO_FOLLOWER" & CStr(s) & ","
            ' Every field is followed by a comma except the last field of the final channel, so
            ' the list closes cleanly before ") VALUES (".
            strSQL &= "CHANNEL_MAP" & CStr(s) & IIf(s < SensorCmdCount, ",", "")
        Next
        strSQL &= ") VALUES ("
        strSQL &= " " & CStr(newID) & ", "
        max = SensorCmdCount
        For s As Integer = 1 To max
            ' A channel whose gas name is "---" still gets a full set of values, but SENSOR_TYPE
            ' is -1 and CHANNEL_MAP is 0. Any other channel gets the device's sensor type and a
            ' CHANNEL_MAP equal to its 1-based number s, so the third channel maps to 3.
            If AllGasData.Read.GasName(s - 1) <> "---" Then
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(s - 1)) & ","   '11.カラム
                strSQL &= logOleDB.Val2SqlStr(SensorType.Read.Type(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(Point.Read.Point(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(ZeroSuppress.Data(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(s - 1)) & ","
                ' UNIT is stored as the text code from g_ClsOther.StrUnitCode, not as the raw unit
                ' value.
                strSQL &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(s - 1))) & ","
                strSQL &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(s - 1)) & ","    'WARNING
                strSQL &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(s - 1)) & ","    'ALARM
                strSQL &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(s - 1)) & ","    'STEL
                strSQL &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(s - 1)) & ","    'TWA
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(s - 1)) & ","     'CalibrationDate
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(s - 1)) & ","     'CalibrationBefore
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.After(s - 1)) & ","     'CalibrationAfter
                ' These three values come from LastBump, which InsertDeviceLog may just have
                ' overwritten from the previous PORT row.
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(s - 1)) & ","     'BumpDate
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.Before(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.After(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(s - 1)) & ","    '自動校正濃度
                strSQL &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(s - 1)) & ","    'ECDU#1.ZERO FOLLOWER
                strSQL &= logOleDB.Val2SqlStr(s) & IIf(s < SensorCmdCount, ",", "")    'CHANNEL_MAP１
            Else
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.GasName(s - 1)) & ","    '"ALL GAS"  11.カラム
                strSQL &= logOleDB.Val2SqlStr(-1) & ","
                strSQL &= logOleDB.Val2SqlStr(Point.Read.Point(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(ZeroSuppress.Data(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.FullScale(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AllGasData.Read.Digit(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(s - 1))) & ","
                strSQL &= logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(s - 1)) & ","    'WARNING
                strSQL &= logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(s - 1)) & ","    'ALARM
                strSQL &= logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(s - 1)) & ","    'STEL
                strSQL &= logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(s - 1)) & ","    'TWA
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(s - 1)) & ","     'CalibrationDate
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.Before(s - 1)) & ","     'CalibrationBefore
                strSQL &= logOleDB.Val2SqlStr(LastCalibration.Read.After(s - 1)) & ","     'CalibrationAfter
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.CalDate(s - 1)) & ","     'BumpDate
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.Before(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(LastBump.Read.After(s - 1)) & ","
                strSQL &= logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(s - 1)) & ","    '自動校正濃度
                strSQL &= logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(s - 1)) & ","    'ECDU#1.ZERO FOLLOWER
                strSQL &= logOleDB.Val2SqlStr(0) & IIf(s < SensorCmdCount, ",", "")    'CHANNEL_MAP１
            End If
        Next

        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)
    End Sub

    'SETUP Table
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSQL As String

        ' Device readings are mixed with fixed -1 literals for CONFIRMATION_BEEP, OVERWRITE,
        ' ID_DISP and BACKLIGHT_TIME, which are appended as bare text. The 19 values must stay in
        ' the order of the 19 column names.
        strSQL = "INSERT INTO SETUP2012("
        strSQL &= "ID, "
        strSQL &= "BUMP_LIMIT,"
        strSQL &= "BUMP_REMINDER,"
        strSQL &= "BUMP_PAST_DUE_ACT,"
        strSQL &= "BUMP_TIME,"
        strSQL &= "BUMP_TOLERANCE,"
        strSQL &= "BUMP_CAL_TIME,"
        strSQL &= "BUMP_FAIL_CAL,"
        strSQL &= "CONFIRMATION_BEEP,"
        strSQL &= "OVERWRITE,"
        strSQL &= "CAL_LIMIT,"
        strSQL &= "CAL_REMINDER,"
        strSQL &= "CAL_PAST_DUE_ACT,"
        strSQL &= "ID_DISP,"
        strSQL &= "BACKLIGHT_TIME,"
        strSQL &= "AUTO_ZERO,"
        strSQL &= "DEMAND_ZERO,"
        strSQL &= "PASSWORD_ONOFF,"
        strSQL &= "[PASSWORD]"
        strSQL &= ") VALUES ("
        strSQL &= CStr(newID) & ","                                                 'ID
        strSQL &= logOleDB.Val2SqlStr(Me.BumpInterval.Read) & ","                        'BUMP_LIMIT
        strSQL &= logOleDB.Val2SqlStr(Me.BumpReminder.Read) & ","     'BUMP_REMINDER
        strSQL &= logOleDB.Val2SqlStr(Me.BumpPeriodCheckMethod.Read) & ","                  'BUMP_PAST_DUE_ACT
        ' The four BumpCond values are read straight from its fields, not through a Read accessor
        ' like the other settings.
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpTime) & ","                  'BUMP_TIME
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.threshold) & ","                 'BUMP_TOLERANCE
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpFailCalTime) & ","                  'BUMP_CAL_TIME
        strSQL &= logOleDB.Val2SqlStr(Me.BumpCond.BumpFailCal) & ","                 'BUMP_FAIL_CAL
        strSQL &= "-1,"                  'CONFIRMATION_BEEP
        strSQL &= "-1,"                  'OVERWRITE
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationInterval.Read) & "," 'CAL_LIMIT
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationReminder.Read) & ","     'CAL_REMINDER
        strSQL &= logOleDB.Val2SqlStr(Me.CalibrationPeriodCheckMethod.Read) & ","    'CAL_PAST_DUE_ACT
        strSQL &= "-1,"                                            'ID_DISP Sensor-ID/Station-ID
        strSQL &= "-1,"                                          'BACKLIGHT_TIME
        strSQL &= logOleDB.Val2SqlStr(Me.AutoZero.Read) & ","                     'AUTO_ZERO
        ' DEMAND_ZERO takes only the Data1 part of DemandZeroSpanFCDisp.
        strSQL &= logOleDB.Val2SqlStr(Me.DemandZeroSpanFCDisp.Data1) & ","                 'DEMAND_ZERO
        strSQL &= logOleDB.Val2SqlStr(Me.PasswordOnOff.Read) & ","              'PASSWORD_ONOFF
        ' PASSWORD is the last value, so no comma follows it.
        strSQL &= logOleDB.Val2SqlStr(Me.Password.Read)             'PASSWORD
        strSQL &= ")"
        logOleDB.ExecuteSql(strSQL)

    End Sub

    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSql As String

        ' FACTORY_SERIAL, BUMP_FUNC, OXY_ALARM_TYPE and DESTINATION come from the device, with
        ' DESTINATION taken from Language. SPEC_NO is the empty string literal and the other four
        ' columns are -1.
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
        strSql &= "PEAK_BAR_DISP"
        strSql &= ") VALUES ("
        strSql &= CStr(newID) & ","   'ID
        strSql &= "'',"         'SPEC_NO
        strSql &= logOleDB.Val2SqlStr(Me.ManufactureNumber.Read) & "," 'FACTORY_SERIAL
        strSql &= "-1," 'BOARD_TYPE
        strSql &= logOleDB.Val2SqlStr(Me.BumpFunc.Read) & ","  'BUMP_FUNC
        strSql &= logOleDB.Val2SqlStr(Me.OxyAlarmType.Read) & "," 'OXY_ALARM_TYPE
        strSql &= "-1," 'ALARM_FUNC
        strSql &= "-1," 'STEL_TWA_FUNC
        strSql &= logOleDB.Val2SqlStr(Me.Language.Read) & "," 'DESTINATION
        strSql &= "-1," 'BATTERY
        strSql &= "-1"  'PEAK_BAR_DISP
        strSql &= ")"

        logOleDB.ExecuteSql(strSql)
    End Sub

    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSQL As String

        ' Only ALARM_PATTERN comes from the device; the other eight columns are fixed at -1.
        strSQL = "INSERT INTO FACTORY2012("
        strSQL &= "ID, "
        strSQL &= "HC_MODE,"
        strSQL &= "ALARM_PATTERN,"
        strSQL &= "LBMODE,"
        strSQL &= "BARHOLE_TIME,"
        strSQL &= "LEAK_BUZZER,"
        strSQL &= "PPM_AUTO,"
        strSQL &= "ALARM_SILENCE,"
        strSQL &= "LUNCH_BREAK,"
        strSQL &= "DATA_LOG_CLEAR"
        strSQL &= ") VALUES ("
        strSQL &= CStr(newID) & ","   'ID
        strSQL &= "-1," 'HC_MODE
        strSQL &= logOleDB.Val2SqlStr(Me.AlarmPattern.Read) & "," 'ALARM_PATTERN
        strSQL &= "-1," 'LBMODE
        strSQL &= "-1," 'BARHOLE_TIME
        strSQL &= "-1," 'LEAK_BUZZER
        strSQL &= "-1," 'PPM_AUTO
        strSQL &= "-1," 'ALARM_SILENCE
        strSQL &= "-1," 'LUNCH_BREAK
        strSQL &= "-1"  'DATA_LOG_CLEAR
        strSQL &= ")"

        logOleDB.ExecuteSql(strSQL)
    End Sub

    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strSQL As String

        ' Besides ID, all thirteen columns get the literal -1, so nothing from the device is read
        ' here.
        strSQL = "INSERT INTO INTERNAL2012("
        strSQL &= "ID, "
        strSQL &= "FLOW_OFFSET,"
        strSQL &= "FLOW_THRESHOLD,"
        strSQL &= "LEL_ZERO,"
        strSQL &= "OXY_ZERO,"
        strSQL &= "H2S_ZERO,"
        strSQL &= "CO_ZERO,"
        strSQL &= "VOL_ZERO,"
        strSQL &= "PPM_ZERO,"
        strSQL &= "LEL_SPAN,"
        strSQL &= "OXY_SPAN,"
        strSQL &= "H2S_SPAN,"
        strSQL &= "CO_SPAN,"
        strSQL &= "VOL_SPAN"
        strSQL &= ") VALUES ("
        strSQL &= CStr(newID) & ","   'ID
        strSQL &= "-1," 'FLOW_OFFSET
        strSQL &= "-1," 'FLOW_THRESHOLD
        strSQL &= "-1," 'LEL_ZERO
        strSQL &= "-1," 'OXY_ZERO
        strSQL &= "-1," 'H2S_ZERO
        strSQL &= "-1," 'CO_ZERO
        strSQL &= "-1," 'VOL_ZERO
        strSQL &= "-1," 'PPM_ZERO
        strSQL &= "-1," 'LEL_SPAN
        strSQL &= "-1," 'OXY_SPAN
        strSQL &= "-1," 'H2S_SPAN
        strSQL &= "-1," 'CO_SPAN
        strSQL &= "-1"  'VOL_SPAN
        strSQL &= ")"

        logOleDB.ExecuteSql(strSQL)
    End Sub

    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As DockingE2.General.OleDbCon)
        Dim strHCList As String = ""
        Dim strSQL As String

        ' USER, STATION, HC_NO and HC_LIST are all fixed at -1; only the ID links this row to the
        ' others.
        strSQL = "INSERT INTO TABLE_DATA2012("
        strSQL &= "ID, "
        strSQL &= "[USER],"
        strSQL &= "STATION,"
        strSQL &= "HC_NO,"
        strSQL &= "HC_LIST"
        strSQL &= ") VALUES ("
        strSQL &= CStr(newID) & ","   'ID
        strSQL &= "-1," 'USER
        strSQL &= "-1," 'STATION
        strSQL &= "-1," 'HC_NO
        strSQL &= "-1"  'HC_LIST
        strSQL &= ")"

        logOleDB.ExecuteSql(strSQL)
    End Sub

    ''' <summary>
    ''' Maps a 0-based channel number to a port by reading m_name. A channel within m_SensorCmdCount
    ''' whose name is not "---" returns its own number, and a "---" channel returns -1. For example,
    ''' with m_SensorCmdCount = 4, channel 2 holding a gas name gives 2.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        ' ch 番号は 0 からカウント
        Dim ret As Short
        Dim port As Short = -1

        If ch > m_SensorCmdCount - 1 Then
            'ポート数をオーバーしたchは除外

        Else
            If m_name.Read.Data(ch) <> "---" Then
                port = ch
            End If
            ret = port
        End If
        Return ret
    End Function
End Class
