Namespace AnalogClock
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class Clock
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing Then
          If Not components Is Nothing Then
            HourHand.Dispose()
            Center.Dispose()
            MinuteHand.Dispose()
            SecondHand.Dispose()
            Symbols.Dispose()
            Matrix.Dispose()
            components.Dispose()
          End If
        End If
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub

    ' Container object for storing the components
    Private components As System.ComponentModel.IContainer

    '''	<summary>
    '''	Required method for Designer support - do not modify
    '''	the contents of this method with the code editor
    '''	</summary>
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
      Me.SuspendLayout()
      '
      'UpdateTimer
      '
      Me.UpdateTimer.Enabled = True
      Me.UpdateTimer.Interval = 1000
      '
      'Clock
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      Me.DoubleBuffered = True
      Me.Name = "Clock"
      Me.ResumeLayout(False)

    End Sub

    Private WithEvents UpdateTimer As System.Windows.Forms.Timer
  End Class
End Namespace
