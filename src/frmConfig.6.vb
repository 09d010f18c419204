' Copies the records of selected device serial numbers from the main database at
' g_Setting.DataLocation into a new .mdb file, deletes the same records from the main database,
' and fills the device list shown for export. ExportDataToMDB writes a template database from an
' embedded resource and prepares its schema. It then selects matching rows from each source table
' and passes the open reader to DataReaderToOleDb, which inserts every row into the destination
' table of the same name. Rows are linked by SERIALNO directly, through the IDS table's ID, or
' through LOG_HEAD's SEQNO held in other tables as RELNO. RemoveDevice deletes along those links
' inside one transaction, and both methods paste serialNoStr verbatim into SQL IN (...) lists.
Imports DockingE2.General
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "
#End Region

    ''' <summary>
    ''' Builds the export file at fileName for the serial numbers in serialNoStr, which must be a
    ''' comma-separated list of values already written in SQL form. On any error the partly filled
    ''' file is left on disk.
    ''' </summary>
    Private Sub ExportDataToMDB(ByVal serialNoStr As String, ByVal fileName As String)
        Dim fl_dstOleDb As General.OleDbCon
        Dim fl_orgOleDb As General.OleDbCon = Nothing
        ' Runs before the Try, so a failure to write the template file leaves the method without
        ' being logged and without opening any connection.
        g_ClsOther.Resorce2File("DockingE2.SDMLogOrg.mdb", fileName)
        fl_dstOleDb = Nothing
        Try
            ' These three calls run on the new file in this order, and all finish before the
            ' destination connection is opened below.
            CreateConfigDb(fileName)
            CreateLoggerDb(fileName)
            AlterLoggerDb(fileName)
            ' Both connections use the same password and the same two numeric arguments. Only the
            ' destination receives writes; the source at g_Setting.DataLocation is only read.
            fl_dstOleDb = New General.OleDbCon(fileName, "<database-password>", 1000, 10)
            fl_orgOleDb = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            Dim fl_sql As String
            Dim fl_dr As System.Data.Common.DbDataReader

            'DeviceList
            fl_sql = "SELECT * FROM IDS WHERE"
            ' IDS comes first because the settings queries below select their rows through IDS.ID
            ' for the same serial numbers.
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("IDS", fl_dr, fl_dstOleDb)

            '--Setting---------
            fl_sql = "SELECT * FROM PORT WHERE"
            ' The ID subquery matches every IDS row of the serials, not just the latest one, so
            ' each stored configuration of a device is exported, not just its current one.
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("PORT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM SETUP WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("SETUP", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM FACTORY WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("FACTORY", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM OTHER WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("OTHER", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM OPT WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("OPT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM INTERNAL WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("INTERNAL", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM GASNAME WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("GASNAME", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM CAT_ALARM WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("CAT_ALARM", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM TABLE_DATA WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("TABLE_DATA", fl_dr, fl_dstOleDb)
            '--------------

            '--Setting2012------
            fl_sql = "SELECT * FROM SETUP2012 WHERE"
            ' The 2012 settings tables use the same ID link as the tables above.
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("SETUP2012", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM FACTORY2012 WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("FACTORY2012", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM OTHER2012 WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("OTHER2012", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM INTERNAL2012 WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("INTERNAL2012", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM TABLE_DATA2012 WHERE"
            fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("TABLE_DATA2012", fl_dr, fl_dstOleDb)
            '--------------

            fl_sql = "SELECT * FROM LOG_HEAD WHERE"
            ' LOG_HEAD is filtered by serial, and its SEQNO values are the keys that the RELNO
            ' columns of the detail tables below refer to.
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("LOG_HEAD", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM INTERVAL_DATA WHERE"
            ' Detail rows have no serial column of their own here, so each one is reached through
            ' the LOG_HEAD rows of the chosen serials.
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("INTERVAL_DATA", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM INTERVAL_EVENT WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("INTERVAL_EVENT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM ALARM_DATA WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("ALARM_DATA", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM CHISTORY WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("CHISTORY", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM BUMP WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("BUMP", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM CLATESTHIST WHERE"
            ' CLATESTHIST, CLATESTBUMPHIST, SNAPSHOT, LEAK and USB are matched on their own
            ' SERIALNO column rather than through LOG_HEAD.
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("CLATESTHIST", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM ALARM_EVENT WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("ALARM_EVENT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM TROUBLE_EVENT WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("TROUBLE_EVENT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM POWER_EVENT WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("POWER_EVENT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM CLATESTBUMPHIST WHERE"
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("CLATESTBUMPHIST", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM SNAPSHOT WHERE"
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("SNAPSHOT", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM LEAK WHERE"
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("LEAK", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM T_CERTIFICATE WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("T_CERTIFICATE", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM ALARM_CHECK WHERE"
            fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("ALARM_CHECK", fl_dr, fl_dstOleDb)

            fl_sql = "SELECT * FROM USB WHERE"
            fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
            fl_sql &= " ORDER BY SEQNO"
            fl_dr = fl_orgOleDb.SelectSql(fl_sql)
            Call DataReaderToOleDb("USB", fl_dr, fl_dstOleDb)

            '----------export trendFolder-------------
            If fl_orgOleDb.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ") > 0 Then
                Dim folderName, orgFolderName As String
                ' Each database has a sibling folder named from its file path with "_Trend"
                ' appended. Folders for individual serials sit inside it.
                orgFolderName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"
                folderName = g_ClsStringHandler.GetMainFileName(fileName) & "_Trend"
                If System.IO.Directory.Exists(folderName) = False Then
                    System.IO.Directory.CreateDirectory(folderName)
                End If

                ' DISTINCT covers three columns, so one serial can appear in several rows. Only
                ' column 2 (SERIALNO) is used, and the overwrite flag below lets a repeated copy
                ' replace the earlier one instead of failing.
                fl_dr = fl_orgOleDb.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ")

                While fl_dr.Read
                    ' Dir with FileAttribute.Directory returns an empty string when the serial's
                    ' folder does not exist, so serials without a trend folder are skipped.
                    If Dir(orgFolderName & "\" & fl_dr.GetValue(2), FileAttribute.Directory) <> "" Then
                        My.Computer.FileSystem.CopyDirectory(orgFolderName & "\" & fl_dr.GetValue(2), folderName & "\" & fl_dr.GetValue(2), True)
                    End If
                End While
                fl_dr.Close()
            End If
            '-----------------------------------

        Catch excpn As Exception
            ' Errors are logged and not rethrown, so the caller gets no signal that the export
            ' stopped part way.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, excpn.Message & vbCrLf & excpn.StackTrace)
        Finally
            ' The null checks cover failures that happen before one or both connections were
            ' created.
            If Not (fl_dstOleDb Is Nothing) Then fl_dstOleDb.Disconnect()
            If Not (fl_orgOleDb Is Nothing) Then fl_orgOleDb.Disconnect()
        End Try

    End Sub


    ''' <summary>
    ''' Copies every row left in datReader into table className on dstOleDB, one INSERT per row.
    ''' Column names come from the reader, so the destination table must have columns with the same
    ''' names. For fields ID and SERIALNO the statement is "INSERT INTO IDS ( [ID], [SERIALNO])
    ''' VALUES ( v0, v1)", where each v is the text that Val2SqlStr returns. An empty reader inserts
    ''' nothing.
    ''' </summary>
    Private Sub DataReaderToOleDb(ByVal className As String, ByVal datReader As System.Data.Common.DbDataReader, ByVal dstOleDB As General.OleDbCon)
        Dim fl_sql As String
        Dim i As Integer
        Dim fl_comma As String

        While (datReader.Read())
            fl_sql = "INSERT INTO " & className
            fl_sql &= " ("
            ' The separator starts empty for each list, so only the items after the first are
            ' preceded by a comma.
            fl_comma = ""
            For i = 0 To datReader.FieldCount - 1
                fl_sql &= fl_comma
                ' Square brackets let column names that are reserved words or contain spaces pass
                ' through unchanged.
                fl_sql &= " [" & datReader.GetName(i) & "]"
                fl_comma = ","
            Next
            fl_sql &= ")"

            fl_sql &= " VALUES ("
            fl_comma = ""
            For i = 0 To datReader.FieldCount - 1
                fl_sql &= fl_comma
                ' Val2SqlStr on the destination connection turns each value into SQL literal text,
                ' so quoting and null handling follow that class.
                fl_sql &= " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                fl_comma = ","
            Next
            fl_sql &= ")"

            dstOleDB.ExecuteSql(fl_sql)
        End While
        ' The reader is closed here, so callers must not read from it again after this call.
        datReader.Close()
    End Sub

