''' <summary>
''' A modal dialog that edits one curve's Y axis range, tick label color, line width and visibility
''' on separate axis and curve objects built from the ones passed in. The constructor stores them,
''' Load copies their values into the controls, and OK closes only when the range is valid. Color
''' changes go into the stored axis at once, but range, width and visibility are written only when
''' the caller calls YAxis or LineItem after the dialog returns. A confirmed delete also closes with
''' OK, so callers must check DeleteCurve.
''' </summary>
Public Class ZedGraphFormProp
    Private _yaxis As ZedGraph.YAxis
    Private _curve As ZedGraph.LineItem
    Private _ismulti As Boolean = False
    Private _position As New Point

    Private _deletecurve As Boolean = False
    ReadOnly Property DeleteCurve() As Boolean
        Get
            Return _deletecurve
        End Get
    End Property

    Sub New(ByVal yaxis As ZedGraph.YAxis, ByVal curve As ZedGraph.LineItem, ByVal is_multi As Boolean, ByVal position As Point, Optional ByVal delete_curve_enabled As Boolean = True)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        _yaxis = New ZedGraph.YAxis(yaxis)
        _curve = New ZedGraph.LineItem(curve)
        _ismulti = is_multi
        _position = position
        DeleteCurveButton.Enabled = delete_curve_enabled

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Only max below min is rejected; equal values pass, and the dialog stays open so the user
        ' can correct it.
        If YAxisMaxUpDown.Value < YAxisMinUpDown.Value Then
            MsgBox(ZedGraphDef.MSG_YSCALE_ERROR, MsgBoxStyle.Exclamation, Me.Text)
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub CancelActionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelActionButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub ZedGraphFormProp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim rescale As String = _curve.Label.Text
        Me.Text = rescale

        ' Widened to the full Decimal range so the Value assignments below cannot go out of range.
        YAxisMaxUpDown.Maximum = Decimal.MaxValue
        YAxisMaxUpDown.Minimum = Decimal.MinValue
        YAxisMinUpDown.Maximum = Decimal.MaxValue
        YAxisMinUpDown.Minimum = Decimal.MinValue
        Dim max As Double = ZedGraphDef.MAX_YAXIS
        ' Values beyond plus or minus MAX_YAXIS are clamped; for example, a scale max above that
        ' limit shows as exactly MAX_YAXIS.
        YAxisMaxUpDown.Value = CType(IIf(_yaxis.Scale.Max > max, max, _yaxis.Scale.Max), Decimal)
        YAxisMinUpDown.Value = CType(IIf(_yaxis.Scale.Min < -max, -max, _yaxis.Scale.Min), Decimal)

        ' The color picker edits the Y axis tick label font color, not the curve line color.
        CurveColorComboBox.SelectedColor = _yaxis.Scale.FontSpec.FontColor

        ' The width is clamped to the spin box range before it is assigned, which also changes the
        ' stored curve's width even if the dialog is cancelled.
        If _curve.Line.Width < Convert.ToSingle(CurveWidthUpDown.Minimum) Then _curve.Line.Width = Convert.ToSingle(CurveWidthUpDown.Minimum)
        If _curve.Line.Width > Convert.ToSingle(CurveWidthUpDown.Maximum) Then _curve.Line.Width = Convert.ToSingle(CurveWidthUpDown.Maximum)
        CurveWidthUpDown.Value = CDec(_curve.Line.Width)
        VisibleCheckBox.Checked = _curve.Line.IsVisible

        ' In multi mode Delete is disabled, even when the constructor enabled it.
        If _ismulti = True Then
            DeleteCurveButton.Enabled = False
        End If

        ' The form is shown first so the focus calls below can take effect during Load.
        MyBase.Show()

        If _yaxis.IsVisible = False Then
            GroupBox1.Enabled = False
            CurveWidthUpDown.Focus()
        Else
            YAxisMinUpDown.Focus()
        End If

        ' A position of (0, 0) means no position was given, so the dialog is centred on the
        ' screen.
        If _position.X = 0 And _position.Y = 0 Then
            Me.StartPosition = FormStartPosition.CenterScreen
        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = _position
        End If

    End Sub

    ''' <summary>
    ''' Writes the current spin box values into the stored axis each time it is called, so read it
    ''' after an OK close.
    ''' </summary>
    Public Function YAxis() As ZedGraph.YAxis

        With _yaxis.Scale
            .Max = Convert.ToDouble(YAxisMaxUpDown.Value())
            .Min = Convert.ToDouble(YAxisMinUpDown.Value())
        End With

        Return _yaxis

    End Function

    ''' <summary>
    ''' Like YAxis, this applies the width and visibility controls to the stored curve when called.
    ''' </summary>
    Public Function LineItem() As ZedGraph.LineItem

        With _curve.Line
            .Width = Convert.ToSingle(CurveWidthUpDown.Value())
            .IsVisible = VisibleCheckBox.Checked
        End With

        Return _curve

    End Function


    Private Sub CustomCurveColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomCurveColorButton.Click

        Dim Dialog As New ColorDialog

        If CurveColorComboBox.IsCustomColor = True Then
            ' A current custom color is preloaded into the dialog's custom palette so it stays
            ' selectable.
            Dialog.CustomColors = New Integer() {CurveColorComboBox.SelectedColorToInt32}
        End If
        Dialog.Color = CurveColorComboBox.SelectedColor
        Dialog.FullOpen = True

        ' If the dialog is cancelled, the axis color and combo selection are left unchanged.
        If Dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        Else
            _yaxis.Scale.FontSpec.FontColor = Dialog.Color
        End If

        CurveColorComboBox.SelectedColor = Dialog.Color

    End Sub


    Private Sub CurveColorComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurveColorComboBox.SelectedIndexChanged
        _yaxis.Scale.FontSpec.FontColor = CurveColorComboBox.SelectedColor
    End Sub

    Private Sub DeleteCurveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCurveButton.Click
        Dim select_boxicon As Microsoft.VisualBasic.MsgBoxResult = MsgBox(ZedGraphDef.MSG_CURVE_DELETE, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, Me.Text)

        ' Yes sets the delete flag with an OK result. No returns early and leaves the dialog open.
        If select_boxicon = MsgBoxResult.Yes Then
            _deletecurve = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Exit Sub
        End If

        Me.Close()

    End Sub

    Private Sub YAxisMaxUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles YAxisMaxUpDown.Enter
        ' Selecting all text on entry lets typing replace the whole value.
        YAxisMaxUpDown.Select(0, YAxisMaxUpDown.Text.Length)
    End Sub

    Private Sub YAxisMinUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles YAxisMinUpDown.Enter
        YAxisMinUpDown.Select(0, YAxisMinUpDown.Text.Length)
    End Sub

    Private Sub CurveWidthUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurveWidthUpDown.Enter
        CurveWidthUpDown.Select(0, CurveWidthUpDown.Text.Length)
    End Sub


End Class
