''' <summary>
''' Reads a download list file named by the first command-line argument, shows one ListView row per
''' entry, and downloads each entry in turn on a background thread using WebFileDownloader. The
''' downloader's size, progress and completion events arrive on that thread and are passed to the UI
''' thread through uiContext, which is captured before the thread starts. The handlers find their
''' row through intDownloadIndex, and compute percentages from intCurrentSize, both set by the
''' worker loop. A second argument "N" hides the window and swaps message boxes for tray balloon
''' tips. booFinish decides whether closing the form asks for confirmation.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Row of the file now downloading; the event handlers read it to choose which row to update.
    ''' </summary>
    Public intDownloadIndex As Integer = 0          '下载文件的索引
    ''' <summary>
    ''' Byte size of the current file, set when its size is obtained, and used as the divisor for
    ''' the percentage.
    ''' </summary>
    Private intCurrentSize As Long
    Private WithEvents _Downloader As WebFileDownloader
    Private booFinish As Boolean = False            '下载是否完成
    Private booAutoExit As Boolean = False          '是否用于后台更新并自动退出
    Dim Notify As New NotifyIcon
    Private uiContext As Threading.SynchronizationContext  '界面线程，下载线程经它修改控件

    Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' booFinish is also True when no list argument was given, so an idle window closes without
        ' asking.
        If booFinish = False Then
            If MsgBox("文件未全部完成下载，现在退出将会导致未知错误，是否退出？", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "操作确认") = MsgBoxResult.No Then
                '由于未下载完文件，且不退出，则需要取消关闭窗体事件的进行
                e.Cancel = True
                Exit Sub
            End If
        End If
        Notify.Dispose()
    End Sub

    '响应窗体加载事件 -> 设置窗体属性
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Control.CheckForIllegalCrossThreadCalls = False

        Notify.Icon = Icon
        Notify.Visible = True
        Notify.Text = "芒果在线升级程序"

        Dim CommandParams() As String = Environment.GetCommandLineArgs
        ' UBound > 1 means at least two arguments after the executable path, so index 2 exists.
        If UBound(CommandParams) > 1 Then
            If CommandParams(2) = "N" Then
                '改变 ShowInTaskbar 会重建窗体，故先设置它再隐藏；Load 之后窗体仍会显示，所以显示后再隐藏一次
                Me.ShowInTaskbar = False
                Me.Visible = False
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Hide))
                ' Makes the worker end with a balloon tip instead of a blocking message box.
                booAutoExit = True
                Notify.ShowBalloonTip(100, "在线升级提示", "更新程序正在后台运行，请勿强行关闭或退出软件！", ToolTipIcon.Info)
            End If
        End If

    End Sub

    '响应窗体显示完毕事件 -> 显示
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim lvitems As ListView.ListViewItemCollection = lsvDownloadFileList.Items
        Dim infoitem As String()
        Dim strTempInformation As String            '临时字符串
        Dim DownloadInformation As String()           '下载文件信息

        '获取命令行参数信息 -> 处理下载任务清单
        'Mango Downloader Command Line Paramers -> DownloadList.ini [N] 
        '其中 N 指不显示界面，可省略    [DownloadList.ini] 下载任务清单位置
        '清单内容：文件名----下载地址----本地路径\r\n
        '最后一行是空行，所有最后会跳转到 UBound 到 2 即可

        Dim Parameters() As String = System.Environment.GetCommandLineArgs()
        ' UBound > 0 means a list-file path follows the executable path.
        If UBound(Parameters) > 0 Then
            Dim appFileReader As IO.StreamReader
            strTempInformation = Replace(Parameters(1), "%20", " ")
            appFileReader = New IO.StreamReader(strTempInformation, System.Text.Encoding.Default)
            DownloadInformation = Split(appFileReader.ReadToEnd, vbCrLf)
            appFileReader.Close()

            ' The list file is deleted once read, so it is consumed by a single run.
            System.IO.File.Delete(strTempInformation)

            ' Stops at Length - 2 because the list ends with CRLF, which leaves one empty trailing
            ' element; "a\r\nb\r\n" splits into three parts and gives rows 0 and 1.
            For intIndex As Integer = 0 To DownloadInformation.Length - 2
                infoitem = Split(DownloadInformation(intIndex), "----")
                lvitems.Add(CStr(intIndex + 1))
                lvitems(intIndex).SubItems.Add(infoitem(0))
                lvitems(intIndex).SubItems.Add(infoitem(1))
                lvitems(intIndex).SubItems.Add(infoitem(2))
                lvitems(intIndex).SubItems.Add("未知")
                lvitems(intIndex).SubItems.Add("等待下载")
            Next
            ' Length - 1 equals the row count, so the bar is full when every file has been
            ' counted.
            pbTotalProgress.Maximum = DownloadInformation.Length - 1

            ' Captured here on the UI thread; the worker and handlers need it before the thread
            ' starts.
            uiContext = Threading.SynchronizationContext.Current
            Dim delegateWorker As New System.Threading.Thread(AddressOf _DownloadFile)
            delegateWorker.IsBackground = True
            delegateWorker.Start()
        Else '未得到命令行参数
            booFinish = True
        End If


        lvitems = Nothing

    End Sub

    Private Sub _DownloadFile()
        Dim intFileIndex As Integer
        Dim lvitems As ListView.ListViewItemCollection = lsvDownloadFileList.Items
        Try
            _Downloader = New WebFileDownloader()
            For intFileIndex = 0 To lvitems.Count - 1
                intDownloadIndex = intFileIndex
                uiContext.Send(Sub() lsvDownloadFileList.Items(intDownloadIndex).SubItems(4).Text = "获取中...", Nothing)
                ' Source is the address column plus "\" plus the file name; target is the local
                ' path column plus "\" plus the file name. The call returns only after the file is
                ' done.
                _Downloader.DownloadFileWithProgress(lvitems(intDownloadIndex).SubItems(2).Text + "\" + lvitems(intDownloadIndex).SubItems(1).Text, lvitems(intDownloadIndex).SubItems(3).Text + "\" + lvitems(intDownloadIndex).SubItems(1).Text)
                uiContext.Send(Sub() pbTotalProgress.Value += 1, Nothing)
            Next
            ' Set before exiting so FormClosing does not prompt.
            booFinish = True
            If booAutoExit = False Then
                MsgBox("所有文件下载完成，单击 确定 退出程序")
            Else
                Notify.ShowBalloonTip(100, "在线升级完成", "程序已完成后台升级！", ToolTipIcon.Info)
            End If

            uiContext.Send(Sub() Application.Exit(), Nothing)
            Notify.Dispose()

        Catch ex As Exception
            MessageBox.Show("Error: " + ex.Message)
        End Try
        lvitems = Nothing
    End Sub

    '文件下载数据发生变化事件处理函数
    Private Sub _Downloader_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles _Downloader.AmountDownloadedChanged
        '事件在下载线程上引发，控件只在界面线程上修改
        If Me.InvokeRequired Then
            ' Send is synchronous, so the worker waits until this handler has run on the UI
            ' thread.
            uiContext.Send(Sub() _Downloader_AmountDownloadedChanged(iNewProgress), Nothing)
            Exit Sub
        End If
        ' CInt rounds the ratio; 512 of 2048 bytes gives 25%. The text is rewritten only when the
        ' shown value changes.
        If String.Equals(lsvDownloadFileList.Items(intDownloadIndex).SubItems(5).Text, CStr(CInt((iNewProgress / intCurrentSize) * 100)) + "%") = False Then
            '根据传入参数，发生变化，则调整传入数值，前提是该表格中的值不等于已知的值
            lsvDownloadFileList.Items(intDownloadIndex).SubItems(5).Text = CStr(CInt((iNewProgress / intCurrentSize) * 100)) + "%"
        End If
    End Sub

    '文件下载大小发生变化事件处理函数
    Private Sub _Downloader_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles _Downloader.FileDownloadSizeObtained
        If Me.InvokeRequired Then
            uiContext.Send(Sub() _Downloader_FileDownloadSizeObtained(iFileSize), Nothing)
            Exit Sub
        End If
        ' Must be set before progress events for this file, because they divide by it.
        intCurrentSize = iFileSize
        lsvDownloadFileList.Items(intDownloadIndex).SubItems(4).Text = WebFileDownloader.FormatFileSize(iFileSize)
    End Sub

    '文件下载完成
    Private Sub _Downloader_FileDownloadComplete() Handles _Downloader.FileDownloadComplete
        If Me.InvokeRequired Then
            uiContext.Send(Sub() _Downloader_FileDownloadComplete(), Nothing)
            Exit Sub
        End If
        lsvDownloadFileList.Items(intDownloadIndex).SubItems(5).Text = "下载完成"
    End Sub
End Class
