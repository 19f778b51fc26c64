Imports System.IO
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports DorviRel

''' <summary>
''' 圧縮ファイル（.P2Z）の解凍。納品されたファイルは一時フォルダに写してから解凍し、写しと解凍先は使用後に削除する。
''' </summary>
Public Class CUnZipfile

    ''' <summary>
    ''' 作業フォルダ（一時フォルダの下）
    ''' </summary>
    Private m_WorkDir As String = Path.Combine(Path.GetTempPath(), "Dc_System4_unzip")

    ''' <summary>
    ''' 直前の UnZip で解凍されたファイル数
    ''' </summary>
    Private m_FileCount As Integer = 0
    ''' <summary>
    ''' Stays 0 until UnZip runs, and UnZip resets it to 0 first, so it only reflects the latest
    ''' extraction.
    ''' </summary>
    Public ReadOnly Property FileCount() As Integer
        Get
            Return m_FileCount
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ（作業フォルダを作成する）
    ''' </summary>
    Public Sub New()
        ' CreateDirectory does nothing if the folder already exists, so each new instance reuses
        ' the same work folder; Item and GetFolderName build paths inside it.
        Directory.CreateDirectory(m_WorkDir)
    End Sub

    ''' <summary>
    ''' 圧縮ファイル名（"xxx.zip"）に対応する作業用の写しのフルパス
    ''' </summary>
    ''' <param name="zip_file_name">圧縮ファイル名</param>
    Default Public ReadOnly Property Item(ByVal zip_file_name As String) As String
        Get
            ' Only builds a path and copies nothing. For example, "a.P2Z" gives
            ' <temp>\Dc_System4_unzip\a.P2Z.
            Return m_WorkDir & "\" & zip_file_name
        End Get
    End Property

    ''' <summary>
    ''' 圧縮ファイル名に対応する解凍先フォルダ（作業フォルダ\拡張子なしの名前）
    ''' </summary>
    ''' <param name="zip_file_name">圧縮ファイル名</param>
    Public Function GetFolderName(ByVal zip_file_name As String) As String
        ' For example, "a.P2Z" maps to <work folder>\a, so the extracted folder sits beside the
        ' copy without a name clash.
        Return m_WorkDir & "\" & Path.GetFileNameWithoutExtension(zip_file_name)
    End Function

    ''' <summary>
    ''' フォルダを中身ごと削除する
    ''' </summary>
    Public Sub DeleteFolder(ByVal dir As String)
        ' The delete is recursive, so subfolders and files are removed too; it throws if the
        ' folder does not exist.
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' ファイルを削除する
    ''' </summary>
    Public Sub Deletefile(ByVal path As String)
        ' File.Delete raises no error when the file is already gone.
        File.Delete(path)
    End Sub

    ''' <summary>
    ''' ファイルを写す（同名は上書き）
    ''' </summary>
    Public Sub Copyfile(ByVal src As String, ByVal dst As String)
        ' Overwrite is True, so a copy left from an earlier run is replaced instead of raising an
        ' IOException.
        File.Copy(src, dst, True)
    End Sub

    ''' <summary>
    ''' 圧縮ファイルが解凍できるか（全エントリのCRCを含めて検査する）
    ''' </summary>
    ''' <param name="zip_file">圧縮ファイル（フルパス）</param>
    ''' <param name="dir">解凍先フォルダ</param>
    ''' <returns>解凍できる場合 True</returns>
    Public Function CheckUnZip(ByVal zip_file As String, ByVal dir As String) As Boolean
        Try
            Using zip As New ZipFile(zip_file)
                ' TestArchive(True) reads each entry's data and checks its CRC, not just the
                ' central directory. Any damaged entry makes the result False.
                Return zip.TestArchive(True)
            End Using
        Catch ex As Exception
            ' Any failure to open the archive, such as a missing file or a file that is not a zip,
            ' is logged and returned as False instead of thrown.
            CLog.WriteLine(CLog.Level.Warning, ex.Message & " zip_file=" & zip_file)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 指定フォルダに解凍する
    ''' </summary>
    ''' <param name="zip_file">圧縮ファイル（フルパス）</param>
    ''' <param name="dir">解凍先フォルダ</param>
    ''' <param name="restore_date_time">ファイルの日時を圧縮ファイル内の日時に戻すか</param>
    Public Sub UnZip(ByVal zip_file As String, ByVal dir As String, ByVal restore_date_time As Boolean)
        ' The count is reset first so it covers this call only.
        m_FileCount = 0
        Dim events As New FastZipEvents()
        ' CompletedFile is raised as each file finishes extracting, so this lambda counts the
        ' files.
        events.CompletedFile = New CompletedFileHandler(Sub(sender As Object, e As ScanEventArgs) m_FileCount += 1)
        Dim fast_zip As New FastZip(events)
        ' True gives extracted files the timestamps stored in the archive; False leaves them with
        ' the time of extraction.
        fast_zip.RestoreDateTimeOnExtract = restore_date_time
        ' Extraction errors are not caught here and reach the caller.
        fast_zip.ExtractZip(zip_file, dir, Nothing)
    End Sub

    ''' <summary>
    ''' フォルダ以下のファイル（フルパス）
    ''' </summary>
    Public Function Getfiles(ByVal dir As String) As String()
        ' The search is recursive, so files in every subfolder are returned as full paths; folders
        ' themselves are not listed.
        Return Directory.GetFiles(dir, "*", SearchOption.AllDirectories)
    End Function

End Class
