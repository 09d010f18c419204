Imports System.Globalization

''' <summary>
''' Globals shared by the whole program: the objects the start creates, the state the main window's
''' jobs share, the header type codes of LOG_HEAD, and the helpers several windows call.
''' </summary>
Public Module mdlCalibrationStation

    ' Objects the program shares; g_Setting and g_MainForm are set at the start (My.MyApplication).
    Public g_Setting As Setting
    Public g_AppLog As New General.AppLog
    Public g_ClsAppMessage As New General.AppMessage
    Public g_ClsOther As New General.Utility
    Public g_ClsStringHandler As New General.StringHandler
    Public g_MainForm As frmMain
    Public g_Cradles As New Cradles

    ''' <summary>Folder of the program; logs go to its "log" subfolder.</summary>
    Public StartupDirectory As String = ""
    ''' <summary>System database (M_RIGHTUSE, M_CRADLE, gas groups); g_Setting.DataLocation is the log database.</summary>
    Public g_SysDataLocation As String = ""
    ''' <summary>Lock taken while the next free IDS.ID (g_deviceID) is read and advanced.</summary>
    Public g_psDataLocation As New Object
    ''' <summary>Next free IDS.ID of the log database.</summary>
    Public g_deviceID As Integer
    ''' <summary>Prefix of the certificate numbers ("prefix-count").</summary>
    Public g_CertificateGUID As String = ""
    ''' <summary>Culture of the program, restored after a certificate is built in another language.</summary>
    Public curCul As String = CultureInfo.CurrentCulture.Name
    ''' <summary>Development build: shows the H2_CO-H2 sensors.</summary>
    Public g_DevEnv As Boolean = False

    ' State of the calibration and bump jobs.
    ''' <summary>-1 no ppm CH4/i-C4H10 column, 0 wet, 1 dry gas (EnumSensivity).</summary>
    Public g_SHisDryGasZero As Integer = EnumSensivity.Disable
    Public g_SHisDryGasSpan As Integer = EnumSensivity.Disable
    ''' <summary>Repeat interval of a manual calibration or bump in seconds; below 0 no repeat.</summary>
    Public g_LoadTestInterval As Integer = -1
    Public g_LoadTestAlternately As Boolean = False
    ''' <summary>Number of gas-group rows that are mixtures (header rows of dtbGasGroup).</summary>
    Public g_MixCnt As Integer
    Public dtbGasGroup As New DataTable
    Public dtbSolenoidAndGas As New DataTable
    Public g_EnableComCheck As Boolean = True
    Public g_InAutoProcess As Boolean = False
    ''' <summary>1 automatic bump test, 0 automatic calibration.</summary>
    Public g_AutoProcessType As Integer
    ''' <summary>Also copies the log list lines into the per-port command logs.</summary>
    Public g_check As Boolean = False

    ''' <summary>Date format of the #...# date literals in SQL.</summary>
    Public Const LocaleDateFormat As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>Cradle models the program accepts.</summary>
    Public Const ACCEPTDEVICE_GX As String = "SDM-GX"
    Public Const ACCEPTDEVICE_3R As String = "SDM-3R"
    Public Const ACCEPTDEVICE_E2 As String = "SDM-E2"
    Public Const ACCEPTDEVICE As String = ACCEPTDEVICE_3R

    ''' <summary>Err.Number of an error that a bump or calibration step raises after logging it.</summary>
    Public Const ERR_DEVICE_COMMAND As Integer = vbObjectError + 513
    ''' <summary>dev.err of a device command that failed.</summary>
    Public Const ERR_COMMAND As Integer = -5
    ''' <summary>dev.err of an unexpected exception during a job.</summary>
    Public Const ERR_BUMP As Integer = -9
    ''' <summary>Level of a main-window log line that is always shown.</summary>
    Public Const LOG1 As Short = 1

    ''' <summary>dev.err codes of the calibration steps.</summary>
    Public Enum EnumErrCode
        NO_ERR = 0
        BAVLE_ON_ERR = ERR_COMMAND
        UNHANDLE_EXP = ERR_BUMP
    End Enum

    ''' <summary>Levels of frmMain.WriteLogList: 1 always shown, 2 hidden when LogListMode is 1.</summary>
    Public Enum LogMode As Short
        Nomal = 1
        DebugMessage = 2
    End Enum

    Public Enum ListBoxColorType As Short
        LogError = 1
    End Enum

    ''' <summary>Dry-gas flag of CH4/i-C4H10 ppm zero and span: Disable = no such gas, Low = dry gas.</summary>
    Public Enum EnumSensivity
        Disable = -1
        Low = 1
    End Enum

    ''' <summary>Result codes of the GX-3R device commands.</summary>
    Public Enum EnumErrorCode
        RCV_OK = 0
        CHECK_SUM_ERROR = -2
        SYSTEM_ERROR = -99
    End Enum

    ''' <summary>What a password dialog unlocked.</summary>
    Public Enum enumPasswordTypes
        enumNone = 0
        enumFactory
        enumGasSelect
        enumUser
        enumMainte
        enumSDM
        enumGX3R
    End Enum

    ''' <summary>One line of a cradle's correction table (GL command): the factor below and above Boundary.</summary>
    Public Structure CorrectType
        Public GasName As String
        Public GasUnit As String
        Public LowFc As String
        Public Boundary As String
        Public HighFc As String
    End Structure

    ''' <summary>
    ''' LOG_HEAD.TYPES codes. The instrument families name the same code differently; the names that
    ''' stand for the same records carry the same number.
    ''' </summary>
    Public Enum HeaderTypeEnums
        ' Interval trend with Sampling 0 (GX2009.7.vb, sereis03.9.vb write 1 or 9)
        INTEVENT = 1
        enumHeadAlarm = 2
        enumHeadGroupList = 2
        enumHeadHistory = 3
        enumHeadGas1List = 3
        CHISTORY = 3
        ' EAGLE2's CheckDuplicate finds its histories (enumHeadHistory) under this name
        enumHeadCalibration = 3
        enumHeadAlarmEvent = 5
        enumHeadFuncSetup = 5
        Alart = 5
        enumHeadTrouble = 6
        enumHeadBITLimit = 6
        TroubleEvent = 6
        enumHeadPower = 7
        enumHeadCalGas = 7
        PowerOnOff = 7
        enumHeadInterval = 9
        enumHeadGasData = 9
        INTEVENT2 = 9
        ' EAGLE2's CheckDuplicate finds its intervals (enumHeadInterval) under this name
        enumHeadActivity = 9
        enumHeadBumpTest = 10
        enumHeadFunctionMask = 10
        BUMP = 10
        ' EAGLE2's CheckDuplicate finds its bump tests (enumHeadBumpTest) under this name
        enumHeadResponse = 10
        enumHeadSnapShot = 11
        enumHeadTm13 = 11
        SnapShot = 11
        enumHeadLeakSnapShot = 13
        enumHeadAlarmTrend = 13
        GasLeak = 13
        enumHeadSetting = 14
        enumHeadAlarmCheck = 15
        AlarmCheck = 15
        ' No code is written beside the names below; each has a number of its own.
        enumHeadConfig = 20
        enumHeadTickLimit = 21
        enumHeadEventLog = 22
        enumHeadIndex = 23
        enumHeadLightLog = 25
        enumHeadCalibGas = 27
        enumHeadCalibScale = 28
        enumHeadAbnormal = 30
        enumHeadPeak = 31
        enumHeadCalib = 32
        enumHeadCheck = 33
        EnumHeadMaintenance = 34
        enumHeadChangeData = 35
        enumHeadModelChange = 36
        EnumHeadFlowFail = 37
        enumHeadUnitChange = 38
        enumHeadAutoZero = 39
        enumHeadLicense = 40
        CALDATA = 41
        Type_BMP = 42
        Type_C3HS = 43
        Type_C4HS = 44
        Type_C4DS = 45
        Type_C4DSX = 46
        Type_CInterval = 47
        Type_CHistory = 48
        Type_CBump = 49
        Type_CTEST = 50
        Type_CLATESTHIST = 51
        TYPE_CLATESTBUMPHIST = 52
        Type_CTIME = 53
        Type_CBACKUP = 54
    End Enum

    ''' <summary>
    ''' A number as an instrument sends it, whatever the culture's decimal mark: "," and "." both
    ''' mark decimals; "&amp;H..." is read as hexadecimal. Text that is no number throws, as CSng does.
    ''' </summary>
    Public Function CSngComma(ByVal s As String) As Single
        s = Trim(s)
        If s.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then Return CSng(s)
        Return Single.Parse(s.Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Field separator of the CSV files the lists are saved as: the list separator of the culture.
    ''' </summary>
    Public Function separator() As String
        Return CultureInfo.CurrentCulture.TextInfo.ListSeparator
    End Function

    ''' <summary>
    ''' Builds dtbSolenoidAndGas, one row per cylinder of the run, from the columns of dtbGasGroup
    ''' chosen for it: the STD= column on valve 2 (GAS1), a GAS2= column on valve 3 and a GAS3=
    ''' column on valve 4, in the order of dtbGasGroup. gas1, gas2 and gas3 name these columns by
    ''' index where the caller knows them (below 1: by caption only). Columns: CylinderName (the
    ''' caption), SolenoidNo, Application (devices using the cylinder, counted by getSolenoid),
    ''' GasGroupColumn, then one column per gas (named like the gas) holding its concentration in
    ''' each cylinder that contains it.
    ''' </summary>
    Public Sub setSolenoidGas(ByVal gas1 As Integer, ByVal gas2 As Integer, ByVal gas3 As Integer)
        dtbSolenoidAndGas.Rows.Clear()
        dtbSolenoidAndGas.Columns.Clear()
        dtbSolenoidAndGas.Columns.Add("CylinderName", GetType(String))
        dtbSolenoidAndGas.Columns.Add("SolenoidNo", GetType(Integer))
        dtbSolenoidAndGas.Columns.Add("Application", GetType(Integer))
        dtbSolenoidAndGas.Columns.Add("GasGroupColumn", GetType(Integer))
        ' The header rows of dtbGasGroup hold the gases; the device rows below them hold counts.
        Dim headerRows As Integer = Math.Min(Math.Max(g_MixCnt, 1), dtbGasGroup.Rows.Count)
        For i As Integer = 1 To dtbGasGroup.Columns.Count - 1
            Dim caption As String = dtbGasGroup.Columns(i).Caption
            Dim solenoid As Integer
            If i = gas1 OrElse caption.StartsWith("STD=") Then
                solenoid = 2
            ElseIf i = gas2 OrElse caption.StartsWith("GAS2=") Then
                solenoid = 3
            ElseIf i = gas3 OrElse caption.StartsWith("GAS3=") Then
                solenoid = 4
            Else
                Continue For
            End If
            Dim row As DataRow = dtbSolenoidAndGas.NewRow()
            row("CylinderName") = caption
            row("SolenoidNo") = solenoid
            row("Application") = 0
            row("GasGroupColumn") = i
            For r As Integer = 0 To headerRows - 1
                Dim cell As Object = dtbGasGroup.Rows(r)(i)
                If cell Is DBNull.Value OrElse CStr(cell) = "" OrElse CStr(cell) = "---(---)" Then Continue For
                Dim gas As String = CStr(cell)
                If Not dtbSolenoidAndGas.Columns.Contains(gas) Then dtbSolenoidAndGas.Columns.Add(gas, GetType(Single))
                Dim name As String = "", value As String = ""
                g_ClsOther.PickupNumeric(gas, name, value)
                row(gas) = If(IsNumeric(value), CSngComma(value), 0)
            Next
            dtbSolenoidAndGas.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Whether channel index of a GX-2012 takes part in a run: its HC channel (gas name "HC")
    ''' only while the instrument is in HC mode (FlammablePattern.Data1, stored as HC_MODE, not 0);
    ''' every other channel.
    ''' </summary>
    Public Function isEnableHC(ByVal index As Integer, ByVal dev As BaseDevice) As Boolean
        If Trim(dev.Name.Read.Data(index)) <> "HC" Then Return True
        Return dev.FlammablePattern.Data1 <> 0
    End Function

    ''' <summary>Whether an instrument's gas ("NAME(conc unit)") is the gas of a cylinder.</summary>
    Public Function IsSameGas(ByVal deviceGas As String, ByVal cylinderGas As String) As Boolean
        Return Trim(deviceGas) = Trim(cylinderGas)
    End Function

    ''' <summary>
    ''' Whether a cylinder is the nitrogen zero gas an instrument's gas needs: CO2 is zeroed with
    ''' N2 (cylinders "N2(CO2 0ppm)", "N2(0)").
    ''' </summary>
    Public Function IsDependGas(ByVal deviceGas As String, ByVal cylinderGas As String) As Boolean
        Return Trim(cylinderGas).StartsWith("N2(") AndAlso Trim(deviceGas).StartsWith("CO2(")
    End Function

    ''' <summary>
    ''' State of the docked instruments: one is selected; one is in a process (automatic, manual,
    ''' confirm, calibration, bump or pause); the main window is cancelling a process.
    ''' </summary>
    Public Sub ElemNumbers(ByRef isSelected As Boolean, ByRef isBusy As Boolean, ByRef isCanceled As Boolean)
        isSelected = False
        isBusy = False
        For i As Integer = 0 To g_Cradles.Count - 1
            Dim dev As BaseDevice = g_Cradles(i).Device
            If dev Is Nothing Then Continue For
            If dev.IsSelected Then isSelected = True
            Select Case dev.Status
                Case BaseDevice.EnumStatus.Auto, BaseDevice.EnumStatus.Manual, BaseDevice.EnumStatus.Confirm, _
                     BaseDevice.EnumStatus.Calibration, BaseDevice.EnumStatus.Bump, BaseDevice.EnumStatus.Pause
                    isBusy = True
            End Select
        Next
        isCanceled = g_MainForm IsNot Nothing AndAlso g_MainForm.Status = frmMain.EnumStatus.CANCEL
    End Sub

    ''' <summary>
    ''' The power-on period of an instrument around day, from its power events (LOG_HEAD TYPES 7):
    ''' from the last power-on before day to the first power-off after it (day when there is none).
    ''' Without a power-on before day both ends are day.
    ''' </summary>
    Public Sub PonPoff(ByVal model As String, ByVal serialNo As String, ByVal day As Date, ByRef powerOn As Date, ByRef powerOff As Date)
        powerOn = day
        powerOff = day
        Dim db As New General.OleDbCon(g_Setting.DataLocation)
        Try
            Dim sql As String = "SELECT p.DATES FROM LOG_HEAD h, POWER_EVENT p WHERE h.SEQNO = p.RELNO" & _
                " AND h.SERIALNO = @p0 AND h.TYPES = @p1 AND h.MODEL = @p2 AND p.DATES {0} @p3 AND p.POWER_TYPE {1} ORDER BY p.DATES {2}"
            Dim dr As System.Data.Common.DbDataReader = db.SelectSql(String.Format(sql, "<", "<> 0", "DESC"), serialNo, CInt(HeaderTypeEnums.enumHeadPower), model, day)
            Dim found As Boolean = dr.Read()
            If found Then powerOn = CDate(dr.GetValue(0))
            dr.Close()
            If Not found Then Exit Sub
            dr = db.SelectSql(String.Format(sql, ">", "= 0", "ASC"), serialNo, CInt(HeaderTypeEnums.enumHeadPower), model, day)
            If dr.Read() Then powerOff = CDate(dr.GetValue(0))
            dr.Close()
        Finally
            db.Disconnect()
        End Try
    End Sub

End Module

''' <summary>
''' History types of the log window's tree (stored as LOG_HEAD.TYPES through frmLog), and the two
''' levels of frmMain.WriteLogList.
''' </summary>
Public Enum LogType As Short
    LogNone = -1
    LOG_ERROR = 1
    LOG_COMMUNICATION = 2
    Calibration = 1
    PostTest = 2
    BumpCalibration = 3
    BatteryCalibrate = 4
    Range = 5
    LinearTest = 6
    ManualCalibration = 7
    ManualResponseCheck = 8
    Unknown = 9
    SettingChange = 10
    Trouble = 11
    Note = 12
    ShortRangeCalibration = 13
End Enum

''' <summary>Kinds of log file the SDM cradle leaves on its drive (frmRead).</summary>
Public Module mdlSdmFile
    Public Enum EnumLogType
        SingleLog
        GasTestLog
        GasHistoryLog
        GasBumpLog
        BumpLog
        SetupLog
        Synce
        SensorCheck
    End Enum
End Module
