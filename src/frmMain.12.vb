' Runs a bump or calibration pass over the devices sitting in cradles, and pauses the run so the
' operator can change a gas cylinder. StartBumpProcess holds m_LockBgProcess for the whole run. It
' switches the UI and status into bump mode and calls ExecuteBump. From that result it sets each
' device's status and auto power-off time, and it can then start the alarm check. Its Finally
' block always puts STANDBY, the UI and COM checking back. UseBumpFunc decides for each device
' whether its bump function is used. ChangeGASPause shuts every active device's pump and cradle
' valve, asks the operator to confirm a prompt chosen from which cradles need the cylinder, and
' then turns the pumps back on.
Option Strict Off
Option Explicit On
Option Infer On
Imports DockingE2.General.Common
Imports DockingE2.General

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'UPGRADE_NOTE: éÔŹX 5/29/2019 8:43:25 PM
    '÷±ź˝óu
    'UPGRADE_NOTE: éÔŹX 5/29/2019 8:43:25 PM
    '÷±ź˝óu

    Private Sub StartBumpProcess(ByVal IsCalibration As Boolean, ByVal isAuto As Boolean)
        'UPGRADE_NOTE: éÔŹX 5/29/2019 8:45:32 PM
        'ź˝óu
        SyncLock m_LockBgProcess

            Dim Cradle As BaseCradle
            Dim SelectDev As BaseDevice

            Dim retInt As Integer

            Try
                ' COM checking stays off for the whole run and is switched back on only in
                ' Finally, so an exception or abort cannot leave it disabled.
                g_EnableComCheck = False

                Status = EnumStatus.BUMP

                ' BackProcess_ui is called through Invoke so it runs on the form's thread. It gets
                ' 1 here to enter background mode and 0 in Finally to leave it.
                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(1))

                StatusButtonText(2)

                Dim curdate As DateTime

                ' The same curdate is passed to ExecuteBump and later to StartAlarmCheckProcess,
                ' so the alarm check works from the bump's date value.
                retInt = ExecuteBump(IsCalibration, isAuto, curdate)

                ' A nonzero result means the bump failed. Any device still in Bump becomes
                ' BumpError, and every docked device powers off WaitingTimeForAutoPowerOff seconds
                ' from now. With a setting of 60, that is one minute after this line.
                If retInt <> 0 Then
                    For Each Cradle In g_Cradles
                        SelectDev = Cradle.Device
                        If Not SelectDev Is Nothing Then
                            If SelectDev.Status = BaseDevice.EnumStatus.Bump Then SelectDev.Status = BaseDevice.EnumStatus.BumpError
                            SelectDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                        End If
                    Next
                Else
                    ' On success a setting of 0 leaves the power-off times alone. Otherwise only
                    ' devices that ended in BumpSuccess get the after-success delay.
                    If g_Setting.WaitingTimeForAutoPowerOffAfterSuccess <> 0 Then
                        For Each Cradle In g_Cradles
                            SelectDev = Cradle.Device
                            If Not SelectDev Is Nothing Then
                                If SelectDev.Status = BaseDevice.EnumStatus.BumpSuccess Then
                                    SelectDev.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOffAfterSuccess)
                                End If
                            End If
                        Next
                    End If
                End If

                StatusButtonText(0)

                If g_Setting.AlarmCheckAfterBump = True Then
                    ' m_selectedDeviceIDAry is zero-based, hence i - 1. Serials with no docked
                    ' device are skipped. Each found device keeps its bump result in intTmp before
                    ' being set to AlarmCheckStandby.
                    For i As Integer = 1 To m_selectedDeviceIDAry.Count
                        SelectDev = g_Cradles.DeviceBySerialNo(m_selectedDeviceIDAry.Item(i - 1))
                        If Not SelectDev Is Nothing Then
                            SelectDev.intTmp = SelectDev.Status
                            SelectDev.Status = BaseDevice.EnumStatus.AlarmCheckStandby
                        End If
                    Next
                    StartAlarmCheckProcess(curdate)
                    RefreshDeviceListStatus()
                End If


            Catch eTA As System.Threading.ThreadAbortException

                ' The runtime rethrows ThreadAbortException when this Catch ends, but Finally
                ' still restores the status, the UI and COM checking.
                retInt = -2

            Catch Ex As Exception

                ' Other exceptions are not rethrown. The message and stack trace go to the
                ' application log, and a generic message goes to the on-screen list.
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, Ex.Message & vbNewLine & Ex.StackTrace)
                Dim logMsg As String
                logMsg = g_ClsAppMessage.GetMessage("Message000")
                WriteLogList(1, logMsg)

            Finally

                ' Reached after success, error or abort alike, so the form never stays in BUMP.
                Status = EnumStatus.STANDBY

                Me.Invoke(New DelegateShort(AddressOf BackProcess_ui), CShort(0))

                g_EnableComCheck = True           'Źř¶}COM checkŔË¨ú

            End Try

            End SyncLock
    End Sub

    '2011/12/15 ĐŢ¸Ő µoŞG­Ű¤Ź°Ř®ÉŞşŔËĽdŞk
    'UPGRADE_NOTE: éÔŹX 5/29/2019 5:41:53 PM
    '÷±ź˝óu
    Private Function UseBumpFunc(ByVal dev As BaseDevice) As Boolean
        ' Starts from whether BumpFunc.Read() returns 1, where any other value means False. It is
        ' then forced to False for a GX-2012 whose intTmp2 is 2, or for a GX-3R or GX-3R Pro when
        ' FastBump is on. For example, a GX-3R reading 1 with FastBump on returns False.
        UseBumpFunc = IIf(dev.BumpFunc.Read = 1, True, False)

        If dev.Model = "GX-2012" AndAlso dev.intTmp2 = 2 Then UseBumpFunc = False
        '2017/03/29 ĐŢ¸Ő GX¨tĄÎ(GX-3R/ProŚSEDevice­­¨î)
        If g_Setting.FastBump AndAlso (dev.Model = "GX-3R" Or dev.Model = "GX-3R Pro") Then UseBumpFunc = False
        '2017/03/29 ĐŢ¸Ő GX¨tĄÎ(GX-3R/ProŚSEDevice­­¨î)
    End Function

    '2012/05/18 ĐŢ¸Ő ============================>
    Private Function AirTime(ByVal CallF As Boolean, ByVal airOpen As Integer, ByVal gasF As Integer) As Integer
        '2017/07/12 ĐŢ¸Ő CP304٨ĎÎ˛ł·˝[¤JŚh®É¶ˇŞş­pşâ¤Á´«
        Return airOpen
        '2017/07/12 ĐŢ¸Ő CP304٨ĎÎ˛ł·˝[¤JŚh®É¶ˇŞş­pşâ¤Á´«

    End Function
    '2012/05/18 ĐŢ¸Ő ============================>

    '---------------------------------------------------------------------------------
    '   Function    : ChangeGASPause
    '   Description : ĹÜŤó¬yÁĘ˝ü 
    '   Parameters  :
    '   Returns     : 
    '   Notes       : 20120928 ĐŢ¸ŐGX2012~3
    '---------------------------------------------------------------------------------
    'UPGRADE_NOTE: éÔŹX 5/29/2019 7:02:46 PM
    '÷±ź˝óu
    Public Sub ChangeGASPause(ByVal datRow As DataRow, ByVal cylinderCnt As Short, ByRef GAS2SelectCancel As Boolean)
        ' Cleared first so that True can only come from the operator pressing Cancel below.
        GAS2SelectCancel = False
        Dim startDate As DateTime = Now
        Dim Point1 As DateTime = startDate
        Dim retInt As Integer
        Dim SelectDev As BaseDevice
        Dim solenoidChangeFlag As Boolean = False
        Dim pumpOffFlag As Boolean = False
        Dim Det2SolenoidFlag As Boolean = False
        Dim comFlag As Boolean = False
        Dim calCnt As Short = 0
        Dim logMsg As String
        Dim intCount As Integer = 0
        Dim AxisX As Short = 0

        Dim GasValue As Short = 0
        Dim GasType As Short = 0
        For Each item In g_Cradles
            SelectDev = item.Device
            If Not SelectDev Is Nothing Then

                ' Only devices in Bump or Calibration are touched. The device pump is written off
                ' before the cradle valve.
                If SelectDev.Status = BaseDevice.EnumStatus.Bump Or _
                   SelectDev.Status = BaseDevice.EnumStatus.Calibration Then

                    'IRCŔˇşD
                    If SelectDev.Model = "EAGLE2" Then
                        ' An EAGLE2 counts when its entry at cylinderCnt - 1 contains "1". Cradle
                        ' addresses below 6 add to GasValue and the others add to GasType. With
                        ' EAGLE2s at addresses 2 and 7, both counts are 1, which selects the
                        ' Message637 prompt.
                        If Not InStr(SelectDev(cylinderCnt - 1), "1") = 0 Then
                            If SelectDev.Cradle.Address < 6 Then
                                GasValue = GasValue + 1
                            Else
                                GasType = GasType + 1
                            End If
                        End If
                    End If
                    retInt = SelectDev.BalvePompWrite(0)
                    If Not retInt = 0 Then
                        logMsg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(1, logMsg)
                        SelectDev.err = -5
                        ' A failed write is logged, marks the device err -5 and raises. The rest
                        ' of the loop and the prompt are skipped, and the error goes to the
                        ' caller.
                        Err.Raise(-2147220991, , logMsg)
                    End If
                    '
                    'UPGRADE_NOTE: item ¤T¸ü¨ď®÷°µŞk. "'CheckPortConnect'" ÄÝ©ĘŤŘ¤Á
                    'UPGRADE_NOTE: Ąu·ý item «D¶ZşĘ DLL °Ń¦ŇŞ®ÚDefault Member®ÉˇA·|µoĄÍżůżâ¬]ˇA¨ĆĄ[õ˝ĐTry...Catch¨ĎŠł¨ä°Ę§@§ą¦¨ˇC ‚ő«Q  "ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2E91-11D9-8D61-00A024A7D144"'
                    retInt = SelectDev.Cradle.ElectromagneticValveControlWrite(0)
                    If Not retInt = 0 Then
                        logMsg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(1, logMsg)
                        ' A cradle valve failure raises the same way but leaves the device's err
                        ' unchanged.
                        Err.Raise(-2147220991, , logMsg)
                    End If
                End If
            End If
        Next
        '£ü¨ěµ{©Ę


        Call ExclusiveSolenoid("sigSolenoid1")
        'UPGRADE_NOTE: éÔŹX 6/10/2019 10:56:13 PM
        '÷±ź˝óu
        If (GasValue = 0 And GasType = 0) Then
            'ÁĘ˝ü
            If (datRow("SolenoidNo") = 3) Then
                'ÁĘ˝ü3­nµĄ©ó¨ěĹÜŤó§â®ý¸űłB˛z¦Ü¦ÓŻŕ
                logMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message624"), datRow("CylinderName"), "", "")
            Else
                'GX-2012 ÁĘł»łQ30ŞşÁĘ˝ü
                logMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message651"), datRow("CylinderName"), "", "")
            End If
        Else
            ' The prompt depends on the counts. With both at zero, the choice is between
            ' SolenoidNo 3 and any other solenoid. Only low addresses gives Message636 with
            ' "(1-5)", only high addresses gives "(6-10)", and both gives Message637.
            If GasValue > 0 And GasType = 0 Then
                'IRŞ¬µ{
                logMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message636"), datRow("CylinderName"), "(1-5)", "")
            Else
                If GasValue = 0 And GasType > 0 Then
                    'Gas Typeľê¤JŞ¬µ{
                    logMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message636"), datRow("CylinderName"), "(6-10)", "")
                Else
                    'Ľ˛·ĆŞ¬µ{
                    logMsg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message637"), datRow("CylinderName"), "", "")
                End If
            End If
        End If
        WriteLogList(1, logMsg)
        Dim msgboxValue As MsgBoxResult
        ' MsgBoxResult 1 is OK. Any other answer flags the cancel and raises, so the caller can
        ' tell a cancel apart from a write failure.
        msgboxValue = MsgBox(logMsg, MsgBoxStyle.OkCancel)
        If Not msgboxValue = 1 Then
            GAS2SelectCancel = True
            Err.Raise(-2147220991, , , , )
        End If

        For Each item In g_Cradles
            SelectDev = item.Device
            If Not SelectDev Is Nothing Then
                '1¤S2Ąi¦H¦ł¤Ł¦PŞşşŢ°ÝˇA˛{ĄÜ±ř¦¨ĹÜŤó
                If (SelectDev.Status = BaseDevice.EnumStatus.Bump Or SelectDev.Status = BaseDevice.EnumStatus.Calibration) AndAlso (Not InStr(SelectDev(cylinderCnt - 1), "1") = 0 Or Not InStr(SelectDev(cylinderCnt - 2), "1") = 0) Then
                    retInt = SelectDev.BalvePompWrite(1)
                    If (Not retInt = 0) Then
                        logMsg = g_ClsAppMessage.GetMessage("Message061")
                        WriteLogList(1, logMsg)
                        SelectDev.err = -5
                        Err.Raise(-2147220991, , logMsg)
                    End If
                End If
            End If
        Next
    End Sub


End Class
