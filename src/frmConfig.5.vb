' Copies, exports and checks calibration-station data held in an Access (OLE DB) database, and
' runs the export and import flow on the configuration form. The export button checks the
' selection and the destination file, stores the file name in m_fileName, clears m_import, shows a
' waiting form and starts tmrWait. The timer tick does the work once. It either imports an MDB or
' exports the selected devices, to an MDB or to one CSV file per table.
' DataReaderToOleDbWithNewSEQ copies rows into a destination table and renumbers their SEQNO.
' CheckDuplicate finds an existing Log_Head row with the same serial number, user, station and
' header type.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Data.OleDb


Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form


#Region " Private variables "

#End Region


#Region " DataReader Export To OleDB "
    ''' <summary>
    ''' DataReader 데이터를 OLEDB로 복사한다.
    ''' </summary>
    ''' <param name="tblName">테이블명</param>
    ''' <param name="datReader">DataReader</param>
    ''' <param name="dstOleDB">OleDB 연결 정보 클래스</param>
    ''' <param name="idAry">중복 방지를 위한 ID 배열</param>
    Private Sub DataReaderToOleDbWithNewSEQ(tblName As String, datReader As System.Data.Common.DbDataReader, dstOleDB As General.OleDbCon _
                                            , idAry As ArrayList, relno As Integer)
        Dim i As Integer


        ' Renumbering starts one past the highest SEQNO already in the destination table, so
        ' copied rows do not collide with existing keys there. Every copied row is also attached
        ' to the single parent number passed in as relno.
        Dim sqlStr As String = "SELECT MAX(SEQNO)+1 AS NEW_SEQ"
        sqlStr += " FROM " + tblName

        Dim seqno As Integer
        ' MAX over an empty table yields a null, which comes back as DBNull, so numbering starts
        ' at 1. Otherwise the scalar query is run again and its value converted to Integer.
        If dstOleDB.SelectSqlScalar(sqlStr) Is DBNull.Value Then
            seqno = 1
        Else
            seqno = CInt(dstOleDB.SelectSqlScalar(sqlStr))
        End If


        ' Each source row becomes one INSERT statement, run immediately. Rows are numbered in the
        ' order the reader returns them.
        While datReader.Read()

            sqlStr = "INSERT INTO " + tblName
            sqlStr += " ("
            Dim delimiter As String = ""
            ' The column list is rebuilt from the reader's own field names for every row. The
            ' destination table must therefore have columns with the same names as the source
            ' query. Brackets allow names that are reserved words or contain spaces.
            For i = 0 To datReader.FieldCount - 1
                sqlStr += delimiter
                sqlStr += " [" + datReader.GetName(i) + "]"
                delimiter = ","
            Next
            sqlStr += ")"


            ' 값 채우기
            sqlStr += " VALUES ("
            delimiter = ""
            For i = 0 To datReader.FieldCount - 1
                sqlStr += delimiter
                ' SEQNO and RELNO are matched by exact, case-sensitive field name. If the source
                ' names them differently (for example "SeqNo"), the original values are copied
                ' unchanged instead of being replaced.
                If datReader.GetName(i) = "SEQNO" Then
                    sqlStr += " " & dstOleDB.Val2SqlStr(seqno)
                ElseIf datReader.GetName(i) = "RELNO" Then
                    sqlStr += " " & dstOleDB.Val2SqlStr(relno)
                Else
                    ' Every other column is copied as-is, rendered as a SQL literal by the
                    ' connection helper.
                    sqlStr += " " & dstOleDB.Val2SqlStr(datReader.GetValue(i))
                End If
                delimiter = ","
            Next
            sqlStr += ")"

            ' SQL 실행
            dstOleDB.ExecuteSql(sqlStr)

            ' For example, if the destination's largest SEQNO is 41, the first copied row gets 42.
            ' Three copied rows get 42, 43 and 44, all with the same RELNO.
            seqno = seqno + 1
        End While


        ' Datareader 닫기
        datReader.Close()
    End Sub

#End Region

#Region " Check Duplicate "

    ''' <summary>
    ''' Check the duplicated data (output: Log_Hhead.SeqNo)
    ''' </summary>
    Private Function CheckDuplicate(logOleDB As General.OleDbCon, typ As mdlCalibrationStation.HeaderTypeEnums _
                                    , SerialNo As String, UserID As String, StationID As String, Dates As DateTime _
                                    ) As Long


        ' The function returns the SEQNO of a matching Log_Head row, or -1 when none matches. The
        ' initial 0 is replaced on both paths of the read below, so 0 is only a real SEQNO value.
        CheckDuplicate = 0

        Dim rs As System.Data.Common.DbDataReader

        ' Check the duplicate data and ignore the data
        Dim strSQL As String = "Select SEQNO From Log_Head Where "
        ' Serial number, user and station are passed through ChkNullsQuotes with lengths 20, 16
        ' and 16 before being quoted into the WHERE clause.
        strSQL = strSQL & " SerialNo='" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(SerialNo, 20) & "'"
        strSQL = strSQL & " And UserID='" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(UserID, 16) & "'"
        strSQL = strSQL & " And StationID ='" & mdlCalibrationStation.g_ClsOther.ChkNullsQuotes(StationID, 16) & "'"
        ' Header types differ in how strictly a match is made. Some types also require the same
        ' Dates value. For the others, one row per serial/user/station/type counts as a duplicate
        ' whatever its date. A typ value not listed here adds no Types condition, so any header
        ' type for that serial, user and station would match.
        Select Case typ
            Case mdlCalibrationStation.HeaderTypeEnums.Type_BMP
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_BMP & ";"
            ' C3HS and C4HS headers are treated as one family. A header of either type with the
            ' same timestamp counts as a duplicate of the other.
            Case mdlCalibrationStation.HeaderTypeEnums.Type_C3HS _
              , mdlCalibrationStation.HeaderTypeEnums.Type_C4HS
                ' Check table name
                strSQL = strSQL & " And Dates=#" & Format(CDate(Dates), "G") & "#"
                strSQL = strSQL & " And (Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_C3HS _
                                 & " OR Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_C4HS & ");"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_C4DS
                ' Check table name
                strSQL = strSQL & " And Dates=#" & Format(CDate(Dates), "G") & "#"
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_C4DS & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_C4DSX
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_C4DSX & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CInterval
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CInterval & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CHistory
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CHistory & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CBump
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CBump & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CTEST
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CTEST & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CLATESTHIST
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CLATESTHIST & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.TYPE_CLATESTBUMPHIST
                ' Check table name
                strSQL = strSQL & " And Dates=#" & Format(CDate(Dates), "G") & "#"
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.TYPE_CLATESTBUMPHIST & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CTIME
                ' Check table name
                strSQL = strSQL & " And Dates=#" & Format(CDate(Dates), "G") & "#"
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CTIME & ";"
            Case mdlCalibrationStation.HeaderTypeEnums.Type_CBACKUP
                ' Check table name
                strSQL = strSQL & " And Types=" & mdlCalibrationStation.HeaderTypeEnums.Type_CBACKUP & ";"
        End Select


        ' Only the first returned row is read. If several headers match, the SEQNO of whichever
        ' the database returns first is used.
        rs = logOleDB.SelectSql(strSQL)
        If rs.Read Then
            CheckDuplicate = CLng(rs.GetValue(0))
        Else
            CheckDuplicate = -1
        End If

        ' Datareader 닫기
        rs.Close()


    End Function

