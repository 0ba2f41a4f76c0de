Imports System.ComponentModel
Imports BatchImagePath

Public Class ServerFolderTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test copies into its own random temp
    ''' folder, which Dispose removes with its contents.
    ''' </summary>
    Private ReadOnly Destination As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))

    Private Shared Function BatchFolders() As List(Of DirectoryInfo)
        Return New List(Of DirectoryInfo) From {
            New DirectoryInfo(CaptureRegistry.ServerPath & "\Images\Scan\0000001A\"),
            New DirectoryInfo(CaptureRegistry.ServerPath & "\Images\Claims\0000002C\")}
    End Function

    Private Function Copy(ByVal mode As String, ByVal cancel As Boolean) As DoWorkEventArgs
        Dim worker As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        ' On a worker that is not running, CancelAsync only sets CancellationPending, so the copy
        ' sees the cancel from its start; without WorkerSupportsCancellation it would throw.
        If cancel Then worker.CancelAsync()
        Dim args As Object() = {Destination, BatchFolders(), mode}
        Dim e As New DoWorkEventArgs(args)
        ' Runs the copy synchronously on the test thread, with the same array as both argument and
        ' e.Argument, so the outcome can be read from e right away.
        CaptureImagePath.CopyBatchImageFiles(args, worker, e)
        Return e
    End Function

    Private Function Copied(ByVal hex As String) As String()
        Dim folder As New DirectoryInfo(Path.Combine(Destination.FullName, hex))
        ' A batch that got no folder reads as no files, and the names are sorted so the check does
        ' not rest on file system order.
        If Not folder.Exists Then Return {}
        Return folder.GetFiles().Select(Function(f) f.Name).OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub CopyLogsTakesEachBatchLogFolder()
        Copy("Logs", False)
        Assert.Equal({"batch.log", "scan.log"}, Copied("0000001A"))
        Assert.Equal({"batch.log"}, Copied("0000002C"))
    End Sub

    <Fact>
    Public Sub CopyTifsTakesTheImageSubfolders()
        Copy("Tifs", False)
        Assert.Equal({"0101.tif", "0201.tif"}, Copied("0000001A"))
        Assert.Equal({"0101.tif", "0201.tif"}, Copied("0000002C"))
    End Sub

    <Fact>
    Public Sub CancelledCopyStopsBeforeTheNextBatch()
        Dim e As DoWorkEventArgs = Copy("Logs,Tifs", True)
        Assert.True(e.Cancel)
        Assert.Empty(Destination.GetDirectories())
    End Sub

    <Fact>
    Public Sub ImagePathFromPubTypesReadsTheClassImageDirectory()
        Assert.Equal(CaptureRegistry.ServerPath & "\Images\Invoices", CaptureImagePath.ImagePathFromPubTypesNumber(3))
        ' Class 99 has no PubTypes entry, so the lookup throws FileNotFoundException.
        Assert.Throws(Of FileNotFoundException)(Function() CaptureImagePath.ImagePathFromPubTypesNumber(99))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Destination.Delete(True)
    End Sub
End Class
