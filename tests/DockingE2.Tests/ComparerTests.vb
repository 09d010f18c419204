''' <summary>Sorting of the device, log and result lists by a clicked column header.</summary>
<TestFixture>
Public Class ComparerTests

    Private Function ListOf(ParamArray cells As String()) As ListView
        Dim lvw As New ListView
        For Each c As String In cells
            lvw.Items.Add(New ListViewItem(New String() {"x", c}))
        Next
        Return lvw
    End Function

    <Test>
    Public Sub SecondClickOnAHeaderReversesTheOrder()
        Dim lvw As ListView = ListOf("10", "9", "100")
        Dim comp As New DockingE2.General.Comparer
        lvw.ListViewItemSorter = comp.Sorter(1, Not comp(1), DockingE2.General.Comparer.SortType.ByDecimal)
        lvw.Sort()
        Assert.AreEqual("9", lvw.Items(0).SubItems(1).Text)
        lvw.ListViewItemSorter = comp.Sorter(1, Not comp(1), DockingE2.General.Comparer.SortType.ByDecimal)
        lvw.Sort()
        Assert.AreEqual("100", lvw.Items(0).SubItems(1).Text)
    End Sub

    <Test>
    Public Sub DatesSortByTimeNotByText()
        Dim lvw As ListView = ListOf("2024/01/02 09:00:00", "2023/12/31 23:00:00")
        Dim comp As New DockingE2.General.Comparer
        lvw.ListViewItemSorter = comp.Sorter(1, DockingE2.General.Comparer.SortOrder.Ascending, DockingE2.General.Comparer.SortType.ByDateTime)
        lvw.Sort()
        Assert.AreEqual("2023/12/31 23:00:00", lvw.Items(0).SubItems(1).Text)
    End Sub
End Class
