' Prepares a GX3R device for reading through its cradle and writes its header records to the OLE
' DB log database. Prepare_read sets the device status and cradle LEDs, reads station, user,
' manufacture number and flow threshold, uses getLastLoadDate to decide whether logs are due, and
' reserves a device ID through PreInserDeviceLog. InsertDeviceLog later writes the full record
' under an ID and connection supplied by the caller, starting with Insert_ids. New IDs come from
' the shared counter g_deviceID, and existing devices are matched by serial number in the IDS
' table.
Imports DockingE2.General

Partial Public Class GX3R
    Inherits BaseDevice

#Region "IR"
    ''' <summary>
    ''' Searches the 30 entries in row 4 of LIData for the one whose composed gas name, unit, full
    ''' scale and point string equals SensorFullName, and returns its index from 0 to 29. If nothing
    ''' matches, it returns 1, which is the same value as a match at index 1.
    ''' </summary>
    Friend Function CheckIRLIGasNo(ByVal SensorFullName As String) As Integer
        Dim intI As Integer

        ' The first match exits the loop with intI still set to that index. For example, a match
        ' at entry 7 returns 7.
        For intI = 0 To 29 Step 1
            If SensorFullName = g_ClsOther.GasNameAndUnitStr(LIData(4, intI).Name, _
                                                          LIData(4, intI).Unit, _
                                                          LIData(4, intI).FullScale, _
                                                          LIData(4, intI).Point) Then
                Exit For
            End If
        Next
        ' After a full loop without a match, intI is 30, which sends the function to the fallback
        ' value of 1.
        If intI > 29 Then
            Return 1
        Else
            Return intI
        End If
    End Function
#End Region

#Region "通用"
    Friend Overrides Sub Prepare_read()
        Dim strErrorMsg As String
        Dim intRet As Integer
        Dim LastLoadDate As Date

        Me.Status = EnumStatus.Download
        Me.Status = EnumStatus.Download
        g_MainForm.RefreshDeviceList()
        g_MainForm.RefreshDeviceList()

        ' Each failed cradle or device read only formats an error message. Prepare_read does not
        ' stop, so the later steps still run after any failure.
        intRet = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        End If

        intRet = Me.Cradle.CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        End If

        intRet = StationIDRead(True)
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        End If

        intRet = UserIDRead(True)
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        End If

        intRet = ManufactureNumberRead()
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        Else
            ' datetimeTmp is stamped only when the manufacture number read succeeds.
            datetimeTmp = Now()
        End If

        ' intTmp is 1 when logs must be read and the last load is older than DownLoadInterval
        ' days. Otherwise it is 2. For example, with an interval of 7, a last load 10 days ago
        ' gives 3 days ago, which is before Now, so the result is 1. A last load 2 days ago gives
        ' 5 days ahead, so the result is 2. With no recorded load, the minimum date is returned,
        ' which always gives 1.
        If (g_Setting.MustReadLogs) Then

            LastLoadDate = Me.getLastLoadDate(SerialNo, Station, User)
            If LastLoadDate.AddDays(g_Setting.DownLoadInterval) < Now Then
                intTmp = 1
            Else
                intTmp = 2
            End If
        Else
            intTmp = 2
        End If

        ' A failure here is written only to debug output and does not change the cradle handling
        ' that follows.
        intRet = PreInserDeviceLog(Me)
        If intRet <> 0 Then
            Debug.WriteLine("PreInserDeviceLog ret=" & intRet)
        End If

        intRet = FlowValueThresholdRead()
        If intRet <> 0 Then
            strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Me.Cradle.Address, "", "")
        End If

        ' The cradle status is reset to normal and its error count cleared, whatever the earlier
        ' reads returned.
        Me.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_NORMAL
        Me.Cradle.CradleErrorCount = 0

        g_MainForm.RefreshDeviceList()

        ' The completion message is built from the trimmed serial number and the cradle's COM
        ' port.
        strErrorMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message068"), Trim(Me.SerialNumber.Read), Me.Cradle.CommPort, "")
        g_MainForm.WriteLogList(1, strErrorMsg)
    End Sub


    ''' <summary>
    ''' Returns the latest LAST value in LOG_HEAD for the given serial, station and user. It opens
    ''' and closes its own connection on every call.
    ''' </summary>
    Private Function getLastLoadDate(ByVal SerialNo As String, ByVal StationID As String, ByVal UserID As String) As Date
        Dim rtn As Date
        Dim dcTmp As OleDbCon = Nothing
        Dim VarTmp As Object
        Dim strSeleSql As String
        Dim strErrorMsg As String

        Try

            rtn = #12:00:00 AM#

            dcTmp = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            strSeleSql = "SELECT MAX([LAST]) AS LAST_LOAD_DATE"
            strSeleSql = strSeleSql & " FROM LOG_HEAD"
            strSeleSql = strSeleSql & " WHERE SERIALNO = " & dcTmp.Val2SqlStr(SerialNo)
            strSeleSql = strSeleSql & " AND STATIONID = " & dcTmp.Val2SqlStr(StationID)
            strSeleSql = strSeleSql & " AND USERID = " & dcTmp.Val2SqlStr(UserID)

            VarTmp = dcTmp.SelectSqlScalar(strSeleSql)

            ' MAX over no matching rows yields NULL, which is mapped to the minimum date so that
            ' callers treat the device as never loaded.
            If VarTmp Is DBNull.Value Then
                rtn = #12:00:00 AM#
            Else
                rtn = CDate(VarTmp)
            End If

            Return rtn

        Catch ex As Exception
            ' On an exception, the error is logged and shown, and the function ends without a
            ' Return. It therefore yields the default Date, the same as when no record exists.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strErrorMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strErrorMsg)
        Finally

            ' The connection is disconnected on every path, including after an exception.
            If Not dcTmp Is Nothing Then
                dcTmp.Disconnect()
                dcTmp = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reserves a device ID and makes sure the IDS table has a row for the device's serial number.
    ''' On success, or on a thread abort, it returns 0 because there is no explicit Return. Any
    ''' other exception returns -10.
    ''' </summary>
    Private Function PreInserDeviceLog(ByVal dev As BaseDevice) As Integer
        Dim strErrorMsg As String
        Dim dcTmp As OleDbCon = Nothing
        Dim strData As String

        Try
            dcTmp = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            'get transaction
            dcTmp.BeginTrans()
            Try
                ' The lock object is a constant string, so concurrent calls in this process
                ' reserve IDs from g_deviceID one at a time.
                SyncLock "<database-password>"
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start PreInserDeviceLog " & SerialNo)
                    ' An ID is taken and the counter advanced on every call, even when the serial
                    ' already exists and nothing is inserted.
                    Dim newID As Integer = g_deviceID
                    g_deviceID = g_deviceID + 1

                    strData = "SELECT COUNT(*) AS NEW_ONE"
                    strData = strData & " FROM IDS WHERE SERIALNO = " & dcTmp.Val2SqlStr(dev.SerialNo)
                    ' Only serials not yet in IDS get a placeholder IDS row with TYPE -1, plus
                    ' empty SETUP2012 and FACTORY2012 rows under the same ID.
                    If dcTmp.SelectSqlScalar(strData) = 0 Then
                        strData = "INSERT INTO IDS"
                        strData = strData & " (ID, TYPE, MODEL, SERIALNO, STATIONID, USERID, STATION, [USER], DATE_TIME, LOAD_DATE)"
                        strData = strData & " VALUES ("
                        strData = strData & " " & newID & ""
                        strData = strData & " ,-1 "
                        strData = strData & " ," & dcTmp.Val2SqlStr(dev.Model)
                        strData = strData & " ," & dcTmp.Val2SqlStr(dev.SerialNo)
                        strData = strData & " ," & dcTmp.Val2SqlStr(-1)
                        strData = strData & " ," & dcTmp.Val2SqlStr(-1)
                        strData = strData & " ," & dcTmp.Val2SqlStr(dev.Station)
                        strData = strData & " ," & dcTmp.Val2SqlStr(dev.User)
                        strData = strData & " ," & dcTmp.Val2SqlStr(Now)
                        strData = strData & " ," & dcTmp.Val2SqlStr(Now)
                        strData = strData & ")"

                        dcTmp.ExecuteSql(strData)

                        strData = "INSERT INTO SETUP2012 (ID) VALUES (" & newID & ")"
                        dcTmp.ExecuteSql(strData)

                        strData = "INSERT INTO FACTORY2012 (ID) VALUES (" & newID & ")"
                        dcTmp.ExecuteSql(strData)

                    End If

                    ' dev.ID is assigned only after the commit succeeds, so an exception leaves
                    ' the device's ID unchanged.
                    dcTmp.CommitTrans()

                    dev.ID = newID
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end PreInserDeviceLog " & SerialNo)
                End SyncLock

            Finally

                If Not dcTmp Is Nothing Then
                    dcTmp.Disconnect()
                    dcTmp = Nothing
                End If

            End Try

        Catch ex As System.Threading.ThreadAbortException
            '先無視

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strErrorMsg = g_ClsAppMessage.GetMessage("Message000")
            g_MainForm.WriteLogList(1, strErrorMsg)
            Return -10

        End Try

    End Function

    ''' <summary>
    ''' Writes every log table for this device under newID, using the caller's connection and
    ''' transaction. The inserts run in a fixed order, and the first exception skips the rest and
    ''' returns -1. m_ID is updated only when all of them succeed.
    ''' </summary>
    Friend Overrides Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime) As Integer

        Try
            Insert_ids(typ, newID, logOleDB, GetTime)
            Insert_port(newID, logOleDB)
            InsertLastCalHist(logOleDB)
            Insert_setup(newID, logOleDB)
            Insert_factory(newID, logOleDB)
            Insert_other(newID, logOleDB)
            Insert_table_data(newID, logOleDB)
            Insert_internal(newID, logOleDB)

            Me.m_ID = newID
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Inserts the IDS row for this download. It carries the operator and note over from the
    ''' serial's most recent IDS row, and adds device and cradle ROM and checksum values.
    ''' </summary>
    Private Sub Insert_ids(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As OleDbCon, ByVal GetTime As DateTime)
        Dim strSql As String
        Dim rdrTmp As System.Data.Common.DbDataReader
        Dim strNote As String = ""
        Dim strOperator As String = ""

        strSql = "SELECT ID, NOTE, OPERATOR"
        strSql = strSql & " FROM IDS "
        strSql = strSql & " WHERE SERIALNO = " & logOleDB.Val2SqlStr(SerialNo)
        ' Sorting by LOAD_DATE DESC makes the first row read the latest one. If the serial has no
        ' earlier row, or a field is NULL, the note and operator stay empty.
        strSql = strSql & " ORDER BY LOAD_DATE DESC "

        rdrTmp = logOleDB.SelectSql(strSql)

        If rdrTmp.Read Then

            If Not (rdrTmp.GetValue(1) Is DBNull.Value) Then
                strNote = CStr(rdrTmp.GetValue(1))
            Else
                strNote = ""
            End If

            If Not (rdrTmp.GetValue(2) Is DBNull.Value) Then
                strOperator = CStr(rdrTmp.GetValue(2))
            Else
                strOperator = ""
            End If

        End If
        ' The reader is closed before the INSERT runs on the same connection.
        rdrTmp.Close()

        strSql = "INSERT INTO IDS ("
        strSql = strSql & "ID, "
        strSql = strSql & "TYPE, "
        strSql = strSql & "MODEL, "
        strSql = strSql & "SERIALNO, "
        strSql = strSql & "STATIONID, "
        strSql = strSql & "USERID, "
        strSql = strSql & "STATION, "
        strSql = strSql & "[USER], "
        strSql = strSql & "DATE_TIME, "
        strSql = strSql & "LOAD_DATE, "
        strSql = strSql & "OPERATOR, "
        strSql = strSql & "[NOTE], "
        strSql = strSql & "TREND_CYCLE, "
        strSql = strSql & "ROMNO, "
        strSql = strSql & "[SUM],"
        strSql = strSql & "CRADLE_ROMNO, "
        strSql = strSql & "CRADLE_SUM, "
        strSql = strSql & "CRADLE_SERIALNO,"
        strSql = strSql & "SUB_ROMNO,"
        strSql = strSql & "SUB_SUM,"
        strSql = strSql & "IR_ROMNO,"
        strSql = strSql & "IR_SUM,"
        strSql = strSql & "BLE_ROMNO,"
        strSql = strSql & "GAS_TABLE_VER,"
        strSql = strSql & "GAS_TABLE_SUM"
        strSql = strSql & ") VALUES ("
        strSql = strSql & " " & newID & ""
        strSql = strSql & " , " & typ
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Model)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(SerialNo)
        ' STATIONID and USERID are always written as -1, while the station and user values go into
        ' STATION and USER.
        strSql = strSql & " ," & logOleDB.Val2SqlStr(-1)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(-1)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Station)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(User)
        ' DATE_TIME takes the device's own clock reading, and LOAD_DATE takes the time passed in
        ' by the caller.
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.DateTime.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(GetTime)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(strOperator)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(strNote)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(IntervalTrendCycle.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.RomNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.SUMValue.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.RomNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.SUMValue.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.Cradle.SerialNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.SUMRomNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.SUBSUMValue.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.IRRomNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.IRSUMValue.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.BLERomNumber.Read)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.GasTableVer)
        strSql = strSql & " ," & logOleDB.Val2SqlStr(Me.GasTableSUM)
        strSql = strSql & ")"

        logOleDB.ExecuteSql(strSql)


    End Sub

#End Region

End Class
