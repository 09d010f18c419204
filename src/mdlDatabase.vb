Imports DockingE2.General

''' <summary>
''' The schema of the program's databases: the log database (also an export file) with its device
''' configuration tables and its log tables, and the system database. Each table is a name and its
''' columns; "{n}" in a column name stands for the channels 1 to 7 (OXY_INERT_{n}: 1 and 2). A column
''' without a type keeps the value as written. Text compares without case and a BIT
''' column not written is False, as in Jet.
''' </summary>
Public Module mdlDatabase

    ''' <summary>
    ''' Even positions hold table names, and odd positions hold the column list of the name before
    ''' them. CreateTables walks the array two at a time, so every name needs its list. A column
    ''' entry is a name, optionally followed by a type that goes into the DDL as written.
    ''' </summary>
    Private ReadOnly ConfigTables As String() = { _
        "IDS", "BLE_ROMNO, CRADLE_ROMNO, CRADLE_SERIALNO TEXT, CRADLE_SUM, DATE_TIME DATETIME, " & _
            "GAS_TABLE_SUM, GAS_TABLE_VER TEXT, ID INT, IR_ROMNO, IR_SUM, LOAD_DATE DATETIME, MODEL TEXT, " & _
            "NOTE TEXT, OPERATOR TEXT, ROMNO, SERIALNO TEXT, STATION TEXT, STATIONID TEXT, SUB_ROMNO, SUB_SUM, " & _
            "SUM, TREND_CYCLE, TYPE INT, USER TEXT, USERID TEXT", _
        "PORT", "ALARM_HI{n}, ALARM_H{n}, ALARM_LO{n}, ALARM{n} REAL, AUTO_CAL{n} REAL, BUMP_CONCENTRATION{n} REAL, " & _
            "BUMP_DATE{n} DATETIME, BUMP_RESULT{n} REAL, CAL_AFTER{n} REAL, CAL_BEFORE{n} REAL, " & _
            "CAL_DATE{n} DATETIME, CAL_GROUP{n}, CAL_HI{n}, CAL_LO{n}, CHANNEL_MAP{n}, DIGIT{n} TEXT, " & _
            "FULL_SCALE{n} TEXT, GASNAME{n} TEXT, ID INT, MAINTE_DATE{n} TEXT, POINT{n} INT, " & _
            "SDM_BUMP_SNO{n} TEXT, SDM_CAL_SNO{n} TEXT, SENSOR_DATE{n} TEXT, SENSOR_TYPE{n} INT, STEL_HI{n}, " & _
            "STEL_LO{n}, STEL{n} REAL, TWA_HI{n}, TWA_LO{n}, TWA{n} REAL, UNIT{n} TEXT, WARNING{n} REAL, " & _
            "ZERO_FOLLOWER{n} INT, ZERO_SUPPRESS{n} TEXT", _
        "SETUP", "ALARM_PATTERN TEXT, ALARM_SILENCE, AUTO_ZERO, BACKLIGHT_TIME, BARHOLE_TIME INT, BATTERY, CAL_LIMIT, " & _
            "CAL_PAST_DUE_ACT, CAL_REMINDER, CONFIRMATION_BEEP, CONTRAST, CONVERSION, DATA_LOG_CLEAR, " & _
            "DATE_FORMAT, HC_MODE INT, ID INT, ID_DISP, LANGUAGE, LBMODE INT, LUNCH_BREAK, OVERWRITE, " & _
            "OXY_ALARM_TYPE, PASSWORD TEXT, PASSWORD_ONOFF, SPAN_FACTOR INT", _
        "SETUP2012", "AUTO_WAKEUP, AUTO_ZERO INT, BACKLIGHT_AUTO, BACKLIGHT_TIME INT, BEEP_TIME, BUMP_CAL_TIME INT, " & _
            "BUMP_FAIL_CAL INT, BUMP_INITIAL_GO, BUMP_LIMIT INT, BUMP_PAST_DUE_ACT, BUMP_REMINDER, " & _
            "BUMP_REMINDER_GAS TEXT, BUMP_TIME INT, BUMP_TOLERANCE INT, BUZZER_HI, BUZZER_SELECT, " & _
            "CAL_INITIAL_GO, CAL_LIMIT INT, CAL_PAST_DUE_ACT INT, CAL_REMINDER INT, CAL_REMINDER_GAS TEXT, " & _
            "CONFIRMATION_BEEP INT, DATE_FORMAT, DEMAND_ZERO INT, DISP_FOLLOWER INT, DISP_MAX_SPAN, " & _
            "DISP_SUPPRESS TEXT, DMODE_SET, FAIL_ACT, ID INT, ID_DISP INT, IR_AIR, IR_UNIT INT, KEY_TONE, " & _
            "LANGUAGE, LANG_FLAG, LCD_BACKGROUND, LCD_CONTRAST, LCD_INVERT, LEL_BASE, LONG_LIFE, LONG_LIFE_DISP, " & _
            "MANDOWN, MANDOWN1, MANDOWN2, MANDOWN3, NCI_TYPE, NOTICE_LIMIT, NOTICE_PAST_DUE_ACT, " & _
            "NOTICE_REMINDER, NOTICE_REMINDER_GAS TEXT, ONE_TOUCH_CAL_TIME, OVERWRITE INT, PANIC, PASSWORD TEXT, " & _
            "PASSWORD_ONOFF, PASSWORD_PROTECT, POWER_OFF_PASSWORD_ONOFF INT, PUMP_ONOFF_DISP, " & _
            "SENSOR_START DATETIME, SPAN_MAX_DISP, STEALTH, STEALTH_MOTER, TWA_A1H, USER_PASSWORD TEXT, " & _
            "USE_USER_PASSWORD TEXT, WAKEUP_TIME", _
        "FACTORY", "ALARM_SETTING_DISP, ALIVE_MARK_DISP INT, ALTERNATE_RANGE INT, DEMAND_ZERO INT, GAS_NAME_DISP TEXT, " & _
            "ID INT, IR_AUTO_RANGE INT, LOGO_DISP, LOG_REMAIN_DISP, ME_MARK_DISP INT, USER_LOGO", _
        "FACTORY2012", "ALARM_PATTERN TEXT, ALARM_PATTERN2ND, ALARM_SILENCE INT, BARHOLE_TIME INT, BLE_ONOFF, " & _
            "DATA_LOG_CLEAR INT, HC_MODE INT, ID INT, IRDA_ANYTIME, LBMODE INT, LEAK_BUZZER INT, " & _
            "LUNCH_BREAK INT, PPM_AUTO INT", _
        "OTHER", "CAT_UNIT INT, FACTORY_SERIAL, ID INT, LEAK_BUZZER INT, OTHER_EV", _
        "OTHER2012", "ALARM_FUNC INT, BATTERY INT, BATTERY_DATE TEXT, BLE_ADVERTISE, BLE_SUSPEND_ON, BOARD_TYPE INT, " & _
            "BUMP_FUNC, BUZZER_SILENCE, COLD_DISTRICTS, DESTINATION, DISP_WARMUP_TIME, FACTORY_SERIAL, ID INT, " & _
            "IR_FACTORY_SNO TEXT, OXY_ALARM_TYPE, PEAK_BAR_DISP INT, RADIO_RULE_ICON0, RADIO_RULE_ICON1, " & _
            "RADIO_RULE_ICON2, RADIO_RULE_STRING0 TEXT, RADIO_RULE_STRING1 TEXT, RADIO_RULE_STRING2 TEXT, " & _
            "RADIO_RULE_STRING3 TEXT, RADIO_RULE_STRING4 TEXT, RADIO_RULE_STRING5 TEXT, SPEC_NO TEXT, " & _
            "STEL_TWA_FUNC INT, TWA_TYPE INT, VIBRATION, WARMUP_TIME", _
        "INTERNAL", "CAT_SPAN, CAT_ZERO_H, CAT_ZERO_L, CAT_ZERO_M, CO_SPAN, CO_ZERO, H2S_SPAN, H2S_ZERO, H2_DA, ID INT, " & _
            "ME_DA, ME_EV, ME_SPAN, ME_ZERO_DA, ME_ZERO_H, ME_ZERO_L, ME_ZERO_M, NORMAL_DA, NORMAL_EV, " & _
            "NORMAL_ZERO_DA, OP1_SPAN, OP1_ZERO, OP2_SPAN, OP2_ZERO, OP3_SPAN, OP3_ZERO, OXY_SPAN, OXY_ZERO", _
        "INTERNAL2012", "CO_SPAN INT, CO_ZERO INT, FLOW_OFFSET INT, FLOW_THRESHOLD INT, H2S_SPAN INT, H2S_ZERO INT, ID INT, " & _
            "LEL_SPAN INT, LEL_ZERO INT, OXY_SPAN INT, OXY_ZERO INT, PPM_ZERO INT, VOL_SPAN INT, VOL_ZERO INT", _
        "OPT", "CHG_CONCENTRATION1, CHG_CONCENTRATION2, CHG_CONCENTRATION3, FULL_SCALE1, FULL_SCALE2, FULL_SCALE3, " & _
            "ID INT, POINT1, POINT2, POINT3, TYPE_FLAG1, TYPE_FLAG2, TYPE_FLAG3, UNIT1, UNIT2, UNIT3", _
        "CAT_ALARM", "ID INT, OXY_INERT, OXY_INERT_{n}, PPM_ALARM, PPM_WARNING, VOL_ALARM, VOL_WARNING", _
        "GASNAME", "CAT_FACTOR_RATIO, CAT_LNAME TEXT, CAT_NAME TEXT, CAT_OTHER_LNAME TEXT, CAT_OTHER_NAME TEXT, " & _
            "CAT_OTHER_RATIO, CAT_OTHER_SELECT, CAT_RATIO, CO_NAME TEXT, H2S_NAME TEXT, ID INT, OP1_LNAME TEXT, " & _
            "OP2_LNAME TEXT, OP3_LNAME TEXT, OPT1_NAME TEXT, OPT2_NAME TEXT, OPT3_NAME TEXT, OXY_NAME TEXT, " & _
            "TC_OTHER_LNAME TEXT, TC_OTHER_NAME TEXT, TC_OTHER_RATIO", _
        "TABLE_DATA", "CAT_CONVERSION TEXT, CONVERSION_COUNT, ID INT, PID_HIGH_RANGE TEXT, PID_LOW_RANGE TEXT, " & _
            "STATION TEXT, USER TEXT", _
        "TABLE_DATA2012", "HC_LIST TEXT, HC_NO INT, ID INT, ISOBUTANE_NO TEXT, STATION TEXT, USER TEXT"}

    ''' <summary>
    ''' Laid out as ConfigTables. An entry such as "GAS{n}ALARM REAL" becomes GAS1ALARM REAL through
    ''' GAS7ALARM REAL, so a log table carries each per-gas field seven times.
    ''' </summary>
    Private ReadOnly LoggerTables As String() = { _
        "LOG_HEAD", "A1H INT, DATES DATETIME, DCOUNT INT, FOLDERID TEXT, GAS{n}ALARM REAL, GAS{n}AVR REAL, " & _
            "GAS{n}DESIT REAL, GAS{n}ENABLE BIT, GAS{n}FULL REAL, GAS{n}MAX REAL, GAS{n}MAXDATE DATETIME, " & _
            "GAS{n}MIN REAL, GAS{n}MINDATE DATETIME, GAS{n}NAME TEXT, GAS{n}POINT SMALLINT, GAS{n}RATIO REAL, " & _
            "GAS{n}STEL REAL, GAS{n}THIRD TEXT, GAS{n}TWA REAL, GAS{n}UNIT TEXT, GAS{n}UPPERLIMIT REAL, " & _
            "GAS{n}WARNING REAL, GAS{n}_IRHICHG REAL, GAS{n}_IRHIFS REAL, GAS{n}_IRHIPNT SMALLINT, " & _
            "GAS{n}_IRHIUNIT TEXT, GASNO INT, INTERVAL INT, LAST DATETIME, LEL_HI INT, LEL_LO INT, " & _
            "LUNCHBREAK INT, MODEL TEXT, NAMES TEXT, PPM_HI INT, PPM_LO INT, ROMNUM TEXT, SAMPLING INT, " & _
            "SEQNO INT, SERIALNO TEXT, STATIONID TEXT, TYPES TEXT, USERID TEXT, VOL_HI INT, VOL_LO INT", _
        "BUMP", "CRADLE TEXT, DATES DATETIME, DATE_PC DATETIME, GAS{n}AFTER REAL, GAS{n}BEFORE REAL, " & _
            "GAS{n}DESIT REAL, GAS{n}ENABLE BIT, GAS{n}FULL REAL, GAS{n}JUDGE SMALLINT, GAS{n}NAME TEXT, " & _
            "GAS{n}POINT SMALLINT, GAS{n}RATIO REAL, GAS{n}UNIT TEXT, GAS{n}_IRHICHG REAL, GAS{n}_IRHIFS REAL, " & _
            "GAS{n}_IRHIPNT SMALLINT, GAS{n}_IRHIUNIT TEXT, GASNO INT, LUNCHBREAK, PROCESS_ERR, RELNO INT, " & _
            "SEQNO INT, SERIALNO TEXT, STATIONID TEXT, USERID TEXT, WRITEDATES DATETIME", _
        "CHISTORY", "CAL_DATE_PC DATETIME, CRADLE TEXT, DATES DATETIME, GAS{n}AFTER REAL, GAS{n}BEFORE REAL, " & _
            "GAS{n}DESIT REAL, GAS{n}ENABLE BIT, GAS{n}FULL REAL, GAS{n}NAME TEXT, GAS{n}POINT SMALLINT, " & _
            "GAS{n}RATIO REAL, GAS{n}UNIT TEXT, GAS{n}_IRHICHG REAL, GAS{n}_IRHIFS REAL, " & _
            "GAS{n}_IRHIPNT SMALLINT, GAS{n}_IRHIUNIT TEXT, GASNO INT, GAS{n}AFTER_ZERO, GAS{n}ALARM REAL, " & _
            "GAS{n}APPLIED, GAS{n}APPLIED_ZERO, GAS{n}BEFORE_ZERO, GAS{n}JUDGE SMALLINT, GAS{n}THIRD, " & _
            "GAS{n}WARNING REAL, GAS{n}ZERO_JUDGE TEXT, LUNCHBREAK, PROCESS_ERR, RELNO INT, SEQNO INT, " & _
            "SERIALNO TEXT, STATIONID TEXT, USERID TEXT, WRITEDATES DATETIME", _
        "USB", "BUMP_BEFORE1, BUMP_BEFORE2, BUMP_BEFORE3, BUMP_BEFORE4, BUMP_BEFORE5, BUMP_BEFORE6, CAL_BEFORE1, " & _
            "CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6, CDATE DATETIME, CONCENTRATION1, " & _
            "CONCENTRATION2, CONCENTRATION3, CONCENTRATION4, CONCENTRATION5, CONCENTRATION6, FULLSCALE1, " & _
            "FULLSCALE2, FULLSCALE3, FULLSCALE4, FULLSCALE5, FULLSCALE6, GASNAME1, GASNAME2, GASNAME3, GASNAME4, " & _
            "GASNAME5, GASNAME6, ITEM TEXT, JUDGE TEXT, LOGDATE, MODEL TEXT, RESULT1, RESULT2, RESULT3, RESULT4, " & _
            "RESULT5, RESULT6, RESULTTIME1, RESULTTIME2, RESULTTIME3, RESULTTIME4, RESULTTIME5, RESULTTIME6, " & _
            "SEQNO INT, SERIALNO TEXT, SERIALSM TEXT, STATIONID TEXT, TIMEDATE DATETIME, USERID TEXT", _
        "POWER_EVENT", "DATES DATETIME, EVENT_DATE DATETIME, LOGCNT INT, POWER_TYPE INT, RELNO INT, SEQNO INT", _
        "INTERVAL_EVENT", "BASEDATE DATETIME, COMMONDATA TEXT, DATES DATETIME, DATETIMES DATETIME, EVENT, GAS TEXT, " & _
            "GAS{n}EVENT INT, RELNO INT, SEQNO INT, TYPE INT", _
        "TROUBLE_EVENT", "ALARM_TYPE, DATES DATETIME, EVENT_DATE DATETIME, GASNAME TEXT, GASNO INT, RELNO INT, SEQNO INT", _
        "ALARM_EVENT", "ALARM_TYPE INT, DATES DATETIME, EVENT_DATE DATETIME, GASNAME TEXT, GASNO INT, RELNO INT, SEQNO INT", _
        "ALARM_CHECK", "BUZZER, CRADLE TEXT, DATES DATETIME, DATE_PC DATETIME, LIGHT, RELNO INT, SEQNO INT, SERIALNO TEXT, " & _
            "STATIONID TEXT, USERID TEXT, VIBRATION, WRITEDATES DATETIME", _
        "SNAPSHOT", "DATES DATETIME, EVENT_DATE DATETIME, GAS{n}DESIT REAL, GAS{n}ENABLE BIT, GAS{n}FULL REAL, " & _
            "GAS{n}NAME TEXT, GAS{n}POINT SMALLINT, GAS{n}STS, GAS{n}UNIT TEXT, GAS{n}VAL TEXT, RELNO INT, " & _
            "SEQNO INT, SERIALNO TEXT, STATIONID TEXT, USERID TEXT, WRITEDATES DATETIME", _
        "LEAK", "DATES DATETIME, EVENT_DATE DATETIME, FOLDERID TEXT, GAS{n}DESIT REAL, GAS{n}ENABLE BIT, " & _
            "GAS{n}FULL REAL, GAS{n}NAME TEXT, GAS{n}POINT SMALLINT, GAS{n}STS INT, GAS{n}UNIT TEXT, " & _
            "GAS{n}VAL REAL, MODE, RELNO INT, SEQNO INT, SERIALNO TEXT, STATIONID TEXT, USERID TEXT, " & _
            "WRITEDATES DATETIME", _
        "CLATESTHIST", "CALLIMIT, GAS{n}AFTER REAL, GAS{n}AUTOCAL REAL, GAS{n}BEFORE REAL, GAS{n}CALDATE DATETIME, " & _
            "GAS{n}DESIT REAL, GAS{n}ENABLE BIT, GAS{n}FULL REAL, GAS{n}NAME TEXT, GAS{n}POINT SMALLINT, " & _
            "GAS{n}RATIO REAL, GAS{n}UNIT TEXT, GAS{n}_IRHICHG REAL, GAS{n}_IRHIFS REAL, " & _
            "GAS{n}_IRHIPNT SMALLINT, GAS{n}_IRHIUNIT TEXT, SEQNO INT, SERIALNO TEXT, STATIONID TEXT, " & _
            "USERID TEXT, WRITEDATES DATETIME", _
        "SETTING_EVENT", "CHANGE_DATE DATETIME, DATES DATETIME, EVENT_DATE DATETIME, PNO TEXT, RELNO INT, SEQNO INT, " & _
            "SETTINGDATA TEXT", _
        "T_CERTIFICATE", "CAMPANY TEXT, CERTIFICATE, COMFIRM_CHECK, C_NUMBER INT, DEPLOMA_NO TEXT, EDIT_CERTIFICATE_NO TEXT, " & _
            "ENVIRONMENTAL TEXT, EXECUTOR, LABO_ADDRESS TEXT, LABO_NAME TEXT, NEXT_CAL TEXT, OBSERVATIONS TEXT, " & _
            "PART_NO TEXT, RELNO INT, REPLACEMENT TEXT, SEQNO INT, SIGNATURE TEXT, VALIDATE_DATE TEXT", _
        "CLATESTBUMPHIST", "SEQNO INT, SERIALNO TEXT, STATIONID TEXT, USERID TEXT", _
        "T_LOG_HEAD", "AVGVAL REAL, ID INT, MAXDATE DATETIME, MAXVAL REAL, MINDATE DATETIME, MINVAL REAL, " & _
            "SAM_CLOSE DATETIME, SAM_COUNT, SAM_ID, SENSOR_NO, SERIAL_NO", _
        "INTERVAL_DATA", "RELNO INT, SEQNO INT", _
        "ALARM_DATA", "RELNO INT, SEQNO INT"}

    ''' <summary>
    ''' Only CreateSystemDbIfMissing uses this array, and that routine adds missing columns as well
    ''' as missing tables.
    ''' </summary>
    Private ReadOnly SystemTables As String() = { _
        "M_CRADLE", "CRADLE_SNO TEXT, DISPLAY_ORDER INT", _
        "M_RIGHTUSE", "ADMIN TEXT, OBJECT TEXT", _
        "M_STDGAS", "GAS TEXT, SOLENOID INT", _
        "T_CYLINDER", "ACTIVE, CYLINDERNO INT, EXPIRATION DATETIME, LOTNO TEXT, NAME TEXT"}

    ''' <summary>Makes the device configuration tables of a log database.</summary>
    Public Sub CreateConfigDb(ByVal fileName As String)
        ' With addColumns False no existing columns are read, so each table gets a CREATE TABLE IF
        ' NOT EXISTS with its full list. A table that already exists keeps the columns it has,
        ' even when it has fewer than the list.
        CreateTables(fileName, ConfigTables, False)
    End Sub

    ''' <summary>Makes the log tables of a log database.</summary>
    Public Sub CreateLoggerDb(ByVal fileName As String)
        ' Works as CreateConfigDb does, but for the log tables.
        CreateTables(fileName, LoggerTables, False)
    End Sub

    ''' <summary>Adds to a log database the tables and columns it lacks.</summary>
    Public Sub AlterLoggerDb(ByVal fileName As String)
        ' Two calls mean two connections and two transactions. The configuration tables are
        ' committed before the log tables are touched, so a failure in the second call leaves the
        ' first call's work in place.
        CreateTables(fileName, ConfigTables, True)
        CreateTables(fileName, LoggerTables, True)
    End Sub

    ''' <summary>At the start: makes the log database at fileName, or what it lacks.</summary>
    Public Sub CreateLogDbIfMissing(ByVal fileName As String)
        ' The folder is made first, so the path has a folder when the connection opens the file.
        MakeFolder(fileName)
        AlterLoggerDb(fileName)
    End Sub

    ''' <summary>
    ''' At the start: makes the system database at fileName, or what it lacks, with the M_RIGHTUSE
    ''' row that is read before any code writes it (CERTIFICATE_COUNT, LogHeader.4.vb). The other
    ''' objects are written where missing by their writers; M_STDGAS starts empty, and
    ''' frmGas1Select then proposes the standard gases itself.
    ''' </summary>
    Public Sub CreateSystemDbIfMissing(ByVal fileName As String)
        MakeFolder(fileName)
        ' addColumns is True, so an existing system database gains any table or column of
        ' SystemTables that it lacks.
        CreateTables(fileName, SystemTables, True)
        Dim db As New OleDbCon(fileName)
        Try
            ' The SELECT with NOT EXISTS yields a row only when no CERTIFICATE_COUNT row is
            ' stored. Running this at every start therefore keeps a count already written, and
            ' otherwise starts it at "0".
            db.ExecuteSql("INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) SELECT @p0, @p1" & _
                          " WHERE NOT EXISTS (SELECT * FROM M_RIGHTUSE WHERE [OBJECT] = @p0)", "CERTIFICATE_COUNT", "0")
        Finally
            ' Placed in Finally, so the connection closes even when the insert throws.
            db.Disconnect()
        End Try
    End Sub

    Private Sub MakeFolder(ByVal fileName As String)
        ' Backslashes become the platform's separator first, so "data\log.db" yields the folder
        ' "data" even where the separator is "/". A bare name such as "log.db" yields "", which
        ' the next line skips. CreateDirectory makes every missing level and does nothing when the
        ' folder exists.
        Dim folder As String = IO.Path.GetDirectoryName(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
        If folder <> "" Then IO.Directory.CreateDirectory(folder)
    End Sub

    ''' <summary>Makes the tables that are missing; with addColumns also the columns a table lacks.</summary>
    Private Sub CreateTables(ByVal fileName As String, ByVal tables As String(), ByVal addColumns As Boolean)
        ' One connection serves the whole call, and every table of the array is handled inside a
        ' single transaction.
        Dim db As New OleDbCon(fileName)
        Try
            ' CommitTrans is reached only when every table succeeds. An exception jumps to Finally
            ' with the transaction still uncommitted.
            db.BeginTrans()
            ' i steps over the names only, and tables(i + 1) is the column list of that name.
            For i As Integer = 0 To tables.Length - 1 Step 2
                Dim table As String = tables(i)
                ' OrdinalIgnoreCase lets a column stored as "id" count as the listed "ID", in the
                ' same way that SQLite column names ignore case.
                Dim have As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                If addColumns Then
                    ' Yields one row per existing column and none for a missing table. An empty
                    ' set therefore means the table has to be created.
                    Dim dr As System.Data.Common.DbDataReader = db.SelectSql("SELECT name FROM pragma_table_info(@p0)", table)
                    While dr.Read()
                        have.Add(dr.GetString(0))
                    End While
                    dr.Close()
                End If
                Dim defs As New List(Of String)
                For Each col As String In Columns(tables(i + 1))
                    ' The name is the text before the first space. "GAS1NAME TEXT" gives
                    ' "GAS1NAME", and the rest, " TEXT", is kept as the type.
                    Dim name As String = col.Split(" "c)(0)
                    ' Worked cases: "GAS1NAME TEXT" becomes "[GAS1NAME] TEXT COLLATE NOCASE",
                    ' "GAS1ENABLE BIT" becomes "[GAS1ENABLE] BIT DEFAULT 0", and "ROMNO" becomes
                    ' "[ROMNO]". The brackets quote each name as an identifier. The default gives
                    ' 0 to rows that never wrote the bit, including existing rows when ALTER TABLE
                    ' adds the column.
                    Dim def As String = "[" & name & "]" & col.Substring(name.Length) & If(col.EndsWith(" TEXT"), " COLLATE NOCASE", "") & If(col.EndsWith(" BIT"), " DEFAULT 0", "")
                    ' An empty set means a new table, or addColumns False, so the definitions are
                    ' gathered for one CREATE. Otherwise each lacking column is added by its own
                    ' ALTER TABLE. A column already present is not changed, even when its listed
                    ' type differs.
                    If have.Count = 0 Then
                        defs.Add(def)
                    ElseIf Not have.Contains(name) Then
                        db.ExecuteSql("ALTER TABLE [" & table & "] ADD COLUMN " & def)
                    End If
                Next
                ' IF NOT EXISTS lets a table that exists, but was not read because addColumns is
                ' False, pass without an error.
                If have.Count = 0 Then db.ExecuteSql("CREATE TABLE IF NOT EXISTS [" & table & "] (" & String.Join(", ", defs.ToArray()) & ")")
            Next
            db.CommitTrans()
        Finally
            db.Disconnect()
        End Try
    End Sub

    ''' <summary>The columns of a table, with "{n}" spelled out.</summary>
    Private Function Columns(ByVal list As String) As List(Of String)
        ' Splits on commas and trims each entry, so the spaces after commas and at the joins of
        ' the string literal never reach the names.
        Dim cols As New List(Of String)
        For Each col As String In list.Split(","c)
            col = col.Trim()
            If col.Contains("{n}") Then
                ' OXY_INERT_{n} gets two channels and every other entry gets seven.
                ' "OXY_INERT_{n}" gives OXY_INERT_1 and OXY_INERT_2, while "OXY_INERT" without {n}
                ' stays one column. Replace changes every "{n}" in the entry.
                For n As Integer = 1 To If(col.StartsWith("OXY_INERT_"), 2, 7)
                    cols.Add(col.Replace("{n}", CStr(n)))
                Next
            Else
                cols.Add(col)
            End If
        Next
        Return cols
    End Function

End Module
