Imports CommonLibVB
Imports Yogesh.ExcelXml

Public Class ChartTests
    <Fact>
    Public Sub ChartRecordsVariableAndRecorderWritesWorkbook()
        Dim tmp As String = NewDir()
        Using f As New Form
            Dim chart As New ZedGraphParams()
            f.Controls.Add(chart)
            chart.SetupObjects(tmp, tmp, "rec")
            chart.AddObject(New ZedGraphVar(0, "Speed", "km/h", 0, 200, 0, 200))
            chart.RecorderStart()
            Dim t0 As Date = Date.Now
            For i As Integer = 1 To 5
                chart.UpdateObject(0, "Speed", CStr(i * 10), False, t0.AddSeconds(i))
            Next
            chart.UpdateObject(0, "Unknown", "5", False, t0)

            Dim recorder As ZedGraphRecorder = Member(chart, "_recorder")
            ' Points of a step that could not be written are written with the next one.
            chart.ChangeRecorderTempFolder(Path.Combine(tmp, "gone", "sub"))
            recorder.RecorderUpdate(True)
            chart.ChangeRecorderTempFolder(tmp)
            recorder.RecorderUpdate(True)
            Dim xls As String = Path.Combine(tmp, "out.xls")
            Invoke(recorder, "SaveDataXLS", xls)

            Dim ws As Worksheet = ExcelXmlWorkbook.Import(xls)("Sheet1")
            Assert.Equal("Speed [km/h]", ws(0, 0).Value)
            Assert.Equal("Y", ws(1, 1).Value)
            Assert.Equal(New Double() {10, 20, 30, 40, 50}, Enumerable.Range(2, 5).Select(Function(r) CDbl(ws(1, r).Value)).ToArray())
            Assert.True(ws(0, 7).IsEmpty)

            chart.SaveOptions(Path.Combine(tmp, "opt.bin"))
            Dim other As New ZedGraphParams()
            other.LoadOptions(Path.Combine(tmp, "opt.bin"))
            Assert.Equal("Speed", other.GraphVars.Single().Name)
        End Using
    End Sub

    <Fact>
    Public Sub CurvePropertiesTakeComboColour()
        Using p As New ZedGraphFormProp(New ZedGraph.YAxis("y"), New ZedGraph.LineItem("c"), False, Point.Empty)
            p.Show()
            Dim combo As ColorPicker.gColorComboBox = Member(p, "CurveColorComboBox")
            combo.SelectedColor = Color.FromArgb(1, 2, 3)
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb(), p.YAxis().Scale.FontSpec.FontColor.ToArgb())
            combo.SelectedColor = Color.Red
            Assert.Equal(Color.Red.ToArgb(), p.YAxis().Scale.FontSpec.FontColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub ViewerPlotsWorkbookCurves()
        Dim wb As New ExcelXmlWorkbook()
        Dim ws As Worksheet = wb("ZedGraphData")
        ws(0, 0).Value = "Temp"
        ws(0, 1).Value = "Name:2.5"
        ws(0, 7).Value = "opt"
        ws(1, 7).Value = "Options:cap"
        ws(0, 8).Value = "Red"
        ws(1, 8).Value = "Red"
        For r As Integer = 0 To 3
            ws(0, 9 + r).Value = r
            ws(1, 9 + r).Value = r * r - 4
        Next
        ' A second curve group that holds no points yet.
        ws(7, 0).Value = "Idle"
        ws(7, 1).Value = "Name:1"
        ws(8, 7).Value = "Options:idle"
        Dim file As String = Path.Combine(NewDir(), "plot.xml")
        wb.Export(file)

        Using v As New ZedGraphViewer(file)
            Dim chart As ZedGraphParams = Member(v, "GraphControl")
            Assert.Equal("Temp", chart.GraphVars(0).Name)
            Dim curve As ZedGraph.CurveItem = CType(Member(chart, "GraphControl"), ZedGraph.ZedGraphControl).GraphPane.CurveList(0)
            Assert.Equal(4, curve.Points.Count)
            Assert.Equal(5.0, curve.Points(3).Y)
            ' The axis range is padded outward on both sides, below zero too.
            Assert.Equal(-5.5, CDbl(chart.GraphVars(0).PlotYaxisMin), 6)
            Assert.Equal(6.8, CDbl(chart.GraphVars(0).PlotYaxisMax), 6)
            Assert.Equal("Idle", chart.GraphVars(1).Name)
            Dim values As IList = Member(v, "_values_list")
            Assert.Equal(2.5, Member(values(0), "Scale"))
        End Using
    End Sub
End Class
