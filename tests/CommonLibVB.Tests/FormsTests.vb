Imports CommonLibVB

Public Class FormsTests
    Private Shared Function Find(Of T As Control)(ByVal c As Control, ByVal name As String) As T
        Return CType(c.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub SmallDialogsReportTheChoice()
        Using f As New AddressForm("127.0.0.1", 5000)
            f.Show()
            Find(Of Button)(f, "btnOk").PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            Assert.Equal(5000, f.CurrentPort)
        End Using
        Using f As New AddressForm("127.0.0.1", 5000)
            Find(Of TextBox)(f, "textBoxPort").Text = ""
            Invoke(f, "AddressForm_FormClosing", f, New FormClosingEventArgs(CloseReason.UserClosing, False))
            Assert.Equal(DialogResult.Cancel, f.DialogResult)
        End Using
        Using d As New DialogBoxMemory("Overwrite?")
            d.Show()
            Find(Of Button)(d, "YesToAll_Button").PerformClick()
            Assert.Equal(DialogBoxMemory.Result.YesToAll, d.DialogResult)
        End Using
        ' The OK picture closes by itself, but only after some seconds.
        Using m As New MemeDialogForm("")
            m.Show()
            Dim t0 As Date = Date.Now
            While Date.Now < t0.AddSeconds(1.5)
                Application.DoEvents()
            End While
            Assert.True(m.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PanelMapShadesTilesByValueAndReloads()
        Dim file As String = Path.Combine(NewDir(), "map.bin")
        Using f As New Form With {.Size = New Size(400, 300)}
            Dim map As New PanelMap() With {.Dock = DockStyle.Fill}
            f.Controls.Add(map)
            map.AddItem("low", 10)
            map.AddItem("high", 100)
            Dim n As Integer = map.Items.Count
            Dim colors = map.Controls.Cast(Of Control)().Select(Function(c) c.BackColor.ToArgb()).Distinct().ToArray()
            Assert.True(colors.Length > 1)
            Assert.DoesNotContain(Color.White.ToArgb(), colors)
            Dim err As String = Nothing
            Assert.True(map.Save(file, err))
            map.RemoveItem(0)
            Assert.True(map.Load(file, err))
            Assert.Equal(n, map.Items.Count)
            Assert.False(map.Load(file & ".none", err))
        End Using
        ' Values below one and a zero value each get a tile inside the panel.
        Using f As New Form With {.Size = New Size(400, 300)}
            Dim map As New PanelMap()
            f.Controls.Add(map)
            map.RemoveItem(0)
            map.AddItem("a", 1.4)
            map.AddItem("b", 1.4)
            Assert.All(map.Controls.Cast(Of Control)(), Sub(c) Assert.True(c.Right <= map.Width + 2 AndAlso c.Bottom <= map.Height + 2))
            map.AddItem("none", 0)
            Assert.Equal(3, map.Controls.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TerminalDumpsSentAndReceivedBytes()
        Using t As New TermForm()
            Dim box As RichTextBox = Member(t, "MessageTextBox")
            Invoke(t, "EchoSent", New Byte() {&H41, 0, &H7E})
            Dim rx As New List(Of Byte)(Enumerable.Range(0, 33).Select(Function(i) CByte(&H30 + i)))
            Invoke(t, "SerialPort_ByteCollectionReceived", rx)
            For i As Integer = 0 To 10
                Invoke(t, "PollTimer_Tick", t, EventArgs.Empty)
            Next
            ' Without Load (which needs a serial port) the first received line has no leading newline.
            Assert.StartsWith("41 00 7E ", box.Text)
            Assert.Contains(vbTab & "A.~", box.Text)
            Assert.Contains("4F " & vbTab & "0123456789:;<=>?@ABCDEFGHIJKLMNO", box.Text)
            Assert.StartsWith("50 ", box.Lines.Last())
            Assert.EndsWith(vbTab & "P", box.Lines.Last())
            box.Select(0, 2)
            Assert.Equal(Color.Blue, box.SelectionColor)
        End Using
    End Sub

    <Fact>
    Public Sub SerialPortsThatCannotOpenAreSkipped()
        ' Mono opens no pseudo-terminal as a serial port (the DTR ioctl fails) and never raises
        ' DataReceived, so on this machine only the paths that skip a port can be shown.
        Dim names As List(Of String) = New SerialPortNameSelector().PortNames()
        Assert.All(names, Sub(n)
                              Using p As New IO.Ports.SerialPort(n)
                                  p.Open()
                              End Using
                          End Sub)
        Using sp As New SerialPortEx(False)
            sp.PortName = Path.Combine(NewDir(), "none")
            sp.Open()
            Assert.False(sp.IsOpen)
            sp.Close()
        End Using
    End Sub
End Class
