' Turns an XML reader stream into a flat, document-ordered list of element nodes, each holding its
' attributes as child nodes, and links the elements into a parent/child tree through a stack.
' TraverseXml must run first: it fills the list, the index maps and the document metadata
' (encoding, doctype, root tag, DTD version), and it numbers elements and attributes from one
' shared counter. CheckRules and CheckRequired then check that list and the separately assigned
' TargetDom against a rule document, and they report problems into a CErrFileInfo. The lookups by
' XPath, index, neighbourhood and descendants all read the tree built during traversal.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports DorviRel

''' <summary>
''' ターゲットnode管理クラス
''' </summary>
''' <remarks></remarks>
Public Class CTargetNodeManager
    ''' <summary>
    ''' Holds only element nodes, in the order the reader met them; attribute nodes live in each
    ''' element's AttrChildren and never appear here.
    ''' </summary>
    Private m_TargetNodeList As New List(Of CTargetNode)
    ''' <summary>
    ''' Both maps hold element nodes only. Attributes use up index numbers without being mapped, so
    ''' keys have gaps: for &lt;a x="1"&gt;&lt;b/&gt;&lt;/a&gt;, a is 0, x takes 1 and b is 2.
    ''' </summary>
    Private m_NodeIndexMap As New Dictionary(Of CTargetNode, Integer)
    Private m_IndexNodeMap As New Dictionary(Of Integer, CTargetNode)
    Private m_BaseFolderName As String = ""
    Private m_TargetDom As XmlDocument
    Private m_TargetXmlFilename As String
    Private m_XmlEncoding As String
    Private m_XmlDoctypeName As String
    Private m_XmlDoctypeSystemId As String
    Private m_RootTagName As String
    Private m_DtdVersion As String

    Public ReadOnly Property CheckNodeList() As List(Of CTargetNode)
        Get
            Return m_TargetNodeList
        End Get
    End Property

    ''' <summary>
    ''' Under Option Compare Text the lambda's = ignores case. The first match in document order is
    ''' returned, or Nothing if no element has that name; attribute nodes are not searched.
    ''' </summary>
    Public Function CheckNode(target_name As String) As CTargetNode
        Return m_TargetNodeList.Find(Function(p) p.Name = target_name)
    End Function

    Public ReadOnly Property IndexNodeMap() As Dictionary(Of Integer, CTargetNode)
        Get
            Return m_IndexNodeMap
        End Get
    End Property

    Public Property BaseFolderName() As String
        Get
            Return m_BaseFolderName
        End Get
        Set(value As String)
            m_BaseFolderName = value
        End Set
    End Property

    ' ノードのインデックスをもらう
    Public Function GetIndex(target_node As CTargetNode) As Integer
        ' Any node missing from the map gives -1, and this includes every attribute child.
        Dim tmp_index As Integer = -1
        If Not m_NodeIndexMap.TryGetValue(target_node, tmp_index) Then
            Return -1
        Else
            Return tmp_index
        End If
    End Function

    ''' <summary>
    ''' Xml文書
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TargetDom() As XmlDocument
        Get
            Return m_TargetDom
        End Get
        Set(value As XmlDocument)
            m_TargetDom = value
        End Set
    End Property

    Public Property TargetXmlFilename() As String
        Get
            Return m_TargetXmlFilename
        End Get
        Set(value As String)
            m_TargetXmlFilename = value
        End Set
    End Property

    Public Property XmlEncoding() As String
        Get
            Return m_XmlEncoding
        End Get
        Set(value As String)
            m_XmlEncoding = value
        End Set
    End Property

    Public Property XmlDoctypeName() As String
        Get
            Return m_XmlDoctypeName
        End Get
        Set(value As String)
            m_XmlDoctypeName = value
        End Set
    End Property

    Public Property XmlDoctypeSystemId() As String
        Get
            Return m_XmlDoctypeSystemId
        End Get
        Set(value As String)
            m_XmlDoctypeSystemId = value
        End Set
    End Property

    Public Property RootTagName() As String
        Get
            Return m_RootTagName
        End Get
        Set(value As String)
            m_RootTagName = value
        End Set
    End Property

    Public Property DtdVersion() As String
        Get
            Return m_DtdVersion
        End Get
        Set(value As String)
            m_DtdVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the open element names, with the root at the bottom. ToArray yields the top first, so
    ''' reading from the last index down to 0 builds a root-first path: pushing gyomudata and then
    ''' 場所情報 gives "gyomudata/場所情報".
    ''' </summary>
    Private Class CNodeStack
        Inherits Stack(Of String)

        Public Overrides Function ToString() As String
            Dim result As New StringBuilder
            Dim items() As String = ToArray()
            For item_number As Integer = items.Length - 1 To 0 Step -1
                If result.Length <> 0 Then
                    result.Append("/")
                End If
                result.Append(items(item_number))
            Next
            Return result.ToString
        End Function

        ''' <summary>
        ''' Stops item_number entries below the top, so ToString(1) leaves out the current element
        ''' and yields its parent's path. For items pushed a, b, c, ToArray is [c, b, a] and
        ''' ToString(1) is "a/b". With one item the loop doesn't run and the result is "".
        ''' </summary>
        Public Overloads Function ToString(item_number As Integer) As String
            Dim result As New StringBuilder
            Dim items() As String = ToArray()
            Dim last_index = items.Length - 1
            For i As Integer = last_index To item_number Step -1
                If result.Length <> 0 Then
                    result.Append("/")
                End If
                result.Append(items(i))
            Next
            Return result.ToString
        End Function


        ''' <summary>
        ''' Index 0 is the top of the stack. An index past the bottom is logged and gives "" instead
        ''' of throwing.
        ''' </summary>
        Public Overloads Function PeekItem(item_number As Integer) As String
            Dim items() As String = ToArray()
            If item_number >= items.Length Then
                CLog.WriteLine(CLog.Level.ErrConst, "スタックエラー node_atr_array_length:" & items.Length & " item_number:" & item_number)
                Return ""
            Else
                Return items(item_number)
            End If
        End Function
    End Class

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Registers the node in the list and in both maps. Dictionary.Add throws on a key it already
    ''' holds, so node_index must be unique within one traversal; TraverseXml keeps this by
    ''' incrementing its counter after every element and attribute.
    ''' </summary>
    Private Function AddByElement(name As String, xpath As String, upper_xpath As String, depth As Integer, node_index As Integer, ByRef line_number As Integer, element_line_info As IXmlLineInfo) As CTargetNode
        Dim added_node As New CTargetNode
        added_node.Name = name
        added_node.XPath = xpath
        added_node.UpperXpath = upper_xpath
        added_node.Depth = depth
        added_node.NodeIndex = node_index
        added_node.TargetNodeManager = Me
        added_node.ListNumber = line_number
        added_node.ElementLineNumber = element_line_info.LineNumber
        m_TargetNodeList.Add(added_node)
        m_NodeIndexMap.Add(added_node, node_index)
        m_IndexNodeMap.Add(node_index, added_node)
        Return added_node
    End Function

    ''' <summary>
    ''' The attribute is attached to the element appended last, which in TraverseXml is the element
    ''' whose attributes are being read. It gets no map entry, so lookups by index cannot reach it.
    ''' </summary>
    Private Function AddChildByAttr(name As String, value As String, xpath As String, node_index As Integer, element_line_info As IXmlLineInfo) As Boolean
        If m_TargetNodeList.Count = 0 Then
            CLog.WriteLine(CLog.Level.ErrConst, "m_CheckNodeList.Count:0 value:" & value)
            Return False
        End If
        Dim added_atr_child As New CTargetNode
        added_atr_child.Name = name
        added_atr_child.Value = value
        added_atr_child.XPath = xpath
        added_atr_child.NodeIndex = node_index
        added_atr_child.ElementLineNumber = element_line_info.LineNumber
        added_atr_child.TargetNodeManager = Me
        m_TargetNodeList(m_TargetNodeList.Count - 1).AttrChildren.Add(added_atr_child)
        Return True
    End Function

    ''' <summary>
    ''' テキストによる値設定
    ''' </summary>
    ''' <param name="value">設定する値</param>
    ''' <param name="text_line_info">行番号情報</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetValueByText(value As String, text_line_info As IXmlLineInfo) As Boolean
        ' Fails only when no element exists yet. Otherwise each call overwrites Value, so if an
        ' element gets several text nodes, the last one is kept.
        If m_TargetNodeList.Count = 0 Then
            CLog.WriteLine(CLog.Level.ErrConst, "")
            Return False
        End If
        ' m_TargetNodeList内でelementの最後に追加されたものについて値を設定する
        Dim target_node As CTargetNode = m_TargetNodeList(m_TargetNodeList.Count - 1)
        target_node.Value = value
        target_node.HasTextNode = True
        target_node.TextLineNumber = text_line_info.LineNumber
        Return True
    End Function

    ''' <summary>
    ''' Two stacks move in step: names for building paths and nodes for linking parents. Every
    ''' Element push is matched by a pop at EndElement or, for empty elements, straight away. Any
    ''' exception stops the read; the nodes gathered so far are kept.
    ''' </summary>
    Public Function TraverseXml(target_xml_reader As XmlReader, err_file_info As CErrFileInfo) As Boolean
        Dim node_stack As New CNodeStack
        Dim target_node_stack = New Stack(Of CTargetNode)   ' CTargetNodeを管理するスタック
        Dim element_index As Integer = 0
        Dim added_node As CTargetNode = Nothing   ' 末尾に追加されたnode
        Dim list_number As Integer = 0
        Dim line_info As IXmlLineInfo = Nothing
        Try
            With target_xml_reader
                While .Read()
                    Select Case .NodeType
                        Case XmlNodeType.XmlDeclaration
                            ' GetAttribute reads the encoding pseudo-attribute of the declaration
                            ' and gives Nothing when it is absent.
                            m_XmlEncoding = .GetAttribute("encoding")
                            CLog.WriteLine(CLog.Level.Info, "TraverseXml:" & .BaseURI & ": Encodingは" & m_XmlEncoding & "で保存されています")
                        Case XmlNodeType.DocumentType
                            m_XmlDoctypeName = .Name
                            If .HasAttributes Then
                                ' On a DocumentType node the reader exposes the system identifier
                                ' as an attribute named SYSTEM.
                                m_XmlDoctypeSystemId = .GetAttribute("SYSTEM")
                            End If
                        Case XmlNodeType.Element
                            node_stack.Push(.Name)
                            ' element_index is still 0 only before the first element has been
                            ' added, so this branch sees the root alone.
                            If element_index = 0 Then
                                ' ルートノード名とDTDバージョンを記録
                                m_RootTagName = .Name
                                If .HasAttributes Then
                                    m_DtdVersion = .GetAttribute("DTD_version")
                                End If
                            End If

                            ' The root, at depth 0, keeps list number 0, and every later element
                            ' counts up from 1 in document order.
                            If .Depth >= 1 Then
                                list_number += 1
                            End If

                            ' The reader must also implement IXmlLineInfo; if it doesn't, the cast
                            ' throws and the general Catch below reports it.
                            line_info = CType(target_xml_reader, IXmlLineInfo)
                            ' The paths are built after the push, so XPath includes the current
                            ' element and UpperXpath stops at its parent. At depth 0, UpperXpath
                            ' is "".
                            added_node = AddByElement(.Name, node_stack.ToString, node_stack.ToString(1), .Depth, element_index, list_number, line_info)
                            element_index += 1
                            ' The node on top of the stack is the nearest open ancestor, so it
                            ' becomes the parent. It must be read before this node is pushed.
                            If target_node_stack.Count > 0 Then
                                added_node.Parent = target_node_stack.Peek
                                added_node.Parent.Children.Add(added_node)
                            End If
                            target_node_stack.Push(added_node)
                            If .MoveToFirstAttribute() Then
                                Do
                                    line_info = CType(target_xml_reader, IXmlLineInfo)
                                    ' Each attribute's line info is read while the reader sits on
                                    ' that attribute. Its path is the element path plus "/" and
                                    ' the name, with no "@", and its index comes right after its
                                    ' element's index.
                                    AddChildByAttr(target_xml_reader.Name, target_xml_reader.Value, node_stack.ToString & "/" & target_xml_reader.Name, element_index, line_info)
                                    element_index += 1
                                Loop While target_xml_reader.MoveToNextAttribute()
                                ' Moving back to the element is required before IsEmptyElement is
                                ' read, because that property is False while the reader sits on an
                                ' attribute.
                                .MoveToElement()
                            End If

                            ' Elementの終了
                            If .IsEmptyElement Then
                                ' A self-closing element produces no EndElement node, so both
                                ' stacks are popped here; without this, later paths and parents
                                ' would contain the empty element.
                                node_stack.Pop()
                                target_node_stack.Pop()
                            End If

                        ' Only Text nodes set values; CDATA and whitespace node types fall through
                        ' the Select and are ignored.
                        Case XmlNodeType.Text
                            line_info = CType(target_xml_reader, IXmlLineInfo)
                            SetValueByText(target_xml_reader.Value, line_info)
                        Case XmlNodeType.EndElement
                            node_stack.Pop()
                            target_node_stack.Pop()
                    End Select
                End While
            End With
        Catch ex As Xml.Schema.XmlSchemaValidationException
            Dim err_message As String = "XMLファイルがDTDの定義に合っていません。"
            err_message &= ControlChars.CrLf
            err_message &= ControlChars.CrLf
            err_message &= "ファイル：" & ex.SourceUri
            err_message &= ControlChars.CrLf
            err_message &= "行番号：" & ex.LineNumber & " 位置：" & ex.LinePosition
            err_message &= ControlChars.CrLf
            err_message &= ControlChars.CrLf
            err_message &= ex.Message
            CLog.WriteMessage(CLog.Level.ErrConst, err_message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.XML_SCHEMA_VALIDATION_ERR), IO.Path.GetFileName(ex.SourceUri), ex.Message), New CTargetNode() {}))
        Catch ex As Exception
            CLog.WriteMessage(CLog.Level.ErrConst, ex.Message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.XML_READ_ERROR), IO.Path.GetFileName(target_xml_reader.BaseURI), ex.Message), New CTargetNode() {}))
        End Try
        ' Returns True even after a caught error, so callers have to look at err_file_info to
        ' detect a failed read.
        Return True
    End Function

    ''' <summary>
    ''' Both documents are required. Each element is checked first and then its attribute children,
    ''' in document order; the progress total counts elements only.
    ''' </summary>
    Public Function CheckRules(rule_dom As XmlDocument, sl_xml_filename As ToolStripStatusLabel, err_file_info As CErrFileInfo) As Boolean
        If rule_dom Is Nothing Then
            CLog.WriteLine(CLog.Level.ErrConst, "rule_dom is nothing")
            Return False
        End If

        If TargetDom Is Nothing Then
            CLog.WriteLine(CLog.Level.ErrConst, "TargetDom Is Nothing")
            Return False
        End If

        Dim total_count As Integer = m_TargetNodeList.Count
        Dim current_count As Integer = 0
        Dim status_text As String = ""
        If Not sl_xml_filename Is Nothing Then
            ' The base text is captured once before the loop, so each update replaces the counter
            ' instead of adding to it.
            status_text = "エラーチェック実行中　" & sl_xml_filename.Text
        End If
        For Each target_node In m_TargetNodeList
            current_count += 1
            If Not sl_xml_filename Is Nothing Then
                sl_xml_filename.Text = status_text & " (" & current_count & "/" & total_count & ")"
            End If
            target_node.CheckRules(rule_dom, err_file_info)
            If target_node.AttrChildren.Count > 0 Then
                For j As Integer = 0 To target_node.AttrChildren.Count - 1
                    target_node.AttrChildren(j).CheckRules(rule_dom, err_file_info)
                Next
            End If
            Application.DoEvents()  ' ※ステータスストリップを画面更新するため
        Next
        Return True
    End Function

    ' -------------------------------------------------------------------------------
    '  機能      : 指定された文字列が指定されたXPath と一致するノードを返す(小文字/大文字を区別しない)
    '
    '  返り値    : 一致するノードリスト
    '
    '  機能説明  : 
    '
    '  備考      : 無効な時は0件のリストを返す
    '
    ' -------------------------------------------------------------------------------
    Public Function GetNodesByXpath(target_xpath As String) As List(Of CTargetNode)
        ' Matches are exact and ignore case, and they are tested against both element and
        ' attribute paths. Because attribute paths have no "@", an attribute and a child element
        ' with the same name share a path and both match. Results come in document order, with
        ' each element before its attributes.
        Dim results As New List(Of CTargetNode)
        If String.IsNullOrEmpty(target_xpath) Then
            Return results
        End If

        For Each target_node In m_TargetNodeList
            If String.Compare(target_xpath, target_node.XPath, True) = 0 Then
                results.Add(target_node)
            End If

            If target_node.AttrChildren.Count > 0 Then
                For Each atr_check_node As CTargetNode In target_node.AttrChildren
                    If String.Compare(target_xpath, atr_check_node.XPath, True) = 0 Then
                        results.Add(atr_check_node)
                    End If
                Next
            End If
        Next

        Return results
    End Function

    ' -------------------------------------------------------------------------------
    '  機能      : 指定されたノードの親要素をrange_levelで指定した階層分だけ上がり、そこから指定されたノードを取得する
    '
    '  返り値    : 一致するノードリスト
    '
    '  機能説明  : 
    '
    '  備考      : 無効な時はnullを返す
    '
    ' -------------------------------------------------------------------------------
    Public Function NeighborhoodNodes(target_index As Integer, search_tag_name As String, Optional range_level As Integer = 0) As List(Of CTargetNode)
        ' Only element indices can be resolved, so an attribute index gives Nothing.
        Dim target_node As CTargetNode = Nothing
        If Not IndexNodeMap.TryGetValue(target_index, target_node) Then
            CLog.WriteLine(CLog.Level.ErrConst, "target_nodeが見つかりませんでした。target_index=" & target_index)
            Return Nothing
        End If

        Dim matched_nodes As New List(Of CTargetNode)
        Try
            Dim current_node As CTargetNode = target_node
            ' The loop runs range_level + 1 times, so the default 0 climbs to the parent and 1
            ' climbs to the grandparent; it stops early at the root.
            For i = 0 To range_level
                If current_node.Parent Is Nothing Then
                    Exit For
                End If
                current_node = current_node.Parent
            Next
            ' The ancestor itself is not tested, but its whole subtree is, so the result can
            ' include the target node and its siblings. If an exception occurs, the matches found
            ' so far are still returned.
            SearchChildrenNodes(current_node, search_tag_name, matched_nodes, True)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ErrConst, ex.ToString)
        End Try
        Return matched_nodes
    End Function

    ''' <summary>
    ''' A depth-first, pre-order walk over element Children only, so attributes are never matched;
    ''' names compare without case under Option Compare Text. It always returns True.
    ''' </summary>
    Private Function SearchChildrenNodes(target_node As CTargetNode, search_tag_name As String, found_node_list As List(Of CTargetNode), is_recursive As Boolean) As Boolean
        For Each child_node As CTargetNode In target_node.Children
            If child_node.Name = search_tag_name Then
                found_node_list.Add(child_node)
            End If
            If is_recursive Then
                SearchChildrenNodes(child_node, search_tag_name, found_node_list, True)
            End If
        Next
        Return True
    End Function

    ' -------------------------------------------------------------------------------
    '  機能      : 指定されたノード自身と子孫から指定タグ名のノードを返す(アルゴリズムは深さ優先探索)
    '
    '  返り値    : 一致するノードリスト
    '
    '  機能説明  : 
    '
    '  備考      : 無効な時はnullを返す
    '
    ' -------------------------------------------------------------------------------
    Public Function DownDepthNodes(target_index As Integer, search_tag_name As String, current_check_tag_name As String) As List(Of CTargetNode)
        CLog.WriteLine(CLog.Level.Info, "start")
        ' Attributes take indices too, so an element index may exceed the element count; an
        ' unknown index is caught by the map below.
        If target_index < 0 Then
            Return Nothing
        End If

        Dim target_node As CTargetNode = Nothing
        If Not IndexNodeMap.TryGetValue(target_index, target_node) Then
            CLog.WriteLine(CLog.Level.ErrConst, "target_nodeが見つかりませんでした。target_index=" & target_index)
            Return Nothing
        End If

        Dim matched_nodes = New List(Of CTargetNode)
        ' Unlike NeighborhoodNodes, the starting node is tested too, so it comes first in the
        ' result when its name matches.
        If target_node.Name = search_tag_name Then
            matched_nodes.Add(target_node)
        End If

        SearchChildrenNodes(target_node, search_tag_name, matched_nodes, True)
        CLog.WriteLine(CLog.Level.Info, "finish")
        Return matched_nodes
    End Function

    Public Function Dump(dump_filename As String) As Boolean
        Using sw As StreamWriter = CLog.DumpOpen(dump_filename, False)
            ' Returning inside Using still disposes the writer, and disposing Nothing is skipped.
            If sw Is Nothing Then
                Return False
            End If
            ' Each element is written first, then its attribute children, each marked with a tab
            ' prefix.
            For Each target_node As CTargetNode In m_TargetNodeList
                target_node.Dump(sw)
                If target_node.AttrChildren.Count > 0 Then
                    For Each v As CTargetNode In target_node.AttrChildren
                        sw.Write(vbTab & "(AttrChild)")
                        v.Dump(sw)
                    Next
                End If
            Next
        End Using
        Return True
    End Function


    ''' <summary>
    ''' 必須チェック
    ''' </summary>
    ''' <param name="rule_dom"></param>
    ''' <param name="sl_xml_filename"></param>
    ''' <param name="err_file_info"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckRequired(rule_dom As Xml.XmlDocument, sl_xml_filename As ToolStripStatusLabel, err_file_info As CErrFileInfo) As Boolean
        ' The rule document works as a switch: the target is checked for a path only if the rule
        ' document contains that path.
        If rule_dom Is Nothing Then
            CLog.WriteLine(CLog.Level.ErrConst, "rule_dom is nothing")
            Return False
        End If

        If TargetDom Is Nothing Then
            CLog.WriteLine(CLog.Level.ErrConst, "TargetDom Is Nothing")
            Return False
        End If

        '測量箇所：複数、それ以外：1件 対象水系路線コード、対象水系路線名が0件の場合必須チェック
        Dim require_code_node As Xml.XmlNode = rule_dom.SelectSingleNode("gyomudata/場所情報/水系-路線情報/対象水系路線コード")
        ' If the rule has no code node, the method returns before the name rule is looked at, so
        ' both checks are skipped.
        If require_code_node Is Nothing Then
            Return True
        End If
        Dim target_code_node As Xml.XmlNode = TargetDom.SelectSingleNode("gyomudata/場所情報/水系-路線情報/対象水系路線コード")
        If target_code_node Is Nothing Then
            ' The message carries an empty node array because the missing element has no node to
            ' point at.
            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.REQ_WSRSCD), New CTargetNode() {}))
        End If

        Dim require_name_node As Xml.XmlNode = rule_dom.SelectSingleNode("gyomudata/場所情報/水系-路線情報/対象水系路線名")
        If require_name_node Is Nothing Then
            Return True
        End If

        Dim target_name_node As Xml.XmlNode = TargetDom.SelectSingleNode("gyomudata/場所情報/水系-路線情報/対象水系路線名")
        If target_name_node Is Nothing Then
            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.REQ_WSRRNA), New CTargetNode() {}))
        End If

        ' Returns True whether or not messages were added; missing items are reported only through
        ' err_file_info.
        Return True
    End Function
End Class
