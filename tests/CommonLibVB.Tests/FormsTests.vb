Public Class FormsTests
    <Fact>
    Public Sub Probe()
        Dim errs As New List(Of String)
        For Each t In New Type() {GetType(CommonLibVB.DialogBoxInfoLink), GetType(CommonLibVB.FormSelection), GetType(CommonLibVB.MemeDialogForm), GetType(CommonLibVB.TermForm), GetType(CommonLibVB.TextBrowseFile), GetType(CommonLibVB.ZedGraphParams), GetType(CommonLibVB.HorizontalTabbedPanel), GetType(CommonLibVB.VerticalTabbedPanel), GetType(CommonLibVB.AddressForm), GetType(CommonLibVB.DialogBoxMemory), GetType(CommonLibVB.EcuUpdateManagerForm), GetType(CommonLibVB.EditTextForm), GetType(CommonLibVB.RecentlyUsedForm), GetType(CommonLibVB.MaxTabbedPanelHoriz), GetType(CommonLibVB.MaxTabbedPanelVert), GetType(CommonLibVB.AnalogClock.Clock), GetType(CommonLibVB.PanelMap), GetType(CommonLibVB.CheckBoxPlus)}
            Try
                Activator.CreateInstance(t)
            Catch ex As Exception
                errs.Add(t.Name & ": " & If(ex.InnerException, ex).GetType().Name & " " & If(ex.InnerException, ex).Message)
            End Try
        Next
        Assert.True(errs.Count = 0, String.Join(vbLf, errs))
    End Sub
End Class
