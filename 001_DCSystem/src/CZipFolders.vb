' Validates item numbers, prepares an output folder per item number, zips each target folder of
' the current delivery with SharpZipLib's FastZip, and computes a CRC32 hex string for a file. The
' constructor loads the item number and folder list, which Count, Name, zipFileName and
' sourceDirectory read by index. Callers run MakeZipFolder before Zip, so the output folder exists
' and is empty. Zip raises StartZip, then ProcessedZip once per completed file through
' CompletedFile, then EndZip. m_FileCount and m_FileProcessedCount are reset on every Zip call.
' Option Compare Text makes every "ROOT" comparison below case-insensitive.
Option Compare Text

Imports System.Security.Cryptography
Imports DorviRel
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO

''' <summary>
''' ZIP化対象となるフォルダの処理を担当するクラス
''' </summary>
Public Class CZipFolders
    'ZIP化対象アイテム番号
    Private m_ItemNo As String
    'インデックスファイル(パス付き)
    Private m_IndexFile As String
    'アイテム番号配下のファイル総数
    Private m_FileCount As Integer = 0
    '処理済み総数
    Private m_FileProcessedCount As Integer = 0
    ''' <summary>
    ''' ZIP化開始を通知する 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="iFileCount"></param>
    ''' <param name="sTargetFolder"></param>
    Public Event StartZip(ByVal sender As CZipFolders, ByVal iFileCount As Integer, ByVal sTargetFolder As String)
    '途中経過(ZipEntry.なんとかイベントが発生するたびに発生)
    Public Event ProcessedZip(ByVal sender As CZipFolders, ByVal iCount As Integer, ByVal FileName As String)
    '終了を通知する
    Public Event EndZip(ByVal sender As CZipFolders)

    'フォルダ情報
    Private m_Folders As ArrayList
    ''' <summary>
    ''' ZIP化対象のフォルダ名
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property Name(ByVal index As Integer) As String
        Get
            ' The folder list comes from the constructor; without an item number it is Nothing, so
            ' this and Count need a non-empty item number.
            Return m_Folders.Item(index).ToString
        End Get
    End Property
    ''' <summary>
    ''' ZIPファイルフルパス
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ReadOnly Property zipFileName(ByVal index As Integer) As String
        Get
            ' Example: item number 123456789 and folder ROOT give
            ' <ProgramDataPath>\123456789\ROOT.zip, whose base name is what Zip checks to pick the
            ' ROOT rules.
            Return DorviRel.CEnv.ProgramDataPath & "\" & m_ItemNo & "\" & Name(index) & ".zip"
        End Get
    End Property
    ReadOnly Property sourceDirectory(ByVal index As Integer) As String
        Get
            ' The trailing backslash is stripped so joining with "\" never doubles it.
            ' ROOT is the delivery folder itself (Zip takes only its top-level xml and dtd files).
            If Name(index) = "ROOT" Then
                Return CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath)
            End If
            Return CEnv.PathEndsWithoutBackslash(CEnv.FinalSourceFolderPath) & "\" & Name(index)
        End Get
    End Property

    'アイテム番号
    ReadOnly Property ItemNo() As String
        Get
            Return m_ItemNo
        End Get
    End Property
    'インデックスファイル名(パス付き)
    ReadOnly Property IndexFile() As String
        Get
            Return m_IndexFile
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        Dim work_name As String = ""
        Dim harbor_name As String = ""

        ' m_ItemNo is read after this call; in VB a Nothing value also equals "", so both skip
        ' loading the index file and folder list.
        DorviRel.CDeliveryInfo.GetLabelInfo(work_name, harbor_name, m_ItemNo, "")
        If m_ItemNo <> "" Then
            DorviRel.CUtility.GetIndexXml(m_IndexFile)
            m_Folders = DorviRel.CUtility.GetTargetFolder(m_ItemNo, m_IndexFile)
        End If
    End Sub
    ''' <summary>
    ''' 指定されたアイテム番号がZIP化対象かどうかを返す
    ''' </summary>
    ''' <param name="ItemNo"></param>
    ''' <returns></returns>
    Public Function checkItemNo(ByVal ItemNo As String) As Boolean
        ' rc starts True and each failed check only clears it, so every check runs even after an
        ' earlier one fails.
        Dim rc As Boolean
        Dim clsTx As New DorviRel.CCharTypeInfo
        rc = True

        'スキャン
        If clsTx.Scanner(ItemNo) <> True Then
            ' The Has* flags below are read from this same clsTx after Scanner, so Scanner must
            ' run first.
            rc = False
        End If
        '2バイト文字があればエラー
        If ItemNo IsNot Nothing Then
            If clsTx.HasTwoByteChar = True Then
                rc = False
            End If
        End If
        '大文字があればエラー
        If ItemNo IsNot Nothing Then
            If clsTx.HasUpperChar = True Then
                rc = False
            End If
        End If
        '小文字があればエラー
        If ItemNo IsNot Nothing Then
            If clsTx.HasLowerChar = True Then
                rc = False
            End If
        End If
        '禁止文字があればエラー
        If ItemNo IsNot Nothing Then
            If clsTx.HasProhibitChar = True Then
                rc = False
            End If
        End If
        '長さ9byte以外の時はエラーとする
        If ItemNo IsNot Nothing Then
            Dim enc2 As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
            Dim byteCount As Integer = enc2.GetByteCount(ItemNo)
            ' Length is counted in Shift_JIS bytes, so "123456789" gives 9 and passes, while
            ' "12345678" gives 8 and fails.
            If byteCount <> 9 Then
                rc = False
            End If
        End If
        Return rc
    End Function
    ''' <summary>
    ''' zipフォルダ作成
    ''' </summary>
    ''' <returns></returns>
    Public Function MakeZipFolder() As Boolean
        Dim zipFolder As String = DorviRel.CEnv.FinalSourceFolderPath
        Dim zipSaveFolder As String = DorviRel.CEnv.ProgramDataPath & "\" & m_ItemNo
        Try
            ' A non-empty result from Dir means the path already exists.
            If Dir(zipSaveFolder, FileAttribute.Directory).Length <> 0 Then
                '存在してたら中ファイル全て削除
                For Each foundFile As String In _
                    Directory.GetFiles(zipSaveFolder)
                    ' Only files directly in the folder are deleted; subfolders and their contents
                    ' stay.
                    File.Delete(foundFile)
                Next foundFile
            Else
                '存在しなければ作成
                Directory.CreateDirectory(zipSaveFolder)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' The result is True whenever no exception is thrown; failures reach the caller as the
        ' rethrown exception.
        Return True
    End Function
    ''' <summary>
    ''' ZIP化対象フォルダ数を返す
    ''' </summary>
    ''' <returns></returns>
    Function Count() As Integer
        Return m_Folders.Count
    End Function
    ''' <summary>
    ''' ZIP化を実行する
    ''' </summary>
    ''' <param name="zipFileName">作成するZIPファイル名称(フルパス)</param>
    ''' <param name="sourceDirectory">zip化するフォルダ名称(フルパス)</param>
    ''' <param name="recurse">サブディレクトリを含む場合true</param>
    ''' <returns></returns>
    Function Zip(ByVal zipFileName As String, ByVal sourceDirectory As String, ByVal recurse As Boolean) As Boolean
        Dim rc As Boolean
        'フォルダが無ければ
        If System.IO.Directory.Exists(sourceDirectory) = False Then
            ' A missing folder counts as success without raising StartZip or EndZip, so listeners
            ' see nothing for it.
            Return True
        End If
        'ROOT名その直下のフォルダ構成
        If Path.GetFileNameWithoutExtension(zipFileName) = "ROOT" Then
            'ROOT直下のxmlとdtdのみ
            m_FileCount = System.IO.Directory.GetFiles(sourceDirectory, "*.xml", SearchOption.TopDirectoryOnly).Length
            m_FileCount += System.IO.Directory.GetFiles(sourceDirectory, "*.dtd", SearchOption.TopDirectoryOnly).Length
        Else
            ' Non-ROOT totals count files in all subfolders whatever recurse is.
            m_FileCount = System.IO.Directory.GetFiles(sourceDirectory, "*", SearchOption.AllDirectories).Length
        End If
        ' The processed counter restarts on each call, so ProcessedZip counts run from 1 within
        ' one archive.
        m_FileProcessedCount = 0
        'ZIP化進捗開始を通知する
        RaiseEvent StartZip(Me, m_FileCount, sourceDirectory)
        '進捗通知時に呼ばれるイベントを定義する
        Try
            Dim zipEvents As New FastZipEvents
            ' FastZip calls CompletedFile after each file it adds, which drives the ProcessedZip
            ' progress events.
            zipEvents.CompletedFile = New CompletedFileHandler(AddressOf Me.CompletedFile)
            Dim zipper As New ICSharpCode.SharpZipLib.Zip.FastZip(zipEvents)
            If Path.GetFileNameWithoutExtension(zipFileName) = "ROOT" Then
                ' Only the .xml and .dtd extensions pass (FastZip's name filter ignores case).
                Dim regularExpStr As String = "\.xml$|\.dtd$"
                zipper.CreateZip(zipFileName, sourceDirectory, recurse, regularExpStr, Nothing)
            Else
                ' An empty file filter lets every file through; the directory filter is Nothing in
                ' both branches.
                zipper.CreateZip(zipFileName, Trim(sourceDirectory), recurse, "", Nothing)
            End If
            rc = True
        Catch ex As ZipException
            ' Zip and other errors are logged and turned into a False result instead of being
            ' propagated.
            DorviRel.CLog.WriteLine(DorviRel.CLog.Level.ERR, ex.ToString)
            rc = False
        Catch ex As Exception
            DorviRel.CLog.WriteLine(DorviRel.CLog.Level.ERR, ex.ToString)
            rc = False
        Finally
            ' Raised in Finally, so EndZip follows StartZip on success and on failure alike.
            RaiseEvent EndZip(Me)
        End Try
        Return rc
    End Function
    ''' <summary>
    ''' ZIP化中に呼び出されるイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CompletedFile(ByVal sender As Object, ByVal e As ScanEventArgs)
        ' e.Name is the path of the file FastZip just finished.
        m_FileProcessedCount += 1
        RaiseEvent ProcessedZip(Me, m_FileProcessedCount, e.Name)
    End Sub
    ''' <summary>
    ''' CRC32を入力されたファイルから算出して返す
    '''</summary>
    ''' <param name="sFileName"></param>
    ''' <returns>算出結果を文字列にしたもの(xxxxxxxx)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCRC32Hash(ByVal sFileName As String) As String
        If Not File.Exists(sFileName) Then
            ' A missing file yields an empty string, not an exception.
            Return ""
        End If

        Dim oHashCal As HashAlgorithm
        Dim aData As Byte()

        Using oReader As New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            oHashCal = New DorviRel.CRC32()
            ' The hash is computed over the whole stream, which the Using block closes afterwards.
            aData = oHashCal.ComputeHash(oReader)
            oHashCal.Clear()
        End Using

        ' 16進数表記で返却（小文字）
        Dim sb As New System.Text.StringBuilder

        For Each b As Byte In aData
            ' Each byte becomes two lowercase hex digits, e.g. 10 gives "0a", so a four-byte hash
            ' gives eight characters.
            sb.Append(b.ToString("x2"))
        Next

        Return sb.ToString()

    End Function
End Class
