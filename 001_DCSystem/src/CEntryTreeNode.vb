' Wraps a tree-view node so that it carries a CEntryInfo and can find the nearest node named with
' an .XML extension by walking up through its ancestors.
Option Compare Text

Imports System.IO
Imports DorviRel

Public Class CEntryTreeNode
    Inherits TreeNode

    ' 親
    Public Shadows ReadOnly Property Parent() As CEntryTreeNode
        Get
            Dim result As CEntryTreeNode = Nothing
            Try
                ' If the base parent is a plain TreeNode rather than a CEntryTreeNode, the cast
                ' throws; the error is logged and Nothing is returned. A root node's Nothing
                ' parent converts to Nothing without throwing.
                result = CType(MyBase.Parent, CEntryTreeNode)
            Catch ex As Exception
                CLog.WriteLine(CLog.Level.ErrConst, ex.Message)
            End Try
            Return result
        End Get
    End Property

    Private m_EntryInfo As CEntryInfo

    Public Property EntryInfo() As CEntryInfo
        Get
            Return m_EntryInfo
        End Get
        Set(value As CEntryInfo)
            m_EntryInfo = value
        End Set
    End Property


    ''' <summary>
    ''' 先祖のXMLノードを取得
    ''' </summary>
    ''' <returns>先祖のXMLノード</returns>
    ''' <remarks></remarks>
    Public Function GetAncestorXmlNode() As CEntryTreeNode
        If Parent Is Nothing Then
            Return Nothing
        End If

        Dim tree_node As CEntryTreeNode = Nothing
        ' The search covers all children of the parent, this node included, and the first one with
        ' an .xml extension wins; with Option Compare Text, UCase only normalises the extension.
        ' With no match, the search moves one level up, and it returns Nothing once it passes the
        ' root.
        For Each tree_node In Parent.Nodes
            If UCase(IO.Path.GetExtension(tree_node.Text)) = ".XML" Then
                Return tree_node
            End If
        Next

        Return Parent.GetAncestorXmlNode
    End Function
End Class
