''' <summary>
''' Keeps the ScheduleItem list keyed by EntryData.AGR_NO and saves it with XmlSerializer as
''' schedule.xml under CEnv.ProgramDataPath. Load merges the file into the existing item objects
''' rather than replacing them. Append and Remove leave an item that is 実行中 or 転送待ち untouched and
''' report that through EN_STATUS. Save and Load each make up to three attempts, pausing one second
''' after every failure.
''' </summary>
Public Class ScheduleList

    Public Enum EN_STATUS
        NORMAL
        TRANSFERRING
        WAIT
    End Enum

    Private m_Items As New List(Of ScheduleItem)
    Public Property Items() As List(Of ScheduleItem)
        Get
            Return m_Items
        End Get
        Set(ByVal value As List(Of ScheduleItem))
            m_Items = value
        End Set
    End Property

    Function Save() As Boolean
        Dim nErr As Integer = 0
        Do
            Try
                ' This check runs at the top of each pass, so after the third failed attempt and
                ' its pause the method returns False.
                If nErr >= 3 Then
                    Return False
                End If

                Dim sFilename As String = System.IO.Path.Combine(CEnv.ProgramDataPath, "schedule.xml")

                Dim xmlSerializer = _
                New System.Xml.Serialization.XmlSerializer(GetType(ScheduleList))

                Using fileStream As New System.IO.FileStream( _
                            sFilename, System.IO.FileMode.Create)

                    xmlSerializer.Serialize(fileStream, Me)
                End Using

            Catch ex As Exception
                nErr += 1
                System.Threading.Thread.Sleep(1000)
                Continue Do
            End Try
            Exit Do
        Loop
        Return True
    End Function

    Function Load() As Boolean
        Dim nErr As Integer = 0
        Do
            Try
                Dim sFilename As String = System.IO.Path.Combine(CEnv.ProgramDataPath, "schedule.xml")

                If nErr >= 3 Then
                    Return False
                End If

                Dim xmlSerializer = _
                    New System.Xml.Serialization.XmlSerializer(GetType(ScheduleList))
                ' A missing file means an empty schedule: the list is cleared and the load counts
                ' as a success.
                If Not System.IO.File.Exists(sFilename) Then
                    m_Items.Clear()
                    Return True
                End If

                Using fileStream As New System.IO.FileStream( _
                sFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim scheduleList As ScheduleList = CType(xmlSerializer.Deserialize(fileStream), ScheduleList)

                    ' Collects every AGR_NO found in the file. Hashtable.Add throws if the file
                    ' repeats one, and the catch then retries as it would for an I/O error.
                    Dim ht As New Hashtable
                    For Each item As ScheduleItem In scheduleList.Items
                        ' Items already in memory take the saved values through Copy. New ones are
                        ' appended in file order, and the list is not re-sorted.
                        If FindItem(item.EntryData.AGR_NO) Is Nothing Then
                            m_Items.Add(item)
                        Else
                            FindItem(item.EntryData.AGR_NO).Copy(item)
                        End If
                        ht.Add(item.EntryData.AGR_NO, item)
                    Next

                    ' Walks backwards so a removal does not shift the indices still to be visited.
                    ' Drops in-memory items whose AGR_NO is absent from the file.
                    For i As Integer = m_Items.Count - 1 To 0 Step -1
                        Dim item As ScheduleItem = m_Items(i)
                        If Not ht.ContainsKey(item.EntryData.AGR_NO) Then
                            m_Items.Remove(item)
                        End If
                    Next

                End Using
            Catch ex As Exception
                nErr += 1
                System.Threading.Thread.Sleep(1000)
                Continue Do
            End Try
            Exit Do
        Loop

        Return True
    End Function

    Private Function FindItem(ByVal sAgrNo As String, list As List(Of ScheduleItem)) As ScheduleItem
        For Each Item As ScheduleItem In list
            If Item.EntryData.AGR_NO = sAgrNo Then
                Return Item
            End If
        Next
        Return Nothing
    End Function
    Function FindItem(ByVal sAgrNo As String) As ScheduleItem

        Return FindItem(sAgrNo, m_Items)
    End Function


    ''' <summary>
    ''' A 実行中 or 転送待ち item is reported and kept. Otherwise the function ends with no Return, so it
    ''' yields EN_STATUS's default, NORMAL. NORMAL is also the result when nothing matches.
    ''' </summary>
    Function Remove(ByVal sAgrNo As String) As EN_STATUS
        Dim Item As ScheduleItem = FindItem(sAgrNo)
        If Item IsNot Nothing Then
            If Item.Status = ScheduleItem.EN_TRANS_STATUS.実行中 Then
                Return EN_STATUS.TRANSFERRING
            ElseIf Item.Status = ScheduleItem.EN_TRANS_STATUS.転送待ち Then
                Return EN_STATUS.WAIT
            End If
            Me.Items.Remove(Item)
        End If
    End Function


    ''' <summary>
    ''' 追加
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Append(oItem As ScheduleItem) As EN_STATUS
        ' An existing item with this AGR_NO that is 実行中 or 転送待ち blocks the call, and oItem is not
        ' added.
        Dim item As ScheduleItem = Me.FindItem(oItem.EntryData.AGR_NO)
        If item IsNot Nothing Then
            If item.Status = ScheduleItem.EN_TRANS_STATUS.実行中 Then
                Return EN_STATUS.TRANSFERRING
            ElseIf item.Status = ScheduleItem.EN_TRANS_STATUS.転送待ち Then
                Return EN_STATUS.WAIT
            End If
            Me.Items.Remove(item)
        End If

        Me.Items.Add(oItem)

        ' List.Sort is not stable, so items with equal ScheduleStartTime may change their relative
        ' order.
        Me.Items.Sort(New SortCompare())

        Return EN_STATUS.NORMAL

    End Function
End Class

Public Class SortCompare
    Inherits System.Collections.Generic.Comparer(Of ScheduleItem)
    ''' <summary>
    ''' Both times become fixed-width yyyyMMddHHmmss digit strings, so string order matches time
    ''' order and StrComp returns -1, 0 or 1. Times that differ only below one second compare as 0.
    ''' </summary>
    Public Overrides Function Compare(x As ScheduleItem, y As ScheduleItem) As Integer
        Dim xScheduleStartTime As String = Format(x.ScheduleStartTime, "yyyyMMddHHmmss")
        Dim yScheduleStartTime As String = Format(y.ScheduleStartTime, "yyyyMMddHHmmss")
        Return StrComp(xScheduleStartTime, yScheduleStartTime)
    End Function
End Class
