' Records the curves shown in a ZedGraph control into numbered temporary text files while
' recording runs, then merges them into a spreadsheet or into per-curve .dat files when it stops.
' ZedGraphVarCollection describes the plotted variables, and ZedGraphRecorder pairs curve k of the
' control with variable k. The recorder writes only the points whose X exceeds that variable's
' LastX, every 60 seconds or on demand, and advances LastX after each successful write. On stop,
' the step files are read back in order into a ZedGraphPointsCollection keyed by legend text, and
' the user picks the output file. RecorderStart must run first; until it has, RecorderUpdate and
' RecorderStop write nothing.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A named series of points rebuilt from the step files; Name holds the legend text taken from a
''' header line.
''' </summary>
Public Class ZedGraphPoints
    'Inclusa in ZedGraphPointsCollection

    Public Name As String
    Public Points As List(Of PointF)

    Public Sub New(ByVal p_name As String)
        Points = New List(Of PointF)
        Name = p_name
    End Sub

    ''' <summary>
    ''' Parses a data line written by SaveCurveStep: the first two space-separated tokens become X
    ''' and Y, so "12.50 3.7" gives (12.5, 3.7). A line with fewer than two tokens throws
    ''' IndexOutOfRangeException, and PointF narrows both doubles to Single.
    ''' </summary>
    Public Sub AddPoint(ByVal riga As String)
        Dim fst() As String = riga.Split(" "c)
        Dim x, y As Double
        x = Utils.String2Double(fst(0))
        y = Utils.String2Double(fst(1))
        Points.Add(New PointF(x, y))
    End Sub
End Class

Public Class ZedGraphPointsCollection
    Inherits Collection(Of ZedGraphPoints)

    ''' <summary>
    ''' Returns the index of the first series whose name matches exactly, or -1; the readers use
    ''' this to decide whether a header line starts a new series.
    ''' </summary>
    Public Shadows Function IndexOf(ByVal p_name As String) As Integer
        For i As Integer = 0 To Count - 1
            If Items(i).Name = p_name Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Gives the largest point count over all series, or 0 when the collection is empty;
    ''' SaveDataXLS sizes the sheet from it.
    ''' </summary>
    Public Function MaxPoints() As Integer
        MaxPoints = 0
        For Each z As ZedGraphPoints In Items
            If z.Points.Count > MaxPoints Then MaxPoints = z.Points.Count
        Next
    End Function
End Class

''' <summary>
''' Describes one plotted variable: its identity (GroupId plus Name), its limits, its axis range and
''' its plot style, plus runtime state used by the recorder.
''' </summary>
<Serializable()> _
Public Class ZedGraphVar
    Implements ICloneable

#Region " Class Members "

    '-- You must use overload if you add new parameters --
    Public GroupId As Integer = -1
    Public Name As String = ""
    Public Unit As String = ""
    Public ValueMin As Decimal = 0
    Public ValueMax As Decimal = 0
    Public PlotYaxisMin As Decimal = 0
    Public PlotYaxisMax As Decimal = 0
    Public PlotColor As Color = Color.White
    Public PlotWidth As Single = 1.75

#End Region

#Region " ReadOnly Properties "

    ''' <summary>
    ''' Adds the group prefix only when GroupId is not negative: GroupId 3 with Name "Temp" gives
    ''' "[3]Temp", while GroupId -1 gives "Temp".
    ''' </summary>
    Public ReadOnly Property UniqueId() As String
        Get
            Dim b As String = ""

            If GroupId >= 0 Then b += String.Format("[{0}]", GroupId)
            b += Name

            Return b
        End Get

    End Property

    ''' <summary>
    ''' Builds the name plus the unit in brackets when a unit is set, e.g. "Temp [C]". The recorder
    ''' uses this text as the series header, so two variables with equal LegendText merge into one
    ''' series when saved.
    ''' </summary>
    Public ReadOnly Property LegendText() As String
        Get
            Dim b As String = ""
            b += Name
            If Unit.Length > 0 Then b += String.Format(" [{0}]", Unit)

            Return b
        End Get
    End Property

