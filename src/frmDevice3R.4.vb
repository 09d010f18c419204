' Shows the stored settings of one instrument, picked by m_ID, in a form with tabs and a sensor
' grid. Load sets the form's size, font, tabs and IR unit choices. It then reads the station, user
' and HC row with initTableData and the per-sensor PORT row with initSensor, which fills
' dgvSensor. The GX-3R Pro CO2 check and HCAlias run after these steps because they read the grid
' row and m_HcIndex that those steps fill. m_PasswordType then decides which option tabs and grid
' columns are shown. On closing, pending edits need the user's confirmation, and confirming turns
' polling back on for the instrument's cradle.
Imports System.ComponentModel

Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns m_ID, the record key that both initTableData and initSensor put in their WHERE
    ''' clauses.
    ''' </summary>
    Public ReadOnly Property Id() As Integer
        Get
            Return m_ID
        End Get
    End Property

#Region " Form "

    Private Sub frmInstrumentSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Flag Done Form_Load
        m_DoneFormLoad = False


        Cursor.Current = Cursors.WaitCursor

        ' The size the form opens at becomes its minimum size, so the user can enlarge the window
        ' but not shrink it below this size.
        Dim sFormSize As New Size With {.Width = Me.Width, .Height = Me.Height}
        Me.MinimumSize = sFormSize

        Me.Font = g_Setting.Font

        ' The image is loaded from the bmp folder under the startup path. This handler has no Try,
        ' so an exception here stops the rest of Load.
        btnViewLogs.Image = New Bitmap(Application.StartupPath + "/bmp/MainLog.gif")


        ' Clearing and re-adding the pages fixes the tabs to these three, in this order.
        tabInstrument.TabPages.Clear()
        tabInstrument.TabPages.Add(tpgParameterSetting)
        tabInstrument.TabPages.Add(tpgSensorSetting)
        tabInstrument.TabPages.Add(tpgStationUser)


        ' Index order matters: index 2 is "ppm", and the GX-3R Pro remapping below depends on
        ' that.
        cmbIRUnit.Items.Clear()
        cmbIRUnit.Items.Add("vol%")
        cmbIRUnit.Items.Add("%LEL")
        cmbIRUnit.Items.Add("ppm")
        cmbIRUnit.Items.Add("ppb")

        initTableData()

        'Refresh All
        Me.RefreshDevice()

        initSensor()


        ' Row 4 is the fifth sensor, which exists only when the model is not "GX-3R" (see
        ' initSensor).
        If txtHeaderModel.Text = "GX-3R Pro" Then
            If dgvSensor.Item("GASNAME", 4).Value = "CO2" Then
                ' When the fifth sensor is CO2, the unit list is cut to vol% and ppm and the
                ' earlier choice is carried over. Index 2 (ppm) becomes 1, and any other index
                ' becomes 0. For example, %LEL at index 1 becomes vol% at index 0.
                Dim iIrIndex As Integer = cmbIRUnit.SelectedIndex
                cmbIRUnit.Items.Clear()
                cmbIRUnit.Items.Add("vol%")
                cmbIRUnit.Items.Add("ppm")

                cmbIRUnit.SelectedIndex = IIf(iIrIndex = 2, 1, 0)
            End If
        End If

        ' m_HcIndex was read from HC_NO in initTableData, so this call has to come after it.
        HCAlias(m_HcIndex)


        ' Puts the focus on the Warning cell of the first sensor row.
        dgvSensor.CurrentCell = dgvSensor.Item(1, 0)

        Me.Icon = New Icon(Application.StartupPath + "\bmp\GX-3R.ico")

        ' The window title is the serial number shown in the header.
        Me.Text = txtHeaderSerialNo.Text

        Cursor.Current = Cursors.Default

        tabOption.TabPages.Clear()
        ' Each password level adds its own set of option tabs. Only level 5 checks
        ' chkAsAlarmDefault and shows it together with pnlHidden; any other value adds no tabs.
        Select Case m_PasswordType
            Case 2
                tabOption.TabPages.Add(DispMode)
                tabOption.TabPages.Add(User1)
                tabOption.TabPages.Add(User2)
                chkAsAlarmDefault.Checked = False
                ' Columns 10 and 11 are SENSOR_DATE and MAINTE_DATE, as named in SensorSetup.
                For idx As Integer = 10 To 11
                    dgvSensor.Columns(idx).Visible = False
                Next
                ' Columns 12 and 13 are the zero suppress and zero follower columns. They stay
                ' visible only when the matching display checkbox is checked.
                If Not chkDispSuppress.Checked Then dgvSensor.Columns(12).Visible = False
                If Not chkDispFollower.Checked Then dgvSensor.Columns(13).Visible = False
            Case 3
                tabOption.TabPages.Add(DispMode)
                tabOption.TabPages.Add(User1)
                tabOption.TabPages.Add(User2)
                tabOption.TabPages.Add(Mainte)
                chkAsAlarmDefault.Checked = False
            Case 4
                tabOption.TabPages.Add(GasSelect)
                chkAsAlarmDefault.Checked = False
            Case 5
                tabOption.TabPages.Add(DispMode)
                tabOption.TabPages.Add(User1)
                tabOption.TabPages.Add(User2)
                tabOption.TabPages.Add(Mainte)
                tabOption.TabPages.Add(GasSelect)
                tabOption.TabPages.Add(Factory)
                chkAsAlarmDefault.Checked = True
                chkAsAlarmDefault.Visible = True
                pnlHidden.Visible = True
            Case Else
        End Select

        ' Set only here, after all earlier steps have run.
        m_DoneFormLoad = True
    End Sub

    Private Sub frmDevice_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim instrument As BaseDevice

        ' Prompts only when one of the modification flags is set. If neither is set, the form
        ' closes with no prompt and no change to polling.
        If m_IsModify Or m_IsModifyComment Then
            Dim msg As String = g_ClsAppMessage.GetMessage("Message056")
            Dim ret As DialogResult = MessageBox.Show(msg, Application.ProductName, _
            MessageBoxButtons.OKCancel, _
            MessageBoxIcon.Question)

            ' Cancel keeps the form open with the edits still pending.
            If ret = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            Else
                ' The instrument is found by the serial number in the header. If none matches,
                ' polling is left unchanged.
                instrument = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
                If instrument IsNot Nothing Then instrument.Cradle.EnablePolling = True

            End If
        End If

    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Reads one TABLE_DATA2012 row for m_ID. The fields are read by position (0 to 4) in SELECT
    ''' order, so changing the column list means changing the indexes below as well.
    ''' </summary>
    Private Sub initTableData()
        Dim dr As System.Data.Common.DbDataReader
        Dim cn As General.OleDbCon = Nothing

        Try
            cn = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)


            Dim strSql As String = "SELECT "
            strSql &= "[USER],"
            strSql &= "STATION,"
            strSql &= "HC_NO,"
            strSql &= "HC_LIST,"
            strSql &= "ISOBUTANE_NO "
            strSql &= " FROM TABLE_DATA2012"
            strSql &= " WHERE "

            ' m_ID is an Integer, so it goes into the SQL text directly, with no quoting.
            strSql &= " ID = " & m_ID

            dr = cn.SelectSql(strSql)

            ' The result of Read is not checked. If no row exists, the GetValue calls throw, and
            ' the Catch below handles it.
            dr.Read()
            ' A NULL USER or STATION becomes an empty string. HC_NO and HC_LIST are read without a
            ' DBNull check.
            Dim newName As String = IIf(dr.GetValue(0) Is DBNull.Value, "", dr.GetValue(0))
            Dim newStationNo As String = IIf(dr.GetValue(1) Is DBNull.Value, "", dr.GetValue(1))
            m_HcIndex = dr.GetValue(2)
            m_GasTsv = dr.GetValue(3)
            m_IsobutaneNO = IIf(dr.GetValue(4) Is DBNull.Value, "", dr.GetValue(4))
            dr.Close()
            ' The station number is passed first and the user name second.
            initStationUser(newStationNo, newName)

            ' The HC_LIST text kept in m_GasTsv is parsed into its table, and then the isobutane
            ' text is parsed the same way.
            csv2LITable(m_GasTsv)

            csv2IsobutaneNOTable(m_IsobutaneNO)


        Catch ex As System.Exception
            ' Any failure is logged with its stack trace, and the user sees the generic
            ' Message000. Load then goes on with whatever was filled so far.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Runs on both success and failure, so the connection is always released.
            If cn IsNot Nothing Then
                cn.Disconnect()
                cn = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Builds one SELECT over 5 sensors × 27 fields = 135 columns. A field's reader ordinal is
    ''' sensor*27 + offset. For example, WARNING (offset 5) of the third sensor (sensor 2) is
    ''' ordinal 2*27+5 = 59.
    ''' </summary>
    Private Sub initSensor()
        Dim dr As System.Data.Common.DbDataReader
        Dim cn As General.OleDbCon = Nothing


        Dim sensorCount As Integer = 5

        Try
            cn = New General.OleDbCon(g_Setting.DataLocation, "DB_PASSWORD_PLACEHOLDER", 1000, 10)

            Dim strSql As String = "SELECT "

            For i As Integer = 1 To sensorCount
                strSql &= "GASNAME" & i & ","
                strSql &= "FULL_SCALE" & i & ","
                strSql &= "POINT" & i & ","
                strSql &= "DIGIT" & i & ","
                strSql &= "UNIT" & i & ","
                strSql &= "WARNING" & i & ","
                strSql &= "ALARM" & i & ","
                strSql &= "ALARM_H" & i & ","
                strSql &= "STEL" & i & ","
                strSql &= "TWA" & i & ","
                strSql &= "AUTO_CAL" & i & ","
                strSql &= "CAL_DATE" & i & ","
                strSql &= "SENSOR_TYPE" & i & ","
                strSql &= "CAL_GROUP" & i & ","
                strSql &= "SENSOR_DATE" & i & ","
                strSql &= "MAINTE_DATE" & i & ","
                strSql &= "ZERO_SUPPRESS" & i & ","
                strSql &= "ZERO_FOLLOWER" & i & ","
                strSql &= "ALARM_LO" & i & ","
                strSql &= "ALARM_HI" & i & ","
                strSql &= "STEL_LO" & i & ","
                strSql &= "STEL_HI" & i & ","
                strSql &= "TWA_LO" & i & ","
                strSql &= "TWA_HI" & i & ","

                strSql &= "CAL_LO" & i & ","
                strSql &= "CAL_HI" & i & ","
                ' Only the very last column leaves out the trailing comma, so " FROM PORT" follows
                ' a valid list.
                strSql &= "BUMP_DATE" & i & IIf(i = sensorCount, "", ",")

            Next

            strSql &= " FROM PORT"
            strSql &= "  WHERE ID = " & m_ID

            dr = cn.SelectSql(strSql)

            dr.Read()

            ' Creates the 28 grid columns before any rows are added. The row array below gets its
            ' size from this column count.
            SensorSetup()

            dgvSensor.Rows.Clear()

            Dim fieldCount As Integer = 27
            Dim row(dgvSensor.Columns.Count - 1) As String
            Dim SensorBegin As Integer
            ' The GX-3R shows 4 sensor rows and other models show 5. The value is used as a row
            ' count, and sensor 5's columns are read but not shown on the GX-3R.
            If txtHeaderModel.Text = "GX-3R" Then
                SensorBegin = 4
            Else
                SensorBegin = 5
            End If
            For sensor As Integer = 0 To SensorBegin - 1
                ' "---" marks an empty sensor slot. Its name cell gets placeholders instead of a
                ' formatted full scale.
                If dr.GetValue(sensor * fieldCount) = "---" Then
                    row(0) = "---(---)"
                Else
                    ' The name cell is the gas name followed, in parentheses, by the full scale
                    ' (offset 1) and the unit text. The full scale is formatted with POINT (offset
                    ' 2), and the unit text comes from the UNIT code (offset 4).
                    row(0) = dr.GetValue(sensor * fieldCount) & "(" & g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 1)), _
                                                                                                           CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                                           -101, -101, -101, -101, "", False) & g_ClsOther.CodeUnitStr(dr.GetValue(sensor * fieldCount + 4)) & ")"
                End If
                ' Columns 1 to 5 hold the WARNING, ALARM, ALARM_H, STEL and TWA values (offsets 5
                ' to 9), each formatted with the same POINT value.
                row(1) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 5)), _
                                                                                 CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                 -101, -101, -101, -101, "", False)
                row(2) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 6)), _
                                                                                 CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                 -101, -101, -101, -101, "", False)

                row(3) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 7)), _
                                                                                 CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                 -101, -101, -101, -101, "", False)

                row(4) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 8)), _
                                                                                 CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                 -101, -101, -101, -101, "", False)

                row(5) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 9)), _
                                                                                 CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                 -101, -101, -101, -101, "", False)

                ' CAL_GROUP is stored as a number and shown as a letter: 0 becomes "A", 1 becomes
                ' "B", and so on.
                row(6) = Chr(65 + dr.GetValue((sensor * fieldCount) + 13))

                If dr.GetValue(sensor * fieldCount) = "---" Then
                    ' For an empty slot, AUTO_CAL and CAL_DATE both show the formatted value of
                    ' -121 instead of the stored fields.
                    row(7) = g_ClsOther.GasValueAtFormat(-121, CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                      -101, -101, -101, -101, "", False)
                    row(8) = g_ClsOther.GasValueAtFormat(-121, CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                      -101, -101, -101, -101, "", False)
                Else
                    row(7) = g_ClsOther.GasValueAtFormat(CSng(dr.GetValue(sensor * fieldCount + 10)), CInt(dr.GetValue(sensor * fieldCount + 2)), _
                                                                                       -101, -101, -101, -101, "", False)

                    ' CAL_DATE is shown with the "G" format string.
                    row(8) = Format(dr.GetValue(sensor * fieldCount + 11), "G")
                End If

                ' BUMP_DATE, offset 26, is the last field in each sensor's block.
                row(9) = Format(dr.GetValue(sensor * fieldCount + 26), "G")

                row(10) = dr.GetValue(sensor * fieldCount + 14)
                row(11) = dr.GetValue(sensor * fieldCount + 15)

                ' A stored 1 shows "On", and any other value shows "Off".
                row(12) = IIf(dr.GetValue(sensor * fieldCount + 16) = 1, "On", "Off") 'Zero suppress
                row(13) = IIf(dr.GetValue(sensor * fieldCount + 17) = 1, "On", "Off") 'Zero follower

                ' Columns 14 to 27 receive raw, unformatted field values. SensorSetup hides these
                ' columns.
                row(14) = dr.GetValue(sensor * fieldCount + 18) 'Alarm Lo
                row(15) = dr.GetValue(sensor * fieldCount + 19) 'Alarm Hi

                row(16) = dr.GetValue(sensor * fieldCount + 20) 'STel Lo
                row(17) = dr.GetValue(sensor * fieldCount + 21) 'STel Hi

                row(18) = dr.GetValue(sensor * fieldCount + 22) 'Twa Lo
                row(19) = dr.GetValue(sensor * fieldCount + 23) 'Twa Hi

                row(20) = dr.GetValue(sensor * fieldCount + 24) 'Cal Lo
                row(21) = dr.GetValue(sensor * fieldCount + 25) 'Cal Hi

                row(22) = dr.GetValue(sensor * fieldCount + 1) 'FUll scale
                row(23) = dr.GetValue(sensor * fieldCount + 2) 'Point
                row(24) = dr.GetValue(sensor * fieldCount + 3) 'Digit
                row(25) = dr.GetValue(sensor * fieldCount + 4) 'Unit

                row(26) = dr.GetValue(sensor * fieldCount + 12) 'Type
                row(27) = dr.GetValue(sensor * fieldCount + 0) 'GASNAME

                ' Rows are added in sensor order, so row index = sensor index. The later checks by
                ' row number depend on this.
                dgvSensor.Rows.Add(row)
            Next
            dr.Close()
            cmbSensor.Visible = False
            ' Column 0 and the CAL_DATE and BUMP_DATE cells get the header background and are
            ' marked read-only. The first two rows also get this treatment for the STEL and TWA
            ' cells.
            For i As Integer = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(i).Cells(0).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                dgvSensor.Rows(i).Cells(8).ReadOnly = True
                dgvSensor.Rows(i).Cells(8).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                If i < 2 Then
                    dgvSensor.Rows(i).Cells(4).ReadOnly = True
                    dgvSensor.Rows(i).Cells(4).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                    dgvSensor.Rows(i).Cells(5).ReadOnly = True
                    dgvSensor.Rows(i).Cells(5).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
                End If
                dgvSensor.Rows(i).Cells(9).ReadOnly = True
                dgvSensor.Rows(i).Cells(9).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor
            Next

            ' If the second sensor is O2, only its zero follower cell (column 13) is shaded. The
            ' loop runs exactly once.
            If dgvSensor.Item("GASNAME", 1).Value = "O2" Then

                For i As Integer = 13 To 13
                    dgvSensor.Rows(1).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                Next
            End If

            ' If the third sensor is "H2_CO-H2", its Warning through TWA cells (columns 1 to 5)
            ' are shaded.
            If dgvSensor.Item("GASNAME", 2).Value = "H2_CO-H2" Then

                For i As Integer = 1 To 5
                    dgvSensor.Rows(2).Cells(i).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor

                Next
            End If
        Catch ex As System.Exception
            ' Errors in the query or the row building are logged and reported like in
            ' initTableData, and rows added before the failure stay in the grid.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            Dim msg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If cn IsNot Nothing Then
                cn.Disconnect()
                cn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Prepares dgvSensor as a read-only grid with fixed rows and fixed column sizes, and gives it
    ''' 28 named columns. The column indexes must match the row array built in initSensor.
    ''' </summary>
    Private Sub SensorSetup()
        With dgvSensor

            .AllowUserToResizeRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False

            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .ReadOnly = True

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize

            ' Each row is 8 pixels taller than the header height that AutoSize has just set.
            .RowTemplate.Height = CInt(.ColumnHeadersHeight + 8)

            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Only column 0 and columns 6 to 13 get localized header text here.
            .ColumnCount = 28
            .Columns(0).Name = "SensorFullName"
            .Columns(0).HeaderText = g_ClsAppMessage.GetMessage("String536")
            .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns(0).ReadOnly = True
            .Columns(1).Name = "Warning"
            .Columns(2).Name = "Alarm"
            .Columns(3).Name = "AlarmH"
            .Columns(4).Name = "STEL"
            .Columns(5).Name = "TWA"
            .Columns(6).Name = "CAL_GROUP"
            .Columns(6).HeaderText = g_ClsAppMessage.GetMessage("String528")
            .Columns(7).Name = "AUTO_CAL"
            .Columns(7).HeaderText = g_ClsAppMessage.GetMessage("String529")
            .Columns(8).Name = "CAL_DATE"
            .Columns(8).HeaderText = g_ClsAppMessage.GetMessage("String530")
            .Columns(9).Name = "BUMP_DATE"
            .Columns(9).HeaderText = g_ClsAppMessage.GetMessage("String531")
            .Columns(10).Name = "SENSOR_DATE"
            .Columns(10).HeaderText = g_ClsAppMessage.GetMessage("String532")
            .Columns(11).Name = "MAINTE_DATE"
            .Columns(11).HeaderText = g_ClsAppMessage.GetMessage("String533")
            .Columns(12).Name = "ZERO_SUPPRESS"
            .Columns(12).HeaderText = g_ClsAppMessage.GetMessage("String534")
            .Columns(13).Name = "ZERO_FOLLOWER"
            .Columns(13).HeaderText = g_ClsAppMessage.GetMessage("String535")
            .Columns(14).Name = "ALARM_LO"
            .Columns(15).Name = "ALARM_HI"
            .Columns(16).Name = "STEL_LO"
            .Columns(17).Name = "STEL_HI"
            .Columns(18).Name = "TWA_LO"
            .Columns(19).Name = "TWA_HI"
            .Columns(20).Name = "CAL_LO"
            .Columns(21).Name = "CAL_HI"

            .Columns(22).Name = "FULL_SCALE"
            .Columns(23).Name = "POINT"
            .Columns(24).Name = "DIGIT"
            .Columns(25).Name = "UNIT"
            .Columns(26).Name = "SENSOR_TYPE"
            .Columns(27).Name = "GASNAME"

            ' Columns 14 to 27 hold raw values and are never shown.
            For i As Integer = 14 To .Columns.Count - 1
                .Columns(i).Visible = False
            Next

            ' MAINTE_DATE stays visible only when cmbDestination is at index 0 or 3.
            If cmbDestination.SelectedIndex <> 0 And cmbDestination.SelectedIndex <> 3 Then
                .Columns(11).Visible = False
            End If

            ' Sorting is turned off on every column, which keeps the rows in sensor order. The
            ' code that refers to a sensor by row index relies on this.
            For idx As Integer = 0 To .ColumnCount - 1
                .Columns(idx).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End With
    End Sub

#End Region

End Class