#End Region


#Region " Control Events "

    ''' <summary>
    ''' MDB export radio button
    ''' 
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A <see cref="EventArgs"/> that contains the event data.</param>
    Private Sub rboMDB_CheckedChanged(sender As Object, e As EventArgs) _
                Handles rboMDB.CheckedChanged

        ' With MDB export selected, the remove-after-export option is offered again. Its checked
        ' state is left as the user set it.
        If sender.Checked = True Then
            Me.chkRemove.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' CSV export radio button
    ''' 
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A <see cref="EventArgs"/> that contains the event data.</param>
    Private Sub rboCSV_CheckedChanged(sender As Object, e As EventArgs) _
                Handles rboCSV.CheckedChanged

        ' Removing devices is only tied to the MDB path in tmrWait_Tick, so CSV export clears and
        ' locks the option to keep a stale check from carrying over.
        If sender.Checked = True Then

            ' Uncheck and disable the remove check
            Me.chkRemove.Checked = False
            Me.chkRemove.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Starts the export button's click event processing.
    ''' 
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A <see cref="EventArgs"/> that contains the event data.</param>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) _
                Handles btnExport.Click

        ' The click only validates input and prepares the run. The export itself happens in
        ' tmrWait_Tick, after this handler returns and the waiting form has been shown.
        Try

            Dim strMsg As String            ' Message string

            ' Check the selected device item
            If Me.lvwDevice.SelectedItems.Count = 0 Then           ' Check the selected item count

                ' Set error message
                strMsg = g_ClsAppMessage.GetMessage("Message044")

                ' Show error message
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub                                                            ' Exit code
            End If

            ' Removal deletes the devices from the database, so it is refused if any selected
            ' device is currently known to g_Cradles, looked up by the list item text as its
            ' serial number.
            If Me.chkRemove.Checked = True Then
                ' Check the selected device item whether it is using now

                Dim lvwItem As ListViewItem                     ' ListView item

                For Each lvwItem In Me.lvwDevice.SelectedItems

                    ' Check the device object whether it is created
                    If g_Cradles.DeviceBySerialNo(lvwItem.Text) IsNot Nothing Then

                        ' Set error message
                        strMsg = g_ClsAppMessage.GetMessage("Message053")

                        ' Show error message
                        MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Exit Sub                                                            ' Exit code
                    End If
                Next
            End If

            ' If neither radio button is checked, strType stays empty. The dialog then gets no
            ' filter, and the tick exports nothing.
            Dim strType As String               ' File type
            strType = ""
            If Me.rboMDB.Checked Then
                strType = "MDB"
            ElseIf Me.rboCSV.Checked Then
                strType = "CSV"
            End If

            ' Create the save file dialog
            Dim saveFileDialog As New SaveFileDialog()
            saveFileDialog.FileName = ""                        ' Set file name

            Select Case strType

                ' An MDB export writes the chosen file itself, so overwriting it is confirmed.
                Case "MDB"
                    ' Set file format : only mdb files are shown
                    saveFileDialog.OverwritePrompt = True
                    saveFileDialog.Filter = "Data files (*.mdb)|*.mdb"
                Case "CSV"
                    ' Set file format : only cvs files are shown
                    saveFileDialog.OverwritePrompt = False
                    saveFileDialog.Filter = "CSV files (*.csv)|*.csv"

            End Select

            ' Get the type of the destination
            If saveFileDialog.ShowDialog() = DialogResult.Cancel Then           ' Check the dialog result
                Exit Sub                                                        ' Exit code
            End If

            ' Get the destination
            m_fileName = saveFileDialog.FileName                                ' Get save file name

            ' Check the database location
            If m_fileName = g_Setting.DataLocation Then

                ' Set error message
                strMsg = g_ClsAppMessage.GetMessage("Message099")

                ' Show error message
                MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Exporting onto the live database file is refused, because the export reads from
                ' that same file.
                Exit Sub                                                            ' Exit code
            End If

            ' Set mouse pointer
            Cursor.Current = Cursors.WaitCursor

            ' Create waiting form
            m_fmWaiting = New frmWaiting()

            ' Add waiting form to own form list
            AddOwnedForm(m_fmWaiting)

            ' Show waiting form
            m_fmWaiting.Show()

            ' Set export mode
            m_import = False

            ' Start timer
            Me.tmrWait.Enabled = True

        Catch ex As Exception
            ' Any failure during preparation is logged with its stack trace and reported with the
            ' generic message. In that case the timer is not started.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

            ' Show error message
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName _
                            , MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Waiting form displaying timer (once: import process and export process)
    ''' 
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A <see cref="EventArgs"/> that contains the event data.</param>
    Private Sub tmrWait_Tick(sender As Object, e As EventArgs) Handles tmrWait.Tick

        ' One tick performs a whole import or export. It uses m_import and m_fileName set by the
        ' button that started the timer. The outer Finally always closes the waiting form, even on
        ' the early Exit Sub paths.
        Try

            Dim strMsg As String                ' Message string
            Dim intResult As Integer            ' Process result
            Dim serialNoStr As String
            Dim delimiter As String             ' Delimiter of serial no info

            Dim strType As String               ' File type
            strType = ""
            ' The export type is read again from the radio buttons at tick time, not carried over
            ' from the click handler.
            If Me.rboMDB.Checked Then
                strType = "MDB"
            ElseIf Me.rboCSV.Checked Then
                strType = "CSV"
            End If

            ' The inner Try turns processing errors into a logged message. The outer Try only
            ' guarantees cleanup of the waiting form.
            Try

                ' Remove timer
                tmrWait.Enabled = False

                ' The import path expects 0 for success. -1 gets a specific error message, and any
                ' other non-zero result ends silently.
                If m_import Then

                    ' Import data
                    intResult = ImportDataFromMDB(m_fileName)

                    ' Check the result
                    If intResult <> 0 Then

                        ' Check the database version
                        If intResult = -1 Then
                            strMsg = g_ClsAppMessage.GetMessage("Message054")
                            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If

                        ' Exit Code
                        Exit Sub

                    End If

                    ' Refresh the device list
                    Me.RefreshDeviceListForExport()
                    ' After an import, both this form's export list and the main form's device
                    ' list are refreshed so they show the imported devices.
                    g_MainForm.RefreshDeviceList()

                    ' Display message
                    strMsg = g_ClsAppMessage.GetMessage("Message046")
                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else

                    ' Get the selected index of the device list
                    serialNoStr = ""
                    ' The selected serial numbers are joined into a quoted SQL IN list, with
                    ' single quotes doubled. For example, items A1 and O'B give 'A1','O''B'. The
                    ' click handler refuses an empty selection.
                    delimiter = ""
                    For Each lvwItem As ListViewItem In Me.lvwDevice.SelectedItems

                        serialNoStr = serialNoStr + delimiter
                        serialNoStr = serialNoStr + "'" + lvwItem.Text.Replace("'", "''") + "'"
                        delimiter = ","
                    Next


                    ' An MDB export is optionally followed by removal, list refreshes and
                    ' compaction of the live database. CSV export never removes anything.
                    Select Case strType

                        Case "MDB"
                            ' Export the data to mdb
                            ExportDataToMDB(serialNoStr, m_fileName)

                            ' Check the remove check
                            If Me.chkRemove.Checked Then

                                ' Remove the selected device item in database
                                RemoveDevice(serialNoStr)

                                ' Refresh the device list
                                RefreshDeviceListForExport()
                                ' The database is compacted after the deletes so the space freed
                                ' by the removed devices is reclaimed. This happens only when
                                ' removal was requested.
                                g_MainForm.RefreshDeviceList()

                                ' Compact MDB
                                g_ClsOther.CompactMDB(g_Setting.DataLocation, "")

                            End If

                        Case "CSV"
                            ' Export the data to csv
                            ExportDataToCSV(serialNoStr, m_fileName)

                    End Select

                    ' Show message to inform completion process
                    strMsg = g_ClsAppMessage.GetMessage("Message047")
                    ' The completion message is shown for both export types once the Select
                    ' finishes without an exception.
                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If

            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                ' Show error message
                MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName _
                                , MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Finally

            ' Remove waiting form from own form list
            RemoveOwnedForm(m_fmWaiting)

            ' Close and release waiting form
            m_fmWaiting.Close()
            ' The waiting form is released and the field cleared, so the next export or import
            ' starts from a fresh form.
            m_fmWaiting.Dispose()
            m_fmWaiting = Nothing

        End Try

    End Sub

