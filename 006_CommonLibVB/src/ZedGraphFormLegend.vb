' A floating legend window that shows one row per plotted variable: a colour swatch, a drop-down
' choosing which variable the row refers to, and a name label painted in the variable's plot
' colour. UpdateLegend rebuilds every row from a ZedGraphVarCollection and names each control with
' a fixed prefix plus the legend text, so the handlers later recover the variable by stripping
' that prefix. Changing a drop-down recolours the row's swatch and raises AxisChanged.
' Double-clicking a swatch or name raises LegendNameDoubleClick with a point beside the window.
' Closing only hides the form unless ForceClose is called.
Imports ZedGraph
Imports Label = System.Windows.Forms.Label

Public Class ZedGraphFormLegend

    Public Event AxisChanged(ByVal varName As String, ByVal newAxisName As String)
    Public Event LegendNameDoubleClick(ByVal varName As String, ByVal location As Point)
    Const DEFAULT_COMBO_WIDTH As Integer = 20
    ''' <summary>
    ''' All three prefixes are six characters long, so removing a prefix's length from a control
    ''' name leaves exactly the legend text.
    ''' </summary>
    Const propertyNamePrefixColor As String = "COLOR_"
    Const propertyNamePrefixAxis As String = "AXIS__"
    Const propertyNamePrefixName As String = "NAME__"

    ''' <summary>
    ''' Filled in the same order as the drop-down items, so a drop-down's SelectedIndex can index
    ''' this list directly.
    ''' </summary>
    Dim m_legendColors As New List(Of Color)
    Dim bForceClose As Boolean = False

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub ForceClose()
        bForceClose = True
        Me.Close()
    End Sub
    Private Sub me_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless ForceClose set the flag, closing is cancelled and the form is only hidden, so it
        ' can be shown again with its rows intact.
        If bForceClose = False Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
    Private Sub me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape goes through FormClosing, so it hides the window rather than destroying it.
            Me.Close()
        End If
    End Sub
    Private Sub me_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    End Sub

    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Legend"
    End Sub

    Public Sub UpdateLegend(ByVal vars As ZedGraphVarCollection)
        ' Disposing a control removes it from the panel, so index 0 always holds the next
        ' remaining control until the panel is empty.
        While Me.PanelLabels.Controls.Count > 0
            Me.PanelLabels.Controls(0).Dispose()
        End While
        m_legendColors.Clear()
        Me.Panel1.BackColor = Color.White
        Me.LabelSize.Visible = False

        Dim leftMargin As Integer = Me.PanelLabels.Padding.Left
        Dim topPos As Integer = Me.PanelLabels.Padding.Top
        Dim rowIndex As Integer = 0
        Dim maxLabelSize As Integer = 0

        ' Sized to the variable count; an empty collection gives a zero-length array and no rows
        ' are built.
        Dim comboStrings(vars.Count - 1) As String

        For Each zvar As ZedGraphVar In vars
            'init the string array for the combobox contents
            comboStrings(rowIndex) = zvar.LegendText
            m_legendColors.Add(zvar.PlotColor)

            'get size for possible max label size
            Me.LabelSize.Text = zvar.LegendText
            ' The hidden LabelSize label serves only to measure text; the widest value becomes the
            ' shared width of every name label, so all rows line up.
            If maxLabelSize < Me.LabelSize.Width Then maxLabelSize = Me.LabelSize.Width
            rowIndex += 1
        Next
        rowIndex = 0

        For Each zvar As ZedGraphVar In vars
            Dim cmbY As New ComboBox

            RemoveHandler cmbY.SelectedIndexChanged, AddressOf Me.cmbY_SelectedIndexChanged
            cmbY.Visible = True
            cmbY.AutoSize = False
            cmbY.DropDownStyle = ComboBoxStyle.DropDownList
            cmbY.Width = 15
            cmbY.Top = topPos
            cmbY.Left = leftMargin + DEFAULT_COMBO_WIDTH + leftMargin
            cmbY.Items.AddRange(comboStrings)
            ' When a variable's ReferTo is not in the collection, the row selects itself; for
            ' example the third row selects index 2.
            Dim selectedIndex As Integer = vars.IndexOf(zvar.ReferTo)
            If selectedIndex = -1 Then
                cmbY.SelectedIndex = rowIndex
            Else
                cmbY.SelectedIndex = selectedIndex
            End If
            cmbY.Name = propertyNamePrefixAxis + zvar.LegendText
            Me.PanelLabels.Controls.Add(cmbY)
            ' The handler is attached only after the initial selection is set, so building the
            ' legend does not raise AxisChanged.
            AddHandler cmbY.SelectedIndexChanged, AddressOf Me.cmbY_SelectedIndexChanged


            'add label with name
            'dont allow multiline and the label is allways only one row
            Dim nameLabel As New Label
            RemoveHandler nameLabel.DoubleClick, AddressOf Me.label_doubleclick
            nameLabel.Font = Me.LabelSize.Font
            nameLabel.Visible = True
            nameLabel.AutoSize = False
            nameLabel.Text = zvar.LegendText
            nameLabel.BackColor = zvar.PlotColor
            nameLabel.ForeColor = Color.Black
            nameLabel.TextAlign = ContentAlignment.MiddleCenter
            nameLabel.Width = maxLabelSize
            nameLabel.Height = cmbY.Height
            nameLabel.Left = cmbY.Left + cmbY.Width + leftMargin
            nameLabel.Top = cmbY.Top
            nameLabel.Name = propertyNamePrefixName + zvar.LegendText
            Me.PanelLabels.Controls.Add(nameLabel)
            AddHandler nameLabel.DoubleClick, AddressOf Me.label_doubleclick

            'add another label with color (for ereasing)
            Dim colorLabel As New Label
            RemoveHandler colorLabel.DoubleClick, AddressOf Me.label_doubleclick
            colorLabel.Visible = True
            colorLabel.AutoSize = False
            ' The swatch shows the colour of the referred variable, which may differ from the
            ' row's own plot colour.
            If selectedIndex = -1 Then
                colorLabel.BackColor = zvar.PlotColor
            Else
                colorLabel.BackColor = m_legendColors.Item(selectedIndex) 'color to referto
            End If
            colorLabel.Width = DEFAULT_COMBO_WIDTH
            colorLabel.Height = nameLabel.Height
            colorLabel.Left = leftMargin
            colorLabel.Top = topPos
            colorLabel.Name = propertyNamePrefixColor + zvar.LegendText
            Me.PanelLabels.Controls.Add(colorLabel)
            AddHandler colorLabel.DoubleClick, AddressOf Me.label_doubleclick

            ' Each row sits one drop-down height plus the top padding below the previous one.
            topPos += cmbY.Height + Me.PanelLabels.Padding.Top
            rowIndex += 1
        Next

        ' The window is resized to fit the panel after the rows are built.
        Me.ClientSize = Me.PanelLabels.Size
    End Sub
    Private Sub cmbY_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim combo As ComboBox = DirectCast(sender, ComboBox)
        Dim selectedIndex As Integer = combo.SelectedIndex 'new selected index
        Const nonSelectedIndex As Integer = -1
        If selectedIndex <> nonSelectedIndex Then
            ' Strips the prefix to get the row's legend text, e.g. "AXIS__Speed" gives "Speed".
            Dim predecessor As String = combo.Name.Remove(0, propertyNamePrefixAxis.Length)
            Dim colorLabel As New Label
            ' AxisChanged is raised only when the matching swatch is found; it carries the row's
            ' own text and the newly selected item's text.
            If Utils.FindControlByName1level(Me.PanelLabels, propertyNamePrefixColor + predecessor, colorLabel) Then
                colorLabel.BackColor = m_legendColors.Item(selectedIndex)
                RaiseEvent AxisChanged(predecessor, combo.SelectedItem.ToString)
            End If

        End If
    End Sub
    Private Sub label_doubleclick(ByVal sender As Object, ByVal e As EventArgs)
        Dim Pos As Point

        Dim clickedLabel As Label = DirectCast(sender, Label)
        Dim bColor As Boolean = False
        Dim predecessor As String = ""
        'legend doubleclick on the colorlabel toggle visible
        If clickedLabel.Name.StartsWith(propertyNamePrefixColor) Then
            predecessor = clickedLabel.Name.Remove(0, propertyNamePrefixColor.Length)
            bColor = True
        ElseIf clickedLabel.Name.StartsWith(propertyNamePrefixName) Then
            predecessor = clickedLabel.Name.Remove(0, propertyNamePrefixName.Length)
            bColor = False
        Else
            'this should never happen
            Return
        End If

        ' For a swatch, the event reports the variable the row refers to, taken from its
        ' drop-down, instead of the row's own name; no selection or no drop-down means no event.
        If bColor Then
            Dim combo As New ComboBox
            If Utils.FindControlByName1level(Me.PanelLabels, propertyNamePrefixAxis + predecessor, combo) = True Then
                If combo.SelectedIndex <> -1 Then
                    predecessor = CStr(combo.SelectedItem)
                Else
                    Return 'if nothing selected, do nothing
                End If
            Else
                Return 'if combo not found, something wont work so exit
            End If
        End If

        ' The reported point is one pixel right of the window's right edge and one pixel below its
        ' top, in the same coordinates as Location.
        Pos.X = Me.Location.X + Me.Width + 1
        Pos.Y = Me.Location.Y + 1
        RaiseEvent LegendNameDoubleClick(predecessor, Pos)
    End Sub

End Class
