' Abstract base for the instrument models. It holds each device's identity, status, cradle link,
' sensor counts and flash-memory sector layout, and it declares every instrument command that a
' model must implement. It also provides shared helpers for a flash dump file. InitializeBinary
' creates the file filled with FF. ScanRing, and through it getAdderss and getAlarmSp, finds the
' run of written sectors in a ring. NextOne walks that run, and getFlashDump, logDate, logStr and
' isConcentration turn the bytes into values. The ring helpers rely on the Sp/Ep/Sz layout fields
' being set before they run. UpdatePortCal and UpdatePortBump copy the last calibration or bump
' results of every sensor into the PORT row keyed by ID.
Imports DockingE2.General

''' <summary>
''' Base of the instrument classes (GX3R, EAGLE2, GX2012, GX2009, CX2, sereis03). Subclasses implement the
''' instrument commands and fill the command data below; the log helpers here decode flash-memory dumps.
''' </summary>
Public MustInherit Class BaseDevice
    Inherits BaseCommunication

#Region "Enum"
    ''' <summary>
    ''' Only Unknown has an explicit value, so the rest count up from it: Standby is 1, Download 2
    ''' and so on. Inserting a member shifts the number of every member after it, which matters
    ''' wherever the number rather than the name is stored or compared.
    ''' </summary>
    Public Enum EnumStatus
        ''' <summary>
        ''' Unknown is 0, the value a new device's Status starts with.
        ''' </summary>
        Unknown = 0
        Standby
        Download
        ReadDevice
        ClearLogs
        Reload
        Busy
        GoOff
        Charge
        BatteryFail
        Discharge
        BatteryLevel
        ResetBattery
        ''' <summary>
        ''' Calibration, bump and alarm check each take a consecutive run of a base state followed
        ''' by Standby, Success, Fail and Error values: 13 to 17, 22 to 26 and 27 to 31.
        ''' </summary>
        Calibration
        CalibrationStandby
        CalibrationSuccess
        CalibrationFail
        CalibrationError
        AutoCALSuccess
        AutoCALFail
        PassCalibration
        PassNoCalibration
        Bump
        BumpStandby
        BumpSuccess
        BumpFail
        BumpError
        AlarmCheck
        AlarmCheckStandby
        AlarmCheckSuccess
        AlarmCheckFail
        AlarmCheckError
        Alarm
        Auto
        Manual
        Confirm
        Pause
        Purge
        StandAlone
        CONFIRMFAIL
        TEMPCONFIRMFAIL
        DIFFCONFIRMFAIL
        PRESSUREFAIL
        Cradle
        Populating
        Initializing
        Idle
        ReadingLog
        Ignore
        Testing
        Fail
        PendingStart
        Starting
        PendingStop
        Stopping
        ''' <summary>
        ''' Last member, value 55; it stays the highest value only while new members are added above
        ''' it.
        ''' </summary>
        DeviceRange
    End Enum

    ''' <summary>
    ''' SensorType.Read.Type codes of a GX-2012 slot: slot 0 is 0 (LEL), slot 1 is 1 (O2), an
    ''' EC sensor is 2, slot 4 is 6 (IR) and slot 3 other than H2S is 7, a sensor that takes no
    ''' calibration gas of its own.
    ''' </summary>
    Public Enum CalGas
        ''' <summary>
        ''' Shares the value 7 with ENUM_SCHEM_SENSOR.IR_PPM_SENSOR, so code that converts either
        ''' one to Integer cannot tell them apart.
        ''' </summary>
        NoUsed = 7
    End Enum

    ''' <summary>
    ''' Explicit codes. LEL 0 and IR_SENSOR 6 are the same numbers CalGas lists for slot 0 and slot
    ''' 4.
    ''' </summary>
    Public Enum ENUM_SCHEM_SENSOR
        LEL = 0
        IR_SENSOR = 6
        IR_PPM_SENSOR = 7
    End Enum

#End Region 'Enum

#Region "Variables"
    ''' <summary>
    ''' Backs ID, which UpdatePort uses as the WHERE key of the PORT row.
    ''' </summary>
    Protected m_ID As Integer
    ''' <summary>
    ''' Only subclasses can assign it; Model exposes it read-only.
    ''' </summary>
    Protected m_Model As String
    Protected m_SerialNo As String
    ''' <summary>
    ''' An enum field starts at zero, so every new device reports Unknown until something assigns
    ''' Status.
    ''' </summary>
    Protected m_Status As EnumStatus
    ''' <summary>
    ''' Kept apart from m_Status; nothing in this class copies one into the other.
    ''' </summary>
    Protected m_LastStatus As EnumStatus
    Protected m_Cradle As BaseCradle
    Protected m_Station As String
    Protected m_User As String
    ''' <summary>
    ''' Set only by subclasses. GX3R uses it as the number of gas column groups it writes to
    ''' Log_Head.
    ''' </summary>
    Protected m_SensorCount As Integer
    ''' <summary>
    ''' Bounds the sensor loop in UpdatePort and the channel range in GX3R's ch2port; per-sensor
    ''' arrays read with it must have at least this many entries.
    ''' </summary>
    Protected m_SensorCmdCount As Integer
    Protected m_SensorDataCount As Integer
    ''' <summary>
    ''' Not allocated here. Sensor indexes it directly, so a subclass must size it before any
    ''' access.
    ''' </summary>
    Protected m_Sensor() As String
    ''' <summary>
    ''' Allocated only through CylinderGasMapRedim; Item and Cylinder both index it.
    ''' </summary>
    Protected m_CylinderGasMap() As String
    Protected m_BatteryErrorAlkali As Short
    Protected m_BatteryErrorNiMH As Short
    Protected m_BatteryErrorLi_ion As Short
    Protected m_FlammableNew As Boolean
    Protected m_catOnOff As Integer
    Protected m_FlowError As Integer
    Protected m_Complete As StructureCommandResponse18
    Protected mCount As Integer
    ''' <summary>
    ''' Upper bound 512, so the array holds 513 dates, indexes 0 to 512.
    ''' </summary>
    Protected mDates(512) As Date
    Protected m_lastCalpage As Long
    Protected m_invalidWB As Boolean

    ''' <summary>
    ''' Control characters EOT (code 4) and ACK (code 6) held as one-character strings.
    ''' </summary>
    Protected Const vbEot As String = ChrW(4)
    Protected Const vbAck As String = ChrW(6)

    ' Flash memory layout, set by each model's constructor
    Public IntervalSectorSp As Long
    ''' <summary>
    ''' In each Sp/Ep/Sz triple, Sp is the byte offset of the first sector, Ep the offset where the
    ''' last sector starts (not the end of the area), and Sz the sector length. ScanRing counts (Ep
    ''' − Sp) \ Sz + 1 sectors, so Sp 0, Sz 4096, Ep 12288 gives 4 sectors.
    ''' </summary>
    Public IntervalSectorEp As Long
    Public IntervalSectorSz As Long
    ''' <summary>
    ''' The other triples follow the same convention. Of them, only the AlarmHead triple feeds a
    ''' helper in this class, getAlarmSp.
    ''' </summary>
    Public CalibrationSectorSp As Long
    Public CalibrationSectorEp As Long
    Public CalibrationSectorSz As Long
    Public AlarmTrendSectorSp As Long
    Public AlarmTrendSectorEp As Long
    Public AlarmTrendSectorSz As Long
    ''' <summary>
    ''' getAlarmSp scans these sectors in header mode, where a sector counts as written only if it
    ''' starts with EE EE.
    ''' </summary>
    Public AlarmHeadSectorSp As Long
    Public AlarmHeadSectorEp As Long
    Public AlarmHeadSectorSz As Long
    Public EventAlarmSectorSp As Long
    Public EventAlarmSectorEp As Long
    Public EventAlarmSectorSz As Long
    Public EventTroubleSectorSp As Long
    Public EventTroubleSectorEp As Long
    Public EventTroubleSectorSz As Long
    Public PowerSectorSp As Long
    Public PowerSectorEp As Long
    Public PowerSectorSz As Long
    Public SettingSectorSp As Long
    Public SettingSectorEp As Long
    Public SettingSectorSz As Long
    Public AlarmTrendSectorGap As Long
    Public FLASH_SIZE As Long
    Public IRDA_GETN As Integer
    Public LG_POWER_SZ As Integer
    Public LG_CALIBRATION_SZ As Integer
    Public LG_ALARM_EVENT_SZ As Integer
    Public LG_TROUBLE_EVENT_SZ As Integer
    Public LG_SNAP_REC_SZ As Integer
    Public LG_SETTING_REC_SZ As Integer
    Public LG_ALARM_TREND_SZ As Integer
    Public LG_ALARM_HEAD_SZ As Integer
    Public LG_ALARM_DATA_SZ As Integer
    Public LG_ALARM_RECORD As Integer
#End Region 'Variables

#Region "Command Structures"
    ''' <summary>
    ''' One field per command. Fields declared with the same StructureCommandResponse type have the
    ''' same members, for example all the StructureCommandResponse4 settings below.
    ''' </summary>
    Protected m_ZeroCalibration As StructureCommandResponse1
    Protected m_GasCalibration As StructureCommandResponse1
    Protected m_FirstAlarm As StructureCommandResponse2
    Protected m_SecondAlarm As StructureCommandResponse2
    Protected m_STELAlarm As StructureCommandResponse2
    Protected m_TWAAlarm As StructureCommandResponse2
    Protected m_AutoCALDensity As StructureCommandResponse2
    Protected m_CATAlarm As StructureCommandResponse2
    Protected m_AlarmPattern As StructureCommandResponse4
    Protected m_AlarmPointDisp As StructureCommandResponse4
    Protected m_AlarmSilenceOnOff As StructureCommandResponse4
    Protected m_AutoZero As StructureCommandResponse4
    Protected m_BalvePomp As StructureCommandResponse4
    Protected m_battery As StructureCommandResponse4
    Protected m_BumpFunc As StructureCommandResponse4
    Protected m_BumpInterval As StructureCommandResponse4
    Protected m_CalibrationInterval As StructureCommandResponse4
    Protected m_CalibrationPeriodCheckMethod As StructureCommandResponse4
    Protected m_CalibrationReminder As StructureCommandResponse4
    Protected m_ConfirmationBeep As StructureCommandResponse4
    Protected m_ConvCnt As StructureCommandResponse4
    Protected m_ConversionOnOff As StructureCommandResponse4
    Protected m_DataLogOverwriteOnOff As StructureCommandResponse4
    Protected m_DateTimeDisp As StructureCommandResponse4
    Protected m_GasNameDisp As StructureCommandResponse4
    Protected m_IDVisibleOnOff As StructureCommandResponse4
    Protected m_IntervalTrendCycle As StructureCommandResponse4
    Protected m_language As StructureCommandResponse4
    Protected m_LaunchBreakOnOff As StructureCommandResponse4
    Protected m_LCDBacklightTime As StructureCommandResponse4
    Protected m_LCDContrast As StructureCommandResponse4
    Protected m_LogaRemainDisp As StructureCommandResponse4
    Protected m_LogoDisp As StructureCommandResponse4
    Protected m_OtherEV As StructureCommandResponse4
    Protected m_OxyAlarmType As StructureCommandResponse4
    Protected m_PasswordOnOff As StructureCommandResponse4
    Protected m_ppmRange As StructureCommandResponse4
    Protected m_ShDry As StructureCommandResponse4
    Protected m_PressureOffset As StructureCommandResponse4
    Protected m_DateTime As StructureCommandResponse6
    Protected m_GasCombination As StructureCommandResponse7
    Protected m_ZeroFollower As StructureCommandResponse7
    Protected m_NowDensityValue As StructureCommandResponse8
    Protected m_KeepValue As StructureCommandResponse8
    Protected m_SerialNumber As StructureCommandResponse3
    Protected m_RomNumber As StructureCommandResponse9
    Protected m_SUMValue As StructureCommandResponse9
    Protected m_ManufactureNumber As StructureCommandResponse9
    Protected m_Password As StructureCommandResponse9
    Protected m_UserLogo As StructureCommandResponse9
    Protected m_ADValue As StructureCommandResponse10
    Protected m_DataLogClear As StructureCommandResponse11
    Protected m_PowerOff As StructureCommandResponse11
    Protected m_DefaultSet As StructureCommandResponse11
    Protected m_FactoryRestore As StructureCommandResponse11
    Protected m_FactorySaveSet As StructureCommandResponse11
    ''' <summary>
    ''' GX3R's table lookups compare Read.GasName, Read.FullScale and Read.Unit of this structure
    ''' with LIData entries for the same gas index.
    ''' </summary>
    Protected m_AllGasData As StructureCommandResponse15
    ''' <summary>
    ''' UpdatePortCal reads Read.CalDate, Read.Before and Read.After from it, one entry per sensor
    ''' index 0 to SensorCmdCount − 1.
    ''' </summary>
    Protected m_LastCalibration As StructureCommandResponse19
    ''' <summary>
    ''' Read by UpdatePortBump with the same per-sensor indexing as m_LastCalibration.
    ''' </summary>
    Protected m_LastBump As StructureCommandResponse19
    Protected m_FlowValueThreshold As StructureCommandResponse21
    Protected m_FlowVolume As StructureCommandResponse21
    Protected m_Point As StructureCommandResponse22
    Protected m_StationID As StructureCommandResponse23
    Protected m_UserID As StructureCommandResponse23
    Protected m_station_user As StructureCommandResponse24
    Protected m_SensorType As StructureCommandResponse26
    Protected m_FullScale As StructureCommandResponse27
    Protected m_digit As StructureCommandResponse27
    Protected m_Ratio As StructureCommandResponse27
    ''' <summary>
    ''' GX3R's ch2port reads Read.Data(ch) from it and treats "---" as a channel with no gas.
    ''' </summary>
    Protected m_name As StructureCommandResponse28
    Protected m_unit As StructureCommandResponse28
    Protected m_LongName As StructureCommandResponse28
    Protected m_DemandZeroSpanFCDisp As StructureCommandResponse29
    Protected m_MEDispAliveDisp As StructureCommandResponse29
    Protected m_FlammablePattern As StructureCommandResponse29
    Protected m_LBMode As StructureCommandResponse29
    Protected m_AlrRangeOnOff As StructureCommandResponse29
    Protected m_CatMeEV As StructureCommandResponse29
    Protected m_CatMeH2DA As StructureCommandResponse29
    Protected m_CatMeZeroDA As StructureCommandResponse29
    Protected m_ZeroSuppress As StructureCommandResponse31
    Protected m_MEZeroSpan As StructureCommandResponse31
    Protected m_IRAutoRange As StructureCommandResponse32
    Protected m_LoggerPointer As StructureCommandResponse33
    Protected m_PreDefConv As StructureCommandResponse34
    Protected m_UserConv As StructureCommandResponse34
    Protected m_ConvInfo As StructureCommandResponse35
    Protected m_PIDtable As StructureCommandResponse36
    Protected m_BumpCond As StructureCommandResponse40
    Protected m_BumpResult As StructureCommandResponse41
#End Region 'Command Structures

#Region "Constructor"
    ''' <summary>
    ''' Runs only the base constructor, so the layout fields and counts stay 0 and the sensor arrays
    ''' stay Nothing until a subclass sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region 'Constructor

#Region "Property"
    ''' <summary>
    ''' No validation; whatever is assigned becomes the row key in UpdatePort.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property
    Public Property SerialNo() As String
        Get
            Return m_SerialNo
        End Get
        Set(ByVal value As String)
            m_SerialNo = value
        End Set
    End Property
    ''' <summary>
    ''' Plain storage with no side effects: setting it does not touch LastStatus or raise any
    ''' notification.
    ''' </summary>
    Public Property Status() As EnumStatus
        Get
            Return m_Status
        End Get
        Set(ByVal value As EnumStatus)
            m_Status = value
        End Set
    End Property
    Public Property LastStatus() As EnumStatus
        Get
            Return m_LastStatus
        End Get
        Set(ByVal value As EnumStatus)
            m_LastStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Stores whatever BaseCradle reference is assigned, Nothing included.
    ''' </summary>
    Public Property Cradle() As BaseCradle
        Get
            Return m_Cradle
        End Get
        Set(ByVal value As BaseCradle)
            m_Cradle = value
        End Set
    End Property
    Public ReadOnly Property Station() As String
        Get
            Return m_Station
        End Get
    End Property
    Public ReadOnly Property User() As String
        Get
            Return m_User
        End Get
    End Property
    ''' <summary>
    ''' These count properties are read-only outside the class hierarchy. Their values come from the
    ''' protected fields that subclasses fill.
    ''' </summary>
    Public ReadOnly Property SensorCount() As Integer
        Get
            Return m_SensorCount
        End Get
    End Property
    Public ReadOnly Property SensorCmdCount() As Integer
        Get
            Return m_SensorCmdCount
        End Get
    End Property
    Public ReadOnly Property SensorDataCount() As Integer
        Get
            Return m_SensorDataCount
        End Get
    End Property
    Public ReadOnly Property BatteryErrorAlkali() As Short
        Get
            Return m_BatteryErrorAlkali
        End Get
    End Property
    Public ReadOnly Property BatteryErrorNiMH() As Short
        Get
            Return m_BatteryErrorNiMH
        End Get
    End Property
    Public ReadOnly Property BatteryErrorLi_ion() As Short
        Get
            Return m_BatteryErrorLi_ion
        End Get
    End Property
    Public ReadOnly Property FlammableNew() As Boolean
        Get
            Return m_FlammableNew
        End Get
    End Property
    Public ReadOnly Property catOnOff() As Integer
        Get
            Return m_catOnOff
        End Get
    End Property
    ''' <summary>
    ''' Auto-implemented properties with no logic. Each keeps the last value a caller set and
    ''' otherwise holds its type's default: 0, False, Nothing or Date.MinValue.
    ''' </summary>
    Public Property err As Integer
    Public Property ErrDescription As String
    Public Property IsSelected As Boolean
    Public Property Did As Boolean
    Public Property BumpToCal As Boolean
    Public Property ReadFlag As Boolean
    Public Property IsFail As Boolean
    Public Property BumpIsFail As Boolean
    Public Property CalibrationIsFail As Boolean
    Public Property AutoBumpProcDone As Boolean
    Public Property AutoCalProcDone As Boolean
    Public Property IsAutoPowerOff As Boolean
    Public Property AutoPowerOffTime As Date
    Public Property Downloaded As Boolean
    Public Property WaitSendControl As Boolean
    Public Property WaitSendStatus As Boolean
    Public Property datetimeTmp As Date
    Public Property intTmp As Integer
    Public Property intTmp2 As Integer
    Public Property booleanTmp As Boolean
    Public Property booleanTmp2 As Boolean
    Public Property BaseFlow As Integer
    ''' <summary>
    ''' The flow reading above which the pump flow counts as over flow: the model's m_FlowError.
    ''' </summary>
    Public ReadOnly Property FlowUpperLevel() As Integer
        Get
            Return m_FlowError
        End Get
    End Property
    Public Property elem1name As String
    ''' <summary>
    ''' Only holds a Thread reference; nothing in this class starts, joins or clears it.
    ''' </summary>
    Public Property threadFlashMemoryPartRead As System.Threading.Thread

    Public Property Sensor(ByVal index As Integer) As String
        Get
            ' An index outside m_Sensor throws IndexOutOfRangeException. Before a subclass
            ' allocates the array, any index throws NullReferenceException.
            Return m_Sensor(index)
        End Get
        Set(ByVal value As String)
            m_Sensor(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Per-cylinder map: one "0"/"1" character per sensor, set by the gas-group screen.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As String
        Get
            ' As the default property, device(i) reads and writes this entry. It shares
            ' m_CylinderGasMap with Cylinder, so both see the same values.
            Return m_CylinderGasMap(index)
        End Get
        Set(ByVal value As String)
            m_CylinderGasMap(index) = value
        End Set
    End Property
    Public ReadOnly Property Cylinder(ByVal index As Integer) As String
        Get
            ' Read-only view of the same array that Item writes.
            Return m_CylinderGasMap(index)
        End Get
    End Property
    Public Sub CylinderGasMapRedim(ByVal upper As Integer)
        ' ReDim without Preserve replaces the array with upper + 1 entries that are all Nothing,
        ' so any map filled earlier is lost. Call it before filling the map. With upper 3 the
        ' valid indexes are 0 to 3; with upper -1 the array is empty.
        ReDim m_CylinderGasMap(upper)
    End Sub

#Region "Command Structures"
    ''' <summary>
    ''' These getters send nothing to the instrument; each returns the field exactly as it currently
    ''' stands.
    ''' </summary>
    Public ReadOnly Property ZeroCalibration() As StructureCommandResponse1
        Get
            Return m_ZeroCalibration
        End Get
    End Property
    Public ReadOnly Property GasCalibration() As StructureCommandResponse1
        Get
            Return m_GasCalibration
        End Get
    End Property
    Public ReadOnly Property FirstAlarm() As StructureCommandResponse2
        Get
            Return m_FirstAlarm
        End Get
    End Property
    Public ReadOnly Property SecondAlarm() As StructureCommandResponse2
        Get
            Return m_SecondAlarm
        End Get
    End Property
    Public ReadOnly Property STELAlarm() As StructureCommandResponse2
        Get
            Return m_STELAlarm
        End Get
    End Property
    Public ReadOnly Property TWAAlarm() As StructureCommandResponse2
        Get
            Return m_TWAAlarm
        End Get
    End Property
    Public ReadOnly Property AutoCALDensity() As StructureCommandResponse2
        Get
            Return m_AutoCALDensity
        End Get
    End Property
    Public ReadOnly Property CATAlarm() As StructureCommandResponse2
        Get
            Return m_CATAlarm
        End Get
    End Property
    Public ReadOnly Property AlarmPattern() As StructureCommandResponse4
        Get
            Return m_AlarmPattern
        End Get
    End Property
    Public ReadOnly Property AlarmPointDisp() As StructureCommandResponse4
        Get
            Return m_AlarmPointDisp
        End Get
    End Property
    Public ReadOnly Property AlarmSilenceOnOff() As StructureCommandResponse4
        Get
            Return m_AlarmSilenceOnOff
        End Get
    End Property
    Public ReadOnly Property AutoZero() As StructureCommandResponse4
        Get
            Return m_AutoZero
        End Get
    End Property
    Public ReadOnly Property BalvePomp() As StructureCommandResponse4
        Get
            Return m_BalvePomp
        End Get
    End Property
    Public ReadOnly Property Battery() As StructureCommandResponse4
        Get
            Return m_battery
        End Get
    End Property
    Public ReadOnly Property BumpFunc() As StructureCommandResponse4
        Get
            Return m_BumpFunc
        End Get
    End Property
    Public ReadOnly Property BumpInterval() As StructureCommandResponse4
        Get
            Return m_BumpInterval
        End Get
    End Property
    Public ReadOnly Property CalibrationInterval() As StructureCommandResponse4
        Get
            Return m_CalibrationInterval
        End Get
    End Property
    Public ReadOnly Property CalibrationPeriodCheckMethod() As StructureCommandResponse4
        Get
            Return m_CalibrationPeriodCheckMethod
        End Get
    End Property
    Public ReadOnly Property CalibrationReminder() As StructureCommandResponse4
        Get
            Return m_CalibrationReminder
        End Get
    End Property
    Public ReadOnly Property ConfirmationBeep() As StructureCommandResponse4
        Get
            Return m_ConfirmationBeep
        End Get
    End Property
    Public ReadOnly Property ConvCnt() As StructureCommandResponse4
        Get
            Return m_ConvCnt
        End Get
    End Property
    Public ReadOnly Property ConversionOnOff() As StructureCommandResponse4
        Get
            Return m_ConversionOnOff
        End Get
    End Property
    Public ReadOnly Property DataLogOverwriteOnOff() As StructureCommandResponse4
        Get
            Return m_DataLogOverwriteOnOff
        End Get
    End Property
    Public ReadOnly Property DateTimeDisp() As StructureCommandResponse4
        Get
            Return m_DateTimeDisp
        End Get
    End Property
    Public ReadOnly Property GasNameDisp() As StructureCommandResponse4
        Get
            Return m_GasNameDisp
        End Get
    End Property
    Public ReadOnly Property IDVisibleOnOff() As StructureCommandResponse4
        Get
            Return m_IDVisibleOnOff
        End Get
    End Property
    Public ReadOnly Property IntervalTrendCycle() As StructureCommandResponse4
        Get
            Return m_IntervalTrendCycle
        End Get
    End Property
    Public ReadOnly Property Language() As StructureCommandResponse4
        Get
            Return m_language
        End Get
    End Property
    Public ReadOnly Property LaunchBreakOnOff() As StructureCommandResponse4
        Get
            Return m_LaunchBreakOnOff
        End Get
    End Property
    Public ReadOnly Property LCDBacklightTime() As StructureCommandResponse4
        Get
            Return m_LCDBacklightTime
        End Get
    End Property
    Public ReadOnly Property LCDContrast() As StructureCommandResponse4
        Get
            Return m_LCDContrast
        End Get
    End Property
    Public ReadOnly Property LogaRemainDisp() As StructureCommandResponse4
        Get
            Return m_LogaRemainDisp
        End Get
    End Property
    Public ReadOnly Property LogoDisp() As StructureCommandResponse4
        Get
            Return m_LogoDisp
        End Get
    End Property
    Public ReadOnly Property OtherEV() As StructureCommandResponse4
        Get
            Return m_OtherEV
        End Get
    End Property
    Public ReadOnly Property OxyAlarmType() As StructureCommandResponse4
        Get
            Return m_OxyAlarmType
        End Get
    End Property
    Public ReadOnly Property PasswordOnOff() As StructureCommandResponse4
        Get
            Return m_PasswordOnOff
        End Get
    End Property
    Public ReadOnly Property ppmRange() As StructureCommandResponse4
        Get
            Return m_ppmRange
        End Get
    End Property
    Public ReadOnly Property ShDry() As StructureCommandResponse4
        Get
            Return m_ShDry
        End Get
    End Property
    Public ReadOnly Property PressureOffset() As StructureCommandResponse4
        Get
            Return m_PressureOffset
        End Get
    End Property
    Public ReadOnly Property DateTime() As StructureCommandResponse6
        Get
            Return m_DateTime
        End Get
    End Property
    Public ReadOnly Property GasCombination() As StructureCommandResponse7
        Get
            Return m_GasCombination
        End Get
    End Property
    Public ReadOnly Property ZeroFollower() As StructureCommandResponse7
        Get
            Return m_ZeroFollower
        End Get
    End Property
    Public ReadOnly Property NowDensityValue() As StructureCommandResponse8
        Get
            Return m_NowDensityValue
        End Get
    End Property
    Public ReadOnly Property KeepValue() As StructureCommandResponse8
        Get
            Return m_KeepValue
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As StructureCommandResponse3
        Get
            Return m_SerialNumber
        End Get
    End Property
    Public ReadOnly Property RomNumber() As StructureCommandResponse9
        Get
            Return m_RomNumber
        End Get
    End Property
    Public ReadOnly Property SUMValue() As StructureCommandResponse9
        Get
            Return m_SUMValue
        End Get
    End Property
    Public ReadOnly Property ManufactureNumber() As StructureCommandResponse9
        Get
            Return m_ManufactureNumber
        End Get
    End Property
    Public ReadOnly Property Password() As StructureCommandResponse9
        Get
            Return m_Password
        End Get
    End Property
    Public ReadOnly Property UserLogo() As StructureCommandResponse9
        Get
            Return m_UserLogo
        End Get
    End Property
    Public ReadOnly Property ADValue() As StructureCommandResponse10
        Get
            Return m_ADValue
        End Get
    End Property
    Public ReadOnly Property DataLogClear() As StructureCommandResponse11
        Get
            Return m_DataLogClear
        End Get
    End Property
    Public ReadOnly Property PowerOff() As StructureCommandResponse11
        Get
            Return m_PowerOff
        End Get
    End Property
    Public ReadOnly Property DefaultSet() As StructureCommandResponse11
        Get
            Return m_DefaultSet
        End Get
    End Property
    Public ReadOnly Property FactoryRestore() As StructureCommandResponse11
        Get
            Return m_FactoryRestore
        End Get
    End Property
    Public ReadOnly Property FactorySaveSet() As StructureCommandResponse11
        Get
            Return m_FactorySaveSet
        End Get
    End Property
    Public ReadOnly Property AllGasData() As StructureCommandResponse15
        Get
            Return m_AllGasData
        End Get
    End Property
    Public ReadOnly Property LastCalibration() As StructureCommandResponse19
        Get
            Return m_LastCalibration
        End Get
    End Property
    Public ReadOnly Property LastBump() As StructureCommandResponse19
        Get
            Return m_LastBump
        End Get
    End Property
    Public ReadOnly Property FlowValueThreshold() As StructureCommandResponse21
        Get
            Return m_FlowValueThreshold
        End Get
    End Property
    Public ReadOnly Property FlowVolume() As StructureCommandResponse21
        Get
            Return m_FlowVolume
        End Get
    End Property
    Public ReadOnly Property Point() As StructureCommandResponse22
        Get
            Return m_Point
        End Get
    End Property
    Public ReadOnly Property StationID() As StructureCommandResponse23
        Get
            Return m_StationID
        End Get
    End Property
    Public ReadOnly Property UserID() As StructureCommandResponse23
        Get
            Return m_UserID
        End Get
    End Property
    Public ReadOnly Property Station_User() As StructureCommandResponse24
        Get
            Return m_station_user
        End Get
    End Property
    Public ReadOnly Property SensorType() As StructureCommandResponse26
        Get
            Return m_SensorType
        End Get
    End Property
    Public ReadOnly Property FullScale() As StructureCommandResponse27
        Get
            Return m_FullScale
        End Get
    End Property
    Public ReadOnly Property Digit() As StructureCommandResponse27
        Get
            Return m_digit
        End Get
    End Property
    Public ReadOnly Property Ratio() As StructureCommandResponse27
        Get
            Return m_Ratio
        End Get
    End Property
    Public ReadOnly Property Name() As StructureCommandResponse28
        Get
            Return m_name
        End Get
    End Property
    Public ReadOnly Property Unit() As StructureCommandResponse28
        Get
            Return m_unit
        End Get
    End Property
    Public ReadOnly Property LongName() As StructureCommandResponse28
        Get
            Return m_LongName
        End Get
    End Property
    Public ReadOnly Property DemandZeroSpanFCDisp() As StructureCommandResponse29
        Get
            Return m_DemandZeroSpanFCDisp
        End Get
    End Property
    Public ReadOnly Property MEDispAliveDisp() As StructureCommandResponse29
        Get
            Return m_MEDispAliveDisp
        End Get
    End Property
    Public ReadOnly Property FlammablePattern() As StructureCommandResponse29
        Get
            Return m_FlammablePattern
        End Get
    End Property
    Public ReadOnly Property LBMode() As StructureCommandResponse29
        Get
            Return m_LBMode
        End Get
    End Property
    Public ReadOnly Property AlrRangeOnOff() As StructureCommandResponse29
        Get
            Return m_AlrRangeOnOff
        End Get
    End Property
    Public ReadOnly Property CatMeEV() As StructureCommandResponse29
        Get
            Return m_CatMeEV
        End Get
    End Property
    Public ReadOnly Property CatMeH2DA() As StructureCommandResponse29
        Get
            Return m_CatMeH2DA
        End Get
    End Property
    Public ReadOnly Property CatMeZeroDA() As StructureCommandResponse29
        Get
            Return m_CatMeZeroDA
        End Get
    End Property
    Public ReadOnly Property ZeroSuppress() As StructureCommandResponse31
        Get
            Return m_ZeroSuppress
        End Get
    End Property
    Public ReadOnly Property MEZeroSpan() As StructureCommandResponse31
        Get
            Return m_MEZeroSpan
        End Get
    End Property
    Public ReadOnly Property IRAutoRange() As StructureCommandResponse32
        Get
            Return m_IRAutoRange
        End Get
    End Property
    Public ReadOnly Property LoggerPointer() As StructureCommandResponse33
        Get
            Return m_LoggerPointer
        End Get
    End Property
    Public ReadOnly Property PreDefConv() As StructureCommandResponse34
        Get
            Return m_PreDefConv
        End Get
    End Property
    Public ReadOnly Property UserConv() As StructureCommandResponse34
        Get
            Return m_UserConv
        End Get
    End Property
    Public ReadOnly Property ConvInfo() As StructureCommandResponse35
        Get
            Return m_ConvInfo
        End Get
    End Property
    Public ReadOnly Property PIDtable() As StructureCommandResponse36
        Get
            Return m_PIDtable
        End Get
    End Property
    Public ReadOnly Property BumpCond() As StructureCommandResponse40
        Get
            Return m_BumpCond
        End Get
    End Property
    Public ReadOnly Property BumpResult() As StructureCommandResponse41
        Get
            Return m_BumpResult
        End Get
    End Property
#End Region 'Command Structures
#End Region 'Property

#Region "Abstract Command Member"
    ''' <summary>
    ''' Every command a model must supply. Results are Integer codes whose meaning each subclass
    ''' defines; GX3R's empty overrides return Integer's default 0.
    ''' </summary>
    Public MustOverride Function ADValueRead() As Integer
    Public MustOverride Function AlarmPatternRead() As Integer
    Public MustOverride Function AlarmPatternWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function AlarmPointDispRead() As Integer
    Public MustOverride Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function AlarmSilenceOnOffRead() As Integer
    Public MustOverride Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function AllGasDataRead() As Integer
    ''' <summary>
    ''' Takes four parallel arrays, one entry per sensor in each.
    ''' </summary>
    Public MustOverride Function AllGasDataWrite(ByVal gas() As String, ByVal unit() As String, ByVal fullscale() As String, ByVal digit() As String) As Integer
    Public MustOverride Function AlrRangeOnOffRead() As Integer
    Public MustOverride Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
    Public MustOverride Function AutoCALDensityRead() As Integer
    Public MustOverride Function AutoCALDensityWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function AutoZeroRead() As Integer
    Public MustOverride Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
    Public MustOverride Function BalvePompRead() As Integer
    Public MustOverride Function BalvePompWrite(ByVal value As Integer) As Integer
    Public MustOverride Function BatteryRead() As Integer
    Public MustOverride Function BatteryWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function BumpExec() As Integer
    Public MustOverride Function BumpFuncRead() As Integer
    Public MustOverride Function BumpIntervalRead() As Integer
    Public MustOverride Function CalibrationIntervalRead() As Integer
    Public MustOverride Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodRead() As Integer
    Public MustOverride Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
    Public MustOverride Function CalibrationReminderRead() As Integer
    Public MustOverride Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function CATAlarmRead() As Integer
    Public MustOverride Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function CatMeEVRead() As Integer
    Public MustOverride Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer
    Public MustOverride Function CatMeH2DARead() As Integer
    Public MustOverride Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer
    Public MustOverride Function CatMeZeroDARead() As Integer
    Public MustOverride Function catOnOffRead() As Integer
    Public MustOverride Function catOnOffWrite(ByVal data1 As Integer) As Integer
    ''' <summary>
    ''' The one command check here that returns Boolean instead of an Integer code.
    ''' </summary>
    Public MustOverride Function CheckComplete(ByVal cmd As String) As Boolean
    Public MustOverride Function ConfirmationBeepRead() As Integer
    Public MustOverride Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
    Public MustOverride Function ConvCntRead() As Integer
    Public MustOverride Function ConvCntWrite(ByVal cnt As Integer) As Integer
    Public MustOverride Function ConversionOnOffRead() As Integer
    Public MustOverride Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function ConvInfoRead(ByVal No As Integer) As Integer
    Public MustOverride Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal [type] As Integer) As Integer
    Public MustOverride Function DataLogClearExec() As Integer
    Public MustOverride Function DataLogClearRead() As Integer
    Public MustOverride Function DataLogClearWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function DataLogOverwriteOnOffRead() As Integer
    Public MustOverride Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function DateTimeDispRead() As Integer
    Public MustOverride Function DateTimeDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function DateTimeRead() As Integer
    Public MustOverride Function DateTimeWrite(ByVal dateTimeData As Date) As Integer
    Public MustOverride Function DefaultSetWrite() As Integer
    Public MustOverride Function DemandZeroSpanFCDispRead() As Integer
    Public MustOverride Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
    Public MustOverride Function DeviceConnectionConfirmRead(ByVal dat As String) As Integer
    Public MustOverride Function EEPROMWrite() As Integer
    Public MustOverride Function FactoryRestoreWrite() As Integer
    Public MustOverride Function FactorySaveSetWrite() As Integer
    Public MustOverride Function FirstAlarmRead() As Integer
    Public MustOverride Function FirstAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function FlammablePatternRead() As Integer
    Public MustOverride Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
    Public MustOverride Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
    Public MustOverride Function FlowValueThresholdRead() As Integer
    Public MustOverride Function FlowVolumeRead() As Integer
    Public MustOverride Function GasCalibrationCheck() As Integer
    Public MustOverride Function GasCalibrationCheck2() As Integer
    Public MustOverride Function GasCalibrationRead() As Integer
    ''' <summary>
    ''' Takes one flag per sensor, while GasCalibrationWrite2 takes one Single value per sensor.
    ''' </summary>
    Public MustOverride Function GasCalibrationWrite(ByVal isExec As Boolean()) As Integer
    Public MustOverride Function GasCalibrationWrite2(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasCombinationRead() As Integer
    Public MustOverride Function GasCombinationWrite(ByVal lst() As Integer) As Integer
    Public MustOverride Function GasDigitRead() As Integer
    Public MustOverride Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasFullScaleRead() As Integer
    Public MustOverride Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function GasNameDispRead() As Integer
    Public MustOverride Function GasNameDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function GasNameRead() As Integer
    Public MustOverride Function GasNameWrite(ByVal sensorValue() As String) As Integer
    Public MustOverride Function GasPointRead() As Integer
    Public MustOverride Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasRatioRead() As Integer
    Public MustOverride Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasSensorTypeRead() As Integer
    Public MustOverride Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function GasUnitRead() As Integer
    Public MustOverride Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function IDVisibleOnOffRead() As Integer
    Public MustOverride Function IDVisibleOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function IntervalTrendCycleRead() As Integer
    Public MustOverride Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
    Public MustOverride Function IRAutoRangeRead() As Integer
    Public MustOverride Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
    Public MustOverride Function LanguageRead() As Integer
    Public MustOverride Function LanguageWrite(ByVal language As Integer) As Integer
    Public MustOverride Function LastBumpRead() As Integer
    Public MustOverride Function LastCalibrationRead() As Integer
    Public MustOverride Function LaunchBreakOnOffRead() As Integer
    Public MustOverride Function LaunchBreakOnOffWrite(ByVal isOn As Integer) As Integer
    Public MustOverride Function LBModeRead() As Integer
    Public MustOverride Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
    Public MustOverride Function LCDBacklightTimeRead() As Integer
    Public MustOverride Function LCDBacklightTimeWrite(ByVal time As Integer) As Integer
    Public MustOverride Function LCDContrastRead() As Integer
    Public MustOverride Function LCDContrastWrite(ByVal contrast As Integer) As Integer
    Public MustOverride Function LogaRemainDispRead() As Integer
    Public MustOverride Function LogaRemainDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LoggerPointerRead() As Integer
    Public MustOverride Function LogoDispRead() As Integer
    Public MustOverride Function LogoDispWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function LongNameRead(ByVal typ As Integer) As Integer
    Public MustOverride Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
    Public MustOverride Function ManufactureNumberRead() As Integer
    Public MustOverride Function ManufactureNumberWrite(ByVal sno As String) As Integer
    Public MustOverride Function MEDispAliveDispRead() As Integer
    Public MustOverride Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
    Public MustOverride Function MEZeroSpanRead() As Integer
    Public MustOverride Function NowDensityValueRead() As Integer
    Public MustOverride Function OtherEVRead() As Integer
    Public MustOverride Function OtherEVWrite(ByVal dat As Integer) As Integer
    Public MustOverride Function OxyAlarmTypeRead() As Integer
    Public MustOverride Function OxyAlarmTypeWrite(ByVal OxyAlarmType As Integer) As Integer
    Public MustOverride Function PasswordOnOffRead() As Integer
    Public MustOverride Function PasswordOnOffWrite(ByVal OnOff As Integer) As Integer
    Public MustOverride Function PasswordRead() As Integer
    Public MustOverride Function PasswordWrite(ByVal dat As String) As Integer
    Public MustOverride Function PIDHighRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    Public MustOverride Function PIDLowRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    Public MustOverride Function PIDNameRead(ByVal No As Integer) As Integer
    Public MustOverride Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
    Public MustOverride Function PowerOffWrite() As Integer
    Public MustOverride Function ppmRangeRead() As Integer
    Public MustOverride Function ppmRangeWrite(ByVal isppm As Integer) As Integer
    Public MustOverride Function PreDefConvRead(ByVal No As Integer) As Integer
    Public MustOverride Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
    ''' <summary>
    ''' A Friend MustOverride member can only be overridden inside this assembly, so BaseDevice
    ''' cannot be subclassed from another assembly.
    ''' </summary>
    Friend MustOverride Function RefreshDisplay(ByVal dat As String) As Integer
    Public MustOverride Function RomNumberRead() As Integer
    Public MustOverride Function SecondAlarmRead() As Integer
    Public MustOverride Function SecondAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function SerialNumberRead() As Integer
    Public MustOverride Function SerialNumberWrite(ByVal sno As String) As Integer
    Friend MustOverride Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
    Friend MustOverride Sub setHeaderBuffer()
    Friend MustOverride Sub setHistBuffer(ByVal dates As Date)
    Public MustOverride Function ShDryRead() As Integer
    Public MustOverride Function ShDryWrite(ByVal isDry As Integer) As Integer
    Public MustOverride Function Station_UserRead() As Integer
    Public MustOverride Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
    Public MustOverride Function StationIDRead() As Integer
    Public MustOverride Function StationIDWrite(ByVal lst() As String) As Integer
    Public MustOverride Function STELAlarmRead() As Integer
    Public MustOverride Function STELAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function SubADValueRead() As Integer
    Public MustOverride Function SubBoardWrite() As Integer
    Public MustOverride Function SUMValueRead() As Integer
    Public MustOverride Function TWAAlarmRead() As Integer
    Public MustOverride Function TWAAlarmWrite(ByVal sensorValue() As Single) As Integer
    Public MustOverride Function UserConvRead(ByVal No As Integer) As Integer
    Public MustOverride Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
    Public MustOverride Function UserIDRead() As Integer
    Public MustOverride Function UserIDWrite(ByVal lst() As String) As Integer
    Public MustOverride Function UserLogoRead() As Integer
    Public MustOverride Function UserLogoWrite(ByVal dat As String) As Integer
    Public MustOverride Function ZeroCalibrationCheck() As Integer
    Public MustOverride Function ZeroCalibrationRead() As Integer
    Public MustOverride Function ZeroCalibrationWrite() As Integer
    Public MustOverride Function ZeroFollowerRead() As Integer
    Public MustOverride Function ZeroFollowerWrite(ByVal sensorValue() As Integer) As Integer
    Public MustOverride Function ZeroSuppressRead() As Integer
    Public MustOverride Function ZeroSuppressWrite(ByVal sensorValue() As Integer) As Integer
    Friend MustOverride Function DownloadLogs() As Integer
    ''' <summary>
    ''' Same parameters as threadFlashRead below: the dump file path, the cradle text and the PC
    ''' date.
    ''' </summary>
    Friend MustOverride Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
    Friend MustOverride Function getAllParameter() As Integer
    ''' <summary>
    ''' These history and log writers take the OleDbCon to write through; InsertLastCalHist is the
    ''' only Public one.
    ''' </summary>
    Friend MustOverride Sub InsertBumpHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
    Friend MustOverride Sub InsertCalHist(ByVal logOleDB As General.OleDbCon, ByVal cradle As String, ByVal calDatePc As Date)
    Friend MustOverride Function InsertDeviceLog(ByVal typ As Integer, ByVal newID As Long, ByVal logOleDB As General.OleDbCon, ByVal GetTime As Date) As Integer
    Public MustOverride Sub InsertLastCalHist(ByVal logOleDB As General.OleDbCon)
    Friend MustOverride Sub MakeCalErrHeader(ByVal dates As Date)
    Friend MustOverride Sub Prepare_read()
    Friend MustOverride Function threadFlashRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
#End Region 'Abstract Command Member

#Region "Log Helpers"
    ''' <summary>
    ''' Reads size bytes at byte offset address of a dump file opened by the caller in binary mode.
    ''' </summary>
    Public Function getFlashDump(ByVal fileNo As Integer, ByVal address As Long, ByVal size As Integer) As Byte()
        ' Binary FileGet fills as many bytes as buf holds, so size sets the read length, and size
        ' 0 gives an empty array.
        Dim buf(size - 1) As Byte
        ' FileGet positions are 1-based, so byte offset address is record position address + 1;
        ' address 0 reads the file's first byte.
        FileGet(fileNo, buf, address + 1)
        Return buf
    End Function

    ''' <summary>
    ''' Creates the dump file with size bytes of &amp;HFF, the value of erased flash, so parts that are
    ''' never read from the instrument count as blank records.
    ''' </summary>
    Public Sub InitializeBinary(ByVal filePath As String, ByVal size As Long)
        ' CInt(size) must fit in an Integer, otherwise OverflowException is thrown. The array
        ' holds exactly size bytes, indexes 0 to size − 1.
        Dim blank(CInt(size) - 1) As Byte
        For i As Integer = 0 To blank.Length - 1
            blank(i) = &HFF
        Next
        ' WriteAllBytes creates the file or overwrites an existing one, so an earlier dump at
        ' filePath is replaced in full.
        IO.File.WriteAllBytes(filePath, blank)
    End Sub

    ''' <summary>
    ''' ln bytes from st as Shift_JIS text; NUL padding becomes spaces.
    ''' </summary>
    Protected Function logStr(ByVal vData() As Byte, ByVal st As Integer, ByVal ln As Integer) As String
        ' The decoding described above happens in frmLog.logStr; this only forwards the arguments.
        Return frmLog.logStr(vData, st, ln)
    End Function

    ''' <summary>
    ''' Six bytes YY MM DD HH MM SS from st (year in the 2000s). A date that does not exist gives
    ''' 1900-01-01, the value the log readers use for "no date".
    ''' </summary>
    Protected Function logDate(ByVal vData() As Byte, ByVal st As Integer) As Date
        Try
            ' Bytes are used as plain binary numbers, not BCD: a month byte of &H12 means 18 and
            ' is rejected. An erased FF block gives month 255, which also falls back to 1900. If
            ' st + 5 lies beyond the array, the IndexOutOfRangeException is not caught here.
            Return New Date(2000 + vData(st), vData(st + 1), vData(st + 2), vData(st + 3), vData(st + 4), vData(st + 5))
        Catch ex As ArgumentOutOfRangeException
            Return New Date(1900, 1, 1, 0, 0, 0)
        End Try
    End Function

    ''' <summary>
    ''' 0 when the two bytes hold a concentration code; otherwise the value stored in its place:
    ''' DD DD gives -121, FE FE gives -118 and FF FF gives -101, as the log readers decode them.
    ''' </summary>
    Protected Function isConcentration(ByVal b1 As Byte, ByVal b2 As Byte) As Integer
        ' Only a pair of equal bytes can be a marker: DD FE gives 0. An equal pair of any other
        ' value, such as 00 00, also gives 0.
        If b1 <> b2 Then Return 0
        Select Case b1
            Case &HDD
                Return -121
            Case &HFE
                Return -118
            Case &HFF
                Return -101
        End Select
        Return 0
    End Function

    Protected Function yyMMddHHmmss2DateTime(ByVal s As String) As Date
        ' Forwards to CradleGX3R.yyMMddHHmmss2DateTime; how a malformed string is handled is
        ' decided there.
        Return CradleGX3R.yyMMddHHmmss2DateTime(s)
    End Function

    ''' <summary>
    ''' Finds the written part of a ring of flash sectors sp, sp + sz, ..., ep in the dump file.
    ''' The device writes the sectors in order and wraps, so the oldest written sector follows the
    ''' blank ones. first/last get the oldest and newest written sector (-1 when none is written),
    ''' and the result is the number of written sectors.
    ''' </summary>
    Private Function ScanRing(ByVal fpath As String, ByVal sp As Long, ByVal ep As Long, ByVal sz As Long, ByVal headerOnly As Boolean, ByRef first As Long, ByRef last As Long) As Integer
        ' The + 1 counts the sector that starts at ep: Sp 0, Sz 100, Ep 300 gives n = 4. An sz of
        ' 0 makes the integer division throw DivideByZeroException.
        Dim n As Integer = CInt((ep - sp) \ sz) + 1
        Dim written(n - 1) As Boolean
        Dim fno As Integer = FreeFile()
        ' FreeFile supplies an unused file number. The Finally closes it even when a read throws,
        ' so no number is left open.
        FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
        Try
            For k As Integer = 0 To n - 1
                ' Only the first two bytes of each sector decide whether it is written.
                Dim b() As Byte = getFlashDump(fno, sp + k * sz, 2)
                If headerOnly Then
                    ' Header mode: a sector that does not start with EE EE counts as blank,
                    ' whatever the rest of its content.
                    written(k) = (b(0) = &HEE And b(1) = &HEE)
                Else
                    ' Data mode: any sector not starting with FF FF counts as written, which fits
                    ' the FF fill from InitializeBinary.
                    written(k) = Not (b(0) = &HFF And b(1) = &HFF)
                End If
            Next
        Finally
            FileClose(fno)
        End Try
        Dim start As Integer = -1
        For k As Integer = 0 To n - 1
            ' Finds the first written sector whose predecessor is blank; the predecessor of sector
            ' 0 is sector n − 1. Example, n = 4 with written T,T,F,T: k = 0 and k = 1 have written
            ' predecessors and k = 2 is blank, so start = 3.
            If written(k) And Not written((k + n - 1) Mod n) Then
                start = k
                Exit For
            End If
        Next
        ' No start found means either no sector is written or every sector is.
        If start = -1 Then
            ' Either nothing is written, or every sector is: then the ring is read from sp.
            If Not written(0) Then
                first = -1
                last = -1
                Return 0
            End If
            ' With every sector written there is no blank predecessor, so the ring is taken to
            ' begin at sp and count reaches n.
            start = 0
        End If
        Dim count As Integer = 0
        ' Counts consecutive written sectors from start, wrapping round. In the example, sectors
        ' 3, 0 and 1 are written and sector 2 is not, so count = 3. Only the run found first is
        ' counted: with T,F,T,F, start = 0, count = 1, and sector 2 is ignored.
        Do While count < n AndAlso written((start + count) Mod n)
            count += 1
        Loop
        ' In the example, first = sp + 3·sz and last = sp + ((3 + 3 − 1) Mod 4)·sz = sp + sz. So
        ' last lies below first exactly when the run wraps past ep.
        first = sp + start * sz
        last = sp + ((start + count - 1) Mod n) * sz
        Return count
    End Function

    ''' <summary>
    ''' Interval trend sectors: startPos is the oldest written sector, limitPos the newest (counted on
    ''' past IntervalSectorEp when the log wraps, so it is never below startPos) and sectorCount the
    ''' number of written sectors; startPos -1 and 0 sectors when the log is empty.
    ''' </summary>
    Protected Overridable Sub getAdderss(ByVal fpath As String, ByRef startPos As Long, ByRef limitPos As Long, ByRef sectorCount As Integer)
        ' On wrap, adds the ring length Ep − Sp + Sz (n sectors). In the example, limitPos = sp +
        ' sz becomes sp + 5·sz, two sectors past startPos = sp + 3·sz, spanning three sectors. On
        ' an empty log both values are -1, so the test is false and nothing is added.
        sectorCount = ScanRing(fpath, IntervalSectorSp, IntervalSectorEp, IntervalSectorSz, False, startPos, limitPos)
        If limitPos < startPos Then limitPos += IntervalSectorEp - IntervalSectorSp + IntervalSectorSz
    End Sub

    ''' <summary>
    ''' Loads the interval trend sector after pos (IntervalSectorSp after IntervalSectorEp) into data
    ''' and sets idx to 0. False when the sectorCount sectors getAdderss found are all read.
    ''' </summary>
    Protected Overridable Function NextOne(ByRef sectorCount As Integer, ByVal fileNo As Integer, ByVal limitPos As Long, ByRef pos As Long, ByRef idx As Integer, ByVal recSize As Integer, ByRef data() As Byte) As Boolean
        ' The count is decremented before the test. With sectorCount N the function returns True N
        ' − 1 times and never reads the sector at startPos itself; the call that reaches 0 returns
        ' False without reading.
        sectorCount -= 1
        If sectorCount <= 0 Then Return False
        ' Drops pos to the start of its sector and steps one sector on, so a pos inside a sector
        ' still moves to the next sector start: Sp 0, Sz 100, pos 250 gives 300.
        pos = IntervalSectorSp + ((pos - IntervalSectorSp) \ IntervalSectorSz + 1) * IntervalSectorSz
        ' Going past the last sector start wraps to Sp, the same ring order that ScanRing used.
        If pos > IntervalSectorEp Then pos = IntervalSectorSp
        idx = 0
        ' Reads recSize bytes from the new sector start, and idx was reset so the caller parses
        ' from that record's beginning.
        data = getFlashDump(fileNo, pos, recSize)
        Return True
    End Function

    ''' <summary>
    ''' Alarm header sectors (each starts with EE EE when written): startPtr is the oldest header,
    ''' endPtr the newest. dataPtr is 0 when there is none, 3 when the headers wrap past
    ''' AlarmHeadSectorEp (startPtr after endPtr), and 1 otherwise.
    ''' </summary>
    Protected Overridable Sub getAlarmSp(ByVal fpath As String, ByRef startPtr As Long, ByRef endPtr As Long, ByRef dataPtr As Long)
        ' ScanRing returns first > last only when the header run wraps from AlarmHeadSectorEp back
        ' to Sp. A fully written ring starts at Sp and therefore gives 1, not 3.
        If ScanRing(fpath, AlarmHeadSectorSp, AlarmHeadSectorEp, AlarmHeadSectorSz, True, startPtr, endPtr) = 0 Then
            dataPtr = 0
        ElseIf startPtr > endPtr Then
            dataPtr = 3
        Else
            dataPtr = 1
        End If
    End Sub

    ''' <summary>
    ''' Writes the LastCalibration just read (date, before, after of each sensor) into this
    ''' device's PORT row (ID), the columns Insert_port fills from it.
    ''' </summary>
    Public Overridable Sub UpdatePortCal(ByVal logOleDB As General.OleDbCon)
        ' The column names get the sensor number appended by UpdatePort, so sensor index 0 writes
        ' CAL_DATE1, CAL_BEFORE1 and CAL_AFTER1.
        UpdatePort(logOleDB, "CAL_DATE", "CAL_BEFORE", "CAL_AFTER", m_LastCalibration)
    End Sub

    ''' <summary>
    ''' Writes the LastBump (date, before, after of each sensor) into this device's PORT row (ID)
    ''' as BUMP_DATE, BUMP_RESULT and BUMP_CONCENTRATION, as Insert_port does.
    ''' </summary>
    Public Overridable Sub UpdatePortBump(ByVal logOleDB As General.OleDbCon)
        ' Same shape as UpdatePortCal: sensor index 0 writes BUMP_DATE1, BUMP_RESULT1 and
        ' BUMP_CONCENTRATION1.
        UpdatePort(logOleDB, "BUMP_DATE", "BUMP_RESULT", "BUMP_CONCENTRATION", m_LastBump)
    End Sub

    ''' <summary>
    ''' Builds one UPDATE with numbered parameters instead of splicing the values into the SQL text.
    ''' </summary>
    Private Sub UpdatePort(ByVal logOleDB As General.OleDbCon, ByVal dateCol As String, ByVal beforeCol As String, ByVal afterCol As String, ByVal values As StructureCommandResponse19)
        Dim sets As New List(Of String)
        Dim vals As New List(Of Object)
        ' Sensor i (1-based) writes three columns numbered i, taking array entry i − 1. With
        ' SensorCmdCount 2 the SET list is CAL_DATE1=@p0, CAL_BEFORE1=@p1, CAL_AFTER1=@p2,
        ' CAL_DATE2=@p3 and so on up to @p5. SensorCmdCount must be at least 1 so that the SET
        ' list is not empty.
        For i As Integer = 1 To SensorCmdCount
            ' Each placeholder takes the current vals.Count, so its number always equals the
            ' position of its value in vals.
            sets.Add(dateCol & i & "=@p" & vals.Count)
            vals.Add(values.Read.CalDate(i - 1))
            sets.Add(beforeCol & i & "=@p" & vals.Count)
            vals.Add(values.Read.Before(i - 1))
            sets.Add(afterCol & i & "=@p" & vals.Count)
            vals.Add(values.Read.After(i - 1))
        Next i
        ' ID goes in last, so its placeholder is @p(3 × SensorCmdCount), which is @p6 for two
        ' sensors.
        vals.Add(ID)
        logOleDB.ExecuteSql("UPDATE PORT SET " & String.Join(",", sets.ToArray()) & " WHERE ID=@p" & (vals.Count - 1), vals.ToArray())
    End Sub
#End Region

End Class
