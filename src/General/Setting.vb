' Every property setter ends in OnValueChanged, which marks the object modified and raises
' ValueChanged, so the settings window hears each edit. Storage goes by reflection:
' StoredProperties picks the properties to keep through TypeDescriptor, and ReadSetting and
' WriteSetting convert each one to and from invariant text. A new writable property of a
' string-convertible type is therefore stored with no further code. The alarm tables are written
' and read positionally, one comma-joined line per row. Loading runs through the same setters, so
' the constructor clears IsModify only after ReadSetting.
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' The program's settings (g_Setting). They are kept in an INI file (IniFileName): every
''' property below in section [Setting], the two alarm tables in sections of their own; the
''' values that other code reads from or writes to the system database's table M_RIGHTUSE
''' (Password, the frmLog_ options) are kept there instead. frmConfig edits a Clone in a
''' PropertyGrid, so the properties carry categories and descriptions.
''' </summary>
Public Class Setting
    Inherits General.IniFile

    ''' <summary>
    ''' Section used by ReadSetting and WriteSetting for each property in StoredProperties; each
    ''' alarm table uses its TableName as its section instead.
    ''' </summary>
    Private Const SECTION As String = "Setting"
    ''' <summary>Settings kept in M_RIGHTUSE (OBJECT = name, ADMIN = value; -True = 1 for a Boolean).</summary>
    Private Shared ReadOnly RIGHTUSE_NAMES() As String = {"Password", "frmLog_chkSerialNo", "frmLog_chkStationID", "frmLog_chkUserID", "frmLog_rdbType"}

    ''' <summary>Raised on every property set, and when a valve open time changes.</summary>
    Public Event ValueChanged()
    ''' <summary>Raised when a cell of DefaultAlarmSetting has changed.</summary>
    Public Event DefaultAlarmSettingValueChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

    ''' <summary>
    ''' Only this table is WithEvents. Editing one of its cells marks the settings modified through
    ''' m_DefaultAlarmSetting_ColumnChanged.
    ''' </summary>
    Private WithEvents m_DefaultAlarmSetting As DataTable = NewAlarmTable("DefaultAlarmSetting", True)
    ''' <summary>
    ''' Not WithEvents, so its edits raise nothing and do not set IsModify. It is stored in the same
    ''' positional format, with one column fewer since it has no Threshold.
    ''' </summary>
    Private m_AlarmRefference As DataTable = NewAlarmTable("AlarmRefference", False)
    Private m_IniFileName As String = ""
    Private m_SysDataLocation As String = ""
    Private m_IsModify As Boolean = False

    ''' <summary>Settings with their defaults; nothing is read.</summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Settings read from the INI file and from M_RIGHTUSE of the system database (when
    ''' sysDataLocation is given); a value missing there keeps its default.
    ''' </summary>
    Public Sub New(ByVal iniFileName As String, Optional ByVal sysDataLocation As String = "")
        ' Both fields are set before ReadSetting, which takes the INI file and the system database
        ' from them.
        m_IniFileName = iniFileName
        m_SysDataLocation = sysDataLocation
        ReadSetting()
        ' ReadSetting assigns through the setters, each of which sets m_IsModify, so a freshly
        ' loaded object reports no changes only because of this line. Calling ReadSetting on its
        ' own later leaves IsModify True.
        m_IsModify = False
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property IniFileName() As String
        Get
            Return m_IniFileName
        End Get
    End Property

    ''' <summary>
    ''' Writable, so StoredProperties names it explicitly to keep it out of the INI file.
    ''' WriteSetting clears it on success, and every setter sets it.
    ''' </summary>
    <Browsable(False)> _
    Public Property IsModify() As Boolean
        Get
            Return m_IsModify
        End Get
        Set(ByVal Value As Boolean)
            m_IsModify = Value
        End Set
    End Property

    ''' <summary>Alarm values per sensor that new instrument settings start from (edited in frmConfig).</summary>
    <Browsable(False)> _
    Public ReadOnly Property DefaultAlarmSetting() As DataTable
        Get
            Return m_DefaultAlarmSetting
        End Get
    End Property

    ''' <summary>Reference alarm values per sensor (shown in frmConfig).</summary>
    <Browsable(False)> _
    Public ReadOnly Property AlarmRefference() As DataTable
        Get
            Return m_AlarmRefference
        End Get
    End Property

    ''' <summary>
    ''' A Single, stored through its converter in invariant form, for example "2.5", so the INI file
    ''' reads the same under any regional setting.
    ''' </summary>
    Private m_TimeOutA As Single = 3.0F
    <Category("Communication"), Description("Seconds to wait for a reply to a command."), DefaultValue(3.0F)> _
    Public Property TimeOutA() As Single
        Get
            Return m_TimeOutA
        End Get
        Set(ByVal Value As Single)
            m_TimeOutA = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TimeOutB As Integer = 5
    <Category("Communication"), Description("Number of communication errors in a row after which an instrument or cradle is treated as lost."), DefaultValue(5)> _
    Public Property TimeOutB() As Integer
        Get
            Return m_TimeOutB
        End Get
        Set(ByVal Value As Integer)
            m_TimeOutB = Value
            OnValueChanged()
        End Set
    End Property

    Private m_MaxRetry As Integer = 3
    <Category("Communication"), Description("Number of times a command is sent again after a failed reply."), DefaultValue(3)> _
    Public Property MaxRetry() As Integer
        Get
            Return m_MaxRetry
        End Get
        Set(ByVal Value As Integer)
            m_MaxRetry = Value
            OnValueChanged()
        End Set
    End Property

    Private m_InquiryInterval As Integer = 1
    <Category("Communication"), Description("Seconds between two inquiries to a cradle."), DefaultValue(1)> _
    Public Property InquiryInterval() As Integer
        Get
            Return m_InquiryInterval
        End Get
        Set(ByVal Value As Integer)
            m_InquiryInterval = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) only hides this from the grid. It is still stored in [Setting], like
    ''' Printer and UserLogoPath.
    ''' </summary>
    Private m_DataLocation As String = ""
    <Browsable(False)> _
    Public Property DataLocation() As String
        Get
            Return m_DataLocation
        End Get
        Set(ByVal Value As String)
            m_DataLocation = Value
            OnValueChanged()
        End Set
    End Property

    Private m_Printer As String = ""
    <Browsable(False)> _
    Public Property Printer() As String
        Get
            Return m_Printer
        End Get
        Set(ByVal Value As String)
            m_Printer = Value
            OnValueChanged()
        End Set
    End Property

    Private m_UserLogoPath As String = ""
    <Browsable(False)> _
    Public Property UserLogoPath() As String
        Get
            Return m_UserLogoPath
        End Get
        Set(ByVal Value As String)
            m_UserLogoPath = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Stored as the FontConverter's invariant text and read back through the same converter. Text
    ''' that fails to convert leaves this default font in place.
    ''' </summary>
    Private m_Font As Font = New Font("Microsoft Sans Serif", 9.0F)
    <Category("Display"), Description("Font of the windows.")> _
    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As Font)
            m_Font = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Listed in RIGHTUSE_NAMES, so it never goes to [Setting]. It is read from and written to
    ''' M_RIGHTUSE only when a system database location was given to the constructor; without one, a
    ''' value set here is not saved anywhere.
    ''' </summary>
    Private m_Password As String = ""
    <Browsable(False)> _
    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Not in RIGHTUSE_NAMES, so unlike Password this one (and UserPassword) is kept in [Setting]
    ''' as it stands.
    ''' </summary>
    Private m_MaintenancePassword As String = ""
    <Browsable(False)> _
    Public Property MaintenancePassword() As String
        Get
            Return m_MaintenancePassword
        End Get
        Set(ByVal Value As String)
            m_MaintenancePassword = Value
            OnValueChanged()
        End Set
    End Property

    Private m_UserPassword As String = ""
    <Browsable(False)> _
    Public Property UserPassword() As String
        Get
            Return m_UserPassword
        End Get
        Set(ByVal Value As String)
            m_UserPassword = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Booleans are stored as "True" or "False", the BooleanConverter's invariant text, and read
    ''' back the same way. Any other text leaves the default.
    ''' </summary>
    Private m_CanBumpTest As Boolean = True
    <Category("Rights"), Description("Bump test may be started by hand."), DefaultValue(True)> _
    Public Property CanBumpTest() As Boolean
        Get
            Return m_CanBumpTest
        End Get
        Set(ByVal Value As Boolean)
            m_CanBumpTest = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CanCalibration As Boolean = True
    <Category("Rights"), Description("Calibration may be started by hand."), DefaultValue(True)> _
    Public Property CanCalibration() As Boolean
        Get
            Return m_CanCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_CanCalibration = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CanDeviceParameterSetting As Boolean = True
    <Category("Rights"), Description("Instrument parameters may be changed."), DefaultValue(True)> _
    Public Property CanDeviceParameterSetting() As Boolean
        Get
            Return m_CanDeviceParameterSetting
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceParameterSetting = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CanDeviceSensorSetting As Boolean = True
    <Category("Rights"), Description("Instrument sensor settings may be changed."), DefaultValue(True)> _
    Public Property CanDeviceSensorSetting() As Boolean
        Get
            Return m_CanDeviceSensorSetting
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceSensorSetting = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CanDeviceSensorChoice As Boolean = True
    <Category("Rights"), Description("Instrument sensors may be chosen."), DefaultValue(True)> _
    Public Property CanDeviceSensorChoice() As Boolean
        Get
            Return m_CanDeviceSensorChoice
        End Get
        Set(ByVal Value As Boolean)
            m_CanDeviceSensorChoice = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CanCradleParameterSetting As Boolean = True
    <Category("Rights"), Description("Cradle parameters may be changed."), DefaultValue(True)> _
    Public Property CanCradleParameterSetting() As Boolean
        Get
            Return m_CanCradleParameterSetting
        End Get
        Set(ByVal Value As Boolean)
            m_CanCradleParameterSetting = Value
            OnValueChanged()
        End Set
    End Property

    Private m_VisibleManagementCode As Boolean = False
    <Category("Display"), Description("Show the management code in the instrument window."), DefaultValue(False)> _
    Public Property VisibleManagementCode() As Boolean
        Get
            Return m_VisibleManagementCode
        End Get
        Set(ByVal Value As Boolean)
            m_VisibleManagementCode = Value
            OnValueChanged()
        End Set
    End Property

    Private m_VisiblePowerEvent As Boolean = False
    <Category("Display"), Description("Show power on/off events in the log window."), DefaultValue(False)> _
    Public Property VisiblePowerEvent() As Boolean
        Get
            Return m_VisiblePowerEvent
        End Get
        Set(ByVal Value As Boolean)
            m_VisiblePowerEvent = Value
            OnValueChanged()
        End Set
    End Property

    Private m_VisibleSettingChangeEvent As Boolean = False
    <Category("Display"), Description("Show setting change events in the log window."), DefaultValue(False)> _
    Public Property VisibleSettingChangeEvent() As Boolean
        Get
            Return m_VisibleSettingChangeEvent
        End Get
        Set(ByVal Value As Boolean)
            m_VisibleSettingChangeEvent = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' None of the setters checks the ranges named in the descriptions. Any Integer given here,
    ''' whether from the grid or from the INI file, is kept and stored as it is.
    ''' </summary>
    Private m_WaitingTimeForAutoPowerOff As Integer = 0
    <Category("Automatic process"), Description("Seconds after the process before the instrument is switched off (0: never, up to 3600)."), DefaultValue(0)> _
    Public Property WaitingTimeForAutoPowerOff() As Integer
        Get
            Return m_WaitingTimeForAutoPowerOff
        End Get
        Set(ByVal Value As Integer)
            m_WaitingTimeForAutoPowerOff = Value
            OnValueChanged()
        End Set
    End Property

    Private m_WaitingTimeForAutoPowerOffAfterSuccess As Integer = 0
    <Category("Automatic process"), Description("Seconds after a successful process before the instrument is switched off (0: never, up to 3600)."), DefaultValue(0)> _
    Public Property WaitingTimeForAutoPowerOffAfterSuccess() As Integer
        Get
            Return m_WaitingTimeForAutoPowerOffAfterSuccess
        End Get
        Set(ByVal Value As Integer)
            m_WaitingTimeForAutoPowerOffAfterSuccess = Value
            OnValueChanged()
        End Set
    End Property

    Private m_WaitingTimeForAutoProcess As Integer = 0
    <Category("Automatic process"), Description("Seconds to wait before an automatic bump test or calibration starts (up to 3600)."), DefaultValue(0)> _
    Public Property WaitingTimeForAutoProcess() As Integer
        Get
            Return m_WaitingTimeForAutoProcess
        End Get
        Set(ByVal Value As Integer)
            m_WaitingTimeForAutoProcess = Value
            OnValueChanged()
        End Set
    End Property

    Private m_MustReadLogs As Boolean = False
    <Category("Log"), Description("Read the instrument's logs when it is docked."), DefaultValue(False)> _
    Public Property MustReadLogs() As Boolean
        Get
            Return m_MustReadLogs
        End Get
        Set(ByVal Value As Boolean)
            m_MustReadLogs = Value
            OnValueChanged()
        End Set
    End Property

    Private m_ClearLogAfterStored As Boolean = False
    <Category("Log"), Description("Clear the instrument's logs once they are stored."), DefaultValue(False)> _
    Public Property ClearLogAfterStored() As Boolean
        Get
            Return m_ClearLogAfterStored
        End Get
        Set(ByVal Value As Boolean)
            m_ClearLogAfterStored = Value
            OnValueChanged()
        End Set
    End Property

    Private m_DownLoadInterval As Integer = 0
    <Category("Log"), Description("Days between two log downloads of an instrument (0 to 60)."), DefaultValue(0)> _
    Public Property DownLoadInterval() As Integer
        Get
            Return m_DownLoadInterval
        End Get
        Set(ByVal Value As Integer)
            m_DownLoadInterval = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AutoBumpTest As Boolean = False
    <Category("Automatic process"), Description("Start a bump test when an instrument is docked."), DefaultValue(False)> _
    Public Property AutoBumpTest() As Boolean
        Get
            Return m_AutoBumpTest
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpTest = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AutoCalibration As Boolean = False
    <Category("Automatic process"), Description("Start a calibration when an instrument is docked."), DefaultValue(False)> _
    Public Property AutoCalibration() As Boolean
        Get
            Return m_AutoCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibration = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AutoCalibrationEveryTime As Boolean = False
    <Category("Automatic process"), Description("Calibrate on every docking, not only when due."), DefaultValue(False)> _
    Public Property AutoCalibrationEveryTime() As Boolean
        Get
            Return m_AutoCalibrationEveryTime
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalibrationEveryTime = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AutoBumpAllGas As Boolean = False
    <Category("Bump test"), Description("Bump test all gases (otherwise the four-gas method)."), DefaultValue(False)> _
    Public Property AutoBumpAllGas() As Boolean
        Get
            Return m_AutoBumpAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoBumpAllGas = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AutoCalAllGas As Boolean = False
    <Category("Calibration"), Description("Calibrate all gases (otherwise the four-gas method)."), DefaultValue(False)> _
    Public Property AutoCalAllGas() As Boolean
        Get
            Return m_AutoCalAllGas
        End Get
        Set(ByVal Value As Boolean)
            m_AutoCalAllGas = Value
            OnValueChanged()
        End Set
    End Property

    Private m_FastBump As Boolean = False
    <Category("Bump test"), Description("Fast bump test (GX-3R)."), DefaultValue(False)> _
    Public Property FastBump() As Boolean
        Get
            Return m_FastBump
        End Get
        Set(ByVal Value As Boolean)
            m_FastBump = Value
            OnValueChanged()
        End Set
    End Property

    Private m_BumpTestInterval As Integer = 1
    <Category("Bump test"), Description("Days between two bump tests (1 to 30)."), DefaultValue(1)> _
    Public Property BumpTestInterval() As Integer
        Get
            Return m_BumpTestInterval
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestInterval = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CalibrationInterval As Integer = 1
    <Category("Calibration"), Description("Days between two calibrations (1 to 180)."), DefaultValue(1)> _
    Public Property CalibrationInterval() As Integer
        Get
            Return m_CalibrationInterval
        End Get
        Set(ByVal Value As Integer)
            m_CalibrationInterval = Value
            OnValueChanged()
        End Set
    End Property

    Private m_BumpTestThreshold As Integer = 30
    <Category("Bump test"), Description("Bump test pass threshold in percent (10 to 50)."), DefaultValue(30)> _
    Public Property BumpTestThreshold() As Integer
        Get
            Return m_BumpTestThreshold
        End Get
        Set(ByVal Value As Integer)
            m_BumpTestThreshold = Value
            OnValueChanged()
        End Set
    End Property

    Private m_CalibrationAfterTestFailure As Boolean = False
    <Category("Bump test"), Description("Calibrate when a bump test fails."), DefaultValue(False)> _
    Public Property CalibrationAfterTestFailure() As Boolean
        Get
            Return m_CalibrationAfterTestFailure
        End Get
        Set(ByVal Value As Boolean)
            m_CalibrationAfterTestFailure = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AlarmCheckAfterBump As Boolean = False
    <Category("Bump test"), Description("Check the alarms after a bump test."), DefaultValue(False)> _
    Public Property AlarmCheckAfterBump() As Boolean
        Get
            Return m_AlarmCheckAfterBump
        End Get
        Set(ByVal Value As Boolean)
            m_AlarmCheckAfterBump = Value
            OnValueChanged()
        End Set
    End Property

    Private m_AlarmCheckAfterCalibration As Boolean = False
    <Category("Calibration"), Description("Check the alarms after a calibration."), DefaultValue(False)> _
    Public Property AlarmCheckAfterCalibration() As Boolean
        Get
            Return m_AlarmCheckAfterCalibration
        End Get
        Set(ByVal Value As Boolean)
            m_AlarmCheckAfterCalibration = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' WithEvents, so a change inside the object reaches OnValueChanged through
    ''' ValveOpenTime_ValueChanged, and assigning a new object moves that handler to it. Whether it
    ''' is kept in [Setting] depends on its type converter accepting strings, which StoredProperties
    ''' checks.
    ''' </summary>
    Private WithEvents m_ValveOpenTimeBumpTest As ValveOpenTime = NewValveOpenTime("30")
    <Category("Bump test"), Description("Seconds the gas valves 1 to 3 stay open during a bump test.")> _
    Public Property ValveOpenTimeBumpTest() As ValveOpenTime
        Get
            Return m_ValveOpenTimeBumpTest
        End Get
        Set(ByVal Value As ValveOpenTime)
            m_ValveOpenTimeBumpTest = Value
            OnValueChanged()
        End Set
    End Property

    Private WithEvents m_ValveOpenTimeCalibration As ValveOpenTime = NewValveOpenTime("60")
    <Category("Calibration"), Description("Seconds the gas valves 1 to 3 stay open during a calibration.")> _
    Public Property ValveOpenTimeCalibration() As ValveOpenTime
        Get
            Return m_ValveOpenTimeCalibration
        End Get
        Set(ByVal Value As ValveOpenTime)
            m_ValveOpenTimeCalibration = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' A String, so text such as Auto fits beside a number of seconds; nothing here checks its
    ''' form.
    ''' </summary>
    Private m_uniValveOpenTimeBumpTest As String = "30"
    <Category("Bump test"), Description("Seconds the gas valve stays open during a bump test, or Auto."), DefaultValue("30")> _
    Public Property uniValveOpenTimeBumpTest() As String
        Get
            Return m_uniValveOpenTimeBumpTest
        End Get
        Set(ByVal Value As String)
            m_uniValveOpenTimeBumpTest = Value
            OnValueChanged()
        End Set
    End Property

    Private m_uniValveOpenTimeCalibration As String = "60"
    <Category("Calibration"), Description("Seconds the gas valve stays open during a calibration, or Auto."), DefaultValue("60")> _
    Public Property uniValveOpenTimeCalibration() As String
        Get
            Return m_uniValveOpenTimeCalibration
        End Get
        Set(ByVal Value As String)
            m_uniValveOpenTimeCalibration = Value
            OnValueChanged()
        End Set
    End Property

    Private m_ValveOpenTimeAirCalibration As Integer = 30
    <Category("Calibration"), Description("Seconds the air valve stays open for the fresh-air calibration."), DefaultValue(30)> _
    Public Property ValveOpenTimeAirCalibration() As Integer
        Get
            Return m_ValveOpenTimeAirCalibration
        End Get
        Set(ByVal Value As Integer)
            m_ValveOpenTimeAirCalibration = Value
            OnValueChanged()
        End Set
    End Property

    Private m_ValveOpenTimePurgeCalibration As Integer = 30
    <Category("Calibration"), Description("Seconds of purging after a calibration."), DefaultValue(30)> _
    Public Property ValveOpenTimePurgeCalibration() As Integer
        Get
            Return m_ValveOpenTimePurgeCalibration
        End Get
        Set(ByVal Value As Integer)
            m_ValveOpenTimePurgeCalibration = Value
            OnValueChanged()
        End Set
    End Property

    Private m_FlowCheckStartTime As Integer = 5
    <Category("Calibration"), Description("Seconds to wait for a stable flow before it is checked."), DefaultValue(5)> _
    Public Property FlowCheckStartTime() As Integer
        Get
            Return m_FlowCheckStartTime
        End Get
        Set(ByVal Value As Integer)
            m_FlowCheckStartTime = Value
            OnValueChanged()
        End Set
    End Property

    Private m_ReCalibrationNotice As Integer = 30
    <Category("Calibration"), Description("Days before the calibration due date from which it is shown as due soon."), DefaultValue(30)> _
    Public Property ReCalibrationNotice() As Integer
        Get
            Return m_ReCalibrationNotice
        End Get
        Set(ByVal Value As Integer)
            m_ReCalibrationNotice = Value
            OnValueChanged()
        End Set
    End Property

    Private m_InitializeDisplayOrder As Boolean = False
    <Category("Display"), Description("Reset the display order of the cradles on OK."), DefaultValue(False)> _
    Public Property InitializeDisplayOrder() As Boolean
        Get
            Return m_InitializeDisplayOrder
        End Get
        Set(ByVal Value As Boolean)
            m_InitializeDisplayOrder = Value
            OnValueChanged()
        End Set
    End Property

    Private m_DispH2_COminusH2 As Boolean = False
    <Category("Display"), Description("Show H2 of a CO-H2 sensor."), DefaultValue(False)> _
    Public Property DispH2_COminusH2() As Boolean
        Get
            Return m_DispH2_COminusH2
        End Get
        Set(ByVal Value As Boolean)
            m_DispH2_COminusH2 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_SendEmail As Boolean = False
    <Category("E-mail"), Description("Send results by e-mail."), DefaultValue(False)> _
    Public Property SendEmail() As Boolean
        Get
            Return m_SendEmail
        End Get
        Set(ByVal Value As Boolean)
            m_SendEmail = Value
            OnValueChanged()
        End Set
    End Property

    Private m_SendOnlyFail As Boolean = False
    <Category("E-mail"), Description("Send only failed results."), DefaultValue(False)> _
    Public Property SendOnlyFail() As Boolean
        Get
            Return m_SendOnlyFail
        End Get
        Set(ByVal Value As Boolean)
            m_SendOnlyFail = Value
            OnValueChanged()
        End Set
    End Property

    Private m_SendFrom As String = ""
    <Category("E-mail"), Description("Sender address."), DefaultValue("")> _
    Public Property SendFrom() As String
        Get
            Return m_SendFrom
        End Get
        Set(ByVal Value As String)
            m_SendFrom = Value
            OnValueChanged()
        End Set
    End Property

    Private m_SendTo As String = ""
    <Category("E-mail"), Description("Recipient address."), DefaultValue("")> _
    Public Property SendTo() As String
        Get
            Return m_SendTo
        End Get
        Set(ByVal Value As String)
            m_SendTo = Value
            OnValueChanged()
        End Set
    End Property

    Private m_EmailServerIP As String = "127.0.0.1"
    <Category("E-mail"), Description("Mail server (SMTP) address."), DefaultValue("127.0.0.1")> _
    Public Property EmailServerIP() As String
        Get
            Return m_EmailServerIP
        End Get
        Set(ByVal Value As String)
            m_EmailServerIP = Value
            OnValueChanged()
        End Set
    End Property

    Private m_EmailSeverDomain As String = ""
    <Category("E-mail"), Description("Mail domain."), DefaultValue("")> _
    Public Property EmailSeverDomain() As String
        Get
            Return m_EmailSeverDomain
        End Get
        Set(ByVal Value As String)
            m_EmailSeverDomain = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Kept as the text given; nothing here checks the +HHMM form.
    ''' </summary>
    Private m_TimeZone As String = "+0000"
    <Category("E-mail"), Description("Time zone of the mail date as +HHMM."), DefaultValue("+0000")> _
    Public Property TimeZone() As String
        Get
            Return m_TimeZone
        End Get
        Set(ByVal Value As String)
            m_TimeZone = Value
            OnValueChanged()
        End Set
    End Property

    Private m_LastGas As String = ""
    <Browsable(False)> _
    Public Property LastGas() As String
        Get
            Return m_LastGas
        End Get
        Set(ByVal Value As String)
            m_LastGas = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' The default is a culture name. It is kept in [Setting] even though it is hidden from the
    ''' grid.
    ''' </summary>
    Private m_LastCertificateType As String = "en-US"
    <Browsable(False)> _
    Public Property LastCertificateType() As String
        Get
            Return m_LastCertificateType
        End Get
        Set(ByVal Value As String)
            m_LastCertificateType = Value
            OnValueChanged()
        End Set
    End Property

    Private m_LastCertificateAlign As Integer = 0
    <Browsable(False)> _
    Public Property LastCertificateAlign() As Integer
        Get
            Return m_LastCertificateAlign
        End Get
        Set(ByVal Value As Integer)
            m_LastCertificateAlign = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is kept; the description gives meanings only for 1 and 2.
    ''' </summary>
    Private m_LogListMode As Integer = 1
    <Category("Log"), Description("1: the main window's log list hides detail lines, 2: shows them."), DefaultValue(1)> _
    Public Property LogListMode() As Integer
        Get
            Return m_LogListMode
        End Get
        Set(ByVal Value As Integer)
            m_LogListMode = Value
            OnValueChanged()
        End Set
    End Property

    Private m_LogListRows As Integer = 1000
    <Category("Log"), Description("Lines kept in the main window's log list."), DefaultValue(1000)> _
    Public Property LogListRows() As Integer
        Get
            Return m_LogListRows
        End Get
        Set(ByVal Value As Integer)
            m_LogListRows = Value
            OnValueChanged()
        End Set
    End Property

    Private m_LogListSaveFile As Boolean = False
    <Category("Log"), Description("Also write the main window's log list to a file."), DefaultValue(False)> _
    Public Property LogListSaveFile() As Boolean
        Get
            Return m_LogListSaveFile
        End Get
        Set(ByVal Value As Boolean)
            m_LogListSaveFile = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Stored as ColorConverter's invariant text; for a named colour such as this one, that text is
    ''' the name, "Red".
    ''' </summary>
    Private m_TrendColor1 As Color = Color.Red
    <Category("Display"), Description("Colour of trend line 1.")> _
    Public Property TrendColor1() As Color
        Get
            Return m_TrendColor1
        End Get
        Set(ByVal Value As Color)
            m_TrendColor1 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TrendColor2 As Color = Color.Blue
    <Category("Display"), Description("Colour of trend line 2.")> _
    Public Property TrendColor2() As Color
        Get
            Return m_TrendColor2
        End Get
        Set(ByVal Value As Color)
            m_TrendColor2 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TrendColor3 As Color = Color.Green
    <Category("Display"), Description("Colour of trend line 3.")> _
    Public Property TrendColor3() As Color
        Get
            Return m_TrendColor3
        End Get
        Set(ByVal Value As Color)
            m_TrendColor3 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TrendColor4 As Color = Color.Orange
    <Category("Display"), Description("Colour of trend line 4.")> _
    Public Property TrendColor4() As Color
        Get
            Return m_TrendColor4
        End Get
        Set(ByVal Value As Color)
            m_TrendColor4 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TrendColor5 As Color = Color.Purple
    <Category("Display"), Description("Colour of trend line 5.")> _
    Public Property TrendColor5() As Color
        Get
            Return m_TrendColor5
        End Get
        Set(ByVal Value As Color)
            m_TrendColor5 = Value
            OnValueChanged()
        End Set
    End Property

    Private m_TrendColor6 As Color = Color.Brown
    <Category("Display"), Description("Colour of trend line 6.")> _
    Public Property TrendColor6() As Color
        Get
            Return m_TrendColor6
        End Get
        Set(ByVal Value As Color)
            m_TrendColor6 = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' In RIGHTUSE_NAMES, like the other three frmLog_ options. It is read from M_RIGHTUSE when the
    ''' value there is not null and never goes to or from the INI file. WriteSetting does not write
    ''' it back, since only Password is written to M_RIGHTUSE.
    ''' </summary>
    Private m_frmLog_chkSerialNo As Boolean = False
    <Browsable(False)> _
    Public Property frmLog_chkSerialNo() As Boolean
        Get
            Return m_frmLog_chkSerialNo
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkSerialNo = Value
            OnValueChanged()
        End Set
    End Property

    Private m_frmLog_chkStationID As Boolean = False
    <Browsable(False)> _
    Public Property frmLog_chkStationID() As Boolean
        Get
            Return m_frmLog_chkStationID
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkStationID = Value
            OnValueChanged()
        End Set
    End Property

    Private m_frmLog_chkUserID As Boolean = False
    <Browsable(False)> _
    Public Property frmLog_chkUserID() As Boolean
        Get
            Return m_frmLog_chkUserID
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_chkUserID = Value
            OnValueChanged()
        End Set
    End Property

    Private m_frmLog_rdbType As Boolean = False
    <Browsable(False)> _
    Public Property frmLog_rdbType() As Boolean
        Get
            Return m_frmLog_rdbType
        End Get
        Set(ByVal Value As Boolean)
            m_frmLog_rdbType = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Not in RIGHTUSE_NAMES, so the frmNetwork_ options go to [Setting] like ordinary settings.
    ''' </summary>
    Private m_frmNetwork_chkTest As Boolean = False
    <Browsable(False)> _
    Public Property frmNetwork_chkTest() As Boolean
        Get
            Return m_frmNetwork_chkTest
        End Get
        Set(ByVal Value As Boolean)
            m_frmNetwork_chkTest = Value
            OnValueChanged()
        End Set
    End Property

    Private m_frmNetwork_chkLog As Boolean = False
    <Browsable(False)> _
    Public Property frmNetwork_chkLog() As Boolean
        Get
            Return m_frmNetwork_chkLog
        End Get
        Set(ByVal Value As Boolean)
            m_frmNetwork_chkLog = Value
            OnValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Every setter ends here, even when the new value equals the old one, so any assignment sets
    ''' IsModify, including those made by ReadSetting. Handlers run at once on the caller's thread.
    ''' </summary>
    Private Sub OnValueChanged()
        m_IsModify = True
        RaiseEvent ValueChanged()
    End Sub

    ''' <summary>
    ''' Forwards a change inside either valve time object, so editing one gas time counts as a
    ''' settings change just like a property set.
    ''' </summary>
    Private Sub ValveOpenTime_ValueChanged() Handles m_ValveOpenTimeBumpTest.ValueChanged, m_ValveOpenTimeCalibration.ValueChanged
        OnValueChanged()
    End Sub

    ''' <summary>
    ''' Marks the settings modified without raising ValueChanged. Listeners to table edits subscribe
    ''' to DefaultAlarmSettingValueChanged and receive the table's own event arguments.
    ''' </summary>
    Private Sub m_DefaultAlarmSetting_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles m_DefaultAlarmSetting.ColumnChanged
        m_IsModify = True
        RaiseEvent DefaultAlarmSettingValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' All three gas valves start with the same value: 30 seconds for bump test and 60 for
    ''' calibration, as the field initializers pass it.
    ''' </summary>
    Private Shared Function NewValveOpenTime(ByVal seconds As String) As ValveOpenTime
        Dim v As New ValveOpenTime
        v.GAS1 = seconds
        v.GAS2 = seconds
        v.GAS3 = seconds
        Return v
    End Function

    ''' <summary>
    ''' Column order is the file format, because WriteTable and ReadTable match INI fields to
    ''' columns by position. ID is field 1 and ZeroChase field 11, with Threshold as field 12 only
    ''' in DefaultAlarmSetting. Inserting or moving a column shifts every stored row.
    ''' </summary>
    Private Shared Function NewAlarmTable(ByVal name As String, ByVal withThreshold As Boolean) As DataTable
        Dim t As New DataTable(name)
        t.Columns.Add("ID", GetType(String))
        t.Columns.Add("Sensor", GetType(String))
        t.Columns.Add("FullScale", GetType(Single))
        t.Columns.Add("Digit", GetType(Single))
        t.Columns.Add("Unit", GetType(String))
        For Each c As String In New String() {"1stAlarm", "2ndAlarm", "TWAAlarm", "STELAlarm", "Concentration"}
            t.Columns.Add(c, GetType(Single))
        Next
        t.Columns.Add("ZeroChase", GetType(Boolean))
        If withThreshold Then t.Columns.Add("Threshold", GetType(Integer))
        Return t
    End Function

    ''' <summary>
    ''' Range factor for a gas and unit: the target concentration is the cylinder concentration
    ''' times this factor. Section [RangeFc] holds "gas,unit=lowFactor,boundary,highFactor"; below
    ''' the boundary the low factor applies, from it on the high one. Without an entry it is 1.
    ''' </summary>
    Public Function getRangeFc(ByVal gasName As String, ByVal unitStr As String, ByVal conc As Single) As Single
        ' The key is the trimmed gas and unit joined by a comma. A missing key yields "", whose
        ' split has fewer than three parts, so the factor is 1.
        Dim v() As String = Split(ReadValueFromIniFile("RangeFc", Trim(gasName) & "," & Trim(unitStr), "", m_IniFileName), ",")
        If v.Length < 3 Then Return 1.0F
        ' For example, the entry "2,100,1.5" gives 2 for conc 50 and 1.5 for conc 100, because the
        ' boundary itself belongs to the high range. Parts are parsed in invariant form, and a
        ' part that is not a number throws FormatException to the caller.
        If conc < Single.Parse(v(1), CultureInfo.InvariantCulture) Then
            Return Single.Parse(v(0), CultureInfo.InvariantCulture)
        End If
        Return Single.Parse(v(2), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A deep copy (tables and valve times copied) that no handler listens to yet.</summary>
    Public Function Clone() As Setting
        ' MemberwiseClone copies every field, including the event delegates and m_IsModify. It
        ' also leaves the tables and valve time objects shared with the original until they are
        ' replaced below.
        Dim c As Setting = CType(MemberwiseClone(), Setting)
        ' Cleared so that edits on the copy do not call the original's listeners.
        c.ValueChangedEvent = Nothing
        c.DefaultAlarmSettingValueChangedEvent = Nothing
        ' Assigning through the WithEvents field attaches the clone's own handler to the copied
        ' table, so cell edits on the copy set only the copy's IsModify.
        c.m_DefaultAlarmSetting = m_DefaultAlarmSetting.Copy()
        c.m_AlarmRefference = m_AlarmRefference.Copy()
        ' Fresh objects for the same reason. With a shared object, editing a valve time in the
        ' copy would change the original and raise its ValueChanged.
        c.m_ValveOpenTimeBumpTest = CopyValveOpenTime(m_ValveOpenTimeBumpTest)
        c.m_ValveOpenTimeCalibration = CopyValveOpenTime(m_ValveOpenTimeCalibration)
        Return c
    End Function

    Private Shared Function CopyValveOpenTime(ByVal v As ValveOpenTime) As ValveOpenTime
        Dim c As New ValveOpenTime
        c.GAS1 = v.GAS1
        c.GAS2 = v.GAS2
        c.GAS3 = v.GAS3
        Return c
    End Function

    ''' <summary>The properties that are kept in section [Setting].</summary>
    Private Function StoredProperties() As List(Of PropertyDescriptor)
        Dim list As New List(Of PropertyDescriptor)
        ' GetProperties(Me) lists browsable and non-browsable properties alike, so hiding a
        ' property from the grid does not stop it being stored.
        For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(Me)
            ' This leaves out the read-only properties (IniFileName and the tables), IsModify, the
            ' M_RIGHTUSE names and any type whose converter cannot read a string. ReadSetting and
            ' WriteSetting therefore handle exactly the same list.
            If Not pd.IsReadOnly AndAlso pd.Name <> "IsModify" AndAlso Array.IndexOf(RIGHTUSE_NAMES, pd.Name) < 0 _
                    AndAlso pd.Converter.CanConvertFrom(GetType(String)) Then list.Add(pd)
        Next
        Return list
    End Function

    ''' <summary>Reads every setting from the INI file; a missing or unreadable value keeps its default.</summary>
    Public Sub ReadSetting()
        For Each pd As PropertyDescriptor In StoredProperties()
            ' Chr(1) is the default passed in. When it comes back, the key counts as absent and
            ' the property keeps its value, while a stored empty string is still applied.
            Dim text As String = ReadValueFromIniFile(SECTION, pd.Name, Chr(1), m_IniFileName)
            If text <> Chr(1) Then
                Try
                    ' The setter runs here, so IsModify is set and ValueChanged is raised for each
                    ' value read. Text the converter rejects is skipped, and that property keeps
                    ' its current value.
                    pd.SetValue(Me, pd.Converter.ConvertFromInvariantString(text))
                Catch ex As Exception
                End Try
            End If
        Next
        ' Table values are not guarded like the properties above: one that fails to convert throws
        ' out of ReadSetting.
        ReadTable(m_DefaultAlarmSetting)
        ReadTable(m_AlarmRefference)
        ' Without a system database, the M_RIGHTUSE values keep their defaults.
        If m_SysDataLocation = "" Then Exit Sub
        ' The wait and retry counts become one timeout of 1000 × 10 ms in OleDbCon. The Finally
        ' closes the connection even when the query throws, and the exception still leaves
        ' ReadSetting and the constructor.
        Dim con As New General.OleDbCon(m_SysDataLocation, "", 1000, 10)
        Try
            Using dr As System.Data.Common.DbDataReader = con.SelectSql("SELECT [OBJECT], ADMIN FROM M_RIGHTUSE")
                Do While dr.Read()
                    ' Rows whose OBJECT is not one of RIGHTUSE_NAMES, or whose ADMIN is null, are
                    ' skipped. A later row with the same name overwrites an earlier one.
                    If Array.IndexOf(RIGHTUSE_NAMES, dr.GetValue(0)) >= 0 AndAlso Not dr.IsDBNull(1) Then
                        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(Me)(CStr(dr.GetValue(0)))
                        ' Booleans take any nonzero number as True: ADMIN 1 or -1 gives True, 0
                        ' gives False, and text that Val cannot read as a number gives False.
                        If pd.PropertyType Is GetType(Boolean) Then
                            pd.SetValue(Me, Val(dr.GetValue(1)) <> 0)
                        Else
                            ' Password is the only String among these names, so it is the one this
                            ' branch sets.
                            pd.SetValue(Me, CStr(dr.GetValue(1)))
                        End If
                    End If
                Loop
            End Using
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>Writes every setting to the INI file. Returns 0 when saved, -1 on failure.</summary>
    Public Function WriteSetting() As Integer
        Try
            For Each pd As PropertyDescriptor In StoredProperties()
                ' Each value is written in invariant form, the form ReadSetting's
                ' ConvertFromInvariantString expects, so a file written under one regional setting
                ' reads back under another.
                WriteValueToIniFile(SECTION, pd.Name, pd.Converter.ConvertToInvariantString(pd.GetValue(Me)), m_IniFileName)
            Next
            WriteTable(m_DefaultAlarmSetting)
            WriteTable(m_AlarmRefference)
            ' Reads one key back to confirm the file was written. If it comes back empty, the
            ' result is -1, IsModify stays True and the password is not written.
            If ReadValueFromIniFile(SECTION, "TimeOutA", "", m_IniFileName) = "" Then Return -1
            ' The system database is touched only after the INI file is confirmed.
            If m_SysDataLocation <> "" Then WritePassword()
            m_IsModify = False
            Return 0
        Catch ex As Exception
            ' Any exception, from the INI file or from M_RIGHTUSE, ends in -1 with IsModify left
            ' as it was, though some values may already have been written.
            Return -1
        End Try
    End Function

    ''' <summary>The password goes to M_RIGHTUSE, where frmPassword checks it.</summary>
    Private Sub WritePassword()
        Dim con As New General.OleDbCon(m_SysDataLocation, "", 1000, 10)
        Try
            ' ExecuteSql returns the number of rows changed, so 0 means there is no Password row
            ' yet and one is inserted. The values go in as the parameters @p0 and @p1, so quotes
            ' in the password need no escaping.
            If con.ExecuteSql("UPDATE M_RIGHTUSE SET ADMIN = @p0 WHERE [OBJECT] = @p1", m_Password, "Password") = 0 Then
                con.ExecuteSql("INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES (@p0, @p1)", "Password", m_Password)
            End If
        Finally
            con.Disconnect()
        End Try
    End Sub

    ''' <summary>A table's section holds Count and Row1..RowN, each row's values joined by commas (empty = no value).</summary>
    Private Sub WriteTable(ByVal t As DataTable)
        WriteValueToIniFile(t.TableName, Nothing, Nothing, m_IniFileName)
        ' ReadTable reads only Row1 to Row-Count, so after this the table read back matches the
        ' rows written here, whatever higher Row keys the section may still hold.
        WriteValueToIniFile(t.TableName, "Count", CStr(t.Rows.Count), m_IniFileName)
        For i As Integer = 0 To t.Rows.Count - 1
            Dim v(t.Columns.Count - 1) As String
            For j As Integer = 0 To t.Columns.Count - 1
                ' DBNull becomes an empty field, which ReadTable leaves as no value, and numbers
                ' use the invariant form, so 0.5 is written as "0.5". A text value holding a comma
                ' is split into two fields when read back, shifting the rest of the row.
                v(j) = Convert.ToString(t.Rows(i)(j), CultureInfo.InvariantCulture)
            Next
            WriteValueToIniFile(t.TableName, "Row" & (i + 1), Join(v, ","), m_IniFileName)
        Next
    End Sub

    Private Sub ReadTable(ByVal t As DataTable)
        ' Val reads a missing or non-numeric Count as 0.
        Dim n As Integer = CInt(Val(ReadValueFromIniFile(t.TableName, "Count", "0", m_IniFileName)))
        ' With no rows stored, the table keeps what it already holds, which for a table from
        ' NewAlarmTable is no rows.
        If n = 0 Then Exit Sub
        ' Cleared before loading so that a second ReadSetting does not append the rows again.
        t.Rows.Clear()
        For i As Integer = 1 To n
            Dim v() As String = Split(ReadValueFromIniFile(t.TableName, "Row" & i, "", m_IniFileName), ",")
            Dim r As DataRow = t.NewRow()
            ' A short row fills only its leading columns and leaves the rest with no value; fields
            ' beyond the table's column count are ignored.
            For j As Integer = 0 To Math.Min(v.Length, t.Columns.Count) - 1
                ' ChangeType with the invariant culture turns "0.5" into Single 0.5 and "True"
                ' into Boolean True. A field that does not fit its column's type throws.
                If v(j) <> "" Then r(j) = Convert.ChangeType(v(j), t.Columns(j).DataType, CultureInfo.InvariantCulture)
            Next
            t.Rows.Add(r)
        Next
        ' Marks the loaded rows Unchanged, so the table starts with no pending changes.
        t.AcceptChanges()
    End Sub

End Class
