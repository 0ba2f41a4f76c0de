''' <summary>
''' Orders ListView rows by the text of one column, ignoring case.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer

    Public SortColumn As Integer = 0
    Public Order As SortOrder = SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim result As Integer = String.Compare(CType(x, ListViewItem).SubItems(SortColumn).Text, CType(y, ListViewItem).SubItems(SortColumn).Text, True)
        If Order = SortOrder.Ascending Then
            Return result
        ElseIf Order = SortOrder.Descending Then
            Return -result
        Else
            Return 0
        End If
    End Function
End Class
