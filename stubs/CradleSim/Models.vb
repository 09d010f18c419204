' Stands in for the six cradle models and their instruments: what each one answers where the
' reply follows from the station's state (slot, serial numbers, readings, clock, pump, valves,
' calibration, bump, alarm check, flash memory). Fixed settings are in <MODEL>.txt.
Imports System.Text

Partial Friend Class Station

    Private Function NewSensor(ByVal short3 As String, ByVal name As String, ByVal unit As String, ByVal fs As Double, ByVal res As Double, ByVal air As Double, ByVal cal As Double, ParamArray alarms() As Double) As Sensor
        Dim s As New Sensor With {.Short3 = short3.PadRight(3), .Name = name, .Unit = unit, .FullScale = fs, .Resolution = res, .Air = air, .CalGas = cal, .Alarms = alarms}
        s.Decimals = If(res >= 1, 0, If(res >= 0.1, 1, 2))
        Return s
    End Function

    Private Sub StandardSensors()
        Sensors.Add(NewSensor("CH4", "CH4", "%LEL", 100, 1, 0, 50, 10, 50, 50, 0, 0))
        Sensors.Add(NewSensor("O2", "OXYGEN", "vol%", 40, 0.1, 20.9, 12, 19.5, 18, 23.5, 0, 0))
        Sensors.Add(NewSensor("H2S", "H2S", "ppm", 200, 0.1, 0, 25, 1, 10, 100, 5, 1))
        Sensors.Add(NewSensor("CO", "CO", "ppm", 2000, 1, 0, 50, 25, 50, 1200, 200, 25))
    End Sub

    Private Sub SetupGX3R(ByVal n As String)
        InstModel = "GX-3R" : InstRc = "GX-3R   "
        CradleSerial = ("3R" & n & "C").PadRight(20) : InstSerial = ("3R" & n & "I").PadRight(20)
        StandardSensors()
        FlashSize = &H100000 : BlockSize = &H100
    End Sub

    Private Sub SetupEAGLE2(ByVal n As String)
        InstModel = "EAGLE2" : InstRc = "EAGLE2"
        CradleSerial = ("E2" & n & "C").PadRight(20) : InstSerial = ("E2" & n & "I").PadRight(20)
        StandardSensors()
        FlashSize = 4194304 : BlockSize = 1024
        ' station and user ID lists, 64 names of 16 characters per page
        Values("02XS:00") = String.Join(",", Enumerable.Repeat("STATION-01".PadRight(16), 64))
        Values("02XS:FF") = Values("02XS:00")
        Values("02XZ:00") = String.Join(",", Enumerable.Repeat("USER-01".PadRight(16), 64))
    End Sub

    Private Sub SetupGX2012(ByVal n As String)
        InstModel = "GX-2012" : InstRc = "GX-2012"
        CradleSerial = ("12" & n & "C").PadRight(20) : InstSerial = ("12" & n & "I").PadRight(20)
        StandardSensors()
        FlashSize = &H80000 : BlockSize = &H200
    End Sub

    Private Sub SetupGX2009(ByVal n As String)
        InstModel = "GX-2009" : InstRc = "GX-2009"
        CradleSerial = ("09" & n & "C").PadRight(20) : InstSerial = ("09" & n & "I").PadRight(20)
        StandardSensors()
        FlashSize = 524288 : BlockSize = 512
    End Sub

    Private Sub SetupCX2(ByVal n As String)
        InstModel = "CX-2" : InstRc = "CX-2"
        CradleSerial = ("CX" & n & "C").PadRight(20) : InstSerial = ("CX" & n & "I").PadRight(20)
        ' the CX-2's second channel is its oxygen sensor (CX2 gives channel 1 the oxygen type)
        Sensors.Add(NewSensor("CO", "CO", "ppm", 500, 1, 0, 50, 25, 50, 0, 200, 25))
        Sensors.Add(NewSensor("O2", "OXYGEN", "vol%", 40, 0.1, 20.9, 12, 19.5, 18, 23.5, 0, 0))
        FlashSize = 0 : BlockSize = 0
    End Sub

    Private Sub SetupS03(ByVal n As String)
        InstModel = "GP-03" : InstRc = "GP-03"
        CradleSerial = ("03" & n & "C").PadRight(20) : InstSerial = ("03" & n & "I").PadRight(20)
        Sensors.Add(NewSensor("CH4", "CH4", "%LEL", 100, 1, 0, 50, 10, 50, 0, 0, 0))
        FlashSize = 32768 : BlockSize = 64
    End Sub

    Friend Leds As New Dictionary(Of String, String)

    ''' <summary>The cradle's answer to RC,R: what sits in its slot.</summary>
    Private Function CradleRc() As String
        Select Case CradleModel
            Case "SDM-3R" : Return "SDM-3R," & If(Docked, InstRc, "NOTUSED").PadRight(8)
            Case "SDM-03" : Return If(Docked, InstRc.PadRight(12), "NOTUSED")
            Case Else : Return If(Docked, InstRc, "NOTUSED").PadRight(7).Substring(0, 7)
        End Select
    End Function

    ''' <summary>Replies that follow from state, common to all models; Nothing leaves the reply to the table.</summary>
    Private Function Special(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal data As String, ByVal term As Char) As String
        Dim m As String = ModelSpecial(ch, cmd, subc, data, term)
        If m IsNot Nothing Then Return m
        If ch = "01" OrElse ch = "00" Then
            Select Case cmd & subc
                Case "RCR" : Return CradleRc()
                Case "R2R" : Return CradleModel
                Case "INR" : Return CradleSerial
                Case "INW" : CradleSerial = data.PadRight(20).Substring(0, 20) : Return CradleSerial
                Case "HCR" : Return Stamp(Date.Now + CradleClockOffset)
                Case "HCW" : CradleClockOffset = ParseStamp(data) - Date.Now : Return data
                Case "BPR" : Return If(PumpOn, "1", "0")
                Case "BPW" : PumpOn = (data = "1") : Return data
                Case "SVR", "BCR" : Return Valve.ToString
                Case "SVW", "BCW" : Valve = CInt(Val(data)) : Return data
                Case "DDR" : Return If(PumpOn, "0500", "0000")
                Case "RKR" : Return If(Leds.ContainsKey(data), Leds(data), "0")
                Case "RKW"
                    ' LED at a position: "position,colour"; read back by position
                    Dim p() As String = data.Split(","c)
                    If p.Length > 1 Then Leds(p(0)) = p(1)
                    Return data
                Case "EXR" : Return If(Docked, InstModel & " " & InstSerial.Trim, "")
                Case "SDR"
                    ' station log, block n (4 hex digits): the n-th test record; past the last, CR LF CR LF
                    Dim n As Integer = Convert.ToInt32(data, 16)
                    Return data & "," & If(n < m_sdLog.Count, m_sdLog(n), vbCrLf & vbCrLf)
                Case "EXW", "PCE", "PCS" : Return ACK
                Case "JBS" : ChargeStart = Date.Now : Return If(data = "", ACK, data)
                Case "JBE" : ChargeStart = Date.MinValue : Return If(data = "", ACK, data)
                Case "JBR"
                    ' charging state, then the charging time so far in seconds as 4 hex digits
                    If ChargeStart = Date.MinValue OrElse Not Docked Then Return "0,0000"
                    Return "1," & Hex(CInt(Math.Min(&HFFFF, (Date.Now - ChargeStart).TotalSeconds))).PadLeft(4, "0"c)
                Case "HAR"
                    ' 15 A/D channels and the cover lever: channel 3 sees the instrument's LED,
                    ' channel 4 hears its buzzer: the alarm check wants each to rise by its AL threshold (hex).
                    ' Lever field: magnet, change, lever, cover flags (frmMain's EnumSubStrPos); with
                    ' an instrument docked the magnet sees it, the lever is down and the cover shut.
                    Dim a(14) As String
                    For i As Integer = 0 To 14 : a(i) = "100" : Next
                    a(3) = If(Docked AndAlso LedOn AndAlso Not FaultLed, "1300", "200")
                    a(4) = If(Docked AndAlso BuzzerOn AndAlso Not FaultBuzzer, "1350", "150")
                    Return String.Join(",", a) & If(Docked, ",1011", ",0000")
            End Select
        Else
            Select Case cmd & subc
                Case "RCR" : Return InstRc
                Case "BPR" : Return If(PumpOn, "1", "0")
                Case "BPW" : PumpOn = (data = "1") : Return data
                Case "INR" : Return InstSerial
                Case "INW" : InstSerial = data.PadRight(20).Substring(0, 20) : Return InstSerial
                Case "HCR" : Return Stamp(InstNow())
                Case "HCW" : InstClockOffset = ParseStamp(data) - Date.Now : Return data
                Case "DNR" : Return PerSensor(5, Function(s) s.Fmt(s.Reading(Concentration(s))))
                Case "HAR"
                    ' 18 A/D channels; channel 0 (Li-ion) and 1 (alkaline) carry the battery voltage
                    Dim a(17) As String
                    For i As Integer = 0 To 17 : a(i) = "0100" : Next
                    a(0) = Battery.ToString("0000") : a(1) = Battery.ToString("0000")
                    a(6) = (Battery \ 2).ToString("0000") : a(2) = (Battery \ 2).ToString("0000")
                    Return String.Join(",", a)
                Case "XCW"
                    LogCount = 0 : BuildFlash()
                    Return ACK
                Case "ROW"
                    ' power off: the instrument goes silent as if taken out, until "dock" (switched on again)
                    Docked = False : PumpOn = False
                    Return ACK
                Case "RMS"
                    ' alarm test: LED, buzzer, vibration on (1) or off (0); echoed as the state now
                    Dim p() As String = data.Split(","c)
                    LedOn = p(0) = "1" : BuzzerOn = p.Length > 1 AndAlso p(1) = "1"
                    Return data
                Case "RME" : LedOn = False : BuzzerOn = False : Return ACK
            End Select
        End If
        Return Nothing
    End Function

    Private Function ModelSpecial(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal data As String, ByVal term As Char) As String
        If ch <> "02" Then Return Nothing
        If CradleModel = "SDM-3R" Then Return GX3RSpecial(cmd, subc, data)
        Return OldSpecial(cmd, subc, data, term)
    End Function

    ' ---------------------------------------------------------------- GX-3R
    Private Function GX3RSpecial(ByVal cmd As String, ByVal subc As String, ByVal data As String) As String
        Select Case cmd & subc
            Case "GJR"
                Dim l As New List(Of String)
                For i As Integer = 0 To 4
                    If i < Sensors.Count Then
                        Dim s = Sensors(i)
                        l.Add(s.Short3 & s.Name.PadRight(10) & s.Fmt(s.FullScale) & s.Fmt(s.Resolution) & s.Unit.PadRight(4))
                    Else
                        l.Add(New String("*"c, 33))
                    End If
                Next
                Return String.Join(",", l)
            Case "LIR"
                ' gas table entry "gg,ii" (sensor slot, table index): entry 1 of a fitted slot is its
                ' sensor's gas (names, full scale, resolution, unit, A1 A2 A3 STEL TWA, calibration gas,
                ' then low/high limits of A1, STEL, TWA and calibration gas); the rest are undefined.
                ' Every field ends with a comma, as the reader takes the last one as a number too.
                Dim p() As String = data.Split(","c)
                Dim g As Integer = Convert.ToInt32(p(0), 16), idx As Integer = Convert.ToInt32(p(1), 16)
                If g >= Sensors.Count OrElse idx <> 1 Then Return data & ",***,**********," & String.Join(",", Enumerable.Repeat("********", 17)) & ","
                Dim s = Sensors(g)
                Return data & "," & s.Short3 & "," & s.Name.PadRight(10) & "," & s.Fmt(s.FullScale) & "," & s.Fmt(s.Resolution) & "," & s.Unit.PadRight(4) & "," &
                    String.Join(",", s.Alarms.Select(Function(v) s.Fmt(v))) & "," & s.Fmt(s.CalGas) & "," &
                    String.Join(",", {0, s.FullScale, 0, s.FullScale, 0, s.FullScale, s.Resolution, s.FullScale}.Select(Function(v) s.Fmt(v))) & ","
            Case "A1R", "A2R", "A3R", "ASR", "AWR"
                Dim k As Integer = Array.IndexOf({"A1", "A2", "A3", "AS", "AW"}, cmd)
                Return PerSensor(5, Function(s) s.Fmt(s.Alarms(k)))
            Case "A1W", "A2W", "A3W", "ASW", "AWW"
                Dim k As Integer = Array.IndexOf({"A1", "A2", "A3", "AS", "AW"}, cmd)
                SetPerSensor(data, Sub(s, v) s.Alarms(k) = v)
                Return data
            Case "SNS" : Return Values("02SN")   ' N2 calibration enabled (1) or not
            Case "SAR" : Return PerSensor(5, Function(s) s.Fmt(s.CalGas))
            Case "SAW" : SetPerSensor(data, Sub(s, v) s.CalGas = v) : Return data
            Case "SZW"
                ' zero calibration in clean air: a sensor whose zero drifted by more than 10 % of
                ' full scale (or oxygen off 20.9 by more than 2) fails ("1") and keeps its drift; a passed one answers "0" (SZ,C).
                m_zeroResult = ""
                For Each s In Sensors
                    Dim ok As Boolean = Math.Abs(s.Reading(s.Air) - s.Air) <= If(s.Air > 0, 2.0, s.FullScale * 0.1)
                    If ok Then s.Offset = 0 : If s.Air > 0 Then s.Span = 1
                    m_zeroResult &= If(ok, "0", "1")
                Next
                Return ACK
            Case "SZC" : Return m_zeroResult.PadRight(5, "0"c)   ' an empty slot has nothing to fail
            Case "SZR" : Return String.Join(",", Enumerable.Range(0, 6).Select(Function(i) If(i < Sensors.Count, Hex(CInt(8000 + Sensors(i).Offset * 10)).PadLeft(8, "0"c), "00000000"))) & ",+    0.0,+    0.0"
            Case "S2W" : Return SpanCalibration(data, 20)
            Case "S2C" : Return m_spanResult.PadRight(5, "-"c)
            Case "S2R"
                Dim sno As String = CradleSerial
                Dim h = Function(i As Integer) Hex(CInt(If(i < Sensors.Count, Sensors(i).Span * 1000, 0))).PadLeft(8, "0"c)
                Return sno & "," & h(0) & "," & h(0) & "," & sno & "," & h(1) & "," & sno & "," & h(2) & "," & h(2) & "," &
                    sno & "," & h(3) & "," & h(3) & "," & sno & "," & h(4) & ",+    0.0"
            Case "SOR" : Return String.Join(",", Enumerable.Range(0, 5).Select(Function(i) m_lastCal(i)))
            Case "BOR" : Return String.Join(",", Enumerable.Range(0, 5).Select(Function(i) m_lastBump(i)))
            Case "H1R", "H3R" : Return String.Join(",", Enumerable.Range(0, 5).Select(Function(i) If(cmd = "H1", m_calSdm(i), m_bumpSdm(i)).PadRight(20)))
            Case "D2W" : Return Bump(data)
            Case "D3W"
                ' fast bump record: the instrument stores what the PC judged and answers its clock
                Return Stamp(InstNow())
        End Select
        Return Nothing
    End Function

    Private m_zeroResult As String = ""
    Private m_spanResult As String = ""
    Private m_lastCal() As String = Enumerable.Repeat("000101000000,********,********", 5).ToArray()
    Private m_lastBump() As String = Enumerable.Repeat("000101000000,********,********", 5).ToArray()
    Private m_calSdm() As String = Enumerable.Repeat("", 5).ToArray()
    Private m_bumpSdm() As String = Enumerable.Repeat("", 5).ToArray()

    Private Sub SetPerSensor(ByVal data As String, ByVal setter As Action(Of Sensor, Double))
        Dim p() As String = data.Split(","c)
        For i As Integer = 0 To Math.Min(p.Length, Sensors.Count) - 1
            If Not p(i).Contains("*") AndAlso p(i).Trim <> "" Then setter(Sensors(i), Num(p(i)))
        Next
    End Sub

    ''' <summary>Span calibration with the gas values sent after the first skip characters (the
    ''' cradle serial): a sensor reading within 50 % of the gas passes ("0" in S2,C, "1" failed) and is set to read it.</summary>
    Private Function SpanCalibration(ByVal data As String, ByVal skip As Integer) As String
        Dim sno As String = data.Substring(0, Math.Min(skip, data.Length)).Trim
        Dim p() As String = data.Substring(Math.Min(skip + 1, data.Length)).Split(","c)
        m_spanResult = ""
        Dim hist As New List(Of Tuple(Of Integer, Double, Double, Boolean))
        For i As Integer = 0 To Sensors.Count - 1
            If i >= p.Length OrElse p(i).Contains("*") OrElse p(i).Trim = "" Then m_spanResult &= "-" : Continue For
            Dim s = Sensors(i), gas As Double = Num(p(i))
            Dim before As Double = s.Reading(gas)
            Dim ok As Boolean = gas > 0 AndAlso Math.Abs(before - gas) <= gas * 0.5
            ' adjusted so the gas reads as its value
            If ok Then s.Span = (gas - s.Offset) / gas
            m_spanResult &= If(ok, "0", "1")
            m_lastCal(i) = Stamp(InstNow()) & "," & s.Fmt(before) & "," & s.Fmt(s.Reading(gas))
            m_calSdm(i) = sno
            hist.Add(Tuple.Create(i, before, s.Reading(gas), Not ok))
        Next
        AddHistory(False, sno, hist)
        Return ACK
    End Function

    ''' <summary>GX-3R bump test (D2,W serial(20),threshold(2),5 gas values): each tested sensor
    ''' reads the gas; it passes ("0") when the reading is within threshold % of the gas,
    ''' fails ("1") otherwise. Reply: judgements, then result and test gas per sensor, then the date.</summary>
    Private Function Bump(ByVal data As String) As String
        Dim sno As String = data.Substring(0, 20).Trim
        Dim p() As String = data.Substring(21).Split(","c)
        Dim limit As Double = Val(p(0)) / 100
        Dim judge As String = "", fields As New List(Of String)
        Dim now As String = Stamp(InstNow())
        Dim hist As New List(Of Tuple(Of Integer, Double, Double, Boolean))
        For i As Integer = 0 To 4
            Dim g As String = If(i + 1 < p.Length, p(i + 1), "********")
            If i >= Sensors.Count OrElse g.Contains("*") OrElse g.Trim = "" Then
                judge &= "0" : fields.Add("********") : fields.Add("********")
                Continue For
            End If
            Dim s = Sensors(i), gas As Double = Num(g)
            Dim r As Double = s.Reading(gas)
            Dim ok As Boolean = Math.Abs(r - gas) <= Math.Abs(gas - s.Air) * limit
            judge &= If(ok, "0", "1")
            fields.Add(s.Fmt(r)) : fields.Add(s.Fmt(gas))
            m_lastBump(i) = now & "," & s.Fmt(gas) & "," & s.Fmt(r)
            m_bumpSdm(i) = sno
            hist.Add(Tuple.Create(i, r, gas, Not ok))
        Next
        AddHistory(True, sno, hist)
        Return judge & "," & String.Join(",", fields) & "," & now
    End Function

    ' ---------------------------------------------------------------- flash memory
    ''' <summary>Blank flash (0xFF) with LogCount power on/off records at the start of the
    ''' instrument's power area (GX-3R, or PowerArea of the other models): 2-byte big-endian number, date as binary yy MM dd HH mm ss, then 1 = on / 0 = off; the GX-3R also has an interval trend from the first power on.</summary>
    Friend Sub BuildFlash()
        If FlashSize = 0 Then Return
        ReDim Flash(FlashSize - 1)
        For i As Integer = 0 To Flash.Length - 1 : Flash(i) = &HFF : Next
        Dim base As Integer = 0, recSize As Integer = &H100
        If CradleModel <> "SDM-3R" AndAlso Not PowerArea(base, recSize) Then Return
        Dim t As Date = Date.Now.Date.AddDays(-1).AddHours(8)
        For k As Integer = 0 To LogCount * 2 - 1
            Dim a As Integer = base + k * recSize
            If a + 9 > Flash.Length Then Exit For
            Dim d As Date = t.AddHours(k * 4)
            Flash(a) = CByte((k + 1) >> 8) : Flash(a + 1) = CByte((k + 1) And &HFF)
            Flash(a + 2) = CByte(d.Year Mod 100) : Flash(a + 3) = CByte(d.Month) : Flash(a + 4) = CByte(d.Day)
            Flash(a + 5) = CByte(d.Hour) : Flash(a + 6) = CByte(d.Minute) : Flash(a + 7) = CByte(d.Second)
            Flash(a + 8) = CByte(If(k Mod 2 = 0, 1, 0))
        Next
        If CradleModel = "SDM-3R" AndAlso LogCount > 0 Then AddInterval(t)
    End Sub

    ''' <summary>A GX-3R log record header as GX3R.SetHeader reads it, into r: EE EE, number, type,
    ''' user (5), station (21), serial (38), interval (58); per sensor a 28-byte block gas+slot with
    ''' name, full scale, resolution, decimals | unit &lt;&lt; 4, A1 A2 STEL TWA, LEL factor, A3; an end
    ''' byte, the date (binary yy MM dd HH mm ss), lunch break, A1 hold. Returns the offset after it.
    ''' The other models' headers have 26-byte gas blocks (no A3).</summary>
    Private Function Header3R(ByVal r() As Byte, ByVal n As Integer, ByVal typ As Byte, ByVal gas As Integer, ByVal d As Date, Optional ByVal blockSize As Integer = 28) As Integer
        For i As Integer = 0 To 255 : r(i) = &HFF : Next
        Dim id = Function(k As String) If(Values.ContainsKey(k & ":00"), Values(k & ":00"), If(Values.ContainsKey(k & ":**"), Values(k & ":**"), If(Values.ContainsKey(k & ":****"), Values(k & ":****"), If(Values.ContainsKey(k), Values(k), ""))))
        r(0) = &HEE : r(1) = &HEE : Put2(r, 2, n) : r(4) = typ
        PutText(r, 5, id("02XZ"), 16) : PutText(r, 21, id("02XS"), 16) : r(37) = 0
        PutText(r, 38, InstSerial, 20) : Put2(r, 58, 60)
        Dim o As Integer = 60
        For i As Integer = 0 To Sensors.Count - 1
            Dim s = Sensors(i)
            r(o) = CByte(gas + i) : PutText(r, o + 1, s.Name, 10)
            Put2(r, o + 11, Code(s.FullScale, s)) : Put2(r, o + 13, Code(s.Resolution, s))
            r(o + 15) = CByte(s.Decimals Or (Array.IndexOf({"vol%", "%LEL", "ppm"}, s.Unit) << 4))
            Put2(r, o + 16, Code(s.Alarms(0), s)) : Put2(r, o + 18, Code(s.Alarms(1), s))
            Put2(r, o + 20, Code(s.Alarms(3), s)) : Put2(r, o + 22, Code(s.Alarms(4), s))
            r(o + 24) = &HDD : r(o + 25) = &HDD : If blockSize > 26 Then Put2(r, o + 26, Code(s.Alarms(2), s))
            o += blockSize
        Next
        r(o) = 0
        r(o + 1) = CByte(d.Year Mod 100) : r(o + 2) = CByte(d.Month) : r(o + 3) = CByte(d.Day)
        r(o + 4) = CByte(d.Hour) : r(o + 5) = CByte(d.Minute) : r(o + 6) = CByte(d.Second)
        r(o + 7) = 0 : r(o + 8) = 0
        Return o + 9
    End Function

    Private Sub PutText(ByVal r() As Byte, ByVal st As Integer, ByVal text As String, ByVal len As Integer)
        Array.Copy(Latin1.GetBytes(text.PadRight(len).Substring(0, len)), 0, r, st, len)
    End Sub

    Private Shared Sub Put2(ByVal r() As Byte, ByVal st As Integer, ByVal v As Integer)
        r(st) = CByte((v >> 8) And &HFF) : r(st + 1) = CByte(v And &HFF)
    End Sub

    Private Shared Function Code(ByVal v As Double, ByVal s As Sensor) As Integer
        Return CInt(Math.Round(Math.Abs(v) * 10 ^ s.Decimals)) And &HFFFF
    End Function

    ''' <summary>GX-3R calibration/bump history: one 256-byte record per gas application in the next
    ''' free slot of 0x70000-0x9FFFF, as GX3R.CalibrationHistoryFileRead reads it: a header with gas
    ''' blocks 0x42+slot, the cradle serial, two bytes, then 7-byte entries (0x60+slot calibration /
    ''' 0x70+slot bump, two readings, judge 1 passed / 0 failed, sign) and 0xFF. A failed calibration
    ''' has no after reading (FE FE, which the reader stores as -118 and frmStatus lists as failed).
    ''' entries: slot, first reading, second reading, failed. The other models keep theirs in their own layout (OldHistory).</summary>
    Private Sub AddHistory(ByVal bump As Boolean, ByVal sdm As String, ByVal entries As List(Of Tuple(Of Integer, Double, Double, Boolean)))
        If CradleModel <> "SDM-3R" Then OldHistory(bump, entries) : Return
        Dim a As Integer = &H70000
        While a < &HA0000 AndAlso Flash(a) <> &HFF : a += &H100 : End While
        If a >= &HA0000 OrElse entries.Count = 0 Then Return
        Dim r(255) As Byte
        Dim o As Integer = Header3R(r, (a - &H70000) \ &H100 + 1, 0, &H42, InstNow())
        PutText(r, o, sdm, 20) : r(o + 20) = 0 : r(o + 21) = 0
        o += 22
        For Each e In entries
            Dim s As Sensor = Sensors(e.Item1)
            r(o) = CByte(If(bump, &H70, &H60) + e.Item1)
            Put2(r, o + 1, Code(e.Item2, s)) : Put2(r, o + 3, If(e.Item4 AndAlso Not bump, &HFEFE, Code(e.Item3, s)))
            r(o + 5) = CByte(If(e.Item4, 0, 1)) : r(o + 6) = CByte(If(e.Item2 < 0, 1, 0))
            o += 7
        Next
        Array.Copy(r, 0, Flash, a, 256)
        AddSdRecord(bump, sdm, entries)
    End Sub

    Private m_sdLog As New List(Of String)

    ''' <summary>The SDM-3R station's own log of a test (read with SD,R), as text lines "LABEL:" TAB
    ''' one value per sensor, ending with an empty line: a calibration gives CAL GAS (the sensor's
    ''' calibration gas), BEFORE CAL and AFTER CAL; a bump TEST GAS and TEST RESULT.</summary>
    Private Sub AddSdRecord(ByVal bump As Boolean, ByVal sdm As String, ByVal entries As List(Of Tuple(Of Integer, Double, Double, Boolean)))
        Dim row = Function(label As String, f As Func(Of Sensor, Tuple(Of Integer, Double, Double, Boolean), String)) label & vbTab & String.Join(vbTab, entries.Select(Function(e) f(Sensors(e.Item1), e).Trim)) & vbCrLf
        Dim d As Date = InstNow()
        m_sdLog.Add("MODEL        :" & vbTab & InstModel & vbCrLf & "SERIAL NO    :" & vbTab & InstSerial & vbCrLf &
            "SDM SERIAL NO:" & vbTab & sdm & vbCrLf & "DATE TIME    :" & vbTab & d.ToString("yyyy/MM/dd") & vbTab & d.ToString("HH:mm:ss") & vbCrLf &
            "ITEM         :" & vbTab & If(bump, "BUMP TEST", "CALIBRATION") & vbCrLf & row("GAS NAME     :", Function(s, e) s.Name) &
            row("FULL SCALE   :", Function(s, e) s.Fmt(s.FullScale)) &
            If(bump, row("TEST GAS     :", Function(s, e) s.Fmt(e.Item3)) & row("TEST RESULT  :", Function(s, e) s.Fmt(e.Item2)),
                row("CAL GAS      :", Function(s, e) s.Fmt(s.CalGas)) & row("BEFORE CAL   :", Function(s, e) s.Fmt(e.Item2)) & row("AFTER CAL    :", Function(s, e) s.Fmt(e.Item3))) &
            row("PASS/FAIL?   :", Function(s, e) If(e.Item4, "FAIL", "PASS")) & vbCrLf)
    End Sub

    ''' <summary>GX-3R interval trend at 0x3E000 (GX3R.IntervalTrendFileRead): a header with gas
    ''' blocks 0x22+slot, then EE EE and 4-byte samples (reading, 0x80+slot, repeat count): the
    ''' clean-air reading of each sensor every 60 s for half an hour from d.</summary>
    Private Sub AddInterval(ByVal d As Date)
        Dim r(255) As Byte
        Dim o As Integer = Header3R(r, 1, 0, &H22, d)
        r(o) = &HEE : r(o + 1) = &HEE
        o += 2
        For i As Integer = 0 To Sensors.Count - 1
            Put2(r, o, Code(Sensors(i).Reading(Sensors(i).Air), Sensors(i)))
            r(o + 2) = CByte(&H80 + i) : r(o + 3) = 30
            o += 4
        Next
        Array.Copy(r, 0, Flash, &H3E000, 256)
    End Sub

    ''' <summary>Raw flash memory, no frame, no checksum: EP,R,&lt;4 hex block&gt; one block, EP,R
    ''' with no data the whole memory (EAGLE2), DL,R,&lt;6 hex address&gt;,&lt;4 hex blocks&gt; and
    ''' EF,R (EAGLE2's 8 KB FRAM, blank). CX-2 logs come in ETB-ended frames instead.</summary>
    Private Function Binary(ByVal ch As String, ByVal cmd As String, ByVal subc As String, ByVal data As String) As Byte()
        If ch <> "02" OrElse subc <> "R" Then Return Nothing
        If CradleModel = "SDM-CX2" Then
            If cmd = "DO" OrElse cmd = "IH" OrElse cmd = "DJ" OrElse cmd = "DR" Then Return CX2Block(cmd, data)
            Return Nothing
        End If
        If Flash Is Nothing Then Return Nothing
        Select Case cmd
            Case "EP"
                If data.Trim = "" Then Return CType(Flash.Clone(), Byte())
                Return Slice(Convert.ToInt32(data.Trim, 16) * BlockSize, BlockSize)
            Case "DL"
                Dim p() As String = data.Split(","c)
                Return Slice(Convert.ToInt32(p(0), 16), Convert.ToInt32(p(1), 16) * BlockSize)
            Case "EF"
                Return Enumerable.Repeat(CByte(&HFF), 8192).ToArray()
        End Select
        Return Nothing
    End Function

    Private Function Slice(ByVal start As Integer, ByVal len As Integer) As Byte()
        Dim b(len - 1) As Byte
        For i As Integer = 0 To len - 1
            b(i) = If(start + i >= 0 AndAlso start + i < Flash.Length, Flash(start + i), CByte(&HFF))
        Next
        Return b
    End Function
End Class
