' Hosts a ZedGraph chart that plots several variables against elapsed time, one curve per
' variable, each with its own Y axis, and feeds samples to a recorder that writes them to files.
' The options' GraphVars collection, the pane's YAxisList and its CurveList are kept aligned by
' position, so index i in one names the same variable in the other two. Callers must run
' SetupObjects before adding or updating variables, because that is where the recorder is created.
' Toolbar buttons, the property dialog and the legend form all edit the pane and then re-apply
' axis sharing through zSetupLegend before redrawing.
Imports ZedGraph
Imports System.Windows.Forms
Imports System.Drawing

Public Class ZedGraphParams

#Region " Default variables "

    ''' <summary>
    ''' Capacity of each curve's RollingPointPairList; once a curve holds this many points, each new
    ''' sample replaces the oldest one.
    ''' </summary>
    Private Const DEFAULT_LIMIT As Int32 = 30000

#Region " Default aspect "

    ''' <summary>
    ''' Shared look for every chart instance; zGraphSetupPane and zSetupAxis build their FontSpec
    ''' objects from this font's family, size and style.
    ''' </summary>
    Private Shared defaultPaneFont As New Font("Microsoft Sans Serif", 18, FontStyle.Regular, GraphicsUnit.Point)
    Private Shared defaultZgcColorPaneBackground As Color = Color.Black
    Private Shared defaultZgcColorPaneBorder As Color = Color.Black
    ''' <summary>
    ''' One Fill built from the black background and border colours at a 45 degree gradient angle,
    ''' assigned to the pane, titles, axis labels, chart area and legend.
    ''' </summary>
    Private Shared defaultPaneFill As New Fill(defaultZgcColorPaneBackground, defaultZgcColorPaneBorder, 45.0F)
    Private Shared defaultSymbolType As SymbolType = SymbolType.Circle

#End Region

