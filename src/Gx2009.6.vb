' Parses one binary log download into the shared GasBase header, the per-sensor GasLists entries,
' sample points and events, and a closing summary that is written to T_LOG_HEAD. SetHeader,
' SetData and SetTrailer each read vData at the ByRef cursor st and leave it just past what they
' consumed, so they must be called in stream order. Multi-byte numbers are big-endian pairs
' divided by 10 to the sensor's Points. A pair of equal bytes 221, 254 or 255 is stored as -121,
' -118 or -101 instead of a value. The per-sensor TimeCount built up by SetData drives later event
' times and the sample count written by SetTrailer, and the Clear routines reset this shared state
' before a new log.
Option Strict Off
Option Explicit On

Imports System.IO
Partial Public Class GX2009
	Inherits BaseDevice

	''' <summary>
	''' Reads the header at st: log number, ID strings, interval, then 26-byte sensor records, an
	''' optional limit block, the start date, and 6-byte secondary range records. Blank ID strings
	''' become dashes of the same width. It builds Names and, for typ 0 and 1, creates the trend
	''' folder. On return st points just past the last secondary record.
	''' </summary>
	Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal typ As Integer) As Boolean

		Dim aa As Integer, bb As Integer, cc As String, dd As String
		Dim iA As Integer
		Dim uB As Integer
		Dim iFul As Integer, ss() As String, sS2() As String
		' Big-endian 16-bit value: bytes 0x01,0x2C give 1*256+44 = 300.
		GasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)

		GasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
		GasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
		GasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
		GasBase.Interval = vData(st + 58) * 256 + vData(st + 59)
		st = st + 60

		'--- get Each sensor and type
		Do
			' The tag's low digit selects the GasLists slot, so 0x44 gives slot 2. Only the 2–7
			' and 0x42–0x47 forms set Sampling; the other two ranges leave the earlier value. Any
			' other tag ends the sensor list without being consumed.
			Select Case vData(st)
				Case 2 To 7 ' R Phase 1.....
					uB = vData(st) - 2
					GasBase.Sampling = 0
				Case &H42 To &H47
					uB = vData(st) - &H42
					GasBase.Sampling = 1
				Case &H22 To &H27
					uB = vData(st) - &H22
				Case &H32 To &H37
					uB = vData(st) - &H32
				Case Else
					Exit Do
			End Select

			With GasLists(uB)
				.Names = Trim(logStr(vData, st + 1, 10))
				bb = vData(st + 15)
				' The low nibble of byte 15 is the number of decimal places, and the high nibble,
				' rebuilt bit by bit on the next line, is the unit code. For 0x21, Points is 1 and
				' unit code 2 gives ppm.
				.Points = (bb And 1) + (bb And 2) + (bb And 4) + (bb And 8)
				bb = IIf((bb And 16&) = 16, 1, 0) + IIf((bb And 32) = 32, 2, 0) + IIf((bb And 64) = 64, 4, 0) + IIf((bb And 128) = 128, 8, 0)
				Select Case bb
					Case 0
						.Units = "vol%"
					Case 1
						.Units = "%LEL"
					Case 2
						.Units = "ppm"
					Case 3
						.Units = "ppb"
					Case Else
						.Units = " "
				End Select

				' Example: bytes 0x03,0xE8 = 1000 with Points 1 give a full scale of 100.0.
				.FullScale = (vData(st + 11) * 256& + vData(st + 12)) / (10 ^ CDbl(.Points))
				.Digit = (vData(st + 13) * 256& + vData(st + 14)) / (10 ^ CDbl(.Points))
				' Both bytes 221, both 254 or both 255 store the fixed codes -121, -118 or -101
				' instead of a scaled limit. Alarm, Stel and Twa below use the same test.
				If vData(st + 16) = 221 And vData(st + 17) = 221 Then
					.Warning = -121
				ElseIf vData(st + 16) = 254 And vData(st + 17) = 254 Then
					.Warning = -118
				ElseIf vData(st + 16) = 255 And vData(st + 17) = 255 Then
					.Warning = -101
				Else
					.Warning = (vData(st + 16) * 256& + vData(st + 17)) / (10 ^ CDbl(.Points))
				End If
				If vData(st + 18) = 221 And vData(st + 19) = 221 Then
					.Alarm = -121
				ElseIf vData(st + 18) = 254 And vData(st + 19) = 254 Then
					.Alarm = -118
				ElseIf vData(st + 18) = 255 And vData(st + 19) = 255 Then
					.Alarm = -101
				Else
					.Alarm = (vData(st + 18) * 256 + vData(st + 19)) / (10 ^ CDbl(.Points))
				End If
				If vData(st + 20) = 221 And vData(st + 21) = 221 Then
					.Stel = -121
				ElseIf vData(st + 20) = 254 And vData(st + 21) = 254 Then
					.Stel = -118
				ElseIf vData(st + 20) = 255 And vData(st + 21) = 255 Then
					.Stel = -101
				Else
					.Stel = (vData(st + 20) * 256& + vData(st + 21)) / (10 ^ CDbl(.Points))
				End If
				If vData(st + 22) = 221 And vData(st + 23) = 221 Then
					.Twa = -121
				ElseIf vData(st + 22) = 254 And vData(st + 23) = 254 Then
					.Twa = -118
				ElseIf vData(st + 22) = 255 And vData(st + 23) = 255 Then
					.Twa = -101
				Else
					.Twa = (vData(st + 22) * 256 + vData(st + 23)) / (10 ^ CDbl(.Points))
				End If

				' Ratio reads .Units assigned above, so that assignment must come first. Only %LEL
				' sensors without the 221 pair get a converted ratio; every other sensor gets
				' -121.
				If vData(st + 24) = 221 And vData(st + 25) = 221 OrElse .Units <> "%LEL" Then
					aa = 0
				Else
					aa = 1
				End If
				If aa <> 0 Then
					iA = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
					.Ratio = (iA) / (10 ^ CDbl(.Points))
				Else
					.Ratio = -121
				End If

				' Only sensors present in this header become enabled. ClearHeaderBuffer disables
				' all of them, and SetTrailer updates only enabled ones.
				.Enabled = True

			End With
			st = st + 26
		Loop

		' Tags 0x08, 0x28 or 0x48 introduce six 16-bit limits. Unlike the sensor values, these are
		' stored raw and are not divided by Points.
		If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
			st = st + 1
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.LEL_lo = -121
			Else 'it's in LEL mode
				GasBase.LEL_lo = vData(st) * 256& + vData(st + 1)
			End If
			st = st + 2
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.LEL_hi = -121
			Else
				GasBase.LEL_hi = vData(st) * 256& + vData(st + 1)
			End If
			st = st + 2
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.ppm_lo = -121
			Else 'it's in ppm mode
				GasBase.ppm_lo = vData(st) * 256& + vData(st + 1)
			End If
			st = st + 2
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.ppm_hi = -121
			Else 'it's in ppm mode
				GasBase.ppm_hi = vData(st) * 256& + vData(st + 1)
			End If
			st = st + 2
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.vol_lo = -121
			Else
				GasBase.vol_lo = vData(st) * 256 + vData(st + 1)
			End If
			st = st + 2
			If vData(st) = 221 And vData(st + 1) = 221 Then
				GasBase.vol_hi = -121
			Else
				GasBase.vol_hi = vData(st) * 256 + vData(st + 1)
			End If
			st = st + 2
		End If
		st = st + 1 'skip &HFF
		GasBase.Dates = logDate(vData, st)       'YY MM DD HH MM SS
		' cc and dd are the first two date bytes padded to two digits, so 9 becomes "09". FolderID
		' is built as dd/cc.
		cc = Right("0" & vData(st), 2)
		dd = Right("0" & vData(st + 1), 2)

		st = st + 6

		GasBase.LunchBreak = vData(st)

		st = st + 1
		'All Sensors
		Do While vData(st) >= 10 And vData(st) <= 15 ' R Phase 1.....
			Select Case vData(st)
				Case 10 To 15
					bb = vData(st) - 10
					With GasLists(bb)
						iFul = vData(st + 5)
						.IR_Hi_Point = (iFul And 1) + (iFul And 2) + (iFul And 4) + (iFul And 8)
						iFul = IIf((iFul And 16&) = 16, 1, 0) + IIf((iFul And 32) = 32, 2, 0) + IIf((iFul And 64) = 64, 4, 0) + IIf((iFul And 128) = 128, 8, 0)
						Select Case iFul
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

						.IR_Hi_FullScale = (vData(st + 1) * 256& + vData(st + 2)) / (10 ^ CDbl(.IR_Hi_Point))
						.IR_Hi_Chg = (vData(st + 3) * 256& + vData(st + 4)) / (10 ^ CDbl(.IR_Hi_Point))

					End With
					st = st + 6

				Case Else
					Exit Do
			End Select

		Loop

		' The name prefix depends on typ. For example, a start of day 5 at 14:03:07 gives
		' "al05140307_" followed by the serial passed through ValideName. Other typ values leave
		' Names as it was, and SetTrailer writes nothing while Names is empty.
		If typ = 1 Then
			GasBase.Dcount = 720
			GasBase.Names = "al" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
		ElseIf typ = 0 Then
			GasBase.Names = "iv" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
		ElseIf typ = 3 Then
			GasBase.Names = "ss" & Format(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(GasBase.SerialNo))
			GasBase.FolderID = dd & "/" & cc
		Else
		End If
		If typ = 0 Or typ = 1 Then

			GasBase.FolderID = dd & "/" & cc
			' The path is the main data file name + "_Trend\" + serial + "\" + SwitchRL of
			' FolderID. It is created only when it is missing, and only for typ 0 and 1.
			sS2 = New String(4) {}

			sS2(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
			sS2(1) = "_Trend\"
			sS2(2) = ValideName(Trim(GasBase.SerialNo))
			sS2(3) = "\"
			sS2(4) = g_ClsOther.SwitchRL(GasBase.FolderID)


			If Not Directory.Exists(String.Concat(sS2)) Then
				ss = New String(4) {}

				ss(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
				ss(1) = "_Trend\"
				ss(2) = ValideName(Trim(GasBase.SerialNo))
				ss(3) = "\"
				ss(4) = g_ClsOther.SwitchRL(GasBase.FolderID)
				Directory.CreateDirectory(String.Concat(ss))

			End If

		End If

		' The only return is True; input shorter than the layout expects raises an index exception
		' instead.
		Return True

	End Function

	''' <summary>
	''' Handles one 4-byte record at st. If bit 7 of the third byte is clear, the record is a run of
	''' samples for the channel in that byte's low nibble, and the fourth byte gives how many
	''' intervals share the value in the first two bytes. Otherwise the record is an event. On any
	''' error, or when the event buffer fills, the function returns False, but st still advances by
	''' 4.
	''' </summary>
	Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer) As Boolean

		Dim aData As Single
		Dim uB As Integer, iRad As Integer, c As Integer
		Dim mCh As Integer
		Dim iInt As Long
		Dim uCmp As Integer
		Dim iSpace As Integer, s1 As Integer, s2 As Integer
		Dim strs As String
		SetData = False
		On Error GoTo L1

		uB = (vData(st + 2) And 1) + (vData(st + 2) And 2) + (vData(st + 2) And 4) + (vData(st + 2) And 8)

		If vData(st + 2) < &H80 Then
			'--------	Sample Data
			For c = 1 To vData(st + 3)
				TimeCount(uB) = TimeCount(uB) + 1
				' Each repeated sample gets its own time: with Interval 10 and TimeCount reaching
				' 3, the point is stamped Dates + 30 s.
				curDate = DateAdd("s", TimeCount(uB) * GasBase.Interval, GasBase.Dates)
				' A non-zero result from isConcentration is stored directly as the value. Only 0
				' means the bytes hold a reading to convert with code2ppm and scale.
				iRad = isConcentration(vData(st), vData(st + 1))

				If iRad = 0 Then
					uCmp = g_ClsOther.code2ppm(vData(st) * 256& + vData(st + 1))
					aData = uCmp / (10 ^ CDbl(GasLists(uB).Points))
				Else
					aData = iRad
				End If
				PutData(TimeCount(uB), Tfno, uB + 1, aData, curDate)

			Next

		Else

			'------	Save Event to EventBuffer
			iSpace = g_ClsOther.CheckToEventValue(vData(st + 3))
			' Channel 15 applies the event to every commanded sensor, slots 0 to m_SensorCmdCount
			' - 1; any other channel applies it to its own slot only.
			If uB = 15 Then
				s1 = 0
				s2 = m_SensorCmdCount - 1
			Else
				s2 = uB : s1 = uB
			End If
			For mCh = s1 To s2

				If GasLists(mCh).Names <> "" Then
					iInt = vData(st) * 256& + vData(st + 1)      ' Sec From Start Logging
					' The event time is the record's seconds offset plus the sensor's elapsed
					' sample time. Offset 5, TimeCount 3 and Interval 10 give Dates + 35 s.
					curDate = DateAdd("s", iInt + TimeCount(mCh) * GasBase.Interval, GasBase.Dates)
					' Event code -182 carries 16 text bytes after the record. They are read again
					' for each sensor here, and st skips them once after the loop.
					If iSpace = -182 Then
						strs = ""
						For c = 1 To 16
							strs = strs & Chr(vData(st + 3 + c))
						Next
					Else
						strs = ""
					End If

					AddEvents(mCh, curDate, iSpace, GasBase.Dates, strs)


					If mEventCount > UBound(GasEvents) Then GoTo L1
				End If
			Next
			If iSpace = -182 Then
				st = st + 16
			End If
		End If

		SetData = True
' Both the success and error paths reach this label, so the 4-byte record is consumed either way.
L1:     st = st + 4

	End Function

	''' <summary>
	''' Reads the trailer summary: 19-byte per-sensor records of average, maximum with its time, and
	''' minimum with its time, until tag 0x26 or 0x66, followed by the closing time. It then updates
	''' the T_LOG_HEAD row of each enabled sensor that CanInsert. Rows are matched on ID, serial,
	''' 1-based sensor number and the SAM_ID name built by SetHeader.
	''' </summary>
	Public Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean

		Dim ic As Integer, ux As Byte, rData As Boolean
		Dim strSql As String
		Dim c As Integer

		st = st + 4
		Do

			Select Case vData(st)
				Case &H20 To &H25 ' R Phase 1.....
					ic = (vData(st) - &H20)
				Case &H26
					Exit Do
				Case &H60 To &H65 ' R Phase 1.....
					ic = (vData(st) - &H60)
				Case &H66
					Exit Do
			End Select

			With GasLists(ic)

				If vData(st + 1) = 221 And vData(st + 2) = 221 Then
					.Avr = -121
				ElseIf vData(st + 1) = 254 And vData(st + 2) = 254 Then
					.Avr = -118
				ElseIf vData(st + 1) = 255 And vData(st + 2) = 255 Then
					.Avr = -101
				Else
					.Avr = (vData(st + 1) * 256& + vData(st + 2)) / (10 ^ CDbl(.Points))
				End If

				If vData(st + 3) = 221 And vData(st + 4) = 221 Then
					.Max = -121
				ElseIf vData(st + 3) = 254 And vData(st + 4) = 254 Then
					.Max = -118
				ElseIf vData(st + 3) = 255 And vData(st + 4) = 255 Then
					.Max = -101
				Else
					.Max = (vData(st + 3) * 256& + vData(st + 4)) / (10 ^ CDbl(.Points))
				End If

				' A date whose first two bytes are 221 becomes 1 Jan 1900, the same empty date
				' used by the Clear routines.
				If vData(st + 5) = 221 And vData(st + 6) = 221 Then
					.MaxDate = New Date(1900, 1, 1, 0, 0, 0)
				Else
					.MaxDate = logDate(vData, st + 5)
				End If

				If vData(st + 11) = 221 And vData(st + 12) = 221 Then
					.Min = -121
				ElseIf vData(st + 11) = 254 And vData(st + 12) = 254 Then
					.Min = -118
				ElseIf vData(st + 11) = 255 And vData(st + 12) = 255 Then
					.Min = -101
				Else
					.Min = (vData(st + 11) * 256& + vData(st + 12)) / (10 ^ CDbl(.Points))
				End If

				If vData(st + 13) = 221 And vData(st + 14) = 221 Then
					.MinDate = New Date(1900, 1, 1, 0, 0, 0)
				Else
					.MinDate = logDate(vData, st + 13)
				End If
				st = st + 19
			End With
		Loop
		If GasBase.Sampling = 1 Then
			GasBase.BarHole = True
		End If

		' Steps past the terminating tag to reach the closing date.
		st = st + 1
		If vData(st) = 221 And vData(st + 1) = 221 Then
			GasBase.Last = New Date(1900, 1, 1, 0, 0, 0)
		Else
			GasBase.Last = logDate(vData, st)
		End If                                   'YY MM DD HH MM SS
		st = st + 6
		If Not GasBase.Names = "" Then
			For c = 1 To m_SensorDataCount
				If (GasLists(c - 1).Enabled) And GasLists(c - 1).CanInsert Then

					strSql = "UPDATE T_LOG_HEAD SET "
					' The sample count is the sensor's TimeCount from SetData plus cntEvent.
					strSql = strSql & " SAM_COUNT = " & CStr(TimeCount(c - 1) + cntEvent)

					strSql = strSql & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(c - 1).Avr)
					strSql = strSql & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(c - 1).Min)
					strSql = strSql & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(c - 1).Max)

					strSql = strSql & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(c - 1).MinDate)
					strSql = strSql & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(c - 1).MaxDate)
					strSql = strSql & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)

					strSql = strSql & " WHERE ID = " & logOleDB.Val2SqlStr(ID)
					strSql = strSql & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
					strSql = strSql & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(c)
					strSql = strSql & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)

					logOleDB.ExecuteSql(strSql)

				End If
			Next

		End If

	End Function

	''' <summary>
	''' Resets header and per-sensor state first, then sets every event slot to sequence 0, the 1900
	''' date and zero event codes.
	''' </summary>
	Private Sub ClearIntervalBuffer()
		Dim ic As Integer

		ClearHeaderBuffer()

		For ic = 0 To UBound(GasEvents)
			GasEvents(ic).SeqNo = 0
			GasEvents(ic).BaseDate = New Date(1900, 1, 1, 0, 0, 0)
			GasEvents(ic).Dates = New Date(1900, 1, 1, 0, 0, 0)
			GasEvents(ic).Gas1Event = 0
			GasEvents(ic).Gas2Event = 0
			GasEvents(ic).Gas3Event = 0
			GasEvents(ic).Gas4Event = 0
			GasEvents(ic).Gas5Event = 0
			GasEvents(ic).Gas6Event = 0
		Next

	End Sub

	Private Sub ClearSnapBuffer()
		Dim ic As Integer
		For ic = 0 To UBound(GasDatasSnap)
			GasDatasSnap(ic).SeqNo = 0
			GasDatasSnap(ic).Values = 0
			GasDatasSnap(ic).Events = 0
		Next
	End Sub

	''' <summary>
	''' Zeroes mDataCount and clears the sequence, event, gas number and date of the GasDatas
	''' entries.
	''' </summary>
	Private Sub ClearEventBuffer()
		Dim ic As Integer

		mDataCount = 0
		For ic = 0 To UBound(GasDatas) - 1
			GasDatas(ic).SeqNo = 0
			GasDatas(ic).Events = 0
			GasDatas(ic).GasNo = 0
			GasDatas(ic).Dates = New Date(1900, 1, 1, 0, 0, 0)
		Next

	End Sub

	''' <summary>
	''' GasDataHist has a first index of 0–5. Its entries are reset to SeqNo -1 with most numeric
	''' fields at -101, and mCount returns to 0.
	''' </summary>
	Private Sub ClearHistBuffer()
		Dim ic As Integer, jj As Integer

		mCount = 0
		For ic = 0 To UBound(GasDataHist) - 1
			For jj = 0 To 5
				GasDataHist(jj, ic).SeqNo = -1
				GasDataHist(jj, ic).After = -101
				GasDataHist(jj, ic).Before = -101
				GasDataHist(jj, ic).BumpJudge = 0
				GasDataHist(jj, ic).Digit = 0
				GasDataHist(jj, ic).FullScale = 0
				GasDataHist(jj, ic).GasName = ""
				GasDataHist(jj, ic).Unit = ""
				GasDataHist(jj, ic).Ratio = -101
				GasDataHist(jj, ic).LunchBreak = -101
				GasDataHist(jj, ic).IR_Hi_Chg = -101
				GasDataHist(jj, ic).IR_Hi_FullScale = -101
				GasDataHist(jj, ic).IR_Hi_Point = -101
				GasDataHist(jj, ic).IR_Hi_Unit = -101
			Next
		Next

	End Sub


	''' <summary>
	''' Returns GasBase and each GasLists entry to empty strings, 0, -101 or 1 Jan 1900, and fills
	''' the ID strings with ChkNulls padding of widths 20 and 16. It also zeroes TimeCount and the
	''' event counters so SetData timestamps restart from Dates.
	''' </summary>
	Private Sub ClearHeaderBuffer()
		Dim ic As Integer

		GasBase.LogNo = 0
		GasBase.Names = ""
		GasBase.Dates = New Date(1900, 1, 1, 0, 0, 0)
		GasBase.Last = New Date(1900, 1, 1, 0, 0, 0)
		GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
		GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
		GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)

		GasBase.FolderID = ""
		GasBase.Interval = 0
		GasBase.Sampling = 0
		GasBase.BarHole = 0
		GasBase.Dcount = 0
		GasBase.LunchBreak = 0
		GasBase.LEL_lo = 0
		GasBase.LEL_hi = 0
		GasBase.ppm_lo = 0
		GasBase.ppm_hi = 0
		GasBase.vol_lo = 0
		GasBase.vol_hi = 0
		For ic = 0 To UBound(GasLists)
			With GasLists(ic)
				.Names = ""
				.FullScale = -101
				.Digit = -101
				.Points = -101
				.Units = ""
				.Avr = -101
				.Max = -101
				.Min = -101
				.MaxDate = New Date(1900, 1, 1, 0, 0, 0)
				.MinDate = New Date(1900, 1, 1, 0, 0, 0)
				.Enabled = 0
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

			TimeCount(ic) = 0
		Next

		cntEvent = 0

		curDate = New Date(1900, 1, 1, 0, 0, 0)
		mUnitEventCount = 0
		mEventCount = 0

	End Sub

End Class
