<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BatchImagePath
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BatchImagePath))
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.BatchView = New System.Windows.Forms.ListView()
        Me.BatchID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BatchName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BatchClass = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CreationDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Status = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Queue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImagePath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cmdSetCopy = New System.Windows.Forms.Button()
        Me.CopyPath = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmdCopyLogs = New System.Windows.Forms.Button()
        Me.bgwCopyFiles = New System.ComponentModel.BackgroundWorker()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblBatches = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.cmdCopyTifs = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Location = New System.Drawing.Point(12, 400)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(75, 23)
        Me.cmdRefresh.TabIndex = 0
        Me.cmdRefresh.Text = "Refresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'BatchView
        '
        Me.BatchView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BatchView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.BatchID, Me.BatchName, Me.BatchClass, Me.CreationDate, Me.Status, Me.Queue, Me.ImagePath})
        Me.BatchView.FullRowSelect = True
        Me.BatchView.GridLines = True
        Me.BatchView.HideSelection = False
        Me.BatchView.LabelWrap = False
        Me.BatchView.Location = New System.Drawing.Point(0, 0)
        Me.BatchView.Name = "BatchView"
        Me.BatchView.Size = New System.Drawing.Size(800, 389)
        Me.BatchView.TabIndex = 1
        Me.BatchView.UseCompatibleStateImageBehavior = False
        Me.BatchView.View = System.Windows.Forms.View.Details
        '
        'BatchID
        '
        Me.BatchID.Text = "BatchID"
        '
        'BatchName
        '
        Me.BatchName.Text = "Name"
        '
        'BatchClass
        '
        Me.BatchClass.Text = "BatchClass"
        '
        'CreationDate
        '
        Me.CreationDate.Text = "CreationDate"
        '
        'Status
        '
        Me.Status.Text = "Status"
        '
        'Queue
        '
        Me.Queue.Text = "Queue"
        '
        'ImagePath
        '
        Me.ImagePath.Text = "ImagePath"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(550, 399)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Class Paths"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cmdSetCopy
        '
        Me.cmdSetCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSetCopy.Location = New System.Drawing.Point(93, 400)
        Me.cmdSetCopy.Name = "cmdSetCopy"
        Me.cmdSetCopy.Size = New System.Drawing.Size(92, 23)
        Me.cmdSetCopy.TabIndex = 3
        Me.cmdSetCopy.Text = "Set Copy Path:"
        Me.cmdSetCopy.UseVisualStyleBackColor = True
        '
        'CopyPath
        '
        Me.CopyPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CopyPath.AutoSize = True
        Me.CopyPath.Location = New System.Drawing.Point(191, 406)
        Me.CopyPath.Name = "CopyPath"
        Me.CopyPath.Size = New System.Drawing.Size(53, 13)
        Me.CopyPath.TabIndex = 4
        Me.CopyPath.Text = "CopyPath"
        '
        'cmdCopyLogs
        '
        Me.cmdCopyLogs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopyLogs.Location = New System.Drawing.Point(712, 401)
        Me.cmdCopyLogs.Name = "cmdCopyLogs"
        Me.cmdCopyLogs.Size = New System.Drawing.Size(75, 23)
        Me.cmdCopyLogs.TabIndex = 7
        Me.cmdCopyLogs.Text = "Copy Logs"
        Me.cmdCopyLogs.UseVisualStyleBackColor = True
        '
        'bgwCopyFiles
        '
        Me.bgwCopyFiles.WorkerReportsProgress = True
        Me.bgwCopyFiles.WorkerSupportsCancellation = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblBatches, Me.lblStatus, Me.ProgressBar})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 433)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(799, 22)
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblBatches
        '
        Me.lblBatches.Name = "lblBatches"
        Me.lblBatches.Size = New System.Drawing.Size(48, 17)
        Me.lblBatches.Text = "Batches"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(634, 17)
        Me.lblStatus.Spring = True
        '
        'ProgressBar
        '
        Me.ProgressBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'cmdCopyTifs
        '
        Me.cmdCopyTifs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopyTifs.Location = New System.Drawing.Point(631, 401)
        Me.cmdCopyTifs.Name = "cmdCopyTifs"
        Me.cmdCopyTifs.Size = New System.Drawing.Size(75, 23)
        Me.cmdCopyTifs.TabIndex = 9
        Me.cmdCopyTifs.Text = "Copy Tiffs"
        Me.cmdCopyTifs.UseVisualStyleBackColor = True
        '
        'BatchImagePath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(799, 455)
        Me.Controls.Add(Me.cmdCopyTifs)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdCopyLogs)
        Me.Controls.Add(Me.CopyPath)
        Me.Controls.Add(Me.cmdSetCopy)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BatchView)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "BatchImagePath"
        Me.Text = "BatchImagePath"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents BatchView As System.Windows.Forms.ListView
    Friend WithEvents BatchID As System.Windows.Forms.ColumnHeader
    Friend WithEvents BatchName As System.Windows.Forms.ColumnHeader
    Friend WithEvents CreationDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents Queue As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImagePath As System.Windows.Forms.ColumnHeader
    Friend WithEvents BatchClass As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmdSetCopy As System.Windows.Forms.Button
    Friend WithEvents CopyPath As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmdCopyLogs As System.Windows.Forms.Button
    Friend WithEvents bgwCopyFiles As System.ComponentModel.BackgroundWorker
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblBatches As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents cmdCopyTifs As System.Windows.Forms.Button

End Class
