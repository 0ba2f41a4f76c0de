Imports BatchImagePath

''' <summary>
''' Runs against the ACSystem stand-in and the working copy of the sample server folder that
''' stubs/with-stubs.sh starts.
''' </summary>
Public Class BatchListTests
    Private Shared Function ServerFolder(ByVal relative As String) As String
        Return New DirectoryInfo(CaptureRegistry.ServerPath & relative).FullName
    End Function

    <Fact>
    Public Sub GetBatchImagePathsListsEveryCatalogBatch()
        Dim view As New ListView
        Dim count As Integer = CaptureImagePath.GetBatchImagePaths(view, New ToolStripProgressBar)
        Assert.Equal(4, count)
        Assert.Equal(4, view.Items.Count)
        Dim rows = view.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).Where(Function(t, n) n <> 3))).ToArray()
        Assert.Equal("0000001A|INV-0001|Invoices|Ready|Scan|" & ServerFolder("\Images\Scan\0000001A\"), rows(0))
        Assert.Equal("0000001B|INV-0002|Invoices|Suspended|Validation|" & ServerFolder("\Images\Invoices\0000001B\"), rows(1))
        Assert.Equal("0000002C|CLM-0001|Claims|Error|Recognition|" & ServerFolder("\Images\Claims\0000002C\"), rows(2))
        Assert.Equal("0000002D|CLM-0002|Claims|Completed|Export|Not Found: Released, No Images, or Previous Publish of Batch Class", rows(3))
        Assert.Equal(CStr(New DateTime(2026, 11, 2, 9, 15, 0)), view.Items(0).SubItems(3).Text)
    End Sub

    <Fact>
    Public Sub GetSingleBatchImagePathTakesTheDatabaseFolderThenPubTypes()
        Assert.Equal(ServerFolder("\Images\Scan\0000001A\"), CaptureImagePath.GetSingleBatchImagePath(26))
        Assert.Equal(ServerFolder("\Images\Invoices\0000001B\"), CaptureImagePath.GetSingleBatchImagePath(27))
    End Sub
End Class
