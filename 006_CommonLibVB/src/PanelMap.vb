' Draws a treemap inside a panel, where each item's value becomes a share of the panel area and a
' bordered label of that size. Every add, update, remove or load sorts the items largest first,
' recomputes their shares, runs the squarified layout and then rebuilds all child labels; a resize
' reruns only the layout. The item collection is the shared state: it holds both the values and
' the computed pixel sizes and positions. It can be saved and reloaded through binary
' serialization, with a binder limiting which types are read.
Imports System.Drawing.Drawing2D
Imports CommonLib.Extensions
Imports System.IO
Imports System.Runtime.Serialization

''' <summary>Una mappa grafica, tipo treemap</summary>
Public Class PanelMap
    Inherits Panel
#Region " Constants "
    ''' <summary>
    ''' Starting value of the best ratio in each strip, before the first tile's own ratio replaces
    ''' it.
    ''' </summary>
    Private Const MAX_VALUE As Double = 9999
#End Region
#Region " Private variables "
    ''' <summary>
    ''' Holds the values and the computed layout of every cell; it is re-sorted largest value first
    ''' by each rearrange, and replaced as a whole by Load.
    ''' </summary>
    Private _items As PanelItemCollection = New PanelItemCollection
    ''' <summary>
    ''' When true, each label also lists pixel area, percentage share and cell size besides value
    ''' and text.
    ''' </summary>
    Private _show_number_percent As Boolean = False
#End Region
#Region " Private Methods "
    ''' <summary>Update del layout della mappa, eseguito ogni volta che viene modificata la collection o modificato un item</summary>
    Private Sub RearrangeMap()
        ' Order matters: sorting and shares must be current before the layout turns shares into
        ' pixel areas.
        ReArrange()
        DoSquarify()
    End Sub
    ''' <summary>Riordina la mappa</summary>
    Private Sub ReArrange()
        ' Sorts by descending value, with ties broken by text, so the largest items are placed
        ' first at the top-left.
        _items.Sort()
        _items.UpdatePerc()
    End Sub
    ''' <summary>Squarifica la mappa, in modo che abbia quasi quadrati</summary>
    Private Sub DoSquarify()
        'Recupero le dimensioni disponibili
        Dim w As Double = Width
        Dim y As Double = Height
        ' With a zero-size panel the layout stops here, and the labels from the previous layout
        ' stay.
        If w = 0 OrElse y = 0 Then Exit Sub
        ' Each item's pixel area is its share times the whole panel area, e.g. a 0.3 share of a
        ' 200x100 panel is 6000 px.
        _items.UpdatePixelArea(w * y)


        '-----------------'
        '   SQUARIFICAZIONE   '
        '-----------------'

        'Coordinate della cella corrente
        Dim x As Double = 0
        ' x and y0 are the top-left corner of the still empty area, while w and y hold its
        ' remaining width and height.
        Dim y0 As Double = 0

        Dim i As Integer = 0
        ' Each pass lays one strip of items i..j-1 along the shorter side of the remaining area
        ' and then shrinks that area. Example: a 200x100 panel with areas 10000, 6000 and 4000
        ' gives a column holding the first item at 100x100, since adding the second worsens its
        ' ratio to 2.56. Next comes a row with the second item at 100x60, and the third fills
        ' 100x40 at (100,60).
        While i < _items.Count
            Dim j As Integer = i
            'Adesso posso costruire il primo rettangolo
            If y < w Then  'Rettalgolo orizzontale
                ' The first item alone spans the full remaining height; a zero height gives it
                ' zero width.
                _items(i).CellWidth = If(y > 0, _items(i).PixelArea / y, 0)
                _items(i).CellHeight = y
                ' The loop always runs once, so j moves past i, and then repeats while the first
                ' tile's ratio improves on this value.
                Dim best As Double = MAX_VALUE
                Dim calc As Double = y
                Dim this_w As Double = 0
                'Il secondo rettangolo lo devo metterlo fuori
                While j = i OrElse best > _items(i).MaxAspectRatio
                    ' Only the first item's ratio is compared, and each pass that improves it
                    ' tries one more item.
                    best = _items(i).MaxAspectRatio
                    j += 1
                    'Salvo le dimensioni. Ci serve perchè se nella prossima iterazione il rapporto peggiora ripristino le dimensioni precedenti
                    For k As Integer = i To j - 1
                        ' Sizes from before adding item j are saved so the strip can fall back to
                        ' them when the new item makes the ratio worse or no item is left.
                        _items(k).StoreSize()
                    Next
                    If j < _items.Count Then
                        'Sicuramente posso annettere il rettangolo attuale
                        Dim this_area As Double = 0
                        ' The column width is the combined area over its height, and each item's
                        ' height is its own area over that width, so the heights add up to the
                        ' full height.
                        For k As Integer = i To j
                            this_area += _items(k).PixelArea
                        Next
                        'Elimino la tabella dalle dimensioni originali
                        this_w = this_area / calc
                        'Assegno le dimensioni al tablix
                        For k As Integer = i To j
                            _items(k).CellWidth = this_w
                            _items(k).CellHeight = _items(k).PixelArea / this_w
                        Next
                    Else
                        ' No item is left: a best of 0 cannot exceed the ratio, so the loop ends.
                        best = 0
                    End If
                End While
                'Assegno le coordinate X,Y a tutti i 
                Dim y_temp = y0
                ' Every item in the strip gets back its last stored size, that is the layout from
                ' before the rejected addition, and is placed below the previous one.
                For k As Integer = i To j - 1
                    'Ripristino le dimensioni
                    _items(k).RestoreSize()
                    'Assegno le coordinate
                    _items(k).CellX = x
                    _items(k).CellY = y_temp
                    y_temp += _items(k).CellHeight
                Next
                'Aggiorno le coordinate
                w -= _items(i).CellWidth
                x += _items(i).CellWidth
            Else    'Rettangolo verticale'
                ' Width not greater than height: the mirrored case, a row along the top whose
                ' items share one height and sit side by side.
                _items(i).CellHeight = If(w > 0, _items(i).PixelArea / w, 0)
                _items(i).CellWidth = w
                Dim best As Double = MAX_VALUE
                Dim calc As Double = w
                Dim this_h As Double = 0
                'Il secondo rettangolo lo devo metterlo fuori
                While j = i OrElse best > _items(i).MaxAspectRatio
                    best = _items(i).MaxAspectRatio
                    j += 1
                    'Salvo le dimensioni
                    For k As Integer = i To j - 1
                        _items(k).StoreSize()
                    Next
                    If j < _items.Count Then
                        'Sicuramente posso annettere il rettangolo attuale
                        Dim this_area As Double = 0
                        For k As Integer = i To j
                            this_area += _items(k).PixelArea
                        Next
                        'Elimino la tabella dalle dimensioni originali
                        this_h = this_area / calc
                        'Assegno le dimensioni ai tablix
                        For k As Integer = i To j
                            ' Row height is the combined area over the remaining width, and each
                            ' width is its area over that height.
                            _items(k).CellHeight = this_h
                            _items(k).CellWidth = _items(k).PixelArea / this_h
                        Next
                    Else
                        best = 0
                    End If
                End While
                'Assegno le coordinate X,Y a tutti i 
                Dim x_temp As Double = x
                For k As Integer = i To j - 1
                    'Ripristino le dimensioni
                    _items(k).RestoreSize()
                    'Assegno le coordinate
                    _items(k).CellX = x_temp
                    _items(k).CellY = y0
                    x_temp += _items(k).CellWidth
                Next
                'Aggiorno le coordinate
                y -= _items(i).CellHeight
                y0 += _items(i).CellHeight
            End If
            'Parto da j
            i = j
        End While
        DisplayItems()
    End Sub

    ''' <summary>Estrae il colore da usare in base alla % di riempimento</summary>
    ''' <param name="a">Massimo valore</param>
    ''' <param name="b">Valore corrente</param>
    Private Function ColorPerConfidence(ByVal a As Double, ByVal b As Double) As Color
        ' With 0 <= b <= a, nuance runs 0..200, so the brightness runs 240..40 on the 0..240 scale,
        ' passed as a 0..1 fraction. Example: a=100, b=50 gives 140/240.
        Dim nuance As Double = b / a * 200

        Dim col As Color = RGBHSL.SetBrightness(Color.YellowGreen, (240 - nuance) / 240)

        Return col
    End Function

    Private Sub DisplayItems()
        ' The largest value scales the colors, so the largest item gets the darkest shade.
        Dim m As Double = _items.MaxValue
        'Disegna gli item
        Dim old_controls(Controls.Count - 1) As Control
        Controls.CopyTo(old_controls, 0)
        Controls.Clear()
        For Each old_control As Control In old_controls
            old_control.Dispose()
        Next

        ' One label per item, in sorted order; its name carries the index that the double-click
        ' handler reads back.
        For i As Integer = 0 To _items.Count - 1
            Dim new_area As New Label
            new_area.Name = "G_AREA" & i
            If _show_number_percent Then
                new_area.Text = If("G_AREA" & _items.Item(i).Num.ToString("0") & "  -  " & _items.Item(i).Text & " - " & _items.Item(i).Num.ToString("0") & " - " & _items.Item(i).PixelArea.ToString("0") & " px " & (_items.Item(i).Perc * 100).ToString("0.0") & "% - " & _items.Item(i).CellWidth.ToString("0") & "x" & _items.Item(i).CellHeight.ToString("0") & " px ", "")
            Else
                new_area.Text = "G_AREA" & _items.Item(i).Num.ToString("0") & "  -  " & _items.Item(i).Text
            End If
            new_area.Visible = True
            new_area.AutoSize = False
            ' Ceiling on both position and size makes each label reach at least its float right
            ' and bottom edge, so neighbours may overlap by a pixel but leave no gap.
            new_area.Top = CInt(Math.Ceiling(_items(i).CellY))
            new_area.Left = CInt(Math.Ceiling(_items(i).CellX))
            new_area.Width = CInt(Math.Ceiling(_items(i).CellWidth))
            new_area.Height = CInt(Math.Ceiling(_items(i).CellHeight))
            new_area.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            new_area.BackColor = ColorPerConfidence(m, _items(i).Num)
            AddHandler new_area.DoubleClick, AddressOf OnPanelMapDoubleClick
            Controls.Add(new_area)
        Next
    End Sub
#End Region

#Region " Public properties "
    Public ReadOnly Property Items As PanelItemCollection
        Get
            Return _items
        End Get
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>Rimuove un'area dalla mappa</summary>
    Public Sub RemoveItem(ByVal index As Integer)
        ' The index refers to the sorted order, the same index passed by PanelMapDoubleClick.
        _items.RemoveAt(index)
        RearrangeMap()
    End Sub
    Public Sub UpdateItem(ByVal index As Integer, ByVal p_text As String, ByVal p_num As Double)
        UpdateItem(index, New PanelItem(p_text, p_num))
    End Sub
    Public Sub UpdateItem(ByVal index As Integer, ByVal r As PanelItem)
        ' Only text and value are copied into the existing item, so its other fields stay; the
        ' rearrange may move it to a new index.
        With _items.Item(index)
            .Text = r.Text
            _items.Item(index).Num = r.Num
        End With
        RearrangeMap()
    End Sub
    ''' <summary>Aggiunge un'area alla mappa</summary>
    ''' <param name="p_text">Nome</param>
    ''' <param name="p_num">Valore</param>
    Public Sub AddItem(ByVal p_text As String, ByVal p_num As Double)
        AddItem(New PanelItem(p_text, p_num))
    End Sub
    Public Sub AddItem(ByVal r As PanelItem)
        ' Adding always re-sorts, so the new item's index depends on its value.
        _items.Add(r)
        RearrangeMap()
    End Sub
    ''' <summary>Carica un file su disco</summary>
    Public Function Load(ByVal nome_file As String, ByRef error_msg As String) As Boolean
        Try
            ' On any error the current items stay in place and the message goes to error_msg.
            Using f As Stream = File.Open(nome_file, FileMode.Open)
                Dim sr As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' The binder throws a SerializationException for types it does not allow, which
                ' lands in the Catch below.
                sr.Binder = New PanelItemBinder
                ' The loaded collection replaces the current one and is then laid out again, so
                ' its stored shares and sizes are recomputed.
                _items = CType(sr.Deserialize(f), PanelItemCollection)
            End Using
        Catch ex As Exception
            error_msg = ex.Message
            Return False
        End Try
        RearrangeMap()
        error_msg = ""
        Return True
    End Function
    ''' <summary>Salva un file su disco</summary>
    Public Function Save(ByVal nome_file As String, ByRef error_msg As String) As Boolean
        Try
            ' FileMode.Create overwrites an existing file.
            Using f As Stream = File.Open(nome_file, FileMode.Create)
                Dim sr As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                sr.Serialize(f, _items)
            End Using
        Catch ex As Exception
            error_msg = ex.Message
            Return False
        End Try
        error_msg = ""
        Return True

    End Function
