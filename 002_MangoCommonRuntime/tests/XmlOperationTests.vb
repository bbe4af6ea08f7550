Imports System.IO

Public Class XmlOperationTests

    ''' <summary>
    ''' xUnit creates a new instance for each fact, so each test gets its own temp file, and the
    ''' constructor rewrites it.
    ''' </summary>
    Private ReadOnly file As String = Path.GetTempFileName()

    Sub New()
        ' The first app is nested inside group, and a second app follows at top level, so the
        ' tests can tell which app a lookup reaches.
        IO.File.WriteAllText(file, "<config><group><app><name>first</name><port>80</port></app></group><app><name>second</name></app></config>")
    End Sub

    <Fact>
    Public Sub GetElementReadsTheFirstNodeAnywhereOrGivesDollar()
        Dim xml As New MangoCommonRuntime.XmlOperation(file)
        Assert.Equal("first", xml.GetElement("app", "name"))
        Assert.Equal("$", xml.GetElement("server", "name"))
        Assert.Equal("$", xml.GetElement("app", "host"))
    End Sub

    <Fact>
    Public Sub SaveElementWritesTheFirstNodeToTheFileOrGivesFalse()
        Dim xml As New MangoCommonRuntime.XmlOperation(file)
        Assert.True(xml.SaveElement("app", "name", "renamed"))
        ' Reloading from disk shows that the change reached the file and that only the first name
        ' element changed.
        Assert.Equal({"renamed", "second"}, XDocument.Load(file).Descendants("name").Select(Function(n) n.Value))

        ' A missing element or a missing node returns False, and the file is left without the new
        ' value.
        Assert.False(xml.SaveElement("app", "host", "localhost"))
        Assert.False(xml.SaveElement("server", "name", "x"))
        Assert.DoesNotContain("localhost", IO.File.ReadAllText(file))
    End Sub

End Class
