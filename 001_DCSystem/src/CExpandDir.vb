''' <summary>
''' ワイルドカード（? *）を含むフォルダパスを、実在するフォルダの一覧に展開する。
''' </summary>
Public Class CExpandDir

    ''' <summary>
    ''' 展開されたフォルダ（フルパス）
    ''' </summary>
    Private m_Dirs As New List(Of String)
    ''' <summary>
    ''' Returns the live list, so callers see it cleared and refilled by each Execute call.
    ''' </summary>
    Public ReadOnly Property Dirs() As List(Of String)
        Get
            Return m_Dirs
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' パスを階層ごとに展開する。"C:\data\DRAWING*\SUB?" は DRAWING で始まるフォルダの下の SUB? を全て拾う。
    ''' </summary>
    ''' <param name="path_with_wildcards">ワイルドカードを含むフォルダパス</param>
    ''' <returns>一つでも見つかれば True</returns>
    Public Function Execute(ByVal path_with_wildcards As String) As Boolean
        ' Clearing first means a failed Execute leaves Dirs empty instead of holding the previous
        ' result.
        m_Dirs.Clear()
        Dim parts As String() = path_with_wildcards.Replace("/", "\").Split("\"c)
        ' The root part (drive or empty for "/") never holds a wildcard.
        Dim current As New List(Of String)
        current.Add(parts(0))
        ' Each level replaces current with its matches, so once a level finds nothing, later
        ' levels have no base and the result stays empty.
        For i As Integer = 1 To parts.Length - 1
            Dim part As String = parts(i)
            Dim found As New List(Of String)
            For Each base_dir As String In current
                Dim search_dir As String = base_dir & "\"
                If part.Contains("?") Or part.Contains("*") Then
                    If IO.Directory.Exists(search_dir) Then
                        For Each sub_dir As String In IO.Directory.GetDirectories(search_dir, part)
                            ' The stored path is rebuilt from base_dir plus the bare folder name,
                            ' keeping the caller's spelling of earlier levels.
                            found.Add(base_dir & "\" & IO.Path.GetFileName(sub_dir))
                        Next
                    End If
                ElseIf part = "" OrElse IO.Directory.Exists(search_dir & part) Then
                    ' An empty part keeps the base unchanged, so "C:\data\" splits into "C:",
                    ' "data", "" and yields "C:\data".
                    found.Add(If(part = "", base_dir, base_dir & "\" & part))
                End If
            Next
            current = found
        Next
        m_Dirs.AddRange(current)
        Return 0 < m_Dirs.Count
    End Function

End Class
