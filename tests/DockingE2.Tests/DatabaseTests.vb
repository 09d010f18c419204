' Each test gets its own new log database file in the temp folder, made by CreateLogDbIfMissing
' and opened through OleDbCon; teardown disconnects and deletes it. The tests run the program's
' kind of SQL on it: date literals built with LocaleDateFormat, a sub-transaction rolled back
' inside or outside an outer one, two connections writing at once, and the month-grouping union of
' the log tree.
Imports System.IO
Imports DockingE2

''' <summary>The program's own Jet SQL run through General.OleDbCon on the log database.</summary>
<TestFixture>
Public Class DatabaseTests

    Private m_File As String
    Private m_Db As General.OleDbCon

    <SetUp>
    Public Sub CreateLogDatabase()
        m_File = Path.Combine(Path.GetTempPath(), "dockinge2-test-" & Guid.NewGuid().ToString("N") & ".mdb")
        CreateLogDbIfMissing(m_File)
        m_Db = New General.OleDbCon(m_File, "<DB_PASSWORD>", 1000, 10)
    End Sub

    <TearDown>
    Public Sub DeleteLogDatabase()
        m_Db.Disconnect()
        File.Delete(m_File)
    End Sub

    <Test>
    Public Sub ALogHeaderWithDateLiteralsIsStoredAndFoundAgain()
        Dim d As Date = #3/5/2024 1:04:05 PM#
        ' On an empty table MAX is NULL, so MAX(SEQNO)+1 comes back as DBNull, not 1.
        Assert.AreEqual(DBNull.Value, m_Db.SelectSqlScalar("SELECT MAX(SEQNO)+1 FROM Log_Head"))
        ' One row must be affected. 'SN''1' stores SN'1, and Gas1Full is given as text yet read
        ' back as the number 100.
        Assert.AreEqual(1, m_Db.ExecuteSql("Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,Gas1Name,Gas1Full,Gas1Enable,Gas1MaxDate) Values (1,'Bump Test',#" & Format(d, LocaleDateFormat) & "#,#" & Format(d.AddMinutes(1), LocaleDateFormat) & "#,'user','st','SN''1',10,'GX-2012','CH4','100',True,#12/31/1899#);"))

        ' The lower-case 'sn''1' still finds 'SN''1'. The date is formatted the same way as in the
        ' insert, so the equality matches.
        Dim dr As System.Data.Common.DbDataReader = m_Db.SelectSql("SELECT DATES, [LAST], GAS1FULL, GAS1ENABLE FROM LOG_HEAD WHERE SERIALNO = 'sn''1' AND DATES = #" & Format(d, LocaleDateFormat) & "#")
        Assert.IsTrue(dr.Read())
        Assert.AreEqual(d, dr.GetValue(0))
        Assert.AreEqual(100.0F, dr.GetValue(2))
        Assert.AreEqual(True, dr.GetValue(3))
        dr.Close()
        ' a Yes/No column the insert leaves out is False, as Jet has it (frmLog.SimpleJudge compares it with True)
        Assert.AreEqual(False, m_Db.SelectSqlScalar("SELECT GAS2ENABLE FROM LOG_HEAD WHERE SEQNO = 1"))
        ' ISO literals bound March 2024, and the header dated 5 March is the one row counted.
        Assert.AreEqual(1, CInt(m_Db.SelectSqlScalar("SELECT COUNT(*) FROM LOG_HEAD WHERE DATES >= #2024-03-01# AND DATES < #2024-04-01#")))
    End Sub

    <Test>
    Public Sub ARolledBackSubTransactionKeepsTheOuterWork()
        m_Db.BeginTrans()
        m_Db.ExecuteSql("INSERT INTO IDS (ID, SERIALNO) VALUES (1, 'A')")
        m_Db.Begin()
        m_Db.ExecuteSql("INSERT INTO IDS (ID, SERIALNO) VALUES (2, 'B')")
        ' Only row 2, written after Begin, is undone; CommitTrans keeps row 1, so the count is 1.
        m_Db.RollbackSubTrans()
        m_Db.CommitTrans()
        Assert.AreEqual(1, CInt(m_Db.SelectSqlScalar("SELECT COUNT(*) FROM IDS")))

        ' A sub-transaction with no outer one: its rollback drops row 3, and the count stays 1.
        m_Db.Begin()
        m_Db.ExecuteSql("INSERT INTO IDS (ID, SERIALNO) VALUES (3, 'C')")
        m_Db.RollbackSubTrans()
        Assert.AreEqual(1, CInt(m_Db.SelectSqlScalar("SELECT COUNT(*) FROM IDS")))
    End Sub

    <Test>
    Public Sub ATransactionThatReadsThenWritesWaitsForAnotherWriter()
        ' two cradle threads: one holds the write lock until it commits; the other's transaction
        ' reads (as MAX(SEQNO)+1 does), then writes, and waits for it instead of "database is locked"
        m_Db.BeginTrans()
        m_Db.ExecuteSql("INSERT INTO IDS (ID, SERIALNO) VALUES (1, 'A')")
        Dim other As New General.OleDbCon(m_File, "<DB_PASSWORD>", 1000, 10)
        ' m_Db holds its write for 500 ms on another thread, then commits.
        Dim commit As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub()
                                                                          Threading.Thread.Sleep(500)
                                                                          m_Db.CommitTrans()
                                                                      End Sub)
        Try
            other.BeginTrans()
            ' Had this read run before the commit, COUNT(*)+1 would be 1 and both rows would share
            ' ID 1. Two distinct IDs show that it waited and read 2.
            Dim id As Integer = CInt(other.SelectSqlScalar("SELECT COUNT(*)+1 FROM IDS"))
            other.ExecuteSql("INSERT INTO IDS (ID, SERIALNO) VALUES (" & id & ", 'B')")
            other.CommitTrans()
        Finally
            other.Disconnect()
            ' Waits for the commit, so m_Db is out of its transaction before it is queried.
            commit.Wait()
        End Try
        Assert.AreEqual(2, CInt(m_Db.SelectSqlScalar("SELECT COUNT(DISTINCT ID) FROM IDS")))
    End Sub

    <Test>
    Public Sub TheLogTreeQueryGroupsByMonthOverAUnion()
        m_Db.ExecuteSql("INSERT INTO LOG_HEAD (SEQNO, MODEL, TYPES, DATES) VALUES (2, 'GX-2012', 2, #2024/04/10 09:00:00#)")
        m_Db.ExecuteSql("INSERT INTO IDS (ID, SERIALNO, MODEL, [NOTE], LOAD_DATE) VALUES (1, 'A', 'GX-2012', 'n', #2024/03/05 10:00:00#)")
        ' The April header of type 2 gives "1 2024/04", and the March IDS row with a note gives "5
        ' 2024/03"; ORDER BY TYPE puts type 1 first.
        Dim dr As System.Data.Common.DbDataReader = m_Db.SelectSql("SELECT DISTINCT MODEL, 1 AS TYPE, FORMAT(DATES,'yyyy/MM') AS DATE_GROUP FROM LOG_HEAD WHERE TYPES =2 UNION ALL (SELECT DISTINCT MODEL, 5 AS TYPE, FORMAT(LOAD_DATE,'yyyy/MM') AS DATE_GROUP FROM IDS  WHERE [NOTE] <> '' ) ORDER BY TYPE, DATE_GROUP")
        Dim rows As New List(Of String)
        While dr.Read()
            rows.Add(CStr(dr.GetValue(1)) & " " & CStr(dr.GetValue(2)))
        End While
        dr.Close()
        ' The '/' in the format pattern comes back as the culture's date separator, so the
        ' expected text is built with it.
        Dim sep As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        Assert.AreEqual(New String() {"1 2024" & sep & "04", "5 2024" & sep & "03"}, rows.ToArray())
    End Sub
End Class
