''' <summary>
''' Dialog for editing the start and end of a time axis, seeded from the constructor and closed with
''' OK only when the range is valid.
''' </summary>
Public Class ZedGraphFormTimeAxis

   Private Sub ButtonOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
      ' Equal values are rejected too; start must be strictly below end.
      If NumericUpDownMin.Value >= NumericUpDownMax.Value Then
            MsgBox("Start needs to be before End.", MsgBoxStyle.Critical, "Time Axis")
            Return
         End If
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   Private Sub ButtonCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelDialogButton.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

   Public Sub New(ByVal p_min As Decimal, ByVal p_max As Decimal)

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      NumericUpDownMin.Minimum = Decimal.MinValue
      NumericUpDownMax.Minimum = Decimal.MinValue
      NumericUpDownMin.Maximum = Decimal.MaxValue
      NumericUpDownMax.Maximum = Decimal.MaxValue
      ' The limits are widened to the full Decimal range first, so any passed value fits and
      ' setting Value cannot go out of range.
      NumericUpDownMin.Value = p_min
      NumericUpDownMax.Value = p_max
   End Sub
End Class
