''' <summary>
''' キーごとに値のリストを持つマップ（登録順のキーを保持）
''' </summary>
''' <remarks>For Each では DictionaryEntry（Key = キー、Value = List(Of V)）を返す</remarks>
Public Class CGroupList(Of K, V)
    Implements IEnumerable

    ''' <summary>
    ''' キー → 値のリスト
    ''' </summary>
    Private m_Map As New Hashtable

    ''' <summary>
    ''' 登録順のキー
    ''' </summary>
    Private m_KeyList As New List(Of K)

    ''' <summary>
    ''' キーのリストを返す。無いキーの場合は空のリストを登録して返す
    ''' </summary>
    Public ReadOnly Property Item(key As K) As List(Of V)
        Get
            If Not m_Map.ContainsKey(key) Then
                m_Map.Add(key, New List(Of V))
                m_KeyList.Add(key)
            End If
            Return CType(m_Map(key), List(Of V))
        End Get
    End Property

    ''' <summary>
    ''' 登録順のキーを返す
    ''' </summary>
    Public Function GetKeyList() As List(Of K)
        Return New List(Of K)(m_KeyList)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Map.GetEnumerator()
    End Function

End Class
