' Lists serial ports that can actually be opened and presents them in a ComboBox,
' ToolStripComboBox or ToolStripDropDownButton, depending on which constructor is used. Each
' constructor stores the control in its typed field and in a late-bound Object, disables it and
' calls Refresh. Refresh picks the combo-box fill or the drop-down menu fill by checking the typed
' fields in that order. Both fills take their entries from PortNames, which probes names reported
' by the system by opening and closing them. SelectedPortName, SelectorEnabled and IsAutoSelected
' read and write whichever control was given; on the drop-down button, a shared routine keeps only
' the matching menu item checked.
Imports System.IO.Ports
Imports System.Windows.Forms

Public Class SerialPortNameSelector
    ''' <summary>
    ''' Holds whichever control was passed in, untyped, so Items, SelectedIndex and Enabled can be
    ''' used late-bound for both combo-box kinds; Nothing means the parameterless constructor was
    ''' used.
    ''' </summary>
    Private serialselector_ctrl_as_object

    Private switch_cmb As Windows.Forms.ComboBox
    Private switch_tscmb As Windows.Forms.ToolStripComboBox
    Private switch_splitbtn As Windows.Forms.ToolStripDropDownButton

    Private AUTO_SELECTED_TXT As String = "<COM Auto>"
    Private NO_PORTS_TXT As String = "<no ports>"
    Private show_auto_selected As Boolean = True
    ''' <summary>
    ''' Port numbers that failed to open; never cleared here, so on later PortNames calls in the
    ''' same instance such a number is skipped without another open attempt, though only in the
    ''' plain-number branch.
    ''' </summary>
    Private bad_port_list As New List(Of Integer)
    Private ANTOSELONDROPDOWN_TXT As String = "Auto Select Port: "
    Private selected_name_onsplititem As String = NO_PORTS_TXT

    ''' <summary>
    ''' Leaves every control field Nothing: Refresh does nothing, SelectedPortName returns "",
    ''' SelectorEnabled and IsAutoSelected return False, but PortNames still works.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByRef c As ComboBox)
        switch_cmb = c
        ToCommonSelector(c)
    End Sub

    Public Sub New(ByRef c As ToolStripComboBox)
        switch_tscmb = c
        ToCommonSelector(c)
    End Sub

    Public Sub New(ByRef c As ToolStripDropDownButton)
        switch_splitbtn = c
        ToCommonSelector(c)
    End Sub

    ''' <summary>
    ''' With p_show_auto False the menu has no auto entry, and the first port starts selected.
    ''' </summary>
    Public Sub New(ByRef c As ToolStripDropDownButton, ByVal p_show_auto As Boolean)
        switch_splitbtn = c
        show_auto_selected = p_show_auto
        ToCommonSelector(c)
    End Sub

    Private Sub ToCommonSelector(ByRef a As Object)
        serialselector_ctrl_as_object = a
        serialselector_ctrl_as_object.Enabled = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Probes COM plus the number a by opening the port and at once closing it. On success the
    ''' number is added to b once (a is converted to Integer). On any failure, such as a port held
    ''' by another program, the number is recorded in bad_port_list and False is returned.
    ''' </summary>
    Private Function AddUpPortNames(ByVal a As String, ByRef b As List(Of Integer)) As Boolean
        Try
            Dim sp As New SerialPort("COM" & a)
            With sp
                .Open()

                Dim was_open As Boolean = .IsOpen
                If (was_open) Then
                    .Close()

                    If (b.Contains(a)) Then
                    Else
                        b.Add(a)
                    End If
                End If

            End With
            Return True
        Catch ex As Exception
            bad_port_list.Add(a)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns "COMn" names for ports that opened, sorted by number rather than text. COM2 and
    ''' COM10 come out as COM2, COM10, where a string sort would give COM10, COM2. Names of other
    ''' forms that opened follow in the order the system lists them.
    ''' </summary>
    Public Function PortNames() As List(Of String)
        Dim result As New List(Of String)
        Dim num As New List(Of Integer)
        Dim other As New List(Of String)
        Dim pl() As String = SerialPort.GetPortNames
        For Each c In pl 'first add up all com numbers
            'add up only com numbers; sort them by value
            If (c.StartsWith("COM")) Then
                c = c.Replace("COM", "")
                ' Handles a trailing character: for "COM5a" the rest "5a" is not numeric, so the
                ' last character is dropped and "5" is probed; here bad_port_list is not consulted
                ' and the result is not used.
                If (IsNumeric(c) = False) Then
                    c = c.Substring(0, c.Length - 1)
                    If (IsNumeric(c)) Then
                        AddUpPortNames(c, num)
                    End If
                Else
                    If (bad_port_list.Contains(c)) Then
                    Else
                        If (AddUpPortNames(c, num)) Then
                        Else
                            ' When a seven-character number fails to open, only its first
                            ' character is kept and probed, e.g. "1234567" becomes "1".
                            If (c.Length = 7) Then
                                c = c(0)
                                AddUpPortNames(c, num)
                            End If
                        End If
                    End If
                End If
            Else
                ' Other systems name their ports otherwise (e.g. /dev/ttyUSB0): such a name is kept
                ' as it is when the port opens.
                Try
                    ' The Using block closes and disposes the port once it has opened; a name
                    ' whose port fails to open is left out.
                    Using sp As New SerialPort(c)
                        sp.Open()
                        other.Add(c)
                    End Using
                Catch ex As Exception
                End Try
            End If

        Next
        ' num is a List(Of Integer), so Sort orders by value; each number is then turned back into
        ' text with the COM prefix, e.g. 3 becomes "COM3".
        num.Sort()
        For i = 0 To num.Count - 1
            Dim d As String = num(i)
            d = "COM" & d
            result.Add(d)
        Next
        result.AddRange(other)

        Return result
    End Function

    Public Sub Refresh() 'fill new ports
        ' The typed fields decide the fill: both combo-box kinds share MyBase_SetList through the
        ' late-bound object, while the drop-down button has its own menu builder.
        If (Me.switch_cmb Is Nothing = False) Then
            MyBase_SetList()
        Else
            If (Me.switch_tscmb Is Nothing = False) Then
                MyBase_SetList()
            Else 'if running on split button
                If (Me.switch_splitbtn Is Nothing = False) Then
                    SplitButtonDropDwn_SetList()
                End If
            End If
        End If
    End Sub

    Private Sub MyBase_SetList()
        ' Clearing first means each Refresh rebuilds the list, and any previous selection is lost.
        serialselector_ctrl_as_object.Items.Clear()
        Dim ports As List(Of String) = Me.PortNames()
        If (ports.Count <> 0) Then
            If (Me.show_auto_selected = True) Then
                serialselector_ctrl_as_object.Items.Add(Me.AUTO_SELECTED_TXT)
            End If
            serialselector_ctrl_as_object.Items.AddRange(ports.ToArray)
            ' Index 0 is the auto entry when it is shown, otherwise the lowest-numbered port.
            serialselector_ctrl_as_object.SelectedIndex = 0
            serialselector_ctrl_as_object.Enabled = True
        Else
            ' With no openable ports the placeholder is the only item and the control is disabled;
            ' SelectorEnabled later keeps it disabled because the shown text equals this
            ' placeholder.
            serialselector_ctrl_as_object.Items.Add(Me.NO_PORTS_TXT)
            serialselector_ctrl_as_object.SelectedIndex = 0
            serialselector_ctrl_as_object.Enabled = False
        End If
    End Sub

    Private Sub SplitButtonDropDwn_SetList()
        Dim ports As List(Of String) = Me.PortNames()
        If (ports.Count <> 0) Then
            Dim mitem As Windows.Forms.ToolStripDropDownMenu
            mitem = New ToolStripDropDownMenu
            If (Me.show_auto_selected = True) Then
                Dim m As New Windows.Forms.ToolStripMenuItem(Me.AUTO_SELECTED_TXT, Nothing, New EventHandler(AddressOf switchsplitbtn_handler_click))
                m.Checked = True
                m.CheckOnClick = True
                m.ImageScaling = ToolStripItemImageScaling.None
                mitem.Items.Add(m)
            End If
            For i = 0 To (ports.Count - 1)
                Dim m As New Windows.Forms.ToolStripMenuItem(ports(i), Nothing, New EventHandler(AddressOf switchsplitbtn_handler_click))
                ' When the auto entry is shown it holds the check, so no port item starts checked;
                ' otherwise the first port does.
                If (Me.show_auto_selected = False) And (i = 0) Then
                    m.Checked = True
                Else
                    m.Checked = False
                End If
                m.CheckOnClick = True
                m.ImageScaling = ToolStripItemImageScaling.None
                mitem.Items.Add(m)
            Next
            Me.switch_splitbtn.DropDown = mitem
            Me.switch_splitbtn.Image = Nothing
            ' The button text and the stored selection are set to the same entry that was checked
            ' above.
            If (Me.show_auto_selected = True) Then
                Me.switch_splitbtn.Text = Me.ANTOSELONDROPDOWN_TXT & Me.AUTO_SELECTED_TXT
                Me.selected_name_onsplititem = Me.AUTO_SELECTED_TXT
            Else
                Me.switch_splitbtn.Text = Me.ANTOSELONDROPDOWN_TXT & ports(0)
                Me.selected_name_onsplititem = ports(0)
            End If
            Me.switch_splitbtn.Visible = True
            Me.switch_splitbtn.Enabled = True
        Else
            ' No menu is left to choose from; the stored name becomes the placeholder, so
            ' SelectorEnabled refuses to enable the button.
            Me.switch_splitbtn.DropDown = Nothing
            Me.switch_splitbtn.Image = Nothing
            Me.switch_splitbtn.Text = Me.NO_PORTS_TXT
            Me.switch_splitbtn.Visible = True
            Me.switch_splitbtn.Enabled = False
            Me.selected_name_onsplititem = Me.NO_PORTS_TXT
        End If

    End Sub

    Private Sub switchsplitbtn_handler_click(ByVal p_sender As Object, ByVal p_ev As System.EventArgs)
        Dim clicked As String = p_sender.ToString 'this name is a serial port name. remove ANTOSELONDROPDOWN_TXT from it and  make it a real port_name
        clicked = clicked.Replace(Me.ANTOSELONDROPDOWN_TXT, "")
        ' Shares the matching routine with the SelectedPortName setter, so clicks and selections
        ' made in code behave the same.
        Me.SetSplitbtn_SelectionSub(clicked)
    End Sub

    Private Sub SetSplitbtn_SelectionSub(ByVal p_portname As String)
        p_portname = p_portname.Trim

        If (p_portname <> "") Then
            Dim ddl As ToolStripDropDownMenu
            ddl = switch_splitbtn.DropDown
            Dim found As Boolean = False
            ' The first pass only confirms the name is a menu item; an unknown name such as
            ' "COM99" leaves the checks, the text and the stored name unchanged.
            For i = 0 To (ddl.Items.Count - 1)
                Dim item As ToolStripMenuItem
                item = ddl.Items.Item(i)
                If (ddl.Items.Item(i).Text = p_portname) Then
                    found = True
                End If
            Next
            If (found = True) Then
                Dim c As Integer = ddl.Items.Count - 1
                ' Then only matching items end up checked, overriding whatever CheckOnClick
                ' toggled on the clicked item.
                For i = 0 To c
                    Dim item As ToolStripMenuItem
                    item = ddl.Items.Item(i)
                    If (ddl.Items.Item(i).Text = p_portname) Then
                        item.Checked = True
                    Else
                        item.Checked = False
                    End If
                Next
                ' SelectedPortName returns this field for the button, so it must follow the
                ' checked item.
                Me.selected_name_onsplititem = p_portname
                Me.switch_splitbtn.Text = Me.ANTOSELONDROPDOWN_TXT & p_portname
            End If
        End If
    End Sub

    Public Property SelectedPortName() As String
        Get
            Dim result As String
            If (Me.serialselector_ctrl_as_object Is Nothing = False) Then
                If (Me.switch_cmb Is Nothing = False) Then
                    ' For combo boxes the displayed text is returned, which can be the auto or
                    ' no-ports placeholder rather than a port name.
                    result = Me.switch_cmb.Text
                Else
                    If (Me.switch_tscmb Is Nothing = False) Then
                        result = Me.switch_tscmb.Text
                    Else
                        If (Me.switch_splitbtn Is Nothing = False) Then
                            result = Me.selected_name_onsplititem
                        Else
                            result = ""
                        End If
                    End If
                End If
            Else
                result = ""
            End If
            Return result
        End Get
        Set(ByVal Value As String)
            ' Every branch swallows exceptions, so setting this property never raises.
            If (Me.serialselector_ctrl_as_object Is Nothing = False) Then
                If (Me.switch_cmb Is Nothing = False) Then
                    Try
                        Me.switch_cmb.SelectedItem = Value
                    Catch ex As Exception
                    End Try
                Else
                    If (Me.switch_tscmb Is Nothing = False) Then
                        Try
                            Me.switch_tscmb.SelectedItem = Value
                        Catch ex As Exception
                        End Try
                    Else
                        If (Me.switch_splitbtn Is Nothing = False) Then
                            Try
                                Me.SetSplitbtn_SelectionSub(Value)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Public Property SelectorEnabled() As Boolean
        Get
            Dim result As Boolean = False
            If Me.serialselector_ctrl_as_object Is Nothing = False Then
                result = CType(Me.serialselector_ctrl_as_object.Enabled, Boolean)
            End If
            Return result
        End Get
        Set(ByVal Value As Boolean)
            If (Me.serialselector_ctrl_as_object Is Nothing = False) Then
                ' Reads the current selection through SelectedPortName; when it is the no-ports
                ' placeholder, the control stays disabled regardless of Value.
                If (Me.SelectedPortName = Me.NO_PORTS_TXT) Then
                    Me.serialselector_ctrl_as_object.Enabled = False
                Else
                    Me.serialselector_ctrl_as_object.Enabled = Value
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsAutoSelected() As Boolean
        Get
            Dim result As Boolean = False
            If Me.serialselector_ctrl_as_object Is Nothing = False Then
                ' True only when the current selection is exactly the auto-entry text, on any of
                ' the three control kinds.
                result = (Me.SelectedPortName = Me.AUTO_SELECTED_TXT)
            End If
            Return result
        End Get
    End Property

End Class
