' Builds and paints the filled or outlined shape at the clock's center. The shape lives in one
' GraphicsPath that is rebuilt whenever a setter changes the clock radius, relative radius or
' style; Paint only reads that path with the current color, drawing object and smoothing mode.
' Most setters raise PropertyChanged only when the value actually changes, so listeners are not
' notified for repeated assignments. The path is not serialized, and it is recreated after
' deserialization.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization

Namespace AnalogClock
    <Serializable(), DebuggerNonUserCode(), TypeConverter(GetType(ToStringConverter))> _
    Public Class Center
        Implements IElement, IDisposable

#Region " Events "
        Public Event PropertyChanged As PropertyChangedEventHandler Implements IElement.PropertyChanged
#End Region

#Region " Variables "
        Private _color As Color
        Private _clockRadius As Single
        Private _visible As Boolean
        Private _relativeRadius As Single
        ''' <summary>
        ''' Excluded from serialization; a deserialized instance rebuilds its path.
        ''' </summary>
        <NonSerialized()> Private _basePath As New GraphicsPath
        Private _drawObject As DrawingObject
        Private _smoothMode As SmoothMode
        Private _style As CenterStyle
        Private disposedValue As Boolean ' Detects redundant calls
#End Region

#Region " Properties "
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Private ReadOnly Property BasePath() As GraphicsPath Implements IElement.BasePath
            Get
                Return _basePath
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ClockRadius() As Single Implements IElement.ClockRadius
            Get
                Return _clockRadius
            End Get
            Set(ByVal value As Single)
                ' A negative radius is rejected. Unlike the other setters, this one rebuilds the
                ' path but raises no PropertyChanged.
                If value < 0.0F Then Throw New ArgumentOutOfRangeException("value", value, "Clock Radius is invalid.")
                If _clockRadius = value Then Return
                _clockRadius = value
                UpdateBasePath()
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(Color), "Black"), Description("Indicates the center's color.")> _
        Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                ' Color is read only by Paint, so a change needs no path rebuild.
                If _color <> value Then
                    _color = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Color"))
                End If
            End Set
        End Property

        <Category("Appearance"), Description("Indicates the drawing object for the center.")> _
        Public Property DrawObject() As DrawingObject
            Get
                Return _drawObject
            End Get
            Set(ByVal value As DrawingObject)
                If _drawObject <> value Then
                    _drawObject = value
                    OnPropertyChanged(New PropertyChangedEventArgs("DrawObject"))
                End If
            End Set
        End Property

        <Category("Layout"), DefaultValue(0.03F), Description("Indicates the center's relative radius that is directly proportional to the clock's radius."), TypeConverter(GetType(PercentageConverter))> _
        Public Property RelativeRadius() As Single
            Get
                Return _relativeRadius
            End Get
            Set(ByVal value As Single)
                If value < 0.0F Then Throw New ArgumentOutOfRangeException("value", value, "Center's relative radius is invalid.")
                ' The accepted range is 0 to 0.5 inclusive; 0.5 itself passes both checks.
                If value > 0.5F Then Throw New ArgumentOutOfRangeException("value", value, "Center's relative radius must be less 0.5.")
                ' Assigning the current value returns before the path is rebuilt or an event is
                ' raised.
                If _relativeRadius = value Then Exit Property
                _relativeRadius = value
                UpdateBasePath()
                OnPropertyChanged(New PropertyChangedEventArgs("RelativeRadius"))
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(SmoothMode), "AntiAlias"), Description("Indicates the smoothing mode for the center.")> _
        Public Property SmoothMode() As SmoothMode
            Get
                Return _smoothMode
            End Get
            Set(ByVal value As SmoothMode)
                If _smoothMode = value Then Exit Property
                ' The check runs after the equality test, so an undefined value is only rejected
                ' when it differs from the stored one.
                If Not [Enum].IsDefined(GetType(SmoothMode), value) Then
                    Throw New InvalidEnumArgumentException("value", CInt(value), GetType(SmoothMode))
                End If
                _smoothMode = value
                OnPropertyChanged(New PropertyChangedEventArgs("SmoothMode"))
            End Set
        End Property

        <Category("Appearance"), DefaultValue(True), Description("Indicates whether the center is visible.")> _
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If _visible = value Then Exit Property
                _visible = value
                OnPropertyChanged(New PropertyChangedEventArgs("Visible"))
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(CenterStyle), "Regular"), Description("Indicates the center's style."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Style() As CenterStyle
            Get
                Return _style
            End Get
            Set(ByVal value As CenterStyle)
                If _style = value Then Exit Property
                If [Enum].IsDefined(GetType(CenterStyle), value) = False Then
                    Throw New InvalidEnumArgumentException("value", CInt(value), GetType(CenterStyle))
                End If
                _style = value
                ' Regular and turned styles produce different outlines, so the path must be
                ' rebuilt before listeners are told.
                UpdateBasePath()
                OnPropertyChanged(New PropertyChangedEventArgs("Style"))
            End Set
        End Property

        <Browsable(False)> _
        ReadOnly Property Angle() As Single
            Get
                Return 0.0F
            End Get
        End Property

        <Browsable(False)> _
        ReadOnly Property Name() As String
            Get
                Return "Center"
            End Get
        End Property

        <Browsable(False)> _
        ReadOnly Property PivotalPoint() As PointF
            Get
                ' Both coordinates subtract the same constant from the clock radius, so the pivot
                ' lies on the diagonal of the clock's square.
                Return New PointF(_clockRadius - NumericConstants.bcd(23), _clockRadius - NumericConstants.bcd(23))
            End Get
        End Property

        <Browsable(False)> _
        ReadOnly Property Path() As GraphicsPath
            Get
                Return _basePath
            End Get
        End Property

        <Browsable(False)> _
        ReadOnly Property Radius() As Single
            Get
                ' This is the absolute size of the center. For example, clock radius 100 and
                ' relative radius 0.03 give 3.
                Return _clockRadius * _relativeRadius
            End Get
        End Property
#End Region

        Public Sub New(ByVal clockRadius As Single, ByVal relativeRadius As Single)
            Me.New(Color.Black, CenterStyle.Regular, True, clockRadius, relativeRadius, New DrawingObject(Global.CommonLibVB.AnalogClock.DrawObject.Fill), SmoothMode.AntiAlias)
        End Sub

        ''' <summary>
        ''' Fields are assigned directly, bypassing the setters' range and enum checks and raising
        ''' no events.
        ''' </summary>
        Public Sub New(ByVal col As Color, ByVal style As CenterStyle, ByVal visible As Boolean, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal drawObject As DrawingObject, ByVal smoothMode As SmoothMode)
            _color = col
            _style = style
            _visible = visible
            _clockRadius = clockRadius
            _relativeRadius = relativeRadius
            _drawObject = drawObject
            _smoothMode = smoothMode
            ' This runs last because the shape depends on style, clock radius and relative radius,
            ' which must all be assigned first.
            UpdateBasePath()
        End Sub

        Friend Sub Paint(ByVal e As PaintEventArgs) Implements IElement.Paint
            If _visible = False Then Return
            With e.Graphics
                ' This clears any transform left by a previously painted element, so the path,
                ' built in clock coordinates, is drawn unrotated.
                .ResetTransform()
                Dim oldMode As SmoothingMode = e.Graphics.SmoothingMode
                ' The cast maps the element's own smoothing enum onto GDI+ SmoothingMode by
                ' underlying value. The caller's mode is restored after drawing.
                e.Graphics.SmoothingMode = CType(_smoothMode, SmoothingMode)
                If _drawObject.DrawObject = Global.CommonLibVB.AnalogClock.DrawObject.Fill Then
                    ' A brush already present on the paint arguments takes precedence over the
                    ' stored color. A locally created brush is disposed right after use.
                    If e.Brush Is Nothing Then
                        Dim brush As New SolidBrush(_color)
                        e.Graphics.FillPath(brush, _basePath)
                        brush.Dispose()
                    Else
                        e.Graphics.FillPath(e.Brush, _basePath)
                    End If
                Else
                    If e.Brush Is Nothing Then
                        ' For outline drawing, the pen width comes from the drawing object whether
                        ' the pen is built from the color or from the supplied brush.
                        Dim pen As New Pen(_color, _drawObject.PenWidth)
                        e.Graphics.DrawPath(pen, _basePath)
                        pen.Dispose()
                    Else
                        Dim pen As New Pen(e.Brush, _drawObject.PenWidth)
                        e.Graphics.DrawPath(pen, _basePath)
                        pen.Dispose()
                    End If
                End If
                e.Graphics.SmoothingMode = oldMode
            End With
        End Sub

        Private Sub UpdateBasePath() Implements IElement.UpdateBasePath
            ' Every style other than Regular falls through to the turned shape.
            If _style = CenterStyle.Regular Then
                DrawRegular()
            Else
                DrawTurned()
            End If
        End Sub

        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs) Implements IElement.OnPropertyChanged
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        <OnDeserialized()> _
        Private Sub RestoreBasePath(ByVal context As StreamingContext)
            ' Field initializers do not run during deserialization, and the path field is excluded
            ' from the stream. It would therefore be Nothing here, and UpdateBasePath would fail
            ' without this new instance.
            _basePath = New GraphicsPath
            UpdateBasePath()
        End Sub

#Region " IDisposable "
        ''' <summary>
        ''' Releases the unmanaged resources used by the Center and optionally releases the managed resources.
        ''' </summary>
        ''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' The flag is set even when disposing is false, so any later call does nothing. The
            ' path is released only on the managed (disposing) branch.
            If Not Me.disposedValue Then
                If disposing Then
                    _basePath.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Releases all resources used by the Center.
        ''' </summary>
        ''' <remarks>
        ''' Calling <see cref="Dispose">Dispose</see> allows the resources used by the Center to be reclaimed,
        ''' which reduces memory usage. However, you can't call Dispose before you are through using the Center.
        ''' Once you call Dispose, the Center is no longer usable; if you try to reference the Center,
        ''' you will get an error. Instead of being disposed explicitly, an object's resources should be disposed
        ''' in its destructor. However, for destructors to be called, the garbage collector must assign the object
        ''' to the freachable queue and this does not always occur. Some objects, such as a file handle, can consume
        ''' a finite resource and should be freed at the earliest possible moment instead of waiting for the garbage
        ''' collector. In such cases, use the Dispose method of that type to free the handle. The method can also be
        ''' called by other methods that free their own resources (such as the one above) before returning to their
        ''' caller. For example, using the Dispose method on objects such as Font, Brush, Graphics, etc.
        ''' </remarks>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region " Shape "

        Private Sub DrawRegular()
            Dim scale As Single = Radius
            _basePath.Reset()
            ' The ellipse's bounding square is centered on the pivot with side twice the radius.
            ' With radius 3, it spans pivot minus 3 to pivot plus 3 on each axis.
            _basePath.AddEllipse(New RectangleF(PivotalPoint.X - scale, PivotalPoint.Y - scale, scale * 2.0F, scale * 2.0F))
            ' Reset is called first because the path object is reused. Without it, each rebuild
            ' would append another figure.
            _basePath.CloseAllFigures()
        End Sub

        Private Sub DrawTurned()
            With BasePath
                ' sqrt(R²/2)·2 equals R·√2, the side of a square whose corners lie on a circle of
                ' radius R. For R = 10, s ≈ 14.14 and the diagonal is 20.
                Dim s As Single = Math.Sqrt((Radius ^ 2) / 2.0F) * 2.0F
                ' The square is centered on the pivot point.
                Dim r As New RectangleF(PivotalPoint.X - (s / 2.0F), PivotalPoint.Y - (s / 2.0F), s, s)
                .Reset()
                .AddRectangle(r)
                Using m As New System.Drawing.Drawing2D.Matrix
                    ' Transform rotates only what is already in the path, the first square, by 22
                    ' degrees about the pivot. The second AddRectangle then adds an unrotated
                    ' copy, giving two overlapping squares offset by that angle.
                    m.RotateAt(22.0F, PivotalPoint)
                    .Transform(m)
                    .AddRectangle(r)
                    ' Flatten turns curves into line segments. Winding fill then makes the overlap
                    ' of the two squares fill as one solid area instead of leaving it as a hole,
                    ' as alternate filling would.
                    .Flatten()
                    .FillMode = FillMode.Winding
                    .CloseAllFigures()
                End Using
            End With
        End Sub

#End Region

    End Class
End Namespace
