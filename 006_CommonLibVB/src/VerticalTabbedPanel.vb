' Lays out a vertical column of buttons inside an inner panel (ButtonsPanel) that slides up and
' down within a fixed outer panel (BaseButtonsPanel), and scrolls it with arrow buttons, by a
' pixel delta, or so that a chosen button comes into view. The load handler sizes the outer and
' inner panels, and Build takes each button's width from that inner panel width. Every scroll path
' first calls canMerge: when the stacked buttons fit, the inner panel is pinned at Top 0.
' Otherwise Top is kept between 0 and outer height minus inner height.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing

Public Class VerticalTabbedPanel
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Build()
        ' b_visible actually counts the hidden buttons met so far, and i - b_visible is the
        ' button's slot, so visible buttons close up; a hidden button takes the same slot as the
        ' button before it.
        Dim b0, b_visible As Integer
        If Buttons Is Nothing Then Exit Sub
        b_visible = 0
        b0 = Buttons.Count() - 1
        For i As Integer = 0 To b0
            Dim currentRadioButton As Button = Buttons.Item(i)
            If Not currentRadioButton.Visible Then b_visible += 1
            radio_Handlers(currentRadioButton, False)
            With currentRadioButton
                .Left = Defaults.ButtonsSpace
                ' With ButtonHeight 30 and ButtonsSpace 5, slot 2 gets Top 2*35+5 = 75.
                .Top = (i - b_visible) * (Defaults.ButtonHeight + Defaults.ButtonsSpace) + Defaults.ButtonsSpace
                .Width = Me.ButtonsPanel.Width - (Defaults.ButtonsSpace * 2)
                .Height = Defaults.ButtonHeight
                Me.ButtonsPanel.Controls.Add(currentRadioButton)
            End With
            ' Recomputed on every pass, so after the loop it covers the last slot plus a trailing
            ' gap: 3 slots give 3*35+5 = 110.
            Me.ButtonsPanel.Height = (i - b_visible + 1) * (Defaults.ButtonHeight + Defaults.ButtonsSpace) + Defaults.ButtonsSpace
        Next
    End Sub
    Private Sub VerticalTabbedPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If canMerge() Then ButtonsPanel.Top = 0
    End Sub
    ''' <summary>
    ''' Insets the outer panel by the border size on the left and right and puts the inner panel at
    ''' its origin at the same width, so Build's button widths match the viewport.
    ''' </summary>
    Public Overloads Sub MaxBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyBase.MaxBar_Load(sender, e)
        Me.MainPanel.BackColor = Defaults.InternalBorderColor
        With Me.BaseButtonsPanel
            .Left = Defaults.InternalBorderSize
            .Width = Me.MainPanel.Width - (Defaults.InternalBorderSize * 2)
            .BackColor = Defaults.ButtonsPanelBackColor
        End With
        Me.ButtonsPanel.Location = New System.Drawing.Point(0, 0)
        Me.ButtonsPanel.Width = Me.BaseButtonsPanel.Width
        SetScrollButtonProp(Me.ButtonUp)
        SetScrollButtonProp(Me.ButtonDown)
        IsHorizontal = False
    End Sub
    ''' <summary>
    ''' True when all buttons fit in the viewport; scrolling is then disabled.
    ''' </summary>
    Private Function canMerge() As Boolean
        Return Me.ButtonsPanel.Height < Me.BaseButtonsPanel.Height
    End Function
    ''' <summary>
    ''' A button counts as in view when its top edge is below the viewport top and its bottom plus
    ''' one gap is above the viewport bottom. If it is above the view, the panel is moved so the
    ''' button sits one gap below the top. If it is below, the panel is moved so its bottom plus one
    ''' gap meets the viewport bottom.
    ''' </summary>
    Public Overrides Sub MakeButtonVisible(ByVal index As Integer)
        If _is_valid_index(index) Then
            Dim b_top, b_height, b_base_top, b_base_height As Integer
            b_top = Buttons(index).Top
            b_height = Buttons.Item(index).Height()
            b_base_top = Me.ButtonsPanel.Top
            b_base_height = Me.BaseButtonsPanel.Height
            If (b_top + b_base_top > 0) And ((b_top + b_height + Defaults.ButtonsSpace + b_base_top) < b_base_height) Then
                Exit Sub
            ElseIf b_top + b_base_top < 0 Then
                'il bottone è sopra l'area visibile, scrolla verso l'alto.
                Me.ButtonsPanel.Top = ((0 - b_top) + Defaults.ButtonsSpace)
                Exit Sub
            ElseIf b_top + b_height + Defaults.ButtonsSpace > b_base_height Then
                'il bottone è sotto l'area visibile, scrolla verso il basso.
                Me.ButtonsPanel.Top = ((0 - (b_top + b_height + Defaults.ButtonsSpace)) + b_base_height)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same in-view test as MakeButtonVisible; an invalid index gives False.
    ''' </summary>
    Public Overrides Function IsButtonVisible(ByVal index As Integer) As Boolean
        If _is_valid_index(index) Then
            Dim b_top, b_height, b_base_top, b_base_height As Integer
            b_top = Buttons(index).Top
            b_height = Buttons.Item(index).Height()
            b_base_top = Me.ButtonsPanel.Top
            b_base_height = Me.BaseButtonsPanel.Height
            If ((b_top + b_base_top) > 0) And ((b_top + b_height + Defaults.ButtonsSpace + b_base_top) < b_base_height) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        If canMerge() Then
            Me.ButtonsPanel.Top = 0
            Exit Sub
        End If
        Dim delta, _top, _base_height, _real_height As Integer
        _base_height = Me.BaseButtonsPanel.Height
        _real_height = Me.ButtonsPanel.Height
        delta = Defaults.ButtonHeight + Defaults.ButtonsSpace
        _top = Me.ButtonsPanel.Top
        ' _rem is how far the panel is past a slot boundary, so a misaligned panel first snaps
        ' back to the boundary. With delta 35 and Top -50, _rem is 15 and Top becomes -35; from an
        ' aligned -70 it moves a full step to -35.
        Dim _rem As Integer = (0 - _top) Mod delta
        If _rem <> 0 Then delta = _rem
        _top = _top + delta
        If _top > 0 Then _top = 0
        Me.ButtonsPanel.Top = _top
    End Sub
    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        If canMerge() Then
            Me.ButtonsPanel.Top = 0
            Exit Sub
        End If
        Dim delta, _top, _base_height, _real_height As Integer
        _base_height = Me.BaseButtonsPanel.Height
        _real_height = Me.ButtonsPanel.Height
        delta = Defaults.ButtonHeight + Defaults.ButtonsSpace
        _top = Me.ButtonsPanel.Top
        ' Steps so the viewport bottom lands one gap past a slot boundary. With viewport 100, Top
        ' 0 and delta 35, _rem is 30, delta becomes 10 and Top -10, putting the viewport bottom at
        ' 110 = 3*35+5.
        Dim _rem As Integer = ((0 - _top) + _base_height) Mod delta
        If _rem <> Defaults.ButtonsSpace Then
            delta = delta - (_rem - Defaults.ButtonsSpace)
        End If
        _top = _top - delta
        ' Stops the inner panel's bottom from rising above the viewport bottom.
        If (_top + _real_height) < _base_height Then
            _top = (_base_height - _real_height)
        End If
        Me.ButtonsPanel.Top = _top
    End Sub
    ''' <summary>
    ''' The pressed and hover images are shown only while scrolling is possible; MouseLeave restores
    ''' the arrow images unconditionally.
    ''' </summary>
    Private Sub ButtonUp_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonUp.MouseDown
        If Not canMerge() Then
            sender.ImageKey = "scroll_left.png"
        End If
    End Sub
    Private Sub ButtonDown_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonDown.MouseDown
        If Not canMerge() Then
            sender.ImageKey = "scroll_right.png"
        End If
    End Sub
    Private Sub ButtonUp_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonUp.MouseUp
    End Sub
    Private Sub ButtonDown_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonDown.MouseUp
    End Sub
    Private Sub ButtonUp_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.MouseHover
        If Not canMerge() Then
            sender.ImageKey = "scroll_left.png"
        End If
    End Sub
    Private Sub ButtonDown_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.MouseHover
        If Not canMerge() Then
            sender.ImageKey = "scroll_right.png"
        End If
    End Sub
    Private Sub ButtonUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.MouseLeave
        sender.ImageKey = "scroll_up.png"
    End Sub
    Private Sub ButtonDown_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.MouseLeave
        sender.ImageKey = "scroll_down.png"
    End Sub
    Public Overrides Sub timScroll_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.timScroll_Tick(sender, e)
        ' While KineMoving is set, each tick appends the current Top to KineSteps.
        If Me.KineMoving Then Me.KineSteps.Add(Me.ButtonsPanel.Top)
    End Sub
    ''' <summary>
    ''' Positive delta moves the content down. With viewport 100, content 175, Top -60 and delta
    ''' -30, Top -90 is clamped to 100-175 = -75.
    ''' </summary>
    Public Overrides Sub MovePanel(ByVal delta As Integer)
        If canMerge() Then
            Me.ButtonsPanel.Top = 0
            Exit Sub
        End If
        Dim _top, _base_height, _real_height As Integer
        _top = Me.ButtonsPanel.Top
        _base_height = Me.BaseButtonsPanel.Height
        _real_height = Me.ButtonsPanel.Height
        _top = _top + delta
        If _top > 0 Then _top = 0
        If (_top + _real_height) < _base_height Then _top = _base_height - _real_height
        Me.ButtonsPanel.Top = _top
    End Sub
End Class
