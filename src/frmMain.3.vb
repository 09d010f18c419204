' Keeps the main form's device list view in step with the shared cradle registry, and opens a
' configuration window for each selected row. RefreshDeviceListStatus moves the work onto the UI
' thread. Each row's serial-number and port cells are then looked up in g_Cradles, and the status
' and first cells are rewritten with text from GetStatusStr or GetCradleStr. A double-click or
' Enter calls ShowDeviceForm, which picks a window type by the row's model text and either reuses
' an open window or creates one. New windows are registered with AddOwnedForm, and the
' GetDeviceFormBySerialNo and GetSDMFormByCOM3R lookups find them again by scanning OwnedForms, so
' reuse depends on that registration.
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' The Index of each header, not a fixed number, locates the matching sub-item in every row, so
    ''' the columns can be reordered in the designer without breaking the cell lookups below.
    ''' </summary>
    Friend WithEvents chdSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdCOMM As System.Windows.Forms.ColumnHeader
    Friend WithEvents chdModel As System.Windows.Forms.ColumnHeader
#End Region

#Region " Refresh Device List Status "
    ''' <summary>
    ''' Asynchronous call of Refresh Device List
    ''' </summary>
    Public Sub RefreshDeviceListStatus()
        ' The refresh can be called from a worker thread, and list view controls may only be
        ' touched on the thread that created them. Control.Invoke runs the refresh on the UI
        ' thread and returns only after it has finished.
        If Me.InvokeRequired Then
            Me.Invoke(New DelegateNone(AddressOf RefreshDeviceListStatus_))
        Else
            RefreshDeviceListStatus_()
        End If
    End Sub
    ''' <summary>
    ''' Refresh Device List Status
    ''' </summary>
    Public Sub RefreshDeviceListStatus_()
        Try
            ' BeginUpdate stops the list from repainting while many cells change. The matching
            ' EndUpdate and Refresh after the loop draw everything once.
            lvwDevice.BeginUpdate()

            For Each lvi As ListViewItem In lvwDevice.Items
                ' The serial-number and port texts are read back from the row itself, so a row's
                ' identity is whatever was written into those cells when it was added.
                Dim szSerialNo As String = lvi.SubItems(chdSerialNo.Index).Text
                Dim szCommPort As String = lvi.SubItems(chdCOMM.Index).Text
                Dim unit As BaseDevice = g_Cradles.DeviceBySerialNo(szSerialNo)
                Dim cradle As BaseCradle = g_Cradles.CradleByPort(szCommPort)

                ' Device status takes priority. The cradle's error text is used only when no
                ' device with this serial is registered.
                If unit IsNot Nothing Then
                    Dim str As String = GetStatusStr(unit.Status)
                    lvi.SubItems(chdStatus.Index).Text = str

                    ' The cradle address is right-aligned to two characters so the labels line up.
                    ' For example, address 3 becomes " 3", and the first cell reads "[ 3] " plus
                    ' the status text, a line break, and the serial number.
                    Dim szAddr As String = CInt(cradle.Address).ToString.PadLeft(2, " "c)

                    lvi.SubItems(0).Text = "[" & szAddr & "] " & str & vbCrLf & szSerialNo
                Else
                    ' A row whose port cell holds exactly "___" gets no cradle lookup, and its
                    ' cells are left unchanged.
                    If szCommPort <> "___" Then
                        cradle = g_Cradles.CradleByPort(szCommPort)
                        If cradle IsNot Nothing Then
                            Dim str As String = GetCradleStr(cradle.CradleErrString)
                            lvi.SubItems(chdStatus.Index).Text = str

                            Dim szAddr As String = CInt(cradle.Address).ToString.PadLeft(2, " "c)

                            ' Unlike the device branch, this label has no second line with a
                            ' serial number, because no device was found for the row.
                            lvi.SubItems(0).Text = "[" & szAddr & "] " & str
                        End If
                    End If
                End If
            Next

            ' A width of -2 makes the ListView size the status column automatically, so longer
            ' status text is not clipped.
            lvwDevice.Columns(chdStatus.Index).Width = -2

            lvwDevice.EndUpdate()
            lvwDevice.Refresh()
        Catch ex As Exception
            ' Any failure during the refresh is logged with its stack trace, and the user sees
            ' only the generic text stored under Message000.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim szMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Get Status String
    ''' </summary>
    ''' <param name="stsCode">BaseDevice.EnumStatus</param>
    ''' <returns>Return String equivalent to status</returns>
    Private Function GetStatusStr(ByVal stsCode As BaseDevice.EnumStatus) As String
        ' Maps each device state to user-facing text from the message table. Download and
        ' ReadDevice share one message, and both Unknown and any unlisted value give an empty
        ' string, so the status cell is blanked rather than left stale.
        Select Case stsCode
            Case BaseDevice.EnumStatus.Unknown
                Return ""

            Case BaseDevice.EnumStatus.Download, BaseDevice.EnumStatus.ReadDevice
                Return g_ClsAppMessage.GetMessage("String171")

            Case BaseDevice.EnumStatus.ClearLogs
                Return g_ClsAppMessage.GetMessage("String172")

            Case BaseDevice.EnumStatus.Reload
                Return g_ClsAppMessage.GetMessage("String173")

            Case BaseDevice.EnumStatus.Bump
                Return g_ClsAppMessage.GetMessage("String174")

            Case BaseDevice.EnumStatus.BatteryLevel
                Return g_ClsAppMessage.GetMessage("String178")

            Case BaseDevice.EnumStatus.Cradle
                Return g_ClsAppMessage.GetMessage("String169")

            Case BaseDevice.EnumStatus.Populating
                Return g_ClsAppMessage.GetMessage("String175")

            Case BaseDevice.EnumStatus.Initializing
                Return g_ClsAppMessage.GetMessage("String176")

            Case BaseDevice.EnumStatus.Idle
                Return g_ClsAppMessage.GetMessage("String177")

            Case BaseDevice.EnumStatus.ReadingLog
                Return g_ClsAppMessage.GetMessage("String179")

            Case BaseDevice.EnumStatus.Ignore
                Return g_ClsAppMessage.GetMessage("String170")

            Case BaseDevice.EnumStatus.Calibration
                Return g_ClsAppMessage.GetMessage("String168")

            Case BaseDevice.EnumStatus.Testing
                Return g_ClsAppMessage.GetMessage("String166")

            Case BaseDevice.EnumStatus.Fail
                Return g_ClsAppMessage.GetMessage("String165")

            Case BaseDevice.EnumStatus.PassCalibration
                Return g_ClsAppMessage.GetMessage("String114")

            Case BaseDevice.EnumStatus.PassNoCalibration
                Return g_ClsAppMessage.GetMessage("String115")

            Case BaseDevice.EnumStatus.ResetBattery
                Return g_ClsAppMessage.GetMessage("String120")
            Case BaseDevice.EnumStatus.PendingStart
                Return g_ClsAppMessage.GetMessage("String372")
            Case BaseDevice.EnumStatus.Starting
                Return g_ClsAppMessage.GetMessage("String373")
            Case BaseDevice.EnumStatus.PendingStop
                Return g_ClsAppMessage.GetMessage("String374")
            Case BaseDevice.EnumStatus.Stopping
                Return g_ClsAppMessage.GetMessage("String378")
            Case BaseDevice.EnumStatus.DeviceRange
                Return g_ClsAppMessage.GetMessage("String379")
            ' An empty string, rather than an exception, keeps the refresh loop running for a
            ' state that has no text.
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Get Cradle Status Info
    ''' </summary>
    ''' <param name="stsCode">BaseCradle.EnumErrString</param>
    ''' <returns>Return string equivalent to status code</returns>
    Private Function GetCradleStr(ByVal stsCode As BaseCradle.EnumErrString) As String
        ' Standby and all unlisted codes return empty text, so the cradle branch of the refresh
        ' blanks the status cell for them.
        Select Case stsCode
            Case BaseCradle.EnumErrString.Standby
                Return ""
            Case BaseCradle.EnumErrString.DuplicateSerialNo
                Return g_ClsAppMessage.GetMessage("String167")
            ' Only DuplicateSerialNo produces text. Every other cradle code leaves the status blank.
            Case Else
                Return ""
        End Select
    End Function
