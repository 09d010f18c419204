' Builds an erased 1 MB flash image by hand, writes two power records and one calibration record
' into it, and saves it as serial_model.DAT. It then runs GX3R's private ReadLog on that file for
' an instrument with ID 1 and serial 3R0001. The log database is read back afterwards: the power
' events joined to their header, and the single calibration history row. The global setting and
' main form are swapped for the test and restored in Finally, where the temporary folder is also
' removed.
Imports System.IO
Imports System.Reflection
Imports DockingE2

''' <summary>The GX-3R's jobs through its own class.</summary>
<TestFixture>
Public Class GX3RTests

    ''' <summary>Download logs: a flash-memory dump goes through ReadLog (all the log readers) into the log database.</summary>
    <Test>
    Public Sub AFlashDumpIsDecodedIntoTheLogDatabase()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim oldSetting As Setting = g_Setting, oldMain As frmMain = g_MainForm
        Try
            g_Setting = New Setting(Path.Combine(dir, "setting.ini"))
            g_Setting.DataLocation = Path.Combine(dir, "SDMLog.mdb")
            CreateLogDbIfMissing(g_Setting.DataLocation)
            g_MainForm = New frmMain()

            ' erased 1 MB flash with two records in the power area: number, yy MM dd HH mm ss, 1 = on / 0 = off,
            Dim dump(&HFFFFF) As Byte
            ' Every byte that the records below do not overwrite stays &HFF, as in erased flash.
            For i As Integer = 0 To dump.Length - 1
                dump(i) = &HFF
            Next
            ' Two 9-byte power records, one at offset 0 and one at &H100.
            Array.Copy(New Byte() {0, 1, 24, 5, 3, 8, 0, 0, 1}, 0, dump, 0, 9)
            Array.Copy(New Byte() {0, 2, 24, 5, 3, 12, 30, 0, 0}, 0, dump, &H100, 9)
            ' and one calibration record: user, station, serial; CO in slot 0 (2000 ppm, A1 25, A2 50,
            ' STEL 200, TWA 25, A3 1200); date, cradle serial; then CO read 48 before and 50 after, passed
            Dim put As Action(Of Integer, Byte()) = Sub(at As Integer, b As Byte()) Array.Copy(b, 0, dump, &H70000 + at, b.Length)
            ' Pads with spaces to n, then takes the ASCII bytes, so "CO" fills 10 bytes; a longer
            ' string is not cut.
            Dim text As Func(Of String, Integer, Byte()) = Function(t As String, n As Integer) System.Text.Encoding.ASCII.GetBytes(t.PadRight(n))
            ' put offsets count from &H70000, so put(61, ...) lands at &H7003D.
            put(0, New Byte() {&HEE, &HEE, 0, 1})
            put(5, text("USER-01", 16)) : put(21, text("STATION-01", 16)) : put(38, text("3R0001", 20)) : put(58, New Byte() {0, 60})
            put(60, New Byte() {&H42}) : put(61, text("CO", 10))
            put(71, New Byte() {&H7, &HD0, 0, 1, &H20, 0, 25, 0, 50, 0, 200, 0, 25, &HDD, &HDD, &H4, &HB0, 0, 24, 5, 3, 9, 15, 0, 0, 0})
            put(97, text("3R0001C", 20)) : put(117, New Byte() {0, 0, &H60, 0, 48, 0, 50, 1, 0})
            Dim dumpFile As String = Path.Combine(dir, "3R0001_GX-3R.DAT")
            File.WriteAllBytes(dumpFile, dump)

            Dim dev As New GX3R()
            dev.ID = 1
            dev.SerialNo = "3R0001"
            Dim readLog As MethodInfo = GetType(GX3R).GetMethod("ReadLog", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' ReadLog must return 0 and mark the device as downloaded.
            Assert.AreEqual(0, readLog.Invoke(dev, New Object() {dumpFile}))
            Assert.IsTrue(dev.Downloaded)

            Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Try
                ' The header type enum is joined into the SQL as its number; ORDER BY E.SEQNO
                ' keeps the two events in the order they were stored.
                Dim dr As System.Data.Common.DbDataReader = db.SelectSql("SELECT E.LOGCNT, E.DATES, E.POWER_TYPE, H.MODEL FROM POWER_EVENT E, LOG_HEAD H WHERE E.RELNO = H.SEQNO AND H.TYPES = " & HeaderTypeEnums.enumHeadPower & " ORDER BY E.SEQNO")
                Dim rows As New List(Of String)
                While dr.Read()
                    rows.Add(dr.GetValue(0) & " " & CDate(dr.GetValue(1)).ToString("yyyy-MM-dd HH:mm") & " " & CBool(dr.GetValue(2)) & " " & dr.GetValue(3))
                End While
                dr.Close()
                Assert.AreEqual(New String() {"1 2024-05-03 08:00 True GX-3R", "2 2024-05-03 12:30 False GX-3R"}, rows.ToArray())
                dr = db.SelectSql("SELECT DATES, GAS1NAME, GAS1BEFORE, GAS1AFTER, GAS1JUDGE, GAS1UNIT, SERIALNO FROM CHISTORY")
                Assert.IsTrue(dr.Read())
                ' Trim drops any padding spaces around the stored serial before the compare.
                Assert.AreEqual("2024-05-03 09:15 CO 48 50 2 ppm 3R0001", CDate(dr.GetValue(0)).ToString("yyyy-MM-dd HH:mm") & " " & dr.GetValue(1) & " " & dr.GetValue(2) & " " & dr.GetValue(3) & " " & dr.GetValue(4) & " " & dr.GetValue(5) & " " & Trim(dr.GetValue(6)))
                ' Exactly one calibration row must be stored.
                Assert.IsFalse(dr.Read())
                dr.Close()
            Finally
                db.Disconnect()
            End Try
        Finally
            g_MainForm = oldMain
            g_Setting = oldSetting
            ' An IOException on delete is ignored, so a file still held open does not fail a test
            ' that passed.
            Try
                Directory.Delete(dir, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub
End Class
