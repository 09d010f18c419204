' Partial GX2009 class that overrides the BaseDevice members for this device model, keeps a public
' flag, and declares private record layouts for logged gas data. Only DeviceConnectionConfirmRead
' talks to the device: it sets the communication timeout, builds a command from fixed pieces plus
' the caller's text, and hands it to MakeCmdStrAndSendCmdStr. Every other Integer override either
' has an empty body or explicitly returns 0. In Visual Basic an empty Integer function returns 0,
' so each of these reports the same value that DeviceConnectionConfirmRead returns on success, yet
' sends nothing. The BumpVer property reads and writes the shared m_BumpVer field, and the private
' structures only group fields, with no behaviour of their own.
Partial Public Class GX2009
    Inherits BaseDevice

#Region "A Baseã€‚ï¿½Iï¿½È‚ï¿½Ì‚ÅAï¿½Ä’ï¿½`ï¿½vï¿½È‚ï¿½ "
    ''' <summary>
    ''' Returns 0 when the send helper reports 0, passes any nonzero helper result back unchanged,
    ''' and returns -9 if anything throws. The helper's status is the only thing that decides the
    ''' outcome, because ReturnStr is never inspected after the call. If dat is Nothing,
    ''' dat.PadRight throws a NullReferenceException inside the Try, so a missing argument comes
    ''' back as -9 and does not propagate.
    ''' </summary>
    Public Overrides Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer

        Try

            ' The timeout has to be in place before the send call, since the helper runs under
            ' whatever m_CommTimeOut holds at that moment. Because this is an instance field, the
            ' TimeOutA value remains set after the method returns, and later commands on the same
            ' object inherit it unless they assign their own timeout.
            m_CommTimeOut = g_Setting.TimeOutA

            Dim CmdStr As String = "RC"
            Dim DataStr As String = "R"
            ' Pads the caller's text on the right with spaces to at least seven characters, so
            ' "AB" becomes "AB" followed by five spaces. PadRight never truncates, so a
            ' nine-character dat is sent at full length, and the command grows accordingly.
            Dim PadStr As String = dat.PadRight(7, " "c)
            ' Chr(4) is the ASCII EOT control character, and it is passed to the helper as the
            ' terminator for this command.
            Dim termstr As String = Chr(4)
            ' Starts empty and is passed to the helper, but its contents are not examined
            ' afterwards, so changing what the helper writes into it has no effect on this
            ' method's result.
            Dim ReturnStr As String = ""
            Dim Ret As Integer

            ' The command pieces go to the helper in a fixed order: command, data, padded
            ' argument, terminator and reply buffer, followed by the literal 10 and "02" exactly
            ' as written. Reordering these arguments would change what the helper builds and
            ' sends.
            Ret = MakeCmdStrAndSendCmdStr(CmdStr, DataStr, PadStr, termstr, ReturnStr, 10, "02")
            ' Any nonzero code from the helper is returned as is, so callers can tell a helper
            ' failure apart from the -9 that this method produces for exceptions.
            If Ret <> 0 Then
                Return Ret
            End If

            Return 0

        Catch ex As Exception
            ' Catches every exception type, including the null-argument case, and flattens them
            ' all into the one code -9, so the exception details are lost to the caller.
            Return -9

        End Try

    End Function

    ''' <summary>
    ''' From here to the end of the region, the overrides with empty bodies return Integer 0, the
    ''' default value, without building or sending any command. A caller comparing against 0 will
    ''' treat each of these reads and writes as successful even though no device data has moved, and
    ''' arguments such as arrays or strings are never touched, so Nothing is accepted silently.
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer
    End Function

    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function FlammablePatternRead() As Integer
    End Function

    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    End Function

    ''' <summary>
    ''' Ignores sensorValue entirely, so an empty array, a null array or an oversized array all
    ''' produce the same 0 result.
    ''' </summary>
    Public Overrides Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer

    End Function

    ''' <summary>
    ''' Written with an explicit Return 0, which gives the same result as the empty overrides around
    ''' it, and it performs no check against the device.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        Return 0
    End Function

    Public Overrides Function ConfirmationBeepRead() As Integer
    End Function

    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
    End Function

    Public Overrides Function LBModeRead() As Integer
    End Function

    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
    End Function

    Public Overrides Function LaunchBreakOnOffRead() As Integer
    End Function

    Public Overrides Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function AlarmSilenceOnOffRead() As Integer
    End Function

    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function IDVisibleOnOffRead() As Integer
    End Function

    Public Overrides Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function ZeroFollowerRead() As Integer
    End Function

    Public Overrides Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer
    End Function

    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
    End Function

    Public Overrides Function ppmRangeRead() As Integer
    End Function

    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
    End Function

    Public Overrides Function DataLogClearRead() As Integer
    End Function

    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function ShDryRead() As Integer
    End Function

    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
    End Function

    Public Overrides Function BatteryRead() As Integer
    End Function

    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function CATAlarmRead() As Integer
    End Function

    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
    End Function

    Public Overrides Function LCDContrastRead() As Integer
    End Function

    Public Overrides Function LCDContrastWrite(ByVal contrast As Integer) As Integer
    End Function

    Public Overrides Function SubADValueRead() As Integer
    End Function

    Public Overrides Function Station_UserRead() As Integer
    End Function

    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
    End Function

    Public Overrides Function GasCombinationRead() As Integer
    End Function

    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer
    End Function

    Public Overrides Function GasFullScaleRead() As Integer
    End Function

    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
    End Function

    Public Overrides Function GasDigitRead() As Integer
    End Function

    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
    End Function

    Public Overrides Function GasUnitRead() As Integer
    End Function

    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function ConversionOnOffRead() As Integer
    End Function

    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function PasswordOnOffRead() As Integer
    End Function

    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function PasswordRead() As Integer
    End Function

    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer
    End Function

    Public Overrides Function IRAutoRangeRead() As Integer
    End Function

    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
    End Function

    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
    End Function

    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
    End Function

    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
    End Function

    Public Overrides Function GasRatioRead() As Integer
    End Function

    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function ConvCntRead() As Integer
    End Function

    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer
    End Function

    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
    End Function

    Public Overrides Function GasNameRead() As Integer
    End Function

    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer
    End Function

    Public Overrides Function GasSensorTypeRead() As Integer
    End Function

    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function GasPointRead() As Integer
    End Function

    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function ZeroSuppressRead() As Integer
    End Function

    Public Overrides Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
    End Function

    Public Overrides Function CatMeEVRead() As Integer
    End Function

    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer
    End Function

    Public Overrides Function CatMeH2DARead() As Integer
    End Function

    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer
    End Function

    Public Overrides Function CatMeZeroDARead() As Integer
    End Function

    Public Overrides Function MEZeroSpanRead() As Integer
    End Function

    ''' <summary>
    ''' Both factory save and factory restore return 0 without contacting the device, so a caller
    ''' cannot tell from the result whether any stored settings changed.
    ''' </summary>
    Public Overrides Function FactorySaveSetWrite() As Integer
    End Function

    Public Overrides Function FactoryRestoreWrite() As Integer
    End Function

    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes eleven parameters and uses none of them, so argument order or value mistakes made by
    ''' callers go unnoticed here.
    ''' </summary>
    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    End Function

    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    End Function

    Public Overrides Function MEDispAliveDispRead() As Integer
    End Function

    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
    End Function

    Public Overrides Function LogaRemainDispRead() As Integer
    End Function

    Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function LoggerPointerRead() As Integer
    End Function

    Public Overrides Function SubBoardWrite() As Integer
    End Function

    Public Overrides Function ConvInfoRead(ByVal No As Integer) As Integer
    End Function

    Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal type As Integer) As Integer
    End Function

    Public Overrides Function OtherEVRead() As Integer
    End Function

    Public Overrides Function OtherEVWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function LogoDispRead() As Integer
    End Function

    Public Overrides Function LogoDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function GasNameDispRead() As Integer
    End Function

    Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function DateTimeDispRead() As Integer
    End Function

    Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function UserLogoRead() As Integer
    End Function

    Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer
    End Function

#End Region

    ''' <summary>
    ''' A pass-through to m_BumpVer with no validation and no side effects. Setting it only changes
    ''' the field, and nothing in the getter or setter triggers device communication.
    ''' </summary>
    Public Property BumpVer() As Boolean
        Get
            Return m_BumpVer
        End Get
        Set(ByVal value As Boolean)
            m_BumpVer = value
        End Set
    End Property

    ''' <summary>
    ''' One alarm record, holding a sequence number, a gas index, a timestamp and an integer event
    ''' code. Because it is a Structure, assigning it copies all four fields.
    ''' </summary>
    Private Structure GasAlarmValuesType
        Public SeqNo As Long
        Public GasNo As Integer
        Public Dates As DateTime
        Public Events As Integer
    End Structure

    ''' <summary>
    ''' One history record that stores Before and After readings together with that gas's full
    ''' scale, digit, point and unit. The IR_Hi_ fields repeat the scale, point and unit set for a
    ''' second range, so the record carries enough formatting data to present both ranges without
    ''' extra lookups.
    ''' </summary>
    Private Structure GasHistoryValuesType
        Public SeqNo As Long
        Public Before As Single
        Public After As Single
        Public GasName As String
        Public BumpJudge As Integer
        Public LunchBreak As Integer
        Public FullScale As Single
        Public Digit As Single
        Public point As Integer
        Public unit As String
        Public Ratio As Single
        Public IR_Hi_Chg As Single
        Public IR_Hi_Point As Integer
        Public IR_Hi_FullScale As Single
        Public IR_Hi_Unit As String
    End Structure

    ''' <summary>
    ''' Header for an interval log, with identifiers stored as strings, a start time and last time,
    ''' and sampling settings. The lo and hi values are paired Long fields for LEL, ppm and vol, so
    ''' each unit family has its own bound pair.
    ''' </summary>
    Private Structure GasIntervalBaseInfoType
        Public Names As String
        Public LogNo As Long
        Public Dates As DateTime
        Public Last As DateTime
        Public UserID As String
        Public StationID As String
        Public SerialNo As String
        Public FolderID As String
        Public Interval As Long
        Public Sampling As Integer
        Public BarHole As Boolean
        Public Dcount As Long
        Public LunchBreak As Integer
        Public LEL_lo As Long
        Public LEL_hi As Long
        Public ppm_lo As Long
        Public ppm_hi As Long
        Public vol_lo As Long
        Public vol_hi As Long
    End Structure

    ''' <summary>
    ''' Per-event interval record with exactly six gas event fields, Gas1Event through Gas6Event, so
    ''' one record can describe at most six gases. BaseDate is stored separately from Dates, and
    ''' CommonData is kept as a single string.
    ''' </summary>
    Private Structure GasIntervalEventType
        Public SeqNo As Long
        Public Dates As DateTime
        Public Gas1Event As Integer
        Public Gas2Event As Integer
        Public Gas3Event As Integer
        Public Gas4Event As Integer
        Public Gas5Event As Integer
        Public Gas6Event As Integer
        Public BaseDate As DateTime
        Public CommonData As String
    End Structure

    ''' <summary>
    ''' Per-gas summary for an interval list, holding the average, maximum and minimum together with
    ''' the times of the maximum and minimum, alarm thresholds, and the same IR_Hi_ range fields as
    ''' the history record. Enabled and CanInsert are independent Booleans, so both must be set
    ''' explicitly on each new value.
    ''' </summary>
    Private Structure GasIntervalListDataType
        Public Names As String
        Public FullScale As Single
        Public Digit As Single
        Public Points As Integer
        Public Units As String
        Public Avr As Single
        Public Max As Single
        Public Min As Single
        Public MaxDate As DateTime
        Public MinDate As DateTime
        Public Enabled As Boolean
        Public Warning As Single
        Public Alarm As Single
        Public Stel As Single
        Public Twa As Single
        Public Ratio As Single
        Public IR_Hi_Chg As Single
        Public IR_Hi_Point As Integer
        Public IR_Hi_FullScale As Single
        Public IR_Hi_Unit As String
        Public CanInsert As Boolean
    End Structure

    ''' <summary>
    ''' Snapshot entry in which Events is a Single, unlike the Integer Events field in the alarm
    ''' record, so copying between the two requires a numeric conversion.
    ''' </summary>
    Private Structure SnapValuesType
        Public SeqNo As Long
        Public Values As Single
        Public Events As Single
    End Structure

End Class
