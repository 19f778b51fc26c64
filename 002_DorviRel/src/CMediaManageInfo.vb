' Holds the storage-management data for one entry, identified by its item number, and moves it
' between three places: the index XML, the web service masters and tables, and a generated XML
' file. Initialize must run first. It calls GetLabelInfo and loads the index XML at IndexXmlPath.
' It reads the orderer code and the performance period from that XML and derives the year, bureau
' and division codes from character positions in ItemNo. It then fills names, codes, the division
' list and stored entry data through one EdmsServiceClient. Callers check input with the Check
' functions, and MakeXMLFile writes the current property values out as a new XML document.
Imports System
Imports System.IO
Imports System.IO.Path
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports System.Linq
Imports System.Windows.Forms
Imports DorviRel.ServiceReference1
''' <summary>
''' エントリーメディア管理情報クラス
''' </summary>
''' <remarks></remarks>
Public Class CMediaManageInfo
    Inherits CDeliveryInfo

    '格納期間範囲
    Private Const MIN_STORAGE_TERM As Integer = 1
    ''' <summary>
    ''' These bounds are passed to Validate.CheckRange by CheckStorageTerm, and whether each end is
    ''' included is decided there.
    ''' </summary>
    Private Const MAX_STORAGE_TERM As Integer = 99

    ''' <summary>エラー状態　列挙</summary>
    Public Enum CHECK_ERR
        ''' <summary>エラーなし</summary>
        NONE
        ''' <summary>必須</summary>
        REQUIRED
        ''' <summary>最大文字長</summary>
        MAXLENGTH
    End Enum

    ''' <summary>
    ''' 部局情報クラス
    ''' </summary> 
    ''' <remarks></remarks>
    Public Class CDivisionInfo
        ''' <summary>コード</summary> 
        Private m_DivisionCode As String
        ''' <summary>名称</summary> 
        Private m_DivisionName As String

        ''' <summary>
        ''' コード
        ''' </summary> 
        ''' <remarks></remarks>
        Public Property DivisionCode() As String
            Get
                Return m_DivisionCode
            End Get
            Set(ByVal value As String)
                m_DivisionCode = value
            End Set
        End Property

        ''' <summary>
        ''' 名称
        ''' </summary> 
        ''' <remarks></remarks>
        Public Property DivisionName() As String
            Get
                Return m_DivisionName
            End Get
            Set(ByVal value As String)
                m_DivisionName = value
            End Set
        End Property

        ''' <summary>
        ''' Both fields start as empty strings, so a new instance reads as empty rather than Nothing
        ''' until it is set.
        ''' </summary>
        Public Sub New()
            Me.DivisionCode = ""
            Me.DivisionName = ""
        End Sub
    End Class

