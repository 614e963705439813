' Provides a UserControl base for a tabbed panel in which each item in Items is paired with a
' RadioButton, and the checked radio is the current selection. Appearance setters store their
' value and call the overridable hooks OnItemChanged, OnPanelChanged or OnTitleChanged, whose base
' bodies (except OnTitleChanged) are empty, so a derived control does the layout and redraw. A
' change of checked radio reaches radio_CheckedChanged, which raises ItemChanged and copies the
' selected item's thumbnail and text into the title panel. Dragging a button feeds MovePanel, and
' after mouse up a timer keeps calling MovePanel with a decaying speed. Items stays Nothing until
' MaxBar_Load runs, and most members check for that before touching the collection.
Imports System.ComponentModel

Partial Public Class MaxTabbedPanelBase
    Inherits UserControl

#Region " Proprieta' "
    ''' <summary>
    ''' Default sizes, colours, font and alignments for the item buttons; each has a matching
    ''' property whose setter calls OnItemChanged so a derived layout can pick up the change.
    ''' </summary>
    Private _ButtonWidth As Integer = Constants.bcb(42)
    Private _ButtonHeight As Integer = Constants.bcb(43)
    Private _ButtonsSpace As Integer = Constants.bcb(6)
    Private _ButtonsMouseDownBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(Constants.bcb(44), Constants.bcb(44), Constants.bcb(45))
    Private _ButtonsMouseOverBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(Constants.bcb(44), Constants.bcb(44), Constants.bcb(46))
    Private _ButtonsBorderColor As System.Drawing.Color = System.Drawing.Color.LightGray
    Private _ButtonsBorderSize As Integer = Constants.bcb(0)
    Private _ButtonsCheckedBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(Constants.bcb(44), Constants.bcb(44), Constants.bcb(45))
    Private _ButtonsBackColor As System.Drawing.Color = System.Drawing.Color.Silver
    Private _ButtonsForeColor As System.Drawing.Color = System.Drawing.Color.Black
    ''' <summary>
    ''' The font family name comes from a string resource lookup, and size, style and unit come from
    ''' the shared constant tables.
    ''' </summary>
    Private _ButtonsFont As Font = New Font(StringResolver.LookupString(32852), Constants.bcd(4), CType(Constants.bcb(1), System.Drawing.FontStyle), CType(Constants.bcb(8), System.Drawing.GraphicsUnit))
    Private _ButtonsTextImageRelation As System.Windows.Forms.TextImageRelation = CType(Constants.bcb(0), System.Windows.Forms.TextImageRelation)
    Private _ButtonsImageAlign As System.Drawing.ContentAlignment = CType(Constants.bcb(7), System.Drawing.ContentAlignment)
    Private _ButtonsTextAlign As System.Drawing.ContentAlignment = CType(Constants.bcb(25), System.Drawing.ContentAlignment)
    Private _InternalBorderSize As Integer = Constants.bcb(0)
    Private _InternalBorderColor As System.Drawing.Color = System.Drawing.Color.DimGray
    Private _TitleBackColor As System.Drawing.Color = System.Drawing.Color.YellowGreen
    Private _TitleBackColor2 As System.Drawing.Color = System.Drawing.Color.WhiteSmoke
    Private _TitleForeColor As System.Drawing.Color = System.Drawing.Color.Black
    ''' <summary>
    ''' Created only in MaxBar_Load through CreateItemCollection; until then every guarded member
    ''' treats the control as having no items.
    ''' </summary>
    Private _Items As MaxTabbedItemCollection = Nothing
    ''' <summary>
    ''' Chooses which mouse coordinate, X or Y, the drag and kinetic scroll code reads.
    ''' </summary>
    Private _isHorizontal As Boolean = Constants.bcb(0) <> 0
    ''' <summary>
    ''' Declared WithEvents so timScroll_Tick can handle its Tick; its interval is set in
    ''' MaxBar_Load, and it is started on a mouse down and stopped by KineScroll once the speed
    ''' settles.
    ''' </summary>
    Private WithEvents _timScrollF As System.Windows.Forms.Timer = New Timer()
    Private _PanelBackColor As Color = System.Drawing.Color.WhiteSmoke
    Private _PanelBorderStyle As BorderStyle = CType(Constants.bcb(1), BorderStyle)
    Private _LabelNoButtonsText As String = ""
    Private _ButtonsPanelBackColor As System.Drawing.Color = System.Drawing.Color.White
