' Builds a horizontal strip of flat, button-style radio buttons, one per item, and scrolls it
' sideways inside a clipping window. OnItemChanged with no item sizes the strip (BPanel) from
' ButtonWidth, ButtonHeight and ButtonsSpace. SubPanel is the visible window onto the strip, so
' scrolling only changes BPanel.Left, kept between SubPanel.Width minus BPanel.Width and zero. The
' arrow clicks, MovePanel and Resize pin the strip at zero when IsSizeFixed reports that it fits.
' Each item keeps its button in Radio, which ButtonEnsureVisible and ButtonIsVisible read to find
' its position.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Drawing

Public Class MaxTabbedPanelHoriz
    Inherits MaxTabbedPanelBase

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' Passing Nothing discards and rebuilds every button from Items. Passing an item updates only
    ''' the matching button's images, text, name and state, and leaves positions and strip width as
    ''' they are.
    ''' </summary>
    Public Overrides Sub OnItemChanged(ByVal item As MaxTabbedItem)
        Dim I As Integer

        If Me.Items Is Nothing Then Exit Sub
        If item Is Nothing Then
            Dim btnHiddenCount As Integer = 0
            ClearButtons()
            Me.BPanel.Height = ButtonHeight + ButtonsSpace * 2
            For I = 0 To Items.Count - 1
                Dim curItem As MaxTabbedItem = Items(I)
                Dim curBtn As New RadioButton
                ' Hidden items are counted before the position is worked out, so a hidden button
                ' lands on the slot of the visible button before it and adds no width. With
                ' ButtonWidth 80 and ButtonsSpace 4, items visible, hidden, visible get Lefts 4, 4
                ' and 88, and a strip width of 172.
                If curItem.Visibile = False Then btnHiddenCount += 1
                curBtn.Visible = curItem.Visibile
                curBtn.Enabled = curItem.Enabled
                curBtn.AutoSize = False
                curBtn.Appearance = Appearance.Button
                curBtn.FlatStyle = FlatStyle.Flat
                curBtn.Font = ButtonsFont
                curBtn.ForeColor = ButtonsForeColor
                curBtn.FlatAppearance.MouseDownBackColor = ButtonsMouseDownBackColor
                curBtn.FlatAppearance.MouseOverBackColor = ButtonsMouseOverBackColor
                curBtn.FlatAppearance.BorderColor = ButtonsBorderColor
                curBtn.FlatAppearance.BorderSize = ButtonsBorderSize
                curBtn.FlatAppearance.CheckedBackColor = ButtonsCheckedBackColor
                curBtn.BackColor = ButtonsBackColor
                curBtn.TextImageRelation = ButtonsTextImageRelation
                curBtn.ImageAlign = ButtonsImageAlign
                curBtn.TextAlign = ButtonsTextAlign
                curBtn.Image = curItem.Immagine
                curBtn.BackgroundImage = curItem.BackGroundImmagine
                curBtn.BackgroundImageLayout = ImageLayout.Center
                curBtn.Text = curItem.Text
                curBtn.Name = curItem.Key
                curBtn.TabStop = False
                radio_Handlers(curBtn, True)
                curBtn.Left = (I - btnHiddenCount) * (ButtonWidth + ButtonsSpace) + ButtonsSpace
                curBtn.Top = ButtonsSpace
                curBtn.Width = ButtonWidth
                curBtn.Height = ButtonHeight

                Me.BPanel.Controls.Add(curBtn)
                ' The width is recomputed on every pass, so it ends as the visible count times
                ' (ButtonWidth + ButtonsSpace), plus one more ButtonsSpace.
                Me.BPanel.Width = (I - btnHiddenCount + 1) * (ButtonWidth + ButtonsSpace) + ButtonsSpace
                ' Keeps the button on the item so that the scroll and visibility methods can read
                ' its Left and Width.
                curItem.Radio = curBtn
            Next
            Me.SubPanel.Top = Me.InternalBorderSize
            Me.SubPanel.Height = Me.BPanel.Height
            Me.SubPanel.BackColor = Me.ButtonsPanelBackColor
            Me.MainPanel.BackColor = Me.InternalBorderColor
            ' SubPanel sits InternalBorderSize down, and MainPanel is two borders taller, so a
            ' border of InternalBorderColor shows above and below the strip.
            Me.MainPanel.Height = Me.BPanel.Height + Me.InternalBorderSize * 2
            SetScrollButtonProp(ButtonLeft)
            SetScrollButtonProp(ButtonRight)
            ' When Items is empty, both counts are zero, so the "no buttons" label is shown as
            ' well.
            If btnHiddenCount = Me.Items.Count Then
                LabelNoButton.Text = LabelNoButtonsText
                Me.LabelNoButton.Visible = True
            Else
                Me.LabelNoButton.Visible = False
            End If
        Else
            Dim curBtn As New RadioButton
            If Me.FindButton(item.Key, curBtn) = True Then
                curBtn.Image = item.Immagine
                curBtn.BackgroundImage = item.BackGroundImmagine
                curBtn.Text = item.Text
                curBtn.Name = item.Key
                curBtn.Enabled = item.Enabled
                curBtn.Visible = item.Visibile
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws a frame in InternalBorderColor, InternalBorderSize thick, around each scroll arrow.
    ''' </summary>
    Private Sub ScrollButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ButtonLeft.Paint, ButtonRight.Paint
        Dim ptStart As New Point(InternalBorderSize / 1, InternalBorderSize / 1)
        Dim sz As New Size(sender.Width - InternalBorderSize, sender.Height - InternalBorderSize)
        Dim rc As New Rectangle(ptStart, sz)
        Dim myPen As New Pen(InternalBorderColor, InternalBorderSize)
        e.Graphics.DrawRectangle(myPen, rc)
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' When the strip fits inside the window, any earlier scroll offset is dropped.
    ''' </summary>
    Private Sub MaxTabbedPanelHoriz_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.IsSizeFixed() Then BPanel.Left = 0
    End Sub
    Public Sub MaxBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MyBase.MaxBar_Load(sender, e)
        Me.BPanel.Location = New Point(0, 0)
        Me.IsHorizontal = True
        MyBase.ExtPanel.Dock = DockStyle.Fill
    End Sub
    ''' <summary>
    ''' True when the strip is narrower than the window, meaning there is nothing to scroll.
    ''' </summary>
    Private Function IsSizeFixed() As Boolean
        Dim ptbL As Integer = Me.BPanel.Width
        Dim pnL As Integer = Me.SubPanel.Width
        If ptbL < pnL Then
            IsSizeFixed = True
        Else
            IsSizeFixed = False
        End If
    End Function
    ''' <summary>
    ''' Leaves the strip alone if the button is already inside the window. Otherwise it aligns the
    ''' button's left edge ButtonsSpace from the window's left, or its right edge plus ButtonsSpace
    ''' with the window's right. Example: lft 340, wit 80, space 4, window 300 gives Left -124, so
    ''' the button ends at 296.
    ''' </summary>
    Public Overrides Sub ButtonEnsureVisible(ByVal index As Integer)
        If Me.IsButton(index) = True Then
            Dim lft As Integer = Me.Items(index).Radio.Left
            Dim wit As Integer = Me.Items(index).Radio.Width
            Dim stripLeft As Integer = Me.BPanel.Left
            Dim viewWidth As Integer = Me.SubPanel.Width
            If (lft + stripLeft > 0) And (lft + wit + Me.ButtonsSpace + stripLeft < viewWidth) Then
            ElseIf lft + stripLeft < 0 Then
                Me.BPanel.Left = (0 - lft) + Me.ButtonsSpace
            ElseIf lft + wit + Me.ButtonsSpace > viewWidth Then
                Me.BPanel.Left = (0 - (lft + wit + Me.ButtonsSpace)) + viewWidth
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both tests are strict, so a button touching either edge counts as not visible. An index that
    ''' IsButton rejects is also reported as not visible.
    ''' </summary>
    Public Overrides Function ButtonIsVisible(ByVal index As Integer) As Boolean
        If Me.IsButton(index) = True Then
            Dim lft As Integer = Me.Items(index).Radio.Left
            Dim wit As Integer = Me.Items(index).Radio.Width
            Dim stripLeft As Integer = Me.BPanel.Left
            Dim viewWidth As Integer = Me.SubPanel.Width
            If (lft + stripLeft > 0) And (lft + wit + Me.ButtonsSpace + stripLeft < viewWidth) Then
                ButtonIsVisible = True
            Else
                ButtonIsVisible = False
            End If
        Else
            ButtonIsVisible = False
        End If
    End Function
    ''' <summary>
    ''' Moves the strip right by one button step. If the offset is not a whole number of steps, it
    ''' moves only by the remainder, so a button boundary lines up with the left edge. Example: step
    ''' 84, Left -200 gives remainder 32 and new Left -168, and the result is capped at 0.
    ''' </summary>
    Private Sub ButtonLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLeft.Click
        If Me.IsSizeFixed() Then Me.BPanel.Left = 0 : Exit Sub
        Dim p As Integer = Me.SubPanel.Width
        Dim Wpn As Integer = Me.BPanel.Width
        Dim xbtn As Integer = Me.ButtonWidth + ButtonsSpace
        Dim xpn As Integer = Me.BPanel.Left
        Dim xres As Integer = (0 - xpn) Mod xbtn
        If xres <> 0 Then
            xbtn = xres
        End If
        xpn += xbtn

        If xpn > 0 Then xpn = 0
        Me.BPanel.Left = xpn
    End Sub

    ''' <summary>
    ''' Moves left so that the window's right edge falls ButtonsSpace past a button's right edge.
    ''' Example: window 300, step 84, Left 0 gives (0 + 300) Mod 84 = 48, a step of 84 - 44 = 40 and
    ''' a Left of -40, which puts strip x 340 at the edge. It never goes past SubPanel.Width minus
    ''' BPanel.Width.
    ''' </summary>
    Private Sub ButtonRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRight.Click
        If Me.IsSizeFixed() Then Me.BPanel.Left = 0 : Exit Sub
        Dim p As Integer = Me.SubPanel.Width
        Dim Wpn As Integer = Me.BPanel.Width
        Dim xbtn As Integer = Me.ButtonWidth + ButtonsSpace
        Dim xpn As Integer = Me.BPanel.Left
        Dim xres As Integer = (0 - xpn + p) Mod xbtn
        If xres <> ButtonsSpace Then
            xbtn -= (xres - ButtonsSpace)
        End If
        xpn -= xbtn

        If xpn + Wpn < p Then xpn = p - Wpn
        Me.BPanel.Left = xpn
    End Sub
    ''' <summary>
    ''' The pressed and hover images are swapped in only when scrolling is possible, while
    ''' MouseLeave restores the resting image unconditionally.
    ''' </summary>
    Private Sub ButtonLeft_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonLeft.MouseDown
        If Me.IsSizeFixed() = True Then Exit Sub
        sender.ImageKey = "ArrowRight.bmp"
    End Sub
    Private Sub ButtonRight_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonRight.MouseDown
        If Me.IsSizeFixed() = True Then Exit Sub
        sender.ImageKey = "ArrowUp.bmp"
    End Sub
    Private Sub ButtonLeft_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonLeft.MouseUp
    End Sub
    Private Sub ButtonRight_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonRight.MouseUp
    End Sub
    Private Sub ButtonLeft_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLeft.MouseHover
        If Me.IsSizeFixed() = True Then Exit Sub
        sender.ImageKey = "ArrowRight.bmp"
    End Sub
    Private Sub ButtonRight_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRight.MouseHover
        If Me.IsSizeFixed() = True Then Exit Sub
        sender.ImageKey = "ArrowUp.bmp"
    End Sub
    Private Sub ButtonLeft_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLeft.MouseLeave
        sender.ImageKey = "ArrowLeft.bmp"
    End Sub
    Private Sub ButtonRight_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRight.MouseLeave
        sender.ImageKey = "ArrowDown.bmp"
    End Sub
    ''' <summary>
    ''' While KineMoving is set, records the strip position after each base tick in KineSteps.
    ''' </summary>
    Public Overrides Sub timScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MyBase.timScroll_Tick(sender, e)
        If (KineMoving) Then KineSteps.Add(BPanel.Left)
    End Sub
    ''' <summary>
    ''' Shifts by delta and clamps between window width minus strip width and zero. Example: window
    ''' 300, strip 508, Left -150, delta -100 gives -250, clamped to -208.
    ''' </summary>
    Public Overrides Sub MovePanel(ByVal delta As Integer)
        If Me.IsSizeFixed() Then Me.BPanel.Left = 0 : Exit Sub
        Dim Left As Integer = Me.BPanel.Left
        Dim pn As Integer = Me.SubPanel.Width
        Dim Wpn As Integer = Me.BPanel.Width
        Left += delta
        If Left > 0 Then Left = 0
        If Left + Wpn < pn Then Left = pn - Wpn
        Me.BPanel.Left = Left
    End Sub
End Class
