<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form 覆盖 Dispose 以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.gbFileDownload = New System.Windows.Forms.GroupBox
        Me.lsvDownloadFileList = New System.Windows.Forms.ListView
        Me.Index = New System.Windows.Forms.ColumnHeader
        Me.FileName = New System.Windows.Forms.ColumnHeader
        Me.DownloadPath = New System.Windows.Forms.ColumnHeader
        Me.LocalPath = New System.Windows.Forms.ColumnHeader
        Me.FileSize = New System.Windows.Forms.ColumnHeader
        Me.Progress = New System.Windows.Forms.ColumnHeader
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pbTotalProgress = New System.Windows.Forms.ProgressBar
        Me.gbFileDownload.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbFileDownload
        '
        Me.gbFileDownload.Controls.Add(Me.lsvDownloadFileList)
        Me.gbFileDownload.Location = New System.Drawing.Point(10, 8)
        Me.gbFileDownload.Name = "gbFileDownload"
        Me.gbFileDownload.Size = New System.Drawing.Size(448, 168)
        Me.gbFileDownload.TabIndex = 0
        Me.gbFileDownload.TabStop = False
        Me.gbFileDownload.Text = "文件下载列表"
        '
        'lsvDownloadFileList
        '
        Me.lsvDownloadFileList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Index, Me.FileName, Me.DownloadPath, Me.LocalPath, Me.FileSize, Me.Progress})
        Me.lsvDownloadFileList.FullRowSelect = True
        Me.lsvDownloadFileList.GridLines = True
        Me.lsvDownloadFileList.Location = New System.Drawing.Point(6, 19)
        Me.lsvDownloadFileList.MultiSelect = False
        Me.lsvDownloadFileList.Name = "lsvDownloadFileList"
        Me.lsvDownloadFileList.ShowItemToolTips = True
        Me.lsvDownloadFileList.Size = New System.Drawing.Size(436, 143)
        Me.lsvDownloadFileList.TabIndex = 0
        Me.lsvDownloadFileList.UseCompatibleStateImageBehavior = False
        Me.lsvDownloadFileList.View = System.Windows.Forms.View.Details
        '
        'Index
        '
        Me.Index.Text = "No."
        Me.Index.Width = 30
        '
        'FileName
        '
        Me.FileName.Text = "文件名称"
        Me.FileName.Width = 100
        '
        'DownloadPath
        '
        Me.DownloadPath.Text = "下载地址"
        Me.DownloadPath.Width = 80
        '
        'LocalPath
        '
        Me.LocalPath.Text = "本地路径"
        Me.LocalPath.Width = 80
        '
        'FileSize
        '
        Me.FileSize.Text = "文件大小"
        Me.FileSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Progress
        '
        Me.Progress.Text = "下载进度"
        Me.Progress.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(7, 182)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(79, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "下载总进度："
        '
        'pbTotalProgress
        '
        Me.pbTotalProgress.Location = New System.Drawing.Point(10, 201)
        Me.pbTotalProgress.MarqueeAnimationSpeed = 10
        Me.pbTotalProgress.Name = "pbTotalProgress"
        Me.pbTotalProgress.Size = New System.Drawing.Size(448, 23)
        Me.pbTotalProgress.TabIndex = 2
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 234)
        Me.Controls.Add(Me.pbTotalProgress)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.gbFileDownload)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "芒果下载器"
        Me.gbFileDownload.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbFileDownload As System.Windows.Forms.GroupBox
    Friend WithEvents lsvDownloadFileList As System.Windows.Forms.ListView
    Friend WithEvents Index As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents DownloadPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents Progress As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbTotalProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents LocalPath As System.Windows.Forms.ColumnHeader

End Class
