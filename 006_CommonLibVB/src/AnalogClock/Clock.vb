' Implements an analog clock control whose hands, markers, symbols and center are separate element
' objects owned by the control. A timer tick, the Enabled flag, the UTC offset and the update
' switch all lead into UpdateClockTime, which takes UTC now plus the offset, stores it as Value
' and pushes second, minute and hour positions into the hands. Resizing recomputes a square frame
' from the smaller side, rebuilds the window region and hands the new radius to every element
' before repainting. OnPaint draws the layers back to front and raises events around each layer so
' handlers can draw between them. Any element property change forces a repaint and is re-raised as
' ElementPropertyChanged.
#Region " Imported Namespaces "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Text
#End Region

Namespace AnalogClock
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' 		The clock class.
  ''' 	</summary>
  ''' -----------------------------------------------------------------------------
  <DefaultProperty("Name"), _
  DefaultEvent("TimeChanged"), _
  DebuggerDisplay("DateTime = {DateTime}"), _
  Description("Displays analog clock."), _
  ToolboxBitmap(GetType(Clock), "clock.bmp"), _
  DefaultBindingProperty("UtcOffset")> _
  Partial Public Class Clock

#Region " Clock UpdateTimer "
    ''' <summary>
    ''' Each tick recomputes the displayed time; with UpdateFrequency at 250 this runs four times a
    ''' second, but TimeChanged still fires only when the whole second changes.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
      'Update the analog clock.
      UpdateClockTime()
    End Sub
    Private Sub Clock_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.EnabledChanged
      ' Disabling the control stops the timer through UpdateClock, which also raises
      ' UpdateClockChanged; re-enabling restarts it and resynchronizes the hands at once.
      UpdateClock = Me.Enabled
    End Sub
#End Region

#Region " Events "

#Region " Property Changed "

    ''' <summary>
    ''' Raised from UpdateClockTime only when the whole second differs from the one seen on the
    ''' previous recompute, and on the very first recompute.
    ''' </summary>
    <Description("Occurs when the clock's time changed."), _
    Category("Property Changed")> _
    Public Event TimeChanged As EventHandler

    <Description("Occurs when the clock's utc changed."), _
    Category("Property Changed")> _
    Public Event UtcChanged As EventHandler

    <Description("Occurs when the clock update changed."), _
    Category("Property Changed")> _
    Public Event UpdateClockChanged As EventHandler

    ''' <summary>
    ''' Re-raised with the element as sender after an element reports a property change; the control
    ''' has already repainted by then.
    ''' </summary>
    <Description("Occurs when the clock's element property changed."), _
    Category("Property Changed")> _
    Public Event ElementPropertyChanged As PropertyChangedEventHandler

    <Description("Occurs when the clock's frame color changed."), _
    Category("Property Changed")> _
    Public Event FrameColorChanged As EventHandler

    <Description("Occurs when the clock's border style changed."), _
    Category("Property Changed")> _
    Public Event BorderStyleChanged As EventHandler

    <Description("Occurs when the clock's utc changed."), _
    Category("Property Changed")> _
    Public Event UpdateFrequencyChanged As EventHandler

#End Region

#Region " Painting "

    <Description("Occurs when the clock's background needs repainting."), _
    Category("Appearance")> _
    Public Event BackgroundPaint As PaintEventHandler

    ''' <summary>
    ''' Forwarded from the small markers' own Paint event, keeping the markers object as sender.
    ''' </summary>
    <Description("Occurs when the clock's small marker object needs repainting."), _
    Category("Appearance")> _
    Public Event SmallMarkerPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's small marker objects had been painted."), _
    Category("Appearance")> _
    Public Event SmallMarkersPainted As PaintEventHandler

    ''' <summary>
    ''' Forwarded from the big markers' ElementPainting event, keeping the markers object as sender.
    ''' </summary>
    <Description("Occurs when the clock's big marker object needs repainting."), _
    Category("Appearance")> _
    Public Event BigMarkerPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's big marker objects had been painted."), _
    Category("Appearance")> _
    Public Event BigMarkersPainted As PaintEventHandler

    <Description("Occurs when the clock's frame needs repainting."), _
    Category("Appearance")> _
    Public Event FramePainting As PaintEventHandler

    <Description("Occurs when the clock's frame had been painted."), _
    Category("Appearance")> _
    Public Event FramePainted As PaintEventHandler

    <Description("Occurs when the clock's symbol objects needs repainting."), _
    Category("Appearance")> _
    Public Event SymbolPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's symbol objects had been painted."), _
    Category("Appearance")> _
    Public Event SymbolsPainted As PaintEventHandler

    ''' <summary>
    ''' Raised with the hour hand as sender just before the hand paints itself on the same Graphics,
    ''' so anything drawn here lies beneath the hand.
    ''' </summary>
    <Description("Occurs when the clock's hour-hand object needs repainting."), _
    Category("Appearance")> _
    Public Event HourHandPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's hour-hand object had been painted."), _
    Category("Appearance")> _
    Public Event HourHandPainted As PaintEventHandler

    <Description("Occurs when the clock's minute-hand object needs repainting."), _
    Category("Appearance")> _
    Public Event MinuteHandPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's minute-hand had object been painted."), _
    Category("Appearance")> _
    Public Event MinuteHandPainted As PaintEventHandler

    <Description("Occurs when the clock's second-hand object needs repainting."), _
    Category("Appearance")> _
    Public Event SecondHandPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's second-hand object had been painted."), _
    Category("Appearance")> _
    Public Event SecondHandPainted As PaintEventHandler

    <Description("Occurs when the clock's center object needs repainting."), _
    Category("Appearance")> _
    Public Event CenterPointPainting As System.EventHandler(Of PaintEventArgs)

    <Description("Occurs when the clock's center object had been painted."), _
    Category("Appearance")> _
    Public Event CenterPointPainted As PaintEventHandler

#End Region

#End Region

#Region " Privates "

#Region " Elements "

    ''' <summary>
    ''' WithEvents lets the Handles clauses below subscribe to each element's events; all seven are
    ''' assigned only in the constructor.
    ''' </summary>
    Private WithEvents _center As Center
    Private WithEvents _hourHand As Hand
    Private WithEvents _bigMarkers As BigMarkers
    Private WithEvents _minuteHand As Hand
    Private WithEvents _smallMarkers As SmallMarkers
    Private WithEvents _secondHand As Hand
    Private WithEvents _symbols As Symbols

#End Region

#End Region

#Region " Publics "

#Region " Constants "

    Public Const TwoPI As Double = 2.0 * Math.PI

#End Region

#End Region

#Region " Properties "

    Private m_timeZoneOffset As TimeSpan
    Private m_borderStyle As BorderStyles
    ''' <summary>
    ''' Square frame computed by SetClockRectangle; m_clockRadius is half its side.
    ''' </summary>
    Private m_frameRectangle As RectangleF
    Private m_value As Date
    Private m_frameColor As Color = Color.Black
    Private m_clockRadius As Single
    Private Matrix As New Matrix

