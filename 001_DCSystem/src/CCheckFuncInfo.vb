Option Compare Text

Imports DorviRel

''' <summary>
''' チェック設定ファイル内で使われる関数情報
''' </summary>
''' <remarks>
''' 条件式での使用例:
'''   a = func_name(arg_tag1, arg_tag2)
''' </remarks>
Public Class CCheckFuncInfo
    ''' <summary>
    ''' 関数名
    ''' </summary>
    ''' <remarks>
    ''' シグニチャ表記用のデータであり、シグニチャ表記の仕様が変わると変化せざるを得ないプロパティ
    ''' </remarks>
    Private m_Signature As String

    ''' <summary>
    ''' 関数名
    ''' </summary>
    Private m_Name As String

    ''' <summary>
    ''' 引数タグリスト
    ''' </summary>
    Private m_ArgTagNameList As New List(Of String)

    ''' <summary>
    ''' キータグに紐づく実際の値付きタグリスト(参照)
    ''' </summary>
    ''' <remarks>
    ''' key(string): 検索で参照されるタグのid(仮想パスなど)
    ''' value(string): id毎の実際の値付きタグへの参照リスト
    ''' </remarks>
    Private m_RefTagNodeList As New CGroupList(Of String, CTargetNode)

    ''' <summary>
    ''' 関数名
    ''' </summary>
    Public ReadOnly Property Signature As String
        Get
            ' Holds the raw signature text as passed to the constructor, such as func(a,b:down);
            ' parsing never changes it.
            Return m_Signature
        End Get
    End Property

    ''' <summary>
    ''' 関数名
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            ' Nothing until ParseSignature runs. After that it is the text before the first '('
            ' or, without parentheses, the whole signature.
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' 引数タグリスト
    ''' </summary>
    Public ReadOnly Property ArgTagNameList As List(Of String)
        Get
            ' Names are kept in parsed order. ParseSignature appends to this list and nothing
            ' clears it, so parsing the same instance twice adds every name again.
            Return m_ArgTagNameList
        End Get
    End Property

    ''' <summary>
    ''' キータグに紐づく実際の参照タグリスト(参照)
    ''' </summary>
    ''' <remarks>
    ''' key(string): 検索で参照されるタグのid(仮想パスなど)
    ''' value(string): id毎の実際の値付きタグへの参照リスト
    ''' </remarks>
    Public Property RefTagNodeList As CGroupList(Of String, CTargetNode)
        Get
            Return m_RefTagNodeList
        End Get
        Set(value As CGroupList(Of String, CTargetNode))
            ' Replacing the list discards the references that ParseSignature collected.
            m_RefTagNodeList = value
        End Set
    End Property

    ''' <summary>
    ''' 指定したタグ名の参照リストを返す
    ''' </summary>
    ''' <param name="key_tag_name">取得したいタグ名</param>
    ''' <returns>条件を満たす参照リスト</returns>
    Public Function GetRefNodeList(key_tag_name As String) As List(Of CTargetNode)
        Dim ret As List(Of CTargetNode) = Nothing

        ' Any exception from the group lookup, such as an unknown key, is swallowed and Nothing is
        ' returned, so callers must test for Nothing.
        Try
            ret = m_RefTagNodeList.Item(key_tag_name)
        Catch ex As Exception
            ' 該当なしを返す。
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="signature">
    ''' 関数シグニチャ。
    ''' 書式: 関数名(arg_tag1,arg_tag2,....)
    ''' 
    ''' 引数の指定方式は以下の通り(複数の方式を混在可)
    '''   arg_tag:  引数に値付きタグの内容を設定(カレントタグからの探索)
    '''   arg_tag:up/down  引数に上/下階層orカレントの値付きタグの内容を設定(見つかったタグが複数の場合は、すべて設定)
    '''   arg_tag:n  引数にカレントからの探索の際のディープ指定でノードを取得(範囲内に該当タグがない場合にわからないので、見つかったタグが複数の場合は、すべて設定)
    '''   pub_tag:path1/path2/arg_tag  引数タグを公開タグとみなして、ルート要素からのパスで指定(すべて設定)
    ''' </param>
    Public Sub New(signature As String)
        ' Only stores the text; Name, the argument names and the references stay empty until
        ' ParseSignature is called.
        m_Signature = signature
    End Sub

    ''' <summary>
    ''' シグニチャ表記を解析し、実際の参照すべき値付きタグへの参照リスト(キータグをobject_nameに関連づくものに限定)を作成する
    ''' </summary>
    ''' <param name="target_node_manager">
    ''' チェック対象の値付きタグ情報マネージャ
    ''' </param>
    ''' <param name="node_index">
    ''' カレントタグに相当する値付きタグの投入対象のインデックス値
    ''' inputタグ内の1つのカレントタグを複数チェック関数でチェックするため、そのカレントタグに相当する値付きタグの
    ''' インデックスを記録し、キーとする。
    ''' </param>
    ''' <param name="current_check_tag_name">
    ''' カレントのチェック設定タグ名
    ''' </param>
    ''' <returns>解析成否</returns>
    Public Function ParseSignature(target_node_manager As CTargetNodeManager, node_index As Integer, current_check_tag_name As String, Optional no_arg_parse As Boolean = False) As Boolean
        CLog.WriteLine(CLog.Level.DEBUG, "start node_index:" + node_index.ToString())
        ' target_node_manager is used only when arguments are resolved, so it may be Nothing for a
        ' signature without arguments or when no_arg_parse is True.
        If False = (target_node_manager Is Nothing) Then
            CLog.WriteLine(CLog.Level.DEBUG, "target_node_manager.CheckNodeList().Count:" + target_node_manager.CheckNodeList.Count.ToString())
        End If
        ' An empty signature fails parsing. Option Compare Text makes the = comparisons in this
        ' file case-insensitive.
        If m_Signature = "" Then
            Return False
        End If

        ' The first '(' and the last ')' delimit the argument text, so any inner parentheses stay
        ' inside it.
        Dim left_paren_pos As Integer = m_Signature.IndexOf("(")
        Dim right_paren_pos As Integer = m_Signature.LastIndexOf(")")
        If left_paren_pos = -1 Then
            ' 非関数値の場合
            m_Name = m_Signature
        Else
            ' For f(a,b): left is 1, right is 5, len is 3, giving a,b; for f(), len is 0. A
            ' missing ')' gives right -1 and a negative len, as does a ')' before the '(', and
            ' both fail.
            Dim len As Integer = right_paren_pos - left_paren_pos - 1
            If len < 0 Then
                CLog.WriteLine(CLog.Level.ERR_CRITICAL, "left_paren_pos:" & left_paren_pos & " right_paren_pos:" & right_paren_pos)
                Return False
            End If

            ' Name is set before the argument check, so a call with no arguments returns True with
            ' Name filled and an empty argument list.
            m_Name = m_Signature.Substring(0, left_paren_pos)
            If len = 0 Then
                ' 無引数の場合
                Return True
            Else
                ' Arguments are split on commas only and are not trimmed, so f(a, b) yields the
                ' name ' b' with a leading space.
                Dim arg_values() As String = m_Signature.Substring(left_paren_pos + 1, len).Split(",")
                ' With no_arg_parse, the raw argument texts are recorded, suffixes such as :down
                ' included, and no nodes are looked up.
                If no_arg_parse Then
                    For Each arg_tag_name In arg_values
                        m_ArgTagNameList.Add(arg_tag_name)
                    Next
                    Return True
                End If

                For Each arg_tag In arg_values
                    Dim found_node_list As List(Of CTargetNode)
                    ' 先行処理タグの参照指定を含むかで場合分け
                    If arg_tag.Contains("/") Then
                        ' 先行処理タグの参照の場合
                        found_node_list = target_node_manager.GetNodesByXpath(arg_tag)
                        ' Any '/' sends the argument to a path lookup, even if it also has a ':'
                        ' part. The whole argument text is then both the reference key and the
                        ' recorded name.
                        For Each target_node As CTargetNode In found_node_list
                            ' 参照リストに追加
                            m_RefTagNodeList.Item(arg_tag).Add(target_node)
                        Next
                    Else
                        ' カレントタグの参照の場合
                        ' 参照指定内容を分析
                        Dim spec_values() As String = arg_tag.Split(":")
                        ' A single part means there is no suffix, so neighbours are searched with
                        ' range 0.
                        If spec_values.Length = 1 Then
                            ' 引数タグ名のみの参照の場合
                            found_node_list = target_node_manager.NeighborhoodNodes(node_index, arg_tag, 0)
                            If found_node_list Is Nothing Then
                                CLog.WriteLine(CLog.Level.ERR_CRITICAL, "found_node_list Is Nothing")
                                ' Continue For also skips adding the name to m_ArgTagNameList.
                                ' This argument is then absent from the list, and each later
                                ' argument's index is one lower than its position in the
                                ' signature.
                                Continue For
                            End If
                            For Each target_node As CTargetNode In found_node_list
                                ' 参照リストに追加
                                m_RefTagNodeList.Item(arg_tag).Add(target_node)
                            Next
                        ElseIf spec_values.Length = 2 Then
                            ' 引数タグ: 階層指定参照の場合
                            arg_tag = spec_values(0)
                            ' The suffix has been cut off arg_tag, so references and the recorded
                            ' name use the bare tag: b:down is stored as b. Because of Option
                            ' Compare Text, DOWN matches as well.
                            If spec_values(1) = "down" Then
                                ' 子階層参照の場合
                                CLog.WriteLine(CLog.Level.DEBUG, "arg_tag:" + arg_tag)
                                ' Descends from the node at node_index, passing the current check
                                ' tag name through to the manager.
                                Dim found_children_node_list As List(Of CTargetNode) = target_node_manager.DownDepthNodes(node_index, arg_tag, current_check_tag_name)
                                If Not found_children_node_list Is Nothing Then
                                    For Each target_node As CTargetNode In found_children_node_list
                                        ' 参照リストに追加
                                        m_RefTagNodeList.Item(arg_tag).Add(target_node)
                                    Next
                                End If
                            Else
                                ' 同階層・上階層参照の場合
                                Dim range_level As Integer = 0
                                ' Only an integer suffix is used as the range, so c:2 searches
                                ' with range 2. Any other suffix, up included, adds no references,
                                ' but the bare name is still recorded.
                                If Integer.TryParse(spec_values(1), range_level) Then
                                    CLog.WriteLine(CLog.Level.DEBUG, "arg_tag:" + arg_tag + " range_level:" & range_level)
                                    found_node_list = target_node_manager.NeighborhoodNodes(node_index, arg_tag, range_level)
                                    If Not found_node_list Is Nothing Then
                                        For Each target_node As CTargetNode In found_node_list
                                            ' 参照リストに追加
                                            m_RefTagNodeList.Item(arg_tag).Add(target_node)
                                        Next
                                    End If
                                End If
                            End If
                        Else
                            ' More than one ':' (as in a:b:c) logs an empty message and adds no
                            ' references. The full text a:b:c is then recorded as the name.
                            CLog.WriteLine(CLog.Level.ERR_CRITICAL, "")
                        End If
                    End If

                    ' 参照パラメタを保持
                    m_ArgTagNameList.Add(arg_tag)
                Next

            End If

        End If

        CLog.WriteLine(CLog.Level.DEBUG, "finish")
        ' True is returned even when some arguments found no nodes; only format errors in the
        ' parentheses return False.
        Return True
    End Function

    ''' <summary>
    ''' 指定した関数引数位置に対応するタグ名を返す
    ''' </summary>
    ''' <param name="index">
    ''' 引数位置(0～)
    ''' </param>
    ''' <returns>タグ名</returns>
    Public Function GetArgTagName(index As Integer) As String
        ' Valid indices run from 0 to GetArgTagNameCount() - 1; outside that range the List
        ' indexer throws ArgumentOutOfRangeException.
        Return m_ArgTagNameList(index)
    End Function

    ''' <summary>
    ''' 関数引数数を返す
    ''' </summary>
    ''' <returns>関数引数数</returns>
    Public Function GetArgTagNameCount() As Integer
        Return m_ArgTagNameList.Count
    End Function

    ''' <summary>
    ''' デバッグ情報を出力する
    ''' </summary>
    ''' <returns>常にTrue</returns>
    Public Function Dump() As Boolean
        CLog.WriteLine(CLog.Level.DEBUG, "start")
        CLog.WriteLine(CLog.Level.DEBUG, "Signature:" + Signature + " Name:" + Name)

        For Each ArgTagName As String In m_ArgTagNameList
            CLog.WriteLine(CLog.Level.DEBUG, "ArgTagName:" + ArgTagName)
        Next

        ' Each entry of the group list is read as a DictionaryEntry with a String key and a
        ' List(Of CTargetNode) value, and the casts throw if the enumeration yields anything else.
        For Each entry As DictionaryEntry In m_RefTagNodeList
            Dim key As String = DirectCast(entry.Key, String)
            For Each node As CTargetNode In CType(entry.Value, List(Of CTargetNode))
                CLog.WriteLine(CLog.Level.DEBUG, "Key:" + key + " node.name:" + node.Name + " node.value:" + node.Value + " node.ListNumber:" & node.ListNumber)
            Next
        Next

        CLog.WriteLine(CLog.Level.DEBUG, "finish")
        Return True
    End Function

End Class
