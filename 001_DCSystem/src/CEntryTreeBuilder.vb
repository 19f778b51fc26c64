' Builds a tree of entry objects from an XmlReader, using a stack that follows the element
' nesting. Build reads nodes in document order. Each ROOT_INFO, DIR_INFO or FILE_INFO start
' element pushes a new CDirInfo or CFileInfo. A text node becomes the name of the top CFileInfo
' through SetText. Each end element calls BreakDown, which pops the top entry and attaches it to
' the entry now on top. The entry named root is left on the stack when it is the only one, so Peek
' and Dump can reach the tree afterwards.
Option Compare Text

Imports System.IO
Imports System.Xml
Imports DorviRel

Public Class CEntryTreeBuilder
    ''' <summary>
    ''' エントリー情報のスタック
    ''' </summary>
    Private m_EntryInfoStack As New Stack(Of CEntryInfo)
    ''' <summary>
    ''' スタックの最上位のエントリー情報の参照
    ''' </summary>
    ''' <returns></returns>
    Public Function Peek() As CEntryInfo
        ' Stack.Peek throws InvalidOperationException when the stack is empty, for example before
        ' any ROOT_INFO element has been read.
        Return Me.m_EntryInfoStack.Peek
    End Function
    ''' <summary>
    ''' エントリー情報を加える
    ''' </summary>
    ''' <param name="entry_info"></param>
    ''' <returns></returns>
    Public Function Add(ByVal entry_info As CEntryInfo) As Boolean
        ' The entry is only pushed here; it is linked to its parent later, when BreakDown pops it
        ' at the end of its element.
        Me.m_EntryInfoStack.Push(entry_info)
        Return True
    End Function
    ''' <summary>
    ''' テキストを設定する
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    Public Function SetText(ByVal text As String) As Boolean
        ' Text always goes to the innermost open entry.
        Dim entry_info As CEntryInfo = m_EntryInfoStack.Peek()
        Try
            ' If the top entry is not a CFileInfo, such as a CDirInfo, CType throws
            ' InvalidCastException. The catch logs it as Fatal and returns False, and Build
            ' ignores that result and keeps reading.
            Dim file_info As CFileInfo = CType(entry_info, CFileInfo)
            file_info.SetText(text)
            'ワイルドカードの検知
            If (text.IndexOf("*") >= 0 OrElse text.IndexOf("?") >= 0) Then
                file_info.IsWildCard = True
            Else
                file_info.IsWildCard = False
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Fatal, ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' XML 要素の終了に達した時の処理
    ''' </summary>
    ''' <returns></returns>
    Public Function BreakDown() As Boolean
        ' The root has to stay on the stack to keep receiving children and to remain reachable
        ' after Build, so its own end element does nothing.
        If m_EntryInfoStack.Count = 1 AndAlso m_EntryInfoStack.Peek().Name = "root" Then
            Return True
        End If
        Dim entry_info As CEntryInfo = m_EntryInfoStack.Pop()
        Dim parent As CEntryInfo = m_EntryInfoStack.Peek()
        'テキストノードの追加でインデントの関係で空白の行が追加される場合
        If TypeOf parent Is CFileInfo AndAlso TypeOf entry_info Is CFileInfo AndAlso
           String.IsNullOrEmpty(entry_info.Name) AndAlso String.IsNullOrEmpty(entry_info.Title) Then Return True
        ' Only entries that pass the check above are linked in both directions. An empty CFileInfo
        ' inside another CFileInfo is dropped without being attached.
        entry_info.Parent = parent
        parent.Add(entry_info)
        Return True
    End Function
    ''' <summary>
    ''' XML から直接構造を構築する
    ''' </summary>
    ''' <param name="def_xml_reader"></param>
    ''' <returns></returns>
    Public Function Build(ByVal def_xml_reader As XmlReader) As Boolean
        CLog.WriteLine(CLog.Level.Debug, "start")

        While def_xml_reader.Read()

            ' Only Element, Text and EndElement nodes act on the stack; whitespace, CDATA,
            ' comments and all other node types are ignored.
            Select Case def_xml_reader.NodeType
                Case Xml.XmlNodeType.None
                Case Xml.XmlNodeType.Element
                    BuildForElement(def_xml_reader)
                Case Xml.XmlNodeType.Attribute
                Case Xml.XmlNodeType.Text
                    SetText(def_xml_reader.Value)
                Case Xml.XmlNodeType.CDATA
                Case Xml.XmlNodeType.EntityReference
                Case Xml.XmlNodeType.Entity
                Case Xml.XmlNodeType.ProcessingInstruction
                Case Xml.XmlNodeType.Comment
                Case Xml.XmlNodeType.Document
                Case Xml.XmlNodeType.DocumentType
                Case Xml.XmlNodeType.DocumentFragment
                Case Xml.XmlNodeType.Notation
                Case Xml.XmlNodeType.Whitespace
                Case Xml.XmlNodeType.SignificantWhitespace
                Case Xml.XmlNodeType.EndElement
                    BreakDown()
                Case Xml.XmlNodeType.EndEntity
                Case Xml.XmlNodeType.XmlDeclaration
            End Select
        End While

        CLog.WriteLine(CLog.Level.Debug, "finish")

        ' Returns True whatever SetText or BreakDown returned along the way.
        Return True
    End Function
    ''' <summary>
    ''' 起動部が Element の場合の処理
    ''' </summary>
    ''' <param name="def_xml_reader"></param>
    ''' <returns></returns>
    Private Function BuildForElement(ByVal def_xml_reader As XmlReader) As Boolean
        ' Tag names are upper-cased first, so "dir_info" matches too. Any other element pushes
        ' nothing.
        Select Case UCase(def_xml_reader.Name)
            Case "ROOT_INFO"
                Dim root_info As CDirInfo = New CDirInfo("root")
                root_info.IsRoot = True
                ' XmlReader.GetAttribute returns Nothing for an absent attribute, so properties
                ' copied this way may hold Nothing.
                root_info.BaseTag = def_xml_reader.GetAttribute("base_tag")
                Me.Add(root_info)
            Case "DIR_INFO"
                Dim dir_info_target As String = def_xml_reader.GetAttribute("target")
                Dim dir_info As CDirInfo = New CDirInfo(dir_info_target)
                dir_info.Title = def_xml_reader.GetAttribute("title")
                dir_info.TargetTag = def_xml_reader.GetAttribute("target_tag")
                dir_info.Id = def_xml_reader.GetAttribute("id")
                'ワイルドカードの検知
                If dir_info.Title Is Nothing Then
                    dir_info.IsWildCard = False
                ElseIf dir_info_target Is Nothing Then
                    dir_info.IsWildCard = False
                ElseIf (dir_info_target.IndexOf("*") >= 0 OrElse dir_info_target.IndexOf("?") >= 0) Then
                    dir_info.IsWildCard = True
                Else
                    dir_info.IsWildCard = False
                End If
                dir_info.SubDir = def_xml_reader.GetAttribute("sub_dir")
                ' The comparison is made after UCase, so "true" and "True" both count. Any other
                ' value, or no attribute, leaves the flag untouched.
                If UCase(def_xml_reader.GetAttribute("is_real")) = "TRUE" Then
                    dir_info.IsReal = True
                End If
                If UCase(def_xml_reader.GetAttribute("is_manager")) = "TRUE" Then
                    dir_info.IsManager = True
                End If
                dir_info.DoubleClick = def_xml_reader.GetAttribute("double_click")
                dir_info.IfParentDtd = def_xml_reader.GetAttribute("if_parent_dtd")
                Me.Add(dir_info)

            Case "FILE_INFO"
                ' FILE_INFO gets no name from attributes; its name comes from the element's text
                ' through SetText.
                Dim file_info As CFileInfo = New CFileInfo()
                If UCase(def_xml_reader.GetAttribute("is_xsl")) = "TRUE" Then
                    file_info.IsXsl = True
                End If
                file_info.TargetTag = def_xml_reader.GetAttribute("target_tag")
                file_info.Id = def_xml_reader.GetAttribute("id")
                file_info.SubDir = def_xml_reader.GetAttribute("sub_dir")
                If UCase(def_xml_reader.GetAttribute("is_real")) = "TRUE" Then
                    file_info.IsReal = True
                End If
                If UCase(def_xml_reader.GetAttribute("is_manager")) = "TRUE" Then
                    file_info.IsManager = True
                End If
                If UCase(def_xml_reader.GetAttribute("is_manager_direct")) = "TRUE" Then
                    file_info.IsManagerDirect = True
                End If
                file_info.DoubleClick = def_xml_reader.GetAttribute("double_click")
                file_info.Title = def_xml_reader.GetAttribute("title")
                Me.Add(file_info)
        End Select

        ' An empty element such as <file_info ... /> produces no EndElement node, so it is closed
        ' here straight away.
        If def_xml_reader.IsEmptyElement Then
            BreakDown()
        End If

        Return True

    End Function
    ''' <summary>
    ''' エントリー情報クラスのデバッグ出力（標準ファイル使用）
    ''' </summary>
    ''' <returns></returns>
    Public Function Dump() As Boolean
        Return Dump("dump_EntryTreeBuilder.txt")
    End Function
    ''' <summary>
    ''' エントリー情報クラスのデバッグ出力（ファイル名指定）
    ''' </summary>
    ''' <param name="dump_filename"></param>
    ''' <returns></returns>
    Public Function Dump(ByVal dump_filename As String) As Boolean
        Using sw As StreamWriter = CLog.DumpOpen(dump_filename, False)
            ' DumpOpen can return Nothing, in which case the dump is reported as failed.
            If (sw Is Nothing) Then Return False
            ' Stack enumeration runs from top to bottom, so any still-open entries are written
            ' before the ones below them, each with its own subtree starting at level 0.
            For Each entry_info As CEntryInfo In Me.m_EntryInfoStack
                entry_info.Dump(sw, 0)
            Next
        End Using
        Return True
    End Function
End Class
