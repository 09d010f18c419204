' Part of the stand-in for the Jet engine (see JetEngine.vb): Jet gives a date back as a Date also
' where a column is an expression (MAX(DATES)); SQLite knows the type only of a declared column.
Imports System.Data.Common
Imports System.Globalization

''' <summary>
''' A reader over an SQLite reader that gives a stored date (text in JetEngine.StoredDateFormat)
''' back as a Date in a column without a declared type.
''' </summary>
Public NotInheritable Class JetDataReader
    Inherits DbDataReader

    Private ReadOnly m_Reader As DbDataReader
    Private ReadOnly m_Untyped As Boolean()

    Public Sub New(ByVal reader As DbDataReader)
        m_Reader = reader
        m_Untyped = New Boolean(reader.FieldCount - 1) {}
        For i As Integer = 0 To reader.FieldCount - 1
            m_Untyped(i) = (reader.GetDataTypeName(i) = "")
        Next
    End Sub

    Private Function StoredDate(ByVal i As Integer, ByRef d As Date) As Boolean
        If Not m_Untyped(i) Then Return False
        Dim s As String = TryCast(m_Reader.GetValue(i), String)
        Return s IsNot Nothing AndAlso s.Length = JetEngine.StoredDateFormat.Length AndAlso _
            Date.TryParseExact(s, JetEngine.StoredDateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d)
    End Function

    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Dim d As Date
        If StoredDate(ordinal, d) Then Return d
        Return m_Reader.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Dim n As Integer = Math.Min(values.Length, FieldCount)
        For i As Integer = 0 To n - 1
            values(i) = GetValue(i)
        Next
        Return n
    End Function

    ''' <summary>
    ''' The type here depends on the current row: an untyped column reports Date only while its
    ''' value is text in JetEngine.StoredDateFormat, and the SQLite reader's type otherwise (null
    ''' included), whereas a Jet reader gives each column one fixed type whatever the row holds.
    ''' </summary>
    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Dim d As Date
        If StoredDate(ordinal, d) Then Return GetType(Date)
        Return m_Reader.GetFieldType(ordinal)
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return GetValue(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return GetValue(GetOrdinal(name))
        End Get
    End Property

    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return m_Reader.GetDateTime(ordinal)
    End Function

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return m_Reader.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return m_Reader.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return m_Reader.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return m_Reader.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return m_Reader.RecordsAffected
        End Get
    End Property

    Public Overrides Sub Close()
        m_Reader.Close()
    End Sub

    Public Overrides Function Read() As Boolean
        Return m_Reader.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return m_Reader.NextResult()
    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Return m_Reader.GetSchemaTable()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return New DbEnumerator(Me)
    End Function

    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return m_Reader.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return m_Reader.GetOrdinal(name)
    End Function

    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return m_Reader.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return m_Reader.IsDBNull(ordinal)
    End Function

    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return m_Reader.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return m_Reader.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return m_Reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return m_Reader.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return m_Reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return m_Reader.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return m_Reader.GetDouble(ordinal)
    End Function

    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return m_Reader.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return m_Reader.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return m_Reader.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return m_Reader.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return m_Reader.GetInt64(ordinal)
    End Function

    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return m_Reader.GetString(ordinal)
    End Function

End Class
