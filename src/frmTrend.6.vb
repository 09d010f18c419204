' Builds a trend graph by merging alarm events from the interval-event table with timed readings
' from a binary trend file, and lets radio buttons switch the concentration unit and reload.
' GetLogDataFile first reads event rows into a temporary Graph, then walks the file's records and
' those events in time order into the shared m_Graph arrays, converting units on the way. The
' radio-button handler sets m_CurrentGraphUnit, calls getData and then GetLogDataFile, so the unit
' must be chosen before the file is read. m_first, m_CurrentGraphUnit and m_CurrentGraphUnit1st
' carry state between calls.
Imports DockingE2.General
Imports Microsoft.VisualBasic
Imports mdlCalibrationStation.Constants
Imports DockingE2.General.TrendFunction
Imports System.Math
Imports System.Object
Imports DockingE2.General.OleDbCon

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form


#Region "Declare"

    ' グラフデータクラス
    ' 現在DBで表示しているログのID
    ' 現在表示中のサンプリングID
    ' 現在表示中のログの種類(Graph.Sampling or Graph.Interval)

#End Region

    ''' <summary>
    ''' Returns False when the file is missing or nothing was plotted, after showing a message;
    ''' otherwise m_Graph holds GraphCnt merged entries with DataX counted from the first entry.
    ''' </summary>
    Private Function GetLogDataFile(ByVal fpath As String) As Boolean
        Dim PointN As Integer

        Dim i As Integer
        Dim j As Integer
        Dim msg As String
        Dim BaseTime As Long

        Dim TempX As Integer
        Dim TempType As Short
        Dim TempDate As Date

        Dim tGraph As New Graph

        Dim strSQL As String

        Dim DataCnt As Integer
        Dim DataRCnt As Integer
        Dim GraphCnt As Integer

        Dim rs As System.Data.Common.DbDataReader

        ' PointN is the number of plotted points; it sizes the per-point arrays and bounds every
        ' point loop below.
        If m_LogModel = "EAGLE2" Then
            PointN = m_Graph.PointDatas.Count
        Else
            PointN = m_Graph.PointDatas.Count
        End If

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


        BaseTime = 0
        strSQL = ""
        i = 0
        DataCnt = 0
        GraphCnt = 0


        Dim DB As OleDbCon = Nothing
        Try
            DB = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)


            ' Only log type 0 builds an event query; for type 1 strSQL stays empty, so no events
            ' are read and only the file records are plotted.
            Select Case m_LogType
                Case 1
                Case 0
                    'データ取得SQL生成
                    strSQL = ""
                    ' Each point gets its own SELECT. Only that point's event column holds a
                    ' value, and the -101 fillers before and after keep its value in the point's
                    ' own column position, so all the SELECTs union into the same column layout: 0
                    ' date, 1 type, 2 SEQNO, then one column per point.
                    For i = 1 To m_Graph.PointDatas.Count
                        'データの抽出
                        If i > 1 Then
                            strSQL = strSQL + " UNION ALL ("
                        End If
                        strSQL = strSQL & "SELECT "
                        strSQL = strSQL & " DATETIMES,"
                        strSQL = strSQL & DB.Val2SqlStr(-1) & " AS TYPE ,"
                        strSQL = strSQL + " SEQNO "
                        For j = 1 To i - 1
                            strSQL = strSQL & " ,-101"
                        Next
                        strSQL = strSQL + ", GAS" + CType(m_Graph.PointDatas(i - 1).SensorNo, String) + "EVENT AS EVENT_ID"
                        For j = i + 1 To m_Graph.PointDatas.Count
                            strSQL = strSQL & " ,-101"
                        Next
                        strSQL = strSQL & " FROM INTERVAL_EVENT"
                        strSQL = strSQL & " WHERE RELNO = " & m_LogID
                        ' Rows without an event for this gas (-101) are dropped, so only alarm events are read.
                        strSQL = strSQL & " AND GAS" & CType(m_Graph.PointDatas(i - 1).SensorNo, String) & "EVENT" + " <> " + CStr(-101)
                        If i > 1 Then
                            strSQL = strSQL & ")"
                        End If
                    Next
                    ' Sorting by SEQNO and TYPE brings the per-gas rows of one event together, so
                    ' the merge step below can see them back to back.
                    If m_Graph.PointDatas.Count > 1 Then
                        strSQL = strSQL & " ORDER BY SEQNO, TYPE"
                    End If
            End Select
            DataCnt = 0
            If strSQL <> "" Then
                ' tGraph gets one PointData per point so the reader loop can index DataY by column
                ' position.
                For i = 1 To PointN
                    tGraph.PointDatas.Add(New Graph.PointData)
                Next
                ' Starting values that the first row's date and type are compared against.
                TempDate = Now
                TempType = -101
                Dim First As Boolean
                First = False
                rs = DB.SelectSql(strSQL)
                Do While rs.Read
                    ' Arrays grow in DATABUFF-sized blocks: at DataCnt 0 they get DATABUFF+1
                    ' slots, and they grow again each time DataCnt reaches a multiple of DATABUFF,
                    ' keeping earlier entries with Preserve.
                    If DataCnt Mod DATABUFF = 0 Then
                        ReDim Preserve tGraph.DataDate(DataCnt + DATABUFF)
                        ReDim Preserve tGraph.DataType(DataCnt + DATABUFF)
                        ReDim Preserve tGraph.DataSEQNO(DataCnt + DATABUFF)
                        ReDim Preserve tGraph.DataX(DataCnt + DATABUFF)
                        ReDim Preserve tGraph.DataXLabel(DataCnt + DATABUFF)
                        For i = 1 To tGraph.PointDatas.Count
                            ReDim Preserve tGraph.PointDatas(i - 1).DataY(DataCnt + DATABUFF)
                        Next
                    End If
                    ' A row starts a new entry when its date or type differs from the previous
                    ' row, or when its type is 0. Otherwise it is a companion row of the same
                    ' event and is merged into entry DataRCnt.
                    If rs.GetValue(0) <> TempDate Or rs.GetValue(1) <> TempType Or rs.GetValue(1) = 0 Then
                        tGraph.DataDate(DataCnt) = rs.GetValue(0)
                        tGraph.DataType(DataCnt) = rs.GetValue(1)
                        tGraph.DataSEQNO(DataCnt) = rs.GetValue(2)
                        tGraph.DataXLabel(DataCnt) = Format(rs.GetValue(0), "HH:mm:ss")
                        tGraph.PointDatas(0).DataY(DataCnt) = rs.GetValue(3) * (m_Graph.DataMagnification)
                        For i = 2 To tGraph.PointDatas.Count
                            tGraph.PointDatas(i - 1).DataY(DataCnt) = rs.GetValue(i + 2) * (m_Graph.DataMagnification)
                        Next
                        DataRCnt = DataCnt
                        DataCnt = DataCnt + 1
                    Else
                        ' Merge example: gas 1 and gas 2 rows share a date and type. The first row
                        ' made an entry with gas 2 still at -101 times the magnification, so the
                        ' second row fills that slot. If a slot is already filled, First becomes
                        ' True and the row gets its own entry instead.
                        First = False
                        For i = 0 To tGraph.PointDatas.Count - 1
                            If rs.GetValue(i + 3) <> -101 Then
                                If tGraph.PointDatas(i).DataY(DataRCnt) = -101 * (m_Graph.DataMagnification) Then
                                    tGraph.PointDatas(i).DataY(DataRCnt) = (rs.GetValue(i + 3)) * m_Graph.DataMagnification
                                Else
                                    First = True
                                End If
                            End If
                        Next
                        If First Then
                            tGraph.DataDate(DataCnt) = rs.GetValue(0)
                            tGraph.DataType(DataCnt) = rs.GetValue(1)
                            tGraph.DataSEQNO(DataCnt) = rs.GetValue(2)
                            tGraph.DataXLabel(DataCnt) = Format(rs.GetValue(0), "HH:mm:ss")
                            tGraph.PointDatas(0).DataY(DataCnt) = (rs.GetValue(3)) * m_Graph.DataMagnification
                            For i = 2 To tGraph.PointDatas.Count
                                tGraph.PointDatas(i - 1).DataY(DataCnt) = (rs.GetValue(i + 2)) * m_Graph.DataMagnification
                            Next
                            DataRCnt = DataCnt
                            DataCnt = DataCnt + 1
                        End If
                    End If
                    TempDate = rs.GetValue(0)
                    TempType = rs.GetValue(1)
                Loop
                rs.Close()
            End If
            Dim gType As Integer
            Dim q As Integer
            TempX = DataCnt
            q = 0
            ' On the first load the units start at -173. For the EAGLE2 model the loop below may
            ' replace m_CurrentGraphUnit1st with the first -173, -174 or -175 marker found in a
            ' point's events.
            If m_first Then
                m_CurrentGraphUnit = -173
                m_CurrentGraphUnit1st = -173
                gType = -173
            End If

            ' ReDim without Preserve clears m_Graph's arrays, so they are sized for the events
            ' alone until the file length is known.
            If TempX > 0 Then
                ReDim m_Graph.DataDate(TempX - 1)
                ReDim m_Graph.DataType(TempX - 1)
                ReDim m_Graph.DataSEQNO(TempX - 1)
                ReDim m_Graph.DataX(TempX - 1)
                ReDim m_Graph.DataXLabel(TempX - 1)
                For i = 1 To PointN
                    ReDim m_Graph.PointDatas(i - 1).DataY(TempX - 1)
                    ' Only points with a positive Ratio are scanned, and Exit For keeps the
                    ' earliest marker for each point; a later point's marker overwrites an earlier
                    ' point's result.
                    If m_first = True AndAlso m_LogModel = "EAGLE2" Then
                        If m_Graph.PointDatas(i - 1).Ratio > 0 Then
                            For j = 0 To TempX - 1
                                If tGraph.PointDatas(i - 1).DataY(j) / m_Graph.DataMagnification = -173 Then
                                    m_CurrentGraphUnit1st = -173
                                    Exit For
                                ElseIf tGraph.PointDatas(i - 1).DataY(j) / m_Graph.DataMagnification = -174 Then
                                    m_CurrentGraphUnit1st = -174
                                    Exit For
                                ElseIf tGraph.PointDatas(i - 1).DataY(j) / m_Graph.DataMagnification = -175 Then
                                    m_CurrentGraphUnit1st = -175
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next i
            End If
            ' The first-load flag is cleared here, and m_CurrentGraphUnit is set to -174 whatever
            ' was found above.
            If m_first = True Then
                m_first = False
                m_CurrentGraphUnit = -174
            End If
            ' The file check comes after the event query, so a missing file still leaves m_Graph
            ' resized and m_first cleared.
            If Dir(fpath) = "" Then
                msg = g_ClsAppMessage.GetMessage("Message619")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Try
                ' The file is opened read-only in binary mode; the Finally below closes handle j
                ' on every path out of this block.
                j = FreeFile()
                FileOpen(j, fpath, OpenMode.Binary, OpenAccess.Read)

                ' Each record is a Date (8 bytes) followed by six Singles (4 bytes each), 32 bytes
                ' in all. A 3200-byte file gives 100 records, and the arrays are sized for events
                ' plus records.
                DataRCnt = LOF(j) / 32
                If DataRCnt <> 0 Then
                    ReDim m_Graph.DataDate(TempX + DataRCnt - 1)
                    ReDim m_Graph.DataType(TempX + DataRCnt - 1)
                    ReDim m_Graph.DataSEQNO(TempX + DataRCnt - 1)
                    ReDim m_Graph.DataX(TempX + DataRCnt - 1)
                    ReDim m_Graph.DataXLabel(TempX + DataRCnt - 1)
                    For i = 1 To PointN
                        ReDim m_Graph.PointDatas(i - 1).DataY(TempX + DataRCnt - 1)
                    Next
                End If
                'データの取得
                Dim Value(5) As Single
                Dim wStr As String
                Dim ii As Integer
                Dim FGetFlag As Boolean
                Dim HighVal As Single

                wStr = ""
                Dim RecTime As Date
                ii = 0
                FGetFlag = True
                ' Two-way merge: ii counts file records and q counts events. FGetFlag is True only
                ' after the current record has been plotted, so a record waiting behind earlier
                ' events is not read or converted twice.
                Do While ii < DataRCnt
                    If FGetFlag = True Then
                        FileGet(j, RecTime)
                        Try
                            For i = 0 To 5
                                FileGet(j, Value(i))
                                ' In the file, 0 means no reading and becomes the -101 no-data
                                ' marker, while -100 stands for a real zero. A read failure is
                                ' swallowed and keeps whatever values are already in Value.
                                If Value(i) = 0 Then
                                    Value(i) = -101
                                ElseIf Value(i) = -100 Then
                                    Value(i) = 0
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        FGetFlag = False

                        ' Only for EAGLE2 and enabled points with a valid value. With a positive
                        ' Ratio, the unit picked by m_CurrentGraphUnit sets the unit label and,
                        ' for -174, the full scale (Ratio), or for -175 two decimals and a 0.01
                        ' step.
                        For i = 0 To PointN - 1
                            If m_Graph.PointDatas(i).Enable = True Then
                                If m_LogModel = "EAGLE2" Then
                                    If Value(i) <> -101 AndAlso Value(i) <> -121 AndAlso m_Graph.PointDatas(i).Ratio > 0 Then
                                        If m_CurrentGraphUnit = -173 Then
                                            m_Graph.PointDatas(i).Unit = "%LEL"
                                        ElseIf m_CurrentGraphUnit = -174 Then
                                            m_Graph.PointDatas(i).Unit = "ppm"
                                            m_Graph.PointDatas(i).FullScale = m_Graph.PointDatas(i).Ratio
                                        ElseIf m_CurrentGraphUnit = -175 Then
                                            m_Graph.PointDatas(i).Unit = "vol%"
                                            m_Graph.PointDatas(i).Point = 2
                                            m_Graph.PointDatas(i).Digit = 0.01
                                        End If
                                        ' Axis defaults, current and previous ranges all run from
                                        ' -0.1% of full scale up to full scale, scaled by the
                                        ' magnification. For example, a full scale of 100 with
                                        ' magnification 1 gives -0.1 to 100.
                                        m_Graph.PointDatas(i).DefMinY = (-0.001) * m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(i).DefMaxY = m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification

                                        m_Graph.PointDatas(i).MinY = (-0.001) * m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(i).MaxY = m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification

                                        m_Graph.PointDatas(i).OldMinY = (-0.001) * m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification
                                        m_Graph.PointDatas(i).OldMaxY = m_Graph.PointDatas(i).FullScale * m_Graph.DataMagnification

                                        ' The reading is converted to the chosen unit and
                                        ' formatted. The result replaces the value only when it is
                                        ' numeric, so a non-numeric formatted string leaves the
                                        ' raw value.
                                        wStr = g_ClsOther.GasValueAtFormat(g_ClsOther.catData(m_CurrentGraphUnit, Value(i), m_Graph.PointDatas(i).Ratio, False), m_Graph.PointDatas(i).Point, g_ClsOther.catFS(m_Graph.PointDatas(i).FullScale, m_Graph.PointDatas(i).Ratio), -101, -101, -101, "", False)
                                        If IsNumeric(wStr) Then
                                            Value(i) = wStr
                                        End If
                                    Else
                                        ' Points without a positive Ratio switch to their IR
                                        ' high-range unit, decimals and converted value, but only
                                        ' when IrHighChg is positive and m_CurrentGraphUnitIR is
                                        ' -175.
                                        If Value(i) <> -101 AndAlso Value(i) <> -121 AndAlso m_Graph.PointDatas(i).IrHighChg > 0 Then
                                            If Me.m_CurrentGraphUnitIR = -175 Then
                                                m_Graph.PointDatas(i).Unit = m_Graph.PointDatas(i).IrHighUnit
                                                m_Graph.PointDatas(i).Point = m_Graph.PointDatas(i).IrHighPoint
                                                m_Graph.PointDatas(i).Digit = 0.1
                                                Value(i) = g_ClsOther.IrData(m_Graph.PointDatas(i).Caption, Me.m_CurrentGraphUnitIR, Value(i), m_Graph.PointDatas(i).FullScale, m_Graph.PointDatas(i).IrHighChg, m_Graph.PointDatas(i).IrHighPoint, m_Graph.PointDatas(i).IrHighFS)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' An event whose time is at or before the current record is placed first. With
                    ' equal times, the event and then the record are both plotted in the same
                    ' pass.
                    If q < TempX Then
                        If RecTime.CompareTo(tGraph.DataDate(q)) >= 0 Then
                            If GraphCnt = 0 Then
                                ' X is the OLE date (days) times 10^8, taken relative to the first
                                ' plotted entry. One second is about 1157 units, and CInt holds a
                                ' span of up to about 21 days.
                                BaseTime = tGraph.DataDate(q).ToOADate * 100000000
                                m_Graph.DataX(GraphCnt) = 0
                            Else
                                m_Graph.DataX(GraphCnt) = CInt(tGraph.DataDate(q).ToOADate * 100000000 - BaseTime)
                            End If
                            m_Graph.DataXLabel(GraphCnt) = Format(tGraph.DataDate(q), "HH:mm:ss")
                            m_Graph.DataDate(GraphCnt) = (tGraph.DataDate(q))
                            m_Graph.DataType(GraphCnt) = (tGraph.DataType(q))
                            m_Graph.DataSEQNO(GraphCnt) = (tGraph.DataSEQNO(q))

                            For i = 0 To PointN - 1
                                ' For GX-2012 and Gas Tracer, a -173, -174 or -175 marker in a
                                ' plotted event sets gType. gType then decides how the first point
                                ' of the following file records is drawn.
                                If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                                    If tGraph.PointDatas(i).DataY(q) / m_Graph.DataMagnification = -173 Then
                                        gType = -173
                                    ElseIf tGraph.PointDatas(i).DataY(q) / m_Graph.DataMagnification = -174 Then
                                        gType = -174
                                    ElseIf tGraph.PointDatas(i).DataY(q) / m_Graph.DataMagnification = -175 Then
                                        gType = -175
                                    End If
                                End If
                                m_Graph.PointDatas(i).DataY(GraphCnt) = tGraph.PointDatas(i).DataY(q)
                            Next
                            q = q + 1
                            GraphCnt = GraphCnt + 1
                        End If
                    End If
                    ' The record is plotted once no events remain, or when it is not later than
                    ' the next event; otherwise the loop goes round again to place that event
                    ' first.
                    If q >= TempX OrElse RecTime.CompareTo(tGraph.DataDate(q)) <= 0 Then
                        If GraphCnt = 0 Then
                            BaseTime = RecTime.ToOADate * 100000000
                            m_Graph.DataX(GraphCnt) = 0

                        Else
                            m_Graph.DataX(GraphCnt) = CInt(RecTime.ToOADate * 100000000 - BaseTime)
                        End If
                        m_Graph.DataXLabel(GraphCnt) = Format(RecTime, "HH:mm:ss")
                        m_Graph.DataDate(GraphCnt) = (RecTime)
                        ' File readings are typed 0 (a reading), while event entries keep the TYPE
                        ' from the query.
                        m_Graph.DataType(GraphCnt) = 0

                        For i = 0 To PointN - 1
                            If m_LogModel = "GX-2012" Or m_LogModel = "Gas Tracer" Then
                                ' With gType -175, point 0 shows the reading of the sensor behind
                                ' point 4, times 1,000,000, divided by a Ratio. For example, 0.5
                                ' with a Ratio of 50000 gives 10. Value is indexed by SensorNo -
                                ' 1, so sensor numbers must be 1 to 6.
                                If i = 0 And gType = -175 Then
                                    HighVal = Value(m_Graph.PointDatas(4).SensorNo - 1) * 1000000.0 / m_Graph.PointDatas(m_Graph.PointDatas(0).SensorNo - 1).Ratio
                                    m_Graph.PointDatas(i).DataY(GraphCnt) = (HighVal)
                                    m_Graph.PointDatas(i).DataY(GraphCnt) = m_Graph.PointDatas(i).DataY(GraphCnt) * (m_Graph.DataMagnification)
                                Else
                                    m_Graph.PointDatas(i).DataY(GraphCnt) = (Value(m_Graph.PointDatas(i).SensorNo - 1) * (m_Graph.DataMagnification))
                                End If
                            Else
                                m_Graph.PointDatas(i).DataY(GraphCnt) = (Value(m_Graph.PointDatas(i).SensorNo - 1) * (m_Graph.DataMagnification))
                            End If
                        Next
                        ' Marks the record as used, so the next pass reads a new one.
                        FGetFlag = True
                        ii = ii + 1
                        GraphCnt = GraphCnt + 1
                    End If
                Loop
                ' Events later than the last file record are appended in order after the loop.
                For ii = q To TempX - 1
                    If GraphCnt = 0 Then
                        BaseTime = tGraph.DataDate(ii).ToOADate * 100000000
                        m_Graph.DataX(GraphCnt) = 0
                    Else
                        m_Graph.DataX(GraphCnt) = CInt(tGraph.DataDate(ii).ToOADate * 100000000 - BaseTime)
                    End If
                    m_Graph.DataXLabel(GraphCnt) = Format(tGraph.DataDate(ii), "HH:mm:ss")
                    m_Graph.DataDate(GraphCnt) = (tGraph.DataDate(ii))
                    m_Graph.DataType(GraphCnt) = (tGraph.DataType(ii))
                    m_Graph.DataSEQNO(GraphCnt) = (tGraph.DataSEQNO(ii))
                    For i = 0 To PointN - 1
                        m_Graph.PointDatas(i).DataY(GraphCnt) = (tGraph.PointDatas(i).DataY(ii))
                    Next i
                    GraphCnt = GraphCnt + 1
                Next
            Finally
                'Close file
                FileClose(j)
            End Try
            ' GraphCnt 0 means neither the query nor the file gave an entry.
            If GraphCnt = 0 Then
                msg = g_ClsAppMessage.GetMessage("Message035")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Finally
            ' The connection is released on every path, including the early Return False exits.
            If Not DB Is Nothing Then
                DB.Disconnect()
            End If
        End Try

        Return True

    End Function


    ''' <summary>
    ''' All three unit radio buttons share this handler.
    ''' </summary>
    Private Sub rdoCATGraph_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCATGraph2.CheckedChanged, rdoCATGraph1.CheckedChanged, rdoCATGraph0.CheckedChanged

        Dim DataFile As String
        Dim TmpPath() As String
        Dim MachineNo As String = (lhdHeader.txtSerialNo.Text)

        ' m_DoNotExec lets code set the buttons without reloading.
        If m_DoNotExec = True Then
            Exit Sub
        End If
        ' Unchecking a button also raises CheckedChanged; only the newly checked button's event
        ' reloads, so the graph reloads once per switch.
        If sender.Checked = True Then

            ' Buttons 0, 1 and 2 map to units -173, -174 and -175, which GetLogDataFile reads as
            ' m_CurrentGraphUnit.
            If rdoCATGraph0.Checked = True Then
                m_CurrentGraphUnit = -173
            ElseIf rdoCATGraph1.Checked = True Then
                m_CurrentGraphUnit = -174
            ElseIf rdoCATGraph2.Checked = True Then
                m_CurrentGraphUnit = -175
            End If
            Me.getData(False)

            If m_folder <> "" Then
                ' The path joins the main file name of the data location with "_Trend\", the
                ' cleaned serial number, the converted folder and the cleaned sample ID plus
                ' ".Dat". The Boolean result of GetLogDataFile is not checked here.
                TmpPath = {(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)), "_Trend\", ValideName(Trim(MachineNo)), "\", g_ClsOther.SwitchRL(m_folder), "\", ValideName(m_LogSamID), ".Dat"}
                DataFile = String.Concat(TmpPath)
                Me.GetLogDataFile(DataFile)
            End If

            ' Log type 1 also refills the list view. The row scrolled into view is 181 for the
            ' listed models and 361 for the others.
            If m_LogType = 1 Then
                Me.CopyLogDataFromGraphClsToListView()
                If m_LogModel = "CX-2" Or m_LogModel = "GP-03" Or m_LogModel = "HS-03" Or m_LogModel = "CO-03" Or m_LogModel = "OX-03" Then
                    Me.lvwLogList.EnsureVisible(181)
                Else
                    Me.lvwLogList.EnsureVisible(361)
                End If
            End If
            Me.picLogGraph.Refresh()

        End If
    End Sub
End Class
