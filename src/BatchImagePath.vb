' Lists capture batches with their image directories, lets the user sort the list and open a batch
' folder in Explorer, and copies the logs or TIFs of the selected batches to a chosen folder in
' the background. Refresh runs once when the form is first shown; it fills the list through
' CaptureImagePath, and each row's Tag holds its DirectoryInfo, which the double-click and copy
' handlers read back. The column sorter is created in Load, before Refresh or a column click uses
' it. The copy buttons disable the command buttons until the BackgroundWorker's completion handler
' turns them back on. Closing the form cancels a running copy and waits for it.
Imports System.ComponentModel
Imports System.IO

Public Class BatchImagePath
    ''' <summary>
    ''' Set as BatchView's ListViewItemSorter in Load; its SortColumn and Order decide the result of
    ''' every BatchView.Sort.
    ''' </summary>
    Private lvwColumnSorter As ListViewColumnSorter

    ''' <summary>
    ''' Switches the four command buttons together; Button1 is not among them, so it stays clickable
    ''' while a copy runs.
    ''' </summary>
    Private Sub EnableButtons(ByVal Enabled As Boolean)
        cmdCopyLogs.Enabled = Enabled
        cmdCopyTifs.Enabled = Enabled
        cmdRefresh.Enabled = Enabled
        cmdSetCopy.Enabled = Enabled
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        'Set Buttons Disabled
        EnableButtons(False)

        'Disable SortOrder in listview
        lvwColumnSorter.Order = SortOrder.None
        ' With Order None and column 0, a first click on any column, including column 0, ends in
        ' the ascending branch.
        lvwColumnSorter.SortColumn = 0

        ' The list and progress bar are handed over to be filled, and the returned count goes in
        ' the label.
        Dim numBatches As Integer = CaptureImagePath.GetBatchImagePaths(BatchView, ProgressBar)
        lblBatches.Text = numBatches & " Batches  "
        'Set Buttons enabled
        EnableButtons(True)
    End Sub

    Private Sub BatchView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles BatchView.ColumnClick
        ' Determine if the clicked column is already the column that is 
        ' being sorted.
        If e.Column = lvwColumnSorter.SortColumn Then
            ' Reverse the current sort direction for this column.
            If lvwColumnSorter.Order = SortOrder.Ascending Then
                lvwColumnSorter.Order = SortOrder.Descending
            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to
            ' ascending.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If
        ' Perform the sort with these new sort options.
        BatchView.Sort()
    End Sub

    Private Sub BatchView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BatchView.DoubleClick
        If BatchView.SelectedItems.Count > 0 AndAlso BatchView.SelectedItems(0).Tag IsNot Nothing Then
            Dim d As DirectoryInfo = BatchView.SelectedItems(0).Tag
            If d.Exists Then
                ' Opens a new Explorer window with the folder selected; the quotes keep a path
                ' with spaces as one argument.
                Process.Start(Environment.ExpandEnvironmentVariables("%systemroot%\explorer.exe"), "/n,/select,""" & d.FullName & """")
            Else
                'Uh oh, ID in the wrong direction?
                Dim batchHex As String = d.FullName.Substring(d.FullName.Length - 9, 8)
                ' "&H0000001A" converts to 26, kept as the string "26" for the debug line and
                ' turned back into an Integer for the lookup.
                Dim decimalID As String = "" & CLng("&H" & batchHex)
                Debug.Print("Trying to get ImagePath from BatchID: " & decimalID & "/" & batchHex)
                ' Retries with the directory found from the decimal ID and shows the message only
                ' if that one is missing too.
                d = New DirectoryInfo(CaptureImagePath.GetSingleBatchImagePath(CInt(decimalID)))
                If d.Exists Then
                    Process.Start(Environment.ExpandEnvironmentVariables("%systemroot%\explorer.exe"), "/n,/select,""" & d.FullName & """")
                Else
                    MsgBox("Image directory not found.  The batch may have been released.", MsgBoxStyle.Information)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the list straight from the .pub folders under the server's PubTypes directory,
    ''' without GetBatchImagePaths or the batch count label.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Disable SortOrder in listview
        lvwColumnSorter.Order = SortOrder.None
        lvwColumnSorter.SortColumn = 0

        BatchView.Items.Clear()
        Dim pubTypesDir As New System.IO.DirectoryInfo(CaptureRegistry.ServerPath & "\PubTypes\")
        For Each item As DirectoryInfo In pubTypesDir.GetDirectories("*.pub")
            ' Keeps the name up to the first dot, so "0000001A.pub" gives "0000001A".
            Dim pubfolder As String = item.Name.Substring(0, item.Name.IndexOf("."))
            Dim lBatch As New ListViewItem(pubfolder)
            ' Val reads the name as hex, so the second column shows 26 for "0000001A".
            lBatch.SubItems.Add(CStr(Val("&H" & pubfolder)))
            Dim imageDir As System.IO.DirectoryInfo
            Try
                imageDir = New System.IO.DirectoryInfo(CaptureImagePath.ImagePathFromPubTypesNumber(CInt(Val("&H" & pubfolder))))
            Catch ex As FileNotFoundException
                ' A .pub folder without its XML has no image directory to list.
                Continue For
            End Try
            lBatch.SubItems.Add(imageDir.FullName)
            lBatch.Tag = imageDir
            BatchView.Items.Add(lBatch)
        Next
        BatchView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
    End Sub

    Private Sub BatchImagePath_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bgwCopyFiles.IsBusy Then
            ' CancelAsync only sets CancellationPending; the loop keeps messages flowing so
            ' ProgressChanged and RunWorkerCompleted can run, and it ends only when DoWork
            ' returns.
            bgwCopyFiles.CancelAsync()
            lblStatus.Text = "Waiting for file copy to end..."
            While bgwCopyFiles.IsBusy
                Application.DoEvents()
            End While
        End If
    End Sub

    Private Sub BatchImagePath_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lvwColumnSorter = New ListViewColumnSorter()
        Me.BatchView.ListViewItemSorter = lvwColumnSorter
        BatchView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        ' The copy target defaults to Logs\BatchImagePath and is shown even if missing; the dialog
        ' starts there, else at Logs, else at its own default.
        Dim d As New DirectoryInfo(CaptureRegistry.ServerPath & "\Logs\BatchImagePath\")
        CopyPath.Text = d.FullName
        If d.Exists() Then
            FolderBrowserDialog1.SelectedPath = d.FullName
        Else
            d = New DirectoryInfo(CaptureRegistry.ServerPath & "\Logs\")
            If d.Exists() Then
                FolderBrowserDialog1.SelectedPath = d.FullName
            End If
        End If
        Me.lblBatches.Text = ""
    End Sub

    Private Sub cmdSetCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetCopy.Click
        ' An exception from the dialog is swallowed and CopyPath keeps its text.
        Try
            If (FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                CopyPath.Text = FolderBrowserDialog1.SelectedPath
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdCopyLogs_Click(sender As Object, e As EventArgs) Handles cmdCopyLogs.Click
        EnableButtons(False)
        Dim l = New List(Of DirectoryInfo)
        For Each i As ListViewItem In BatchView.SelectedItems
            l.Add(i.Tag)
        Next
        ' The argument array holds the target folder, the selected rows' DirectoryInfos and the
        ' mode "Logs"; with nothing selected the list is empty.
        bgwCopyFiles.RunWorkerAsync(New Object() {New DirectoryInfo(CopyPath.Text), l, "Logs"})
    End Sub

    Private Sub bgwCopyFiles_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwCopyFiles.DoWork
        ' Do the long-running work here
        ' Passing e lets the copy routine set Cancel. An exception thrown here arrives in
        ' RunWorkerCompleted as e.Error.
        CaptureImagePath.CopyBatchImageFiles(e.Argument, sender, e)
    End Sub

    Private Sub bgwCopyFiles_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwCopyFiles.ProgressChanged
        Try
            ' ProgressBar.Value throws for a value outside Minimum to Maximum; the catch logs both
            ' numbers instead of failing.
            ProgressBar.Value = e.ProgressPercentage
            lblStatus.Text = "Finished Batch: " & e.UserState
        Catch ex As Exception
            Debug.Print("Error in bgwCopyFiles_ProgressChanged: ")
            Debug.Print("    ProgressBar.Value=" & ProgressBar.Value & ", e.ProgressPercentage=" & e.ProgressPercentage)
        End Try
    End Sub

    Private Sub cmdCopyTifs_Click(sender As Object, e As EventArgs) Handles cmdCopyTifs.Click
        EnableButtons(False)
        Dim l = New List(Of DirectoryInfo)
        For Each i As ListViewItem In BatchView.SelectedItems
            l.Add(i.Tag)
        Next
        ' Same argument layout as the logs copy, with the mode "Tifs".
        bgwCopyFiles.RunWorkerAsync(New Object() {New DirectoryInfo(CopyPath.Text), l, "Tifs"})
    End Sub

    Private Sub bgwCopyFiles_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwCopyFiles.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message)
        ElseIf e.Cancelled Then
            'Cancelled: leave the status as it is
        Else
            'Done
            lblStatus.Text = ""
        End If
        ' Runs after an error, a cancel or a success, so the buttons always return and the bar
        ' resets to 0.
        EnableButtons(True)
        ProgressBar.Value = 0
    End Sub

    Private Sub BatchImagePath_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Loads the list once the form is visible, after Load has created the sorter.
        cmdRefresh_Click(sender, e)
    End Sub
End Class
