' Drives bump testing from the main form. A button click checks the selected devices, moves the
' eligible ones to BumpStandby, shows the gas selection dialogs and then hands the work to a
' background thread that calls StartBumpProcess. getSolenoid builds, for each device in
' calibration or bump, one string per solenoid row of the given table that marks which sensors
' that row's gas serves, and it reports unmatched sensors or unused rows. Manual and automatic
' runs share m_selectedDeviceIDAry as the list of serial numbers to process. They also share the
' device status, with intTmp holding the state restored on cancel. ManualBump must fill that list
' before starting the thread, because the worker reads the list rather than the list view.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variable"
#End Region
#Region "getSolenoid() Fucntion of PreStartVB "
    'purpose: Detemine Solenoid of Device
    'parameter: 
    '       serialNoStr: Buffer for store device serial no
    Friend Function getSolenoid(ByVal serialNoStr As String, ByVal dtbSolenoidAndGas As DataTable, ByVal Standby As Boolean) As Integer
        ' Returns 0 when every checked sensor finds a solenoid row and every row is used. It
        ' returns -2 when some checked sensor got no '1' in any row, and -1 when some row's
        ' Application count is still 0 after all devices. The -1 test runs last, so it overrides
        ' -2. On an exception the error is logged and the flag reached so far is returned.
        Dim row As DataRow = Nothing
        Dim column As DataColumn = Nothing
        Dim j As Integer
        ' Gas columns of dtbSolenoidAndGas start at index 4, and the columns before it are never
        ' searched for gas names.
        Dim intDeviceSolenoid As Integer = 4

        Dim isEnableGas As Boolean
        Dim i As Short
        Dim Count As Integer
        Dim CylinderGasTmp As String
        Dim exitflag As Integer = 0
        Dim Result As Integer = 0

        Try
            Dim Cradle As BaseCradle
            Dim Device As BaseDevice

            For Each Cradle In g_Cradles
                Device = Cradle.Device
                If Not Device Is Nothing Then
                    'Initialize to No have Gas
                    Device.CylinderGasMapRedim(dtbGasGroup.Columns.Count - 2)
                    For Count = 0 To dtbGasGroup.Columns.Count - 2
                        Device(Count) = ""
                    Next
                    ' Both halves of this test require Calibration or Bump status, so a device in
                    ' either state is mapped whatever Standby is.
                    If (Not Standby And (Device.Status = BaseDevice.EnumStatus.Calibration Or Device.Status = BaseDevice.EnumStatus.Bump)) _
                        Or (Standby) And (Device.Status = BaseDevice.EnumStatus.Calibration Or Device.Status = BaseDevice.EnumStatus.Bump) Then
                        For Count = 0 To Device.SensorCmdCount - 1
                            ' Builds the gas key of sensor Count from its name, unit code,
                            ' calibration density and decimal point, which is then matched against
                            ' the gas column names.
                            CylinderGasTmp = g_ClsOther.GasNameAndUnitStr(Trim(Device.Name.Read.Data(Count)), g_ClsOther.CodeUnitStr(Device.Unit.Read.Data(Count)), Device.AutoCALDensity.Read.SensorValue(Count), Device.Point.Read.Point(Count))
                            ' Appends a '0' for this sensor to every row's map, so after sensor
                            ' Count each string has Count+1 characters and position Count+1
                            ' belongs to this sensor.
                            For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                Device(i) = Device(i) & "0"
                            Next
                            If Device.GasCombination.Read.Sensor(Count) > 0 Then
                                ' Sensors skipped here keep '0' in every row and never set the -2
                                ' flag.
                                If Device.Cradle.Model = "SDM-3R" AndAlso Device.Name.Read.Data(Count) = "CO2" AndAlso Device.Cradle.SolenoidCount = 1 Then
                                    Continue For
                                ElseIf Device.Model = "GX-2012" AndAlso Not isEnableHC(Count, Device) Then
                                    Continue For
                                End If

                                ' A dependent-gas match can mark rows for several columns, while a
                                ' same-gas match marks its row and stops the column scan.
                                For j = intDeviceSolenoid To dtbSolenoidAndGas.Columns.Count - 1
                                    If IsDependGas(CylinderGasTmp, dtbSolenoidAndGas.Columns(j).ColumnName) Then
                                        For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                            If Not dtbSolenoidAndGas.Rows(i)(dtbSolenoidAndGas.Columns(j).ColumnName) Is DBNull.Value Then
                                                dtbSolenoidAndGas.Rows(i)("Application") += 1
                                                ' Replaces the last character with '1'. For Count=2
                                                ' and '000', Mid gives '00' and the result is '001'.
                                                ' Only the first row holding a value in that column
                                                ' is marked, and its Application count grows by one.
                                                Device(i) = Mid(Device(i), 1, Count) & "1"
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If IsSameGas(CylinderGasTmp, dtbSolenoidAndGas.Columns(j).ColumnName) Then
                                        For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                            If Not dtbSolenoidAndGas.Rows(i)(dtbSolenoidAndGas.Columns(j).ColumnName) Is DBNull.Value Then
                                                dtbSolenoidAndGas.Rows(i)("Application") += 1
                                                Device(i) = Mid(Device(i), 1, Count) & "1"
                                                Exit For
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                                ' If no row has '1' at this sensor's position, the sensor's gas is
                                ' on no solenoid and the flag becomes -2.
                                isEnableGas = False
                                For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                                    If Mid(Device(i), Count + 1, 1) = "1" Then
                                        isEnableGas = True
                                    End If
                                Next
                                If Not isEnableGas Then
                                    exitflag = -2
                                End If
                            End If
                        Next
                        ' Each mapped device is logged with its serial number followed by one
                        ' GASMAP line per solenoid row.
                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SerialNo=" & Device.SerialNo)
                        For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "GASMAP=" & Device(i))
                        Next
                    End If
                End If
            Next
            ' A row that no sensor of any device matched keeps Application at 0 and gives -1. The
            ' counts are only incremented in this function, never reset.
            For i = 0 To dtbSolenoidAndGas.Rows.Count - 1
                If dtbSolenoidAndGas.Rows(i).Item("Application") = 0 Then
                    exitflag = -1
                End If
            Next
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
        End Try

        Return exitflag
    End Function
