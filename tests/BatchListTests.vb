Imports BatchImagePath

''' <summary>
''' Runs against the ACSystem stand-in and the working copy of the sample server folder that
''' stubs/with-stubs.sh starts.
''' </summary>
Public Class BatchListTests
    ''' <summary>
    ''' Resolves ServerPath plus the given part to a full path through DirectoryInfo, so the
    ''' expected text is a full path even if ServerPath is relative.
    ''' </summary>
    Private Shared Function ServerFolder(ByVal relative As String) As String
        Return New DirectoryInfo(CaptureRegistry.ServerPath & relative).FullName
    End Function

    <Fact>
    Public Sub GetBatchImagePathsListsEveryCatalogBatch()
        Dim view As New ListView
        Dim count As Integer = CaptureImagePath.GetBatchImagePaths(view, New ToolStripProgressBar)
        Assert.Equal(4, count)
        Assert.Equal(4, view.Items.Count)
        ' Joins each row's sub-item texts with "|" but skips index 3, the date column, whose text
        ' follows the culture and is checked on its own below.
        Dim rows = view.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).Where(Function(t, n) n <> 3))).ToArray()
        Assert.Equal("0000001A|INV-0001|Invoices|Ready|Scan|" & ServerFolder("\Images\Scan\0000001A\"), rows(0))
        Assert.Equal("0000001B|INV-0002|Invoices|Suspended|Validation|" & ServerFolder("\Images\Invoices\0000001B\"), rows(1))
        Assert.Equal("0000002C|CLM-0001|Claims|Error|Recognition|" & ServerFolder("\Images\Claims\0000002C\"), rows(2))
        ' A batch whose image folder is found nowhere gets the Not Found text in place of a path.
        Assert.Equal("0000002D|CLM-0002|Claims|Completed|Export|Not Found: Released, No Images, or Previous Publish of Batch Class", rows(3))
        Assert.Equal(CStr(New DateTime(2026, 11, 2, 9, 15, 0)), view.Items(0).SubItems(3).Text)
    End Sub

    <Fact>
    Public Sub GetBatchImagePathsShowsNotFoundForAClassWithoutPubTypesXml()
        Dim xml As String = CaptureRegistry.ServerPath & "\PubTypes\00000005.pub\00000005.xml"
        File.Move(xml, xml & ".bak")
        Try
            ' Clears any cached path for class 5, so the result cannot come from an earlier call
            ' made while the XML was still in place.
            CaptureImagePath.ImagePathCache.Remove(5)
            Dim view As New ListView
            Assert.Equal(4, CaptureImagePath.GetBatchImagePaths(view, New ToolStripProgressBar))
            ' Item 2 is batch 0000002C of Claims, and sub-item 6 is its folder: the last value of
            ' the rows above, once the skipped date at index 3 is counted.
            Assert.Equal("Not Found: Released, No Images, or Previous Publish of Batch Class", view.Items(2).SubItems(6).Text)
        Finally
            File.Move(xml & ".bak", xml)
        End Try
    End Sub

    <Fact>
    Public Sub ClassPathsListsEachPubFolderAndSkipsOneWithoutItsXml()
        ' An empty .pub folder with no XML inside gives the listing one folder to skip; Finally
        ' removes it again.
        Dim empty As DirectoryInfo = Directory.CreateDirectory(CaptureRegistry.ServerPath & "\PubTypes\00000007.pub")
        Try
            Using form As New Global.BatchImagePath.BatchImagePath
                form.Show()
                CType(form.Controls.Find("Button1", True)(0), Button).PerformClick()
                Dim view As ListView = form.Controls.Find("BatchView", True)(0)
                ' Sorted, so the check covers which classes are listed and not their order in the
                ' list.
                Dim rows = view.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).OrderBy(Function(t) t)
                Assert.Equal({"00000003|3|" & ServerFolder("\Images\Invoices"), "00000005|5|" & ServerFolder("\Images\Claims")}, rows)
            End Using
        Finally
            empty.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub GetSingleBatchImagePathTakesTheDatabaseFolderThenPubTypes()
        ' Batch ids 26 and 27 are hex 1A and 1B: the first has its own folder under Scan, the
        ' second gets its class folder under Invoices.
        Assert.Equal(ServerFolder("\Images\Scan\0000001A\"), CaptureImagePath.GetSingleBatchImagePath(26))
        Assert.Equal(ServerFolder("\Images\Invoices\0000001B\"), CaptureImagePath.GetSingleBatchImagePath(27))
    End Sub
End Class
