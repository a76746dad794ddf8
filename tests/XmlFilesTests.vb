''' <summary>
''' XmlFiles：按路径读取节点、节点值和子节点；路径不匹配任何节点时都为 Nothing
''' </summary>
Public Class XmlFilesTests

    <Fact>
    Public Sub ReadsNodesAndAnswersNothingForAPathThatMatchesNone()
        Dim file As String = IO.Path.GetTempFileName()
        ' One file element with two children, so the node list for /updatelist/file must name them
        ' in document order.
        IO.File.WriteAllText(file, "<updatelist><file><filename>a.exe</filename><version>2.0.0.0</version></file></updatelist>")
        Dim xml As New WindowsApplication1.XmlFiles(file)
        Assert.Equal("file", xml.FindNode("/updatelist/file").Name)
        Assert.Equal("2.0.0.0", xml.GetNodeValue("/updatelist/file/version"))
        Assert.Equal({"filename", "version"}, xml.GetNodeList("/updatelist/file").Cast(Of XmlNode).Select(Function(node) node.Name))
        ' All three lookups of a path that matches nothing return Nothing instead of throwing.
        Assert.Null(xml.FindNode("/updatelist/missing"))
        Assert.Null(xml.GetNodeValue("/updatelist/missing"))
        Assert.Null(xml.GetNodeList("/updatelist/missing"))
        IO.File.Delete(file)
    End Sub

End Class
