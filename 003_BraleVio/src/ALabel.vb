''' <summary>
''' 枠線付きラベル。BorderSize の太さ、BorderColor の色で枠を描く。
''' ColorType を設定すると、その配色（背景色・枠線色・文字色）になる。
''' </summary>
Public Class ALabel
    Inherits System.Windows.Forms.Label

    ''' <summary>
    ''' The five values are the presets that the ColorType setter maps to back, border and fore
    ''' colours.
    ''' </summary>
    Public Enum EN_COLORTYPE
        灰色
        青
        黄色
        赤
        緑
    End Enum

    ''' <summary>
    ''' These defaults equal the 灰色 preset's border only, because field initialisers do not run the
    ''' ColorType setter; BackColor and ForeColor stay at the Label defaults until ColorType is
    ''' assigned.
    ''' </summary>
    Private m_BorderColor As Color = Color.FromArgb(64, 64, 64)
    Private m_BorderSize As Single = 1.0!
    Private m_ColorType As EN_COLORTYPE = EN_COLORTYPE.灰色

    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value
            ' Invalidate makes OnPaint redraw the border with the new value; without it, the
            ' change appears only at the next repaint for another reason.
            Me.Invalidate()
        End Set
    End Property

    Public Property BorderSize() As Single
        Get
            Return m_BorderSize
        End Get
        Set(ByVal value As Single)
            m_BorderSize = value
            Me.Invalidate()
        End Set
    End Property

    Public Property ColorType() As EN_COLORTYPE
        Get
            Return m_ColorType
        End Get
        Set(ByVal value As EN_COLORTYPE)
            ' The value is stored before the colours are applied; a value outside the five cases
            ' is stored but changes no colour.
            m_ColorType = value
            Select Case value
                Case EN_COLORTYPE.灰色
                    SetColors(Color.FromArgb(230, 230, 230), Color.FromArgb(64, 64, 64), Color.FromArgb(32, 32, 32))
                Case EN_COLORTYPE.青
                    SetColors(Color.FromArgb(190, 215, 255), Color.Navy, Color.Navy)
                Case EN_COLORTYPE.黄色
                    SetColors(Color.FromArgb(255, 255, 188), Color.FromArgb(228, 185, 0), Color.FromArgb(68, 25, 0))
                Case EN_COLORTYPE.赤
                    SetColors(Color.FromArgb(255, 192, 192), Color.Brown, Color.Maroon)
                Case EN_COLORTYPE.緑
                    SetColors(Color.FromArgb(162, 220, 162), Color.DarkGreen, Color.DarkGreen)
            End Select
        End Set
    End Property

    Private Sub SetColors(ByVal back As Color, ByVal border As Color, ByVal fore As Color)
        Me.BackColor = back
        ' Going through the BorderColor property rather than the field also invalidates the
        ' control, so the border repaints with the preset.
        Me.BorderColor = border
        Me.ForeColor = fore
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The base class paints the background and text first, so the border is drawn on top of
        ' them.
        MyBase.OnPaint(e)
        'ボーダーを描画する
        If m_BorderSize > 0 Then
            Using p As New Pen(m_BorderColor, m_BorderSize)
                ' Inset keeps a thick pen inside the rectangle, so it is not clipped at the
                ' control's edge; Width - 1 puts a one-pixel line on the last visible column, for
                ' example x = 99 when Width is 100.
                p.Alignment = Drawing2D.PenAlignment.Inset
                e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If
    End Sub
End Class
