''' <summary>Label per tips, con bordo grigio</summary>
Public Class TipLabel
    Inherits Label

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        With e
            MyBase.OnPaint(e)
            ' Width and height minus one keep the right and bottom edges of the 3-pixel gray
            ' border inside the label.
            Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
            Using g As New Pen(Color.DarkGray, 3.0F)
                .Graphics.DrawRectangle(g, r)
            End Using
        End With
    End Sub

End Class
