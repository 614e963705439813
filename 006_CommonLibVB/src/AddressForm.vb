''' <summary>
''' Collects a network address and port in a dialog, prefilled either from constructor arguments or
''' from saved settings. Ok writes both text values back to the settings and saves them before
''' closing with an OK result. Every close passes through FormClosing, which copies the texts into
''' the public fields and sets DialogResult from the stored result. The Enter and Escape keys call
''' the Ok and Cancel handlers directly.
''' </summary>
Public Class AddressForm

    Public CurrentAddress As String = ""
    Public CurrentPort As Integer = 0

    Public Sub New(ByVal p_address As String, ByVal p_port As Integer)
        Me.InitializeComponent()
        Me.textBoxAddress.Text = p_address
        Me.textBoxPort.Text = p_port
    End Sub

    Public Sub New()
        Me.InitializeComponent()
        Me.textBoxAddress.Text = SettingsProvider.Settings.AddressForm_Address
        Me.textBoxPort.Text = SettingsProvider.Settings.AddressForm_Port
    End Sub

    ''' <summary>
    ''' Starts as Cancel, and only the Ok handler sets it to OK, so closing with Cancel, Escape or
    ''' the window's close box yields Cancel.
    ''' </summary>
    Dim dr As System.Windows.Forms.DialogResult = DialogResult.Cancel

    Private Sub buttonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        SettingsProvider.Settings.AddressForm_Address = Me.textBoxAddress.Text
        SettingsProvider.Settings.AddressForm_Port = Me.textBoxPort.Text
        SettingsProvider.Settings.Save()

        Me.dr = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub AddressForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.CurrentAddress = Me.textBoxAddress.Text
        ' CInt runs on every close; if the port text is not a whole number it throws only when
        ' closing with Ok, and other close paths keep the previous CurrentPort.
        Try
            Me.CurrentPort = CInt(Me.textBoxPort.Text)
        Catch ex As Exception When Me.dr <> Windows.Forms.DialogResult.OK
        End Try

        ' Setting this during FormClosing is what a ShowDialog caller receives as its result.
        Me.DialogResult = dr
    End Sub

    Private Sub AddressForm_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter behaves exactly like Ok, including saving the settings.
                Me.buttonOk_Click(Nothing, New System.EventArgs())
            Case Keys.Escape
                Me.buttonCancel_Click(Nothing, New System.EventArgs())
        End Select
    End Sub

    Private Sub AddressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'focus needs to be in the textbox at startup
        Me.textBoxAddress.Focus()
    End Sub
End Class
