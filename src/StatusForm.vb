' A status window that shows one message line and paints its client area with a diagonal light
' gradient.
Option Explicit On

Public Class StatusForm

    '显示文字
    Public Sub Show(ByVal Message As String)

        lblStatus.Text = Message
        ' MyBase is needed because this Show hides the inherited parameterless Show.
        MyBase.Show()
        ' Pumps pending window messages so the new text appears even while the caller keeps the UI
        ' thread busy.
        Application.DoEvents()

    End Sub

    '背景色
    ''' <summary>
    '''  绘制窗体内控件,覆盖基类的方法
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A gradient brush cannot be built from an empty rectangle, so painting is skipped when
        ' the client area has no size.
        If Not (Me.ClientRectangle = Rectangle.Empty) Then
            Using Brush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                                    Color.FromArgb(252, 252, 254), Color.FromArgb(236, 233, 216), _
                                    45.0F)
                e.Graphics.FillRectangle(Brush, Me.ClientRectangle)
            End Using
        End If
    End Sub

End Class