#End Region

#Region " Private Function for container events "

    Private Sub OnPanelMapDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Label names are G_AREA plus the item index, so removing the prefix gives the index.
        Dim self_index As Integer = CInt(CType(sender, Label).Name.Replace("G_AREA", ""))
        RaiseEvent PanelMapDoubleClick(Me, self_index)
    End Sub

    ''' <summary>
    ''' A resize keeps the order and shares and only recomputes pixel areas, sizes and positions.
    ''' </summary>
    Private Sub MyPanel_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        DoSquarify()
    End Sub
#End Region

#Region " Constructor "
    ''' <summary>Crea una nuova mappa</summary>
    Public Sub New()
        BackColor = Color.LightGray
        BorderStyle = Windows.Forms.BorderStyle.None
        Dock = DockStyle.Fill
        ' The map starts with one item that fills the whole panel.
        AddItem("Item1", 100)
    End Sub


#End Region

#Region "Custom Classes"

    ''' <summary>Ammette in lettura solo i tipi della mappa</summary>
    Private Class PanelItemBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Returning Nothing lets the formatter resolve the name in its usual way. Allowed are
        ''' names starting with this class's full name plus '+', which covers its nested types and
        ''' arrays of them, plus PointF and SizeF.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName.StartsWith(GetType(PanelMap).FullName & "+", StringComparison.Ordinal) OrElse typeName = GetType(PointF).FullName OrElse typeName = GetType(SizeF).FullName Then
                Return Nothing
            End If
            Throw New SerializationException("Tipo non ammesso: " & typeName)
        End Function
    End Class

    <Serializable()> _
    Public Class PanelItemCollection
        Inherits List(Of PanelItem)

#Region " Public Properties "
        ''' <summary>
        ''' Sum of all values; 0 for an empty collection.
        ''' </summary>
        Public ReadOnly Property TotalNum As Double
            Get
                Dim t As Double = 0
                For i As Integer = 0 To Count - 1
                    t += Me(i).Num
                Next
                Return t
            End Get
        End Property
