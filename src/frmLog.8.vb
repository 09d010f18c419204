' Fills the shared log header panel with the detail of the history record currently selected in
' the history tree and list. The record type comes from the tree path, and the record number from
' the selected list row. One USB table row is read by that number, and its per-channel values are
' laid out as rows of the header's sensor list. For the String063 type, an overall PASS or FAIL
' judgement is also set, and the certificate button is enabled or disabled. A history node and a
' list row must both be selected before this is called.
Option Strict Off
Option Explicit On

Imports System.Management
Imports JRO
Imports System.Data.OleDb
Imports System.Threading.Thread
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    '----- History Mode -----
    'History Detail - SM History
    Private Sub RefreshHistoryDetail_SM()
        Dim Type As String = ""
        Dim tmpSeqno As Integer
        Dim tmpTimeDate As Date
        Dim tmpModel As String
        Dim tmpStationid As String
        Dim tStr As String
        Dim tstr2 As String
        Dim OleDbCon As General.OleDbCon = Nothing
        Dim Fail As Boolean = False
        ' Both selections are read before the Try block, so with no selected node or row the
        ' exception is not caught here.
        Dim NodePath As String = tvwHistory.SelectedNode.FullPath
        Dim Judge As String = lvwHistory.SelectedItems(0).SubItems(6).Text
        Dim OleDbReader As System.Data.Common.DbDataReader
        Dim iRec As Integer
        Dim iLastCol As Short
        Dim confirmYN As Integer
        Dim TypeNo As Short
        Dim lvwDummy As ListViewItem
        Dim intCh As Integer
        Dim SQLComm As String
        Dim itm As ListViewItem
        Dim ErrorMsg As String
        Dim Gas As String
        Dim CopySEQNO As Integer
        Dim ColumnWidth As Integer
        Dim i As Integer
        Dim flgAdjust As Boolean
        Dim TestFlag As Boolean = rdbType.Checked

        ' When rdbType is checked, the type is the parent segment of the path: "A\T\X" is cut to
        ' "A\T" and then gives "T". Otherwise it is the text after the last backslash, so "A\T"
        ' gives "T".
        If TestFlag Then
            Type = NodePath.Substring(0, InStrRev(NodePath, "\") - 1)
            Type = Mid(Type, InStrRev(Type, "\") + 1)
        Else
            Type = NodePath.Substring(InStrRev(NodePath, "\"))
        End If


        '印刷共通項目
        lhdHeader.pnlOperator.Visible = False
        lhdHeader.pnlHistoryDetailTrend.Visible = False
        lhdHeader.pnlPrint.Visible = True
        lhdHeader.btnPrint.Visible = False
        lhdHeader.btnPrintDetail.Visible = True

        ' The type text is compared with localized messages here, but with the literal "ALARM
        ' CHECK" further down.
        If Type = g_ClsAppMessage.GetMessage("String063") Then '校正
            lhdHeader.LogType = 0
            lhdHeader.btnCertificate.Visible = True
            lhdHeader.GeneralJudge = Judge

        ElseIf Type = g_ClsAppMessage.GetMessage("String064") Then 'アラームチェック
            lhdHeader.LogType = 1
            lhdHeader.btnCertificate.Visible = False
        End If

        lhdHeader.txtMemo.Visible = False
        lhdHeader.lvwSensor.Visible = True

        '校正証明書発行ボタン使用可
        lhdHeader.btnCertificate.Enabled = True

        '日時
        lhdHeader.lblDateTime.Text = g_ClsAppMessage.GetMessage("String108")

        ' The text is converted to Integer implicitly because Option Strict is Off.
        tmpSeqno = lvwHistory.SelectedItems(0).SubItems(LVM_HISTORY_ID_COL).Text
        tstr2 = lvwHistory.SelectedItems(0).SubItems(1).Text
        tmpTimeDate = CDate(lvwHistory.SelectedItems(0).SubItems(5).Text)
        tmpModel = Trim(lvwHistory.SelectedItems(0).SubItems(4).Text)

        Try

            OleDbCon = New General.OleDbCon(g_Setting.DataLocation, "<DATABASE_PASSWORD>", 1000, 10)

            ' The reader is read by position below, so the column order matters: 0 MODEL, 1
            ' SERIALNO, 2 TIMEDATE, 3 ITEM, 4-9 GASNAME, 10-15 CONCENTRATION, 16-21 BUMP_BEFORE,
            ' 22-27 RESULT, 28 STATIONID, 29 USERID, 30-35 CAL_BEFORE, 36-41 FULLSCALE.
            SQLComm = "SELECT"
            SQLComm &= " MODEL, SERIALNO, TIMEDATE, ITEM,"
            SQLComm &= " GASNAME1, GASNAME2, GASNAME3, GASNAME4, GASNAME5, GASNAME6,"
            SQLComm &= " CONCENTRATION1, CONCENTRATION2, CONCENTRATION3, CONCENTRATION4, CONCENTRATION5, CONCENTRATION6,"
            SQLComm &= " BUMP_BEFORE1, BUMP_BEFORE2, BUMP_BEFORE3, BUMP_BEFORE4, BUMP_BEFORE5, BUMP_BEFORE6,"
            SQLComm &= " RESULT1, RESULT2, RESULT3, RESULT4, RESULT5, RESULT6,"
            SQLComm &= " STATIONID, USERID,"
            SQLComm &= " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
            SQLComm &= " FULLSCALE1, FULLSCALE2, FULLSCALE3, FULLSCALE4, FULLSCALE5, FULLSCALE6"
            SQLComm &= " FROM USB"

            '校正連番で検索
            SQLComm &= " WHERE SEQNO = " & tmpSeqno

            OleDbReader = OleDbCon.SelectSql(SQLComm)

            ' Only the first returned row is used.
            OleDbReader.Read()


            TypeNo = 0
            ' TypeNo is subtracted from every channel range, so "ALARM CHECK" shows three channels
            ' instead of six.
            If Type = "ALARM CHECK" Then
                TypeNo = 3
            Else
                TypeNo = 0
            End If

            lhdHeader.Model = tmpModel
            lhdHeader.SdmUsb = -1
            m_LogType = OleDbReader.GetValue(3)
            lhdHeader.txtSerialNo.Text = Trim(OleDbReader.GetValue(1))
            lhdHeader.txtStationID.Text = Trim(OleDbReader.GetValue(28))
            lhdHeader.txtUserID.Text = Trim(OleDbReader.GetValue(29))
            lhdHeader.txtDateTime.Text = Trim(OleDbReader.GetValue(2))
            lhdHeader.CalDate = OleDbReader.GetValue(2)

            lhdHeader.lvwSensor.BeginUpdate()
            lhdHeader.lvwSensor.Clear()


            ' This is used as the column-width divisor at the end.
            iLastCol = 6 - TypeNo
            ' Columns start with width zero and are resized after the rows are filled.
            confirmYN = 0

            '列の挿入
            lhdHeader.lvwSensor.Columns.Add("Gas Name", confirmYN, HorizontalAlignment.Left)

            ' With TypeNo 0, GASNAME1-5 become headers, giving six columns. With TypeNo 3,
            ' GASNAME1-2 are added, giving three columns.
            For iRec = 4 To 8 - TypeNo
                lhdHeader.lvwSensor.Columns.Add(OleDbReader.GetValue(iRec), confirmYN, HorizontalAlignment.Center)
            Next iRec

            If Type = "ALARM CHECK" Then
                lhdHeader.lvwSensor.Columns(0).Text = "Test Type"
            Else
                '校正範囲
                If tmpModel = "GX-3R" Or tmpModel = "GX-3R Pro" Then
                    ' A full-scale row is added only for these two model strings.
                    lvwDummy = lhdHeader.lvwSensor.Items.Add("Full Scale")

                    For intCh = 36 To 41 - TypeNo
                        lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))
                    Next intCh
                End If

                '基準ガス名称
                lvwDummy = lhdHeader.lvwSensor.Items.Add("Test Gas")
                For intCh = 10 To 15 - TypeNo
                    lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))
                Next intCh


                If Type = g_ClsAppMessage.GetMessage("String063") Then

                    'Cal Before Data
                    If OleDbReader.GetValue(30) IsNot DBNull.Value And OleDbReader.GetValue(31) IsNot DBNull.Value Then
                        ' The loop exits at the first channel holding something other than "" or
                        ' "---". If none does, intCh ends one past the range, so the test below
                        ' skips the row.
                        For intCh = 30 To 35 - TypeNo
                            If OleDbReader.GetValue(intCh) <> "" And OleDbReader.GetValue(intCh) <> "---" Then Exit For
                        Next intCh

                        If intCh <= 35 - TypeNo Then
                            lvwDummy = lhdHeader.lvwSensor.Items.Add("Before Cal")
                            For intCh = 30 To 35 - TypeNo
                                lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))
                            Next intCh
                        End If
                    End If

                    lvwDummy = lhdHeader.lvwSensor.Items.Add("After Cal")
                    For intCh = 16 To 21 - TypeNo
                        lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))
                    Next intCh

                    ' The header keeps the sequence number of the record just shown.
                    lhdHeader.RELNO = -1
                    lhdHeader.SEQNO = tmpSeqno

                Else

                    lvwDummy = lhdHeader.lvwSensor.Items.Add("Test Result")

                    For intCh = 16 To 21 - TypeNo
                        lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))
                    Next intCh

                End If
            End If


            lvwDummy = lhdHeader.lvwSensor.Items.Add("Pass/Fail?")

            Dim NoJudgeFlag As Integer = 0
            Dim FailFlag As Integer = 0

            ' NoJudgeFlag counts results other than PASS, "---" or empty. FailFlag is set when
            ' such a result is also not "FAIL". For PASS, FAIL, ---: NoJudgeFlag is 1 and FailFlag
            ' is 0, so the judge is FAIL and the certificate stays enabled.
            For intCh = 22 To 27 - TypeNo
                lvwDummy.SubItems.Add(OleDbReader.GetValue(intCh))

                If OleDbReader.GetValue(intCh) <> "PASS" AndAlso OleDbReader.GetValue(intCh) <> "---" AndAlso OleDbReader.GetValue(intCh) <> "" Then
                    NoJudgeFlag += 1
                    If OleDbReader.GetValue(intCh) <> "FAIL" Then FailFlag = 1
                End If
            Next intCh

            lhdHeader.lvwSensor.EndUpdate()

            OleDbReader.Close()
            lhdHeader.btnPrint.Enabled = True

            If Type = g_ClsAppMessage.GetMessage("String063") Then
                ' The certificate button was enabled earlier, so only FailFlag turns it off here.
                If FailFlag <> 0 Then lhdHeader.btnCertificate.Enabled = False

                If NoJudgeFlag = 0 Then
                    lhdHeader.GeneralJudge = "PASS"
                Else
                    lhdHeader.GeneralJudge = "FAIL"
                End If
            End If

            'リスト幅の調整
            ColumnWidth = lhdHeader.lvwSensor.ClientSize.Width \ iLastCol

            For i = 0 To lhdHeader.lvwSensor.Columns.Count - 1
                lhdHeader.lvwSensor.Columns(i).Width = ColumnWidth
            Next i

            Exit Sub

        Catch ex As Exception
            ' Errors are shown as a stack trace only. The Finally block still disconnects after
            ' Exit Sub or an error.
            MsgBox(ex.StackTrace)
        Finally
            If OleDbCon IsNot Nothing Then OleDbCon.Disconnect()
        End Try
    End Sub

End Class
