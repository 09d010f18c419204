' Lets the user mark which gases in the current gas group are standard (STD) gases before a bump
' test or calibration of docked devices, and rebuilds dtbGasGroup from that choice. On load,
' BackGroundSetup picks the mode from the first standby device, calls getGasGroup to fill
' dtbGasGroup, and then initGrid lists each gas name with a check box. The boxes are pre-set from
' table M_STDGAS, or from the STD= column caption when that table is empty. On OK, BackGroundOk
' stores the checked count in g_MixCnt before setGasGroup runs, because setGasGroup reads it.
' setGasGroup then lays out the table, reports the gas1/gas2/gas3 column indexes and saves the
' choices. The methods share m_type, g_MixCnt, dtbGasGroup, N2Col and the grid, and initGrid
' expects dtbGasGroup to be filled already.
Imports DockingE2.General
Public Class frmGas1Select
    ''' <summary>
    ''' Mode flag: 1 when the first device found in a standby state is in BumpStandby, 0 when it is
    ''' in CalibrationStandby. It stays 0 when no device is in either state. It is passed to
    ''' getGasGroup and setGasGroup and read by isSTDGasName to choose which devices count.
    ''' </summary>
    Dim m_type As Short
    Dim mRow As Integer
    ''' <summary>
    ''' Reentrancy guard for dgvGas1Select_CellValueChanged, because that handler's own writes to
    ''' Check cells raise the same event again.
    ''' </summary>
    Private m_doNot As Boolean = False

    Private Sub frmGas1Select_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BackGroundSetup()
    End Sub
    ''' <summary>
    ''' Picks the mode, loads the gas group, checks whether M_STDGAS holds any rows, builds the grid
    ''' and then applies stored choices. Any exception is only logged, and the form keeps whatever
    ''' was built before it.
    ''' </summary>
    Friend Sub BackGroundSetup()

        Dim colCradle As BaseCradle
        Dim objDevice As BaseDevice

        Try
            'Earlier than <2014.07.11 > following assumption was not consider.
            '  1 solenoid asseccriment can no READ any thing from 2 solenoid cradle
            '   and 2 solenoid asseccriment can not read anything from 1 solenoid
            For Each colCradle In g_Cradles
                ' Only the first device in a standby state decides the mode, because Exit For
                ' stops there. With cradle 1 in BumpStandby and cradle 2 in CalibrationStandby,
                ' m_type is 1.
                objDevice = colCradle.Device
                If objDevice IsNot Nothing Then
                    If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                        m_type = 1
                        Exit For
                    ElseIf objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                        m_type = 0
                        Exit For
                    End If
                End If
            Next
            ' getGasGroup has to fill dtbGasGroup before initGrid reads its rows and captions.
            getGasGroup(m_type)

            ' True means M_STDGAS has no rows, so initGrid pre-checks gases from the STD= caption
            ' and the HC(%LEL) name instead of stored choices.
            Dim isSTD As Boolean = False        '<SDM_65 Serial : Support STD Gas><2016.03.03>
            Dim clsOleDB As OleDbCon = Nothing
            Dim sqlStr As String = ""
            Try
                clsOleDB = New OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
                sqlStr = "SELECT COUNT(*) FROM M_STDGAS "
                Dim check As Object = clsOleDB.SelectSqlScalar(sqlStr)
                ' A null, Nothing or zero count all count as an empty table. A count of 3 leaves
                ' isSTD False, so checkStdGas runs later.
                If check Is DBNull.Value OrElse check = Nothing OrElse check = 0 Then
                    isSTD = True
                End If
            Finally
                ' Disconnect runs even when the query throws. The exception then reaches the outer
                ' Catch, so initGrid is skipped.
                If Not clsOleDB Is Nothing Then clsOleDB.Disconnect()
            End Try

            initGrid(isSTD)

            '<SDM_65 Serial : Support STD Gas><If DB is blank for STD then auto pick><2016.03.03>
            If Not isSTD Then
                ' Stored per-gas choices are applied only when the table has rows, after the grid
                ' exists.
                checkStdGas()
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Builds a two-column grid (read-only gas text plus a check box) from the name rows of
    ''' dtbGasGroup. STD_Check tells it to pre-check gases from the STD= caption and HC(%LEL), and
    ''' gas and device rules can force a box on or off and lock it.
    ''' </summary>
    Private Sub initGrid(ByVal STD_Check As Boolean)
        Dim clntGrid As DataGridView
        Dim objDevice As BaseDevice = Nothing
        Dim column As DataGridViewCheckBoxColumn
        Dim colCradle As BaseCradle
        Dim colItem As DataRow = Nothing
        Dim colItem2 As DataRow = Nothing
        ' Set when any cradle holds a GX-2012, whatever its status. It turns on the lock for
        ' CH4(vol%) values above 5.
        Dim bHasGX2012_HighConc As Boolean = False

        Try
            clntGrid = Me.dgvGas1Select
            With clntGrid
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersVisible = True
                .RowHeadersVisible = False
                .ReadOnly = False
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns.Clear()
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' ColumnCount = 1 creates the single text column, named Gas below and made
                ' read-only, so only the Check column can be edited.
                .ColumnCount = 1
                .Columns(0).Name = "Gas"
                .Columns(0).CellTemplate.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Columns(0).ReadOnly = True
                .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
                ' EditOnEnter lets one click toggle a box.
                ' dgvGas1Select_CurrentCellDirtyStateChanged then commits the value at once.
                .EditMode = DataGridViewEditMode.EditOnEnter    '<Add><2013/11/01>
                .Rows.Clear()

                '<Next three row add to add select colume><2013/1/21>
                column = New DataGridViewCheckBoxColumn()
                column.HeaderText = "GAS1"
                .Columns.Add(column)
                ' Every other method finds the check box through the name "Check". The header
                ' still shows GAS1.
                .Columns(1).Name = "Check"
                .Columns(1).ReadOnly = False        '<Change from True to False><2013/9/30>

                'got DataRow which Shared Unit SerialNo
                Dim existedGasInfor As String = ""
                ' existedGasInfor collects the gas strings of standby devices in single-solenoid
                ' SDM-2009, SDM-03 or SDM-3R cradles. STDGasInfor is reset for each device, so "+"
                ' separates gases only within one device. The text is only ever searched with
                ' InStr.
                Dim STDGasInfor As String = ""
                For Each colCradle In g_Cradles
                    objDevice = colCradle.Device
                    If Not objDevice Is Nothing Then
                        ' This model test runs for every device before the status and cradle
                        ' tests.
                        If objDevice.Model = "GX-2012" Then bHasGX2012_HighConc = True  '<Add this line for software patch for HC><2016.09.11>
                        '<Change "OrElse" to "AndAlso" for fix the No GAS select problem><2016.02.17>
                        If (objDevice.Status = BaseDevice.EnumStatus.BumpStandby _
                            Or objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) AndAlso _
                            (objDevice.Cradle.Model = "SDM-2009" Or objDevice.Cradle.Model = "SDM-03" Or objDevice.Cradle.Model = "SDM-3R") AndAlso _
                            objDevice.Cradle.SolenoidCount = 1 Then
                            STDGasInfor = ""
                            Dim sensorCount As Integer = colCradle.Device.SensorCmdCount    'for pickup named and unit for CO2
                            For i As Integer = 0 To sensorCount - 1
                                ' A sensor counts when GasCombination is above 0 and
                                ' AutoCALDensity is 0 or more. setGasGroup and isSTDGasName use
                                ' the same test. The non-short-circuit And reads both values.
                                If objDevice.GasCombination.Read.Sensor(i) > 0 And objDevice.AutoCALDensity.Read.SensorValue(i) >= 0 Then
                                    '<2016.04.02 Add below condition for filter out SDM03 the logged CO2 gas>
                                    If objDevice.Cradle.Model = "SDM-3R" AndAlso objDevice.Name.Read.Data(i) = "CO2" AndAlso objDevice.Cradle.SolenoidCount = 1 Then
                                        'reserved for keep logged CO2 in DB
                                    Else
                                        ' The text comes from GasNameAndUnitStr, built from the
                                        ' trimmed name, unit text, calibration density and point.
                                        ' It matches the form of the gas names in dtbGasGroup,
                                        ' which the InStr test below relies on.
                                        existedGasInfor &= STDGasInfor & g_ClsOther.GasNameAndUnitStr(Trim(objDevice.Name.Read.Data(i)), g_ClsOther.CodeUnitStr(objDevice.Unit.Read.Data(i)), _
                                               objDevice.AutoCALDensity.Read.SensorValue(i), objDevice.Point.Read.Point(i))
                                        STDGasInfor = "+"
                                    End If
                                End If
                            Next i
                        End If
                    End If
                Next
                ' Columns from 1 onward are walked, since column 0 is "Unit SerialNo". Rows 0 to
                ' g_MixCnt - 1 are the name rows written by setGasGroup, and device rows below
                ' them hold counts. With g_MixCnt at 0, no rows are read and the grid stays empty.
                Dim j As Int16
                'Mark STD Gas
                For j = 1 To dtbGasGroup.Columns.Count - 1
                    For k As Short = 0 To g_MixCnt - 1      'one Solid  g_MixCnt <2014.07.22> one solenil means 1 row , or 2 solenoids means two rows
                        colItem = dtbGasGroup.Rows(k)   '<Change ">=" to ">" for avoid to run one more time ><Fixed bug of can't select 1,8,26,32 in STD item even 1,26 had been saved in DB><2016.05.06>
                        If Not colItem(j) Is DBNull.Value Then
                            If colItem(j) <> "" Then
                                ' STD_Add turns True when the name is already in the grid, so a
                                ' gas found in several columns or rows is listed only once.
                                Dim STD_Add As Boolean = False '<Fixed bug of can't select 1,8,26,32 in STD item even 1,26 had been saved in DB><2016.05.06>
                                'Mod for never can't load the painting out data have same chemical which selected as GAS1 GAS2 or GAS3 in SysConf.ini
                                For z As Integer = 0 To dgvGas1Select.Rows.Count - 1    '<Chnage rowCount-1 to dgvGas1Select.Rows.Count - 1>
                                    If dgvGas1Select(0, z).Value = colItem(j) Then
                                        STD_Add = True      '<Fixed bug of can't select 1,8,26,32 in STD item even 1,26 had been saved in DB><2016.05.06>
                                    End If
                                Next
                                If STD_Add = False Then '<Fixed bug of can't select 1,8,26,32 in STD item even 1,26 had been saved in DB><2016.05.06>
                                    ' The new row goes at the end, so Rows.Count - 1 addresses it
                                    ' in the lines below.
                                    clntGrid.Rows.Add()
                                    clntGrid(0, clntGrid.Rows.Count - 1).Value = colItem(j)
                                    ' setGasGroup captions column 1 "STD=...", so gases read from
                                    ' that column start checked when M_STDGAS is empty.
                                    If STD_Check AndAlso InStr(dtbGasGroup.Columns(j).Caption, "STD=") <> 0 Then    '<SDM_65 Serial : Support STD Gas><2016.03.03>
                                        clntGrid(1, clntGrid.Rows.Count - 1).Value = True
                                    End If
                                End If

                                ' A gas that a single-solenoid cradle is reporting right now is
                                ' forced checked and made read-only. The cell changed is the one
                                ' in the last grid row.
                                If InStr(existedGasInfor, colItem(j)) <> 0 Then
                                    clntGrid(1, clntGrid.Rows.Count - 1).Value = True       'True then select Uncheck;
                                    clntGrid(1, clntGrid.Rows.Count - 1).ReadOnly = True
                                End If
                            End If

                            ' InStr returns a position. The bitwise Or of the two positions is
                            ' nonzero when either name is found, and AndAlso turns the result into
                            ' a Boolean. A name holding CH4 or i-C4H10 together with ppm ends
                            ' unchecked and locked, overriding the checks set above.
                            If (InStr(colItem(j), "CH4") Or InStr(colItem(j), "i-C4H10")) AndAlso InStr(colItem(j), "ppm") Then
                                clntGrid(1, clntGrid.Rows.Count - 1).Value = False
                                clntGrid(1, clntGrid.Rows.Count - 1).ReadOnly = True
                            Else
                                '<SDM_65 Serial : Support STD Gas><2016.03.03>
                                If STD_Check Then
                                    Dim nameStr As String = ""
                                    Dim valueStr As Single
                                    ' PickupNumeric returns the gas name and its numeric value
                                    ' through the ByRef arguments.
                                    g_ClsOther.PickupNumeric(colItem(j), nameStr, valueStr)
                                    ' With an empty M_STDGAS, an HC(%LEL) gas starts checked.
                                    If nameStr = "HC(%LEL)" Then
                                        clntGrid(1, clntGrid.Rows.Count - 1).Value = True
                                    End If
                                End If

                            End If

                            '<Gas Group can not contain 2 same gas, and name can not find the CH4(vol%), if change GX-2012 Low conc measurment unit to [VOL%LEL]><Add this line for software patch for HC><2016.09.11>
                            'Gas Group can not contain 2 same gas, and need change default unit of GX-2012 low conc to vol%LEL
                            If bHasGX2012_HighConc Then
                                Dim nameStr As String = ""
                                Dim valueStr As Single
                                g_ClsOther.PickupNumeric(colItem(j), nameStr, valueStr)
                                ' A CH4(vol%) gas with value 50 is locked unchecked, while one
                                ' with value 5 is left alone.
                                If nameStr = "CH4(vol%)" AndAlso valueStr > 5 Then
                                    clntGrid(1, clntGrid.Rows.Count - 1).ReadOnly = True
                                    clntGrid(1, clntGrid.Rows.Count - 1).Value = False
                                End If
                            End If
                        End If
                    Next k
                Next j
                clntGrid = Nothing
            End With
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Cancel, then closes and disposes the form. Any exception here is ignored.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Me.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The three gas indexes are discarded here. They matter only to callers that use BackGroundOk
    ''' directly.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim gas1, gas2, gas3 As Int16
        BackGroundOk(gas1, gas2, gas3)
    End Sub
    ''' <summary>
    ''' The order matters: g_MixCnt is set first because setGasGroup sizes its name-row scan from
    ''' it. The mode is recomputed with the same first-match rule as BackGroundSetup. Choices are
    ''' saved only when gas1 is above 0, which means exactly one column is captioned STD=.
    ''' </summary>
    Friend Sub BackGroundOk(ByRef gas1 As Int16, ByRef gas2 As Int16, ByRef gas3 As Int16)
        Dim j As Integer
        Dim objCradle As BaseCradle
        Dim objDevice As BaseDevice
        ' One name row is created per checked grid row. With 2 boxes checked, g_MixCnt is 2 and
        ' rows 0 and 1 will hold the STD gas names.
        g_MixCnt = 0
        For j = 0 To dgvGas1Select.Rows.Count - 1
            If dgvGas1Select.Rows(j).Cells("Check").Value = True Then
                g_MixCnt += 1
            End If
        Next
        For Each objCradle In g_Cradles
            objDevice = objCradle.Device
            If Not objDevice Is Nothing Then
                If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                    m_type = 1
                    Exit For
                ElseIf objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                    m_type = 0
                    Exit For
                End If
            End If
        Next
        setGasGroup(m_type, gas1, gas2, gas3)
        '<SDM_65 Serial : Support STD Gas><save STD gas info for future check usage><2016.03.03>
        If gas1 > 0 Then
            saveStdGas()
        End If
        ' OK is returned even if setGasGroup only logged an error. An exception from saveStdGas
        ' leaves this method before this line.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds dtbGasGroup with this layout: column 0 "Unit SerialNo", column 1 the STD gases, and
    ''' one column per unchecked gas. The rows are one per checked gas (serial " "), unchecked names
    ''' in row 0, then one row per device with per-column match counts. A reorder step and a scan
    ''' that sets the gas indexes follow.
    ''' </summary>
    Private Sub setGasGroup(ByVal type As Int16, ByRef gas1 As Int16, ByRef gas2 As Int16, ByRef gas3 As Int16)
        Dim i As Single
        Dim column As DataColumn = Nothing
        Dim colItem As DataRow = Nothing
        Dim j, k, gasCol As Int16
        Dim bufstr As String
        Dim tmpstr As String
        Dim objCradle As BaseCradle
        Dim objDevice As BaseDevice
        Dim tmpGX23R As GX3R                '<change the 3R power on flag><2013/9/5><ErrFlag&SteadFlag>
        Dim addIndex As Int16

        Try
            dtbGasGroup.TableName = "GasGroup"
            ' Clearing the columns also drops any column left by an earlier call, such as the N2
            ' column or a moved CH4 column.
            dtbGasGroup.Columns.Clear()
            '<Next three row add to add select colume><2013/1/21>
            dtbGasGroup.Columns.Add("Unit SerialNo", System.Type.GetType("System.String"))

            dtbGasGroup.Rows.Clear()
            bufstr = ""
            ' tmpstr builds the caption of column 1, starting from "STD=".
            tmpstr = "STD="
            Dim tmpstr1 As String = ""
            dtbGasGroup.Columns.Add("STD=", System.Type.GetType("System.String"))
            For j = 0 To dgvGas1Select.Rows.Count - 1  '<Process STD row>
                If dgvGas1Select.Rows(j).Cells("Check").Value = True Then
                    colItem = dtbGasGroup.NewRow
                    colItem("Unit SerialNo") = " "
                    ' Each checked gas gets its own row, with its name in the STD= column.
                    colItem("STD=") = dgvGas1Select.Rows(j).Cells("Gas").Value
                    dtbGasGroup.Rows.Add(colItem)
                    If colItem("STD=") <> "---(---)" Then
                        g_ClsOther.PickupNumeric(colItem("STD="), tmpstr1, i)       '<Pickup name and statistics value>
                        ' If PickupNumeric returns the name "CH4(ppm)" and the value 4, Mid keeps
                        ' the text before "(" ("CH4"), so the caption grows to "STD=CH4(4)". A
                        ' later entry is added after "+".
                        tmpstr &= bufstr & Mid(tmpstr1, 1, InStr(tmpstr1, "(") - 1) & "(" & i & ")" 'Let STD=4 CH4(PPM)
                    Else
                        tmpstr &= bufstr & "---(---)"
                    End If
                    bufstr = "+"
                End If
            Next j
            ' The caption keeps "STD=" even when no box is checked, so the index scan at the end
            ' still finds column 1.
            dtbGasGroup.Columns(1).Caption = tmpstr
            For j = 0 To dgvGas1Select.Rows.Count - 1
                ' An unchecked cell whose value was never set is Nothing, and Nothing <> True is
                ' True, so it counts as unchecked. The "---(---)" placeholder never gets its own
                ' column.
                If dgvGas1Select.Rows(j).Cells("Check").Value <> True AndAlso dgvGas1Select.Rows(j).Cells("Gas").Value <> "---(---)" Then
                    ' When no gas was checked, row 0 is created here to hold the unchecked names.
                    If dtbGasGroup.Rows.Count = 0 Then
                        colItem = dtbGasGroup.NewRow
                        dtbGasGroup.Rows.Add(colItem)
                    Else
                        colItem = dtbGasGroup.Rows(0)       'Add one to one mix group for GX-2.5<2013/01>
                    End If
                    ' Each column is named after its gas text. Adding a name that is already
                    ' present makes DataColumnCollection.Add throw, and the Catch below then skips
                    ' the device rows.
                    dtbGasGroup.Columns.Add(dgvGas1Select.Rows(j).Cells("Gas").Value, System.Type.GetType("System.String"))
                    colItem.Item(dgvGas1Select.Rows(j).Cells("Gas").Value) = dgvGas1Select.Rows(j).Cells("Gas").Value
                End If
            Next j

            '<Add unit SerialNo to dtbGasGroup's first column>2012/12/17
            Dim idx As Int16
            addIndex = 0
            For Each objCradle In g_Cradles
                objDevice = objCradle.Device
                If Not objDevice Is Nothing Then
                    ' Only devices in the current mode get a row: CalibrationStandby for type 0,
                    ' BumpStandby for type 1.
                    If (type = 0 And objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) _
                        Or (type = 1 And objDevice.Status = BaseDevice.EnumStatus.BumpStandby) Then
                        colItem = dtbGasGroup.NewRow
                        ' The serial is written as "serial(n)", where n is the solenoid count. The
                        ' gas3 test below reads the character after the first "(".
                        colItem("Unit SerialNo") = objDevice.SerialNo & "(" & CStr(objCradle.SolenoidCount) & ")"
                        dtbGasGroup.Rows.Add(colItem)
                        For idx = 0 To objCradle.Device.SensorCmdCount - 1      '<In order to process SDM-3R & SDM-SS><Change From g_SensorRHCount to SensorCmdCount>
                            If objDevice.GasCombination.Read.Sensor(idx) > 0 And objDevice.AutoCALDensity.Read.SensorValue(idx) >= 0 Then
                                '<2016.04.02 Add below condition for filter out SDM03 the logged CO2 gas>
                                If objDevice.Cradle.Model = "SDM-3R" AndAlso objDevice.Name.Read.Data(idx) = "CO2" AndAlso objDevice.Cradle.SolenoidCount = 1 Then
                                    'reserved for keep logged CO2 in DB
                                ElseIf objDevice.Model = "GX-2012" AndAlso Not isEnableHC(idx, objDevice) Then		'Skip the non-in-use HC
                                Else
                                    ' tmpstr now holds this sensor's gas string. The caption was
                                    ' already assigned, so reusing the variable is harmless.
                                    tmpstr = g_ClsOther.GasNameAndUnitStr(Trim(objDevice.Name.Read.Data(idx)), _
                                                                      g_ClsOther.CodeUnitStr(objDevice.Unit.Read.Data(idx)), _
                                                                      objDevice.AutoCALDensity.Read.SensorValue(idx), objDevice.Point.Read.Point(idx))
                                    ' Name rows are scanned g_MixCnt times, but at least once.
                                    ' With g_MixCnt 0, only row 0, which holds the unchecked
                                    ' names, is compared.
                                    j = g_MixCnt
                                    If j = 0 Then j = 1
                                    For k = 0 To j - 1      '<change from 1 to 0 for load first mix row>
                                        For gasCol = 1 To dtbGasGroup.Columns.Count - 1
                                            If Not dtbGasGroup.Rows(k).Item(gasCol) Is DBNull.Value Then
                                                '<Zero gas can't be unique to be in combination, add to result of dependant>
                                                If IsDependGas(tmpstr, CStr(dtbGasGroup.Rows(k).Item(gasCol))) Then
                                                    ' N2Col keeps the last column matched by
                                                    ' IsDependGas. The second block uses it to drop that
                                                    ' column when no device counts it.
                                                    N2Col = gasCol
                                                    ' Assigning the BaseDevice to a GX3R variable
                                                    ' converts it at run time. A device of another type
                                                    ' throws, and the first Catch ends the build.
                                                    tmpGX23R = objDevice    '<To check the 3R's power ON flag><2013/9/5>
                                                    ' An enabled flag counts the dependent gas only for
                                                    ' cradles with more than one solenoid, in the
                                                    ' current device row. For a single solenoid the cell
                                                    ' is left as it is.
                                                    If tmpGX23R.N2CalEnable Then
                                                        If objCradle.SolenoidCount > 1 Then     '<In 2rd row add 1 if find out same gas chemical, for know how many chemical is in same sysConf.ini file>
                                                            colItem = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)  'Go to last row to assign value (2012/9/14, if 2 solenoids)
                                                            If colItem(gasCol) Is DBNull.Value Then
                                                                colItem(gasCol) = 1  '<First time occurs>
                                                            Else
                                                                colItem(gasCol) += 1 '<More times occurs>
                                                            End If
                                                        End If
                                                    Else
                                                        ' colItem is the current device row at this point
                                                        ' (set by NewRow or by the IsSameGas branch), so 0
                                                        ' is written there.
                                                        colItem(gasCol) = 0  '<If power on flag is disable, then zero gas is not a combination for not to be found when call isDependGas() function>
                                                    End If

                                                End If
                                                ' Each sensor whose gas matches a name adds 1 to the
                                                ' device row under that column. Two matching sensors
                                                ' give 2. A name can count through both IsDependGas
                                                ' and IsSameGas.
                                                If IsSameGas(tmpstr, CStr(dtbGasGroup.Rows(k).Item(gasCol))) Then
                                                    colItem = dtbGasGroup.Rows(dtbGasGroup.Rows.Count - 1)
                                                    If colItem(gasCol) Is DBNull.Value Then
                                                        colItem(gasCol) = 1
                                                    Else
                                                        colItem(gasCol) += 1
                                                    End If
                                                End If

                                            End If
                                        Next gasCol
                                    Next k
                                End If
                            End If
                        Next idx
                    End If
                End If
            Next

         Catch ex As Exception
            ' The error is only logged, and the N2 cleanup and index scan below still run.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
         End Try
         Try

            Dim e As Int16          '<For delete N2 row if N2 is 0 each ><Add><2013/1/18>
            Dim sum As Integer = 0
            '<Reserved the code, in case of 09/1/8, delete the row "N2..........0" if N2 value is 0 each >
            If Not N2Col = -1 Then
                If colItem.Table.Columns.Count - 1 >= N2Col Then
                    ' Counting starts at row 1 because row 0 holds names, and IsNumeric skips the
                    ' names in STD rows. Device rows 0 and 0 give a sum of 0 and the column is
                    ' removed, while any 1 keeps it.
                    For e = 1 To dtbGasGroup.Rows.Count - 1
                        colItem = dtbGasGroup.Rows(e)
                        If IsNumeric(colItem.Item(N2Col)) Then
                            sum += colItem.Item(N2Col)
                        End If
                    Next e
                    If sum = 0 Then dtbGasGroup.Columns.RemoveAt(N2Col)
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
        End Try


        '<Grid Mix Single gas to Right><2013/6/27><FixedBug Of Switch the concentration in last mix, if 4 mix add some>
        Dim m As Integer
        ' gas2 is reset before the reorder, and gas1 and gas3 further down.
        gas2 = -1
        If InStr(dtbGasGroup.Columns(1).Caption, "STD=") > 0 Then
            ' VB evaluates the For bound once. Each move adds one column and removes one, so the
            ' count stays the same.
            For m = 2 To dtbGasGroup.Columns.Count - 1
                ' AndAlso binds tighter than Or. The test is true for an N2(CO2 0ppm) column while
                ' the STD caption has "CO2(", or for a CH4 or i-C4H10 column in ppm.
                If (InStr(dtbGasGroup.Columns(1).Caption, "CO2(") > 0 And dtbGasGroup.Columns(m).Caption = "N2(CO2 0ppm)") Or (InStr(dtbGasGroup.Columns(m).Caption, "CH4") Or _
                              InStr(dtbGasGroup.Columns(m).Caption, "i-C4H10")) AndAlso (InStr(dtbGasGroup.Columns(m).Caption, "ppm")) Then
                    dtbGasGroup.Columns.Add()
                    ' This adds an empty column and swaps adjacent cells from the right, which
                    ' bubbles the empty column into position 1 and shifts columns 1 onward one
                    ' place right. Captions are copied rightward, while column 1 keeps its own
                    ' caption.
                    For colIdx As Integer = dtbGasGroup.Columns.Count - 1 To 2 Step -1
                        For j = 0 To dtbGasGroup.Rows.Count - 1
                            colItem = dtbGasGroup.Rows(j)
                            Dim tmp = colItem(colIdx)
                            colItem(colIdx) = colItem(colIdx - 1)
                            colItem(colIdx - 1) = tmp
                        Next
                        dtbGasGroup.Columns(colIdx).Caption = dtbGasGroup.Columns(colIdx - 1).Caption
                    Next
                    ' The matched column now sits one place further right.
                    m += 1
                    For j = 0 To dtbGasGroup.Rows.Count - 1
                        colItem = dtbGasGroup.Rows(j)
                        Dim tmp = colItem(1)
                        ' Data and captions of column 1 and the match are swapped, and the
                        ' now-empty column is removed. With captions [Unit SerialNo, STD, X, CH4
                        ' ppm], the result is [Unit SerialNo, CH4 ppm, STD, X]. Only data and
                        ' Caption move; Name values stay in place.
                        colItem(1) = colItem(m)
                        colItem(m) = tmp
                    Next
                    Dim capStr As String = dtbGasGroup.Columns(1).Caption
                    dtbGasGroup.Columns(1).Caption = dtbGasGroup.Columns(m).Caption
                    dtbGasGroup.Columns(m).Caption = capStr
                    dtbGasGroup.Columns.RemoveAt(m)
                End If
            Next m
        End If
        gas1 = -1
        gas3 = -1
        For k = 1 To dtbGasGroup.Columns.Count - 1
            ' gas1 gets the index of the only STD column, or -2 when there are several.
            If InStr(dtbGasGroup.Columns(k).Caption, "STD=") > 0 Then
                If gas1 = -1 Then gas1 = k Else gas1 = -2       'Std gas not right connection if gas1 = -2
            Else
                ' The first non-STD column becomes gas2.
                If gas2 = -1 Then
                    gas2 = k
                ElseIf gas3 = -1 Then           '<Fix bug of can not find out gas3><2014.03.05>
                    Dim foundGas3 As Boolean = False
                    ' The second non-STD column becomes gas3 only when every device row with a
                    ' count in it has solenoid digit 3. Mid compares that character with 3 as a
                    ' number, so "S1(3)" passes and "S1(2)" fails. With no counted row, foundGas3
                    ' stays False and gas2 becomes -2.
                    For j = 1 To dtbGasGroup.Rows.Count() - 1
                        If IsNumeric(dtbGasGroup.Rows(j).Item(k)) Then
                            tmpstr = dtbGasGroup.Rows(j).Item(0)
                            If Mid(tmpstr, InStr(tmpstr, "(") + 1, 1) <> 3 Then
                                foundGas3 = False
                                Exit For
                            Else
                                foundGas3 = True
                                Continue For
                            End If
                        End If
                    Next
                    If foundGas3 Then gas3 = k Else gas2 = -2   'CH4 gas not right connection if gas2 = -2
                Else
                    ' A third non-STD column marks gas3 as -2.
                    gas3 = -2   'GAS3 : N total = 3 mix
                End If
            End If
        Next k
    End Sub

    ''' <summary>
    ''' Writes SOLENOID = 1 for each checked gas, updating its M_STDGAS row or inserting one.
    ''' Unchecked gases are not written. There is no Catch here, so errors reach BackGroundOk after
    ''' the connection is closed.
    ''' </summary>
    Private Sub saveStdGas()
        Dim clsOleDB As OleDbCon = Nothing
        Dim sqlStr As String = ""
        Dim lngStat As Integer
        Dim row As Integer
        Dim solenoid As Integer
        Dim GasName As String
        Try
            clsOleDB = New OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
            For row = 0 To dgvGas1Select.Rows.Count - 1
                GasName = dgvGas1Select.Rows(row).Cells("Gas").Value
                If GasName = "---(---)" Then Continue For
                If dgvGas1Select.Rows(row).Cells("Check").Value = True Then '<row is std gas>
                    solenoid = 1 '<fixed for one solenoid>
                    sqlStr = "UPDATE M_STDGAS SET SOLENOID = "
                    sqlStr &= clsOleDB.Val2SqlStr(solenoid)
                    sqlStr &= " WHERE GAS = " & clsOleDB.Val2SqlStr(GasName)
                    lngStat = clsOleDB.ExecuteSql(sqlStr)
                    ' A result of 0 from the UPDATE means no row matched the gas, so a new one is
                    ' inserted.
                    If lngStat = 0 Then
                        sqlStr = "INSERT INTO M_STDGAS (GAS, SOLENOID) "
                        sqlStr &= " VALUES ("
                        sqlStr &= clsOleDB.Val2SqlStr(GasName) & ","
                        sqlStr &= clsOleDB.Val2SqlStr(solenoid)
                        sqlStr &= " );"
                        clsOleDB.ExecuteSql(sqlStr)
                    End If
                End If
            Next
        Finally
            If Not clsOleDB Is Nothing Then clsOleDB.Disconnect()
        End Try
    End Sub
    ''' <summary>
    ''' Sets each still-unchecked gas from M_STDGAS: SOLENOID 1 checks it and any other stored value
    ''' clears it. A gas with no stored row is checked only if isSTDGasName finds it. Rows that
    ''' initGrid already checked are skipped.
    ''' </summary>
    Private Sub checkStdGas()
        Dim clsOleDB As OleDbCon = Nothing
        Dim sqlStr As String = ""
        Dim check As Object
        Dim row As Integer
        Dim GasName As String
        Dim isSTD_Gas As Boolean
        Try
            clsOleDB = New OleDbCon(g_SysDataLocation, "<DB_PASSWORD>", 1000, 10)
            For row = 0 To dgvGas1Select.Rows.Count - 1
                If dgvGas1Select.Rows(row).Cells("Check").Value <> True Then
                    GasName = dgvGas1Select.Rows(row).Cells("Gas").Value
                    If GasName = "---(---)" Then Continue For
                    sqlStr = "SELECT SOLENOID FROM M_STDGAS WHERE GAS = " & clsOleDB.Val2SqlStr(GasName)
                    check = clsOleDB.SelectSqlScalar(sqlStr)
                    ' Both a null column and a missing row count as no stored choice.
                    If check Is DBNull.Value OrElse check = Nothing Then
                        isSTD_Gas = isSTDGasName(GasName)
                        If isSTD_Gas Then
                            ' Writing Value raises CellValueChanged, so the rule that N2(CO2 0ppm)
                            ' and CO2 cannot both be checked also applies here.
                            dgvGas1Select.Rows(row).Cells("Check").Value = True
                        Else
                            dgvGas1Select.Rows(row).Cells("Check").Value = False
                        End If
                    ElseIf check = 1 Then   '<fixed for one solenoid>
                        dgvGas1Select.Rows(row).Cells("Check").Value = True
                    Else
                        dgvGas1Select.Rows(row).Cells("Check").Value = False
                    End If
                End If
            Next

        Finally
            If Not clsOleDB Is Nothing Then clsOleDB.Disconnect()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a device in the current mode has a sensor that passes the usual
    ''' filter, whose gas string equals GasName exactly, and that isSTD reports. After a logged
    ''' exception, the Function returns its default, False.
    ''' </summary>
    Private Function isSTDGasName(ByVal GasName As String) As Boolean
        Dim reBoolean As Boolean = False

        Dim reValue As String
        Dim objCradle As BaseCradle
        Dim objDevice As BaseDevice
        Dim i As Short
        Try
            i = 0
            For Each objCradle In g_Cradles
                objDevice = objCradle.Device
                If Not objDevice Is Nothing Then
                    If (m_type = 0 And objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) _
                        Or (m_type = 1 And objDevice.Status = BaseDevice.EnumStatus.BumpStandby) Then
                        'Get original selected gases
                        For i = 0 To objCradle.Device.SensorCmdCount - 1
                            If objDevice.GasCombination.Read.Sensor(i) > 0 And objDevice.AutoCALDensity.Read.SensorValue(i) >= 0 Then
                                If objDevice.Model = "GX-2012" AndAlso Not isEnableHC(i, objDevice) Then		'Skip the non-in-use HC
                                Else
                                    reValue = g_ClsOther.GasNameAndUnitStr(Trim(objDevice.Name.Read.Data(i)), _
                                                                 g_ClsOther.CodeUnitStr(objDevice.Unit.Read.Data(i)), _
                                                                 objDevice.AutoCALDensity.Read.SensorValue(i), objDevice.Point.Read.Point(i))
                                    If isSTD(i, objDevice) AndAlso reValue = GasName Then
                                        reBoolean = True
                                        ' This leaves the sensor loop only; the test after the
                                        ' loop then leaves the cradle loop.
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        If reBoolean Then Exit For
                    End If
                End If
            Next

            Return reBoolean

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Keeps N2(CO2 0ppm) and a CO2 gas from both being checked. The box just checked stays, and
    ''' the other one is cleared.
    ''' </summary>
    Private Sub dgvGas1Select_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvGas1Select.CellValueChanged
        Dim bNTotal As Boolean = False
        Dim bCO2 As Boolean = False
        Dim i As Integer
        Dim rowCO2 As Integer = -1
        Dim rowNtotal As Integer = -1
        Dim gasName As String
        If m_doNot Then Exit Sub
        Try
            m_doNot = True
            For i = 0 To dgvGas1Select.Rows.Count - 1
                gasName = dgvGas1Select.Rows(i).Cells("Gas").Value
                If dgvGas1Select.Rows(i).Cells("Check").Value = True Then
                    ' "N2(CO2 0ppm)" contains "CO2 " and not "CO2(", and it is tested first, so it
                    ' is never counted as the CO2 gas. rowCO2 ends on the last row containing
                    ' "CO2(".
                    If gasName = "N2(CO2 0ppm)" Then
                        bNTotal = True
                    ElseIf InStr(gasName, "CO2(") Then
                        bCO2 = True
                    End If
                End If
                If gasName = "N2(CO2 0ppm)" Then
                    rowNtotal = i
                ElseIf InStr(gasName, "CO2(") Then
                    rowCO2 = i
                End If
            Next
            ' Only a change that left its row checked does anything. Checking CO2 while N2(CO2
            ' 0ppm) is checked clears N2, and the reverse clears CO2.
            If dgvGas1Select.Rows(e.RowIndex).Cells("Check").Value = True _
                AndAlso bNTotal AndAlso bCO2 Then
                If e.RowIndex = rowNtotal Then
                    dgvGas1Select.Rows(rowCO2).Cells("Check").Value = False
                    dgvGas1Select.Refresh()
                ElseIf e.RowIndex = rowCO2 Then
                    dgvGas1Select.Rows(rowNtotal).Cells("Check").Value = False
                    dgvGas1Select.Refresh()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Reset after the Try, so the guard is cleared even when an error was shown.
        m_doNot = False
    End Sub

    Private Sub dgvGas1Select_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvGas1Select.CurrentCellDirtyStateChanged
        ' Commits a check-box edit at once, so CellValueChanged fires on the click instead of when
        ' the cell loses focus.
        dgvGas1Select.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
End Class
