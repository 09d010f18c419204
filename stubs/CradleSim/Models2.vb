' Stands in for the EAGLE2, GX-2012, GX-2009, CX-2 and 03-series instruments behind their cradles:
' the replies whose layout differs per model (value fields, gas data, calibration and bump results,
' CX-2's logs sent in ETB-ended blocks).
Imports System.Text

Partial Friend Class Station
    ''' <summary>Number of sensor fields the model's instrument class reads (SensorCmdCount).</summary>
    Friend ReadOnly Property Slots As Integer
        Get
            Select Case CradleModel
                Case "SDM-3R", "SDM-2012" : Return 5
                Case "SDM-E2" : Return 7
                Case "SDM-2009" : Return 4
                Case "SDM-CX2" : Return 2
                Case Else : Return 1
            End Select
        End Get
    End Property

    ''' <summary>One value field as the model writes it: 8 wide (GX-3R), 4 hex digits of the value
    ''' without its decimal point (EAGLE2), 4 wide (CX-2) or 5 wide (the others).</summary>
    Friend Function FmtV(ByVal s As Sensor, ByVal v As Double) As String
        Select Case CradleModel
            Case "SDM-3R" : Return s.Fmt(v)
            Case "SDM-E2" : Return Hex(CInt(Math.Round(v * 10 ^ s.Decimals))).PadLeft(4, "0"c)
            Case "SDM-CX2" : Return v.ToString("F" & s.Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(4).Substring(0, 4)
            Case Else : Return v.ToString("F" & s.Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(5)
        End Select
    End Function

    Friend Function EmptyV() As String
        Select Case CradleModel
            Case "SDM-3R" : Return "********"
            Case "SDM-E2" : Return "DDDD"
            Case "SDM-CX2" : Return "****"
            Case Else : Return "*****"
        End Select
    End Function

    ''' <summary>Answer to a read nothing else knows: numeric fields of the model's width, so single
    ''' digits, per-sensor values and hex codes all parse.</summary>
    Friend Function Fallback() As String
        Dim f As String = If(CradleModel = "SDM-3R", "00000000", If(CradleModel = "SDM-E2" OrElse CradleModel = "SDM-CX2", "0000", "00000"))
        Return String.Join(",", Enumerable.Repeat(f, 12))
    End Function

    Friend Function Values7(ByVal f As Func(Of Sensor, String)) As String
        Dim l As New List(Of String)
        For i As Integer = 0 To Slots - 1
            l.Add(If(i < Sensors.Count, f(Sensors(i)), EmptyV()))
        Next
        Return String.Join(",", l)
    End Function

    ''' <summary>Per-sensor check result of a zero or span calibration, as each model's
    ''' ZeroCalibrationCheck reads it: most models say "1" for failed, else "0" (an empty slot has
    ''' nothing to fail), one character each; EAGLE2 says "1" well, "0" failed, "2" not done, comma-separated.</summary>
    Friend Function CheckString(ByVal res As List(Of Integer)) As String
        Dim l As New List(Of String)
        For i As Integer = 0 To Slots - 1
            Dim r As Integer = If(i < res.Count, res(i), -1)
            If CradleModel = "SDM-E2" Then
                l.Add(If(r = 1, "1", If(r = 0, "0", "2")))
            Else
                l.Add(If(r = 0, "1", "0"))
            End If
        Next
        Return String.Join(If(CradleModel = "SDM-E2", ",", ""), l)
    End Function

    Private m_zeroRes As New List(Of Integer), m_spanRes As New List(Of Integer)
    Private m_calLog As New List(Of String)   ' CX-2 calibration history: sensor, date, before, after

    ''' <summary>Zero calibration in clean air: a sensor whose zero drifted more than 10 % of full
    ''' scale (oxygen: more than 2 off 20.9) fails and keeps its drift.</summary>
    Friend Sub ZeroCal()
        m_zeroRes.Clear()
        For Each s In Sensors
            Dim ok As Boolean = Math.Abs(s.Reading(s.Air) - s.Air) <= If(s.Air > 0, 2.0, s.FullScale * 0.1)
            If ok Then
                s.Offset = 0
                If s.Air > 0 Then s.Span = 1
            End If
            m_zeroRes.Add(If(ok, 1, 0))
        Next
    End Sub

    ''' <summary>Span calibration of the sensors flagged (all when flags is Nothing) with gas(i),
    ''' or the instrument's own calibration gas: a reading within 50 % of the gas passes and the
    ''' sensor is set to read the gas.</summary>
    Friend Sub SpanCal(ByVal flags As String, ByVal gas As Func(Of Integer, Double))
        m_spanRes.Clear()
        Dim now As Date = InstNow()
        Dim hist As New List(Of Tuple(Of Integer, Double, Double, Boolean))
        For i As Integer = 0 To Sensors.Count - 1
            If flags IsNot Nothing AndAlso (i >= flags.Length OrElse flags(i) <> "1"c) Then m_spanRes.Add(-1) : Continue For
            Dim s = Sensors(i), g As Double = If(gas Is Nothing, s.CalGas, gas(i))
            Dim before As Double = s.Reading(g)
            Dim ok As Boolean = g > 0 AndAlso Math.Abs(before - g) <= g * 0.5
            If ok Then s.Span = (g - s.Offset) / g
            m_spanRes.Add(If(ok, 1, 0))
            Dim after As Double = s.Reading(g)
            m_lastCal(i) = Stamp(now) & "," & s.Fmt(before) & "," & s.Fmt(after)
            m_lastCalOld(i) = Stamp(now) & FmtV(s, before).PadLeft(5) & FmtV(s, after).PadLeft(5)   ' SO,R: 5 wide also on the CX-2
            m_calLog.Add((i + 1).ToString("00") & Stamp(now) & FmtV(s, before).PadLeft(5) & If(ok, FmtV(s, after).PadLeft(5), " FAIL"))
            hist.Add(Tuple.Create(i, before, after, Not ok))
        Next
        ' the instrument keeps the run in its own history too (the CX-2's is m_calLog above)
        If CradleModel <> "SDM-CX2" Then OldHistory(False, hist)
    End Sub

    Private m_lastCalOld() As String = Enumerable.Repeat("000101000000" & "    0" & "    0", 7).ToArray()
    Private m_lastBumpOld() As String = Enumerable.Repeat("000101000000" & "    0" & "    0", 7).ToArray()

    ''' <summary>Bump of the older models (D1,W): each sensor reads the instrument's bump gas; it
    ''' passes ("0") within 30 % of the gas, fails ("1") otherwise. Reply: judgements, then result
    ''' and gas per sensor (5 wide), then the instrument's date.</summary>
    Friend Function OldBump() As String
        Dim judge As String = "", fields As New List(Of String)
        Dim now As String = Stamp(InstNow())
        Dim hist As New List(Of Tuple(Of Integer, Double, Double, Boolean))
        For i As Integer = 0 To Slots - 1
            If i >= Sensors.Count Then
                judge &= "0" : fields.Add("    0") : fields.Add("    0") : Continue For   ' BumpExec parses every slot as a number
            End If
            Dim s = Sensors(i), g As Double = s.CalGas, r As Double = s.Reading(g)
            Dim ok As Boolean = Math.Abs(r - g) <= Math.Abs(g - s.Air) * 0.3
            judge &= If(ok, "0", "1")
            Dim fr As String = r.ToString("F" & s.Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(5)
            Dim fg As String = g.ToString("F" & s.Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(5)
            fields.Add(fr) : fields.Add(fg)
            m_lastBumpOld(i) = now & fg & fr
            hist.Add(Tuple.Create(i, r, g, Not ok))
        Next
        OldHistory(True, hist)
        Return judge & "," & String.Join(",", fields) & "," & now
    End Function

    Private Function GasRecord(ByVal i As Integer) As String
        If i >= Sensors.Count Then
            Select Case CradleModel
                Case "SDM-2012" : Return New String("*"c, 25)
                Case "SDM-E2" : Return "---,0000,00,0"
                Case Else : Return New String("*"c, 18)
            End Select
        End If
        Dim s = Sensors(i)
        Dim w5 = Function(v As Double) v.ToString("F" & s.Decimals, Globalization.CultureInfo.InvariantCulture).PadLeft(5)
        Select Case CradleModel
            Case "SDM-2012" : Return s.Name.PadRight(10) & " " & w5(s.FullScale) & w5(s.Resolution) & s.Unit.PadRight(4)
            Case "SDM-03" : Return s.Short3.PadRight(4) & w5(s.FullScale) & w5(s.Resolution) & s.Unit.PadRight(4)
            Case "SDM-E2"
                Dim unitCode As Integer = Array.IndexOf({"vol%", "%LEL", "ppm"}, s.Unit)
                Return s.Short3 & "," & FmtV(s, s.FullScale) & "," & Hex(CInt(Math.Round(s.Resolution * 10 ^ s.Decimals))).PadLeft(2, "0"c) & "," & Hex(unitCode)
            Case Else : Return s.Short3 & " " & w5(s.FullScale) & w5(s.Resolution) & s.Unit.PadRight(4)
        End Select
    End Function

    ''' <summary>Replies of the older instruments that follow from state.</summary>
    Private Function OldSpecial(ByVal cmd As String, ByVal subc As String, ByVal data As String, ByVal term As Char) As String
        Dim sel As String = If(data <> "", data & ",", "")
        If CradleModel = "SDM-E2" AndAlso subc = "R" Then
            Dim e As String = E2Special(cmd)
            If e IsNot Nothing Then Return e
        End If
        Select Case cmd & subc
            Case "GJR" : Return String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) GasRecord(i)))
            Case "DNR"
                ' CX-2 (NowDensityValueRead): 4 hex digits of the reading without its decimal point
                If CradleModel = "SDM-CX2" Then Return Values7(Function(s) Hex(CInt(Math.Round(s.Reading(Concentration(s)) * 10 ^ s.Decimals)) And &HFFFF).PadLeft(4, "0"c))
                Return Values7(Function(s) FmtV(s, s.Reading(Concentration(s))))
            Case "SAR" : Return Values7(Function(s) FmtV(s, s.CalGas))
            Case "SZW", "SZE" : ZeroCal() : Return ACK
            Case "SZC" : Return CheckString(m_zeroRes)
            Case "S1W", "S1E"
                ' GX-2009 and 03 series: S1,W carries the sensors' flags and its reply their results
                SpanCal(If(subc = "W" AndAlso data <> "", data, Nothing), Nothing)
                Return If(subc = "W", CheckString(m_spanRes), ACK)
            Case "S1C", "S2C" : Return CheckString(m_spanRes)
            Case "S1R"
                ' CX-2 (AutoCALDensityRead): calibration gas per sensor, 4 hex digits, in 10-character slots
                If CradleModel = "SDM-CX2" Then Return Values7(Function(s) Hex(CInt(Math.Round(s.CalGas * 10 ^ s.Decimals))).PadLeft(4, "0"c) & ",0000")
            Case "S2W"
                ' EAGLE2: "flags,values": the flagged sensors are calibrated with the instrument's gas
                Dim flags As String = If(data.Contains(","), data.Substring(0, data.IndexOf(","c)), data)
                SpanCal(flags, Nothing)
                Return If(CradleModel = "SDM-E2", ACK, CheckString(m_spanRes))   ' GX-2012 reads the results here
            Case "D1W" : Return OldBump()
            Case "SOR"
                If CradleModel = "SDM-E2" Then
                    Return sel & String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) If(i < Sensors.Count, m_lastCal(i).Substring(0, 12) & "," & FmtV(Sensors(i), Num(m_lastCal(i).Substring(13, 8).Replace("*", "0"))) & "," & FmtV(Sensors(i), Num(m_lastCal(i).Substring(22, 8).Replace("*", "0"))), "000101000000,DDDD,DDDD")))
                End If
                Return String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) m_lastCalOld(i)))
            Case "BOR" : Return String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) m_lastBumpOld(i)))
            Case "EXW" : Return ACK
            Case "HAR"
                ' A/D channels as 4 hex digits; the battery voltage on every channel the battery
                ' check reads, a good pump flow (1000) on the channel the flow check reads (GX-2012
                ' 0, EAGLE2 6). The GX-2012 adds an external A/D value and two data words.
                Dim ch As String = Hex(Battery).PadLeft(4, "0"c)
                If CradleModel = "SDM-2012" Then Return "03E8," & String.Join(",", Enumerable.Repeat(ch, 6)) & ",00000000,0000,0000"
                Return String.Join(",", Enumerable.Repeat(ch, 6)) & If(CradleModel = "SDM-E2", ",03E8,", "," & ch & ",") & String.Join(",", Enumerable.Repeat(ch, 7))
            Case "XCE" : LogCount = 0 : m_calLog.Clear() : BuildFlash() : Return ACK
        End Select
        Return Nothing
    End Function

    ''' <summary>Where the instrument keeps its power on/off records (flash address, record size),
    ''' as its instrument class reads them (PowerSectorSp, LG_POWER_SZ).</summary>
    Friend Function PowerArea(ByRef base As Integer, ByRef recSize As Integer) As Boolean
        Select Case CradleModel
            Case "SDM-E2" : base = &H3F8000 : recSize = 16
            Case "SDM-2012", "SDM-2009" : base = 0 : recSize = &H100
            Case "SDM-03" : base = 0 : recSize = 16
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>Where the instrument keeps its calibration/bump history (CalibrationSectorSp up to
    ''' CalibrationSectorEp + CalibrationSectorSz, LG_CALIBRATION_SZ), as its instrument class reads
    ''' it, and how many records it holds (EAGLE2: its first sector, as its pointers say).</summary>
    Friend Function HistoryArea(ByRef base As Integer, ByRef last As Integer, ByRef recSize As Integer, ByRef used As Integer) As Boolean
        Select Case CradleModel
            Case "SDM-E2" : base = &H2F0000 : last = &H300000 : recSize = &H100
            Case "SDM-2012", "SDM-2009" : base = &H70000 : last = &H80000 : recSize = &H100
            Case "SDM-03" : base = &H6500 : last = &H6F00 : recSize = &H80
            Case Else : Return False
        End Select
        used = 0
        While base + used * recSize < last AndAlso Flash(base + used * recSize) <> &HFF : used += 1 : End While
        Return True
    End Function

    ''' <summary>A test's history in the instrument's own layout, as its CalibrationHistoryFileRead
    ''' and SetCalData read it: a record in the next free place of HistoryArea with the log header
    ''' (26-byte gas blocks 0x22+slot), two skipped bytes (03 series: TWA type, 2-byte version), then per sensor
    ''' 0x60+slot, before, after (FE FE: failed) for a calibration or 0x70+slot, reading, gas, judge
    ''' (1 passed, 0 failed) for a bump, values as signed 16-bit codes, and 0xFF. The 03 series puts
    ''' two bytes before each entry; EAGLE2 five after it (IR high range, DD DD: none) and keeps no
    ''' bump history. CX-2 keeps its calibration history for IH,R.</summary>
    Private Sub OldHistory(ByVal bump As Boolean, ByVal entries As List(Of Tuple(Of Integer, Double, Double, Boolean)))
        Dim now As Date = InstNow()
        If CradleModel = "SDM-CX2" AndAlso Not bump Then
            For Each e In entries
                m_calLog.Add((e.Item1 + 1).ToString("00") & Stamp(now) & FmtV(Sensors(e.Item1), e.Item2).PadLeft(5) & If(e.Item4, " FAIL", FmtV(Sensors(e.Item1), e.Item3).PadLeft(5)))
            Next
        End If
        Dim base, last, size, used As Integer
        If entries.Count = 0 OrElse (bump AndAlso CradleModel = "SDM-E2") OrElse Not HistoryArea(base, last, size, used) Then Return
        If base + used * size >= last Then Return
        Dim r(255) As Byte
        Dim o As Integer = Header3R(r, used + 1, 0, &H22, now, 26) + If(CradleModel = "SDM-03", 2, 1)
        Dim c = Function(x As Sensor, v As Double) CInt(Math.Round(v * 10 ^ x.Decimals)) And &HFFFF
        For Each e In entries
            Dim s As Sensor = Sensors(e.Item1)
            If CradleModel = "SDM-03" Then r(o) = 0 : r(o + 1) = 0 : o += 2
            r(o) = CByte(If(bump, &H70, &H60) + e.Item1)
            Put2(r, o + 1, c(s, e.Item2)) : Put2(r, o + 3, If(e.Item4 AndAlso Not bump, &HFEFE, c(s, e.Item3)))
            o += 5
            If bump Then r(o) = CByte(If(e.Item4, 0, 1)) : o += 1
            If CradleModel = "SDM-E2" Then r(o) = &HDD : r(o + 1) = &HDD : o += 5
        Next
        Array.Copy(r, 0, Flash, base + used * size, size)
    End Sub

    ''' <summary>EAGLE2's per-sensor reads of gas name (8 names, the 8th in second place), full
    ''' scale, resolution (2 hex digits), decimal point, unit, sensor type and combination.</summary>
    Private Function E2Special(ByVal cmd As String) As String
        Dim per = Function(f As Func(Of Sensor, String), empty As String) String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) If(i < Sensors.Count, f(Sensors(i)), empty)))
        Select Case cmd
            Case "GN"
                Dim n As New List(Of String)(Enumerable.Range(0, Slots).Select(Function(i) If(i < Sensors.Count, Sensors(i).Short3, "---")))
                n.Insert(1, "---")
                Return String.Join(",", n)
            Case "GF" : Return per(Function(s) FmtV(s, s.FullScale), "0000")
            Case "GD" : Return per(Function(s) Hex(CInt(Math.Round(s.Resolution * 10 ^ s.Decimals))).PadLeft(2, "0"c), "00")
            Case "GP" : Return per(Function(s) s.Decimals.ToString, "0")
            Case "GU" : Return per(Function(s) Hex(Array.IndexOf({"vol%", "%LEL", "ppm"}, s.Unit)), "0")
            Case "IT" : Return per(Function(s) If(s.Air > 0, "1", "2"), "0")   ' sensor type: 1 oxygen (judged against air in a bump), 2 other
            Case "UG"
                ' gas combination: a bit mask of the channels each sensor feeds, as a character "0" + mask
                Return String.Join(",", Enumerable.Range(0, Slots).Select(Function(i) If(i < Sensors.Count, ChrW(&H30 + (1 << i)), "0"c)))
            Case "US" : Return per(Function(s) "0", "0")
            Case "UA"
                ' logger pointers: logger and power counts, interval sector and offset, alarm head
                ' page, power records to read, calibration/alarm/trouble counts, wrap, sector flags
                Dim pw As String = Hex(LogCount * 2).PadLeft(4, "0"c)
                Dim b, l, z, cal As Integer
                HistoryArea(b, l, z, cal)
                Return "0000," & pw & ",00,0000,00," & pw & "," & Hex(cal).PadLeft(2, "0"c) & ",00,00,00,00,00,00,00"
        End Select
        Return Nothing
    End Function

    ' ---------------------------------------------------------------- CX-2 block transfer
    Private m_blocks As New Dictionary(Of String, Queue(Of String))

    ''' <summary>CX-2 logs: the first request (data empty, or "n," for a sensor's calibration
    ''' history) starts a transfer; each reply carries a 15-character block header and up to four
    ''' records and ends in ETB while more follow, in EOT with the last; "ACK" with ETB asks for the
    ''' next block. A log with nothing in it answers ACK.</summary>
    Private Function CX2Block(ByVal cmd As String, ByVal data As String) As Byte()
        Dim key As String = cmd & If(data.Contains(","), data.Substring(0, data.IndexOf(","c)), "")
        Dim cont As Boolean = data.EndsWith(ACK)
        If Not cont OrElse Not m_blocks.ContainsKey(key) Then
            Dim recs As New List(Of String)
            Select Case cmd
                Case "DO"
                    Dim t As Date = InstNow().Date.AddDays(-1).AddHours(8)
                    For k As Integer = 0 To LogCount * 2 - 1
                        recs.Add((k + 1).ToString("00") & "PW" & Stamp(t.AddHours(k * 4)) & If(k Mod 2 = 0, "1111", "0000"))
                    Next
                Case "IH"
                    Dim n As String = CInt(Val(data)).ToString("00")
                    recs.AddRange(m_calLog.Where(Function(r) r.StartsWith(n)))
            End Select
            Dim q As New Queue(Of String)
            For k As Integer = 0 To recs.Count - 1 Step 4
                q.Enqueue(String.Join(",", recs.Skip(k).Take(4)))
            Next
            m_blocks(key) = q
        End If
        Dim blocks = m_blocks(key)
        If blocks.Count = 0 Then
            m_blocks.Remove(key)
            Return Frame("02", cmd, "R", ACK)
        End If
        Dim left As Integer = blocks.Count
        Dim body As String = ("BLOCK" & left.ToString("0000")).PadRight(15) & blocks.Dequeue()
        If blocks.Count = 0 Then m_blocks.Remove(key)
        Return Frame("02", cmd, "R", body, If(left > 1, ETB, EOT))
    End Function
End Class
