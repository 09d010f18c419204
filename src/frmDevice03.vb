''' <summary>
''' The 03-series (GP-03, OX-03, HS-03, CO-03) instrument window: the settings
''' sereis03.InsertDeviceLog stores in SETUP2012 and FACTORY2012, written through sereis03's Write
''' methods.
''' </summary>
Public Class frmDevice03
    Inherits frmDevice

    ''' <summary>
    ''' Hands the id to frmDevice unchanged; this class keeps no state of its own and only supplies
    ''' the setting list, the table names and the write sequence below.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub

    ''' <summary>
    ''' Every key registered here is read back with V in WriteSettings under exactly the same
    ''' string, so renaming it on one side alone breaks the pairing. The two intervals allow 0 to
    ''' 365 days, the bump, backlight and one-touch times 0 to 255, and the buzzer and failure
    ''' action only 0 to 9.
    ''' </summary>
    Protected Overrides Sub InitSettings()
        AddNum("CAL_LIMIT", "Calibration interval (days)", 0, 365)
        AddList("CAL_REMINDER", "Calibration reminder", "Off", "On")
        AddPastDue("CAL_PAST_DUE_ACT", "Calibration past due")
        AddNum("BUMP_LIMIT", "Bump test interval (days)", 0, 365)
        AddList("BUMP_REMINDER", "Bump test reminder", "Off", "On")
        AddPastDue("BUMP_PAST_DUE_ACT", "Bump test past due")
        AddNum("BUMP_TIME", "Bump test time (s)", 0, 255)
        AddNum("BUMP_TOLERANCE", "Bump test tolerance (%)", 0, 255)
        AddNum("BUMP_CAL_TIME", "Calibration after failed bump (s)", 0, 255)
        AddList("BUMP_FAIL_CAL", "Calibrate after failed bump", "Off", "On")
        AddList("ALARM_PATTERN", "Alarm latching", "Off", "On")
        AddList("ALARM_PATTERN2ND", "Alarm latching (STEL/TWA)", "Off", "On")
        AddList("AUTO_ZERO", "Auto zero", "Off", "On")
        AddNum("BACKLIGHT_TIME", "Backlight time", 0, 255)
        AddNum("BUZZER_SELECT", "Buzzer", 0, 9)
        AddList("AUTO_WAKEUP", "Auto wake-up", "Off", "On")
        ' WAKEUP_TIME is the only free-text entry in this list, unlike the ranged numbers and the
        ' Off/On lists around it.
        AddText("WAKEUP_TIME", "Wake-up time", 10)
        AddNum("ONE_TOUCH_CAL_TIME", "One-touch calibration time", 0, 255)
        AddNum("FAIL_ACT", "After a failed test", 0, 9)
    End Sub

    Protected Overrides ReadOnly Property SettingTables() As String()
        Get
            ' A new array is built on each read, so a caller that changes the returned array
            ' affects no other caller.
            Return New String() {"SETUP2012", "FACTORY2012"}
        End Get
    End Property

    Protected Overrides Function WriteSettings(ByVal dev As BaseDevice) As Integer
        ' DirectCast throws InvalidCastException unless dev is a sereis03, so this window can only
        ' be given that device class.
        Dim d As sereis03 = DirectCast(dev, sereis03)
        ' Each Send pairs a key with a write lambda and the matching Read method. r keeps the
        ' first nonzero result and every later line is skipped once it is set, so if CAL_REMINDER
        ' returns nonzero, nothing from CAL_PAST_DUE_ACT onward is sent.
        Dim r As Integer = Send("CAL_LIMIT", Function() d.CalibrationIntervalWrite(V("CAL_LIMIT")), AddressOf d.CalibrationIntervalRead)
        If r = 0 Then r = Send("CAL_REMINDER", Function() d.CalibrationReminderWrite(V("CAL_REMINDER")), AddressOf d.CalibrationReminderRead)
        If r = 0 Then r = Send("CAL_PAST_DUE_ACT", Function() d.CalibrationPeriodCheckMethodWrite(V("CAL_PAST_DUE_ACT")), AddressOf d.CalibrationPeriodCheckMethodRead)
        If r = 0 Then r = Send("BUMP_LIMIT", Function() d.BumpIntervalWrite(V("BUMP_LIMIT")), AddressOf d.BumpIntervalRead)
        If r = 0 Then r = Send("BUMP_REMINDER", Function() d.BumpReminderWrite(V("BUMP_REMINDER")), AddressOf d.BumpReminderRead)
        If r = 0 Then r = Send("BUMP_PAST_DUE_ACT", Function() d.BumpPeriodCheckMethodWrite(V("BUMP_PAST_DUE_ACT")), AddressOf d.BumpPeriodCheckMethodRead)
        ' BumpCondWrite takes all four bump conditions in one call, so they go under one
        ' comma-joined key and succeed or fail together.
        If r = 0 Then r = Send("BUMP_TIME,BUMP_TOLERANCE,BUMP_CAL_TIME,BUMP_FAIL_CAL", _
                               Function() d.BumpCondWrite(V("BUMP_TIME"), V("BUMP_TOLERANCE"), V("BUMP_CAL_TIME"), V("BUMP_FAIL_CAL")), AddressOf d.BumpCondRead)
        If r = 0 Then r = Send("ALARM_PATTERN", Function() d.AlarmPatternWrite(V("ALARM_PATTERN")), AddressOf d.AlarmPatternRead)
        If r = 0 Then r = Send("ALARM_PATTERN2ND", Function() d.AlarmPattern2ndWrite(V("ALARM_PATTERN2ND")), AddressOf d.AlarmPattern2ndRead)
        If r = 0 Then r = Send("AUTO_ZERO", Function() d.AutoZeroWrite(V("AUTO_ZERO")), AddressOf d.AutoZeroRead)
        If r = 0 Then r = Send("BACKLIGHT_TIME", Function() d.LCDBacklightTimeWrite(V("BACKLIGHT_TIME")), AddressOf d.LCDBacklightTimeRead)
        If r = 0 Then r = Send("BUZZER_SELECT", Function() d.BuzzerSelectionWrite(V("BUZZER_SELECT")), AddressOf d.BuzzerSelectionRead)
        If r = 0 Then r = Send("AUTO_WAKEUP", Function() d.AutoWakeUPWrite(V("AUTO_WAKEUP")), AddressOf d.AutoWakeUPRead)
        If r = 0 Then r = Send("WAKEUP_TIME", Function() d.AutoWakeUpTimeWrite(V("WAKEUP_TIME")), AddressOf d.AutoWakeUpTimeRead)
        If r = 0 Then r = Send("ONE_TOUCH_CAL_TIME", Function() d.AutoCalTimeWrite(V("ONE_TOUCH_CAL_TIME")), AddressOf d.AutoCalTimeRead)
        If r = 0 Then r = Send("FAIL_ACT", Function() d.AfterFailWrite(V("FAIL_ACT")), AddressOf d.AfterFailRead)
        ' 0 only when every Send returned 0; otherwise it is the result of the first Send that did
        ' not.
        Return r
    End Function
End Class
