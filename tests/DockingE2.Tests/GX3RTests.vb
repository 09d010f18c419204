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

            ' erased 1 MB flash with two records in the power area: number, yy MM dd HH mm ss, 1 = on / 0 = off
            Dim dump(&HFFFFF) As Byte
            For i As Integer = 0 To dump.Length - 1
                dump(i) = &HFF
            Next
            Array.Copy(New Byte() {0, 1, 24, 5, 3, 8, 0, 0, 1}, 0, dump, 0, 9)
            Array.Copy(New Byte() {0, 2, 24, 5, 3, 12, 30, 0, 0}, 0, dump, &H100, 9)
            Dim dumpFile As String = Path.Combine(dir, "3R0001_GX-3R.DAT")
            File.WriteAllBytes(dumpFile, dump)

            Dim dev As New GX3R()
            dev.ID = 1
            dev.SerialNo = "3R0001"
            Dim readLog As MethodInfo = GetType(GX3R).GetMethod("ReadLog", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.AreEqual(0, readLog.Invoke(dev, New Object() {dumpFile}))
            Assert.IsTrue(dev.Downloaded)

            Dim db As New General.OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
            Try
                Dim dr As System.Data.Common.DbDataReader = db.SelectSql("SELECT E.LOGCNT, E.DATES, E.POWER_TYPE, H.MODEL FROM POWER_EVENT E, LOG_HEAD H WHERE E.RELNO = H.SEQNO AND H.TYPES = " & HeaderTypeEnums.enumHeadPower & " ORDER BY E.SEQNO")
                Dim rows As New List(Of String)
                While dr.Read()
                    rows.Add(dr.GetValue(0) & " " & CDate(dr.GetValue(1)).ToString("yyyy-MM-dd HH:mm") & " " & CBool(dr.GetValue(2)) & " " & dr.GetValue(3))
                End While
                dr.Close()
                Assert.AreEqual(New String() {"1 2024-05-03 08:00 True GX-3R", "2 2024-05-03 12:30 False GX-3R"}, rows.ToArray())
            Finally
                db.Disconnect()
            End Try
        Finally
            g_MainForm = oldMain
            g_Setting = oldSetting
            Try
                Directory.Delete(dir, True)
            Catch ex As IOException
            End Try
        End Try
    End Sub
End Class
