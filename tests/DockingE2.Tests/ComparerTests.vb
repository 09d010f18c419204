''' <summary>Sorting of the device, log and result lists by a clicked column header.</summary>
<TestFixture>
Public Class ComparerTests

    ''' <summary>
    ''' Wraps each cell as column 1 of a ListViewItem, sorts with the comparer and returns that
    ''' column in order.
    ''' </summary>
    Private Function SortedColumn(ByVal comp As IComparer, ParamArray cells As String()) As String()
        Dim items As New ArrayList
        For Each c As String In cells
            items.Add(New ListViewItem(New String() {"x", c}))
        Next
        items.Sort(comp)
        Dim result As New List(Of String)
        For Each lvi As ListViewItem In items
            result.Add(lvi.SubItems(1).Text)
        Next
        Return result.ToArray()
    End Function

    <Test>
    Public Sub SecondClickOnAHeaderReversesTheOrder()
        Dim comp As New DockingE2.General.Comparer
        ' Passes the opposite of column 1's current order, as a header click does; ascending by
        ' value gives 9, 10, 100, not text order.
        Dim first As IComparer = comp.Sorter(1, Not comp(1), DockingE2.General.Comparer.SortType.ByDecimal)
        Assert.AreEqual(New String() {"9", "10", "100"}, SortedColumn(first, "10", "9", "100"))
        Dim second As IComparer = comp.Sorter(1, Not comp(1), DockingE2.General.Comparer.SortType.ByDecimal)
        Assert.AreEqual(New String() {"100", "10", "9"}, SortedColumn(second, "10", "9", "100"))
    End Sub

    <Test>
    Public Sub DatesSortByTimeNotByText()
        Dim comp As New DockingE2.General.Comparer
        ' Sorter sets up comp itself; descending by time, the unpadded 2023/2/1 comes last, though
        ' as text it sorts after 2023/12/31.
        comp.Sorter(1, DockingE2.General.Comparer.SortOrder.Descending, DockingE2.General.Comparer.SortType.ByDateTime)
        Assert.AreEqual(New String() {"2024/01/02 09:00:00", "2023/12/31 23:00:00", "2023/2/1 10:00:00"}, SortedColumn(comp, "2023/12/31 23:00:00", "2023/2/1 10:00:00", "2024/01/02 09:00:00"))
    End Sub
End Class
