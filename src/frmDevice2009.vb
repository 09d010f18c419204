''' <summary>
''' The GX-2009 instrument window: the settings GX2009.InsertDeviceLog stores in SETUP2012,
''' FACTORY2012 and OTHER2012 (the ones it stores as -1 the model lacks), written through GX2009's
''' Write methods.
''' </summary>
Public Class frmDevice2009
    Inherits frmDevice

    ''' <summary>
    ''' Passes the id straight to frmDevice; nothing else is set up here.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub

    ''' <summary>
    ''' Compared with the 03 series, this drops the STEL/TWA latching, backlight, buzzer, wake-up,
    ''' one-touch and failure-action settings and adds BUMP_FUNC. Each key must match the string
    ''' WriteSettings reads with V.
    ''' </summary>
    Protected Overrides Sub InitSettings()
        AddNum("CAL_LIMIT", "Calibration interval (days)", 0, 365)
        AddList("CAL_REMINDER", "Calibration reminder", "Off", "On")
        AddPastDue("CAL_PAST_DUE_ACT", "Calibration past due")
        AddNum("BUMP_LIMIT", "Bump test interval (days)", 0, 365)
        AddList("BUMP_REMINDER", "Bump test reminder", "Off", "On")
        AddPastDue("BUMP_PAST_DUE_ACT", "Bump test past due")
        ' Bump time, tolerance and calibration time are fixed choices rather than 0 to 255 ranges,
        ' e.g. a tolerance of only 10, 20, 30, 40 or 50 percent.
        AddValues("BUMP_TIME", "Bump test time (s)", "30", "45", "60", "90")
        AddValues("BUMP_TOLERANCE", "Bump test tolerance (%)", "10", "20", "30", "40", "50")
        AddValues("BUMP_CAL_TIME", "Calibration after failed bump (s)", "90", "120")
        AddList("BUMP_FAIL_CAL", "Calibrate after failed bump", "Off", "On")
        AddList("BUMP_FUNC", "Bump test function", "Off", "On")
        AddList("ALARM_PATTERN", "Alarm latching", "Off", "On")
        AddList("AUTO_ZERO", "Auto zero", "Off", "On")
    End Sub

    Protected Overrides ReadOnly Property SettingTables() As String()
        Get
            ' OTHER2012 is listed in addition to the two tables the 03 series uses.
            Return New String() {"SETUP2012", "FACTORY2012", "OTHER2012"}
        End Get
    End Property

    Protected Overrides Function WriteSettings(ByVal dev As BaseDevice) As Integer
        ' DirectCast throws InvalidCastException for anything but a GX2009.
        Dim d As GX2009 = DirectCast(dev, GX2009)
        ' The Sends run in this order while r stays 0; the first nonzero result stops all later
        ' ones and is what the function returns.
        Dim r As Integer = Send("CAL_LIMIT", Function() d.CalibrationIntervalWrite(V("CAL_LIMIT")), AddressOf d.CalibrationIntervalRead)
        If r = 0 Then r = Send("CAL_REMINDER", Function() d.CalibrationReminderWrite(V("CAL_REMINDER")), AddressOf d.CalibrationReminderRead)
        If r = 0 Then r = Send("CAL_PAST_DUE_ACT", Function() d.CalibrationPeriodCheckMethodWrite(V("CAL_PAST_DUE_ACT")), AddressOf d.CalibrationPeriodCheckMethodRead)
        If r = 0 Then r = Send("BUMP_LIMIT", Function() d.BumpIntervalWrite(V("BUMP_LIMIT")), AddressOf d.BumpIntervalRead)
        If r = 0 Then r = Send("BUMP_REMINDER", Function() d.BumpReminderWrite(V("BUMP_REMINDER")), AddressOf d.BumpReminderRead)
        If r = 0 Then r = Send("BUMP_PAST_DUE_ACT", Function() d.BumpPeriodCheckMethodWrite(V("BUMP_PAST_DUE_ACT")), AddressOf d.BumpPeriodCheckMethodRead)
        ' One comma-joined key, because BumpCondWrite sends all four bump conditions in a single
        ' call.
        If r = 0 Then r = Send("BUMP_TIME,BUMP_TOLERANCE,BUMP_CAL_TIME,BUMP_FAIL_CAL", _
                               Function() d.BumpCondWrite(V("BUMP_TIME"), V("BUMP_TOLERANCE"), V("BUMP_CAL_TIME"), V("BUMP_FAIL_CAL")), AddressOf d.BumpCondRead)
        ' BUMP_FUNC follows the bump conditions, so it is not sent when BumpCondWrite's Send
        ' returns nonzero.
        If r = 0 Then r = Send("BUMP_FUNC", Function() d.BumpFuncWrite(V("BUMP_FUNC")), AddressOf d.BumpFuncRead)
        If r = 0 Then r = Send("ALARM_PATTERN", Function() d.AlarmPatternWrite(V("ALARM_PATTERN")), AddressOf d.AlarmPatternRead)
        If r = 0 Then r = Send("AUTO_ZERO", Function() d.AutoZeroWrite(V("AUTO_ZERO")), AddressOf d.AutoZeroRead)
        Return r
    End Function
End Class
