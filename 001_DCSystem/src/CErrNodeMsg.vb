' Pairs one message with the XML nodes it refers to and turns those nodes into comma-separated
' display strings. TagName and Contents walk the node list in order and skip repeated values.
' LineNumber keeps one number per node, repeats included. List.Contains uses default string
' equality, so the duplicate checks stay case-sensitive even though Option Compare Text makes this
' file's "=" comparisons ignore case.
Option Compare Text

''' <summary>
''' ノード単位のメッセージクラス
''' </summary>
''' <remarks></remarks>
Public Class CErrNodeMsg
    ''' <summary>
    ''' メッセージ
    ''' </summary>
    Private m_Message As String = ""
    Public Property Message() As String
        Get
            Return Me.m_Message
        End Get
        Set(ByVal value As String)
            Me.m_Message = value
        End Set
    End Property
    ''' <summary>
    ''' ターゲットノードのリスト
    ''' </summary>
    Private m_TargetNodeList As New List(Of CTargetNode)
    Public ReadOnly Property TargetNodeList() As List(Of CTargetNode)
        Get
            Return Me.m_TargetNodeList
        End Get
    End Property
    ''' <summary>
    ''' タグ名
    ''' </summary>
    Public ReadOnly Property TagName() As String
        Get
            Dim result As String = ""
            Dim names_list As New List(Of String)
            For Each target_node As CTargetNode In Me.m_TargetNodeList
                ' Repeated names are skipped by first occurrence, so names "a", "b", "a" give
                ' "a,b". An empty first name leaves result empty, so the next name is added
                ' without a leading comma.
                If names_list.Contains(target_node.Name) Then Continue For
                If result = "" Then
                    result = target_node.Name
                Else
                    result += "," & target_node.Name
                End If
                names_list.Add(target_node.Name)
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' コンテンツ
    ''' </summary>
    Public ReadOnly Property Contents() As String
        Get
            Dim result As String = ""
            Dim values_list As New List(Of String)
            For Each target_node As CTargetNode In Me.m_TargetNodeList
                ' Values are joined the same way as names, so values "10", "20", "10" give
                ' "10,20".
                If values_list.Contains(target_node.Value) Then Continue For
                If result = "" Then
                    result = target_node.Value
                Else
                    result += "," & target_node.Value
                End If
                values_list.Add(target_node.Value)
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' 行番号
    ''' </summary>
    Public ReadOnly Property LineNumber() As String
        Get
            Dim result As String = ""
            For i As Integer = 0 To Me.m_TargetNodeList.Count - 1
                Dim node As CTargetNode = Me.m_TargetNodeList(i)
                Dim line_no As Integer = 0
                ' The text line is preferred over the element line, and 0 is written when neither
                ' is positive. For example, nodes with (text 12, element 10) and (text 0, element
                ' 7) give "12,7".
                If node.TextLineNumber > 0 Then
                    line_no = Me.m_TargetNodeList(i).TextLineNumber
                ElseIf node.ElementLineNumber > 0 Then
                    line_no = Me.m_TargetNodeList(i).ElementLineNumber
                End If

                If result = "" Then
                    result = line_no.ToString
                Else
                    result += "," & line_no.ToString
                End If
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' コンストラクタ（メッセージとターゲットノード）
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal ParamArray nodes As CTargetNode())
        ' Nodes are kept in the order passed. With only a message, the list stays empty and
        ' TagName, Contents and LineNumber all return "".
        Me.m_Message = message
        For Each target_node As CTargetNode In nodes
            Me.m_TargetNodeList.Add(target_node)
        Next
    End Sub
End Class
