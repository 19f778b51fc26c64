#Region "複数年"
''' <summary>
'''     複数年情報
''' </summary>
Public Class CMultiYearRecord
    ''' <summary>
    '''     年度込みDTDファイル名
    ''' </summary>
    Private m_DtdFilename As String
    ''' <summary>
    '''     年度込みDTDファイル名
    ''' </summary>
    Public Property DtdFilename() As String
        Get
            Return Me.m_DtdFilename
        End Get
        Set(ByVal Value As String)
            Me.m_DtdFilename = Value
        End Set
    End Property
    ''' <summary>
    '''     適用元号
    ''' </summary>
    Private m_ApplyBasis As String
    ''' <summary>
    '''     適用元号
    ''' </summary>
    Public Property ApplyBasis() As String
        Get
            Return Me.m_ApplyBasis
        End Get
        Set(ByVal Value As String)
            Me.m_ApplyBasis = Value
        End Set
    End Property
    ''' <summary>
    '''     年度
    ''' </summary>
    Private m_JpYear As String
    ''' <summary>
    '''     年度
    ''' </summary>
    Public Property JpYear() As String
        Get
            Return Me.m_JpYear
        End Get
        Set(ByVal Value As String)
            Me.m_JpYear = Value
        End Set
    End Property
    ''' <summary>
    '''     業務名
    ''' </summary>
    Private m_TitleName As String
    ''' <summary>
    '''     業務名
    ''' </summary>
    Public Property TitleName() As String
        Get
            Return Me.m_TitleName
        End Get
        Set(ByVal Value As String)
            Me.m_TitleName = Value
        End Set
    End Property
    ''' <summary>
    '''     業務年月
    ''' </summary>
    Private m_TitleYearMonth As String
    ''' <summary>
    '''     業務年月
    ''' </summary>
    Public Property TitleYearMonth() As String
        Get
            Return Me.m_TitleYearMonth
        End Get
        Set(ByVal Value As String)
            Me.m_TitleYearMonth = Value
        End Set
    End Property
    ''' <summary>
    '''     文字列表現を返す
    ''' </summary>
    Public Overrides Function ToString() As String
        ' VB's & operator turns a Nothing field into an empty string, so unset fields leave only
        ' their separating spaces and this never fails on missing values.
        Return m_TitleName & " " & m_TitleYearMonth & " " & m_ApplyBasis & " " & m_DtdFilename
    End Function
    ''' <summary>
    ''' DTDファイル名ヘッダを返す
    ''' </summary>
    Public Function DtdNameHeader() As String
        ' Builds the leading part of DtdFilename up to, but not including, the first digit or
        ' underscore; for example "abc12_x.dtd" gives "abc" and "ab_3" gives "ab".
        Dim Work As String = ""
        ' DtdFilename must be set first, since ToCharArray is called on it directly; an empty name
        ' gives an empty result.
        For Each C As Char In m_DtdFilename.ToCharArray
            ' Char.IsNumber also accepts non-ASCII numeric characters such as full-width digits,
            ' and &H5F is the underscore.
            If Char.IsNumber(C) = True Or C = Chr(&H5F) Then
                Exit For
            Else
                Work = Work & C
            End If
        Next

        ' If no digit or underscore occurs, the whole file name comes back unchanged.
        Return Work
    End Function
    ''' <summary>
    '''     年度を返す
    ''' </summary>
    ''' <returns>年度</returns>
    Public Function GetYear() As String
        ' Only Nothing is screened here, so a non-null ApplyBasis must be at least six characters
        ' long or Substring throws.
        If m_ApplyBasis Is Nothing Then
            Return Nothing
        Else
            ' Takes the four characters starting at index 2, so "AB1234XY" yields "1234".
            Return m_ApplyBasis.Substring(2, 4)
        End If
    End Function
    ''' <summary>
    '''     年度を整数値で返す
    ''' </summary>
    ''' <returns>年度（上手く行かない場合は０）</returns>
    Public Function GetYearInteger() As Integer
        Dim YearString As String = GetYear()
        If YearString Is Nothing = True Then
            Return 0
        Else
            Dim YearValue As Integer
            ' Zero is used as the single failure value, so a parsed year of 0 is folded into the
            ' same result as Nothing or non-numeric text; for example "12ab" and "0000" both
            ' return 0.
            If Integer.TryParse(YearString, YearValue) = False OrElse YearValue = 0 Then
                Return 0
            Else
                Return YearValue
            End If
        End If
    End Function
End Class
''' <summary>
'''     複数年複数DTD情報
''' </summary>
Public Class CMultiDtdRecord
    Inherits CMultiYearRecord
    ''' <summary>
    '''     DTDサフィックス
    ''' </summary>
    Private m_DtdSuffix As String
    ''' <summary>
    '''     DTDサフィックス
    ''' </summary>
    Public Property DtdSuffix() As String
        Get
            ' Adds a suffix to the base record without changing how the inherited year or
            ' file-name helpers compute their results.
            Return Me.m_DtdSuffix
        End Get
        Set(ByVal Value As String)
            Me.m_DtdSuffix = Value
        End Set
    End Property
End Class
#End Region
