' Implements a serial terminal: it opens a chosen port at a chosen baud rate, sends text typed
' either as characters or as space-separated hex bytes, and echoes sent bytes in blue and received
' bytes in green as hex dump lines with a printable-character column. Received bytes build up in
' shared line buffers, which the receive handler flushes on each full line and the poll timer
' flushes after a quiet spell. Ten macros, kept one per line in a file, are edited through toolbar
' buttons and sent with Alt plus a digit. TermForm_Load creates the selectors and port object that
' every other method uses.
Imports System.IO
Imports System.Text
Imports System.ComponentModel

Public Class TermForm

#Region "Constructor"
    ''' <summary>
    ''' An empty port name or baud rate means "not given". TermForm_Load then keeps the selectors'
    ''' defaults and opens the port right away.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_port_name = ""
        m_baud_rate = ""
    End Sub
    ''' <summary>
    ''' With a port name given, TermForm_Load selects that port but leaves it closed until the
    ''' status label is double-clicked.
    ''' </summary>
    Public Sub New(ByVal p_port_name As String)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_port_name = p_port_name
        m_baud_rate = ""
    End Sub
    Public Sub New(ByVal p_port_name As String, ByVal p_baud_rate As String)
        ' This call is Required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_port_name = p_port_name
        m_baud_rate = p_baud_rate
    End Sub
#End Region

#Region "Variables"
    Const APP_TITLE As String = "Term v1.0"

#Region "Serial Port"
    Private m_port_selector As SerialPortNameSelector
    Private m_baud_selector As SerialBaudRateSelector

    Private m_serial_port As SerialPortEx
    Private m_port_name As String
    Private m_baud_rate As String
    ''' <summary>
    ''' Set only after a successful open. It decides what a status-label double-click does, and
    ''' SendChar and SendHex do nothing while it is False.
    ''' </summary>
    Private m_is_open As Boolean = False
#End Region

#Region "Sending Messages"
    Private m_macro_file As String = Application.StartupPath & "\ComboBoxItems.dat"
#End Region

#Region "Macros"
    Const MACRO_COUNT As Integer = 10
    Private m_macros(0 To MACRO_COUNT - 1) As String
#End Region

#Region "Tool Buttons"
    Const TOOL_BUTTON_PREFIX As String = "TOOL_BUTTON_"
    Private m_bytes_per_line As Integer = 32
    ''' <summary>
    ''' 32 * 3 + 4 + 32 = 132 characters: three per hex byte ("XX "), room for the leading line
    ''' break and the tab, and one printable character per byte.
    ''' </summary>
    Private m_line_capacity As Integer = m_bytes_per_line * 3 + 4 + m_bytes_per_line
#End Region

#Region "Echoing Receiving"
    Private m_rx_hex As New Text.StringBuilder(m_line_capacity)
    Private m_rx_chars As New Text.StringBuilder(m_bytes_per_line)
    Private m_rx_count As Integer = 0
    ''' <summary>
    ''' Refilled to m_idle_reset on every received byte and counted down by PollTimer_Tick. A
    ''' partial line is flushed only after that many ticks pass with no new bytes.
    ''' </summary>
    Private m_idle_ticks As Integer = 0
    Private m_idle_reset As Integer = 10
#End Region

#End Region

#Region "Methods :: Serial Port"
    ''' <summary>
    ''' Toggles the port: a double-click opens it when closed and closes it when open.
    ''' </summary>
    Private Sub ComStatusLabel_DoubleClick(ByVal p_sender As Object, ByVal p_e As EventArgs) Handles ComStatusLabel.DoubleClick

        If m_is_open Then
            ClosePort()
        Else
            OpenPort()
        End If
    End Sub
    Private Sub OpenPort()
        With m_serial_port
            ' The auto entry stands for the first port that opened.
            .PortName = If(m_port_selector.IsAutoSelected, m_port_selector.PortNames()(0), m_port_selector.SelectedPortName)
            ' The selected baud rate is held as a string and converted here, so it must be
            ' numeric.
            .BaudRate = CInt(m_baud_selector.SelectedBaudRate)
        End With

        ' Open runs before the selectors are disabled and swallows its errors, so if the port
        ' does not open, the selectors and m_is_open stay unchanged.
        m_serial_port.Open()
        If Not m_serial_port.IsOpen Then Return
        m_port_selector.SelectorEnabled = False
        m_baud_selector.SelectorEnabled = False

        ComStatusLabel.Text = "Open"
        ComStatusLabel.BackColor = Color.GreenYellow
        m_is_open = True

    End Sub
    Private Sub ClosePort()

        m_serial_port.Close()

        m_port_selector.SelectorEnabled = True
        m_baud_selector.SelectorEnabled = True

        ComStatusLabel.Text = "Close"
        ComStatusLabel.BackColor = Color.OrangeRed
        m_is_open = False

    End Sub
