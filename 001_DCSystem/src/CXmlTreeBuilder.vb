' Turns XML into rows for Windows Forms list views along two separate paths. Build(XmlReader)
' streams BLOCK_INFO and ELEM_INFO elements into CBlockInfo tables and a title list, which
' ShowMatrixListView lays out as a grid with one column per title. Build(XmlNode) and
' BuildWithSkipNode walk a DOM tree into a flat, numbered element list, which
' ShowNarrowDownListView shows as name/value rows and scrolls to a chosen occurrence of a tag. All
' four lists and the counter only grow: nothing in the class clears them, so repeated builds
' append. Text compare makes '=' on strings here ignore case.
Option Compare Text

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing

Public Class CXmlTreeBuilder

    ''' <summary>
    ''' Elements in document order, each with its text attached as Child, filled by the DOM walkers.
    ''' </summary>
    Private m_XmlInfoList As New List(Of CXmlInfo)
    ''' <summary>
    ''' Running element number; each increment is paired with one Add, so an entry's LineNumber
    ''' equals its 1-based position in m_XmlInfoList.
    ''' </summary>
    Private m_Counter As Integer = 0
    ''' <summary>
    ''' One entry per closed BLOCK_INFO element.
    ''' </summary>
    Private m_BlockInfoList As New List(Of CBlockInfo)
    ''' <summary>
    ''' Distinct ELEM_INFO titles in first-seen order, defining the matrix columns; List.Contains
    ''' compares case-sensitively despite Option Compare Text.
    ''' </summary>
    Private m_TitleList As New List(Of String)

    ''' <summary>
    ''' Maps each title in one block to the list of its values, so repeated titles within a block
    ''' become successive matrix rows.
    ''' </summary>
    Public Class CBlockInfo
        Private m_ElemListTable As New Hashtable()
        Private m_ElemCount As Integer

        Public ReadOnly Property ElemListTable As Hashtable
            Get
                Return Me.m_ElemListTable
            End Get
        End Property

        Public Property ElemCount As Integer
            Get
                Return Me.m_ElemCount
            End Get
            Set(ByVal value As Integer)
                Me.m_ElemCount = value
            End Set
        End Property

        ''' <summary>
        ''' Duplicate values are kept in arrival order. A Nothing key would make Hashtable throw, so
        ''' a missing title attribute fails here.
        ''' </summary>
        Public Function Add(ByVal key As String, ByVal value As String) As Boolean
            If Me.m_ElemListTable.ContainsKey(key) Then
                DirectCast(Me.m_ElemListTable(key), List(Of String)).Add(value)
            Else
                Dim elem_list As New List(Of String)()
                elem_list.Add(value)
                Me.m_ElemListTable(key) = elem_list
            End If
            Return True
        End Function

        ''' <summary>
        ''' An empty or Nothing key returns "" because VB treats Nothing as "" in '='. An unknown
        ''' key gives Nothing from the Hashtable, so Count throws and the catch logs and returns "".
        ''' An index past the end also returns "", e.g. item 2 of a two-value list.
        ''' </summary>
        Public Function GetValue(ByVal key As String, ByVal item_number As Integer) As String
            If key = "" Then Return ""
            Try
                Dim elem_list As List(Of String) = DirectCast(Me.m_ElemListTable(key), List(Of String))
                If elem_list.Count <= item_number Then
                    Return ""
                End If

                Return elem_list(item_number)
            Catch ex As Exception
                DorviRel.CLog.WriteLine(DorviRel.CLog.Level.BadUse, ex.Message)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Row count of the block is the longest value list: titles A with 3 values and B with 1
        ''' give ElemCount 3. The result is stored in ElemCount, which the matrix view reads.
        ''' </summary>
        Public Function ObtainElemCount() As Integer
            Dim elem_count As Integer = 0
            For Each key As String In Me.m_ElemListTable.Keys
                Dim elem_list As List(Of String) = DirectCast(Me.m_ElemListTable(key), List(Of String))
                If elem_list.Count > elem_count Then
                    elem_count = elem_list.Count
                End If
            Next
            Me.m_ElemCount = elem_count
        End Function

        Public Function Dump(ByVal sw As StreamWriter) As Boolean
            If sw Is Nothing Then Return False

            ' Hashtable key order is unspecified, so dumped lines may not follow file order.
            For Each key As String In Me.m_ElemListTable.Keys
                sw.Write("key:" & key)
                Dim value_list As List(Of String) = DirectCast(Me.m_ElemListTable(key), List(Of String))
                For Each value As String In value_list
                    sw.Write(" value:" & value)
                Next
                sw.WriteLine()
            Next
            sw.WriteLine("ElemCount:" & Me.m_ElemCount)

            Return True
        End Function

    End Class

    ''' <summary>
    ''' Returns the live list, so callers see later builds and can modify it.
    ''' </summary>
    Public ReadOnly Property TitleList As List(Of String)
        Get
            Return Me.m_TitleList
        End Get
    End Property

    ''' <summary>
    ''' Element names are matched case-insensitively through UCase. An ELEM_INFO must come after an
    ''' opening BLOCK_INFO, since block_info is Nothing until then.
    ''' </summary>
    Public Function Build(ByVal xml_reader As XmlReader) As Boolean
        Dim block_info As CBlockInfo = Nothing

        While xml_reader.Read()
            Select Case xml_reader.NodeType
                Case XmlNodeType.Element
                    Select Case UCase(xml_reader.Name)
                        Case "BLOCK_INFO"
                            block_info = New CBlockInfo()
                        Case "ELEM_INFO"
                            ' GetAttribute returns Nothing when the attribute is absent.
                            Dim title As String = xml_reader.GetAttribute("title")
                            Dim value As String = xml_reader.GetAttribute("value")
                            block_info.Add(title, value)
                            If Me.m_TitleList.Contains(title) = False Then
                                Me.m_TitleList.Add(title)
                            End If
                        Case Else

                    End Select
                ' A self-closing BLOCK_INFO produces no EndElement node, so such a block is never
                ' added.
                Case XmlNodeType.EndElement
                    If UCase(xml_reader.Name) = "BLOCK_INFO" Then
                        ' ElemCount has to be computed here, before storing, because the matrix
                        ' view reads only the stored value.
                        block_info.ObtainElemCount()
                        Me.m_BlockInfoList.Add(block_info)
                    End If
                Case Else

            End Select

        End While

        Return True
    End Function

    Public Function DumpBlockList(Optional ByVal dump_filename As String = "dump_DeliveryInfoList.txt") As Boolean
        Using writer As StreamWriter = DorviRel.CLog.DumpOpen(dump_filename, False)
            If writer Is Nothing Then Return False

            For Each block_info As CBlockInfo In Me.m_BlockInfoList
                writer.WriteLine("【block_info】")
                block_info.Dump(writer)
                writer.WriteLine("【/block_info】")
            Next

            writer.WriteLine("* dump of m_TitleList *")
            For Each title As String In Me.m_TitleList
                writer.WriteLine("title:" & title)
            Next
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Walks the subtree depth-first in document order. Each element gets the next number. Each
    ''' text node attaches to the most recently added element, which is not always its parent: in a,
    ''' b, text, the text goes to b. A text node before any element indexes position -1 and throws.
    ''' A second text of the same element replaces the first. Other node types are logged, yet their
    ''' children are still walked.
    ''' </summary>
    Public Function Build(ByVal node As XmlNode) As Boolean
        If node Is Nothing Then Return False

        Dim xml_info As New CXmlInfo()
        Select Case node.NodeType
            Case XmlNodeType.Element
                Me.m_Counter += 1
                xml_info.LineNumber = Me.m_Counter
                xml_info.Value = node.Name
                Me.m_XmlInfoList.Add(xml_info)

            Case XmlNodeType.Text
                Me.m_XmlInfoList(Me.m_XmlInfoList.Count - 1).Child = xml_info
                xml_info.Value = node.Value

            Case Else
                DorviRel.CLog.WriteLine(DorviRel.CLog.Level.BadUse, "node.NodeType:" & node.NodeType)
        End Select

        If node.HasChildNodes Then
            ' node is reused as the sibling cursor; the current node is not needed after the
            ' switch above.
            node = node.FirstChild

            Do While Not (node Is Nothing)
                Call Build(node)
                node = node.NextSibling
            Loop
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same walk as Build, but the element at depth 0 (element_counter 0) is not recorded, so
    ''' calling with 0 lists only the root's descendants. Text directly under the skipped root
    ''' attaches to whatever was recorded last.
    ''' </summary>
    Public Function BuildWithSkipNode(ByVal node As XmlNode, ByVal element_counter As Integer) As Boolean
        If node Is Nothing Then Return False

        Dim xml_info As New CXmlInfo()
        Select Case node.NodeType
            Case XmlNodeType.Element
                If element_counter <> 0 Then
                    Me.m_Counter += 1
                    xml_info.LineNumber = Me.m_Counter
                    xml_info.Value = node.Name
                    Me.m_XmlInfoList.Add(xml_info)
                End If

            Case XmlNodeType.Text
                Me.m_XmlInfoList(Me.m_XmlInfoList.Count - 1).Child = xml_info
                xml_info.Value = node.Value

            Case Else
                DorviRel.CLog.WriteLine(DorviRel.CLog.Level.BadUse, "node.NodeType:" & node.NodeType)

        End Select

        If node.HasChildNodes Then
            node = node.FirstChild

            Do While Not (node Is Nothing)
                Call BuildWithSkipNode(node, element_counter + 1)
                node = node.NextSibling
            Loop
        End If
        Return True
    End Function

    Public Function ShowNarrowDownListView( _
                            ByVal target_list_view As ListView, ByVal target_entry_info As CEntryInfo, _
                            ByVal xml_file_fullpath As String) As Boolean
        Dim target_tagname As String = ""
        ' Occurrence number of target_tagname to scroll to. 0 means no jump, because the match
        ' test below needs counter > 0.
        Dim target_id As Integer = 0
        If Not target_entry_info Is Nothing Then
            target_tagname = target_entry_info.TargetTag
            If TypeOf target_entry_info Is CDirInfo Then
                ' A CDirInfo target always jumps to the first occurrence of its tag.
                target_id = 1
            Else
                Try
                    target_id = CInt(target_entry_info.Id)
                Catch ex As Exception
                    ' A non-numeric Id is only logged, which leaves target_id at 0 so no jump
                    ' happens.
                    DorviRel.CLog.WriteLine(DorviRel.CLog.Level.BadUse, "target_entry_info.Id:" & target_entry_info.Id)
                End Try
            End If
        End If

        With target_list_view
            .Clear()
            .View = View.Details
            .Columns.Add("項目名", 300, HorizontalAlignment.Left)
            .Columns.Add("データ", 400, HorizontalAlignment.Left)
            .GridLines = True
            .FullRowSelect = True
        End With

        'XML内の<image_file/>と:<image_ref href="../images/test.png"/>によって参照されている、【test.png】のファイルフルパスをDictionaryデータで作成する（Key=【test.png】；Value=【test.pngのファイルフルパス】）。
        Dim dic_image_file As New Dictionary(Of String, String)
        If Not String.IsNullOrEmpty(xml_file_fullpath) Then
            Dim search_dir_fullpath As String = IO.Directory.GetParent(xml_file_fullpath).FullName
            'XMLファイル群が置かれているディレクトリに配下にある全てのファイル（サブディレクトリも含めて）のフルパスを取得
            Dim all_filepath_list As String() = IO.Directory.GetFiles(search_dir_fullpath, "*", IO.SearchOption.AllDirectories)
            For Each file_fullpath As String In all_filepath_list
                Dim check_filename As String = UCase(IO.Path.GetFileName(file_fullpath))
                If Not dic_image_file.ContainsKey(check_filename) Then
                    dic_image_file.Add(check_filename, file_fullpath)
                End If
            Next
        End If

        target_list_view.BeginUpdate()
        Dim counter As Integer = 0
        Dim jump_item As Integer = 0
        ' Entries with text become name/value rows; entries without text are shown as a blue
        ' "<name>" row. Each entry adds exactly one row, so row index = LineNumber - 1.
        For Each xml_info As CXmlInfo In Me.m_XmlInfoList
            Dim error_item As New CErrorListViewItem()
            If Not xml_info.Child Is Nothing Then
                error_item.Text = xml_info.Value
                Dim check_title As String = xml_info.Child.Value
                If Not String.IsNullOrEmpty(check_title) Then
                    Dim search_result_filepath As String = ""
                    ' A text value that equals a file name found above is shown in bold blue, with
                    ' its path kept in Fullpath.
                    If dic_image_file.TryGetValue(UCase(check_title), search_result_filepath) Then
                        error_item.Fullpath = search_result_filepath
                        error_item.UseItemStyleForSubItems = False
                        Dim updatedFont As New Font(error_item.Font.Name, error_item.Font.Size, error_item.Font.Style Or FontStyle.Bold)
                        error_item.SubItems.Add(check_title, Color.Blue, Color.Empty, updatedFont)
                        ' Skips the plain SubItems.Add so the row does not get a second data
                        ' column.
                        GoTo NEXT_PROC
                    End If
                End If
                error_item.SubItems.Add(check_title)
