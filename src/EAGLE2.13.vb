' Decodes one binary multi-sensor concentration log held in a byte array into header, readings,
' events and summary values, and writes the summary to a database. SetHeader, SetData and
' SetTrailer share the ByRef cursor st: each reads at st and leaves it past what it consumed, so
' they run in that order, with SetData called once per 4-byte record. SetHeader fills GasBase and
' GasLists, including scale Points, start date and Interval. SetData then uses those values to
' scale readings and to time them through TimeCount. SetTrailer adds averages, extremes and a
' closing date, then issues UPDATE statements on T_LOG_HEAD, and the Clear routines reset this
' shared state between logs.
Imports DockingE2.General
Imports System.Math

Partial Public Class EAGLE2
	Inherits BaseDevice
#Region "Members"
#End Region
	'ï¿½wï¿½bï¿½_ï¿½[ï¿½ï¿½ï¿½Zï¿½bï¿½g
	Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal typ As Integer) As Boolean
		' Reads the header from st and leaves st just past it. The header is a fixed 60-byte
		' block, then 26-byte sensor blocks, an optional 13-byte range block, one skipped byte, a
		' six-byte start date, a lunch-break byte and 6-byte range blocks. Two-byte numbers are
		' big-endian, high byte times 256 plus low byte.
		Dim idx As Integer
		Dim chk As Integer
		Dim ch1 As String
		Dim ch2 As String

		'ï¿½ï¿½ï¿½Mï¿½oï¿½bï¿½tï¿½@ï¿½ï¿½ï¿½ğ‘–ï¿½ï¿½ï¿½ï¿½Lï¿½ï¿½ï¿½ÌƒIï¿½tï¿½Zï¿½bï¿½gï¿½Ü‚ÅˆÚ“ï¿½ï¿½ï¿½ï¿½ï¿½
		GasBase.LogNo = CType(vData(st + 2), Integer) * 256 + vData(st + 3)
		' Text fields that trim to empty are replaced by dashes of the same width (16, 16 and 20),
		' so SerialNo, which later names the sample and the trend folder, is not blank.
		GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
		GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
		GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
		' Interval is a step in seconds; SetData multiplies it by TimeCount and adds it to Dates
		' with DateAdd "s".
		GasBase.Interval = CType(vData(st + 58), Integer) * 256 + vData(st + 59)
		' Bytes at offsets 0, 1, 4 and 37 of the fixed block are not read.
		st += 60
		' Each pass reads one 26-byte sensor block; the tag byte picks slot 0 to 5, and any other
		' tag ends the list without consuming that byte.
		Do While (1)           'ï¿½wï¿½bï¿½_ï¿½[ï¿½ï¿½ï¿½Ì‹Lï¿½ï¿½ï¿½ï¿½ï¿½ÎŒJï¿½ï¿½Ô‚ï¿½
			Select Case CType(vData(st), Byte)
				' Tags &H02 to &H07 and &H42 to &H47 also set Sampling to 0 or 1, which SetTrailer
				' turns into BarHole; &H22 to &H27 leave Sampling unchanged.
				Case &H2, &H3, &H4, &H5, &H6, &H7
					idx = vData(st) - &H2
					Me.GasBase.Sampling = 0
				Case &H42, &H43, &H44, &H45, &H46, &H47
					idx = vData(st) - &H42
					Me.GasBase.Sampling = 1
				Case &H22, &H23, &H24, &H25, &H26, &H27
					idx = vData(st) - &H22
				Case &HA, &HC, &HD, &HE, &HF, &H10, &H11, &H12, _
					 &H13, &H14, &H15, &H16, &H17, &H18, &H19, &H1A, _
					 &H1B, &H1C, &H1D, &H1E, &H1F, &H20, &H21, &H2A, _
					 &H2C, &H2D, &H2E, &H2F, &H30, &H31, &H32, &H33, _
					 &H34, &H35, &H36, &H37, &H38, &H39, &H3A, &H3B, _
					 &H3C, &H3D, &H3E, &H3F, &H40, &H41
					Exit Do
				Case Else
					Exit Do
			End Select
			GasLists(idx).Names = Trim(logStr(vData, st + 1, 10))
			chk = vData(st + 15)
			' The format byte holds the decimal count in its low nibble and a unit code in its
			' high nibble; for &H21, Points is 1 and the code is 2, giving "ppm".
			GasLists(idx).Points = (chk And &H1) + (chk And &H2) + (chk And &H4) + (chk And &H8)
			chk = CInt(IIf((chk And &H10) = &H10, 1, 0)) + _
				  CInt(IIf((chk And &H20) = &H20, 2, 0)) + _
				  CInt(IIf((chk And &H40) = &H40, 4, 0)) + _
				  CInt(IIf((chk And &H80) = &H80, 8, 0))
			Select Case chk
				Case 0
					GasLists(idx).Units = "vol%"
				Case 1
					GasLists(idx).Units = "%LEL"
				Case 2
					GasLists(idx).Units = "ppm"
				Case 3
					GasLists(idx).Units = "ppb"
				Case Else
					GasLists(idx).Units = " "
			End Select

			' Raw counts are divided by 10^Points, so bytes &H03 &HE8 (1000) with Points 1 give a
			' FullScale of 100.
			GasLists(idx).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / (10 ^ (GasLists(idx).Points))
			GasLists(idx).Digit = (vData(st + 13) * 256 + vData(st + 14)) / (10 ^ (GasLists(idx).Points))

			''' ###2.21 change start
			If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
				' A pair of equal marker bytes &HDD, &HFE or &HFF is stored as -121, -118 or -101
				' instead of a scaled value; SetTrailer maps Avr, Max and Min the same way.
				GasLists(idx).Warning = -121
			ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
				GasLists(idx).Warning = -118
			ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
				GasLists(idx).Warning = -101
			Else
				GasLists(idx).Warning = (vData(st + 16) * 256 + vData(st + 17)) / (10 ^ (GasLists(idx).Points))
			End If

			If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
				GasLists(idx).Alarm = -121
			ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
				GasLists(idx).Alarm = -118
			ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
				GasLists(idx).Alarm = -101
			Else
				GasLists(idx).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / (10 ^ (GasLists(idx).Points))
			End If

			If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
				GasLists(idx).Stel = -121
			ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
				GasLists(idx).Stel = -118
			ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
				GasLists(idx).Stel = -101
			Else
				GasLists(idx).Stel = (vData(st + 20) * 256 + vData(st + 21)) / (10 ^ (GasLists(idx).Points))
			End If

			If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
				GasLists(idx).Twa = -121
			ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
				GasLists(idx).Twa = -118
			ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
				GasLists(idx).Twa = -101
			Else
				GasLists(idx).Twa = (vData(st + 22) * 256 + vData(st + 23)) / (10 ^ (GasLists(idx).Points))
			End If


			If Not (vData(st + 24) = &HDD And vData(st + 25) = &HDD) Then
				' Unlike the other thresholds, Ratio goes through code2ppm before scaling, and
				' only the &HDD pair is treated as a marker.
				chk = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
				GasLists(idx).Ratio = chk / (10 ^ (GasLists(idx).Points))
			Else
				GasLists(idx).Ratio = -121
			End If
			''' ###2.21 change end
			GasLists(idx).Enabled = True
			' The 26 bytes are the tag, a 10-character name, full scale, digit, the format byte
			' and five 2-byte thresholds.
			st += 26
		Loop
		'ï¿½ï¿½Eï¿½Bï¿½ï¿½ï¿½h
		If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
			' The optional range block follows tag &H08, &H28 or &H48: six unscaled 2-byte values,
			' each set to -121 when both bytes are &HDD, 13 bytes in all.
			st += 1
			' ''' ###2.21 change start
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.LEL_lo = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.LEL_lo = -121
			End If
			st += 2
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.LEL_hi = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.LEL_hi = -121
			End If
			st += 2
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.ppm_lo = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.ppm_lo = -121
			End If
			st += 2
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.ppm_hi = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.ppm_hi = -121
			End If

			st += 2
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.vol_lo = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.vol_lo = -121
			End If
			st += 2
			If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
				GasBase.vol_hi = CType(vData(st), Integer) * 256 + vData(st + 1)
			Else
				GasBase.vol_hi = -121
			End If
			' ''' ###2.21 change end
			st += 2
		End If
		'ï¿½ï¿½EBï¿½Iï¿½ï¿½ï¿½Â“ï¿½ï¿½ï¿½
		st += 1
		' The first two date bytes are kept as two-digit strings for FolderID, so bytes 3 and 7
		' give "07/03".
		GasBase.Dates = logDate(vData, st)
		ch2 = Right("0" & CStr(vData(st)), 2)
		ch1 = Right("0" & CStr(vData(st + 1)), 2)
		' The date takes six bytes, and the next byte is LunchBreak.
		st += 6
		GasBase.LunchBreak = vData(st)
		st += 1
		'ï¿½xï¿½ï¿½ï¿½Ìï¿½ï¿½
		Do While (1)
			' Range blocks tagged &HA to &HF serve sensors 0 to 5 and use the same nibble format
			' byte, here at offset 5; the first other tag ends the header, and st is left on it.
			Select Case CType(vData(st), Byte)
				Case &HA, &HB, &HC, &HD, &HE, &HF
					idx = vData(st) - &HA
					chk = vData(st + 5)
					GasLists(idx).IR_Hi_Point = (chk And &H1) + (chk And &H2) + (chk And &H4) + (chk And &H8)
					chk = CInt(IIf((chk And &H10) = &H10, 1, 0)) + CInt(IIf((chk And &H20) = &H20, 2, 0)) + CInt(IIf((chk And &H40) = &H40, 4, 0)) + CInt(IIf((chk And &H80) = &H80, 8, 0))
					Select Case chk
						Case 0
							GasLists(idx).IR_Hi_Unit = "vol%"
						Case 1
							GasLists(idx).IR_Hi_Unit = "%LEL"
						Case 2
							GasLists(idx).IR_Hi_Unit = "ppm"
						Case 3
							GasLists(idx).IR_Hi_Unit = "ppb"
						Case Else
							GasLists(idx).IR_Hi_Unit = " "
					End Select
					GasLists(idx).IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / (10 ^ (GasLists(idx).IR_Hi_Point))
					GasLists(idx).IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / (10 ^ (GasLists(idx).IR_Hi_Point))
					st += 6
				Case Else
					Exit Do
			End Select
		Loop

		' typ 1 fixes Dcount at 720 and prefixes "al", while typ 0 prefixes "iv"; day and time
		' from Dates plus the cleaned serial number follow. Other typ values leave Names
		' unchanged, which is empty after ClearHeaderBuffer and makes SetTrailer skip its update.
		If typ = 1 Then
			GasBase.Dcount = 720
			GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
		ElseIf typ = 0 Then   'Interval
			GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
		End If
		If (typ = 0 Or typ = 1) Then

			GasBase.FolderID = ch1 & "/" & ch2
			' The trend folder is the main name of DataLocation plus "_Trend\", the serial number
			' and FolderID passed through SwitchRL, and it is created only when absent.
			If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
				System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) + "_Trend\" & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
			End If
		End If
		Return True
	End Function
	'ï¿½fï¿½[ï¿½^ï¿½ï¿½ï¿½Zï¿½bï¿½g
	Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon, ByVal Tfno As Integer) As Boolean
		' Decodes one 4-byte record at st and advances st by 4 even when an error jumps to ERR_EX,
		' so the caller keeps its place. The result is True only when the record was handled
		' without error or event overflow.
		Dim tmpData As Single
		Dim rtn As Integer
		Dim chk As Integer
		Dim idx As Integer
		Dim ep As Integer
		Dim sp As Integer
		Dim dat As Date
		Dim iCnt As Integer
		Dim sCode As Integer
		'ï¿½|ï¿½Cï¿½ï¿½ï¿½gï¿½Å‚ÌŒvï¿½ï¿½
		chk = (vData(st + 2) And &H1) + (vData(st + 2) And &H2) + (vData(st + 2) And &H4) + (vData(st + 2) And &H8)
		On Error GoTo ERR_EX
		' With the high bit set, the record is a run: byte st+3 is a repeat count, and the same
		' two-byte reading is written that many times, each at the next sample time.
		If vData(st + 2) >= &H80 Then
			iCnt = vData(st + 3)
			For idx = 1 To iCnt
				TimeCount(chk) += 1
				' With Interval 10 and TimeCount rising from 5, three repeats land 60, 70 and 80
				' seconds after Dates.
				dat = DateAdd("s", TimeCount(chk) * GasBase.Interval, GasBase.Dates)
				rtn = isConcentration(vData(st), vData(st + 1))


				' When isConcentration returns 0, the bytes are converted with code2ppm and scaled
				' by the sensor's Points; otherwise its result is stored as the value. PutData
				' receives the one-based sensor number chk+1.
				If rtn = 0 Then
					sCode = g_ClsOther.code2ppm(vData(st) * 256 + vData(st + 1))
					tmpData = sCode / (10 ^ (GasLists(chk).Points))
				Else
					tmpData = rtn
				End If
				''ï¿½Kï¿½Xï¿½f
				PutData(TimeCount(chk), Tfno, chk + 1, tmpData, dat)
			Next
		Else
			' Without the high bit, the record is an event. Bytes st and st+1 are a seconds offset
			' from the sensor's current sample time, and st+3 is the event code. It is added for
			' one sensor or, for index 15, for each named sensor 0 to m_SensorCmdCount-1.
			If chk = 15 Then
				sp = 0
				ep = m_SensorCmdCount - 1
			Else
				sp = chk
				ep = chk
			End If
			For idx = sp To ep
				If Not (GasLists(idx).Names = "") Then
					Dim tmpdate As Long
					tmpdate = vData(st) * 256 + vData(st + 1)
					dat = DateAdd("s", tmpdate + TimeCount(idx) * GasBase.Interval, GasBase.Dates)
					AddEvents(idx, dat, g_ClsOther.CheckToEventValue(vData(st + 3)), GasBase.Dates)
					' Once mEventCount passes the last GasEvents index, the method stops and
					' returns False while st still advances.
					If mEventCount > UBound(GasEvents) Then
						GoTo ERR_EX
					End If
				End If
			Next
		End If
		SetData = True