#Region " Elements "
    ''' <summary>
    ''' Content serialization makes the designer persist the hand's own settings instead of
    ''' replacing the object.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), _
    Description("Represents clock's hour hand object.")> _
    Public ReadOnly Property HourHand() As Hand
      Get
        Return Me._hourHand
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), _
    Description("Represents clock's minute hand object.")> _
    Public ReadOnly Property MinuteHand() As Hand
      Get
        Return Me._minuteHand
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), _
    Description("Represents clock's second hand object.")> _
    Public ReadOnly Property SecondHand() As Hand
      Get
        Return Me._secondHand
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), _
    Description("Represents clock's center point object.")> _
    Public ReadOnly Property Center() As Center
      Get
        Return Me._center
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), Description("Represents clock's big (hour) markers object.")> _
    Public ReadOnly Property BigMarkers() As BigMarkers
      Get
        Return Me._bigMarkers
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), Description("Represents clock's small (minute/second) markers object.")> _
    Public ReadOnly Property SmallMarkers() As SmallMarkers
      Get
        Return Me._smallMarkers
      End Get
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    Category("Elements"), Description("Represents clock's symbols object.")> _
    Public ReadOnly Property Symbols() As Symbols
      Get
        Return Me._symbols
      End Get
    End Property

#End Region

    ''' <summary>
    ''' The offset is added to UTC, not to local time, so the default of zero shows UTC.
    ''' </summary>
    <Description("Indicates the clock's Coordinated Universal Time (UTC) offset."), _
    DefaultValue(GetType(TimeSpan), "00:00:00"), _
    Category("Behavior"), _
    Bindable(True), _
    RefreshProperties(RefreshProperties.Repaint)> _
    Public Property UtcOffset() As TimeSpan
      Get
        Return Me.m_timeZoneOffset
      End Get
      Set(ByVal value As TimeSpan)
        Dim stateChanged As Boolean = Not (Me.m_timeZoneOffset = value)

        If stateChanged Then

          If value.Ticks < Int64.MinValue OrElse value.Ticks > Int64.MaxValue Then
            Throw New ArgumentOutOfRangeException("value", value, "Argument value is invalid.")
          End If
          Me.m_timeZoneOffset = value

          ' Recomputes at once so Value and the hands already reflect the new offset when
          ' UtcChanged fires.
          Me.UpdateClockTime()

        End If

        If stateChanged Then
          Me.OnUtcChanged(New EventArgs)
        End If
      End Set
    End Property

    <Description("Indicates the clock's frame color."), _
    DefaultValue(GetType(Color), "Black"), _
    Category("Appearance"), _
    Bindable(True)> _
    Public Property FrameColor() As Color
      Get
        Return Me.m_frameColor
      End Get
      Set(ByVal value As Color)
        Dim stateChanged As Boolean = Not (Me.m_frameColor = value)
        If stateChanged Then
          Me.m_frameColor = value
          Me.Refresh()
        End If

        If stateChanged Then
          Me.OnFrameColorChanged(New EventArgs)
        End If
      End Set
    End Property

    <Description("Indicates whether the clock is updated and running."), _
    Category("Behavior"), _
    DefaultValue(True), _
    Bindable(True)> _
    Public Property UpdateClock() As Boolean
      Get
        ' The running state lives only in the timer; there is no separate field.
        Return Me.UpdateTimer.Enabled
      End Get
      Set(ByVal value As Boolean)
        Dim stateChanged As Boolean = Not Me.UpdateTimer.Enabled.Equals(value)
        If stateChanged Then
          Me.UpdateTimer.Enabled = value
          ' Resynchronizes immediately so a restarted clock does not show the time it stopped at
          ' until the next tick.
          Me.UpdateClockTime()
        End If
        If stateChanged Then
          Me.OnUpdateClockChanged(New EventArgs)
        End If
      End Set
    End Property

    <Description("The clock's border style"), _
    Category("Appearance"), _
    DefaultValue(GetType(BorderStyles), "None"), _
    Bindable(True)> _
    Public Property BorderStyle() As BorderStyles
      Get
        Return Me.m_borderStyle
      End Get
      Set(ByVal value As BorderStyles)
        Dim stateChanged As Boolean = Not (Me.m_borderStyle = value)

        If (stateChanged) Then

          ' Validation happens only when the value differs from the stored one.
          If Not [Enum].IsDefined(GetType(BorderStyles), value) Then
            Throw New InvalidEnumArgumentException("value", CInt(value), GetType(BorderStyles))
          End If

          Me.m_borderStyle = value

          ' The region is rebuilt because the Circle style clips the control to an ellipse.
          Me.SetClockRegion()

        End If

        If stateChanged Then
          Me.Refresh()
          Me.OnBorderStyleChanged(New EventArgs)
        End If
      End Set
    End Property

    <Description("Indicates the clock's update frequency (in milliseconds)."), _
    Category("Behavior"), _
    DefaultValue(1000), _
    Bindable(True)> _
    Public Property UpdateFrequency() As Integer
      Get
        Return Me.UpdateTimer.Interval
      End Get
      Set(ByVal value As Integer)
        ' Accepted range is 1 through 1000 milliseconds.
        If value <= 0 Or value > 1000 Then
          Throw New ArgumentOutOfRangeException("value", value, "Value should be greater than [0] and less or equal to [1000].")
        End If

        ' Math.IEEERemainder rounds the quotient to the nearest integer, so the remainder is zero
        ' exactly when the value divides 1000: 250 gives 1000 − 4×250 = 0 and is accepted, while
        ' 300 gives 1000 − 3×300 = 100 and is rejected.
        If Math.IEEERemainder(1000.0, value) = 0 Then
          Me.UpdateTimer.Interval = value
        Else
          ' A rejected value throws with a multi-line message of sample divisions; the timer
          ' interval is left unchanged.
          Dim sb As New StringBuilder
          sb.AppendLine("位1000 modules & remainder = 0")
          sb.AppendLine("======== ~ ======== ~ ========")
          sb.AppendLine("1000/1 = 1000 & 0")
          sb.AppendLine("1000/2 = 500 & 0")
          sb.AppendLine("1000/3 = 300 & 1")
          sb.AppendLine("1000/4 = 250 & 0")
          sb.AppendLine("1000/5 = 200 & 0")
          sb.AppendLine("1000/6 = 100 & 4")
          sb.AppendLine("1000/7 = 100 & 6")
          sb.AppendLine("1000/8 = 125 & 0")
          sb.AppendLine("1000/9 = 111 & 1")
          sb.AppendLine("1000/10 = 100 & 0")
          sb.AppendLine("1000/11 = 90 & 10")
          sb.AppendLine("1000/12 = 83 & 4")
          sb.AppendLine("1000/13 = 76 & 12")
          sb.AppendLine("1000/14 = 71 & 6")
          sb.AppendLine("1000/15 = 66 & 10")
          sb.Append("1000/16 = 62 & 8")
          Throw New ArgumentException(sb.ToString)
        End If


        ' Raised on every accepted assignment, including one equal to the current interval.
        Me.OnUpdateFrequencyChanged(New EventArgs)
      End Set
    End Property

