' Draws a scale bar: a vertical Gainsboro-to-WhiteSmoke gradient, a lower half cut into fifths
' with alternating red segments and black ticks, a frame, and the scale text centred on top.
Imports Resco.Drawing
Imports System.Drawing.Drawing2D

Public Class ctrlMaßstab
    Public Property Maßstab_Text() As String
        Get
            Return _Maßstab_Text
        End Get
        Set(ByVal value As String)
            _Maßstab_Text = value
            ' Repaints at once so the new label shows.
            Invalidate()
        End Set
    End Property
    Private _Maßstab_Text As String = "100 m"

    Private _Gradient_White As New GradientColor(Color.Gainsboro, Color.WhiteSmoke, FillDirection.Vertical)
    Private b As New SolidBrush(Color.Red)
    Private b_Text As New SolidBrush(Color.Black)
    Private p As New Pen(Color.Black, 1.0!)

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.Clear(Color.WhiteSmoke)
        GraphicsEx.DrawGradient(e.Graphics, _Gradient_White, New Rectangle(0, 0, Me.Width, Me.Height))
        Dim boolRed As Boolean = True
        ' Math.Max keeps the step at least 1 on very narrow controls; at Width 100 the step is 20,
        ' giving ticks at 0 to 100 and red segments from 0, 40 and 80.
        For x As Integer = 0 To Me.Width Step Math.Max(1, Me.Width / 5)
            ' The flag flips on each tick, so every other segment is red.
            If boolRed = True Then
                GraphicsEx.DrawVistaGradient(e.Graphics, Color.Red, _
                       New Rectangle(x, Me.Height / 2, Me.Width / 5, Me.Height / 2), FillDirection.Vertical)
                boolRed = False
            Else
                boolRed = True
            End If
            e.Graphics.DrawLine(p, CSng(x), CSng(Me.Height / 2), CSng(x), CSng(Me.Height))
        Next
        e.Graphics.DrawLine(p, CSng(0), CSng(Me.Height / 2), CSng(Me.Width), CSng(Me.Height / 2))
        ' Subtracting one keeps the right and bottom edges visible.
        e.Graphics.DrawRectangle(p, 0, 0, Me.Width - 1, Me.Height - 1)
        Dim st As SizeF = e.Graphics.MeasureString(Maßstab_Text, Me.Font)
        ' Half the measured width left of centre centres the text.
        e.Graphics.DrawString(Maßstab_Text, Font, b_Text, Me.Width / 2 - st.Width / 2, 0)
    End Sub
End Class