#End Region


#Region " Export To CSV "

    ''' <summary>
    ''' Export the data of the selected devices to CSV files (one file per table)
    ''' </summary>
    ''' <param name="serialNoStr">Quoted serial numbers separated by comma</param>
    ''' <param name="fileName">Base CSV file name</param>
    Private Sub ExportDataToCSV(serialNoStr As String, fileName As String)

        ' Each table that holds data for the chosen devices is written to its own CSV file. Every
        ' query runs against the live database at g_Setting.DataLocation.
        Dim srcOleDB As General.OleDbCon = Nothing

        Try
            ' The connection is opened once and reused for every table query. The Finally below
            ' disconnects it even if one export fails.
            srcOleDB = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            Dim csvFileName As String
            Dim datReader As System.Data.Common.DbDataReader

            ' IDS
            Dim sqlStr As String = "SELECT * FROM IDS WHERE"
            ' IDS rows are selected directly by serial number. The device tables that follow are
            ' tied to them through their ID column.
            sqlStr += " SERIALNO IN (" + serialNoStr + ")"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            ' Each output name is the chosen file's main name plus an underscore and the table
            ' name, then the chosen extension. For example, if GetMainFileName gives "data" and
            ' GetFileExtension gives "csv", this file is data_IDS.csv.
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_IDS." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' PORT
            sqlStr = "SELECT * FROM PORT WHERE"
            ' Device configuration tables carry no serial number, so they are filtered by the IDs
            ' that IDS holds for the selected serials.
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_PORT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' SETUP
            sqlStr = "SELECT * FROM SETUP WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_SETUP." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' FACTORY
            sqlStr = "SELECT * FROM FACTORY WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_FACTORY." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' OTHER
            sqlStr = "SELECT * FROM OTHER WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_OTHER." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' OPT
            sqlStr = "SELECT * FROM OPT WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_OPT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' INTERNAL
            sqlStr = "SELECT * FROM INTERNAL WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_INTERNAL." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' GASNAME
            sqlStr = "SELECT * FROM GASNAME WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_GASNAME." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' CAT_ALARM
            sqlStr = "SELECT * FROM CAT_ALARM WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_CAT_ALARM." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' TABLE_DATA
            sqlStr = "SELECT * FROM TABLE_DATA WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_TABLE_DATA." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' SETUP2012
            sqlStr = "SELECT * FROM SETUP2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_SETUP2012." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' FACTORY2012
            sqlStr = "SELECT * FROM FACTORY2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_FACTORY2012." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' OTHER2012
            sqlStr = "SELECT * FROM OTHER2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_OTHER2012." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' INTERNAL2012
            sqlStr = "SELECT * FROM INTERNAL2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_INTERNAL2012." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' TABLE_DATA2012
            sqlStr = "SELECT * FROM TABLE_DATA2012 WHERE"
            sqlStr += " ID IN (SELECT ID FROM IDS WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY ID"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_TABLE_DATA2012." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' LOG_HEAD
            sqlStr = "SELECT * FROM LOG_HEAD WHERE"
            ' LOG_HEAD rows are selected by serial number. Their SEQNO values link the event and
            ' result tables that follow.
            sqlStr += " SERIALNO IN (" + serialNoStr + ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_LOG_HEAD." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' INTERVAL_EVENT
            sqlStr = "SELECT * FROM INTERVAL_EVENT WHERE"
            ' Log detail tables are filtered through RELNO, which refers to the SEQNO of a
            ' LOG_HEAD row belonging to a selected device.
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_INTERVAL_EVENT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' CHISTORY
            sqlStr = "SELECT * FROM CHISTORY WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_CHISTORY." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' BUMP
            sqlStr = "SELECT * FROM BUMP WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_BUMP." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' CLATESTHIST
            sqlStr = "SELECT * FROM CLATESTHIST WHERE"
            ' CLATESTHIST holds its own SERIALNO column, so it is filtered directly rather than
            ' through LOG_HEAD.
            sqlStr += " SERIALNO IN (" + serialNoStr + ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_CLATESTHIST." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' ALARM_EVENT
            sqlStr = "SELECT * FROM ALARM_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_ALARM_EVENT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' TROUBLE_EVENT
            sqlStr = "SELECT * FROM TROUBLE_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_TROUBLE_EVENT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' POWER_EVENT
            sqlStr = "SELECT * FROM POWER_EVENT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_POWER_EVENT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' SNAPSHOT
            sqlStr = "SELECT * FROM SNAPSHOT WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_SNAPSHOT." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' LEAK
            sqlStr = "SELECT * FROM LEAK WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_LEAK." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' CLATESTBUMPHIST
            sqlStr = "SELECT * FROM CLATESTBUMPHIST WHERE"
            sqlStr += " SERIALNO IN (" + serialNoStr + ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_CLATESTBUMPHIST." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' T_CERTIFICATE
            sqlStr = "SELECT * FROM T_CERTIFICATE WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            ' The table is T_CERTIFICATE, but its file suffix is _CERTIFICATE, without the T_
            ' prefix.
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_CERTIFICATE." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' ALARM_CHECK
            sqlStr = "SELECT * FROM ALARM_CHECK WHERE"
            sqlStr += " RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE SERIALNO IN (" + serialNoStr + "))"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_ALARM_CHECK." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

            ' USB
            sqlStr = "SELECT * FROM USB WHERE"
            ' USB rows are also filtered directly by serial number.
            sqlStr += " SERIALNO IN (" + serialNoStr + ")"
            sqlStr += " ORDER BY SEQNO"
            datReader = srcOleDB.SelectSql(sqlStr)
            csvFileName = g_ClsStringHandler.GetMainFileName(fileName) + "_USB." + g_ClsStringHandler.GetFileExtension(fileName)
            DataReaderToCSV(datReader, csvFileName)

        Finally
            ' The connection is released whether or not every table exported. An exception still
            ' propagates to tmrWait_Tick, which reports it.
            If srcOleDB IsNot Nothing Then srcOleDB.Disconnect()
        End Try

    End Sub

    ''' <summary>
    ''' Write the DataReader data to a CSV file
    ''' </summary>
    ''' <param name="datReader">DataReader</param>
    ''' <param name="fileName">CSV file name</param>
    Private Sub DataReaderToCSV(datReader As System.Data.Common.DbDataReader, fileName As String)

        ' FileMode.Create replaces any existing file with the same name, so rerunning an export
        ' overwrites earlier CSVs without asking.
        Dim fs As New FileStream(fileName, FileMode.Create)
        Dim i As Integer
        Dim delimiter As String
        ' Encoding.Default writes text in the system's current ANSI code page, not UTF-8.
        Dim sw As New StreamWriter(fs, Encoding.Default)

        ' Write the column names
        delimiter = ""
        For i = 0 To datReader.FieldCount - 1
            sw.Write(delimiter)
            ' The header row holds every field name in double quotes. It is written even when the
            ' query returns no rows, so an empty table still produces a header-only file.
            sw.Write("""" + datReader.GetName(i) + """")
            delimiter = ","
        Next
        sw.Write(vbCrLf)

        ' Write the rows
        While datReader.Read()
            delimiter = ""
            For i = 0 To datReader.FieldCount - 1
                sw.Write(delimiter)
                ' A database null is written as an empty quoted field. This keeps the column count
                ' of every row equal to the header's.
                If datReader.IsDBNull(i) Then
                    sw.Write("""""")
                ElseIf datReader.GetFieldType(i).FullName = "System.String" Then
                    ' String values are wrapped in double quotes as they are, with no change to
                    ' quotes or line breaks inside the value.
                    sw.Write("""" & datReader.GetValue(i) & """")
                ElseIf datReader.GetFieldType(i).FullName = "System.DateTime" Then
                    ' Dates use the sortable "s" pattern with the T replaced by a space. A value
                    ' shown as yyyy-MM-ddTHH:mm:ss is written as yyyy-MM-dd HH:mm:ss, with no
                    ' culture-specific formatting.
                    sw.Write(Format(datReader.GetValue(i), "s").Replace("T", " "))
                Else
                    ' Numbers, booleans and other types are converted with CStr, which follows the
                    ' current culture, so the decimal separator may differ between machines.
                    sw.Write(CStr(datReader.GetValue(i)))
                End If
                delimiter = ","
            Next
            sw.Write(vbCrLf)
        End While

        ' Datareader 닫기
        datReader.Close()
        ' Closing the writer flushes the buffered text and also closes the underlying FileStream.
        sw.Close()

    End Sub

#End Region


End Class
