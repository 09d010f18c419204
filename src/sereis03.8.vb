' Parses a device's byte log stream into per-gas trend samples, event rows and per-gas summary
' values, and prepares or clears the buffers that these parsers fill. SetData reads one record at
' offset st and advances st by reference, so the caller can walk the buffer record by record.
' SetTrailer then reads per-gas summary blocks and a closing timestamp, and writes them into
' T_LOG_HEAD rows. Both depend on GasBase.Dates, GasBase.Interval, GasLists and TimeCount having
' been set first, either from device readings by setHeaderBuffer or with placeholder values by
' ClearHeaderBuffer. AddEvents merges events for different gases that share a timestamp into one
' GasEvents row and grows mEventCount.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Public Class sereis03
	Inherits DockingE2.BaseDevice


	''' <summary>
	''' Reads one 4-byte record at st, or 20 bytes for event -182. It returns True only when the
	''' record is fully processed. Every exit passes through L1, so st always advances by at least
	''' 4.
	''' </summary>
	Public Function SetData(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal Tfno As Integer) As Boolean

		Dim g As Single
		Dim G1 As Integer
		Dim g_cnt As Integer
		Dim iGasChannel As Integer
		Dim W_Time As Long
		Dim ww As Date
		Dim ChI, l As Integer
		Dim Cmt As String
		Dim cnt, k As Integer

		Dim gCode As Integer
		Dim i2 As Integer

        Dim eGas As Integer

        ' Adding the four masked bits gives the low nibble of byte st+2, a value from 0 to 15. For
        ' example, &H03 gives 3 and &H8F gives 15; the event branch treats 15 as meaning all
        ' sensors.
        eGas = ((vData(st + 2) And &H1) + (vData(st + 2) And &H2) + (vData(st + 2) And &H4) + (vData(st + 2) And &H8))

        SetData = False
        ' Any runtime error, such as an index past the end of vData, jumps to L1. The call then
        ' returns False, but st still moves forward by 4.
        On Error GoTo L1

        ' A byte below &H80 marks a data record. Byte st+3 is a repeat count, and the reading in
        ' bytes st and st+1 is written that many times, each at this gas's next interval tick. A
        ' count of 0 writes nothing.
        If vData(st + 2) < &H80 Then
            For cnt = 1 To vData(st + 3)
                TimeCount(eGas) = TimeCount(eGas) + 1
                ' Each tick's time is the log start plus TimeCount times Interval seconds. For
                ' example, Interval 10 and TimeCount 3 give Dates + 30 s.
                ww = DateAdd("s", TimeCount(eGas) * GasBase.Interval, GasBase.Dates)

                ' A nonzero result from isConcentration is stored as the value unchanged.
                ' Otherwise the big-endian 16-bit code goes through code2ppm and is scaled by
                ' Points decimal places; for example, 1234 with Points 2 becomes 12.34.
                gCode = isConcentration(vData(st), vData(st + 1))
                If gCode = 0 Then
                    i2 = g_ClsOther.code2ppm(vData(st) * 256 + vData(st + 1))
                    g = i2 / 10 ^ GasLists(eGas).Points
                Else
                    g = gCode
                End If
                ' The gas value goes to channel eGas+1, and channel 6 receives 0 at the same
                ' sequence number and time.
                PutData(TimeCount(eGas), Tfno, eGas + 1, g, ww)
                PutData(TimeCount(eGas), Tfno, 6, 0!, ww)
            Next


        Else

            '異常検知などのイベントログ
            k = g_ClsOther.CheckToEventValue(CStr(vData(st + 3)))

            ' Nibble 15 applies the event to sensors 0 through m_SensorCmdCount-1; any other
            ' nibble applies it to that one gas. Gases with an empty Names are skipped.
            If eGas = 15 Then
                ChI = 0
                G1 = m_SensorCmdCount - 1
            Else
                ChI = eGas
                G1 = eGas
            End If
            For g_cnt = ChI To G1
                If GasLists(g_cnt).Names <> "" Then
                    W_Time = vData(st) * 256 + vData(st + 1)
                    ' The event time adds the 16-bit offset in bytes st and st+1 (in seconds) to
                    ' that gas's elapsed ticks. For example, offset 5, TimeCount 3 and Interval 10
                    ' give Dates + 35 s.
                    ww = DateAdd("s", W_Time + TimeCount(g_cnt) * GasBase.Interval, GasBase.Dates)
                    ' For event -182, the 16 bytes after the 4-byte record are read as characters
                    ' into the comment. The same text is attached to each gas the event applies
                    ' to.
                    If k = -182 Then
                        Cmt = ""
                        For cnt = 1 To 16
                            Cmt = Cmt & Chr(vData(st + 3 + cnt))
                        Next
                    Else
                        Cmt = ""
                    End If
                    AddEvents(g_cnt, ww, k, GasBase.Dates, Cmt)
                    ' Once mEventCount passes the upper bound of GasEvents, parsing of this record
                    ' stops and SetData returns False.
                    If mEventCount > UBound(GasEvents) Then GoTo L1
                End If
            Next
            ' The 16 comment bytes are skipped once, after the loop, rather than once per gas.
            ' Together with the +4 at L1, the record uses 20 bytes.
            If k = -182 Then st = st + 16

        End If

        SetData = True
L1:
        st = st + 4
    End Function

    ''' <summary>
    ''' Reads 19-byte summary blocks, one per gas, until a terminator tag. It then reads the log's
    ''' closing timestamp and writes each enabled sensor's summary into T_LOG_HEAD.
    ''' </summary>
    Function SetTrailer(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon) As Boolean

        Dim g As Integer
        Dim sql As String
        Dim k, i As Integer

        ' Skips the 4 bytes in front of the first block.
        st = st + 4

        Do
            ' Tags &H20–&H25 and &H60–&H65 both select gas 0–5 by subtracting their base value.
            ' Tags &H26 and &H66 end the block list.
            Select Case vData(st)
                Case &H20 To &H25
                    g = vData(st) - &H20
                Case &H26
                    Exit Do
                Case &H60 To &H65
                    g = vData(st) - &H60
                Case &H66
                    Exit Do
            End Select

            ' Block layout: average at st+1..2, maximum at st+3..4, maximum time at st+5, minimum
            ' at st+11..12, minimum time at st+13. Values are big-endian and divided by 10^Points;
            ' for example, &H01,&HF4 is 500, which becomes 50.0 with Points 1. The byte pairs DD
            ' DD and FE FE map to fixed sentinel numbers instead.
            If vData(st + 1) = &HDD And vData(st + 2) = &HDD Then
                GasLists(g).Avr = -121
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(g).Avr = -118
            ElseIf vData(st + 1) = &HFE And vData(st + 2) = &HFE Then
                GasLists(g).Avr = -101
            Else
                GasLists(g).Avr = (CDbl(vData(st + 1)) * 256 + CDbl(vData(st + 2))) / 10 ^ GasLists(g).Points
            End If

            If vData(st + 3) = &HDD And vData(st + 4) = &HDD Then
                GasLists(g).Max = -121
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(g).Max = -118
            ElseIf vData(st + 3) = &HFE And vData(st + 4) = &HFE Then
                GasLists(g).Max = -101
            Else
                GasLists(g).Max = (CDbl(vData(st + 3)) * 256 + CDbl(vData(st + 4))) / 10 ^ GasLists(g).Points
            End If

            If Not (vData(st + 5) = &HDD And vData(st + 6) = &HDD) Then
                ' A date field that starts with DD DD holds no time, so the 1900-01-01 placeholder
                ' used by the clear routines is stored instead.
                GasLists(g).MaxDate = logDate(vData, st + 5)
            Else
                GasLists(g).MaxDate = #1900-01-01 00:00:00#
            End If

            If vData(st + 11) = &HDD And vData(st + 12) = &HDD Then
                GasLists(g).Min = -121
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(g).Min = -118
            ElseIf vData(st + 11) = &HFE And vData(st + 12) = &HFE Then
                GasLists(g).Min = -101
            Else
                GasLists(g).Min = (CDbl(vData(st + 11)) * 256 + CDbl(vData(st + 12))) / 10 ^ GasLists(g).Points
            End If
			
            If Not (vData(st + 13) = &HDD And vData(st + 13) = &HDD) Then
                GasLists(g).MinDate = logDate(vData, st + 13)
            Else
                GasLists(g).MinDate = #1900-01-01 00:00:00#
            End If

            st = st + 19
        Loop

        If GasBase.Sampling = 1 Then GasBase.BarHole = True
        ' Moves past the terminator tag; the 6 bytes that follow hold the log's closing time.
        st = st + 1

        If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
            GasBase.Last = logDate(vData, st)
        Else
            GasBase.Last = #1900-01-01 00:00:00#
        End If

        st = st + 6
        '＊＊＊ モジュール・レコード更新処理 ＊＊＊

        If GasBase.Names <> "" Then

            ' Nothing is written when GasBase.Names is empty. Otherwise each enabled, insertable
            ' sensor updates its own row, keyed by device ID, serial number, 1-based sensor number
            ' and SAM_ID. Its sample count is its tick count plus cntEvent.
            For i = 1 To m_SensorDataCount
                If GasLists(i - 1).Enabled = True And GasLists(i - 1).CanInsert = True Then
                    sql = "UPDATE T_LOG_HEAD SET "
                    sql = sql & " SAM_COUNT = " & (TimeCount(i - 1) + cntEvent)
                    sql = sql & ", AVGVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Avr)
                    sql = sql & ", MINVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Min)
                    sql = sql & ", MAXVAL = " & logOleDB.Val2SqlStr(GasLists(i - 1).Max)
                    sql = sql & ", MINDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MinDate)
                    sql = sql & ", MAXDATE = " & logOleDB.Val2SqlStr(GasLists(i - 1).MaxDate)
                    sql = sql & ", SAM_CLOSE = " & logOleDB.Val2SqlStr(GasBase.Last)
                    sql = sql & " WHERE ID = " & logOleDB.Val2SqlStr(Me.ID)
                    sql = sql & " AND SERIAL_NO = " & logOleDB.Val2SqlStr(GasBase.SerialNo)
                    sql = sql & " AND SENSOR_NO = " & logOleDB.Val2SqlStr(i)
                    sql = sql & " AND SAM_ID = " & logOleDB.Val2SqlStr(GasBase.Names)
                    logOleDB.ExecuteSql(sql)
                End If
            Next

        End If

    End Function

#Region "変数クリア処理 for Interval"

    ''' <summary>
    ''' Resets the header, then zeroes every GasEvents row and sets its dates to the 1900
    ''' placeholder. AddEvents writes -101 into the gas columns of each new row before using it.
    ''' </summary>
    Private Sub ClearIntervalBuffer()
		Dim i As Integer
		ClearHeaderBuffer()
		For i = 0 To GasEvents.Length - 1
			GasEvents(i).SeqNo = 0
			GasEvents(i).BaseDate = #1900-01-01 00:00:00#
			GasEvents(i).Dates = #1900-01-01 00:00:00#
            GasEvents(i).Gas1Event = 0
            GasEvents(i).Gas2Event = 0
            GasEvents(i).Gas3Event = 0
            GasEvents(i).Gas4Event = 0
            GasEvents(i).Gas5Event = 0
            GasEvents(i).Gas6Event = 0
		Next
	End Sub

	''' <summary>
	''' Zeroes every snapshot row.
	''' </summary>
	Private Sub ClearSnapBuffer()
		Dim cnt As Integer
		For cnt = 0 To UBound(GasDatasSnap)
			GasDatasSnap(cnt).SeqNo = 0
			GasDatasSnap(cnt).Values = 0
			GasDatasSnap(cnt).Events = 0
		Next
	End Sub

	''' <summary>
	''' Resets mDataCount and clears sequence, event, gas number and date in the event-data rows.
	''' </summary>
	Private Sub ClearEventBuffer()
		Dim cnt As Integer
		mDataCount = 0
		For cnt = 0 To UBound(GasDatas) - 1
			GasDatas(cnt).SeqNo = 0
			GasDatas(cnt).Events = 0
			GasDatas(cnt).GasNo = 0 ' 0 To 5
			GasDatas(cnt).Dates = #1900-01-01 00:00:00#
		Next
	End Sub

	''' <summary>
	''' Resets mCount and clears history pages. GasDataHist is indexed by sensor and then page;
	''' SeqNo -1 and -101 fill the numeric settings.
	''' </summary>
	Private Sub ClearHistBuffer()
		Dim p, cnt As Integer
		mCount = 0
		For p = 0 To UBound(GasDataHist) - 1
			For cnt = 0 To m_SensorDataCount - 1
				GasDataHist(cnt, p).SeqNo = -1
				GasDataHist(cnt, p).After = -101
				GasDataHist(cnt, p).Before = -101
				GasDataHist(cnt, p).BumpJudge = 0
				GasDataHist(cnt, p).Digit = 0!
				GasDataHist(cnt, p).FullScale = 0!
				GasDataHist(cnt, p).GasName = ""
				GasDataHist(cnt, p).unit = ""
				GasDataHist(cnt, p).Ratio = -101
                GasDataHist(cnt, p).LunchBreak = -101
				GasDataHist(cnt, p).IR_Hi_Chg = -101
				GasDataHist(cnt, p).IR_Hi_FullScale = -101
				GasDataHist(cnt, p).IR_Hi_Point = -101
				GasDataHist(cnt, p).IR_Hi_Unit = -101
			Next
		Next
	End Sub

	''' <summary>
	''' Puts the header and all per-gas settings into placeholder state: empty strings, -101 and
	''' 1900-01-01. Serial, station and user are padded through ChkNulls to 20, 16 and 16
	''' characters. Tick counters and event counters also restart, so the next SetData writes from
	''' tick 0.
	''' </summary>
	Private Sub ClearHeaderBuffer()
		Dim i As Integer

		GasBase.LogNo = 0
		GasBase.Names = ""
		GasBase.Dates = #1900-01-01 00:00:00#
		GasBase.Last = #1900-01-01 00:00:00#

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

		For i = 0 To GasLists.Length - 1
			With GasLists(i)
				.Names = ""
				.FullScale = -101
				.Digit = -101
				.Points = -101
				.Units = ""
				.Avr = -101
				.Max = -101
				.Min = -101
				.MaxDate = #1900-01-01 00:00:00#
				.MinDate = #1900-01-01 00:00:00#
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
			TimeCount(i) = 0
		Next
		cntEvent = 0
		curDate = #1900-01-01 00:00:00#

        mUnitEventCount = 0
		mEventCount = 0

    End Sub

#End Region


    ''' <summary>
    ''' Fills the header from current device readings, with LogNo -1 and both dates set to Now. Each
    ''' channel is mapped by ch2port, and -1 means the channel has no port: that gas is disabled and
    ''' gets placeholder values. Ratio is read only for port 0. The summary fields that SetTrailer
    ''' later fills are reset here.
    ''' </summary>
    Friend Overrides Sub setHeaderBuffer()
        Dim i As Integer
        Dim idx As Integer

        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now
        GasBase.Last = Now

        GasBase.SerialNo = SerialNumber.Read
        GasBase.StationID = Station
        GasBase.UserID = User

        GasBase.FolderID = ""
        GasBase.Interval = IntervalTrendCycle.Read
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
        For i = 0 To GasLists.Length - 1
            idx = ch2port(CShort(i))
            With GasLists(i)
                If idx <> -1 Then
                    .Names = Name.Read.Data(idx)
                    .FullScale = FullScale.Read.Data(idx)
                    .Digit = Digit.Read.Data(idx)
                    .Points = Point.Read.Point(idx)
                    .Units = mdlCalibrationStation.g_ClsOther.CodeUnitStr(Unit.Read.Data(idx))
                    .Warning = FirstAlarm.Read.SensorValue(idx)
                    .Alarm = SecondAlarm.Read.SensorValue(idx)
                    .Stel = STELAlarm.Read.SensorValue(idx)
                    .Twa = TWAAlarm.Read.SensorValue(idx)
                    If idx = 0 Then
                        .Ratio = Ratio.Read.Data(idx)
                    End If
                    .Enabled = True
                Else
                    .Names = ""
                    .FullScale = -101
                    .Digit = -101
                    .Points = -101
                    .Units = ""
                    .Warning = -101
                    .Alarm = -101
                    .Stel = -101
                    .Twa = -101
                    .Ratio = -101
                    .Enabled = False
                End If
                .Avr = -101
                .Max = -101
                .Min = -101
                .MaxDate = #1900-01-01 00:00:00#
                .MinDate = #1900-01-01 00:00:00#
                .IR_Hi_Chg = -101
                .IR_Hi_FullScale = -101
                .IR_Hi_Point = -101
                .IR_Hi_Unit = ""
            End With
            TimeCount(i) = 0
        Next
        cntEvent = 0
        curDate = #1900-01-01 00:00:00#

        mUnitEventCount = 0
        mEventCount = 0

    End Sub
	''' <summary>
	''' Stores bump-test results in history page 0, in the row for the port index from ch2port. It
	''' does nothing when the channel has no port.
	''' </summary>
	Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
		Dim idx As Integer
		idx = ch2port(gasNo)
		If idx <> -1 Then
			GasDataHist(idx, 0).After = after_result
			GasDataHist(idx, 0).Before = defore_concentration
			GasDataHist(idx, 0).BumpJudge = judge
		End If
	End Sub
	''' <summary>
	''' Clears all history, then builds a single page 0 dated dates, with each sensor's settings
	''' read through its ch2port index. Any exception is written to the application log and not
	''' rethrown.
	''' </summary>
	Friend Overrides Sub setHistBuffer(ByVal dates As Date)
		Dim cnt As Short
		Dim idx As Integer
		Try
			ClearHistBuffer()
			mDates(0) = dates
			mCount = 1
			For cnt = 0 To m_SensorDataCount - 1
				idx = ch2port(cnt)
				If idx <> -1 Then
					GasDataHist(cnt, 0).GasName = Name.Read.Data(idx)
					GasDataHist(cnt, 0).FullScale = FullScale.Read.Data(idx)
					If idx = 0 Then GasDataHist(cnt, 0).Ratio = Ratio.Read.Data(idx)
					GasDataHist(cnt, 0).Digit = Digit.Read.Data(idx)
					GasDataHist(cnt, 0).point = Point.Read.Point(idx)
                    GasDataHist(cnt, 0).unit = mdlCalibrationStation.g_ClsOther.CodeUnitStr(Unit.Read.Data(idx))
				Else
					GasDataHist(cnt, 0).GasName = ""
					GasDataHist(cnt, 0).FullScale = -101
					GasDataHist(cnt, 0).Ratio = -101
					GasDataHist(cnt, 0).Digit = -101
					GasDataHist(cnt, 0).point = -101
					GasDataHist(cnt, 0).unit = ""
				End If
				GasDataHist(cnt, 0).LunchBreak = 0
				GasDataHist(cnt, 0).IR_Hi_Chg = -101
				GasDataHist(cnt, 0).IR_Hi_FullScale = -101
				GasDataHist(cnt, 0).IR_Hi_Point = -101
				GasDataHist(cnt, 0).IR_Hi_Unit = ""
			Next
		Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
		End Try
	End Sub

	''' <summary>
	''' Returns the GasEvents row that received the event. It reuses the first existing row with the
	''' same time whose column for this gas is still -101, so different gases at one time share a
	''' row. Otherwise it appends a new row with all six columns at -101. A second event for the
	''' same gas at the same time therefore gets its own row.
	''' </summary>
	Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date, ByVal CommonDat As String) As Integer

		Dim i, ni As Integer

		ni = -1

		Select Case GasNo
			Case 0
				For i = 0 To mEventCount - 1
					If GasEvents(i).Dates = Dates Then
						If GasEvents(i).Gas1Event = -101 Then
							ni = i
							Exit For
						End If
					End If
				Next
            Case 1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = -101 Then
                            ni = i
                            Exit For
                        End If
                    End If
                Next
            Case 2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = -101 Then
                            ni = i
                            Exit For
                        End If
                    End If
                Next
            Case 3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = -101 Then
                            ni = i
                            Exit For
                        End If
                    End If
                Next
            Case 4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = -101 Then
                            ni = i
                            Exit For
                        End If
                    End If
                Next
			Case 5
				For i = 0 To mEventCount - 1
					If GasEvents(i).Dates = Dates Then
						If GasEvents(i).Gas6Event = -101 Then
							ni = i
							Exit For
						End If
					End If
				Next
		End Select

		' No matching row was found, so the next free slot at mEventCount is opened. All six gas
		' columns are marked -101, so later searches at this time can fill them.
		If ni < 0 Then
			ni = mEventCount
			GasEvents(ni).Gas1Event = -101
			GasEvents(ni).Gas2Event = -101
			GasEvents(ni).Gas3Event = -101
			GasEvents(ni).Gas4Event = -101
			GasEvents(ni).Gas5Event = -101
			GasEvents(ni).Gas6Event = -101

			mEventCount = mEventCount + 1
		End If

		Select Case GasNo
			Case 0
				GasEvents(ni).Gas1Event = EventNo
            Case 1
                GasEvents(ni).Gas2Event = EventNo
            Case 2
                GasEvents(ni).Gas3Event = EventNo
            Case 3
                GasEvents(ni).Gas4Event = EventNo
            Case 4
                GasEvents(ni).Gas5Event = EventNo
			Case 5
				GasEvents(ni).Gas6Event = EventNo
		End Select

		' The time, base date and comment of the row are overwritten by the latest event placed in
		' it.
		GasEvents(ni).Dates = Dates
		GasEvents(ni).BaseDate = BaseDate
		GasEvents(ni).CommonData = CommonDat

		Return ni

	End Function


End Class
