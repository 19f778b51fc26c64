' Builds and queries a shared map of check folders for one delivery, keyed by upper-cased folder
' keys. Init, or the first GetTargetNode call, runs Load. Load picks the index_info node of
' SELECT_CHECK_FOLDER.XML that matches the index file name and registers the root entry.
' TraverseDirInfo then walks the nested dir_info nodes, marks each folder checked when it exists
' under the source folder, and links it to its parent entry. SetEnable then copies Checked into
' Enable. Checked, GetCheckFolderInfo, IsAllDisable, IsEmptyFolder and Dump read the map, so Load
' must have run first. All state is Shared, so a new load replaces it for every caller.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

''' <summary>
''' チェックフォルダー管理
''' </summary>
Public Class CCheckFolderManager

    ''' <summary>
    ''' チェックフォルダ選択用のデータを格納するＸＭＬ
    ''' </summary>
    Private Shared m_TargetDom As New XmlDocument

    ''' <summary>
    ''' チェックフォルダのノード
    ''' </summary>
    Private Shared m_TargetNode As XmlNode = Nothing

    ''' <summary>
    ''' タイトル用の辞書
    ''' </summary>
    Private Shared m_TargetTitleMap As Dictionary(Of String, CCheckFolderInfo) = Nothing
    ''' <summary>
    ''' The setter replaces the whole map; the next Load discards it and builds a new one.
    ''' </summary>
    Public Shared Property TargetTitleMap() As Dictionary(Of String, CCheckFolderInfo)
        Get
            Return m_TargetTitleMap
        End Get
        Set(ByVal value As Dictionary(Of String, CCheckFolderInfo))
            m_TargetTitleMap = value
        End Set
    End Property

    ''' <summary>
    ''' ファイル名基準のフラグ
    ''' </summary>
    Private Shared m_IsICONBasis As Boolean = False
    Public Shared Property IsICONBasis() As Boolean
        Get
            Return m_IsICONBasis
        End Get
        Set(ByVal value As Boolean)
            m_IsICONBasis = value
        End Set
    End Property

    ''' <summary>
    ''' ICONボタンがONになったことを表すフラグ
    ''' </summary>
    Private Shared m_ICONCheckBoxFlag As Boolean = False
    Public Shared Property ICONCheckBoxFlag() As Boolean
        Get
            Return m_ICONCheckBoxFlag
        End Get
        Set(ByVal value As Boolean)
            m_ICONCheckBoxFlag = value
        End Set
    End Property

    ''' <summary>
    ''' CIMCheckBoxButtonが押されたこと
    ''' </summary>
    Private Shared m_CIMCheckBoxFlag As Boolean = False
    Public Shared Property CIMCheckBoxFlag() As Boolean
        Get
            Return m_CIMCheckBoxFlag
        End Get
        Set(ByVal value As Boolean)
            m_CIMCheckBoxFlag = value
        End Set
    End Property

    ''' <summary>
    ''' BIMCIMタイプのCheckBoxボタンが押されたこと
    ''' </summary>
    Private Shared m_BIMCIMCheckBoxFlag As Boolean = False
    Public Shared Property BIMCIMCheckBoxFlag() As Boolean
        Get
            Return m_BIMCIMCheckBoxFlag
        End Get
        Set(ByVal value As Boolean)
            m_BIMCIMCheckBoxFlag = value
        End Set
    End Property

    ''' <summary>
    ''' BIMCIMタイプのCheckBoxボタンが押されたこと
    ''' </summary>
    Private Shared m_rootBIMCIMCheckBoxFlag As Boolean = False
    Public Shared Property rootBIMCIMCheckBoxFlag() As Boolean
        Get
            Return m_rootBIMCIMCheckBoxFlag
        End Get
        Set(ByVal value As Boolean)
            m_rootBIMCIMCheckBoxFlag = value
        End Set
    End Property

    ''' <summary>
    ''' 指定した対象フォルダがチェックされているかを調べる
    ''' </summary>
    ''' <param name="target_key">ターゲットキー</param>
    ''' <returns>チェックされている場合 True</returns>
    Public Shared Function Checked(target_key As String) As Boolean

        Dim info As CCheckFolderInfo = Nothing

        ' The key is used as given, but RegisterTargetMap stores keys upper-cased, so a lower-case
        ' key finds nothing and gives False. The map is Nothing until Load has run, so Init or
        ' GetTargetNode must be called first.
        If m_TargetTitleMap.TryGetValue(target_key, info) Then

            If info IsNot Nothing Then

                Return info.Checked
            End If
        End If

        Return False

    End Function


    ''' <summary>
    ''' チェックフォルダノードを取得する
    ''' </summary>
    ''' <returns>チェックフォルダノード</returns>
    Public Shared Function GetTargetNode() As XmlNode

        ' If Load fails, m_TargetNode stays Nothing, so each later call retries Load and returns
        ' Nothing until the load succeeds.
        If m_TargetNode Is Nothing Then

            Load()
        End If

        Return m_TargetNode

    End Function


    ''' <summary>
    ''' チェックフォルダ情報を取得する
    ''' </summary>
    ''' <param name="target_key">ターゲットキー</param>
    ''' <returns>チェックフォルダ情報</returns>
    Public Shared Function GetCheckFolderInfo(target_key As String) As CCheckFolderInfo

        ' Keys are stored upper case by RegisterTargetMap, so the direct lookup is case-insensitive
        ' for the caller.
        Dim key As String = UCase(target_key)
        '指定のキーのチェックフォルダ情報があればそれを返す
        Dim check_folder_info As CCheckFolderInfo = Nothing
        If m_TargetTitleMap.TryGetValue(key, check_folder_info) Then
            Return check_folder_info
        End If

        '指定のキーのチェックフォルダ情報がない場合、対応するXML名で検索
        Dim target_xml_filename As String = target_key + ".XML"
        ' The fallback compares XmlFile exactly with the caller's key plus ".XML", without
        ' upper-casing, so "icon" looks for "icon.XML". Entries whose XML file was missing have an
        ' empty XmlFile and never match here.
        For Each map_key As String In m_TargetTitleMap.Keys
            check_folder_info = m_TargetTitleMap(map_key)
            If check_folder_info.XmlFile = target_xml_filename Then
                Return check_folder_info
            End If
        Next

        ' XMLファイル名がST*.xmlの場合特別にSTLISTの情報を見る
        If CUtility.IsMatch(target_xml_filename, "^ST.*\.XML") Then
            ' Any remaining name that starts with ST and ends in .XML, such as "ST01.XML", falls
            ' back to the BORINGSTLIST entry. That entry is changed in place: Target, XmlFile and
            ' the Enable and Checked flags copied from BORING are written into it, so later
            ' lookups see these values. Both keys must exist, or the indexer throws
            ' KeyNotFoundException.
            check_folder_info = m_TargetTitleMap("BORINGSTLIST")
            check_folder_info.Target = "TEST"
            check_folder_info.XmlFile = target_xml_filename
            check_folder_info.Enable = m_TargetTitleMap("BORING").Enable
            check_folder_info.Checked = m_TargetTitleMap("BORING").Checked
            Return check_folder_info
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' チェックフォルダの情報を初期化する
    ''' </summary>
    Public Shared Function Init() As Boolean

        ' Clearing the node makes Load reread the selection file and rebuild the map, even when an
        ' earlier load succeeded.
        m_TargetNode = Nothing

        Return Load()

    End Function


    ''' <summary>
    ''' チェックされたフォルダ内にあるXMLファイルに不備がないかチェックする
    ''' </summary>
    ''' <param name="target_xml_files">XMLファイルリスト</param>
    ''' <returns>不備がない場合 True</returns>
    Public Shared Function XmlErrorCheck(target_xml_files As List(Of String), rootidx_xml_files_check As List(Of Boolean), ByRef errMesList As List(Of String)) As Boolean

        Dim source_folder_path As String = CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath)
        Dim ret_boolean As Boolean = True

        ' Becomes True after the first file that passes both checks. Until then, the first error
        ' returns at once; after that, errors are collected and the loop goes on. For example,
        ' with [ok, missing and flagged, bad encoding], both messages are added and the result is
        ' False.
        Dim all_xml_error As Boolean = False                          ' エラー項目をすべてチェックするかどうか

        Dim err_mes As String = ""
        For target_index As Integer = 0 To target_xml_files.Count - 1

            Dim filesize As Long = 0
            ' rootidx_xml_files_check is read with the same index, so it must have at least as
            ' many items as target_xml_files.
            Dim target_path As String = source_folder_path & "\" & target_xml_files(target_index)
            If Not File.Exists(target_path) Then
                ' A missing file is an error only when its flag is True. Otherwise it is skipped,
                ' and because of Continue For it does not set all_xml_error.
                If rootidx_xml_files_check(target_index) Then
                    ' The message rebuilds the name with an upper-case .XML extension, so "a.xml"
                    ' is reported as "a.XML".
                    Dim xml_filename As String = Path.GetFileNameWithoutExtension(target_path) & ".XML"
                    err_mes = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.F0006), xml_filename)
                    errMesList.Add(err_mes)
                    ret_boolean = False

                    If Not all_xml_error Then
                        Return ret_boolean
                    End If
                End If

                Continue For

            ElseIf Not CMultiYearManager.CheckMultiYearRecordAndEncoding(target_path, err_mes, filesize) Then
                errMesList.Add(err_mes)
                ret_boolean = False
                If Not all_xml_error Then
                    Return ret_boolean
                End If
            End If

            all_xml_error = True
        Next

        Return ret_boolean

    End Function


    ''' <summary>
    ''' チェックフォルダの情報を読み込む
    ''' </summary>
    Private Shared Function Load() As Boolean

        ' The map is replaced before any check, so after a failed load it is empty rather than
        ' Nothing: Checked then gives False for every key and IsAllDisable gives True.
        m_TargetTitleMap = New Dictionary(Of String, CCheckFolderInfo)

        Dim index_xml_filename As String = ""

        ' The real index path is used first; the virtual path is used only when IndexXmlPath is
        ' empty. If neither gives a file name, a warning is shown and the load fails.
        If CDeliveryInfo.IndexXmlPath = "" Then
            index_xml_filename = Path.GetFileName(CDeliveryInfo.VirtualIndexXmlPath)
        Else
            index_xml_filename = Path.GetFileName(CDeliveryInfo.IndexXmlPath)
        End If

        If index_xml_filename = "" Then
            CLog.WriteMessage(CLog.Level.Warning,
                CExternalMessage.Msg(CExternalMessage.MCode.M1000),
                CExternalMessage.Msg(CExternalMessage.MCode.M1001),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error,
                MessageBoxDefaultButton.Button1)
            Return False
        End If

        ' XMLファイルからノードを読み込む
        Try
            CUtility.XmlLoadSafe(m_TargetDom, CFiles.GetFilesDir & "\" & "SELECT_CHECK_FOLDER.XML")
            ' The index_info node is chosen by its target attribute, matched against the
            ' upper-cased index file name, so those attribute values must be upper case.
            Dim xpath As String = String.Format("root_info/index_info[@target='{0}']", index_xml_filename.ToUpper)
            m_TargetNode = m_TargetDom.SelectSingleNode(xpath)

            If m_TargetNode Is Nothing Then
                CLog.WriteMessage(CLog.Level.Warning,
                    CExternalMessage.Msg(CExternalMessage.MCode.M1010),
                    CExternalMessage.Msg(CExternalMessage.MCode.M1011),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button1)
                Return False
            End If

        Catch ex As Exception

            ' A missing or unreadable selection file is logged and the load fails.
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
            Return False
        End Try

        'チェックフォルダー情報を作成する
        'XMLフォルダ情報をカレントにいれる
        Dim env_source_folder_path As String = CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath)
        Dim target As String = GetAttrText(m_TargetNode, "target")
        Dim title As String = GetAttrText(m_TargetNode, "title")
        Dim visible As String = GetAttrText(m_TargetNode, "visible")

        Dim is_checked As Boolean = False
        Dim result_jp_year As String = ""
        Dim target_xml_path As String = env_source_folder_path & "\" & target

        ' The root entry is checked when its target exists as a file directly in the source
        ' folder, and its XmlFile is the target itself.
        is_checked = File.Exists(target_xml_path)

        If is_checked Then
            result_jp_year = CMultiYearManager.GetJpYear(target_xml_path)
        End If

        Dim dirinfo As New CCheckFolderInfo(target, title, is_checked, target, result_jp_year, visible)
        ' The root is registered under its own target, but the walk below starts with an empty
        ' parent key. First-level folders are therefore keyed by their own target alone and are
        ' not looked up under the root's key as their parent.
        RegisterTargetMap(target, dirinfo)

        If m_TargetNode IsNot Nothing Then
            TraverseDirInfo(m_TargetNode.SelectNodes("dir_info"), env_source_folder_path, "", "")
        End If

        ' SetEnable runs after the whole tree is registered, so every entry, the root included,
        ' gets Enable equal to Checked.
        SetEnable()

        Dump("dump_CheckFolder_TargetTitleMap_Init.txt")

        Return True

    End Function


    ''' <summary>
    ''' ディレクトリノードを再帰的にたどり、チェックフォルダマップをノードを元に作成する
    ''' </summary>
    ''' <param name="dir_path">ディレクトリパス</param>
    ''' <param name="parent_jp_year">親フォルダのJPYEAR</param>
    Private Shared Function TraverseDirInfo(dir_info_list As XmlNodeList, dir_path As String, parent_jp_year As String, parent_target As String) As Boolean

        For Each dir_info As XmlNode In dir_info_list

            Dim target As String = GetAttrText(dir_info, "target")
            Dim title As String = GetAttrText(dir_info, "title")
            Dim alt_xml As String = GetAttrText(dir_info, "alt_xml")
            Dim visible As String = GetAttrText(dir_info, "visible")

            Dim target_dir_path As String = dir_path & "\" & target
            Dim is_checked As Boolean = False
            Dim result_jp_year As String = ""
            Dim alt_xml_file As String = ""

            ' A folder is checked when its directory exists under the parent's path. Children of a
            ' missing folder are still walked with that path, so they come out unchecked too.
            is_checked = IO.Directory.Exists(target_dir_path)

            If is_checked Then

                Dim target_xml_path As String = ""

                ' The folder's XML file is alt_xml when given, else the target plus ".XML"; for
                ' example, target "DRAWING" under "ICON" gives "ICON\DRAWING\DRAWING.XML". If that
                ' file is missing, XmlFile is left empty.
                If String.IsNullOrEmpty(alt_xml) Then
                    alt_xml_file = target & ".XML"
                Else
                    alt_xml_file = alt_xml
                End If

                target_xml_path = target_dir_path & "\" & alt_xml_file

                If File.Exists(target_xml_path) Then
                    result_jp_year = CMultiYearManager.GetJpYear(target_xml_path)
                Else
                    alt_xml_file = ""
                End If

            End If

            ' JPYEAR自体が存在しない場合、親のJPYEARを実質的に継承する
            If String.IsNullOrEmpty(result_jp_year) AndAlso Not String.IsNullOrEmpty(parent_jp_year) Then
                ' The inherited value is passed on to the recursive call, so a year found at one
                ' level reaches every descendant that has none of its own.
                result_jp_year = parent_jp_year
            End If

            Dim dirinfo As New CCheckFolderInfo(target, title, is_checked, alt_xml_file, result_jp_year, visible)
            ' The key is the parent's key (parent_target) plus this target. For example, "ICON" and
            ' "DRAWING" give "ICONDRAWING". A repeated key replaces the earlier entry.
            RegisterTargetMap(parent_target & target, dirinfo)

            Dim parent_folder As CCheckFolderInfo = Nothing

            ' The parent is found by its key, upper-cased as RegisterTargetMap stores it.
            If m_TargetTitleMap.TryGetValue(UCase(parent_target), parent_folder) Then
                ' The parent is found here because it was registered before its own recursion
                ' started, so every nested folder is linked to the folder whose dir_info contains
                ' it.
                parent_folder.AddChild(dirinfo)
                dirinfo.Parent = parent_folder
            End If
            ' Only the dir_info children are folders; comments and other nodes are skipped.
            TraverseDirInfo(dir_info.SelectNodes("dir_info"), target_dir_path, result_jp_year, parent_target & target)


        Next

        Return True

    End Function


    ''' <summary>
    ''' タグの属性からテキストを取得する
    ''' </summary>
    ''' <param name="target_node">対象のノード</param>
    ''' <param name="target_str">取得対象</param>
    ''' <returns>目的のテキスト(失敗時””)</returns>
    Private Shared Function GetAttrText(target_node As XmlNode, target_str As String) As String

        Try
            ' A missing attribute gives an empty string. If Attributes is Nothing, accessing it
            ' throws; the error is logged and an empty string is also returned.
            Dim att As XmlAttribute = target_node.Attributes(target_str)

            If att Is Nothing Then
                Return ""
            End If

            Return att.Value

        Catch ex As Exception

            CLog.WriteLine(CLog.Level.Warning, ex.ToString & " target_str=" & target_str)
        End Try

        Return ""

    End Function


    ''' <summary>
    ''' ターゲットマップに登録する
    ''' </summary>
    ''' <param name="target">ターゲット番号</param>
    ''' <param name="check_folder_info">情報</param>
    ''' <returns>True</returns>
    Private Shared Function RegisterTargetMap(target As String, check_folder_info As CCheckFolderInfo) As Boolean

        Try
            ' The indexer adds or overwrites, so a repeated key keeps the last entry instead of
            ' throwing. Keys are upper-cased, so lookups must use upper case.
            m_TargetTitleMap.Item(UCase(target)) = check_folder_info

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        Return True

    End Function


    ''' <summary>
    ''' EnableにCheckedを設定する
    ''' </summary>
    ''' <returns>常に True</returns>
    Private Shared Function SetEnable() As Boolean

        For Each map_key As String In m_TargetTitleMap.Keys
            Dim info As CCheckFolderInfo = m_TargetTitleMap(map_key)
            ' Enable becomes a copy of Checked, so only entries whose folder or file exists are
            ' enabled.
            info.Enable = info.Checked
        Next

        Return True

    End Function


    ''' <summary>
    ''' 全てのチェックフォルダーが Disable となっているか
    ''' </summary>
    ''' <returns>True の場合、全てが Disable</returns>
    Public Shared Function IsAllDisable() As Boolean

        ' An empty map also gives True, since no entry is enabled.
        For Each map_key As String In m_TargetTitleMap.Keys

            If m_TargetTitleMap(map_key).Enable Then

                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' XML作成時と、ビューアーフォルダーカラー判定時にのみ呼ばれる
    ''' 渡されたソースフォルダーの中身が空かどうかかを返す
    ''' </summary>
    ''' <param name="source_dir">中身が空かどうかかを返す</param>
    Public Shared Function IsEmptyFolder(source_dir As String) As Boolean
        ' Only the last path segment is used as the key, as given and not upper-cased. Only
        ' entries whose whole key equals that folder name, such as first-level folders, can match,
        ' since deeper folders have concatenated keys.
        Dim target_dir As String = IO.Path.GetFileName(source_dir)

        Try

            Dim obj As CCheckFolderInfo = Nothing
            If Not m_TargetTitleMap.TryGetValue(target_dir, obj) Then
                Return False
            End If

            'チェックしていなければfalse（パラメーターxmlでenable="True"だが、visible="False"=画面非表示で操作されないために　XMLに書かれていないフォルダー）
            If Not obj.Checked Then
                Return False
            End If

            ' Files are counted in all subfolders, so a folder that holds only empty subfolders
            ' counts as empty. An unknown, unchecked or unreadable folder gives False.
            If IO.Directory.GetFiles(source_dir, "*", SearchOption.AllDirectories).Length = 0 Then
                Return True
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.ToString)
            Return False
        End Try

        Return False

    End Function


    ''' <summary>
    ''' デバッグ用情報ダンプ
    ''' </summary>
    ''' <param name="output_filename">出力対象のファイル名</param>
    ''' <returns>成功時 True</returns>
    Public Shared Function Dump(output_filename As String) As Boolean

        ' When DumpOpen gives Nothing, nothing is written and False is returned. Otherwise each
        ' map entry is written on one line, with the parent's target added when the entry has a
        ' parent.
        Using writer As StreamWriter = CLog.DumpOpen(output_filename, False)

            If writer Is Nothing Then
                Return False 'Dumpオープン失敗
            End If

            For Each map_key As String In m_TargetTitleMap.Keys

                Dim info As CCheckFolderInfo = m_TargetTitleMap(map_key)

                writer.Write("target_key={0} target={1} title={2} checked={3} xml_file={4} jp_year={5} enable={6} visible={7} children_count={8}",
                            map_key, info.Target, info.Title, info.Checked, info.XmlFile, info.JpYear, info.Enable, info.Visible, info.Children.Count)
                If info.Parent IsNot Nothing Then
                    writer.Write(" parent.target=" & info.Parent.Target)
                End If

                writer.WriteLine()

                info = Nothing
            Next

        End Using

        Return True

    End Function

End Class
