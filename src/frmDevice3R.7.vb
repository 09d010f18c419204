' Runs the one-time save of the device edited on this form when a timer fires, then reports the
' outcome and closes the form. The handler looks up the device by the header serial number,
' applies the settings through SettingDeviceAndInsertDeviceLog, and maps its return code to a user
' message. On success or failure alike it refreshes the main device list, clears the modify flags
' and re-enables cradle polling before closing. A small helper forwards a gas index to
' CheckGasSelect to get a table number.
Imports System.IO.Ports
Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

#Region "Field"

#End Region

#Region "System Define"
#End Region

#Region "Public Property"
#End Region

#Region " Private Event"
    Private Sub tmrSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSave.Tick
        Try
            ' The timer is stopped first so the save runs only once, even if it takes longer than
            ' the timer interval.
            Me.tmrSave.Enabled = False
            'Return Message
            Dim l_strMessage As String
            ' The lookup can return Nothing, and the code below checks for that before each use of
            ' the device.
            Dim l_device As BaseDevice = g_Cradles.DeviceBySerialNo(Me.txtHeaderSerialNo.Text)
            l_strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message082"), _
                                                            Trim(Me.txtHeaderSerialNo.Text), _
                                                            "", _
                                                            "")
            g_MainForm.WriteLogList(1, l_strMessage)
            ' Zero means success; -1, -2 and -3 each select a different error message below.
            Dim l_intRet As Integer = SettingDeviceAndInsertDeviceLog(l_device)
            ' The waiting form is disposed before any message box appears.
            Me.m_fmWaiting.Dispose()
            If l_device IsNot Nothing Then
                ' Pushes the device's auto power-off deadline out by the configured number of
                ' seconds from now.
                l_device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
            End If
            If l_intRet <> 0 Then
                Select Case l_intRet
                    Case -1
                        l_strMessage = g_ClsAppMessage.GetMessage("Message061")
                    Case -2
                        l_strMessage = g_ClsAppMessage.GetMessage("Message059")
                    Case -3
                        l_strMessage = g_ClsAppMessage.GetMessage("Message025")
                End Select
                MessageBox.Show(l_strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' With a zero result but no device, the log line carries both the header and body
                ' serial numbers.
                If l_device Is Nothing Then
                    l_strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message072"), _
                                                                    Trim(Me.txtHeaderSerialNo.Text), Trim(Me.txtSerialNo.Text), "")
                    g_MainForm.WriteLogList(1, l_strMessage)
                Else
                    l_strMessage = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message083"), _
                                                                    Trim(Me.txtHeaderSerialNo.Text), _
                                                                    "", _
                                                                    "")
                    g_MainForm.WriteLogList(1, l_strMessage)
                End If

            End If
            g_MainForm.RefreshDeviceList()
            ' Both modify flags are reset before Close is called.
            Me.m_IsModify = False
            Me.m_IsModifyComment = False
            If l_device IsNot Nothing Then
                l_device.Cradle.EnablePolling = True
            End If
            Me.Close()
        Catch ex As Exception
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim l_strMsg As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(l_strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " Public Method"

#End Region

#Region " Private Method"

    Private Function GetTableNo(ByVal GasIndex As Integer) As Integer
        Dim l_intTableNo As Integer = 0
        ' The helper passes the gas index straight through and returns CheckGasSelect's value
        ' unchanged.
        l_intTableNo = CheckGasSelect(GasIndex)
        Return l_intTableNo
    End Function
#End Region

End Class
