' Classifies each character of a string by its Shift_JIS byte width, its digit or letter case, and
' whether CProhibitValidate reports it as prohibited, then answers queries about that result.
' Scanner fills three arrays parallel to the scanned string, one entry per Char, and sets the Has*
' flags. The Get* methods and GetByteLength only read those arrays, so Scanner must run first, and
' each later successful call replaces the previous result. Each Get*Chars method lists its
' matching characters in string order, each wrapped in 「」.
Option Strict On

Imports System.Text

Public Class CCharTypeInfo
    Public Enum CharType
        LOWER_CHAR = 1
        UPPER_CHAR = 2
        NUMBER_CHAR = 3
        OTHER_CHAR = -1
    End Enum

    Public Enum CharSize
        ONE_BYTE_CHAR = 1
        TWO_BYTE_CHAR = 2
    End Enum

    Public Enum CharEnable
        PROHIBIT_CHAR = 1
        ALLOW_CHAR = 2
    End Enum

    ''' <summary>
    ''' Starting at "" makes every Get*Chars method return Nothing and GetByteLength return 0 before
    ''' any scan, so the arrays below are never read while still Nothing.
    ''' </summary>
    Dim m_Target As String = ""
    ''' <summary>
    ''' The three arrays are indexed like m_Target, so entry i describes m_Target.Chars(i); Scanner
    ''' reallocates them on each call with non-Nothing input.
    ''' </summary>
    Dim m_CharSizeArray() As CharSize
    Dim m_CharTypeArray() As CharType
    Dim m_CharEnableArray() As CharEnable

    Public ReadOnly Property Target() As String
        Get
            Return m_Target
        End Get
    End Property

    ''' <summary>
    ''' The property hands out the field's array itself, so element changes made by a caller show up
    ''' in later Get* and GetByteLength results.
    ''' </summary>
    Public ReadOnly Property CharSizeArray() As CharSize()
        Get
            Return m_CharSizeArray
        End Get
    End Property

    Public ReadOnly Property CharTypeArray() As CharType()
        Get
            Return m_CharTypeArray
        End Get
    End Property

    Public ReadOnly Property CharEnableArray() As CharEnable()
        Get
            Return m_CharEnableArray
        End Get
    End Property

    ''' <summary>
    ''' target_index advances once per array entry, which keeps it on the matching character of
    ''' m_Target. For example, if a scan of "aX" flagged only X, the result is "「X」". The result is
    ''' an empty string when nothing matches, and Nothing when the target is "" or Nothing, since VB
    ''' string comparison treats Nothing as equal to "".
    ''' </summary>
    Public Function GetProhibitChars() As String
        '入力無効文字列を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each enable As CharEnable In m_CharEnableArray
            If enable = CharEnable.PROHIBIT_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    ''' <summary>
    ''' Same walk as GetProhibitChars over the size array. For example, after scanning "aあ" this
    ''' returns "「あ」" and Get1ByteChars returns "「a」".
    ''' </summary>
    Public Function Get2ByteChars() As String
        '2byte文字列を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each size As CharSize In m_CharSizeArray
            If size = CharSize.TWO_BYTE_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    Public Function Get1ByteChars() As String
        '1byte文字列を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each size As CharSize In m_CharSizeArray
            If size = CharSize.ONE_BYTE_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    ''' <summary>
    ''' Only one-byte characters ever receive a type in Scanner, so two-byte letters and digits
    ''' never appear in GetUpperChars, GetLowerChars or GetNumberChars.
    ''' </summary>
    Public Function GetUpperChars() As String
        '大文字を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each type As CharType In m_CharTypeArray
            If type = CharType.UPPER_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    Public Function GetLowerChars() As String
        '小文字を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each type As CharType In m_CharTypeArray
            If type = CharType.LOWER_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    Public Function GetNumberChars() As String
        '数字を返す
        If m_Target = "" Then
            Return Nothing
        End If

        Dim str As StringBuilder = New StringBuilder()
        Dim target_index As Integer = 0
        For Each type As CharType In m_CharTypeArray
            If type = CharType.NUMBER_CHAR Then
                str.Append("「")
                str.Append(m_Target.Chars(target_index))
                str.Append("」")
            End If

            target_index = target_index + 1
        Next

        Return str.ToString
    End Function

    Public Function GetByteLength() As Integer
        '入力したバイト数を返す
        If m_Target = "" Then
            Return 0
        End If

        Dim length As Integer = 0
        ' Sums 1 or 2 per entry; "aあ" gives 1 + 2 = 3. An entry left at 0 by Scanner's warning
        ' branch matches neither case and adds nothing.
        For target_index As Integer = 0 To CharSizeArray.Length - 1
            Select Case CharSizeArray(target_index)
                Case CharSize.ONE_BYTE_CHAR
                    length = length + 1
                Case CharSize.TWO_BYTE_CHAR
                    length = length + 2
            End Select
        Next

        Return length
    End Function

    ''' <summary>
    ''' Scanner sets these flags, but the public setters let callers overwrite them until the next
    ''' scan resets them.
    ''' </summary>
    Dim m_HasProhibitChar As Boolean = False
    Dim m_HasOneByteChar As Boolean = False
    Dim m_HasTwoByteChar As Boolean = False
    Dim m_HasLowerChar As Boolean = False
    Dim m_HasUpperChar As Boolean = False
    Dim m_HasNumberChar As Boolean = False

    Public Property HasProhibitChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasProhibitChar = value
        End Set

        Get
            Return m_HasProhibitChar
        End Get
    End Property

    Public Property HasOneByteChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasOneByteChar = value
        End Set

        Get
            Return m_HasOneByteChar
        End Get
    End Property

    Public Property HasTwoByteChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasTwoByteChar = value
        End Set

        Get
            Return m_HasTwoByteChar
        End Get
    End Property

    Public Property HasLowerChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasLowerChar = value
        End Set

        Get
            Return m_HasLowerChar
        End Get
    End Property

    Public Property HasUpperChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasUpperChar = value
        End Set

        Get
            Return m_HasUpperChar
        End Get
    End Property

    Public Property HasNumberChar() As Boolean
        Set(ByVal value As Boolean)
            m_HasNumberChar = value
        End Set

        Get
            Return m_HasNumberChar
        End Get
    End Property

    Public Function Scanner(ByVal target_str As String) As Boolean
        ' サイズ・タイプの解析
        m_Target = target_str
        ' A Nothing argument returns before the reset, so the flags and arrays keep the previous
        ' scan while m_Target is now Nothing, and the Get* methods then return Nothing.
        If m_Target Is Nothing Then
            Return False
        End If

        ' The Has* flags describe this scan only.
        m_HasProhibitChar = False
        m_HasOneByteChar = False
        m_HasTwoByteChar = False
        m_HasLowerChar = False
        m_HasUpperChar = False
        m_HasNumberChar = False

        Dim length As Integer = target_str.Length
        ' For an empty string the bounds are 0 To -1, which gives zero-length arrays. The loop
        ' then never runs, and the call returns True with every flag False.
        ReDim m_CharSizeArray(0 To length - 1)
        ReDim m_CharTypeArray(0 To length - 1)
        ReDim m_CharEnableArray(0 To length - 1)

        Dim target_index As Integer = 0
        For Each ch As Char In m_Target
            ' The character's width is decided by its Shift_JIS byte count, not by its UTF-16
            ' size.
            Dim ch_len As Integer = Encoding.GetEncoding("Shift_JIS").GetByteCount(ch)

            If ch_len = 1 Then
                m_CharSizeArray(target_index) = CharSize.ONE_BYTE_CHAR
                m_HasOneByteChar = True
                ' The digit test comes first, so a character counts as a digit even if it would
                ' also pass a later test. One-byte characters that pass none of the three tests
                ' keep the array default of 0 as their type.
                If Char.IsNumber(ch) Then
                    m_CharTypeArray(target_index) = CharType.NUMBER_CHAR
                    m_HasNumberChar = True
                ElseIf Char.IsUpper(ch) Then
                    m_CharTypeArray(target_index) = CharType.UPPER_CHAR
                    m_HasUpperChar = True
                ElseIf Char.IsLower(ch) Then
                    m_CharTypeArray(target_index) = CharType.LOWER_CHAR
                    m_HasLowerChar = True
                End If
            ElseIf ch_len = 2 Then
                m_CharSizeArray(target_index) = CharSize.TWO_BYTE_CHAR
                m_HasTwoByteChar = True
            Else
                ' A byte count other than 1 or 2 leaves both size and type at 0. The character is
                ' then counted by neither Get1ByteChars, Get2ByteChars nor GetByteLength, but it
                ' still goes through the prohibition check below.
                CLog.WriteLine(CLog.Level.Warning, "ch_len=" & ch_len)
            End If

            ' CProhibitValidate.GetInstance().IsProhibitedChar()で入力可能か、不可かの判断
            If CProhibitValidate.GetInstance().IsProhibitedChar(ch) = True Then
                ' 入力不可文字の場合 
                m_CharEnableArray(target_index) = CharEnable.PROHIBIT_CHAR
                m_HasProhibitChar = True
            Else
                ' 入力可能文字の場合
                m_CharEnableArray(target_index) = CharEnable.ALLOW_CHAR
            End If

            ' Incremented once per Char in every branch, so all three arrays stay aligned with
            ' m_Target.
            target_index += 1
        Next

        Return True
    End Function

End Class
