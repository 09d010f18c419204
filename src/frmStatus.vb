' Shows the results of the most recent bump test, calibration or alarm check, one failure row per
' cradle, with a blinking banner that turns red on any failure and green otherwise. The caller
' picks the result kind through RefreshResult, which queries the matching table and fills that
' list. A timer swaps each banner's colours every 800 ms. Clicking a column re-sorts its list, and
' activating a row opens or reuses the log form for that serial and date. The OK button waits for
' the main form to reach standby, turns off the cradle LEDs, resets the main form and closes this
' form.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Hosts three result panels (bump, calibration, alarm) and shares the module-level g_ objects with
''' the main form.
''' </summary>
Public Class frmStatus
    ''' <summary>
    ''' Comparer instance that the column-click handler asks for new sorters; after Load it is the
    ''' same object installed on lvwCal.
    ''' </summary>
    Private m_Comp As New General.Comparer
    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Font
        Font = g_Setting.Font

        ' Sets the designer size as the minimum, so the user can enlarge the form but never shrink
        ' it below its initial layout.
        Dim formSize As New Size
        ' Form Size
        formSize.Width = Width
        formSize.Height = Height
        MinimumSize = formSize

        ' Each list first gets its own comparer. The field keeps only the second one, so later
        ' sorter requests go through the comparer first assigned to lvwCal.
        m_Comp = New General.Comparer
        lvwBump.ListViewItemSorter = m_Comp

        m_Comp = New General.Comparer
        lvwCal.ListViewItemSorter = m_Comp

        ' Starts the banner blink: every 800 ms tmrInverse_Tick swaps each label's colours.
        tmrInverse.Interval = 800
        tmrInverse.Enabled = True

    End Sub
    ''' <summary>
    ''' Fills one panel: 0 is bump test, 1 is calibration, 2 is alarm check, and any other value
    ''' only opens and closes the connection. Errors are written to the log and not shown to the
    ''' user, and the connection is closed in every case.
    ''' </summary>
    Public Sub RefreshResult(ByVal ResultType As Short)
        Dim Cn As General.OleDbCon = Nothing

        Dim strName As String
        Dim strCurName As String
        Dim strSQL As String
        Dim rs As System.Data.Common.DbDataReader

        Dim device As BaseDevice
        Dim mydate As Date
        Dim MyMessage As String
        Dim gasdensity As Single
        Dim gasno As Short
        Dim gastype As String
        Dim i As Short
        Dim IsOk As Boolean
        Dim lvwLine As ListViewItem = Nothing
        Dim temp As Short
        Dim strSensor As String
        Dim strSerial As String
        Dim strUserID As String
        Dim strUnion As String
        Dim x As Short
        Dim lvwSub As ListViewItem.ListViewSubItem

        Try
            Cn = New General.OleDbCon(g_Setting.DataLocation, "l:y:egt2@", 1000, 10)

            ' Bump Test
            If ResultType = 0 Then
                ' Each of the six per-gas SELECTs maps the GASx columns onto shared aliases, so
                ' UNION ALL can stack them. Row columns are 0 cradle, 1 serial, 2 user, 3 date, 4
                ' sensor, 5 full scale, 6 digit, 7 point, 8 unit, 9 judge, 10 gas number.
                pnlBump.Visible = True
                lvwBump.BeginUpdate()
                strUnion = ""
                strSQL = ""
                ' strUnion is empty on the first pass and " UNION ALL " from then on, so the
                ' separator only goes between SELECTs. The same variable joins the trailing error
                ' SELECT.
                For x = 1 To 6
                    strSQL = strSQL & strUnion
                    strSQL = strSQL & "SELECT"
                    strSQL = strSQL & " CRADLE,"
                    strSQL = strSQL & " SERIALNO,"
                    strSQL = strSQL & " USERID,"
                    strSQL = strSQL & " DATE_PC,"
                    strSQL = strSQL & " GAS" & x & "NAME AS SENSOR ,"
                    strSQL = strSQL & " GAS" & x & "FULL AS FULLSCALE ,"
                    strSQL = strSQL & " GAS" & x & "DESIT AS DIGIT ,"
                    strSQL = strSQL & " GAS" & x & "POINT AS POINT ,"
                    strSQL = strSQL & " GAS" & x & "UNIT AS UNIT ,"
                    strSQL = strSQL & " GAS" & x & "JUDGE AS JUDGE ,"
                    strSQL = strSQL & x & " AS GASNO"
                    strSQL = strSQL & " FROM BUMP"
                    ' Only rows from the newest run count, taken as the largest DATE_PC other than
                    ' the 1 Jan 1900 value. Gas rows must have no process error and a non-zero
                    ' judge.
                    strSQL = strSQL & " WHERE DATE_PC = (SELECT MAX(DATE_PC) FROM BUMP WHERE DATE_PC <> " & Cn.Val2SqlStr(New Date(1900, 1, 1)) & " ) "
                    strSQL = strSQL & " AND PROCESS_ERR = 0"
                    strSQL = strSQL & " AND GAS" & x & "JUDGE <> 0"

                    strUnion = " UNION ALL "
                Next

                strSQL = strSQL & strUnion
                strSQL = strSQL & "SELECT"
                strSQL = strSQL & " CRADLE,"
                strSQL = strSQL & " SERIALNO,"
                strSQL = strSQL & " USERID,"
                strSQL = strSQL & " DATE_PC,"
                ' Appends one row for each record whose run failed, with PROCESS_ERR in the sensor
                ' column, blank text elsewhere and gas number 0.
                strSQL = strSQL & " PROCESS_ERR AS SENSOR,"
                strSQL = strSQL & " '' AS FULLSCALE,"
                strSQL = strSQL & " '' AS DIGIT ,"
                strSQL = strSQL & " '' AS POINT ,"
                strSQL = strSQL & " '' AS UNIT ,"
                strSQL = strSQL & " '' AS JUDGE ,"
                strSQL = strSQL & "  0 AS GASNO"
                strSQL = strSQL & " FROM BUMP"
                strSQL = strSQL & " WHERE DATE_PC = (SELECT MAX(DATE_PC) FROM BUMP WHERE DATE_PC <> " & Cn.Val2SqlStr(New Date(1900, 1, 1)) & " ) "
                strSQL = strSQL & " AND PROCESS_ERR < 0 "
                ' Ordering by cradle and then gas number groups each cradle's rows together and
                ' puts its process-error row (gas 0) first, which the grouping loop below relies
                ' on.
                strSQL = strSQL & "ORDER BY CRADLE,GASNO"


                ' Rows are read by column index, so the SELECT order above must not change.
                rs = Cn.SelectSql(strSQL)

                ' Holds the cradle whose list line is currently being built. It starts as "-1" so
                ' that the first row always starts a new group.
                strCurName = "-1"
                Do While rs.Read = True
                    'Cradle
                    strName = rs.GetValue(0)
                    mydate = rs.GetValue(3)
                    gasno = rs.GetValue(10)
                    strSerial = rs.GetValue(1)
                    strUserID = rs.GetValue(2)
                    strSensor = rs.GetValue(4)
                    ' Gas rows need a density, a unit (column 8) and a point value (column 7) to
                    ' build the message text. Process-error rows set these to empty or zero.
                    If gasno <> 0 Then
                        gastype = rs.GetValue(8)
                        ' If the serial is on a connected cradle, its current auto-cal density for
                        ' this gas is used (gas 1 is index 0). Otherwise the stored full-scale
                        ' value is used.
                        device = g_Cradles.DeviceBySerialNo(strSerial)
                        If device Is Nothing Then
                            gasdensity = rs.GetValue(5)
                        Else
                            gasdensity = device.AutoCALDensity.Read.SensorValue(gasno - 1)
                        End If
                        temp = rs.GetValue(7)
                    Else
                        gastype = ""
                        gasdensity = 0
                        temp = 0
                    End If

                    ' A process-error row is always a failure. Its negative code is turned into
                    ' text, for example -5 gives COMMUNICATION ERROR, and any unlisted code gives
                    ' SYSTEM ERROR.
                    If gasno = 0 Then
                        ' Pass/Fail(False)
                        IsOk = False

                        Select Case strSensor
                            Case -4
                                MyMessage = "INSUFFICIENT FLOW"
                            Case -5
                                MyMessage = "COMMUNICATION ERROR"
                            Case -6
                                MyMessage = "ZERO CALIBRATION FAIL"
                            Case -8
                                MyMessage = "N2 CALIBRATION FAIL"
                            Case Else
                                MyMessage = "SYSTEM ERROR"
                        End Select
                    Else
                        ' Judge 1 is a failure and judge 2 is a pass. Any other non-zero judge is
                        ' also treated as a pass.
                        If rs.GetValue(9) = 1 Then
                            ' Fail
                            IsOk = False
                        ElseIf rs.GetValue(9) = 2 Then
                            ' Pass
                            IsOk = True
                        Else
                            ' Stable Time Over
                            IsOk = True
                        End If

                        'Gas Name And Unit
                        MyMessage = g_ClsOther.GasNameAndUnitStr(strSensor, gastype, gasdensity, temp)
                    End If

                    ' On the first row of a cradle, every existing list line for that cradle is
                    ' removed first, so a repeated refresh replaces entries rather than
                    ' duplicating them. The index only advances when nothing was removed, because
                    ' RemoveAt shifts the later items up.
                    If strName <> strCurName Then
                        x = 0
                        Do While x <= lvwBump.Items.Count - 1
                            If lvwBump.Items.Item(x).SubItems(0).Text = strName Then
                                lvwBump.Items.RemoveAt(x)
                            Else
                                x = x + 1
                            End If
                        Loop

                        ' A line is only created for a failing row, and only then does strCurName
                        ' change. A passing first row therefore leaves the next row of that cradle
                        ' to be treated as a new group again.
                        If IsOk = False Then
                            ' Add Item
                            lvwLine = lvwBump.Items.Add(strName)
                            lvwLine.SubItems.Add(strSerial)
                            lvwLine.SubItems.Add(strUserID)
                            lvwLine.SubItems.Add(mydate)
                            strCurName = strName
                        End If
                    Else
                        If IsOk = False Then
                            ' Update Sub Item
                            MyMessage = lvwLine.SubItems.Item(3).Text & ", " & MyMessage
                            ' For a later failing row of the same cradle, the old message at
                            ' sub-item 3 is folded into the new one and removed. For example, gas
                            ' 1 fail then gas 3 fail gives "msg1, msg3".
                            lvwLine.SubItems.Remove(lvwLine.SubItems.Item(3))
                        End If
                    End If

                    ' Inserting the message at index 3 pushes the date to index 4.
                    ' lvw_ItemActivate reads the date from there.
                    If IsOk = False Then
                        lvwSub = New ListViewItem.ListViewSubItem
                        lvwSub.Text = MyMessage
                        lvwLine.SubItems.Insert(3, lvwSub)
                    End If
                Loop

                rs.Close()

                ' A Width of -2 makes the ListView size each column to fit the wider of its header
                ' and its contents.
                lvwBump.EndUpdate()
                ' Column Width
                For i = 0 To lvwBump.Columns.Count - 1
                    lvwBump.Columns(i).Width = -2
                Next

                ' The banner also turns red when the list is empty but a selected device is still
                ' in a bump error or bump fail state.
                Dim Working As Boolean = False
                For Each cradle As BaseCradle In g_Cradles
                    device = cradle.Device
                    If device Is Nothing = False Then
                        If device.IsSelected = True Then
                            If device.Status = BaseDevice.EnumStatus.BumpError Or _
                                device.Status = BaseDevice.EnumStatus.BumpFail Then
                                Working = True
                            End If
                        End If
                    End If
                Next

                If lvwBump.Items.Count > 0 Or Working = True Then
                    With lblBump
                        .Text = g_ClsAppMessage.GetMessage("String178").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.Red
                    End With

                    ' The hint label is shared by the bump and calibration panels, so whichever
                    ' panel is refreshed last sets its text.
                    lblHintCal.Text = g_ClsAppMessage.GetMessage("Message688")
                    lblHintCal.Visible = True
                    lvwBump.Visible = True
                Else
                    With lblBump
                        .Text = g_ClsAppMessage.GetMessage("String169").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.LawnGreen
                    End With

                    lvwBump.Visible = False

                    lblHintCal.Visible = False
                End If
            ElseIf ResultType = 1 Then
                ' Calibration
                pnlCal.Visible = True
                ' Same flow as the bump branch, but it reads CHISTORY and the calibration date,
                ' and column 9 holds the gas value after calibration.
                lvwCal.BeginUpdate()

                strUnion = ""
                strSQL = ""
                For x = 1 To 6
                    strSQL = strSQL & strUnion
                    strSQL = strSQL & "SELECT"
                    strSQL = strSQL & " CRADLE,"
                    strSQL = strSQL & " SERIALNO,"
                    strSQL = strSQL & " USERID,"
                    strSQL = strSQL & " CAL_DATE_PC,"
                    strSQL = strSQL & " GAS" & x & "NAME AS SENSOR ,"
                    strSQL = strSQL & " GAS" & x & "FULL AS FULLSCALE ,"
                    strSQL = strSQL & " GAS" & x & "DESIT AS DIGIT ,"
                    strSQL = strSQL & " GAS" & x & "POINT AS POINT ,"
                    strSQL = strSQL & " GAS" & x & "UNIT AS UNIT ,"
                    strSQL = strSQL & " GAS" & x & "AFTER AS AFTER_CAL ,"
                    strSQL = strSQL & x & " AS GASNO"
                    strSQL = strSQL & " FROM CHISTORY"
                    strSQL = strSQL & " WHERE CAL_DATE_PC = (SELECT MAX(CAL_DATE_PC) FROM CHISTORY WHERE CAL_DATE_PC <> " & Cn.Val2SqlStr(New Date(1900, 1, 1)) & " ) "
                    strSQL = strSQL & " AND PROCESS_ERR = 0"
                    ' Gases whose before-calibration value is -101 are left out of the query.
                    strSQL = strSQL & " AND GAS" & x & "BEFORE <> " & -101
                    strUnion = " UNION ALL "
                Next

                strSQL = strSQL & strUnion
                strSQL = strSQL & "SELECT"
                strSQL = strSQL & " CRADLE,"
                strSQL = strSQL & " SERIALNO,"
                strSQL = strSQL & " USERID,"
                strSQL = strSQL & " CAL_DATE_PC,"
                strSQL = strSQL & " PROCESS_ERR AS SENSOR,"
                strSQL = strSQL & " '' AS FULLSCALE,"
                strSQL = strSQL & " '' AS DIGIT ,"
                strSQL = strSQL & " '' AS POINT ,"
                strSQL = strSQL & " '' AS UNIT ,"
                strSQL = strSQL & " '' AS AFTER_CAL ,"
                strSQL = strSQL & "  0 AS GASNO"
                strSQL = strSQL & " FROM CHISTORY"
                strSQL = strSQL & " WHERE CAL_DATE_PC = (SELECT MAX(CAL_DATE_PC) FROM CHISTORY WHERE CAL_DATE_PC <> " & Cn.Val2SqlStr(New Date(1900, 1, 1)) & " ) "
                strSQL = strSQL & " AND PROCESS_ERR < 0 "
                strSQL = strSQL & "ORDER BY CRADLE,GASNO"
                rs = Cn.SelectSql(strSQL)

                strCurName = "-1"
                Do While rs.Read = True
                    'Cradle
                    strName = rs.GetValue(0)

                    mydate = rs.GetValue(3)

                    gasno = rs.GetValue(10)
                    strSerial = rs.GetValue(1)
                    strUserID = rs.GetValue(2)
                    strSensor = rs.GetValue(4)
                    If gasno <> 0 Then
                        gastype = rs.GetValue(8)
                        device = g_Cradles.DeviceBySerialNo(strSerial)
                        If device Is Nothing Then
                            gasdensity = rs.GetValue(5)    ' FullScale
                        Else
                            ' Same density choice as in the bump branch: the live device reading
                            ' if the serial is connected, otherwise the full-scale value.
                            gasdensity = device.AutoCALDensity.Read.SensorValue(gasno - 1)  ' Current Density
                        End If
                        temp = rs.GetValue(7)
                    Else
                        gastype = ""
                        gasdensity = 0
                        temp = 0
                    End If

                    If gasno = 0 Then
                        ' Pass/Fail(False)
                        IsOk = False
                        Select Case strSensor
                            Case -4
                                MyMessage = "INSUFFICIENT FLOW"
                            Case -5
                                MyMessage = "COMMUNICATION ERROR"
                            Case -6
                                MyMessage = "ZERO CALIBRATION FAIL"
                            Case -8
                                MyMessage = "N2 CALIBRATION FAIL"
                            Case Else
                                MyMessage = "SYSTEM ERROR"
                        End Select
                    Else
                        ' A gas fails when its after-calibration value is below -101. Any value of
                        ' -101 or higher counts as a pass.
                        If rs.GetValue(9) < -101 Then
                            IsOk = False
                        Else
                            IsOk = True
                        End If

                        'Gas Name And Unit
                        MyMessage = g_ClsOther.GasNameAndUnitStr(strSensor, gastype, gasdensity, temp)
                    End If


                    ' The grouping rules are the same as for bump: replace the cradle's old lines,
                    ' start a line only on a failure, and join further failures with ", ".
                    If strName <> strCurName Then
                        x = 0
                        Do While x <= lvwCal.Items.Count - 1
                            If lvwCal.Items.Item(x).SubItems(0).Text = strName Then
                                lvwCal.Items.RemoveAt(x)
                            Else
                                x = x + 1
                            End If
                        Loop

                        If IsOk = False Then
                            ' Add Item
                            lvwLine = lvwCal.Items.Add(strName)
                            lvwLine.SubItems.Add(strSerial)
                            lvwLine.SubItems.Add(strUserID)
                            lvwLine.SubItems.Add(mydate)
                            strCurName = strName
                        End If
                    Else
                        If IsOk = False Then
                            ' Update Sub Item
                            MyMessage = lvwLine.SubItems.Item(3).Text & ", " & MyMessage
                            lvwLine.SubItems.Remove(lvwLine.SubItems.Item(3))
                        End If
                    End If

                    If IsOk = False Then
                        lvwSub = New ListViewItem.ListViewSubItem
                        lvwSub.Text = MyMessage
                        lvwLine.SubItems.Insert(3, lvwSub)
                    End If
                Loop

                rs.Close()

                lvwCal.EndUpdate()
                ' Column Width
                For i = 0 To lvwCal.Columns.Count - 1
                    lvwCal.Columns(i).Width = -2
                Next

                Dim Working As Boolean = False
                For Each cradle As BaseCradle In g_Cradles
                    device = cradle.Device
                    If device Is Nothing = False Then
                        If device.IsSelected = True Then
                            ' The calibration banner stays red while a selected device is in a
                            ' calibration error or calibration fail state, even if no rows were
                            ' found.
                            If device.Status = BaseDevice.EnumStatus.CalibrationError Or _
                                device.Status = BaseDevice.EnumStatus.CalibrationFail Then
                                Working = True
                            End If
                        End If
                    End If
                Next

                If lvwCal.Items.Count > 0 Or Working = True Then
                    With lblCal
                        .Text = g_ClsAppMessage.GetMessage("String179").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.Red
                    End With

                    lvwCal.Visible = True

                    lblHintCal.Text = g_ClsAppMessage.GetMessage("Message689")
                    lblHintCal.Visible = True
                Else
                    With lblCal
                        .Text = g_ClsAppMessage.GetMessage("String170").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.LawnGreen
                    End With

                    lvwCal.Visible = False

                    lblHintCal.Visible = False
                End If
            ElseIf ResultType = 2 Then
                ' Alarm
                pnlAlarm.Visible = True
                ' Alarm rows are not grouped by cradle. Each row with at least one flagged output
                ' becomes its own line, and existing lines are not removed.
                lvwAlarm.BeginUpdate()
                strSQL = ""
                strSQL = strSQL & "SELECT"
                strSQL = strSQL & " CRADLE,"
                strSQL = strSQL & " SERIALNO,"
                strSQL = strSQL & " USERID,"
                strSQL = strSQL & " DATE_PC,"
                strSQL = strSQL & " LIGHT,"
                strSQL = strSQL & " BUZZER,"
                strSQL = strSQL & " VIBRATION"
                strSQL = strSQL & " FROM ALARM_CHECK"
                ' Columns are 0 cradle, 1 serial, 2 user, 3 date, 4 light, 5 buzzer, 6 vibration,
                ' limited to the newest check date.
                strSQL = strSQL & " WHERE DATE_PC = (SELECT MAX(DATE_PC) FROM ALARM_CHECK WHERE DATE_PC <> " & Cn.Val2SqlStr(New Date(1900, 1, 1)) & " ) "
                strSQL = strSQL & " ORDER BY CRADLE"

                rs = Cn.SelectSql(strSQL)

                strCurName = "-1"
                Do While rs.Read = True

                    'Cradle
                    strName = rs.GetValue(0)

                    strSerial = rs.GetValue(1)
                    strUserID = rs.GetValue(2)

                    mydate = rs.GetValue(3)

                    ' For each output, 0 adds its name and 2 adds CAP(name); any other value adds
                    ' nothing. Parts are joined with "/" in the order vibration, light, buzzer.
                    ' For example, vibration 0, light 1, buzzer 2 gives "VIBRATION/CAP(BUZZER)".
                    MyMessage = ""
                    If rs.GetValue(6) = 0 Then
                        MyMessage = "VIBRATION"
                    ElseIf rs.GetValue(6) = 2 Then
                        MyMessage = "CAP(VIBRATION)"
                    End If

                    If rs.GetValue(4) = 0 Then
                        If MyMessage <> "" Then MyMessage = MyMessage & "/"
                        MyMessage = MyMessage & "LIGHT"
                    ElseIf rs.GetValue(4) = 2 Then
                        If MyMessage <> "" Then MyMessage = MyMessage & "/"
                        MyMessage = MyMessage & "CAP(LIGHT)"
                    End If
                    If rs.GetValue(5) = 0 Then
                        If MyMessage <> "" Then MyMessage = MyMessage & "/"
                        MyMessage = MyMessage & "BUZZER"
                    ElseIf rs.GetValue(5) = 2 Then
                        If MyMessage <> "" Then MyMessage = MyMessage & "/"
                        MyMessage = MyMessage & "CAP(BUZZER)"
                    End If

                    ' The message is placed at index 3 and the date at index 4, matching the
                    ' layout of the bump and calibration lines.
                    If MyMessage <> "" Then
                        ' Add Item
                        lvwLine = lvwAlarm.Items.Add(strName)
                        lvwLine.SubItems.Add(strSerial)
                        lvwLine.SubItems.Add(strUserID)
                        lvwLine.SubItems.Add(MyMessage)
                        lvwLine.SubItems.Add(mydate)
                    End If
                Loop

                rs.Close()
                lvwAlarm.EndUpdate()

                ' Column Width
                For i = 0 To lvwAlarm.Columns.Count - 1
                    lvwAlarm.Columns(i).Width = -2
                Next

                If lvwAlarm.Items.Count > 0 Then
                    With lblAlarm
                        .Text = g_ClsAppMessage.GetMessage("String522").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.Red
                    End With

                    ' The alarm panel has no hint text of its own. It hides the shared hint only
                    ' when neither the bump list nor the calibration list is showing.
                    If lvwBump.Visible = False And lvwCal.Visible = False Then
                        lblHintCal.Visible = False
                    End If

                    lvwAlarm.Visible = True
                Else
                    With lblAlarm
                        .Text = g_ClsAppMessage.GetMessage("String521").ToUpper
                        .ForeColor = System.Drawing.SystemColors.HighlightText
                        .BackColor = System.Drawing.Color.LawnGreen
                    End With

                    lvwAlarm.Visible = False

                    If lvwBump.Visible = False And lvwCal.Visible = False Then
                        lblHintCal.Visible = False
                    End If
                End If
            End If
        Catch ex As Exception

            ' The error is only logged, and the panel may be left half filled.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

        Finally
            ' Runs whether or not the query succeeded, so the connection is never left open.
            If Cn Is Nothing = False Then Cn.Disconnect()
        End Try
    End Sub
    ''' <summary>
    ''' Uses late binding on Object, so any control with ForeColor and BackColor can be passed.
    ''' Swapping the two colours on every tick makes the banner blink.
    ''' </summary>
    Private Sub inverse(ByVal obj As Object)
        Dim obcolor As Color = obj.ForeColor
        obj.ForeColor = obj.BackColor
        obj.BackColor = obcolor
    End Sub
    Private Sub tmrInverse_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrInverse.Tick
        inverse(lblCal)
        inverse(lblBump)
        inverse(lblAlarm)
    End Sub
    ''' <summary>
    ''' Finishes the run and closes the form. A run still in progress is stopped only after the user
    ''' confirms, and Cancel leaves everything unchanged.
    ''' </summary>
    Friend Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Try
            If g_MainForm.Status = frmMain.EnumStatus.BUMP Or _
                g_MainForm.Status = frmMain.EnumStatus.CALIBRATION Or _
                g_MainForm.Status = frmMain.EnumStatus.ALARM_CHECK Then
                Dim msg As String = g_ClsAppMessage.GetMessage("Message572")
                Dim icon As MessageBoxIcon = MessageBoxIcon.Exclamation
                If MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OKCancel, icon) = DialogResult.Cancel Then
                    Exit Sub
                End If

                ' Stopping the worker is what lets the wait loop below see the main form reach
                ' STANDBY.
                g_MainForm.StopThread()
            End If

            Cursor.Current = Cursors.WaitCursor
            Dim frmW As Form = New frmWaiting

            ' If a waiting form is already owned by this form, the click is treated as a repeat.
            ' The new instance is thrown away, the existing one is brought forward and nothing
            ' else runs.
            Dim ownedForm As Form = g_ClsOther.GetOwnedFormByType(Me, frmW.GetType)
            If ownedForm Is Nothing Then
                Me.AddOwnedForm(frmW)
                frmW.Show()
            Else
                frmW.Dispose()
                frmW = Nothing

                ownedForm.Activate()
                Exit Sub
            End If

            ' Polls every 100 ms and pumps messages so the UI stays responsive while the worker
            ' winds down. This blocks until the status becomes STANDBY.
            Do While g_MainForm.Status <> frmMain.EnumStatus.STANDBY
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop

            Dim i As Short
            ' Cradle indexes run from 0, so Item(i - 1) covers each cradle once.
            For i = 1 To g_Cradles.Count
                If g_Cradles.Item(i - 1).Device Is Nothing = False Then
                    If g_Cradles.Item(i - 1).Device.IsSelected = True Then
                        Dim X As Integer
                        ' Polling is paused while the LEDs are written and resumed afterwards. The
                        ' return codes in X are not checked.
                        g_Cradles.Item(i - 1).EnablePolling = False
                        X = g_Cradles.Item(i - 1).CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                        X = g_Cradles.Item(i - 1).CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)

                        ' The alarm LED is switched off only on cradles whose model string matches
                        ' this value.
                        If g_Cradles.Item(i - 1).Model = "SDM-3R" Then
                            X = g_Cradles.Item(i - 1).CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.ALARM)
                        End If
                        g_Cradles.Item(i - 1).EnablePolling = True
                    End If
                End If
            Next i

            frmW.Dispose()
            frmW = Nothing

            ' When a load-test interval is active, any selected device still waiting in a bump or
            ' calibration standby state goes back to plain Standby. The device list is then
            ' refreshed.
            If g_LoadTestInterval > 0 Then
                For Each lvw As ListViewItem In g_MainForm.lvwDevice.SelectedItems
                    Dim device As BaseDevice
                    device = g_Cradles.DeviceBySerialNo(lvw.SubItems(1).Text)
                    If device Is Nothing = False Then
                        If device.Status = BaseDevice.EnumStatus.CalibrationStandby Or _
                            device.Status = BaseDevice.EnumStatus.BumpStandby Then
                            device.Status = BaseDevice.EnumStatus.Standby
                        End If
                    End If
                Next

                g_MainForm.RefreshDeviceListStatus()

            End If

            ' Setting -1 marks the load-test interval as inactive.
            g_LoadTestInterval = -1

            g_MainForm.pnlCommand.BackColor = System.Drawing.SystemColors.Control
            g_MainForm.BackColor = System.Drawing.SystemColors.Control
            ' Restores the main form's normal colours and commands before this form closes.
            g_MainForm.CommandEnable(0)

            ' Close raises frmStatus_Closed, which detaches this form from its owner, before
            ' Dispose releases it.
            Me.Close()

            g_MainForm.MinimizeBox = True
            Me.Dispose()

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' Exception Handler
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three lists, so sender is late bound to whichever ListView was
    ''' clicked.
    ''' </summary>
    Private Sub lvwCal_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
        Handles lvwCal.ColumnClick _
        , lvwBump.ColumnClick _
        , lvwAlarm.ColumnClick
        Dim msg As String

        Try
            ' Reads the current sorter's value for the clicked column, negates it, and asks m_Comp
            ' for a sorter built from that column and the negated value. The new sorter is
            ' installed before Sort runs.
            sender.BeginUpdate()

            ' Toggle the sort order of the clicked column
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not CType(sender.ListViewItemSorter, General.Comparer)(e.Column))
            sender.Sort()

            sender.EndUpdate()

        Catch ex As Exception
            ' Exception Handler
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the log for the activated row. A log form already owned by the main form is reused,
    ''' otherwise a new one is created.
    ''' </summary>
    Private Sub lvw_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lvwAlarm.ItemActivate _
    , lvwCal.ItemActivate _
    , lvwBump.ItemActivate

        Dim msg As String
        Dim log As frmLog
        Dim forms() As Form
        Dim i As Integer
        Dim ac As Boolean
        Dim mydate As Date
        Dim serial As String
        Dim caption As String
        Try
            'Check if there is already an instance of NewForm.
            ac = False

            forms = g_MainForm.OwnedForms
            ' Exit For leaves i at the index of the log form found, and the Else branch below
            ' reads forms(i).
            For i = 0 To forms.GetUpperBound(0)
                If TypeOf forms(i) Is frmLog Then
                    ac = True
                    Exit For
                End If
            Next i

            'Check whether NewForm was already an instance
            'If it was not, create a new instance.
            If ac = False Then
                log = New frmLog(frmLog.enumWhereFrom.RESULT, "")
                g_MainForm.AddOwnedForm(log)
                log.Show()
            Else
                ' The reused form is reset to the same settings a new instance gets from its
                ' constructor.
                log = forms(i)
                log.whereFrom = frmLog.enumWhereFrom.RESULT
                log.SerialNo = ""
                log.Visible = True

                'Set focus to the found NewForm.
                If log.WindowState = FormWindowState.Minimized Then
                    log.WindowState = FormWindowState.Normal
                Else
                    log.Activate()
                End If
            End If

            ' All three lists keep the serial at index 1 and the date at index 4. The date text is
            ' converted back to a Date through the implicit conversion.
            serial = sender.SelectedItems(0).SubItems(1).Text
            mydate = sender.SelectedItems(0).SubItems(4).Text

            ' The caption depends on the list's control name, and any list other than bump or
            ' calibration gets the alarm caption.
            If sender.Name = "lvwBump" Then
                caption = g_ClsAppMessage.GetMessage("String064")
            ElseIf sender.Name = "lvwCal" Then
                caption = g_ClsAppMessage.GetMessage("String063")
            Else
                caption = g_ClsAppMessage.GetMessage("String234")
            End If

            log.SelectCalTestLog(serial, caption, mydate)

        Catch ex As Exception
            ' Exception Handler
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches this form from its owner when it closes. This relies on Owner being set.
    ''' </summary>
    Private Sub frmStatus_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Owner.RemoveOwnedForm(Me)
    End Sub


End Class
