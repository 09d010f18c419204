' Checks that each instrument model's log readers turn a made-up flash dump into rows of the log
' database, calling the devices' non-public members by reflection. Each test gets its own
' temporary folder, settings file and log database, and a new frmMain as g_MainForm; the previous
' globals are put back afterwards. Docked fills a device with what docking would have read.
' PowerDump writes an erased dump holding two power records. ReadDump runs a reader inside a
' transaction on the shared connection, and Rows flattens a query into strings for comparison.
Imports System.IO
Imports System.Reflection
Imports DockingE2

''' <summary>Download logs of EAGLE2, GX-2012, GX-2009, CX-2 and the 03 series: each model's log data
''' through its own readers into the log database.</summary>
<TestFixture>
Public Class ModelLogTests

    Private m_Dir As String
    ''' <summary>
    ''' One connection per test, shared by ReadDump, Rows and the direct SQL of the tests, opened in
    ''' setup and closed in teardown.
    ''' </summary>
    Private m_Db As General.OleDbCon
    Private m_OldSetting As Setting, m_OldMain As frmMain

    <SetUp>
    Public Sub CreateLogDatabase()
        m_Dir = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        ' The globals are saved so teardown can restore them, which keeps each test's settings and
        ' form out of later fixtures.
        m_OldSetting = g_Setting : m_OldMain = g_MainForm
        g_Setting = New Setting(Path.Combine(m_Dir, "setting.ini"))
        g_Setting.DataLocation = Path.Combine(m_Dir, "SDMLog.mdb")
        CreateLogDbIfMissing(g_Setting.DataLocation)
        g_MainForm = New frmMain()
        m_Db = New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
    End Sub

    <TearDown>
    Public Sub DeleteLogDatabase()
        ' The connection is closed before the folder is deleted, so that the database file is no
        ' longer held open by this fixture when it is removed.
        m_Db.Disconnect()
        g_MainForm = m_OldMain : g_Setting = m_OldSetting
        Try
            ' An IOException during cleanup is ignored, so a locked file leaves the temporary
            ' folder behind rather than failing the test.
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>A docked instrument as its class knows it after the reads on docking.</summary>
    Private Shared Function Docked(ByVal dev As BaseDevice, ByVal serial As String) As BaseDevice
        ' ReadDump passes this ID to the reader as its id argument.
        dev.ID = 1
        dev.SerialNo = serial
        SetRead(dev, "m_SerialNumber", serial)
        SetRead(dev, "m_RomNumber", "1.10")
        ' Station and user are plain string fields: m_User gets USER-01 and m_Station gets
        ' STATION-01, the values the expected header rows carry.
        For Each f As String In New String() {"m_Station", "m_User"}
            GetType(BaseDevice).GetField(f, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dev, If(f = "m_User", "USER-01", "STATION-01"))
        Next
        Return dev
    End Function

    ''' <summary>Sets the Read member of a device's command structure (m_X.Read = value).</summary>
    Private Shared Sub SetRead(ByVal dev As Object, ByVal field As String, ByVal value As Object)
        Dim f As FieldInfo = GetType(BaseDevice).GetField(field, BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The field holds a structure, so GetValue returns a boxed copy. Read is set on that box,
        ' and the box has to be written back to the field, or the change would be lost.
        Dim box As ValueType = CType(f.GetValue(dev), ValueType)
        box.GetType().GetField("Read").SetValue(box, value)
        f.SetValue(dev, box)
    End Sub

    Private Shared Function Run(ByVal dev As Object, ByVal method As String, ByVal ParamArray args() As Object) As Object
        ' GetMethod is given only NonPublic and Instance, so it finds non-public instance methods
        ' only.
        Return dev.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dev, args)
    End Function

    ''' <summary>An erased flash dump with power on/off records of recSize bytes from address base:
    ''' number, yy MM dd HH mm ss, 1 = on / 0 = off.</summary>
    Private Function PowerDump(ByVal size As Integer, ByVal base As Integer, ByVal recSize As Integer) As String
        ' Every byte starts as FF, so everything outside the two records reads as erased flash.
        Dim dump(size - 1) As Byte
        For i As Integer = 0 To dump.Length - 1
            dump(i) = &HFF
        Next
        ' Record 1 is the bytes 0 1 (number 1), then 24 5 3 8 0 0, which reads as 2024-05-03
        ' 08:00:00, then 1 for on. Record 2, recSize bytes later, is number 2 at 12:30:00 with 0
        ' for off.
        Array.Copy(New Byte() {0, 1, 24, 5, 3, 8, 0, 0, 1}, 0, dump, base, 9)
        Array.Copy(New Byte() {0, 2, 24, 5, 3, 12, 30, 0, 0}, 0, dump, base + recSize, 9)
        ' Every call writes the same file name, so the newest dump replaces the last one.
        Dim file As String = Path.Combine(m_Dir, "dump.DAT")
        IO.File.WriteAllBytes(file, dump)
        Return file
    End Function

    ''' <summary>Runs a reader (id, connection, dump file) in the download's transaction.</summary>
    Private Sub ReadDump(ByVal dev As BaseDevice, ByVal reader As String, ByVal dump As String)
        ' If the reader does not return 0, the assertion throws before CommitTrans is reached.
        m_Db.BeginTrans()
        Assert.AreEqual(0, Run(dev, reader, dev.ID, m_Db, dump))
        m_Db.CommitTrans()
    End Sub

    Private Function Rows(ByVal sql As String) As String()
        Dim l As New List(Of String)
        Dim dr As System.Data.Common.DbDataReader = m_Db.SelectSql(sql)
        While dr.Read()
            Dim v As New List(Of String)
            For i As Integer = 0 To dr.FieldCount - 1
                ' Dates are cut to the minute, for example 2024-05-03 08:00. Other values are
                ' turned into trimmed strings, and the fields of a row are joined with single
                ' spaces.
                v.Add(If(TypeOf dr.GetValue(i) Is Date, CDate(dr.GetValue(i)).ToString("yyyy-MM-dd HH:mm"), CStr(dr.GetValue(i)).Trim))
            Next
            l.Add(String.Join(" ", v))
        End While
        dr.Close()
        Return l.ToArray()
    End Function

    ''' <summary>The two records of PowerDump, stored under the model's power header.</summary>
    Private Sub AssertPowerRows(ByVal model As String, ByVal serial As String)
        ' The header part ends with a space, so the record's own fields can be appended straight
        ' after it.
        Dim head As String = model & " " & serial & " USER-01 "
        ' TYPES = 7 limits the result to power headers. Ordering by the event's SEQNO keeps the
        ' two records in the order they were written.
        Assert.AreEqual(New String() {head & "1 2024-05-03 08:00 1", head & "2 2024-05-03 12:30 0"},
            Rows("SELECT H.MODEL, H.SERIALNO, H.USERID, E.LOGCNT, E.DATES, E.POWER_TYPE <> 0 FROM POWER_EVENT E, LOG_HEAD H WHERE E.RELNO = H.SEQNO AND H.TYPES = 7 ORDER BY E.SEQNO"))
    End Sub

    <Test>
    Public Sub GX2009PowerRecordsAreStored()
        Dim dev As BaseDevice = Docked(New GX2009(), "090001")
        ' A 512 KB dump with the records 256 bytes apart, starting at address 0.
        ReadDump(dev, "PowerOnOffEventFileRead", PowerDump(524288, 0, 256))
        AssertPowerRows("GX-2009", "090001")
    End Sub

    ''' <summary>The power records get a power header of their own even where the serial has a
    ''' calibration history header already.</summary>
    <Test>
    Public Sub GX2012PowerRecordsGoUnderAPowerHeader()
        ' A calibration header of type 3 for the same serial is inserted first. The expected rows
        ' still hang under a type 7 header, which shows that the power records do not reuse the
        ' existing header.
        m_Db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, NAMES, TYPES, MODEL, SERIALNO, USERID, STATIONID) VALUES (1, 'Calibration Histories', 3, 'GX-2012', '120001', 'USER-01', 'STATION-01')")
        Dim dev As BaseDevice = Docked(New GX2012(), "120001")
        ReadDump(dev, "PowerOnOffEventFileRead", PowerDump(&H80000, 0, &H100))
        AssertPowerRows("GX-2012", "120001")
    End Sub

    <Test>
    Public Sub EAGLE2PowerRecordsAreStored()
        Dim dev As BaseDevice = Docked(New EAGLE2(), "E20001")
        ' Besides the fields Docked sets, the EAGLE2 gets the m_station_user selection and the
        ' first entries of its UserID and StationID lists.
        SetRead(dev, "m_station_user", New BaseCommunication.StructureCommandResponse24.StructureBuff With {.Station = 1, .User = 1})
        dev.UserID.Read.List(0) = "USER-01"
        dev.StationID.Read.List(0) = "STATION-01"
        ' A 4 MB dump with the records 16 bytes apart, starting at &H3F8000.
        ReadDump(dev, "PowerOnOffEventFileRead", PowerDump(4194304, &H3F8000, 16))
        AssertPowerRows("EAGLE2", "E20001")
    End Sub

    ''' <summary>GX-2012 calibration history record (header with a CH4 channel, a failed calibration:
    ''' before 50, after FE FE) read as a download reads it.</summary>
    <Test>
    Public Sub GX2012CalibrationHistoryIsStored()
        Dim dev As BaseDevice = Docked(New GX2012(), "120001")
        ' PowerDump is reused only to get an erased 512 KB file; the calibration record is then
        ' written at &H70000.
        Dim file As String = PowerDump(&H80000, 0, &H100)
        Dim dump() As Byte = IO.File.ReadAllBytes(file)
        ' Each offset given to put is relative to &H70000.
        Dim put As Action(Of Integer, Byte()) = Sub(ByVal at As Integer, ByVal b() As Byte) Array.Copy(b, 0, dump, &H70000 + at, b.Length)
        put(0, New Byte() {&HEE, &HEE, 0, 1, 0})
        put(38, Text.Encoding.ASCII.GetBytes("120001".PadRight(20))) : put(58, New Byte() {0, 60, &H22})
        put(61, Text.Encoding.ASCII.GetBytes("CH4".PadRight(10)))
        put(71, New Byte() {0, 100, 0, 1, &H10, 0, 10, 0, 50, &HDD, &HDD, &HDD, &HDD, &HDD, &HDD, 0, 24, 5, 3, 8, 0, 0, 0, 0, 0, &H60, 0, 50, &HFE, &HFE})
        IO.File.WriteAllBytes(file, dump)
        m_Db.BeginTrans()
        Assert.AreEqual(0, Run(dev, "CalibrationHistoryFileRead", "", New DateTime(1899, 12, 31), m_Db, file, True))
        m_Db.CommitTrans()
        ' The expected row gives the before value as 50 and the after value as -118 for the FE FE
        ' bytes.
        Assert.AreEqual(New String() {"Calibration Histories 3 120001 2024-05-03 08:00 CH4 50 -118"},
            Rows("SELECT H.NAMES, H.TYPES, C.SERIALNO, C.DATES, C.GAS1NAME, C.GAS1BEFORE, C.GAS1AFTER FROM CHISTORY C, LOG_HEAD H WHERE C.RELNO = H.SEQNO"))
    End Sub

    ''' <summary>03 series interval log (header with a CH4 channel, three readings of 5 %LEL, trailer),
    ''' stored once however often it is downloaded.</summary>
    <Test>
    Public Sub Series03IntervalIsStored()
        Dim dev As BaseDevice = Docked(New sereis03(), "030001")
        ' A 32 KB erased dump, with the interval log written from offset 6144 onward.
        Dim dump(32767) As Byte
        For i As Integer = 0 To dump.Length - 1
            dump(i) = &HFF
        Next
        Dim a As Integer = 6144
        Dim put As Action(Of Integer, Byte()) = Sub(ByVal at As Integer, ByVal b() As Byte) Array.Copy(b, 0, dump, a + at, b.Length)
        ' Text fields are space-padded to their fixed width before being encoded as ASCII.
        Dim ascii As Func(Of String, Integer, Byte()) = Function(ByVal t As String, ByVal n As Integer) Text.Encoding.ASCII.GetBytes(t.PadRight(n))
        put(0, New Byte() {&HEE, &HEE, 0, 1, 0})
        put(5, ascii("USER-01", 16)) : put(21, ascii("STATION-01", 17)) : put(38, ascii("030001", 20))
        put(58, New Byte() {0, 60, 2}) : put(61, ascii("CH4", 10))
        put(71, New Byte() {0, 100, 0, 1, &H10, 0, 10, 0, 50, &HDD, &HDD, &HDD, &HDD, &HDD, &HDD, 1, 24, 5, 3, 8, 0, 0, 0, 0})
        put(95, New Byte() {&HEE, &HEE, 0, 5, &H10, 3})
        put(101, New Byte() {&HEE, &HEE, 0, 0, &H20, 0, 5, 0, 5, 24, 5, 3, 8, 1, 0, 0, 5, 24, 5, 3, 8, 1, 0, &H26, 24, 5, 3, 8, 3, 0})
        Dim file As String = Path.Combine(m_Dir, "dump.DAT")
        IO.File.WriteAllBytes(file, dump)
        ReadDump(dev, "IntervalTrendFileRead", file)
        ' Because LOG_HEAD must end up with exactly one row, this second run also shows that a
        ' repeat download adds no second header.
        ReadDump(dev, "IntervalTrendFileRead", file)   ' a second download finds the log stored
        Assert.AreEqual(New String() {"iv03080000_030001 1 030001 2024-05-03 08:00 2024-05-03 08:03 60 CH4 5 %LEL"},
            Rows("SELECT NAMES, TYPES, SERIALNO, DATES, [LAST], [INTERVAL], GAS1NAME, GAS1MAX, GAS1UNIT FROM LOG_HEAD"))
    End Sub

    ''' <summary>CX-2 interval: events of both sensors at one time make one event row.</summary>
    <Test>
    Public Sub CX2IntervalEventsAreStored()
        Dim dev As BaseDevice = Docked(New CX2(), "CX0001")
        Dim d As Date = #5/3/2024 8:00:00 AM#
        Dim f As FieldInfo = GetType(CX2).GetField("GasBase", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' GasBase is a structure too, so the same copy, change and write-back pattern is used as
        ' in SetRead.
        Dim gb As ValueType = CType(f.GetValue(dev), ValueType)
        For Each kv As Object() In New Object()() {New Object() {"SerialNo", "CX0001"}, New Object() {"UserID", "USER-01"}, New Object() {"StationID", "STATION-01"}, New Object() {"Names", "INT0001"}, New Object() {"Dates", d}, New Object() {"Last", d.AddHours(1)}, New Object() {"FolderID", "1"}}
            Dim m As FieldInfo = gb.GetType().GetField(CStr(kv(0)))
            ' Convert.ChangeType turns each value into the member's own type before it is set.
            m.SetValue(gb, Convert.ChangeType(kv(1), m.FieldType))
        Next
        f.SetValue(dev, gb)
        ' Both sensors, 0 and 1, log an event at 08:05. The expected result is a single row
        ' carrying -150 and -151 side by side.
        Run(dev, "AddEvents", 0, d.AddMinutes(5), -150L, d, "")
        Run(dev, "AddEvents", 1, d.AddMinutes(5), -151L, d, "")
        m_Db.BeginTrans()
        ' InsertInterval writes the header from GasBase together with the collected events, inside
        ' a transaction on the test's connection.
        Run(dev, "InsertInterval", m_Db)
        m_Db.CommitTrans()
        Assert.AreEqual(New String() {"INT0001 1 CX0001 2024-05-03 08:05 -150 -151"}, Rows("SELECT H.NAMES, H.TYPES, H.SERIALNO, E.DATETIMES, E.GAS1EVENT, E.GAS2EVENT FROM INTERVAL_EVENT E, LOG_HEAD H WHERE E.RELNO = H.SEQNO"))
    End Sub
End Class