#End Region

#Region " Public Functions "
        ''' <summary>Update del campo percentuale</summary>
        Public Sub UpdatePerc()
            Dim t As Double = TotalNum
            'Assegno le percentuali
            For i As Integer = 0 To Count - 1
                ' Perc is the item's share of the total, e.g. 60 out of 100 gives 0.6.
                Me(i).Perc = Me(i).Num / t
            Next
        End Sub
        ''' <summary>Trova il valore massimo</summary>
        Public Function MaxValue() As Double
            ' Because it starts from 0, the result is 0 when the list is empty or no value is
            ' positive.
            Dim m As Double = 0
            For i As Integer = 0 To Count - 1
                If m < Me(i).Num Then
                    m = Me(i).Num
                End If
            Next
            Return m
        End Function
        ''' <summary>Update delle pixel area</summary>
        ''' <param name="p_total_area"></param>
        Public Sub UpdatePixelArea(ByVal p_total_area As Double)
            'Aggiorna la pixel area
            For i As Integer = 0 To Count - 1
                ' Must run after UpdatePerc, since it reads Perc.
                Me(i).PixelArea = Me(i).Perc * p_total_area
            Next
        End Sub

#End Region

#Region " Constructor "

        Public Sub New()
            MyBase.New()
        End Sub

#End Region
    End Class
    <Serializable()> _
    Public Class PanelItem
        Implements IComparable(Of PanelItem)
