' Loads an XML file once, then reads or overwrites a child element's text under the first element
' matching a name, saving the whole file after each write.
Imports System.Xml

Public Class XmlOperation

    Dim XmlDoc As New XmlDocument
    Public XmlFilePath As String = Nothing

    Sub New(ByVal XmlFilePath As String)

        Me.XmlFilePath = XmlFilePath
        ' External resources such as DTDs are not fetched while loading.
        XmlDoc.XmlResolver = Nothing
        XmlDoc.Load(Me.XmlFilePath)

    End Sub

    Public Function GetElement(ByVal Node As String, ByVal Element As String) As String

        On Error GoTo err_
        Dim nodex As XmlNode, nodez As XmlNode
        nodez = XmlDoc.SelectSingleNode("//" & Node)
        nodex = nodez.SelectSingleNode(Element)
        GetElement = nodex.InnerText
        Exit Function
err_:
        ' Any failure, including a missing node, returns "$" instead of raising.
        GetElement = "$"
        Exit Function

    End Function

    Public Function SaveElement(ByVal Node As String, ByVal Element As String, ByVal Value As String) As Boolean

        On Error GoTo err_
        Dim nodex As XmlNode, nodez As XmlNode
        nodez = XmlDoc.SelectSingleNode("//" & Node)
        nodex = nodez.SelectSingleNode(Element)
        nodex.InnerText = Value
        XmlDoc.Save(XmlFilePath)
        SaveElement = True
' Failures land here with the result still False; success falls through after True is set.
err_:
        Exit Function

    End Function

End Class