#End Region

    ''' <summary>
    ''' The legend window raises LegendNameDoubleClick and AxisChanged, which are handled further
    ''' down to open the property dialog and to share an axis between variables.
    ''' </summary>
    Private WithEvents _form_legend As New ZedGraphFormLegend
    ''' <summary>
    ''' Created in SetupObjects; every later path that calls RecorderUpdate, RecorderStart or
    ''' RecorderStop expects it to exist by then.
    ''' </summary>
    Private _recorder As ZedGraphRecorder
    Private _options As New ZedGraphOptions
    ''' <summary>
    ''' Origin of the X axis: each sample's X value is its timestamp minus this time, in seconds.
    ''' RecorderStart resets it.
    ''' </summary>
    Private _start_recording_time As Date = Date.Now
    ''' <summary>
    ''' Only read by the MouseMove handler, which returns early when it is set.
    ''' </summary>
    Private _suspend_mousemove_events As Boolean

    ' You can enable/disable the visualization of a button way
    Private _is_delete_button_enabled As Boolean = True
    ''' <summary>
    ''' Stored so the property dialog opened by ShowDialog is told whether to offer deletion.
    ''' </summary>
    Private _is_recorder_button_enabled As Boolean = True

    Public Event OpenDocPressed()
    ''' <summary>
    ''' Raised after a variable is added through zGraphSetup or changed in the property dialog; the
    ''' args carry a snapshot of its group, name, range, colour and width.
    ''' </summary>
    Public Event GraphVarUpdated(ByVal sender As Object, ByVal e As ZedGraphParams.GraphVarUpdatedEventArgs)
    ''' <summary>
    ''' Raised just before the variable is removed from GraphVars, so the args can still be built
    ''' from it.
    ''' </summary>
    Public Event GraphVarRemoved(ByVal sender As Object, ByVal e As ZedGraphParams.GraphVarRemovedEventArgs)
    ''' <summary>
    ''' Hides the inherited DragDrop event; it is raised when text is dropped on the chart, with
    ''' this control as sender.
    ''' </summary>
    Public Shadows Event DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    ''' <summary>
    ''' Besides disabling the remove-all button, clears the flag that later tells the property
    ''' dialog not to offer curve deletion.
    ''' </summary>
    Public Sub HideDeleteButtons()
        _is_delete_button_enabled = False
        RemoveAllButton.Enabled = False
    End Sub
    ''' <summary>
    ''' Disables the start/stop button only; the recorder itself is still updated as data arrives.
    ''' </summary>
    Public Sub HideRecorderButtons()
        _is_recorder_button_enabled = False
        StartRecorderButton.Enabled = False
    End Sub

    Public Sub ShowOpenDocumentButton()
        OpenDocumentButton.Visible = True
    End Sub

    Private Sub OnRaiseOpenRecorderFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDocumentButton.Click
        RaiseEvent OpenDocPressed()
    End Sub

    ''' <summary>
    ''' Always reads through the current _options, so after LoadOptions it returns the newly loaded
    ''' collection.
    ''' </summary>
    Public ReadOnly Property GraphVars() As ZedGraphVarCollection
        Get
            Return Me._options.GraphVars
        End Get
    End Property
    Public ReadOnly Property Options() As ZedGraphOptions
        Get
            Return Me._options
        End Get
    End Property

#Region " Costructors "

    ''' <summary>
    ''' SuspendMouseMoveEvents only sets a field, so it does not depend on the controls that
    ''' InitializeComponent creates.
    ''' </summary>
    Public Sub New()
        Me.SuspendMouseMoveEvents = False
        InitializeComponent()
    End Sub

#End Region

#Region " ZedGraph "

    ''' <summary>
    ''' Applies the dark theme to a pane. With p_mantain_legend True, the control's current pane is
    ''' restyled in place. With False, a fresh GraphPane replaces it, which drops every curve and
    ''' axis; ClearPlots and the last-curve delete use that to reset the chart. Either way the X
    ''' axis starts at 0 to 3 seconds, and the placeholder Y axis is kept hidden until zGraphSetup
    ''' clears it for the first real curve.
    ''' </summary>
    Private Sub zGraphSetupPane(ByVal p_mantain_legend As Boolean)

        Dim pane_color As Color = Color.DarkGray
        Dim pane_fontspec As New FontSpec(defaultPaneFont.FontFamily.Name, defaultPaneFont.Size, pane_color, defaultPaneFont.Bold, defaultPaneFont.Italic, defaultPaneFont.Underline)
        Dim current_pane As GraphPane
        If p_mantain_legend Then
            current_pane = GraphControl.GraphPane
        Else
            current_pane = New GraphPane
        End If
        With current_pane
            With .Border
                .IsVisible = False
            End With

            ' Fill the pane
            .Fill = defaultPaneFill

            ' Theme: Title
            .Title.Text = "Chart"
            .Title.IsVisible = True
            .Title.FontSpec = pane_fontspec
            .Title.FontSpec.Fill = defaultPaneFill

            ' Theme: the "X" Axis
            .XAxis.Title.Text = "Time"
            .XAxis.Scale.Min = 0
            .XAxis.Scale.Max = 3
            .XAxis.IsVisible = True
            .XAxis.MajorGrid.IsVisible = True
            .XAxis.MinorGrid.IsVisible = False
            .XAxis.Title.FontSpec = pane_fontspec
            .XAxis.Title.FontSpec.Fill = defaultPaneFill
            .XAxis.Scale.FontSpec = pane_fontspec
            .XAxis.Scale.FontSpec.Fill = defaultPaneFill
            .XAxis.Color = pane_color
            .XAxis.MajorGrid.Color = pane_color
            .XAxis.MinorGrid.Color = pane_color
            .XAxis.MajorTic.Color = pane_color
            .XAxis.MinorTic.Color = pane_color

            ' Theme: the "Y" Axis
            If .YAxis Is Nothing Then
                ' Adds an axis when none is present, so the next line has one to hide.
                .YAxisList.Add(New YAxis)
            End If
            .YAxis.IsVisible = False

            ' Theme: Secondary Y Axis (if set)
            If Not .Y2Axis Is Nothing Then
                .Y2Axis.IsVisible = False
            End If

            ' Theme: the Chart block
            .Chart.Fill = defaultPaneFill
            .Chart.Border.Color = pane_color
            .Chart.Border.IsVisible = True

            ' Labels on graphs keep their size when the pane resizes
            .IsFontsScaled = False

            With .Legend
                .IsVisible = False
                .FontSpec = pane_fontspec
                .Fill = defaultPaneFill
                .IsHStack = False
            End With

            ' Pane borders
            GraphControl.BorderStyle = BorderStyle.None
            GraphControl.Margin = New Padding(0)
            GraphControl.Padding = New Padding(0)

            ' Pane background
            GraphControl.TabIndex = 0
            GraphControl.BackColor = Color.Black
            GraphControl.AllowDrop = True
            GraphControl.Dock = DockStyle.Fill

        End With

        ' Setup (pane)
        GraphControl.GraphPane = current_pane
        GraphControl.SuspendPaint = False  ' Allow windows to repaint

    End Sub

    ''' <summary>
    ''' AxisChange recomputes scales for axes with auto range, for example during auto-scale.
    ''' Exceptions from it are discarded so that Invalidate still runs and the control is repainted.
    ''' </summary>
    Public Sub Redraw()
        Try
            ' Refresh zedgraph
            Me.GraphControl.AxisChange()
        Catch ex As Exception
        End Try
        GraphControl.Invalidate()
    End Sub

    Public Property SuspendPaint() As Boolean
        Get
            Return Me.GraphControl.SuspendPaint
        End Get
        Set(ByVal value As Boolean)
            Me.GraphControl.SuspendPaint = value
        End Set
    End Property

    Public Property SuspendMouseMoveEvents() As Boolean
        Get
            Return Me._suspend_mousemove_events
        End Get
        Set(ByVal value As Boolean)
            Me._suspend_mousemove_events = value
        End Set
    End Property

    Private Sub zgcLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphControl.MouseLeave
        TipLabel.Visible = False
    End Sub
    ''' <summary>
    ''' Only text payloads get the Copy effect; anything else shows the no-drop cursor and produces
    ''' no DragDrop.
    ''' </summary>
    Private Sub zgcDragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GraphControl.DragEnter
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub zgcDragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GraphControl.DragDrop
        RaiseEvent DragDrop(Me, e)
    End Sub

    ''' <summary>
    ''' A double-click opens the property dialog only when the nearest object is a Y axis. The index
    ''' returned by FindNearestObject is then its position in YAxisList, which by the alignment rule
    ''' also names the curve and the variable. The dialog is placed 10 pixels right of and below the
    ''' mouse.
    ''' </summary>
    Private Sub zedGraphControlVarious_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.DoubleClick
        Dim zgc As ZedGraphControl = CType(sender, ZedGraphControl)
        Dim current_var As Object = New Object
        Dim current_curve_index As Int32
        zgc.GraphPane.FindNearestObject(e.Location, zgc.CreateGraphics(), current_var, current_curve_index)

        Dim current_axis As YAxis = TryCast(current_var, YAxis)
        If current_axis Is Nothing Then
            Return
        End If

        Dim point As Point = Control.MousePosition
        point.X += 10
        point.Y += 10

        ShowDialog(current_curve_index, point)
    End Sub
    ''' <summary>
    ''' Opens the property dialog for the variable at p_curve_index, then either deletes that
    ''' variable or copies the edited range, colour and width back to the axis, curve and options.
    ''' Both paths end by refreshing the legend form, if shown, and re-applying axis sharing. It is
    ''' called from a Y axis double-click and from the legend.
    ''' </summary>
    Private Sub ShowDialog(ByVal p_curve_index As Int32, ByVal p_point As System.Drawing.Point)

        ' Get graphpane
        Dim current_pane As GraphPane = GraphControl.GraphPane

        ' Set the current options
        Dim current_axis As YAxis = current_pane.YAxisList(p_curve_index)
        Dim current_curve As LineItem = current_pane.CurveList(p_curve_index)
        ' The multi-axis flag from GraphVars is handed to the dialog along with the live axis and
        ' curve.
        Dim current_dialog As ZedGraphFormProp = New ZedGraphFormProp(current_axis, current_curve, _options.GraphVars.IsMultiAxis(p_curve_index), p_point, Me._is_delete_button_enabled)
        If current_dialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return

        ' Delete or Modify an object
        Dim current_index As Int32
        If current_dialog.DeleteCurve Then
            ' Cancel element to delete; remove from list OBJ
            current_pane.YAxisList.RemoveAt(p_curve_index)
            current_pane.CurveList.RemoveAt(p_curve_index)
            RaiseEvent GraphVarRemoved(Me, New GraphVarRemovedEventArgs(_options.GraphVars(p_curve_index)))
            _options.GraphVars.RemoveAt(p_curve_index)

            ' Readjust code positions
            current_index = 0
            ' After removal, each curve is pointed back at the axis with its own position. For
            ' example, deleting index 1 of three shifts the old curve 2 to index 1, with
            ' YAxisIndex 1. zSetupLegend later redirects any curve that shares another axis.
            For Each curve_item As CurveItem In current_pane.CurveList
                curve_item.YAxisIndex = current_index
                current_index += 1
            Next
            ' True is passed after structural changes; UpdateObject passes False for plain
            ' samples.
            _recorder.RecorderUpdate(True)

            ' Remove legend
            If current_pane.CurveList.Count = 0 Then
                ' With no curves left, the pane is rebuilt from scratch and the control is resized
                ' to its parent, which must therefore be set.
                zGraphSetupPane(False)
                Me.Size = Me.Parent.Size
                Me.Redraw()
            End If
        Else
            ' Update (the axis)
            current_axis.Scale.Min = current_dialog.YAxis.Scale.Min
            current_axis.Scale.Max = current_dialog.YAxis.Scale.Max
            current_axis.Scale.FontSpec.FontColor = current_dialog.YAxis.Scale.FontSpec.FontColor

            ' Update (the line)
            current_pane.CurveList(p_curve_index).Color = current_axis.Scale.FontSpec.FontColor
            current_curve.Line.Width = current_dialog.LineItem.Line.Width
            current_curve.Line.IsVisible = current_dialog.LineItem.Line.IsVisible
            ' Circle symbols are shown only when the line is visible and the toolbar's symbol
            ' toggle is checked. The three symbol rules here match the Show All, Hide All and Show
            ' Symbols buttons.
            If current_curve.Line.IsVisible Then
                If ShowSymbolsButton.Checked Then
                    current_curve.Symbol.Type = SymbolType.Circle
                    current_curve.Symbol.Fill.Type = FillType.Solid
                Else
                    current_curve.Symbol.Type = SymbolType.None
                    current_curve.Symbol.Fill.Type = FillType.Solid
                End If
            Else
                current_curve.Symbol.Type = SymbolType.None
                current_curve.Symbol.Fill.Type = FillType.Solid
            End If

            ' Update (options)
            _options.GraphVars(p_curve_index).PlotColor = current_axis.Scale.FontSpec.FontColor
            _options.GraphVars(p_curve_index).PlotWidth = current_curve.Line.Width
            _options.GraphVars(p_curve_index).PlotYaxisMin = current_axis.Scale.Min
            _options.GraphVars(p_curve_index).PlotYaxisMax = current_axis.Scale.Max
            RaiseEvent GraphVarUpdated(Me, New GraphVarUpdatedEventArgs(_options.GraphVars(p_curve_index)))
        End If

        ' Update legend
        If _form_legend.Visible Then
            _form_legend.UpdateLegend(_options.GraphVars)
        End If

        zSetupLegend()

    End Sub
    ''' <summary>
    ''' Builds the chart objects for one variable that is already in GraphVars: it appends a new Y
    ''' axis, then a curve bound to that axis, keeping the positions aligned. It needs _recorder, so
    ''' it is reached only through SetupObjects and AddObject.
    ''' </summary>
    Private Sub zGraphSetup(ByVal p_var As ZedGraphVar)

        ' Check
        If p_var Is Nothing Then Return

        ' Update recorder files
        _recorder.RecorderUpdate(True)

        ' Operations
        If GraphControl.GraphPane.CurveList.Count = 0 Then
            GraphControl.GraphPane.Title.IsVisible = False
            GraphControl.GraphPane.YAxisList.Clear()
        End If

        ' Create/Update Y axis
        zSetupAxis(p_var.PlotColor, p_var.PlotYaxisMin, p_var.PlotYaxisMax)
        zSetupLine(p_var.LegendText, p_var.PlotColor, p_var.PlotWidth)
        Redraw()

        ' Update the legend
        If _form_legend.Visible Then
            _form_legend.UpdateLegend(_options.GraphVars)
        End If

        ' Event
        RaiseEvent GraphVarUpdated(Me, New GraphVarUpdatedEventArgs(p_var))

    End Sub
    ''' <summary>
    ''' Makes a visible Y axis with a fixed range from p_min to p_max, where auto scaling is off so
    ''' incoming data never rescales it. Tick labels use p_color, and ShowDialog later reads that
    ''' colour back as the curve colour. Grids and the axis line are hidden.
    ''' </summary>
    Private Sub zSetupAxis(ByVal p_color As Color, ByVal p_min As Decimal, ByVal p_max As Decimal)

        Dim axis_color As Color = Color.DarkGray
        Dim pane_fontspec As New FontSpec(defaultPaneFont.FontFamily.Name, defaultPaneFont.Size, p_color, defaultPaneFont.Bold, defaultPaneFont.Italic, defaultPaneFont.Underline)

        ' Create a new Y Axis
        Dim y_axis As New YAxis

        ' Tipological
        With y_axis
            .IsVisible = True
            .Color = axis_color
            .MajorGrid.IsZeroLine = False
            .MajorGrid.IsVisible = False
            .MinorGrid.IsVisible = False
            .MajorTic.Color = axis_color
            .MajorTic.IsOpposite = False
            .MinorTic.Color = axis_color
            .MinorTic.IsOpposite = False
        End With

        ' Title configuration
        With y_axis.Title
            .Text = ""
            .FontSpec = pane_fontspec
            .FontSpec.Angle = 20.0
            .FontSpec.Fill = defaultPaneFill
        End With

        ' Scale configuration
        With y_axis.Scale
            .FontSpec = pane_fontspec
            .FontSpec.Fill = defaultPaneFill
            .FontSpec.Angle = 20.0
            ' Auto range stays off so that AxisChange in Redraw keeps the configured range; only
            ' the auto-scale button turns it on, and only briefly.
            .MinAuto = False
            .MaxAuto = False
            .Min = p_min
            .Max = p_max
        End With

        'Disable scale
        y_axis.IsAxisSegmentVisible = False

        ' Add a new Yaxis
        GraphControl.GraphPane.YAxisList.Add(y_axis)

    End Sub
    ''' <summary>
    ''' Adds the curve with no symbols and binds it to the last axis in YAxisList, which is the one
    ''' zSetupAxis has just appended.
    ''' </summary>
    Private Sub zSetupLine(ByVal p_name As String, ByVal p_color As Color, ByVal p_width As Single)
        With GraphControl.GraphPane

            ' Create graph
            Dim line_list As New RollingPointPairList(DEFAULT_LIMIT)
            Dim line_symbol As SymbolType = SymbolType.None

            Dim line_item As LineItem = .AddCurve(p_name, line_list, p_color, line_symbol)
            line_item.Line.Width = p_width
            line_item.YAxisIndex = .YAxisList.Count - 1

        End With
    End Sub
    ''' <summary>
    ''' Applies axis sharing. A variable whose ReferTo is Nothing shows its own axis. One that
    ''' refers to another variable hides its axis and plots on the referred variable's axis. For
    ''' example, with A, B and C where C refers to A, axes 0 and 1 stay visible, axis 2 is hidden
    ''' and curve 2 uses YAxisIndex 0. It assumes GraphVars, YAxisList and CurveList have the same
    ''' length and order.
    ''' </summary>
    Private Sub zSetupLegend()
        With GraphControl.GraphPane

            ' Show/Hide YAxis
            Dim y_axis_index As Int32 = 0
            For Each current_var As ZedGraphVar In _options.GraphVars

                ' YAxis (reset)
                Select Case current_var.ReferTo Is Nothing
                    Case True
                        ' The axis is its own
                        .YAxisList.Item(y_axis_index).IsVisible = True
                        .CurveList.Item(y_axis_index).YAxisIndex = y_axis_index
                    Case Else
                        ' The axis refers to another one
                        Dim index As Int32 = _options.GraphVars.IndexOf(current_var.ReferTo)
                        Select Case index <> -1
                            Case True
                                ' The referred axis is used
                                .YAxisList.Item(y_axis_index).IsVisible = False
                                .CurveList.Item(y_axis_index).YAxisIndex = index
                            Case Else
                                ' The referred axis no longer exists
                                current_var.ReferTo = Nothing
                                .YAxisList.Item(y_axis_index).IsVisible = True
                                .CurveList.Item(y_axis_index).YAxisIndex = y_axis_index
                        End Select
                End Select
                y_axis_index += 1
            Next
        End With

        Redraw()

    End Sub
    ''' <summary>
    ''' Names from the legend are mapped back to a position; unknown names are ignored.
    ''' </summary>
    Private Sub legend_LegendNameDoubleClick(ByVal p_current_name As String, ByVal p_point As System.Drawing.Point) Handles _form_legend.LegendNameDoubleClick
        Dim current_index As Int32 = _options.GraphVars.IndexOf(p_current_name)
        If current_index = -1 Then Return
        ShowDialog(current_index, p_point)
    End Sub
    ''' <summary>
    ''' Equal old and new names mean the user chose "Unset", so the variable stops sharing.
    ''' Otherwise the variable named p_old_name is set to plot on the axis of the variable named
    ''' p_new_name. If either name is not found, nothing changes and the chart is not refreshed.
    ''' </summary>
    Private Sub legend_AxisChanged(ByVal p_old_name As String, ByVal p_new_name As String) Handles _form_legend.AxisChanged

        ' Define index
        If p_old_name = p_new_name Then
            ' Checked "Unset"

            ' Old name
            Dim current_old_index As Int32 = _options.GraphVars.IndexOf(p_old_name)
            If current_old_index = -1 Then Return

            ' Update options
            _options.GraphVars(current_old_index).ReferTo = Nothing

        Else
            ' Checked new value

            ' Current name
            Dim current_new_index As Int32 = _options.GraphVars.IndexOf(p_new_name)
            If current_new_index = -1 Then Return

            ' Get var
            Dim gvar As ZedGraphVar = _options.GraphVars(current_new_index)

            ' Check equal names
            current_new_index = _options.GraphVars.IndexOf(p_old_name)
            If current_new_index = -1 Then Return

            ' Update options
            _options.GraphVars(current_new_index).ReferTo = gvar

        End If

        ' Update code
        zSetupLegend()
    End Sub
    ''' <summary>
    ''' Only swaps the options object; curves and axes already on the pane are not rebuilt here.
    ''' </summary>
    Public Sub LoadOptions(ByVal p_nome_file As String)
        _options = ZedGraphOptions.Load(p_nome_file)
    End Sub
    Public Sub SaveOptions(ByVal p_nome_file As String)
        ZedGraphOptions.Save(p_nome_file, _options)
    End Sub

