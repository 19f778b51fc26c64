''' <summary>
''' 台帳（一覧表）に表示する項目（列）を選ぶ画面。選んだ内容は SELECT_FIELD.XML に保存する。
''' </summary>
Public Class FrmSelectField

    ''' <summary>
    ''' 一覧表の列の表示・非表示（列名 → 表示するか）。OK で閉じたとき、画面の選択を反映する
    ''' </summary>
    Private m_FieldMap As Dictionary(Of String, Boolean)

    ''' <summary>
    ''' 列名の一覧と、保存されている表示・非表示（無い列は表示）を並べる
    ''' </summary>
    ''' <param name="title_list">一覧表の列名（表示順）</param>
    ''' <param name="field_map">保存されている表示・非表示（CSelectFieldManager.Map）</param>
    Public Sub New(ByVal title_list As List(Of String), ByVal field_map As Dictionary(Of String, Boolean))
        InitializeComponent()
        ' A new map is built so it holds exactly the given columns. Saved entries for columns not
        ' in title_list are dropped.
        m_FieldMap = New Dictionary(Of String, Boolean)
        For Each title As String In title_list
            Dim visible_flag As Boolean = True
            ' TryGetValue sets the output to False on a miss, so it is set back to True here.
            ' Columns with no saved setting are therefore shown.
            If Not field_map.TryGetValue(title, visible_flag) Then
                visible_flag = True
            End If
            m_FieldMap(title) = visible_flag
            clbField.Items.Add(title, visible_flag)
        Next
    End Sub

    ''' <summary>
    ''' 画面で選ばれた表示・非表示（列名 → 表示するか）
    ''' </summary>
    Public ReadOnly Property FieldMap() As Dictionary(Of String, Boolean)
        Get
            Return m_FieldMap
        End Get
    End Property

    ''' <summary>
    ''' OK：チェックの状態を FieldMap に反映する
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Checkbox indexes follow title_list order. Only OK writes the checks back; otherwise
        ' FieldMap keeps the values it was built with.
        For i As Integer = 0 To clbField.Items.Count - 1
            m_FieldMap(CStr(clbField.Items(i))) = clbField.GetItemChecked(i)
        Next
    End Sub

End Class
