' Shows a robot status as a two-column tree of labels and values, built on the ObjectListView
' TreeListView. The constructor sets the look, creates the columns and takes its root nodes from a
' new Exchanger.RoboStatus. It then collapses the whole tree and re-expands only the nodes whose
' labels match a fixed set of section titles. While rows are drawn, entries under the error-codes
' section turn red whenever their value differs from the no-error string.
Imports BrightIdeasSoftware
Imports max_Comm.ROBO.Var


Namespace ROBO
Public Class StatusTreeView
    Inherits TreeListView

    Dim rootNodes As StatusTreeNodes 'root


    Sub New()
        Me.Name = "TreeViewStatusProtocollo"
        Visible = True
        AutoSize = True
        Dock = DockStyle.Fill
        Padding = New Padding(3, 3, 3, 3)
        Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular Or FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Point)
        ' Only nodes with at least one child get an expand glyph, and their children come from
        ' ChildrenGetter.
        Me.CanExpandGetter = Function(x As StatusTreeNode) (x.Children.Count > 0)
        Me.ChildrenGetter = Function(x As StatusTreeNode) x.Children
        Me.FullRowSelect = True
        Me.IsSimpleDragSource = True
        UseCellFormatEvents = True
        AddHandler FormatRow, AddressOf TreeListViewOnFormatRow
        InizializzaColonne()
        rootNodes = (New Exchanger.RoboStatus()).ToTreeNodes
        Me.Roots = rootNodes
        ' Collapsing first means that only the sections named in the list below end up open.
        CollapseAll()
        Dim l As New List(Of String)
        l.Add(RoboStatus.RoboState)
        l.Add(RoboStatus.OperatingMode)
        l.Add(RoboStatus.RunningProgram)
        l.Add(RoboStatus.ActivePlate)
        l.Add(ErrorCodes.ErrorCodesTitle)
        Expand(rootNodes, l)
    End Sub

    Private Sub TreeListViewOnFormatRow(ByVal sender As Object, ByVal e As FormatRowEventArgs)
        Dim n As StatusTreeNode = e.Model
        ' Only direct children of the error-codes section are recoloured; root rows and rows in
        ' other sections keep the default colours.
        Dim p As StatusTreeNode = GetParent(n)
        If p IsNot Nothing Then
            If p.Label = ErrorCodes.ErrorCodesTitle Then
                If n.Value <> ErrorCode.ErrorCodeStringNoError Then
                    'Errore presente
                    e.Item.SubItems(0).ForeColor = Color.Red
                    e.Item.SubItems(1).ForeColor = Color.Red
                Else
                    'ok non è rosso
                    e.Item.SubItems(0).ForeColor = Color.Black
                    e.Item.SubItems(1).ForeColor = Color.Black
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk that expands every node, at any depth, whose label appears in the list, and
    ''' recurses only into nodes that have children.
    ''' </summary>
    Private Overloads Sub Expand(ByRef ref_n As StatusTreeNodes, list As List(Of String))
        For Each n As StatusTreeNode In ref_n
            Dim contains As Boolean = list.Contains(n.Label)
            If contains Then Me.Expand(n)
            If Not n.HasChildren Then Continue For
            Expand(n.Children, list)
        Next

    End Sub

    Private Sub InizializzaColonne()
        ' The header font is one point larger than the control font and uses the regular style,
        ' not the bold underline set in the constructor.
        Dim fontSubItem As New Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Regular, GraphicsUnit.Point)
        'COLONNA 1 : Titolo
        Dim cTitoloDiagnostica As New OLVColumn("Titolo", "")
        Me.Columns.Add(cTitoloDiagnostica)
        With cTitoloDiagnostica
            .AspectGetter = Function(x As StatusTreeNode) x.Label
            .TextAlign = HorizontalAlignment.Left
            .HeaderFont = fontSubItem
            .Sortable = False
            .Searchable = True
            .Width = 278
        End With

        'COLONNA 2 : Valore
        Dim cValore As New OLVColumn("Value", "")
        Me.Columns.Add(cValore)
        With cValore
            .AspectGetter = Function(x As StatusTreeNode) x.Value
            .TextAlign = HorizontalAlignment.Center
            .HeaderFont = fontSubItem
            .Sortable = False
            ' The width of 14 is only a starting size, because FillsFreeSpace stretches the value
            ' column over the remaining width.
            .Width = 14
            .FillsFreeSpace = True
        End With
    End Sub

End Class
End Namespace
