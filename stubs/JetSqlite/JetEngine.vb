' Stands in for the Jet database engine (Access .mdb files over OLE DB), which Mono and Linux lack.
' A database file is an SQLite database opened through Mono.Data.Sqlite. The program's Jet SQL is
' run as it is, translated where SQLite has no form of its own for it: #date# literals, a SELECT
' in parentheses after UNION, the ORDER BY of a UNION, and Jet's FORMAT(). The database password
' has no place here. The file is kept in SQLite's WAL journal mode: as in Jet, a connection reads
' while another writes or commits (in rollback-journal mode a commit waits for every reader, and a
' reader that opens a second connection meanwhile waited for that commit: "database is locked").
' Each commit is checkpointed into the file (as far as no reader still reads older pages), so the
' file itself holds the data, grows and shrinks (compact) as Jet's does.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

Public NotInheritable Class JetEngine

    ''' <summary>How a date is kept in the file; Mono.Data.Sqlite reads it back as a Date.</summary>
    Public Const StoredDateFormat As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>The forms of a date literal that the program writes, tried before the culture's.</summary>
    Private Shared ReadOnly s_LiteralFormats As String() = { _
        "yyyy/MM/dd HH:mm:ss", "yyyy/MM/dd H:mm:ss", "yyyy/MM/dd", _
        "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd"}

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(JetFormat))
    End Sub

    Private Sub New()
    End Sub

    ''' <summary>Opens the database file; SQLite makes the file where it is missing.</summary>
    ''' <param name="busyTimeout">milliseconds a statement waits for another connection's lock</param>
    Public Shared Function Open(ByVal path As String, ByVal busyTimeout As Integer) As DbConnection
        If IO.Path.DirectorySeparatorChar = "/"c Then path = path.Replace("\"c, "/"c)
        Dim con As New SqliteConnection("Data Source=" & path & ";Default Timeout=" & Math.Max(1, busyTimeout \ 1000) & ";Journal Mode=Wal")
        con.Open()
        Using cmd As DbCommand = con.CreateCommand()
            cmd.CommandText = "PRAGMA wal_autocheckpoint=1"
            cmd.ExecuteNonQuery()
        End Using
        Return con
    End Function

    ''' <summary>Jet SQL to SQLite SQL.</summary>
    Public Shared Function Translate(ByVal sql As String) As String
        Dim sb As New StringBuilder(sql.Length + 16)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If c = "'"c OrElse c = "["c Then
                Dim e As Integer = SkipQuoted(sql, i)
                sb.Append(sql, i, e - i)
                i = e
            ElseIf c = "#"c Then
                Dim e As Integer = sql.IndexOf("#"c, i + 1)
                If e < 0 Then Throw New FormatException("Unclosed date literal: " & sql.Substring(i))
                sb.Append("'").Append(ParseDateLiteral(sql.Substring(i + 1, e - i - 1)).ToString(StoredDateFormat, CultureInfo.InvariantCulture)).Append("'")
                i = e + 1
            Else
                sb.Append(c)
                i += 1
            End If
        End While
        Return OrderCompound(DropUnionParentheses(sb.ToString()))
    End Function

    ''' <summary>The date of a Jet #...# literal, in the forms the program writes.</summary>
    Public Shared Function ParseDateLiteral(ByVal text As String) As Date
        Dim d As Date
        text = text.Trim()
        For Each culture As CultureInfo In New CultureInfo() {CultureInfo.InvariantCulture, CultureInfo.CurrentCulture}
            If Date.TryParseExact(text, s_LiteralFormats, culture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Next
        If Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Return Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces)
    End Function

    ''' <summary>Index after the '...' string or [...] name that starts at i.</summary>
    Private Shared Function SkipQuoted(ByVal sql As String, ByVal i As Integer) As Integer
        Dim close As Char = If(sql(i) = "["c, "]"c, "'"c)
        Dim j As Integer = i + 1
        While j < sql.Length
            If sql(j) = close Then
                If close = "'"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                    j += 2
                    Continue While
                End If
                Return j + 1
            End If
            j += 1
        End While
        Return sql.Length
    End Function

    ''' <summary>
    ''' Jet takes a part of a UNION in parentheses, "UNION ALL (SELECT ...)"; SQLite takes it bare.
    ''' Parentheses around a SELECT that follows UNION, or that opens the statement and is followed
    ''' by UNION, are dropped; a subquery keeps its own.
    ''' </summary>
    Private Shared Function DropUnionParentheses(ByVal sql As String) As String
        Dim opens As New Stack(Of Integer)
        Dim pairs As New List(Of KeyValuePair(Of Integer, Integer))
        Dim i As Integer = 0
        While i < sql.Length
            Select Case sql(i)
                Case "'"c, "["c
                    i = SkipQuoted(sql, i)
                    Continue While
                Case "("c
                    opens.Push(i)
                Case ")"c
                    If opens.Count > 0 Then pairs.Add(New KeyValuePair(Of Integer, Integer)(opens.Pop(), i))
            End Select
            i += 1
        End While
        Dim chars As Char() = sql.ToCharArray()
        Dim found As Boolean = False
        For Each p As KeyValuePair(Of Integer, Integer) In pairs
            If WordAfter(sql, p.Key + 1) <> "SELECT" Then Continue For
            Dim before As String = WordBefore(sql, p.Key - 1)
            If before = "UNION" OrElse before = "ALL" OrElse _
                    ((before = "" OrElse before = "(") AndAlso WordAfter(sql, p.Value + 1) = "UNION") Then
                chars(p.Key) = " "c
                chars(p.Value) = " "c
                found = True
            End If
        Next
        Return If(found, New String(chars), sql)
    End Function

    ''' <summary>
    ''' Jet sorts a UNION by the names of its output columns, also where a part selects "QD.SERIALNO"
    ''' or where the ORDER BY names "CH.SERIALNO"; SQLite takes there only an alias or the very
    ''' expression of the first part. A UNION with an ORDER BY becomes "SELECT * FROM (union) ORDER BY
    ''' names", its terms without the table part.
    ''' </summary>
    Private Shared Function OrderCompound(ByVal sql As String) As String
        Dim depth As Integer = 0
        Dim union As Integer = -1
        Dim order As Integer = -1
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If c = "'"c OrElse c = "["c Then
                i = SkipQuoted(sql, i)
                Continue While
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ")"c Then
                depth -= 1
            ElseIf depth = 0 AndAlso Char.IsLetter(c) AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(sql(i - 1)) OrElse sql(i - 1) = "_"c)) Then
                Dim w As String = WordAfter(sql, i)
                If w = "UNION" Then
                    union = i
                ElseIf w = "ORDER" AndAlso union >= 0 AndAlso WordAfter(sql, i + 5) = "BY" Then
                    order = i
                End If
                i += w.Length
                Continue While
            End If
            i += 1
        End While
        If order < 0 Then Return sql
        Dim terms As String = sql.Substring(sql.IndexOf("BY", order + 5, StringComparison.OrdinalIgnoreCase) + 2).Trim().TrimEnd(";"c)
        terms = Text.RegularExpressions.Regex.Replace(terms, "(?<![\w\]])[A-Za-z_]\w*\.(?=[A-Za-z_\[])", "")
        Return "SELECT * FROM (" & sql.Substring(0, order) & ") ORDER BY " & terms
    End Function

    Private Shared Function WordAfter(ByVal sql As String, ByVal i As Integer) As String
        While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i))
            i += 1
        End While
        Dim j As Integer = i
        While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
            j += 1
        End While
        If j = i AndAlso i < sql.Length Then j = i + 1
        Return sql.Substring(i, j - i).ToUpperInvariant()
    End Function

    Private Shared Function WordBefore(ByVal sql As String, ByVal i As Integer) As String
        While i >= 0 AndAlso Char.IsWhiteSpace(sql(i))
            i -= 1
        End While
        Dim j As Integer = i
        While j >= 0 AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c)
            j -= 1
        End While
        If j = i AndAlso i >= 0 Then j = i - 1
        Return sql.Substring(j + 1, i - j).ToUpperInvariant()
    End Function

End Class

''' <summary>
''' Jet's FORMAT(date, pattern) for the date patterns the program uses ('yyyy/MM',
''' 'yyyy/mm/dd hh:nn:ss'): m is the month, or the minute after h or before s; n is the minute;
''' h is the hour of 24. "/" and ":" are the culture's separators, as in Jet.
''' </summary>
<SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)> _
Public Class JetFormat
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
        Dim d As Date
        If TypeOf args(0) Is Date Then
            d = CDate(args(0))
        ElseIf Not Date.TryParse(Convert.ToString(args(0), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
            Return Convert.ToString(args(0), CultureInfo.InvariantCulture)
        End If
        Return d.ToString(NetPattern(Convert.ToString(args(1))), CultureInfo.CurrentCulture)
    End Function

    Private Shared Function NetPattern(ByVal jet As String) As String
        Dim sb As New StringBuilder()
        Dim lastRun As Char = " "c
        Dim i As Integer = 0
        While i < jet.Length
            Dim c As Char = Char.ToLowerInvariant(jet(i))
            Dim n As Integer = 1
            While i + n < jet.Length AndAlso Char.ToLowerInvariant(jet(i + n)) = c
                n += 1
            End While
            Dim part As Char
            Select Case c
                Case "y"c, "d"c, "s"c
                    part = c
                Case "h"c
                    part = "H"c
                Case "n"c
                    part = "m"c
                Case "m"c
                    part = If(lastRun = "h"c OrElse NextLetter(jet, i + n) = "s"c, "m"c, "M"c)
                Case Else
                    sb.Append(jet, i, n)
                    i += n
                    Continue While
            End Select
            sb.Append(part, n)
            lastRun = c
            i += n
        End While
        Return sb.ToString()
    End Function

    Private Shared Function NextLetter(ByVal jet As String, ByVal i As Integer) As Char
        While i < jet.Length
            If Char.IsLetter(jet(i)) Then Return Char.ToLowerInvariant(jet(i))
            i += 1
        End While
        Return " "c
    End Function

End Class