NEXT_PROC:
                ' Only elements that have text are counted. With target_id 2 and tag "item", the
                ' second "item" row sets jump_item to its LineNumber.
                If xml_info.Value = target_tagname Then
                    counter += 1
                End If
                If counter > 0 And counter = target_id Then
                    jump_item = xml_info.LineNumber
                    ' Lifts counter far above ordinary ids so later matches leave jump_item
                    ' unchanged.
                    counter = 9999
                End If
            Else
                error_item.Text = "<" & xml_info.Value & ">"
                error_item.ForeColor = Color.Blue
            End If
            target_list_view.Items.Add(error_item)
        Next

        If jump_item > 0 Then
            ' Converts the 1-based LineNumber to a 0-based row index.
            target_list_view.EnsureVisible(jump_item - 1)
        End If

        target_list_view.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        ' Pairs with BeginUpdate above, which suspended repainting while rows were added.
        target_list_view.EndUpdate()
        Return True
    End Function

    ''' <summary>
    ''' Each block contributes ElemCount rows. Row n takes the nth value of every title, and blanks
    ''' fill the cells a block lacks. For example, A=[1,2] and B=[x] give rows (1,x) and (2,"").
    ''' field_map must not be Nothing.
    ''' </summary>
    Public Function ShowMatrixListView( _
                                        ByRef target_list_view As ListView, _
                                        ByVal field_map As Dictionary(Of String, Boolean) _
                                            ) As Boolean
        With target_list_view
            .Clear()
            .View = View.Details
            For Each title As String In Me.m_TitleList
                .Columns.Add(title, 50, HorizontalAlignment.Left)
            Next
            .GridLines = True
            .FullRowSelect = True
        End With

        For Each block_info As CBlockInfo In Me.m_BlockInfoList
            If block_info.ElemListTable Is Nothing Then
                DorviRel.CLog.WriteLine(DorviRel.CLog.Level.BadUse, "elem_list_table Is Nothing")
                Continue For
            End If

            For item_num As Integer = 0 To block_info.ElemCount - 1
                Dim item As New ListViewItem()
                Dim column_counter As Integer = 0
                For Each title As String In Me.m_TitleList
                    Dim value As String = block_info.GetValue(title, item_num)
                    ' The first title fills the item's own text, and later titles become subitems,
                    ' in the same order as the columns.
                    If column_counter = 0 Then
                        item.Text = value
                    Else
                        item.SubItems.Add(value)
                    End If
                    column_counter += 1
                Next
                target_list_view.Items.Add(item)
            Next
        Next

        target_list_view.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        ' Hiding runs after AutoResizeColumns so the resize cannot widen hidden columns again.
        ' Titles missing from field_map stay visible.
        For Each column As ColumnHeader In target_list_view.Columns
            Dim visible_flag As Boolean = True
            If field_map.TryGetValue(column.Text, visible_flag) Then
                If visible_flag = False Then
                    column.Width = 0
                End If
            End If
        Next

        Return True
    End Function

    Public Function Dump() As Boolean
        Return Dump("dump_XmlTreeBuilder.txt")
    End Function

    Public Function Dump(ByVal dump_filename As String) As Boolean
        ' Writes one line per flat entry, with the attached text on an indented line below it.
        Using Writer As StreamWriter = DorviRel.CLog.DumpOpen(dump_filename, False)
            If Writer Is Nothing Then
                Return False
            End If

            For Each xml_info As CXmlInfo In Me.m_XmlInfoList
                Writer.WriteLine("Value:" & xml_info.Value & " LineNumber:" & xml_info.LineNumber)
                If xml_info.Child Is Nothing = False Then
                    Dim xml_info_child As CXmlInfo = xml_info.Child
                    Writer.WriteLine(vbTab & "(Child)Value:" & xml_info_child.Value)
                End If
            Next
        End Using
        Return True
    End Function

End Class
