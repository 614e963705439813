''' <summary>
''' A form that reads curves from the "ZedGraphData" sheet of an Excel XML workbook and plots them
''' on GraphControl. The constructor hides the control's delete and recorder buttons, then calls
''' LoadData. LoadData reads the header rows, drops columns whose colour cell is empty, and builds
''' one CurveData per seven-column group in _values_list. It then reads each curve's points and
''' registers one ZedGraphVar per curve with a padded Y range, calls SetupObjects, and pushes each
''' curve's point list in that order. A user close only hides the form; CloseExt is the way to
''' really close it.
''' </summary>
Public Class ZedGraphViewer
    ''' <summary>
    ''' Read only by GetControlFolder, which returns a folder under the system temp path when this
    ''' is True and an empty string otherwise.
    ''' </summary>
    Dim show_delete_enabled As Boolean = False
    ''' <summary>
    ''' Stays False until CloseExt sets it; while False, FormClosing cancels the close and hides the
    ''' form.
    ''' </summary>
    Dim is_need_close As Boolean = False

    Private Function IsTemporaryFolder() As Boolean
        Try
            ' Writes a probe file into the temp path; any exception during the write makes the
            ' function return False.
            System.IO.File.WriteAllText(System.IO.Path.GetTempPath & "\check_tmp.txt", "check")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Function GetControlFolder() As String
        If show_delete_enabled Then
            Return System.IO.Path.GetTempPath & "NetworkOperateFolder"
        End If
        Return ""
    End Function

	Public Sub New(ByVal file_name As String)
		' This call is required by the Windows Form Designer.
		Me.InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.GraphControl.HideDeleteButtons()
		Me.GraphControl.HideRecorderButtons()

		' LoadData runs inside the constructor, so a workbook that cannot be read still yields a
		' form, just with no curves.
		Me.LoadData(file_name)
	End Sub

    Private Sub LoadData(ByVal a_file_name As String)

        Dim wb_prev As Yogesh.ExcelXml.ExcelXmlWorkbook = Yogesh.ExcelXml.ExcelXmlWorkbook.Import(a_file_name)

        Dim wb As Yogesh.ExcelXml.ExcelXmlWorkbook = wb_prev

        ' A Nothing workbook shows a message box and returns before _values_list or the graph is
        ' touched.
        If wb Is Nothing Then
            MsgBox("Ошибка при открытие книги", MsgBoxStyle.Information, "")
            Exit Sub
        End If

        ' Rows 0, 1, 7 and 8 of this sheet hold group numbers, captions, options and colours.
        Dim ws As Yogesh.ExcelXml.Worksheet = CType(wb("ZedGraphData"), Yogesh.ExcelXml.Worksheet)

        Me._values_list.Clear()

        With ws
            Dim r_graph_num As Yogesh.ExcelXml.Row = CType(.Item(0), Yogesh.ExcelXml.Row)
            Dim r_curve_caption As Yogesh.ExcelXml.Row = CType(.Item(1), Yogesh.ExcelXml.Row)
            Dim r_options As Yogesh.ExcelXml.Row = CType(.Item(7), Yogesh.ExcelXml.Row)
            Dim r_colors As Yogesh.ExcelXml.Row = CType(.Item(8), Yogesh.ExcelXml.Row)

            Dim i As Integer = 0
            Dim icm As Integer = 0

            ' Удаляем ячейки с пустыми цветами
            While Not r_options.Item(i).IsEmpty
                i += 1
            End While
            ' icm is the index of the last non-empty options cell, e.g. options in columns 0 to 13
            ' stop i at 14 and give 13; with none it is -1 and nothing is plotted.
            icm = i - 1
            If icm < 0 Then Exit Sub
            ' Going right to left keeps the indices still to be checked valid, since deleting
            ' column i shifts only the columns after it.
            For i = icm To 0 Step -1
                If r_colors.Item(i).IsEmpty Then .DeleteColumn(i)
            Next

            Dim s As String = ""
            i = 0

            ' Загружаем заголовки
            While Not r_graph_num.Item(i).IsEmpty
                Dim new_value As CurveData = New CurveData
                s = CType(r_graph_num.Item(i).Value, String)

                new_value.Name = s

                s = CType(r_curve_caption.Item(i).Value, String)
                ' The five-character "Name:" prefix is removed and the remainder is parsed into
                ' Scale.
                If s.StartsWith("Name:") Then
                    s = s.Remove(0, 5)
                Else
                    s = "check"
                End If

                new_value.Scale = Utils.String2Double(s)

                ' Options text comes from the column after the group's first one; its
                ' eight-character "Options:" prefix is removed and trailing copies of one fixed
                ' character are trimmed, otherwise Caption is empty.
                s = CType(r_options.Item(i + 1).Value, String)
                If s.StartsWith("Options:") Then
                    s = s.Remove(0, 8)
                    s = s.TrimEnd(New [Char]() {ChrW(99)})
                Else
                    s = ""
                End If

                new_value.Caption = s

                Me._values_list.Add(new_value)

                i += 7
            End While

            Dim max_x As Double = 0

            For i = 0 To Me._values_list.Count - 1
                Dim cc As Integer = 9
                ' X is read from the group's first column and Y from the next, starting at row 9,
                ' below the colours row, and stopping at the first empty X cell.
                While Not .Item(i * 7, cc).IsEmpty
                    Dim v1 As Double = Utils.String2Double(CType(.Item(i * 7, cc).Value, String))
                    Dim v2 As Double = Utils.String2Double(CType(.Item(i * 7 + 1, cc).Value, String))
                    Me._values_list(i).Xs.Add(v1)
                    Me._values_list(i).Ys.Add(v2)
                    If max_x < v1 Then max_x = v1
                    cc += 1
                End While
            Next

            Me.ConfigureGraph()

            For i = 0 To Me._values_list.Count - 1
                Dim v As CurveData = Me._values_list(i)
                ' Despite their names, xmin and ymin hold the lower and upper bounds of the
                ' curve's Y values.
                Dim xmin As Double = v.MinY()
                ' The range is padded outward by 30% plus 0.3, so MinY 10 gives 6.7, MinY -10
                ' gives -13.3 and MaxY 10 gives 13.3.
                xmin -= Math.Abs(xmin) * 0.3 + 0.3
                Dim ymin As Double = v.MaxY()
                ymin += Math.Abs(ymin) * 0.3 + 0.3

                ' v.Name is the same string later passed to UpdateObject for this curve's points.
                Dim my_req_pars As ZedGraphVar = New ZedGraphVar(0, v.Name, "", Decimal.MinValue, Decimal.MaxValue, New Decimal(xmin), New Decimal(ymin))
                Me.GraphControl.GraphVars.Add(my_req_pars, True)
            Next

            ' Runs after every variable is added and before any point list is sent.
            Me.GraphControl.SetupObjects("", "", "")

            For i = 0 To Me._values_list.Count - 1
                Dim ctt As CurveData = Me._values_list(i)
                Dim zedg_plist As ZedGraph.PointPairList = New ZedGraph.PointPairList()
                ' Xs and Ys grow together, one pair per sheet row, so the two arrays match index
                ' by index.
                zedg_plist.Add(ctt.Xs.ToArray(), ctt.Ys.ToArray())


                Me.GraphControl.UpdateObject(0, ctt.Name, zedg_plist)
            Next
        End With
	End Sub

    Private Sub ConfigureGraph()
    End Sub

    Private Sub ResetGraph()
    End Sub

    Dim _values_list As List(Of CurveData) = New List(Of CurveData)

    Private Class CurveData
        Public Sub New()
        End Sub

        Public Name As String
        Public Caption As String
        Public Scale As Double
        Public Xs As List(Of Double) = New List(Of Double)()
        Public Ys As List(Of Double) = New List(Of Double)()

        ''' <summary>
        ''' An empty Ys returns 0 here and in MaxY, so a curve group with no points gets a small range.
        ''' </summary>
        Public Function MinY() As Double
            ' Starting at Double.MaxValue lets the first Y replace it; Ys of 3, -2, 5 give -2.
            Dim out_min As Double = Double.MaxValue
            If Me.Ys.Count = 0 Then Return 0.0

            For Each v As Double In Me.Ys
                If (v < out_min) Then
                    out_min = v
                End If
            Next

            Return out_min
        End Function

        Public Function MaxY() As Double
            ' Mirrors MinY; Ys of 3, -2, 5 give 5.
            Dim out_max As Double = Double.MinValue
            If Me.Ys.Count = 0 Then Return 0.0

            For Each v As Double In Me.Ys
                If (v > out_max) Then
                    out_max = v
                End If
            Next

            Return out_max
        End Function
    End Class

    Private Sub ZedGraphViewer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not (is_need_close) Then
            ' Hiding instead of closing keeps the form and its loaded curves alive for later
            ' UpdateGraphVar calls.
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Public Sub CloseExt()
        ' The flag is set before Close so FormClosing lets this close go through.
        is_need_close = True
        Me.Close()
    End Sub

    Public Sub UpdateGraphVar(ByVal name As String, ByVal v As Double)
        ' The value is sent as text made by CStr, which formats with the current culture.
        Me.GraphControl.UpdateObject(0, name, CStr(v), True)
    End Sub

    Private Sub ZedGraphViewer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub
End Class