#End Region

#Region " Recorder "

    Public Sub ChangeRecorderTempFolder(ByVal temp_folder As String)
        _recorder.ChangeTempFolder(temp_folder)
    End Sub

    ''' <summary>
    ''' Order matters. The existing pane is themed first, then the recorder is created over
    ''' GraphVars and the control, then each variable's axis and curve are built, because
    ''' zGraphSetup calls the recorder. Axis sharing is applied last, once all axes exist. The final
    ''' resize requires a parent control.
    ''' </summary>
    Public Sub SetupObjects(ByVal temp_folder As String, ByVal save_folder As String, ByVal base_prefix_filename As String)

        ' Setup and refresh pane and setup (pane)
        zGraphSetupPane(True)
        Redraw()

        ' Setup (recorder)
        _recorder = New ZedGraphRecorder(GraphVars, GraphControl, temp_folder, save_folder, base_prefix_filename)

        ' Setup (var)
        For Each current_var As ZedGraphVar In GraphVars
            zGraphSetup(current_var)
        Next

        ' Setup (legend)
        zSetupLegend()

        ' Set the size of the parent
        Me.Size = Me.Parent.Size

    End Sub
    ''' <summary>
    ''' New variables are refused once the collection holds more than 10. With 10 present, an 11th
    ''' is still accepted; with 11, the message box appears and nothing is added. The variable is
    ''' added to GraphVars before zGraphSetup, so its axis and curve take the next position.
    ''' </summary>
    Public Sub AddObject(ByVal v As ZedGraphVar)

        ' Add an object
        Dim total_items As Int32 = _options.GraphVars.Count
        If total_items > 10 Then
            MsgBox("Cannot add too many elements in this chart. Closed this chart and open another one in a new window.", MsgBoxStyle.Critical, "")
            Return
        End If
        _options.GraphVars.Add(v, True)

        ' Make graph
        zGraphSetup(v)

    End Sub
    ''' <summary>
    ''' Replaces the whole point list of the curve found by group id and name; it does not redraw or
    ''' touch the recorder.
    ''' </summary>
    Public Sub UpdateObject(ByVal p_group_id As Int32, ByVal p_name As String, ByVal list As PointPairList)

        Dim current_index As Int32 = _options.GraphVars.IndexOf(p_group_id, p_name)
        If current_index = -1 Then Return
        Dim current_curve As CurveItem = GraphControl.GraphPane.CurveList(current_index)
        If current_curve Is Nothing Then Return
        current_curve.Points = list
    End Sub
    ''' <summary>
    ''' Stamps the sample with the current time.
    ''' </summary>
    Public Sub UpdateObject(ByVal p_group_id As Int32, ByVal p_name As String, ByVal p_value As String, Optional ByVal p_redraw As Boolean = True)
        Me.UpdateObject(p_group_id, p_name, p_value, p_redraw, Date.Now)
    End Sub
    ''' <summary>
    ''' Appends one sample to the variable's curve. X is the seconds since _start_recording_time,
    ''' and Y is p_value converted with CDbl, so the string must parse as a number. When X passes
    ''' the right edge, the window slides while keeping its width. For example, with the scale at 0
    ''' to 3, a sample at 4.5 s moves it to 1.5 to 4.5. The recorder is then told that new data is
    ''' present.
    ''' </summary>
    Public Sub UpdateObject(ByVal p_group_id As Int32, ByVal p_name As String, ByVal p_value As String, ByVal p_redraw As Boolean, ByVal current_date As Date)

        ' Get index
        Dim current_index As Int32 = _options.GraphVars.IndexOf(p_group_id, p_name)
        If current_index = -1 Then Return

        ' Get the curve
        Dim current_curve As CurveItem = GraphControl.GraphPane.CurveList(current_index)
        If current_curve Is Nothing Then Return
        ' The curve's points come from zSetupLine's RollingPointPairList, or from a list passed to
        ' the other UpdateObject; the cast must succeed for Add to work.
        Dim current_list As IPointListEdit = CType(current_curve.Points, IPointListEdit)
        If current_list Is Nothing Then Return

        ' Update values
        Dim ts As TimeSpan = current_date.Subtract(_start_recording_time)
        Dim current_time As Double = ts.TotalSeconds
        current_list.Add(current_time, CDbl(p_value))

        ' Shift the time if the view goes off the right edge
        Dim current_scale As Scale = GraphControl.GraphPane.XAxis.Scale
        If (current_time > current_scale.Max) Then
            Dim diff As Double = current_scale.Max - current_scale.Min
            current_scale.Max = current_time
            current_scale.Min = current_scale.Max - diff
        End If

        ' Redraw
        If p_redraw Then
            Redraw()
        End If

        ' Update recorder files
        _recorder.RecorderUpdate(False)

    End Sub
    ''' <summary>
    ''' Also disposes the legend window that this control owns.
    ''' </summary>
    Public Overloads Sub Dispose()
        _form_legend.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Empties every curve and resets the view to 0 to 3 seconds before starting the recorder. The
    ''' time origin is reset last, so the first sample after starting has an X close to zero.
    ''' </summary>
    Public Sub RecorderStart()

        ' Clear all data
        For Each current_curve As CurveItem In GraphControl.GraphPane.CurveList
            current_curve.Clear()
        Next

        ' And make clean picture
        GraphControl.GraphPane.XAxis.Scale.Min = 0
        GraphControl.GraphPane.XAxis.Scale.Max = 3

        ' Start recorder on file
        _recorder.RecorderStart()
        _start_recording_time = DateTime.Now

    End Sub
    Public Sub RecorderStop()
        _recorder.RecorderStop()
    End Sub

