Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports Mango_Downloader

'在本机 127.0.0.1 上提供文件的 HTTP 服务，记录每个请求的路径
Friend Class FileServer
    Implements IDisposable

    Private ReadOnly listener As New HttpListener
    Private ReadOnly files As Dictionary(Of String, Byte())
    ''' <summary>
    ''' The worker thread appends names under a lock on this list, in arrival order. The tests
    ''' compare it to the exact names fetched.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    ''' <summary>
    ''' This is the base address with no trailing slash. Callers append a file name, and the
    ''' listener prefix adds the slash that HttpListener requires.
    ''' </summary>
    Public ReadOnly Url As String

    Sub New(ByVal files As Dictionary(Of String, Byte()))
        Me.files = files
        ' Port 0 lets the OS choose a free loopback port. The probe is stopped again so that
        ' HttpListener can register that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/files"
        probe.Stop()
        listener.Prefixes.Add(Url & "/")
        listener.Start()
        Dim worker As New Threading.Thread(AddressOf Serve)
        ' A background thread keeps a GetContext blocked in Serve from holding the test process
        ' open.
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' This loops until the listener is closed. GetContext then throws HttpListenerException or
    ''' ObjectDisposedException, and both are caught to end the thread quietly.
    ''' </summary>
    Private Sub Serve()
        Try
            Do
                Dim context As HttpListenerContext = listener.GetContext()
                ' Everything after /files/ is the lookup key. A backslash before the name, as in
                ' the unit tests, becomes a slash when the URL is parsed, so it still matches.
                Dim name As String = context.Request.Url.AbsolutePath.Substring("/files/".Length)
                SyncLock Requests
                    Requests.Add(name)
                End SyncLock
                ' An unknown name has already been recorded before its 404, which lets the failure
                ' test see that missing.bin was requested.
                If files.ContainsKey(name) Then
                    ' Setting the length before writing makes the response carry Content-Length,
                    ' so the client's size event reports the exact byte count.
                    context.Response.ContentLength64 = files(name).Length
                    context.Response.OutputStream.Write(files(name), 0, files(name).Length)
                Else
                    context.Response.StatusCode = 404
                End If
                context.Response.Close()
            Loop
        Catch ex As HttpListenerException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Closing the listener makes the blocked GetContext throw, which ends Serve.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class

Public Class DownloaderTests

    ''' <summary>
    ''' A fresh random folder for each test instance keeps the downloaded files and list.ini apart
    ''' between facts.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' At 200000 bytes the file spans many 8192-byte reads, so more than one progress event occurs;
    ''' seed 7 makes the content repeatable.
    ''' </summary>
    Private ReadOnly bigFile As Byte() = New Byte(199999) {}
    Private ReadOnly smallFile As Byte() = Text.Encoding.ASCII.GetBytes("hello")

    Sub New()
        Call New Random(7).NextBytes(bigFile)
    End Sub

    Private Function ServeBoth() As FileServer
        Return New FileServer(New Dictionary(Of String, Byte()) From {{"a.bin", bigFile}, {"b.txt", smallFile}})
    End Function

    '写出下载清单（文件名----下载地址----本地路径，CRLF 结尾），以 MONO_IOMAP=all 启动下载器
    Private Function StartDownloader(ByVal server As FileServer, ByVal names As String(), ByVal ParamArray extra As String()) As Process
        Dim list As String = Path.Combine(folder, "list.ini")
        File.WriteAllText(list, String.Concat(names.Select(Function(n) n & "----" & server.Url & "----" & folder & vbCrLf)))
        ' The list path is the first argument, and any extra arguments such as N follow it.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MangoDownloader.exe") & """ """ & list & """ " & String.Join(" ", extra))
        info.UseShellExecute = False
        ' MONO_IOMAP=all makes Mono map backslashes and letter case in file paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        '读走并丢弃程序的输出（Mono 在此写出 X11 错误），以免管道写满使它停住
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Dim downloader As Process = Process.Start(info)
        ' Asynchronous line reads drain both pipes for the whole life of the process.
        downloader.BeginOutputReadLine()
        downloader.BeginErrorReadLine()
        Return downloader
    End Function

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        ' This polls every 200 ms and stops after 60 seconds without failing, leaving the
        ' assertions that follow to report a timeout.
        Dim deadline As Date = Now.AddSeconds(60)
        Do Until condition() OrElse Now > deadline
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    <Fact>
    Public Sub DownloadsEveryFileOfTheListAndWaitsOnItsClosingMessage()
        Using server As FileServer = ServeBoth(), downloader As Process = StartDownloader(server, {"a.bin", "b.txt"})
            Try
                ' b.txt is last in the list, so its full 5 bytes mark the end of the run. The
                ' following second gives time for list.ini to be removed.
                WaitFor(Function() File.Exists(Path.Combine(folder, "b.txt")) AndAlso File.ReadAllBytes(Path.Combine(folder, "b.txt")).Length = 5)
                Threading.Thread.Sleep(1000)
                Assert.Equal(bigFile, File.ReadAllBytes(Path.Combine(folder, "a.bin")))
                Assert.Equal(smallFile, File.ReadAllBytes(Path.Combine(folder, "b.txt")))
                Assert.False(File.Exists(Path.Combine(folder, "list.ini")))
                ' Without N, the process must still be running after the downloads finish.
                Assert.False(downloader.HasExited)
            Finally
                ' Disposing a Process does not end it, so it is killed here even when an assertion
                ' fails.
                If Not downloader.HasExited Then downloader.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub BackgroundModeDownloadsTheListAndExitsByItself()
        Using server As FileServer = ServeBoth(), downloader As Process = StartDownloader(server, {"a.bin", "b.txt"}, "N")
            ' WaitForExit returns False if the process is still running after 60 seconds; with N
            ' it must end by itself.
            Assert.True(downloader.WaitForExit(60000))
            Assert.Equal(bigFile, File.ReadAllBytes(Path.Combine(folder, "a.bin")))
            Assert.Equal(smallFile, File.ReadAllBytes(Path.Combine(folder, "b.txt")))
            Assert.False(File.Exists(Path.Combine(folder, "list.ini")))
        End Using
    End Sub

    '标题为 title 的窗口中是否有一个映射在屏幕上（用 x11-utils 的 xwininfo 询问 X 服务器）
    Private Shared Function WindowShown(ByVal title As String) As Boolean
        ' xwininfo -root -tree prints each window as an id followed by its quoted title. Each
        ' matching id is queried with -id and counts only if its map state reads IsViewable.
        Return XWinInfo("-root -tree").Split(CChar(vbLf)).Where(Function(line) line.Contains("""" & title & """")).
            Any(Function(line) XWinInfo("-id " & line.Trim().Split(" "c)(0)).Contains("IsViewable"))
    End Function

    Private Shared Function XWinInfo(ByVal arguments As String) As String
        ' UTF-8 decoding keeps the Chinese window title intact for the match.
        Dim info As New ProcessStartInfo("xwininfo", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using tool As Process = Process.Start(info)
            Return tool.StandardOutput.ReadToEnd()
        End Using
    End Function

    '以 N 启动：出错后程序停在错误提示上，主窗体一直隐藏
    <Fact>
    Public Sub AFailedDownloadStopsTheFilesAfterIt()
        Using server As FileServer = ServeBoth(), downloader As Process = StartDownloader(server, {"missing.bin", "b.txt"}, "N")
            Try
                ' After missing.bin is requested, the 3 seconds leave time in which b.txt would be
                ' fetched if the list went on.
                WaitFor(Function() server.Requests.Contains("missing.bin"))
                Threading.Thread.Sleep(3000)
                ' Only missing.bin may appear, so the 404 must stop the list before b.txt.
                Assert.Equal({"missing.bin"}, server.Requests)
                Assert.False(downloader.HasExited)
                Assert.False(WindowShown("芒果下载器"))
            Finally
                If Not downloader.HasExited Then downloader.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RaisesSizeThenRunningProgressThenComplete()
        Dim events As New List(Of String)
        Dim downloader As New WebFileDownloader
        ' Each handler logs a tagged string, so the order and the values can be checked
        ' afterwards.
        AddHandler downloader.FileDownloadSizeObtained, Sub(size) events.Add("size " & size)
        AddHandler downloader.AmountDownloadedChanged, Sub(amount) events.Add("progress " & amount)
        AddHandler downloader.FileDownloadComplete, Sub() events.Add("complete")
        Using server As FileServer = ServeBoth()
            ' The call is synchronous, so every event has fired before it returns and before the
            ' server is disposed.
            downloader.DownloadFileWithProgress(server.Url & "\a.bin", folder & "\a.bin")
        End Using
        Assert.Equal(bigFile, File.ReadAllBytes(Path.Combine(folder, "a.bin")))
        ' The expected order is size 200000 first, then progress entries ending at 200000, then
        ' complete.
        Assert.Equal("size 200000", events.First())
        Assert.Equal({"progress 200000", "complete"}, events.Skip(events.Count - 2))
        ' The middle entries are progress amounts; there must be more than one, and they must
        ' already be ascending.
        Dim amounts = events.Skip(1).Take(events.Count - 2).Select(Function(e) CLng(e.Substring("progress ".Length))).ToList()
        Assert.True(amounts.Count > 1)
        Assert.Equal(amounts.OrderBy(Function(a) a), amounts)
    End Sub

    <Fact>
    Public Sub AnHttpErrorOrARefusedConnectionThrows()
        Dim downloader As New WebFileDownloader
        Dim completed As Boolean = False
        AddHandler downloader.FileDownloadComplete, Sub() completed = True
        Dim url As String
        Using server As FileServer = ServeBoth()
            url = server.Url
            ' A 404 surfaces as a WebException whose message carries the status code.
            Dim notFound = Assert.Throws(Of WebException)(Sub() downloader.DownloadFileWithProgress(url & "\missing.bin", folder & "\missing.bin"))
            Assert.Contains("404", notFound.Message)
        End Using
        ' Once the server is disposed, its port refuses connections, which also throws.
        ' FileDownloadComplete follows the read loop, so completed stays False.
        Assert.Throws(Of WebException)(Sub() downloader.DownloadFileWithProgress(url & "\a.bin", folder & "\a.bin"))
        Assert.False(completed)
    End Sub

    <Fact>
    Public Sub FormatsSizesInBytesKbMbAndGb()
        Assert.Equal("1023 bytes", WebFileDownloader.FormatFileSize(1023))
        ' The expected strings also use Format, so the decimal separator follows the current
        ' culture: 1536 gives 1.5 KB, 2 MiB gives 2.0 and 3 GiB gives 3.0.
        Assert.Equal(Format(1.5, "0.00") & " KB", WebFileDownloader.FormatFileSize(1536))
        Assert.Equal(Format(2.0, "0.00") & " MB", WebFileDownloader.FormatFileSize(2L * 1024 * 1024))
        Assert.Equal(Format(3.0, "0.00") & " GB", WebFileDownloader.FormatFileSize(3L * 1024 * 1024 * 1024))
    End Sub

    '关闭未完成下载的窗体时询问是否退出：选“否”取消关闭，选“是”允许关闭
    <Fact>
    Public Sub ClosingBeforeTheEndAsksAndNoKeepsItOpen()
        ' No must cancel the close (True), and Yes must let it go ahead (False).
        Assert.True(CloseAnswering("No"))
        Assert.False(CloseAnswering("Yes"))
    End Sub

    '以 UserClosing 关闭尚未完成下载的窗体，在弹出的确认框中按下 answer 按钮，返回关闭是否被取消
    Private Shared Function CloseAnswering(ByVal answer As String) As Boolean
        Dim title As String = Nothing
        ' A WinForms timer ticks on the UI thread even while the modal confirmation box runs its
        ' own message loop inside OnFormClosing.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms
                    ' Any open form other than frmMain is taken to be the confirmation box. Its
                    ' title is recorded, and the button whose text equals answer is clicked.
                    If TypeOf box IsNot frmMain Then
                        ' Stopping the timer first keeps later ticks from clicking again.
                        timer.Stop()
                        title = box.Text
                        box.Controls.OfType(Of Button).First(Function(b) b.Text = answer).PerformClick()
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        Using form As New frmMain
            Dim args As New FormClosingEventArgs(CloseReason.UserClosing, False)
            ' OnFormClosing is protected, so it is invoked through reflection with UserClosing and
            ' Cancel initially False. The form's handling may then set Cancel.
            form.GetType().GetMethod("OnFormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {args})
            ' The title check shows that the confirmation box really appeared before the answer
            ' was given.
            Assert.Equal("操作确认", title)
            Return args.Cancel
        End Using
    End Function

End Class
