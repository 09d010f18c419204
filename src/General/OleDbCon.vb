Imports System.Data.Common

Namespace General
    ''' <summary>
    ''' One connection to a database file of the program (log database, system database or an
    ''' export file). The SQL is the program's own Jet SQL; the engine is JetSqlite.JetEngine.
    ''' BeginTrans opens the outer transaction; Begin opens one nested in it (or on its own when
    ''' there is none), which CommitSubTrans/RollbackSubTrans end.
    ''' </summary>
    Public Class OleDbCon

        Private m_Con As DbConnection
        Private m_Trans As DbTransaction
        Private m_InTrans As Boolean
        Private m_SubCount As Integer
        Private m_SubOwnsTrans As Boolean

        Public Sub New(ByVal fileName As String)
            Me.New(fileName, "", 1000, 10)
        End Sub

        ''' <summary>The password has no place in the engine and is not used.</summary>
        ''' <param name="waitTime">milliseconds of one wait for a file another connection locks</param>
        ''' <param name="retryCount">waits before a statement fails</param>
        Public Sub New(ByVal fileName As String, ByVal password As String, ByVal waitTime As Integer, ByVal retryCount As Integer)
            m_Con = JetSqlite.JetEngine.Open(fileName, waitTime * retryCount)
        End Sub

        ''' <summary>A command of the SQL; values, where given, are the parameters @p0, @p1, ...</summary>
        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As DbCommand
            Dim cmd As DbCommand = m_Con.CreateCommand()
            cmd.CommandText = JetSqlite.JetEngine.Translate(sql)
            If m_InTrans AndAlso m_Trans Is Nothing Then m_Trans = m_Con.BeginTransaction()
            cmd.Transaction = m_Trans
            For i As Integer = 0 To values.Length - 1
                Dim p As DbParameter = cmd.CreateParameter()
                p.ParameterName = "@p" & i
                p.Value = values(i)
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        ''' <summary>Runs a query; the caller closes the reader.</summary>
        Public Function SelectSql(ByVal sql As String) As DbDataReader
            Return SelectSql(sql, New Object() {})
        End Function

        ''' <summary>Runs a query whose values are the parameters @p0, @p1, ...</summary>
        Friend Function SelectSql(ByVal sql As String, ByVal ParamArray values() As Object) As DbDataReader
            Return New JetSqlite.JetDataReader(NewCommand(sql, values).ExecuteReader())
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row.</summary>
        Public Function SelectSqlScalar(ByVal sql As String) As Object
            Using dr As DbDataReader = SelectSql(sql)
                If dr.Read() Then Return dr.GetValue(0)
                Return Nothing
            End Using
        End Function

        ''' <summary>Runs a statement and returns the rows it changed.</summary>
        Public Function ExecuteSql(ByVal sql As String) As Integer
            Return ExecuteSql(sql, New Object() {})
        End Function

        ''' <summary>Runs a statement whose values are the parameters @p0, @p1, ...</summary>
        Friend Function ExecuteSql(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd As DbCommand = NewCommand(sql, values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The value as a literal of the SQL.</summary>
        Public Function Val2SqlStr(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return "NULL"
            If TypeOf value Is String OrElse TypeOf value Is Char Then Return "'" & CStr(value).Replace("'", "''") & "'"
            If TypeOf value Is Date Then Return "#" & CDate(value).ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#"
            If TypeOf value Is Boolean Then Return If(CBool(value), "True", "False")
            If TypeOf value Is [Enum] Then value = Convert.ToInt64(value)
            Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Sub BeginTrans()
            ' Jet's BeginTrans takes no lock, so a caller may wait at a SyncLock after it. SQLite's
            ' transaction (BEGIN IMMEDIATE: the write lock, waiting for it up to the busy timeout) is
            ' begun at the first statement (NewCommand). A deferred BEGIN failed at once with "database
            ' is locked" where it read, then wrote while another connection committed.
            m_InTrans = True
            m_SubCount = 0
            m_SubOwnsTrans = False
        End Sub

        Public Sub CommitTrans()
            If m_Trans IsNot Nothing Then m_Trans.Commit()
            m_Trans = Nothing
            m_InTrans = False
            m_SubCount = 0
        End Sub

        Public Sub RollbackTrans()
            If m_Trans IsNot Nothing Then m_Trans.Rollback()
            m_Trans = Nothing
            m_InTrans = False
            m_SubCount = 0
        End Sub

        ''' <summary>Opens a transaction nested in the outer one; without one, it opens its own.</summary>
        Public Sub Begin()
            If Not m_InTrans Then
                BeginTrans()
                m_SubOwnsTrans = True
            End If
            m_SubCount += 1
            ExecuteSql("SAVEPOINT sub" & m_SubCount)
        End Sub

        ''' <summary>Ends the innermost nested transaction, keeping its work; with none, the outer one.</summary>
        Public Sub CommitSubTrans()
            If m_SubCount = 0 Then
                If m_InTrans Then CommitTrans()
                Return
            End If
            ExecuteSql("RELEASE SAVEPOINT sub" & m_SubCount)
            EndSub()
        End Sub

        ''' <summary>Undoes the innermost nested transaction; with none, the outer one.</summary>
        Public Sub RollbackSubTrans()
            If m_SubCount = 0 Then
                If m_InTrans Then RollbackTrans()
                Return
            End If
            ExecuteSql("ROLLBACK TO SAVEPOINT sub" & m_SubCount)
            ExecuteSql("RELEASE SAVEPOINT sub" & m_SubCount)
            EndSub()
        End Sub

        Private Sub EndSub()
            m_SubCount -= 1
            If m_SubCount = 0 AndAlso m_SubOwnsTrans Then CommitTrans()
        End Sub

        ''' <summary>Closes the connection; an open transaction is undone.</summary>
        Public Sub Disconnect()
            If m_Trans IsNot Nothing Then RollbackTrans()
            m_Con.Close()
        End Sub

    End Class
End Namespace
