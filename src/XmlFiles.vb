Imports System.Xml


''' <summary>
''' 创建时加载xml文件，提供节点读取
''' </summary>
''' <remarks></remarks>
Public Class XmlFiles
    Inherits XmlDocument

#Region "属性集"
    Private _xmlFileName As String
    Public Property XmlFileName() As String
        Get
            Return _xmlFileName
        End Get
        Set(ByVal value As String)
            _xmlFileName = value
        End Set
    End Property

#End Region

#Region "初始化"

    ''' <summary>
    ''' 初始化类，打开文件
    ''' </summary>
    ''' <param name="xmlFile"></param>
    ''' <remarks></remarks>
    Sub New(ByVal xmlFile As String)
        MyBase.New()
        XmlFileName = xmlFile   '保存文件名
        ' Set before Load so that loading the file does not fetch external DTDs or entities.
        XmlResolver = Nothing   '不解析外部实体
        Load(xmlFile)           '装载xml文件,此函数从基类System.Xml.XmlDocument而来

    End Sub
#End Region

#Region "节点操作"

    ''' <summary>
    ''' 查找节点并返回所查找的节点
    ''' </summary>
    ''' <param name="xPath">节点路径</param>
    ''' <returns>返回节点</returns>
    ''' <remarks></remarks>
    Function FindNode(ByVal xPath As String) As XmlNode

        ' Nothing when no node matches.
        Return SelectSingleNode(xPath) '此函数，从基类派生而来
    End Function

    ''' <summary>
    ''' 得到节点值
    ''' </summary>
    ''' <param name="xPath">节点路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetNodeValue(ByVal xPath As String) As String
        Return SelectSingleNode(xPath)?.InnerText '此函数，从基类派生而来

    End Function

    ''' <summary>
    ''' 获得节点子节点
    ''' </summary>
    ''' <param name="xPath">节点路径</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetNodeList(ByVal xPath As String) As XmlNodeList
        ' Only direct children of the first match are returned, not deeper descendants.
        Return SelectSingleNode(xPath)?.ChildNodes
    End Function

#End Region


End Class
