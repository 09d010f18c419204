' Decodes one gas-detector log from a byte array into the shared GasBase, GasLists, GasEvents and
' TimeCount state, and records per-sensor results in the database. SetHeader reads the fixed
' header and the per-sensor configuration blocks, SetData decodes one 4-byte data or event record
' per call, and SetTrailer reads per-sensor averages, maxima and minima and issues UPDATEs on
' T_LOG_HEAD. Each of the three takes the read offset st by reference and advances it past what it
' consumed, so the next call starts where the previous one stopped. SetData's timestamps rely on
' GasBase.Dates, Interval and sensor Points set by SetHeader. The Clear routines reset these
' buffers to sentinel values such as -101 and 1/1/1900.
Option Strict Off
Option Explicit On

Imports System.data.oledb
Partial Public Class GX2012
	Inherits BaseDevice
	
    ''' <summary>
    ''' Returns True when the header parsed, False on any exception. On return, st points just past
    ''' the header. typ picks the log name prefix and decides whether a trend folder is created.
    ''' </summary>
    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal typ As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim ppm As Integer
        Dim tDate As String
        Dim tTime As String
        Dim sqlstr As String
        Try
            ' Two-byte fields are big-endian: bytes 01 2C give 1*256+44 = 300.
            GasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
            ' A field that trims to empty is replaced by dashes of the same width (16 here, 20 for
            ' the serial number).
            GasBase.UserID = CStr(IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16)))
            GasBase.StationID = CStr(IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16)))
            GasBase.SerialNo = CStr(IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20)))
            GasBase.Interval = vData(st + 58) * 256 + vData(st + 59)
            ' The fixed part of the header is 60 bytes; sensor configuration blocks start here.
            st = st + 60
            ' Each pass reads one 26-byte sensor block. The tag byte's family gives the sensor
            ' index 0 to 5 as an offset from its base. Tags 08, 28 and 48 end the list, and so
            ' does any unlisted byte.
            Do While True
                Select Case vData(st)
                    ' Only the 02 and 42 families touch Sampling (0 and 1). The 22 and 32 families
                    ' leave it unchanged.
                    Case &H2, &H3, &H4, &H5, &H6, &H7
                        i = vData(st) - &H2
                        GasBase.Sampling = 0
                    Case &H8
                        Exit Do
                    Case &H42, &H43, &H44, &H45, &H46, &H47
                        i = vData(st) - &H42
                        GasBase.Sampling = 1
                    Case &H48
                        Exit Do
                    Case &H22, &H23, &H24, &H25, &H26, &H27
                        i = vData(st) - &H22

                    Case &H28
                        Exit Do
                    Case &H32, &H33, &H34, &H35, &H36, &H37
                        i = vData(st) - &H32

                    Case Else
                        Exit Do
                End Select

                GasLists(i).Names = Trim(logStr(vData, st + 1, 10))
                j = vData(st + 15)
                ' The low nibble of the format byte is the number of decimal places (the sum
                ' equals j And &HF). For j = &H21 this gives Points = 1 and a unit code of 2,
                ' which is ppm.
                GasLists(i).Points = (j And &H1) + (j And &H2) + (j And &H4) + (j And &H8)
                ' Moves the high nibble down to 0..15 as the unit code; codes above 3 give a blank
                ' unit.
                j = CInt(IIf((j And &H10) = &H10, 1, 0) + IIf((j And &H20) = &H20, 2, 0) + IIf((j And &H40) = &H40, 4, 0) + IIf((j And &H80) = &H80, 8, 0))

                Select Case j
                    Case 0
                        GasLists(i).Units = "vol%"
                    Case 1
                        GasLists(i).Units = "%LEL"
                    Case 2
                        GasLists(i).Units = "ppm"
                    Case 3
                        GasLists(i).Units = "ppb"
                    Case Else
                        GasLists(i).Units = " "
                End Select
                ' Scaled by the decimal places: bytes 03 E8 = 1000 with Points 1 give 100.0.
                GasLists(i).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(i).Points
                GasLists(i).Digit = (vData(st + 13) * 256 + vData(st + 14)) / 10 ^ GasLists(i).Points
                ' The byte pairs DD DD, FE FE and FF FF are stored as the fixed codes -121, -118
                ' and -101 instead of being scaled. The same rule applies to Alarm, Stel and Twa.
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    GasLists(i).Warning = -121
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    GasLists(i).Warning = -118
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    GasLists(i).Warning = -101
                Else
                    GasLists(i).Warning = (vData(st + 16) * 256 + vData(st + 17)) / 10 ^ GasLists(i).Points
                End If

                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    GasLists(i).Alarm = -121
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    GasLists(i).Alarm = -118
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    GasLists(i).Alarm = -101
                Else
                    GasLists(i).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / 10 ^ GasLists(i).Points
                End If

                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    GasLists(i).Stel = -121
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    GasLists(i).Stel = -118
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    GasLists(i).Stel = -101
                Else
                    GasLists(i).Stel = (vData(st + 20) * 256 + vData(st + 21)) / 10 ^ GasLists(i).Points
                End If

                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    GasLists(i).Twa = -121
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    GasLists(i).Twa = -118
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    GasLists(i).Twa = -101
                Else
                    GasLists(i).Twa = (vData(st + 22) * 256 + vData(st + 23)) / 10 ^ GasLists(i).Points
                End If

                ' Ratio is decoded through code2ppm only for %LEL sensors; every other unit gets
                ' -121.
                If vData(st + 24) = &HDD And vData(st + 25) = &HDD Then
                    GasLists(i).Ratio = -121
                ElseIf GasLists(i).Units = "%LEL" Then
                    ppm = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
                    GasLists(i).Ratio = ppm / 10 ^ GasLists(i).Points
                Else
                    GasLists(i).Ratio = -121
                End If

                ' Marks the sensor as present; SetTrailer only updates rows for enabled sensors.
                GasLists(i).Enabled = True
                st = st + 26
            Loop

            ' The six two-byte range values follow only when the list ended on 08, 28 or 48. After
            ' any other byte, st stays on that byte.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st = st + 1
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.LEL_lo = -121
                Else
                    GasBase.LEL_lo = vData(st) * 256 + vData(st + 1)
                End If
                st = st + 2
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.LEL_hi = -121
                Else
                    GasBase.LEL_hi = vData(st) * 256 + vData(st + 1)
                End If

                st = st + 2
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.ppm_lo = -121
                Else
                    GasBase.ppm_lo = vData(st) * 256 + vData(st + 1)
                End If

                st = st + 2
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.ppm_hi = -121
                Else
                    GasBase.ppm_hi = vData(st) * 256 + vData(st + 1)
                End If

                st = st + 2
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.vol_lo = -121
                Else
                    GasBase.vol_lo = vData(st) * 256 + vData(st + 1)
                End If

                st = st + 2
                If vData(st) = &HDD And vData(st + 1) = &HDD Then
                    GasBase.vol_hi = -121
                Else
                    GasBase.vol_hi = vData(st) * 256 + vData(st + 1)
                End If
                st = st + 2
            End If

            ' Steps over one byte, either the byte after the range values or the unrecognised tag
            ' byte, to reach the start date.
            st = st + 1
            GasBase.Dates = logDate(vData, st)

            ' Both values are the first two bytes of the date, each padded to two digits (5
            ' becomes "05"). They are later joined as tDate/tTime to form FolderID.
            tTime = Right("0" & vData(st), 2)
            tDate = Right("0" & vData(st + 1), 2)


            ' The date occupies 6 bytes and is followed by the one-byte LunchBreak value.
            st = st + 6
            GasBase.LunchBreak = vData(st)
            st = st + 1

            ' Optional 6-byte blocks tagged 0A to 0F carry the second-range settings for sensors 0
            ' to 5. The first other byte ends the loop without being consumed.
            Do While True
                Select Case vData(st)
                    Case &HA, &HB, &HC, &HD, &HE, &HF
                        i = vData(st) - &HA
                        With GasLists(i)
                            j = vData(st + 5)
                            ' Uses the same nibble split as the main format byte: low nibble for
                            ' the decimal places, high nibble for the unit code.
                            .IR_Hi_Point = (j And &H1) + (j And &H2) + (j And &H4) + (j And &H8)
                            j = CInt(IIf((j And &H10) = &H10, 1, 0) + IIf((j And &H20) = &H20, 2, 0) + IIf((j And &H40) = &H40, 4, 0) + IIf((j And &H80) = &H80, 8, 0))

                            Select Case j
                                Case 0
                                    .IR_Hi_Unit = "vol%"
                                Case 1
                                    .IR_Hi_Unit = "%LEL"
                                Case 2
                                    .IR_Hi_Unit = "ppm"
                                Case 3
                                    .IR_Hi_Unit = "ppb"
                                Case Else
                                    .IR_Hi_Unit = " "
                            End Select

                            .IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / 10 ^ .IR_Hi_Point
                            .IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / 10 ^ .IR_Hi_Point

                        End With
                        st = st + 6
                    Case Else
                        Exit Do
                End Select
            Loop

            ' The name is a prefix, the start time as ddHHmmss, and the cleaned serial number. typ
            ' 1 gives "al" and fixes Dcount at 720, typ 0 gives "iv", typ 3 gives "ss" or "lk"
            ' depending on LunchBreak. Any other typ leaves Names as it was.
            If typ = 1 Then
                GasBase.Dcount = 720
                GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
            ElseIf typ = 3 Then
                If CInt(GasBase.LunchBreak) < 2 Then
                    GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = tDate & "/" & tTime
                Else
                    GasBase.Names = "lk" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
                    GasBase.FolderID = tDate & "/" & tTime
                End If
            End If

            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = tDate & "/" & tTime
                ' The trend folder path is the main data file name plus "_Trend", then the serial
                ' number, then FolderID after SwitchRL. It is created only when missing.
                If Not (System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))) Then
                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If
            End If

            SetHeader = True
        Catch ex As Exception
            ' Any failure, including reading past the end of vData, lands here. By then st and the
            ' shared state may be partly updated.
            SetHeader = False
        End Try
    End Function

    ''' <summary>
    ''' Each record is 4 bytes. Byte 2's high bit set means a run of interval samples; clear means
    ''' an event. Its low nibble is the sensor index. Returns True on success, and st always moves
    ''' on by at least 4.
    ''' </summary>
    Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon, ByVal Tfno As Integer) As Boolean
        'Intervalデータを数える
        'Sensor no
        Dim Sensor As Integer = CInt((vData(st + 2) And &H1) + (vData(st + 2) And &H2) + (vData(st + 2) And &H4) + (vData(st + 2) And &H8))
		Dim i, j, k, cnt As Integer
        Dim tmp0 As Single
        Dim tmp1 As Long
        Dim curDate As Date
        Dim temp_cnt As Integer
        Dim isConcen As Integer
        Dim ppm As Integer
        Dim msg As String

        SetData = False
        On Error GoTo Exit_SetData

        ' For data records, byte 3 is the repeat count and bytes 0 to 1 hold the encoded reading
        ' shared by every repeat.
        If Not vData(st + 2) < &H80 Then
            For i = 1 To vData(st + 3) 'run count
                TimeCount(Sensor) = TimeCount(Sensor) + 1
                ' Each sample advances that sensor's counter and is stamped at start plus
                ' count*Interval seconds: with Interval 10 the third sample lands 30 seconds after
                ' GasBase.Dates.
                curDate = DateAdd("s", TimeCount(Sensor) * GasBase.Interval, GasBase.Dates)
                'ガス濃度の場合
                isConcen = isConcentration(vData(st), vData(st + 1))
                ' isConcentration returns 0 for an ordinary reading, which is then converted
                ' through code2ppm and scaled by the sensor's decimal places. Any other return
                ' value is stored as the value itself.
                If isConcen = 0 Then
                    ppm = g_ClsOther.code2ppm((vData(st) * 256) + vData(st + 1))
                    tmp0 = ppm / 10 ^ GasLists(Sensor).Points
                Else
                    tmp0 = isConcen
                End If


                ' Sensor numbers passed to PutData are 1-based.
                PutData(TimeCount(Sensor), Tfno, Sensor + 1, tmp0, curDate)
            Next
        Else
            'イベント発生の場合

            temp_cnt = g_ClsOther.CheckToEventValue(CStr(vData(st + 3)))

            ' Sensor nibble 15 applies the event to every sensor slot from 0 to
            ' m_SensorCmdCount-1.
            If Sensor = 15 Then
                i = 0
                j = m_SensorCmdCount - 1
            Else
                i = Sensor
                j = Sensor
            End If
            For k = i To j
                ' Sensors never named in the header are skipped.
                If GasLists(k).Names <> "" Then
                    ' For events, bytes 0 to 1 are a seconds offset added after the sensor's last
                    ' sample time.
                    tmp1 = CLng(vData(st) * 256&) + vData(st + 1)
                    curDate = DateAdd("s", tmp1 + (TimeCount(k) * GasBase.Interval), GasBase.Dates)
                    ' Event code -182 carries 16 bytes of text right after the record, read here
                    ' as characters.
                    If temp_cnt = -182 Then
                        msg = ""
                        For i = 1 To 16
                            msg = msg & Chr(vData(st + 3 + i))
                        Next
                    Else
                        msg = ""
                    End If
                    AddEvents(k, curDate, temp_cnt, GasBase.Dates, msg)

                    ' Once the event buffer is full, control leaves through the exit label. The
                    ' result stays False, later sensors are skipped, and the 16-byte skip below is
                    ' not applied.
                    If mEventCount > UBound(GasEvents) Then
                        GoTo Exit_SetData
                    End If
                End If
            Next

            ' The text follows the record once, so it is skipped once even when it was copied for
            ' several sensors.
            If temp_cnt = -182 Then
                st = st + 16
            End If
        End If

        SetData = True

' Reached on success, on any runtime error, and on a full event buffer, so the 4-byte record is
' always consumed.
Exit_SetData:
        st = st + 4
    End Function

    ''' <summary>
    ''' Skips a 4-byte lead-in, then reads 19-byte summary blocks until tag 26 or 66. It finishes by
    ''' writing the summaries to the database for each enabled sensor.
    ''' </summary>
    Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As DockingE2.General.OleDbCon) As Boolean
        Dim i, j, k, bitctr As Integer
        Dim tmp0, tmp1 As Single
        Dim tmp2 As Date
        Dim sqlstr As String
        Dim Ltemp As Integer

        st = st + 4
        Do While True
            Select Case vData(st)
                Case &H20, &H21, &H22, &H23, &H24, &H25
                    ' Tags 20 to 25 and 60 to 65 both map to sensor indexes 0 to 5.
                    i = vData(st) - &H20
                Case &H26
                    Exit Do
                Case &H60, &H61, &H62, &H63, &H64, &H65
                    i = vData(st) - &H60
                Case &H66
                    Exit Do
            End Select
            ' Values use the same DD/FE/FF marker codes and decimal scaling as the header
            ' thresholds.
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(i).Avr = -121
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(i).Avr = -118
            ElseIf vData(st + 1) = &HFF And vData(st + 2) = &HFF Then
                GasLists(i).Avr = -101
            Else
                GasLists(i).Avr = (vData(st + 1) * 256 + vData(st + 2)) / 10 ^ GasLists(i).Points
            End If
            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(i).Max = -121
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(i).Max = -118
            ElseIf vData(st + 3) = &HFF And vData(st + 4) = &HFF Then
                GasLists(i).Max = -101
            Else
                GasLists(i).Max = (vData(st + 3) * 256 + vData(st + 4)) / 10 ^ GasLists(i).Points
            End If
            ' The 6-byte time of the maximum starts at offset 5. A leading DD DD gives 1/1/1900.
            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                GasLists(i).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(i).MaxDate = #1/1/1900#
            End If

            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(i).Min = -121
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(i).Min = -118
            ElseIf vData(st + 11) = &HFF And vData(st + 12) = &HFF Then
                GasLists(i).Min = -101
            Else
                GasLists(i).Min = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(i).Points
            End If
            ' The minimum's time starts at offset 13, after the 2-byte minimum at offset 11.
            If Not (vData(st + 13) = &HDD And vData(st + 13) = &HDD) Then
                GasLists(i).MinDate = logDate(vData, st + 13)
            Else
                GasLists(i).MinDate = #1/1/1900#
            End If
            st = st + 19
        Loop

        ' Sampling is 1 only when the header contained a 42 to 47 sensor tag.
        If GasBase.Sampling = 1 Then
            GasBase.BarHole = True
        End If
        ' Steps over the end tag, then reads the 6-byte closing date.
        st = st + 1
        If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1/1/1900#
        End If

        st = st + 6

        'ログファイルが存在しない場合以外
        If Not GasBase.Names = "" Then
            ' Sensor numbers in the table are 1-based while GasLists is 0-based, so i-1 indexes
            ' the arrays.
            For i = 1 To m_SensorDataCount
                'Intervalのアップデート
                If CBool(GasLists(i - 1).Enabled And GasLists(i - 1).CanInsert) Then
                    sqlstr = "UPDATE T_LOG_HEAD SET "
                    ' The sample count written is this sensor's interval counter plus cntEvent.
                    sqlstr = sqlstr & " SAM_COUNT = " & CStr(TimeCount(i - 1) + cntEvent)
                    sqlstr = sqlstr & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Avr)
                    sqlstr = sqlstr & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Min)
                    sqlstr = sqlstr & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Max)
                    sqlstr = sqlstr & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MinDate)
                    sqlstr = sqlstr & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MaxDate)
                    sqlstr = sqlstr & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    ' The row is matched on device ID, serial number, sensor number and the log
                    ' name built in SetHeader.
                    sqlstr = sqlstr & " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
                    sqlstr = sqlstr & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    sqlstr = sqlstr & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i)
                    sqlstr = sqlstr & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                    logOleDB.ExecuteSql(sqlstr)
                End If
            Next
        End If

    End Function

	'Interval buffer
	Private Sub ClearIntervalBuffer()
		Dim i As Integer
		
		'Clear header buffer
		Call ClearHeaderBuffer()
		
		'Interval buffer
		For i = 0 To UBound(GasEvents)
			' Clears every event slot's sequence number, dates and the six per-gas event values,
			' after the header reset above.
			GasEvents(i).SeqNo = 0
			GasEvents(i).BaseDate = #1/1/1900#
			GasEvents(i).Dates = #1/1/1900#
			GasEvents(i).Gas1Event = 0
			GasEvents(i).Gas2Event = 0
			GasEvents(i).Gas3Event = 0
			GasEvents(i).Gas4Event = 0
            GasEvents(i).Gas5Event = 0
            GasEvents(i).Gas6Event = 0
		Next 
		
		
	End Sub
	Private Sub ClearSnapBuffer()
		Dim i As Integer
		
		'Snap buffer
		For i = 0 To UBound(GasDatasSnap)
            ' Zeroes each snapshot entry's sequence, value and event fields.
            GasDatasSnap(i).SeqNo = 0
            GasDatasSnap(i).Values = 0
            GasDatasSnap(i).Events = 0
		Next 
	End Sub
	Private Sub ClearEventBuffer()
		Dim i As Integer
		
		'Event buffer
		mDataCount = 0
		For i = 0 To UBound(GasDatas) - 1
			GasDatas(i).SeqNo = 0
			GasDatas(i).Events = 0
			GasDatas(i).GasNo = 0
			GasDatas(i).Dates = #1/1/1900#
		Next 
	End Sub
    Private Sub ClearHistBuffer()
        Dim i, j As Integer

        'History buffer
        mCount = 0
        ' History is laid out as GasDataHist(gas, entry), with six gas slots per entry. Sequence
        ' numbers are set to -1, and readings and settings are set to -101.
        For i = 0 To UBound(GasDataHist) - 1
            For j = 0 To 5
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).After = -101
                GasDataHist(j, i).Before = -101
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Digit = 0
                GasDataHist(j, i).FullScale = 0
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = -101
                GasDataHist(j, i).LunchBreak = -101
                GasDataHist(j, i).IR_Hi_Chg = -101
                GasDataHist(j, i).IR_Hi_FullScale = -101
                GasDataHist(j, i).IR_Hi_Point = -101
                GasDataHist(j, i).IR_Hi_Unit = -101
            Next
        Next

    End Sub
	Private Sub ClearHeaderBuffer()
		Dim i As Integer
        'Header
        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        ' ChkNulls builds the blank identifier strings at the widths used by the header: 20 for
        ' the serial number and 16 for the station and user IDs.
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
		GasBase.FolderID = ""
		GasBase.Interval = 0
		GasBase.Sampling = 0
		GasBase.BarHole = False
		GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0
		
        ' Every sensor slot returns to -101 values, 1/1/1900 dates and disabled, so slots missing
        ' from the next header stay disabled.
        For i = 0 To UBound(GasLists)
            With GasLists(i)
                .Names = ""
                .FullScale = -101
                .Digit = -101
                .Points = -101
                .Units = ""
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False
                .Warning = -101
                .Alarm = -101
                .Stel = -101
                .Twa = -101
                .Ratio = -101
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With
            ' Per-sensor sample counters restart, since SetData timestamps are derived from them.
            TimeCount(i) = 0
        Next i
        ' Event counters are cleared so the next log starts with an empty event buffer.
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub

End Class
