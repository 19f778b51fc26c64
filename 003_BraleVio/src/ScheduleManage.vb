''' <summary>
''' Drives a saved queue of scheduled file transfers so that only one transfer runs at a time, with
''' one FileTrans kept for each agreement number. Update reloads the list, matches the FileTrans map
''' to it and moves items between 未転送, 転送待ち, 実行中 and 転送失敗. Transfer must follow Update: it uploads
''' the 実行中 item and drops finished ones. Progress returns through FileTrans events, and the private
''' handlers turn each one into a status change, a save and a re-raised event that carries the
''' matching ScheduleItem. The list is saved after any pass that changes an item.
''' </summary>
Public Class ScheduleManage
    ' イベント定義
    Public Event StartTransfer(ByVal sc As DorviRel.ScheduleItem, ByVal trans As FileTrans, ByVal e As EventTransArgs)
    Public Event Transferring(ByVal sc As DorviRel.ScheduleItem, ByVal trans As FileTrans, ByVal e As EventTransArgs)
    Public Event EndTransfer(ByVal sc As DorviRel.ScheduleItem, ByVal trans As FileTrans, ByVal e As EventTransArgs)
    Public Event ErrorTransfer(ByVal sc As DorviRel.ScheduleItem, ByVal trans As FileTrans, ByVal e As EventTransArgs)
    ''' <summary>
    ''' Raised only for agreement numbers that appear after the first Update, so entries already
    ''' present at startup are not reported.
    ''' </summary>
    Public Event AddNewSchedule(ByVal sc As DorviRel.ScheduleItem)

    Private m_ScheduleList As DorviRel.ScheduleList
    ''' <summary>
    ''' Stays True until an Update gets past loading; it limits the stale 実行中 cleanup to startup and
    ''' keeps AddNewSchedule from firing for the initial list.
    ''' </summary>
    Private m_bFirstUpdate As Boolean = True

    ' 転送内容の管理リスト
    Private m_TransFuncList As Dictionary(Of String, FileTrans)

    Public ReadOnly Property ScheduleList() As DorviRel.ScheduleList
        Get
            Return m_ScheduleList
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary, so any change made through it is seen by the next Update and
    ''' Transfer.
    ''' </summary>
    Public ReadOnly Property TransFuncList() As Dictionary(Of String, FileTrans)
        Get
            Return m_TransFuncList
        End Get
    End Property

    Public Sub New()
        m_ScheduleList = New DorviRel.ScheduleList
        m_TransFuncList = New Dictionary(Of String, FileTrans)
    End Sub

    ''' <summary>
    ''' Reloads the schedule, keeps one FileTrans per AGR_NO, and advances statuses so that at most
    ''' one item is 実行中. Returns False if the load or the save fails.
    ''' </summary>
    Public Function Update() As Boolean
        Dim bRetCode As Boolean
        Dim bChangeFlg As Boolean = False

        bRetCode = m_ScheduleList.Load()
        ' Returning here leaves m_bFirstUpdate unchanged, so after a failed first load the startup
        ' cleanup still runs on the next call.
        If bRetCode = False Then
            Return False
        End If

        ' A 実行中 status can only be left over from a previous run on the first call. On
        ' later calls it marks the live transfer and must not be touched.
        If m_bFirstUpdate Then
            ' 起動時にロード直後に転送中フラグが上がっていたら転送はキャンセルされたとみなす
            ' スリープや電源オフなど考えられる
            For Each sc As DorviRel.ScheduleItem In m_ScheduleList.Items
                If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中 Then
                    sc.ErrorTitle = "前回の転送中にシステムが終了しました"
                    sc.ErrorMsg = "以下の理由が考えられます。" + vbCr _
                        + "・転送中にPCがシステムダウンした" + vbCr _
                        + "・転送中にサスペンド、スリープモードに移行した" + vbCr _
                        + vbCr _
                        + "転送スケジュールの再設定を行ってください。"

                    sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送失敗
                    bChangeFlg = True
                End If
            Next
        End If

        ' Collects the agreement numbers of the freshly loaded list; Hashtable.Add throws if two
        ' items share an AGR_NO.
        Dim itemsByAgrNo As New Hashtable
        For Each si As DorviRel.ScheduleItem In m_ScheduleList.Items
            If m_TransFuncList.ContainsKey(si.EntryData.AGR_NO) = False Then
                Dim ft As New FileTrans(si.EntryData.AGR_NO)
                m_TransFuncList.Add(si.EntryData.AGR_NO, ft)

                If m_bFirstUpdate = False Then
                    RaiseEvent AddNewSchedule(si)
                End If

                ' Handlers are attached only when a FileTrans is first created, and they are
                ' detached in the removal loop below, so each kept entry has one subscription.
                AddHandler ft.StartTransfer, AddressOf Me.File_StartTransfer
                AddHandler ft.Transferring, AddressOf Me.File_Transferring
                AddHandler ft.EndTransfer, AddressOf Me.File_EndTransfer
                AddHandler ft.ErrorTransfer, AddressOf Me.File_ErrorTransfer
            End If
            itemsByAgrNo.Add(si.EntryData.AGR_NO, si)
        Next

        ' m_ScheduleListにないデータを消去
        For i As Integer = (m_TransFuncList.Count - 1) To 0 Step -1
            ' Counts down by index so a removal only touches positions already checked; detaching
            ' the handlers means a dropped FileTrans no longer calls back into this class.
            Dim key As String = m_TransFuncList.Keys.ElementAtOrDefault(i)
            If itemsByAgrNo.ContainsKey(key) = False Then
                Dim ft As FileTrans = m_TransFuncList.Item(key)
                RemoveHandler ft.StartTransfer, AddressOf Me.File_StartTransfer
                RemoveHandler ft.Transferring, AddressOf Me.File_Transferring
                RemoveHandler ft.EndTransfer, AddressOf Me.File_EndTransfer
                RemoveHandler ft.ErrorTransfer, AddressOf Me.File_ErrorTransfer
                m_TransFuncList.Remove(key)
            End If
        Next

        ' 即時 items in 未転送 start or queue at once, before the start-time check, so they are
        ' never failed for being late.
        For Each sc As DorviRel.ScheduleItem In m_ScheduleList.Items
            ' 定期ファイル配信でかつ、状態がHOLD時（先頭で定期はHOLD）
            If sc.Type = DorviRel.ScheduleItem.EN_TRANS_TYPE.即時 And sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.未転送 Then
                ' 転送チェック
                If GetTransferringItem() Is Nothing Then
                    ' Within one pass, list order decides who runs first: once an item is set 実行中
                    ' here, GetTransferringItem finds it and every later item in the pass goes to
                    ' 転送待ち.
                    sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中
                Else
                    sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち
                End If
                bChangeFlg = True
            End If
            ' 転送開始時刻になっていてかつ、状態が保留の場合は転送開始
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.未転送 And sc.ScheduleStartTime <= Now Then
                ' With a start time of 10:00:00, a pass at 10:00:40 gives 0 and the item runs or
                ' waits, while a pass at 10:01:30 gives 1 and the item fails. Only items still in
                ' 未転送 reach this check, so 転送待ち items that were queued in time are never failed
                ' for being late.
                If DateDiff(DateInterval.Minute, sc.ScheduleStartTime, Now) >= 1 Then
                    ' 1分以上遅れていたら開始させない（手動変更、休みからの復帰、スリープ状態など）
                    sc.ErrorTitle = "予定時刻に転送を開始できませんでした"
                    sc.ErrorMsg = "以下の理由が考えられます。" _
                        + vbCr + "・転送開始予定時刻に本システムが稼働していなかった" _
                        + vbCr + "・開始予定時刻を過去の日付に変更した" _
                        + vbCr + "・サスペンド、スリープモードに移行していた" _
                        + vbCr _
                        + vbCr + "転送スケジュールの再設定を行ってください。"
                    sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送失敗
                Else
                    ' 転送チェック
                    If GetTransferringItem() Is Nothing Then
                        sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中
                    Else
                        sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち
                    End If
                End If
                bChangeFlg = True
            End If
            ' 待機中で転送中がない場合は転送開始
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち And GetTransferringItem() Is Nothing Then
                sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中
                bChangeFlg = True
            End If
        Next
        ' Cleared even when nothing changed, so AddNewSchedule fires from the second successful
        ' Update onward.
        m_bFirstUpdate = False
        If bChangeFlg Then
            ' Saves only when a status changed, so a pass with nothing to do writes nothing.
            bRetCode = m_ScheduleList.Save()
            If bRetCode = False Then
                Return False
            End If
        End If
        Return True
    End Function

    ' 転送実施
    ' ＊Updateの後で呼び出すこと
    Public Function Transfer() As Boolean
        Dim bRetCode As Boolean
        Dim bChangeFlg As Boolean = False

        ' Only the first 実行中 item is uploaded. Item throws if Update has not yet added a
        ' FileTrans for its AGR_NO.
        For i As Integer = 0 To (m_ScheduleList.Items.Count - 1)
            Dim sc As DorviRel.ScheduleItem = m_ScheduleList.Items.Item(i)
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中 Then
                Dim ft As FileTrans = m_TransFuncList.Item(sc.EntryData.AGR_NO)

                ' 実行管理クラスを実行
                ft.Upload(Me)
                ' Marked as changed after any upload call, so the list is saved whether or not the
                ' status moved.
                bChangeFlg = True
                Exit For
            End If
        Next i

        ' 終了チェック
        For i As Integer = (m_ScheduleList.Items.Count - 1) To 0 Step -1
            Dim sc As DorviRel.ScheduleItem = m_ScheduleList.Items.Item(i)
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送済 Then
                ' 終了なら削除
                m_ScheduleList.Items.Remove(sc)
                bChangeFlg = True
            End If
        Next i
        If bChangeFlg Then
            bRetCode = m_ScheduleList.Save()
            If bRetCode = False Then
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns the first 実行中 item in list order, or Nothing when idle. Callers use it as
    ''' the busy check.
    ''' </summary>
    Public Function GetTransferringItem() As DorviRel.ScheduleItem
        For Each sc As DorviRel.ScheduleItem In m_ScheduleList.Items
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.実行中 Then
                Return sc
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first 転送待ち item in list order, or Nothing when none is queued.
    ''' </summary>
    Public Function GetStandbyItem() As DorviRel.ScheduleItem
        For Each sc As DorviRel.ScheduleItem In m_ScheduleList.Items
            If sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送待ち Then
                Return sc
            End If
        Next
        Return Nothing
    End Function

    Private Sub File_StartTransfer(ByVal sender As Object, ByVal e As EventTransArgs)
        ' Finds the item by the sender's AGR_NO, the key its FileTrans was created with in Update;
        ' StartTime is saved before listeners hear of the start.
        Dim sc As DorviRel.ScheduleItem = m_ScheduleList.FindItem(DirectCast(sender, FileTrans).AGR_NO)
        sc.StartTime = Now
        m_ScheduleList.Save()
        RaiseEvent StartTransfer(sc, DirectCast(sender, FileTrans), e)
    End Sub

    ''' <summary>
    ''' Only forwards progress; nothing is changed or saved here, so frequent progress events cost
    ''' no file writes.
    ''' </summary>
    Private Sub File_Transferring(ByVal sender As Object, ByVal e As EventTransArgs)
        Dim sc As DorviRel.ScheduleItem = m_ScheduleList.FindItem(DirectCast(sender, FileTrans).AGR_NO)
        RaiseEvent Transferring(sc, DirectCast(sender, FileTrans), e)
    End Sub

    Private Sub File_EndTransfer(ByVal sender As Object, ByVal e As EventTransArgs)
        Dim sc As DorviRel.ScheduleItem = m_ScheduleList.FindItem(DirectCast(sender, FileTrans).AGR_NO)
        ' 転送済 items are removed from the list by the next Transfer call.
        sc.EndTime = Now
        sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送済
        ' Saved before EndTransfer is raised, so a listener that reads the stored list sees 転送済
        ' and the end time.
        m_ScheduleList.Save()
        RaiseEvent EndTransfer(sc, DirectCast(sender, FileTrans), e)
    End Sub


    Private Sub File_ErrorTransfer(ByVal sender As Object, ByVal e As EventTransArgs)
        Dim sc As DorviRel.ScheduleItem = m_ScheduleList.FindItem(DirectCast(sender, FileTrans).AGR_NO)
        ' The FileTrans message becomes the item's detail text under a fixed title, the same
        ' ErrorTitle and ErrorMsg pair that the failures in Update fill in.
        sc.ErrorMsg = e.Message
        sc.ErrorTitle = "転送中にエラーが発生しました"
        ' Unlike 転送済 items, 転送失敗 items are not removed by Transfer.
        sc.Status = DorviRel.ScheduleItem.EN_TRANS_STATUS.転送失敗
        ' Saved before ErrorTransfer is raised; as 転送失敗, the item matches none of the status
        ' checks in Update or Transfer until its status is changed elsewhere.
        m_ScheduleList.Save()


        RaiseEvent ErrorTransfer(sc, DirectCast(sender, FileTrans), e)
    End Sub


End Class