#Region "プロパティ"
    '発注者の機関コード
    Private m_HattyuuCd As String
    '案件整理番号
    Private m_ItemNo As String
    '部局コード、部局名
    Private m_DivisionInfo As CDivisionInfo
    '港湾名
    Private m_HarborName As String
    '港湾コード
    Private m_HarborCode As String
    '工事試行名
    Private m_EWorkName As String
    '履行期間-着手
    Private m_PeriodStart As String
    '履行期間-完了
    Private m_PeriodEnd As String
    '管理番号
    Private m_ManageNumber As String
    '保管場所
    Private m_StoragePlace As String
    '保管責任者役職
    Private m_StorageMPost As String
    '保管責任者
    Private m_StorageManager As String
    '格納期間
    Private m_StorageTerm As String
    '登録者名
    Private m_RegistrantName As String
    'メールアドレス
    Private m_RegistrantEMail As String
    '備考
    Private m_Remark As String
    ''' <summary>
    ''' These fields are assigned only inside Initialize and exposed through read-only properties.
    ''' They start empty, so the getters return "" before Initialize runs or when the service finds
    ''' no matching master row.
    ''' </summary>
    Private m_IndustryTypeId As String = ""
    Private m_IndustryName As String = ""
    Private m_Year As String = ""
    Private m_BureauCode As String = ""
    Private m_BureauName As String = ""
    Private m_DivisionCode As String = ""
    ''' <summary>
    ''' Initialize replaces this list with a new one, so a reference taken earlier through
    ''' DivisionNameList keeps the old contents. The elements are CDivisionInfo objects built by
    ''' SetDivisionItem.
    ''' </summary>
    Private m_DivisionNameList As New ArrayList

    ''' <summary>
    ''' The constructor does not set this field, unlike the other string fields, so it reads Nothing
    ''' until Initialize or a caller assigns it.
    ''' </summary>
    Public Property HattyuuCd() As String
        Get
            Return m_HattyuuCd
        End Get
        Set(ByVal value As String)
            m_HattyuuCd = value
        End Set
    End Property
    ''' <summary>
    ''' 案件整理番号
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ItemNo() As String
        Get
            Return m_ItemNo
        End Get
        Set(ByVal value As String)
            m_ItemNo = value
        End Set
    End Property
    ''' <summary>
    ''' 部局コード、部局名
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DivisionInfo() As CDivisionInfo
        Get
            Return m_DivisionInfo
        End Get
        Set(ByVal value As CDivisionInfo)
            m_DivisionInfo = value
        End Set
    End Property
    ''' <summary>
    ''' 港湾名
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HarborName() As String
        Get
            Return m_HarborName
        End Get
        Set(ByVal value As String)
            m_HarborName = value
        End Set
    End Property
    ''' <summary>
    ''' 港湾コード
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HarborCode() As String
        Get
            Return m_HarborCode
        End Get
        Set(ByVal value As String)
            m_HarborCode = value
        End Set
    End Property
    ''' <summary>
    ''' 工事試行名
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EWorkName() As String
        Get
            Return m_EWorkName
        End Get
        Set(ByVal value As String)
            m_EWorkName = value
        End Set
    End Property
    ''' <summary>
    ''' 履行期間-着手
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PeriodStart() As String
        Get
            ' No setter exists, so the value comes only from GetPeriodStart during Initialize,
            ' either as yyyy-MM-dd or as "".
            Return m_PeriodStart
        End Get
    End Property
    ''' <summary>
    ''' 履行期間-完了
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PeriodEnd() As String
        Get
            ' Set only by GetPeriodEnd during Initialize, with the same yyyy-MM-dd or "" form as
            ' PeriodStart.
            Return m_PeriodEnd
        End Get
    End Property
    ''' <summary>
    ''' 管理番号
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ManageNumber() As String
        Get
            Return m_ManageNumber
        End Get
        Set(ByVal value As String)
            m_ManageNumber = value
        End Set
    End Property
    ''' <summary>
    ''' 保管場所
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StoragePlace() As String
        Get
            Return m_StoragePlace
        End Get
        Set(ByVal value As String)
            m_StoragePlace = value
        End Set
    End Property
    ''' <summary>
    ''' 保管責任者役職
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StorageMPost() As String
        Get
            Return m_StorageMPost
        End Get
        Set(ByVal value As String)
            m_StorageMPost = value
        End Set
    End Property
    ''' <summary>
    ''' 保管責任者
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StorageManager() As String
        Get
            Return m_StorageManager
        End Get
        Set(ByVal value As String)
            m_StorageManager = value
        End Set
    End Property
    ''' <summary>
    ''' 格納期間
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StorageTerm() As String
        Get
            Return m_StorageTerm
        End Get
        Set(ByVal value As String)
            m_StorageTerm = value
        End Set
    End Property
    ''' <summary>
    ''' 登録者名
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RegistrantName() As String
        Get
            Return m_RegistrantName
        End Get
        Set(ByVal value As String)
            m_RegistrantName = value
        End Set
    End Property
    ''' <summary>
    ''' メールアドレス
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RegistrantEMail() As String
        Get
            Return m_RegistrantEMail
        End Get
        Set(ByVal value As String)
            m_RegistrantEMail = value
        End Set
    End Property
    ''' <summary>
    ''' 備考
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Remark() As String
        Get
            Return m_Remark
        End Get
        Set(ByVal value As String)
            m_Remark = value
        End Set
    End Property

    ''' <summary>
    ''' xml出力ファイル名
    ''' </summary>
    Public ReadOnly Property xmlFileName() As String
        Get
            ' The folder path goes through CEnv.PathEndsWithoutBackslash before "\" is appended,
            ' and ItemNo is used twice, as a subfolder and as the file name. With folder D:\out
            ' and ItemNo AB12 the result is D:\out\AB12\AB12.xml. An empty ItemNo gives
            ' D:\out\\.xml.
            Return CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath) & "\" & Me.ItemNo & "\" & Me.ItemNo & ".xml"
        End Get
    End Property

    Public ReadOnly Property IndustryId() As String
        Get
            Return m_IndustryTypeId
        End Get
    End Property
    Public ReadOnly Property IndustryName() As String
        Get
            Return m_IndustryName
        End Get
    End Property
    Public ReadOnly Property Year() As String
        Get
            Return m_Year
        End Get
    End Property
    Public ReadOnly Property BureauCode() As String
        Get
            Return m_BureauCode
        End Get
    End Property
    Public ReadOnly Property BureauName() As String
        Get
            Return m_BureauName
        End Get
    End Property
    Public ReadOnly Property DivisionCode() As String
        Get
            Return m_DivisionCode
        End Get
    End Property
    Public ReadOnly Property DivisionNameList() As ArrayList
        Get
            Return Me.m_DivisionNameList
        End Get
    End Property
#End Region

    ''' <summary>
    ''' DivisionInfo gets its own CDivisionInfo here, so callers can set its members without a null
    ''' check.
    ''' </summary>
    Public Sub New()
        ItemNo = ""
        DivisionInfo = New CDivisionInfo
        HarborName = ""
        HarborCode = ""
        EWorkName = ""
        m_PeriodStart = ""
        m_PeriodEnd = ""
        ManageNumber = ""
        StoragePlace = ""
        StorageMPost = ""
        StorageManager = ""
        StorageTerm = ""
        RegistrantName = ""
        RegistrantEMail = ""
        Remark = ""
    End Sub

    ''' <summary>
    ''' 初期処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Initialize()
        'ラベルデータ名称、港湾名を取得
        GetLabelInfo(Me.EWorkName, Me.HarborName, Me.ItemNo, IndexXmlPath)
        ' XDocument.Load throws when the file at IndexXmlPath is missing or malformed. The
        ' remaining steps, including every service call, are then skipped.
        Dim doc As XDocument = XDocument.Load(IndexXmlPath)
        '履行期間-着手、完了 履行開始日  工期開始日 - 履行完了日 工期終了日
        Me.m_PeriodStart = Me.GetPeriodStart(doc)
        Me.m_PeriodEnd = Me.GetPeriodEnd(doc)
        '発注者の機関コード
        Me.m_HattyuuCd = Me.GetHattyuuCd(doc)
        '年度、局、部所
        Me.m_Year = "20" & Mid(Me.m_ItemNo, 5, 2)
        ' Mid offsets are 1-based. For an ItemNo of "0102231234", Year becomes "2023" from
        ' characters 5-6, BureauCode "01" from characters 1-2 and DivisionCode "02" from
        ' characters 3-4. When ItemNo is too short, Mid returns a shorter or empty string, so Year
        ' can end up as just "20".
        Me.m_BureauCode = Mid(Me.m_ItemNo, 1, 2)
        Me.m_DivisionCode = Mid(Me.m_ItemNo, 3, 2)

        ' One client instance serves every lookup below and is closed once, after the last service
        ' call.
        Dim serviceClient As EdmsServiceClient = New EdmsServiceClient()
        ' The industry type is looked up by the upper-cased index file name rather than by ItemNo.
        ' When nothing is found, both industry fields keep their previous values, which are empty
        ' on a fresh instance.
        Dim mstIndustryType As MstIndustryType = serviceClient.FindMstIndustryType(GetIndexFileName())
        If Not mstIndustryType Is Nothing Then
            Me.m_IndustryTypeId = mstIndustryType.Industry_Type_Id
        End If
        If Not mstIndustryType Is Nothing Then
            Me.m_IndustryName = mstIndustryType.Industry_Type_Name
        End If

        'マスタから局名を取得する
        Dim mstBureau As MstBureau = serviceClient.FindMstBureau(Me.ItemNo)
        ' Without a matching bureau, BureauName stays as it was, while BureauCode is still taken
        ' from ItemNo above.
        If Not mstBureau Is Nothing Then
            Me.m_BureauName = mstBureau.Nm
        End If
        'マスタから港湾名で検索し、コードを取得する
        Dim harbor As MstHarbor
        ' The lookup uses HarborName as it stands after GetLabelInfo, together with ItemNo.
        harbor = serviceClient.FindMstHarbor(Me.ItemNo, Me.HarborName)
        ' HarborCode stays unchanged when no harbour matches ItemNo and HarborName.
        If Not harbor Is Nothing Then
            Me.m_HarborCode = harbor.Harbor_Cd
        End If

        'マスタから部所一覧を取得する
        m_DivisionNameList = New ArrayList
        Dim arrMstDiv As MstDivision()
        arrMstDiv = serviceClient.FindMstDivisionList(Me.ItemNo)
        ' The returned array is iterated directly, so the service must return an empty array
        ' rather than Nothing when ItemNo has no divisions. Entries keep the order the service
        ' returns.
        For Each mstDiv As MstDivision In arrMstDiv
            m_DivisionNameList.Add(SetDivisionItem(mstDiv.I_Division_Cd, mstDiv.Nm))
        Next

        'テーブルからデータを取得する
        Dim storageTbl As EntryData
        ' Stored entry data is fetched last. When no row exists, the storage fields keep their
        ' current values, which are empty after construction.
        storageTbl = serviceClient.FindEntryDataTbl(Me.ItemNo)
        serviceClient.Close()
        If Not storageTbl Is Nothing Then
            ' These assignments overwrite any storage values a caller set before Initialize ran.
            ManageNumber = storageTbl.MANAGE_NUMBER
            StoragePlace = storageTbl.STORAGE_PLACE
            StorageMPost = storageTbl.STORAGE_MANAGEPOST
            StorageManager = storageTbl.STORAGE_MANAGER
            StorageTerm = storageTbl.STORAGE_TERM
            RegistrantName = storageTbl.REGISTRANT_NAME
            RegistrantEMail = storageTbl.REGISTRANT_MAILADDRESS
            Remark = storageTbl.REMARK
        End If
    End Sub

    ''' <summary>
    ''' 発注者の機関コードを取得する
    ''' </summary>
    ''' <returns>発注者の機関コード</returns>
    ''' <remarks></remarks>
    Private Function GetHattyuuCd(ByVal doc As XDocument) As String
        Dim eleHattyuCode As XElement = Nothing
        Try
            ' The 発注者機関コード element takes precedence over 発注者コード. Single throws if the chosen name
            ' occurs more than once anywhere in the document, and Initialize receives that
            ' exception. If neither element exists, the function returns "".
            If eleHattyuCode Is Nothing AndAlso doc.Descendants("発注者機関コード").Count <> 0 Then
                eleHattyuCode = doc.Descendants("発注者機関コード").Single()
            End If

            If eleHattyuCode Is Nothing AndAlso doc.Descendants("発注者コード").Count <> 0 Then
                eleHattyuCode = doc.Descendants("発注者コード").Single()
            End If

            If Not eleHattyuCode Is Nothing Then
                Return eleHattyuCode.Value
            End If
        Catch ex As Exception
            ' Throw ex rethrows the same exception object, but its stack trace restarts at this
            ' line.
            Throw ex
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' 履行期間-着手を取得する
    ''' </summary>
    ''' <param name="doc">XML</param>
    ''' <returns>履行期間-着手</returns>
    ''' <remarks></remarks>
    Private Function GetPeriodStart(ByVal doc As XDocument) As String
        Dim elePeriodStart As XElement = Nothing
        Try
            ' Tags are tried in order: 履行期間-着手, then 履行開始日, then 工期開始日. A later tag is consulted
            ' only when no earlier tag exists, so an earlier tag with an unparseable value gives
            ' "" without falling through.
            If doc.Descendants("履行期間-着手").Count <> 0 Then
                elePeriodStart = doc.Descendants("履行期間-着手").Single()
            End If

            If elePeriodStart Is Nothing AndAlso doc.Descendants("履行開始日").Count <> 0 Then
                elePeriodStart = doc.Descendants("履行開始日").Single()
            End If

            If elePeriodStart Is Nothing AndAlso doc.Descendants("工期開始日").Count <> 0 Then
                elePeriodStart = doc.Descendants("工期開始日").Single()
            End If

            If Not elePeriodStart Is Nothing Then
                Dim dtResult As New DateTime
                ' TryParse uses the current culture. A value such as "2023/04/01" becomes
                ' "2023-04-01", and any time part is dropped.
                If (DateTime.TryParse(elePeriodStart.Value, dtResult)) Then
                    Return dtResult.ToString("yyyy-MM-dd")
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the completion date as yyyy-MM-dd. It returns "" when no tag exists or the value is
    ''' not a date, and Single throws when the chosen tag appears more than once.
    ''' </summary>
    Private Function GetPeriodEnd(ByVal doc As XDocument) As String
        Dim eleKanryoDate As XElement = Nothing
        Try
            ' Same precedence as GetPeriodStart: 履行期間-完了, then 履行完了日, then 工期終了日. An unparseable
            ' first match gives "" without trying the rest.
            If doc.Descendants("履行期間-完了").Count <> 0 Then
                eleKanryoDate = doc.Descendants("履行期間-完了").Single()
            End If

            If eleKanryoDate Is Nothing AndAlso doc.Descendants("履行完了日").Count <> 0 Then
                eleKanryoDate = doc.Descendants("履行完了日").Single()
            End If

            If eleKanryoDate Is Nothing AndAlso doc.Descendants("工期終了日").Count <> 0 Then
                eleKanryoDate = doc.Descendants("工期終了日").Single()
            End If

            If Not eleKanryoDate Is Nothing Then
                Dim dtResult As New DateTime
                If (DateTime.TryParse(eleKanryoDate.Value, dtResult)) Then
                    Return dtResult.ToString("yyyy-MM-dd")
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' 入力項目チェック［必須］
    ''' </summary>
    ''' <param name="value">入力文字列</param>
    ''' <returns>True：正常　Flase：エラー</returns>
    ''' <remarks></remarks>
    Public Function CheckRequiredInput(ByVal value As String) As Boolean
        ' Only a zero-length string fails, so whitespace-only input passes. Nothing throws
        ' NullReferenceException instead of returning False.
        If value.Length = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 入力文字列長チェック
    ''' </summary>
    ''' <param name="value">入力文字列</param>
    ''' <param name="maxbyte">許容された最大バイト数を表す Integer</param>
    ''' <returns>True：正常　Flase：文字列長エラー</returns>
    ''' <remarks></remarks>
    Public Function CheckMaxLength(ByVal value As String, ByVal maxbyte As Integer) As Boolean
        ' Length is counted in Shift_JIS bytes, not characters, and a full-width character
        ' typically takes 2 bytes. With maxbyte 10, five full-width characters pass and six fail,
        ' while ten half-width characters pass. A Nothing value throws ArgumentNullException.
        If System.Text.Encoding.GetEncoding("shift_jis").GetByteCount(value) > maxbyte Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 格納期間チェック
    ''' </summary>
    ''' <param name="value">入力文字列</param>
    ''' <returns>True：正常　Flase：エラー</returns>
    ''' <remarks></remarks>
    Public Function CheckStorageTerm(ByVal value As String) As Boolean
        ' The constant bounds 1 and 99 are passed on, and parsing of the string happens inside
        ' Validate.CheckRange.
        Return Validate.CheckRange(value, MIN_STORAGE_TERM, MAX_STORAGE_TERM)
    End Function

    ''' <summary>
    ''' index xmlファイル名を返す
    ''' </summary>
    ''' <returns>ファイル名</returns>
    ''' <remarks>パスを除くファイル名</remarks>
    Public Function GetIndexFileName() As String
        ' The directory part is removed and the name is upper-cased, so a path ending in abc.xml
        ' gives "ABC.XML". Initialize uses this as the key for FindMstIndustryType.
        Return UCase(System.IO.Path.GetFileName(IndexXmlPath))
    End Function

    ''' <summary>
    ''' Wraps one master division row for DivisionNameList and is called only from Initialize.
    ''' </summary>
    Private Function SetDivisionItem(ByVal code As String, ByVal name As String) As CDivisionInfo
        Dim dinfo As New CDivisionInfo
        dinfo.DivisionCode() = code
        dinfo.DivisionName() = name
        Return dinfo
    End Function

    ''' <summary>
    ''' xmlファイルの作成
    ''' </summary>
    ''' <param name="xmlFileName">ファイル名</param>
    ''' <returns></returns>
    ''' <remarks>生成に失敗したらFalse</remarks>
    Public Function MakeXMLFile(ByVal xmlFileName As String) As Boolean
        Dim newXml As New XmlDocument

        ' Dir returns "" when no file matches. An existing file is deleted before anything is
        ' built, so it is already gone if building or saving then fails.
        If Dir(xmlFileName) <> "" Then
            File.Delete(xmlFileName)
        End If

        ' Building and saving have separate Try blocks. Each reports the exception message through
        ' CLog.WriteMessage at warning level and returns False instead of throwing.
        Try
            '文章定義
            Dim xmldecl As XmlDeclaration = newXml.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
            newXml.AppendChild(xmldecl)
            'ENTRY_INFORMATIONタグ
            Dim entryElem As XmlElement = newXml.CreateElement("ENTRY_INFORMATION")
            entryElem.SetAttribute("AGR_NO", Me.ItemNo)
            newXml.AppendChild(entryElem)
            'TBL_ENTRYDATA
            Dim xelem As XmlElement = newXml.CreateElement("TBL_ENTRYDATA")

            ' IndustryId is "" unless Initialize found an industry type.
            xelem.SetAttribute("INDUSTRY_TYPE_ID", Me.IndustryId)

            xelem.SetAttribute("MANAGE_NUMBER", Me.ManageNumber)
            xelem.SetAttribute("STORAGE_PLACE", Me.StoragePlace)
            xelem.SetAttribute("STORAGE_MANAGEPOST", Me.StorageMPost)
            xelem.SetAttribute("STORAGE_MANAGER", Me.StorageManager)
            xelem.SetAttribute("RESISTRANT_NAME", Me.RegistrantName)
            xelem.SetAttribute("RESISTRANT_MAILADDRESS", Me.RegistrantEMail)
            xelem.SetAttribute("REMARK", Me.Remark)

            entryElem.AppendChild(xelem)
            'TBL_STORAGETERM
            xelem = newXml.CreateElement("TBL_STORAGETERM")

            ' RECORD_DATE and DISPOSE_DATE both receive the current date in yyyyMMdd form.
            xelem.SetAttribute("RECORD_DATE", Format(Now(), "yyyyMMdd"))
            xelem.SetAttribute("DISPOSE_DATE", Format(Now(), "yyyyMMdd"))

            ' No Check function is called in this method, so StorageTerm is written exactly as the
            ' stored string, even when empty or out of range.
            xelem.SetAttribute("STORAGE_TERM", Me.StorageTerm)

            entryElem.AppendChild(xelem)
            'TBL_ENTRYSTATE
            xelem = newXml.CreateElement("TBL_ENTRYSTATE")
            ' TBL_ENTRYSTATE is always written with an empty STATE_ID.
            xelem.SetAttribute("STATE_ID", "")
            entryElem.AppendChild(xelem)
        Catch ex As Exception
            CLog.WriteMessage(CLog.Level.Warning, ex.Message, Nothing, MessageBoxButtons.OK, _
                                MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End Try


        Try
            ' Save does not create folders, so the ItemNo subfolder in xmlFileName must already
            ' exist or the Catch below returns False. The file is written in the UTF-8 encoding
            ' named in the declaration.
            newXml.Save(xmlFileName)

            Return True
        Catch ex As Exception
            CLog.WriteMessage(CLog.Level.Warning, ex.Message, Nothing, MessageBoxButtons.OK, _
                                MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
End Class
