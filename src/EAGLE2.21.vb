' Prepares a cradle-mounted instrument for download and records its state in an OLE DB log
' database. Prepare_read sets the cradle LEDs, reads station, user and manufacture data from the
' device, and decides from the last LOG_HEAD load date whether a log upload is due. It then calls
' PreInserDeviceLog, which under a lock takes an ID from the shared g_deviceID counter and seeds
' IDS, SETUP and FACTORY rows for a serial number not yet in IDS. InsertDeviceLog writes a full
' snapshot under an ID and connection supplied by the caller, and it must run getLastBumpData
' before Insert_port because Insert_port writes the LastBump values that getLastBumpData fills.
' The private database helpers open their own OleDbCon and disconnect it in a Finally block, while
' the Insert_ methods use the connection passed to them.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Threading
Imports System.Math
Imports DockingE2.General
Imports DockingE2.Internationalization

Partial Public Class EAGLE2
    Inherits BaseDevice


    ''' <summary>
    ''' Runs the read setup in a fixed order: status and list refresh, LED signalling, four device
    ''' reads, the upload decision, ID assignment and a closing log line. A failed step does not
    ''' stop the sequence, so later reads still run after an earlier one fails.
    ''' </summary>
    Friend Overrides Sub Prepare_read()
        Dim strValue As String
        Dim intStatus As Integer
        Dim intFlagUpload As Short
        Dim datLastLoadDate As DateTime
        Status = BaseDevice.EnumStatus.Download
        Status = BaseDevice.EnumStatus.Download
        g_MainForm.RefreshDeviceList()

        ' Blinks orange at both the CAL and BUMP LED positions. A nonzero status only formats
        ' Message573 with the cradle address into strValue, and the same pattern follows each read
        ' below.
        intStatus = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                 CStr(Cradle.Address), "", "")
        End If

        intStatus = Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                 CStr(Cradle.Address), "", "")
        End If

        intStatus = StationIDRead()
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                 CStr(Cradle.Address), "", "")
        End If

        intStatus = UserIDRead()
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                 CStr(Cradle.Address), "", "")
        End If

        intStatus = Station_UserRead()
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                 CStr(Cradle.Address), "", "")
        End If

        ' The manufacture number read is the only step whose success has a side effect here:
        ' datetimeTmp is stamped with the current time.
        intStatus = ManufactureNumberRead()
        If intStatus <> 0 Then
            strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"),
                                                  CStr(Cradle.Address), "", "")
        Else
            datetimeTmp = Now
        End If

        ' intFlagUpload becomes 1 only when log reading is enabled and the last load is older than
        ' DownLoadInterval days. Example: last load 10 days ago with an interval of 7 gives 1, and
        ' with an interval of 14 gives 2. With no earlier log, getLastLoadDate returns the default
        ' DateTime, so the check usually yields 1.
        If g_Setting.MustReadLogs = True Then

            datLastLoadDate = getLastLoadDate(SerialNo, Station, User)

            If datLastLoadDate.AddDays(g_Setting.DownLoadInterval) < Now Then
                intFlagUpload = 1
            Else
                intFlagUpload = 2
            End If
        Else

            intFlagUpload = 2

        End If

        ' The upload decision leaves this method only through intTmp.
        intTmp = intFlagUpload

        ' Assigns dev.ID through the shared counter and creates the IDS, SETUP and FACTORY rows
        ' when the serial number is new. A nonzero result is only written to debug output.
        intStatus = PreInserDeviceLog(Me)
        If intStatus <> 0 Then
            Debug.WriteLine("???")
        End If

        ' Resets the cradle error state after the reads, whatever their results were.
        Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Cradle.CradleErrorCount = 0

        g_MainForm.RefreshDeviceList()

        ' Message068 is filled with the trimmed serial number read from the device and the
        ' cradle's comm port.
        strValue = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"),
                                                  Trim(SerialNumber.Read),
                                                  Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, strValue)
    End Sub

    ''' <summary>
    ''' Returns the latest LAST value in LOG_HEAD for the given serial, station and user. Returns
    ''' the default DateTime when no row matches, and also when any exception occurs, because the
    ''' Catch block has no Return. Prepare_read passes Station and User as the second and third
    ''' arguments.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As DateTime
        Dim strMsg As String
        Dim sSql As String
        Dim datLastLoadDate As DateTime = New DateTime
        Dim dob As OleDbCon = Nothing
        Dim oTmp As Object
        datLastLoadDate = Nothing

        Try

            dob = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)


            sSql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            sSql = sSql & " FROM LOG_HEAD"
            ' Each value passes through Val2SqlStr before it is concatenated into the WHERE
            ' clause.
            sSql = sSql & " WHERE SERIALNO = " & dob.Val2SqlStr(SerialNo)
            sSql = sSql & " AND STATIONID = " & dob.Val2SqlStr(StationID)
            sSql = sSql & " AND USERID = " & dob.Val2SqlStr(UserID)

            oTmp = dob.SelectSqlScalar(sSql)
            ' MAX over no matching rows yields DBNull, which this branch maps to Nothing, the
            ' default DateTime.
            If oTmp Is DBNull.Value Then
                datLastLoadDate = Nothing
            Else
                datLastLoadDate = CDate(oTmp)
            End If

            Return datLastLoadDate

        Catch ex As Exception

            ' Logs the stack trace and shows Message000, then falls through so the caller sees the
            ' default date.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMsg)

        Finally

            If dob IsNot Nothing Then
                dob.Disconnect()
                dob = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Returns 0 on success, because no Return runs on that path. Returns -10 on any exception
    ''' other than ThreadAbortException, which is caught without logging. dev.ID receives the
    ''' allocated ID even when the serial number already exists in IDS, in which case nothing is
    ''' inserted.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim strMsg As String
        Dim newID As Integer
        Dim sSql As String
        Dim dob As OleDbCon = Nothing
        Try
            'include connector : timeout = 10 seconds
            dob = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            'begin transaction
            dob.BeginTrans()

            Try
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
                ' The lock serialises reading and incrementing g_deviceID, together with the IDS
                ' existence check and inserts, between threads running this block. This stops two
                ' devices from taking the same newID.
                SyncLock "<DB_PASSWORD>"
                    newID = g_deviceID
                    g_deviceID = g_deviceID + 1

                    'check insert or update to table ids
                    sSql = "SELECT COUNT(*) AS NEW_ONE"
                    sSql = sSql & " FROM IDS WHERE SERIALNO = " & dob.Val2SqlStr(dev.SerialNo)
                    ' A count of zero means this serial number has never been stored, so a
                    ' placeholder IDS row with TYPE -1 is created along with matching SETUP and
                    ' FACTORY rows keyed by newID.
                    If dob.SelectSqlScalar(sSql) = 0 Then
                        sSql = "INSERT INTO IDS"
                        sSql = sSql & " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                        sSql = sSql & " VALUES ("
                        sSql = sSql & " " & newID & ""
                        sSql = sSql & " ,-1 "
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.Model)
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.SerialNo)
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.Station_User.Read.Station)
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.Station_User.Read.User)
                        ' Station and User are 1-based selections, so Station 1 picks
                        ' StationID.Read.List(0). The same offset is used in Insert_ids.
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.StationID.Read.List(dev.Station_User.Read.Station - 1))
                        sSql = sSql & " ," & dob.Val2SqlStr(dev.UserID.Read.List(dev.Station_User.Read.User - 1))
                        sSql = sSql & " ," & dob.Val2SqlStr(Now)
                        sSql = sSql & " ," & dob.Val2SqlStr(Now)
                        sSql = sSql & ")"

                        dob.ExecuteSql(sSql)

                        'update setup table
                        sSql = "INSERT INTO SETUP (ID) VALUES (" & newID & ")"
                        dob.ExecuteSql(sSql)

                        sSql = "INSERT INTO FACTORY (ID) VALUES (" & newID & ")"
                        dob.ExecuteSql(sSql)

                    End If

                    'commit transaction
                    dob.CommitTrans()

                    ' Set only after the commit succeeds, so an exception in the inserts leaves
                    ' dev.ID unchanged.
                    dev.ID = newID
                End SyncLock
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)


            Finally
                If dob IsNot Nothing Then
                    dob.Disconnect()
                    dob = Nothing
                End If
            End Try

        Catch ex As System.Threading.ThreadAbortException
        Catch ex As Exception
            ' Logs the exception, shows Message000 and returns -10 so Prepare_read can see the
            ' failure.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strMsg)
            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Loads the seven stored bump results for this serial number from the PORT row of its highest
    ''' IDS ID into LastBump. It then replaces any point whose last calibration is newer with the
    ''' calibration date and auto-cal density. This method has no Catch, so a database failure
    ''' reaches InsertDeviceLog, which then returns -1.
    ''' </summary>
    Private Sub getLastBumpData()
        Dim dob As OleDbCon = Nothing
        Dim bContinue As Boolean
        Dim Reader As System.Data.Common.DbDataReader
        Dim intMaxID As Integer
        Dim oTmp As Object
        Dim sSql As String
        Dim i, intPoint As Integer
        Dim intAutoCalDensity As Integer

        Try
            dob = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            sSql = " SELECT "
            sSql = sSql & " MAX(ID)"
            sSql = sSql & " FROM IDS "
            sSql = sSql & " WHERE SERIALNO = " & dob.Val2SqlStr(SerialNo) & " "
            oTmp = dob.SelectSqlScalar(sSql)
            ' Takes the highest ID stored in IDS for this serial number, and the PORT lookup below
            ' uses it.
            intMaxID = CInt(oTmp)


            sSql = " SELECT "
            ' Builds three columns per point, so point p occupies reader columns 3(p-1) to
            ' 3(p-1)+2. Example: point 3 is BUMP_DATE3, BUMP_RESULT3 and BUMP_CONCENTRATION3 at
            ' columns 6, 7 and 8. The trailing comma is left off after point 7.
            For intPoint = 1 To 7
                sSql = sSql & " BUMP_DATE" & intPoint
                sSql = sSql & ", BUMP_RESULT" & intPoint
                sSql = sSql & ", BUMP_CONCENTRATION" & intPoint
                sSql = sSql & IIf(intPoint < 7, ",", "")
            Next
            sSql = sSql & " FROM PORT "
            sSql = sSql & " WHERE ID = " & intMaxID
            Reader = dob.SelectSql(sSql)
            bContinue = Reader.Read()
            ' Without a PORT row, every point gets the fixed sentinel date and -121 for both
            ' values.
            If Not bContinue Then
                For i = 0 To 6
                    LastBump.Read.CalDate(i) = New DateTime(599266080000000000L)
                    LastBump.Read.Before(i) = -121
                    LastBump.Read.After(i) = -121
                Next
            Else
                For i = 0 To 6
                    ' Only the date column is tested for DBNull. When it is set, the result and
                    ' concentration are converted with CSng, and Before and After receive them,
                    ' matching the BUMP_RESULT and BUMP_CONCENTRATION columns that Insert_port
                    ' writes.
                    If Reader.GetValue(i * 3 + 0) Is DBNull.Value Then
                        LastBump.Read.CalDate(i) = New DateTime(599266080000000000L)
                        LastBump.Read.Before(i) = -121
                        LastBump.Read.After(i) = -121
                    Else
                        LastBump.Read.CalDate(i) = CDate(Reader.GetValue(i * 3 + 0))
                        LastBump.Read.Before(i) = CSng(Reader.GetValue(i * 3 + 1))
                        LastBump.Read.After(i) = CSng(Reader.GetValue(i * 3 + 2))
                    End If
                Next
            End If
            Reader.Close()

            'auto cal
            For intAutoCalDensity = 0 To 6
                ' A calibration newer than the last bump counts as the latest bump. Both Before
                ' and After take the auto-cal density, so a point left at the sentinel date is
                ' overwritten whenever a calibration date exceeds it.
                If LastCalibration.Read.CalDate(intAutoCalDensity) > LastBump.Read.CalDate(intAutoCalDensity) Then
                    LastBump.Read.CalDate(intAutoCalDensity) = LastCalibration.Read.CalDate(intAutoCalDensity)
                    LastBump.Read.Before(intAutoCalDensity) = AutoCALDensity.Read.SensorValue(intAutoCalDensity)
                    LastBump.Read.After(intAutoCalDensity) = AutoCALDensity.Read.SensorValue(intAutoCalDensity)
                End If
            Next

        Finally
            If dob IsNot Nothing Then
                dob.Disconnect()
                dob = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one complete device snapshot under newID through the caller's connection, and returns
    ''' 0 on success or -1 if any step throws. The steps after the first failure are skipped, and
    ''' m_ID keeps its earlier value in that case.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Int64, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime) As Integer
        Dim lngValue As Integer = 0

        Try
            ' Must come before Insert_port, which writes the LastBump values filled here.
            getLastBumpData()

            ' Runs before the per-table inserts, and every table after it uses the same newID.
            Insert_ids(typ, newID, logOleDB, GetTime)

            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_opt(newID, logOleDB)
            Insert_internal(newID, logOleDB)
            Insert_gasname(newID, logOleDB)
            Insert_cat_alarm(newID, logOleDB)

            Insert_table_data(newID, logOleDB)

            '=== update ID and new ID ===================================================================

            m_ID = CInt(newID)

        Catch ex As Exception
            lngValue = -1
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

        End Try
        ' lngValue stays 0 unless the Catch set it to -1.
        Return lngValue
    End Function


    ''' <summary>
    ''' Inserts the IDS row for this snapshot with the caller's type and load time. OPERATOR and
    ''' NOTE are copied from the newest earlier row for this serial number, ordered by LOAD_DATE
    ''' descending, so user-entered values carry over. They are empty strings when no row exists or
    ''' the stored value is DBNull.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Int64, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime)
        Dim strOperator, strNote, sSql As String
        Dim Reader As System.Data.Common.DbDataReader
        strNote = ""
        strOperator = ""
        sSql = "SELECT ID, NOTE, OPERATOR"
        sSql = sSql & " FROM IDS "
        sSql = sSql & " WHERE SERIALNO = " & logOleDB.Val2SqlStr(Me.SerialNo)
        sSql = sSql & " ORDER BY LOAD_DATE DESC "
        Reader = logOleDB.SelectSql(sSql)
        ' Only the first row of the result is read, which is the row with the latest LOAD_DATE.
        If Reader.Read Then
            If Not Reader.GetValue(1) Is DBNull.Value Then
                strNote = CStr(Reader.GetValue(1))
            Else
                strNote = ""
            End If
            If Not Reader.GetValue(2) Is DBNull.Value Then
                strOperator = CStr(Reader.GetValue(2))
            Else
                strOperator = ""
            End If
        End If
        Reader.Close()

        sSql = "INSERT INTO IDS ("
        sSql = sSql & "ID, "
        sSql = sSql & "TYPE, "
        sSql = sSql & "MODEL, "
        sSql = sSql & "SERIALNO, "
        sSql = sSql & "STATIONID, "
        sSql = sSql & "USERID, "
        sSql = sSql & "STATION, "
        sSql = sSql & "[USER], "
        sSql = sSql & "DATE_TIME, "
        sSql = sSql & "LOAD_DATE, "
        sSql = sSql & "OPERATOR, "
        sSql = sSql & "[NOTE], "
        sSql = sSql & "TREND_CYCLE, "
        sSql = sSql & "ROMNO, "
        sSql = sSql & "[SUM],"
        sSql = sSql & "CRADLE_ROMNO, "
        sSql = sSql & "CRADLE_SUM, "
        sSql = sSql & "CRADLE_SERIALNO"

        sSql = sSql & ") VALUES ("
        ' The values must stay in the same order as the column list above: DATE_TIME comes from
        ' the device clock and LOAD_DATE from GetTime.
        sSql = sSql & " " & newID & ""
        sSql = sSql & " , " & typ
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Model)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.SerialNo)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Station_User.Read.Station)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Station_User.Read.User)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.StationID.Read.List(Me.Station_User.Read.Station - 1))
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.UserID.Read.List(Me.Station_User.Read.User - 1))
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.DateTime.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(GetTime)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(strOperator)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(strNote)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.IntervalTrendCycle.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.RomNumber.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.SUMValue.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.RomNumber.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.SUMValue.Read)
        sSql = sSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.SerialNumber.Read)

        sSql = sSql & ")"

        logOleDB.ExecuteSql(sSql)
    End Sub
    ''' <summary>
    ''' Writes one PORT row holding twenty columns for each of SensorCmdCount sensors, suffixed 1 to
    ''' SensorCmdCount. Example: two sensors give the ID column plus 40 sensor columns.
    ''' </summary>
    Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As OleDbCon)
        Dim sSql As String
        Dim i As Integer

        sSql = "INSERT INTO PORT("
        sSql = sSql & "ID, "
        For i = 1 To Me.SensorCmdCount
            sSql = sSql & "GASNAME" & i & ","
            sSql = sSql & "SENSOR_TYPE" & i & ","
            sSql = sSql & "POINT" & i & ","
            sSql = sSql & "ZERO_SUPPRESS" & i & ","
            sSql = sSql & "FULL_SCALE" & i & ","
            sSql = sSql & "DIGIT" & i & ","
            sSql = sSql & "UNIT" & i & ","
            sSql = sSql & "WARNING" & i & ","
            sSql = sSql & "ALARM" & i & ","
            sSql = sSql & "STEL" & i & ","
            sSql = sSql & "TWA" & i & ","
            sSql = sSql & "CAL_DATE" & i & ","
            sSql = sSql & "CAL_BEFORE" & i & ","
            sSql = sSql & "CAL_AFTER" & i & ","
            sSql = sSql & "BUMP_DATE" & i & ","
            sSql = sSql & "BUMP_RESULT" & i & ","
            sSql = sSql & "BUMP_CONCENTRATION" & i & ","
            sSql = sSql & "AUTO_CAL" & i & ","
            sSql = sSql & "ZERO_FOLLOWER" & i & ","
            ' The comma is left off after the last sensor's CHANNEL_MAP so that the column list
            ' closes cleanly.
            sSql = sSql & "CHANNEL_MAP" & i & IIf(i < Me.SensorCmdCount, ",", "")
        Next
        sSql = sSql & ") VALUES ("
        sSql = sSql & " " & newID & ", "
        ' This loop must add values in the same sequence as the column loop above, one per column.
        ' Sensor i reads element i - 1 of each zero-based device array.
        For i = 1 To Me.SensorCmdCount
            sSql = sSql & logOleDB.Val2SqlStr(Name.Read.Data(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(FullScale.Read.Data(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(Digit.Read.Data(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(Unit.Read.Data(i - 1)) & ","
            ' FirstAlarm fills WARNING and SecondAlarm fills ALARM. LastBump Before and After go
            ' to BUMP_RESULT and BUMP_CONCENTRATION, and GasCombination fills CHANNEL_MAP.
            sSql = sSql & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
            sSql = sSql & logOleDB.Val2SqlStr(GasCombination.Read.Sensor(i - 1)) & IIf(i < Me.SensorCmdCount, ",", "")
        Next
        sSql = sSql & ")"
        logOleDB.ExecuteSql(sSql)

    End Sub

End Class
