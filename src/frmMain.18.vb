' Starts a manual alarm check on the devices selected in the device list. The UI-thread routine
' checks the selection by model and state. It moves each usable device into a standby status and
' remembers the status it had before. It then asks for confirmation and restores the saved
' statuses if the user declines or the prompt fails. On confirmation it stops polling, records the
' selected serial numbers in m_selectedDeviceIDAry and hands off to a background thread, which
' runs the check under m_LockBGProcess and sets each device's auto power-off time from the result.
Imports System.Threading
Imports System.Drawing.Color
Imports System.Runtime.InteropServices
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variable"


#End Region

#Region "Function & Subroutine"

    ''' <summary>
    ''' Runs on the UI thread and returns early whenever a check fails. The worker thread is
    ''' launched only as the last step, so every check happens before polling is turned off.
    ''' </summary>
    Private Sub ManualAlarmCheck()
        '----------------------------------------
        'アラームチェック処理実行すためチェック
        '----------------------------------------
        'チェックしなければ、メッセージを出力します。
        'チェックがある場合は、手動機器と判断できる値を入力します。
        Dim objItem As Object
        Dim objCradle As BaseCradle

        Dim clsDevice As BaseDevice
        Dim intTmpCounter As Integer
        Dim intCounter As Integer

        Dim intCountCX As Integer
        Dim intCountG As Integer
        Dim intCountTMP As Integer
        Dim intCountGP03 As Integer

        Dim strMsg As String
        Dim boolCheck As Boolean
        Dim objTmp As Object

        'Empty Selected
        If lvwDevice.SelectedItems.Count = 0 Then
            strMsg = g_ClsAppMessage.GetMessage("Message044")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        'Device Count
        intCountCX = 0
        intCountTMP = 0
        intCountG = 0
        intCountGP03 = 0

        For Each objTmp In Me.lvwDevice.SelectedItems
            ' Selected rows are matched to devices through the serial-number column. A row whose
            ' serial matches no docked device returns Nothing and is skipped.
            clsDevice = g_Cradles.DeviceBySerialNo(CType(objTmp, System.Windows.Forms.ListViewItem).SubItems(Me.chdSerialNo.Index).Text)

            If clsDevice IsNot Nothing Then
                If clsDevice.Model = "CX-2" Then
                    intCountCX += 1
                ElseIf clsDevice.Model = "GX-2009" OrElse _
                    clsDevice.Model = "GX-2012" Then
                    intCountTMP += 1
                ElseIf clsDevice.Model = "GX-3R" Or _
                    clsDevice.Model = "GX-3R Pro" Then
                    intCountG += 1

                ElseIf clsDevice.Model = "GP-03" Or _
                       clsDevice.Model = "HS-03" Or _
                       clsDevice.Model = "CO-03" Or _
                       clsDevice.Model = "OX-03" Then
                    intCountGP03 += 1
                End If
            End If
        Next
        '機器のモデルチェック
        If intCountCX > 0 Or intCountTMP > 0 Or intCountG = 0 Then
            ' Any CX-2, GX-2009 or GX-2012 in the selection blocks the whole run, and at least one
            ' GX-3R or GX-3R Pro is required. For example, one GX-3R plus one CX-2 gives
            ' intCountCX=1 and is rejected, while one GX-3R plus one GP-03 passes.
            strMsg = g_ClsAppMessage.GetMessage("Message076")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If
        '搭載されている機器に、処理できない状態か否かのチェック
        '進んでいる状態の機器は処理できない
        For Each objCradle In g_Cradles
            ' Every docked device is checked, not only the selected ones, so a single busy device
            ' anywhere stops the manual check.
            clsDevice = objCradle.Device
            If clsDevice IsNot Nothing Then
                If canNewAction(clsDevice) = False Then
                    strMsg = g_ClsAppMessage.GetMessage("Message052")
                    MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Exit Sub
                End If
            End If
        Next

        intCounter = 0
        boolCheck = False

        'Selected device
        For Each objItem In Me.lvwDevice.SelectedItems
            clsDevice = g_Cradles.DeviceBySerialNo(CType(objItem, System.Windows.Forms.ListViewItem).SubItems(Me.chdSerialNo.Index).Text)

            If clsDevice IsNot Nothing Then
                If canAction(clsDevice) = True Then
                    ' Automatic processing is switched off as soon as any device is accepted; the
                    ' Catch block below switches it back on.
                    m_EnableAutoProcess = False

                    ' The numeric status is kept in intTmp so the cancel and error paths can
                    ' restore it.
                    clsDevice.intTmp = CInt(clsDevice.Status)      ' Save state

                    clsDevice.Status = BaseDevice.EnumStatus.AlarmCheckStandby

                    boolCheck = True
                Else
                    ' Devices that cannot act are deselected so the serial-number list and the
                    ' revert loops below leave them out.
                    CType(objItem, System.Windows.Forms.ListViewItem).Selected = False
                End If
            End If
        Next
        If Not boolCheck Then
            strMsg = g_ClsAppMessage.GetMessage("Message076")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        Try
            ' Do you execute an alarm check process?
            strMsg = g_ClsAppMessage.GetMessage("Message120")
            ' Any answer other than OK is treated as declining.
            If MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OKCancel) <> Windows.Forms.DialogResult.OK Then
                'Revert Status back
                For Each objTmp In lvwDevice.SelectedItems
                    clsDevice = g_Cradles.DeviceBySerialNo(CType(objTmp, System.Windows.Forms.ListViewItem).SubItems(chdSerialNo.Index).Text)
                    If clsDevice IsNot Nothing Then
                        ' Only devices still in AlarmCheckStandby are reverted, so a device whose
                        ' status has since changed is left alone.
                        If clsDevice.Status = BaseDevice.EnumStatus.AlarmCheckStandby Then
                            clsDevice.Status = CType(clsDevice.intTmp, BaseDevice.EnumStatus)
                        End If
                    End If
                Next

                RefreshDeviceListStatus()
                Exit Sub
            End If

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            'Revert Status back
            For Each objTmp In lvwDevice.SelectedItems
                clsDevice = g_Cradles.DeviceBySerialNo(CType(objTmp, System.Windows.Forms.ListViewItem).SubItems(chdSerialNo.Index).Text)
                If clsDevice IsNot Nothing Then
                    If clsDevice.Status = BaseDevice.EnumStatus.AlarmCheckStandby Then
                        clsDevice.Status = CType(clsDevice.intTmp, BaseDevice.EnumStatus)
                    End If
                End If
            Next

            RefreshDeviceListStatus()
            m_EnableAutoProcess = True
            Exit Sub
        End Try

        PollingEnable(False)
        ' The serial numbers of the still-selected rows are copied here, on the UI thread, before
        ' the worker starts.
        m_selectedDeviceIDAry.Clear()

        For intTmpCounter = 0 To Me.lvwDevice.SelectedIndices.Count - 1
            ' Indexing by position up to SelectedIndices.Count pairs each index with the matching
            ' SelectedItems entry.
            m_selectedDeviceIDAry.Add(Me.lvwDevice.SelectedItems(intTmpCounter).SubItems(chdSerialNo.Index).Text)
        Next

        m_CommandThread = New Thread(AddressOf ExecuteManualAlarmCheck)
        m_CommandThread.Name = "ExecuteManualAlarmCheck"
        ' As a background thread it does not keep the process alive when the application exits.
        m_CommandThread.IsBackground = True
        m_CommandThread.Start()
    End Sub

    ''' <summary>
    ''' Worker-thread entry point; it passes a fixed date to StartAlarmCheckProcess and then
    ''' refreshes the device list.
    ''' </summary>
    Private Sub ExecuteManualAlarmCheck()
        'Declare Variable 
        Dim strMsg As String
        Dim calDatePc As Date
        Dim boolCheckCommand As Boolean

        calDatePc = Now
        boolCheckCommand = True

        Try
            StartAlarmCheckProcess(#1/1/1900#)

            RefreshDeviceListStatus()

        Catch ex As Threading.ThreadAbortException          ' Suspended Thread

        Catch ex As Exception
            ' A thread abort is caught separately and ignored; any other error is logged and shown
            ' to the user.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
            strMsg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Holding m_LockBGProcess keeps this run from overlapping any other code that locks the same
    ''' object. The Finally block resets the form status, the UI and the communication-check flag
    ''' after success, failure or abort.
    ''' </summary>
    Private Sub StartAlarmCheckProcess(ByVal calDatePc As Date)
        Dim intResult As Integer
        Dim shtProcess As Short

        SyncLock m_LockBGProcess
            Try
                g_EnableComCheck = False

                Status = EnumStatus.ALARM_CHECK

                'Process start
                shtProcess = 1
                ' Control.Invoke runs BackProcess_ui on the UI thread and blocks this worker until
                ' it returns; 1 marks the start here, and 0 in Finally marks the end.
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), New Object() {shtProcess})

                'Title set to StandBy
                StatusButtonText(3)

                intResult = ExecuteAlarmCheck(calDatePc)

                ' A non-zero result is treated as failure. Devices still in AlarmCheck become
                ' AlarmCheckError, and every docked device, whatever its status, gets its
                ' power-off time set WaitingTimeForAutoPowerOff seconds ahead.
                If intResult <> 0 Then
                    For Each objCradle As BaseCradle In g_Cradles
                        Dim objDevice As BaseDevice = objCradle.Device
                        If objDevice IsNot Nothing Then
                            If objDevice.Status = BaseDevice.EnumStatus.AlarmCheck Then
                                objDevice.Status = BaseDevice.EnumStatus.AlarmCheckError
                            End If
                            objDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                        End If
                    Next
                Else
                    ' On success only AlarmCheckSuccess devices are scheduled, and a setting of
                    ' zero leaves their power-off time unchanged. With a setting of 30, a device
                    ' gets Now plus 30 seconds.
                    If g_Setting.WaitingTimeForAutoPowerOffAfterSuccess <> 0 Then
                        For Each objCradle As BaseCradle In g_Cradles
                            Dim objDevice As BaseDevice = objCradle.Device
                            If objDevice IsNot Nothing Then
                                If objDevice.Status = BaseDevice.EnumStatus.AlarmCheckSuccess Then
                                    objDevice.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOffAfterSuccess)
                                End If
                            End If
                        Next
                    End If
                End If

                'Title set to Ready
                StatusButtonText(0)
            Catch ex As Threading.ThreadAbortException            ' Suspended Thread
                ' Under .NET Framework a ThreadAbortException is raised again at the end of this
                ' catch, so it still reaches the handler in ExecuteManualAlarmCheck.
                intResult = -2

            Catch ex As Exception
                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbNewLine + ex.StackTrace)
                Dim strMsg As String = g_ClsAppMessage.GetMessage("Message000")
                ' Errors here go to the on-screen log list rather than a message box, since this
                ' runs off the UI thread.
                WriteLogList(1, strMsg)
            Finally
                Status = EnumStatus.STANDBY

                'Process end
                shtProcess = 0
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), New Object() {shtProcess})
                g_EnableComCheck = True
            End Try
        End SyncLock

    End Sub

End Class
