' Reads a cradle's stored settings (network, alarm, bump and calibration, download schedule, mail
' and time) through a chain of per-setting read calls. It also keeps a list of cradles that can be
' searched by port, by serial number or by attached device. ReadCradle2 runs each read in a fixed
' order and checks its integer status, stopping the chain only on -9 and otherwise carrying on.
' Cradles wraps CollectionBase, and its lookups walk the list in insertion order and return the
' first match. RemoveByPort and RemoveDeviceByID clear the links between a cradle and its device.
Imports DockingE2.BaseCommunication
Imports DockingE2.General
Imports DockingE2.BaseCommunication.StructureCommandResponse9
Imports DockingE2.BaseCommunication.StructureCommandResponse1
Imports DockingE2.BaseCommunication.StructureCommandResponse7


Partial Public Class CradleGX3R
    Inherits BaseCradle

    ''' <summary>
    ''' LED positions are numbered from 1, so POWER is 1 and BUMP is 5.
    ''' </summary>
    Private Enum EnumLEDPosition3R
        POWER = 1
        COPY = 2
        ALARM = 3
        CAL = 4
        BUMP = 5
    End Enum

#Region "ReadCradle2"
    ''' <summary>
    ''' Fills this cradle's setting fields by calling each read function in turn, where a nonzero
    ''' status means that read failed. Every status other than -9 is tolerated, so one failed read
    ''' still leaves the earlier and later settings filled in. A -9 raises an error that jumps to
    ''' the Catch, which logs it and skips every read still pending, so nothing reaches the caller.
    ''' </summary>
    Friend Sub ReadCradle2()
        ' Reused for every step, and each call overwrites it, so only the status of the read just
        ' made is checked.
        Dim readState As Integer = 0
        ' Formatted from message Message573 with the cradle's Address. It is rebuilt for each
        ' failing read but only used, through Err.Raise, when the status is -9.
        Dim msgErr As String = ""
        Try

            ' The LAN transfer setting is read first, and here -3 is accepted like 0 and builds no
            ' message.
            readState = LanTransRead()
            ' Example: a status of -3 skips the block, -5 builds the message and moves on, and -9
            ' builds the message and raises it.
            If readState <> 0 And readState <> -3 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            ' The MIP address and port are read only when m_LT is not -9. m_LT is not assigned in
            ' this method, so its value is set elsewhere in the class.
            If m_LT <> -9 Then
                readState = MIPaddressRead()
                If readState <> 0 Then
                    msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                    If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
                End If
                readState = MidPortRead()
                If readState <> 0 Then
                    msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                    If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
                End If
            End If
            ' From here on, the sequence runs whatever the value of m_LT.
            readState = AlarmCheckThresholdRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = BumpSettingRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = CalSettingRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            ' The status of this read is ignored, so even -9 here does not stop the chain.
            readState = GasTime23Read()
            If readState <> 0 Then
            End If

            ' The date/time read and the network reads after it (DHCP, IP, subnet mask, gateway,
            ' MAC) follow the same check-and-raise pattern.
            readState = DateTimeRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = DHCPRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = IPaddressRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = SubnetmuskRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = DefaultGatewayRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = MACaddressRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = AutoPowerOffTimeRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = PassPowerOffTimeRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = AutoDownloadRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = DownloadCycleRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = ManualDownloadRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = AutoTypeRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = AutoTimeRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = AutoWeeklyRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = PasswordSetRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = MailSettingRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            ' The mail from/to setting is read once with False and then once with True, as two
            ' separate requests that are each checked on their own.
            readState = MailFromToRead(False)
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If
            readState = MailFromToRead(True)
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = NetTimeSettingRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = DatStatusRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

            readState = AdsorbedGasRead()
            If readState <> 0 Then
                msgErr = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Address, "", "")
                If readState = -9 Then Err.Raise(vbObjectError + 513, , msgErr)
            End If

        Catch ex As Exception
            ' Both the -9 errors raised above and any unexpected exception end here. The message
            ' and stack trace are written at RELEASE level, and the exception is not rethrown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' A typed list of cradles. The lookup properties compare strings with =, so a match must be exact,
''' and only the first match in list order is returned.
''' </summary>
Public Class Cradles
    Inherits CollectionBase

    Public Sub Add(ByVal Cradle As BaseCradle)
        List.Add(Cradle)
        ' Confirm is set after the cradle is already in the list, so it is True for every cradle
        ' added through this method.
        Cradle.Confirm = True
    End Sub

    Public Sub Remove(ByVal idx As Integer)
        ' An index outside 0..Count-1 is silently ignored instead of throwing. For example, with
        ' Count 3, idx 3 or -1 returns without any change.
        If idx > Count - 1 Or idx < 0 Then Exit Sub
        List.RemoveAt(idx)
    End Sub

    Default ReadOnly Property Item(ByVal idx As Integer) As BaseCradle
        Get
            ' Unlike Remove, this has no range check, so List.Item throws
            ' ArgumentOutOfRangeException for a bad index. The Object it returns is converted to
            ' BaseCradle.
            Return List.Item(idx)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first cradle whose CommPort equals port, or Nothing when none matches.
    ''' </summary>
    ReadOnly Property CradleByPort(ByVal port As String) As BaseCradle
        Get
            Try
                For Each cradle As BaseCradle In List
                    If cradle.CommPort = port Then
                        Return cradle
                    End If
                Next
            Catch ex As Exception

            End Try
            ' Reached both when no cradle matches and when the scan threw an exception that the
            ' Catch swallowed, so callers cannot tell the two cases apart.
            Return Nothing
        End Get

    End Property

    ReadOnly Property CradleBySerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                For Each cradle As BaseCradle In List
                    ' Compares against the value read from the cradle's own SerialNumber member,
                    ' not the serial number of its device.
                    If cradle.SerialNumber.Read = serialNo Then
                        Return cradle
                    End If
                Next
            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Searches devices through their cradles, skipping cradles with no device, and returns the
    ''' first device whose SerialNo matches.
    ''' </summary>
    ReadOnly Property DeviceBySerialNo(ByVal serialNo As String) As BaseDevice
        Get
            Try
                For Each cradle As BaseCradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.SerialNo = serialNo Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Runs the same search as DeviceBySerialNo but returns the cradle that holds the device
    ''' instead of the device.
    ''' </summary>
    ReadOnly Property cradleByDeviceSerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                For Each cradle As BaseCradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.SerialNo = serialNo Then
                            Return cradle
                        End If
                    End If

                Next
            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Matches on the device's own PortName, which is a separate value from the cradle's CommPort
    ''' used by CradleByPort.
    ''' </summary>
    ReadOnly Property DeviceByPort(ByVal port As String) As BaseDevice
        Get
            Try
                For Each cradle As BaseCradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.PortName = port Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Here id is a String and is compared to Device.ID with =.
    ''' </summary>
    ReadOnly Property DeviceByID(ByVal id As String) As BaseDevice
        Get
            Try
                For Each cradle As BaseCradle In List
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.ID = id Then
                            Return cradle.Device
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Unlike the lookups, this does not stop at the first match. Every cradle whose device has
    ''' this ID loses its device reference, while the cradles themselves stay in the list.
    ''' </summary>
    Public Sub RemoveDeviceByID(ByVal id As Integer)
        Try
            For Each Cradle As BaseCradle In List
                If Not Cradle.Device Is Nothing Then
                    If Cradle.Device.ID = id Then
                        ' Only the cradle's side of the link is cleared, and the device's Cradle
                        ' reference is left as is. RemoveByPort, by contrast, clears both sides.
                        Cradle.Device = Nothing
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the cradle on the given port after closing its serial link and clearing its device.
    ''' Any exception during the loop is swallowed.
    ''' </summary>
    Public Sub RemoveByPort(ByVal port As String)
        Try
            ' The upper bound is taken from List.Count once, when the loop starts.
            For i As Integer = 0 To List.Count - 1

                Dim Cradle As BaseCradle = List.Item(i)
                If Cradle.CommPort = port Then
                    If Not Cradle.Device Is Nothing Then
                        ' The serial link is closed only when a device is attached. Both
                        ' directions of the cradle-device link are then cleared before the cradle
                        ' is disposed.
                        Cradle.SerialClose()

                        Cradle.Device.Cradle = Nothing
                        Cradle.Device = Nothing
                    End If

                    ' Dispose(True) runs whether or not a device was attached, and the cradle is
                    ' then taken out of the list.
                    Cradle.Dispose(True)
                    List.RemoveAt(i)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
End Class