#Region " Behavior "
    <Category("Behavior")> _
    Public ReadOnly Property Value() As Date
      Get
        ' The time computed by the last UpdateClockTime call, not a live reading; its Kind stays
        ' Utc because it derives from Date.UtcNow.
        Return Me.m_value
      End Get
    End Property

#End Region

#Region " Clock "
    ''' <summary>
    ''' Square frame in client coordinates anchored at the top-left corner.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Rectangle() As RectangleF
      Get
        Return Me.m_frameRectangle
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Radius() As Double
      Get
        Return Me.m_clockRadius
      End Get
    End Property

#End Region

#End Region

#Region " Functions "

#Region " Public "
    ''' <summary>
    ''' Angle is in radians, counterclockwise from the positive x axis; Y is subtracted because
    ''' screen y grows downward. From (50,50) with radius 10, angle 0 gives (60,50) and angle π/2
    ''' gives (50,40).
    ''' </summary>
    Public Shared Function GetPoint(ByVal startPoint As PointF, ByVal angle As Double, ByVal radius As Single) As PointF

      Dim pointY As Single = startPoint.Y - Math.Sin(angle) * radius
      Dim pointX As Single = startPoint.X + Math.Cos(angle) * radius

      Return New PointF(pointX, pointY)
    End Function

#End Region

#Region " Private "

    Private Sub UpdateClockTime()
      ' A Static local in an instance method is kept per Clock instance; starting at -1 guarantees
      ' the first recompute raises TimeChanged, since Second is always 0 to 59.
      Static lastSecond As Integer = -1
      Dim dateTime As Date = Date.UtcNow.AddTicks(Me.m_timeZoneOffset.Ticks)

      Me.m_value = dateTime

      ' Stepping hands or one-second ticks use whole seconds; otherwise the hand moves smoothly,
      ' so 42 s 250 ms gives 42.25.
      If Me.SecondHand.Motion = HandMotion.Step OrElse Me.UpdateFrequency = 1000 Then
        Me.SecondHand.Value = Me.m_value.Second
      Else
        Me.SecondHand.Value = Me.m_value.Second + Me.m_value.Millisecond / 1000.0
      End If

      If Me.MinuteHand.Motion = HandMotion.Step Then
        Me.MinuteHand.Value = Me.m_value.Minute
      Else
        ' A sweeping minute hand includes seconds: 15 min 30 s gives 15.5.
        Me.MinuteHand.Value = Me.m_value.Minute + Me.m_value.Second / 60.0
      End If

      ' The hour hand is always smooth and gets the 0–23 hour as is: 14:30 gives 14.5.
      Me.HourHand.Value = Me.m_value.Hour + Me.m_value.Minute / 60.0

      ' Runs once per whole second regardless of how often ticks arrive.
      If lastSecond <> Me.m_value.Second Then
        lastSecond = Me.m_value.Second
        Me.OnTimeChanged(New System.EventArgs)
      End If
    End Sub

    Private Sub SetClockRectangle()
      ' The side of the square is the smaller dimension: a 200×150 control gives a 150×150 frame
      ' and radius 75.
      If Me.Width < Me.Height Then
        m_frameRectangle = New RectangleF(0, 0, CType(Me.Width, Single), CType(Me.Width, Single))
      ElseIf Me.Width > Me.Height Then
        m_frameRectangle = New RectangleF(0, 0, CType(Me.Height, Single), CType(Me.Height, Single))
      Else
        m_frameRectangle = New RectangleF(0, 0, CType(Me.Width, Single), CType(Me.Width, Single))
      End If
      m_clockRadius = m_frameRectangle.Width / 2
    End Sub

    Private Sub SetClockRegion()
      Dim clockPath As Drawing2D.GraphicsPath

      ' BorderStyles is tested as flags: any value with the Circle bit gets an elliptical region.
      ' Every other value gets a rectangle covering only the square frame, which clips away the
      ' rest of a non-square control.
      If CType(Me.m_borderStyle And BorderStyles.Circle, BorderStyles) <> BorderStyles.None Then
        clockPath = New Drawing2D.GraphicsPath
        With clockPath
          ' Enlarged by one pixel: for a 150 frame the ellipse starts at (-1,-1) with size 151, so
          ' the frame line drawn at 0 to 149 in OnFramePaint falls inside the region.
          .AddEllipse(Me.m_frameRectangle.X - 1, Me.m_frameRectangle.Y - 1, Me.m_frameRectangle.Width + 1, _
          Me.m_frameRectangle.Height + 1)

          .CloseAllFigures()
          Me.Region = New Region(clockPath)
          ' The path is disposed once the Region has been built from it.
          clockPath.Dispose()
        End With
      Else
        clockPath = New Drawing2D.GraphicsPath
        clockPath.AddRectangle(Me.m_frameRectangle)
        clockPath.CloseAllFigures()
        Me.Region = New Region(clockPath)
        clockPath.Dispose()
      End If
    End Sub

#Region " Property Changed "
    Private Sub _bigMarkers_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _bigMarkers.ElementPainting
      RaiseEvent BigMarkerPainting(sender, e)
    End Sub
    Private Sub _smallMarkers_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _smallMarkers.Paint
      RaiseEvent SmallMarkerPainting(sender, e)
    End Sub
    Private Sub _symbols_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles _symbols.ElementPainting
      RaiseEvent SymbolPainting(sender, e)
    End Sub
    ''' <summary>
    ''' Any property change in any of the seven elements repaints the whole clock.
    ''' </summary>
    Private Sub Element_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) _
      Handles _center.PropertyChanged, _hourHand.PropertyChanged, _bigMarkers.MarkerPropertyChanged, _
      _minuteHand.PropertyChanged, _smallMarkers.PropertyChanged, _secondHand.PropertyChanged, _symbols.PropertyChanged
      Me.Refresh()
      RaiseEvent ElementPropertyChanged(sender, e)
    End Sub

