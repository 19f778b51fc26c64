Imports DorviRel
Imports System.Text

Public Class frmError
    Private m_Sc As ScheduleItem
    Public Sub New(ByVal sc As ScheduleItem)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        m_Sc = sc
    End Sub

    ''' <summary>
    ''' Expects the item given to New to be non-Nothing, with EntryData, ErrorTitle and ErrorMsg
    ''' set; each is dereferenced here.
    ''' </summary>
    Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sb As New StringBuilder("")

        sb.Append("以下の電子成果品転送にてエラーが発生しました。").Append(vbCrLf).Append(vbCrLf)

        sb.Append("案件番号：").Append(m_Sc.EntryData.AGR_NO).Append(vbCrLf)
        sb.Append("件　　名：").Append(m_Sc.WorkName).Append(vbCrLf).Append(vbCrLf)

        sb.Append("エラー内容：").Append(vbCrLf)
        ' Upload's messages break lines with a bare vbCr, and schedule.xml gives them back with
        ' vbLf; a multiline TextBox shows only vbCrLf as a break, so every break becomes one vbCrLf.
        sb.Append(m_Sc.ErrorTitle.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)).Append(vbCrLf)
        sb.Append(m_Sc.ErrorMsg.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf))

        TextBox1.Text = sb.ToString

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
