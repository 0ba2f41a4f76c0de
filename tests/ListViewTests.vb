Imports BatchImagePath

Public Class ListViewTests
    <Fact>
    Public Sub ColumnSorterOrdersRowsIgnoringCaseAndReversesOnDescending()
        ' As on the form: the list has a window and its sorter is set in Load.
        Dim view As New ListView
        view.CreateControl()
        For Each name As String In {"b", "A", "c"}
            view.Items.Add(New ListViewItem({"x", name}))
        Next
        Dim sorter As New ListViewColumnSorter()
        ' Order is still None here, so any sort run now compares every pair as equal.
        view.ListViewItemSorter = sorter
        sorter.SortColumn = 1
        sorter.Order = SortOrder.Ascending
        view.Sort()
        Assert.Equal({"A", "b", "c"}, view.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        sorter.Order = SortOrder.Descending
        view.Sort()
        ' Descending only negates the case-insensitive result, which gives the reverse order.
        Assert.Equal({"c", "b", "A"}, view.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
    End Sub

    <Fact>
    Public Sub HexAndStateTextFollowTheCaptureCodes()
        ' 255 is padded to eight hex digits, and a state code with no name, such as 6, comes back
        ' as Unknown followed by the number.
        Assert.Equal("000000FF", CaptureImagePath.ToPaddedHex(255))
        Assert.Equal("Completed", CaptureImagePath.ToStateString(64))
        Assert.Equal("Unknown: 6", CaptureImagePath.ToStateString(6))
    End Sub
End Class