#Region " Public Properties "
        ''' <summary>
        ''' Defaults to seven days after the item is created.
        ''' </summary>
        Public DueDate As Date = Date.Now.Add(New TimeSpan(7, 0, 0, 0))
        Public ID As Integer = 0
        Public Text As String = ""
        Public Num As Double = 0
        Public Perc As Double = 0  'Percentuale calcolata in base alla relazione coi valori immessi
        Public PixelArea As Double = 0    'Area dell'immagine
        'Dimensioni'
        Public CellLocationF As New PointF(222, 222)
        Public CellSizeF As New SizeF(3, 3)
        'Dimensioni in soglia'
        Private _stored_size As New SizeF(3, 3)
        ''' <summary>
        ''' CInt rounds to the nearest integer, unlike the labels, which round up.
        ''' </summary>
        Public ReadOnly Property CellLocation As Point
            Get
                Return New Point(CInt(CellLocationF.X), CInt(CellLocationF.Y))
            End Get
        End Property
        Public ReadOnly Property CellSize As Size
            Get
                Return New Size(CInt(CellSizeF.Width), CInt(CellSizeF.Height))
            End Get
        End Property
        ''' <summary>
        ''' Coordinates and sizes are kept as Single inside PointF and SizeF, so each Double set
        ''' here is narrowed to Single precision.
        ''' </summary>
        Property CellX As Double
            Set(ByVal value As Double)
                CellLocationF.X = CSng(value)
            End Set
            Get
                Return CellLocationF.X
            End Get
        End Property
        Property CellY As Double
            Set(ByVal value As Double)
                CellLocationF.Y = CSng(value)
            End Set
            Get
                Return CellLocationF.Y
            End Get
        End Property
        Property CellWidth As Double
            Set(ByVal value As Double)
                CellSizeF.Width = CSng(value)
            End Set
            Get
                Return CellSizeF.Width
            End Get
        End Property
        Property CellHeight As Double
            Set(ByVal value As Double)
                CellSizeF.Height = CSng(value)
            End Set
            Get
                Return CellSizeF.Height
            End Get
        End Property
        ''' <summary>
        ''' SizeF is a structure, so this saves a copy that later layout changes do not touch.
        ''' </summary>
        Public Sub StoreSize()
            _stored_size = CellSizeF
        End Sub
        Public Sub RestoreSize()
            CellSizeF = _stored_size
        End Sub
#End Region

#Region " Constructor "
        Public Sub New(ByVal p_name As String, ByVal p_num As Double)
            Text = p_name
            Num = p_num
        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Sorts by descending value, so a smaller Num sorts after a larger one; equal values fall
        ''' back to text order, e.g. 5 "b" comes after 5 "a".
        ''' </summary>
        Public Function CompareTo(ByVal other As PanelItem) As Integer Implements System.IComparable(Of PanelItem).CompareTo
            If Num < other.Num Then
                Return 1
            Else
                If Num > other.Num Then
                    Return -1
                Else
                    Return Text.CompareTo(other.Text)
                End If
            End If
        End Function
#End Region

#Region " Public properties "
        Public ReadOnly Property MaxAspectRatio() As Double
            Get
                ' The larger of width/height and height/width, so 1 for a square and larger the
                ' longer the tile; a 160x62.5 tile gives 2.56.
                Dim i As Double = CellWidth / CellHeight
                Dim j As Double = CellHeight / CellWidth
                If i > j Then
                    Return i
                Else
                    Return j
                End If
            End Get
        End Property

#End Region
    End Class
#End Region

#Region " Events "
    ''' <summary>
    ''' The integer is the index of the double-clicked item in the sorted collection.
    ''' </summary>
    Public Event PanelMapDoubleClick(ByVal sender As Object, ByVal tipo As Integer)
#End Region
End Class