#End Region

#Region " Runtime Members "

    ''' <summary>
    ''' Holds the X of the last point already written to a step file; SaveCurveStep skips points at
    ''' or below it.
    ''' </summary>
    Public LastX As Double = 0
    ''' <summary>
    ''' Points to a variable this one is tied to; IsMultiAxis and MultiAxisNames count it as sharing
    ''' that variable's axis.
    ''' </summary>
    Public ReferTo As ZedGraphVar = Nothing

#End Region

#Region " Functions "

    ''' <summary>
    ''' Copies every field, but ReferTo is a reference, so the clone points at the same referred
    ''' variable rather than at a copy of it.
    ''' </summary>
    Public Function Clone() As System.Object Implements System.ICloneable.Clone
        Dim dest As New ZedGraphVar(GroupId, Name)

        dest.Unit = Unit
        dest.ValueMin = ValueMin
        dest.ValueMax = ValueMax
        dest.PlotYaxisMin = PlotYaxisMin
        dest.PlotYaxisMax = PlotYaxisMax
        dest.PlotColor = PlotColor
        dest.PlotWidth = PlotWidth
        dest.LastX = LastX
        dest.ReferTo = ReferTo

        Return dest
    End Function

    ''' <summary>
    ''' Changes only the unit and limits; identity and plot settings stay as they are.
    ''' </summary>
    Public Sub Update(ByVal p_unit As String, ByVal p_value_min As Decimal, _
                        ByVal p_value_max As Decimal)

        Unit = p_unit
        ValueMin = p_value_min
        ValueMax = p_value_max

    End Sub

#End Region

#Region " Constructor "

    '-- You must use overload if you add new parameters --
    Public Sub New(ByVal p_group_id As Integer, ByVal p_name As String)
        GroupId = p_group_id
        Name = p_name
    End Sub

    '-- You must use overload if you add new parameters --
    Public Sub New(ByVal p_group_id As Integer, ByVal p_name As String, ByVal p_unit As String, _
                    ByVal p_value_min As Decimal, ByVal p_value_max As Decimal, _
                    ByVal p_plot_y_axis_min As Decimal, ByVal p_plot_y_axis_max As Decimal)
        GroupId = p_group_id
        Name = p_name
        Unit = p_unit
        ValueMin = p_value_min
        ValueMax = p_value_max
        PlotYaxisMin = p_plot_y_axis_min
        PlotYaxisMax = p_plot_y_axis_max
    End Sub

    '-- You must use overload if you add new parameters --
    Public Sub New(ByVal p_group_id As Integer, ByVal p_name As String, ByVal p_unit As String, _
                    ByVal p_value_min As Decimal, ByVal p_value_max As Decimal, _
                    ByVal p_plot_y_axis_min As Decimal, ByVal p_plot_y_axis_max As Decimal, _
                    ByVal p_plot_color As Color, ByVal p_plot_width As Single)
        GroupId = p_group_id
        Name = p_name
        Unit = p_unit
        ValueMin = p_value_min
        ValueMax = p_value_max
        PlotYaxisMin = p_plot_y_axis_min
        PlotYaxisMax = p_plot_y_axis_max
        PlotColor = p_plot_color
        PlotWidth = p_plot_width
    End Sub

#End Region

#Region " New Functions "

    Public Function GetLowerLimit() As Decimal
        Return ValueMin
    End Function

    Public Function GetUpperLimit() As Decimal
        Return ValueMax
    End Function

#End Region


End Class

''' <summary>
''' Holds variables identified by GroupId plus Name; its Add replaces an entry that has the same
''' identity instead of appending a second one.
''' </summary>
<Serializable()> _
Public Class ZedGraphVarCollection
    Inherits Collection(Of ZedGraphVar)

#Region " Constructor "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Clones each variable, so edits to the new collection's variables don't reach the source;
    ''' ReferTo still points at the source's referred object.
    ''' </summary>
    Public Sub New(ByVal vars As ZedGraphVarCollection)
        For Each var As ZedGraphVar In vars
            MyBase.Add(DirectCast(var.Clone, ZedGraphVar))
        Next
    End Sub

#End Region

#Region " Functions "

    ''' <summary>
    ''' Returns the first index whose GroupId and Name are both equal, or -1; names are compared
    ''' case-sensitively.
    ''' </summary>
    Public Shadows Function IndexOf(ByVal p_group_id As Integer, ByVal p_name As String) As Integer
        Dim i As Integer
        For i = 0 To Count - 1
            If Items(i).GroupId = p_group_id And _
                (Item(i).Name = p_name) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Nothing yields -1 instead of throwing.
    ''' </summary>
    Public Shadows Function IndexOf(ByVal v As ZedGraphVar) As Integer
        If v IsNot Nothing Then
            Return IndexOf(v.GroupId, v.Name)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Looks up by display text, which can find a different entry than the group/name lookup when
    ''' two legend texts coincide.
    ''' </summary>
    Public Shadows Function IndexOf(ByVal p_legend_text As String) As Integer
        For i As Integer = 0 To Count - 1
            If Items(i).LegendText = p_legend_text Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Overwrites an existing entry with the same GroupId and Name in place, keeping its position;
    ''' otherwise v is appended. The random colour is drawn before the lookup, so it is also kept
    ''' apart from the colour of the entry being replaced.
    ''' </summary>
    Public Shadows Sub Add(ByVal v As ZedGraphVar, Optional ByVal set_random_color As Boolean = False)
        If set_random_color Then v.PlotColor = GetNewPlotColor()
        Dim i As Integer = IndexOf(v)
        If i >= 0 Then
            Items(i) = v
        Else
            MyBase.Add(v)
        End If
    End Sub

    Public Shadows Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Counts the entries sharing v's GroupId and Name; v itself counts if it is in the collection.
    ''' </summary>
    Public Function CountOf(ByVal v As ZedGraphVar) As Integer
        CountOf = 0
        For Each var As ZedGraphVar In Me.Items
            If var.GroupId = v.GroupId And (var.Name = v.Name) Then
                CountOf += 1
            End If
        Next
    End Function

    ''' <summary>
    ''' Removes an entry while another with the same identity still follows it, so the last
    ''' occurrence survives: [A, B, A] becomes [B, A]. i advances only when nothing was removed,
    ''' because a removal shifts the next entry into position i.
    ''' </summary>
    Public Sub RemoveDouble()
        Dim i As Integer = 0
        Do While i < Me.Count
            Dim n As Integer = CountOf(Items(i))
            If n > 1 Then
                Items.RemoveAt(i)
            Else
                i += 1
            End If
        Loop
    End Sub

    Public Sub ResetLastX()
        For Each v As ZedGraphVar In Items
            v.LastX = 0
        Next
    End Sub

    ''' <summary>
    ''' Keeps drawing random colours until one lies at least 4 away (by Utils.ColorDistance) from
    ''' every existing plot colour; an empty collection accepts the first draw.
    ''' </summary>
    Public Function GetNewPlotColor() As Color
        Dim cdmin As Double = 4
        Dim unique As Boolean
        Dim s_process_plot_color As Color

        Do
            Dim random_color As Color = Utils.GetRandomColor()

            unique = True
            For j As Integer = 0 To Count - 1
                If Utils.ColorDistance(Items(j).PlotColor, random_color) < cdmin Then
                    unique = False : Exit For
                End If
            Next

            If unique Then s_process_plot_color = random_color : Exit Do

        Loop

        Return s_process_plot_color
    End Function

    ''' <summary>
    ''' Returns True when more than one entry shares the axis of Items(index): entries with the same
    ''' LegendText (itself included) or whose ReferTo has that LegendText. The loop returns on its
    ''' first pass, so only index matters, and an index at or past Count gives False. Example: A
    ''' plus a B referring to A counts 2, giving True.
    ''' </summary>
    Public Function IsMultiAxis(ByVal index As Integer) As Boolean
        For i As Integer = index To Count - 1
            Dim t As String = Items(index).LegendText
            Dim j As Integer = 0
            For k As Integer = 0 To Count - 1
                If Items(k).LegendText = t Then
                    j += 1
                Else
                    If Items(k).ReferTo IsNot Nothing Then
                        If Items(k).ReferTo.LegendText = t Then j += 1
                    End If
                End If
            Next
            Return j > 1
        Next

        Return False
    End Function

    ''' <summary>
    ''' Uses the same matching as IsMultiAxis but collects names: matching entries add their
    ''' LegendText, and referring entries add "REFER TO " plus their own LegendText, then the list
    ''' is sorted. An index at or past Count returns an empty list.
    ''' </summary>
    Public Function MultiAxisNames(ByVal index As Integer) As List(Of String)
        Dim nml As New List(Of String)

        For i As Integer = index To Count - 1
            Dim t As String = Items(index).LegendText

            For k As Integer = 0 To Count - 1
                If Items(k).LegendText = t Then
                    nml.Add(Items(k).LegendText)
                Else
                    If Items(k).ReferTo IsNot Nothing Then
                        If Items(k).ReferTo.LegendText = t Then nml.Add("REFER TO " & Items(k).LegendText)
                    End If
                End If
            Next

            nml.Sort()
            Return nml
        Next

        Return nml
    End Function

    ''' <summary>
    ''' Puts a CRLF after each name, or returns "NULL" when there are no names.
    ''' </summary>
    Public Function MultiAxisLabel(ByVal index As Integer) As String
        Dim names As List(Of String) = MultiAxisNames(index)

        If names.Count = 0 Then
            Return "NULL"
        Else
            MultiAxisLabel = ""
            For Each n As String In names
                MultiAxisLabel &= n & vbCrLf
            Next
            Return MultiAxisLabel
        End If
    End Function

#End Region

End Class


Public Class ZedGraphRecorder

#Region "Shared Const"

    ''' <summary>
    ''' Gives the date format for the default file name; its leading space ends up between the
    ''' prefix underscore and the timestamp.
    ''' </summary>
    Private Const _xls_curve_separator As String = " yyyy-MM-dd HHmm"
    Private Const _plot_datum_base_name As String = "plot.dat"
    ''' <summary>
    ''' Sets the minimum number of seconds between automatic step writes in RecorderUpdate.
    ''' </summary>
    Private Const _save_interval_seconds As Integer = 60
    ''' <summary>
    ''' Marks a header line in the step files; everything after it is the series name.
    ''' </summary>
    Private Const _curve_step_prefix_text As String = "CURVE STEP: "

#End Region

#Region "Class Variable"

    ''' <summary>
    ''' Holds the time of the last successful step write. Only SaveCurveStep and RecorderStart
    ''' advance it, so a failed write is retried on the next RecorderUpdate.
    ''' </summary>
    Private _previous_update_time As DateTime = DateTime.Now
    ''' <summary>
    ''' Counts the step files written; they are named 0_curve_step.txt up to
    ''' (_curve_step-1)_curve_step.txt and are read back in that order.
    ''' </summary>
    Private _curve_step As Integer = 0
    ''' <summary>
    ''' Is shared with the caller; entry k must describe curve k of the control, and there must be
    ''' at least as many entries as curves.
    ''' </summary>
    Private _vars As ZedGraphVarCollection
    Private _zc As ZedGraph.ZedGraphControl
    Private _temp_folder As String = ""
    Private _save_folder As String = ""
    Private _base_prefix_filename As String = ""
    Private _is_recorder_started As Boolean = False

    Public ReadOnly Property IsStarted() As Boolean
        Get
            Return _is_recorder_started
        End Get
    End Property

    ''' <summary>
    ''' Takes effect for later writes and for the reads at save time, so step files already written
    ''' in the old folder are not picked up.
    ''' </summary>
    Public Sub ChangeTempFolder(ByVal temp_folder As String)
        _temp_folder = temp_folder
    End Sub

#End Region

#Region "Class Function"

    Public Sub New(ByRef vars As ZedGraphVarCollection, ByRef z As ZedGraph.ZedGraphControl, _
                   ByVal temp_folder As String, ByVal save_folder As String, _
                   ByVal base_prefix_filename As String)
        _vars = vars
        _zc = z
        _temp_folder = temp_folder
        _save_folder = save_folder
        _base_prefix_filename = base_prefix_filename
        _is_recorder_started = False
    End Sub

    ''' <summary>
    ''' Does nothing without a temp folder. Resetting every LastX makes the first step include all
    ''' points currently on the curves.
    ''' </summary>
    Public Sub RecorderStart()
        If Me._temp_folder <> "" Then
            _is_recorder_started = True
            _previous_update_time = DateTime.Now
            _curve_step = 0
            _vars.ResetLastX()
            ' Creates the temp folder if needed before any step file is written into it.
            Utils.CreateAndCheckDirectory(_temp_folder)
            Utils.DeleteDirectoryFiles(_temp_folder, "*" & _plot_datum_base_name)
        End If
    End Sub

    ''' <summary>
    ''' Requires a temp folder and at least one variable (a nonzero Count converts to True). Forces
    ''' a last step write, warns if that write failed, then offers to save. The started flag is
    ''' cleared only after SaveData, which does nothing unless recording is started.
    ''' </summary>
    Public Sub RecorderStop()
        If _temp_folder <> "" Then
            If _vars.Count Then
                ' A step write succeeded exactly when _curve_step grows, because SaveCurveStep
                ' swallows IOException; comparing with steps_before detects the failure.
                Dim steps_before As Integer = _curve_step
                RecorderUpdate(True)
                If _is_recorder_started AndAlso _curve_step = steps_before Then
                    MessageBox.Show("The latest recorded points could not be written to the temporary folder and will be missing from the saved data.", _
                                    "Save Recorded Data", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                SaveData()
                _is_recorder_started = False
            End If
        End If
    End Sub

    Public Sub RecorderUpdate(Optional ByVal force_update As Boolean = False)
        Dim diff As TimeSpan
        Dim t As DateTime = DateTime.Now
        diff = t.Subtract(_previous_update_time)
        ' Writes a step once more than 60 s have passed since the last successful write, or when
        ' forced.
        If diff.TotalSeconds > _save_interval_seconds Or force_update Then
            SaveCurveStep()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the series from all step files and exports them as an Excel XML workbook, two
    ''' columns per series.
    ''' </summary>
    Private Sub SaveDataXLS(ByVal filename As String)
        Dim zgpc As New ZedGraphPointsCollection

        For step_number As Integer = 0 To _curve_step - 1
            Dim axis As Integer = -1
            Dim file_in_memory() As String = System.IO.File.ReadAllLines(_temp_folder & "\" & String.Format("{0}_curve_step.txt", step_number), _
                                                                          System.Text.Encoding.ASCII)

            ' A header line selects the series by name, creating it if needed, and the data lines
            ' after it belong to that series. SaveCurveStep always writes a header before any
            ' data, so axis is set before the first AddPoint.
            For Each riga As String In file_in_memory
                If riga.StartsWith(_curve_step_prefix_text) Then
                    Dim name As String = riga.Replace(_curve_step_prefix_text, "")
                    axis = zgpc.IndexOf(name)
                    If axis = -1 Then zgpc.Add(New ZedGraphPoints(name)) : axis = zgpc.Count - 1
                Else
                    zgpc(axis).AddPoint(riga)
                End If
            Next
        Next

        ' Adds two header rows plus two spare rows to the longest series; 50 points gives 54 rows.
        Dim maxnp As Integer = zgpc.MaxPoints + 4

        Dim BookX As New Yogesh.ExcelXml.ExcelXmlWorkbook
        Dim SheetX As Yogesh.ExcelXml.Worksheet = BookX(0)
        SheetX.Name = "Sheet1"

        For iw As Integer = 1 To maxnp : SheetX.AddRow() : Next

        Dim cr As Integer = 0

        For ih As Integer = 0 To zgpc.Count - 1
            cr = 0

            ' Series ih uses columns 2*ih and 2*ih+1, so series 0 sits in columns 0–1 and series 1
            ' in columns 2–3; row 0 holds the merged name.
            Dim ch1X As Yogesh.ExcelXml.Cell = SheetX(ih * 2, cr)
            Dim ch2X As Yogesh.ExcelXml.Cell = SheetX(ih * 2 + 1, cr)
            ch1X.Value = zgpc(ih).Name

            Dim rgX As New Yogesh.ExcelXml.Range(ch1X, ch2X)
            rgX.Font.Bold = True
            rgX.Border.Sides = Yogesh.ExcelXml.BorderSides.All
            rgX.Alignment.Horizontal = Yogesh.ExcelXml.HorizontalAlignment.Center
            rgX.Merge()

            cr += 1

            ch1X = SheetX(ih * 2, cr)
            ch2X = SheetX(ih * 2 + 1, cr)
            ch1X.Value = "X"
            ch2X.Value = "Y"
            ch2X.Border.Sides = Yogesh.ExcelXml.BorderSides.Right

            Dim rg As New Yogesh.ExcelXml.Range(ch1X, ch2X)
            rg.Font.Bold = True
            rg.Alignment.Horizontal = Yogesh.ExcelXml.HorizontalAlignment.Right

            cr += 1

            ' Data starts at row 2, below the name row and the X/Y row.
            For ir As Integer = 0 To zgpc(ih).Points.Count - 1
                ch1X = SheetX(ih * 2, ir + cr)
                ch2X = SheetX(ih * 2 + 1, ir + cr)
                ch1X.Value = zgpc(ih).Points(ir).X
                ch2X.Value = zgpc(ih).Points(ir).Y
                ch1X.Style.Interior.Color = Color.White
                ch2X.Style.Interior.Color = Color.White
                ch2X.Border.Sides = Yogesh.ExcelXml.BorderSides.Right
            Next
        Next

        ' Keeps the name and X/Y rows visible while scrolling.
        SheetX.FreezeTopRows = 2

        ' FileMode.Create overwrites an existing file of the same name.
        Dim ch As System.IO.FileStream = New System.IO.FileStream(filename, _
            System.IO.FileMode.Create)
        BookX.Export(ch)
        ch.Close()
    End Sub

    ''' <summary>
    ''' Writes one text file per series, named filename plus "_1.dat", "_2.dat" and so on in series
    ''' order. Each file holds a label line, the point count, the name, and one "X Y" line per point
    ''' in general format.
    ''' </summary>
    Private Sub SaveDataTXT(ByVal filename As String)
        Dim zgpc As New ZedGraphPointsCollection

        For step_number As Integer = 0 To _curve_step - 1
            Dim axis As Integer = -1
            Dim file_in_memory() As String = System.IO.File.ReadAllLines(_temp_folder & "\" & String.Format("{0}_curve_step.txt", step_number), _
                                                                          System.Text.Encoding.ASCII)

            For Each riga As String In file_in_memory
                If riga.StartsWith(_curve_step_prefix_text) Then
                    Dim name As String = riga.Replace(_curve_step_prefix_text, "")
                    axis = zgpc.IndexOf(name)
                    If axis = -1 Then zgpc.Add(New ZedGraphPoints(name)) : axis = zgpc.Count - 1
                Else
                    zgpc(axis).AddPoint(riga)
                End If
            Next
        Next


        Dim i As Integer = 1
        For Each zgp As ZedGraphPoints In zgpc
            Dim s As String = "X (Adimensionale)" & " Y (Normalizzata)" & vbCrLf
            s &= _curve_step_prefix_text & "= " & zgp.Points.Count & vbCrLf
            s &= _curve_step_prefix_text & "NAME = " & zgp.Name & vbCrLf
            s &= ""

            For Each p As PointF In zgp.Points
                s &= p.X.ToString("G") & " " & p.Y.ToString("G") & vbCrLf
            Next
            System.IO.File.WriteAllText(filename & "_" & i & ".dat", s)
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Asks for a destination and picks the format from the chosen extension: ".dat" in any case
    ''' goes to SaveDataTXT with the extension stripped, and anything else goes to the workbook.
    ''' Cancelling saves nothing and leaves the step files in the temp folder.
    ''' </summary>
    Private Sub SaveData()
        If _temp_folder <> "" Then
            If _is_recorder_started Then
                Dim save As New SaveFileDialog
                With save
                    .Title = "Save Recorded Data"
                    .Filter = "XLS files (*.xls)|*.xls"
                    .FilterIndex = 0
                    .InitialDirectory = IIf(_save_folder <> "", _save_folder, _
                                            My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                    .RestoreDirectory = False
                    ' Builds the default name from the prefix plus "_" when a prefix is set, then
                    ' the timestamp and ".xls".
                    .FileName = IIf(_base_prefix_filename <> "", _base_prefix_filename & "_", "") & "" & _
                                DateTime.Now.ToString(_xls_curve_separator) & ".xls"

                    If .ShowDialog = DialogResult.OK Then
                        ' Choosing run.dat passes the folder plus "run" to SaveDataTXT, which then
                        ' writes run_1.dat, run_2.dat and so on.
                        If IO.Path.GetExtension(.FileName).ToLower = ".dat" Then
                            Dim s As String = ""
                            s &= IO.Path.GetDirectoryName(.FileName) & "\"
                            s &= IO.Path.GetFileNameWithoutExtension(.FileName)
                            SaveDataTXT(s)
                        Else
                            SaveDataXLS(.FileName)
                        End If
                    End If
                End With

            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one step file holding, for each curve, a header and the points whose X exceeds the
    ''' variable's LastX. For example, LastX 10 with points at X 8, 10, 12 and 14 writes 12 and 14,
    ''' and LastX becomes 14. New LastX values wait in new_last_x until the file is written, so a
    ''' failed write leaves them unchanged and the same points go into the next attempt.
    ''' </summary>
    Private Sub SaveCurveStep()
        If _temp_folder <> "" Then
            If _is_recorder_started Then
                Try
                    Dim s As String = ""
                    Dim x As Double = 0
                    Dim new_last_x(_zc.GraphPane.CurveList.Count - 1) As Double
                    For k As Integer = 0 To _zc.GraphPane.CurveList.Count - 1
                        Dim c As ZedGraph.CurveItem = _zc.GraphPane.CurveList(k)

                        s &= _curve_step_prefix_text & _vars(k).LegendText & vbCrLf

                        x = 0
                        For j As Integer = 0 To c.Points.Count - 1
                            Dim p As ZedGraph.PointPair = c.Points(j)
                            ' x ends as the X of the curve's last point, not its largest X, and
                            ' stays 0 for an empty curve, which resets LastX to 0.
                            x = p.X
                            If x > _vars(k).LastX Then
                                ' X is written with 2 decimals; SaveData reads these strings back
                                ' through Utils.String2Double.
                                s &= Utils.Double2String(x, 2) & " " & Utils.Double2String(p.Y, -1) & vbCrLf
                            End If
                        Next
                        new_last_x(k) = x
                    Next

                    ' Writes in ASCII, the same encoding the save routines use to read the file
                    ' back.
                    IO.File.WriteAllText(_temp_folder & "\" & String.Format("{0}_curve_step.txt", _curve_step), s, System.Text.Encoding.ASCII)

                    For k As Integer = 0 To new_last_x.Length - 1
                        _vars(k).LastX = new_last_x(k)
                    Next

                    ' The counter is incremented only after a successful write, which is how
                    ' RecorderStop detects a failure.
                    _curve_step += 1

                    _previous_update_time = DateTime.Now

                Catch ex As System.IO.IOException
                    'non esegue il salvataggio del file in assenza del path file
                End Try
            End If
        End If
    End Sub

#End Region

End Class
