' Persists the device object's current in-memory settings to the database by building two INSERT
' statements as text and running each through logOleDB.ExecuteSql. Insert_port writes one PORT row
' holding a repeated group of 34 columns for each sensor slot, and Insert_setup writes one
' SETUP2012 row of device-wide settings. Both methods take the row ID from the caller and write it
' verbatim. Every other value is formatted by logOleDB.Val2SqlStr. Each method matches its column
' list to its value list purely by position, so any added column needs a value at the same place.
Option Strict Off
Option Explicit On
Partial Public Class GX3R
	Inherits BaseDevice
#Region " Data Base Access (SQL) "

	''' <summary>
	''' Writes every sensor slot into a single wide row. Each column name gets a 1-based suffix, and
	''' the data arrays are read at index i - 1. With SensorCmdCount = 2 the row has 1 + 2 × 34 = 69
	''' columns, from ID and GASNAME1 through CHANNEL_MAP2.
	''' </summary>
	Private Sub Insert_port(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim sqlcmd As String
		Dim i As Integer
		sqlcmd = "INSERT INTO PORT("
		sqlcmd = sqlcmd & "ID, "
		' This loop must list columns in exactly the order that the value loop below appends
		' values, because nothing links a name to its value except position.
		For i = 1 To SensorCmdCount
			sqlcmd = sqlcmd & "GASNAME" & i & ","
			sqlcmd = sqlcmd & "SENSOR_TYPE" & i & ","
			sqlcmd = sqlcmd & "POINT" & i & ","
			sqlcmd = sqlcmd & "ZERO_SUPPRESS" & i & ","
			sqlcmd = sqlcmd & "FULL_SCALE" & i & ","
			sqlcmd = sqlcmd & "DIGIT" & i & ","
			sqlcmd = sqlcmd & "UNIT" & i & ","
			sqlcmd = sqlcmd & "WARNING" & i & ","
			sqlcmd = sqlcmd & "ALARM" & i & ","
			sqlcmd = sqlcmd & "ALARM_H" & i & ","
			sqlcmd = sqlcmd & "STEL" & i & ","
			sqlcmd = sqlcmd & "TWA" & i & ","
			sqlcmd = sqlcmd & "CAL_DATE" & i & ","
			sqlcmd = sqlcmd & "CAL_BEFORE" & i & ","
			sqlcmd = sqlcmd & "CAL_AFTER" & i & ","
			sqlcmd = sqlcmd & "BUMP_DATE" & i & ","
			sqlcmd = sqlcmd & "BUMP_RESULT" & i & ","
			sqlcmd = sqlcmd & "BUMP_CONCENTRATION" & i & ","
			sqlcmd = sqlcmd & "AUTO_CAL" & i & ","
			sqlcmd = sqlcmd & "ZERO_FOLLOWER" & i & ","
			sqlcmd = sqlcmd & "ALARM_LO" & i & ","
			sqlcmd = sqlcmd & "ALARM_HI" & i & ","
			sqlcmd = sqlcmd & "STEL_LO" & i & ","
			sqlcmd = sqlcmd & "STEL_HI" & i & ","
			sqlcmd = sqlcmd & "TWA_LO" & i & ","
			sqlcmd = sqlcmd & "TWA_HI" & i & ","
			sqlcmd = sqlcmd & "CAL_LO" & i & ","
			sqlcmd = sqlcmd & "CAL_HI" & i & ","
			sqlcmd = sqlcmd & "SDM_CAL_SNO" & i & ","
			sqlcmd = sqlcmd & "SDM_BUMP_SNO" & i & ","
			sqlcmd = sqlcmd & "MAINTE_DATE" & i & ","
			sqlcmd = sqlcmd & "SENSOR_DATE" & i & ","
			sqlcmd = sqlcmd & "CAL_GROUP" & i & ","
			' IIf leaves the comma off only after the last slot's CHANNEL_MAP, so the column list
			' closes without a dangling separator.
			sqlcmd = sqlcmd & "CHANNEL_MAP" & i & IIf(i < SensorCmdCount, ",", "")
		Next i
		sqlcmd = sqlcmd & ") VALUES ("
		' The ID is concatenated directly rather than through Val2SqlStr, so it lands in the SQL
		' as a bare number.
		sqlcmd = sqlcmd & " " & newID & ", "
		For i = 1 To SensorCmdCount
			' A slot whose gas name is "---" takes the Else branch. That branch writes the same 34
			' values except for two: SENSOR_TYPE and CHANNEL_MAP.
			If AllGasData.Read.GasName(i - 1) <> "---" Then
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SensorType.Read.Type(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
				' The stored unit is the result of g_ClsOther.StrUnitCode applied to the raw unit
				' value, not the raw value itself.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","
				' The three alarm levels map by position: FirstAlarm goes to WARNING, SecondAlarm
				' to ALARM and ThirdAlarm to ALARM_H.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ThirdAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
				' LastBump is read through the same CalDate/Before/After members as
				' LastCalibration. Here they fill BUMP_DATE, BUMP_RESULT and BUMP_CONCENTRATION.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
				' Each Limit object supplies an Under/Upper pair that fills the matching _LO/_HI
				' columns.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitAlarm.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitAlarm.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitSTEL.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitSTEL.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitTWA.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitTWA.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitCalCons.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitCalCons.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SDMSno(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SDMSnoBump(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(MainteDate(i - 1)) & ","
				' PartsDate fills the SENSOR_DATE column.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(PartsDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalGroup(i - 1)) & ","
				' CHANNEL_MAP stores the 1-based slot number, so the third slot writes 3. No comma
				' follows the final slot.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(i) & IIf(i < SensorCmdCount, ",", "")
			Else
				' The "---" name itself is still stored, so the row keeps a record of the empty
				' slot.
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.GasName(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(-1) & ","       '　---の時は -1 を入れる
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Point.Read.Point(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroSuppress.Data(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.FullScale(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AllGasData.Read.Digit(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(g_ClsOther.StrUnitCode(AllGasData.Read.Unit(i - 1))) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(FirstAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SecondAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ThirdAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(STELAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(TWAAlarm.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.CalDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.Before(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastCalibration.Read.After(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.CalDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.Before(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LastBump.Read.After(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AutoCALDensity.Read.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitAlarm.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitAlarm.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitSTEL.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitSTEL.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitTWA.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitTWA.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitCalCons.Under.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LimitCalCons.Upper.SensorValue(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SDMSno(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SDMSnoBump(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(MainteDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(PartsDate(i - 1)) & ","
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalGroup(i - 1)) & ","
				' An empty slot stores 0 in CHANNEL_MAP rather than its slot number. A 0 there
				' therefore marks a slot whose name was "---".
				sqlcmd = sqlcmd & logOleDB.Val2SqlStr(0) & IIf(i < SensorCmdCount, ",", "")
			End If
		Next i
		' The whole row goes to the database in one statement, so every slot of the row is written
		' by a single ExecuteSql call.
		sqlcmd = sqlcmd & ")"
		logOleDB.ExecuteSql(sqlcmd)
	End Sub

	''' <summary>
	''' Writes one SETUP2012 row of device-wide settings under newID. Several arrays are spread
	''' across neighbouring columns by index, so each index here must keep pointing at its intended
	''' column.
	''' </summary>
	Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
		Dim sqlcmd As String

		sqlcmd = "INSERT INTO SETUP2012("
		sqlcmd = sqlcmd & "ID, "
		sqlcmd = sqlcmd & "BUMP_LIMIT,"
		sqlcmd = sqlcmd & "BUMP_REMINDER,"
		sqlcmd = sqlcmd & "BUMP_PAST_DUE_ACT,"
		sqlcmd = sqlcmd & "BUMP_TIME,"
		sqlcmd = sqlcmd & "BUMP_TOLERANCE,"
		sqlcmd = sqlcmd & "BUMP_CAL_TIME,"
		sqlcmd = sqlcmd & "BUMP_FAIL_CAL,"
		sqlcmd = sqlcmd & "CONFIRMATION_BEEP,"
		sqlcmd = sqlcmd & "OVERWRITE,"
		sqlcmd = sqlcmd & "CAL_LIMIT,"
		sqlcmd = sqlcmd & "CAL_REMINDER,"
		sqlcmd = sqlcmd & "CAL_PAST_DUE_ACT,"
		sqlcmd = sqlcmd & "ID_DISP,"
		sqlcmd = sqlcmd & "BACKLIGHT_TIME,"
		sqlcmd = sqlcmd & "AUTO_ZERO,"
		sqlcmd = sqlcmd & "DEMAND_ZERO,"
		' The spaces before some commas are only whitespace inside the SQL text and do not change
		' the column names.
		sqlcmd = sqlcmd & "CAL_REMINDER_GAS ,"
		sqlcmd = sqlcmd & "BUMP_REMINDER_GAS ,"
		sqlcmd = sqlcmd & "NCI_TYPE ,"
		sqlcmd = sqlcmd & "BEEP_TIME,"
		sqlcmd = sqlcmd & "BACKLIGHT_AUTO,"
		sqlcmd = sqlcmd & "LANG_FLAG,"
		' LANGUAGE and PASSWORD are bracketed so the database parser reads them as column
		' identifiers rather than keywords.
		sqlcmd = sqlcmd & "[LANGUAGE],"
		sqlcmd = sqlcmd & "DATE_FORMAT,"
		sqlcmd = sqlcmd & "LCD_INVERT,"
		sqlcmd = sqlcmd & "LCD_BACKGROUND,"
		sqlcmd = sqlcmd & "LCD_CONTRAST,"
		sqlcmd = sqlcmd & "LONG_LIFE,"
		sqlcmd = sqlcmd & "LONG_LIFE_DISP,"
		sqlcmd = sqlcmd & "LEL_BASE,"
		sqlcmd = sqlcmd & "SPAN_MAX_DISP,"
		sqlcmd = sqlcmd & "IR_UNIT ,"
		sqlcmd = sqlcmd & "STEALTH ,"
		sqlcmd = sqlcmd & "STEALTH_MOTER ,"
		sqlcmd = sqlcmd & "BUMP_INITIAL_GO ,"
		sqlcmd = sqlcmd & "CAL_INITIAL_GO ,"
		sqlcmd = sqlcmd & "BUZZER_HI ,"
		sqlcmd = sqlcmd & "PANIC ,"
		sqlcmd = sqlcmd & "MANDOWN ,"
		sqlcmd = sqlcmd & "MANDOWN1 ,"
		sqlcmd = sqlcmd & "MANDOWN2 ,"
		sqlcmd = sqlcmd & "MANDOWN3 ,"
		sqlcmd = sqlcmd & "NOTICE_LIMIT ,"
		sqlcmd = sqlcmd & "NOTICE_REMINDER ,"
		sqlcmd = sqlcmd & "NOTICE_PAST_DUE_ACT ,"
		sqlcmd = sqlcmd & "NOTICE_REMINDER_GAS ,"
		sqlcmd = sqlcmd & "TWA_A1H ,"
		sqlcmd = sqlcmd & "IR_AIR ,"
		sqlcmd = sqlcmd & "KEY_TONE ,"
		sqlcmd = sqlcmd & "DMODE_SET ,"
		sqlcmd = sqlcmd & "DISP_SUPPRESS ,"
		sqlcmd = sqlcmd & "DISP_FOLLOWER ,"
		sqlcmd = sqlcmd & "USE_USER_PASSWORD ,"
		sqlcmd = sqlcmd & "USER_PASSWORD ,"
		sqlcmd = sqlcmd & "PASSWORD_PROTECT ,"
		sqlcmd = sqlcmd & "PASSWORD_ONOFF,"
		sqlcmd = sqlcmd & "[PASSWORD]"
		sqlcmd = sqlcmd & ") VALUES ("
		' As in Insert_port, the ID is written as a bare number without Val2SqlStr.
		sqlcmd = sqlcmd & newID & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpInterval.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpReminder.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpPeriodCheckMethod.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpCond.BumpTime) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpCond.threshold) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpCond.BumpFailCalTime) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpCond.BumpFailCal) & ","
		' SetConfirmationBeep is split between two columns. Element 0 goes to CONFIRMATION_BEEP,
		' and element 1 goes further down to BEEP_TIME.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SetConfirmationBeep(0)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalibrationInterval.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalibrationReminder.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LCDBacklightTime.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(AutoZero.Read) & ","
		' DemandZeroSpanFCDisp.Data1 fills DEMAND_ZERO.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & ","
		' CalLimitChekALL and BumpLimitChekALL fill CAL_REMINDER_GAS and BUMP_REMINDER_GAS
		' respectively.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(CalLimitChekALL) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BumpLimitChekALL) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(NCItype) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SetConfirmationBeep(1)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(BackLight.Read) & ","
		' LangFlag fills LANG_FLAG, and Locale.Read fills the bracketed LANGUAGE column.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LangFlag) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Locale.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(DateFormat.Read) & ","
		' LCDInverseUpDown goes to LCD_INVERT and LCDInverseVideo goes to LCD_BACKGROUND.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LCDInverseUpDown.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LCDInverseVideo.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LCDContrast.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(HCLongLife.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(HCLongLifeDisp.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(LELType.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(SpanDisp.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(IRUnit.Read) & ","
		' Stealth(0) fills STEALTH and Stealth(1) fills STEALTH_MOTER. InitialGo(0) and
		' InitialGo(1) then fill BUMP_INITIAL_GO and CAL_INITIAL_GO.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Stealth(0)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Stealth(1)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(InitialGo(0)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(InitialGo(1)) & ","
		' Buzzer fills BUZZER_HI.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Buzzer) & ","
		' The five ManDownSettings entries fill PANIC, MANDOWN and MANDOWN1 to MANDOWN3 in index
		' order 0 to 4.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ManDownSettings(0)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ManDownSettings(1)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ManDownSettings(2)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ManDownSettings(3)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ManDownSettings(4)) & ","
		' The four Notice entries fill NOTICE_LIMIT, NOTICE_REMINDER, NOTICE_PAST_DUE_ACT and
		' NOTICE_REMINDER_GAS in index order 0 to 3.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Notice(0)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Notice(1)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Notice(2)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(Notice(3)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(TWA_A1H.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(IRAir) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(KeySound.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(DispSetting.Read) & ","
		' Index 5 of the arrays that Insert_port reads per sensor is used here as a device-wide
		' setting, so those arrays need at least six elements. ZeroSuppress.Data(5) fills
		' DISP_SUPPRESS, and ZeroFollower.Read.Sensor(5) fills DISP_FOLLOWER.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroSuppress.Data(5)) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(ZeroFollower.Read.Sensor(5)) & ","
		' There are two password pairs. UserPasswordOnOff and UserPassword fill the
		' USE_USER_PASSWORD and USER_PASSWORD columns. MaintePasswordOnOff and MaintePassword fill
		' PASSWORD_ONOFF and the bracketed PASSWORD column.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(UserPasswordOnOff.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(UserPassword.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(PasswordProtectOnOff.Read) & ","
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(MaintePasswordOnOff.Read) & ","
		' The last value has no trailing comma, matching the column list, which ends at PASSWORD.
		sqlcmd = sqlcmd & logOleDB.Val2SqlStr(MaintePassword.Read)
		sqlcmd = sqlcmd & ")"
		' The statement is run once. Nothing here reads a result back or checks whether the insert
		' succeeded.
		logOleDB.ExecuteSql(sqlcmd)

	End Sub

#End Region

End Class