#End Region

    Public Sub ShowLegend()

        ' Show legend
        If _options.HasGraphVars Then
            _form_legend.UpdateLegend(_options.GraphVars)
            _form_legend.Show()
        End If

    End Sub

    ''' <summary>
    ''' Removes variables one at a time from index 0 until none remain. Each pass removes the axis
    ''' and the curve, raises GraphVarRemoved while the variable still exists, removes it from
    ''' GraphVars and re-binds the remaining curves to their new positions. Afterwards the recorder
    ''' is updated once and the pane is replaced with a fresh, empty one.
    ''' </summary>
    Public Sub ClearPlots()

        ' Close legend
        If _form_legend.Visible Then
            _form_legend.Hide()
        End If

        ' Remove the first element until the chart is empty
        With GraphControl.GraphPane
            While .CurveList.Count > 0
                Dim y_axis_index As Int32 = 0
                Dim current_yaxis As YAxis = .YAxisList(y_axis_index)
                Dim current_lineitem As LineItem = .CurveList(y_axis_index)
                .YAxisList.RemoveAt(y_axis_index)
                .CurveList.RemoveAt(y_axis_index)

                ' Event
                RaiseEvent GraphVarRemoved(Me, New GraphVarRemovedEventArgs(_options.GraphVars(y_axis_index)))

                ' Options
                _options.GraphVars.RemoveAt(y_axis_index)

                ' Readjust code positions
                Dim current_index As Int32 = 0
                For Each current_curve As CurveItem In .CurveList  ' Readjust. goes down
                    current_curve.YAxisIndex = current_index
                    current_index += 1
                Next
            End While

            ' No point left
            _recorder.RecorderUpdate(True)
        End With

        ' Draw (regenerate legend)
        zGraphSetupPane(False)  ' Delete legenda
        Me.Size = Me.Parent.Size
        Me.Redraw()
    End Sub

    ''' <summary>
    ''' Toggles on the recorder's own state. The button then shows the image and text for the next
    ''' action; the ampersand makes S its access key.
    ''' </summary>
    Private Sub zGraphSwitchRecorder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartRecorderButton.Click
        Dim current_state As Boolean = _recorder.IsStarted
        If current_state Then
            RecorderStop()
            StartRecorderButton.Image = IconImages.Images("Recorder_on.png")
            StartRecorderButton.Text = "&Start"
        Else
            RecorderStart()
            StartRecorderButton.Image = IconImages.Images("Recorder_off.png")
            StartRecorderButton.Text = "&Stop"
        End If
    End Sub