#End Region
    ''' <summary>
    ''' Exceptions escaping ManualBump are logged with their stack trace and reported with a generic
    ''' error message.
    ''' </summary>
    Private Sub btnBump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBump.Click
        Try
            ManualBump()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False while a device is in an auto, manual, confirm, calibration, bump or pause
    ''' state. ManualBump refuses to start if any docked device, selected or not, is in one of these
    ''' states.
    ''' </summary>
    Private Function canNewAction(ByVal dev As BaseDevice) As Boolean
        Select Case dev.Status
            Case BaseDevice.EnumStatus.Auto
                Return False
            Case BaseDevice.EnumStatus.Manual
                Return False
            Case BaseDevice.EnumStatus.Confirm
                Return False
            Case BaseDevice.EnumStatus.Calibration
                Return False
            Case BaseDevice.EnumStatus.Bump
                Return False
            Case BaseDevice.EnumStatus.Pause
                Return False
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Stricter than canNewAction: it also rejects devices that show a finished bump or
    ''' auto-calibration result or a confirm or pressure failure. Selected devices rejected here are
    ''' deselected instead of queued.
    ''' </summary>
    Private Function canAction(ByVal dev As BaseDevice) As Boolean
        Select Case dev.Status
            Case BaseDevice.EnumStatus.Calibration
                Return False
            Case BaseDevice.EnumStatus.BumpSuccess
                Return False
            Case BaseDevice.EnumStatus.BumpFail
                Return False
            Case BaseDevice.EnumStatus.AutoCALSuccess
                Return False
            Case BaseDevice.EnumStatus.AutoCALFail
                Return False
            Case BaseDevice.EnumStatus.Bump
                Return False
            Case BaseDevice.EnumStatus.CONFIRMFAIL
                Return False
            Case BaseDevice.EnumStatus.TEMPCONFIRMFAIL
                Return False
            Case BaseDevice.EnumStatus.DIFFCONFIRMFAIL
                Return False
            Case BaseDevice.EnumStatus.PRESSUREFAIL
                Return False
            Case BaseDevice.EnumStatus.Auto
                Return False
            Case BaseDevice.EnumStatus.Manual
                Return False
            Case BaseDevice.EnumStatus.Confirm
                Return False
            Case BaseDevice.EnumStatus.Pause
                Return False
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' The checks run in order: non-empty selection, model mixing rules, no busy device anywhere,
    ''' and at least one queueable device. Only after all of them pass are the gas dialogs shown and
    ''' the worker thread started.
    ''' </summary>
    Private Sub ManualBump()
        Dim objTmp As Object, idx As Integer
        Dim Cradle As BaseCradle
        Dim oDev As BaseDevice
        Dim bolEagle2 As Boolean
        Dim result As DialogResult
        Dim strMessage As String
        Dim intCX2 As Integer, intGX2009 As Integer, intGX3R As Integer, GasCH4 As String
        Dim strLowDev As String = "", old As String = ""
        Dim iGP_03 As Integer
        Dim Gx3R As CradleGX3R

        If lvwDevice.SelectedItems.Count = 0 Then
            strMessage = g_ClsAppMessage.GetMessage("Message044")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        intCX2 = 0 : intGX2009 = 0 : intGX3R = 0
        iGP_03 = 0
        ' GX-2009 and GX-2012 share one counter, and the four 03-series models share iGP_03.
        For Each objTmp In lvwDevice.SelectedItems()
            oDev = g_Cradles.DeviceBySerialNo(objTmp.SubItems(chdSerialNo.Index).Text)
            If Not oDev Is Nothing Then
                If oDev.Model = "CX-2" Then
                    intCX2 += 1
                ElseIf oDev.Model = "GX-2009" Then
                    intGX2009 += 1
                ElseIf oDev.Model = "GX-2012" Then
                    intGX2009 += 1
                ElseIf oDev.Model = "GP-03" _
                 Or oDev.Model = "HS-03" _
                 Or oDev.Model = "CO-03" _
                 Or oDev.Model = "OX-03" Then
                    iGP_03 += 1
                ElseIf oDev.Model = "GX-3R" _
                 Or oDev.Model = "GX-3R Pro" Then
                    intGX3R += 1

                    If oDev.Model = "GX-3R" Then
                        Gx3R = oDev.Cradle
                        ' Reads the cradle's AD values before CoverLever is checked. A GX-3R whose
                        ' third CoverLever character is not '1' has its cradle address added to a
                        ' comma-separated list, so cradles 2 and 5 give '2,5'.
                        Gx3R.ADValueRead()

                        GasCH4 = Gx3R.CoverLever
                        If GasCH4.Substring(2, 1) <> "1" Then
                            strLowDev = strLowDev & old & oDev.Cradle.Address
                            old = ","
                        End If
                    End If
                End If
            End If
        Next

        ' Only the first failing rule is reported. CX-2 and 03-series devices cannot be mixed with
        ' GX-2009/2012 or GX-3R ones, and with FastBump on a GX-3R cannot be mixed with any other
        ' family. After those, any GX-3R in the low list blocks the run.
        If (intCX2 > 0) AndAlso ((intGX2009 > 0) Or (intGX3R > 0)) Then
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "CX-2", "", "")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf (iGP_03 > 0) AndAlso ((intGX2009 > 0) Or (intGX3R > 0)) Then
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "03-Series", "", "")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf (g_Setting.FastBump) AndAlso (intGX3R > 0) AndAlso ((intGX2009 > 0) OrElse (intCX2 > 0) OrElse (iGP_03 > 0)) Then
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message671"), "GX-3R", "", "")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf strLowDev <> "" Then
            strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message673"), strLowDev, "", "")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        'CheckStatus for ALL Device
        For Each Cradle In g_Cradles
            oDev = Cradle.Device
            If Not oDev Is Nothing Then
                If Not canNewAction(oDev) Then
                    strMessage = g_ClsAppMessage.GetMessage("Message052")
                    MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Next
        'CheckStatus for Selected Device
        bolEagle2 = False   'initialize
        For Each Cradle In g_Cradles
            oDev = Cradle.Device
            If Not oDev Is Nothing Then
                If oDev.Model = "EAGLE2" Then bolEagle2 = True
            End If
        Next
        idx = 0
        Dim isEnable As Boolean = False
        For Each objTmp In lvwDevice.SelectedItems()
            oDev = g_Cradles.DeviceBySerialNo(objTmp.SubItems(chdSerialNo.Index).Text)
            If Not oDev Is Nothing Then
                ' The current status is saved in intTmp before the switch to BumpStandby, so a
                ' cancelled dialog can restore it. m_EnableAutoProcess is cleared here and set
                ' back only on the cancel path below.
                If canAction(oDev) Then
                    m_EnableAutoProcess = False
                    oDev.intTmp = oDev.Status
                    oDev.Status = BaseDevice.EnumStatus.BumpStandby
                    isEnable = True
                Else
                    ' Deselecting devices that can't be queued means later loops over
                    ' SelectedItems see only queued devices.
                    objTmp.Selected = False
                End If
            End If
        Next
        If Not isEnable Then
            strMessage = g_ClsAppMessage.GetMessage("Message076")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            result = frmGas1Select.ShowDialog()
            If result = DialogResult.Cancel Then
                strMessage = g_ClsAppMessage.GetMessage("Message571")
                ' Cancelling either dialog raises an error that jumps to the Catch. The Catch
                ' restores the saved status of queued devices, refreshes the list and re-enables
                ' the automatic process.
                Err.Raise(vbObjectError + 513, , strMessage)
            End If

            result = frmGasGroup.ShowDialog()
            If result = DialogResult.Cancel Then
                strMessage = g_ClsAppMessage.GetMessage("Message571")
                Err.Raise(vbObjectError + 513, , strMessage)
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            For Each objTmp In lvwDevice.SelectedItems()
                oDev = g_Cradles.DeviceBySerialNo(objTmp.SubItems(chdSerialNo.Index).Text)
                If Not oDev Is Nothing Then
                    ' Only devices still in BumpStandby are restored, using the value saved in
                    ' intTmp.
                    If oDev.Status = BaseDevice.EnumStatus.BumpStandby Then
                        oDev.Status = CType(oDev.intTmp, BaseDevice.EnumStatus)
                    End If
                End If
            Next
            RefreshDeviceListStatus()
            m_EnableAutoProcess = True

            Exit Sub
        End Try

        ' Polling is turned off before the purge prompt. The purge dialog appears only when no
        ' dry-gas zero was done and the last gas text contains both 'CH4' and 'vol%', and an Abort
        ' there ends the method.
        PollingEnable(False)
        If g_SHisDryGasZero <> True AndAlso InStr(g_Setting.LastGas, "CH4") > 0 AndAlso InStr(g_Setting.LastGas, "vol%") > 0 Then
            result = frmGas2Purge.ShowDialog()
            If result = DialogResult.Abort Then
                Exit Sub
            End If
        End If
        ' Captures the serial numbers of the still-selected devices for the worker thread.
        m_selectedDeviceIDAry.Clear()
        For i As Integer = 0 To lvwDevice.SelectedIndices.Count - 1
            m_selectedDeviceIDAry.Add(lvwDevice.SelectedItems(i).SubItems(chdSerialNo.Index).Text)
        Next
        'Support LoadTest
        If g_LoadTestInterval > 0 And g_LoadTestAlternately Then
            m_CommandThread = New Thread(AddressOf Me.ExecuteAlternately)
            m_CommandThread.Name = "ExecuteAlternatelyFromBump"
        Else
            m_CommandThread = New Thread(AddressOf Me.ExecuteManualBump)
            m_CommandThread.Name = "ExecuteManualBump"
        End If

        m_CommandThread.IsBackground = True
        m_CommandThread.Start()
    End Sub
    ''' <summary>
    ''' Runs StartBumpProcess at once, then repeats it every g_LoadTestInterval seconds while the
    ''' interval is not negative, checking the clock once a second. For example, 300 gives a run
    ''' every five minutes, and 0 repeats after each one-second sleep.
    ''' </summary>
    Private Sub ExecuteManualBump()
        'Support LoadTest
        Dim strMessage As String
        Dim DeviceTmp As BaseDevice
        Dim dtStartTime As DateTime = Now()
        Dim executePawnCommand As Boolean = True
        Try
            While True
                If Now >= dtStartTime Then
                    executePawnCommand = True
                    StartBumpProcess(g_Setting.CalibrationAfterTestFailure, False)
                    dtStartTime = Now.AddSeconds(g_LoadTestInterval)
                End If
                ' A negative interval leaves after the first run. Otherwise, after each run the
                ' selected devices are set back to BumpStandby once and the list is refreshed.
                If g_LoadTestInterval < 0 Then Exit While
                If executePawnCommand Then
                    executePawnCommand = False
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        DeviceTmp = g_Cradles.DeviceBySerialNo(m_selectedDeviceIDAry(i - 1))
                        If Not DeviceTmp Is Nothing Then
                            DeviceTmp.Status = BaseDevice.EnumStatus.BumpStandby
                        End If
                    Next
                    RefreshDeviceListStatus()
                End If
                Thread.Sleep(1000)
            End While
        Catch abortEx As ThreadAbortException

        Catch ex As Exception
            ' A thread abort ends the worker silently, while any other error is logged and shown
            ' in a message box from this worker thread.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' For automatic runs, the work list is rebuilt from every docked device already in
    ''' BumpStandby, and then StartBumpProcess runs once with its automatic flag set.
    ''' </summary>
    Private Sub ExecuteAutoBump()
        Try
            Dim Cradle As BaseCradle
            Dim DeviceTmp As BaseDevice

            m_selectedDeviceIDAry.Clear()
            For Each Cradle In g_Cradles
                DeviceTmp = Cradle.Device
                If Not DeviceTmp Is Nothing Then
                    If DeviceTmp.Status = BaseDevice.EnumStatus.BumpStandby Then m_selectedDeviceIDAry.Add(DeviceTmp.SerialNo)
                End If
            Next
            StartBumpProcess(g_Setting.CalibrationAfterTestFailure, True)
        Catch abortEx As ThreadAbortException

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            ' Errors here go to the on-screen log list rather than a message box.
            WriteLogList(ListBoxColorType.LogError, strMessage)
        End Try
    End Sub
End Class
