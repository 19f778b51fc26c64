Imports System.IO

''' <summary>
''' 環境設定（パスと DcConfig.ini の設定値）
''' </summary>
''' <remarks>
''' DcConfig.ini はプログラムと同じフォルダに置く。１行に「キー=値」、「;」で始まる行はコメント。
''' 各値は書き換えられる（テストで一時フォルダを指すため）。
''' </remarks>
Public Class CEnv

    ''' <summary>
    ''' 設定ファイルの種類（ログ表示用）
    ''' </summary>
    Public Enum DcKind
        CHK_ZUMENKIND
    End Enum

    ''' <summary>
    ''' DcConfig.ini の内容（キーは大文字小文字を区別しない）
    ''' </summary>
    Private Shared m_Config As Dictionary(Of String, String) = LoadConfig()

    ''' <summary>
    ''' DcConfig.ini を読み込む（無い場合は空）
    ''' </summary>
    Private Shared Function LoadConfig() As Dictionary(Of String, String)

        ' Keys compare without regard to case, so UseProxy and USEPROXY in the file name the same
        ' setting.
        Dim config As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim ini_path As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DcConfig.ini")
        If File.Exists(ini_path) Then
            For Each line As String In File.ReadAllLines(ini_path)
                ' The line is split at its first '=', so a value may itself contain '='. For
                ' example, "Key = x=y" gives key "Key" and value "x=y". Lines without '=' are
                ' skipped.
                Dim pos As Integer = line.IndexOf("="c)
                If line.Trim.StartsWith(";") OrElse pos < 0 Then
                    Continue For
                End If
                ' If a key appears more than once, the later line overwrites the earlier one.
                config(line.Substring(0, pos).Trim) = line.Substring(pos + 1).Trim
            Next
        End If
        Return config

    End Function

    ''' <summary>
    ''' 設定値を取得する（無い場合は既定値）
    ''' </summary>
    Private Shared Function GetConfig(key As String, default_value As String) As String

        Dim value As String = Nothing
        ' An empty value counts as unset. For example, "UseProxy=" in the file still yields the
        ' default "False".
        If m_Config.TryGetValue(key, value) AndAlso value <> "" Then
            Return value
        End If
        Return default_value

    End Function

    ''' <summary>
    ''' 電子納品データのルートフォルダ（末尾の \ なし）
    ''' </summary>
    Public Shared Property FinalSourceFolderPath As String = ""

    ''' <summary>
    ''' ユーザーが選択したフォルダ
    ''' </summary>
    Public Shared Property SourceFolderPath As String = ""

    ''' <summary>
    ''' インストールフォルダ（実行中のプログラムのフォルダ、末尾の \ なし）
    ''' </summary>
    Public Shared Property InstallPath As String = PathEndsWithoutBackslash(AppDomain.CurrentDomain.BaseDirectory)

    ''' <summary>
    ''' Shared initializers run in declaration order, and this one calls GetConfig, so m_Config must
    ''' stay declared above it. LogFileFullname's default is also built from this field.
    ''' </summary>
    Private Shared m_ProgramDataPath As String = GetConfig("ProgramDataPath",
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SCOPE", "Dc_System4"))
    ''' <summary>
    ''' 共有データフォルダ（schedule.xml と案件番号ごとの作業フォルダ）。無い場合は作成する
    ''' </summary>
    Public Shared Property ProgramDataPath As String
        Get
            ' The folder is created lazily on each read. If creation fails, the warning is logged
            ' and the path is still returned.
            If Not Directory.Exists(m_ProgramDataPath) Then
                Try
                    Directory.CreateDirectory(m_ProgramDataPath)
                Catch ex As Exception
                    CLog.WriteLine(CLog.Level.Warning, ex.Message)
                End Try
            End If
            Return m_ProgramDataPath
        End Get
        Set(value As String)
            ' Setting the path does not create the folder and does not change LogFileFullname,
            ' whose default was built from the initial value.
            m_ProgramDataPath = value
        End Set
    End Property

    ''' <summary>
    ''' ログファイルのフルパス（既定は ProgramDataPath\Log\プログラム名.log）
    ''' </summary>
    Public Shared Property LogFileFullname As String = GetConfig("LogFileFullname",
        Path.Combine(m_ProgramDataPath, "Log", Process.GetCurrentProcess().ProcessName & ".log"))

    ''' <summary>
    ''' プロキシを使用するか
    ''' </summary>
    Public Shared Property UseProxy As Boolean = GetConfig("UseProxy", "False").ToUpper = "TRUE"

    ''' <summary>
    ''' ブラウザ（システム）のプロキシ設定を使用するか
    ''' </summary>
    Public Shared Property UseBrowser As Boolean = GetConfig("UseBrowser", "False").ToUpper = "TRUE"

    ''' <summary>
    ''' プロキシサーバーのアドレス
    ''' </summary>
    Public Shared Property ProxyServerAddress As String = GetConfig("ProxyServerAddress", "")

    ''' <summary>
    ''' プロキシサーバーのポート（未設定は ""）
    ''' </summary>
    Public Shared Property ProxyServerPort As String = GetConfig("ProxyServerPort", "")

    ''' <summary>
    ''' 公開バージョン情報のアドレス（CVersionManager が読む。"" の場合は確認しない）
    ''' </summary>
    Public Shared Property VersionCheckUrl As String = GetConfig("VersionCheckUrl", "")

    ''' <summary>
    ''' 縮小用（圧縮）モード
    ''' </summary>
    Public Shared Property ZipCompress As Boolean = GetConfig("ZipCompress", "False").ToUpper = "TRUE"

    ''' <summary>
    ''' ICON/BIMCIM フォルダの参照値（フォルダ名 → 値）
    ''' </summary>
    Public Shared ReadOnly Property ICON_BIMCIM As New Dictionary(Of String, String)

    ''' <summary>
    ''' パスの末尾の \ を取り除く
    ''' </summary>
    ''' <param name="path">パス</param>
    ''' <returns>末尾に \ のないパス</returns>
    Public Shared Function PathEndsWithoutBackslash(path As String) As String

        If path Is Nothing Then
            Return ""
        End If
        ' Every trailing '\' or '/' is removed, not just one. For example, "C:\data\\" becomes
        ' "C:\data", and a drive root "C:\" becomes "C:".
        Return path.TrimEnd("\"c, "/"c)

    End Function

End Class