#Region " Buttons "

    Private Sub ZedGraphParams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        StartRecorderButton.Image = IconImages.Images("Recorder_on.png")
        StartRecorderButton.Text = "&Start"
    End Sub
    Private Sub zedGraphControl0_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                Handles GraphControl.MouseMove
        If _suspend_mousemove_events Then Return
    End Sub

    ''' <summary>
    ''' Turns auto range on for every axis so that Redraw's AxisChange fits them to the data, then
    ''' turns it off again. The fitted ranges stay fixed, and later samples scroll the X axis from
    ''' that range.
    ''' </summary>
    Private Sub zGraphVarAutoScale(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoScaleButton.Click

        With GraphControl.GraphPane

            ' Auto scale the X axis and all the Y axes
            .XAxis.Scale.MinAuto = True
            .XAxis.Scale.MaxAuto = True
            For i As Int32 = 0 To .YAxisList.Count - 1
                Dim current_axis As YAxis = .YAxisList.Item(i)
                current_axis.Scale.MinAuto = True
                current_axis.Scale.MaxAuto = True
            Next

            ' Redraw
            Redraw()

            ' Restore the fixed scales
            .XAxis.Scale.MinAuto = False
            .XAxis.Scale.MaxAuto = False
            For i As Int32 = 0 To .YAxisList.Count - 1
                Dim current_axis As YAxis = .YAxisList.Item(i)
                current_axis.Scale.MinAuto = False
                current_axis.Scale.MaxAuto = False
            Next

        End With

    End Sub

    ''' <summary>
    ''' Makes every line visible. Symbols follow the toolbar toggle, as in ShowDialog.
    ''' </summary>
    Private Sub zGraphVarShowAllSymbols(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowAllButton.Click

        With GraphControl.GraphPane
            For Each current_item As LineItem In .CurveList
                current_item.Line.IsVisible = True
                If ShowSymbolsButton.Checked Then
                    current_item.Symbol.Type = SymbolType.Circle
                    current_item.Symbol.Fill.Type = FillType.Solid
                Else
                    current_item.Symbol.Type = SymbolType.None
                    current_item.Symbol.Fill.Type = FillType.Solid
                End If
            Next
        End With
        Redraw()

    End Sub
    ''' <summary>
    ''' Hides every line and its symbols; the data stays in the curves.
    ''' </summary>
    Private Sub zGraphVarHideAllSymbols(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideAllButton.Click

        With GraphControl.GraphPane
            For Each current_item As LineItem In .CurveList
                current_item.Line.IsVisible = False
                current_item.Symbol.Type = SymbolType.None
                current_item.Symbol.Fill.Type = FillType.Solid
            Next
        End With
        Redraw()

    End Sub
    ''' <summary>
    ''' Checking the toggle adds circles only to curves whose line is visible. Unchecking it removes
    ''' symbols from all curves.
    ''' </summary>
    Private Sub zGraphVarShowDifferentSymbols(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowSymbolsButton.Click

        Dim current_value As Boolean = ShowSymbolsButton.Checked
        If current_value Then
            With GraphControl.GraphPane
                For Each current_item As LineItem In .CurveList
                    If current_item.Line.IsVisible Then
                        current_item.Symbol.Type = SymbolType.Circle
                        current_item.Symbol.Fill.Type = FillType.Solid
                    End If
                Next
            End With
        Else
            With GraphControl.GraphPane
                For Each current_item As LineItem In .CurveList
                    current_item.Symbol.Type = SymbolType.None
                    current_item.Symbol.Fill.Type = FillType.Solid
                Next
            End With
        End If
        Redraw()

    End Sub

#Region " Others "

    Private Sub SetRange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetTimeAxisButton.Click

        Dim current_pane As GraphPane = GraphControl.GraphPane
        ' The dialog is seeded with the current X range converted to Decimal; the chosen values
        ' are written back only when it closes with OK.
        Dim current_dialog As New ZedGraphFormTimeAxis(CDec(current_pane.XAxis.Scale.Min), CDec(current_pane.XAxis.Scale.Max))
        If current_dialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
        current_pane.XAxis.Scale.Min = current_dialog.NumericUpDownMin.Value
        current_pane.XAxis.Scale.Max = current_dialog.NumericUpDownMax.Value
        Redraw()

    End Sub

    Private Sub zGraphVarLegend(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowLegendButton.Click
        ShowLegend()
    End Sub

    Private Sub zGraphVarClear(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAllButton.Click
        ' DefaultButton2 makes No the default, so pressing Enter keeps the chart. Any answer other
        ' than No clears it.
        Dim message_result As MsgBoxResult = MsgBox("Stop recording and clear all chart?", MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "Warning")
        If message_result = MsgBoxResult.No Then Return
        ClearPlots()
    End Sub

#End Region

#End Region

#Region " Others "

    ''' <summary>
    ''' Returning False tells ZedGraph to continue with its own mouse-down handling.
    ''' </summary>
    Private Function zedGraphControlVarious_MouseDownEvent(ByVal sender As ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles GraphControl.MouseDownEvent
        Return False
    End Function
    Private Sub main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainToolStrip.MouseDown
    End Sub

#End Region

#Region " Event arguments "

    ''' <summary>
    ''' Holds a copy of one variable's plot settings, taken when the event is raised. The
    ''' constructor first sets defaults and then overwrites every field from the variable, which
    ''' must not be Nothing.
    ''' </summary>
    Public Class GraphVarUpdatedEventArgs
        Inherits System.EventArgs

        Private _group_id As Int32
        Private _name As String
        Private _plot_yaxis_min As Decimal
        Private _plot_yaxis_max As Decimal
        Private _plot_color As Color
        Private _plot_width As Single

        Public Property GroupId() As Int32
            Get
                Return _group_id
            End Get
            Set(ByVal value As Int32)
                _group_id = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Property PlotYaxisMin() As Decimal
            Get
                Return _plot_yaxis_min
            End Get
            Set(ByVal value As Decimal)
                _plot_yaxis_min = value
            End Set
        End Property
        Public Property PlotYaxisMax() As Decimal
            Get
                Return _plot_yaxis_max
            End Get
            Set(ByVal value As Decimal)
                _plot_yaxis_max = value
            End Set
        End Property
        Public Property PlotColor() As Color
            Get
                Return _plot_color
            End Get
            Set(ByVal value As Color)
                _plot_color = value
            End Set
        End Property
        Public Property PlotWidth() As Single
            Get
                Return _plot_width
            End Get
            Set(ByVal value As Single)
                _plot_width = value
            End Set
        End Property

        Public Sub New(ByVal v As ZedGraphVar)
            PlotYaxisMin = 0
            PlotYaxisMax = 0
            PlotColor = Color.White
            PlotWidth = 1.0F
            GroupId = v.GroupId
            Name = v.Name
            PlotYaxisMin = v.PlotYaxisMin
            PlotYaxisMax = v.PlotYaxisMax
            PlotColor = v.PlotColor
            PlotWidth = v.PlotWidth
        End Sub
    End Class

    ''' <summary>
    ''' Carries only the group id and name, which together identify the removed variable, the same
    ''' pair UpdateObject looks up.
    ''' </summary>
    Public Class GraphVarRemovedEventArgs
        Inherits System.EventArgs

        Private _group_id As Int32
        Private _name As String

        Public Property GroupId() As Int32
            Get
                Return _group_id
            End Get
            Set(ByVal value As Int32)
                _group_id = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Sub New(ByVal v As ZedGraphVar)
            GroupId = v.GroupId
            Name = v.Name
        End Sub
    End Class

#End Region

End Class
