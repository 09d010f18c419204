''' <summary>
''' The CX-2 instrument window: the settings CX2.InsertDeviceLog stores in SETUP2012, FACTORY2012
''' and OTHER2012 (the ones it stores as -1 the model lacks), written through CX2's Write methods.
''' </summary>
Public Class frmDeviceCX2
    Inherits frmDevice

    ''' <summary>
    ''' Hands the id to frmDevice unchanged.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub

    ''' <summary>
    ''' No calibration or bump-test keys are registered for this model, only alarm latching,
    ''' display, warm-up and vibration. Each one is written by WriteSettings under the same string.
    ''' </summary>
    Protected Overrides Sub InitSettings()
        AddList("ALARM_PATTERN", "Alarm latching", "Off", "On")
        AddList("ALARM_PATTERN2ND", "Alarm latching (STEL/TWA)", "Off", "On")
        AddNum("BACKLIGHT_TIME", "Backlight time", 0, 255)
        AddList("COLD_DISTRICTS", "Cold districts", "Off", "On")
        AddList("DISP_WARMUP_TIME", "Warm-up time display", "Off", "On")
        ' Warm-up time is a number from 0 to 255 seconds, next to the Off/On switch that controls
        ' whether it is shown.
        AddNum("WARMUP_TIME", "Warm-up time (s)", 0, 255)
        AddList("VIBRATION", "Vibration", "Off", "On")
    End Sub

    Protected Overrides ReadOnly Property SettingTables() As String()
        Get
            Return New String() {"SETUP2012", "FACTORY2012", "OTHER2012"}
        End Get
    End Property

    Protected Overrides Function WriteSettings(ByVal dev As BaseDevice) As Integer
        ' DirectCast throws InvalidCastException unless dev is a CX2.
        Dim d As CX2 = DirectCast(dev, CX2)
        ' The seven Sends run in order while r is 0; the first nonzero result skips the rest and
        ' is returned, so 0 comes back only when all seven returned 0.
        Dim r As Integer = Send("ALARM_PATTERN", Function() d.AlarmPatternWrite(V("ALARM_PATTERN")), AddressOf d.AlarmPatternRead)
        If r = 0 Then r = Send("ALARM_PATTERN2ND", Function() d.AlarmPattern2ndWrite(V("ALARM_PATTERN2ND")), AddressOf d.AlarmPattern2ndRead)
        If r = 0 Then r = Send("BACKLIGHT_TIME", Function() d.LCDBacklightTimeWrite(V("BACKLIGHT_TIME")), AddressOf d.LCDBacklightTimeRead)
        If r = 0 Then r = Send("COLD_DISTRICTS", Function() d.ColdTypeWrite(V("COLD_DISTRICTS")), AddressOf d.ColdTypeRead)
        If r = 0 Then r = Send("DISP_WARMUP_TIME", Function() d.DispWarmUpTimeWrite(V("DISP_WARMUP_TIME")), AddressOf d.DispWarmUpTimeRead)
        If r = 0 Then r = Send("WARMUP_TIME", Function() d.WarmUpTimeWrite(V("WARMUP_TIME")), AddressOf d.WarmUpTimeRead)
        If r = 0 Then r = Send("VIBRATION", Function() d.VibrationWrite(V("VIBRATION")), AddressOf d.VibrationRead)
        Return r
    End Function
End Class
