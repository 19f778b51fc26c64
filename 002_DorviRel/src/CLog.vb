Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' ログ出力（ログファイル、メッセージボックス、デバッグ用ダンプ）
''' </summary>
Public Class CLog

    ''' <summary>
    ''' ログのレベル。呼出し元ごとに綴りが異なるため、同じ重さの名前は同じ値にしている
    ''' </summary>
    Public Enum Level
        ''' <summary>
        ''' The numeric value of each level is also its index into m_LevelNames, so every spelling
        ''' here must stay within 0 to 5. A value outside that range makes the name lookup in
        ''' WriteLine throw, and WriteLine's Catch then drops that line without a trace.
        ''' </summary>
        Debug = 0
        DEBUG_ = 0
        Trace = 0
        Normal = 0
        Info = 1
        QUESTION = 2
        Warning = 3
        BadUse = 3
        [Error] = 4
        Err = 4
        ErrConst = 4
        ERR_EXCEPTION = 4
        EXCEPT = 4
        EXCEPTION = 4
        ERR_CRITICAL = 5
        Fatal = 5
    End Enum

    ''' <summary>
    ''' レベルの表示名（Level の値の順）
    ''' </summary>
    Private Shared ReadOnly m_LevelNames() As String = {"DEBUG", "INFO", "QUESTION", "WARNING", "ERROR", "CRITICAL"}

    ''' <summary>
    ''' ログファイル（Init 前と Close 後は Nothing）
    ''' </summary>
    Private Shared m_Writer As StreamWriter = Nothing

    ''' <summary>
    ''' ログファイルのフォルダ（ダンプの出力先）
    ''' </summary>
    Private Shared m_LogDir As String = ""

    ''' <summary>
    ''' Init, Close and WriteLine all lock on this object. Lines from different threads therefore
    ''' never interleave, and the writer cannot be closed or replaced while a line is being written.
    ''' </summary>
    Private Shared ReadOnly m_Lock As New Object

    ''' <summary>
    ''' ログを開く（追記）。ヘッダ行を書く
    ''' </summary>
    ''' <param name="header">ヘッダ（バージョンなど）</param>
    ''' <param name="log_file_fullname">ログファイルのフルパス</param>
    ''' <returns>成功時 True</returns>
    Public Shared Function Init(header As String, log_file_fullname As String) As Boolean

        SyncLock m_Lock
            Try
                ' Calling Init again closes the file opened by the previous Init before a new one
                ' is opened, so the old handle is released.
                Close()
                m_LogDir = Path.GetDirectoryName(log_file_fullname)
                ' CreateDirectory does nothing if the folder already exists, so Init can be called
                ' on an existing log folder.
                Directory.CreateDirectory(m_LogDir)
                m_Writer = New StreamWriter(log_file_fullname, True, System.Text.Encoding.UTF8)
                ' The second StreamWriter argument True appends to an existing log instead of
                ' overwriting it. AutoFlush pushes each line to disk as soon as it is written, so
                ' the log is complete up to a crash.
                m_Writer.AutoFlush = True
            Catch ex As Exception
                ' On failure the writer stays Nothing, which turns WriteLine and DumpOpen into
                ' no-ops instead of errors.
                m_Writer = Nothing
                Return False
            End Try
        End SyncLock

        ' This runs after the SyncLock is released. It only writes if the open above succeeded,
        ' because every failure path has already returned False.
        WriteLine(Level.Info, "start " & header)

        Return True

    End Function

    ''' <summary>
    ''' ログを閉じる
    ''' </summary>
    Public Shared Sub Close()

        SyncLock m_Lock
            If m_Writer IsNot Nothing Then
                m_Writer.Close()
                m_Writer = Nothing
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' ログに１行書く（ログが開いていない場合は何もしない）
    ''' </summary>
    ''' <param name="log_level">レベル</param>
    ''' <param name="text">内容</param>
    Public Shared Sub WriteLine(log_level As Level, text As String)

        SyncLock m_Lock
            ' Logging before Init or after Close is silently ignored, so callers never need to
            ' check whether the log is open.
            If m_Writer Is Nothing Then
                Return
            End If
            Try
                Dim caller As String = ""
                ' Frame 1 is the method that called WriteLine. When WriteLine is reached through
                ' WriteMessage or Init, the recorded caller is CLog.WriteMessage or CLog.Init, not
                ' the code that called them.
                Dim frame As New StackFrame(1)
                If frame.GetMethod() IsNot Nothing Then
                    caller = frame.GetMethod().DeclaringType.Name & "." & frame.GetMethod().Name
                End If
                ' The line has four tab-separated columns: the local time to the millisecond, the
                ' level name from m_LevelNames, Class.Method of the caller, and the text.
                m_Writer.WriteLine(Now.ToString("yyyy/MM/dd HH:mm:ss.fff") & vbTab & m_LevelNames(CInt(log_level)) & vbTab & caller & vbTab & text)
            Catch ex As Exception
            End Try
        End SyncLock

    End Sub

    ''' <summary>
    ''' ログに書き、メッセージボックスを表示する
    ''' </summary>
    ''' <returns>ユーザーの選択</returns>
    Public Shared Function WriteMessage(log_level As Level, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, default_button As MessageBoxDefaultButton) As DialogResult

        ' The message is logged before the dialog opens, so it is recorded even if the modal box
        ' is never answered.
        WriteLine(log_level, caption & " " & text)

        Dim result As DialogResult = MessageBox.Show(text, caption, buttons, icon, default_button)

        ' The user's choice is logged by its enum name, for example "result=Yes".
        WriteLine(log_level, "result=" & result.ToString)

        Return result

    End Function

    ''' <summary>
    ''' デバッグ用ダンプファイルをログのフォルダに開く
    ''' </summary>
    ''' <param name="dump_filename">ファイル名</param>
    ''' <param name="append">追記する場合 True</param>
    ''' <returns>ライター（ログが開いていない場合、失敗時 Nothing）</returns>
    Public Shared Function DumpOpen(dump_filename As String, append As Boolean) As StreamWriter

        ' Dump files are only created while the log is open, and they go into the same folder. The
        ' caller owns the returned writer and must close it.
        If m_Writer Is Nothing Then
            Return Nothing
        End If

        Try
            ' When append is False, an existing dump with the same name is overwritten. Any open
            ' failure is logged as a warning and turned into Nothing.
            Return New StreamWriter(Path.Combine(m_LogDir, dump_filename), append, System.Text.Encoding.UTF8)
        Catch ex As Exception
            WriteLine(Level.Warning, ex.Message)
        End Try

        Return Nothing

    End Function

End Class
