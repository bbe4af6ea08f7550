'下载网络文件并报告文件大小与下载进度
Public Class WebFileDownloader

    '取得文件大小
    Public Event FileDownloadSizeObtained(ByVal iFileSize As Long)
    '已下载的字节数发生变化
    Public Event AmountDownloadedChanged(ByVal iNewProgress As Long)
    '文件下载完成
    Public Event FileDownloadComplete()

    '下载 strUrl 并保存到 strLocalPath；失败时抛出异常
    Public Sub DownloadFileWithProgress(ByVal strUrl As String, ByVal strLocalPath As String)
        ' GetResponse throws a WebException on an HTTP error status or a refused connection, so in
        ' those cases no event fires and no local file is created.
        Using response As Net.WebResponse = Net.WebRequest.Create(strUrl).GetResponse()
            ' ContentLength is -1 when the server sends no length, and then the size event is
            ' skipped.
            If response.ContentLength >= 0 Then
                RaiseEvent FileDownloadSizeObtained(response.ContentLength)
            End If
            Using input As IO.Stream = response.GetResponseStream(), output As New IO.FileStream(strLocalPath, IO.FileMode.Create)
                Dim buffer(8191) As Byte
                Dim iDownloaded As Long = 0
                ' Read returns 0 only at end of stream. Each chunk of up to 8192 bytes is written
                ' before the running total is raised, so reported amounts only grow, and the last
                ' one equals the bytes written.
                Dim iRead As Integer = input.Read(buffer, 0, buffer.Length)
                Do While iRead > 0
                    output.Write(buffer, 0, iRead)
                    iDownloaded += iRead
                    RaiseEvent AmountDownloadedChanged(iDownloaded)
                    iRead = input.Read(buffer, 0, buffer.Length)
                Loop
            End Using
        End Using
        ' This is raised only after both streams are closed, so handlers find the complete file on
        ' disk.
        RaiseEvent FileDownloadComplete()
    End Sub

    '把字节数格式化为 bytes、KB、MB 或 GB
    Public Shared Function FormatFileSize(ByVal size As Long) As String
        ' The thresholds are 1024, 1 MiB and 1 GiB. For example, 1536 takes the KB branch, 1536 /
        ' 1024 = 1.5, and it is formatted with two decimals in the current culture.
        If size < 1024 Then
            Return size & " bytes"
        ElseIf size < 1024L * 1024 Then
            Return Format(size / 1024, "0.00") & " KB"
        ElseIf size < 1024L * 1024 * 1024 Then
            Return Format(size / 1024 / 1024, "0.00") & " MB"
        Else
            Return Format(size / 1024 / 1024 / 1024, "0.00") & " GB"
        End If
    End Function

End Class
