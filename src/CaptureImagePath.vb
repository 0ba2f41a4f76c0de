' Finds the on-disk folder of each batch's images and copies files out of such folders. A batch
' folder is an image root plus the batch ID as eight hex digits. The root comes from the Batch row
' in the SQL catalog, else from the batch class's PubTypes XML (cached per class number), else,
' for a single batch, from that batch's own .mdb file. GetBatchImagePaths fills a ListView through
' AddBatchToView and keeps each folder as the row's Tag. CopyBatchImageFiles runs on a
' BackgroundWorker and copies into one destination subfolder per batch.
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.OleDb


Public Class CaptureImagePath
    ''' <summary>
    ''' Maps a class number to its PubTypes ImageDirectory. Only successful lookups are stored, so a
    ''' missing XML file is checked again on every call, and nothing in this class removes entries.
    ''' </summary>
    Public Shared ImagePathCache As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Returns the folder built from the first catalog row that has an ImageDir, without checking
    ''' that it exists. Otherwise it tries the PubTypes path, then
    ''' ServerPath\BatchDB\&lt;hex&gt;.mdb, and returns "" when all of these fail. Batch 26 with
    ''' ImageDir D:\Images gives D:\Images\0000001A\.
    ''' </summary>
    Public Shared Function GetSingleBatchImagePath(ByVal BatchIDDecimal As Integer) As String
        Dim sysConn As SqlConnection = kfxDatabaseTools.GetACSystemConnection(Application.ProductName, False)
        Dim sysCmd As New SqlCommand("SELECT bc.BatchName, bc.State, bd.OriginalBatchDefID, b.ImageDir " & vbCrLf & _
              "FROM BatchCatalog AS bc " & vbCrLf & _
              "INNER JOIN BatchDef as bd ON bc.BatchDefID=bd.BatchDefID" & vbCrLf & _
              "LEFT OUTER JOIN Batch AS b ON b.BatchID=bc.ExternalBatchID" & vbCrLf & _
              "WHERE bc.ExternalBatchID=" & BatchIDDecimal, sysConn)

        sysConn.Open()
        Dim sysRead As SqlDataReader = sysCmd.ExecuteReader()

        Dim OriginalBatchDefID As String = ""
        ' When no row has an ImageDir, OriginalBatchDefID keeps the last row's value, and it stays
        ' "" when no catalog row matches the ID.
        While sysRead.Read()
            If Not sysRead("ImageDir") Is DBNull.Value Then
                'We have a winner
                Dim UsableImageDir As New DirectoryInfo(sysRead("ImageDir") & "\" & ToPaddedHex(BatchIDDecimal) & "\")
                sysConn.Close()
                Return UsableImageDir.FullName
            Else
                'This is probably true for all but the last row
                OriginalBatchDefID = sysRead("OriginalBatchDefID")
            End If
        End While
        sysConn.Close()

        'Get the most current batchdef with a valid full name
        Dim RetrievedPath As DirectoryInfo = Nothing
        Try
            RetrievedPath = New DirectoryInfo(ImagePathFromPubTypesNumber(OriginalBatchDefID) & "\" & ToPaddedHex(BatchIDDecimal) & "\")
        Catch ex As Exception When TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is InvalidCastException
            ' No catalog row leaves "" for the class number, or the class has no PubTypes XML.
        End Try
        ' The PubTypes path is used only if that folder is on disk; otherwise the lookup falls
        ' through to the batch's mdb.
        If RetrievedPath IsNot Nothing AndAlso RetrievedPath.Exists Then
            Return RetrievedPath.FullName
        Else
            sysConn.Close()
            'Can't find the BatchDef in pubtypes, look in the mdb
            Dim MDBFile As New FileInfo(CaptureRegistry.ServerPath & "\BatchDB\" & ToPaddedHex(BatchIDDecimal) & ".mdb")
            Debug.Print("Mdb opened: " & DateTime.Now.Ticks)
            Dim MDBConnection As OleDbConnection = kfxDatabaseTools.GetMdbConnection(MDBFile)
            ' Reads at most ten Batch rows from the mdb and returns the first non-null ImageDir,
            ' again without checking that the folder exists.
            Dim MDBCmd As New OleDbCommand("SELECT TOP 10 ImageDir FROM Batch", MDBConnection)
            Dim MDBRead As OleDbDataReader = MDBCmd.ExecuteReader()
            While MDBRead.Read
                If Not MDBRead("ImageDir") Is DBNull.Value Then
                    Dim UsableImageDir As New DirectoryInfo(MDBRead("ImageDir") & "\" & ToPaddedHex(BatchIDDecimal) & "\")
                    MDBConnection.Close()
                    Debug.Print("Mdb closed: " & DateTime.Now.Ticks)
                    Debug.Print("TicksPerMillisecond: " & System.TimeSpan.TicksPerMillisecond)
                    Return UsableImageDir.FullName
                End If
            End While
            If Not sysConn Is Nothing Then sysConn.Close()
            If Not MDBConnection Is Nothing Then MDBConnection.Close()
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Lists every catalog batch, with no filter, together with its process name. The ListView is
    ''' cleared first, and layout is suspended while rows are added. Returns the number of rows
    ''' added.
    ''' </summary>
    Public Shared Function GetBatchImagePaths(ByVal BatchList As ListView, ByVal Progress As System.Windows.Forms.ToolStripProgressBar) As Integer
        Dim sysConn As SqlConnection = kfxDatabaseTools.GetACSystemConnection(Application.ProductName, False)
        Dim sysCmd As New SqlCommand("SELECT bc.ExternalBatchID, bc.BatchName, bc.CreationDate, p.Name, bc.State, bc.Priority, bc.ClassName, bc.ContainsErrors, bd.OriginalBatchDefID, b.ImageDir " & vbCrLf & _
              "FROM BatchCatalog AS bc " & vbCrLf & _
              "INNER JOIN BatchDef as bd ON bc.BatchDefID=bd.BatchDefID" & vbCrLf & _
              "LEFT OUTER JOIN Batch AS b ON b.BatchID=bc.ExternalBatchID" & vbCrLf & _
              "INNER JOIN Processes AS p ON bc.ProcessID=p.ProcessID", sysConn)

        sysConn.Open()
        Dim sysRead As SqlDataReader = sysCmd.ExecuteReader()
        Dim Results As Integer = 0
        BatchList.Items.Clear()


        BatchList.SuspendLayout()
        While sysRead.Read()
            AddBatchToView(sysRead, BatchList)
            Results += 1
            ' The bar cycles instead of tracking a total: rows 1 to 9 show 10 to 90, row 10 shows
            ' 0, and row 11 shows 10 again. It is reset to 0 at the end.
            Progress.Value = ((Results) Mod 10) * 10
        End While
        BatchList.ResumeLayout()
        BatchList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)


        If Not sysConn Is Nothing Then sysConn.Close()

        'Return the number of results
        Progress.Value = 0
        Return Results
    End Function
    ''' <summary>
    ''' Column order is hex ID, batch name, class name, creation date, state text, process name,
    ''' then the folder or the Not Found text, so the ListView's headers must follow this order.
    ''' </summary>
    Private Shared Sub AddBatchToView(ByVal r As System.Data.SqlClient.SqlDataReader, ByVal List As ListView)
        'Adds additional columns if necessary, adds row to ListView
        Dim ImageDir As DirectoryInfo

        Dim NewItem As New ListViewItem(ToPaddedHex(r("ExternalBatchID")))
        NewItem.SubItems.Add(r("BatchName"))
        NewItem.SubItems.Add(r("ClassName"))
        NewItem.SubItems.Add(r("CreationDate"))

        NewItem.SubItems.Add(ToStateString(r("State")))
        NewItem.SubItems.Add(r("Name"))

        ' Only a null ImageDir sends the lookup to PubTypes, and only FileNotFoundException is
        ' caught there; any other exception reaches GetBatchImagePaths.
        If r("ImageDir") Is DBNull.Value Then
            Try
                ImageDir = New DirectoryInfo(ImagePathFromPubTypesNumber(r("OriginalBatchDefID")) & "\" & ToPaddedHex(r("ExternalBatchID")) & "\")
            Catch ex As FileNotFoundException
                ' No PubTypes XML for the class: the row shows the Not Found text.
                ImageDir = New DirectoryInfo("\" & ToPaddedHex(r("ExternalBatchID")) & "\")
            End Try
        Else
            ImageDir = New DirectoryInfo(r("ImageDir") & "\" & ToPaddedHex(r("ExternalBatchID")) & "\")
        End If

        If ImageDir.Exists Then
            NewItem.SubItems.Add(ImageDir.FullName)
        Else
            NewItem.SubItems.Add("Not Found: Released, No Images, or Previous Publish of Batch Class")
        End If

        ' The Tag holds the folder even when it does not exist, so anything reading Tags must test
        ' Exists itself, as CopyBatchImageFiles does.
        NewItem.Tag = ImageDir
        List.Items.Add(NewItem)
    End Sub
    ''' <summary>
    ''' Loads ServerPath\PubTypes\&lt;hex&gt;.pub\&lt;hex&gt;.xml and returns the ImageDirectory of
    ''' the first BatchClass node. It throws FileNotFoundException if the file is missing and
    ''' returns Nothing if there is no BatchClass node. Class 5 reads 00000005.pub\00000005.xml.
    ''' </summary>
    Public Shared Function ImagePathFromPubTypesNumber(ByVal PubTypesDecimal As Integer) As String
        If ImagePathCache.ContainsKey(PubTypesDecimal) Then
            Return ImagePathCache.Item(PubTypesDecimal)
        Else
            Dim PubTypesHex As String = ToPaddedHex(PubTypesDecimal)
            Dim PubTypesXMLPath As String = CaptureRegistry.ServerPath & "\PubTypes\" & PubTypesHex & ".pub\" & PubTypesHex & ".xml"
            If Not File.Exists(PubTypesXMLPath) Then Throw New FileNotFoundException("Couldn't find pubtypes xml")

            Dim PubTypesXML As New XmlDocument
            PubTypesXML.Load(PubTypesXMLPath)
            For Each ChildNode As XmlNode In PubTypesXML.SelectNodes("/AscentCaptureSetup/BatchClasses/BatchClass")
                ' The loop returns on its first pass, so each class number is added once and Add
                ' never meets a duplicate key.
                ImagePathCache.Add(PubTypesDecimal, ChildNode.Attributes.GetNamedItem("ImageDirectory").Value)
                Return ChildNode.Attributes.GetNamedItem("ImageDirectory").Value
            Next
            If Not File.Exists(PubTypesXMLPath) Then Throw New DirectoryNotFoundException("Couldnt' find ImageDirectory in xml")
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' args holds the destination DirectoryInfo, a List(Of DirectoryInfo) of batch folders and a
    ''' mode string. "Logs" and "Tifs" are tested with Contains, so one string can ask for both.
    ''' </summary>
    Public Shared Sub CopyBatchImageFiles(ByVal args() As Object, ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim Destination As DirectoryInfo = args(0)
        Dim BatchList As List(Of DirectoryInfo) = args(1)
        Dim CopyMode As String = args(2)

        Dim i As Integer = 0
        Dim BatchStartPercent As Integer = 0

        ' This is each batch's share of the bar, as an Integer: 4 batches give 25 and 3 give 33.
        ' An empty list divides by zero to infinity, and the Integer conversion throws
        ' OverflowException.
        Dim BatchPercent As Integer = 1 / BatchList.Count * 100

        For Each CurBatchDir As DirectoryInfo In BatchList
            ' A cancel request is checked between batches and between image files, so a cancelled
            ' batch can be left partly copied. Setting e.Cancel reports the run as cancelled.
            If worker.CancellationPending Then e.Cancel = True : Exit Sub
            ' The folder path ends in a backslash, so the eight hex digits sit just before it:
            ' ...\0000001A\ gives 0000001A.
            Dim CurBatchHex As String = CurBatchDir.FullName.Substring(CurBatchDir.FullName.Length - 9, 8).PadLeft(8, "0")
            If CurBatchDir.Exists Then
                Dim NewImageDir As New DirectoryInfo(Destination.FullName & "\" & CurBatchHex)

                'Copy from batch logs
                If CopyMode.Contains("Logs") Then
                    Dim BatchLogDir As New DirectoryInfo(CurBatchDir.FullName & "\Log")
                    If BatchLogDir.Exists Then
                        If Not NewImageDir.Exists Then NewImageDir.Create()
                        For Each f As FileInfo In BatchLogDir.GetFiles()
                            f.CopyTo(NewImageDir.FullName & "\" & f.Name, True)
                        Next
                    End If
                End If

                'Copy images, stored in child folders
                If CopyMode.Contains("Tifs") Then
                    Dim FoldersDone As Integer = 0
                    ' Only child folders whose names end in 00 are copied. Their files are merged
                    ' flat into one destination folder, so when a name repeats, the last copy
                    ' wins.
                    For Each ImageFolder As DirectoryInfo In CurBatchDir.GetDirectories("*00")
                        If Not NewImageDir.Exists Then NewImageDir.Create()
                        For Each f As FileInfo In ImageFolder.GetFiles()
                            If worker.CancellationPending Then e.Cancel = True : Exit Sub
                            If f.Exists Then
                                f.CopyTo(NewImageDir.FullName & "\" & f.Name, True)
                            End If
                        Next
                        FoldersDone += 1
                        BatchStartPercent = ((i / BatchList.Count) * 100)
                        ' With 4 batches, i = 1 and 2 of 4 folders done, this reports 25 + 0.5 *
                        ' 25 = 37.5, which converts to 38.
                        worker.ReportProgress(BatchStartPercent + ((FoldersDone / CurBatchDir.GetDirectories("*00").Length) * BatchPercent))
                    Next
                End If

            End If
            i += 1
            ' Reports that a batch is complete, with the hex ID as UserState; this runs even when
            ' the batch folder did not exist.
            worker.ReportProgress(((i / BatchList.Count) * 100), CurBatchHex)
        Next
    End Sub
    Public Shared Function ToPaddedHex(ByVal Num As Integer) As String
        ' Hex(26) is 1A, which is padded to 0000001A.
        Return Hex(Num).PadLeft(8, "0")
    End Function
    ''' <summary>
    ''' Matches single values only, so a combined value such as 6 returns "Unknown: 6".
    ''' </summary>
    Public Shared Function ToStateString(ByVal Num As Integer) As String
        '	readyState(2.0)
        'inProgressState(4.0)
        'suspendedState(8.0)
        'errorState(32.0)
        'completedState(64.0)
        'reservedState(128.0)
        'LOCKED_STATE(512.0)
        Select Case Num
            Case 2
                Return "Ready"
            Case 4
                Return "In Progress"
            Case 8
                Return "Suspended"
            Case 32
                Return "Error"
            Case 64
                Return "Completed"
            Case 128
                Return "Reserved"
            Case 512
                Return "Locked"
            Case Else
                Return "Unknown: " & Num
        End Select
    End Function
End Class
