' Supplies the CX2 overrides of BaseDevice's read and write entry points for device settings, and
' every one has an empty body, so each call returns the Integer default 0 without reading its
' arguments or touching any state. Read methods take no argument or just an index, and write
' methods take the values to set, as scalars or per-sensor arrays. No member calls another, so no
' call order is needed among them. The class also declares private value-type structures for
' alarm, history, interval-log and snapshot records.
Partial Public Class CX2
	Inherits BaseDevice

	''' <summary>
	''' Visual Basic returns the default value of the return type when a Function ends without
	''' assigning a result, so this read, like every override here, gives 0 whatever the device
	''' state.
	''' </summary>
	Public Overrides Function AlrRangeOnOffRead() As Integer
	End Function

	''' <summary>
	''' None of the three arguments is read, so any combination, negative values included, still
	''' yields 0 and changes nothing.
	''' </summary>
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

	Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
	End Function

	Public Overrides Function CATAlarmRead() As Integer
	End Function

	''' <summary>
	''' ByVal on an array copies only the reference, so the callee could change the caller's
	''' elements. This body never touches them, and a Nothing array raises no error here.
	''' </summary>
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

	''' <summary>
	''' The lst array is neither checked for length nor read, so arrays of any size give the same
	''' result.
	''' </summary>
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

	Public Overrides Function PasswordRead() As Integer
	End Function

	''' <summary>
	''' The password text is not examined, so Nothing or a string of any length returns 0.
	''' </summary>
	Public Overrides Function PasswordWrite(ByVal dat As String) As Integer
	End Function

	Public Overrides Function IRAutoRangeRead() As Integer
	End Function

	''' <summary>
	''' Takes a scalar plus an array, and neither is read.
	''' </summary>
	Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
	End Function

	Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
	End Function

	''' <summary>
	''' No range check is made on typ, so any integer index is accepted along with any string.
	''' </summary>
	Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
	End Function

	Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
	End Function

	''' <summary>
	''' PreDefConvWrite has the same parameter list, and both return 0 for every index, name pair
	''' and factor.
	''' </summary>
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
	''' Takes no arguments and has no side effect, so calling this or FactoryRestoreWrite in any
	''' order or repeatedly leaves state unchanged.
	''' </summary>
	Public Overrides Function FactorySaveSetWrite() As Integer
	End Function

	Public Overrides Function FactoryRestoreWrite() As Integer
	End Function

	Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer
	End Function

	''' <summary>
	''' PIDHighWrite takes the same eleven parameters. Neither validates them, so a FullScale of 0
	''' or a Warn above Alarm is accepted and ignored.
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

	''' <summary>
	''' The brackets make the reserved keyword Type usable as a parameter name.
	''' </summary>
	Public Overrides Function ConvInfoWrite(ByVal No As Integer, ByVal Warn As Single, ByVal Alarm As Single, ByVal Ratio As Single, ByVal [type] As Integer) As Integer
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

	''' <summary>
	''' The logo text is passed as a String and is not inspected or stored.
	''' </summary>
	Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer
	End Function

	Public Overrides Function IntervalTrendCycleRead() As Integer
	End Function

	Public Overrides Function IntervalTrendCycleWrite(ByVal intervalTrendCycle As Integer) As Integer
	End Function

	Public Overrides Function CalibrationReminderRead() As Integer
	End Function

	Public Overrides Function CalibrationReminderWrite(ByVal isOn As Integer) As Integer
	End Function

	Public Overrides Function CalibrationPeriodCheckMethodRead() As Integer
	End Function

	Public Overrides Function CalibrationPeriodCheckMethodWrite(ByVal checkMethod As Integer) As Integer
	End Function

	Public Overrides Function CalibrationIntervalRead() As Integer
	End Function

	Public Overrides Function CalibrationIntervalWrite(ByVal calibrationPeriod As Integer) As Integer
	End Function

	Public Overrides Function DataLogOverwriteOnOffRead() As Integer
	End Function

	Public Overrides Function DataLogOverwriteOnOffWrite(ByVal isOn As Integer) As Integer
	End Function

	Public Overrides Function SUMValueRead() As Integer
	End Function

	Public Overrides Function AutoZeroRead() As Integer
	End Function

	Public Overrides Function AutoZeroWrite(ByVal AutoZero As Integer) As Integer
	End Function

	Public Overrides Function DemandZeroSpanFCDispRead() As Integer
	End Function

	Public Overrides Function DemandZeroSpanFCDispWrite(ByVal DemandZero As Integer, ByVal SpanFCDisp As Integer) As Integer
	End Function

	Public Overrides Function LastBumpRead() As Integer
	End Function

	Public Overrides Function BumpIntervalRead() As Integer
	End Function

	Public Overrides Function BumpFuncRead() As Integer
	End Function

	''' <summary>
	''' Runs nothing despite its name and returns 0 immediately.
	''' </summary>
	Public Overrides Function BumpExec() As Integer
	End Function

	Public Overrides Function catOnOffRead() As Integer
	End Function

	''' <summary>
	''' data1 is accepted and ignored.
	''' </summary>
	Public Overrides Function catOnOffWrite(ByVal data1 As Integer) As Integer
	End Function

	'ALARMƒŠƒXƒg‚ÌƒXƒgƒ‰ƒNƒ`ƒƒ
	Private Structure GasAlarmValuesType
		''' <summary>
		''' A field declared with Dim inside a Structure is Public. The structure itself is Private,
		''' so only code in CX2, in any of its partial files, can use it. A Long is 64-bit and holds
		''' values up to 9,223,372,036,854,775,807.
		''' </summary>
		Dim SeqNo As Long
		Dim GasNo As Integer
		Dim Dates As Date
		Dim Events As Integer
	End Structure


	''' <summary>
	''' As a value type, assigning one record to another copies every field, while the String fields
	''' copy only their references.
	''' </summary>
	Private Structure GasHistoryValuesType
		Dim SeqNo As Long 'Ò°ÄÞNo
		''' <summary>
		''' A Single holds integers exactly only up to 16,777,216, so storing 16,777,217 yields
		''' 16,777,216.
		''' </summary>
		Dim Before As Single '”efl
		Dim After As Single 'ŒãŽèreásn
		Dim GasName As String '½½½Ä–¼
		Dim BumpJudge As Integer '8:‚È‚µ 9:‚ ‚è
		Dim LunchBreak As Integer '0:1”Ô 1:2”Ô
		Dim FullScale As Single 'Å‘åŒŒð
		Dim Digit As Single '•`‰æŒ…”
		Dim point As Integer '+”’l•\ަ¹Ý
		Dim unit As String 'Œ³’PˆÌ
		Dim Ratio As Single 'ŒW”
		''' <summary>
		''' These four IR_Hi fields recur with the same names and types in GasIntervalListDataType,
		''' so values can be copied field by field between the two records.
		''' </summary>
		Dim IR_Hi_Chg As Single '‚”ÌIRØ‘Ø‡ªÞÚ¸Þ¾ÌÞ½
		Dim IR_Hi_Point As Integer '‚”Ìè°²½ÄÞ²Ý“_
		Dim IR_Hi_FullScale As Single '‚”ÌÝ½¸ÞÚ°ÙÌßÙ
		Dim IR_Hi_Unit As String '‚”ÌPÞÌß¯Ä

	End Structure


	'²Ý×°ÙÊÞÞÀ°‚ÌÍÞ½À°ÌÍÞ½
	Private Structure GasIntervalBaseInfoType

		''' <summary>
		''' A String field starts as Nothing, not as text, until it is assigned.
		''' </summary>
		Dim Names As String
		Dim LogNo As Long '¼Þ¥ÁÞNo.
		Dim Dates As DateTime '£Ìßµ°ÄÞŠJŽn“ú‚Æ±Øžïß
		Dim Last As DateTime '£Ìßµ°ÄÞI—¹“ú
		Dim UserID As String '¯Ìß×°ÊÞÞÀ°Ô°ÄÞÐÝ×¸Þ
		Dim StationID As String '‘ª’èºÝÁ·No
		Dim SerialNo As String '¾°ÌÞ±Â°Ìßºï°No
		Dim FolderID As String '¾°ÌÞ±ÊÞÙ¸Êßë¯ÄÞÈÝÁ·Ã¯Ä½À°
		Dim Interval As Long '³‹µ°ÄÞ±¯Ä¯³Ú²Ïª¯Ä
		Dim Sampling As Integer 'ª³°ÌÞ°Ù³Ðžÿ°ÄÞ±¯Ä 1min¥1s 2min¥5s'3min¥5s
		''' <summary>
		''' CBool turns any nonzero integer into True, so 1 and -1 both give True and only 0 gives
		''' False.
		''' </summary>
		Dim BarHole As Boolean 'ÌÞ°Ù³ÄÞÀ°‚‚Ì³æŽÌÞÄ°Ù 1:Tube 0:BarHole
		''' <summary>
		''' A Long here avoids Integer overflow. An Integer tops out at 2,147,483,647, and a product
		''' of several counts can pass that.
		''' </summary>
		Dim Dcount As Long 'ÌÞ°Ù³ÄÞÀ°‚ªç‚Á‚Ä‚é³æ”(s)interval*•S”*ª³°ÌÞ°Ù³Ðž°ÄÞ±
		Dim LunchBreak As Integer '•S”ð¹Ý¸1or2
		''' <summary>
		''' Three lo and hi pairs of Long follow, and nothing in the structure requires lo to be at
		''' most hi.
		''' </summary>
		Dim LEL_lo As Long
		Dim LEL_hi As Long
		Dim ppm_lo As Long
		Dim ppm_hi As Long
		Dim vol_lo As Long
		Dim vol_hi As Long

	End Structure


	'²Ý×°ÙÌ²ÝÍÞÝÌß‚ÌÍÞ½À°ÌÍÞ½
	Private Structure GasIntervalEventType
		Dim SeqNo As Long
		Dim Dates As Date 'ÝË²ÝÍÞÝÌß—ú‚Æ±Øžïß
		''' <summary>
		''' The record has room for exactly two gas event codes, one per field.
		''' </summary>
		Dim Gas1Event As Integer
		Dim Gas2Event As Integer
		''' <summary>
		''' BaseDate is separate from Dates, so the record can carry two moments.
		''' </summary>
		Dim BaseDate As Date
		Dim CommonData As String
	End Structure


	'²Ý×°ÙÊÞÞÀ°‚Ì•ªÍ•ÏŠ· ‚Ì½À°ÌÍÞ½
	Private Structure GasIntervalListDataType

		''' <summary>
		''' The record gathers per-gas display settings (FullScale, Digit, Points, Units) with
		''' measured statistics and alarm levels.
		''' </summary>
		Dim Names As String '½½½Ä–¼
		Dim FullScale As Single 'Å‘åŒŒð
		Dim Digit As Single '•`‰æŒ…”
		Dim Points As Integer '+”’l•\ަ¹Ý
		Dim Units As String 'Œ³’PˆÌ
		''' <summary>
		''' Avr, Max and Min are Singles with the same exact-integer limit of 16,777,216. MaxDate
		''' and MinDate pair with Max and Min.
		''' </summary>
		Dim Avr As Single '•½‹Ïl
		Dim Max As Single '‘ª’è’†‚ÌÅ‘ål
		Dim Min As Single '‘ª’è’†‚ÌÅ¬l
		Dim MaxDate As Date 'Å‘ål‚Ì“ú•t‚Æ±Øžïß
		Dim MinDate As Date 'Å¬l‚Ì“ú•t‚Æ±Øžïß
		''' <summary>
		''' A Boolean field defaults to False, so a new record counts as not enabled until this is
		''' set.
		''' </summary>
		Dim Enabled As Boolean '±Ä‘ª’èÃÞ°ÀÌÞ°Ù³‚ª•KŒvŽZcŒvŽZ•ª‚Ì‹L˜^‚ª‚ ‚é
		''' <summary>
		''' Warning, Alarm, Stel and Twa are all Singles, and the structure does not enforce any
		''' ordering among them.
		''' </summary>
		Dim Warning As Single '‰¼Ý’èæŽÌÞÄ°Ù³ÄÞÀ°‚Æ‚©ƒ‚ƒŠÆ°Ý‚Ì½½½Ä‚ÌèÆ°Ý‚Å‹N“®‚·‚éŒx•ñÌ°°Ý'³ÄÞÀ°ËÌÞ°Ù³Ž‚¢‚¤Žg‚¢•û CX2‚Í’Í’f½½½Ä“¯“™½
		Dim Alarm As Single '“¯‹L	CX2‚Í’Í’f½½½Ä“¯“™½
		Dim Stel As Single '‚’lŽQÆÝÀÊ  Ê×¸Þ®İ’l‚Ì·Ž›
		Dim Twa As Single '•½‹Ïl‚Ì·Ž›
		Dim Ratio As Single '½½½ÄÊÞÞÀ°‚ÌWENO
		Dim IR_Hi_Chg As Single '‚”ÌIRØ‘Ø‡ªÞÚ¸Þ¾ÌÞ½
		Dim IR_Hi_Point As Integer '‚”Ìè°²½ÄÞ²Ý“_
		Dim IR_Hi_FullScale As Single '‚”ÌÝ½¸ÞÚ°ÙÌßÙ
		Dim IR_Hi_Unit As String '‚”ÌPÞÌß¯Ä
		''' <summary>
		''' CanInsert also defaults to False in a new record.
		''' </summary>
		Dim CanInsert As Boolean '½½½ÄÌ×°ÙÃÞ°À“o˜^‚Ì—L–³–¾Ž¦‘Î‰žCX2Žg—p‚È‚µŽ©Žå‹N“®˜^—pFALSEŒÅ’è

	End Structure


	'½½½Ä¥¸Ò²ÝÌß‚ÌÜÀ°æ­¸À¯Ä¯À°‚ÌÍÞ½À°ÌÍÞ½
	Private Structure SnapValuesType
		''' <summary>
		''' Events is a Single here but an Integer in GasAlarmValuesType. Whole-number codes survive
		''' exactly only up to 16,777,216, and assigning a Single back to an Integer rounds the
		''' value.
		''' </summary>
		Dim SeqNo As Long
		Dim Values As Single
		Dim Events As Single
	End Structure


End Class
