' Defines one tick mark on an analog clock face. A Marker stores its size as fractions of the
' clock radius and keeps a cached GraphicsPath that it rebuilds whenever a size or style setting
' changes. It paints that path rotated about a pivot point to its angle. Setters validate the
' value, store it, rebuild the path when the shape depends on it, then raise PropertyChanged and
' forward the change to the owning BigMarkers or SmallMarkers held in Subscriber. MarkerConverter
' writes markers out as designer constructor calls, MarkerArrayEditor edits marker arrays, and
' PaintEventArgs carries an optional brush that overrides the marker's color.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Runtime.Serialization

Namespace AnalogClock
    ''' <summary>
    ''' A marker.
    ''' </summary>
    <Serializable()> <System.Diagnostics.DebuggerNonUserCode()> <TypeConverter(GetType(MarkerConverter))> Public Class Marker
        Implements IElement

#Region "Events, Variables, Properties"

        ''' <summary>
        ''' GraphicsPath is not serialized; RestorePath recreates and refills it after
        ''' deserialization.
        ''' </summary>
        <NonSerialized()> Private _path As GraphicsPath

        Private _drawObject As DrawingObject
        Private _smoothMode As SmoothMode

        ''' <summary>
        ''' Name and angle are fixed at construction; angle drives only the rotation in Paint, never
        ''' the path shape.
        ''' </summary>
        Private ReadOnly _angle As Single
        Private ReadOnly _name As String
        ''' <summary>
        ''' RelativeRadius is a fraction of _clockRadius and RelativeLength a fraction of the
        ''' resulting Radius, so all path coordinates scale with the clock size.
        ''' </summary>
        Private _width, _relativeLength, _relativeRadius, _clockRadius As Single
        Private _color As Color
        Private _style As MarkerStyle
        Private _visible As Boolean

        ''' <summary>
        ''' Owner that receives forwarded change notifications; it is not serialized, so a
        ''' deserialized marker forwards nothing until Subscriber is set again.
        ''' </summary>
        <NonSerialized()> Private _subscriber As Object

        Public Event PropertyChanged As PropertyChangedEventHandler Implements IElement.PropertyChanged

        ''' <summary>
        ''' Exposes the cached path through IElement; it is the same object as Path, so callers see
        ''' each rebuild in place.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Private ReadOnly Property BasePath As GraphicsPath Implements IElement.BasePath
            Get
                Return _path
            End Get
        End Property

        Public Property ClockRadius As Single Implements IElement.ClockRadius
            Get
                Return _clockRadius
            End Get
            Set(value As Single)
                ' Values below 0.1 throw; an equal value returns early, so the path is not rebuilt
                ' needlessly. This setter rebuilds the path but raises no PropertyChanged.
                If value < 0.1F Then
                    Throw New ArgumentOutOfRangeException("value", value, "A marker’s ClockRadius must be >= 10.")
                End If

                If _clockRadius = value Then Return
                _clockRadius = value

                UpdateBasePath()
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the color.
        ''' </summary>
        ''' <value>The color.</value>
        <Description("Indicates the marker's color."), Category("Appearance")>
        <DefaultValue(GetType(Color), "Black")>
        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                ' Color is read only at paint time, so changing it needs no path rebuild.
                Dim changed As Boolean = (_color <> value)
                If changed Then
                    _color = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Color"))
                End If
            End Set
        End Property

        <Description("Indicates the drawing object for the marker."), Category("Appearance")>
        Public Property DrawObject As DrawingObject
            Get
                Return _drawObject
            End Get
            Set(value As DrawingObject)
                Dim changed As Boolean = (_drawObject <> value)
                If changed Then
                    _drawObject = value
                    OnPropertyChanged(New PropertyChangedEventArgs("DrawObject"))
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the relative radius.
        ''' </summary>
        ''' <value>The relative radius.</value>
        <Description("Indicates the marker's relative radius(from the center point to the marker) that is directly proportional to the clock's radius."), Category("Layout")>
        <TypeConverter(GetType(PercentageConverter))>
        Public Property RelativeRadius As Single
            Get
                Return _relativeRadius
            End Get
            Set(value As Single)
                ' The accepted range is 0.1 to 1 inclusive. The path is rebuilt before the event
                ' fires, so listeners that repaint draw the new shape.
                If value < 0.1F OrElse value > 1 Then
                    Throw New ArgumentOutOfRangeException("value", value, "Must be between 0.1 and 1")
                End If
                If _relativeRadius = value Then Return
                _relativeRadius = value

                UpdateBasePath()

                OnPropertyChanged(New PropertyChangedEventArgs("RelativeRadius"))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the smoothing mode.
        ''' </summary>
        ''' <value>The smoothing mode.</value>
        <Description("Indicates the smoothing mode for the marker."), Category("Appearance")>
        <DefaultValue(GetType(SmoothMode), "AntiAlias")>
        Public Property SmoothMode As SmoothMode
            Get
                Return _smoothMode
            End Get
            Set(value As SmoothMode)
                ' The equality test runs before the enum check, so re-assigning the current value
                ' returns without validation or an event.
                If _smoothMode = value Then Return
                If Not [Enum].IsDefined(GetType(SmoothMode), value) Then
                    Throw New InvalidEnumArgumentException("value", value, GetType(SmoothMode))
                End If
                _smoothMode = value

                OnPropertyChanged(New PropertyChangedEventArgs("SmoothMode"))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the visible.
        ''' </summary>
        ''' <value>The visible.</value>
        <Description("Indicates whether the marker is visible."), Category("Appearance")>
        <DefaultValue(True)>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If _visible = value Then Return
                _visible = value

                OnPropertyChanged(New PropertyChangedEventArgs("Visible"))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the relative length.
        ''' </summary>
        ''' <value>The relative length.</value>
        <Description("Indicates the marker's relative length that is directly proportional to the markers radius."), Category("Layout")>
        <TypeConverter(GetType(PercentageConverter))>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property RelativeLength As Single
            Get
                Return _relativeLength
            End Get
            Set(value As Single)
                ' Same 0.1 to 1 inclusive range as RelativeRadius. The length is measured inward
                ' from the marker's outer end.
                If value < 0.1F OrElse value > 1 Then
                    Throw New ArgumentOutOfRangeException("value", value, "Must be between 0.1 and 1")
                End If
                If _relativeLength = value Then Return
                _relativeLength = value

                UpdateBasePath()

                OnPropertyChanged(New PropertyChangedEventArgs("RelativeLength"))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the width.
        ''' </summary>
        ''' <value>The width.</value>
        <Description("Indicates the marker's width."), Category("Layout")>
        <DefaultValue(1.0F)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                ' Width 1 is the threshold: at exactly 1 the small style stays an unwidened line
                ' and Paint strokes it with a default pen.
                If value < 1 Then
                    Throw New ArgumentOutOfRangeException("value", value, "Must be greater than 2.9")
                End If
                If _width = value Then Return
                _width = value

                UpdateBasePath()

                OnPropertyChanged(New PropertyChangedEventArgs("Width"))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the style.
        ''' </summary>
        ''' <value>The style.</value>
        <Description("Indicates the marker's style."), Category("Appearance")>
        <DefaultValue(GetType(MarkerStyle), "Regular")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Style As MarkerStyle
            Get
                Return _style
            End Get
            Set(value As MarkerStyle)
                ' Style decides which Update*Path routine builds the shape, so every change
                ' rebuilds the path.
                If _style = value Then Return
                If Not [Enum].IsDefined(GetType(MarkerStyle), value) Then
                    Throw New InvalidEnumArgumentException("value", value, GetType(MarkerStyle))
                End If
                _style = value

                UpdateBasePath()

                OnPropertyChanged(New PropertyChangedEventArgs("Style"))
            End Set
        End Property

        ''' <summary>
        ''' Set by the owning collection; OnPropertyChanged checks its runtime type to decide where
        ''' to forward changes.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend Property Subscriber As Object
            Get
                Return _subscriber
            End Get
            Set(value As Object)
                _subscriber = value
            End Set
        End Property

        <Browsable(False)> Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property Angle As Single
            Get
                Return _angle
            End Get
        End Property

        ''' <summary>
        ''' Rotation centre for Paint; both coordinates are the same offset from _clockRadius, so
        ''' the pivot lies on the diagonal of the clock's bounding square.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property PivotalPoint As PointF
            Get
                Return New PointF(_clockRadius - Global.Constants.bcd(23), _clockRadius - Global.Constants.bcd(23))
            End Get
        End Property

        ''' <summary>
        ''' Distance from the clock centre to the marker's outer end, e.g. clock radius 100 ×
        ''' relative radius 0.9 = 90.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property Radius As Single
            Get
                Return _clockRadius * _relativeRadius
            End Get
        End Property

        ''' <summary>
        ''' Marker extent along the radius, e.g. Radius 90 × relative length 0.1 = 9.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property Length As Single
            Get
                Return Radius * _relativeLength
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property Path As GraphicsPath
            Get
                Return _path
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Convenience overload that builds a hidden, small, filled, anti-aliased marker.
        ''' </summary>
        Sub New(name As String, clockRadius As Single, relativeRadius As Single, angle As Single,
                col As Color, width As Single, relativeLength As Single)
            Me.New(name, angle, col, MarkerStyle.Small, False, clockRadius, width, relativeLength, relativeRadius,
                   New DrawingObject(CommonLibVB.AnalogClock.DrawObject.FillShape), SmoothMode.AntiAlias)
        End Sub

        ''' <summary>
        ''' Same as the overload above, but with the visibility supplied by the caller.
        ''' </summary>
        Sub New(name As String, clockRadius As Single, relativeRadius As Single, angle As Single,
                col As Color, width As Single, relativeLength As Single, visible As Boolean)
            Me.New(name, angle, col, MarkerStyle.Small, visible, clockRadius, width, relativeLength, relativeRadius,
                   New DrawingObject(CommonLibVB.AnalogClock.DrawObject.FillShape), SmoothMode.AntiAlias)
        End Sub

        ''' <summary>
        ''' Primary constructor; it writes the fields directly, so none of the setters' range checks
        ''' or change events apply here.
        ''' </summary>
        Sub New(name As String, angle As Single, col As Color, style As MarkerStyle, visible As Boolean,
                clockRadius As Single, width As Single, relativeLength As Single, relativeRadius As Single,
                drawObject As DrawingObject, smoothMode As SmoothMode)
            _name = name
            _angle = angle
            _color = col
            _style = style
            _visible = visible

            _clockRadius = clockRadius
            _width = width
            _relativeLength = relativeLength
            _relativeRadius = relativeRadius
            _drawObject = drawObject
            _smoothMode = smoothMode

            ' The path must exist before UpdateBasePath, because every Update*Path routine resets
            ' it in place.
            _path = New GraphicsPath()
            UpdateBasePath()
        End Sub

        ''' <summary>
        ''' Runs after the serialized fields are restored, so the rebuild sees the saved style and
        ''' sizes.
        ''' </summary>
        <OnDeserialized()>
        Private Sub RestorePath(context As StreamingContext)
            _path = New GraphicsPath()
            UpdateBasePath()
        End Sub

        ''' <summary>
        ''' Draws the cached path under a rotation about PivotalPoint; a hidden marker draws
        ''' nothing.
        ''' </summary>
        Friend Sub Paint(e As PaintEventArgs)
            If Visible = False Then Return
            e.Graphics.SmoothingMode = CType(_smoothMode, System.Drawing.Drawing2D.SmoothingMode)
            Using mat As New Matrix
                ' The transform is cleared before and after drawing so this marker's rotation does
                ' not leak into other elements drawn on the same Graphics.
                e.Graphics.ResetTransform()
                mat.RotateAt(Global.Constants.bcd(32) - _angle, PivotalPoint)
                e.Graphics.Transform = mat

                ' Wide markers honour DrawObject: either fill the path or stroke it with the
                ' drawing object's pen width. A brush supplied in the event args takes precedence
                ' over _color in both cases.
                If _width > 1 Then
                    If _drawObject.DrawObject = CommonLibVB.AnalogClock.DrawObject.FillShape Then
                        If e.Brush IsNot Nothing Then
                            e.Graphics.FillPath(e.Brush, _path)
                        Else
                            Using b As New SolidBrush(_color)
                                e.Graphics.FillPath(b, _path)
                            End Using
                        End If
                    Else
                        If e.Brush IsNot Nothing Then
                            Using p As New Pen(e.Brush, _drawObject.PenWidth)
                                e.Graphics.DrawPath(p, _path)
                            End Using
                        Else
                            Using p As New Pen(_color, _drawObject.PenWidth)
                                e.Graphics.DrawPath(p, _path)
                            End Using
                        End If
                    End If
                Else
                    ' Thin markers are always stroked with a default-width pen in the marker's own
                    ' color, ignoring DrawObject and any brush in the event args.
                    Using p As New Pen(_color)
                        e.Graphics.DrawPath(p, _path)
                    End Using
                End If
                e.Graphics.ResetTransform()
            End Using
        End Sub

        Private Sub PaintElement(e As PaintEventArgs) Implements IElement.Paint
            Paint(e)
        End Sub

        ''' <summary>
        ''' Animated and Regular have their own builders; any other style value, including Small,
        ''' falls through to the small-line builder.
        ''' </summary>
        Private Sub UpdateBasePath() Implements IElement.UpdateBasePath

            Select Case _style
                Case MarkerStyle.Animated
                    UpdateAnimatedPath()
                    Return
                Case MarkerStyle.Regular
                    UpdateRegularPath()
                    Return
            End Select

            UpdateSmallPath()
        End Sub

        ''' <summary>
        ''' Builds a vertical segment at the pivot's X from the outer end inward. With clock radius
        ''' 100, Radius 90 and Length 9, it runs from Y 10 to Y 19 before rotation.
        ''' </summary>
        Private Sub UpdateSmallPath()
            Dim x, y, xp, yp, pw As Single
            Dim p1, p2 As PointF

            With PivotalPoint
                x = .X
                y = ClockRadius - Radius
                xp = .X
                yp = ClockRadius - (Radius - Length)
            End With


            p1 = New PointF(x, y)
            p2 = New PointF(xp, yp)

            With _path
                .Reset()
                .AddLine(p1, p2)

                ' Widening turns the zero-width line into a filled outline _width wide, so Paint
                ' can fill it; the pen color does not matter because only the pen's width is used.
                If _width > 1 Then
                    pw = _width
                    Using p As New Pen(Color.Transparent, pw)
                        _path.Widen(p)
                    End Using
                End If
                .CloseAllFigures()
            End With
        End Sub

        ''' <summary>
        ''' Builds a triangle whose base, _width wide, sits at the outer end and whose apex points
        ''' inward at the inner end.
        ''' </summary>
        Private Sub UpdateAnimatedPath()
            Dim x, y, xp, yp As Single
            Dim p1, p2 As PointF

            With PivotalPoint
                x = .X
                y = ClockRadius - Radius
                xp = .X
                yp = ClockRadius - (Radius - Length)
            End With

            p1 = New PointF(x, y)
            p2 = New PointF(xp, yp)

            ' Three points: two base corners and the apex.
            Dim points() As PointF = New PointF(2) {}

            ' With X = 50 and width 4, the base corners fall at X 48 and X 52 on the outer Y.
            points(1) = New PointF(p1.X - _width / 2, p1.Y)
            points(0) = New PointF(p1.X + _width / 2, p1.Y)

            points(2) = p2
            With _path
                .Reset()
                .AddLines(points)
                .CloseAllFigures()
            End With
        End Sub

        ''' <summary>
        ''' Builds an ellipse whose bounding box is _width wide and Length tall, hanging inward from
        ''' the outer end. Example: width 4, Length 9 and outer Y 10 give a box from X−2 to X+2 and
        ''' Y 10 to Y 19.
        ''' </summary>
        Private Sub UpdateRegularPath()
            Dim x, y, w, h As Single
            Dim r As RectangleF
            Dim p1 As PointF

            With PivotalPoint
                x = .X
                y = ClockRadius - Radius
            End With
            p1 = New PointF(x, y)

            With PivotalPoint
                With New PointF(.X, ClockRadius - (Radius - Length))
                    w = _width
                    h = Length
                    ' Only p1 and Length are used; the inner point built by the enclosing With is
                    ' not referenced.
                    r = New RectangleF(p1.X - _width / 2, p1.Y, w, h)
                End With
            End With


            With BasePath
                .Reset()
                .AddEllipse(r)
                .CloseAllFigures()
            End With

        End Sub


        ''' <summary>
        ''' Raises the PropertyChanged Event.
        ''' </summary>
        ''' <param name="e">An EventArgs that contains the event data.</param>
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            ' Local event handlers run first; then the change goes to at most one owner, chosen by
            ' its runtime type. A null or other subscriber receives nothing further.
            RaiseEvent PropertyChanged(Me, e)

            If TypeOf _subscriber Is BigMarkers Then
                DirectCast(_subscriber, BigMarkers).OnMarkerPropertyChanged(Me, e)
                Return
            End If

            If TypeOf _subscriber Is SmallMarkers Then
                DirectCast(_subscriber, SmallMarkers).ForwardPropertyChanged(Me, e)
                Return
            End If
        End Sub

        ''' <summary>
        ''' Routes IElement's notification request through the overridable OnPropertyChanged, so
        ''' overrides also see it.
        ''' </summary>
        Private Sub OnElementPropertyChanged(e As PropertyChangedEventArgs) Implements IElement.OnPropertyChanged
            OnPropertyChanged(e)
        End Sub
