' Stand-in for the gColorComboBox colour picker control (not served by any registry): a small
' owner-drawn ComboBox of the known colours plus one custom entry, with the members CommonLibVB
' calls. Compiled into CommonLibVB.

Namespace ColorPicker
    Public Class gColorComboBox
        Inherits System.Windows.Forms.ComboBox

        Private _custom As Color = Color.White

        Public Sub New()
            DrawMode = DrawMode.OwnerDrawFixed
            DropDownStyle = ComboBoxStyle.DropDownList
            Items.Add(_custom)
            For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                Dim c As Color = Color.FromKnownColor(k)
                If Not c.IsSystemColor Then Items.Add(c)
            Next
        End Sub

        ''' <summary>Kept for the designer; the list is always filled.</summary>
        Public Property InitializeColor As Boolean

        ''' <summary>The colour of the first entry, the one that holds a colour not in the list.</summary>
        Public Property CustomColor As Color
            Get
                Return _custom
            End Get
            Set(ByVal value As Color)
                _custom = value
                Items(0) = value
            End Set
        End Property

        Public ReadOnly Property IsCustomColor As Boolean
            Get
                Return SelectedIndex = 0
            End Get
        End Property

        ''' <summary>Selecting a colour that is not listed makes it the custom colour.</summary>
        Public Property SelectedColor As Color
            Get
                If SelectedIndex < 0 Then Return Color.Empty
                Return CType(Items(SelectedIndex), Color)
            End Get
            Set(ByVal value As Color)
                For i As Integer = 1 To Items.Count - 1
                    If CType(Items(i), Color).ToArgb() = value.ToArgb() Then
                        SelectedIndex = i
                        Return
                    End If
                Next
                CustomColor = value
                SelectedIndex = 0
            End Set
        End Property

        ''' <summary>The selected colour as a COLORREF (0x00BBGGRR), the form ColorDialog.CustomColors takes.</summary>
        Public Function SelectedColorToInt32() As Integer
            Dim c As Color = SelectedColor
            Return c.R Or (CInt(c.G) << 8) Or (CInt(c.B) << 16)
        End Function

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then
                Dim c As Color = CType(Items(e.Index), Color)
                Dim r As New Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 20, e.Bounds.Height - 4)
                Using b As New SolidBrush(c)
                    e.Graphics.FillRectangle(b, r)
                End Using
                e.Graphics.DrawRectangle(Pens.Black, r)
                TextRenderer.DrawText(e.Graphics, If(e.Index = 0, "Custom", c.Name), Font, New Point(r.Right + 4, e.Bounds.Y + 2), e.ForeColor)
            End If
            MyBase.OnDrawItem(e)
        End Sub
    End Class
End Namespace
