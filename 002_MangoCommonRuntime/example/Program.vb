'示例：用 XmlOperation 读取 XML 文件中某个节点的元素，给出新值时再保存它
'用法：XmlExample 文件 节点 元素 [新值]
Module Program

    Sub Main(ByVal args As String())
        Dim xml As New MangoCommonRuntime.XmlOperation(args(0))
        Console.WriteLine(xml.GetElement(args(1), args(2)))
        If args.Length > 3 Then
            Console.WriteLine(xml.SaveElement(args(1), args(2), args(3)))
        End If
    End Sub

End Module
