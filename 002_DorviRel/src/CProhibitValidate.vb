Imports System.Text
Imports System.IO

''' <summary>
''' 使用可能な不正文字列クラス
''' </summary>
Public Class CProhibitValidate
    Private m_AllowedCharsList As List(Of String)
    ''' <summary>
    ''' Created when the type initializes, so GetInstance normally hands back this one instance
    ''' and the file is read once.
    ''' </summary>
    Private Shared m_Singleton As CProhibitValidate = New CProhibitValidate()
    Private Sub New()
        Init()
    End Sub

    Private Sub Init()

        Try
            m_AllowedCharsList = getAllowedChars()
        Catch ex As Exception
            CLog.WriteLine(CLog.Level.Warning, ex.Message)
        End Try

    End Sub

    Private Function getAllowedChars() As List(Of String)

        ' Only Init calls this, and there the field is still Nothing, so the file is always
        ' read.
        If IsNothing(m_AllowedCharsList) = True Then

            Try
                Dim reading_chars As List(Of String) = New List(Of String)
                ' Each line is stored whole and untrimmed. Contains later compares a
                ' one-character string, so a line matches only if it holds exactly that
                ' character.
                Dim reader As StreamReader = New StreamReader(CFiles.GetFilesDir() + "\valid-2byte-chars.txt", Encoding.GetEncoding("shift_jis"))

                Do While reader.Peek() >= 0
                    Dim line As String = reader.ReadLine()
                    reading_chars.Add(line)
                Loop

                reader.Close()
                Return reading_chars
            Catch ex As Exception
                ' If the read fails, the warning is logged and Nothing is returned, so the
                ' list stays unset.
                CLog.WriteLine(CLog.Level.Warning, ex.Message)
            End Try

        End If

        Return m_AllowedCharsList
    End Function

    ''' <summary>
    ''' インスタンス取得
    ''' </summary>
    Public Shared Function GetInstance() As CProhibitValidate

        If m_Singleton Is Nothing Then
            m_Singleton = New CProhibitValidate()
        End If

        Return m_Singleton

    End Function

    ''' <summary>
    ''' byte配列を符号なしバイト配列に変換
    ''' 9BD60032 -＞ 155, 214, 0, 50
    ''' </summary>
    ''' <param name="bytes">バイト配列</param>
    ''' <returns>符号なしバイト配列</returns>
    Private Function AsUnsignedBytes(ByVal bytes As Byte()) As Integer()
        Dim vals As Integer() = New Integer(bytes.Length - 1) {}
        For i As Integer = 0 To bytes.Length - 1
            ' Byte is already 0 to 255, so the mask keeps each value as it is: &H9B gives 155.
            vals(i) = bytes(i) And &HFF
        Next
        Return vals
    End Function

    ''' <summary>
    ''' 使用できない文字かを判定する
    ''' ※InputValidator_Productionから持ってきた
    ''' </summary>
    Public Function IsProhibitedChar(ByVal test_ch As Char) As Boolean

        Dim ch As String = test_ch.ToString()
        Dim test_val As Integer() = AsUnsignedBytes(Encoding.GetEncoding("Shift_JIS").GetBytes(ch))

        ' One Shift_JIS byte means a single-byte character. Values 0 to 126 are allowed and
        ' higher ones are prohibited.
        If test_val.Length = 1 Then
            Return test_val(0) > 126
        Else
            ' A multi-byte character is prohibited only when it is absent from the loaded list. Without a
            ' list (its file could not be read) it is not judged and gives False.
            Return (m_AllowedCharsList IsNot Nothing AndAlso m_AllowedCharsList.Contains(ch) = False)
        End If

    End Function

End Class
