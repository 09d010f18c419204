' Handles the device list's context menu and the device deletion routine for the main form. Each
' bulk menu action (download, clear logs, power off) walks every list row, copies the row's
' selection into the matching docked device's IsSelected flag, asks for confirmation, and then,
' for each cradle whose device is flagged, turns polling off and sets that device's Status to the
' requested state. The popup handler decides which of these menu items can be used, based on the
' models, COMM column and device states of the selected rows. Deletion removes a device's stored
' records from every table in one database transaction, and only for devices that are not
' currently docked. Every handler catches its own exceptions, writes them to the application log
' and shows the generic Message000 box.
Imports System.Data.OleDb
Imports System.XML
Imports DockingE2.General
Imports System.Threading
Imports DockingE2.PublicClass
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form 設計工具產生的程式碼 "
    ''' <summary>
    ''' Sort helper used by the column-click handler to build a new ListViewItemSorter for each
    ''' click.
    ''' </summary>
    Private m_Comp As New DockingE2.General.Comparer

#Region " Fields "
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to their Click events. The popup
    ''' handler sets Enabled on each of these items every time the menu opens.
    ''' </summary>
    Friend WithEvents mniOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mniEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mniAutoScroll As System.Windows.Forms.MenuItem
    Friend WithEvents mniDownload As System.Windows.Forms.MenuItem
    Friend WithEvents mniPowerOff As System.Windows.Forms.MenuItem
    Friend WithEvents mniClearLogs As System.Windows.Forms.MenuItem
    Friend WithEvents mniSDMOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mniReload As System.Windows.Forms.MenuItem
#End Region


#End Region