#End Region

#End Region

#End Region

#Region " Overrides "

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      ' Remember:
      'If you want to inherit from a Windows control and want to change its behavior, is that ok to call the OnPaint 
      ' method?
      ' Then don't. Paint is the Window's method that says, "Hey, we need to repaint!" Never call OnPaint directly; 
      ' simply call Invalidate. In OnPaint, take the Graphics object and draw the border.
      OnBackgroundPaint(e)
      ' Layers go back to front: background, small markers, big markers, symbols, hour, minute and
      ' second hands, center, then frame. Base OnPaint comes last, so the control's Paint handlers
      ' draw over the finished clock.
      Me.SmallMarkers.DrawMarkers(e)
      OnSmallMarkersPainted(e)
      Me.BigMarkers.PaintMarkers(e)
      OnBigMarkersPainted(e)
      Me.Symbols.Paint(e)
      OnSymbolsPainted(e)
      ' Each Painting method both raises its event and paints the element, so the paired Painted
      ' call follows the drawn element.
      OnHourHandPainting(e)
      OnHourHandPainted(e)
      OnMinuteHandPainting(e)
      OnMinuteHandPainted(e)
      OnSecondHandPainting(e)
      OnSecondHandPainted(e)
      OnCenterPointPainting(e)
      OnCenterPointPainted(e)
      OnFramePaint(e)
      MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
      ' Order matters: the region and the radius both derive from the rectangle computed here.
      Me.SetClockRectangle()
      Me.SetClockRegion()

      ' Every element receives the new radius before the refresh, so all layers scale together.
      Me.Center.ClockRadius = Me.m_clockRadius
      Me.HourHand.ClockRadius = Me.m_clockRadius
      Me.MinuteHand.ClockRadius = Me.m_clockRadius
      Me.SecondHand.ClockRadius = Me.m_clockRadius
      Me.BigMarkers.ClockRadius = Me.m_clockRadius
      Me.SmallMarkers.ClockRadius = Me.m_clockRadius
      Me.Symbols.ClockRadius = Me.m_clockRadius

      Me.Refresh()

    End Sub

    Protected Overridable Sub OnTimeChanged(ByVal e As EventArgs)
      RaiseEvent TimeChanged(Me, e)
    End Sub
    Protected Overridable Sub OnUtcChanged(ByVal e As EventArgs)
      RaiseEvent UtcChanged(Me, e)
    End Sub
    Protected Overridable Sub OnFrameColorChanged(ByVal e As EventArgs)
      RaiseEvent FrameColorChanged(Me, e)
    End Sub
    Protected Overridable Sub OnBorderStyleChanged(ByVal e As EventArgs)
      RaiseEvent BorderStyleChanged(Me, e)
    End Sub
    Protected Overridable Sub OnUpdateFrequencyChanged(ByVal e As EventArgs)
      RaiseEvent UpdateFrequencyChanged(Me, e)
    End Sub
    Protected Overridable Sub OnUpdateClockChanged(ByVal e As EventArgs)
      RaiseEvent UpdateClockChanged(Me, e)
    End Sub
    Protected Overridable Sub OnBackgroundPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent BackgroundPaint(Me, e)
    End Sub
    Protected Overridable Sub OnSmallMarkersPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent SmallMarkersPainted(Me, e)
    End Sub
    Protected Overridable Sub OnBigMarkersPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      ' Unlike the other Painted events, the sender here is the big markers object, not the
      ' control.
      RaiseEvent BigMarkersPainted(Me.BigMarkers, e)
    End Sub
    Protected Overridable Sub OnSymbolsPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent SymbolsPainted(Me, e)
    End Sub
    Protected Overridable Sub OnHourHandPainting(ByVal e As System.Windows.Forms.PaintEventArgs)
      ' A fresh PaintEventArgs wrapping the same Graphics and clip rectangle is shared by the
      ' handlers and the hand's own Paint.
      Using myEventArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)
        RaiseEvent HourHandPainting(Me.HourHand, myEventArgs)
        Me.HourHand.Paint(myEventArgs)
      End Using
    End Sub
    Protected Overridable Sub OnHourHandPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent HourHandPainted(Me.HourHand, e)
    End Sub
    Protected Overridable Sub OnMinuteHandPainting(ByVal e As System.Windows.Forms.PaintEventArgs)
      Using myEventArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)
        RaiseEvent MinuteHandPainting(Me.MinuteHand, myEventArgs)
        Me.MinuteHand.Paint(myEventArgs)
      End Using
    End Sub
    Protected Overridable Sub OnMinuteHandPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent MinuteHandPainted(Me.MinuteHand, e)
    End Sub
    Protected Overridable Sub OnSecondHandPainting(ByVal e As System.Windows.Forms.PaintEventArgs)
      Using myEventArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)
        RaiseEvent SecondHandPainting(Me.SecondHand, myEventArgs)
        Me.SecondHand.Paint(myEventArgs)
      End Using
    End Sub
    Protected Overridable Sub OnSecondHandPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent SecondHandPainted(Me.SecondHand, e)
    End Sub
    Protected Overridable Sub OnCenterPointPainting(ByVal e As System.Windows.Forms.PaintEventArgs)
      Using myEventArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)
        ' The sender here is the control, not the center element.
        RaiseEvent CenterPointPainting(Me, myEventArgs)
        Me.Center.Paint(myEventArgs)
      End Using
    End Sub
    Protected Overridable Sub OnCenterPointPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
      RaiseEvent CenterPointPainted(Me, e)
    End Sub
    Protected Overridable Sub OnFramePaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      ' FramePainting fires before the frame lines, so handler output lies under them;
      ' FramePainted fires after.
      RaiseEvent FramePainting(Me, e)
      Using frameObj As New Pen(Me.FrameColor)

        ' Circle and Rect are checked separately, so a value carrying both bits draws both shapes.
        If CType(Me.m_borderStyle And BorderStyles.Circle, BorderStyles) <> BorderStyles.None Then
          ' Width − 1 keeps the one-pixel line inside the frame: a 150 square draws from 0 to 149.
          e.Graphics.DrawEllipse(frameObj, Me.m_frameRectangle.X, Me.m_frameRectangle.Y, Me.m_frameRectangle.Width - _
          1, Me.m_frameRectangle.Height - 1)
        End If

        If CType(Me.m_borderStyle And BorderStyles.Rect, BorderStyles) <> BorderStyles.None Then
          e.Graphics.DrawRectangle(frameObj, Me.m_frameRectangle.X, Me.m_frameRectangle.Y, Me.m_frameRectangle.Width - _
          1, Me.m_frameRectangle.Height - 1)
        End If

      End Using
      RaiseEvent FramePainted(Me, e)
    End Sub

#End Region

#Region " .ctor "
    Public Sub New()
      MyBase.New()
      Me.InitializeComponent()
      ' The rectangle must be computed before the elements are created, because each receives the
      ' current m_clockRadius. UpdateClockTime runs last because it writes into the hands.
      Me.SetClockRectangle()
      Me._center = New Center(Me.m_clockRadius, 80)
      Me._hourHand = New Hand("Hour", Me.m_clockRadius, 50, 7, 80, 12)
      Me._minuteHand = New Hand("Minute", Me.m_clockRadius, 80, 7, 80, 60)
      Me._secondHand = New Hand("Second", Me.m_clockRadius, 90, 1, 80, 60)
      Me._bigMarkers = New BigMarkers(Me.m_clockRadius, 80)
      Me._smallMarkers = New SmallMarkers(Me.m_clockRadius, 80)
      Me._symbols = New Symbols(Me.m_clockRadius, 80, New Point(0, 0))

      Me.UpdateClockTime()
    End Sub
#End Region

  End Class
End Namespace