#Region "Device List Management"

    ''' <summary>
    ''' Removes every record of the serials in serialNoStr from the main database and then deletes
    ''' their trend folders. Unlike the export, errors are rethrown to the caller.
    ''' </summary>
    Private Sub RemoveDevice(ByVal serialNoStr As String)
        Dim fl_deleteDevices As String()
        Dim fl_orgOleDb As General.OleDbCon = Nothing
        fl_deleteDevices = Nothing

        Try
            fl_orgOleDb = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            ' All deletes share one transaction, so either every table loses the serials' rows or
            ' none do.
            fl_orgOleDb.BeginTrans()
            Try
                Dim fl_sql As String

                fl_sql = "DELETE FROM PORT WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM SETUP WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM FACTORY WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM OTHER WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM OPT WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM INTERNAL WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM GASNAME WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM CAT_ALARM WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM TABLE_DATA WHERE"
                fl_sql &= " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                ' IDS is deleted only after the nine ID-linked tables, because their subqueries
                ' read IDS. Deleting it earlier would leave their rows unmatched and not deleted.
                fl_sql = "DELETE FROM IDS WHERE"
                fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
                fl_orgOleDb.ExecuteSql(fl_sql)

                ' The RELNO-linked deletes must all run before LOG_HEAD is deleted below, because
                ' each one finds its rows through LOG_HEAD.SEQNO.
                fl_sql = "DELETE FROM INTERVAL_DATA WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM INTERVAL_EVENT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM ALARM_DATA WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM CHISTORY WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM BUMP WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM CLATESTHIST WHERE"
                fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM ALARM_EVENT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM TROUBLE_EVENT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM POWER_EVENT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM SNAPSHOT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM LEAK WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM T_CERTIFICATE WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM SETTING_EVENT WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM ALARM_CHECK WHERE"
                fl_sql &= " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & "))"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_sql = "DELETE FROM USB WHERE"
                fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
                fl_orgOleDb.ExecuteSql(fl_sql)

                ' LOG_HEAD goes last, once no remaining subquery needs its SEQNO values.
                fl_sql = "DELETE FROM LOG_HEAD WHERE"
                fl_sql &= " SERIALNO IN (" & serialNoStr & ")"
                fl_orgOleDb.ExecuteSql(fl_sql)

                fl_orgOleDb.CommitTrans()

                '----------delete trendFolder-------------
                If fl_orgOleDb.SelectSqlScalar("SELECT count(*) FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ") > 0 Then
                    Dim folderName As String
                    folderName = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend"

                    Dim fl_dr As System.Data.Common.DbDataReader = fl_orgOleDb.SelectSql("SELECT DISTINCT FOLDERID, [NAMES], SERIALNO FROM LOG_HEAD WHERE SERIALNO IN (" & serialNoStr & ") AND FOLDERID <> '-----' ")
                    While fl_dr.Read
                        If Dir(folderName & "\" & fl_dr.GetValue(2), FileAttribute.Directory) <> "" Then
                            My.Computer.FileSystem.DeleteDirectory(folderName & "\" & fl_dr.GetValue(2), FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                    End While
                    fl_dr.Close()

                End If
                '-----------------------------------
            Catch excpn As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, excpn.Message & vbCrLf & excpn.StackTrace)
                fl_orgOleDb.RollbackTrans()
                Throw excpn
            End Try
        Finally
            If Not (fl_orgOleDb Is Nothing) Then fl_orgOleDb.Disconnect()
        End Try
    End Sub
    ''' <summary>
    ''' Refills lvwDevice with one row per serial number, taken from its most recently loaded IDS
    ''' record. Columns are serial, model, station, user, load date, note and ID.
    ''' </summary>
    Private Sub RefreshDeviceListForExport()
        Dim fl_SQL As String
        Dim fl_lvItem As ListViewItem
        Dim fl_col As Short
        Dim fl_orgOleDb As General.OleDbCon = Nothing
        Dim fl_dr As System.Data.Common.DbDataReader
        Dim fl_boardType As Object

        Try
            fl_orgOleDb = New General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

            fl_SQL = "SELECT IDS.SERIALNO, MODEL, STATION, USER,"
            fl_SQL &= " LOAD_DATE, NOTE, IDS.ID"
            fl_SQL &= " FROM IDS ,"
            ' T2 finds the latest LOAD_DATE of each serial. T1 keeps IDS rows whose LOAD_DATE
            ' equals one of those dates, and for each serial keeps the largest ID. A serial with
            ' ID 3 loaded at d1 and ID 7 loaded at d2 > d1 gives ID 7.
            fl_SQL &= " (SELECT MAX(T1.ID) AS ID, T1.SERIALNO"
            fl_SQL &= "  FROM IDS AS T1 INNER JOIN (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS T2 ON T1.LOAD_DATE = T2.MAX_LOAD_DATE GROUP BY T1.SERIALNO) AS T"
            fl_SQL &= " WHERE IDS.ID = T.ID"
            fl_dr = fl_orgOleDb.SelectSql(fl_SQL)
            ' BeginUpdate stops repainting while the list is cleared and refilled. It is paired
            ' with EndUpdate after the Try block.
            lvwDevice.BeginUpdate()
            lvwDevice.Items.Clear()

            While fl_dr.Read
                fl_lvItem = New ListViewItem
                fl_lvItem.Text = fl_dr.GetValue(0)
                ' For "GX-2012" the model column shows "Gas Tracer" when OTHER2012.BOARD_TYPE for
                ' this record's ID is 1, and "GX-2012" otherwise.
                If fl_dr.GetValue(1) = "GX-2012" Then
                    fl_SQL = "SELECT BOARD_TYPE FROM OTHER2012 WHERE ID=" & fl_dr.GetValue(6)
                    fl_boardType = fl_orgOleDb.SelectSqlScalar(fl_SQL)
                    If CInt(fl_boardType) = 1 Then
                        fl_lvItem.SubItems.Add("Gas Tracer")
                    Else
                        fl_lvItem.SubItems.Add("GX-2012")
                    End If
                Else
                    fl_lvItem.SubItems.Add(fl_dr.GetValue(1))
                End If
                fl_lvItem.SubItems.Add(fl_dr.GetValue(2))
                fl_lvItem.SubItems.Add(fl_dr.GetValue(3))
                ' "G" formats LOAD_DATE as a general date and time.
                fl_lvItem.SubItems.Add(Format(fl_dr.GetValue(4), "G"))
                ' NOTE can be DBNull, so it is converted before being added as text.
                fl_lvItem.SubItems.Add(g_ClsStringHandler.DBNull2NullStr(fl_dr.GetValue(5)))
                ' The IDS.ID of the chosen record is the last subitem, so other code can read the
                ' record's key from the selected row.
                fl_lvItem.SubItems.Add(fl_dr.GetValue(6))
                lvwDevice.Items.Add(fl_lvItem)
            End While
            fl_dr.Close()
        Finally
            If Not (fl_orgOleDb Is Nothing) Then fl_orgOleDb.Disconnect()
        End Try
        ' EndUpdate runs only after the connection has been closed in the Finally block.
        lvwDevice.EndUpdate()

        For fl_col = 0 To lvwDevice.Columns.Count - 1
            ' A width of -2 tells the ListView to autosize each column to its header.
            lvwDevice.Columns(fl_col).Width = -2
        Next
    End Sub
#End Region

End Class