#End Region

#Region "Methods :: Sending Messages"
    ''' <summary>
    ''' Lines past the tenth are ignored, and missing lines become "". If the file cannot be read,
    ''' the method returns early and every entry stays Nothing. VB compares Nothing equal to "", so
    ''' such entries are shown with the empty image.
    ''' </summary>
    Private Sub LoadMacros()
        Dim l_text() As String
        Try
            l_text = IO.File.ReadAllLines(m_macro_file)
        Catch ex As Exception
            Return
        End Try

        For l_i As Integer = 0 To MACRO_COUNT - 1
            If l_i < l_text.Length Then
                m_macros(l_i) = l_text(l_i)
            Else
                m_macros(l_i) = ""
            End If

        Next
    End Sub
    ''' <summary>
    ''' Rewrites the whole file with all ten entries, so line n always belongs to macro n.
    ''' </summary>
    Private Sub SaveMacros()
        Try
            IO.File.WriteAllLines(m_macro_file, m_macros)
        Catch ex As Exception
            MsgBox("The macros could not be saved to " & m_macro_file & "." & vbNewLine _
                   & ex.Message, MsgBoxStyle.Exclamation, APP_TITLE)
        End Try
    End Sub
#End Region

#Region "Methods :: Macros"
    Private Sub CreateMacroButtons()
        TemplateButton.Visible = False
        For l_i As Integer = 0 To MACRO_COUNT - 1
            Dim l_tool_button As New ToolStripButton
            With l_tool_button
                .Visible = True
                ' MacroButton_Click reads the macro index back from the digits after this prefix.
                .Name = TOOL_BUTTON_PREFIX & l_i
                If m_macros(l_i) = "" Then
                    .Image = EmptyImages.Images.Item(l_i)
                Else
                    .Image = MessageImages.Images.Item(l_i)
                End If
                MainToolStrip.Items.Add(l_tool_button)
                AddHandler l_tool_button.Click, AddressOf MacroButton_Click
                Dim l_next_i As Integer
                ' The tooltip number is the digit key that sends this macro through Alt in
                ' TermForm_KeyDown: button 0 shows 1, button 8 shows 9, and button 9 shows 0.
                If l_i < MACRO_COUNT - 1 Then
                    l_next_i = l_i + 1
                Else
                    l_next_i = 0
                End If

                .AutoToolTip = True
                .ToolTipText = "bjymacro" & l_next_i

            End With
        Next
    End Sub
    Private Sub MacroButton_Click(ByVal p_sender As Object, ByVal p_e As EventArgs)

        Dim l_button As ToolStripButton = CType(p_sender, ToolStripButton)
        ' "TOOL_BUTTON_3" minus the prefix gives "3", which is index 3.
        Dim l_i As Integer = CInt(l_button.Name.Remove(0, TOOL_BUTTON_PREFIX.Length))

        Dim l_dialog As New TermFormHexMessage(m_macros(l_i))

        ' On cancel the macro, its image and the file are all left as they were.
        If l_dialog.ShowDialog() <> DialogResult.OK Then
            Return
        End If

        m_macros(l_i) = l_dialog.HexMessage

        If m_macros(l_i) = "" Then
            l_button.Image = EmptyImages.Images.Item(l_i)
        Else
            l_button.Image = MessageImages.Images.Item(l_i)
        End If

        SaveMacros()

    End Sub
