''' <summary>
''' Shows a small picture dialog, with an optional label, using one of three image-and-title
''' presets, and can close itself on a countdown. Both constructors go through SetMeme, which
''' initialises the components, picks the image and title, and stores whether the timer should
''' start. When the label text is empty, SetMeme hides the label and shrinks the form by 108 px. The
''' single-string constructor uses FLIPPING without the timer for non-empty text, and otherwise OK
''' with the timer and no label. The Load handler enables the timer only when requested. The tick
''' handler closes the form once timer_duration reaches zero, and Enter or Escape closes it at any
''' time.
''' </summary>
Public Class MemeDialogForm

    Private use_timer As Boolean = False
    Private timer_duration As Integer = 5
    Public Enum MemeType
        COOL = 0
        FLIPPING = 1
        OK = 2
    End Enum
    Private Sub SetMeme(type As MemeType, start_timer As Boolean, label_text As String)
        Me.InitializeComponent()
        Select Case type
            Case MemeType.COOL
                Me.MemePicture.Image = My.Resources.Pass
                Me.Text = ""
            Case MemeType.FLIPPING
                Me.MemePicture.Image = My.Resources.Folder
                Me.Text = "Подождите, думаю..."
            Case MemeType.OK
                Me.MemePicture.Image = My.Resources.Favorit
                Me.Text = "OK"
        End Select
        Me.use_timer = start_timer
        If label_text = "" Then
            Me.Height = Me.Height - 108
            Me.MemeLabel.Visible = False
        Else
            Me.MemeLabel.Text = label_text
        End If
    End Sub
    Public Sub New(ByVal label_text As String)
        'find out if to use timer and default meme
        If label_text = "" Then

        Else
            Call SetMeme(MemeType.FLIPPING, False, label_text)
            Return
        End If
        Call SetMeme(MemeType.OK, True, "")
    End Sub

    Public Sub New(ByVal meme_type As MemeType, ByVal start_timer As Boolean, Optional label_text As String = "")
        Call SetMeme(meme_type, start_timer, label_text)
    End Sub


    Private Sub _Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If use_timer Then Me.MemeTimer.Enabled = True
    End Sub

    Private Sub _KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                Me.Close()
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub MemeTimer_Tick(sender As System.Object, e As EventArgs) Handles MemeTimer.Tick
        ' Counts one-second ticks down from timer_duration, so with 5 the form closes on the sixth.
        Select Case Me.timer_duration
            Case 0
                Me.MemeTimer.Stop()
                Me.Close()
            Case Else
                Me.timer_duration -= 1
        End Select

    End Sub

End Class
