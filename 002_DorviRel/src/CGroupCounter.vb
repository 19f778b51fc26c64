''' <summary>
''' Counts how often each string key has been added by appending the key to its own group list,
''' while a separate hashtable remembers every key ever added so the keys can be enumerated.
''' Clearing empties a group's list but leaves the key in the table, so Keys and Dump still report
''' it, with count 0.
''' </summary>
Public Class CGroupCounter
    Dim m_GroupList As New CGroupList(Of String, String)

    Dim m_KeyTable As New Hashtable


    Public Function Add(ByVal key As String) As Integer ' return this key count

        m_GroupList.Item(key).Add(key)

        ' The check is needed because Hashtable.Add throws on a duplicate key.
        If m_KeyTable.Contains(key) = False Then
            m_KeyTable.Add(key, key)
        End If

        Return CountByKey(key)
    End Function
    Public ReadOnly Property Keys As ICollection
        Get
            Return m_KeyTable.Keys
        End Get
    End Property

    Public Function Clear(ByVal target_key As String) As Boolean

        m_GroupList.Item(target_key).Clear()
        Return True
    End Function


    Public Function ClearStartWith(ByVal target_key As String) As Boolean

        ' Keys are never removed here, so the enumeration is not changed while looping.
        For Each key As String In m_KeyTable.Keys
            If key.StartsWith(target_key) Then
                Clear(key)
            End If
        Next
        Return True
    End Function
    Public Function CountByKey(ByVal key As String) As Integer
        Dim lis As List(Of String) = m_GroupList.Item(key)

        If lis Is Nothing Then
            Return 0
        Else
            Return lis.Count
        End If

    End Function

    Public Function Dump() As Boolean

        For Each key As String In m_KeyTable.Keys
            Console.WriteLine("key:" & key & " count:" & CountByKey(key))
        Next

        Return True
    End Function
End Class
