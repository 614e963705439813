''' <summary>
''' Lets the user resize or move a wrapped control by dragging near its edges. While no left button
''' is held, MouseMove sorts the pointer into a zone, sets the cursor and stores the zone in Handle.
''' With sensitivity 4, x and y both at most 16 select the top-left square, x at most 4 selects
''' Left, and x above Width-9 selects Right; Top and Bottom follow the same pattern. Each move
''' paints a fuchsia marker for the stored zone, and Handled makes the None case refresh only once
''' to erase it. After a left MouseDown, each move calls SetBounds for that zone using the pointer
''' offset; for example, Right sets Width to e.X. MouseUp ends the drag, and MouseLeave clears the
''' zone.
''' </summary>
Public Class ResizeableControl

  Private WithEvents ControlToMove As Control


  Dim bDown As Boolean = False
  Dim Handle As ResizeEdge = ResizeEdge.None
  Private MovingSensibility As Integer = 4
  Dim Handled As Boolean = False

  Private Enum ResizeEdge
    None
    Right
    Left
    Top
    Bottom
    BottomRight
    Move
  End Enum

  Public Sub New(SourceControl As Control)
    ControlToMove = SourceControl
  End Sub

  Private Sub SourceControl_MouseDown(sender As Object, e As MouseEventArgs) Handles ControlToMove.MouseDown

    Select Case e.Button
      Case Windows.Forms.MouseButtons.Left

        bDown = True
        sender.Focus()
        Handled = False
    End Select

  End Sub

  Private Sub SourceControl_MouseUp(sender As Object, e As MouseEventArgs) Handles ControlToMove.MouseUp
    bDown = False
  End Sub

  Private Sub sourceControl_MouseMove(sender As Object, e As MouseEventArgs) Handles ControlToMove.MouseMove

    Dim SourceControl As Control = CType(sender, Control)
    Dim G As Graphics = SourceControl.CreateGraphics
    If Not bDown Then
      Select Case Handle
        Case ResizeEdge.BottomRight
          G.FillRectangle(Brushes.Fuchsia, 1, 1, MovingSensibility * 4, MovingSensibility * 4)
          Handled = False
        Case ResizeEdge.Left
          G.FillRectangle(Brushes.Fuchsia, 1, 1, MovingSensibility, SourceControl.Height)
          Handled = False
        Case ResizeEdge.Right
          G.FillRectangle(Brushes.Fuchsia, SourceControl.Width - MovingSensibility - 5, 1, SourceControl.Width, SourceControl.Height)
          Handled = False
        Case ResizeEdge.Top
          G.FillRectangle(Brushes.Fuchsia, 1, 1, SourceControl.Width, MovingSensibility)
          Handled = False
        Case ResizeEdge.Bottom
          G.FillRectangle(Brushes.Fuchsia, 1, SourceControl.Height - MovingSensibility - 5, SourceControl.Width, MovingSensibility)
          Handled = False
        Case ResizeEdge.None
          If Handled = False Then
            SourceControl.Refresh()
            Handled = True
          End If
      End Select

    End If


    G.Dispose()

    If bDown And Handle <> ResizeEdge.None Then

      SourceControl.SuspendLayout()

      Select Case Handle
        Case ResizeEdge.BottomRight
          SourceControl.SetBounds(SourceControl.Left + e.X, SourceControl.Top + e.Y, SourceControl.Width, SourceControl.Height)
        Case ResizeEdge.Left
          SourceControl.SetBounds(SourceControl.Left + e.X, SourceControl.Top, SourceControl.Width - e.X, SourceControl.Height)
        Case ResizeEdge.Right

          SourceControl.SetBounds(SourceControl.Left, SourceControl.Top, e.X, SourceControl.Height)
        Case ResizeEdge.Top

          SourceControl.SetBounds(SourceControl.Left, SourceControl.Top + e.Y, SourceControl.Width, SourceControl.Height - e.Y)

        Case ResizeEdge.Bottom
          SourceControl.SetBounds(SourceControl.Left, SourceControl.Top, SourceControl.Width, e.Y + 8)
      End Select

      SourceControl.ResumeLayout()

    Else
      If ((e.X > MovingSensibility * 4) = False) And ((e.Y > MovingSensibility * 4) = False) Then
        SourceControl.Cursor = Cursors.SizeAll
        Handle = ResizeEdge.BottomRight
      ElseIf ((e.X > MovingSensibility)) = False Then

        SourceControl.Cursor = Cursors.VSplit
        Handle = ResizeEdge.Left
      ElseIf ((e.X > SourceControl.Width - (MovingSensibility + 5)) = True) Then

        SourceControl.Cursor = Cursors.VSplit
        Handle = ResizeEdge.Right
      ElseIf ((e.Y > MovingSensibility) = False) Then

        SourceControl.Cursor = Cursors.HSplit
        Handle = ResizeEdge.Top
      ElseIf ((e.Y > SourceControl.Height - (MovingSensibility + 5)) = True) Then
        SourceControl.Cursor = Cursors.HSplit
        Handle = ResizeEdge.Bottom
      Else
        SourceControl.Cursor = Cursors.Default
        Handle = ResizeEdge.None

      End If
    End If


  End Sub

  Private Sub SourceControl_MouseLeave(sender As Object, e As EventArgs) Handles ControlToMove.MouseLeave

    Dim SourceControl As Control = CType(sender, Control)

    Handle = ResizeEdge.None
    SourceControl.Refresh()

  End Sub

End Class
