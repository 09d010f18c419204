''' <summary>
''' The GX-2012 (and Gas Tracer) instrument window: the settings GX2012.InsertDeviceLog stores in
''' SETUP2012, FACTORY2012 and OTHER2012, written through GX2012's Write methods.
''' </summary>
Public Class frmDevice2012
    Inherits frmDevice

    ''' <summary>
    ''' Passes the id unchanged to frmDevice.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub

    ''' <summary>
    ''' This adds six keys to the GX-2009 set: alarm function, STEL/TWA function, peak bar, ppm auto
    ''' range, backlight and BOARD_TYPE. Every key registered here is written by WriteSettings under
    ''' the same string.
    ''' </summary>
    Protected Overrides Sub InitSettings()
        AddNum("CAL_LIMIT", "Calibration interval (days)", 0, 365)
        AddList("CAL_REMINDER", "Calibration reminder", "Off", "On")
        AddPastDue("CAL_PAST_DUE_ACT", "Calibration past due")
        AddNum("BUMP_LIMIT", "Bump test interval (days)", 0, 365)
        AddList("BUMP_REMINDER", "Bump test reminder", "Off", "On")
        AddPastDue("BUMP_PAST_DUE_ACT", "Bump test past due")
        AddValues("BUMP_TIME", "Bump test time (s)", "30", "45", "60", "90")
        AddValues("BUMP_TOLERANCE", "Bump test tolerance (%)", "10", "20", "30", "40", "50")
        AddValues("BUMP_CAL_TIME", "Calibration after failed bump (s)", "90", "120")
        AddList("BUMP_FAIL_CAL", "Calibrate after failed bump", "Off", "On")
        AddList("BUMP_FUNC", "Bump test function", "Off", "On")
        AddList("ALARM_PATTERN", "Alarm latching", "Off", "On")
        AddList("ALARM_FUNC", "Alarm function", "Off", "On")
        AddList("STEL_TWA_FUNC", "STEL/TWA function", "Off", "On")
        AddList("PEAK_BAR_DISP", "Peak bar display", "Off", "On")
        AddList("PPM_AUTO", "ppm auto range", "Off", "On")
        AddList("AUTO_ZERO", "Auto zero", "Off", "On")
        ' Backlight is given a range of 0 to 255, four times wider than the 0 to 15 of the setting
        ' below.
        AddNum("BACKLIGHT_TIME", "Backlight time", 0, 255)
        ' The key BOARD_TYPE and the caption "Customize" name the same setting, the one
        ' CustomizeWrite sends.
        AddNum("BOARD_TYPE", "Customize", 0, 15)
    End Sub

    Protected Overrides ReadOnly Property SettingTables() As String()
        Get
            ' These are the same three tables as the GX-2009 window.
            Return New String() {"SETUP2012", "FACTORY2012", "OTHER2012"}
        End Get
    End Property

    Protected Overrides Function WriteSettings(ByVal dev As BaseDevice) As Integer
        ' DirectCast throws InvalidCastException unless dev is a GX2012.
        Dim d As GX2012 = DirectCast(dev, GX2012)
        ' The Sends run in order while r is 0. For example, if the ALARM_FUNC Send returns
        ' nonzero, STEL_TWA_FUNC through BOARD_TYPE are skipped and that value is returned.
        Dim r As Integer = Send("CAL_LIMIT", Function() d.CalibrationIntervalWrite(V("CAL_LIMIT")), AddressOf d.CalibrationIntervalRead)
        If r = 0 Then r = Send("CAL_REMINDER", Function() d.CalibrationReminderWrite(V("CAL_REMINDER")), AddressOf d.CalibrationReminderRead)
        If r = 0 Then r = Send("CAL_PAST_DUE_ACT", Function() d.CalibrationPeriodCheckMethodWrite(V("CAL_PAST_DUE_ACT")), AddressOf d.CalibrationPeriodCheckMethodRead)
        If r = 0 Then r = Send("BUMP_LIMIT", Function() d.BumpIntervalWrite(V("BUMP_LIMIT")), AddressOf d.BumpIntervalRead)
        If r = 0 Then r = Send("BUMP_REMINDER", Function() d.BumpReminderWrite(V("BUMP_REMINDER")), AddressOf d.BumpReminderRead)
        If r = 0 Then r = Send("BUMP_PAST_DUE_ACT", Function() d.BumpPeriodCheckMethodWrite(V("BUMP_PAST_DUE_ACT")), AddressOf d.BumpPeriodCheckMethodRead)
        ' The four bump conditions share one comma-joined key because BumpCondWrite takes them
        ' together.
        If r = 0 Then r = Send("BUMP_TIME,BUMP_TOLERANCE,BUMP_CAL_TIME,BUMP_FAIL_CAL", _
                               Function() d.BumpCondWrite(V("BUMP_TIME"), V("BUMP_TOLERANCE"), V("BUMP_CAL_TIME"), V("BUMP_FAIL_CAL")), AddressOf d.BumpCondRead)
        If r = 0 Then r = Send("BUMP_FUNC", Function() d.BumpFuncWrite(V("BUMP_FUNC")), AddressOf d.BumpFuncRead)
        If r = 0 Then r = Send("ALARM_PATTERN", Function() d.AlarmPatternWrite(V("ALARM_PATTERN")), AddressOf d.AlarmPatternRead)
        If r = 0 Then r = Send("ALARM_FUNC", Function() d.AlarmFunctionWrite(V("ALARM_FUNC")), AddressOf d.AlarmFunctionRead)
        If r = 0 Then r = Send("STEL_TWA_FUNC", Function() d.STEL_TWAFunctionWrite(V("STEL_TWA_FUNC")), AddressOf d.STEL_TWAFunctionRead)
        If r = 0 Then r = Send("PEAK_BAR_DISP", Function() d.DispPeakBarWrite(V("PEAK_BAR_DISP")), AddressOf d.DispPeakBarRead)
        If r = 0 Then r = Send("PPM_AUTO", Function() d.ppmAutoWrite(V("PPM_AUTO")), AddressOf d.ppmAutoRead)
        If r = 0 Then r = Send("AUTO_ZERO", Function() d.AutoZeroWrite(V("AUTO_ZERO")), AddressOf d.AutoZeroRead)
        If r = 0 Then r = Send("BACKLIGHT_TIME", Function() d.LCDBacklightTimeWrite(V("BACKLIGHT_TIME")), AddressOf d.LCDBacklightTimeRead)
        ' BOARD_TYPE comes last, so it is written only after every earlier Send has returned 0.
        If r = 0 Then r = Send("BOARD_TYPE", Function() d.CustomizeWrite(V("BOARD_TYPE")), AddressOf d.CustomizeRead)
        ' 0 only when all the Sends returned 0.
        Return r
    End Function
End Class
