' Keeps the form's cradle list in step with the attached USB hardware and drives unattended bump
' and calibration runs. GetCommPort marks every cradle unconfirmed, walks the USB dependents under
' UsbRegistryLock, reads each matching device's PortName from the registry to confirm an existing
' cradle or create one, then removes the cradles still unconfirmed. AutoProcessCheck loops without
' end over g_Cradles, and when devices wait in bump or calibration standby it picks gases through
' a hidden frmGas1Select, sets the solenoids and runs the matching routine, clearing
' m_EnableAutoProcess for the length of a run. The remaining members marshal a dialog and
' device-form closing onto the UI thread, re-enable menus once no owned form is open, and query
' the database for an instrument's earliest current calibration date.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Text.RegularExpressions

Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Earliest moment auto processing may start: AutoProcessCheck skips a pass while this is still
    ''' later than Now.
    ''' </summary>
    Private m_AutoProcessTime As Date
    ''' <summary>
    ''' Name of the auto routine this form is about to run, set just before ExecuteAutoBump or
    ''' ExecuteAutoCalibration is called.
    ''' </summary>
    Private m_PollingThreadCommand As String

    ''' <summary>
    ''' Returns False when at least one known cradle was not found and got removed, otherwise True.
    ''' Exceptions are logged and swallowed, so a failure partway through still returns whatever
    ''' result held at that point.
    ''' </summary>
    Private Function GetCommPort() As Boolean
        Dim result As Boolean = True
        Dim pnpID As String
        Dim mgntObj As Management.ManagementObject
        Dim mgntSearch As Management.ManagementObjectSearcher
        Dim rkey As Microsoft.Win32.RegistryKey
        Dim serialno As String
        Dim valueNameArray() As String

        Dim v As Integer
        Dim DeviceID As String = ""
        Dim i As Integer
        Dim key As String = ""
        Dim message As String
        Dim cradleList As CradleGX3R
        Dim objCradle As BaseCradle

        ' Mark-and-sweep: every cradle starts unconfirmed, each one found in the registry is
        ' confirmed, and the ones left unconfirmed are dropped below.
        Try
            For Each objCradle In g_Cradles
                objCradle.Confirm = False
            Next

            ' Held for the whole registry walk so it does not interleave with other code that
            ' locks the same object.
            SyncLock UsbRegistryLock
                For Each dependent As String In UsbDependents()
                    pnpID = dependent.ToUpper
                    ' i doubles as the match flag for the whole entry; a nonzero position here
                    ' makes the USB id loop below skip its lookups.
                    i = InStr(pnpID, "\VID_0403+PID_6001+")
                    If i Then
                        ' Takes the entry from the matched id to its end and then drops the last
                        ' character, so the device id keeps the leading backslash of the pattern.
                        DeviceID = Mid(pnpID, i)
                        DeviceID = Mid(DeviceID, 1, Len(DeviceID) - 1)
                        key = "SYSTEM\CurrentControlSet\Enum\FTDIBUS\" + DeviceID + "\Device Parameters"
                    End If
                    ' The other five models are USB devices under the ids their ConfirmCommPort looks for.
                    For Each usbID As String In New String() {"\VID_23B1&PID_0003\", "\VID_23B1&PID_0004\", "\VID_23B1&PID_0005\", "\VID_23B1&PID_0006\", "\DUMMYE2\"}
                        ' Only the first matching id counts; once i is nonzero the rest of the
                        ' array is passed over.
                        If i = 0 Then
                            i = InStr(pnpID, usbID)
                            If i Then
                                ' Length Len(pnpID) - i also drops the last character: for an
                                ' entry of 22 characters with a match at position 2, it copies
                                ' positions 2 to 21.
                                DeviceID = Mid(pnpID, i, Len(pnpID) - i)
                                key = "SYSTEM\CurrentControlSet\Enum\USB\" + DeviceID + "\Device Parameters"
                            End If
                        End If
                    Next
                    ' Entries that match none of the ids keep i at 0 and are ignored.
                    If i Then
                        rkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key)
                        ' A missing key (device gone, or not readable) leaves this entry
                        ' unconfirmed.
                        If Not rkey Is Nothing Then
                            valueNameArray = rkey.GetValueNames
                            For y As Integer = 0 To valueNameArray.GetUpperBound(0)
                                If valueNameArray(y) = "PortName" Then
                                    serialno = CType(rkey.GetValue(valueNameArray(y)), String)

                                    ' A cradle already on this port only needs re-confirming; a
                                    ' new one is built by model below.
                                    objCradle = g_Cradles.CradleByPort(serialno)
                                    If objCradle Is Nothing Then
                                        ' The model is chosen from the same id tests used above,
                                        ' so a branch here always mirrors the match that produced
                                        ' the key.
                                        If InStr(pnpID, "\VID_0403+PID_6001+") Then
                                            ' FTDI ports that FTDIisSDM rejects are skipped;
                                            ' Continue For moves on to the next value name, so no
                                            ' cradle is made for them.
                                            If Not FTDIisSDM(serialno) Then
                                                Continue For
                                            End If
                                            objCradle = New CradleGX3R(serialno)
                                        ElseIf InStr(pnpID, "\VID_23B1&PID_0003\") Then
                                            objCradle = New CradleGX2012(serialno)
                                        ElseIf InStr(pnpID, "\VID_23B1&PID_0004\") Then
                                            objCradle = New CradleGX2009(serialno)
                                        ElseIf InStr(pnpID, "\VID_23B1&PID_0005\") Then
                                            objCradle = New CradleCX2(serialno)
                                        ElseIf InStr(pnpID, "\VID_23B1&PID_0006\") Then
                                            objCradle = New Cradle03(serialno)
                                        Else
                                            ' Reached only for the remaining id in the list, the
                                            ' dummy entry.
                                            objCradle = New CradleEAGLE2(serialno)
                                        End If
                                        objCradle.DeviceID = DeviceID
                                        ' Confirmed at creation so the sweep below keeps it.
                                        objCradle.Confirm = True
                                        g_Cradles.Add(objCradle)

                                        ' Logs the new port under message key Message625.
                                        message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message625"), objCradle.CommPort, "", "")
                                        WriteLogList(1, message)
                                    Else
                                        objCradle.Confirm = True
                                    End If
                                End If
                            Next
                            rkey.Close()
                        End If
                    End If
                Next
            End SyncLock

            ' Walks backwards so removing a cradle does not shift the indexes still to be visited.
            For v = g_Cradles.Count - 1 To 0 Step -1
                objCradle = g_Cradles(v)
                If objCradle.Confirm = False Then
                    result = False
                    ' Polling is stopped before the cradle leaves the list.
                    objCradle.AbortPolling()
                    g_Cradles.RemoveByPort(objCradle.CommPort)
                    message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), objCradle.CommPort, "", "")
                    WriteLogList(1, message)
                End If
            Next
        Catch objUnauthorizedException As UnauthorizedAccessException
            g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
        Catch objThreadAbortException As System.Threading.ThreadAbortException
        Catch objException As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, objException.Message & vbCrLf & objException.StackTrace)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Background loop that never returns on its own; it waits five seconds at start and then runs
    ''' a pass about every 100 ms. A pass acts only while m_EnableAutoProcess is True.
    ''' </summary>
    Friend Sub AutoProcessCheck()
        Dim Message As String = Nothing
        Dim objGas1Select As frmGas1Select
        Dim Fault As Short
        Dim gas2 As Short, gas3 As Short

        Thread.Sleep(5000)

        Do
            Try
                If m_EnableAutoProcess Then
                    Dim CX2Standby As Boolean = False
                    Dim BumpStandby As Boolean = False
                    Dim CalibrationStandby As Boolean = False
                    Dim CX2 As Boolean = False
                    Dim h_CX2 As Boolean = False
                    Dim BumpCount As Integer = 0
                    Dim CalCount As Integer = 0
                    Dim BumpNum As Integer = 0
                    Dim CalNum As Integer = 0

                    ' Gathers state over all devices: any device in Standby, Alarm, StandAlone or
                    ' Purge blocks the run, and the standby flags and per-model counts choose what
                    ' to run.
                    For Each objCradle As BaseCradle In g_Cradles
                        Dim objDevice As BaseDevice
                        objDevice = objCradle.Device


                        If Not objDevice Is Nothing Then
                            Select Case objDevice.Status
                                Case BaseDevice.EnumStatus.Standby, BaseDevice.EnumStatus.Alarm, BaseDevice.EnumStatus.StandAlone, BaseDevice.EnumStatus.Purge
                                    CX2Standby = True
                            End Select

                            Select Case objDevice.Status
                                Case BaseDevice.EnumStatus.BumpStandby
                                    BumpStandby = True
                                Case BaseDevice.EnumStatus.CalibrationStandby
                                    CalibrationStandby = True
                            End Select

                            If objDevice.Model = "CX-2" Then
                                CX2 = True
                            End If
                            If objDevice.Model = "GP-03" Or objDevice.Model = "HS-03" Or objDevice.Model = "CO-03" Or objDevice.Model = "OX-03" Then
                                h_CX2 = True
                            End If

                            ' The two standby flags are cumulative over the loop, so once any
                            ' device so far is in a standby state, each later device of a listed
                            ' model is counted as well.
                            If BumpStandby = True Or CalibrationStandby = True Then
                                If objDevice.Model = "CX-2" Then
                                    BumpCount = BumpCount + 1
                                ElseIf objDevice.Model = "GX-2009" Then
                                    CalCount = CalCount + 1
                                ElseIf objDevice.Model = "GX-2012" Then
                                    CalCount = CalCount + 1
                                ElseIf objDevice.Model = "GP-03" Or objDevice.Model = "HS-03" Or objDevice.Model = "CO-03" Or objDevice.Model = "OX-03" Then
                                    BumpNum += 1
                                ElseIf objDevice.Model = "GX-3R" Or objDevice.Model = "GX-3R Pro" Then
                                    CalNum = CalNum + 1
                                End If
                            End If
                        End If

                    Next


                    ' Runs only when no device blocks, at least one device waits in bump or
                    ' calibration standby, and m_AutoProcessTime has passed.
                    If Not (CX2Standby = True Or (BumpStandby = False And CalibrationStandby = False) Or m_AutoProcessTime > Now) Then

                        Try

                            ' Bump-counted models waiting alongside calibration-counted models
                            ' cannot share one run: both flags are cleared, which sends the pass
                            ' to the final branch that returns them all to Standby.
                            If BumpCount > 0 And (CalCount > 0 Or CalNum > 0) Then
                                Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "CX-2", "", "")
                                WriteLogList(1, Message)
                                BumpStandby = False
                                CalibrationStandby = False
                            ElseIf BumpNum > 0 And (CalCount > 0 Or CalNum > 0) Then
                                Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message644"), "03-Series", "", "")
                                WriteLogList(1, Message)
                                BumpStandby = False
                                CalibrationStandby = False
                            End If
                            ' With FastBump on, a device counted by CalNum mixed with any other
                            ' counted group drops only the bump flag, so a calibration run can
                            ' still follow if that flag is set.
                            If g_Setting.FastBump Then
                                If CalNum > 0 AndAlso (CalCount > 0 Or BumpCount > 0 Or BumpNum > 0) Then
                                    Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message671"), "GX-3R", "", "")
                                    WriteLogList(1, Message)
                                    BumpStandby = False
                                End If
                            End If

                            ' Cleared for the run so later passes skip; the Finally below sets it
                            ' back even when the run throws.
                            m_EnableAutoProcess = False

                            g_InAutoProcess = True
                            ' -1 is the default; the dry-gas values are set to 0 only for the
                            ' methane or isobutane ppm case tested below.
                            g_SHisDryGasZero = -1
                            g_SHisDryGasSpan = -1

                            If BumpStandby Then
                                g_AutoProcessType = 1
                                objGas1Select = New frmGas1Select
                                objGas1Select.Visible = False
                                objGas1Select.BackGroundSetup()
                                ' Fault, gas2 and gas3 come back from the hidden gas selection; a
                                ' negative Fault means the selection was cancelled.
                                objGas1Select.BackGroundOk(Fault, gas2, gas3)

                                ' Unless all-gas bump is enabled or a CX-2 device is present,
                                ' gases 2 and 3 are forced to -3, which fails both the gas2 >= 0
                                ' test and the > 0 caption and solenoid tests below.
                                If g_Setting.AutoBumpAllGas = False And CX2 = False Then
                                    gas2 = CType(-3, Short)
                                    gas3 = CType(-3, Short)
                                End If

                                ' InStr returns positions, so Or combines them bitwise and the
                                ' result is nonzero when either name is in column 1's caption;
                                ' AndAlso then treats nonzero as True.
                                If gas2 >= 0 AndAlso (InStr(dtbGasGroup.Columns(1).Caption, "CH4") Or InStr(dtbGasGroup.Columns(1).Caption, "i-C4H10")) AndAlso (InStr(dtbGasGroup.Columns(1).Caption, "ppm")) Then
                                    g_SHisDryGasZero = 0
                                    g_SHisDryGasSpan = 0
                                End If

                                If Fault >= 0 Then
                                    CloseResult()

                                    If gas2 > 0 Then
                                        ' Column captions of the selected second and third gases
                                        ' get a GAS2= or GAS3= prefix and are written to the log.
                                        dtbGasGroup.Columns(gas2).Caption = "GAS2=" & dtbGasGroup.Columns(gas2).Caption
                                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, dtbGasGroup.Columns(gas2).Caption)
                                    End If
                                    If gas3 > 0 Then
                                        dtbGasGroup.Columns(gas3).Caption = "GAS3=" & dtbGasGroup.Columns(gas3).Caption
                                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, dtbGasGroup.Columns(gas3).Caption)
                                    End If

                                    setSolenoidGas(Fault, gas2, gas3)

                                    Status = EnumStatus.BUMP
                                    m_PollingThreadCommand = "ExecuteAutoBump"
                                    ' Runs on this same thread, so the next pass waits for the
                                    ' bump to finish.
                                    ExecuteAutoBump()
                                Else
                                    'Cancel
                                    For Each objCradle As BaseCradle In g_Cradles
                                        Dim objDevice As BaseDevice
                                        objDevice = objCradle.Device
                                        If Not objDevice Is Nothing Then
                                            If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                                                objDevice.Status = BaseDevice.EnumStatus.Standby
                                                objDevice.IsSelected = True
                                            End If
                                        End If
                                    Next

                                    RefreshDeviceListStatus()

                                    Message = g_ClsAppMessage.GetMessage("Message626")
                                    WriteLogList(1, Message)
                                End If

                                ' After a run or a cancel, each still-selected device is
                                ' deselected, polling is resumed and the device is flagged as
                                ' bump-processed.
                                For Each objCradle As BaseCradle In g_Cradles
                                    Dim objDevice As BaseDevice
                                    objDevice = objCradle.Device
                                    If Not objDevice Is Nothing Then
                                        If objDevice.IsSelected Then
                                            objDevice.IsSelected = False
                                            objDevice.Cradle.EnablePolling = True

                                            objDevice.AutoBumpProcDone = True
                                        End If
                                    End If
                                Next
                            ElseIf CalibrationStandby Then
                                ' Same sequence as the bump branch, with the calibration type,
                                ' settings and routine.
                                g_AutoProcessType = 0
                                objGas1Select = New frmGas1Select
                                objGas1Select.Visible = False
                                objGas1Select.BackGroundSetup()
                                objGas1Select.BackGroundOk(Fault, gas2, gas3)

                                ' Mirrors the bump rule using AutoCalAllGas.
                                If g_Setting.AutoCalAllGas = False And CX2 = False Then
                                    gas2 = CType(-3, Short)
                                    gas3 = CType(-3, Short)
                                End If

                                If gas2 >= 0 AndAlso (InStr(dtbGasGroup.Columns(1).Caption, "CH4") Or InStr(dtbGasGroup.Columns(1).Caption, "i-C4H10")) AndAlso (InStr(dtbGasGroup.Columns(1).Caption, "ppm")) Then
                                    g_SHisDryGasZero = 0
                                    g_SHisDryGasSpan = 0
                                End If

                                If Fault >= 0 Then
                                    CloseResult()

                                    If gas2 > 0 Then
                                        dtbGasGroup.Columns(gas2).Caption = "GAS2=" & dtbGasGroup.Columns(gas2).Caption
                                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, dtbGasGroup.Columns(gas2).Caption)
                                    End If
                                    If gas3 > 0 Then
                                        dtbGasGroup.Columns(gas3).Caption = "GAS3=" & dtbGasGroup.Columns(gas3).Caption
                                        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, dtbGasGroup.Columns(gas3).Caption)
                                    End If

                                    setSolenoidGas(Fault, gas2, gas3)

                                    Status = EnumStatus.CALIBRATION
                                    m_PollingThreadCommand = "ExecuteAutoCalibration"
                                    ExecuteAutoCalibration()
                                Else
                                    'Cancel
                                    For Each objCradle As BaseCradle In g_Cradles
                                        Dim objDevice As BaseDevice
                                        objDevice = objCradle.Device
                                        If Not objDevice Is Nothing Then
                                            If objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                                                objDevice.Status = BaseDevice.EnumStatus.Standby
                                                objDevice.IsSelected = True
                                            End If
                                        End If
                                    Next

                                    RefreshDeviceListStatus()

                                    Message = g_ClsAppMessage.GetMessage("Message626")
                                    WriteLogList(1, Message)
                                End If

                                ' Selected devices are deselected and flagged as
                                ' calibration-processed, and their current status is saved in
                                ' intTmp.
                                For Each objCradle As BaseCradle In g_Cradles
                                    Dim objDevice As BaseDevice
                                    objDevice = objCradle.Device
                                    If Not objDevice Is Nothing Then
                                        If objDevice.IsSelected Then
                                            objDevice.IsSelected = False

                                            objDevice.AutoCalProcDone = True
                                            objDevice.intTmp = CType(objDevice.Status, Integer)
                                        End If
                                    End If
                                Next
                            Else
                                ' Neither flag survived the checks above: every waiting device
                                ' returns to Standby, its calibration date is checked, and auto
                                ' power-off is scheduled WaitingTimeForAutoPowerOff seconds from
                                ' now.
                                For Each objCradle As BaseCradle In g_Cradles
                                    Dim objDevice As BaseDevice
                                    objDevice = objCradle.Device
                                    If Not objDevice Is Nothing Then
                                        If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Or objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby Then
                                            objDevice.Status = BaseDevice.EnumStatus.Standby
                                            CheckCalibrationDate(objDevice, True)

                                            objDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        End If
                                    End If
                                Next
                                RefreshDeviceListStatus()
                            End If

                        Catch objException As Exception
                        Finally
                            m_EnableAutoProcess = True
                        End Try
                    End If
                End If

            Catch objUnauthorizedException As UnauthorizedAccessException
                g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUG, "Catch UnauthorizedAccessException")
            Catch objThreadAbortException As System.Threading.ThreadAbortException
            Catch objException As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, objException.Message & vbCrLf & objException.StackTrace)
                ' Logs message key Message620 with "?" in place of a port.
                Message = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message620"), "?", "", "")
                WriteLogList(1, Message)
            Finally
                ' Runs at the end of every pass, whether or not a run happened.
                g_InAutoProcess = False
            End Try

            Thread.Sleep(100)

        Loop
    End Sub


    ''' <summary>
    ''' Invoke blocks the calling thread until the dialog on the UI thread has closed.
    ''' </summary>
    Private Sub ShowGasGroup(ByVal Value As Int16)
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateShort(AddressOf ShowGasGroup_), Value)
        Else
            ShowGasGroup_(Value)
        End If
    End Sub

    ''' <summary>
    ''' Shows the gas group dialog modally as an owned form. Cancel is turned into a raised error so
    ''' it takes the same path as a failure.
    ''' </summary>
    Private Sub ShowGasGroup_(ByVal Value As Int16)
        Dim objGasGroup As New frmGasGroup()
        Dim result As DialogResult
        Dim objOwnedForm As frmGasGroup


        Try
            objOwnedForm = g_ClsOther.GetOwnedFormByType(Me, objGasGroup.GetType())


            ' Owned while shown so EnableMenuCheck sees it in OwnedForms, and removed once it
            ' closes.
            AddOwnedForm(objGasGroup)
            result = objGasGroup.ShowDialog()
            RemoveOwnedForm(objGasGroup)
            If result = DialogResult.Cancel Then
                Err.Raise(vbObjectError + 513, , "")
            End If


        Catch objException As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, objException.Message & vbCrLf & objException.StackTrace)

            ' Each selected device still in bump standby gets back the status saved in intTmp, and
            ' polling is resumed.
            For Each objCradle As BaseCradle In g_Cradles
                Dim objDevice As BaseDevice
                objDevice = objCradle.Device
                If Not objDevice Is Nothing Then
                    If objDevice.IsSelected = True Then
                        If objDevice.Status = BaseDevice.EnumStatus.BumpStandby Then
                            objDevice.Status = objDevice.intTmp
                            objDevice.Cradle.EnablePolling = True
                        End If
                    End If
                End If
            Next

            RefreshDeviceListStatus()
            ' Lets AutoProcessCheck run again after a cancel or failure.
            m_EnableAutoProcess = True
            Return
        End Try
    End Sub

    ''' <summary>
    ''' BeginInvoke queues the work on the UI thread and returns without waiting.
    ''' </summary>
    Friend Sub CheckDeviceWin(ByVal serialNo As String, ByVal Model As String)
        BeginInvoke(New DelegateStr2(AddressOf CheckDeviceWin_), serialNo, Model)
    End Sub

    ''' <summary>
    ''' Closes the open device window for this serial number, but only while its OK button is
    ''' enabled. Models other than the ones tested here are ignored.
    ''' </summary>
    Private Sub CheckDeviceWin_(ByVal serialNo As String, ByVal Model As String)
        Dim objForm As frmDevice
        Dim objForm2012 As frmDevice2012
        If Model = "EAGLE2" Then
            objForm = GetDeviceFormBySerialNo(serialNo)
            If Not objForm Is Nothing Then
                If objForm.btnOK.Enabled Then
                    objForm.CloseByDeviceEject()
                End If
            End If
        ElseIf Model = "GX-2012" Or Model = "Gas Tracer" Then
            objForm2012 = GetDeviceFormBySerialNo2012(serialNo)
            If Not objForm2012 Is Nothing Then
                If objForm2012.btnOK.Enabled Then
                    objForm2012.CloseByDeviceEject()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' With no owned forms, GetUpperBound(0) of the empty array is -1, so menus and commands are
    ''' enabled again only once every owned dialog is closed.
    ''' </summary>
    Private Sub EnableMenuCheck()
        If OwnedForms.GetUpperBound(0) < 0 Then
            EnableMenu(True)
            CommandEnable(0)
        End If
    End Sub

    ''' <summary>
    ''' Returns the date part of the earliest among the per-channel latest calibration dates for the
    ''' newest load of this serial number, or 1900-01-01 when none is found. The connection is
    ''' always closed; errors reach the caller.
    ''' </summary>
    Private Function LeastCalDate(ByVal serialno As String) As Date
        Dim objcon As DockingE2.General.OleDbCon = Nothing
        Dim dr As System.Data.Common.DbDataReader
        Dim cmd As String
        Dim LoadDate As Date
        Dim i As Integer
        Dim MODEL As String = ""
        Dim ID As Integer
        Dim obj As Object
        Dim gasCnt As Integer

        Try
            objcon = New DockingE2.General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)

            cmd = " SELECT "
            cmd &= " MAX(LOAD_DATE),MODEL,ID"
            cmd &= " FROM IDS "
            ' Rows are grouped by model and ID; the read loop keeps the last row, so with several
            ' groups the last one read supplies LoadDate, MODEL and ID.
            cmd &= " WHERE SERIALNO = " & objcon.Val2SqlStr(serialno) & " GROUP BY MODEL,ID"
            dr = objcon.SelectSql(cmd)

            While dr.Read
                LoadDate = CDate(dr.GetValue(0))
                MODEL = CStr(dr.GetValue(1))
                ID = CInt(dr.GetValue(2))
            End While
            ' Every model except GX-2012 keeps gasCnt at 1; for GX-2012 the stored reminder
            ' setting is read instead.
            gasCnt = 1
            If MODEL = "GX-2012" Then
                cmd = " SELECT "
                cmd &= " CAL_REMINDER_GAS"
                cmd &= " FROM SETUP2012 "
                cmd &= " WHERE ID = " & ID
                obj = objcon.SelectSqlScalar(cmd)
                gasCnt = CInt(obj)
            End If

            cmd = "SELECT MIN(CAL_DATE)"
            cmd &= " FROM ("

            ' Builds seven subqueries joined by UNION, one per channel: each takes the latest
            ' CAL_DATE of that channel over the ports of this load whose channel map is nonzero,
            ' and the outer MIN picks the earliest of them.
            For i = 1 To 7
                cmd &= " SELECT "
                cmd &= " MAX(p.CAL_DATE" & i & ") as CAL_DATE"
                cmd &= " FROM PORT p, IDS i "
                cmd &= " WHERE i.SERIALNO = " & objcon.Val2SqlStr(serialno)
                cmd &= "  AND i.ID = p.ID "
                ' Both sides render the load date as the same year/month/day hour:minute:second
                ' text, so the row is matched to the second.
                cmd &= "  AND FORMAT(i.LOAD_DATE,'yyyy/mm/dd hh:nn:ss') = '" & Format(LoadDate, "yyyy/MM/dd HH:mm:ss") & "'"
                cmd &= "  AND p.CHANNEL_MAP" & i & " <> 0 "
                ' With a reminder setting of 0, channels whose sensor type is 6 or 7 are left out
                ' of the minimum.
                If gasCnt = 0 Then
                    cmd &= "  AND p.SENSOR_TYPE" & i & " <> " & 6
                    cmd &= "  AND p.SENSOR_TYPE" & i & " <> " & 7
                End If

                ' Subqueries 1 to 6 end in UNION; the seventh closes the derived table.
                cmd &= IIf(i < 7, " UNION ", ")")
            Next

            obj = objcon.SelectSqlScalar(cmd)


            ' With no mapped channel or no calibration date, MIN gives NULL and the 1900-01-01
            ' value is returned; otherwise the time of day is dropped.
            If obj Is System.DBNull.Value = False Then
                Return CDate(obj).Date
            Else
                Return New Date(1900, 1, 1)
            End If

        Finally
            If objcon Is Nothing = False Then
                objcon.Disconnect()
                objcon = Nothing
            End If
        End Try
    End Function

End Class