#End Region

#Region "Methods :: Event Handlers"
    Private Sub TermForm_FormClosing(ByVal p_sender As Object, ByVal p_e As FormClosingEventArgs) Handles Me.FormClosing

        If m_is_open Then
            ClosePort()
        End If

    End Sub
    Private Sub TermForm_KeyDown(ByVal p_sender As Object, ByVal p_e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If p_e.Alt Then
            ' For the top-row digit keys, KeyValue equals the character code of '0' to '9'.
            Dim l_is_digit As Boolean = p_e.KeyValue >= AscW("0"c) And p_e.KeyValue <= AscW("9"c)
            Dim l_index As Integer
            If l_is_digit Then
                l_index = p_e.KeyValue - AscW("0"c)
                ' This maps keys to the keyboard order: Alt+1 gives index 0, Alt+9 gives index 8,
                ' and Alt+0 gives the last index, 9.
                If l_index = 0 Then
                    l_index = MACRO_COUNT - 1
                Else
                    l_index = l_index - 1
                End If
                ' The macro goes through the hex box, so it is parsed, echoed and added to the hex
                ' history like typed input.
                TxMsgHexComboBox.Text = m_macros(l_index)
                SendHex()
            End If
        End If
    End Sub
    Private Sub TermForm_Load(ByVal p_sender As Object, ByVal p_e As EventArgs) Handles Me.Load

        Me.Text = APP_TITLE

        m_port_selector = New SerialPortNameSelector(SerialPortNameButton, True)
        m_baud_selector = New SerialBaudRateSelector(BaudRateButton)

        ' The port selector reports itself disabled when it has no ports to offer, and the form
        ' closes before any port object is created.
        If m_port_selector.SelectorEnabled = False Then
            MsgBox("There are no serial port available." & vbNewLine _
                   & "Please connect a serial port and restart the application.", _
                   MsgBoxStyle.Information, APP_TITLE)
            Close()
            Return
        End If

        m_serial_port = New SerialPortEx(True)

        AddHandler m_serial_port.ByteCollectionReceived, AddressOf SerialPort_ByteCollectionReceived

        Dim l_open As Boolean = True

        If m_port_name <> "" Then
            m_port_selector.SelectedPortName = m_port_name
            l_open = False
        End If

        If m_baud_rate <> "" Then
            m_baud_selector.SelectedBaudRate = m_baud_rate
        End If

        If l_open Then
            OpenPort()
        Else
            ' Called even though the port was never opened, so the status label and selectors
            ' start in the closed state.
            ClosePort()
        End If

        MessageTextBox.Text = ""

        ' The receive buffer starts with a line break, as every line does, and AppendColoredText
        ' removes it when the box is still empty.
        m_rx_hex = New Text.StringBuilder(m_line_capacity)
        m_rx_hex.Append(vbNewLine)
        m_rx_chars = New Text.StringBuilder(m_bytes_per_line)
        Me.Show()
        TxMsgCharComboBox.Focus()

        LoadMacros()
        CreateMacroButtons()

    End Sub
#End Region

#Region "Methods :: Util"
    Private Sub EchoSent(ByVal p_bytes() As Byte)

        Dim sb As New Text.StringBuilder(m_line_capacity)
        sb.Append(vbNewLine)
        Dim sb_char As New Text.StringBuilder(m_bytes_per_line)

        Dim i As Integer = 0

        ' Each time a line reaches m_bytes_per_line bytes, FlushLine writes it and resets sb,
        ' sb_char and i through its ByRef parameters. The loop then carries on filling a fresh
        ' line.
        For Each l_b As Byte In p_bytes

            sb.Append(l_b.ToString("X2") & " ")
            sb_char.Append(ToPrintableChar(l_b))
            i += 1
            If (i >= m_bytes_per_line) Then
                FlushLine(sb, sb_char, i, Color.Blue)
            End If

        Next

        If (i > 0) Then
            FlushLine(sb, sb_char, i, Color.Blue)
        End If

    End Sub
    ''' <summary>
    ''' Pads the missing hex slots so the character column lines up. For example, with 5 bytes it
    ''' adds 27 blanks of three spaces each, then a tab and the characters. After writing the line
    ''' it replaces the caller's builders and zeroes the count, so the next line starts over.
    ''' </summary>
    Private Sub FlushLine(ByRef p_sb As Text.StringBuilder, ByRef p_sb_char As Text.StringBuilder, ByRef p_i As Integer, ByVal p_color As Color)

        For l_i As Integer = p_i To (m_bytes_per_line - 1)
            p_sb.Append("   ")
        Next l_i
        p_sb.Append(vbTab)
        p_sb.Append(p_sb_char.ToString)

        AppendColoredText(MessageTextBox, p_sb.ToString, p_color)

        p_sb = New Text.StringBuilder(m_line_capacity)
        p_sb.Append(vbNewLine)
        p_sb_char = New Text.StringBuilder(m_bytes_per_line)
        p_i = 0

    End Sub
    Private Function ToPrintableChar(ByVal p_b As Byte) As String
        ' Only printable ASCII, 32 to 126, is shown as itself, so control and high bytes cannot
        ' break the layout.
        If 32 <= p_b And p_b <= 126 Then
            Dim l_char As String = Chr(p_b)
            Return l_char
        Else
            Return "."
        End If
    End Function

    ''' <summary>
    ''' This handler and PollTimer_Tick both work on m_rx_hex, m_rx_chars and m_rx_count. A line
    ''' that is not full stays buffered until more bytes arrive or the timer flushes it.
    ''' </summary>
    Private Sub SerialPort_ByteCollectionReceived(ByVal p_bytes As List(Of Byte))

        For Each l_b As Byte In p_bytes
            m_rx_hex.Append(l_b.ToString("X2") & " ")
            m_rx_chars.Append(ToPrintableChar(l_b))
            m_rx_count += 1
            If (m_rx_count >= m_bytes_per_line) Then
                FlushLine(m_rx_hex, m_rx_chars, m_rx_count, Color.Green)
            End If
            m_idle_ticks = m_idle_reset
        Next

    End Sub
    Private Sub PollTimer_Tick(ByVal p_sender As Object, ByVal p_e As EventArgs) Handles PollTimer.Tick
        If m_idle_ticks > 0 Then
            m_idle_ticks -= 1
            Return
        End If
        If (m_rx_count > 0) Then
            FlushLine(m_rx_hex, m_rx_chars, m_rx_count, Color.Green)
        End If
    End Sub
    Private Delegate Sub AppendTextHandler(ByVal p_rtb As RichTextBox, ByVal p_s As String, ByVal p_color As Color)
    Private Sub AppendColoredText(ByVal p_rtb As RichTextBox, ByVal p_s As String, ByVal p_color As Color)
        ' When called from a thread other than the one that owns the box, the call is run again on
        ' the owning thread. That inner call also does the scrolling, which is why this branch
        ' returns.
        If p_rtb.InvokeRequired = True Then
            p_rtb.Invoke(New AppendTextHandler(AddressOf AppendColoredText), New Object() {p_rtb, p_s, p_color})
            Return
        Else
            Dim loc As Integer = p_rtb.TextLength
            If p_rtb.TextLength = 0 Then
                ' The first two characters are the vbNewLine that starts every line, so the box
                ' does not open with a blank line.
                p_s = p_s.Remove(0, 2)
            End If
            p_rtb.AppendText(p_s)
            ' Only the text just appended is colored. The caret then moves to the end so later
            ' appends do not inherit the selection.
            p_rtb.Select(loc, p_s.Length)
            p_rtb.SelectionColor = p_color
            p_rtb.SelectionStart = p_rtb.TextLength
            p_rtb.SelectionLength = 0
        End If

        p_rtb.ScrollToCaret()

    End Sub
#End Region

#Region "Sending Chars"
    Private Sub UpdateCharHistory()
        Dim l_text As String
        l_text = TxMsgCharComboBox.Text
        ' The new text goes to the top of the history. If an older copy exists, it is removed and
        ' the method returns without clearing the box, so the text stays there. Otherwise the box
        ' is cleared.
        TxMsgCharComboBox.Items.Insert(0, l_text)
        For i As Integer = 1 To TxMsgCharComboBox.Items.Count - 1
            If TxMsgCharComboBox.Items(i) = l_text Then
                TxMsgCharComboBox.Items.RemoveAt(i)
                Return
            End If
        Next
        TxMsgCharComboBox.Text = ""
    End Sub
    Private Sub SendChar()

        If m_is_open Then
            Dim s As String = TxMsgCharComboBox.Text
            ' Spaces and tabs are dropped, and each remaining character is sent as the low byte of
            ' its character code.
            s = s.Replace(" ", "")
            s = s.Replace(vbTab, "")
            Dim l As Integer = s.Length

            Dim send(0 To l - 1) As Byte

            For i As Integer = 0 To l - 1
                send(i) = CByte(Asc(s(i)))
            Next

            m_serial_port.Write(send, 0, l)

            EchoSent(send)

            UpdateCharHistory()
            TxMsgCharComboBox.Focus()

        End If

    End Sub
    Private Sub SendCharButton_Click(ByVal p_sender As Object, ByVal p_e As EventArgs) Handles SendCharButton.Click
        SendChar()
    End Sub
    Private Sub TxMsgCharComboBox_KeyDown(ByVal p_sender As Object, ByVal p_e As System.Windows.Forms.KeyEventArgs) Handles TxMsgCharComboBox.KeyDown
        If p_e.KeyCode = Keys.Enter Then
            SendChar()
        End If

    End Sub
#End Region

#Region "Sending Hex"

    Private Sub UpdateHexHistory()
        Dim l_text As String
        l_text = TxMsgHexComboBox.Text
        TxMsgHexComboBox.Items.Insert(0, l_text)
        For i As Integer = 1 To TxMsgHexComboBox.Items.Count - 1
            If TxMsgHexComboBox.Items(i) = l_text Then
                TxMsgHexComboBox.Items.RemoveAt(i)
                Return
            End If
        Next
        TxMsgHexComboBox.Text = ""
    End Sub
    Private Sub SendHex()
        If m_is_open Then
            ' Each token is read as a base-16 byte: "0A ff 7" sends 0A, FF and 07. A token that is
            ' not hex, or is above FF such as "100", stops the whole send before anything is
            ' written.
            Dim s() As String = TxMsgHexComboBox.Text.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            Dim send(0 To s.Length - 1) As Byte
            Dim i As Integer = 0
            For Each l_s As String In s
                Dim x As Byte = 0
                Try
                    x = Convert.ToByte(l_s, 16)
                Catch ex As Exception
                    MsgBox("Invalid char: " & l_s,
                           MsgBoxStyle.Information, APP_TITLE)
                    Return
                End Try
                send(i) = x
                i += 1
            Next l_s
            m_serial_port.Write(send, 0, s.Length)
            EchoSent(send)

            UpdateHexHistory()
            TxMsgHexComboBox.Focus()
        End If

    End Sub
    Private Sub SendHexButton_Click(ByVal p_sender As Object, ByVal p_e As EventArgs) Handles SendHexButton.Click

        SendHex()

    End Sub
    Private Sub TxMsgHexComboBox_KeyDown(ByVal p_sender As Object, ByVal p_e As System.Windows.Forms.KeyEventArgs) Handles TxMsgHexComboBox.KeyDown

        If p_e.KeyCode = Keys.Enter Then
            SendHex()
        End If

    End Sub
#End Region

End Class
