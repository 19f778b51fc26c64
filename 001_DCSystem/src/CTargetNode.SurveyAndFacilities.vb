' Checks survey deliverables and the facility-location fields of a node. Each public Check routine
' reads the tag names configured for the current check from m_CurrentCheckFunc.ArgTagNameList and
' resolves them to nodes with GetRefNodeList. It reports problems only by adding CErrNodeMsg
' entries to the CErrFileInfo it is given; exceptions are logged, and the routine still returns
' True. The survey folder and grade checks read CSV rule files (Shift_JIS, with blank and "//"
' lines skipped) from the survey property directory. Option Compare Text makes the = and <> string
' comparisons and Select Case ignore case.
Option Compare Text
Imports System.Text.RegularExpressions
Imports DorviRel

Partial Public Class CTargetNode
    Implements ICloneable

#Region "Enum"
    ''' <summary>
    ''' The codes IsFacilityCode accepts are exactly the members of this enum, so adding a member
    ''' widens what CheckFacilityCode lets through. Harbor codes use 51xx, coast 52xx, airport 53xx,
    ''' and infrastructure the 1xx to 6xx ranges, plus 9999.
    ''' </summary>
    Public Enum FacilityCode
        HARBOR_BODY_OF_WATER = 5101 '水域
        HARBOR_OUTER_REGION = 5102 '外郭施設等
        HARBOR_MOORING = 5103      '係留施設
        HARBOR_TRAFFIC = 5104      '臨港交通施設
        HARBOR_NAVIGATION_ASSISTANCE = 5105 '航行補助施設
        HARBOR_HANDLING = 5106  '荷役機械
        HARBOR_PASSENGER = 5107 '旅客施設
        HARBOR_STORAGE = 5108   '保管施設
        HARBOR_SHIP_SERVICE = 5109 '船舶役務用施設
        HARBOR_POLLUTION_PREVENTION = 5110 '汚染防止・防災施設
        HARBOR_WASTE_TREATMENT = 5111 '輸入廃棄物処理施設
        HARBOR_ENVIRONMENTAL_ARRANGEMENT = 5112 '緑地環境整備施設
        HARBOR_WELFARE = 5113 '福利厚生施設
        HARBOR_MANAGEMENT = 5114 '管理施設
        COAST = 5201 '海岸
        COAST_OTHER = 5299 '海岸(その他)
        AIRPORT_SITE = 5301           '用地帯
        AIRPORT_BASIC = 5302          '基本施設
        AIRPORT_INCIDENTAL = 5303     '添加施設
        AIRPORT_CAMPUS_ROAD = 5304    '構内道路
        AIRPORT_UNDERGROUND_STRUCTURE = 5305 '地下構造物
        AIRPORT_LIFE_LINE = 5306      '供給処理施設
        AIRPORT_APPROACH_LIGHT_BRIDGE = 5307 '進入灯橋
        AIRPORT_PARKING_LOT = 5308    '駐車場
        AIRPORT_WEATHER = 5309        '気象観測所建屋
        AIRPORT_OTHER = 5310          '空港:その他
        INFRA_BRIDGE = 101                               'インフラ道路:橋
        INFRA_PEDESTRIAN_OVERPASS = 102                  'インフラ道路:横断歩道橋
        INFRA_TUNNEL = 103                               'インフラ道路:トンネル
        INFRA_SHED = 104                                 'インフラ道路:シェッド
        INFRA_LARGE_CULVERT = 105                        'インフラ道路:大型カルバート
        INFRA_GATE_TYPE_SIGNS = 106                      'インフラ道路:門型標識
        INFRA_OTHERS_ROAD_FIELD = 199                    'インフラ道路:その他
        INFRA_DAM = 201                                  'インフラ河川:ダム
        INFRA_SABO = 202                                 'インフラ河川:砂防関係施設
        INFRA_DISASTER_RECOVERY = 203                    'インフラ河川:地すべり関係施設
        INFRA_EMBANKMENT = 204                           'インフラ河川:堤防
        INFRA_FLOODGATE = 205                            'インフラ河川:水門
        INFRA_RIVER = 206                                'インフラ河川:海岸
        INFRA_SLUICE_PIPE = 207                          'インフラ河川:樋管
        INFRA_RIVER_STRUCTURE = 208                      'インフラ河川:河川構造物
        INFRA_OTHERS_RIVER_FIELD = 299                   'インフラ河川:その他
        INFRA_DIRECTLY_CONTROLLED_SABO_FACILITIES = 501  'インフラ砂防:直轄砂防設備
        INFRA_OTHERS_SABO = 599                          'インフラ砂防:その他
        INFRA_CITY_PARK = 601                            'インフラ都市:都市公園
        INFRA_OTHERS_PARK = 699                          'インフラ都市:その他
        INFRA_OTHERS = 9999
    End Enum

    Public Enum ExternalCodeType
        CORINS = 0
        TECRIS = 1
    End Enum
#End Region

#Region "構造成果物特有チェック"
    ''' <summary>
    ''' Discards the result of the main routine and logs any exception it throws, including the
    ''' missing-property-directory one. Callers therefore always get True and learn about problems
    ''' only from messages added to err_file_info.
    ''' </summary>
    Public Function CheckSurveyFoldername(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            CheckSurveyFoldernameMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Runs in order: it looks up the first referenced node's value in CHK_KUBUN_MAP.csv, requires
    ''' the first path segment to be SURVEY, then checks the optional fourth segment against the
    ''' patterns that CHK_SUBFOLDER.csv lists for segments two and three. The early False returns
    ''' that come before the segment checks add no message.
    ''' </summary>
    Private Function CheckSurveyFoldernameMain(ByVal err_file_info As CErrFileInfo) As Boolean
        '測量成果のチェックが選択されていない場合はチェックしない
        If Not CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.SURVEY) Then
            Return True
        End If

        ' Only the first node found for the first argument tag is used. Its value is the key into
        ' the division map.
        Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
        Dim propDir As String = CFiles.GetSurveyDir()
        If propDir Is Nothing Then
            'プロパティファイル取得エラーの場合
            Throw New NullReferenceException("測量成果電子納品要領のプロパティファイルが取得できませんでした。")
        End If

        '区分マップの読み込み
        Dim kubunDic As New Dictionary(Of String, String)
        Dim kubunKey As String
        Dim folders As String()
        Dim subFolderList As CGroupList(Of String, String)
        Dim subFolderKey As String
        Try
            ' Column 0 is the key and column 1 the value. A repeated key or a line without a comma
            ' throws, which ends the read; entries already added stay in the map and the check
            ' goes on with them.
            Using sr As New IO.StreamReader(propDir & "\CHK_KUBUN_MAP.csv", System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim line As String = sr.ReadLine()
                    If line <> "" AndAlso Not line.StartsWith("//") Then
                        Dim targList As String() = line.Split(","c)
                        kubunDic.Add(targList(0), targList(1))
                    End If
                End While
            End Using
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        kubunKey = ""
        Try
            ' If there is no referenced node or its value is not in the map, an exception is
            ' raised and logged here. The check then stops without a message to err_file_info.
            kubunKey = kubunDic(chkRefNodeList(0).Value)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
            Return False
        End Try

        ' A key that maps to an empty value also stops the check silently.
        If kubunKey = "" Then
            CLog.WriteLine(CLog.Level.Error, "kubun_key=" & kubunKey)
            Return False
        End If

        'フォルダ階層を分解
        folders = m_Value.Split("/"c)
        ' Under Option Compare Text, "survey" or "Survey" also passes this test.
        If folders(0) <> "SURVEY" Then
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_SURVEYフォルダではない), m_Name), Me))
            Return False
        End If

        'サブフォルダ定義の読み込み
        subFolderList = New CGroupList(Of String, String)
        Try
            ' Each row appends its column-2 pattern to the list kept under the key formed by
            ' joining columns 0 and 1 with no separator, so one group can hold several patterns.
            Using sr As New IO.StreamReader(propDir & "\CHK_SUBFOLDER.csv", System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim line As String = sr.ReadLine()
                    If line <> "" AndAlso Not line.StartsWith("//") Then
                        Dim targList As String() = line.Split(","c)
                        subFolderList.Item(targList(0) & targList(1)).Add(targList(2))
                    End If
                End While
            End Using
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        ' This line is outside the Try below. A path with fewer than three segments raises
        ' IndexOutOfRange here, which reaches the public wrapper and is only logged.
        subFolderKey = folders(1) & folders(2)
        Try
            Dim patternList As List(Of String) = subFolderList.Item(subFolderKey)
            ' Patterns are tried in file order, and the first one that accepts the path ends the
            ' check. "^$" marks that no subfolder is allowed, and it passes only when the path has
            ' at most three segments; otherwise the fourth segment is matched with
            ' CUtility.IsMatch.
            For Each pattern As String In patternList
                If pattern <> "" Then
                    'サブフォルダ無しが許可されている場合
                    If pattern = "^$" AndAlso folders.Length <= 3 Then
                        Return True
                    End If
                    If folders.Length > 3 AndAlso CUtility.IsMatch(folders(3), pattern) Then
                        Return True
                    End If
                End If
            Next

            ' When nothing matched, the subfolder message is added only if a fourth segment
            ' exists, and the folder-structure message is always added. For example, "SURVEY/A/B"
            ' with no "^$" for group "AB" gets only the structure error.
            If folders.Length >= 4 Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_サブフォルダが対応していない), folders(1), folders(2), folders(3)), Me))
            End If
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_フォルダ構成が不正), m_Name), Me))
            Return False
        Catch ex As Exception
            ' Any exception in the pattern block is logged and falls through to the final Return
            ' True.
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Same wrapper pattern as CheckSurveyFoldername: exceptions are logged and the result is
    ''' always True.
    ''' </summary>
    Public Function CheckSurveyToukyuu(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            CheckSurveyToukyuuMain(err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Takes three argument tags: the field naming the survey division, the survey client value,
    ''' and the base value. It warns when the client value is not listed for the division in
    ''' CHK_TOUKYUU.csv.
    ''' </summary>
    Private Function CheckSurveyToukyuuMain(ByVal err_file_info As CErrFileInfo) As Boolean
        Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim surveyKey As String = m_CurrentCheckFunc.ArgTagNameList(1)
        Dim kibanKey As String = m_CurrentCheckFunc.ArgTagNameList(2)
        Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
        Dim surveyNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(surveyKey)
        Dim kibanNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(kibanKey)

        'サーベイ発注者が存在しない場合
        If surveyNodeList.Count = 0 OrElse surveyNodeList(0).Value = "" Then
            '基板空白の場合のみ、チェックを行う
            If kibanNodeList.Count = 0 OrElse kibanNodeList(0).Value = "" Then
                'サーベイ発注者ノード位置にエラーを出す
                If surveyNodeList.Count = 0 Then
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.WRN_以降省略可能になります), Me))
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.WRN_以降省略可能になります), surveyNodeList(0)))
                End If

                Return True
            End If
        End If

        '基盤で"99"の場合は「その他」なのでチェックを行わない
        If (surveyNodeList.Count > 0 AndAlso surveyNodeList(0).Value = "99") _
            Or (kibanNodeList.Count > 0 AndAlso kibanNodeList(0).Value = "99") Then
            Return True
        End If

        'サーベイ部門値を元に部門ファイル名を決定
        Dim chkFileName As String = ""
        Dim chkBunyaName As String = ""
        If chkRefNodeList.Count > 0 Then
            chkBunyaName = chkRefNodeList(0).Value
        End If
        ' Only these two division names select a file prefix, and other names end the check. Under
        ' Option Compare Text these cases match without regard to case.
        Select Case chkBunyaName
            Case "基準点測量"
                chkFileName = "KITEN"
            Case "水準測量"
                chkFileName = "SUIJUN"
            Case Else
                'まだ対応してない部門の場合はチェックしない
                Return True
        End Select

        '部門ファイル名でファイルを読み込む
        Const COL_INDEX_SURVEY_CODE As Integer = 2
        Const COL_INDEX_BUNYA_NAME As Integer = 1
        Dim chkDic As New Dictionary(Of String, String)
        Dim propDir As String = CFiles.GetSurveyDir()
        ' This is reached only after the early returns above, so a missing property directory
        ' matters only for the two supported divisions.
        If propDir Is Nothing Then
            'プロパティファイル取得エラーの場合
            Throw New NullReferenceException("測量成果電子納品要領のプロパティファイルが取得できませんでした。")
        End If
        ' A line is kept when its text begins with the prefix, so the prefix is matched against
        ' the start of the line rather than compared with the whole first column. A repeated
        ' client value throws, which ends the read with the entries gathered so far.
        Try
            'ファイル名はCHK_TOUKYUU.csv固定
            'CSVファイルのフォーマット: 部門ファイル名, 部門名称, サーベイ発注者値
            Using sr As New IO.StreamReader(propDir & "\CHK_TOUKYUU.csv", System.Text.Encoding.GetEncoding("shift_jis"))
                While sr.Peek() > -1
                    Dim line As String = sr.ReadLine()
                    If line = "" OrElse line.StartsWith("//") Then
                        'Skip
                    ElseIf line.StartsWith(chkFileName) Then
                        '部門ファイル名で始まっている行のみ対象
                        Dim targList As String() = line.Split(","c)
                        chkDic.Add(targList(COL_INDEX_SURVEY_CODE), targList(COL_INDEX_BUNYA_NAME))
                    End If
                End While
            End Using
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        'CHK_TOUKYUU.csvデータは、キーに「サーベイ発注者値」をもつ辞書オブジェクト
        Dim surveyValue As String = ""
        If surveyNodeList.Count > 0 Then
            surveyValue = surveyNodeList(0).Value
        End If
        ' The Dictionary uses its default case-sensitive comparer, so Option Compare Text does not
        ' apply to this lookup.
        If Not chkDic.ContainsKey(surveyValue) Then
            '該当サーベイ発注者値が存在しない場合エラー(警告)
            Dim errNode As CTargetNode = Me
            If surveyNodeList.Count > 0 Then
                errNode = surveyNodeList(0)
            End If
            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.WRN_要領に登録されていない可能性があります),
                                                                   surveyValue, chkBunyaName), errNode))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks at the children of the first node for each of the two argument tags. Either side
    ''' counts as present if any child's Value is not Nothing; an empty string is not Nothing, so an
    ''' empty child also counts. The error is raised only when both sides are present. An empty node
    ''' list leaves that side's flag False.
    ''' </summary>
    Public Function CheckLLorPCC(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0) 'サーベイ施設コード
            Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
            Dim PCCKey As String = m_CurrentCheckFunc.ArgTagNameList(1) 'Survey/工事画面/PCC工種分類b
            Dim PCCNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(PCCKey)
            Dim LorPCC_exists As Boolean = False
            Dim PCC_exists As Boolean = False
            If chkRefNodeList.Count <> 0 Then '値リストが存在しない場合実施しない
                Dim LorPCC_targNode As CTargetNode = chkRefNodeList(0)
                '値リストの中に１つでも値があればTrue
                For Each ccd As CTargetNode In LorPCC_targNode.Children
                    If Not IsNothing(ccd.Value) Then
                        'ひとつでも存在したらTrue
                        LorPCC_exists = True
                        Exit For
                    End If
                Next
            End If
            If PCCNodeList.Count <> 0 Then
                Dim PCC_targNode As CTargetNode = PCCNodeList(0)
                For Each ccd As CTargetNode In PCC_targNode.Children
                    If Not IsNothing(ccd.Value) Then
                        'ひとつでも存在したらTrue
                        PCC_exists = True
                        Exit For
                    End If
                Next
            End If

            '両方に値が存在する場合エラー
            If LorPCC_exists And PCC_exists Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_工種分類が空である)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Checks this node's own value. "0" is accepted; anything else must parse as an Integer equal
    ''' to a FacilityCode member. "5103" and "05103" pass, while "5115" and "abc" fail. A Nothing
    ''' value compares equal to "" under VB rules, so it also gets the error.
    ''' </summary>
    Public Function CheckFacilityCode(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")

        Try
            Dim value As String = m_Value
            If value <> "0" AndAlso IsFacilityCode(value) = False Then
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_施設コードが設定されていない)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    '[Inner]
    Private Function IsFacilityCode(ByVal code As String) As Boolean
        Dim ret As Boolean = False
        Try
            Dim intValue As Integer
            If Integer.TryParse(code, intValue) Then
                For Each ec As Integer In [Enum].GetValues(GetType(FacilityCode))
                    If intValue = ec Then
                        ret = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Uses the first referenced node; an empty list throws IndexOutOfRange, which is logged with
    ''' no message. Accepted forms are an optional minus plus seven digits, the literal 99999999, a
    ''' minus plus three digits, or four unsigned digits. "1234567" passes, "12345" fails, and an
    ''' empty string is not Nothing, so it is tested and fails. The error is attached to this node,
    ''' not the referenced one.
    ''' </summary>
    Public Function CheckLL(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0) '工事緯度
            Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
            Dim LL_value As String = chkRefNodeList(0).Value 'ノードの内部値
            If Not IsNothing(LL_value) Then
                Dim lat As String = "^(-?[0-9]{7}|99999999|-[0-9]{3}|[0-9]{4})$"
                Dim latRegEx As Regex = New Regex(lat)
                Dim latResult As Boolean = latRegEx.IsMatch(LL_value)

                If latResult = False Then err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_不正な文字が含まれている)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Accepts "0" to "19" and "01" to "09". "00", "20" and "-1" fail. An empty list of referenced
    ''' nodes is only logged.
    ''' </summary>
    Public Function CheckPCCNum(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0) 'PCC測点番号
            Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
            Dim PCCNum_value As String = chkRefNodeList(0).Value 'ノードの内部値
            If Not IsNothing(PCCNum_value) Then
                Dim Num As String = "^([0-9]|0[1-9]|1[0-9])$"
                Dim NumRegEx As Regex = New Regex(Num)
                Dim NumResult As Boolean = NumRegEx.IsMatch(PCCNum_value)

                If NumResult = False Then err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_測点番号の形式が不正)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Accepts a minus followed by 1 to 10 characters from digits and '.', or 1 to 11 such
    ''' characters with no sign. The number and position of dots is not limited, so "1.2.3" passes
    ''' and "12345678901.5" fails on length.
    ''' </summary>
    Public Function CheckPCCXY(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0) '追加距離標
            Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
            Dim PCCXY_value As String = chkRefNodeList(0).Value 'ノードの内部値
            If Not IsNothing(PCCXY_value) Then
                Dim addkp As String = "^(-[0-9.]{1,10}|[0-9.]{1,11})$"
                Dim addkpRegEx As Regex = New Regex(addkp)
                Dim addkpResult As Boolean = addkpRegEx.IsMatch(PCCXY_value)

                If addkpResult = False Then err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_追加距離標の形式が不正)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True

    End Function

    ''' <summary>
    ''' The first referenced node's value must be exactly "00", "01", "02" or "99". Anything else,
    ''' including an empty string, adds the identifier error on this node.
    ''' </summary>
    Public Function CheckFacilityGeodeticSystem(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Trace, "start")
        Try
            Dim checkKey As String = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim chkRefNodeList As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(checkKey)
            Dim ChkVal_degree As String = chkRefNodeList(0).Value
            If Not IsNothing(ChkVal_degree) Then
                Dim degree As String = "^(00|01|02|99)$"
                Dim degreeRegEx As Regex = New Regex(degree)
                Dim degreeResult As Boolean = degreeRegEx.IsMatch(ChkVal_degree)

                If degreeResult = False Then err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.ERR_地理系識別子が不正)), Me))
            End If

        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Error, ex.Message)
        End Try
        CLog.WriteLine(CLog.Level.Trace, "finish")
        Return True
    End Function

#End Region

#Region "共通チェック"
    ''' <summary>
    ''' 内部設計書:PDFファイルのしおり番号の体系が正しいこと（事務連絡1の2）
    ''' </summary>
    Private Delegate Function CheckDocBookmark() As Integer
    ''' <summary>
    ''' 内部設計書:PDFファイルのページの体系が正しいこと（事務連絡1の3）
    ''' </summary>
    Private Delegate Function CheckPageThumbnail() As Integer
    ''' <summary>
    ''' 内部設計書:「PDF文字チェック」の後処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Sub EndPDFCheck()
    ''' <summary>
    ''' 内部設計書:「PDF文字チェック」の前処理を行う
    ''' </summary>    
    Private Delegate Function StartPDFCheck(ByVal flPath As String) As Integer
#End Region

End Class
