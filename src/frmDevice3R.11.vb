' Validates and edits the sensor grid dgvSensor on a device settings form: it checks threshold
' order and per-gas ranges, writes edits from overlay combo boxes back into the cell at mCol/mRow,
' and fills a row from the LIData table. Choosing a sensor or IR unit for row 4 can, after the
' user confirms, push gas table numbers and the IR unit to the device through setEXTRA, which then
' rereads the device and rebuilds the grid. The Station and User ID buttons read from the device
' and store the result in the database inside a transaction. Handlers share m_IsModify (edits
' made), m_DoneFormLoad (ignore load-time events), m_DoNotExec (suppress re-entrant handlers) and
' m_dgvSensorOrgStr (combo index saved when focus arrives).
Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

#Region "dgvSensor関連"

    ''' <summary>
    ''' Returns False when the thresholds in row GasNo are out of order. For rows other than 1,
    ''' Warning must not exceed Alarm. For row 1 the order is reversed, so Warning must not be below
    ''' Alarm. In every row Alarm must not exceed AlarmH. Each pair is checked only when both cells
    ''' are numeric. Example: row 2 with Warning 50 and Alarm 25 gives False, while row 1 with
    ''' Warning 19.5 and Alarm 18 passes.
    ''' </summary>
    Private Function CheckWarnAlarm(ByVal GasNo As Integer) As Boolean
        CheckWarnAlarm = True
        Try
            ' Warning < or > Alarm
            If IsNumeric(dgvSensor("Warning", GasNo).Value) And IsNumeric(dgvSensor("Alarm", GasNo).Value) Then
                If GasNo <> 1 Then
                    If CSng(dgvSensor("Warning", GasNo).Value) > CSng(dgvSensor("Alarm", GasNo).Value) Then
                        CheckWarnAlarm = False
                    End If
                Else
                    If CSng(dgvSensor("Warning", GasNo).Value) < CSng(dgvSensor("Alarm", GasNo).Value) Then
                        CheckWarnAlarm = False
                    End If
                End If
            End If
            ' Alarm < or > AlarmH
            If IsNumeric(dgvSensor("Alarm", GasNo).Value) And IsNumeric(dgvSensor("AlarmH", GasNo).Value) Then
                If GasNo <> 1 Then
                    If CSng(dgvSensor("Alarm", GasNo).Value) > CSng(dgvSensor("AlarmH", GasNo).Value) Then
                        CheckWarnAlarm = False
                    End If
                Else
                    If CSng(dgvSensor("Alarm", GasNo).Value) > CSng(dgvSensor("AlarmH", GasNo).Value) Then
                        CheckWarnAlarm = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' After an exception the result stays at whatever was assigned before the fault, and
            ' the error is only printed to the debug output.
            Debug.Print(" CheckWarnAlarm err ")
        End Try
    End Function

    ''' <summary>
    ''' Snaps the bump time onto allowed values: 35 becomes 30, 40 or 50 become 45, 55 or 80 become
    ''' 60, and 70 becomes 90. Assigning sender.Value fires this handler again, but the new value
    ''' matches no case, so the recursion stops after one pass. sender is late-bound.
    ''' </summary>
    Private Sub nudBumpTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudBumpTime.ValueChanged
        ' Changes made while the form is still loading must not mark the form as modified.
        If m_DoneFormLoad = False Then Exit Sub

        Select Case CInt(sender.Value)
            Case 40, 50
                sender.Value = 45
            Case 55, 80
                sender.Value = 60
            Case 70
                sender.Value = 90
            Case 35
                sender.Value = 30
        End Select

        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Range-checks value dat of type Typ for grid row Gas, using the limit columns that setLIdata
    ''' fills. dat is divided by the row's DIGIT step to get d. Example: DIGIT 0.5, dat 25, ALARM_LO
    ''' 5, ALARM_HI 150 gives d=50, min=10, max=300; 50&gt;=10 and 25&lt;=300, so the result is
    ''' True.
    ''' </summary>
    Private Function CheckMaxMin(ByVal Gas As Integer, ByVal dat As Single, ByVal Typ As Integer) As Boolean
        Dim dgt As Single
        Dim d As Integer
        Dim min As Integer
        Dim max As Integer

        ' 戻り値初期値  True:正常
        CheckMaxMin = True

        ' A value of -101 is accepted without any check.
        If dat = -101 Then Exit Function

        ' There is no Try here. A DIGIT of 0 makes dat/dgt infinite or NaN, and CInt then throws
        ' an OverflowException to the caller. CInt rounds halves to even.
        dgt = CSng(dgvSensor.Rows(Gas).Cells("DIGIT").Value)
        d = CInt(dat / dgt)
        ' From here the result is False unless a range test passes. Each Case Else sets it back to
        ' True, so types with no limits (such as 6) always pass.
        CheckMaxMin = False

        If Gas <> 1 Then

            ' ガス1以外
            ' 警報高/低 警報動作値上/下
            ' WARN
            ' STEL
            ' TWA
            ' 警報高/低 警報動作値上/下
            ' CAL

            Select Case Typ
                ' Types 1 to 3 all use the ALARM_LO/ALARM_HI limits for rows other than 1.
                Case 1 To 3
                    min = CInt(dgvSensor.Rows(Gas).Cells("ALARM_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("ALARM_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 4
                    min = CInt(dgvSensor.Rows(Gas).Cells("STEL_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("STEL_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 5
                    min = CInt(dgvSensor.Rows(Gas).Cells("TWA_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("TWA_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 7
                    min = CInt(dgvSensor.Rows(Gas).Cells("CAL_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("CAL_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case Else
                    CheckMaxMin = True
            End Select

        Else

            ' ガス1(O2)
            ' 危険-下限 ～ 20.0%
            ' 警報-下限 ～　Warn
            ' 酸欠-上限 ～ 21.8％

            Select Case Typ
                ' Row 1 uses fixed bounds alongside its grid values. Type 1 runs from Alarm up to
                ' 20, type 2 from ALARM_LO up to Warning, and type 3 from 21.8 up to ALARM_HI.
                ' Types 4 and 5 fall to Case Else for this row and are not checked.
                Case 1
                    min = CInt(dgvSensor.Rows(Gas).Cells("Alarm").Value / dgt)
                    ' 20 is a literal and is not divided by dgt. The upper test compares it
                    ' directly with dat.
                    max = 20
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 2
                    min = CInt(dgvSensor.Rows(Gas).Cells("ALARM_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("Warning").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 3
                    ' 21.8 is converted to steps. With DIGIT 0.1 this gives min=218.
                    min = CInt(21.8 / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("ALARM_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case 7
                    min = CInt(dgvSensor.Rows(Gas).Cells("CAL_LO").Value / dgt)
                    max = CInt(dgvSensor.Rows(Gas).Cells("CAL_HI").Value / dgt)
                    If d >= min And dat <= max Then CheckMaxMin = True
                Case Else
                    CheckMaxMin = True
            End Select

        End If

    End Function

    ''' <summary>
    ''' Saves the index shown when the combo gets focus. cmbSensor_Leave uses it to tell whether a
    ''' different gas was chosen. cmbIRUnit_SelectedIndexChanged also compares against this same
    ''' shared field.
    ''' </summary>
    Private Sub cmbSensor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSensor.GotFocus
        m_dgvSensorOrgStr = cmbSensor.SelectedIndex
    End Sub

    ''' <summary>
    ''' The overlay combo edits the grid cell at mCol/mRow. It writes back and flags a modification
    ''' only when the text actually changed, then hides itself.
    ''' </summary>
    Private Sub cmbCalGrp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCalGrp.Leave
        If dgvSensor.Item(mCol, mRow).Value <> cmbCalGrp.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbCalGrp.Text
        End If
        cmbCalGrp.Visible = False
    End Sub

    Private Sub cmbSensorOnOff_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSensorOnOff.Leave
        If dgvSensor.Item(mCol, mRow).Value <> cmbSensorOnOff.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensorOnOff.Text
        End If
        cmbSensorOnOff.Visible = False
    End Sub

    Private Sub cmbSensor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSensor.Leave
        Dim orgSelectText As String
        Dim selNo As Integer
        Dim strMsg As String
        Dim result As DialogResult

        ' The pre-edit text is kept so a cancelled row-4 change can put it back.
        orgSelectText = CStr(dgvSensor.Item(mCol, mRow).Value)

        If dgvSensor.Item(mCol, mRow).Value <> cmbSensor.Text Then
            m_IsModify = True
            dgvSensor.Item(mCol, mRow).Value = cmbSensor.Text

            ' "---(---)" clears the sensor. UnsetGas blanks the row and COH2 with index 0 updates
            ' a linked CO/H2 row. m_DoNotExec is set so handlers triggered by these grid and combo
            ' changes do nothing meanwhile.
            If cmbSensor.Text = "---(---)" Then
                m_DoNotExec = True
                UnsetGas(mRow)
                COH2(mRow, 0)
                m_DoNotExec = False
            Else
                selNo = CheckGasSelect(mRow)

                ' The row is reloaded only when CheckGasSelect returns an index different from the
                ' one saved at focus time.
                If selNo <> m_dgvSensorOrgStr Then

                    setLIdata(mRow, selNo)

                    ' Follow-up depends on the row. Row 0 calls HCAlias, and rows 2 and 3 call
                    ' COH2 to keep the linked pair in step. On row 4, selection 1 asks for
                    ' confirmation with Message652: OK writes to the device through setEXTRA,
                    ' while Cancel restores the cell and combo text.
                    If mRow = 0 Then
                        HCAlias(selNo)
                    ElseIf mRow = 2 Or mRow = 3 Then
                        COH2(mRow, selNo)
                    ElseIf mRow = 4 Then
                        If selNo = 1 Then
                            strMsg = g_ClsAppMessage.GetMessage("Message652")
                            result = CType(MsgBox(strMsg, MsgBoxStyle.OkCancel), DialogResult)
                            If result = Windows.Forms.DialogResult.OK Then
                                setEXTRA()
                            Else
                                dgvSensor.Item(mCol, mRow).Value = orgSelectText
                                cmbSensor.Text = orgSelectText
                            End If
                        End If
                    End If
                End If
            End If
        End If

        cmbSensor.Visible = False

    End Sub

    ''' <summary>
    ''' Marks a row as empty. Column 0 and columns 6 and 8–13 keep their values, and every other
    ''' column gets "*****". The HC alt combo is reset only for row 0, but it is disabled for any
    ''' row.
    ''' </summary>
    Private Sub UnsetGas(ByVal gas As Integer)
        Dim i As Integer

        dgvSensor.Item("SensorFullName", gas).Value = "---(---)"
        For i = 1 To dgvSensor.ColumnCount - 1
            Select Case i
                Case 6, 8, 9, 10, 11, 12, 13
                Case Else
                    dgvSensor.Item(i, gas).Value = "*****"
            End Select
        Next
        If gas = 0 Then cmbHcAlt.SelectedIndex = 0
        cmbHcAlt.Enabled = False
    End Sub

    ''' <summary>
    ''' Keeps rows 2 and 3 linked as a CO/H2 pair. When row 2 holds "H2_CO-H2", its cells 1–5 take
    ''' the header colour and row 3 is loaded with index idx unless it already holds "CO_CO-H2".
    ''' Otherwise the normal colour returns, and row 3 is blanked if it holds the paired gas or row
    ''' 2's name contains "SINGLE". Row 3 mirrors this onto row 2. Any other row does nothing.
    ''' </summary>
    Private Sub COH2(ByVal gas As Integer, ByVal idx As Integer)
        If gas = 2 Then
            ' CO  
            If dgvSensor.Item("GASNAME", gas).Value = "H2_CO-H2" Then
                Dim i As Integer
                For i = 1 To 5
                    dgvSensor.Rows(gas).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                Next

                If dgvSensor.Item("GASNAME", gas + 1).Value <> "CO_CO-H2" Then
                    ' H2
                    setLIdata(gas + 1, idx)
                End If
            Else
                Dim i As Integer
                For i = 1 To 5
                    dgvSensor.Rows(gas).Cells(i).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                Next

                ' InStr returns a position, and any non-zero value counts as True in this Or.
                If dgvSensor.Item("GASNAME", gas + 1).Value = "CO_CO-H2" Or InStr(CStr(dgvSensor.Item("GASNAME", gas).Value), "SINGLE") Then
                    ' H2
                    UnsetGas(gas + 1)
                End If
            End If
        ElseIf gas = 3 Then
            If dgvSensor.Item("GASNAME", gas).Value = "CO_CO-H2" Then
                If dgvSensor.Item("GASNAME", gas - 1).Value <> "H2_CO-H2" Then
                    ' CO
                    setLIdata(gas - 1, idx)
                    Dim i As Integer
                    For i = 1 To 5
                        dgvSensor.Rows(gas - 1).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    Next
                End If
            Else
                If dgvSensor.Item("GASNAME", gas - 1).Value = "H2_CO-H2" Or InStr(CStr(dgvSensor.Item("GASNAME", gas).Value), "SINGLE") Then
                    UnsetGas(gas - 1) 'CO
                    Dim i As Integer
                    For i = 1 To 5
                        dgvSensor.Rows(gas - 1).Cells(i).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills row gas from LIData(gas, idx). The display cells are formatted with GasValueAtFormat
    ''' using that entry's Point (decimal places). The limit, scale and digit columns get raw
    ''' values, and these are what CheckMaxMin later reads. SENSOR_TYPE is 0 for row 0, 1 for row 1
    ''' and 2 for any other row.
    ''' </summary>
    Private Sub setLIdata(ByVal gas As Integer, ByVal idx As Integer)
        Dim buf As DataGridViewCell
        buf = dgvSensor.Item("SensorFullName", gas)
        buf.Value = LIData(gas, idx).Name & _
        "(" & g_ClsOther.GasValueAtFormat(LIData(gas, idx).FullScale, LIData(gas, idx).Point, -101, -101, -101, -101, "", False) & _
            LIData(gas, idx).Unit & ")"

        dgvSensor.Item("Warning", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).Warn, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)
        dgvSensor.Item("Alarm", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).Alarm, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)
        dgvSensor.Item("AlarmH", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).AlarmH, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)
        dgvSensor.Item("STEL", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).Stel, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)
        dgvSensor.Item("TWA", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).Twa, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)
        dgvSensor.Item("AUTO_CAL", gas).Value = g_ClsOther.GasValueAtFormat(LIData(gas, idx).AutoCal, LIData(gas, idx).Point, -101, -101, -101, -101, "", False)

        dgvSensor.Item("ALARM_LO", gas).Value = LIData(gas, idx).AlarmLoLimit
        dgvSensor.Item("ALARM_HI", gas).Value = LIData(gas, idx).AlarmHiLimit
        dgvSensor.Item("STEL_LO", gas).Value = LIData(gas, idx).StelLoLimit
        dgvSensor.Item("STEL_HI", gas).Value = LIData(gas, idx).StelHiLimit
        dgvSensor.Item("TWA_LO", gas).Value = LIData(gas, idx).TWALoLimit
        dgvSensor.Item("TWA_HI", gas).Value = LIData(gas, idx).TWAHiLimit
        dgvSensor.Item("CAL_LO", gas).Value = LIData(gas, idx).CalLoLimit
        dgvSensor.Item("CAL_HI", gas).Value = LIData(gas, idx).CalHiLimit

        dgvSensor.Item("FULL_SCALE", gas).Value = LIData(gas, idx).FullScale
        dgvSensor.Item("POINT", gas).Value = LIData(gas, idx).Point
        dgvSensor.Item("DIGIT", gas).Value = LIData(gas, idx).Digit
        dgvSensor.Item("UNIT", gas).Value = g_ClsOther.StrUnitCode(LIData(gas, idx).Unit)
        dgvSensor.Item("GASNAME", gas).Value = LIData(gas, idx).Name

        Select Case gas
            Case 0
                dgvSensor.Item("SENSOR_TYPE", gas).Value = 0
            Case 1
                dgvSensor.Item("SENSOR_TYPE", gas).Value = 1
            Case Else
                dgvSensor.Item("SENSOR_TYPE", gas).Value = 2
        End Select

        dgvSensor.Refresh()
    End Sub

    ''' <summary>
    ''' After load, any edit in these text boxes marks the form as modified.
    ''' </summary>
    Private Sub TextBoxModify1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtUserPassword.TextChanged, txtMaintePassword.TextChanged, _
        txtSPENo.TextChanged, txtRadio0.TextChanged, txtRadio1.TextChanged, txtRadio2.TextChanged, txtRadio3.TextChanged, txtRadio4.TextChanged, _
        txtRadio5.TextChanged
        If m_DoneFormLoad = False Then Exit Sub

        m_IsModify = True
    End Sub

    Private Sub dtpBattery_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpBattery.ValueChanged
        If m_DoneFormLoad = False Then Exit Sub

        m_IsModify = True
    End Sub

    ''' <summary>
    ''' Writes the current gas selection and IR unit to the device, then reloads the form. The
    ''' returned value is 0 on success and -1 when a device write returns non-zero. After an
    ''' exception nothing is assigned, so the default 0 is returned and the user sees Message000.
    ''' </summary>
    Private Function setEXTRA() As Integer

        Dim ret As Integer
        Dim retStr As String
        Dim irUnit As Integer

        Me.Cursor = Cursors.WaitCursor

        Try
            Dim cd As GX3R
            cd = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)

            AddcmdLog4Debug("setEXTRA() start", cd)

            Dim cmd As String
            cmd = ""
            Dim idx As Integer

            ' Builds one two-digit hex table number per sensor command slot, separated by commas,
            ' with "00" for an empty row. Example: table 10, then an empty row, then 3 gives
            ' "0A,00,03". The grid must have at least SensorCmdCount rows.
            For idx = 0 To cd.SensorCmdCount - 1
                If idx <> 0 Then
                    cmd += ","
                End If
                If dgvSensor.Item("SensorFullName", idx).Value <> "---(---)" Then
                    cmd += Hex(GetTableNo(idx)).PadLeft(2, "0"c)
                Else
                    cmd += "00"
                End If
            Next

            ret = cd.AllGasIndexWrite(cmd)
            If ret <> 0 Then
                setEXTRA = -1
                Exit Function
            End If

            Dim timebefore As Date

            timebefore = Now
            ' Waits about 5 seconds after each write before the next device command. DoEvents
            ' keeps the UI responsive but lets other events run, which is why the caller in
            ' cmbIRUnit_SelectedIndexChanged disables OK/Cancel first.
            While (DateDiff(DateInterval.Second, timebefore, Now) < 5)
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While

            ' Maps the IR unit text to a device code: vol% 0, %LEL 1, ppm 2, ppb 3. Any other text
            ' leaves 0.
            Select Case cmbIRUnit.Text
                Case "vol%"
                    irUnit = 0
                Case "%LEL"
                    irUnit = 1
                Case "ppm"
                    irUnit = 2
                Case "ppb"
                    irUnit = 3
            End Select
            ret = cd.IRUnitWrite(irUnit)
            If ret <> 0 Then
                setEXTRA = -1
                Exit Function
            End If

            timebefore = Now
            While (DateDiff(DateInterval.Second, timebefore, Now) < 5)
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While

            ' Rereads device data and rebuilds the grid. m_ID is reset from g_deviceID before
            ' initSensor runs.
            cd.getExtra(False)

            m_ID = g_deviceID - 1

            initSensor()

            Call ToEditMode()

            setEXTRA = 0

        Catch ex As Exception

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            retStr = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(retStr, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Finally also runs after the early Exit Function paths, so the cursor and the main
            ' device list are restored every time.
            Me.Cursor = Cursors.Default
            g_MainForm.RefreshDeviceList()
        End Try

    End Function

    ' Read StationID ボタンクリック
    Private Sub btnReadStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadStation.Click

        ' db starts as Nothing so that Catch and Finally only roll back or disconnect a connection
        ' that was actually opened.
        Dim db As DockingE2.General.OleDbCon = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            Dim cd As GX3R
            cd = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)

            Dim sts As Integer = cd.StationIDRead()

            ' A failed device read shows Message061 and leaves; Finally still restores the cursor.
            If sts <> 0 Then
                Dim str As String = g_ClsAppMessage.GetMessage("Message061")
                MsgBox(str)
                Exit Sub
            End If

            db = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            db.BeginTrans()

            ' The station record is updated inside the transaction. The returned string is then
            ' handed to setStation, and the combo is set to match txtStationID.
            Dim sql As String = cd.update_Station(m_ID, db)

            db.CommitTrans()

            setStation(sql)

            cmbStationID.SelectedItem = txtStationID.Text

            ' StationID 読込済フラグを立てる
            m_StationIDRead = True

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            ' A failure is logged and rolled back, and no message is shown to the user.
            If Not db Is Nothing Then db.RollbackTrans()
        Finally
            If Not db Is Nothing Then
                db.Disconnect()
                db = Nothing
            End If
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ' Read UserID ボタンクリック
    Private Sub btnReadUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadUser.Click

        ' Follows the same flow as the station button, using UserIDRead, update_User, setUser and
        ' the m_UserIDRead flag.
        Dim db As DockingE2.General.OleDbCon = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            Dim cd As GX3R
            cd = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)

            Dim sts As Integer = cd.UserIDRead()

            If sts <> 0 Then
                Dim str As String = g_ClsAppMessage.GetMessage("Message061")
                MsgBox(str)
                Exit Sub
            End If

            db = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)
            db.BeginTrans()

            Dim sql As String = cd.update_User(m_ID, db)

            db.CommitTrans()

            setUser(sql)

            cmbUserID.SelectedItem = txtUserID.Text

            ' UserID 読込済フラグを立てる
            m_UserIDRead = True

        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            If Not db Is Nothing Then db.RollbackTrans()
        Finally
            If Not db Is Nothing Then
                db.Disconnect()
                db = Nothing
            End If
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Handles an IR unit change for sensor row 4. It exits when handlers are suppressed, the form
    ''' is still loading, or the index equals the saved m_dgvSensorOrgStr. Only when CheckIRLIGasNo
    ''' returns 1 for row 4's sensor is the user asked to confirm; other changes are accepted here
    ''' without writing to the device or setting m_IsModify.
    ''' </summary>
    Private Sub cmbIRUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbIRUnit.SelectedIndexChanged
        Dim i As Integer
        Dim gas As Integer

        gas = 4

        If m_DoNotExec Then Exit Sub

        If Not m_DoneFormLoad Then Exit Sub

        If cmbIRUnit.SelectedIndex = m_dgvSensorOrgStr Then Exit Sub

        i = CInt(m_dgvSensorOrgStr)

        Dim cd As GX3R
        cd = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)

        If cd.CheckIRLIGasNo(CStr(dgvSensor.Item("SensorFullName", gas).Value)) = 1 Then
            Dim msg As String
            Dim result As DialogResult

            msg = g_ClsAppMessage.GetMessage("Message652")
            result = CType(MsgBox(msg, MsgBoxStyle.OkCancel), DialogResult)
            If result = Windows.Forms.DialogResult.OK Then
                ' OK and Cancel are disabled while setEXTRA runs, because its DoEvents waits would
                ' otherwise accept clicks.
                btnOK.Enabled = False
                btnCancel.Enabled = False
                setEXTRA()
                btnOK.Enabled = True
                btnCancel.Enabled = True
            Else
                ' On Cancel the previous index is put back with m_DoNotExec set, so the assignment
                ' does not run this handler again.
                m_DoNotExec = True
                m_dgvSensorOrgStr = CObj(i)
                cmbIRUnit.SelectedIndex = CInt(m_dgvSensorOrgStr)
                m_DoNotExec = False
            End If
        End If
    End Sub


#End Region

End Class
