' Decodes a downloaded gas-monitor log buffer into the shared GasBase header and the per-sensor
' GasLists entries, records samples and events, and finally updates per-sensor summary rows in the
' T_LOG_HEAD table. Each parser takes the byte buffer and a ByRef cursor st, reads fixed offsets
' from it and leaves st past what it consumed, so the caller runs SetHeader first, then SetData
' for each data or event record, then SetTrailer, passing on the cursor each call leaves.
' SetHeader fills the decimal points, units, digits and flags that SetData and SetTrailer use to
' scale raw codes, and SetData advances the TimeCount counters that SetTrailer writes out as
' sample counts. The two clear routines reset the shared GasEvents and GasDatas arrays.
Imports System.Data.OleDb
Imports DockingE2.General

Partial Public Class GX3R
    Inherits BaseDevice

        ''' <summary>
        ''' Parses the header from st onward: 60 bytes of identity fields, 28-byte sensor blocks, an
        ''' optional range block, the start date, optional upper limits, an optional 20-character
        ''' serial and 6-byte IR blocks, then builds the log name and folder from typ. The
        ''' function's return value doubles as a flag while parsing: it becomes True only when a
        ''' &amp;H42–&amp;H47 sensor header is seen, which decides whether the extra serial is read,
        ''' and it is set True unconditionally at the end.
        ''' </summary>
        Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, _
                                        ByVal logOleDB As OleDbCon, ByVal typ As Integer) As Boolean

            Dim i As Integer
            Dim EventType As Integer
            Dim fno As Integer

            ' Set when any &H02–&H07 sensor header appears; it enables the upper-limit field and
            ' the fixed temperature channel in slot 5.
            Dim falg2 As Boolean = False

            Dim strYMD As String
            Dim strHHMMSS As String

            Dim cntSensor As Integer

            SetHeader = False

            'ログＩＤ
            GasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
            'ユーザＩＤ
            GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            'ステーションID
            GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            'シリアルNO
            GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
            'サンプリング間隔
            GasBase.Interval = vData(st + 58) * 256 + vData(st + 59)

            ' st now points at the first sensor block header.
            st = st + 60
            ' Each pass reads one 28-byte sensor block; the header byte minus its range base gives
            ' the sensor index, e.g. &H44 gives 2, and any byte outside the four ranges ends the
            ' loop with st left on it.
            Do
                Select Case vData(st)
                    Case &H2 To &H7
                        cntSensor = vData(st) - &H2
                        ' Sampling follows whichever of the &H02 or &H42 header kinds was seen
                        ' last; the &H22 and &H32 kinds change neither Sampling nor the flags.
                        GasBase.Sampling = 0
                        falg2 = True

                    Case &H42 To &H47
                        cntSensor = vData(st) - &H42
                        GasBase.Sampling = 1
                        SetHeader = True

                    Case &H22 To &H27
                        cntSensor = vData(st) - &H22

                    Case &H32 To &H37
                        cntSensor = vData(st) - &H32

                    Case Else
                        Exit Do

                End Select

                'IDX,センサー名
                GasLists(cntSensor).Names = Trim(logStr(vData, st + 1, 10))

                ' The low nibble is the decimal point count and the high nibble selects the unit:
                ' byte &H12 gives Points 2 and EventType 1, so "%LEL".
                i = vData(st + 15)
                GasLists(cntSensor).Points = (i And &H1) + (i And &H2) + _
                                             (i And &H4) + (i And &H8)
                EventType = IIf((i And &H10) = &H10, 1, 0) + IIf((i And &H20) = &H20, 2, 0) _
                          + IIf((i And &H40) = &H40, 4, 0) + IIf((i And &H80) = &H80, 8, 0)
                Select Case EventType
                    Case 0
                        GasLists(cntSensor).Units = "vol%"

                    Case 1
                        GasLists(cntSensor).Units = "%LEL"

                    Case 2
                        GasLists(cntSensor).Units = "ppm"

                    Case 3
                        GasLists(cntSensor).Units = "ppb"

                    Case 4
                        GasLists(cntSensor).Units = "%"

                    Case Else
                        GasLists(cntSensor).Units = " "

                End Select
                ' Full scale and digit are raw codes divided by 10^Points; the full scale first
                ' goes through code2ppm, the digit does not, so a converted code of 1000 with
                ' Points 2 gives a full scale of 10.
                fno = (vData(st + 11) * &H100 + vData(st + 12))
                fno = g_ClsOther.code2ppm(fno)
                GasLists(cntSensor).FullScale = CSng(fno / 10 ^ GasLists(cntSensor).Points)
                GasLists(cntSensor).Digit = CSng((vData(st + 13) * &H100 + vData(st + 14)) / 10 ^ GasLists(cntSensor).Points)

                ' The byte pairs 221/221, 254/254 and 255/255 are stored as -121, -118 and -101
                ' instead of a scaled reading; the same mapping is repeated for alarm, STEL, TWA
                ' and the high alarm.
                If vData(st + 16) = 221 And vData(st + 17) = 221 Then
                    GasLists(cntSensor).Warning = -121
                ElseIf vData(st + 16) = 254 And vData(st + 17) = 254 Then
                    GasLists(cntSensor).Warning = -118
                ElseIf vData(st + 16) = 255 And vData(st + 17) = 255 Then
                    GasLists(cntSensor).Warning = -101
                Else
                    fno = CInt(vData(st + 16) * &H100 + vData(st + 17))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).Warning = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                If vData(st + 18) = 221 And vData(st + 19) = 221 Then
                    GasLists(cntSensor).Alarm = -121
                ElseIf vData(st + 18) = 254 And vData(st + 19) = 254 Then
                    GasLists(cntSensor).Alarm = -118
                ElseIf vData(st + 18) = 255 And vData(st + 19) = 255 Then
                    GasLists(cntSensor).Alarm = -101
                Else
                    fno = CInt(vData(st + 18) * &H100 + vData(st + 19))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).Alarm = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                If vData(st + 20) = 221 And vData(st + 21) = 221 Then
                    GasLists(cntSensor).Stel = -121
                ElseIf vData(st + 20) = 254 And vData(st + 21) = 254 Then
                    GasLists(cntSensor).Stel = -118
                ElseIf vData(st + 20) = 255 And vData(st + 21) = 255 Then
                    GasLists(cntSensor).Stel = -101
                Else
                    fno = CInt(vData(st + 20) * &H100 + vData(st + 21))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).Stel = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                If vData(st + 22) = 221 And vData(st + 23) = 221 Then
                    GasLists(cntSensor).Twa = -121
                ElseIf vData(st + 22) = 254 And vData(st + 23) = 254 Then
                    GasLists(cntSensor).Twa = -118
                ElseIf vData(st + 22) = 255 And vData(st + 23) = 255 Then
                    GasLists(cntSensor).Twa = -101
                Else
                    fno = CInt(vData(st + 22) * &H100 + vData(st + 23))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).Twa = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                ' The ratio is decoded only for %LEL sensors; every other unit stores -121
                ' whatever the bytes hold.
                If (vData(st + 24) = 221 And vData(st + 25) = 221) _
                      Or GasLists(cntSensor).Units <> "%LEL" Then
                    GasLists(cntSensor).Ratio = -121

                Else
                    fno = CInt(vData(st + 24) * &H100 + vData(st + 25))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).Ratio = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                If vData(st + 26) = 221 And vData(st + 27) = 221 Then
                    GasLists(cntSensor).AlarmH = -121
                ElseIf vData(st + 26) = 254 And vData(st + 27) = 254 Then
                    GasLists(cntSensor).AlarmH = -118
                ElseIf vData(st + 26) = 255 And vData(st + 27) = 255 Then
                    GasLists(cntSensor).AlarmH = -101
                Else
                    fno = CInt(vData(st + 26) * &H100 + vData(st + 27))
                    fno = g_ClsOther.code2ppm(fno)
                    GasLists(cntSensor).AlarmH = (fno / 10 ^ GasLists(cntSensor).Points)
                End If

                ' Enabled is what the upper-limit read and the trailer's database update check for
                ' this sensor.
                GasLists(cntSensor).Enabled = True

                ' A block is the header, a 10-byte name, two 2-byte scale values, the point/unit
                ' byte and six 2-byte thresholds.
                st = st + 28

            Loop

            ' An optional range block follows when the byte that ended the loop is &H08, &H28 or
            ' &H48: the marker plus six two-byte values, 13 bytes in all, each value stored as
            ' -121 when it is &HDD &HDD.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st = st + 1
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.LEL_lo = -121
                Else
                    GasBase.LEL_lo = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2

                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.LEL_hi = -121
                Else
                    GasBase.LEL_hi = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2

                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.ppm_lo = -121
                Else
                    GasBase.ppm_lo = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2

                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.ppm_hi = -121
                Else
                    GasBase.ppm_hi = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2

                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.vol_lo = -121
                Else
                    GasBase.vol_lo = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2

                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.vol_hi = -121
                Else
                    GasBase.vol_hi = vData(st) * &H100 + vData(st + 1)
                End If
                st = st + 2
            End If

            ' Steps one more byte so st lands on the start date, whether or not the range block
            ' was present.
            st = st + 1

            'ログ開始日時
            GasBase.Dates = logDate(vData, st)

            ' The first two date bytes, zero-padded to two digits, later form FolderID as
            ' second/first, e.g. bytes 24 and 3 give "03/24".
            strYMD = Right("0" & vData(st), 2)
            strHHMMSS = Right("0" & vData(st + 1), 2)

            'ITEM(5)=ISVALID:0
            st = st + 6

            'ITEM(6)=REST_TIME:0
            GasBase.LunchBreak = vData(st)
            st = st + 1

            'ITEM(7)=ALARM_TIME:0
            GasBase.A1H = vData(st)
            st = st + 1

            ' Upper limits are read only for &H02-style logs and only when the first pair is not
            ' &HEE &HEE or &HFF &HFF; each enabled sensor among 0 to 4 then takes its own two
            ' bytes, so disabled sensors consume none.
            If falg2 = True Then
                If (Not ((vData(st) = &HEE And vData(st + 1) = &HEE) _
                    Or (vData(st) = &HFF And vData(st + 1) = &HFF))) Then
                    For cntSensor = 0 To 4
                        If GasLists(cntSensor).Enabled Then
                            fno = (vData(st) * &H100 + vData(st + 1))
                            fno = g_ClsOther.code2ppm(fno)
                            GasLists(cntSensor).Upper_Limit = CSng(fno / 10 ^ GasLists(cntSensor).Points)

                            st = st + 2
                        End If
                    Next cntSensor

                End If
            End If

            ' The 20-character serial is present only when a &H42–&H47 header set the return value
            ' to True during the sensor loop.
            If SetHeader Then
                GasBase.SDMSerialNo = IIf(Trim(logStr(vData, st, 20)) = "", "--------------------", logStr(vData, st, 20))

                st = st + 20
            End If

            ' Trailing 6-byte IR blocks start with &H0A–&H0F, giving sensor indexes 0 to 5, and
            ' use the same point/unit nibble layout as the sensor blocks; the first byte that is
            ' not such a header ends the loop.
            Do
                Select Case vData(st)
                    Case &HA To &HF
                        cntSensor = vData(st) - &HA
                        i = vData(st + 5)
                        With GasLists(cntSensor)
                            .IR_Hi_Point = (i And &H1) + (i And &H2) + (i And &H4) + (i And &H8)
                            EventType = IIf((i And &H10) = &H10, 1, 0) + IIf((i And &H20) = &H20, 2, 0) _
                                          + IIf((i And &H40) = &H40, 4, 0) + IIf((i And &H80) = &H80, 8, 0)
                            Select Case EventType
                                Case 0
                                    .IR_Hi_Unit = "vol%"

                                Case 1
                                    .IR_Hi_Unit = "%LEL"

                                Case 2
                                    .IR_Hi_Unit = "ppm"

                                Case 3
                                    .IR_Hi_Unit = "ppb"

                                Case 4
                                    .IR_Hi_Unit = "%"

                                Case Else
                                    .IR_Hi_Unit = " "

                            End Select
                            ' Unlike the sensor block values these skip code2ppm and are only
                            ' divided by 10^IR_Hi_Point: a raw 1500 with point 1 gives 150.
                            .IR_Hi_FullScale = ((vData(st + 1) * &H100) + (vData(st + 2))) / (10 ^ .IR_Hi_Point)
                            .IR_Hi_Chg = ((vData(st + 3) * &H100) + (vData(st + 4))) / (10 ^ .IR_Hi_Point)
                        End With
                        st = st + 6

                    Case Else
                        Exit Do

                End Select
            Loop

            ' typ picks the prefix; the name is prefix, start date as ddHHmmss, an underscore and
            ' the ValideName form of the serial, so a typ 1 start on day 5 at 14:03:09 gives
            ' "al05140309_" followed by that serial. Only typ 1 sets Dcount, to 720.
            If typ = 1 Then
                GasBase.Dcount = 60 * 12
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & modTrendFile.ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" _
                      & modTrendFile.ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 3 Then
                GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & modTrendFile.ValideName(Trim(GasBase.SerialNo))
                GasBase.FolderID = strHHMMSS & "/" & strYMD
            Else
            End If

            ' For typ 0 and 1 the trend folder, the data location's main file name plus "_Trend",
            ' the serial and the switched FolderID, is created if missing; typ 3 sets FolderID but
            ' creates nothing here.
            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = strHHMMSS & "/" & strYMD
                '測定日フォルダ作成
                If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If
            End If

            ' &H02-style logs get a fixed temperature channel in slot 5 with full scale 70, digit
            ' 0.1 and every threshold and summary value at -121, overwriting whatever a sensor
            ' block put there.
            If falg2 = True Then
                GasLists(5).Names = "Temperature"
                GasLists(5).Points = 1
                GasLists(5).Units = "°C"
                GasLists(5).FullScale = 70
                GasLists(5).Digit = 0.1
                GasLists(5).Warning = -121
                GasLists(5).Alarm = -121
                GasLists(5).Stel = -121
                GasLists(5).Twa = -121
                GasLists(5).AlarmH = -121
                GasLists(5).Enabled = True
                GasLists(5).Avr = -121
                GasLists(5).Max = -121
                GasLists(5).Min = -121
            End If

            SetHeader = True

        End Function

    ''' <summary>
    ''' Decodes one record at st. A status byte of &amp;H80 or more makes it a data record whose
    ''' value repeats vData(st+3) times; below &amp;H80 it is an event for one sensor, or for every
    ''' sensor when the low nibble is 15. It returns False on a runtime error or when the event
    ''' buffer fills, and st advances by 4 in every case, plus 16 for event code -182.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer _
                    , ByVal logOleDB As OleDbCon, ByVal Tfno As Integer) As Boolean

        Dim val As Single
        Dim Evnt As Integer
        Dim fno As Integer

        Dim dat As Long
        Dim bDate As Date

        Dim ch As Integer, ev As Integer
        Dim st2 As Integer

        ' e is the low nibble of the status byte and serves as the sensor index: &H93 gives 3.
        Dim e As Integer = (vData(st + 2) And &H1) + (vData(st + 2) And &H2) + _
                                                (vData(st + 2) And &H4) + (vData(st + 2) And &H8)

        Dim i As Integer
        SetData = False

        On Error GoTo L_999

        If Not (vData(st + 2) < &H80) Then
            ' Each repetition advances that sensor's TimeCount, and the sample time is Dates plus
            ' TimeCount*Interval seconds: with Interval 10 and TimeCount reaching 3 the time is
            ' Dates + 30 s.
            For i = 1 To vData(st + 3)
                TimeCount(e) = TimeCount(e) + 1
                bDate = DateAdd("s", TimeCount(e) * GasBase.Interval, GasBase.Dates)
                ' A nonzero isConcentration result is used as the value unscaled; zero means the
                ' two bytes are converted through code2ppm and divided by 10^Points.
                fno = isConcentration(vData(st), vData(st + 1))
                If fno = 0 Then
                    fno = g_ClsOther.code2ppm(vData(st) * 256 + vData(st + 1))
                    ' For sensors with full scale 100000 the code &H8704 is replaced by full scale
                    ' plus digit before scaling; SetTrailer repeats this rule.
                    If (GasLists(e).FullScale = 100000) And (fno = &H8704) Then
                        fno = CInt(GasLists(e).FullScale + GasLists(e).Digit) 'ent 2015.Sep.02
                    End If
                    val = fno / 10 ^ GasLists(e).Points
                    ' Only status &H95, a data record for sensor 5, negates the value.
                    If vData(st + 2) = &H95 Then
                        val = -1 * val
                    End If
                Else
                    val = fno
                End If
                PutData(TimeCount(e), Tfno, e + 1, val, bDate)

            Next i
        Else
            Evnt = g_ClsOther.CheckToEventValue(vData(st + 3))
            If (e = 15) Then    'all sensors
                ch = 0
                ev = m_SensorCmdCount - 1
            Else
                ch = e          'one sensor
                ev = e          'one sensor
            End If

            For i = ch To ev
                If GasLists(i).Names <> "" Then

                    dat = vData(st) * &H100 + vData(st + 1)
                    ' Offsets above 900 are reduced modulo Interval: 905 with Interval 60 becomes
                    ' 5, so the event time is Dates plus 5 s plus TimeCount*Interval.
                    If dat > 900 Then       'ent 2013.07.09
                        dat = dat Mod GasBase.Interval
                    End If

                    bDate = DateAdd("s", dat + TimeCount(i) * GasBase.Interval, GasBase.Dates)

                    Dim strtmp As String

                    ' Event code -182 carries 16 text bytes after the record, attached to each
                    ' sensor's event; st skips them once after the loop, not once per sensor.
                    If Evnt = -182 Then
                        strtmp = ""
                        For st2 = 1 To 16
                            strtmp = strtmp + Chr(vData(st + 3 + st2))
                        Next st2
                    Else
                        strtmp = ""
                    End If

                    AddEvents(i, bDate, Evnt, GasBase.Dates, strtmp)

                    ' Once GasEvents has filled up, the jump skips SetData = True so the caller
                    ' sees False.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo L_999
                    End If
                End If
            Next i

            If Evnt = -182 Then
                st = st + 16
            End If

        End If
        SetData = True

' Reached on success, overflow or a runtime error alike, so the cursor always moves past the
' four-byte record.
L_999:
        st = st + 4

    End Function

    ''' <summary>
    ''' Skips four bytes, reads 20-byte per-sensor summary blocks until a &amp;H26 or &amp;H66
    ''' header, then the close date, and writes each sensor's average, extremes, their dates, the
    ''' close date and its sample count to that sensor's T_LOG_HEAD row.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, _
                                    ByVal logOleDB As OleDbCon) As Boolean

        Dim sno As Integer
        Dim i As Integer
        Dim f As Integer, t As Integer
        Dim fno As Integer
        Dim sql As String

        SetTrailer = False

        st = st + 4

        Do
            Select Case vData(st)
                ' Both the &H20 and &H60 ranges map to sensor indexes 0 to 5.
                Case &H20 To &H25       '最初は&H20から
                    sno = vData(st) - &H20

                Case &H26
                    GoTo L_999

                Case &H60 To &H65
                    sno = vData(st) - &H60

                Case &H66
                    GoTo L_999

            End Select
            '報告値取得
            If (vData(st + 19) And &H1) Then f = -1 Else f = 1
            If (vData(st + 19) And &H2) Then t = -1 Else t = 1

            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(sno).Avr = -121

            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(sno).Avr = -118

            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then   'GX-2012:FE
                GasLists(sno).Avr = -101

            Else
                fno = CInt(vData(st + 1) * &H100 + vData(st + 2))
                fno = g_ClsOther.code2ppm(fno)

                If (GasLists(sno).FullScale = 100000) And (fno = &H8704) Then
                    fno = CInt(GasLists(sno).FullScale + GasLists(sno).Digit)
                End If
                ' The average is rounded to a multiple of Digit before scaling: a code of 1234
                ' with Digit 5 and Points 0 gives CInt(246.8) = 247, so 1235.
                GasLists(sno).Avr = CInt(fno / GasLists(sno).Digit) * GasLists(sno).Digit / 10 ^ GasLists(sno).Points
            End If

            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(sno).Max = -121

            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(sno).Max = -118

            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then   'GX-2012:FE
                GasLists(sno).Max = -101

            Else
                fno = CInt(vData(st + 3) * &H100 + vData(st + 4))
                fno = g_ClsOther.code2ppm(fno)

                If (GasLists(sno).FullScale = 100000) And (fno = &H8704) Then
                    fno = CInt(GasLists(sno).FullScale + GasLists(sno).Digit)
                End If
                ' Maximum and minimum are scaled like the samples and then signed; the average is
                ' never negated.
                GasLists(sno).Max = (fno / 10 ^ GasLists(sno).Points) * f
            End If

            ' An &HDD &HDD date is stored as a fixed placeholder date instead of being decoded.
            If (Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD)) Then
                GasLists(sno).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(sno).MaxDate = #1/1/1900#
            End If

            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(sno).Min = -121

            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(sno).Min = -118

            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then   'GX-2012:FE
                GasLists(sno).Min = -101

            Else
                fno = CInt(vData(st + 11) * &H100 + vData(st + 12))
                fno = g_ClsOther.code2ppm(fno)

                If (GasLists(sno).FullScale = 100000) And (fno = &H8704) Then
                    fno = CInt(GasLists(sno).FullScale + GasLists(sno).Digit)
                End If
                GasLists(sno).Min = (fno / 10 ^ GasLists(sno).Points) * t

            End If

            If (Not (vData(st + 13) = &HDD And vData(st + 13) = &HDD)) Then
                GasLists(sno).MinDate = logDate(vData, st + 13)
            Else
                GasLists(sno).MinDate = #1/1/1900#
            End If

            ' A block is the header, average, maximum, six-byte max date, minimum, six-byte min
            ' date and the sign byte.
            st = st + 20

        Loop
' st still points at the end marker here; the +1 below steps over it to the close date.
L_999:

        ' Logs whose header set Sampling to 1 are flagged as BarHole.
        If GasBase.Sampling = 1 Then
            GasBase.BarHole = True
        End If

        st = st + 1
        If (Not (vData(st) = &HDD And vData(st + 1) = &HDD)) _
            Then

            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If
        st = st + 6

        ' Rows are updated only when SetHeader built a log name; GasLists is 0-based while
        ' SENSOR_NO is 1-based, and SAM_COUNT is the sensor's TimeCount plus cntEvent.
        If Not GasBase.Names = "" Then
            For i = 1 To m_SensorDataCount
                If (GasLists(i - 1).Enabled And GasLists(i - 1).CanInsert) Then
                    sql = "UPDATE T_LOG_HEAD SET "
                    sql = sql & " SAM_COUNT = " & CStr(TimeCount(i - 1) + cntEvent)
                    sql = sql & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Avr)
                    sql = sql & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Min)
                    sql = sql & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Max)
                    sql = sql & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MinDate)
                    sql = sql & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MaxDate)
                    sql = sql & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    sql = sql & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
                    sql = sql & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    sql = sql & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i)
                    sql = sql & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)

                    logOleDB.ExecuteSql(sql)

                End If
            Next i

        End If

    End Function

    ''' <summary>
    ''' Resets the header through ClearHeaderBuffer, then clears every GasEvents entry to zero event
    ''' values and the placeholder date.
    ''' </summary>
    Private Sub ClearIntervalBuffer()

        Dim i As Integer

        ClearHeaderBuffer()

        For i = 0 To (GasEvents.Length - 1)
            GasEvents(i).SeqNo = 0
            GasEvents(i).BaseDate = #1/1/1900#
            GasEvents(i).Dates = #1/1/1900#
            GasEvents(i).Gas1Event = 0
            GasEvents(i).Gas2Event = 0
            GasEvents(i).Gas3Event = 0
            GasEvents(i).Gas4Event = 0
            GasEvents(i).Gas5Event = 0
            GasEvents(i).Gas6Event = 0

        Next i

    End Sub
    ''' <summary>
    ''' Resets mDataCount and sets the GasDatas entries below UBound(GasDatas) to zero and the
    ''' placeholder date.
    ''' </summary>
    Private Sub ClearEventBuffer()

        Dim i As Integer

        mDataCount = 0

        For i = 0 To (UBound(GasDatas) - 1)
            GasDatas(i).SeqNo = 0
            GasDatas(i).Events = 0
            GasDatas(i).GasNo = 0
            GasDatas(i).Dates = #1/1/1900#
        Next i

    End Sub

End Class