#End Region

#Region " Eventi pubblici della classe "
    'Dichiarazione dell'evento ItemMouseUp 
    Public Event ItemMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    'Dichiarazione dell'evento ItemChanged 
    Public Event ItemChanged(ByVal sender As MaxTabbedItem, ByVal e As EventArgs)
    'Dichiarazione dell'evento ItemClick 
    Public Event ItemClick(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region " Properties "

    ''' <summary>
    ''' Only stored here; no hook is called, so any use of it happens in a derived control.
    ''' </summary>
    Public Property LabelNoButtonsText As String
        Get
            Return _LabelNoButtonsText
        End Get
        Set(ByVal Value As String)
            _LabelNoButtonsText = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter calls OnPanelChanged, which is empty in this class, so the colour has a visible
    ''' effect only where a derived class overrides that hook.
    ''' </summary>
    Public Property PanelBackColor() As System.Drawing.Color
        Get
            Return _PanelBackColor
        End Get
        Set(value As System.Drawing.Color)
            _PanelBackColor = value

            OnPanelChanged()
        End Set
    End Property

    Public Property PanelBorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return _PanelBorderStyle
        End Get
        Set(value As System.Windows.Forms.BorderStyle)
            _PanelBorderStyle = value

            OnPanelChanged()
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag, with no re-layout hook; the drag handlers read it on every mouse
    ''' event, so a change affects the next gesture.
    ''' </summary>
    Public Property IsHorizontal() As Boolean
        Get
            Return _isHorizontal
        End Get
        Set(ByVal Value As Boolean)
            _isHorizontal = Value
        End Set
    End Property

    <Description("Returns the collection of items associated with this control.")> _
    Public ReadOnly Property Items() As MaxTabbedItemCollection
        Get
            Return _Items
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the Visible state of TitlePanel directly rather than a backing field, then
    ''' invalidates so the gradient is repainted.
    ''' </summary>
    Public Property TitlePanelVisible() As Boolean
        Get
            Return TitlePanel.Visible
        End Get
        Set(value As Boolean)
            TitlePanel.Visible = value
            TitlePanel.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The three title colour setters go through OnTitleChanged, which applies the fore colour and
    ''' invalidates TitlePanel so TitlePanel_Paint redraws the gradient.
    ''' </summary>
    Public Property TitleForeColor() As System.Drawing.Color
        Get
            Return _TitleForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _TitleForeColor = Value

            OnTitleChanged()
        End Set
    End Property

    Public Property TitleBackColor() As System.Drawing.Color
        Get
            Return _TitleBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _TitleBackColor = Value

            OnTitleChanged()
        End Set
    End Property

    Public Property TitleBackColor2() As System.Drawing.Color
        Get
            Return _TitleBackColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _TitleBackColor2 = Value

            OnTitleChanged()
        End Set
    End Property

    ''' <summary>
    ''' This and the button and border setters below pass Nothing to OnItemChanged, meaning "all
    ''' items"; the base hook does nothing, so the derived control must rebuild or restyle its
    ''' buttons.
    ''' </summary>
    Public Property ButtonsPanelBackColor() As System.Drawing.Color
        Get
            Return _ButtonsPanelBackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ButtonsPanelBackColor = value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property InternalBorderSize() As Integer
        Get
            Return _InternalBorderSize
        End Get
        Set(ByVal Value As Integer)
            _InternalBorderSize = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property InternalBorderColor() As System.Drawing.Color
        Get
            Return _InternalBorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _InternalBorderColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonWidth() As Integer
        Get
            Return _ButtonWidth
        End Get
        Set(ByVal Value As Integer)
            _ButtonWidth = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonHeight() As Integer
        Get
            Return _ButtonHeight
        End Get
        Set(ByVal Value As Integer)
            _ButtonHeight = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsSpace() As Integer
        Get
            Return _ButtonsSpace
        End Get
        Set(ByVal Value As Integer)
            _ButtonsSpace = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsMouseDownBackColor() As System.Drawing.Color
        Get
            Return _ButtonsMouseDownBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsMouseDownBackColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsMouseOverBackColor() As System.Drawing.Color
        Get
            Return _ButtonsMouseOverBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsMouseOverBackColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsBorderColor() As System.Drawing.Color
        Get
            Return _ButtonsBorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsBorderColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsBorderSize() As Integer
        Get
            Return _ButtonsBorderSize
        End Get
        Set(ByVal Value As Integer)
            _ButtonsBorderSize = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsCheckedBackColor() As System.Drawing.Color
        Get
            Return _ButtonsCheckedBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsCheckedBackColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsBackColor() As System.Drawing.Color
        Get
            Return _ButtonsBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsBackColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsForeColor() As System.Drawing.Color
        Get
            Return _ButtonsForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ButtonsForeColor = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsFont() As System.Drawing.Font
        Get
            Return _ButtonsFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            _ButtonsFont = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsTextImageRelation() As System.Windows.Forms.TextImageRelation
        Get
            Return _ButtonsTextImageRelation
        End Get
        Set(ByVal Value As System.Windows.Forms.TextImageRelation)
            _ButtonsTextImageRelation = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsImageAlign() As System.Drawing.ContentAlignment
        Get
            Return _ButtonsImageAlign
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            _ButtonsImageAlign = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    Public Property ButtonsTextAlign() As System.Drawing.ContentAlignment
        Get
            Return _ButtonsTextAlign
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            _ButtonsTextAlign = Value

            OnItemChanged(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Finds the selection by scanning for the first item whose radio is checked; with no
    ''' collection or nothing checked the getter falls back to an empty string.
    ''' </summary>
    Public Property SelectedKey() As String
        Get
            If (Items IsNot Nothing) Then
                For Each item As MaxTabbedItem In Items
                    If (item.Radio.Checked) Then
                        Return item.Key
                    End If
                Next
            End If
            Return ""
        End Get
        Set(ByVal Value As String)
            If (Items IsNot Nothing) Then
                For Each item As MaxTabbedItem In Items
                    If (item.Key = Value) Then
                        item.Radio.Checked = True
                        Return
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter scans the same index range the setter clamps to and returns -1 when no radio is
    ''' checked or there is no collection.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Get
            If (Items IsNot Nothing) Then
                For i As Integer = Constants.bcb(1) To Items.Count - Constants.bcb(0)
                    If (Items(i).Radio.Checked) Then
                        Return i
                    End If
                Next
            End If
            Return -1
        End Get
        Set(ByVal Value As Integer)
            If (Items IsNot Nothing) Then
                Dim count As Integer = Items.Count
                If count = 0 Then
                    Return
                End If
                If (Value > Items.Count - Constants.bcb(0)) Then
                    Value = Items.Count - Constants.bcb(0)
                End If
                If (Value < Constants.bcb(1)) Then
                    Value = Constants.bcb(1)
                End If
                Items(Value).Radio.Checked = True
            End If
        End Set
    End Property

    Public Property SelectedItem() As MaxTabbedItem  'ATTENZIONE le property readonly non finiscono nel designer
        Get
            If (Items IsNot Nothing) Then
                For Each item In Items
                    If (item.Radio.Checked) Then
                        Return item
                    End If
                Next
            End If
            Return Nothing
        End Get
        Set(ByVal Value As MaxTabbedItem)
            ' Checks the given item's own radio without looking it up in Items, so the item need
            ' not belong to this control. A Nothing value raises NullReferenceException when Items
            ' exists.
            If (Items IsNot Nothing) Then
                Value.Radio.Checked = True
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Overridable factory so a derived control can supply its own collection type; it is called
    ''' once, from MaxBar_Load.
    ''' </summary>
    <Description("Called to create the internal item collection for this control.")> _
    Protected Overridable Function CreateItemCollection() As MaxTabbedItemCollection
        Return New MaxTabbedItemCollection(Me)
    End Function

    ''' <summary>
    ''' Creates the item collection and sets tab stop, control style and timer interval. This must
    ''' run before any item is added, since until then Items is Nothing. The timer is stopped so
    ''' kinetic scrolling starts only on a mouse down.
    ''' </summary>
    Public Sub MaxBar_Load(ByVal sender As Object, ByVal e As EventArgs)
        _Items = CreateItemCollection()
        Me.TabStop = Constants.bcb(0) <> 0
        Me.SetStyle(CType(Constants.bcb(37), ControlStyles), Constants.bcb(0) <> 0)
        _timScrollF.Interval = Constants.bcb(38)
        _timScrollF.Stop()
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a linear gradient from TitleBackColor to TitleBackColor2.
    ''' The brush is disposed right after the fill because GDI+ brushes hold unmanaged resources.
    ''' </summary>
    Private Sub TitlePanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TitlePanel.Paint
        Dim grp As Graphics = e.Graphics
        Dim bound As Rectangle = TitlePanel.ClientRectangle
        grp.SmoothingMode = CType(Constants.bcb(4), Drawing2D.SmoothingMode)
        Dim lgnd As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(bound, TitleBackColor, TitleBackColor2, CType(Constants.bcb(0), Drawing2D.LinearGradientMode))
        grp.FillRectangle(lgnd, bound)
        lgnd.Dispose()
    End Sub

    ''' <summary>
    ''' Empty hook called by the panel colour and border style setters; a derived class repaints the
    ''' panel here.
    ''' </summary>
    Public Overridable Sub OnPanelChanged()
    End Sub

    ''' <summary>
    ''' Empty hook called with Nothing by the appearance setters and by SwapItems; a derived class
    ''' is expected to rebuild or restyle buttons here.
    ''' </summary>
    Public Overridable Sub OnItemChanged(ByVal item As MaxTabbedItem)
    End Sub

    ''' <summary>
    ''' Unlike the other hooks this one does work: it applies TitleForeColor and invalidates the
    ''' title panel, so an override that replaces it should call the base.
    ''' </summary>
    Public Overridable Sub OnTitleChanged()
        TitlePanel.ForeColor = TitleForeColor
        TitlePanel.Invalidate()
    End Sub

    ''' <summary>
    ''' The new RadioButton is only a placeholder for the ByRef argument; FindButton replaces it
    ''' when it finds a button, and only a found button is disposed. The items themselves stay in
    ''' the collection.
    ''' </summary>
    Public Sub ClearButtons()
        If (Items IsNot Nothing) Then
            Dim radio As RadioButton = New RadioButton()
            For Each item As MaxTabbedItem In Items
                If FindButton(item.Key, radio) Then
                    radio.Dispose()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Disposes the buttons first, while the items still reference them, then empties the
    ''' collection.
    ''' </summary>
    Public Sub RemoveAll()
        If (Items IsNot Nothing) Then
            ClearButtons()
            Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' FindButton matches on the radio's Name, not the item's Key, so the button is disposed only
    ''' when it was named after the key. The item is removed by key either way.
    ''' </summary>
    Public Sub Remove(ByVal key As String)
        If (Items IsNot Nothing) Then
            Dim radio As RadioButton = New RadioButton()
            If FindButton(key, radio) Then
                radio.Dispose()
            End If
            Items.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new item from the same key, text, image string and flags, then copies the Radio and
    ''' Owner references, so the clone and the original share one RadioButton object.
    ''' </summary>
    Private Function CloneItem(ByVal v As MaxTabbedItem) As MaxTabbedItem
        Dim item2 As MaxTabbedItem = New MaxTabbedItem(v.Key, v.Text, v.StringaImmagine, v.Enabled, v.Visibile)
        item2.Radio = v.Radio
        item2.Owner = v.Owner
        Return item2
    End Function

    ''' <summary>
    ''' Replaces each position with a clone of the other item. Each button travels with its item
    ''' because clones share the radio. OnItemChanged(Nothing) lets a derived control lay the
    ''' buttons out again in the new order. The positions go straight to the indexer without a range
    ''' check.
    ''' </summary>
    Public Sub SwapItems(ByVal pos1 As Integer, ByVal pos2 As Integer)
        Dim item1 As MaxTabbedItem = Items(pos1)
        Dim item2 As MaxTabbedItem = Items(pos2)
        Items(pos1) = CloneItem(item2)
        Items(pos2) = CloneItem(item1)
        OnItemChanged(Nothing)
    End Sub

    'Gestisce la logica richiesta dovuta a cosa accade nel momento
    'in cui il radiobutton cambia di valore
    Public Sub radio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' CheckedChanged fires both for the radio being unchecked and for the one being checked,
        ' so the selection is read again here instead of using the sender. IsButton filters out
        ' the case where no radio is checked.
        Dim index As Integer = SelectedIndex
        If IsButton(index) Then
            ButtonEnsureVisible(index)
            RaiseEvent ItemChanged(SelectedItem, e)

            'Procede con l'aggiornamento delle immagini per il bottone attivato
            Dim callback As Image.GetThumbnailImageAbort = New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            ' Items(SelectedIndex) evaluates SelectedIndex again, which rescans the collection for
            ' the checked radio.
            Dim bmp As Image = Items(SelectedIndex).Immagine
            ' The previous title image is kept so it can be disposed only after the PictureBox
            ' points at the new thumbnail, so the control never paints a disposed image.
            Dim oldImage As Image = TitleImage.Image
            If (bmp IsNot Nothing) Then
                ' Scales the item image to a fixed square thumbnail; the original image is left
                ' untouched, and only thumbnails end up owned by TitleImage.
                bmp = bmp.GetThumbnailImage(Constants.bcb(22), Constants.bcb(22), callback, IntPtr.Zero)
                TitleImage.Image = bmp
            Else
                TitleImage.Image = Nothing
            End If
            If (oldImage IsNot Nothing) Then
                oldImage.Dispose()
            End If
            TitleLabel.Text = Items(SelectedIndex).Text
        End If
    End Sub

    Public Sub radio_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Re-centres on the clicked button only when no kinetic speed is left from a drag, so a
        ' click that ends a flick does not fight the running scroll.
        If (_KineSpeed = 0) Then
            ButtonEnsureVisible(SelectedIndex)
        End If
        RaiseEvent ItemClick(sender, e)
    End Sub

    ''' <summary>
    ''' Attaches or detaches the five mouse and check handlers on one radio. On attach it first
    ''' calls itself with a constant-derived flag; when that flag is False the call takes the detach
    ''' branch, so attaching the same radio twice does not stack handlers.
    ''' </summary>
    Public Sub radio_Handlers(ByRef r As RadioButton, ByVal add_handler As Boolean)
        If add_handler Then
            radio_Handlers(r, Constants.bcb(1) <> 0)
            AddHandler r.MouseDown, AddressOf Me.radio_MouseDown
            AddHandler r.MouseMove, AddressOf Me.radio_MouseMove
            AddHandler r.MouseUp, AddressOf Me.radio_MouseUp
            AddHandler r.Click, AddressOf Me.radio_Click
            AddHandler r.CheckedChanged, AddressOf Me.radio_CheckedChanged
        Else
            ' RemoveHandler on a handler that is not attached does nothing, and any other
            ' exception here is swallowed so detaching never interrupts the caller.
            Try
                RemoveHandler r.MouseDown, AddressOf Me.radio_MouseDown
                RemoveHandler r.MouseMove, AddressOf Me.radio_MouseMove
                RemoveHandler r.MouseUp, AddressOf Me.radio_MouseUp
                RemoveHandler r.Click, AddressOf Me.radio_Click
                RemoveHandler r.CheckedChanged, AddressOf Me.radio_CheckedChanged
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Abort callback required by GetThumbnailImage; it returns a fixed constant-derived result.
    ''' </summary>
    Public Function ThumbnailCallback() As Boolean
        Return Constants.bcb(1) <> 0
    End Function

    ''' <summary>
    ''' Linear search by item Key that returns the first match. It returns Nothing when there is no
    ''' collection or no match, so callers must check the result.
    ''' </summary>
    Public Function FindItem(ByVal key As String) As MaxTabbedItem
        If (Me.Items IsNot Nothing) Then
            For Each item As MaxTabbedItem In Items
                If item.Key = key Then
                    Return item
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches by the radio's Name and hands the match back through the ByRef argument, returning
    ''' one of two constant-derived flags. Items without a radio are skipped. There is no guard for
    ''' a missing collection, so calling it before MaxBar_Load raises NullReferenceException.
    ''' </summary>
    Public Function FindButton(ByVal nome As String, ByRef c As RadioButton) As Boolean
        For Each item As MaxTabbedItem In Items
            Dim itemRadio As RadioButton = item.Radio
            If Not (Object.Equals(itemRadio, Nothing)) Then
                If (item.Radio.Name = nome) Then
                    c = item.Radio
                    Return Constants.bcb(0) <> 0
                End If
            End If
        Next
        Return Constants.bcb(1) <> 0
    End Function

    'True si e' premuto Uno dei pulsanti
    Public Function IsButton(ByVal index As Integer) As Boolean
        If (index < Constants.bcb(1)) Then
            Return Constants.bcb(1) <> 0
        Else
            If (index > Items.Count - Constants.bcb(0)) Then
                Return Constants.bcb(1) <> 0
            Else
                Return Constants.bcb(0) <> 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Gives a scroll button the internal border colour for its background, border and pressed and
    ''' hover states, so the flat button shows no colour change on hover or click.
    ''' </summary>
    Public Sub SetScrollButtonProp(ByRef btn As Button)
        btn.BackColor = InternalBorderColor
        btn.FlatAppearance.BorderColor = InternalBorderColor
        btn.FlatAppearance.BorderSize = Constants.bcb(1)
        btn.FlatAppearance.MouseDownBackColor = InternalBorderColor
        btn.FlatAppearance.MouseOverBackColor = InternalBorderColor
    End Sub

    ''' <summary>
    ''' Counts items whose Visibile flag is set, stepping from the starting constant by one unit per
    ''' visible item. It reads Items without a Nothing check.
    ''' </summary>
    Public Function ButtonsVisible() As Integer
        Dim cnt As Integer = Constants.bcb(1)
        For i As Integer = Constants.bcb(1) To Items.Count - Constants.bcb(0)
            If (Items(i).Visibile) Then
                cnt = cnt + Constants.bcb(0)
            End If
        Next
        Return cnt
    End Function

#Region " Overridable "
    ''' <summary>
    ''' Empty hooks; a derived control scrolls the strip so the button at the index is in view, and
    ''' reports whether it already is. Without a Return, ButtonIsVisible yields False here.
    ''' </summary>
    Public Overridable Sub ButtonEnsureVisible(ByVal index As Integer)
    End Sub

    Public Overridable Function ButtonIsVisible(ByVal index As Integer) As Boolean

    End Function
#End Region
#End Region

#Region " Funzioni "
    ''' <summary>
    ''' Selects the first item whose Visibile flag is set and scrolls to it. If no item is visible
    ''' the selection is left unchanged.
    ''' </summary>
    Public Sub SelectFirstVisible()
        If (Items IsNot Nothing) Then
            For i As Integer = Constants.bcb(1) To Items.Count - Constants.bcb(0)
                If Items(i).Visibile Then
                    SelectedIndex = i
                    ButtonEnsureVisible(SelectedIndex)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Relies on the SelectedIndex setter to ignore an empty collection, so this is safe to call
    ''' with no items.
    ''' </summary>
    Public Sub SelectFirst()
        If (Items IsNot Nothing) Then
            SelectedIndex = Constants.bcb(1)
            ButtonEnsureVisible(SelectedIndex)
        End If
    End Sub

    Public Sub SelectLast()
        If (Items IsNot Nothing) Then
            SelectedIndex = Items.Count - Constants.bcb(0)
            ButtonEnsureVisible(SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Moves the selection back from the end only when there are more items than the constant
    ''' offset. ButtonEnsureVisible is called either way, with whatever index is then selected.
    ''' </summary>
    Public Sub SelectNextToLast()
        If (Items IsNot Nothing) Then
            If (Items.Count > Constants.bcb(7)) Then
                SelectedIndex = Items.Count - Constants.bcb(7)
            End If
            ButtonEnsureVisible(SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Adds a step to the current index and leaves the bound check to the SelectedIndex setter. At
    ''' the last item the setter clamps back to the last one. With no collection the getter gives -1
    ''' and the setter does nothing.
    ''' </summary>
    Public Sub SelectNext()
        Dim count As Integer = SelectedIndex
        count = count + Constants.bcb(0)
        SelectedIndex = count
        ButtonEnsureVisible(SelectedIndex)
    End Sub

    ''' <summary>
    ''' Mirror of SelectNext; at the first item the setter's clamp keeps the selection there.
    ''' </summary>
    Public Sub SelectPrevious()
        Dim count As Integer = SelectedIndex
        count = count - Constants.bcb(0)
        SelectedIndex = count
        ButtonEnsureVisible(SelectedIndex)
    End Sub

    ''' <summary>
    ''' These three compare the current index with fixed positions. With no radio checked
    ''' SelectedIndex is -1, which matches none of them for a non-empty collection. SelectedIsLast
    ''' and SelectedIsNextToLast read Items.Count directly and need a collection.
    ''' </summary>
    Public Function SelectedIsFirst() As Boolean
        Return (SelectedIndex = Constants.bcb(1))
    End Function

    Public Function SelectedIsLast() As Boolean
        Return (SelectedIndex = Items.Count - Constants.bcb(0))
    End Function

    Public Function SelectedIsNextToLast() As Boolean
        Return (SelectedIndex = Items.Count - Constants.bcb(7))
    End Function
#End Region

#Region " Kinetic Scroll "
    ''' <summary>
    ''' True while a drag is in progress. Set on mouse down and cleared on mouse up, it gates both
    ''' MovePanel calls from radio_MouseMove and the coasting in KineScroll.
    ''' </summary>
    Public Property KineMoving As Boolean = Constants.bcb(1) <> 0

    ''' <summary>
    ''' History of drag positions. Mouse down clears it, and mouse up turns the differences between
    ''' its last entries into the release speed.
    ''' </summary>
    Public Property KineSteps As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Signed coasting speed in pixels per tick, passed to MovePanel by KineScroll and moved one
    ''' step toward rest on each tick.
    ''' </summary>
    Private _KineSpeed As Integer = Constants.bcb(1)
    Private _KineCalculating As Boolean = Constants.bcb(0) <> 0
    Private _StartCursorPos As Integer = Constants.bcb(1)

    Public Sub radio_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Reacts only to one mouse button, taken from the constant table. The start coordinate
        ' comes from the axis IsHorizontal selects, and movement is later measured from it.
        If (e.Button = CType(Constants.bcb(5), System.Windows.Forms.MouseButtons)) Then
            If (IsHorizontal) Then
                _StartCursorPos = e.Location.X
            Else
                _StartCursorPos = e.Location.Y
            End If
            _KineSpeed = Constants.bcb(1)
            KineSteps.Clear()
            KineMoving = Constants.bcb(0) <> 0
            ' The timer is started only if idle, so a new press during coasting reuses the running
            ' timer rather than restarting it.
            If Not _timScrollF.Enabled Then
                _timScrollF.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the offset from the press position, not from the last move, to MovePanel; the derived
    ''' class decides how to apply it.
    ''' </summary>
    Public Sub radio_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (KineMoving) Then
            If (IsHorizontal) Then
                MovePanel(e.Location.X - _StartCursorPos)
            Else
                MovePanel(e.Location.Y - _StartCursorPos)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Estimates a release speed from the most recent KineSteps entries. Each slot of callIs holds
    ''' the difference between two consecutive entries, walking back from the newest. When too few
    ''' entries remain, the slot keeps the default value.
    ''' </summary>
    Public Sub radio_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If (KineMoving) Then
            KineMoving = Constants.bcb(1) <> 0
            Dim v As Integer = Constants.bcb(3)
            Dim callIs(v - Constants.bcb(0)) As Integer
            Dim kin As Integer = KineSteps.Count - Constants.bcb(0)
            For k As Integer = Constants.bcb(0) To v - Constants.bcb(0)
                Dim avg As Integer = Constants.bcb(1)
                If (kin > Constants.bcb(1)) Then
                    avg = KineSteps(kin) - KineSteps(kin - Constants.bcb(0))
                    kin = kin - Constants.bcb(0)
                End If
                callIs(k) = avg
            Next
            ' Weighted sum in which slot k is divided by k plus a constant, so newer differences
            ' count more than older ones. The sum is then scaled to a tick speed.
            Dim media As Double = Constants.bce(0)
            For k As Integer = Constants.bcb(1) To v - Constants.bcb(0)
                media = media + callIs(k) / (k + Constants.bcb(0))
            Next
            _KineSpeed = CInt(media / Constants.bce(1))
            ' Clamps the speed to a symmetric band around the rest value, so a very fast flick
            ' cannot produce an unbounded scroll.
            Dim max As Integer = Constants.bcb(39)
            If (_KineSpeed > max) Then _KineSpeed = max
            If (_KineSpeed < Constants.bcb(1) - max) Then _KineSpeed = Constants.bcb(1) - max
            ' Set only when the speed is positive. KineScroll therefore coasts a positive speed
            ' while this is True and a negative speed while it is False, and any other combination
            ' resets the speed at once.
            _KineCalculating = _KineSpeed > Constants.bcb(1)
        End If
        ' Raised on every mouse up, dragged or not, after the speed has been worked out.
        RaiseEvent ItemMouseUp(sender, e)
    End Sub

    ''' <summary>
    ''' Runs on each timer tick but does nothing while a drag is still in progress. Each tick moves
    ''' the panel by the current speed and steps the speed toward rest, one way for positive and the
    ''' other for negative. Once the speed is at rest the timer is stopped, which ends the coast.
    ''' </summary>
    Private Sub KineScroll()
        If Not KineMoving Then
            If (_KineSpeed > Constants.bcb(1)) Then
                If (_KineCalculating) Then
                    MovePanel(_KineSpeed)
                    _KineSpeed -= Constants.bcb(4)
                Else
                    _KineSpeed = Constants.bcb(1)
                End If
            ElseIf (_KineSpeed < Constants.bcb(1)) Then
                If (_KineCalculating) Then
                    _KineSpeed = Constants.bcb(1)
                Else
                    MovePanel(_KineSpeed)
                    _KineSpeed += Constants.bcb(4)
                End If
            Else
                _timScrollF.Stop()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overridable so a derived control can add work per tick; an override that skips the base call
    ''' stops kinetic scrolling.
    ''' </summary>
    Public Overridable Sub timScroll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timScrollF.Tick
        KineScroll()
    End Sub

    ''' <summary>
    ''' Empty hook; a derived control shifts its button strip by delta here. Both the drag handlers
    ''' and the coasting timer call it.
    ''' </summary>
    Public Overridable Sub MovePanel(ByVal delta As Integer)

    End Sub

    ''' <summary>
    ''' Lays out the title row. When there is no image, only the label width counts and the image is
    ''' parked at the left edge. Otherwise image, gap and label are treated as one block. The
    ''' panel's spare width is divided by a constant to get the block's left edge, and the label is
    ''' placed after the image plus the gap.
    ''' </summary>
    Private Sub FixBtnLabel()
        Dim w0 As Integer = TitleImage.Width
        Dim w1 As Integer = TitleLabel.Width
        Dim w2 As Integer = Constants.bcb(6)
        Dim w3 As Integer
        If TitleImage.Image Is Nothing Then
            w3 = w1
        Else
            w3 = w0 + w1 + w2
        End If
        Dim pos As Double = (TitlePanel.Width - w3) / Constants.bce(1)
        If TitleImage.Image Is Nothing Then
            TitleImage.Left = Constants.bcb(1)
            TitleLabel.Left = CInt(pos)
        Else
            TitleImage.Left = CInt(pos)
            TitleLabel.Left = CInt(pos + w0 + w2)
        End If
    End Sub

    ''' <summary>
    ''' This and the two handlers below rerun the layout when the panel size, the label text or the
    ''' image size changes, since each changes the block's width or the space around it.
    ''' </summary>
    Private Sub TitlePanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        FixBtnLabel()
    End Sub

    Private Sub TitleLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        FixBtnLabel()
    End Sub

    Private Sub TitleImage_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        FixBtnLabel()
    End Sub
#End Region

End Class