ERR_EX:
		st += 4
	End Function
	'ï¿½gï¿½ï¿½ï¿½Cï¿½ï¿½ï¿½ï¿½ï¿½Zï¿½bï¿½g
	Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As OleDbCon) As Boolean
		' Skips four bytes, reads 19-byte summary blocks per sensor and a closing date, then
		' writes the summary rows.
		Dim sql As String
		Dim idx As Integer
		st += 4
		Do While (1)
			' Tags &H20 to &H25 and &H60 to &H65 select sensors 0 to 5, and &H26 or &H66 ends the
			' list.
			Select Case CType(vData(st), Byte)
				Case &H20, &H21, &H22, &H23, &H24, &H25
					idx = vData(st) - &H20
				Case &H26
					Exit Do
				Case &H60, &H61, &H62, &H63, &H64, &H65
					idx = vData(st) - &H60
				Case &H66
					Exit Do
			End Select
			If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
				GasLists(idx).Avr = -121
			ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
				GasLists(idx).Avr = -118
			ElseIf vData(st + 1) = &HFF And vData(st + 2) = &HFF Then
				GasLists(idx).Avr = -101
			Else
				' Scaling relies on the Points that SetHeader stored for the same sensor.
				GasLists(idx).Avr = (vData(st + 1) * 256 + vData(st + 2)) / (10 ^ (GasLists(idx).Points))
			End If

			If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
				GasLists(idx).Max = -121
			ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
				GasLists(idx).Max = -118
			ElseIf vData(st + 3) = &HFF And vData(st + 4) = &HFF Then
				GasLists(idx).Max = -101
			Else
				GasLists(idx).Max = (vData(st + 3) * 256 + vData(st + 4)) / (10 ^ (GasLists(idx).Points))
			End If

			' Max and Min are each followed by a six-byte date, and a leading &HDD pair stores
			' 1/1/1900, the empty date ClearHeaderBuffer uses.
			If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
				GasLists(idx).MaxDate = logDate(vData, st + 5)
			Else
				GasLists(idx).MaxDate = #1/1/1900#
			End If

			If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
				GasLists(idx).Min = -121
			ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
				GasLists(idx).Min = -118
			ElseIf vData(st + 11) = &HFF And vData(st + 12) = &HFF Then
				GasLists(idx).Min = -101
			Else
				GasLists(idx).Min = (vData(st + 11) * 256 + vData(st + 12)) / (10 ^ (GasLists(idx).Points))
			End If

			If Not (vData(st + 13) = &HDD And vData(st + 13) = &HDD) Then
				GasLists(idx).MinDate = logDate(vData, st + 13)
			Else
				GasLists(idx).MinDate = #1/1/1900#
			End If

			' The 19 bytes are the tag, the average, the maximum with its date and the minimum
			' with its date.
			st += 19
		Loop
		If GasBase.Sampling = 1 Then
			GasBase.BarHole = True
		End If
		' Skips the end tag byte, then reads the six-byte closing date into Last.
		st += 1
		If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
			GasBase.Last = logDate(vData, st)
		Else
			GasBase.Last = #1/1/1900#
		End If
		st += 6
		'ï¿½ï¿½ï¿½Oï¿½Xï¿½gï¿½Aï¿½bï¿½v
		If GasBase.Names <> "" Then
			' Issues one UPDATE per enabled sensor that CanInsert, matched on ID, serial,
			' one-based sensor number and sample name. SAM_COUNT is the TimeCount that SetData
			' reached plus cntEvent.
			For idx = 1 To Me.m_SensorDataCount
				If (GasLists(idx - 1).Enabled And GasLists(idx - 1).CanInsert) Then
					sql = "UPDATE T_LOG_HEAD SET "
					sql = sql & " SAM_COUNT = " & CStr(TimeCount(idx - 1) + cntEvent)
					sql = sql & ", AVGVAL = " & logOleDB.Val2SqlStr(Me.GasLists(idx - 1).Avr)
					sql = sql & ", MINVAL = " & logOleDB.Val2SqlStr(Me.GasLists(idx - 1).Min)
					sql = sql & ", MAXVAL = " & logOleDB.Val2SqlStr(Me.GasLists(idx - 1).Max)
					sql = sql & ", MINDATE = " & logOleDB.Val2SqlStr(Me.GasLists(idx - 1).MinDate)
					sql = sql & ", MAXDATE = " & logOleDB.Val2SqlStr(Me.GasLists(idx - 1).MaxDate)
					sql = sql & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(Me.GasBase.Last)
					sql = sql & " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
					sql = sql & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(Me.GasBase.SerialNo)
					sql = sql & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(idx)
					sql = sql & " AND SAM_ID = " & logOleDB.Val2SqlStr(Me.GasBase.Names)
					logOleDB.ExecuteSql(sql)
				End If
			Next
		End If
	End Function
	'ï¿½Cï¿½ï¿½ï¿½^ï¿½[ï¿½oï¿½ï¿½ï¿½oï¿½bï¿½tï¿½@ï¿½Ìƒfï¿½[ï¿½^ï¿½œï¿½ï¿½
	Private Sub ClearIntervalBuffer()
		' Resets the header state, then every GasEvents entry to zero codes and the 1/1/1900 date.
		Dim idx As Integer

		ClearHeaderBuffer()

		For idx = 0 To GasEvents.Length - 1
			GasEvents(idx).SeqNo = 0
			GasEvents(idx).BaseDate = #1/1/1900#
			GasEvents(idx).Dates = #1/1/1900#
			GasEvents(idx).Gas1Event = 0
			GasEvents(idx).Gas2Event = 0
			GasEvents(idx).Gas3Event = 0
			GasEvents(idx).Gas4Event = 0
			GasEvents(idx).Gas5Event = 0
			GasEvents(idx).Gas6Event = 0
		Next
	End Sub
	'ï¿½Cï¿½xï¿½ï¿½ï¿½gï¿½pï¿½oï¿½bï¿½tï¿½@ï¿½Ìƒfï¿½[ï¿½^ï¿½ï¿½ï¿½Nï¿½ï¿½ï¿½A
	Private Sub ClearEventBuffer()
		Dim xcount As Integer

		' Resets the data counter and the GasDatas entries.
		mDataCount = 0
		For xcount = 0 To UBound(GasDatas) - 1
			GasDatas(xcount).SeqNo = 0
			GasDatas(xcount).Events = 0
			GasDatas(xcount).GasNo = 0
			GasDatas(xcount).Dates = #1/1/1900#
		Next
	End Sub
	'ï¿½qï¿½Xï¿½gï¿½ï¿½ï¿½ï¿½ï¿½oï¿½bï¿½tï¿½@ï¿½Ìƒfï¿½[ï¿½^ï¿½ï¿½ï¿½Nï¿½ï¿½ï¿½A
	Private Sub ClearHistBuffer()
		Dim xcount As Integer
		Dim idx As Integer

		' Resets mCount and every GasDataHist cell for six gas rows, with SeqNo -1 and -101
		' placeholders; IR_Hi_Unit gets the text "-101".
		mCount = 0
		For xcount = 0 To UBound(GasDataHist) - 1
			For idx = 0 To 5
				GasDataHist(idx, xcount).SeqNo = -1
				GasDataHist(idx, xcount).After = -101
				GasDataHist(idx, xcount).Before = -101
				GasDataHist(idx, xcount).BumpJudge = 0
				GasDataHist(idx, xcount).Digit = 0
				GasDataHist(idx, xcount).FullScale = 0
				GasDataHist(idx, xcount).GasName = ""
				GasDataHist(idx, xcount).unit = ""
				GasDataHist(idx, xcount).Ratio = -101
				GasDataHist(idx, xcount).LunchBreak = -101
				GasDataHist(idx, xcount).IR_Hi_Chg = -101
				GasDataHist(idx, xcount).IR_Hi_FullScale = -101
				GasDataHist(idx, xcount).IR_Hi_Point = -101
				GasDataHist(idx, xcount).IR_Hi_Unit = CStr(-101)

			Next
		Next
	End Sub
	'ï¿½wï¿½bï¿½_ï¿½[ï¿½oï¿½bï¿½tï¿½@ï¿½Ìƒfï¿½[ï¿½^ï¿½ï¿½ï¿½Nï¿½ï¿½ï¿½A
	Private Sub ClearHeaderBuffer()
		Dim idx As Integer

		' Returns GasBase and GasLists to blank text, -101 numbers, 1/1/1900 dates and Enabled
		' False before SetHeader refills them.
		GasBase.LogNo = 0
		GasBase.Names = ""
		GasBase.Dates = #1/1/1900#
		GasBase.Last = #1/1/1900#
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

		For idx = 0 To GasLists.Length - 1
			With GasLists(idx)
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
			' TimeCount restarts at 0 because SetData derives every sample and event time from it.
			TimeCount(idx) = 0
		Next
		' Event counters and the current date restart so that a new log begins from zero.
		cntEvent = 0
		curDate = #1/1/1900#
		mUnitEventCount = 0
		mEventCount = 0
	End Sub


End Class
