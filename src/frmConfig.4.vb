' Creates new logger data files and merges another Access data file into the one at
' g_Setting.DataLocation. Creating a file copies an embedded template database to the chosen path
' and then runs the config and logger setup steps on that path. Importing only picks the file and
' shows a waiting form; the merge itself is ImportDataFromMDB. That function first checks serial
' numbers for conflicts, then copies data into the destination inside one transaction: the
' ID-keyed configuration tables with shifted IDs, the log headers and their detail rows with new
' sequence numbers, and the latest-history tables, followed by the trend folders on disk. The
' active data file is never accepted as the file to create or to import.
Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region "Function"


    ''' <summary>
    ''' Handles btnCreate. Any exception from the dialog, the template copy or the setup steps is
    ''' logged with its stack trace and reported with Message000. On that path the new file may
    ''' already exist partly built, because none of the steps are undone.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim msg As String

        Try
            Dim fm As New SaveFileDialog

            fm.FileName = ""
            ' A file picked here with overwrite confirmation becomes the target of the template
            ' copy below.
            fm.OverwritePrompt = True

            ' Filter file type is Access DB
            fm.Filter = "Data files (*.mdb)|*.mdb"

            ' Cancel returns without touching any file; any other result is treated as a chosen
            ' path.
            If fm.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            Dim newFileName As String = fm.FileName

            ' Refuses to overwrite the data file currently in use. The check compares the path
            ' strings as given, not the resolved files.
            If newFileName = g_Setting.DataLocation Then
                msg = g_ClsAppMessage.GetMessage("Message099")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The embedded template must be written to newFileName first, because CreateConfigDb,
            ' CreateLoggerDb and AlterLoggerDb are each handed that same path, in this order,
            ' after it has been written.
            g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", newFileName)
            CreateConfigDb(newFileName)
            CreateLoggerDb(newFileName)
            AlterLoggerDb(newFileName)

            ' Message010 is shown only when the copy and all three setup calls return without an
            ' exception.
            msg = g_ClsAppMessage.GetMessage("Message010")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' LOG ERROR
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            ' WARNING USER
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Import"

    ''' <summary>
    ''' Only selects and validates the source file; it does not call ImportDataFromMDB itself. It
    ''' stores the path in m_fileName, shows a wait cursor and an owned frmWaiting, sets m_import
    ''' and enables tmrWait. The actual work is left to the code that reacts to that timer and flag.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim msg As String

        Try

            Dim fm As New OpenFileDialog

            fm.FileName = ""
            ' CheckFileExists together with Multiselect set to False means fm.FileName holds a
            ' single existing path.
            fm.CheckFileExists = True

            fm.Multiselect = False

            ' Filter file type is Access DB
            fm.Filter = "Data files (*.mdb)|*.mdb"

            If fm.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            m_fileName = fm.FileName

            ' Same guard as in file creation: importing the active data file into itself is
            ' refused with Message099, before any waiting form is shown.
            If m_fileName = g_Setting.DataLocation Then
                msg = g_ClsAppMessage.GetMessage("Message099")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' AddOwnedForm ties the waiting form to this form, so WinForms keeps it above this
            ' form and minimizes and closes it along with it.
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()

            m_import = True
            ' If building or showing the waiting form throws, the catch below logs the error and
            ' shows Message000, and neither m_import nor the timer is set.
            tmrWait.Enabled = True
        Catch ex As Exception
            ' LOG ERROR
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            ' WARNING USER
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <returns>1) 0  : pass
    ''' 2) -1 : Serialno is exist in client.
    ''' 3) -2 : User Cencel
    ''' 4) -3 : Not found in source.
    ''' </returns>
    Private Function ImportDataFromMDB(ByVal fileName As String) As Integer

        ' Both connections are declared outside the outer Try so that its Finally can disconnect
        ' whichever one was opened. This holds when the second constructor throws and on the early
        ' returns of -1, -2 and -3. The function either returns one of its codes or lets an
        ' exception escape after rollback.
        Dim oleDBCon_Org As General.OleDbCon = Nothing
        Dim OleDBCon_Dst As General.OleDbCon = Nothing

        Try
            Dim datReader As System.Data.Common.DbDataReader = Nothing
            Dim datReader_Org As System.Data.Common.DbDataReader = Nothing

            Dim blnHave As Boolean
            Dim blnAnother As Boolean
            Dim idAry As ArrayList
            Dim OldoffsetID As Integer
            Dim OldoffsetSEQ As Integer
            Dim valTarget As String
            Dim valDelimeter As String
            Dim valSerial As String
            Dim sqlComm As String

            valDelimeter = ""

            Dim timeStamp As Date
            Dim seqno As Long
            Dim serialNo As String
            Dim stationID As String
            Dim userID As String
            Dim checkDup As Long
            Dim headerType As Int16

            ' The source file and the active data file are opened with the same password and the
            ' same constructor arguments. The source is only read from; every write goes through
            ' OleDBCon_Dst.
            oleDBCon_Org = New General.OleDbCon(fileName, "DB_PASSWORD_PLACEHOLDER", 1000, 10)
            OleDBCon_Dst = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            '-- <1> select Value for Check Duplicate

            sqlComm = "SELECT"
            sqlComm += " DISTINCT SERIALNO"
            sqlComm += " FROM"
            sqlComm += " IDS"
            sqlComm += " ORDER BY SERIALNO"
            datReader = oleDBCon_Org.SelectSql(sqlComm)
            valSerial = ""
            valDelimeter = ""
            ' Builds a quoted, comma-separated SQL list of every distinct source serial number and
            ' doubles single quotes, so a serial A'1 becomes 'A''1'. For serials S1 and S2 the
            ' result is 'S1','S2'. The list is reused later by the conflict query and by the
            ' trend-folder queries.
            While datReader.Read
                valSerial += valDelimeter & "'" & Convert.ToString(datReader.GetValue(0)).Replace("'", "''") & "'"
                valDelimeter = ","

            End While
            datReader.Close()
            ' An empty list means the source IDS table has no rows. The import then stops with -3
            ' after Message089, before the destination is queried or changed.
            If valSerial = "" Then
                Dim msg As String = g_ClsAppMessage.GetMessage("Message089")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -3
            End If


            sqlComm = "SELECT"
            sqlComm += " DISTINCT SERIALNO"
            sqlComm += " FROM"
            sqlComm += " IDS"
            sqlComm += " WHERE SERIALNO IN (" & valSerial & ")"
            sqlComm += " ORDER BY SERIALNO"
            ' Looks up which source serials already exist in the destination. blnAnother records
            ' that at least one is present. blnHave is set, and the scan stops, as soon as one of
            ' them is also returned by g_Cradles.DeviceBySerialNo.
            datReader = OleDBCon_Dst.SelectSql(sqlComm)
            blnHave = False
            blnAnother = False
            While datReader.Read
                blnAnother = True
                If Not g_Cradles.DeviceBySerialNo(datReader.GetValue(0)) Is Nothing Then
                    blnHave = True
                    Exit While
                End If
            End While
            datReader.Close()

            '-- <2> Return Value

            If blnHave Then Return -1
            ' A serial matched in g_Cradles has already returned -1 without a message of its own.
            ' Overlap found only in the data file asks the user with Message055 and Message008,
            ' and Cancel gives -2. Both exits come before any write, so nothing needs undoing.
            If blnAnother Then
                Dim msg As String = g_ClsAppMessage.GetMessage("Message055") & vbCrLf & g_ClsAppMessage.GetMessage("Message008")
                If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
                    Return -2
                End If
            End If

            ' idAry and valTarget are filled from the same read of distinct source IDs. valTarget
            ' joins them unquoted, for example 1,2,5, so it forms a valid IN list only for numeric
            ' IDs. It limits every configuration table below to rows of those IDs.
            idAry = New ArrayList()

            ' make list of IDs from Source database
            sqlComm = "SELECT"
            sqlComm += " DISTINCT ID"
            sqlComm += " FROM"
            sqlComm += " IDS"
            sqlComm += " ORDER BY ID"
            datReader = oleDBCon_Org.SelectSql(sqlComm)
            valTarget = ""
            valDelimeter = ""
            While datReader.Read
                valTarget += valDelimeter & datReader.GetValue(0)
                valDelimeter = ","
                idAry.Add(datReader.GetValue(0))
            End While
            datReader.Close()

            ' make offset OldID to NewID from Destination database
            sqlComm = "SELECT MAX(ID)+1" & " AS " & "NEW_ID"
            sqlComm += " FROM IDS"
            If OleDBCon_Dst.SelectSqlScalar(sqlComm) Is DBNull.Value Then
                OldoffsetID = 1
            Else
                OldoffsetID = OleDBCon_Dst.SelectSqlScalar(sqlComm)
            End If

            ' make offset OldSEQNO to NewSEQNO from Destination database
            sqlComm = "SELECT MAX(SEQNO)+1" & " AS " & "NEW_SEQ"
            sqlComm += " FROM LOG_HEAD"
            If OleDBCon_Dst.SelectSqlScalar(sqlComm) Is DBNull.Value Then
                OldoffsetSEQ = 1
            Else
                OldoffsetSEQ = OleDBCon_Dst.SelectSqlScalar(sqlComm)
            End If

            ' Everything from here to CommitTrans runs in one destination transaction, so a
            ' failure in any table copy rolls back every insert and delete made so far. Both
            ' offsets were read just before the transaction began.
            OleDBCon_Dst.BeginTrans()
            Try

                ' IDS INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " IDS"
                sqlComm += " ORDER BY ID"
                ' IDS is copied first, and the same offset is used for every configuration table,
                ' so a row's ID in any of them still matches the shifted ID of its IDS row.
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("IDS", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' Config ###################################################

                ' PORT INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " PORT"
                ' Each configuration table is read only for the IDs in valTarget, ordered by ID,
                ' and copied through DataReaderToOleDbWithNewID, which also closes the reader.
                ' Adding a table means repeating this block with the table name in both the query
                ' and the call.
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("PORT", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' SETUP INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " SETUP"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("SETUP", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' FACTORY INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " FACTORY"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("FACTORY", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' OTHER INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " OTHER"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("OTHER", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' OPT INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " OPT"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("OPT", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' INTERNAL INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " INTERNAL"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("INTERNAL", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' GASNAME INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " GASNAME"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("GASNAME", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' CAT_ALARM INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " CAT_ALARM"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("CAT_ALARM", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' TABLE_DATA INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " TABLE_DATA"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("TABLE_DATA", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' SETUP2012 INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " SETUP2012"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("SETUP2012", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' FACTORY2012 INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " FACTORY2012"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("FACTORY2012", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' OTHER2012 INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " OTHER2012"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("OTHER2012", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' INTERNAL2012 INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " INTERNAL2012"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("INTERNAL2012", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' TABLE_DATA2012 INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " TABLE_DATA2012"
                sqlComm += " WHERE ID IN (" & valTarget & ")"
                sqlComm += " ORDER BY ID"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                DataReaderToOleDbWithNewID("TABLE_DATA2012", datReader, OleDBCon_Dst, idAry, OldoffsetID)

                ' LOG_HEAD INSERT Process
                sqlComm = "SELECT"
                sqlComm += " * "
                sqlComm += " FROM"
                sqlComm += " LOG_HEAD"
                ' LOG_HEAD is read in full, not filtered by serial, and walked header by header
                ' through datReader_Org. That leaves datReader free for each header's detail rows.
                datReader_Org = oleDBCon_Org.SelectSql(sqlComm)

                While datReader_Org.Read

                    ' These assignments use implicit conversions, so a DBNull in SERIALNO, USERID,
                    ' STATIONID, DATES, TYPES or SEQNO raises an exception here and rolls back the
                    ' whole import.
                    serialNo = datReader_Org.GetValue(datReader_Org.GetOrdinal("SERIALNO"))
                    userID = datReader_Org.GetValue(datReader_Org.GetOrdinal("USERID"))
                    stationID = datReader_Org.GetValue(datReader_Org.GetOrdinal("STATIONID"))
                    timeStamp = datReader_Org.GetValue(datReader_Org.GetOrdinal("DATES"))
                    headerType = datReader_Org.GetValue(datReader_Org.GetOrdinal("TYPES"))
                    seqno = datReader_Org.GetValue(datReader_Org.GetOrdinal("SEQNO"))
                    ' check duplicate data
                    checkDup = CheckDuplicate(OleDBCon_Dst, headerType, serialNo, userID, stationID, timeStamp)

                    ' if not check make new insert command
                    If checkDup < 0 Then
                        ' The column list comes from the source reader's field names in brackets,
                        ' so the destination LOG_HEAD must have every column the source has.
                        ' Values are rendered by the destination's Val2SqlStr, and SEQNO is
                        ' replaced by OldoffsetSEQ.
                        sqlComm = "INSERT INTO LOG_HEAD"
                        sqlComm += " ("

                        valDelimeter = ""
                        For i As Integer = 0 To datReader_Org.FieldCount - 1
                            sqlComm += valDelimeter
                            sqlComm += " " & "[" & datReader_Org.GetName(i) & "]"
                            valDelimeter = ","
                        Next
                        sqlComm += ")"
                        sqlComm += " VALUES ("

                        valDelimeter = ""
                        For i As Integer = 0 To datReader_Org.FieldCount - 1
                            sqlComm += valDelimeter
                            If datReader_Org.GetName(i) = "SEQNO" Then
                                sqlComm += " " & OleDBCon_Dst.Val2SqlStr(OldoffsetSEQ)
                            Else
                                sqlComm += " " & OleDBCon_Dst.Val2SqlStr(datReader_Org.GetValue(i))
                            End If
                            valDelimeter = ","
                        Next
                        sqlComm += ")"
                        OleDBCon_Dst.ExecuteSql(sqlComm)

                        ' Detail rows are linked by RELNO to the source SEQNO and copied into
                        ' their table with OldoffsetSEQ, the number just given to this header, so
                        ' they stay attached after renumbering. Example: destination MAX(SEQNO) 41
                        ' gives 42. A new source header with SEQNO 5 is stored as 42, its rows
                        ' with RELNO 5 are passed with 42, and the next inserted header gets 43.
                        Select Case headerType
                            Case mdlCalibrationStation.HeaderTypeEnums.INTEVENT, mdlCalibrationStation.HeaderTypeEnums.INTEVENT2
                                ' Interval Event
                                sqlComm = "SELECT * FROM INTERVAL_EVENT WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("INTERVAL_EVENT", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            ' CALDATA headers are inserted, but no detail table is read for them;
                            ' header types not listed in this Select behave the same way. The
                            ' sequence number still advances below.
                            Case mdlCalibrationStation.HeaderTypeEnums.CALDATA
                            Case mdlCalibrationStation.HeaderTypeEnums.CHISTORY
                                ' Calibration History
                                sqlComm = "SELECT * FROM CHISTORY WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("CHISTORY", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.BUMP
                                ' Bump
                                sqlComm = "SELECT * FROM BUMP WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("BUMP", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.Alart
                                ' Alarm Event
                                sqlComm = "SELECT * FROM ALARM_EVENT WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("ALARM_EVENT", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.TroubleEvent
                                ' Trouble Event
                                sqlComm = "SELECT * FROM TROUBLE_EVENT WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("TROUBLE_EVENT", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.SnapShot
                                ' Snap Shot
                                sqlComm = "SELECT * FROM SNAPSHOT WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("SNAPSHOT", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.GasLeak
                                ' Leak Test Event
                                sqlComm = "SELECT * FROM LEAK WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("LEAK", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.PowerOnOff
                                ' Power On/Off
                                sqlComm = "SELECT * FROM POWER_EVENT WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("POWER_EVENT", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                            Case mdlCalibrationStation.HeaderTypeEnums.AlarmCheck
                                ' Alarm Check
                                sqlComm = "SELECT * FROM ALARM_CHECK WHERE"
                                sqlComm += " RELNO = " & oleDBCon_Org.Val2SqlStr(seqno)
                                datReader = oleDBCon_Org.SelectSql(sqlComm)
                                DataReaderToOleDbWithNewSEQ("ALARM_CHECK", datReader, OleDBCon_Dst, idAry, OldoffsetSEQ)
                        End Select
                        ' Incremented only inside the insert branch, after the detail rows have
                        ' used the current value.
                        OldoffsetSEQ += 1
                    End If
                End While
                datReader_Org.Close()

                ' cLatestHist

                sqlComm = "SELECT MAX(SEQNO)+1" & " AS " & "NEW_SEQ"
                sqlComm += " FROM CLATESTHIST"
                If OleDBCon_Dst.SelectSqlScalar(sqlComm) Is DBNull.Value Then
                    OldoffsetSEQ = 1
                Else
                    OldoffsetSEQ = OleDBCon_Dst.SelectSqlScalar(sqlComm)
                End If

                sqlComm = "SELECT * FROM CLATESTHIST"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                ' Each source row replaces the destination rows that have the same serial, user
                ' and station: those are deleted first, then the source row is inserted with a new
                ' SEQNO. Key values go through ChkNullsQuotes with the arguments 20, 16 and 16
                ' before being quoted into the delete.
                While datReader.Read

                    serialNo = datReader.GetValue(datReader.GetOrdinal("SERIALNO"))
                    userID = datReader.GetValue(datReader.GetOrdinal("USERID"))
                    stationID = datReader.GetValue(datReader.GetOrdinal("STATIONID"))

                    ' delete duplicate data
                    sqlComm = "Delete From cLatestHist Where "
                    sqlComm += " SerialNo='" & g_ClsOther.ChkNullsQuotes(serialNo, 20) & "'"
                    sqlComm += " And UserID='" & g_ClsOther.ChkNullsQuotes(userID, 16) & "'"
                    sqlComm += " And StationID ='" & g_ClsOther.ChkNullsQuotes(stationID, 16) & "'"
                    OleDBCon_Dst.ExecuteSql(sqlComm)

                    ' make new insert command
                    sqlComm = "INSERT INTO CLATESTHIST"
                    sqlComm += " ("

                    valDelimeter = ""
                    For i As Integer = 0 To datReader.FieldCount - 1
                        sqlComm += valDelimeter
                        sqlComm += " " & "[" & datReader.GetName(i) & "]"
                        valDelimeter = ","
                    Next
                    sqlComm += ")"
                    sqlComm += " VALUES ("

                    valDelimeter = ""
                    For i As Integer = 0 To datReader.FieldCount - 1
                        sqlComm += valDelimeter
                        If datReader.GetName(i) = "SEQNO" Then
                            sqlComm += " " & OleDBCon_Dst.Val2SqlStr(OldoffsetSEQ)
                        Else
                            sqlComm += " " & OleDBCon_Dst.Val2SqlStr(datReader.GetValue(i))
                        End If
                        valDelimeter = ","
                    Next
                    sqlComm += ")"
                    OleDBCon_Dst.ExecuteSql(sqlComm)
                    OldoffsetSEQ += 1
                End While


                ' cLatestBumpHist

                sqlComm = "SELECT MAX(SEQNO)+1" & " AS " & "NEW_SEQ"
                sqlComm += " FROM CLATESTBUMPHIST"
                If OleDBCon_Dst.SelectSqlScalar(sqlComm) Is DBNull.Value Then
                    OldoffsetSEQ = 1
                Else
                    OldoffsetSEQ = OleDBCon_Dst.SelectSqlScalar(sqlComm)
                End If

                sqlComm = "SELECT * FROM CLATESTBUMPHIST"
                datReader = oleDBCon_Org.SelectSql(sqlComm)
                While datReader.Read

                    serialNo = datReader.GetValue(datReader.GetOrdinal("SERIALNO"))
                    userID = datReader.GetValue(datReader.GetOrdinal("USERID"))
                    stationID = datReader.GetValue(datReader.GetOrdinal("STATIONID"))

                    ' delete duplicate data
                    sqlComm = "Delete From CLATESTBUMPHIST Where "
                    sqlComm += " SerialNo='" & g_ClsOther.ChkNullsQuotes(serialNo, 20) & "'"
                    sqlComm += " And UserID='" & g_ClsOther.ChkNullsQuotes(userID, 16) & "'"
                    sqlComm += " And StationID ='" & g_ClsOther.ChkNullsQuotes(stationID, 16) & "'"
                    OleDBCon_Dst.ExecuteSql(sqlComm)

                    ' make new insert command
                    sqlComm = "INSERT INTO CLATESTBUMPHIST"
                    sqlComm += " ("

                    valDelimeter = ""
                    For i As Integer = 0 To datReader.FieldCount - 1
                        sqlComm += valDelimeter
                        sqlComm += " " & "[" & datReader.GetName(i) & "]"
                        valDelimeter = ","
                    Next
                    sqlComm += ")"
                    sqlComm += " VALUES ("

                    valDelimeter = ""
                    For i As Integer = 0 To datReader.FieldCount - 1
                        sqlComm += valDelimeter
                        If datReader.GetName(i) = "SEQNO" Then
                            sqlComm += " " & OleDBCon_Dst.Val2SqlStr(OldoffsetSEQ)
                        Else
                            sqlComm += " " & OleDBCon_Dst.Val2SqlStr(datReader.GetValue(i))
                        End If
                        valDelimeter = ","
                    Next
                    sqlComm += ")"
                    OleDBCon_Dst.ExecuteSql(sqlComm)
                    OldoffsetSEQ += 1
                End While

                '-- <3> Copy Trend files
                If oleDBCon_Org.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & valSerial & ") AND FOLDERID <> " & "'-----'" & " ") > 0 Then
                    Dim orgPath As String = g_ClsStringHandler.GetMainFileName(fileName) & "_Trend"
                    Dim dstPath As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"
                    If Not IO.Directory.Exists(dstPath) Then
                        IO.Directory.CreateDirectory(dstPath)
                    End If

                    ' Copies one subfolder per serial number (column 2) when it exists in the
                    ' source trend folder, overwriting files of the same name. Rows that differ
                    ' only in FOLDERID or NAMES repeat the copy of the same folder.
                    datReader = oleDBCon_Org.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & valSerial & ") AND FOLDERID <> " & "'-----'" & " ")
                    While datReader.Read
                        ' Dir with FileAttribute.Directory returns an empty string when no such
                        ' folder exists, which skips serials without trend data.
                        If Dir(orgPath & "\" & datReader.GetValue(2), FileAttribute.Directory) <> "" Then
                            My.Computer.FileSystem.CopyDirectory(orgPath & "\" & datReader.GetValue(2), dstPath & "\" & datReader.GetValue(2), True)
                        End If

                    End While
                    datReader.Close()
                End If
                ' The folder copies above are file-system operations made before CommitTrans, so
                ' RollbackTrans does not remove them.
                OleDBCon_Dst.CommitTrans()

            Catch ex As Exception
                ' LOG ERROR
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
                ' The destination is rolled back before rethrowing. Callers then receive the
                ' exception instead of a return code, and the data file keeps its state from
                ' before the transaction.
                OleDBCon_Dst.RollbackTrans()
                Throw ex
            Finally

            End Try


        Finally
            ' Runs on every exit, including the early returns and rethrown exceptions, and
            ' disconnects the destination before the source.
            If Not OleDBCon_Dst Is Nothing Then
                OleDBCon_Dst.Disconnect()
            End If
            If Not oleDBCon_Org Is Nothing Then
                oleDBCon_Org.Disconnect()
            End If
        End Try

        ' Reached only after CommitTrans has run and both connections are disconnected.
        Return 0
    End Function

    ''' <summary>
    ''' Copies every remaining row of datReader into tblName on dstOleDB. It adds offsetID to the
    ''' column named exactly ID and passes every other value through Val2SqlStr unchanged. Column
    ''' names come from the reader, so the destination table must have each of those columns. The
    ''' reader is consumed and closed here, so each call needs a freshly opened reader.
    ''' </summary>
    Private Sub DataReaderToOleDbWithNewID(ByVal tblName As String, ByVal datReader As System.Data.Common.DbDataReader, ByVal dstOleDB As General.OleDbCon, ByVal idAry As ArrayList, ByVal offsetID As Integer)
        While datReader.Read

            Dim valDelimeter As String

            Dim cmd As String = "INSERT INTO " & tblName
            cmd += " ("

            valDelimeter = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                cmd += valDelimeter
                cmd += " " & "[" & datReader.GetName(i) & "]"
                valDelimeter = ","
            Next
            cmd += ")"
            cmd += " VALUES ("

            valDelimeter = ""
            For i As Integer = 0 To datReader.FieldCount - 1
                cmd += valDelimeter
                If datReader.GetName(i) = "ID" Then
                    ' Example: with offsetID 8, a source ID of 3 is written as 11. The sum is
                    ' converted with CLng before formatting.
                    cmd += " " & dstOleDB.Val2SqlStr(CLng(datReader.GetValue(i) + offsetID))
                Else
                    cmd += " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                End If
                valDelimeter = ","
            Next
            cmd += ")"
            dstOleDB.ExecuteSql(cmd)
        End While

        datReader.Close()
    End Sub

#End Region

#End Region

End Class
