' Turns a ToolStripDropDownButton into a single-choice list of baud rates. The constructor stores
' the button twice: once in the typed field, and once as a late-bound Object used for Enabled. It
' then disables the button and calls Refresh, which builds a fresh drop-down menu, checks the
' first rate and shows it in the button text. Menu clicks and writes to SelectedBaudRate both go
' through one selection routine, which checks only the matching item and records its text for
' SelectedBaudRate to read back. SelectorEnabled passes Enabled through to the button, but forces
' it off while the stored selection equals the placeholder text.
Imports System.Windows.Forms

Public Class SerialBaudRateSelector
    ''' <summary>
    ''' Holds the same button as switch_splitbtn, typed as Object so Enabled is set and read
    ''' late-bound; the properties treat Nothing here as no control attached.
    ''' </summary>
    Private tmrAutoRefresh As Object
    Private switch_splitbtn As Windows.Forms.ToolStripDropDownButton

    'multiple baud rate selection in a drop down button
    Private SELECT_DEFAULT_BAUD_TXT As String = "<Select Default Baud Rate>"

    Private BR_TXT As String = "Default Baud Rate: "
    ''' <summary>
    ''' Starts as the placeholder, but Refresh, run by the constructor, replaces it with the first
    ''' listed rate, so after construction it holds "2400" until another item is chosen.
    ''' </summary>
    Private selected_baud_onsplititem As String = SELECT_DEFAULT_BAUD_TXT

    Public Sub New(ByRef c As ToolStripDropDownButton)
        switch_splitbtn = c
        ToCommonSelector(c)
    End Sub

    Private Sub ToCommonSelector(ByRef a As Object)
        tmrAutoRefresh = a
        ' Kept disabled until the list is built; SplitButtonDropDwn_Baudrate_SetList enables it
        ' again at its end.
        tmrAutoRefresh.Enabled = False
        Me.Refresh()
    End Sub

    Public Sub Refresh()
        ''        refresh for the split button

        SplitButtonDropDwn_Baudrate_SetList()

    End Sub

    Private Sub SplitButtonDropDwn_Baudrate_SetList()
        Dim baudrates As List(Of String) = New List(Of String)
        With baudrates
            .Add("2400")
            .Add("4800")
            .Add("9600")
            .Add("19200")
            .Add("38400")
            .Add("115200")
            .Add("BAUD_RATE_7")
            .Add("BAUD_RATE_8")
            .Add("BAUD_RATE_9")
        End With
        ' A new menu replaces the old one on every Refresh, so the check restarts at the first
        ' entry and any earlier choice is dropped.
        Dim mitem As New ToolStripDropDownMenu
        With baudrates
            For i = 0 To (.Count - 1)
                Dim br As String = baudrates(i)
                Dim m As New Windows.Forms.ToolStripMenuItem(br, Nothing, New EventHandler(AddressOf switchbaudrate_handler_click))
                ' Only index 0 starts checked, matching the button text and stored value set after
                ' the loop.
                If (i = 0) Then
                    m.Checked = True
                Else
                    m.Checked = False
                End If
                m.CheckOnClick = True
                m.ImageScaling = ToolStripItemImageScaling.None
                mitem.Items.Add(m)
            Next
        End With
        Me.switch_splitbtn.DropDown = mitem
        Me.switch_splitbtn.Image = Nothing
        Me.switch_splitbtn.Text = Me.BR_TXT & baudrates(0)

        Me.selected_baud_onsplititem = baudrates(0)

        Me.switch_splitbtn.Visible = True

        Me.switch_splitbtn.Enabled = True

    End Sub

    Private Sub switchbaudrate_handler_click(ByVal p_sender As Object, ByVal p_ev As System.EventArgs)
        ' ToString of the clicked ToolStripMenuItem gives its text; the prefix is removed in case
        ' it is present, and the rest is matched against the item texts.
        Dim clicked As String = p_sender.ToString
        clicked = clicked.Replace(Me.BR_TXT, "")
        Me.SetSplitbtn_SelectionBaudrate_Sub(clicked)
    End Sub

    Private Sub SetSplitbtn_SelectionBaudrate_Sub(ByVal p_baud As String)
        p_baud = p_baud.Trim

        ' A blank or whitespace-only value is ignored.
        If (p_baud <> "") Then
            Dim ddl As ToolStripDropDownMenu
            ddl = switch_splitbtn.DropDown
            Dim found As Boolean = False
            ' The first pass only checks that the value is in the list, so a value such as "57600"
            ' that has no item leaves the checks, the text and the stored selection unchanged.
            For i = 0 To (ddl.Items.Count - 1)
                Dim item As ToolStripMenuItem
                item = ddl.Items.Item(i)
                If (ddl.Items.Item(i).Text = p_baud) Then
                    found = True
                End If
            Next
            If (found = True) Then
                ' Unchecks every other item, so one click leaves only the chosen rate checked,
                ' whatever CheckOnClick toggled.
                Dim c As Integer = ddl.Items.Count - 1
                For i = 0 To c
                    Dim item As ToolStripMenuItem
                    item = ddl.Items.Item(i)
                    If (ddl.Items.Item(i).Text = p_baud) Then
                        item.Checked = True
                    Else
                        item.Checked = False
                    End If
                Next
                Me.selected_baud_onsplititem = p_baud
                Me.switch_splitbtn.Text = Me.BR_TXT & p_baud
            End If
        End If

    End Sub

    Public Property SelectedBaudRate() As String
        Get
            Dim result As String

            If (Me.tmrAutoRefresh Is Nothing = False) Then
                If (Me.switch_splitbtn Is Nothing = False) Then
                    result = Me.selected_baud_onsplititem
                Else
                    result = ""
                End If

            Else
                result = ""
            End If

            Return result
        End Get
        Set(ByVal Value As String)

            If (Me.tmrAutoRefresh Is Nothing = False) Then
                If (Me.switch_splitbtn Is Nothing = False) Then
                    ' Exceptions from the selection routine are swallowed, so setting this
                    ' property never raises.
                    Try
                        Me.SetSplitbtn_SelectionBaudrate_Sub(Value)
                    Catch ex As Exception

                    End Try
                End If
            End If

        End Set
    End Property

    Public Property SelectorEnabled() As Boolean
        Get
            Dim result As Boolean = False
            If Me.tmrAutoRefresh Is Nothing = False Then
                result = CType(Me.tmrAutoRefresh.Enabled, Boolean)
            End If
            Return result
        End Get
        Set(ByVal Value As Boolean)
            If (Me.tmrAutoRefresh Is Nothing = False) Then

                ' While the stored selection is still the placeholder, the button is kept disabled
                ' whatever Value asks for.
                If (Me.SelectedBaudRate = Me.SELECT_DEFAULT_BAUD_TXT) Then
                    Me.tmrAutoRefresh.Enabled = False
                Else
                    Me.tmrAutoRefresh.Enabled = Value
                End If
            End If
        End Set
    End Property

End Class
