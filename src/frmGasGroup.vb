' Lets the operator choose which gas columns of the shared table dtbGasGroup take part in a bump
' or calibration run, and which solenoid inlet (GAS1, GAS2 or GAS3) feeds each gas. Load scans the
' cradles to set the run type and the largest solenoid count, reorders columns of dtbGasGroup,
' copies the table into dgvGasGroup, and then creates one check box, combo box and label per grid
' column, named "chk", "chkGas" and "chg" plus the column index. Paint and the change handlers
' find those controls again by name; m_doNot stops a handler that changes another control from
' re-entering itself. OK stores each chosen solenoid in M_STDGAS, rewrites the captions of
' dtbGasGroup with a "GASn=" prefix (or blanks unchecked ones) for the caller to read, then calls
' setSolenoidGas. Closing removes the dynamic combo boxes and check boxes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data
Imports DockingE2.General

Public Class frmGasGroup
    ''' <summary>
    ''' Run type taken from the cradles in Load: 1 when a device is in BumpStandby, 0 when in
    ''' CalibrationStandby, with the last matching device deciding. btnOK uses it to pick the
    ''' confirmation message and to filter devices.
    ''' </summary>
    Private m_type As Short
    ''' <summary>
    ''' Re-entry guard: it is True while a handler sets other controls itself, so the change events
    ''' that this raises return at once.
    ''' </summary>
    Private m_doNot As Boolean
    ''' <summary>
    ''' Largest SolenoidCount among cradles in either standby state. For example, counts 2 and 3
    ''' give 3, so initCheckBox offers both GAS2 and GAS3.
    ''' </summary>
    Private m_maxSolenoidCount As Integer = 0

#Region " Form Events Area "
    Private Sub frmGasGroup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Removes the combo boxes and check boxes that initCheckBox added to Me.Controls.
        tmpclr()

    End Sub
    ''' <summary>
    ''' Order matters: the columns of dtbGasGroup are reordered before initGrid copies them, and
    ''' initCheckBox needs the grid columns that initGrid creates to size and place its controls.
    ''' </summary>
    Private Sub frmGasGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' *** Change column order, move H2S before CO2
        ' *** Fill the grid.
        ' *** Columns checkbox location and Caption

        Try

            Dim objDeviceA As BaseCradle
            Dim objDevice As BaseDevice
            Dim rowA As DataRow = Nothing
            Dim strTmp As String = ""

            For Each objDeviceA In g_Cradles
                objDevice = objDeviceA.Device
                If objDevice IsNot Nothing Then
                    With objDevice
                        If .Status = BaseDevice.EnumStatus.BumpStandby Then
                            m_type = 1
                            ' Only devices in one of the two standby states count toward the
                            ' solenoid maximum.
                            If .Cradle.SolenoidCount > m_maxSolenoidCount Then
                                m_maxSolenoidCount = .Cradle.SolenoidCount  'checks the greatest solenoid count
                            End If
                        ElseIf .Status = BaseDevice.EnumStatus.CalibrationStandby Then
                            m_type = 0
                            If .Cradle.SolenoidCount > m_maxSolenoidCount Then
                                m_maxSolenoidCount = .Cradle.SolenoidCount  'checks the greatest solenoid count
                            End If
                        End If
                    End With
                End If
            Next

            Dim i As Integer, j As Integer, z As Integer, int1 As Integer

            ' The loop finds the first caption containing "STD=" (the standard gas column) and
            ' keeps its caption in strTmp. If no caption matches, i ends at Columns.Count.
            For i = 1 To dtbGasGroup.Columns.Count - 1
                If InStr(dtbGasGroup.Columns(i).Caption, "STD=", CompareMethod.Binary) > 0 Then   'get the standard gas (ex. N2(0))
                    strTmp = dtbGasGroup.Columns(i).Caption
                    Exit For
                End If
            Next
            ' Example: with the standard gas at index 2, int1 is 3, the slot that a gas gets moved
            ' into.
            int1 = i + 1    'save first element after standard gas (ex. H2S)

            '*******Change column order, move H2S before CO2 **********
            For i = 2 To dtbGasGroup.Columns.Count - 1
                If InStr(dtbGasGroup.Columns(i).Caption, "H2S", CompareMethod.Binary) Then
                    Dim objTmp As Object
                    Dim strCaption As String
                    ' The extra column gives the right shift somewhere to put the last column. It
                    ' is removed again below, so the column count is unchanged.
                    dtbGasGroup.Columns.Add()
                    For j = dtbGasGroup.Columns.Count - 1 To int1 + 1 Step -1
                        For z = 0 To dtbGasGroup.Rows.Count - 1
                            rowA = dtbGasGroup.Rows(z)
                            objTmp = rowA(j)
                            rowA(j) = rowA(j - 1)
                            rowA(j - 1) = objTmp
                        Next
                        dtbGasGroup.Columns(j).Caption = dtbGasGroup.Columns(j - 1).Caption
                    Next
                    ' After the shift, the H2S data sits one place further right, so i follows it.
                    i = i + 1
                    For z = 0 To dtbGasGroup.Rows.Count - 1
                        rowA = dtbGasGroup.Rows(z)
                        objTmp = rowA(int1)
                        rowA(int1) = rowA(i)
                        rowA(i) = objTmp
                    Next
                    strCaption = dtbGasGroup.Columns(int1).Caption
                    dtbGasGroup.Columns(int1).Caption = dtbGasGroup.Columns(i).Caption
                    dtbGasGroup.Columns(i).Caption = strCaption
                    ' Removes the column that the swap emptied, which leaves the same number of
                    ' columns as before.
                    dtbGasGroup.Columns.RemoveAt(i)
                End If
            Next

            ' The same move is applied to CO2 only when the standard gas is N2(0). CO2 then lands
            ' at int1, right after the standard gas, and pushes an H2S moved there above one place
            ' right. chkbx_CheckedChanged relies on this adjacency.
            If InStr(strTmp, "N2(0)", CompareMethod.Binary) Then
                For i = 2 To dtbGasGroup.Columns.Count - 1
                    If InStr(dtbGasGroup.Columns(i).Caption, "CO2", CompareMethod.Binary) Then
                        Dim objTmp As Object
                        Dim strCaption As String
                        dtbGasGroup.Columns.Add()
                        For j = dtbGasGroup.Columns.Count - 1 To int1 + 1 Step -1
                            For z = 0 To dtbGasGroup.Rows.Count - 1
                                rowA = dtbGasGroup.Rows(z)
                                objTmp = rowA(j)
                                rowA(j) = rowA(j - 1)
                                rowA(j - 1) = objTmp
                            Next
                            dtbGasGroup.Columns(j).Caption = dtbGasGroup.Columns(j - 1).Caption
                        Next
                        i = i + 1
                        For z = 0 To dtbGasGroup.Rows.Count - 1
                            rowA = dtbGasGroup.Rows(z)
                            objTmp = rowA(int1)
                            rowA(int1) = rowA(i)
                            rowA(i) = objTmp
                        Next
                        strCaption = dtbGasGroup.Columns(int1).Caption
                        dtbGasGroup.Columns(int1).Caption = dtbGasGroup.Columns(i).Caption
                        dtbGasGroup.Columns(i).Caption = strCaption
                        dtbGasGroup.Columns.RemoveAt(i)
                    End If
                Next
            End If

            '*******Fill the grid. **********
            initGrid()

            '*******Columns checkbox location and Caption **********
            initCheckBox()

            ' InStr returns a position, so Or-ing the two results is nonzero when either CH4 or
            ' i-C4H10 is found, and "ppm" must also appear. Grid and table indexes line up because
            ' initGrid makes one grid column per table column.
            For i = 1 To dgvGasGroup.Columns.Count - 1
                If (InStr(dtbGasGroup.Columns(i).Caption, "CH4", CompareMethod.Binary) Or InStr(dtbGasGroup.Columns(i).Caption, "i-C4H10", CompareMethod.Binary)) <> 0 And InStr(dtbGasGroup.Columns(i).Caption, "ppm", CompareMethod.Binary) <> 0 Then
                    grpSHZero.Text = dtbGasGroup.Columns(i).Caption & " Zero"
                    grpSHSpan.Text = dtbGasGroup.Columns(i).Caption & " Span"
                    ' A value of -1 means no wet/dry choice applies. When a matching column exists
                    ' it is reset to 0 (wet) to match the radio buttons set here.
                    If g_SHisDryGasZero = -1 Then
                        g_SHisDryGasZero = 0
                    End If
                    rdoWetZero.Checked = True

                    If g_SHisDryGasSpan = -1 Then
                        g_SHisDryGasSpan = 0
                    End If
                    rdoWetSpan.Checked = True
                    Exit For
                End If
            Next

            ' No match leaves i at Columns.Count, so the wet/dry groups are hidden and both flags
            ' are set to -1.
            If i > dgvGasGroup.Columns.Count - 1 Then
                g_SHisDryGasZero = -1
                grpSHZero.Visible = False

                g_SHisDryGasSpan = -1
                grpSHSpan.Visible = False
            End If
        Catch ex As Exception
            ' Any failure during setup is only logged, so the form still opens with whatever was
            ' built so far.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region " Form Controls Events Area "

    Private Sub frmGasGroup_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        '  位置會變，所以偵測
        Dim pTheLocation As New Point
        ' Column widths change with Fill sizing, so every paint recomputes positions from the
        ' current widths. Width and height start at 50 by 15, and the width is then replaced per
        ' column.
        Dim pTheSize As New Size
        Dim lblA As Label
        Dim comA As ComboBox
        Dim chkA As CheckBox

        Dim i As Short, j As Short

        pTheSize.Width = 50
        pTheSize.Height = 15

        Try
            'Columns CheckBox location
            For i = 1 To dgvGasGroup.Columns.Count - 1
                pTheSize.Width = dgvGasGroup.Columns(i).Width
                comA = CType(Me.Controls.Item("chkGas" & CStr(i)), ComboBox)
                pTheLocation.X = dgvGasGroup.Left
                For j = 0 To i - 1
                    ' Summing the widths of columns 0 to i-1 onto the grid's left edge gives the
                    ' left edge of column i.
                    pTheLocation.X += dgvGasGroup.Columns(j).Width
                Next

                ' The combo box sits two combo heights above the grid top and is as wide as its
                ' column.
                pTheLocation.Y = dgvGasGroup.Top - (comA.Height * 2)
                comA.Location = pTheLocation
                comA.Size = pTheSize

                lblA = CType(Me.Controls.Item("chg" & CStr(i)), Label)
                ' Column 1's label has no name (see initCheckBox), so this lookup returns Nothing
                ' there and the label is skipped.
                If lblA IsNot Nothing Then
                    ' Moving left by half a column width centres the column-wide label on the
                    ' border between columns i-1 and i. Example: width 80 at left edge 300 puts
                    ' the label at 260 to 340.
                    pTheLocation.X = CInt(pTheLocation.X - ((dgvGasGroup.Columns(i).Width) / 2))
                    pTheLocation.Y = dgvGasGroup.Top - (lblA.Height)
                    lblA.Size = pTheSize
                    lblA.Location = pTheLocation
                End If

                chkA = CType(Me.Controls.Item("chk" & CStr(i)), CheckBox)
                pTheLocation.X = dgvGasGroup.Left
                For j = 0 To i - 1
                    pTheLocation.X += dgvGasGroup.Columns(j).Width
                Next

                ' The check box goes at the column centre less 5 pixels, 17 pixels above the grid.
                pTheLocation.X = CInt(pTheLocation.X + (dgvGasGroup.Columns(i).Width / 2) - 5)
                pTheLocation.Y = dgvGasGroup.Top - 17

                chkA.Location = pTheLocation

            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Only the wet-zero button's change is handled, and the flag is read from the dry button: 1
    ''' means dry, 0 means wet.
    ''' </summary>
    Private Sub rdoWet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoWetZero.CheckedChanged
        If rdoDryZero.Checked = True Then
            g_SHisDryGasZero = 1
        Else
            g_SHisDryGasZero = 0
        End If
    End Sub
    Private Sub rdoWetSpan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoWetSpan.CheckedChanged
        ' Same rule for span: 1 when dry span is checked, otherwise 0.
        If rdoDrySpan.Checked = True Then
            g_SHisDryGasSpan = 1
        Else
            g_SHisDryGasSpan = 0
        End If
    End Sub
    ''' <summary>
    ''' Attached by initCheckBox to every non-standard combo box. Its Tag holds the grid column
    ''' index, and the members of sender are resolved late because it is typed Object.
    ''' </summary>
    Private Sub lblgas_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim intRow As Integer
        Dim intColumn As Integer
        Dim i As Short
        Dim j As Integer
        Dim objDeviceA As BaseDevice = Nothing

        intColumn = (sender.tag)  ' get column index
        j = (sender.SelectedIndex)   ' get gas selected index for gas1~3

        ' Setting sender.Text below raises this event again, and the guard makes that nested call
        ' return.
        If m_doNot Then Return
        Try
            m_doNot = True
            Dim chkA As CheckBox, chgA As Label, strTmp As String, comA As ComboBox
            chkA = CType(Me.Controls.Item("chk" & sender.tag), CheckBox)
            ' Finds the first grid row with a non-blank serial cell and starts the device scan
            ' there.
            For i = 0 To dgvGasGroup.Rows.Count - 1 ' get row index
                If Trim(dgvGasGroup(0, i).Value) <> "" Then
                    intRow = i
                    Exit For
                End If
            Next
            For i = CShort(intRow) To dgvGasGroup.Rows.Count - 1 ' cheq to be null or not a device instance
                ' Only rows with a value in this gas column are checked. The first 20 characters
                ' of the serial cell are the key for DeviceBySerialNo, as in initGrid.
                If dgvGasGroup(intColumn, i).Value IsNot System.DBNull.Value AndAlso Trim(dgvGasGroup(intColumn, i).Value) <> "" Then
                    Dim snmA As String = Mid(CStr(dgvGasGroup(0, i).Value), 1, 20)
                    objDeviceA = g_Cradles.DeviceBySerialNo(snmA)
                    If objDeviceA IsNot Nothing Then
                        ' If any such device's cradle does not have exactly 3 solenoids, the
                        ' choice is forced back to GAS2.
                        If objDeviceA.Cradle.SolenoidCount <> 3 Then
                            sender.Text = "GAS2"
                            Exit For
                        End If
                    End If
                End If
            Next

            ' Walks the columns left to right, starting from the GAS1 column's text and carrying
            ' the text of the last checked column. A checked column gets "Change X" when its gas
            ' equals the carried one. Example: GAS1, then checked GAS2, then checked GAS2 gives
            ' labels "→" and "Change GAS2".
            strTmp = Me.Controls.Item("chkGas1").Text
            For i = 2 To dgvGasGroup.Columns.Count - 1
                chgA = CType(Me.Controls.Item("chg" & CStr(i)), Label)
                If chgA IsNot Nothing Then
                    comA = CType(Me.Controls.Item("chkGas" & CStr(i)), ComboBox)
                    chkA = CType(Me.Controls.Item("chk" & CStr(i)), CheckBox)
                    If chkA.Checked = True AndAlso strTmp = comA.Text Then
                        chgA.Text = "Change " & strTmp
                    Else
                        chgA.Text = "→"
                    End If
                    If chkA.Checked = True Then
                        strTmp = comA.Text
                    End If
                End If
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Cleared in Finally so that a logged exception cannot leave every later change
            ' ignored.
            m_doNot = False
        End Try
    End Sub

    ' *******Fill the grid. **********
    Private Sub initGrid()

        ' Rebuilds dgvGasGroup from dtbGasGroup: column 0 holds serials, and each later grid
        ' column is named by its table caption with a blank header. It then fills the standard gas
        ' cell of each device row with the sensors that match the reference rows.
        Dim objDevice As BaseDevice = Nothing
        Dim rowA As DataRow
        Dim i As Short
        Dim j As Short
        Dim intIndex As Integer
        Dim intRowIndex As Integer
        Dim dgvA As DataGridView

        Try
            dgvA = dgvGasGroup
            With dgvA
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False

                .ColumnHeadersVisible = True
                .RowHeadersVisible = False

                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                .Columns.Clear()

                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ColumnCount = 1

                .Columns(0).Name = "Unit SerialNo"
                .Columns(0).HeaderText = "Unit SerialNo (Inlet Count)"
                .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(0).DefaultCellStyle.BackColor = .RowHeadersDefaultCellStyle.BackColor
                .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
                .Rows.Clear()

                rowA = Nothing

                For j = 1 To dtbGasGroup.Columns.Count - 1
                    ' The grid column Name is the table caption; initCheckBox and
                    ' chkbx_CheckedChanged later match on it.
                    .Columns.Add(dtbGasGroup.Columns(j).Caption, "")
                    .Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                For i = 0 To dtbGasGroup.Rows.Count - 1
                    rowA = dtbGasGroup.Rows(i)

                    .Rows.Add()
                    dgvA.Item(0, dgvGasGroup.Rows.Count - 1).Value = rowA(0)

                    For j = 1 To dtbGasGroup.Columns.Count - 1
                        .Columns(dgvGasGroup.ColumnCount - 1).SortMode = DataGridViewColumnSortMode.NotSortable
                        dgvA.Item(j, i).Value = rowA(j)
                    Next
                    ' The first g_MixCnt rows are shaded like the row headers, which sets them
                    ' apart from the device rows below.
                    If i < g_MixCnt Then dgvA.Rows(dgvGasGroup.Rows.Count - 1).DefaultCellStyle.BackColor = dgvA.RowHeadersDefaultCellStyle.BackColor
                Next

                dgvA.Refresh()
            End With

            Dim intCnt As Integer
            intIndex = 0
            ' Finds the standard gas column by the "STD=" text in its name.
            For j = 1 To dgvGasGroup.Columns.Count - 1
                If InStr(dgvGasGroup.Columns(j).Name, "STD=", CompareMethod.Binary) Then
                    intIndex = j
                    Exit For
                End If
            Next
            intCnt = g_MixCnt
            ' With no mix rows, row 0's standard cell is blanked to " " and row 0 is then used as
            ' the only reference row.
            If intCnt = 0 Then
                dgvGasGroup.Item(intIndex, 0).Value = " "
                intCnt = 1
            End If
            Dim strTmp As String = ""
            Dim OldName As String = ""
            ' For each device row from intCnt down, the cell gets "=" before the first matched
            ' sensor name and "+" before each later one. Example: matches CH4 and CO append
            ' "=CH4+CO" to the cell's existing value.
            For j = intCnt To dgvGasGroup.Rows.Count - 1
                strTmp = "="
                OldName = Mid(CStr(dgvGasGroup.Item(0, j).Value), 1, 20)
                objDevice = g_Cradles.DeviceBySerialNo(OldName)
                If objDevice IsNot Nothing Then
                    For intRowIndex = 0 To objDevice.SensorCmdCount - 1
                        With objDevice.GasCombination
                            If .Read.Sensor(intRowIndex) > 0 Then            'find out the sensor exist in the file
                                ' For this cradle model, a CO2 sensor on a one-solenoid cradle is
                                ' left out of the listing.
                                If objDevice.Cradle.Model = "SDM-3R" Then
                                    If objDevice.Name.Read.Data(intRowIndex) = "CO2" AndAlso objDevice.Cradle.SolenoidCount = 1 Then
                                        Continue For
                                    End If
                                End If
                                ' For this device model, sensors for which isEnableHC is False are
                                ' left out.
                                If objDevice.Model = "GX-2012" AndAlso Not isEnableHC(intRowIndex, objDevice) Then
                                    Continue For
                                End If
                                Dim i1 As Integer
                                For i1 = 0 To intCnt - 1   ' row index
                                    ' Each reference row's standard cell is compared, skipping
                                    ' DBNull and the "---(---)" placeholder. The gas string built
                                    ' from name, unit, density value and decimal point must match
                                    ' by IsSameGas. Only the first matching row counts.
                                    If dgvGasGroup.Item(intIndex, i1).Value IsNot System.DBNull.Value AndAlso dgvGasGroup.Item(intIndex, i1).Value <> "---(---)" Then
                                        If IsSameGas(CStr(dgvGasGroup.Item(intIndex, i1).Value), g_ClsOther.GasNameAndUnitStr(Trim(objDevice.Name.Read.Data(intRowIndex)), g_ClsOther.CodeUnitStr(objDevice.Unit.Read.Data(intRowIndex)), objDevice.AutoCALDensity.Read.SensorValue(intRowIndex), objDevice.Point.Read.Point(intRowIndex))) Then
                                            dgvGasGroup.Item(intIndex, j).Value = dgvGasGroup.Item(intIndex, j).Value & strTmp & Trim(objDevice.Name.Read.Data(intRowIndex))
                                            strTmp = "+"
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End With
                    Next
                End If
            Next

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    ' *******Columns checkbox location and Caption **********
    Private Sub initCheckBox()
        ' For each grid column i from 1 it creates check box "chk"+i (checked, centred above the
        ' column), combo box "chkGas"+i (Tag = i) and a label. b1 becomes True after the first
        ' column whose combo shows GAS2. There is no Catch, so errors reach Load's handler, while
        ' Finally still disconnects.
        Dim b1 As Boolean = False
        Dim i As Short
        Dim strTmp As String = ""
        Dim pTheLocation As New Point
        Dim pTheSize As New Size
        Dim lblA As Label
        Dim comA As ComboBox
        Dim chkA As CheckBox
        Dim j As Short
        Dim comboA As OleDbCon = Nothing

        pTheSize.Width = 50
        pTheSize.Height = 15
        Try
            comboA = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)

            For i = 1 To dgvGasGroup.Columns.Count - 1
                chkA = New CheckBox()
                comA = New ComboBox()

                pTheLocation.X = dgvGasGroup.Left
                For j = 0 To i - 1
                    pTheLocation.X += dgvGasGroup.Columns(j).Width
                Next

                chkA.AutoSize = True
                chkA.Text = ""
                chkA.Checked = True

                pTheLocation.X = CInt(pTheLocation.X + (dgvGasGroup.Columns(i).Width / 2) - 5)
                pTheLocation.Y = dgvGasGroup.Top - 17

                chkA.Location = pTheLocation
                chkA.TextAlign = ContentAlignment.MiddleCenter

                chkA.Name = "chk" & CStr(i)
                AddHandler chkA.CheckedChanged, AddressOf chkbx_CheckedChanged
                Me.Controls.Add(chkA)

                pTheSize.Width = dgvGasGroup.Columns(i).Width
                comA.Size = pTheSize

                pTheLocation.X = dgvGasGroup.Left
                For j = 0 To i - 1
                    pTheLocation.X += dgvGasGroup.Columns(j).Width
                Next

                pTheLocation.Y = dgvGasGroup.Top - (comA.Height * 2)

                comA.Location = pTheLocation
                comA.AutoSize = False

                comA.DropDownStyle = ComboBoxStyle.DropDownList
                comA.Name = "chkGas" & CStr(i)
                comA.Tag = i

                ' Non-standard columns offer GAS2 when some cradle has more than one solenoid and
                ' GAS3 when more than two. The initial choice comes from M_STDGAS: a stored 3
                ' gives GAS3, while any other value or no row gives GAS2.
                If InStr(dtbGasGroup.Columns(i).Caption, "STD=", CompareMethod.Binary) = 0 Then
                    If m_maxSolenoidCount > 1 Then
                        comA.Items.Add("GAS2")
                    End If
                    If m_maxSolenoidCount > 2 Then
                        comA.Items.Add("GAS3")
                    End If

                    ' Val2SqlStr turns the caption into the SQL literal used in the WHERE clause.
                    strTmp = "SELECT SOLENOID FROM M_STDGAS" & " WHERE GAS = " & comboA.Val2SqlStr(dtbGasGroup.Columns(i).Caption)
                    Dim m As Object

                    m = comboA.SelectSqlScalar(strTmp)

                    If m Is DBNull.Value OrElse m = Nothing Then
                        comA.Text = "GAS2"
                    Else
                        If m <> 3 Then
                            comA.Text = "GAS2"
                        Else
                            comA.Text = "GAS3"
                        End If

                    End If
                    AddHandler comA.SelectedIndexChanged, AddressOf lblgas_SelectedIndexChanged

                    Dim blnA As Boolean = False
                    Dim blnB As Boolean = False
                    Dim blnC As Boolean = False
                    ElemNumbers(blnA, blnB, blnC)
                    If (dgvGasGroup.Columns.Count = 3) And blnB = True And blnA = False And blnC = False Then
                        chkA.Checked = True
                    Else
                        chkA.Checked = True
                    End If

                Else
                    comA.Items.Add("GAS1")
                    comA.Text = "GAS1"
                    If g_MixCnt = 0 Then
                        dgvGasGroup.Columns(i).Visible = False
                        comA.Visible = False
                        chkA.Checked = False
                        chkA.Enabled = False
                        chkA.Visible = False
                    End If
                End If
                Me.Controls.Add(comA)

                lblA = New Label
                ' A GAS2 column that follows an earlier GAS2 column gets a red "Change GAS2"
                ' label. Other columns from 2 on get a red "->" label that is visible only when
                ' the check box is. Column 1's label, unless it follows a GAS2 column, is added
                ' unnamed and empty.
                If comA.Text = "GAS2" AndAlso b1 = True Then
                    lblA.Size = pTheSize

                    ' pTheLocation.X is still the column's left edge from the combo placement, so
                    ' subtracting half the width centres the label on the border with the previous
                    ' column, as in Paint.
                    pTheLocation.X = CInt(pTheLocation.X - ((dgvGasGroup.Columns(i).Width) / 2))

                    pTheLocation.Y = dgvGasGroup.Top - lblA.Height
                    lblA.Location = pTheLocation
                    lblA.AutoSize = False
                    lblA.TextAlign = ContentAlignment.MiddleCenter

                    lblA.Name = "chg" & CStr(i)
                    lblA.Text = "Change GAS2"
                    lblA.ForeColor = System.Drawing.Color.Red

                ElseIf i > 1 Then
                    lblA.Size = pTheSize

                    pTheLocation.X = CInt(pTheLocation.X - ((dgvGasGroup.Columns(i).Width) / 2))

                    pTheLocation.Y = dgvGasGroup.Top - lblA.Height
                    lblA.Location = pTheLocation
                    lblA.AutoSize = False
                    lblA.TextAlign = ContentAlignment.MiddleCenter

                    lblA.Name = "chg" & CStr(i)
                    lblA.Text = "->"
                    lblA.ForeColor = System.Drawing.Color.Red

                    lblA.Visible = chkA.Visible

                End If
                Me.Controls.Add(lblA)

                If comA.Text = "GAS2" Then
                    b1 = True
                End If
            Next
        Finally
            If comboA IsNot Nothing Then comboA.Disconnect()
        End Try

    End Sub

#End Region

    Private Sub chkbx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The index is taken from the check box name. Example: "chk12" gives 12.
        Dim intA As Integer = CInt(Mid(sender.Name, 4))
        Dim intB As Integer
        Dim chkA As CheckBox

        If m_doNot Then Return
        Try
            ' Without the guard, setting the neighbour's Checked would raise this handler for the
            ' neighbour and copy the state back.
            m_doNot = True
            ' A CO2 column's check state is copied to the column to its left, and an N2( column's
            ' state to the column to its right. Because Load moves CO2 right after an N2(0)
            ' standard, the standard gas and CO2 are included or excluded together.
            If InStr(dgvGasGroup.Columns(intA).Name, "CO2(") = 1 OrElse InStr(dgvGasGroup.Columns(intA).Name, "CO2(") > 0 Then
                intB = intA - 1
                chkA = CType(Me.Controls.Item("chk" & CStr(intB)), CheckBox)
                chkA.Checked = sender.Checked
            ElseIf InStr(dgvGasGroup.Columns(intA).Name, "N2(CO2 0ppm)") = 1 OrElse InStr(dgvGasGroup.Columns(intA).Name, "N2(") > 0 Then
                intB = intA + 1
                chkA = CType(Me.Controls.Item("chk" & CStr(intB)), CheckBox)
                chkA.Checked = sender.Checked
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        Finally
            m_doNot = False
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            ' Close raises FormClosing, which removes the dynamic controls before Dispose. Any
            ' error here is ignored.
            Me.Close()
            Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Removes each "chkGas" combo box and "chk" check box by name for columns 1 onward; the "chg"
    ''' labels stay in Me.Controls.
    ''' </summary>
    Private Sub tmpclr()
        Dim da As ComboBox
        Dim db As CheckBox
        Dim i As Integer
        Dim strTmp As String
        strTmp = ""

        For i = 1 To dgvGasGroup.Columns.Count - 1
            da = CType(Me.Controls.Item("chkGas" & CStr(i)), ComboBox)
            If da IsNot Nothing Then
                strTmp = da.Text
                Me.Controls.Remove(da)
            End If

            db = CType(Me.Controls.Item("chk" & CStr(i)), CheckBox)
            If db IsNot Nothing Then
                strTmp = db.Text
                Me.Controls.Remove(db)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires at least one checked column and records the choices in dtbGasGroup and M_STDGAS. It
    ''' asks for confirmation by run type and, on OK, restores the saved status of some devices
    ''' before closing. An exception is logged and leaves the form open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim strTitle As String
        Dim intDtbGasGridOrder As Short = 0
        Dim strTmp As String
        Dim objDevice As BaseDevice
        Dim objDeviceA As BaseCradle
        Dim i As Short, j As Short, k As Short, intTmp As Integer
        Dim intA As Integer

        Dim intZero As Short = -1
        Dim intScalar As Short = -1
        Dim intSpan As Short = -1
        Dim b1 As Boolean = False

        Dim comA As ComboBox
        Dim chkA As CheckBox

        Try
            For j = 1 To dgvGasGroup.Columns.Count - 1
                chkA = CType(Me.Controls.Item("chk" & CStr(j)), CheckBox)
                If chkA.Checked = True Then b1 = True
            Next
            ' With every column unchecked, a message is shown and nothing is saved.
            If b1 = False Then
                MsgBox(g_ClsAppMessage.GetMessage("Message119"))
                Return
            End If
            For j = 1 To dgvGasGroup.Columns.Count - 1
                ' If the CH4 or i-C4H10 ppm column is unchecked, the wet/dry flags go back to -1
                ' so that no choice is applied for it.
                If (InStr(dtbGasGroup.Columns(j).Caption, "CH4", CompareMethod.Binary) Or InStr(dtbGasGroup.Columns(j).Caption, "i-C4H10", CompareMethod.Binary)) <> 0 And InStr(dtbGasGroup.Columns(j).Caption, "ppm", CompareMethod.Binary) <> 0 Then

                    chkA = CType(Me.Controls.Item("chk" & CStr(j)), CheckBox)
                    If chkA.Checked = False Then
                        g_SHisDryGasZero = -1
                        g_SHisDryGasSpan = -1
                    End If

                    Exit For
                End If
            Next

            Dim comboA As OleDbCon = Nothing
            Dim strSql As String
            strSql = ""
            comboA = New OleDbCon(g_SysDataLocation, "<db-password>", 1000, 10)

            For i = 1 To dgvGasGroup.Columns.Count - 1
                chkA = CType(Me.Controls.Item("chk" & CStr(i)), CheckBox)
                If chkA.Checked = False Then
                    ' A blank caption marks an excluded column for whoever reads dtbGasGroup after
                    ' the dialog.
                    dtbGasGroup.Columns(i).Caption = ""
                    Continue For
                Else

                    If InStr(dtbGasGroup.Columns(i).Caption, "STD=", CompareMethod.Binary) = 0 Then
                        comA = CType(Me.Controls.Item("chkGas" & CStr(i)), ComboBox)

                        If InStr(dtbGasGroup.Columns(i).Caption, "GAS2=", CompareMethod.Binary) OrElse InStr(dtbGasGroup.Columns(i).Caption, "GAS3=", CompareMethod.Binary) Then
                            ' Strips the five-character "GAS2=" or "GAS3=" prefix that an earlier
                            ' OK wrote, so the bare gas name is the key. Example: "GAS3=CO(ppm)"
                            ' becomes "CO(ppm)".
                            dtbGasGroup.Columns(i).Caption = Mid(dtbGasGroup.Columns(i).Caption, 6)
                        End If

                        ' Any text other than GAS2 is stored as 3.
                        intTmp = IIf(comA.Text = "GAS2", 2, 3)

                        strTitle = dtbGasGroup.Columns(i).Caption
                        strSql = "UPDATE M_STDGAS" & " SET SOLENOID = "
                        strSql = strSql & comboA.Val2SqlStr(intTmp)
                        strSql = strSql & " WHERE GAS = " & comboA.Val2SqlStr(strTitle)

                        intA = comboA.ExecuteSql(strSql)
                        ' No row was updated, so this gas has no M_STDGAS row yet and one is
                        ' inserted with the chosen solenoid.
                        If intA = 0 Then     '表示資料庫中無此筆資料,必須新增一筆
                            strSql = "INSERT INTO M_STDGAS (GAS, SOLENOID) "
                            strSql = strSql & " VALUES ("
                            strSql = strSql & comboA.Val2SqlStr(strTitle) & ","
                            strSql = strSql & comboA.Val2SqlStr(intTmp)
                            strSql = strSql & " );"
                            comboA.ExecuteSql(strSql)
                        End If

                        ' Example: GAS2 chosen for "CO(ppm)" leaves the caption "GAS2=CO(ppm)".
                        ' Standard gas columns keep their caption.
                        dtbGasGroup.Columns(i).Caption = comA.Text & "=" & dtbGasGroup.Columns(i).Caption
                    End If
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, dtbGasGroup.Columns(i).Caption)
                End If

            Next

            If comboA IsNot Nothing Then comboA.Disconnect()
            ' All three arguments are still -1 here.
            setSolenoidGas(intZero, intScalar, intSpan)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Exit Sub
        End Try

        If m_type = 1 Then
            strTmp = g_ClsAppMessage.GetMessage("Message033")
        Else
            strTmp = g_ClsAppMessage.GetMessage("Message032")
        End If
        ' Choosing Cancel in the confirmation keeps the dialog open with the choices already
        ' saved.
        If MessageBox.Show(strTmp, Application.ProductName, _
            MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        ' Set before the device loop, so the dialog returns OK once it closes.
        DialogResult = Windows.Forms.DialogResult.OK
        For Each objDeviceA In g_Cradles
            objDevice = objDeviceA.Device
            If objDevice IsNot Nothing Then
                With objDevice
                    If ((m_type = 0) And (.Status = BaseDevice.EnumStatus.CalibrationStandby)) Or ((m_type = 1) And (.Status = BaseDevice.EnumStatus.BumpStandby)) Then
                        ' Devices in the standby state for this run type whose cradle is this
                        ' model, with CO2 as the first element and one solenoid, get their status
                        ' restored from the value held in intTmp.
                        If .Cradle.Model = "SDM-3R" AndAlso .elem1name = "CO2" AndAlso .Cradle.SolenoidCount = 1 Then
                            .Status = CType(.intTmp, BaseDevice.EnumStatus)
                        End If
                    End If
                End With
            End If
        Next

        Me.Close()
        Me.Dispose()
    End Sub

End Class
