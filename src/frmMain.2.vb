' Builds the device list view from the database and from the connected cradles, then restores the
' user's selection. The method first saves the selected serial numbers. It then runs one UNION
' query that reads the newest stored record and its settings for each serial number, optionally
' limited to serials of devices now sitting in cradles. Each result row becomes a list item whose
' icon, address, status and settings text depend on whether its device is connected and on the
' model string. Cradles whose comm port matched no listed device are added as cradle-only rows.
' Status text, sorting, selection restore and column sizing run only after the database connection
' is released.
Option Explicit On 

Imports System.Drawing.Printing
Imports DockingE2.Common
Imports DockingE2.General
Imports DockingE2.frmMain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '''''''''''''''''''''''''''''''''''''''''''''
    ' Refresh connected device list
    '''''''''''''''''''''''''''''''''''''''''''''
    Public Sub RefreshDeviceList_()
        Dim Message As String
        Dim i As Integer
        ' Holds the serial-number column text of each item that was selected before the list is
        ' cleared, so the same rows can be reselected after the rebuild and sort.
        Dim CollectIndex As ArrayList
        Dim lvi As ListViewItem
        Dim OleCon As OleDbCon
        Dim ignore_Keydown As Boolean

        ' Any exception from the query, the row building or the later list steps lands in the
        ' Catch at the end, which logs it and shows a generic error message instead of passing it
        ' on to the caller.
        Try
            ' Store previous state
            CollectIndex = New ArrayList
            ' SelectedItems(i) is paired with the count of SelectedIndices; both collections
            ' describe the same selection, so the loop visits each selected item once.
            For i = 0 To lvwDevice.SelectedIndices.Count - 1
                CollectIndex.Add(lvwDevice.SelectedItems(i).SubItems(chdSerialNo.Index).Text)
            Next i


            ' Clear list
            lvwDevice.BeginUpdate()
            ' The whole list is rebuilt from scratch on each call, between BeginUpdate and the
            ' EndUpdate near the end, so no item from a previous refresh survives.
            lvwDevice.Items.Clear()

            ' A new connection is created for each refresh, and the Finally block below
            ' disconnects it and clears the reference, whether or not the query succeeds.
            OleCon = New OleDbCon(g_Setting.DataLocation, "<database password>", 1000, 10)

            ' This inner Try only guarantees the disconnect; its exceptions still travel to the
            ' outer Catch.
            Try
                Dim StrSql As String
                Dim SqlWhere As String
                Dim AddOr As Boolean
                Dim Device As BaseDevice

                ' SqlWhere stays empty unless the connected-device filter is on. The same fragment
                ' is appended to both halves of the UNION, so it must refer only to the QD alias,
                ' which both halves define.
                SqlWhere = ""
                ' When filtering, the fragment becomes " AND (...)" with one serial-number test
                ' per device that is sitting in a cradle, joined by OR.
                If chkConnectedDevice.Checked = True Then
                    SqlWhere = SqlWhere & " AND ("

                    If g_Cradles.Count > 0 Then
                        ' AddOr is True while no serial test has been written yet, so the first
                        ' test gets no leading OR. It is still True after the loop only if no
                        ' cradle held a device.
                        AddOr = True
                        For Each Cradle As BaseCradle In g_Cradles
                            Device = Cradle.Device
                            If Not Device Is Nothing Then
                                If AddOr = True Then
                                    AddOr = False
                                Else
                                    SqlWhere = SqlWhere & " OR"
                                End If
                                ' With two cradles holding devices whose serials are A and B, the
                                ' fragment grows to " AND ( QD.SERIALNO = <A> OR QD.SERIALNO =
                                ' <B>", where each value is the text Val2SqlStr returns. A cradle
                                ' whose Device is Nothing adds nothing.
                                SqlWhere = SqlWhere & " QD.SERIALNO = " & OleCon.Val2SqlStr(Device.SerialNo)
                            End If
                        Next Cradle
                        ' Cradles exist but none holds a device. A fixed literal serial fills the
                        ' parentheses so the SQL is not left with an empty " AND ()" group.
                        If AddOr = True Then ' Not Exist QGasDetctor
                            SqlWhere = SqlWhere & " QD.SERIALNO = " & "'DummyDummy'"
                        End If
                    Else
                        ' With no cradles at all, a fixed literal also fills the group so the SQL
                        ' stays well formed.
                        SqlWhere = SqlWhere & " QD.SERIALNO = " & "'DummyDummyDummy'"
                    End If

                    ' Closes the group that was opened with " AND (" at the start of this filter.
                    SqlWhere = SqlWhere & ")"
                End If

                ' make sqlstr
                StrSql = "SELECT "
                ' The first SELECT lists its columns in a fixed order. The second SELECT below
                ' must supply the same number of columns in the same positions, because UNION
                ' matches columns by position and not by name.
                StrSql = StrSql & "QD.ID,"
                StrSql = StrSql & "QD.TYPE,"
                StrSql = StrSql & "QD.MODEL,"
                StrSql = StrSql & "QD.SERIALNO,"
                StrSql = StrSql & "QD.STATION,"
                StrSql = StrSql & "QD.[USER],"
                StrSql = StrSql & "QD.DATE_TIME,"
                StrSql = StrSql & "QD.LOAD_DATE,"
                StrSql = StrSql & "QD.TREND_CYCLE,"
                StrSql = StrSql & "QD.CRADLE_SERIALNO,"

                StrSql = StrSql & "S.AUTO_ZERO,"
                StrSql = StrSql & "S.PASSWORD_ONOFF,"
                StrSql = StrSql & "S.OXY_ALARM_TYPE,"
                StrSql = StrSql & "S.ALARM_PATTERN,"
                StrSql = StrSql & "S.CAL_REMINDER,"
                StrSql = StrSql & "S.CAL_LIMIT,"
                ' This table has no bump columns, so constants fill those positions. Later,
                ' BUMP_FUNC never equals 1 for these rows, and the bump interval then comes from
                ' g_Setting.
                StrSql = StrSql & "-1 AS BUMP_LIMIT," ' Not Exist EsmerG2
                StrSql = StrSql & "-1 AS BUMP_FUNC, "
                StrSql = StrSql & "S.CAL_PAST_DUE_ACT,"
                StrSql = StrSql & "S.OVERWRITE,"
                StrSql = StrSql & "S.BACKLIGHT_TIME,"
                StrSql = StrSql & "S.HC_MODE,"
                StrSql = StrSql & "S.ID_DISP,"
                StrSql = StrSql & "S.LUNCH_BREAK,"
                StrSql = StrSql & "S.ALARM_SILENCE, "
                StrSql = StrSql & "S.DATA_LOG_CLEAR, "
                StrSql = StrSql & "S.LBMODE, "
                StrSql = StrSql & "S.CONFIRMATION_BEEP, "
                StrSql = StrSql & "S.BATTERY, "

                ' LANGUAGE and USER are written in brackets so that the SQL parser reads them as
                ' column names.
                StrSql = StrSql & "S.[LANGUAGE],"
                StrSql = StrSql & "S.SPAN_FACTOR,"
                StrSql = StrSql & "S.CONTRAST,"
                StrSql = StrSql & "S.BARHOLE_TIME, "
                StrSql = StrSql & "S.CONVERSION, "
                StrSql = StrSql & "S.DATE_FORMAT "

                ' The derived table IDS2 pairs each SERIALNO with the largest ID among its IDS
                ' rows whose LOAD_DATE equals a maximum LOAD_DATE found by QD2. The outer WHERE
                ' then keeps that one IDS row and the SETUP row that shares its ID.
                StrSql = StrSql & " FROM IDS AS QD, "
                StrSql = StrSql & "  SETUP AS S,"
                StrSql = StrSql & "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO "
                StrSql = StrSql & "  FROM IDS AS QD"
                StrSql = StrSql & "  INNER JOIN "
                StrSql = StrSql & "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 "
                StrSql = StrSql & "  ON QD.LOAD_DATE = QD2.MAX_LOAD_DATE"
                StrSql = StrSql & "  GROUP BY QD.SERIALNO) AS IDS2 "
                StrSql = StrSql & " WHERE "
                ' These are comma joins. The ID equalities in WHERE are what link IDS2, QD and S,
                ' so one row comes out per kept ID that also has a settings row.
                StrSql = StrSql & "      IDS2.ID = QD.ID"
                StrSql = StrSql & "  AND IDS2.ID = S.ID"
                ' Only rows of this single model come from this half. Every other model string is
                ' handled by the second SELECT.
                StrSql = StrSql & "  AND QD.MODEL = 'EAGLE2'"
                StrSql = StrSql & SqlWhere

                ' UNION ALL keeps every row from both halves without removing duplicates. Each
                ' serial's model places it in at most one half.
                StrSql = StrSql & " UNION ALL "

                StrSql = StrSql & "SELECT "
                StrSql = StrSql & "QD.ID,"
                StrSql = StrSql & "QD.TYPE,"
                StrSql = StrSql & "QD.MODEL,"
                StrSql = StrSql & "QD.SERIALNO,"
                StrSql = StrSql & "QD.STATION,"
                StrSql = StrSql & "QD.[USER],"
                StrSql = StrSql & "QD.DATE_TIME,"
                StrSql = StrSql & "QD.LOAD_DATE,"
                StrSql = StrSql & "QD.TREND_CYCLE,"
                StrSql = StrSql & "QD.CRADLE_SERIALNO,"

                StrSql = StrSql & "S.AUTO_ZERO,"
                StrSql = StrSql & "S.PASSWORD_ONOFF,"
                ' In this half, settings come from three tables (S, F and O), all joined on the
                ' same IDS2.ID. A record that is missing any one of the three rows drops out of
                ' the result.
                StrSql = StrSql & "O.OXY_ALARM_TYPE,"
                StrSql = StrSql & "F.ALARM_PATTERN,"
                StrSql = StrSql & "S.CAL_REMINDER,"
                StrSql = StrSql & "S.CAL_LIMIT,"
                StrSql = StrSql & "S.BUMP_LIMIT,"
                StrSql = StrSql & "O.BUMP_FUNC, "
                StrSql = StrSql & "S.CAL_PAST_DUE_ACT,"
                StrSql = StrSql & "S.OVERWRITE,"
                StrSql = StrSql & "S.BACKLIGHT_TIME,"
                StrSql = StrSql & "F.HC_MODE,"
                StrSql = StrSql & "S.ID_DISP,"
                StrSql = StrSql & "F.LUNCH_BREAK,"
                StrSql = StrSql & "F.ALARM_SILENCE, "
                StrSql = StrSql & "F.DATA_LOG_CLEAR, "
                StrSql = StrSql & "F.LBMODE, "
                StrSql = StrSql & "S.CONFIRMATION_BEEP, "
                StrSql = StrSql & "O.BATTERY, "

                StrSql = StrSql & "S.[LANGUAGE],"
                ' BOARD_TYPE sits in the position that the first SELECT named SPAN_FACTOR, and
                ' LCD_CONTRAST sits in the CONTRAST position. The union's column names come from
                ' the first SELECT, so the SPAN_FACTOR and CONTRAST ordinals return these values
                ' for this half's rows.
                StrSql = StrSql & "O.BOARD_TYPE,"
                StrSql = StrSql & "S.LCD_CONTRAST,"
                StrSql = StrSql & "F.BARHOLE_TIME, "
                ' This half has no conversion setting, so the constant -1 fills that position to
                ' keep the column count equal.
                StrSql = StrSql & "-1 AS CONVERSION, "
                StrSql = StrSql & "S.DATE_FORMAT "

                StrSql = StrSql & " FROM IDS AS QD, "
                StrSql = StrSql & "  SETUP2012 AS S,"
                StrSql = StrSql & "  FACTORY2012 AS F,"
                StrSql = StrSql & "  OTHER2012 AS O,"
                StrSql = StrSql & "  (SELECT MAX(QD.ID) AS ID, QD.SERIALNO "
                StrSql = StrSql & "  FROM IDS AS QD"
                StrSql = StrSql & "  INNER JOIN "
                StrSql = StrSql & "  (SELECT SERIALNO, MAX(LOAD_DATE) AS MAX_LOAD_DATE FROM IDS GROUP BY SERIALNO) AS QD2 "
                StrSql = StrSql & "  ON QD.LOAD_DATE = QD2.MAX_LOAD_DATE"
                StrSql = StrSql & "  GROUP BY QD.SERIALNO) AS IDS2 "
                StrSql = StrSql & " WHERE "
                StrSql = StrSql & "      IDS2.ID = QD.ID"
                ' Same latest-record selection as the first half, but here the ID must match in
                ' all three settings tables.
                StrSql = StrSql & "  AND IDS2.ID = S.ID"
                StrSql = StrSql & "  AND IDS2.ID = F.ID"
                StrSql = StrSql & "  AND IDS2.ID = O.ID"
                ' Only rows whose MODEL is one of these literal strings come from this half. Any
                ' other model with stored records appears in neither half.
                StrSql = StrSql & "  AND (QD.MODEL = 'OX-03' OR QD.MODEL = 'HS-03' OR QD.MODEL = 'CO-03' OR QD.MODEL = 'GP-03' OR QD.MODEL = 'CX-2' OR QD.MODEL = 'GX-2012' OR QD.MODEL = 'GX-2009' OR QD.MODEL = 'GX-3R' OR QD.MODEL = 'GX-3R Pro')"
                StrSql = StrSql & SqlWhere

                ' In a UNION, ORDER BY applies to the combined result, so rows are read in
                ' ascending serial-number order before the list is re-sorted later.
                StrSql = StrSql & " ORDER BY SERIALNO ASC"

                Dim SqlModelOrd As Integer
                Dim SqlTypeOrd As Integer
                Dim SqlIdOrd As Integer
                Dim SqlSerialNoOrd As Integer
                Dim SqlStationOrd As Integer
                Dim SqlUserOrd As Integer
                Dim SqlDatetimeOrd As Integer
                Dim SqlLoadDateOrd As Integer
                Dim SqlTrendCycleOrd As Integer
                Dim SqlCradleSerialNoOrd As Integer
                Dim SqlContrastOrd As Integer
                Dim SqlSpanFactorOrd As Integer
                Dim SqlAutoZeroOrd As Integer
                Dim SqlPasswordOrd As Integer
                Dim SqlOxyAlarmLimitOrd As Integer
                Dim SqlAlarmPatternOrd As Integer
                Dim SqlCalReminderOrd As Integer
                Dim SqlCalLimitOrd As Integer
                Dim SqlBumpLimitOrd As Integer
                Dim SqlBumpFuncOrd As Integer
                Dim SqlCalPastDueActOrd As Integer
                Dim SqlOverWriteOrd As Integer
                Dim SqlBakcLightTimeOrd As Integer
                Dim SqlLanguageOrd As Integer
                Dim SqlHCModeOrd As Integer
                Dim SqlIdDispOrd As Integer
                Dim SqlLunchBreakOrd As Integer
                Dim SqlAlarmSilenceOrd As Integer
                Dim SqlDataLogClearOrd As Integer
                Dim SqlLBModeOrd As Integer
                Dim SqlBarholeTimeOrd As Integer
                Dim SqlConfirmationBeepOrd As Integer
                Dim SqlConversionOrd As Integer
                Dim SqlBatteryOrd As Integer
                Dim SqlDateFormatOrd As Integer

                Dim CalPastDueAction As String
                Dim CalReminderDate As String
                Dim CalPastDueDate As String
                Dim OxyAlarmLimit As String
                Dim AlarmPattern As String
                Dim BeepMode As String
                Dim dataSql As System.Data.Common.DbDataReader
                Dim CommPort As String
                Dim Status As String
                Dim Address As String
                Dim SerialNo As String
                Dim ModelList As String
                Dim LeastBump As Date
                Dim LeastCal As Date
                Dim BumpTestInterval As Integer

                ' Get column index for faster sequencial access
                dataSql = OleCon.SelectSql(StrSql)
                ' Each column's ordinal is looked up once, before the loop, so each row is read by
                ' position. The names resolve against the union's column names, which come from
                ' the first SELECT.
                SqlModelOrd = dataSql.GetOrdinal("MODEL")
                SqlTypeOrd = dataSql.GetOrdinal("TYPE")
                SqlIdOrd = dataSql.GetOrdinal("ID")
                SqlSerialNoOrd = dataSql.GetOrdinal("SERIALNO")
                SqlStationOrd = dataSql.GetOrdinal("STATION")
                ' GetOrdinal takes the bare column name; the brackets in the SQL were only quoting
                ' and are not part of the name.
                SqlUserOrd = dataSql.GetOrdinal("USER")
                SqlDatetimeOrd = dataSql.GetOrdinal("DATE_TIME")
                SqlLoadDateOrd = dataSql.GetOrdinal("LOAD_DATE")
                SqlTrendCycleOrd = dataSql.GetOrdinal("TREND_CYCLE")
                SqlCradleSerialNoOrd = dataSql.GetOrdinal("CRADLE_SERIALNO")
                ' For rows from the second SELECT, this ordinal returns LCD_CONTRAST, and the
                ' SPAN_FACTOR ordinal on the next line returns BOARD_TYPE.
                SqlContrastOrd = dataSql.GetOrdinal("CONTRAST")
                SqlSpanFactorOrd = dataSql.GetOrdinal("SPAN_FACTOR")
                SqlAutoZeroOrd = dataSql.GetOrdinal("AUTO_ZERO")
                SqlPasswordOrd = dataSql.GetOrdinal("PASSWORD_ONOFF")
                SqlOxyAlarmLimitOrd = dataSql.GetOrdinal("OXY_ALARM_TYPE")
                SqlAlarmPatternOrd = dataSql.GetOrdinal("ALARM_PATTERN")
                SqlCalReminderOrd = dataSql.GetOrdinal("CAL_REMINDER")
                SqlCalLimitOrd = dataSql.GetOrdinal("CAL_LIMIT")
                SqlBumpLimitOrd = dataSql.GetOrdinal("BUMP_LIMIT")
                SqlBumpFuncOrd = dataSql.GetOrdinal("BUMP_FUNC")
                SqlCalPastDueActOrd = dataSql.GetOrdinal("CAL_PAST_DUE_ACT")
                SqlOverWriteOrd = dataSql.GetOrdinal("OVERWRITE")
                SqlBakcLightTimeOrd = dataSql.GetOrdinal("BACKLIGHT_TIME")
                SqlLanguageOrd = dataSql.GetOrdinal("LANGUAGE")
                SqlHCModeOrd = dataSql.GetOrdinal("HC_MODE")
                SqlIdDispOrd = dataSql.GetOrdinal("ID_DISP")
                SqlLunchBreakOrd = dataSql.GetOrdinal("LUNCH_BREAK")
                SqlAlarmSilenceOrd = dataSql.GetOrdinal("ALARM_SILENCE")
                SqlDataLogClearOrd = dataSql.GetOrdinal("DATA_LOG_CLEAR")
                SqlLBModeOrd = dataSql.GetOrdinal("LBMODE")
                SqlBarholeTimeOrd = dataSql.GetOrdinal("BARHOLE_TIME")
                SqlConfirmationBeepOrd = dataSql.GetOrdinal("CONFIRMATION_BEEP")
                SqlConversionOrd = dataSql.GetOrdinal("CONVERSION")
                SqlBatteryOrd = dataSql.GetOrdinal("BATTERY")
                SqlDateFormatOrd = dataSql.GetOrdinal("DATE_FORMAT")

                ' These three strings are not re-declared inside the loop. Any branch below that
                ' does not assign one of them keeps the value from the previous row.
                CalPastDueAction = ""
                ModelList = ""
                Status = ""

                ' Each row becomes exactly one list item. Its comm port is also recorded when a
                ' live device matches, so the cradle pass after the loop can skip that port.
                Do While dataSql.Read
                    ' Looks up a device in a cradle by the row's serial number. Nothing means the
                    ' record belongs to a device that is not connected now.
                    Device = g_Cradles.DeviceBySerialNo(dataSql.GetValue(SqlSerialNoOrd))
                    If Not Device Is Nothing Then
                        CommPort = Device.Cradle.CommPort
                        SerialNo = Trim(Device.Cradle.SerialNumber.Read)
                        ' The cradle address is left-padded with spaces to two characters. For
                        ' example, address 3 becomes " 3", and the item text later reads "[ 3]
                        ' ...".
                        Address = CStr(Device.Cradle.Address).PadLeft(2, CType(" ", Char))
                        Status = GetStatusStr(Device.Status)
                        ' ModelList collects the comm ports of connected devices as a
                        ' comma-separated string, for example "COM3,COM5,". The cradle pass later
                        ' uses InStr on this string to find cradles that have no listed device.
                        ModelList = ModelList & CommPort & ","
                    Else
                        ' Placeholder underscores fill the address and comm-port columns of a
                        ' stored record whose device is not connected. Its status stays empty.
                        Address = "___"
                        CommPort = "___"
                        SerialNo = "___"
                        Status = ""
                    End If

                    ' The image index depends on the cradle's status (error, failure or other) and
                    ' then on the device model. The text passed to the constructor does not
                    ' matter, because .Text is overwritten further down.
                    If Not Device Is Nothing Then
                        If Device.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then

                            ' Here the model comes from the live device object, not from the
                            ' database row.
                            Select Case Device.Model
                                Case "EAGLE2"
                                    lvi = New ListViewItem(CommPort, 17)
                                Case "GX-2012"
                                    Dim GX2012Device As GX2012
                                    Dim Customize As BaseCommunication.StructureCommandResponse4

                                    GX2012Device = CType(Device, GX2012)
                                    Customize = GX2012Device.Customize

                                    ' For this one model the device is cast so its Customize
                                    ' response can be read. A Read value of 1 selects a different
                                    ' image index from any other value.
                                    If Customize.Read = 1 Then
                                        lvi = New ListViewItem(CommPort, 27)
                                    Else
                                        lvi = New ListViewItem(CommPort, 23)
                                    End If
                                Case "GX-2009"
                                    lvi = New ListViewItem(CommPort, 13)
                                Case "CX-2"
                                    lvi = New ListViewItem(CommPort, 33)
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvi = New ListViewItem(CommPort, 39)
                                Case "GX-3R"
                                    lvi = New ListViewItem(CommPort, 45)
                                Case "GX-3R Pro"
                                    lvi = New ListViewItem(CommPort, 49)
                                Case Else
                                    lvi = New ListViewItem(CommPort, 17)
                            End Select
                        ElseIf Device.Cradle.CradleStatus = BaseCradle.EnumStatus.STS_FAILURE Then

                            ' Failure status uses a parallel set of image indices, chosen by the
                            ' same model split as the error case.
                            Select Case Device.Model
                                Case "EAGLE2"
                                    lvi = New ListViewItem(CommPort, 16)
                                Case "GX-2012"
                                    Dim GX2012Device As GX2012
                                    Dim Customize As BaseCommunication.StructureCommandResponse4

                                    GX2012Device = CType(Device, GX2012)
                                    Customize = GX2012Device.Customize

                                    If Customize.Read = 1 Then
                                        lvi = New ListViewItem(CommPort, 26)
                                    Else
                                        lvi = New ListViewItem(CommPort, 22)
                                    End If
                                Case "GX-2009"
                                    lvi = New ListViewItem(CommPort, 12)
                                Case "CX-2"
                                    lvi = New ListViewItem(CommPort, 32)
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvi = New ListViewItem(CommPort, 38)
                                Case "GX-3R"
                                    lvi = New ListViewItem(CommPort, 44)
                                Case "GX-3R Pro"
                                    lvi = New ListViewItem(CommPort, 48)
                                Case Else
                                    lvi = New ListViewItem(CommPort, 16)
                            End Select
                        Else
                            ' Any other cradle status falls here. Its Case Else uses the same
                            ' index as the failure table's Case Else.
                            Select Case Device.Model
                                Case "EAGLE2"
                                    lvi = New ListViewItem(CommPort, 15)
                                Case "GX-2012"
                                    Dim GX2012Device As GX2012
                                    Dim Customize As BaseCommunication.StructureCommandResponse4

                                    GX2012Device = CType(Device, GX2012)
                                    Customize = GX2012Device.Customize

                                    If Customize.Read = 1 Then
                                        lvi = New ListViewItem(CommPort, 25)
                                    Else
                                        lvi = New ListViewItem(CommPort, 21)
                                    End If
                                Case "GX-2009"
                                    lvi = New ListViewItem(CommPort, 11)
                                Case "CX-2"
                                    lvi = New ListViewItem(CommPort, 31)
                                Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                    lvi = New ListViewItem(CommPort, 37)
                                Case "GX-3R"
                                    lvi = New ListViewItem(CommPort, 43)
                                Case "GX-3R Pro"
                                    lvi = New ListViewItem(CommPort, 47)
                                Case Else
                                    lvi = New ListViewItem(CommPort, 16)
                            End Select
                        End If
                    Else
                        ' For a device that is not connected, the model comes from the row's MODEL
                        ' column and the image comes from a separate set of indices. CommPort
                        ' already holds "___" here.
                        Select Case dataSql.GetValue(SqlModelOrd)
                            Case "EAGLE2"
                                lvi = New ListViewItem("", 14)
                            Case "GX-2012"
                                ' This row comes from the second SELECT, so the SPAN_FACTOR
                                ' ordinal holds that half's BOARD_TYPE. A value of 1 picks the
                                ' alternate image.
                                If dataSql.GetValue(SqlSpanFactorOrd) = 1 Then
                                    lvi = New ListViewItem("", 24)
                                Else
                                    lvi = New ListViewItem("", 20)
                                End If
                            Case "GX-2009"
                                lvi = New ListViewItem("", 10)
                            Case "CX-2"
                                lvi = New ListViewItem(CommPort, 30)
                            Case "03-Series", "GP-03", "HS-03", "CO-03", "OX-03"
                                lvi = New ListViewItem(CommPort, 36)
                            Case "GX-3R"
                                lvi = New ListViewItem(CommPort, 42)
                            Case "GX-3R Pro"
                                lvi = New ListViewItem(CommPort, 46)
                            Case Else
                                lvi = New ListViewItem("", 14)
                        End Select
                    End If

                    ' compare between least of bump and cal test date
                    LeastBump = LeastBumpDate(dataSql.GetValue(SqlSerialNoOrd))

                    ' The bump interval comes from the row only when BUMP_FUNC is 1. Otherwise,
                    ' including the -1 constant from the first SELECT, the global
                    ' g_Setting.BumpTestInterval is used.
                    If dataSql.GetValue(SqlBumpFuncOrd) = 1 Then
                        BumpTestInterval = dataSql.GetValue(SqlBumpLimitOrd)
                    Else
                        BumpTestInterval = g_Setting.BumpTestInterval
                    End If

                    ' #1/1/1900# is the value these helpers return when no date is found. With a
                    ' last bump on day D and an interval of 30, the due date is D + 30, formatted
                    ' as the culture's short date.
                    If LeastBump <> #1/1/1900# Then
                        CalPastDueDate = Format(LeastBump.AddDays(BumpTestInterval), "Short Date")
                    Else
                        ' With no bump on record, the last calibration date is used as the base
                        ' with the same interval. If neither date exists, the due-date column
                        ' stays empty.
                        LeastCal = LeastCalDate(dataSql.GetValue(SqlSerialNoOrd))
                        If LeastCal <> #1/1/1900# Then
                            CalPastDueDate = Format(LeastCal.AddDays(BumpTestInterval), "Short Date")
                        Else
                            CalPastDueDate = ""
                        End If
                    End If

                    ' Reads the last calibration date again, without depending on the bump branch
                    ' above, because the reminder always counts from calibration.
                    LeastCal = LeastCalDate(dataSql.GetValue(SqlSerialNoOrd))
                    If LeastCal <> #1/1/1900# Then
                        ' The reminder date is the last calibration plus CAL_LIMIT days. For
                        ' example, a calibration on day C with a limit of 180 gives C + 180. The
                        ' string is parsed back with CDate when the row is colored below.
                        CalReminderDate = Format(LeastCal.AddDays(dataSql.GetValue(SqlCalLimitOrd)), "Short Date")
                    Else
                        CalReminderDate = ""
                    End If

                    ' A NULL OXY_ALARM_TYPE shows "-". Otherwise the stored number maps to one of
                    ' two alarm-type labels.
                    If Not dataSql.IsDBNull(SqlOxyAlarmLimitOrd) Then
                        ' This one model stores the "L-LL" choice as 0, while the other models
                        ' store it as 1. Every other value maps to "L-H".
                        If dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                            Select Case dataSql.GetValue(SqlOxyAlarmLimitOrd)
                                Case 0
                                    OxyAlarmLimit = "L-LL"
                                Case Else
                                    OxyAlarmLimit = "L-H"
                            End Select
                        Else
                            Select Case dataSql.GetValue(SqlOxyAlarmLimitOrd)
                                Case 1
                                    OxyAlarmLimit = "L-LL"
                                Case Else
                                    OxyAlarmLimit = "L-H"
                            End Select
                        End If
                    Else
                        OxyAlarmLimit = "-"
                    End If

                    ' HC_MODE is translated only for these three model strings. Every other model
                    ' shows "---", and a NULL value shows an empty string.
                    If dataSql.GetValue(SqlModelOrd) = "GX-2012" Or dataSql.GetValue(SqlModelOrd) = "Gas Tracer" Or dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                        If Not dataSql.IsDBNull(SqlHCModeOrd) Then
                            ' Values 0 to 3 map to message-table keys. Value 0 uses a different
                            ' key for one model. Any other number shows "-".
                            Select Case CInt(dataSql.GetValue(SqlHCModeOrd))
                                Case 0
                                    If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                        BeepMode = g_ClsAppMessage.GetMessage("String201")
                                    Else
                                        BeepMode = g_ClsAppMessage.GetMessage("String513")
                                    End If
                                Case 1
                                    BeepMode = g_ClsAppMessage.GetMessage("String202")
                                Case 2
                                    BeepMode = g_ClsAppMessage.GetMessage("String203")
                                Case 3
                                    BeepMode = g_ClsAppMessage.GetMessage("String204")
                                Case Else
                                    BeepMode = "-"
                            End Select
                        Else
                            BeepMode = ""
                        End If
                    Else
                        BeepMode = "---"
                    End If


                    ' The first-SELECT model stores the alarm pattern inverted: 0 means on, so it
                    ' is turned into True before Bool2OnOff. Other models pass the stored value
                    ' straight to the Boolean conversion.
                    If Not dataSql.IsDBNull(SqlAlarmPatternOrd) Then
                        If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                            AlarmPattern = g_ClsStringHandler.Bool2OnOff(CType(IIf(dataSql.GetValue(SqlAlarmPatternOrd) = 0, True, False), Boolean))
                        Else
                            AlarmPattern = g_ClsStringHandler.Bool2OnOff(CType(dataSql.GetValue(SqlAlarmPatternOrd), Boolean))
                        End If
                    Else
                        AlarmPattern = ""
                    End If

                    ' CAL_PAST_DUE_ACT values 0, 1 and 2 select message-table strings. NULL gives
                    ' an empty string.
                    If Not dataSql.IsDBNull(SqlCalPastDueActOrd) Then
                        Select Case CInt(dataSql.GetValue(SqlCalPastDueActOrd))
                            Case 0
                                CalPastDueAction = g_ClsAppMessage.GetMessage("String221")
                            Case 1
                                CalPastDueAction = g_ClsAppMessage.GetMessage("String222")
                            Case 2
                                CalPastDueAction = g_ClsAppMessage.GetMessage("String223")
                        End Select
                    Else
                        CalPastDueAction = ""
                    End If

                    ' This flag is set when the device is in a bump or calibration phase, or
                    ' waiting for one.
                    If Not Device Is Nothing Then
                        If Device.Status = BaseDevice.EnumStatus.BumpStandby Or Device.Status = BaseDevice.EnumStatus.Bump Or Device.Status = BaseDevice.EnumStatus.CalibrationStandby Or Device.Status = BaseDevice.EnumStatus.Calibration Then
                            ignore_Keydown = True
                        End If
                    End If

                    With lvi
                        ' The visible text is "[address] status", a line break, then the serial
                        ' number. A stored record that is not connected reads "[___] " followed by
                        ' its serial.
                        .Text = "[" & Address & "] " & Status & vbCrLf & dataSql.GetValue(SqlSerialNoOrd)
                        ' The order of SubItems.Add defines the column order. Subitem n appears in
                        ' column n, with column 0 holding .Text. Address is column 1, serial
                        ' number column 2 (read back for the selection restore), and comm port
                        ' column 3.
                        .SubItems.Add(Address)
                        .SubItems.Add(dataSql.GetValue(SqlSerialNoOrd))
                        .SubItems.Add(CommPort)
                        ' Column 4 shows the model. For one model, a row whose SPAN_FACTOR
                        ' position (BOARD_TYPE from the second SELECT) equals 1 is shown under an
                        ' alternate name. Unknown models show "-".
                        Select Case dataSql.GetValue(SqlModelOrd)
                            Case "EAGLE2"
                                .SubItems.Add("EAGLE2")
                            Case "GX-2012"
                                If dataSql.GetValue(SqlSpanFactorOrd) = 1 Then
                                    .SubItems.Add("Gas Tracer")
                                Else
                                    .SubItems.Add("GX-2012")
                                End If
                            Case "GX-2009"
                                .SubItems.Add("GX-2009")
                            Case "CX-2"
                                .SubItems.Add("CX-2")
                            Case "GP-03"
                                .SubItems.Add("GP-03")
                            Case "HS-03"
                                .SubItems.Add("HS-03")
                            Case "CO-03"
                                .SubItems.Add("CO-03")
                            Case "OX-03"
                                .SubItems.Add("OX-03")
                            Case "GX-3R"
                                .SubItems.Add("GX-3R")
                            Case "GX-3R Pro"
                                .SubItems.Add("GX-3R Pro")
                            Case Else
                                .SubItems.Add("-")
                        End Select

                        ' Column 5 is left empty here. Columns 6 to 8 hold the station, the user
                        ' and the record timestamp, formatted with "G" (general date and time).
                        .SubItems.Add("") ' StationAgent
                        .SubItems.Add(dataSql.GetValue(SqlStationOrd))
                        .SubItems.Add(dataSql.GetValue(SqlUserOrd))
                        .SubItems.Add(Format(dataSql.GetValue(SqlDatetimeOrd), "G"))

                        ' A TYPE other than -1 gets the full settings columns, 9 onward. A TYPE of
                        ' -1 gets only placeholders in the Else branch.
                        If dataSql.GetValue(SqlTypeOrd) <> -1 Then
                            ' Columns 9 to 13 hold the bump-due date, the calibration reminder
                            ' date, the oxygen alarm type, the HC_MODE text and the alarm pattern,
                            ' all computed above.
                            .SubItems.Add(CalPastDueDate)
                            .SubItems.Add(CalReminderDate)
                            .SubItems.Add(OxyAlarmLimit)
                            .SubItems.Add(BeepMode)
                            .SubItems.Add(AlarmPattern)
                            ' The models that do not support a setting get "---", so that every
                            ' item still adds the same number of subitems and the later columns
                            ' stay aligned.
                            If dataSql.GetValue(SqlModelOrd) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dataSql.GetValue(SqlCalLimitOrd)))
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dataSql.GetValue(SqlTrendCycleOrd)))
                            Else
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            End If
                            ' Column 16 shows ID_DISP as on or off, except for the six listed
                            ' models, which show "---".
                            If dataSql.GetValue(SqlModelOrd) <> "GX-2009" And dataSql.GetValue(SqlModelOrd) <> "CX-2" And dataSql.GetValue(SqlModelOrd) <> "GP-03" And dataSql.GetValue(SqlModelOrd) <> "HS-03" And dataSql.GetValue(SqlModelOrd) <> "CO-03" And dataSql.GetValue(SqlModelOrd) <> "OX-03" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlIdDispOrd)))
                            Else
                                .SubItems.Add("---")
                            End If
                            If dataSql.GetValue(SqlModelOrd) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlCalReminderOrd)))
                                .SubItems.Add(CalPastDueAction)
                            Else
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            End If
                            ' Columns 19 and 20 cover lunch break and alarm silence. The six
                            ' models in the first test show "---" in both. The two models in the
                            ' second test show only lunch break.
                            If (dataSql.GetValue(SqlModelOrd) = "GX-2009") OrElse (dataSql.GetValue(SqlModelOrd) = "CX-2") OrElse (dataSql.GetValue(SqlModelOrd) = "GP-03") OrElse (dataSql.GetValue(SqlModelOrd) = "HS-03") OrElse (dataSql.GetValue(SqlModelOrd) = "CO-03") OrElse (dataSql.GetValue(SqlModelOrd) = "OX-03") Then
                                .SubItems.Add("---")
                                .SubItems.Add("---")
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") OrElse (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlLunchBreakOrd)))
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlLunchBreakOrd)))
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlAlarmSilenceOrd)))
                            End If
                            If dataSql.GetValue(SqlModelOrd) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlOverWriteOrd)))
                            Else
                                .SubItems.Add("---")
                            End If
                            ' Column 22 shows DATA_LOG_CLEAR only for models outside this list of
                            ' eight.
                            If (dataSql.GetValue(SqlModelOrd) = "GX-2009") OrElse (dataSql.GetValue(SqlModelOrd) = "CX-2") OrElse (dataSql.GetValue(SqlModelOrd) = "GP-03") OrElse (dataSql.GetValue(SqlModelOrd) = "HS-03") OrElse (dataSql.GetValue(SqlModelOrd) = "CO-03") OrElse (dataSql.GetValue(SqlModelOrd) = "OX-03") OrElse (dataSql.GetValue(SqlModelOrd) = "GX-3R") OrElse (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlDataLogClearOrd)))
                            End If
                            ' Column 23 shows contrast. For the second-SELECT models named in this
                            ' test, the value comes from LCD_CONTRAST.
                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Or dataSql.GetValue(SqlModelOrd) = "GX-3R" Or dataSql.GetValue(SqlModelOrd) = "GX-3R Pro" Then
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dataSql.GetValue(SqlContrastOrd)))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add("-")
                            End If
                            ' Column 24 shows the backlight time for every model except one.
                            If dataSql.GetValue(SqlModelOrd) <> "GX-2009" Then
                                .SubItems.Add(g_ClsStringHandler.DBNull2NullStr(dataSql.GetValue(SqlBakcLightTimeOrd)))
                            Else
                                .SubItems.Add("---")
                            End If
                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                ' The language number is added to a base before it is joined to
                                ' "String", because + binds tighter than &. For example, language
                                ' 2 gives the key "String230" here, and "String241" in the next
                                ' branch.
                                .SubItems.Add(g_ClsAppMessage.GetMessage("String" & 228 + dataSql.GetValue(SqlLanguageOrd)))
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") Or (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                .SubItems.Add(g_ClsAppMessage.GetMessage("String" & 239 + dataSql.GetValue(SqlLanguageOrd)))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add("-")
                            End If
                            ' Column 26 shows AUTO_ZERO. Column 27, next, shows SPAN_FACTOR as on
                            ' or off only for the first-SELECT model.
                            If dataSql.GetValue(SqlModelOrd) <> "CX-2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlAutoZeroOrd)))
                            Else
                                .SubItems.Add("---")
                            End If
                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlSpanFactorOrd)))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add("-")
                            End If
                            ' Column 28 shows the password setting for every model. It has no
                            ' "---" case.
                            .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(SqlPasswordOrd)))
                            Dim BarholeTimeStr As String

                            BarholeTimeStr = ""
                            ' Columns 29 and 30 are filled only for models outside this list of
                            ' eight. LBMODE 0 to 3 map to the labels below. BARHOLE_TIME 0, 1 and
                            ' 2 show 30, 45 and 60.
                            If (dataSql.GetValue(SqlModelOrd) <> "GX-2009") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "CX-2") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GP-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "HS-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "CO-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "OX-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GX-3R") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GX-3R Pro") Then
                                Select Case dataSql.GetValue(SqlLBModeOrd)
                                    Case 0
                                        BarholeTimeStr = "OFF"
                                    Case 1
                                        BarholeTimeStr = "LEAK CHECK ONLY"
                                    Case 2
                                        BarholeTimeStr = "BAR HOLE ONLY"
                                    Case 3
                                        BarholeTimeStr = "BH & LC"
                                End Select
                            Else
                                BarholeTimeStr = "---"
                            End If
                            .SubItems.Add(BarholeTimeStr)

                            If (dataSql.GetValue(SqlModelOrd) <> "GX-2009") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "CX-2") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GP-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "HS-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "CO-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "OX-03") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GX-3R") And _
                                    (dataSql.GetValue(SqlModelOrd) <> "GX-3R Pro") Then
                                Select Case dataSql.GetValue(SqlBarholeTimeOrd)
                                    Case 0
                                        BarholeTimeStr = CStr(30)
                                    Case 1
                                        BarholeTimeStr = CStr(45)
                                    Case 2
                                        BarholeTimeStr = CStr(60)
                                End Select
                            Else
                                BarholeTimeStr = "---"
                            End If
                            .SubItems.Add(BarholeTimeStr)

                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                ' The ordinal of CONVERSION is looked up again here, although
                                ' SqlConversionOrd already holds the same position.
                                .SubItems.Add(g_ClsStringHandler.Bool2OnOff(dataSql.GetValue(dataSql.GetOrdinal("CONVERSION"))))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") Or (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add("-")
                            End If

                            ' Column 32 decodes CONFIRMATION_BEEP differently per model. Two
                            ' models map 0 to 3 to four labels. One model shows OFF for 0 and ON
                            ' otherwise.
                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                Select Case dataSql.GetValue(SqlConfirmationBeepOrd)
                                    Case 0
                                        BarholeTimeStr = "OFF"
                                    Case 1
                                        BarholeTimeStr = "LIGHT ONLY"
                                    Case 2
                                        BarholeTimeStr = "BEEP ONLY"
                                    Case 3
                                        BarholeTimeStr = "LIGHT & BEEP"
                                End Select
                                .SubItems.Add(BarholeTimeStr)
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") Or (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                Select Case dataSql.GetValue(SqlConfirmationBeepOrd)
                                    Case 0
                                        BarholeTimeStr = "OFF"
                                    Case 1
                                        BarholeTimeStr = "LED"
                                    Case 2
                                        BarholeTimeStr = "BUZZER"
                                    Case 3
                                        BarholeTimeStr = "LED & BUZZER"
                                End Select
                                .SubItems.Add(BarholeTimeStr)
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlConfirmationBeepOrd) = 0, "OFF", "ON"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            Else
                                .SubItems.Add("-")
                            End If

                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                ' Column 33 shows the battery type. Most models map 0 to
                                ' "ALKALINE" and any other value to "Ni-MH". The two models at the
                                ' end map 0 to "Li-ion" and otherwise to "ALKALINE".
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "ALKALINE", "Ni-MH"))
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "Li-ion", "ALKALINE"))
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                .SubItems.Add(IIf(dataSql.GetValue(SqlBatteryOrd) = 0, "Li-ion", "ALKALINE"))
                            Else
                                .SubItems.Add("-")
                            End If

                            If dataSql.GetValue(SqlModelOrd) = "EAGLE2" Then
                                ' Column 34 shows the date format. The first-SELECT model treats 0
                                ' as month-first. The two models below treat 0 as day-first, 1 as
                                ' month-first and any other value as year-first.
                                .SubItems.Add(IIf(dataSql.GetValue(SqlDateFormatOrd) = 0, "MM/DD/YYYY", "DD/MM/YYYY"))
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2012" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GX-2009" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CX-2" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "GP-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "HS-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "CO-03" Then
                                .SubItems.Add("---")
                            ElseIf dataSql.GetValue(SqlModelOrd) = "OX-03" Then
                                .SubItems.Add("---")
                            ElseIf (dataSql.GetValue(SqlModelOrd) = "GX-3R") Or (dataSql.GetValue(SqlModelOrd) = "GX-3R Pro") Then
                                Select Case dataSql.GetValue(SqlDateFormatOrd)
                                    Case 0
                                        .SubItems.Add("DD/MM/YYYY")
                                    Case 1
                                        .SubItems.Add("MM/DD/YYYY")
                                    Case Else
                                        .SubItems.Add("YYYY/MM/DD")
                                End Select
                            Else
                                .SubItems.Add("-")
                            End If


                            ' The last two columns are the record's LOAD_DATE, formatted with "G",
                            ' and its ID.
                            .SubItems.Add(Format(dataSql.GetValue(SqlLoadDateOrd), "G"))
                            .SubItems.Add(dataSql.GetValue(SqlIdOrd))
                        Else
                            ' A record whose TYPE is -1 gets 27 "-" placeholders in place of the
                            ' settings columns.
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                        End If

                        ' Colors the row from the calibration reminder date. The red test runs
                        ' second, so it overrides orange once the date has passed.
                        If CalReminderDate <> "" Then
                            ' Orange starts ReCalibrationNotice days before the reminder. For
                            ' example, with a reminder on day R and a notice of 7, the row turns
                            ' orange from day R − 7.
                            If Now > CDate(CalReminderDate).AddDays(-g_Setting.ReCalibrationNotice) Then
                                lvi.BackColor = Color.Orange
                            End If
                            ' CDate gives midnight at the start of day R, so the row is red at any
                            ' time on day R and after it.
                            If Now > CDate(CalReminderDate) Then
                                lvi.BackColor = Color.Red
                            End If
                        End If
                    End With

                    ' Each item is added as soon as its row is read.
                    lvwDevice.Items.Add(lvi)
                    ' This calls Refresh on every row while BeginUpdate is still in effect.
                    lvwDevice.Refresh()
                Loop

                ' The reader is closed before the cradle pass, which uses only g_Cradles and
                ' ModelList.
                dataSql.Close()

                ' g_Cradles is indexed from zero, so the 1-based counter is used as i - 1. This
                ' adds one row for each cradle whose comm port does not appear in ModelList, such
                ' as an empty cradle or one whose device has no stored record.
                For i = 1 To g_Cradles.Count
                    ' InStr returns 0 when the port text does not occur anywhere in the
                    ' comma-joined ModelList string.
                    If 0 = InStr(ModelList, g_Cradles.Item(i - 1).CommPort) Then
                        ' The cradle's image index depends on its error status and its model
                        ' string. Unmatched models fall back to the same index used for the second
                        ' model.
                        If g_Cradles.Item(i - 1).CradleStatus = BaseCradle.EnumStatus.STS_ERROR Then
                            If g_Cradles.Item(i - 1).Model = "SDM-E2" Then
                                lvi = New ListViewItem("", 7)
                            ElseIf g_Cradles.Item(i - 1).Model = "SDM-2012" Then
                                lvi = New ListViewItem("", 19)
                            Else
                                lvi = New ListViewItem("", 19)
                            End If
                        Else
                            If g_Cradles.Item(i - 1).Model = "SDM-E2" Then
                                lvi = New ListViewItem("", 4)
                            ElseIf g_Cradles.Item(i - 1).Model = "SDM-2012" Then
                                lvi = New ListViewItem("", 18)
                            ElseIf g_Cradles.Item(i - 1).Model = "SDM-3R" Then
                                lvi = New ListViewItem("", 40)
                            Else
                                lvi = New ListViewItem("", 18)
                            End If
                        End If

                        With lvi
                            ' The cradle row's text is just "[address]", without the padding and
                            ' status used for device rows. The serial-number column gets "-".
                            .Text = "[" & g_Cradles.Item(i - 1).Address & "]"
                            ' Fills columns 1 to 4 with address, "-", comm port and cradle model,
                            ' then column 5 with "-". Thirty more "-" placeholders follow.
                            .SubItems.Add(g_Cradles.Item(i - 1).Address)
                            .SubItems.Add("-")
                            .SubItems.Add(g_Cradles.Item(i - 1).CommPort)
                            .SubItems.Add(g_Cradles.Item(i - 1).Model)
                            .SubItems.Add("-") ' StaionAgent
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                            .SubItems.Add("-")
                        End With
                        lvwDevice.Items.Add(lvi)

                    End If
                Next i

            Finally
                ' This runs whether the query and loops succeeded or threw, so the connection is
                ' disconnected before any exception reaches the outer Catch.
                If Not OleCon Is Nothing Then
                    OleCon.Disconnect()
                    OleCon = Nothing
                End If
            End Try

            ' Refresh cradle/cal/connection/bump status
            RefreshDeviceListStatus()

            ' Rows are sorted only after every database and cradle row has been added. With the
            ' default comparer the sort uses item Text, which begins with the bracketed address.
            lvwDevice.Sorting = SortOrder.Ascending
            lvwDevice.AutoArrange = True
            lvwDevice.Sort()

            ' If a frmConfig or frmStatus form is owned by this form, CommandEnable is called with
            ' -1.
            Dim IsConfigStatus As Boolean: IsConfigStatus = False
            For Each s As Form In OwnedForms
                If TypeOf s Is frmConfig Or TypeOf s Is frmStatus Then
                    IsConfigStatus = True
                End If
            Next
            If IsConfigStatus Then
                CommandEnable(-1)
            End If
            ' Each item whose serial-number column matches a saved value is selected again. The
            ' inner loop stops at the first match.
            For Each lvi In lvwDevice.Items
                For i = 1 To CollectIndex.Count
                    If CollectIndex.Item(i - 1) = lvi.SubItems(chdSerialNo.Index).Text Then
                        lvi.Selected = True
                        Exit For
                    End If
                Next
            Next

            ' The saved serials are needed only for the restore above, so the reference is dropped
            ' here.
            CollectIndex = Nothing

            ' The columns set to width 0 here are, by the SubItems.Add order above, the item text,
            ' oxygen alarm type, HC_MODE text, alarm silence, data-log clear, span factor, LBMODE,
            ' bar-hole time and conversion.
            lvwDevice.Columns(0).Width = 0
            lvwDevice.Columns(11).Width = 0
            lvwDevice.Columns(12).Width = 0
            lvwDevice.Columns(20).Width = 0
            lvwDevice.Columns(22).Width = 0
            lvwDevice.Columns(27).Width = 0
            lvwDevice.Columns(29).Width = 0
            lvwDevice.Columns(30).Width = 0
            lvwDevice.Columns(31).Width = 0
            ' Column widths are adjusted after EndUpdate, once all items and the hidden widths are
            ' in place.
            lvwDevice.EndUpdate()

            ' The loop starts at 1, so column 0 stays hidden. Width -2 auto-sizes a column, but
            ' only columns not set to 0 above get it, so hidden columns stay hidden.
            For i = 1 To lvwDevice.Columns.Count - 1
                If lvwDevice.Columns(i).Width <> 0 Then
                    lvwDevice.Columns(i).Width = -2
                End If
            Next i
            lvwDevice.Refresh()
            ' The cursor is reset only on the success path. The Catch below does not change it.
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            ' Logs the message and stack trace, then shows the message-table text for "Message000"
            ' in an error box. The exception is not rethrown.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Message = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
