' Holds one scheduled transfer: the EntryData to send, whether it runs at once or at a set time,
' its transfer status, planned and actual start and end times, error text and a last-update time.
' Handlers can subscribe to ChangeStatus and ChangeScheduleStartTime, which the Status and
' ScheduleStartTime setters raise. The constructors and Copy write the backing fields directly, so
' they never raise either event. ScheduleList stores these items, serializes them to XML and
' refreshes existing instances in place with Copy.
Imports DorviRel.ServiceReference1

Public Class ScheduleItem

    Public Enum EN_TRANS_TYPE
        即時
        時刻指定
    End Enum

    ''' <summary>
    ''' 未転送 is the first member, so it is also the value m_Status holds before any assignment.
    ''' ScheduleList will not replace or remove an item whose status is 実行中 or 転送待ち.
    ''' </summary>
    Public Enum EN_TRANS_STATUS
        未転送
        転送待ち
        実行中
        転送済
        転送失敗
    End Enum

    ' 送信中状態を表すイベント
    Public Event ChangeStatus(ByVal Sender As ScheduleItem, _
        ByVal e As System.EventArgs)
    Public Event ChangeScheduleStartTime(ByVal Sender As ScheduleItem, _
        ByVal e As System.EventArgs)


    Private m_Version As Integer
    Private m_EntryData As EntryData
    Private m_Type As EN_TRANS_TYPE
    Private m_Status As EN_TRANS_STATUS
    Private m_WorkName As String
    Private m_ScheduleStartTime As Date
    Private m_StartTime As Date
    Private m_EndTime As Date
    Private m_ErrorTitle As String
    Private m_ErrorMsg As String
    Private m_UpdateDate As Date
    Public Property Version() As Integer
        Get
            Return m_Version
        End Get
        Set(ByVal value As Integer)
            m_Version = value
        End Set
    End Property

    Public Property EntryData() As EntryData
        Get
            Return m_EntryData
        End Get
        Set(ByVal value As EntryData)
            m_EntryData = value
        End Set
    End Property

    Public Property Type() As EN_TRANS_TYPE
        Get
            Return m_Type
        End Get
        Set(ByVal value As EN_TRANS_TYPE)
            m_Type = value
        End Set
    End Property

    Public Property Status() As EN_TRANS_STATUS
        Get
            Return m_Status
        End Get
        Set(ByVal value As EN_TRANS_STATUS)
            ' The old value is kept so the event fires only on a real change; assigning the
            ' current status again raises nothing.
            Dim oldState As EN_TRANS_STATUS = m_Status
            m_Status = value
            If oldState <> m_Status Then
                RaiseEvent ChangeStatus(Me, _
                    New System.EventArgs())

            End If
        End Set
    End Property

    Public Property WorkName() As String
        Get
            Return m_WorkName
        End Get
        Set(ByVal value As String)
            m_WorkName = value
        End Set
    End Property

    Public Property ScheduleStartTime() As Date
        Get
            Return m_ScheduleStartTime
        End Get
        Set(ByVal value As Date)
            ' As with Status, ChangeScheduleStartTime is raised only when the new time differs
            ' from the stored one.
            Dim oldScheduleStartTime As Date = m_ScheduleStartTime
            m_ScheduleStartTime = value
            If oldScheduleStartTime <> m_ScheduleStartTime Then
                RaiseEvent ChangeScheduleStartTime(Me, _
                    New System.EventArgs())

            End If
        End Set
    End Property

    Public Property StartTime() As Date
        Get
            Return m_StartTime
        End Get
        Set(ByVal value As Date)
            m_StartTime = value
        End Set
    End Property

    Public Property EndTime() As Date
        Get
            Return m_EndTime
        End Get
        Set(ByVal value As Date)
            m_EndTime = value
        End Set
    End Property

    Public Property ErrorTitle() As String
        Get
            Return m_ErrorTitle
        End Get
        Set(ByVal value As String)
            m_ErrorTitle = value
        End Set
    End Property

    Public Property ErrorMsg() As String
        Get
            Return m_ErrorMsg
        End Get
        Set(ByVal value As String)
            m_ErrorMsg = value
        End Set
    End Property

    Public Property UpdateDate() As Date
        Get
            Return m_UpdateDate
        End Get
        Set(ByVal value As Date)
            m_UpdateDate = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to rebuild items from schedule.xml.
    ''' Fields not set here keep their defaults: Status 未転送, dates Date.MinValue, strings Nothing.
    ''' </summary>
    Public Sub New()
        m_Version = 1
    End Sub
    Public Sub New(ByVal Entry As EntryData, enType As EN_TRANS_TYPE, sWorkName As String, dtScheduleStart As Date)
        m_Version = 1

        m_EntryData = Entry
        m_Type = enType
        m_WorkName = sWorkName
        m_ScheduleStartTime = dtScheduleStart
        ' Nothing assigned to a Date gives Date.MinValue, so a new item holds that value in both
        ' StartTime and EndTime.
        m_StartTime = Nothing
        m_EndTime = Nothing
        m_Status = EN_TRANS_STATUS.未転送
        m_ErrorTitle = ""
        m_ErrorMsg = ""
        m_UpdateDate = Now()
    End Sub

    ''' <summary>
    ''' Overwrites every field except Version with the values from src. Direct field writes keep
    ''' this object's identity and its subscribers, but no ChangeStatus or ChangeScheduleStartTime
    ''' is raised, even if those values change.
    ''' </summary>
    Public Sub Copy(src As ScheduleItem)

        m_EntryData = src.EntryData
        m_Type = src.Type
        m_WorkName = src.WorkName
        m_ScheduleStartTime = src.ScheduleStartTime
        m_StartTime = src.StartTime
        m_EndTime = src.EndTime
        m_Status = src.Status
        m_ErrorTitle = src.ErrorTitle
        m_ErrorMsg = src.ErrorMsg
        m_UpdateDate = src.UpdateDate
    End Sub

End Class
