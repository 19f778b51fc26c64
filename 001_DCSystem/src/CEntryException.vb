''' <summary>
''' エントリ例外クラス
''' </summary>
Public Class CEntryException
    Inherits System.ApplicationException

    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    ''' <param name="message">メッセージ</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal message As String)
        ' This is thrown by CEntryInfo members that the concrete class has not overridden.
        MyBase.New(message)
    End Sub

End Class
