' Represents one node of a parsed target XML document (name, trimmed value, line numbers, XPath,
' parent and children) and checks its value against a rule XML document. CheckRules finds the rule
' element at the node's XPath and applies attribute-driven checks, each group gated by
' CCheckItemManager.SelectedMap, adding findings to a CErrFileInfo. A SpecialCheck attribute holds
' "@@"-separated function specs: SpecialCheck parses each into m_CurrentCheckFunc and then calls
' the public method of that name by late binding, so those check methods read their arguments from
' that shared field. Option Compare Text makes every = and <> string comparison in this class
' case-insensitive.
Option Compare Text

Imports DorviRel

Partial Public Class CTargetNode
    Implements ICloneable

    Private m_Name As String
    Private m_HasTextNode As Boolean
    Private m_Value As String
    Private m_ElementLineNumber As Integer
    Private m_TextLineNumber As Integer
    ''' <summary>
    ''' Starts True; CheckRules sets it False when a value marked Required is empty.
    ''' </summary>
    Private m_IsTextError As Boolean = True
    Private m_Parent As CTargetNode
    Private m_Children As New List(Of CTargetNode)
    Private m_XPath As String
    Private m_UpperXpath As String
    Private m_Depth As Integer
    Private m_NodeIndex As Integer
    Private m_ListNumber As Integer
    ''' <summary>
    ''' Attribute nodes are kept apart from element children; the property is read-only, so DeepCopy
    ''' replaces the list through this field.
    ''' </summary>
    Private m_AttrChildren As New List(Of CTargetNode)
    Private m_TargetNodeManager As CTargetNodeManager
    Private m_JpYear As String
    ''' <summary>
    ''' Collects each parsed special-check function whose late-bound call returned without throwing.
    ''' </summary>
    Private m_CheckFuncList As New List(Of CCheckFuncInfo)
    ''' <summary>
    ''' State shared between SpecialCheck and the methods it dispatches: it is assigned just before
    ''' each CallByName, and CheckDateFormat, CheckICONBIMCIM, CheckBlank and the CORINS/TECRIS
    ''' checks read their arguments from it. It is Nothing until SpecialCheck runs.
    ''' </summary>
    Private m_CurrentCheckFunc As CCheckFuncInfo = Nothing

    ''' <summary>
    ''' Declare Auto lets the runtime choose the ANSI or Unicode entry point; GetProcAddress below
    ''' is declared Ansi because export names are looked up as ANSI strings.
    ''' </summary>
    Private Declare Auto Function LoadLibrary Lib "kernel32" (ByVal lpFileName As String) As IntPtr
    Private Declare Auto Function FreeLibrary Lib "kernel32" (ByVal hModule As IntPtr) As Boolean
    Private Declare Ansi Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr

    Public Property Name As String
        Set(value As String)
            m_Name = value
        End Set
        Get
            Return m_Name
        End Get
    End Property

    Public Property HasTextNode As Boolean
        Set(value As Boolean)
            m_HasTextNode = value
        End Set
        Get
            Return m_HasTextNode
        End Get
    End Property

    Public Property Value As String
        Set(value As String)
            ' Values are stored trimmed, so a whitespace-only value becomes "" and counts as empty
            ' in the Required and blank checks. Trim is called on the argument, so it must not be
            ' Nothing.
            m_Value = value.Trim()
        End Set
        Get
            Return m_Value
        End Get
    End Property

    Public Property ElementLineNumber As Integer
        Set(value As Integer)
            m_ElementLineNumber = value
        End Set
        Get
            Return m_ElementLineNumber
        End Get
    End Property

    Public Property TextLineNumber As Integer
        Set(value As Integer)
            m_TextLineNumber = value
        End Set
        Get
            Return m_TextLineNumber
        End Get
    End Property

    Public Property IsTextError As Boolean
        Set(value As Boolean)
            m_IsTextError = value
        End Set
        Get
            Return m_IsTextError
        End Get
    End Property

    Public Property Parent As CTargetNode
        Set(value As CTargetNode)
            m_Parent = value
        End Set
        Get
            Return m_Parent
        End Get
    End Property

    Public Property Children As List(Of CTargetNode)
        Set(value As List(Of CTargetNode))
            m_Children = value
        End Set
        Get
            Return m_Children
        End Get
    End Property

    Public Property XPath As String
        Set(value As String)
            m_XPath = value
        End Set
        Get
            Return m_XPath
        End Get
    End Property

    Public Property UpperXpath As String
        Set(value As String)
            m_UpperXpath = value
        End Set
        Get
            Return m_UpperXpath
        End Get
    End Property

    Public Property Depth As Integer
        Set(value As Integer)
            m_Depth = value
        End Set
        Get
            Return m_Depth
        End Get
    End Property

    Public Property NodeIndex As Integer
        Set(value As Integer)
            m_NodeIndex = value
        End Set
        Get
            Return m_NodeIndex
        End Get
    End Property

    Public Property ListNumber As Integer
        Set(value As Integer)
            m_ListNumber = value
        End Set
        Get
            Return m_ListNumber
        End Get
    End Property

    Public ReadOnly Property AttrChildren As List(Of CTargetNode)
        Get
            Return m_AttrChildren
        End Get
    End Property

    Public Property TargetNodeManager As CTargetNodeManager
        Set(value As CTargetNodeManager)
            m_TargetNodeManager = value
        End Set
        Get
            Return m_TargetNodeManager
        End Get
    End Property

    Public Property JpYear As String
        Set(value As String)
            m_JpYear = value
        End Set
        Get
            Return m_JpYear
        End Get
    End Property

    Public Property CurrentCheckFunc As CCheckFuncInfo
        Set(value As CCheckFuncInfo)
            m_CurrentCheckFunc = value
        End Set
        Get
            Return m_CurrentCheckFunc
        End Get
    End Property

#Region "チェック指示・送信フォルダ構成作成指示書用"

    ''' <summary>
    ''' Returns True on every path that returns; all findings go only into err_file_info. The checks
    ''' run in a fixed order: special checks, required/empty, character classes, byte length, fixed
    ''' string, referenced file.
    ''' </summary>
    Public Function CheckRules(ByVal rule_dom As Xml.XmlDocument, ByVal err_file_info As CErrFileInfo) As Boolean

        ' An unnamed node has no rule to look up.
        If m_Name = "" Then
            Return True
        End If

        ' The rule document is queried with the target node's own XPath, so rules mirror the
        ' target structure. A node without a matching rule element gets no checks.
        Dim rule_node As Xml.XmlNode = rule_dom.SelectSingleNode(m_XPath)
        If rule_node Is Nothing Then
            Return True
        End If

        Dim attr As Xml.XmlAttribute = Nothing
        ' Special checks run before the other checks and whatever items are selected. The Boolean
        ' they return is not used here.
        attr = rule_node.Attributes("SpecialCheck")
        If attr IsNot Nothing Then
            SpecialCheck(rule_node, attr.Value, err_file_info)
        End If

        ' This block runs only when the NotInput item is selected. Required="TRUE" with an empty
        ' value reports E0189 and goes on checking. Without Required, an empty value ends all
        ' checks. When NotInput is not selected, empty values fall through to the later checks.
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.NotInput) Then
            attr = rule_node.Attributes("Required")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "TRUE" Then
                If m_Value = "" Then
                    IsTextError = False
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.E0189), {Me}))
                End If
            Else
                If m_Value = "" Then
                    Return True
                End If
            End If
        End If

        ' 禁止文字列の有無判定
        Dim char_type_info As CCharTypeInfo = New CCharTypeInfo()
        If Not char_type_info.Scanner(m_Value) Then
            CLog.WriteLine(CLog.Level.Warning, "m_Value:" & m_Value)
        End If

        ' For Arrow2Byte, Arrow1Byte, ArrowUpper, ArrowLower and ArrowNumber, the value FALSE
        ' forbids that character class. IsProhibitChars has the opposite sense: TRUE turns the
        ' check on. Each message is formatted with the offending characters the scanner collected.
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.AllowChar) Then
            ' 全角文字
            attr = rule_node.Attributes("Arrow2Byte")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "FALSE" Then
                If char_type_info.HasTwoByteChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0020), char_type_info.Get2ByteChars()), {Me}))
                End If
            End If

            ' 半角文字
            attr = rule_node.Attributes("Arrow1Byte")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "FALSE" Then
                If char_type_info.HasOneByteChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0018), char_type_info.Get1ByteChars()), {Me}))
                End If
            End If

            ' 半角大文字
            attr = rule_node.Attributes("ArrowUpper")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "FALSE" Then
                If char_type_info.HasUpperChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0016), char_type_info.GetUpperChars()), {Me}))
                End If
            End If

            ' 半角小文字
            attr = rule_node.Attributes("ArrowLower")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "FALSE" Then
                If char_type_info.HasLowerChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0014), char_type_info.GetLowerChars()), {Me}))
                End If

            End If

            ' 半角数字
            attr = rule_node.Attributes("ArrowNumber")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "FALSE" Then
                If char_type_info.HasNumberChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0012), char_type_info.GetNumberChars()), {Me}))
                End If
            End If

            ' 禁止文字
            attr = rule_node.Attributes("IsProhibitChars")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "TRUE" Then
                If char_type_info.HasProhibitChar Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0036), char_type_info.GetProhibitChars()), {Me}))
                End If
            End If
        End If

        ' バイト数チェック
        attr = rule_node.Attributes("ByteLength")
        ' A non-numeric or negative ByteLength skips the length check. The limit is compared with
        ' the scanner's byte count of the value.
        If attr IsNot Nothing Then
            Dim exact_length As Integer = -1
            If Integer.TryParse(attr.InnerText, exact_length) Then
                If exact_length >= 0 Then
                    Dim attr_is_just_length As Xml.XmlAttribute = rule_node.Attributes("IsJustLength")
                    Dim byte_length As Integer = char_type_info.GetByteLength()
                    Dim char_length As Integer = 0

                    ' char_length is only the number shown in the message. When two-byte
                    ' characters are forbidden, the byte limit equals the character limit;
                    ' otherwise it is halved with integer division. For example, ByteLength=21
                    ' with two-byte characters allowed shows 10.
                    Dim two_byte_attr As Xml.XmlAttribute = rule_node.Attributes("Arrow2Byte")
                    If two_byte_attr IsNot Nothing AndAlso UCase(two_byte_attr.InnerText) = "FALSE" Then
                        char_length = exact_length
                    Else
                        char_length = exact_length \ 2
                    End If

                    ' IsJustLength="TRUE" demands an exact byte count (E0228). Otherwise the count
                    ' is an upper bound (E0032). For example, ByteLength=20 and a 22-byte value
                    ' gives E0032 under the upper bound and E0228 under the exact rule.
                    If attr_is_just_length IsNot Nothing AndAlso UCase(attr_is_just_length.InnerText) = "TRUE" Then
                        If byte_length <> exact_length Then
                            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0228), char_length), {Me}))
                        End If
                    Else
                        If byte_length > exact_length Then
                            err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0032), char_length), {Me}))
                        End If
                    End If
                End If
            End If
        End If

        ' The fixed-string check runs when NotInput is selected or the value is non-empty, so an
        ' empty value is compared against FixStr only in the first case.
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.NotInput) OrElse Value <> "" Then
            ' 規定文字列チェック
            attr = rule_node.Attributes("FixStr")
            If attr IsNot Nothing Then
                Dim is_regex_attr As Xml.XmlAttribute = rule_node.Attributes("IsRegex")
                ' Without IsRegex the value must equal FixStr, and Option Compare Text makes this
                ' case-insensitive: "abc" passes FixStr="ABC". With IsRegex, the check runs only
                ' when IsRegex is TRUE and FixStrErrMsg exists. FixStrErrMsg holds the message key
                ' passed to CExternalMessage.Msg.
                If is_regex_attr Is Nothing Then
                    If m_Value <> attr.InnerText Then
                        err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0208), attr.InnerText), {Me}))
                    End If
                Else
                    Dim special_attr As Xml.XmlAttribute = rule_node.Attributes("FixStrErrMsg")
                    If special_attr IsNot Nothing AndAlso UCase(is_regex_attr.InnerText) = "TRUE" Then
                        ' In VB, comparing a string with Nothing treats Nothing as "", so an empty
                        ' value never fails the pattern.
                        If Not CUtility.IsMatch(m_Value, attr.InnerText) AndAlso m_Value <> Nothing Then
                            err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(special_attr.InnerText), {Me}))
                        End If
                    End If
                End If
            End If
        End If

        ' ExistFile="TRUE" treats the value as a file name relative to the target XML's folder.
        ' The message shows that folder relative to CEnv.FinalSourceFolderPath with forward
        ' slashes. For example, a target in FinalSourceFolderPath\A\B with value "x.pdf" tests
        ' ...\A\B\x.pdf and reports "A/B" and "x.pdf".
        If CCheckItemManager.SelectedMap(CCheckItemManager.ItemKind.RefFileCheck) Then
            ' ファイル存在チェック
            attr = rule_node.Attributes("ExistFile")
            If attr IsNot Nothing AndAlso UCase(attr.InnerText) = "TRUE" Then
                Dim parent_path As String = IO.Path.GetDirectoryName(TargetNodeManager.TargetXmlFilename)
                Dim parent_folder_relative As String = parent_path.Replace(CEnv.FinalSourceFolderPath & "\", "")
                If IO.File.Exists(parent_path & "\" & m_Value) Then
                Else
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0073), parent_folder_relative.Replace("\", "/"), m_Value), {Me}))
                End If
            End If
        End If

        Return True
    End Function
#End Region

#Region "工事情報登録・検査添付ファイル仕様書用"

    ''' <summary>
    ''' Splits the attribute on "@@", so a value made of two specs joined by "@@" yields two
    ''' dispatches, in order. A spec that fails to parse is logged and skipped. Every other spec
    ''' becomes m_CurrentCheckFunc before its call, because the target method reads its arguments
    ''' from that field. no_arg_parse is passed through to ParseSignature.
    ''' </summary>
    Public Function SpecialCheck(ByVal rule_node As Xml.XmlNode, ByVal special_check_value As String, ByVal err_file_info As CErrFileInfo,
                                 Optional no_arg_parse As Boolean = False) As Boolean

        Dim SEPARATOR As String = "@@"

        Dim func_parts As String() = Split(special_check_value, SEPARATOR)
        Dim check_func As String
        For Each check_func In func_parts
            m_CurrentCheckFunc = New CCheckFuncInfo(check_func)
            If Not m_CurrentCheckFunc.ParseSignature(TargetNodeManager, NodeIndex, Name, no_arg_parse) Then
                CLog.WriteLine(CLog.Level.Warning, "check_func=" & check_func)
                Continue For
            End If

            m_CurrentCheckFunc.GetArgTagNameCount()

            CLog.WriteLine(CLog.Level.Normal, "m_CurrentCheckFunc.Name=" & m_CurrentCheckFunc.Name)

            Try
                ' Late binding calls the public method of this class whose name the spec gives,
                ' with err_file_info as its only argument. A dispatch target must therefore be a
                ' public method taking one CErrFileInfo. Its return value is discarded.
                CallByName(Me, m_CurrentCheckFunc.Name, CallType.Method, err_file_info)
                m_CheckFuncList.Add(m_CurrentCheckFunc)
            Catch ex As CApplyBasisException
                Throw
            Catch ex As Exception
                CLog.WriteLine(CLog.Level.Warning, ex.Message)
                Return False
            End Try
        Next

        Return True
    End Function

#End Region

#Region "汎用処理"

    ''' <summary>
    ''' MemberwiseClone copies field values only, so the copy shares the Children, AttrChildren and
    ''' check-function lists and the Parent with the original.
    ''' </summary>
    Public Function ShallowCopy() As CTargetNode
        Return DirectCast(MemberwiseClone(), CTargetNode)
    End Function

    Public Function DeepCopy() As CTargetNode

        Dim item_cp As CTargetNode = DirectCast(Clone(), CTargetNode)
        If Parent IsNot Nothing Then
            ' The copy's parent is only a shallow clone of the parent. Its Children list is still
            ' the parent's original list, which holds the original node, not item_cp.
            item_cp.Parent = DirectCast(Parent.Clone(), CTargetNode)
        End If
        ' Clone shares the lists, so the copy gets new lists of the same children.
        If Children IsNot Nothing Then
            item_cp.Children = New List(Of CTargetNode)(Children)
        End If
        If AttrChildren IsNot Nothing Then
            item_cp.m_AttrChildren = New List(Of CTargetNode)(AttrChildren)
        End If
        Return item_cp
    End Function

    ''' <summary>
    ''' The first node of a reference list, or this node when the list is empty, so that a message
    ''' on a missing item is shown on the node being checked.
    ''' </summary>
    Private Function FirstNodeOrMe(node_list As List(Of CTargetNode)) As CTargetNode
        If node_list.Count > 0 Then
            Return node_list(0)
        End If
        Return Me
    End Function

    ''' <summary>
    ''' Same shallow copy as ShallowCopy, but returned as Object to satisfy ICloneable.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' メソッド内部で浅いコピーを作成して返します
        Return MemberwiseClone()
    End Function


#End Region

    ''' <summary>
    ''' Writes one line per call, with the parent's name appended when a parent is set. Returns
    ''' False only when no writer is given.
    ''' </summary>
    Public Function Dump(ByVal sw As IO.StreamWriter) As Boolean
        If sw Is Nothing Then
            Return False
        End If

        sw.Write("Name=" & Name & " Value=" & Value & " XPath=" & XPath & " Depth=" & Depth & " NodeIndex=" & NodeIndex & " HasTextNode=" & HasTextNode & " Children.Count=" & Children.Count & " ListNumber=" & ListNumber)
        If m_Parent IsNot Nothing Then
            sw.Write(" ParentName=" & m_Parent.Name)
        End If
        sw.WriteLine()
        Return True
    End Function

    ''' <summary>
    ''' Uses the first argument as a tag name and looks up the nodes it refers to. No referenced
    ''' node reports E0249 on this node. An empty referenced value is accepted. A non-empty value
    ''' that CUtility.IsValidDateFormat rejects also reports E0249. Returns False only when an
    ''' exception is caught.
    ''' </summary>
    Public Function CheckDateFormat(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Normal, "start")

        Try
            If m_CurrentCheckFunc.ArgTagNameList.Count = 0 Then
                CLog.WriteLine(CLog.Level.Warning, "m_CurrentCheckFunc.ArgTagNameList.Count = 0")
                Return True
            End If

            Dim tag_name As String = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim ref_node_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name)
            If ref_node_list.Count = 0 Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.E0249), {Me}))
            Else
                If String.IsNullOrEmpty(ref_node_list(0).Value) Then
                    Return True
                End If
                If Not CUtility.IsValidDateFormat(ref_node_list(0).Value) Then
                    err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.E0249), {Me}))
                End If
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
            Return False
        End Try

        CLog.WriteLine(CLog.Level.Normal, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Expects three arguments: the referenced tag name, a folder name and a required flag, where
    ''' "1" means required. The referenced value is recorded in CEnv.ICON_BIMCIM under the folder
    ''' name before any other test, and the method returns False if that folder is not selected for
    ''' checking.
    ''' </summary>
    Public Function CheckICONBIMCIM(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Normal, "start")

        Try
            Dim tag_name As String = m_CurrentCheckFunc.ArgTagNameList(0)
            Dim ref_node_list As List(Of CTargetNode) = m_CurrentCheckFunc.GetRefNodeList(tag_name)
            Dim folder_name As String = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim required_arg As String = m_CurrentCheckFunc.ArgTagNameList(2)
            Dim ref_node As CTargetNode = ref_node_list(0)
            CEnv.ICON_BIMCIM.Add(folder_name, ref_node.Value)

            If Not CCheckFolderManager.GetCheckFolderInfo(folder_name).Checked Then
                Return False
            End If

            ' A value containing "1" runs the folder check (for example "1" or "12"). A value
            ' containing only "2" is accepted without it. Any other value, such as "3", reports
            ' E0190 with the tag name.
            If Value.Contains("1") Or Value.Contains("2") Then
                If Value.Contains("1") Then
                    Dim is_required As Boolean = (required_arg = "1")
                    CheckExistFolderMain(err_file_info, folder_name, folder_name, "ROOT", is_required)
                End If
            Else
                err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0190), tag_name), {Me}))
                CLog.WriteLine(CLog.Level.Warning, "CheckICONBIMCIM:name=" & tag_name & " value:" & Value)
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Normal, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Arguments are a file name, a referenced tag name and a trigger value. The check applies only
    ''' while the target XML's file name matches, case-insensitively. For example, with trigger "0",
    ''' a referenced node whose value is "0" requires this node to be blank, otherwise E0386 is
    ''' reported. Exceptions, such as a missing referenced node, are only logged.
    ''' </summary>
    Public Function CheckBlank(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Normal, "start")

        Try
            Dim file_name As String = m_CurrentCheckFunc.ArgTagNameList(0)
            If String.Compare(IO.Path.GetFileName(TargetNodeManager.TargetXmlFilename), file_name, True) <> 0 Then
                Return True
            End If

            Dim ref_tag_name As String = m_CurrentCheckFunc.ArgTagNameList(1)
            Dim ref_value As String = m_CurrentCheckFunc.ArgTagNameList(2)
            If String.Compare(m_CurrentCheckFunc.GetRefNodeList(ref_tag_name)(0).Value, ref_value, True) = 0 AndAlso Not String.IsNullOrEmpty(m_Value) Then
                err_file_info.AddMessage(New CErrNodeMsg(CExternalMessage.Msg(CExternalMessage.MCode.E0386), {Me}))
            End If
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Normal, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the shared code check with the CORINS list; any exception is logged and True is
    ''' returned.
    ''' </summary>
    Public Function CheckCorins(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Normal, "start")

        Try
            CheckCorinsOrTecrisMain(ExternalCodeType.CORINS, err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Normal, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the shared code check with the TECRIS type; exceptions are logged and True is
    ''' returned.
    ''' </summary>
    Public Function CheckTecris(ByVal err_file_info As CErrFileInfo) As Boolean
        CLog.WriteLine(CLog.Level.Normal, "start")

        Try
            CheckCorinsOrTecrisMain(ExternalCodeType.TECRIS, err_file_info)
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

        CLog.WriteLine(CLog.Level.Normal, "finish")
        Return True
    End Function

    ''' <summary>
    ''' Empty values are never checked. The first argument is the code type key. A second argument
    ''' of "1" checks the value as a name; anything else checks it as a code.
    ''' </summary>
    Private Function CheckCorinsOrTecrisMain(ByVal external_code_type As ExternalCodeType, ByVal err_file_info As CErrFileInfo) As Boolean
        If String.IsNullOrEmpty(m_Value) Then
            Return True
        End If

        Dim type_key As String = m_CurrentCheckFunc.ArgTagNameList(0)
        Dim code_flag As String = m_CurrentCheckFunc.ArgTagNameList(1)
        Dim is_code As Boolean = True
        If code_flag = "1" Then
            is_code = False
        End If

        Dim doctype_system_id As String = TargetNodeManager.XmlDoctypeSystemId
        Dim index_name As String = UCase(IO.Path.GetFileNameWithoutExtension(TargetNodeManager.TargetXmlFilename))
        Dim csv_path As String = ""

        ' The list directory depends on which index file is being checked (the file name without
        ' extension, upper-cased) and on the DOCTYPE system id. For any other file name, csv_path
        ' stays "".
        Select Case UCase(index_name)
            Case "INDEX_C"
                csv_path = CFiles.GetIndexCDir(doctype_system_id)
            Case "INDEX_EC"
                csv_path = CFiles.GetIndexECDir(doctype_system_id)
            Case "INDEX_MC"
                csv_path = CFiles.GetIndexMCDir(doctype_system_id)
            Case "INDEX_D"
                csv_path = CFiles.GetIndexDDir(doctype_system_id)
            Case "INDEX_ED"
                csv_path = CFiles.GetIndexEDDir(doctype_system_id)
            Case "INDEX_MD"
                csv_path = CFiles.GetIndexMDDir(doctype_system_id)
        End Select

        Select Case external_code_type
            Case ExternalCodeType.CORINS
                csv_path &= "\CHK_CORINS.CSV"
            Case ExternalCodeType.TECRIS
                CLog.WriteMessage(CLog.Level.Warning, "影響範囲調査後、CHK_TECRIS.CSVを削除予定です。", Nothing, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End Select

        Dim code_name_map As Dictionary(Of String, String) = CCorinsTecrisManager.GetCodeNameMap(csv_path)
        Dim name_code_map As Dictionary(Of String, String) = CCorinsTecrisManager.GetNameCodeMap(csv_path)
        ' Lookup keys are the type key followed by the value. For example, type "SEKOU" and value
        ' "12" give "SEKOU12".
        Dim check_target_key As String = type_key & m_Value
        CLog.WriteLine(CLog.Level.Normal, "check_target_key=" & check_target_key)

        Dim code_err_msg As String = ""
        Dim name_err_msg As String = ""

        ' Picks the message for a miss. BUNYA, GYOUSYU, SYUBETSU and KOUHOU get name messages.
        ' SEKOU and HATTYUU get code messages. HATTYUU uses E0284 for the C index files and E0285
        ' for the D index files.
        Select Case type_key
            Case "BUNYA"
                name_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0275), m_Value)
            Case "GYOUSYU"
                name_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0276), m_Value)
            Case "SYUBETSU"
                name_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0277), m_Value)
            Case "KOUHOU"
                name_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0278), m_Value)
            Case "SEKOU"
                code_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0279), m_Value)
            Case "HATTYUU"
                Select Case UCase(index_name)
                    Case "INDEX_C", "INDEX_EC", "INDEX_MC"
                        code_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0284), m_Value)
                    Case "INDEX_D", "INDEX_ED", "INDEX_MD"
                        code_err_msg = String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0285), m_Value)
                End Select
        End Select

        ' KOUWAN has its own matching rules. The other listed keys look up the code map or the
        ' name map depending on is_code. An unknown key is only logged.
        Select Case type_key
            Case "KOUWAN"
                If is_code Then
                    CheckKouwanCode(code_name_map, check_target_key, err_file_info)
                Else
                    CheckKouwanName(name_code_map, check_target_key, err_file_info)
                End If
            Case "BUNYA", "GYOUSYU", "SYUBETSU", "KOUHOU", "SEKOU", "HATTYUU"
                If is_code Then
                    If Not code_name_map.ContainsKey(check_target_key) Then
                        err_file_info.AddMessage(New CErrNodeMsg(code_err_msg, {Me}))
                    End If
                ElseIf Not name_code_map.ContainsKey(check_target_key) Then
                    err_file_info.AddMessage(New CErrNodeMsg(name_err_msg, {Me}))
                End If
            Case Else
                CLog.WriteLine(CLog.Level.Warning, "不明なキー指定 type_key=" & type_key)
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Port codes match with or without a trailing 港. When the exact key is missing, the character
    ''' is removed if the value ends with it, or appended otherwise, and the key is tried again.
    ''' E0280 is reported only when both forms miss. For example, value "X港" tries "KOUWANX港" and
    ''' then "KOUWANX".
    ''' </summary>
    Private Function CheckKouwanCode(ByVal code_name_map As Dictionary(Of String, String), ByVal check_target_key As String, ByVal err_file_info As CErrFileInfo) As Boolean
        If Not code_name_map.ContainsKey(check_target_key) Then
            If m_Value.EndsWith("港") Then
                ' The key ends with the value, so dropping its last character removes the same
                ' trailing 港.
                check_target_key = check_target_key.Substring(0, check_target_key.Length - 1)
                If Not code_name_map.ContainsKey(check_target_key) Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0280), m_Value), {Me}))
                End If
            Else
                check_target_key &= "港"
                If Not code_name_map.ContainsKey(check_target_key) Then
                    err_file_info.AddMessage(New CErrNodeMsg(String.Format(CExternalMessage.Msg(CExternalMessage.MCode.E0280), m_Value), {Me}))
                End If
            End If
        End If
        Return True
    End Function

End Class
