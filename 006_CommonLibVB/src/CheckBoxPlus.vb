' A user control that pairs a check box (Toggle) with a help icon (HintImage) inside LayoutPanel,
' and forwards font, colour, text and size settings to those children. The check box's
' CheckedChanged and MouseDown are raised again with this control as sender. ShapeBtnImg sizes the
' icon from the measured text height, or hides it when HelpMessage is blank; it runs on Load and
' again whenever Font or HelpMessage changes. Clicking the icon raises HelpMouseClick and then
' opens a modal MaxLabelPlusHelp dialog next to the cursor.
Imports CommonLib

Public Class CheckBoxPlus

    Public Sub New() ' Consturctor
        InitializeComponent()
        ' This assignment goes through the AutoSize property declared below, so it turns on
        ' autosizing for LayoutPanel and Toggle.
        AutoSize = True
    End Sub

    ' Paint
    ' ======================================================================================
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Adjust Contol Size
        Size = LayoutPanel.Size
    End Sub

#Region "Property"
    Public Property Font As System.Drawing.Font
        Get
            Return LayoutPanel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            LayoutPanel.Font = value
            Toggle.Font = value
            ' A new font changes the measured line height, so the icon is rebuilt to match.
            ShapeBtnImg()
            Invalidate()
        End Set
    End Property
    Public Property ForeColor As System.Drawing.Color
        Get
            Return LayoutPanel.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            LayoutPanel.ForeColor = value
            Toggle.ForeColor = value
            Invalidate()
        End Set
    End Property
    Public Property BackColor As System.Drawing.Color
        Get
            Return LayoutPanel.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            LayoutPanel.BackColor = value
            Toggle.BackColor = value
            Invalidate()
        End Set
    End Property
    Public Property CheckAlign As System.Drawing.ContentAlignment
        Get
            Return Toggle.CheckAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
            Toggle.CheckAlign = value
            Invalidate()
        End Set
    End Property
    Public Property Checked As Boolean
        Get
            Return Toggle.Checked
        End Get
        Set(ByVal value As Boolean)
            ' There is no Invalidate here; Toggle repaints itself, and its CheckedChanged is
            ' passed on by the handler below.
            Toggle.Checked = value
        End Set
    End Property
    Public Property AutoSize As Boolean
        Get
            Return LayoutPanel.AutoSize
        End Get
        Set(ByVal value As Boolean)
            LayoutPanel.AutoSize = value
            Toggle.AutoSize = value
        End Set
    End Property
    Public Property Text As String
        Get
            Return Toggle.Text
        End Get
        Set(ByVal value As String)
            Toggle.Text = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' It starts empty so the icon stays hidden, and it must not be set to Nothing, because
    ''' ShapeBtnImg and the click handler call Trim on it.
    ''' </summary>
    Private _helpMessage As String = ""
    Public Property HelpMessage As String
        Get
            Return _helpMessage
        End Get
        Set(ByVal value As String)
            _helpMessage = value
            ' Update UI
            ShapeBtnImg()
            Invalidate()
        End Set
    End Property

#End Region
    ' Event
    ' ======================================================================================
#Region "Event Header"
    Public Event HelpMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
#End Region

#Region "Event Handler"

    ''' <summary>
    ''' The icon is first shaped once the child controls exist.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShapeBtnImg()
    End Sub

#Region "CheckBox"
    ''' <summary>
    ''' Passing Me as sender shows subscribers this control, not the inner check box.
    ''' </summary>
    Private Sub myCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Toggle.CheckedChanged
        ' CheckedChanged -> Toggle.CheckedChanged
        RaiseEvent CheckedChanged(Me, e)
    End Sub
    Private Sub myCheckBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Toggle.MouseDown
        ' MouseDown -> Toggle.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

#End Region

#Region "Button"
    Private Sub myButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HintImage.MouseClick
        ' Owner's HelpMouseClick Call
        RaiseEvent HelpMouseClick(Me, e)
        ' HelpMessage Test
        If Me.HelpMessage.Trim = "" Then Exit Sub
        Dim _arg = New MaxLabelPlus.HelpClickedEventArgs(Text, HelpMessage, e.Location)
        Dim _help = New MaxLabelPlusHelp(_arg)
        ' The icon position is shifted by the click point plus 6 px, so the dialog opens just
        ' below and right of the cursor. For example, a control at screen (300,400), icon at
        ' (120,2) and click at (5,7) give (431,415).
        Dim loc = Me.PointToScreen(HintImage.Location)
        loc.Offset(e.Location) : loc.Offset(New Point(6, 6))
        _help.Location = loc
        ' ShowDialog blocks until the dialog closes, and the form is then disposed here.
        _help.ShowDialog()
        _help.Dispose()
    End Sub

    Private Sub myButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HintImage.MouseEnter
        Me.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub
    Private Sub myButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HintImage.MouseLeave
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
#End Region

#End Region
    ' Custom
    ' ======================================================================================
    ' - 버튼의 이미지를 자동설정한다.
    Private Sub ShapeBtnImg()
        ' With no message, the icon is hidden and its width is 0 so it takes no room in the
        ' layout.
        If Me.HelpMessage.Trim = "" Then
            HintImage.BackgroundImage = Nothing
            HintImage.Visible = False
            HintImage.Width = 0
            Exit Sub
        End If
        ' Create Image
        Dim sz As SizeF
        Using g = Me.CreateGraphics()
            ' NoWrap keeps the measurement to a single line, so the height is one padded line of
            ' Text in Font.
            sz = GetStringSize(g, Me.Text, Me.Font, 100)
        End Using
        ' The icon is a square whose side is the padded line height. For example, 15.2 + 3 = 18.2
        ' becomes 18 px after CInt.
        HintImage.BackgroundImage = GetScaleBitmap(My.Resources.DocumentDelete.ToBitmap, CInt(sz.Height), CInt(sz.Height))
        HintImage.Visible = True
        HintImage.Width = CInt(sz.Height)
        ' The height matches Toggle so the icon spans the check box row.
        HintImage.Height = Toggle.Height
    End Sub
    Private Shared Function GetScaleBitmap(ByVal bt As Bitmap, ByVal w As Integer, _
        ByVal h As Integer) As Bitmap
        ' The source image is drawn stretched to fill the w by h bitmap.
        Dim newbt = New Bitmap(w, h)
        Dim gr = Graphics.FromImage(newbt)
        gr.DrawImage(bt, 0, 0, w, h)
        Return newbt
    End Function
    Private Shared Function GetStringSize(ByVal gr As Graphics, ByVal str As String, _
        ByVal fnt As System.Drawing.Font, ByVal maxwidth As Integer) As SizeF
        ' 특정문자열 크기 구하기
        Dim format = New StringFormat(StringFormat.GenericTypographic)
        ' Typographic format drops GDI+ padding, and MeasureTrailingSpaces counts trailing blanks
        ' in the width.
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoClip Or StringFormatFlags.NoWrap Or _
                             StringFormatFlags.MeasureTrailingSpaces
        format.Trimming = StringTrimming.None

        Dim sz = gr.MeasureString(str, fnt, maxwidth, format)
        ' A 3 px margin is added to each dimension, and callers use the padded height.
        sz.Width += 3
        sz.Height += 3
        Return sz
    End Function
End Class