#End Region

#Region " List View Events "
    ''' <summary>
    ''' A double-click opens the selected devices' windows in read-only mode. Edit mode is entered
    ''' only when ShowDeviceForm is called with False.
    ''' </summary>
    Private Sub lvwDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDevice.DoubleClick
        Try
            ShowDeviceForm(True)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim szMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lvwDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwDevice.KeyDown
        Try
            ' Only a plain Enter, or Enter with Shift or Ctrl, opens the windows. Alt+Enter is
            ' ignored here, and IsReadOnly is True as with the double-click.
            If e.KeyCode = Keys.Return Then 'Enter
                If Not e.Alt Then
                    ShowDeviceForm(True)
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim szMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Opens or brings forward one configuration window per selected row whose model is SDM-3R,
    ''' GX-3R or GX-3R Pro. Windows are keyed by the row's port text, not by serial number.
    ''' </summary>
    Private Sub ShowSDMForm()
        For Each lvi As ListViewItem In lvwDevice.SelectedItems
            Select Case lvi.SubItems(chdModel.Index).Text
                Case "SDM-3R", "GX-3R", "GX-3R Pro"
                    Dim sComPort As String = lvi.SubItems(chdCOMM.Index).Text
                    ' Reuse is decided by GetSDMFormByCOM3R, which finds only windows that were
                    ' earlier registered with AddOwnedForm below.
                    Dim frmSDM As frmSDMConfig = GetSDMFormByCOM3R(sComPort)
                    If frmSDM Is Nothing Then
                        'Check if password required
                        Dim CradleGX3R As CradleGX3R = g_Cradles.CradleByPort(sComPort)
                        ' The password prompt appears only when the cradle's PasswordOnOff value
                        ' is exactly 1, and it is checked against that cradle's Password. Cancel
                        ' leaves the whole method, so later selected rows are not processed
                        ' either.
                        If CradleGX3R.PasswordOnOff = 1 Then
                            Dim frmPassword As New frmPassword(CradleGX3R.Password)
                            frmPassword.PasswordType = enumPasswordTypes.enumSDM
                            Dim retval As DialogResult = frmPassword.ShowDialog()
                            If retval = Windows.Forms.DialogResult.Cancel Then Exit Sub
                            frmPassword.Dispose()
                        End If
                        frmSDM = New frmSDMConfig(sComPort)
                        ' Registering the window as owned is what lets GetSDMFormByCOM3R find it
                        ' on the next call, instead of a second window being opened for the same
                        ' port.
                        Me.AddOwnedForm(frmSDM)
                        frmSDM.Show()
                    Else
                        ' An existing window is first made visible again. It is then either
                        ' restored from the minimized state or activated, not both.
                        frmSDM.Visible = True
                        If frmSDM.WindowState = FormWindowState.Minimized Then
                            frmSDM.WindowState = FormWindowState.Normal
                        Else
                            frmSDM.Activate()
                        End If
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Show Device Configuration Form
    ''' </summary>
    Private Sub ShowDeviceForm(ByVal IsReadOnly As Boolean)
        Try
            ' With nothing selected, the method returns before the wait cursor is set.
            If lvwDevice.SelectedItems.Count = 0 Then Exit Sub

            Cursor.Current = Cursors.WaitCursor

            For Each lvi As ListViewItem In lvwDevice.SelectedItems
                Select Case lvi.SubItems(chdModel.Index).Text
                    ' Rows with these SDM model names never open a device window from here.
                    Case "SDM-E2", "SDM-2012", "SDM-2009", "SDM-CX2", "SDM-03", "SDM-3R"
                        Continue For
                    Case Else
                        ' The sub-item just past the last visible column holds a hidden number
                        ' used as the password type. For any model not named above, a value of -1
                        ' means the row has no device window, and the row is skipped.
                        If CInt(lvi.SubItems(lvwDevice.Columns.Count).Text) = -1 Then Continue For
                End Select

                Dim serialNo As String = lvi.SubItems(chdSerialNo.Index).Text
                Dim model As String = lvi.SubItems(chdModel.Index).Text

                Dim device As BaseDevice = g_Cradles.DeviceBySerialNo(serialNo)
                ' A window is opened when the serial is not registered, or when the device is in
                ' any state other than Download, ClearLogs, Reload, Bump or Calibration. A device
                ' busy with one of those five states is silently skipped.
                If device Is Nothing OrElse _
                    (device.Status <> BaseDevice.EnumStatus.Download And _
                    device.Status <> BaseDevice.EnumStatus.ClearLogs And _
                    device.Status <> BaseDevice.EnumStatus.Reload And _
                    device.Status <> BaseDevice.EnumStatus.Bump And _
                    device.Status <> BaseDevice.EnumStatus.Calibration) Then

                    ' The hidden value is parsed again here and passed to each window's
                    ' constructor, or to ReloadDevice when an existing window switches to edit
                    ' mode.
                    Dim passwordtype As Integer = CInt(lvi.SubItems(lvwDevice.Columns.Count).Text)

                    ' The model text selects one of six window types. Every branch follows the
                    ' same pattern: look up an open window by serial number, otherwise create,
                    ' register and show a new one. A model not listed here opens nothing.
                    Select Case model
                        Case "EAGLE2"
                            Dim frmDev As frmDevice = GetDeviceFormBySerialNo(serialNo)
                            If frmDev Is Nothing Then
                                ' A new window is shown before ToEditMode is called, so it is
                                ' already on screen when it switches mode. It gets no ReloadDevice
                                ' call, because the constructor already received the password
                                ' type.
                                frmDev = New frmDevice(passwordtype)
                                Me.AddOwnedForm(frmDev)
                                frmDev.Show()
                                If Not IsReadOnly Then frmDev.ToEditMode()
                            Else
                                frmDev.Visible = True
                                If frmDev.WindowState = FormWindowState.Minimized Then
                                    frmDev.WindowState = FormWindowState.Normal
                                Else
                                    frmDev.Activate()
                                End If
                                ' For a window that is already open, ToEditMode runs before
                                ' ReloadDevice. Read-only calls only bring the window forward and
                                ' leave its contents untouched.
                                If Not IsReadOnly Then
                                    frmDev.ToEditMode()
                                    frmDev.ReloadDevice(passwordtype)
                                End If
                            End If


                        ' GX-2012 and Gas Tracer rows share the same window type.
                        Case "GX-2012", "Gas Tracer"
                            Dim frmDev2012 As frmDevice2012 = GetDeviceFormBySerialNo2012(serialNo)
                            If frmDev2012 Is Nothing Then
                                frmDev2012 = New frmDevice2012(passwordtype)
                                Me.AddOwnedForm(frmDev2012)
                                frmDev2012.Show()
                                If Not IsReadOnly Then frmDev2012.ToEditMode()
                            Else
                                frmDev2012.Visible = True
                                If frmDev2012.WindowState = FormWindowState.Minimized Then
                                    frmDev2012.WindowState = FormWindowState.Normal
                                Else
                                    frmDev2012.Activate()
                                End If
                                If Not IsReadOnly Then
                                    frmDev2012.ToEditMode()
                                    frmDev2012.ReloadDevice(passwordtype)
                                End If
                            End If

                        Case "GX-2009"
                            Dim frmDev2009 As frmDevice2009 = GetDeviceFormBySerialNo2009(serialNo)
                            If frmDev2009 Is Nothing Then
                                frmDev2009 = New frmDevice2009(passwordtype)
                                Me.AddOwnedForm(frmDev2009)
                                frmDev2009.Show()
                                If Not IsReadOnly Then frmDev2009.ToEditMode()
                            Else
                                frmDev2009.Visible = True
                                If frmDev2009.WindowState = FormWindowState.Minimized Then
                                    frmDev2009.WindowState = FormWindowState.Normal
                                Else
                                    frmDev2009.Activate()
                                End If
                                If Not IsReadOnly Then
                                    frmDev2009.ToEditMode()
                                    frmDev2009.ReloadDevice(passwordtype)
                                End If
                            End If

                        Case "CX-2"
                            Dim frmDevCX2 As frmDeviceCX2 = GetDeviceFormBySerialNoCX2(serialNo)
                            If frmDevCX2 Is Nothing Then
                                frmDevCX2 = New frmDeviceCX2(passwordtype)
                                Me.AddOwnedForm(frmDevCX2)
                                frmDevCX2.Show()
                                If Not IsReadOnly Then frmDevCX2.ToEditMode()
                            Else
                                frmDevCX2.Visible = True
                                If frmDevCX2.WindowState = FormWindowState.Minimized Then
                                    frmDevCX2.WindowState = FormWindowState.Normal
                                Else
                                    frmDevCX2.Activate()
                                End If
                                If Not IsReadOnly Then
                                    frmDevCX2.ToEditMode()
                                    frmDevCX2.ReloadDevice(passwordtype)
                                End If
                            End If

                        ' Four model names share the frmDevice03 window, and the lookup tells them
                        ' apart only by serial number.
                        Case "GP-03", "OX-03", "HS-03", "CO-03"
                            Dim frmDev03 As frmDevice03 = GetDeviceFormBySerialNo03(serialNo)
                            If frmDev03 Is Nothing Then
                                frmDev03 = New frmDevice03(passwordtype)
                                Me.AddOwnedForm(frmDev03)
                                frmDev03.Show()
                                If Not IsReadOnly Then frmDev03.ToEditMode()
                            Else
                                frmDev03.Visible = True
                                If frmDev03.WindowState = FormWindowState.Minimized Then
                                    frmDev03.WindowState = FormWindowState.Normal
                                Else
                                    frmDev03.Activate()
                                End If
                                If Not IsReadOnly Then
                                    frmDev03.ToEditMode()
                                    frmDev03.ReloadDevice(passwordtype)
                                End If
                            End If

                        Case "GX-3R", "GX-3R Pro"
                            Dim frmDev3R As frmDevice3R = GetDeviceFormBySerialNo3R(serialNo)
                            If frmDev3R Is Nothing Then
                                ' Unlike the other models, a new GX-3R window is always preceded
                                ' by a password dialog, whether or not the cradle has a password
                                ' set.
                                Dim frmPassword3R As New frmPassword
                                frmPassword3R.PasswordType = enumPasswordTypes.enumGX3R
                                Dim RetVal As DialogResult = frmPassword3R.ShowDialog()
                                ' The password type is read back after the dialog closes, because
                                ' the dialog may change it, and it is copied to the new window
                                ' before Show.
                                Dim PwdType As enumPasswordTypes = frmPassword3R.PasswordType
                                ' Cancel returns from the whole method, so any later selected rows
                                ' are not opened.
                                If RetVal = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                frmPassword3R.Dispose()
                                frmDev3R = New frmDevice3R(passwordtype)
                                Me.AddOwnedForm(frmDev3R)
                                frmDev3R.PasswordType = PwdType
                                frmDev3R.Show()
                                If Not IsReadOnly Then frmDev3R.ToEditMode()
                            Else
                                frmDev3R.Visible = True
                                If frmDev3R.WindowState = FormWindowState.Minimized Then
                                    frmDev3R.WindowState = FormWindowState.Normal
                                Else
                                    frmDev3R.Activate()
                                End If
                                If Not IsReadOnly Then
                                    frmDev3R.ToEditMode()
                                    frmDev3R.ReloadDevice(passwordtype)
                                End If
                            End If

                    End Select
                End If
            Next

        Catch ex As Exception
            ' Errors from any selected row end the loop. Windows already opened stay open, the
            ' error is logged, and the generic message is shown once.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim szMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(szMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region " Device Form Reference "
    ''' <summary>
    ''' Get EAGLE2 frmDevice with a specified serial number
    ''' </summary>
    ''' <param name="serialNo">Serial Number</param>
    ''' <returns>Return frmDevice form if serial no is found, Otherwise, return Nothing</returns>
    Public Function GetDeviceFormBySerialNo(ByVal serialNo As String) As frmDevice
        ' Scans the main form's owned windows in order and returns the first frmDevice whose
        ' header serial text equals serialNo exactly. Only windows added with AddOwnedForm can be
        ' found, and Nothing means none matched.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDevice Then
                If CType(ofm, frmDevice).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDevice)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get MX2012 frmDevice2012 with a specified serial number
    ''' </summary>
    Public Function GetDeviceFormBySerialNo2012(ByVal serialNo As String) As frmDevice2012
        ' Same scan as above, limited to frmDevice2012 windows. A window of another type with the
        ' same serial number is never returned.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDevice2012 Then
                If CType(ofm, frmDevice2012).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDevice2012)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get MX2009 frmDevice2009 with specified serial number
    ''' </summary>
    Public Function GetDeviceFormBySerialNo2009(ByVal serialNo As String) As frmDevice2009
        ' Same owned-window scan, matching frmDevice2009 windows by the text in their header
        ' serial box.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDevice2009 Then
                If CType(ofm, frmDevice2009).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDevice2009)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get CX-2 frmDeviceCX2 with specified serial number
    ''' </summary>
    Public Function GetDeviceFormBySerialNoCX2(ByVal serialNo As String) As frmDeviceCX2
        ' Same owned-window scan, matching frmDeviceCX2 windows by the text in their header serial
        ' box.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDeviceCX2 Then
                If CType(ofm, frmDeviceCX2).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDeviceCX2)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get MX-03 frmDevice03 with a specified serial number
    ''' </summary>
    ''' <param name="serialNo">Serial Number</param>
    ''' <returns>Return frmDevice form if serial no is found, Otherwise, return Nothing</returns>
    Public Function GetDeviceFormBySerialNo03(ByVal serialNo As String) As frmDevice03
        ' Same owned-window scan for frmDevice03. All four models that share this window type are
        ' matched by serial text alone.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDevice03 Then
                If CType(ofm, frmDevice03).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDevice03)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get GX-3R frmDevice3R with specified serial number
    ''' </summary>
    Public Function GetDeviceFormBySerialNo3R(ByVal serialNo As String) As frmDevice3R
        ' Same owned-window scan for frmDevice3R. Both GX-3R model names resolve through this
        ' single lookup.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmDevice3R Then
                If CType(ofm, frmDevice3R).txtHeaderSerialNo.Text = serialNo Then
                    Return CType(ofm, frmDevice3R)
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Get frmSDMConfig 3R form with a specified port
    ''' </summary>
    ''' <param name="port">Comm Port</param>
    ''' <returns>Return frmSDMConfig if Comm Port is found, Otherwise, return Nothing</returns>
    ''' <remarks>SDM 3R only</remarks>
    Public Function GetSDMFormByCOM3R(ByVal port As String) As frmSDMConfig
        ' Matches frmSDMConfig windows by their CommPort value rather than by serial number, so at
        ' most one window per port is reused. The first match wins, and Nothing means no window is
        ' registered for that port.
        Dim ofm As Form
        For Each ofm In Me.OwnedForms
            If TypeOf (ofm) Is frmSDMConfig Then
                If CType(ofm, frmSDMConfig).CommPort = port Then
                    Return CType(ofm, frmSDMConfig)
                End If
            End If
        Next

        Return Nothing
    End Function
#End Region

End Class
