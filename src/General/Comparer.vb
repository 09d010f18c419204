' Sorter stores the column, order and kind of comparison and returns the same instance. One object
' can therefore be set as a ListView's sorter and be reconfigured on each header click. Compare
' reads both items' cell text through CellText, parses it by the chosen kind and flips the sign
' for a descending order.
Namespace General
    ''' <summary>
    ''' Sorts a ListView by one column's text, as a number, a date or a string. The default
    ''' property tells whether a column is the one sorted now, ascending, so a second click on a
    ''' header reverses the order.
    ''' </summary>
    Public Class Comparer
        Implements IComparer

        Public Enum SortOrder
            Ascending
            Descending
        End Enum

        Public Enum SortType
            ByString
            ByDecimal
            ByDateTime
        End Enum

        ''' <summary>
        ''' -1 means no column has been chosen. The default property is then False for every column,
        ''' and CellText returns "" for each item, so all items compare equal.
        ''' </summary>
        Private m_Column As Integer = -1
        Private m_Order As SortOrder = SortOrder.Ascending
        Private m_Type As SortType = SortType.ByString

        Default Public ReadOnly Property Item(ByVal col As Integer) As Boolean
            Get
                Return col = m_Column AndAlso m_Order = SortOrder.Ascending
            End Get
        End Property

        Public Function Sorter(ByVal col As Integer, ByVal ascending As Boolean, Optional ByVal type As SortType = SortType.ByString) As Comparer
            Return Sorter(col, If(ascending, SortOrder.Ascending, SortOrder.Descending), type)
        End Function

        Public Function Sorter(ByVal col As Integer, ByVal order As SortOrder, Optional ByVal type As SortType = SortType.ByString) As Comparer
            m_Column = col
            m_Order = order
            m_Type = type
            Return Me
        End Function

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim a As String = CellText(x)
            Dim b As String = CellText(y)
            Dim result As Integer
            Select Case m_Type
                Case SortType.ByDecimal
                    ' Text that is not numeric counts as Decimal.MinValue, so it sorts before
                    ' every number. Ascending, "abc", "2", "10" come out in that order, where a
                    ' string sort would put "10" before "2".
                    result = Decimal.Compare(If(IsNumeric(a), CDec(a), Decimal.MinValue), If(IsNumeric(b), CDec(b), Decimal.MinValue))
                Case SortType.ByDateTime
                    result = Date.Compare(If(IsDate(a), CDate(a), Date.MinValue), If(IsDate(b), CDate(b), Date.MinValue))
                Case Else
                    result = String.Compare(a, b)
            End Select
            ' Descending negates the result, so items that compare equal still give 0.
            Return If(m_Order = SortOrder.Ascending, result, -result)
        End Function

        Private Function CellText(ByVal item As Object) As String
            Dim lvi As ListViewItem = CType(item, ListViewItem)
            ' A column the item has no subitem for reads as "", the same as an empty cell.
            If m_Column < 0 OrElse m_Column >= lvi.SubItems.Count Then Return ""
            Return lvi.SubItems(m_Column).Text
        End Function
    End Class
End Namespace