#Region "IDisposable Support"

        ''' <summary>
        ''' Set after the first Dispose call so later calls skip disposing the path again.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Only the managed GraphicsPath is released, and only when called with disposing True.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _path.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub


        Public Sub Dispose()
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace

''' <summary>
''' Collection editor for Marker arrays in the property grid; it allows removing and selecting one
''' item, while CreateInstance throws, so adding an item fails with an exception.
''' </summary>
<System.Diagnostics.DebuggerNonUserCode()> Friend Class MarkerArrayEditor
    Inherits ArrayEditor

    Public Sub New()
        MyBase.New(GetType(CommonLibVB.AnalogClock.Marker()))
    End Sub

    Protected Overrides Function CanRemoveInstance(value As Object) As Boolean
        Return True
    End Function

    Protected Overrides Function CreateInstance(itemType As Type) As Object
        Throw New InvalidOperationException()
    End Function

    Protected Overrides Function CanSelectMultipleInstances() As Boolean
        Return False
    End Function
End Class

Namespace AnalogClock

    ''' <summary>
    ''' Expands a marker in the property grid, turns it into a constructor call for designer code
    ''' generation, and renders it as short text.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Friend Class MarkerConverter
        Inherits ExpandableObjectConverter


        Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
            ' InstanceDescriptor support lets the designer serialize a marker as a `New
            ' Marker(...)` call.
            If (destinationType Is GetType(InstanceDescriptor)) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
            If Object.ReferenceEquals(destinationType, Nothing) Then

                Throw New ArgumentNullException("destinationType")
            End If

            Dim m = TryCast(value, Marker)

            If m IsNot Nothing Then
                If destinationType Is GetType(InstanceDescriptor) Then

                    Dim result As InstanceDescriptor = Nothing
                    Dim ctor As ConstructorInfo

                    ' The full constructor is tried first, so its descriptor carries every
                    ' setting. The shorter constructor lookups are reached only if this match
                    ' fails, and they drop the style, drawing object and smoothing mode.
                    ctor = GetType(Marker).GetConstructor(New Type() {GetType(String), GetType(Single), GetType(Color), GetType(MarkerStyle), GetType(Boolean), GetType(Single), GetType(Single), GetType(Single), GetType(Single), GetType(DrawingObject), GetType(SmoothMode)})

                    If ctor IsNot Nothing Then
                        result = New InstanceDescriptor(ctor, New Object() {m.Name, m.Angle, m.Color, m.Style, m.Visible,
            m.ClockRadius, m.Width, m.RelativeLength, m.RelativeRadius, m.DrawObject, m.SmoothMode})
                    End If

                    If result IsNot Nothing Then
                        Return result
                    End If

                    ctor = GetType(Marker).GetConstructor(New Type() {GetType(String), GetType(Single), GetType(Single), GetType(Single), GetType(Color), GetType(Single), GetType(Single), GetType(Boolean)})

                    If ctor IsNot Nothing Then
                        result = New InstanceDescriptor(ctor, New Object() {m.Name, m.ClockRadius,
                                                                            m.RelativeRadius, m.Angle, m.Color,
                                                                            m.Width, m.RelativeLength, m.Visible})
                    End If

                    If result IsNot Nothing Then
                        Return result
                    End If

                    ctor = GetType(Marker).GetConstructor(New Type() {GetType(String), GetType(Single), GetType(Single), GetType(Single), GetType(Color), GetType(Single), GetType(Single)})

                    If ctor IsNot Nothing Then
                        result = New InstanceDescriptor(ctor, New Object() {m.Name, m.ClockRadius,
                                                                            m.RelativeRadius, m.Angle, m.Color, m.Width, m.RelativeLength})
                    End If

                    If result IsNot Nothing Then
                        Return result
                    End If
                End If
            End If

            ' Text form shows only the angle, e.g. angle 30 becomes "Marker 30°", converted with
            ' the current culture by CStr.
            If (destinationType Is GetType(String)) AndAlso (m IsNot Nothing) Then

                Return "Marker " & CStr(m.Angle) & "°"
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

    ''' <summary>
    ''' Paint arguments that add an optional brush; Marker.Paint uses it in place of the marker's
    ''' color for wide markers.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Class PaintEventArgs
        Inherits System.Windows.Forms.PaintEventArgs

        Private myBrush As Brush

        Sub New(graphics As Graphics, clipRectangle As Rectangle)
            MyBase.New(graphics, clipRectangle)
        End Sub

#Region "Events, Variables, Properties"

        Public Property Brush As Brush
            Get
                Return myBrush
            End Get
            Set(value As Brush)
                ' The arguments keep a clone and dispose any previous clone, so the caller keeps
                ' ownership of the brush it passed in. Nothing is ignored, so a brush once set
                ' cannot be cleared.
                If value IsNot Nothing Then
                    Dim oldBrush As Brush = myBrush
                    myBrush = CType(value.Clone(), Brush)
                    If oldBrush IsNot Nothing Then oldBrush.Dispose()

                End If
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The owned brush clone is released only on an explicit Dispose; the base class is
        ''' disposed in every case through the Finally block.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            Try
                If Not disposing Then
                    Return
                End If
                If myBrush IsNot Nothing Then
                    myBrush.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub
    End Class
End Namespace