#Region " Property "
    ''' <summary>
    ''' Removes every stored record for the selected, undocked devices. It runs only while the form
    ''' status is STANDBY or POLLING_STOPPED, and not while checkStatus reports the Download status.
    ''' Any Exit Sub inside the Try still runs the Finally block, so the connection is always
    ''' disconnected and the cursor restored.
    ''' </summary>
    Private Sub DeleteDevice()
        If Not (Status = EnumStatus.STANDBY) And Not (Status = EnumStatus.POLLING_STOPPED) Then Exit Sub
        If checkStatus(BaseDevice.EnumStatus.Download) Then Exit Sub

        Dim oConn As OleDbCon = Nothing
        Try
            Dim iIndex As Integer
            Dim strMessage As String
            Dim sSql As String
            Dim oDataReaer As System.Data.Common.DbDataReader
            Dim aFiles() As String = Nothing
            Dim ret As DialogResult
            Dim frmPassword As frmPassword
            Dim blPassword As Boolean
            If lvwDevice.SelectedItems.Count = 0 Then
                strMessage = g_ClsAppMessage.GetMessage("Message044")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            sSql = ""

            ' Cancel in the password dialog stops the deletion before the database is opened. The
            ' Yes and other results only set blPassword.
            frmPassword = New frmPassword
            ret = frmPassword.ShowDialog()
            If ret = DialogResult.Cancel Then
                Exit Sub
            ElseIf ret = DialogResult.Yes Then
                blPassword = True
            Else
                blPassword = False
            End If
            frmPassword.Dispose()
            Cursor.Current = Cursors.WaitCursor

            ' The connection is opened once and shared by the ID lookups and the deletes, so they
            ' all go through one OleDbCon that Finally disconnects.
            oConn = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Dim strTmpSerialNo As String = ""
            Dim serials As New List(Of String)
            Dim strIDs As String = ""
            Dim Comma As String = ""
            Dim strModel As String
            For Each oItem As ListViewItem In lvwDevice.SelectedItems
                strModel = oItem.SubItems(chdModel.Index).Text
                ' SDM-family rows are skipped: their serials are not collected and none of their
                ' IDs are looked up, so they are never deleted.
                If Not (strModel = "SDM-E2" Or strModel = "SDM-2012" Or strModel = "SDM-2009" Or strModel = "SDM-CX2" Or strModel = "SDM-03") Then
                    strTmpSerialNo = oItem.SubItems(chdSerialNo.Index).Text
                    serials.Add(strTmpSerialNo)

                    ' A device still found in a cradle by its serial number cancels the whole
                    ' deletion, even if other selected rows have already been collected. Nothing
                    ' has been deleted at this point.
                    If Not g_Cradles.DeviceBySerialNo(strTmpSerialNo) Is Nothing Then
                        strMessage = g_ClsAppMessage.GetMessage("Message053")
                        MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    ' Single quotes in the serial are doubled so the serial can sit inside a SQL
                    ' string literal.
                    sSql = "SELECT DISTINCT ID FROM IDS WHERE SERIALNO = '" & Replace(strTmpSerialNo, "'", "''") & "'"
                    oDataReaer = oConn.SelectSql(sSql)
                    While oDataReaer.Read
                        ' Builds a comma-separated ID list for the IN clauses. Comma is empty
                        ' before the first value, so there is no leading comma. Example: serial A
                        ' gives IDs 3 and 7 and serial B gives 9, which produces "3,7,9".
                        strIDs &= Comma & oDataReaer.GetValue(0)
                        Comma = ","
                    End While
                    oDataReaer.Close()
                End If
            Next
            ' Leaves without asking for confirmation when none of the selected serials has any
            ' stored IDs, which also keeps the IN clauses below from being empty.
            If strIDs = "" Then
                Exit Sub
            End If

            strMessage = g_ClsAppMessage.GetMessage("Message014")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            ' All the deletes below run inside one transaction and are committed together by
            ' CommitTrans. An exception before the commit jumps to the Catch block, so CommitTrans
            ' is never reached.
            oConn.BeginTrans()

            ' Every table except CLATESTHIST is cleared by the same ID list. The 2012 tables are
            ' cleared in the same way as the older ones.
            sSql = "DELETE"
            sSql &= " FROM IDS"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM PORT"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM SETUP"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM FACTORY"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM OTHER"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM OPT"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM INTERNAL"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM GASNAME"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM CAT_ALARM"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM TABLE_DATA"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            ' This table is keyed by SERIALNO, not ID: each selected serial's rows go.
            For Each strTmpSerialNo In serials
                sSql = "DELETE"
                sSql &= " FROM CLATESTHIST"
                sSql &= " WHERE SERIALNO = '" & Replace(strTmpSerialNo, "'", "''") & "'"
                oConn.ExecuteSql(sSql)
            Next

            sSql = "DELETE"
            sSql &= " FROM SETUP2012"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM FACTORY2012"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM OTHER2012"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM INTERNAL2012"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            sSql = "DELETE"
            sSql &= " FROM TABLE_DATA2012"
            sSql &= " WHERE ID IN (" & strIDs & ")"
            oConn.ExecuteSql(sSql)

            oConn.CommitTrans()

            If Not aFiles Is Nothing Then
                For iIndex = 0 To aFiles.GetUpperBound(0)
                    If Not aFiles(iIndex) = "" AndAlso Not Dir(aFiles(iIndex)) = "" Then
                        Kill(aFiles(iIndex))
                    End If
                Next
            End If
            ' Reloads the list so that the deleted devices disappear from it.
            RefreshDeviceList()

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            MessageBox.Show(g_ClsAppMessage.GetMessage("Message000"), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not oConn Is Nothing Then
                oConn.Disconnect()
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Marks the selected docked devices for download. A selected row is deselected in the list
    ''' when it has no docked device, or when its device is already in BumpStandby,
    ''' CalibrationStandby, ClearLogs, Reload or Download. Unselected rows clear their device's
    ''' flag, so only the current selection is acted on.
    ''' </summary>
    Private Sub mniDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniDownload.Click
        Dim strMessage As String
        Try
            Dim cradle As BaseCradle
            Dim dvc As BaseDevice
            Dim blnFlag As Boolean = False
            For Each lviSelDev As ListViewItem In lvwDevice.Items
                dvc = g_Cradles.DeviceBySerialNo(lviSelDev.SubItems(chdSerialNo.Index).Text)
                If lviSelDev.Selected Then
                    If Not dvc Is Nothing Then
                        If Not dvc.Status = BaseDevice.EnumStatus.BumpStandby And Not _
                            dvc.Status = BaseDevice.EnumStatus.CalibrationStandby And Not _
                            dvc.Status = BaseDevice.EnumStatus.ClearLogs And Not _
                            dvc.Status = BaseDevice.EnumStatus.Reload And Not dvc.Status = BaseDevice.EnumStatus.Download Then
                            blnFlag = True
                            dvc.IsSelected = True
                        Else
                            lviSelDev.Selected = False
                            dvc.IsSelected = False
                        End If
                    Else
                        lviSelDev.Selected = False
                    End If
                Else
                    If Not dvc Is Nothing Then
                        dvc.IsSelected = False
                    End If
                End If
            Next
            ' Nothing is asked or changed when no selected row passed the checks.
            If Not blnFlag Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message586")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            Else
                ' The second pass goes over the cradles rather than the list rows and uses the
                ' IsSelected flags set above. Polling on the cradle is turned off before the
                ' device status changes.
                For Each cradle In g_Cradles
                    If Not cradle.Device Is Nothing Then

                        If cradle.Device.IsSelected Then
                            cradle.EnablePolling = False
                            cradle.Device.Status = BaseDevice.EnumStatus.Download
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same selection filter and confirm-then-mark flow as the download handler, with Message590
    ''' and the ClearLogs status instead.
    ''' </summary>
    Private Sub mniClearLogs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniClearLogs.Click
        Dim strMessage As String
        Try
            Dim cradle As BaseCradle
            Dim dvc As BaseDevice
            Dim blnFlag As Boolean = False
            For Each lviSelDev As ListViewItem In lvwDevice.Items
                dvc = g_Cradles.DeviceBySerialNo(lviSelDev.SubItems(chdSerialNo.Index).Text)
                If lviSelDev.Selected Then
                    If Not dvc Is Nothing Then
                        If Not dvc.Status = BaseDevice.EnumStatus.BumpStandby And Not _
                            dvc.Status = BaseDevice.EnumStatus.CalibrationStandby And Not _
                            dvc.Status = BaseDevice.EnumStatus.ClearLogs And Not _
                            dvc.Status = BaseDevice.EnumStatus.Reload And Not dvc.Status = BaseDevice.EnumStatus.Download Then
                            blnFlag = True
                            dvc.IsSelected = True
                        Else
                            lviSelDev.Selected = False
                            dvc.IsSelected = False
                        End If
                    Else
                        lviSelDev.Selected = False
                    End If
                Else
                    If Not dvc Is Nothing Then
                        dvc.IsSelected = False
                    End If
                End If
            Next
            If Not blnFlag Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message590")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            Else
                For Each cradle In g_Cradles
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.IsSelected Then
                            cradle.EnablePolling = False
                            cradle.Device.Status = BaseDevice.EnumStatus.ClearLogs
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the parameter form for the first selected row. With no row selected, SelectedItems(0)
    ''' throws and the error goes to the Catch block. The popup handler keeps Edit disabled in that
    ''' case.
    ''' </summary>
    Private Sub mniEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniEdit.Click
        Dim strMessage As String
        Try
            Dim dvcSelected As BaseDevice
            Dim SerialNo As String
            Dim SelectedId As Integer
            Dim waittingfrm As frmWaiting

            SerialNo = lvwDevice.SelectedItems(0).SubItems(chdSerialNo.Index).Text
            dvcSelected = g_Cradles.DeviceBySerialNo(SerialNo)
            If dvcSelected Is Nothing Then
                strMessage = g_ClsAppMessage.GetMessage("Message070")
                MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            waittingfrm = New frmWaiting
            Me.AddOwnedForm(waittingfrm)
            waittingfrm.Show()
            ' Waits until PollingEnable(False) returns 0. It sleeps 10 ms between attempts and
            ' pumps messages so the waiting form keeps painting. The device form is opened only
            ' after that.
            While Not (PollingEnable(False) = 0)
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
            End While

            waittingfrm.Dispose()

            ShowDeviceForm(False)

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Unlike download and clear logs, power off does not filter by device status. Every selected
    ''' row with a docked device is marked GoOff, and rows without a device stay selected in the
    ''' list.
    ''' </summary>
    Private Sub mniPowerOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniPowerOff.Click
        Dim strMessage As String
        Try
            Dim cradle As BaseCradle
            Dim dvc As BaseDevice
            Dim blnFlag As Boolean = False
            For Each lviSelDev As ListViewItem In lvwDevice.Items
                dvc = g_Cradles.DeviceBySerialNo(lviSelDev.SubItems(chdSerialNo.Index).Text)
                If lviSelDev.Selected Then
                    If Not dvc Is Nothing Then
                        blnFlag = True
                        dvc.IsSelected = True
                    End If
                Else
                    If Not dvc Is Nothing Then
                        dvc.IsSelected = False
                    End If
                End If
            Next
            If Not blnFlag Then Exit Sub

            strMessage = g_ClsAppMessage.GetMessage("Message588")
            If MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            Else
                For Each cradle In g_Cradles
                    If Not cradle.Device Is Nothing Then
                        If cradle.Device.IsSelected Then
                            cradle.EnablePolling = False
                            cradle.Device.Status = BaseDevice.EnumStatus.GoOff
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            strMessage = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Every item starts disabled each time the menu opens, so nothing stays enabled from the
    ''' previous selection. Because items are enabled if any selected row qualifies and disabled if
    ''' any selected row is busy, the second loop wins in a mixed selection.
    ''' </summary>
    Private Sub mnuMain_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain.Popup
        Dim strCOMM As String
        Dim bResult As Boolean
        Dim dvcSelected As BaseDevice
        Dim bEnable As Boolean = False
        Dim bExist As Boolean = False
        Dim bError As Boolean = False

        Try
            mniSDMOpen.Enabled = False
            mniOpen.Enabled = False
            mniEdit.Enabled = False
            mniPowerOff.Enabled = False
            mniDownload.Enabled = False
            mniClearLogs.Enabled = False
            mniReload.Enabled = False

            If lvwDevice.SelectedItems.Count = 0 Then
                Exit Sub
            Else
                For ind As Integer = lvwDevice.SelectedItems.Count - 1 To 0 Step -1
                    strCOMM = lvwDevice.SelectedItems(ind).SubItems(chdCOMM.Index).Text
                    ' For non-SDM models, Open is always available. The device actions need a COMM
                    ' value other than "___". SDMOpen is enabled for GX-3R and GX-3R Pro here, and
                    ' for SDM-3R in the Else branch. Example: one GX-3R row with a COMM value
                    ' enables every item.
                    If Not (lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-E2" OrElse lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-2012" OrElse lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-2009" OrElse lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-CX2" OrElse lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-3R" OrElse lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-03") Then
                        mniOpen.Enabled = True
                        If Not strCOMM = "___" Then
                            If lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "GX-3R" Or lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "GX-3R Pro" Then mniSDMOpen.Enabled = True 'Set SDMOpen to be enabled when it is GX-3R and GX-3RPro
                            mniEdit.Enabled = True
                            mniDownload.Enabled = True
                            mniReload.Enabled = True
                            mniClearLogs.Enabled = True
                            mniPowerOff.Enabled = True
                        End If
                    Else
                        If (lvwDevice.SelectedItems(ind).SubItems(chdModel.Index).Text = "SDM-3R") Then
                            mniSDMOpen.Enabled = True
                        End If
                    End If
                Next ind
                For ind As Integer = lvwDevice.SelectedItems.Count - 1 To 0 Step -1
                    strCOMM = lvwDevice.SelectedItems(ind).SubItems(chdCOMM.Index).Text
                    Dim strSerialNo As String = lvwDevice.SelectedItems(ind).SubItems(chdSerialNo.Index).Text
                    dvcSelected = g_Cradles.DeviceBySerialNo(strSerialNo)
                    If Not dvcSelected Is Nothing Then
                        ' If any selected device is downloading, busy, clearing logs, reloading,
                        ' charging, discharging, in battery failure, bumping or calibrating, every
                        ' item is disabled again, whatever the first loop enabled.
                        If dvcSelected.Status = BaseDevice.EnumStatus.Download Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Busy Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.ClearLogs Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Reload Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Charge Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.BatteryFail Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Discharge Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Bump Or _
                           dvcSelected.Status = BaseDevice.EnumStatus.Calibration Then
                            mniSDMOpen.Enabled = False
                            mniOpen.Enabled = False
                            mniEdit.Enabled = False
                            mniReload.Enabled = False
                            mniPowerOff.Enabled = False
                            mniDownload.Enabled = False
                            mniClearLogs.Enabled = False
                            If dvcSelected.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                                bError = True
                            End If
                        End If
                    End If
                Next
                ' Permission settings are applied last, so they override both loops: Edit needs
                ' CanDeviceParameterSetting and SDMOpen needs CanCradleParameterSetting.
                If Not g_Setting.CanDeviceParameterSetting Then
                    mniEdit.Enabled = False
                End If
                If Not g_Setting.CanCradleParameterSetting Then
                    mniSDMOpen.Enabled = False
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Only flips the check mark.
    ''' </summary>
    Private Sub mniAutoScroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniAutoScroll.Click
        Me.mniAutoScroll.Checked = Not Me.mniAutoScroll.Checked
    End Sub
    ''' <summary>
    ''' The calls go through sender, which is an Object, so they are late-bound. The current
    ''' ListViewItemSorter must already be a Comparer; its value for the clicked column is inverted
    ''' and passed with the column to m_Comp.Sorter. Clicking the same column again therefore flips
    ''' that value each time. If the sorter is some other type or Nothing, the exception goes to the
    ''' Catch block.
    ''' </summary>
    Private Sub lvwDevice_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwDevice.ColumnClick
        Try
            ' BeginUpdate and EndUpdate stop the list from redrawing while the new sorter is
            ' installed and the items are sorted.
            sender.BeginUpdate()
            sender.ListViewItemSorter = m_Comp.Sorter(e.Column, Not CType(sender.ListViewItemSorter, DockingE2.General.Comparer)(e.Column))
            sender.Sort()
            sender.EndUpdate()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Only adds the shared logging and error message around ManualCalibration.
    ''' </summary>
    Private Sub btnCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalibration.Click
        Try
            ManualCalibration()
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim strMessage As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(strMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
