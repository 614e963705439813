''' <summary>
''' Provides a strip of key-identified toggle buttons, built on WinForms radio buttons drawn as flat
''' buttons, where the checked button is the selection, plus drag-and-flick scrolling of the strip.
''' Buttons live in a ButtonCollection that drops duplicate keys, and their images can be read and
''' set as base64 PNG text; styling comes from the shared Defaults fields read when each button is
''' created. Once radio_Handlers wires a button, its mouse and check events come back into the
''' panel, which raises the Item* events and tracks selection through SelectedIndex and SelectedKey.
''' A left press starts the scroll timer and mouse moves pass offsets to MovePanel. On release,
''' recent KineSteps samples become a clamped velocity, and each timer tick passes that shrinking
''' velocity to MovePanel until it reaches zero. MovePanel, MakeButtonVisible, IsButtonVisible and
''' Build are empty or trivial here and are the points a derived panel overrides to place the
''' buttons.
''' </summary>
Public Class TabbedPanel
    Inherits UserControl


    'Const
    Public Class Defaults
        ''' <summary>
        ''' Shared, writable style values copied into each button by l_initialize, so changing one
        ''' later affects only buttons created afterwards; every button receives the same Font
        ''' object.
        ''' </summary>
        Public Shared InternalBorderSize As Integer = 0
        ''' <summary>
        ''' SetScrollButtonProp uses this colour for the normal, hover and pressed states alike.
        ''' </summary>
        Public Shared InternalBorderColor As Color = Color.DimGray

        Public Shared ButtonsPanelBackColor As Color = Color.White
        Public Shared ButtonWidth As Integer = 80
        Public Shared ButtonHeight As Integer = 20
        Public Shared ButtonsSpace As Integer = 6
        Public Shared ButtonsMouseDownBackColor As Color = Color.FromArgb(30, 30, 210)
        Public Shared ButtonsMouseOverBackColor As Color = Color.FromArgb(30, 30, 225)
        Public Shared ButtonsBorderColor As Color = Color.LightGray
        Public Shared ButtonsBorderSize As Integer = 1
        Public Shared ButtonsCheckedBackColor As Color = Color.FromArgb(30, 30, 210)
        Public Shared ButtonsBackColor As Color = Color.Silver
        Public Shared ButtonsForeColor As Color = Color.Black
        Public Shared ButtonsFont As New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)
        Public Shared ButtonsTextImageRelation As TextImageRelation = TextImageRelation.ImageAboveText
        Public Shared ButtonsImageAlign As ContentAlignment = ContentAlignment.TopCenter
        Public Shared ButtonsTextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    End Class

    ''' <summary>
    ''' A radio button drawn as a flat toggle and identified by Key. Owner is typed Object and
    ''' called late bound, so OnKeyChanged is resolved at run time and fails if the owner has no
    ''' such method.
    ''' </summary>
    Public Class Button
        Inherits RadioButton
        Implements ICloneable

        Protected m_key As String = ""
        Protected m_owner_barlist As Object = Nothing

        Public Sub New()
            MyBase.New()
            l_initialize("", "", "", True, True, "")
        End Sub

        Public Sub New(p_key As String, p_text As String)
            MyBase.New()
            l_initialize(p_key, p_text, "", True, True, "")
        End Sub

        Public Sub New(p_key As String, p_text As String, p_image_string As String)
            MyBase.New()
            l_initialize(p_key, p_text, p_image_string, True, True, "")
        End Sub

        Public Sub New(p_key As String, p_text As String, p_image_string As String, p_enabled As Boolean, p_visible As Boolean)
            MyBase.New()
            l_initialize(p_key, p_text, p_image_string, p_enabled, p_visible, "")
        End Sub

        Public Sub New(p_key As String, p_text As String, p_image_string As String, p_enabled As Boolean, p_visible As Boolean, p_bg_image_string As String)
            MyBase.New()
            l_initialize(p_key, p_text, p_image_string, p_enabled, p_visible, p_bg_image_string)
        End Sub

        ''' <summary>
        ''' The Image overloads pass empty strings to l_initialize, which leaves both images
        ''' Nothing, then assign the given Image objects directly without any PNG conversion.
        ''' </summary>
        Public Sub New(p_key As String, p_text As String, p_image As Image, p_enabled As Boolean, p_visible As Boolean)
            MyBase.New()
            l_initialize(p_key, p_text, "", p_enabled, p_visible, "")
            MyBase.Image = p_image
        End Sub

        Public Sub New(p_key As String, p_text As String, p_image As Image, p_enabled As Boolean, p_visible As Boolean, p_bg_image As Image)
            MyBase.New()
            l_initialize(p_key, p_text, "", p_enabled, p_visible, "")
            MyBase.Image = p_image
            MyBase.BackgroundImage = p_bg_image
        End Sub

        ''' <summary>
        ''' Runs inside every constructor before Owner can be set, so the Key assignment here never
        ''' notifies an owner. Button appearance with Flat style turns the radio into a toggle whose
        ''' CheckedBackColor marks the selection; TabStop False keeps the buttons out of keyboard
        ''' tab order.
        ''' </summary>
        Private Sub l_initialize(a As String, b As String, c As String, d As Boolean, e As Boolean, f As String)
            Me.Key = a
            Me.Text = b
            Me.Image = StringToImage(c)
            Me.Enabled = d
            Me.Visible = e
            Me.BackgroundImage = StringToImage(f)
            Me.AutoSize = False
            Me.Appearance = Windows.Forms.Appearance.Button
            Me.Font = Defaults.ButtonsFont
            Me.ForeColor = Defaults.ButtonsForeColor
            Me.FlatStyle = Windows.Forms.FlatStyle.Flat
            Me.FlatAppearance.MouseOverBackColor = Defaults.ButtonsMouseOverBackColor
            Me.FlatAppearance.MouseDownBackColor = Defaults.ButtonsMouseDownBackColor
            Me.FlatAppearance.BorderColor = Defaults.ButtonsBorderColor
            Me.FlatAppearance.BorderSize = Defaults.ButtonsBorderSize
            Me.FlatAppearance.CheckedBackColor = Defaults.ButtonsCheckedBackColor
            Me.BackColor = Defaults.ButtonsBackColor
            Me.TextImageRelation = Defaults.ButtonsTextImageRelation
            Me.ImageAlign = Defaults.ButtonsImageAlign
            Me.TextAlign = Defaults.ButtonsTextAlign
            Me.BackgroundImageLayout = ImageLayout.Zoom
            Me.TabStop = False
        End Sub

        ''' <summary>
        ''' Copies key, text, images, Enabled and Visible through the Image overload, passing the
        ''' same Image objects; Owner, Checked and event handlers are not copied.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Button(Me.Key, Me.Text, Me.Image, Me.Enabled, Me.Visible, Me.BackgroundImage)
        End Function

        ''' <summary>
        ''' Setting the key notifies the owner, when there is one; duplicate keys are not checked
        ''' here, only by ButtonCollection.Add.
        ''' </summary>
        Property Key() As String
            Get
                Return m_key
            End Get
            Set(ByVal value As String)
                m_key = value
                If m_owner_barlist IsNot Nothing Then m_owner_barlist.OnKeyChanged(Me)
            End Set
        End Property

        ''' <summary>
        ''' The getter re-encodes the current image as base64 PNG on every call, so the text can
        ''' differ from what was assigned. An empty, blank or undecodable value clears the image,
        ''' and the setter notifies the owner like Key does.
        ''' </summary>
        Property ImageString() As String
            Get
                If Me.Image IsNot Nothing Then
                    Return ImageToString(Me.Image)
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                Dim a As Image = StringToImage(value)
                Me.Image = a
                If m_owner_barlist IsNot Nothing Then Me.m_owner_barlist.OnKeyChanged(Me)
            End Set
        End Property

        ''' <summary>
        ''' Same behaviour as ImageString, applied to the background image, including the owner
        ''' notification.
        ''' </summary>
        Property BackGroundImageString() As String
            Get
                If Me.BackgroundImage IsNot Nothing Then
                    Return ImageToString(Me.BackgroundImage)
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                Dim a As Image = StringToImage(value)

                Me.BackgroundImage = a

                If m_owner_barlist IsNot Nothing Then Me.m_owner_barlist.OnKeyChanged(Me)
            End Set
        End Property

        Property Owner As Object
            Get
                Return m_owner_barlist
            End Get
            Set(ByVal value As Object)
                m_owner_barlist = value
            End Set
        End Property

        ''' <summary>
        ''' Encodes as PNG, then base64; Nothing, or any failure while saving, yields an empty
        ''' string instead of an exception.
        ''' </summary>
        Shared Function ImageToString(ByVal img As Drawing.Image) As String
            Dim a As String
            Try
                Select Case img Is Nothing
                    Case True : a = ""
                    Case Else
                        Dim image_stream As New System.IO.MemoryStream()
                        img.Save(image_stream, System.Drawing.Imaging.ImageFormat.Png)
                        Dim bytes() As Byte = image_stream.ToArray()
                        a = Convert.ToBase64String(bytes)
                End Select
            Catch ex As Exception
                a = String.Empty
            End Try
            Return a
        End Function


        ''' <summary>
        ''' Blank or whitespace text gives Nothing. A Nothing argument fails on Trim, and non-base64
        ''' or non-image text fails further on; each failure is caught and also gives Nothing.
        ''' </summary>
        Shared Function StringToImage(ByVal s As String) As Drawing.Image
            Try
                If (s.Trim() = "") Then
                    Return Nothing
                End If

                Dim bs() As Byte = Convert.FromBase64String(s)
                ' The stream stays open because an image read with Image.FromStream needs its
                ' stream for as long as the image lives.
                Dim ms As New System.IO.MemoryStream()
                ms.Write(bs, 0, bs.Length)
                ms.Position = 0
                Dim i As System.Drawing.Image = System.Drawing.Image.FromStream(ms)

                Return i
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Every lookup is a linear scan that returns the first match. Add and Remove are Shadows, so
    ''' they apply only when called through a ButtonCollection reference. The indexer setter, and
    ''' calls made through the base Collection type, skip the duplicate-key check.
    ''' </summary>
    Public Class ButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of TabbedPanel.Button)

        Public Function Find(p_key As String) As TabbedPanel.Button
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Me.Items(i).Key = p_key Then
                    Return Me.Items(i)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns -1 when no key matches, which Remove relies on to do nothing for unknown keys.
        ''' </summary>
        Public Function IndexOf(p_key As String) As Integer
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Me.Items(i).Key = p_key Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Public Shadows Sub Remove(p_key As String)
            Dim idx As Integer = IndexOf(p_key)
            If idx <> -1 Then Me.RemoveAt(idx)
        End Sub

        Public Function Exists(p_key As String) As Boolean
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Me.Items(i).Key = p_key Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' A button whose key is already present is silently dropped, so the first one added wins;
        ''' keys changed after adding are not rechecked.
        ''' </summary>
        Public Shadows Sub Add(p_item As TabbedPanel.Button)
            If Not Exists(p_item.Key) Then MyBase.Add(p_item)
        End Sub

        ''' <summary>
        ''' Goes through Add, so duplicates are skipped both against existing items and within
        ''' p_items: adding keys a, b, a to a collection holding b adds only a.
        ''' </summary>
        Public Sub AddRange(p_items As System.Collections.ObjectModel.Collection(Of TabbedPanel.Button))
            Dim e As TabbedPanel.Button
            For Each e In p_items
                Me.Add(e)
            Next
        End Sub
    End Class

    Private m_buttons As TabbedPanel.ButtonCollection = New TabbedPanel.ButtonCollection()
    ''' <summary>
    ''' Drives the momentum scroll. The timer runs from a left press until m_move_to_target finds
    ''' the momentum at zero.
    ''' </summary>
    Private WithEvents _timer_scroll As New Timer()


    ''' <summary>
    ''' Each Item* event passes the sender through DirectCast, so these handlers throw
    ''' InvalidCastException if wired to a radio button that is not a TabbedPanel.Button.
    ''' </summary>
    Public Event ItemMouseUp(p_button As TabbedPanel.Button, e As System.Windows.Forms.MouseEventArgs)
    Public Event ItemChanged(p_button As TabbedPanel.Button, e As System.EventArgs)
    Public Event ItemClick(p_button As TabbedPanel.Button, e As System.EventArgs)
    Public Event ItemMouseEnter(p_button As TabbedPanel.Button, e As System.EventArgs)
    Public Event ItemMouseLeave(p_button As TabbedPanel.Button, e As System.EventArgs)

    Public Property LabelNoButtonsText As String = ""
    ''' <summary>
    ''' Chooses whether drag offsets come from the X or the Y mouse coordinate.
    ''' </summary>
    Public Property IsHorizontal As Boolean = True

    <System.ComponentModel.Description("Returns the collection of items associated with this control.")> _
    Public ReadOnly Property Buttons() As TabbedPanel.ButtonCollection
        Get
            Return m_buttons
        End Get
    End Property


    ''' <summary>
    ''' The buttons' Checked states are the only record of the selection. The getter returns the key
    ''' of the first checked button, or an empty string when none is checked. The setter checks the
    ''' first button with that key and ignores unknown keys; unchecking the previous button is left
    ''' to RadioButton's grouping of siblings in the same parent.
    ''' </summary>
    Property SelectedKey() As String
        Get
            If Me.Buttons IsNot Nothing Then
                Dim btn As TabbedPanel.Button
                For Each btn In Me.Buttons
                    If btn.Checked Then
                        Return btn.Key
                    End If
                Next
                Return ""
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            If (Me.Buttons IsNot Nothing) Then
                Dim btn As TabbedPanel.Button
                For Each btn In Me.Buttons
                    If btn.Key = value Then
                        btn.Checked = True
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property


    Property SelectedIndex() As Integer
        Get
            If Me.Buttons IsNot Nothing Then
                Dim i As Integer
                For i = 0 To Buttons.Count - 1
                    If Me.Buttons(i).Checked Then
                        Return i
                    End If
                Next
                Return -1
            End If
            Return -1
        End Get
        Set(ByVal value As Integer)
            If (Me.Buttons IsNot Nothing) Then
                If Me.Buttons.Count > 0 Then
                    ' Out-of-range values are clamped rather than rejected: with 3 buttons, 5
                    ' becomes 2 and -1 becomes 0. With no buttons nothing happens, and the getter
                    ' keeps returning -1.
                    If value > Buttons.Count - 1 Then value = Buttons.Count - 1
                    If value < 0 Then value = 0
                    Me.Buttons(value).Checked = True
                End If
            End If
        End Set
    End Property


    Public Sub New()
        MyBase.New()
        l_setupControl()
    End Sub


    Public Sub MaxBar_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        With Me
            .TabStop = True
            ' The 0 converts to False, so the control itself is not selectable even though TabStop
            ' is set.
            .SetStyle(ControlStyles.Selectable, 0)
            Me._timer_scroll.Interval = 100
            Me._timer_scroll.Stop()
        End With
    End Sub

    ''' <summary>
    ''' Empty hook for derived panels.
    ''' </summary>
    Public Overridable Sub Build()
    End Sub

    ''' <summary>
    ''' Empties the collection only; any parent control and handlers of the removed buttons are left
    ''' as they were.
    ''' </summary>
    Public Sub RemoveButtons()
        If Buttons IsNot Nothing Then
            Buttons.Clear()
        End If
    End Sub

    Public Sub RemoveButton(p_key As String)
        If Buttons IsNot Nothing Then
            Buttons.Remove(p_key)
        End If

    End Sub

    ''' <summary>
    ''' The image goes through a base64 PNG round trip and Owner is carried over; the background
    ''' image, checked state, parent and handlers are not.
    ''' </summary>
    Private Function l_clone_button(p_button As TabbedPanel.Button) As TabbedPanel.Button
        Dim new_button As TabbedPanel.Button = New TabbedPanel.Button(p_button.Key, p_button.Text, p_button.ImageString, p_button.Enabled, p_button.Visible)
        new_button.Owner = p_button.Owner
        Return new_button
    End Function

    ''' <summary>
    ''' Writes fresh copies into both slots through the indexer, which skips the Add check; since
    ''' keys only trade places, they stay unique. Indexes outside 0 to Count-1 throw from the
    ''' collection, and the original Button objects leave it.
    ''' </summary>
    Public Sub SwapItems(pos1 As Integer, pos2 As Integer)
        Dim btn1 As TabbedPanel.Button = Buttons(pos1)
        Dim btn2 As TabbedPanel.Button = Buttons(pos2)
        Buttons(pos1) = l_clone_button(btn2)
        Buttons(pos2) = l_clone_button(btn1)
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on the button losing the check as well as on the one gaining it.
    ''' ItemChanged is raised only when some button is checked at that moment, with whichever button
    ''' changed as sender.
    ''' </summary>
    Public Sub radio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim idx As Integer = Me.SelectedIndex
        If Me._is_valid_index(idx) Then
            Me.MakeButtonVisible(idx)
            RaiseEvent ItemChanged(DirectCast(sender, TabbedPanel.Button), e)
        End If
    End Sub


    Public Sub radio_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Click follows MouseUp, which has just set m_delta. The selection is scrolled into view
        ' only when that release left no momentum, so a flick is not cut short by a jump.
        If m_delta = 0 Then Me.MakeButtonVisible(Me.SelectedIndex)
        RaiseEvent ItemClick(DirectCast(sender, TabbedPanel.Button), e)
    End Sub


    Public Sub radio_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ItemMouseEnter(DirectCast(sender, TabbedPanel.Button), e)
    End Sub

    Public Sub radio_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ItemMouseLeave(DirectCast(sender, TabbedPanel.Button), e)
    End Sub

    ''' <summary>
    ''' Adding first calls itself with False to detach, so wiring the same button twice never
    ''' doubles the handlers. Removing a delegate that was never attached does nothing, and any
    ''' exception during removal is swallowed.
    ''' </summary>
    Public Sub radio_Handlers(ByRef r As RadioButton, add_handler As Boolean)
        'add handlers to buttons
        If add_handler Then
            radio_Handlers(r, False)
            AddHandler r.MouseDown, AddressOf Me.radio_MouseDown
            AddHandler r.MouseMove, AddressOf Me.radio_MouseMove
            AddHandler r.MouseUp, AddressOf Me.radio_MouseUp

            AddHandler r.Click, AddressOf Me.radio_Click
            AddHandler r.CheckedChanged, AddressOf Me.radio_CheckedChanged

            AddHandler r.MouseEnter, AddressOf Me.radio_MouseEnter
            AddHandler r.MouseLeave, AddressOf Me.radio_MouseLeave
            Exit Sub
        End If

        Try
            With r
                RemoveHandler .MouseDown, AddressOf Me.radio_MouseDown
                RemoveHandler .MouseMove, AddressOf Me.radio_MouseMove
                RemoveHandler .MouseUp, AddressOf Me.radio_MouseUp

                RemoveHandler .Click, AddressOf Me.radio_Click
                RemoveHandler .CheckedChanged, AddressOf Me.radio_CheckedChanged

                RemoveHandler .MouseEnter, AddressOf Me.radio_MouseEnter
                RemoveHandler .MouseLeave, AddressOf Me.radio_MouseLeave
            End With
        Catch Ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Returns the first button with the key, or Nothing; same result as Buttons.Find.
    ''' </summary>
    Public Function FindItem(key As String) As TabbedPanel.Button
        For Each btn In Me.Buttons
            If btn.Key = key Then
                Return btn
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' True only for 0 to Count-1, so -1 from SelectedIndex fails, as does any index into an empty
    ''' collection.
    ''' </summary>
    Protected Function _is_valid_index(index As Integer) As Boolean
        If index < 0 Then Return False
        If index > Me.Buttons.Count - 1 Then Return False
        Return True
    End Function

    Public Sub SetScrollButtonProp(ByRef btn As System.Windows.Forms.Button)
        btn.BackColor = Defaults.InternalBorderColor
        btn.FlatAppearance.BorderColor = Defaults.InternalBorderColor
        btn.FlatAppearance.BorderSize = 0
        btn.FlatAppearance.MouseDownBackColor = Defaults.InternalBorderColor
        btn.FlatAppearance.MouseOverBackColor = Defaults.InternalBorderColor
    End Sub


    ''' <summary>
    ''' Control.Visible also reads False when a parent is hidden, so this count can be 0 while the
    ''' panel is not shown.
    ''' </summary>
    Function CountButtonsVisible() As Integer
        Dim n As Integer = 0
        Dim i As Integer
        For i = 0 To Buttons.Count - 1
            If Buttons(i).Visible Then
                n += 1
            End If
        Next
        Return n
    End Function


    ''' <summary>
    ''' Hook for derived panels to scroll a button into view. Callers can pass -1 when nothing is
    ''' selected, for example from SelectFirst on an empty collection.
    ''' </summary>
    Public Overridable Sub MakeButtonVisible(ByVal index As Integer)
    End Sub

    ''' <summary>
    ''' The base version reports every index as visible.
    ''' </summary>
    Public Overridable Function IsButtonVisible(ByVal index As Integer) As Boolean
        Return True
    End Function

    'Selects and makes visible fist visible button in panel
    Public Sub SelectFirstVisible()
        ' Picks the first button whose Visible is True; if none qualifies, the selection and
        ' scroll position stay unchanged.
        If m_buttons IsNot Nothing Then
            Dim i As Integer
            For i = 0 To Me.Buttons.Count - 1
                If Me.Buttons(i).Visible Then
                    Me.SelectedIndex = i
                    Me.MakeButtonVisible(Me.SelectedIndex)
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub SelectFirst()
        If m_buttons IsNot Nothing Then
            ' With no buttons, the setter does nothing and MakeButtonVisible receives -1;
            ' SelectLast behaves the same.
            Me.SelectedIndex = 0
            Me.MakeButtonVisible(Me.SelectedIndex)
        End If
    End Sub

    Public Sub SelectLast()
        If m_buttons IsNot Nothing Then
            Me.SelectedIndex = Me.Buttons.Count - 1
            Me.MakeButtonVisible(Me.SelectedIndex)
        End If
    End Sub

    Public Sub SelectNextToLast()
        If m_buttons IsNot Nothing Then
            ' Only with three or more buttons, for example index 3 of 5. With one or two buttons
            ' the selection stays, and that button is still scrolled into view.
            If Me.Buttons.Count > 2 Then
                Me.SelectedIndex = Me.Buttons.Count - 2
            End If
            Me.MakeButtonVisible(Me.SelectedIndex)
        End If
    End Sub

    'Next and Previous buttons
    Public Sub SelectNext()
        Dim index As Integer = Me.SelectedIndex
        index += 1
        ' Relies on the setter's clamp: at the last button the selection stays, and with nothing
        ' checked, -1 becomes 0 and the first button is selected.
        Me.SelectedIndex = index
        Me.MakeButtonVisible(Me.SelectedIndex)
    End Sub

    Public Sub SelectPrevious()
        Dim index As Integer = Me.SelectedIndex
        index -= 1
        ' With nothing selected, -1 becomes -2 and is clamped to 0, so the first button is chosen;
        ' at index 0 the selection stays.
        Me.SelectedIndex = index
        Me.MakeButtonVisible(Me.SelectedIndex)
    End Sub

    'Some information for controls
    Public Function IsFirstSelected() As Boolean
        Return (Me.SelectedIndex = 0)
    End Function

    Public Function IsLastSelected() As Boolean
        ' With no buttons both sides are -1, so this returns True; IsNextToLastSelected likewise
        ' returns True for one button with nothing selected.
        Return (Me.SelectedIndex = Me.Buttons.Count - 1)
    End Function

    Public Function IsNextToLastSelected() As Boolean
        Return (Me.SelectedIndex = Me.Buttons.Count - 2)
    End Function

    ''' <summary>
    ''' True from a left press on a button until its release; while set, mouse moves drag the panel
    ''' and timer ticks leave the momentum alone.
    ''' </summary>
    Public Property KineMoving As Boolean = False
    ''' <summary>
    ''' Signed momentum in pixels per tick, clamped to plus or minus 100 on release and moved 4
    ''' closer to zero on each tick.
    ''' </summary>
    Private m_delta As Integer = 0
    ''' <summary>
    ''' Direction of the current flick, True for positive momentum; a tick that finds m_delta's sign
    ''' disagreeing with it zeroes the momentum.
    ''' </summary>
    Private m_scroll_to_top As Boolean = True
    ''' <summary>
    ''' Position samples in drag order; the release uses the differences between the newest five.
    ''' </summary>
    Public Property KineSteps As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Press position in the pressed button's own coordinates, X or Y depending on IsHorizontal.
    ''' </summary>
    Private m_initial_point As Integer = 0


    Public Sub radio_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        'update initial point, delta, timer
        Select Case e.Button
            Case MouseButtons.Left
                If Me.IsHorizontal Then
                    m_initial_point = e.Location.X
                Else
                    Me.m_initial_point = e.Location.Y
                End If
                ' Resetting the momentum while KineMoving is set stops any flick that is still
                ' coasting.
                m_delta = 0
                Me.KineSteps.Clear()
                Me.KineMoving = True

                If Not Me._timer_scroll.Enabled Then
                    Me._timer_scroll.Start()
                End If
        End Select
    End Sub


    Public Sub radio_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Me.KineMoving Then
            If Me.IsHorizontal Then
                ' e.Location is relative to the sender button, so the offset is measured from the
                ' press point within that button.
                Me.MovePanel(e.Location.X - m_initial_point)
            Else
                Me.MovePanel(e.Location.Y - m_initial_point)
            End If
        End If
    End Sub


    Public Sub radio_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If Me.KineMoving Then
            Me.KineMoving = False

            ' Turns the newest samples into a release velocity. steps(0) stays 0, and steps(1) to
            ' steps(4) hold up to four differences, newest first; each is divided by its index
            ' plus one and the results are summed. Samples 0, 10, 30, 60 give 30/2 + 20/3 + 10/4 ≈
            ' 24.17, which CInt turns into 24. Fewer than two samples give 0.
            Dim N As Integer = 5
            Dim steps(N - 1) As Integer
            Dim n_elements As Integer = Me.KineSteps.Count - 1

            'Calculate last N elements in KineSteps
            Dim i As Integer
            For i = 1 To N - 1
                steps(i) = 0
                If n_elements > 0 Then
                    steps(i) = Me.KineSteps(n_elements) - Me.KineSteps(n_elements - 1)
                    n_elements -= 1
                End If
            Next

            Dim media As Double = 0
            For i = 0 To N - 1
                media += steps(i) / (i + 1)
            Next

            m_delta = CInt(media / 1)

            ' After clamping, the sign sets the direction, and zero counts as not toward the top.
            Dim max_delta As Integer = 100
            If m_delta > max_delta Then m_delta = max_delta
            If m_delta < 0 - max_delta Then m_delta = 0 - max_delta


            'Determine if needs a scroll
            If m_delta > 0 Then
                m_scroll_to_top = True
            Else
                m_scroll_to_top = False
            End If
        End If

        ' Raised on every mouse-up, for any mouse button, whether or not a drag was active.
        RaiseEvent ItemMouseUp(DirectCast(sender, TabbedPanel.Button), e)
    End Sub


    ''' <summary>
    ''' One momentum step per tick. Example: 24 moves 24, 20, 16, 12, 8, 4, then reaches 0 and the
    ''' timer stops. From 10 it moves 10, 6, 2; the next value, -2, disagrees with the direction
    ''' flag and is zeroed, so the panel never reverses.
    ''' </summary>
    Private Sub m_move_to_target()
        If Me.KineMoving Then Return


        If m_delta > 0 Then
            'Move to top
            If Not m_scroll_to_top Then
                m_delta = 0
            Else
                Me.MovePanel(m_delta)
                m_delta -= 4
            End If
        Else
            If m_delta < 0 Then
                'Move to bottom
                If Not m_scroll_to_top Then
                    Me.MovePanel(m_delta)
                    m_delta += 4
                Else
                    m_delta = 0
                End If
            Else
                'Stop scroll movement
                Me._timer_scroll.Stop()
            End If
        End If
    End Sub


    Public Overridable Sub timScroll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer_scroll.Tick
        Me.m_move_to_target()
    End Sub


    ''' <summary>
    ''' Receives a signed pixel offset both while dragging and while coasting; the base does
    ''' nothing, so a derived panel must move the buttons here.
    ''' </summary>
    Public Overridable Sub MovePanel(ByVal delta As Integer)
        'Optionally Redefinable method
    End Sub


    'Caution: Don't modify the following code with the Visual Studio designer!
    Private Sub l_setupControl()
        ' Skipped once a handle exists. From the constructor it runs before any handle is created,
        ' setting the name and a 240 by 23 size; ResumeLayout(False) avoids an immediate layout
        ' pass.
        If Me.IsHandleCreated Then Return
        Me.Name = "scrollpanel"
        Me.SuspendLayout()
        Me.Size = New System.Drawing.Size(240, 23)
        Me.ResumeLayout(False)
    End Sub

End Class
