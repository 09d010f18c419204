' Gives the GX3R model routines that write its settings and tables to the database, record
' alarm-check results, map channels and gas names to table indexes, and supply empty BaseDevice
' command overrides. Each Insert_* routine adds one row keyed by the caller's newID. The update_*
' functions rewrite a single TABLE_DATA2012 column and return the text they stored.
' InsertAlarmCheck finds or creates a Log_Head row, then adds an Alarm_Check row only if none
' exists for that header and cradle date. Option Strict Off lets the Object results of
' SelectSqlScalar be compared and converted implicitly.
Option Strict Off
Option Explicit On 

Imports System.io.ports

Partial Public Class GX3R
    Inherits BaseDevice


#Region "Prototype Declarations for Gas Interval Log Data"
    '***************************
    '* ガスインターバルログ取得 *
    '***************************
    '履歴PARAM read
    '
    ''ログデータ
    ''ログデータガス個数分 GX3R=5

#End Region
    '========================================================================
    ' テーブルデータ操作

#Region "Table item Command Sends"

    '*============*
    '* テーブル定数 *
    '*============*
    '----------------
    'ＨＣテーブル番号

#End Region

#Region " ----------TABLE----------"
    'テーブルデータ操作
    '=======================================================================
    'variables

    'テーブルの状態をもつ
    '0:データなし　1:データあり

    ''' <summary>
    ''' テーブルにあるHCの更新
    ''' </summary>
    ''' <param name="logOleDB"></param>
    ''' <remarks></remarks>
    Private Sub Insert_other(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        ' The INSERT is built by concatenation, so the column list and the VALUES list must keep
        ' the same order and length, 25 entries each. Values match columns by position only:
        ' DESTINATION receives Language.Read, and PEAK_BAR_DISP receives the literal -1.
        Dim sql As String

        sql = "INSERT INTO OTHER2012("
        sql &= "ID, "
        sql &= "SPEC_NO,"
        sql &= "FACTORY_SERIAL,"
        sql &= "BOARD_TYPE,"
        sql &= "BUMP_FUNC,"
        sql &= "OXY_ALARM_TYPE,"
        sql &= "ALARM_FUNC,"
        sql &= "STEL_TWA_FUNC,"
        sql &= "DESTINATION,"
        sql &= "BATTERY,"
        sql &= "BATTERY_DATE ,"

        sql &= "BLE_ADVERTISE ,"
        sql &= "BLE_SUSPEND_ON ,"
        sql &= "IR_FACTORY_SNO ,"

        sql &= "RADIO_RULE_STRING0 ,"
        sql &= "RADIO_RULE_STRING1 ,"
        sql &= "RADIO_RULE_STRING2 ,"
        sql &= "RADIO_RULE_STRING3 ,"
        sql &= "RADIO_RULE_STRING4 ,"
        sql &= "RADIO_RULE_STRING5 ,"

        sql &= "RADIO_RULE_ICON0 ,"
        sql &= "RADIO_RULE_ICON1 ,"
        sql &= "RADIO_RULE_ICON2 ,"

        sql &= "BUZZER_SILENCE ,"
        sql &= "PEAK_BAR_DISP"
        '' GX3R フィールド
        'BUZZER_SILENCE (sdm:BUZZER_SILENCE ,pdt198型式:EXPANSION_LCDP00 という違い)
        'PEAK_BAR_DISP (sdm:PEAK_BAR_DISP  ,pdt198型式:EXPANSION_LCDP01 という違い)

        sql &= ") VALUES ("
        sql &= newID & ","
        sql &= logOleDB.Val2SqlStr(SPENo.Read) & ","
        sql &= logOleDB.Val2SqlStr(ManufactureNumber.Read) & ","
        ' -1 is the literal written for columns this model does not supply; here it goes to
        ' BOARD_TYPE, and further down to STEL_TWA_FUNC and PEAK_BAR_DISP.
        sql &= "-1,"
        sql &= logOleDB.Val2SqlStr(BumpFunc.Read) & ","
        ' OXY_ALARM_TYPE gets DBNull.Value; how it appears in the SQL text is up to Val2SqlStr.
        sql &= logOleDB.Val2SqlStr((DBNull.Value)) & ","
        sql &= logOleDB.Val2SqlStr(AlarmFunction.Read) & ","
        sql &= "-1,"
        sql &= logOleDB.Val2SqlStr(Language.Read) & ","
        sql &= logOleDB.Val2SqlStr(Battery.Read) & ","
        ' Entry 5 of PartsDate fills BATTERY_DATE.
        sql &= logOleDB.Val2SqlStr(PartsDate(5)) & ","

        sql &= logOleDB.Val2SqlStr(BLEadvertise) & ","
        sql &= logOleDB.Val2SqlStr(BLEsuspendON) & ","
        sql &= logOleDB.Val2SqlStr(IRMno) & ","

        ' The six RadioRuleString entries are written through .Read, while the three RadioRuleIcon
        ' entries below are passed as they are.
        sql &= logOleDB.Val2SqlStr(RadioRuleString(0).Read) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleString(1).Read) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleString(2).Read) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleString(3).Read) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleString(4).Read) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleString(5).Read) & ","

        sql &= logOleDB.Val2SqlStr(RadioRuleIcon(0)) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleIcon(1)) & ","
        sql &= logOleDB.Val2SqlStr(RadioRuleIcon(2)) & ","

        sql &= logOleDB.Val2SqlStr(BuzzerSilence) & ","
        sql &= "-1"

        sql &= ")"

        ' Exceptions from ExecuteSql are not caught here and pass to the caller.
        logOleDB.ExecuteSql(sql)

    End Sub
    '-------------------------
    '製造工程のHC上のデータを更新する。
    Private Sub Insert_factory(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql As String
        ' Twelve columns. HC_MODE, DATA_LOG_CLEAR and the five columns marked not exists receive
        ' -1; only ALARM_PATTERN, LUNCH_BREAK, BLE_ONOFF and IRDA_ANYTIME carry device values.
        sql = "INSERT INTO FACTORY2012("
        sql &= "ID, "
        sql &= "HC_MODE,"
        sql &= "ALARM_PATTERN,"
        sql &= "LBMODE,"
        sql &= "BARHOLE_TIME,"
        sql &= "LEAK_BUZZER,"
        sql &= "PPM_AUTO,"
        sql &= "ALARM_SILENCE,"
        sql &= "LUNCH_BREAK,"
        sql &= "BLE_ONOFF ,"
        sql &= "IRDA_ANYTIME ,"
        sql &= "DATA_LOG_CLEAR"
        '' GX3R フィールド
        'BLE_ONOFF
        'IRDA_ANYTIME (pdt198型式:SUSPEND_ON という違い)

        sql &= ") VALUES ("
        ' The sql = sql & ... lines and the &= lines do the same thing; both append to the text.
        sql = sql & newID & ","
        sql &= "-1,"
        sql = sql & logOleDB.Val2SqlStr(AlarmPattern.Read) & ","
        sql &= "-1," 'not exists
        sql &= "-1," 'not exists
        sql &= "-1," 'not exists
        sql &= "-1," 'not exists
        sql &= "-1," 'not exists
        sql = sql & logOleDB.Val2SqlStr(LaunchBreakOnOff.Read) & ","
        sql = sql & logOleDB.Val2SqlStr(BLE) & ","
        sql = sql & logOleDB.Val2SqlStr(AnyTimeIrDA) & ","
        sql &= "-1"

        sql &= ")"

        logOleDB.ExecuteSql(sql)

    End Sub
    '---------------------
    '内部パラメータのHC上のデータを更新する。
    Private Sub Insert_internal(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql As String
        ' Every column but ID receives -1, so INTERNAL2012 still gets a row for newID even though
        ' none of these values are supplied.
        sql = "INSERT INTO INTERNAL2012("
        sql &= "ID, "
        sql &= "FLOW_OFFSET,"
        sql &= "FLOW_THRESHOLD,"
        sql &= "LEL_ZERO,"
        sql &= "OXY_ZERO,"
        sql &= "H2S_ZERO,"
        sql &= "CO_ZERO,"
        sql &= "VOL_ZERO,"
        sql &= "PPM_ZERO,"
        sql &= "LEL_SPAN,"
        sql &= "OXY_SPAN,"
        sql &= "H2S_SPAN,"
        sql &= "CO_SPAN,"
        sql &= "VOL_SPAN"
        sql &= ") VALUES ("
        sql = sql & newID & ","
        sql &= "-1," 'FLOW_OFFSET
        sql &= "-1," 'FLOW_THRESHOLD
        sql &= "-1," 'LEL_ZERO
        sql &= "-1," 'OXY_ZERO
        sql &= "-1," 'H2S_ZERO
        sql &= "-1," 'CO_ZERO
        sql &= "-1," 'VOL_ZERO
        sql &= "-1," 'PPM_ZERO
        sql &= "-1," 'LEL_SPAN
        sql &= "-1," 'OXY_SPAN
        sql &= "-1," 'H2S_SPAN
        sql &= "-1," 'CO_SPAN
        sql &= "-1" 'VOL_SPAN
        sql &= ")"

        logOleDB.ExecuteSql(sql)

    End Sub
    '---------------------------
    'テーブル関連のHC上のデータを更新する。
    Private Sub Insert_table_data(ByVal newID As Long, ByVal logOleDB As General.OleDbCon)
        Dim sql As String
        Dim user As String = ""

        ' ISOBUTANE_NO receives the tab-separated Isobutane2Csv text, HC_LIST the GasTable2Csv
        ' text and HC_NO the HcTableNo value, in that order.
        sql = "INSERT INTO TABLE_DATA2012("
        sql &= "ID, "
        sql &= "ISOBUTANE_NO ,"
        sql &= "HC_LIST,"
        sql &= "HC_NO "
        sql &= ") VALUES ("
        sql &= newID & ","
        sql &= logOleDB.Val2SqlStr(Isobutane2Csv(vbTab)) & ","
        sql &= logOleDB.Val2SqlStr(GasTable2Csv(vbTab)) & ","
        sql &= logOleDB.Val2SqlStr(HcTableNo)
        sql &= ")"

        logOleDB.ExecuteSql(sql)


    End Sub

    '--------------------
    '使用者IDの一覧データをHCに対して更新
    Friend Function update_User(ByVal ID As Long, ByVal logOleDB As General.OleDbCon) As String
        ' Returns the same text it stores, so the caller can keep it without reading it back. The
        ' row must already exist, because an UPDATE that matches no ID changes nothing.
        Dim user As String = UserList2Csv(vbTab)
        Dim sql As String = "UPDATE TABLE_DATA2012 SET "
        ' The brackets quote the column name USER, which is an SQL reserved word.
        sql &= "[USER] = "
        sql &= logOleDB.Val2SqlStr(user)
        sql &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

        logOleDB.ExecuteSql(sql)
        Return user
    End Function


    '------------------------------
    '測定場所一覧データをHCに対して更新*
    Friend Function update_Station(ByVal ID As Long, ByVal logOleDB As General.OleDbCon) As String
        ' Same pattern as update_User, for the STATION column with the StationList2Csv text.
        Dim station As String = StationList2Csv(vbTab)
        Dim sql As String = "UPDATE TABLE_DATA2012 SET "
        sql &= "STATION = "
        sql &= logOleDB.Val2SqlStr(station)
        sql &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

        logOleDB.ExecuteSql(sql)
        Return station
    End Function

    '--------------------------------------------
    'ガステーブルでHC上のデータを更新する。
    Friend Function update_GasTable(ByVal ID As Long, ByVal logOleDB As General.OleDbCon) As String
        ' Rewrites HC_LIST, the column Insert_table_data filled, with a freshly built GasTable2Csv
        ' text.
        Dim str As String = GasTable2Csv(vbTab)
        Dim sql As String = "UPDATE TABLE_DATA2012 SET "
        sql &= "HC_LIST = "
        sql &= logOleDB.Val2SqlStr(str)
        sql &= " WHERE ID = " & logOleDB.Val2SqlStr(ID)

        logOleDB.ExecuteSql(sql)
        Return str
    End Function
#End Region

#Region "Function Port for model without multi port device like gx-11"
    ''' <summary>
    ''' センサー端子に対するシリアルポートを返す
    ''' </summary>
    ''' <param name="ch"></param>
    ''' <returns>-1のときはポートを割り当てない</returns>
    ''' <remarks></remarks>
    Private Function ch2port(ByVal ch As Short) As Short

        ' -1 means no port. Example with m_SensorCmdCount 5: ch 5 gives -1, and ch 2 gives 2
        ' unless gas name 2 is "---".
        Dim port As Short
        port = -1

        '指定範囲以上の場合
        If ch > m_SensorCmdCount - 1 Then

        Else
            'ガス名が登録されている事を確認後戻す
            If Not m_name.Read.Data(ch) = "---" Then port = ch

        End If

        ch2port = port
    End Function
#End Region


    'アラームチェック: FOR GX3R->sdm Relation
    Friend Sub InsertAlarmCheck(ByVal logOleDB As General.OleDbCon, _
                    ByVal cradle As String, _
                    ByVal calDatePc As Date, _
                    ByVal LEDResult As Integer, _
                    ByVal BuzzerResult As Integer, _
                    ByVal VibratorResult As Integer)
        '' GX3R Relation with sdm: BUZZER=SPEAKER=2  LED=LAMP=1 VIBRATOR=CRADLE=4
        'sdm t2021 VIBRATION，LIGHT and BUZZER 10 digits result:"0" off,"1" on 11 init:"-1",'34 test:"-1"
        'En : ID,AB,AC,AD,BZ,CI
        '     8C, 8D,8E,8F,90,91
        'pdt198: '15 test:"-1"
        'En : GY,GZ,HA,HB,IN,IS

        Dim Rno As Long
        Dim Sno As Long
        Dim sql As String
        Dim countNo As Object

        ' A negative Rno makes this method create a header row below. Any other value is used as
        ' it stands as the RelNo of the Alarm_Check row.
        Rno = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadAlarmCheck)
        If Rno < 0 Then

            '保存
            sql = "SELECT MAX(SEQNO)+1"
            sql = sql & " FROM Log_Head"
            countNo = logOleDB.SelectSqlScalar(sql)
            ' MAX over an empty table yields NULL, which arrives as DBNull, so the first header
            ' gets 1; if the highest SEQNO is 41, the new one is 42.
            If countNo Is DBNull.Value Then
                Rno = 1
            Else
                Rno = CLng(countNo)
            End If

            ' The column list names five gases with 20 columns each, and the loop appends 20
            ' values per sensor. SensorCount must be 5 for the value count to match the columns.
            sql = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,A1H,"
            sql = sql & "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
            sql = sql & "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
            sql = sql & "Gas1_IRHiFs, Gas1_IRHiChg, Gas1_IRHiPnt, Gas1_IRHiUnit,"
            sql = sql & "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
            sql = sql & "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
            sql = sql & "Gas2_IRHiFs, Gas2_IRHiChg, Gas2_IRHiPnt, Gas2_IRHiUnit,"
            sql = sql & "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
            sql = sql & "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
            sql = sql & "Gas3_IRHiFs, Gas3_IRHiChg, Gas3_IRHiPnt, Gas3_IRHiUnit,"
            sql = sql & "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
            sql = sql & "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
            sql = sql & "Gas4_IRHiFs, Gas4_IRHiChg, Gas4_IRHiPnt, Gas4_IRHiUnit,"
            sql = sql & "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
            sql = sql & "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
            sql = sql & "Gas5_IRHiFs, Gas5_IRHiChg, Gas5_IRHiPnt, Gas5_IRHiUnit"
            sql = sql & ") Values ("
            sql = sql & Rno & ","
            sql = sql & "'Alarm Check',"

            ' # marks a date literal in Access/Jet SQL; LocaleDateFormat decides the text between
            ' the marks.
            sql = sql & "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
            sql = sql & "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
            sql = sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
            sql = sql & "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
            sql = sql & "'" & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            ' Names 'Alarm Check', Types 15 and FolderID '-----' are fixed for every header
            ' written here.
            sql = sql & 15 & ","
            sql = sql & "'" & Model & "',"
            sql = sql & "'" & Replace(RomNumber.Read, "'", "''") & "',"
            sql = sql & GasBase.Interval & ","
            sql = sql & GasBase.Sampling & ","
            sql = sql & "'-----',"
            sql = sql & GasBase.Dcount & ","
            sql = sql & GasBase.LunchBreak & ","
            sql = sql & GasBase.LEL_lo & ","
            sql = sql & GasBase.LEL_hi & ","
            sql = sql & GasBase.ppm_lo & ","
            sql = sql & GasBase.ppm_hi & ","
            sql = sql & GasBase.vol_lo & ","
            sql = sql & GasBase.vol_hi & ","
            sql = sql & GasBase.A1H & ","

            For gasCount As Integer = 0 To SensorCount - 1
                ' An empty gas name or unit is written as a single space. Single quotes are
                ' doubled so that a name containing an apostrophe stays inside its literal.
                sql = sql & "'" & IIf(Len(GasLists(gasCount).Names) > 0, Replace(GasLists(gasCount).Names, "'", "''"), " ") & "','" & _
                GasLists(gasCount).FullScale & "','" & _
                GasLists(gasCount).Digit & "'," & _
                IIf(GasLists(gasCount).Enabled, "True", "False") & _
                ","
                sql = sql & GasLists(gasCount).Points & ",'" & _
                IIf(Len(GasLists(gasCount).Units) > 0, Replace(GasLists(gasCount).Units, "'", "''"), " ") & "','"
                sql = sql & GasLists(gasCount).Max & "','" & GasLists(gasCount).Avr & "','" & GasLists(gasCount).Min & "',"
                sql = sql & "#" & Format(GasLists(gasCount).MaxDate, LocaleDateFormat) & "#,#" & Format(GasLists(gasCount).MinDate, LocaleDateFormat) & "#,'"
                sql = sql & GasLists(gasCount).Warning & "','" & GasLists(gasCount).Alarm & "','" & _
                GasLists(gasCount).Stel & _
                "','" & GasLists(gasCount).Twa & "'," & _
                GasLists(gasCount).Ratio & ","
                sql = sql & GasLists(gasCount).IR_Hi_FullScale & "," & GasLists(gasCount).IR_Hi_Chg & "," & GasLists(gasCount).IR_Hi_Point & ",'" & Replace(GasLists(gasCount).IR_Hi_Unit, "'", "''") & "'"
                'last gas: end with ")"
                sql = sql & IIf(gasCount = SensorCount - 1, ");", ",")
            Next
            logOleDB.ExecuteSql(sql)
        End If

        '' try to get a record according to Rno & Dates field
        sql = "SELECT count(*)"
        ' Looks for a row with this RelNo and this cradle date. If one exists, the insert below is
        ' skipped, so a repeated call for the same check adds no second row.
        sql = sql & " FROM Alarm_Check"
        sql = sql & " Where RelNo=" & Rno
        sql = sql & " And Dates=#" & Format(calDatePc, LocaleDateFormat) & "#"
        countNo = logOleDB.SelectSqlScalar(sql)

        ' countNo is an Object; Option Strict Off lets the = 0 comparison be resolved at run time.
        If countNo = 0 Then
            '新規登録
            sql = "SELECT MAX(SEQNO)+1"
            sql = sql & " FROM Alarm_Check"
            countNo = logOleDB.SelectSqlScalar(sql)
            If countNo Is DBNull.Value Then
                Sno = 1
            Else
                Sno = CLng(countNo)
            End If

            ' WriteDates takes the PC's current time, while Dates and Date_Pc both take calDatePc.
            sql = "Insert Into Alarm_Check (SeqNo,RelNo,UserID,StationID, SerialNo,"
            sql = sql & " WriteDates, Dates, CRADLE, Date_Pc,"
            sql = sql & " VIBRATION, LIGHT, BUZZER"
            sql = sql & ") Values ("
            sql = sql & Sno & ","
            sql = sql & Rno & ",'"
            sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "','"
            sql = sql & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "','"
            sql = sql & g_ClsOther.ChkNulls(GasBase.SerialNo, 20) & "',"
            sql = sql & "#" & Format(Now, LocaleDateFormat) & "#,"
            sql = sql & "#" & Format(calDatePc, LocaleDateFormat) & "#,'"
            sql = sql & Replace(cradle, "'", "''") & "',"
            sql = sql & "#" & Format(calDatePc, LocaleDateFormat) & "#,"


            ' The columns run VIBRATION, LIGHT, BUZZER, so the values go in as VibratorResult,
            ' LEDResult, BuzzerResult, which is not the parameter order.
            sql = sql & VibratorResult & ","
            sql = sql & LEDResult & ","
            sql = sql & BuzzerResult & ")"

            logOleDB.ExecuteSql(sql)
        End If

    End Sub


    ''' <summary>
    ''' Uses LIData row 3 when GasPare is 2 and row 2 otherwise, then returns the first column whose
    ''' Name contains "CO-H2". If none does, it returns 1; if column 4 is the first match, it
    ''' returns 4.
    ''' </summary>
    Public Function GetTablePareNo(ByVal GasPare As Integer) As Integer
        Dim ret As Integer
        Dim GS As Integer
        Dim kk As Integer

        'デフォルト
        ret = 1

        If GasPare = 2 Then
            'iso
            'デフォルト
            GS = 3
        Else
            'HC
            'デフォルト
            GS = 2
        End If

        ' Scans column indexes 0 through UBound(LIData, 2) − 1 of the chosen row.
        For kk = 0 To UBound(LIData, 2) - 1
            ' InStr gives the 1-based position of the match or 0, and the If treats any nonzero
            ' position as True.
            If InStr(LIData(GS, kk).Name, "CO-H2") Then
                ret = kk
                Exit For
            End If
        Next kk

        GetTablePareNo = ret

    End Function

    ''' <summary>
    ''' Returns the first column of row GasIndex whose Name equals GasName and whose FullScale and
    ''' Unit equal AllGasData's values for that gas. No match returns 1, so a result of 1 can mean a
    ''' match in column 1 or no match at all.
    ''' </summary>
    Public Function GetTableNByName(ByVal GasIndex As Integer, ByVal GasName As String) As Integer


        Dim ret As Integer
        Dim kk As Integer

        'デフォルト
        ret = 1


        '比較
        For kk = 0 To UBound(LIData, 2) - 1

            If GasName = LIData(GasIndex, kk).Name Then
                If AllGasData.Read.FullScale(GasIndex) = LIData(GasIndex, kk).FullScale Then
                    If AllGasData.Read.Unit(GasIndex) = LIData(GasIndex, kk).Unit Then
                        ret = kk
                        Exit For
                    End If
                End If
            End If

        Next kk


        GetTableNByName = ret

    End Function

    Public Property GetTableNo(ByVal GasIndex As Integer) As Integer
        Get
            Dim ret As Integer
            Dim exitflag As Boolean
            Dim kk As Integer

            ret = 0
            exitflag = False

            '比較
            For kk = 0 To UBound(LIData, 2) - 1

                ' Same three-way match as GetTableNByName, but the name comes from AllGasData
                ' itself and no match gives 0 instead of 1.
                If AllGasData.Read.GasName(GasIndex) = LIData(GasIndex, kk).Name Then
                    If AllGasData.Read.FullScale(GasIndex) = LIData(GasIndex, kk).FullScale Then
                        If AllGasData.Read.Unit(GasIndex) = LIData(GasIndex, kk).Unit Then

                            'テーブルを格納
                            ret = kk
                            exitflag = True
                            Exit For
                        End If
                    End If
                End If
            Next kk
            GetTableNo = ret
        End Get
        Set(ByVal value As Integer)
            ' The setter stores into m_TableNo at GasIndex, so GasIndex must be within that
            ' array's bounds.
            m_TableNo(GasIndex) = value
        End Set
    End Property

#Region "----機種依存 ↓実機に問い合わせるコマンド↓----"

    ''' <summary>
    ''' Every override in this region has an empty body or returns 0 directly, so none of them sends
    ''' a command and each returns 0. This one leaves m_AlarmPointDisp as it was.
    ''' </summary>
    Public Overrides Function AlarmPointDispRead() As Integer
        '機能：環境設定情報のデータの読み込み
    End Function

    Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer
        '機能：環境設定情報のデータの更新
    End Function

    Public Overrides Function FlammablePatternRead() As Integer
        '機能：引火性ガスのパターン設定情報のデータの読み込み
    End Function

    Public Overrides Function FlammablePatternWrite(ByVal data1 As Integer, ByVal data2 As Integer) As Integer
        '機能：引火性ガスのパターン設定情報のデータの更新
    End Function
    ''' <summary>
    ''' Explicit 0, the same result the empty overrides give by default.
    ''' </summary>
    Public Overrides Function GasCalibrationCheck2() As Integer
        'GX3RはTypeManagerでよんでいるため定義のみの設置
        Return 0
    End Function

    Public Overrides Function ConfirmationBeepRead() As Integer
        '機能：OXY低警報接点機能＆確認ブザー設定情報のデータの読み込み
    End Function

    Public Overrides Function ConfirmationBeepWrite(ByVal typ As Integer) As Integer
        '機能：OXY低警報接点機能＆確認ブザー設定情報のデータの更新

    End Function

    Public Overrides Function LBModeRead() As Integer
        '機能：リークモードと時間帯設定情報のデータの読み込み
    End Function

    Public Overrides Function LBModeWrite(ByVal LBMenu As Integer, ByVal BarTime As Integer, ByVal LeakBuzzer As Integer) As Integer
        '機能：リークモードと時間帯設定情報のデータの更新

    End Function

    Public Overrides Function AlarmSilenceOnOffRead() As Integer
        '機能：アラームサイレンス設定情報のデータの読み込み
    End Function

    Public Overrides Function AlarmSilenceOnOffWrite(ByVal isOn As Integer) As Integer
        '機能：アラームサイレンス設定情報のデータの更新
    End Function

    Public Overrides Function PIDNameRead(ByVal No As Integer) As Integer
        '機能：PID名称情報のデータの読み込み
    End Function

    Public Overrides Function PIDNameWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String) As Integer
        '機能：PID名称情報のデータの更新
    End Function

    Public Overrides Function AlrRangeOnOffRead() As Integer
        '機能：測定レンジ設定(Oxy Co2 HS)のデータの読み込み
    End Function

    Public Overrides Function AlrRangeOnOffWrite(ByVal Oxy As Integer, ByVal H2s As Integer, ByVal Co As Integer) As Integer
        '機能：測定レンジ設定(Oxy Co2 HS)のデータの書き込み
    End Function

    Public Overrides Function ppmRangeRead() As Integer
        '機能：ppmRangeのデータの読み込み
    End Function

    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer
        '機能：ppmRangeのデータの書き込み
    End Function

    Public Overrides Function DataLogClearRead() As Integer
        '機能：ﾃﾞｰﾀﾛｸﾞｸﾘｱ設定
    End Function

    ''' <summary>
    ''' Takes the flag and ignores it; nothing is written to the instrument.
    ''' </summary>
    Public Overrides Function DataLogClearWrite(ByVal isOn As Integer) As Integer
    End Function

    Public Overrides Function ShDryRead() As Integer
        '機能：シャットダウン設定
    End Function

    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer
    End Function

    '電池パック残量
    Public Overrides Function BatteryWrite(ByVal dat As Integer) As Integer
    End Function

    Public Overrides Function CATAlarmRead() As Integer
    End Function
    Public Overrides Function CATAlarmWrite(ByVal sensorValue() As Single) As Integer
    End Function


    ''' <summary>
    ''' Reads nothing, so m_ADValue and the other command structures are not changed by it.
    ''' </summary>
    Public Overrides Function SubADValueRead() As Integer
        '機能：環境設定情報のデータの更新
    End Function

    'ユーザ／測定場所
    '測定場所  READ
    Public Overrides Function Station_UserRead() As Integer
        '機能：場所　ＩＤとユーザー　ＩＤのデータの読み込み
    End Function

    Public Overrides Function Station_UserWrite(ByVal Station As Integer, ByVal User As Integer) As Integer
        '機能：場所　ＩＤとユーザー　ＩＤのデータの書き込み

    End Function

    'ガステーブル
    Public Overrides Function GasCombinationRead() As Integer
        '機能：測定対象ガスの種類と設置位置データの読み込み
    End Function

    Public Overrides Function GasCombinationWrite(ByVal lst() As Integer) As Integer
        '機能：測定対象ガスの種類と設置位置データの書き込み
    End Function

    Public Overrides Function GasFullScaleRead() As Integer
        '機能：フルスケールのデータの読み込み
    End Function
    Public Overrides Function GasFullScaleWrite(ByVal sensorValue() As Single) As Integer
        '機能：フルスケールのデータの書き込みマルチポートの場合一つずつそのた場合5個をならぶ
    End Function

    '小数点以下表示
    Public Overrides Function GasDigitRead() As Integer
        '機能：小数点以下表示のデータの読み込み
    End Function
    Public Overrides Function GasDigitWrite(ByVal sensorValue() As Single) As Integer
        '機能：小数点以下表示のデータの書き込みマルチポートの場合一つずつそのた場合5個を並ぶ
    End Function

    '単位設定
    Public Overrides Function GasUnitRead() As Integer
        '機能：単位設定のデータの読み込み
    End Function
    'UNIT設定
    Public Overrides Function GasUnitWrite(ByVal sensorValue() As Integer) As Integer
        '機能：単位設定のデータの書き込マルチポートの場合一つずつそのた場合5個を並ぶ
    End Function

    '単位変換
    Public Overrides Function ConversionOnOffRead() As Integer
        '機能：単位変換のデータの読み込み
    End Function
    Public Overrides Function ConversionOnOffWrite(ByVal isOn As Integer) As Integer
        '機能：単位変換のデータの書き込み
    End Function

    '暗証番号設定
    Public Overrides Function PasswordOnOffRead() As Integer
        '機能：パスワード設定の状態を読み込みます。
    End Function

    Public Overrides Function PasswordOnOffWrite(ByVal isOn As Integer) As Integer
        '機能：パスワード設定の状態を書き込みます。
    End Function

    '暗証番号
    Public Overrides Function PasswordRead() As Integer
        '機能：パスワードの設定を読み込みます。
    End Function

    Public Overrides Function PasswordWrite(ByVal dat As String) As Integer
        '機能：パスワードの設定を書き込みます。
    End Function


    'IRレンジ設定
    Public Overrides Function IRAutoRangeRead() As Integer
        '機能：IR設定のデータの読み込み
    End Function
    '0 pybrid 1 Normal 2 Restricted
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
        '機能：IR設定のデータの書き込み
    End Function

    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
    End Function
    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
    End Function

    'ユーザー換算
    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
        '機能：ユーザー換算のデータの読み込み
    End Function
    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        '機能：ユーザー換算のデータの書き込み
    End Function

    'GasRatio
    Public Overrides Function GasRatioRead() As Integer

    End Function
    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer

    End Function

    ''' <summary>
    ''' Like the other empty reads, it leaves m_ConvCnt at whatever value it already held.
    ''' </summary>
    Public Overrides Function ConvCntRead() As Integer
        '機能：プレデフ換算のデータの読み込み
    End Function
    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer
        '機能：プレデフ換算のデータの書き込み
    End Function
    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer
        '機能：プレデフ換算のデータの読み込み
    End Function
    Public Overrides Function PreDefConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        '機能：プレデフ換算のデータの書き込み
    End Function

    'ガス名
    Public Overrides Function GasNameRead() As Integer
        'ガス名の読み込み.
    End Function
    Public Overrides Function GasNameWrite(ByVal sensorValue() As String) As Integer
        'ガス名の書き込み 5個並ぶ
    End Function
    'ガスセンサー種類
    Public Overrides Function GasSensorTypeRead() As Integer

    End Function
    Public Overrides Function GasSensorTypeWrite(ByVal sensorValue() As Integer) As Integer

    End Function
    'センサー小数点
    Public Overrides Function GasPointRead() As Integer
        'ガスPointの読み込み.
    End Function
    Public Overrides Function GasPointWrite(ByVal sensorValue() As Integer) As Integer
        'ガスPointの書き込み.
    End Function

    ''' <summary>
    ''' The CAT/ME reads and writes below ignore all their arguments and leave m_CatMeEV,
    ''' m_CatMeH2DA and m_CatMeZeroDA untouched.
    ''' </summary>
    Public Overrides Function CatMeEVRead() As Integer

    End Function

    Public Overrides Function CatMeEVWrite(ByVal CATData As Integer, ByVal MEData As Integer) As Integer

    End Function

    Public Overrides Function CatMeH2DARead() As Integer


    End Function

    Public Overrides Function CatMeH2DAWrite(ByVal CATData As Integer, ByVal MEData As Integer, ByVal H2Data As Integer) As Integer


    End Function

    ' カタゼロ出力値読込み
    Public Overrides Function CatMeZeroDARead() As Integer


    End Function

    ' ME-ZERO出力値読込み
    Public Overrides Function MEZeroSpanRead() As Integer


    End Function

    ' 保存設定
    Public Overrides Function FactorySaveSetWrite() As Integer


    End Function

    ' 初期設定読込
    Public Overrides Function FactoryRestoreWrite() As Integer


    End Function

    ' PIDLow設定
    Public Overrides Function PIDLowRead(ByVal No As Integer) As Integer
    End Function

    ''' <summary>
    ''' Accepts the table number and all ten PID values and ignores them.
    ''' </summary>
    Public Overrides Function PIDLowWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
    End Function
    'PID High
    Public Overrides Function PIDHighRead(ByVal No As Integer) As Integer
        '機能:PID High Read
    End Function

    ''' <summary>
    ''' Ignores its arguments in the same way as PIDLowWrite.
    ''' </summary>
    Public Overrides Function PIDHighWrite(ByVal No As Integer, ByVal Digit As Single, ByVal Point As Integer, ByVal Unit As Integer, ByVal FullScale As Single, ByVal Warn As Single, ByVal Alarm As Single, ByVal Stel As Single, ByVal Twa As Single, ByVal AutoCal As Single, ByVal Factor As Single) As Integer
        '機能:PID High Write
    End Function

    Public Overrides Function MEDispAliveDispRead() As Integer
        '機能:ME Disp Alive Disp Read
    End Function
    Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer
        '機能:ME Disp Alive Disp Write
    End Function
    ''' <summary>
    ''' The last of the empty overrides; like the rest, it leaves m_LogaRemainDisp as it was and
    ''' returns 0.
    ''' </summary>
    Public Overrides Function LogaRemainDispRead() As Integer
        '機能　周囲環境設定のRead

    End Function

#End Region

End Class
