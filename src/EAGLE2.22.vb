' Copies the settings held in this class into a set of database tables, and turns the user,
' station and gas-conversion lists into separator-delimited text and back. Each Insert_ method
' builds one INSERT statement with newID as the first value, appends the column names and the
' values in matching order, and runs the statement through the logOleDB connection. Some setting
' objects are split across tables: LBMode, FlammablePattern and DemandZeroSpanFCDisp each feed
' columns in two different tables. The *2Csv functions write one CRLF-terminated line per entry,
' starting with a 1-based row number. The Csv2* procedures read such text back into the same lists
' and skip that row number.
Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' The 24 values after ID follow the column names one for one. A column added or moved here
    ''' needs its value line at the same position, or values land in the wrong columns or the two
    ''' counts differ.
    ''' </summary>
    Private Sub Insert_setup(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO SETUP("
        sqlstr += "ID, "
        sqlstr += "LBMODE,"
        sqlstr += "BARHOLE_TIME,"
        sqlstr += "AUTO_ZERO,"
        sqlstr += "CONVERSION,"
        sqlstr += "PASSWORD_ONOFF,"
        ' PASSWORD and LANGUAGE are bracketed so the database reads them as column names rather
        ' than SQL keywords.
        sqlstr += "[PASSWORD],"
        sqlstr += "[LANGUAGE],"
        sqlstr += "ALARM_PATTERN,"
        sqlstr += "CAL_LIMIT,"
        sqlstr += "ID_DISP,"
        sqlstr += "CAL_PAST_DUE_ACT,"
        sqlstr += "CAL_REMINDER,"
        sqlstr += "LUNCH_BREAK,"
        sqlstr += "ALARM_SILENCE,"
        sqlstr += "CONFIRMATION_BEEP,"
        sqlstr += "OVERWRITE,"
        sqlstr += "BACKLIGHT_TIME,"
        sqlstr += "CONTRAST,"
        sqlstr += "OXY_ALARM_TYPE,"
        sqlstr += "DATA_LOG_CLEAR,"
        sqlstr += "HC_MODE,"
        sqlstr += "BATTERY,"
        sqlstr += "SPAN_FACTOR,"
        sqlstr += "DATE_FORMAT"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        ' LBMode is split across tables: Data1 and Data2 fill LBMODE and BARHOLE_TIME here, while
        ' Data3 goes to OTHER.LEAK_BUZZER in Insert_other.
        sqlstr += logOleDB.Val2SqlStr(LBMode.Data1) & "," '1:ON/OFF 2:Level 3:Bar
        sqlstr += logOleDB.Val2SqlStr(LBMode.Data2) & "," 'Level/Bar Hole/Time
        sqlstr += logOleDB.Val2SqlStr(AutoZero.Read) & "," '0:ENABLE 1:DISABLE
        sqlstr += logOleDB.Val2SqlStr(ConversionOnOff.Read) & "," '0:ON 1:OFF
        sqlstr += logOleDB.Val2SqlStr(PasswordOnOff.Read) & "," '0:ON 1:OFF
        sqlstr += logOleDB.Val2SqlStr(Password.Read) & "," '0:ERROR "0000"~"9999"
        sqlstr += logOleDB.Val2SqlStr(Language.Read) & "," '0:ENGLISH 1:JAPANESE
        sqlstr += logOleDB.Val2SqlStr(AlarmPattern.Read) & "," '0:INTER 1:CONTINUE 2:INTER/FLESH 3:CONT/FLESH
        sqlstr += logOleDB.Val2SqlStr(CalibrationInterval.Read) & "," '1~365DAY  Calibration Period
        sqlstr += logOleDB.Val2SqlStr(IDVisibleOnOff.Read) & "," '0:ENABLE 1:DISABLE
        sqlstr += logOleDB.Val2SqlStr(CalibrationPeriodCheckMethod.Read) & "," '0:CONFIRM 1:CAUTION 2:BLOCK
        sqlstr += logOleDB.Val2SqlStr(CalibrationReminder.Read) & "," 'Reminder Period
        sqlstr += logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & "," '0:ON 1:OFF
        sqlstr += logOleDB.Val2SqlStr(AlarmSilenceOnOff.Read) & "," '0:DISABLE 1:ENABLE
        sqlstr += logOleDB.Val2SqlStr(ConfirmationBeep.Read) & "," '0:ENABLE 1:DISABLE
        sqlstr += logOleDB.Val2SqlStr(DataLogOverwriteOnOff.Read) & "," '0:DISABLE 1:ENABLE
        sqlstr += logOleDB.Val2SqlStr(LCDBacklightTime.Read) & "," 'BackLight Time
        sqlstr += logOleDB.Val2SqlStr(LCDContrast.Read) & "," 'Contrast
        sqlstr += logOleDB.Val2SqlStr(OxyAlarmType.Read) & "," '0:INTER 1:Continue 2:Off
        sqlstr += logOleDB.Val2SqlStr(DataLogClear.Read) & "," '1:Clear 0:No Clear
        ' HC_MODE takes FlammablePattern.Data1; its Data2 is written to OTHER.CAT_UNIT by
        ' Insert_other.
        sqlstr += logOleDB.Val2SqlStr(FlammablePattern.Data1) & "," '0:Flammableでの表示 1:hc mode
        sqlstr += logOleDB.Val2SqlStr(Battery.Read) & "," '0:Battery 1:外部電源 CS-3Rでは0に固定
        ' SPAN_FACTOR takes DemandZeroSpanFCDisp.Data2, while Data1 of the same object fills
        ' FACTORY.DEMAND_ZERO in Insert_factory.
        sqlstr += logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data2) & "," '0:ENABLE 1:DISABLE
        ' The last value has no trailing comma because the closing parenthesis follows it.
        sqlstr += logOleDB.Val2SqlStr(DateTimeDisp.Read) 'DEMAND_ZERO格納場所逆転
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' LEAK_BUZZER and CAT_UNIT hold the halves of LBMode and FlammablePattern that Insert_setup
    ''' does not store.
    ''' </summary>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO OTHER("
        sqlstr += "ID, "
        sqlstr += "LEAK_BUZZER,"
        sqlstr += "FACTORY_SERIAL,"
        sqlstr += "CAT_UNIT,"
        sqlstr += "OTHER_EV"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        sqlstr += logOleDB.Val2SqlStr(LBMode.Data3) & "," '0:OFF 1:Ex Con 2:ON
        sqlstr += logOleDB.Val2SqlStr(ManufactureNumber.Read) & "," '0 ~ 9999999999
        sqlstr += logOleDB.Val2SqlStr(FlammablePattern.Data2) & "," '0:Volume　表示 1:Lo/Hi Explo 表示
        sqlstr += logOleDB.Val2SqlStr(OtherEV.Read)
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' Writes three groups of five columns, one group per optional slot. Each slot's kind comes
    ''' from SensorType.Read.Type at index i + 4, so slots 0 to 2 read type entries 4 to 6.
    ''' </summary>
    Private Sub Insert_opt(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO OPT("
        sqlstr += "ID, "
        sqlstr += "TYPE_FLAG1,"
        sqlstr += "CHG_CONCENTRATION1,"
        sqlstr += "FULL_SCALE1,"
        sqlstr += "POINT1,"
        sqlstr += "UNIT1,"
        sqlstr += "TYPE_FLAG2,"
        sqlstr += "CHG_CONCENTRATION2,"
        sqlstr += "FULL_SCALE2,"
        sqlstr += "POINT2,"
        sqlstr += "UNIT2,"
        sqlstr += "TYPE_FLAG3,"
        sqlstr += "CHG_CONCENTRATION3,"
        sqlstr += "FULL_SCALE3,"
        sqlstr += "POINT3,"
        sqlstr += "UNIT3"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        ' Every branch emits exactly five values per slot, so 1 ID plus 3 × 5 values matches the
        ' 16 columns whatever the types are.
        For i As Integer = 0 To 2
            ' Type code 4 takes all five auto-range values of the slot from IRAutoRange.
            If SensorType.Read.Type(i + 4) = &H4 Then
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.SubAutoRange(i)) & ","
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.changeDenst(i)) & ","
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiFullScale(i)) & ","
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiPoint(i)) & ","
                ' Only slot 2 (i = 2) omits the trailing comma, because the closing parenthesis
                ' follows its last value.
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.IR_HiUnit(i)) & _
                        IIf(i < 2, ",", "")
            ElseIf SensorType.Read.Type(i + 4) = &H5 Then
                ' Type code 5 keeps only the slot's PIDLowRange value in TYPE_FLAG; the other four
                ' columns get 0.
                sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.PIDLowRange(i)) & ","
                sqlstr += "0,"
                sqlstr += "0,"
                sqlstr += "0,"
                sqlstr += "0" & IIf(i < 2, ",", "")
            Else
                ' Any other type code fills all five columns of the slot with 0.
                sqlstr += "0,"
                sqlstr += "0,"
                sqlstr += "0,"
                sqlstr += "0,"
                sqlstr += "0" & IIf(i < 2, ",", "")
            End If
        Next
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' DEMAND_ZERO takes DemandZeroSpanFCDisp.Data1; Data2 of the same object is stored as
    ''' SETUP.SPAN_FACTOR.
    ''' </summary>
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO FACTORY("
        sqlstr += "ID, "
        sqlstr += "IR_AUTO_RANGE,"
        sqlstr += "LOGO_DISP,"
        sqlstr += "DEMAND_ZERO,"
        sqlstr += "ME_MARK_DISP,"
        sqlstr += "ALIVE_MARK_DISP,"
        sqlstr += "LOG_REMAIN_DISP,"
        sqlstr += "ALARM_SETTING_DISP,"
        sqlstr += "GAS_NAME_DISP,"
        sqlstr += "USER_LOGO,"
        sqlstr += "ALTERNATE_RANGE"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        sqlstr += logOleDB.Val2SqlStr(IRAutoRange.Read.AutoRange) & "," '0;ON 1;OFF
        sqlstr += logOleDB.Val2SqlStr(LogoDisp.Read) & "," '0:ON 1:OFF
        sqlstr += logOleDB.Val2SqlStr(DemandZeroSpanFCDisp.Data1) & "," 'Demand Zero 0:No Check 1:Check
        sqlstr += logOleDB.Val2SqlStr(MEDispAliveDisp.Data1) & "," 'ME Mark 0:No Dsp 1:Display
        sqlstr += logOleDB.Val2SqlStr(MEDispAliveDisp.Data2) & "," 'Alive Led 0 No Dsp 1:Display
        sqlstr += logOleDB.Val2SqlStr(LogaRemainDisp.Read) & "," 'Log remain 0:Dsp 1:No Dsp
        sqlstr += logOleDB.Val2SqlStr(AlarmPointDisp.Read) & "," 'Alarm POint 0:No Dsp 1:Dsp
        sqlstr += logOleDB.Val2SqlStr(GasNameDisp.Read) & "," 'Gas Name 0:No Dsp 1:Dsp
        sqlstr += logOleDB.Val2SqlStr(UserLogo.Read) & "," '0~
        ' The three AlrRangeOnOff fields are combined with + into the single ALTERNATE_RANGE value
        ' rather than stored in separate columns.
        sqlstr += logOleDB.Val2SqlStr(AlrRangeOnOff.Data1 + AlrRangeOnOff.Data2 + AlrRangeOnOff.Data3)
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    Private Sub Insert_cat_alarm(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO CAT_ALARM("
        sqlstr += "ID, "
        sqlstr += "PPM_WARNING,"
        sqlstr += "PPM_ALARM,"
        sqlstr += "VOL_WARNING,"
        sqlstr += "VOL_ALARM,"
        sqlstr += "OXY_INERT,"
        sqlstr += "OXY_INERT_1,"
        sqlstr += "OXY_INERT_2"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        ' CATAlarm entries 0 to 3 map in order to PPM_WARNING, PPM_ALARM, VOL_WARNING and
        ' VOL_ALARM. Each value ends with a comma because the inert values follow.
        For i As Integer = 0 To 3
            sqlstr += logOleDB.Val2SqlStr(CATAlarm.Read.SensorValue(i)) & ","
        Next
        sqlstr += logOleDB.Val2SqlStr(InertOnoff.Read) & "," 'True"On", False OFF
        sqlstr += logOleDB.Val2SqlStr(Inert1st) & "," '0.0~U125.0
        sqlstr += logOleDB.Val2SqlStr(Inert2nd) '0.0~U125.0
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' The 27 values after ID come from 7 single fields and three loops of 4, 9 and 7 entries. Each
    ''' loop lines up with one block of the column list, so a loop bound must change together with
    ''' its columns.
    ''' </summary>
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO INTERNAL("
        sqlstr += "ID, "
        sqlstr += "NORMAL_EV,"
        sqlstr += "ME_EV,"
        sqlstr += "NORMAL_DA,"
        sqlstr += "ME_DA,"
        sqlstr += "H2_DA,"
        sqlstr += "NORMAL_ZERO_DA,"
        sqlstr += "ME_ZERO_DA,"
        sqlstr += "ME_ZERO_L,"
        sqlstr += "ME_ZERO_M,"
        sqlstr += "ME_ZERO_H,"
        sqlstr += "ME_SPAN,"
        sqlstr += "CAT_ZERO_L,"
        sqlstr += "CAT_ZERO_M,"
        sqlstr += "CAT_ZERO_H,"
        sqlstr += "OXY_ZERO,"
        sqlstr += "H2S_ZERO,"
        sqlstr += "CO_ZERO,"
        sqlstr += "OP1_ZERO,"
        sqlstr += "OP2_ZERO,"
        sqlstr += "OP3_ZERO,"
        sqlstr += "CAT_SPAN,"
        sqlstr += "OXY_SPAN,"
        sqlstr += "H2S_SPAN,"
        sqlstr += "CO_SPAN,"
        sqlstr += "OP1_SPAN,"
        sqlstr += "OP2_SPAN,"
        sqlstr += "OP3_SPAN"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        sqlstr += logOleDB.Val2SqlStr(CatMeEV.Data1) & "," 'Cat normal Range 0~20000
        sqlstr += logOleDB.Val2SqlStr(CatMeEV.Data2) & "," 'Cat Me Range 0~20000
        sqlstr += logOleDB.Val2SqlStr(CatMeH2DA.Data1) & "," 'Cat Normal Da
        sqlstr += logOleDB.Val2SqlStr(CatMeH2DA.Data2) & "," 'Cat N/ME/H2 Me Da
        sqlstr += logOleDB.Val2SqlStr(CatMeH2DA.Data3) & "," 'Cat N/ME/H2 H2 Da
        sqlstr += logOleDB.Val2SqlStr(CatMeZeroDA.Data1) & "," 'Cat Normal zero DA
        sqlstr += logOleDB.Val2SqlStr(CatMeZeroDA.Data2) & "," 'Cat ME zero DA
        ' MEZeroSpan entries 0 to 3 fill ME_ZERO_L, ME_ZERO_M, ME_ZERO_H and ME_SPAN.
        For i As Integer = 0 To 3
            sqlstr += logOleDB.Val2SqlStr(MEZeroSpan.Data(i)) & ","
        Next
        ' ZeroCalibration entries 0 to 8 fill CAT_ZERO_L through OP3_ZERO in column order.
        For i As Integer = 0 To 8
            sqlstr += logOleDB.Val2SqlStr(ZeroCalibration.Read.SensorValue(i)) & ","
        Next
        ' GasCalibration entries 0 to 6 fill CAT_SPAN through OP3_SPAN; only entry 6 omits the
        ' comma before the closing parenthesis.
        For i As Integer = 0 To 6
            sqlstr += logOleDB.Val2SqlStr(GasCalibration.Read.SensorValue(i)) & _
                 IIf(i < 6, ",", "")
        Next
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' Six long names, four ratios and nine names are written in loops whose counts match the
    ''' column blocks. The CAT_OTHER_SELECT flag from isCATOther comes last.
    ''' </summary>
    Private Sub Insert_gasname(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String = "INSERT INTO GASNAME("
        sqlstr += "ID, "
        sqlstr += "CAT_LNAME,"
        sqlstr += "CAT_OTHER_LNAME,"
        sqlstr += "OP1_LNAME,"
        sqlstr += "OP2_LNAME,"
        sqlstr += "OP3_LNAME,"
        sqlstr += "TC_OTHER_LNAME,"
        sqlstr += "CAT_RATIO,"
        sqlstr += "CAT_OTHER_RATIO,"
        sqlstr += "TC_OTHER_RATIO,"
        sqlstr += "CAT_FACTOR_RATIO,"
        sqlstr += "CAT_NAME,"
        sqlstr += "OXY_NAME,"
        sqlstr += "H2S_NAME,"
        sqlstr += "CO_NAME,"
        sqlstr += "OPT1_NAME,"
        sqlstr += "OPT2_NAME,"
        sqlstr += "OPT3_NAME,"
        sqlstr += "CAT_OTHER_NAME,"
        sqlstr += "TC_OTHER_NAME,"
        sqlstr += "CAT_OTHER_SELECT"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        For i As Integer = 0 To 5
            sqlstr += logOleDB.Val2SqlStr(LongName.Read.Data(i)) & ","
        Next
        For i As Integer = 0 To 3
            sqlstr += logOleDB.Val2SqlStr(Ratio.Read.Data(i)) & ","
        Next
        For i As Integer = 0 To 8
            sqlstr += logOleDB.Val2SqlStr(Name.Read.Data(i)) & ","
        Next
        sqlstr += logOleDB.Val2SqlStr(Me.isCATOther)
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' USER, STATION, CONVERSION_COUNT and CAT_CONVERSION are filled from the list converters below
    ''' with a tab separator, and each multi-line text goes into a single column. Pid2Csv gets 0 for
    ''' PID_HIGH_RANGE and 1 for PID_LOW_RANGE.
    ''' </summary>
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sqlstr As String
        sqlstr = "INSERT INTO TABLE_DATA("
        sqlstr += "ID, "
        sqlstr += "[USER],"
        sqlstr += "STATION,"
        sqlstr += "CONVERSION_COUNT,"
        sqlstr += "CAT_CONVERSION,"
        sqlstr += "PID_HIGH_RANGE,"
        sqlstr += "PID_LOW_RANGE"
        sqlstr += ") VALUES ("
        sqlstr += newID & ","
        sqlstr += logOleDB.Val2SqlStr(UserList2Csv(vbTab)) & ","
        sqlstr += logOleDB.Val2SqlStr(StationList2Csv(vbTab)) & ","
        sqlstr += logOleDB.Val2SqlStr(ConvCnt.Read) & "," '0~255
        sqlstr += logOleDB.Val2SqlStr(Conversion2Csv(vbTab)) & ","
        sqlstr += logOleDB.Val2SqlStr(Pid2Csv(0, vbTab)) & ","
        sqlstr += logOleDB.Val2SqlStr(Pid2Csv(1, vbTab))
        sqlstr += ")"
        logOleDB.ExecuteSql(sqlstr)
    End Sub
    ''' <summary>
    ''' Finds the sensor command index whose GasCombination mask has bit ch set, or returns -1 if
    ''' none has it. The loop does not stop at the first match, so the last matching index wins.
    ''' Example: ch = 2 gives mask 4; if only Sensor(1) = 6 has that bit, the result is 1.
    ''' </summary>
    Private Function ch2port(ByVal ch As Short) As Short
        Dim retval As Short = -1

        For i As Integer = 0 To m_SensorCmdCount - 1
            If (GasCombination.Read.Sensor(i) And (2 ^ ch)) = 2 ^ ch Then
                retval = i
            End If
        Next
        Return retval
    End Function
    ''' <summary>
    ''' Produces 128 lines of the form "row number, sep, station ID, CRLF", with rows numbered 1 to
    ''' 128. Csv2StationList reads this layout back.
    ''' </summary>
    Private Function StationList2Csv(ByVal sep As String) As String
        Dim retval As String = ""
        For i As Integer = 0 To 127
            retval += (i + 1) & sep & _
                        StationID.Read.List(i) & vbCrLf
        Next
        Return retval
    End Function
    ''' <summary>
    ''' Fills StationID.Read.List from index 0 in line order, taking only the second field of each
    ''' line. The text must have no more lines than the list holds, because i is not checked against
    ''' the list length here, unlike in Csv2UserList.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim spStr() As String

        Dim i As Integer = 0
        While 1
            ' InStr returns 0 when no CRLF remains, so a final line without a CRLF terminator is
            ' not read.
            Dim idx As Integer = InStr(Sstr, vbCrLf)
            If idx = 0 Then Exit While
            Dim WrkStr As String = Mid(Sstr, 1, idx - 1)
            ' CType to Char takes only the first character of sep, so the split uses a
            ' single-character separator.
            spStr = WrkStr.Split(CType(sep, Char))
            StationID.Read.List(i) = spStr(1)
            i += 1
            Sstr = Mid(Sstr, idx + 1)
        End While
    End Sub
    ''' <summary>
    ''' Same layout as StationList2Csv, but for the 32 entries of UserID.Read.List.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim retval As String = ""
        For i As Integer = 0 To 31
            retval += (i + 1) & sep & _
                        UserID.Read.List(i) & vbCrLf
        Next
        Return retval
    End Function
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim spStr() As String

        Dim i As Integer = 0
        While 1
            Dim idx As Integer = InStr(Ustr, vbCrLf)
            If idx = 0 Then Exit While
            Dim WrkStr As String = Mid(Ustr, 1, idx - 1)
            spStr = WrkStr.Split(CType(sep, Char))
            UserID.Read.List(i) = spStr(1)
            i += 1
            ' Reading stops once every list slot is filled, so extra lines in the text are
            ' ignored.
            If i = UserID.Read.List.Length Then
                Exit While
            End If
            Ustr = Mid(Ustr, idx + 1)
        End While
    End Sub
    ''' <summary>
    ''' Writes 35 lines: the 5 user conversions first, then the 30 predefined ones, with row numbers
    ''' restarting at 1 for the second block. Each line has eight fields: row, short name, long
    ''' name, factor, warn, alarm, ratio and type. The factor uses two decimals, so 1.5 becomes
    ''' "1.50".
    ''' </summary>
    Private Function Conversion2Csv(ByVal sep As String) As String
        Dim retval As String = ""
        ' User conversion i takes its warn, alarm, ratio and type from ConvInfo entry i + 30, so
        ' ConvInfo entries 30 to 34 belong to the user block.
        For i As Integer = 0 To 4
            retval += (i + 1) & sep & _
                      UserConv.Read(i).Sname & sep & _
                      UserConv.Read(i).Lname & sep & _
                      Format(UserConv.Read(i).factor, "0.00") & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Warn, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Alarm, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i + 30).Ratio, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      IIf(ConvInfo.Read(i + 30).type = 1, "ME", "Normal") & vbCrLf
        Next
        ' Predefined conversion i uses ConvInfo entry i directly, entries 0 to 29.
        For i As Integer = 0 To 29
            retval += (i + 1) & sep & _
                      PreDefConv.Read(i).Sname & sep & _
                      PreDefConv.Read(i).Lname & sep & _
                      Format(PreDefConv.Read(i).factor, "0.00") & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Warn, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Alarm, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      g_ClsOther.GasValueAtFormat(ConvInfo.Read(i).Ratio, Point.Read.Point(0), -101.0F, -101.0F, -101, -101.0F, "", False) & sep & _
                      IIf(ConvInfo.Read(i).type = 1, "ME", "Normal") & vbCrLf
        Next
        Return retval
    End Function
    Private Sub Csv2Conversion(ByVal sep As String, ByVal Ustr As String)
        Dim spStr() As String

        Dim i As Integer = 0
        While 1
            Dim idx As Integer = InStr(Ustr, vbCrLf)
            If idx = 0 Then Exit While
            Dim WrkStr As String = Mid(Ustr, 1, idx - 1)
            spStr = WrkStr.Split(CType(sep, Char))
            If i < 5 Then
                UserConv.Read(i).Sname = spStr(1)
                UserConv.Read(i).Lname = spStr(2)
                UserConv.Read(i).factor = CSng(spStr(3))
            Else
                PreDefConv.Read(i - 5).Sname = spStr(1)
                PreDefConv.Read(i - 5).Lname = spStr(2)
                PreDefConv.Read(i - 5).factor = CSng(spStr(3))
            End If
            ' Add maps the line index to the ConvInfo slot: +30 for the user block, -5 for the
            ' predefined block.
            Dim Add As Integer = IIf(i < 5, 30, -5)
            ' The text "*****" in the warn, alarm or ratio field is stored as -121.0F; any other
            ' text must parse with CSng.
            If spStr(4) = "*****" Then
                ConvInfo.Read(i + Add).Warn = -121.0F
            Else
                ConvInfo.Read(i + Add).Warn = CSng(spStr(4))
            End If
            If spStr(5) = "*****" Then
                ConvInfo.Read(i + Add).Alarm = -121.0F
            Else
                ConvInfo.Read(i + Add).Alarm = CSng(spStr(5))
            End If
            If spStr(6) = "*****" Then
                ConvInfo.Read(i + Add).Ratio = -121.0F
            Else
                ConvInfo.Read(i + Add).Ratio = CSng(spStr(6))
            End If
            ' Only the exact text "ME" gives type 1; any other text gives type 0, matching the
            ' "ME"/"Normal" output of Conversion2Csv.
            ConvInfo.Read(i + Add).type = IIf(spStr(7) = "ME", 1, 0)
            i += 1
            Ustr = Mid(Ustr, idx + 1)
        End While
    End Sub
End Class
