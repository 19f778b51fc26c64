' Loads the index definition XML into an entry tree and drives its rebuild and display.
' LoadViewXml must succeed first, since it creates the builder whose top entry serves as the root.
' ReBuildTreeInfo then runs the root's SetPath, SetXmlFileInfo, ExpandByXsl and SetPath again and
' applies the saved folder check states, and SetTreeView finally fills a TreeView collection. The
' root is treated as a CDirInfo, and intermediate states are dumped to files between the rebuild
' steps.
Imports System.Windows.Forms
Imports System.Xml
Imports DorviRel

'============================================================================
'
'   概要：XMLファイルに定義されたエントリ情報を扱うクラス
'
'============================================================================
''' <summary>
''' エントリ情報を扱うクラス
''' </summary>
''' 
Public Class CEntryManager

    ''' <summary>
    ''' エントリ情報構築機
    ''' </summary>
    Private m_EntryTreeBuilder As CEntryTreeBuilder = Nothing

    ''' <summary>
    ''' ルートのエントリ情報を返します
    ''' </summary>
    ''' <returns>ルートのエントリ情報オブジェクト</returns>
    Public Function GetRootEntryInfo() As CEntryInfo
        '------------------------------
        '   機能：ルートのエントリ情報を返します
        '   引数：なし
        '   戻値：ルートのエントリ情報オブジェクト
        '------------------------------
        If m_EntryTreeBuilder IsNot Nothing Then
            ' The root is whatever entry the builder holds on top; Nothing before any LoadViewXml.
            Return m_EntryTreeBuilder.Peek
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' 基底フォルダ 
    ''' </summary>
    Private m_BaseDir As String = ""

    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    Public Sub New(ByVal base_dir As String)
        m_BaseDir = base_dir

    End Sub

 
    ''' <summary>
    ''' XMLファイルからエントリ情報を読み込む
    ''' </summary>
    ''' <param name="target_index_xml_file">index_xml定義用ビジネスロジック処理結果格納の為メインメニューでも参照する項目</param>
    ''' <param name="result_err_list">index_xml定義用ビジネスロジック処理結果格納の為メインメニューでも参照する項目</param>
    ''' <returns>成否</returns>
    Public Function LoadViewXml(target_index_xml_file As String, ByRef result_err_list As List(Of CErrFileInfo)) As Boolean

        CLog.WriteLine(CLog.Level.INFO, "start")
        Dim index_xml As String = ""
        ' index_xmlのパス設定（引数で未設定の場合は送信情報ファイルに定義された値）
        If String.IsNullOrEmpty(target_index_xml_file) Then
            ' Without an argument the file name comes from the delivery info; with one, only its
            ' base name is kept and ".XML" appended, e.g. "x\INDEX_A.xml" becomes INDEX_A.XML in
            ' the view directory.
            index_xml = CFiles.GetViewDir & "\" & CDeliveryInfo.VirtualIndexXmlPath
        Else
            index_xml = CFiles.GetViewDir & "\" & System.IO.Path.GetFileNameWithoutExtension(target_index_xml_file) & ".XML"
        End If

        Dim index_reader As XmlReader = Nothing
        Try
            ' Only failures to open are caught here; the caller sees False and the previous
            ' builder is kept.
            index_reader = XmlReader.Create(index_xml)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.ERROR, index_xml & "が開けませんでした")
            Return False
        End Try

        ' The builder is replaced before building, so after a failed build the root is read from
        ' the new builder, not the previous tree.
        m_EntryTreeBuilder = New CEntryTreeBuilder
        ' A failed build is logged and reported as False.
        If m_EntryTreeBuilder.Build(index_reader) = False Then
            CLog.WriteLine(CLog.Level.ERROR, "定義ファイルからのツリー構築に失敗しました")
            index_reader.Close()
            Return False
        End If
        index_reader.Close()

        CLog.WriteLine(CLog.Level.INFO, "finish")
        Return True

    End Function

    ''' <membername>ReBuildTreeInfo
    ''' <summary>
    ''' エントリ情報を再構築する
    ''' </summary>
    ''' <remarks>DC_System.CEntryManager</remarks>
    ''' <returns> 成否(True:成功   False:失敗)</returns>
    '''<incharge>DC_System.CEntryManager.ReBuildTreeInfo</incharge>
    Public Function ReBuildTreeInfo() As Boolean
        CLog.WriteLine(CLog.Level.INFO, "start")
        ' Requires a prior LoadViewXml, which creates the builder.
        Dim root_entry_info As CEntryInfo = m_EntryTreeBuilder.Peek
        If root_entry_info Is Nothing Then
            Return False
        End If

        root_entry_info.Dump("dump_RootEntryInfo_01.txt")
        CLog.WriteLine(CLog.Level.DEBUG, "root_entry_info.SetPath()")
        ' The first pass gives real entries their paths and expands wildcards; ExpandByXsl later
        ' reads index files through their FullName.
        If root_entry_info.SetPath(m_BaseDir) = False Then
            Return False
        End If

        root_entry_info.Dump("dump_RootEntryInfo_02.txt")
        CLog.WriteLine(CLog.Level.DEBUG, "root_entry_info.SetXmlFileInfo()")
        ' Index files must be chosen before ExpandByXsl, which finds its input through
        ' GetAncestorXmlFileInfo.
        If root_entry_info.SetXmlFileInfo() = False Then
            Return False
        End If

        root_entry_info.Dump("dump_RootEntryInfo_03.txt")
        CLog.WriteLine(CLog.Level.DEBUG, "root_entry_info.ExpandByXsl()")
        If root_entry_info.ExpandByXsl() = False Then
            Return False
        End If

        root_entry_info.Dump("dump_RootEntryInfo_05.txt")
        CLog.WriteLine(CLog.Level.DEBUG, "root_entry_info.SetPath()")
        ' The second pass gives the subtrees inserted by ExpandByXsl their paths and expands any
        ' wildcards inside them.
        If root_entry_info.SetPath(m_BaseDir) = False Then
            Return False
        End If

        root_entry_info.Dump("dump_RootEntryInfo_06.txt")

        '見つかったタイトルとフォルダを表す構造体を、構造体のコレクションの初めの状態に戻す()
        Dim target_title_map As Dictionary(Of String, DorviRel.CCheckFolderInfo) = CCheckFolderManager.TargetTitleMap
        ' Each saved folder state is applied to the first directory matching its target name, and
        ' its title when that is "その他"; states with no matching directory are ignored.
        For Each key As String In target_title_map.Keys
            Dim check_folder_info As CCheckFolderInfo = target_title_map.Item(key)
            Dim target_dir As CDirInfo = CType(root_entry_info, DC_System.CDirInfo).GetDirInfoByName(check_folder_info.Target, check_folder_info.Title)
            If target_dir IsNot Nothing Then
                target_dir.SetVisible(check_folder_info.Checked)
            End If
            'ツリーからみて下から二つめの階層で非表示設定を行う SD一覧→S-210380リスト(2)→事故品を非表示とするため
            If target_dir IsNot Nothing AndAlso check_folder_info.Checked = False AndAlso check_folder_info.HasCheckedChild() Then
                ' When unchecked but with a checked child, this directory alone is shown again
                ' while its subtree stays hidden, so SetTreeView adds its node and any descendant
                ' made visible again can appear under it.
                target_dir.Visible = True
            End If
        Next
        root_entry_info.Dump("dump_RootEntryInfo_07.txt")

        CLog.WriteLine(CLog.Level.INFO, "finish")
        Return True
    End Function

    ''' <summary>
    ''' ツリービューのツリーコレクションにエントリを追加する
    ''' </summary>
    ''' <param name="tree_node_col"></param>
    ''' <returns></returns>
    Public Function SetTreeView(ByRef tree_node_col As TreeNodeCollection) As Boolean
        CLog.WriteLine(CLog.Level.INFO, "start")
        Dim root_entry_info As CEntryInfo = m_EntryTreeBuilder.Peek
        If root_entry_info Is Nothing Then
            CLog.WriteLine(CLog.Level.ERROR, "root_entry_info Is Nothing")
            Return False
        End If
        ' The whole walk is delegated to the root, which adds its children directly to the
        ' collection when it is a root directory.
        If root_entry_info.SetTreeView(tree_node_col) = False Then
            CLog.WriteLine(CLog.Level.ERROR, "")
            Return False
        End If
        CLog.WriteLine(CLog.Level.INFO, "finish")
        Return True
    End Function

End Class
