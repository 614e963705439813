Imports System.Drawing
Imports max_Comm.ROBO

''' <summary>The ROBO status tree shown by StatusTreeView.</summary>
Public Class StatusTreeTests

    <Fact>
    Public Sub StatusTreeShowsRoboStatusAndColoursErrors()
        Using t As New StatusTreeView()
            Dim rows = Function() t.Items.Cast(Of BrightIdeasSoftware.OLVListItem)().ToDictionary(Function(i) CType(i.RowObject, StatusTreeNode).Label)
            ' the listed sections are open, the others closed
            Assert.True(rows().ContainsKey("Position"))
            Assert.True(rows().ContainsKey("Err 1"))
            Assert.True(rows().ContainsKey("V-MAX"))
            Assert.False(rows().ContainsKey("Num.Pages"))
            ' an error update: rows under Error Codes turn red unless their value is the no-error text
            Dim errs As New Var.ErrorCodes()
            errs(1).Value = 255
            errs.UpdateTreeNode(CType(rows()(Var.ErrorCodes.ErrorCodesTitle).RowObject, StatusTreeNode))
            t.BuildList(True)
            Assert.Equal("0x000000FF", rows()("Err 2").SubItems(1).Text)
            Assert.Equal(Color.Red, rows()("Err 2").SubItems(0).ForeColor)
            Assert.Equal(Color.Black, rows()("Err 1").SubItems(0).ForeColor)
        End Using
    End Sub

End Class
