''' <summary>
''' 適用要領基準によりファイルの残りのチェックを中止する例外
''' </summary>
Public Class CApplyBasisException
    Inherits ApplicationException

End Class
