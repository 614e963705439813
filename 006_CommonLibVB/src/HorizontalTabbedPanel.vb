''' <summary>
''' Lays out a row of buttons inside a scrollable viewport and slides that row sideways. Build
''' places each button in a fixed-width slot; an invisible button does not use up a slot, so the
''' next button takes that slot. ButtonsPanel.Left is the scroll offset, and it is zero or negative.
''' The arrow clicks, MovePanel, MakeButtonVisible and Resize all change it. They clamp it so
''' neither end of the row pulls in from the edge of the viewport, and they reset it to zero
''' whenever the whole row fits in SubPanel.
''' </summary>
Public Class HorizontalTabbedPanel

    Public Overrides Sub Build()

        If Me.Buttons Is Nothing Then Exit Sub

        ' Counts the invisible buttons seen so far; it is subtracted from the index to get the
        ' slot. After the loop, it is compared with the button count to decide whether the
        ' empty-row label is shown.
        Dim rec As Integer = 0

        RemoveButtons()

        Me.ButtonsPanel.Height = (Defaults.ButtonHeight + Defaults.ButtonsSpace * 2)

        Dim tButton As Button
        For i = 0 To Me.Buttons.Count - 1
            tButton = Me.Buttons(i)
            If Not tButton.Visible Then rec = rec + 1

            radio_Handlers(tButton, True)

            ' For example, with ButtonWidth 80 and ButtonsSpace 4, slot 2 starts at 2*84+4 = 172,
            ' and the row width becomes 3*84+4 = 256, which leaves a trailing space after the last
            ' slot.
            tButton.Left = (i - rec) * (Defaults.ButtonWidth + Defaults.ButtonsSpace) + Defaults.ButtonsSpace
            tButton.Top = Defaults.ButtonsSpace
            tButton.Width = Defaults.ButtonWidth
            tButton.Height = Defaults.ButtonHeight
            Me.ButtonsPanel.Controls.Add(tButton)
            Me.ButtonsPanel.Width = ((i - rec) + 1) * (Defaults.ButtonWidth + Defaults.ButtonsSpace) + Defaults.ButtonsSpace
        Next

        Me.SubPanel.Top = Defaults.InternalBorderSize
        Me.SubPanel.Height = Me.ButtonsPanel.Height
        Me.SubPanel.BackColor = Defaults.ButtonsPanelBackColor
        Me.MainPanel.BackColor = Defaults.InternalBorderColor

        Me.MainPanel.Height = Me.ButtonsPanel.Height + Defaults.InternalBorderSize * 2

        SetScrollButtonProp(ButtonLeft)
        SetScrollButtonProp(ButtonRight)

        ' This branch is also taken when the collection is empty, because rec and Count are both
        ' zero.
        If rec = Me.Buttons.Count Then
            Me.LabelNoButton.Text = LabelNoButtonsText
            Me.LabelNoButton.Visible = True
        Else
            Me.LabelNoButton.Visible = False
        End If
    End Sub
    Private Sub ScrollButton_Paint(sender As Object, e As PaintEventArgs) Handles ButtonRight.Paint, ButtonLeft.Paint
        ' The rectangle is inset by the border size, so the wide pen's stroke stays inside the
        ' scroll button.
        Dim points2 = New Point(CInt(Defaults.InternalBorderSize / 1), CInt(Defaults.InternalBorderSize / 1))
        Dim size2 = New Size(sender.Width - Defaults.InternalBorderSize, sender.Height - Defaults.InternalBorderSize)
        Dim rect2 = New Rectangle(points2, size2)
        Using pen2 = New Pen(Defaults.InternalBorderColor, Defaults.InternalBorderSize)
            e.Graphics.DrawRectangle(pen2, rect2)
        End Using

    End Sub
    Private Sub Me_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        ' When the row doesn't fit, the current offset is left as it is.
        If AllButtonsFit() Then
            ButtonsPanel.Left = 0
        End If

    End Sub
    Public Sub MaxBar_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        MyBase.MaxBar_Load(sender, e)
        ButtonsPanel.Location = New Point(0, 0)
        Me.IsHorizontal = True

    End Sub
    Private Function AllButtonsFit() As Boolean
        Dim stripWidth = Me.ButtonsPanel.Width
        Dim viewWidth As Integer = Me.SubPanel.Width
        ' The comparison is strict, so a row exactly as wide as the viewport counts as not fitting
        ' and can still scroll.
        If stripWidth < viewWidth Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Sub MakeButtonVisible(ByVal index As Integer)

        If _is_valid_index(index) Then

            Dim rec_left As Integer = Me.Buttons.Item(index).Left
            Dim rec_width As Integer = Me.Buttons.Item(index).Width
            Dim sub_left As Integer = Me.ButtonsPanel.Left
            Dim bounds As Integer = SubPanel.Width


            ' A button counts as visible only if its left edge is strictly right of the viewport's
            ' edge and its right edge plus the trailing space is inside the viewport. Otherwise
            ' the row is shifted so the button meets the nearer edge. With the numbers above and
            ' bounds 200, a button at 172 gives Left = -256+200 = -56.
            If rec_left + sub_left > 0 And (rec_left + rec_width + Defaults.ButtonsSpace) + sub_left < bounds Then

                'No need to move
                Exit Sub

            ElseIf (rec_left + sub_left) < 0 Then

                ' Button is left. We need to move right.

                ButtonsPanel.Left = (-rec_left + Defaults.ButtonsSpace)

            ElseIf ((rec_left + rec_width) + (Defaults.ButtonsSpace)) > bounds Then

                ' Button is right. We need to move left.
                ButtonsPanel.Left = (-((rec_left + rec_width) + (Defaults.ButtonsSpace)) + bounds)

            End If

        End If
    End Sub
    ''' <summary>
    ''' Uses the same visibility test as MakeButtonVisible, and returns False for an invalid index.
    ''' </summary>
    Public Overrides Function IsButtonVisible(ByVal index As Integer) As Boolean

        If _is_valid_index(index) Then

            Dim rec_left As Integer = Me.Buttons.Item(index).Left
            Dim rec_width As Integer = Me.Buttons.Item(index).Width
            Dim sub_left As Integer = Me.ButtonsPanel.Left
            Dim bounds As Integer = SubPanel.Width

            If rec_left + sub_left > 0 And (rec_left + rec_width + Defaults.ButtonsSpace) + sub_left < bounds Then

                IsButtonVisible = True
            Else

                IsButtonVisible = False
            End If
        Else

            IsButtonVisible = False
        End If

    End Function
    Private Sub btnLeft_Click(sender As Object, e As EventArgs) Handles ButtonLeft.Click

        If AllButtonsFit() Then

            ButtonsPanel.Left = (0)
        Else
            ' We need to move left
            Dim control_width = SubPanel.Width
            Dim sub_width = ButtonsPanel.Width
            Dim pos As Integer = ButtonsPanel.Left
            Dim rest = -pos
            Dim delta = (Defaults.ButtonWidth + Defaults.ButtonsSpace)
            ' rest is the width hidden to the left of the viewport. When it isn't a whole number
            ' of slots, only the remainder is scrolled, so the row snaps back to a slot boundary.
            ' For example, with Left -130 and a slot of 84, the first click gives -84 and the next
            ' gives 0.
            Dim rec = rest Mod delta

            If rec <> 0 Then
                delta = rec
            End If

            pos = pos + delta
            If pos > 0 Then pos = 0
            ButtonsPanel.Left = pos
        End If
    End Sub
    Private Sub btnRight_Click(sender As Object, e As EventArgs) Handles ButtonRight.Click

        If AllButtonsFit() Then

            ButtonsPanel.Left = (0)
        Else
            ' We need to move right.
            Dim control_width = SubPanel.Width
            Dim sub_width = ButtonsPanel.Width
            Dim pos = ButtonsPanel.Left

            Dim delta = (Defaults.ButtonWidth + Defaults.ButtonsSpace)
            ' Gives the viewport's right edge as a position within a slot period. For example,
            ' with pos 0, width 200 and a slot of 84, rec is 32, so delta becomes 56 and pos
            ' becomes -56. The right edge is then at 256, just past a button's trailing space, so
            ' the next click moves a full 84.
            Dim rec = (-pos + control_width) Mod delta

            If rec <> Defaults.ButtonsSpace Then
                delta = delta - (rec - Defaults.ButtonsSpace)
            End If

            pos = pos - delta

            ' Keeps the row's right end from pulling in from the viewport's right edge.
            If pos + sub_width < control_width Then pos = control_width - sub_width

            ButtonsPanel.Left = pos
        End If
    End Sub
    Private Sub btnLeft_MouseDown(sender As Object, e As MouseEventArgs) Handles ButtonLeft.MouseDown
        ' The image changes only when scrolling is possible.
        If Not AllButtonsFit() Then sender.ImageKey = "Delete.bmp"
    End Sub
    Private Sub btnRight_MouseDown(sender As Object, e As MouseEventArgs) Handles ButtonRight.MouseDown
        If Not AllButtonsFit() Then sender.ImageKey = "arrow right pressed.png"
    End Sub
    Private Sub btnLeft_MouseUp(sender As Object, e As MouseEventArgs) Handles ButtonLeft.MouseUp
    End Sub
    Private Sub btnRight_MouseUp(sender As Object, e As MouseEventArgs) Handles ButtonRight.MouseUp
    End Sub
    Private Sub btnLeft_MouseHover(sender As Object, e As EventArgs) Handles ButtonLeft.MouseHover
        If Not AllButtonsFit() Then sender.ImageKey = "Delete.bmp"
    End Sub
    Private Sub btnRight_MouseHover(sender As Object, e As EventArgs) Handles ButtonRight.MouseHover
        If Not AllButtonsFit() Then sender.ImageKey = "arrow right pressed.png"
    End Sub
    Private Sub btnLeft_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLeft.MouseLeave
        ' Restores the resting image whenever the pointer leaves.
        sender.ImageKey = "arrow right.png"
    End Sub
    Private Sub btnRight_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRight.MouseLeave
        sender.ImageKey = "arrow left.png"
    End Sub
    Public Overrides Sub timScroll_Tick(sender As Object, e As EventArgs)

        MyBase.timScroll_Tick(sender, e)

        ' The offset is recorded after the base tick runs, so each entry is the position left by
        ' that tick.
        If KineMoving Then
            KineSteps.Add(Me.ButtonsPanel.Left)
        End If

    End Sub
    Public Overrides Sub MovePanel(ByVal delta As Integer)

        If AllButtonsFit() Then

            ButtonsPanel.Left = (0)
        Else
            Dim sleft As Integer = ButtonsPanel.Left

            Dim bw = SubPanel.Width
            Dim sw = ButtonsPanel.Width

            ' The offset is clamped to the range from bw - sw to 0. For example, with bw 200 and
            ' sw 256, a delta that would give -80 stops at -56.
            sleft = sleft + delta
            If sleft > 0 Then sleft = 0

            If sleft + sw < bw Then sleft = bw - sw

            ButtonsPanel.Left = sleft
        End If
    End Sub

End Class
