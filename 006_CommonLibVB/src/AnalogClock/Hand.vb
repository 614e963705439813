' Models one hand of an analog clock: it keeps an upright outline around a pivot, rotates a copy
' to the angle its value gives, and draws that copy. Geometry setters rebuild the outline through
' UpdateBasePath, which then calls UpdateMatrix. A new Value only re-runs UpdateMatrix. Both write
' into the same reused _clone that Paint and Path use, and most setters then raise
' PropertyChanged. The GDI+ path and matrix objects are not serialized, so they are recreated
' after deserialization and released by Dispose.
Imports system.Drawing
Imports system.ComponentModel
Imports system.drawing.drawing2d
Imports System.Runtime.Serialization
Namespace AnalogClock
<Serializable(), _
TypeConverter(GetType(CommonLibVB.AnalogClock.ToStringConverter)), _
DebuggerNonUserCode()> _
Public Class Hand
    Implements IElement

#Region " Private Members "

    Private _color As Color
    Private _clockRadius As Single
    Private _visible As Boolean
    Private _relativeRadius As Single
    ''' <summary>
    ''' The upright, unrotated outline; recomputed in place by the Update…BasePath methods and never
    ''' drawn directly.
    ''' </summary>
    <NonSerialized()> _
    Private _basePath As GraphicsPath
    Private _drawObject As DrawingObject
    Private _smoothMode As SmoothMode
    ''' <summary>
    ''' Degrees turned per unit of Value; fixed at construction.
    ''' </summary>
    Private ReadOnly _stepAngle As Integer
    Private _tailRelativeLength As Single
    Private _value As Double
    Private _width As Single
    Private _style As HandStyle

    ''' <summary>
    ''' Reset and reused for every rotation so earlier angles do not accumulate.
    ''' </summary>
    <NonSerialized()> _
    Private _matrix As Matrix
    ''' <summary>
    ''' The rotated copy of _basePath that Paint draws and Path exposes.
    ''' </summary>
    <NonSerialized()> _
    Private _clone As GraphicsPath


#End Region

#Region " IElement Members "

    Friend Property ClockRadius() As Single Implements IElement.ClockRadius
        Get
            Return Me._clockRadius
        End Get
        Set(ByVal value As Single)
            If value < 0 Then _
                Throw New ArgumentOutOfRangeException(StringResources.LookupString(37036), value, StringResources.LookupString(36956))

            ' Rebuilds the outline but, unlike the other geometry setters, raises no
            ' PropertyChanged.
            If Me._clockRadius <> value Then
                Me._clockRadius = value
                Me.UpdateBasePath()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "Black"), _
    Description("Indicates the hand's color."), _
    Category("Appearance")> _
    Public Property Color() As Color
        Get
            Return Me._color
        End Get
        Set(ByVal value As Color)
            ' Color only affects Paint, so no path rebuild is needed.
            If Me._color <> value Then
                Me._color = value
                OnPropertyChanged( _
                                   New PropertyChangedEventArgs(StringResources.LookupString(36969)) _
                                 )
            End If
        End Set
    End Property

    <Category("Appearance"), _
    Description("Indicates the drawing object for the hand.")> _
    Property DrawObject() As DrawingObject
        Get
            Return Me._drawObject
        End Get
        Set(ByVal value As DrawingObject)
            ' Uses DrawingObject's <> operator, which compares both the draw object and the pen
            ' width.
            If Me._drawObject <> value Then
                Me._drawObject = value
                OnPropertyChanged( _
                                   New PropertyChangedEventArgs(StringResources.LookupString(36963)))
            End If
        End Set
    End Property

    <Description("Indicates the hand's width.")> _
    Property Width() As Single
        Get
            Return Me._width
        End Get
        Set(ByVal value As Single)

            ' The range check runs only when the width differs, so re-assigning the current value
            ' never throws; a width below 1 given to the constructor is stored unchecked.
            If Me._width <> value Then
                If value < 1 Then
                    Throw New ArgumentOutOfRangeException(StringResources.LookupString(37036), value, StringResources.LookupString(37518))
                Else
                    Me._width = value
                    Me.UpdateBasePath()
                    OnPropertyChanged(New PropertyChangedEventArgs(StringResources.LookupString(33212)))
                End If
            End If
        End Set
    End Property


    <TypeConverter(GetType(PercentageConverter)), _
    Description("Indicates the hand's relative radius that is directly proportional to the clock's radius.")> _
    Public Property RelativeRadius() As Single
        Get
            Return Me._relativeRadius
        End Get
        Set(ByVal value As Single)
            If Me._relativeRadius <> value Then
                ' Accepts 0 through 1 inclusive; 1 makes the hand reach a full clock radius from
                ' the pivot.
                If value < 0 OrElse value > 1 Then
                    Throw New ArgumentOutOfRangeException(StringResources.LookupString(37036), value, StringResources.LookupString(36888))
                Else
                    Me._relativeRadius = value
                    Me.UpdateBasePath()
                    OnPropertyChanged( _
                                       New PropertyChangedEventArgs(StringResources.LookupString(36907)) _
                                     )
                End If
            End If
        End Set
    End Property


    <DefaultValue(GetType(SmoothMode), "AntiAlias"), _
    Description("Indicates the smoothing mode for the hand.")> _
    Public Property SmoothMode() As SmoothMode
        Get
            Return Me._smoothMode
        End Get
        Set(ByVal value As SmoothMode)
            Dim originalValue As SmoothMode = Me._smoothMode
            If originalValue <> value Then
                ' Paint passes this value to Graphics by numeric cast, so only values defined in
                ' this enum are accepted.
                If Not [Enum].IsDefined(GetType(SmoothMode), value) Then
                    Throw New InvalidEnumArgumentException(StringResources.LookupString(37036), value, GetType(SmoothMode))
                Else
                    Me._smoothMode = value
                    OnPropertyChanged( _
                                       New PropertyChangedEventArgs(StringResources.LookupString(36900)) _
                                     )
                End If
            End If
        End Set
    End Property

    <DefaultValue(0.2F), _
    TypeConverter(GetType(PercentageConverter)), _
    Description("Indicates the hand's tail relative length that is directly proportional to the hand's prime length.")> _
    Property TailRelativeLength() As Single
        Get
            Return Me._tailRelativeLength
        End Get
        Set(ByVal value As Single)
            ' Example: with a prime length of 80, a value of 0.2 gives a tail of 16 behind the
            ' pivot.
            If Me._tailRelativeLength <> value Then
                If value < 0 OrElse value > 1 Then
                    Throw New ArgumentOutOfRangeException(StringResources.LookupString(37036), value, StringResources.LookupString(36888))
                Else
                    Me._tailRelativeLength = value
                    Me.UpdateBasePath()
                    OnPropertyChanged( _
                                       New PropertyChangedEventArgs(StringResources.LookupString(37463)) _
                                     )
                End If
            End If
        End Set
    End Property

    <DefaultValue(GetType(HandStyle), "Regular"), _
    Description("Indicates the hand's style.")> _
    Property Style() As HandStyle
        Get
            Return Me._style
        End Get
        Set(ByVal value As HandStyle)
            Dim originalValue As HandStyle = Me._style
            If originalValue <> value Then
                ' Any defined style other than Arrow is built by UpdateRegularBasePath.
                If Not [Enum].IsDefined(GetType(HandStyle), value) Then
                    Throw New InvalidEnumArgumentException(StringResources.LookupString(37036), value, GetType(HandStyle))
                Else
                    Me._style = value
                    Me.UpdateBasePath()
                    OnPropertyChanged( _
                                       New PropertyChangedEventArgs(StringResources.LookupString(37326)) _
                                     )
                End If
            End If
        End Set
    End Property

    <Description("Indicates the hand's value (time).")> _
    Friend Property Value() As Double
        Get
            Return Me._value
        End Get
        Set(ByVal value As Double)
            ' A new value only rotates the existing outline; no range is enforced, so values past
            ' a full turn keep rotating.
            If Me._value <> value Then
                Me._value = value
                Me.UpdateMatrix()
                OnPropertyChanged( _
                                   New PropertyChangedEventArgs(StringResources.LookupString(37444)) _
                                 )
            End If
        End Set
    End Property

    <DefaultValue(GetType(HandMotion), "Step"), _
    Description("Indicates the hand's move motion. If this property is 'Sweep' than the speed of the hand can be controlled through the clock's 'UpdateFrequency' property.")> _
    Public Property Motion() As HandMotion
        Get
            Return Me._motion
        End Get
        Set(ByVal value As HandMotion)
            ' Validated before the equality test. Within this class Motion is only stored and
            ' announced; nothing reads it while drawing.
            If Not [Enum].IsDefined(GetType(HandMotion), value) Then
                Throw New InvalidEnumArgumentException(StringResources.LookupString(37036), value, GetType(HandMotion))
            Else
                If Me._motion <> value Then
                    Me._motion = value
                    OnPropertyChanged( _
                                       New PropertyChangedEventArgs(StringResources.LookupString(37502)) _
                                     )
                End If
            End If
        End Set
    End Property

    <DefaultValue(True), _
    Description("Indicates whether the hand is visible.")> _
    Public Property Visible() As Boolean
        Get
            Return Me._visible
        End Get
        Set(ByVal value As Boolean)
            ' Paint draws nothing while this is False, but the paths are still kept up to date.
            If Me._visible <> value Then
                Me._visible = value
                OnPropertyChanged( _
                                   New PropertyChangedEventArgs(StringResources.LookupString(37334)) _
                                 )
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private ReadOnly Property BasePath() As GraphicsPath Implements IElement.BasePath
        Get
            Return Me._basePath
        End Get
    End Property
#End Region

#Region " Hand Members "

    <Browsable(False)> _
    ReadOnly Property PivotalPoint() As PointF
        Get
            ' Placed 20 units inside the clock radius on both axes; for example, a radius of 100
            ' gives a pivot of (80, 80).
            Return New PointF(Me._clockRadius - 20, _
                              Me._clockRadius - 20)
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property Angle() As Single
        Get
            ' Example: a step angle of 6 and a value of 15 give 90 degrees, which RotateAt applies
            ' clockwise, so the upright hand then points right.
            Return CSng(CDbl(Me._stepAngle) * Me._value)
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property Length() As Single
        Get
            Return Me.PrimeLength + Me.TailLength
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property PrimeLength() As Single
        Get
            ' Example: radius 100 and relative radius 0.8 give 80; with a tail ratio of 0.2,
            ' TailLength is 16 and Length is 96.
            Return Me._clockRadius * Me._relativeRadius
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property TailLength() As Single
        Get
            Return Me.PrimeLength * Me._tailRelativeLength
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property Path() As GraphicsPath
        Get
            ' Returns the live, reused path object, which changes on every later update and is
            ' disposed with the hand.
            Return Me._clone
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property Name() As String
        Get
            Return Me._name
        End Get
    End Property
#End Region

#Region " Constructors "

    Public Sub New(ByVal name As String, _
                   ByVal clockRadius As Single, _
                   ByVal relativeRadius As Single, _
                   ByVal width As Single, _
                   ByVal tailRelativeLength As Single, _
                   ByVal stepAngle As Integer)
        ' Defaults: black, visible, brush drawing with pen width 1, antialiased, regular style,
        ' step motion.
        Me.New(name, _
               clockRadius, _
               relativeRadius, _
               System.Drawing.Color.Black, _
               True, _
               New DrawingObject(Global.CommonLibVB.AnalogClock.DrawObject.Brush), _
               Global.CommonLibVB.AnalogClock.SmoothMode.AntiAlias, _
               width, _
               tailRelativeLength, _
               stepAngle, _
               HandStyle.Regular, _
               HandMotion.Step)
    End Sub

    Public Sub New(ByVal name As String, _
                   ByVal clockRadius As Single, _
                   ByVal relativeRadius As Single, _
                   ByVal col As Color, _
                   ByVal visible As Boolean, _
                   ByVal drawObject As DrawingObject, _
                   ByVal smoothMode As SmoothMode, _
                   ByVal width As Single, _
                   ByVal tailRelativeLength As Single, _
                   ByVal stepAngle As Integer, _
                   ByVal style As HandStyle, _
                   ByVal motion As HandMotion)
        ' Step 1
        Me._name = name
        ' Fields are written directly, bypassing the setters' range and enum checks and raising no
        ' events.
        Me._clockRadius = clockRadius
        Me._relativeRadius = relativeRadius
        Me._color = col
        Me._visible = visible
        Me._drawObject = drawObject
        Me._smoothMode = smoothMode
        Me._width = width
        Me._tailRelativeLength = tailRelativeLength
        Me._stepAngle = stepAngle
        Me._style = style
        Me._motion = motion

        ' Step 3
        Me._basePath = New GraphicsPath
        ' These objects must exist before UpdateBasePath runs, since it resets _basePath and fills
        ' _clone through _matrix.
        Me._matrix = New Matrix
        Me._clone = New GraphicsPath

        ' Step 4
        Me.UpdateBasePath()
    End Sub

    ''' <summary>
    ''' Runs after deserialization because the NonSerialized path and matrix fields come back as
    ''' Nothing and the rotated copy must be recomputed.
    ''' </summary>
    <OnDeserialized()> _
    Private Sub RestorePaths(ByVal context As StreamingContext)
        Me._basePath = New GraphicsPath
        Me._matrix = New Matrix
        Me._clone = New GraphicsPath
        Me.UpdateBasePath()
    End Sub

#End Region

#Region " Internal Members "

    Friend Sub Paint(ByVal e As PaintEventArgs)
        If Me._visible Then
            ' The caller's smoothing mode is saved here and restored at the end so this hand's
            ' setting does not carry over to later drawing on the same Graphics.
            Dim originalSmoothingMode As SmoothingMode = e.Graphics.SmoothingMode
            e.Graphics.SmoothingMode = CType(Me.SmoothMode, SmoothingMode)

            ' Only a width above 1 gives a widened outline with area to fill or stroke. At width 1
            ' the regular path is a bare line, so it is stroked with a one-unit pen of Color,
            ' ignoring DrawObject and any supplied brush.
            If Me._width > 1 Then
                If Me._drawObject.DrawObject = Global.CommonLibVB.AnalogClock.DrawObject.Brush Then
                    ' A brush supplied with the paint arguments takes precedence over Color for
                    ' both filling and outlining.
                    If e.Brush IsNot Nothing Then
                        e.Graphics.FillPath(e.Brush, Me._clone)
                    Else
                        Dim b As New SolidBrush(Me._color)
                        e.Graphics.FillPath(b, Me._clone)
                        b.Dispose()
                    End If
                Else
                    If e.Brush IsNot Nothing Then
                        Dim p As Pen = _
                            New Pen(e.Brush, Me._drawObject.PenWidth)
                        e.Graphics.DrawPath(p, Me._clone)
                        p.Dispose()
                    Else
                        ' Without a supplied brush, a pen of the hand's Color at DrawObject's
                        ' PenWidth traces the outline.
                        Dim p As New Pen(Me._color, Me._drawObject.PenWidth)
                        e.Graphics.DrawPath(p, Me._clone)
                        p.Dispose()
                    End If
                End If
            Else
                Dim p As New Pen(Me.Color)
                e.Graphics.DrawPath(p, Me._clone)
                p.Dispose()
            End If

            e.Graphics.SmoothingMode = originalSmoothingMode
        End If
    End Sub

#End Region

#Region " Public Members "

    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend Paint.
    ''' </summary>
    Private Sub PaintElement(ByVal e As PaintEventArgs) Implements IElement.Paint
        Me.Paint(e)
    End Sub

    Private Sub UpdateBasePath() Implements IElement.UpdateBasePath
        Select Case Me._style
            Case HandStyle.Arrow : Me.UpdateArrowBasePath()
            Case Else : Me.UpdateRegularBasePath()
        End Select
        ' Always followed by a rotation so _clone matches the rebuilt outline at the current
        ' angle.
        Me.UpdateMatrix()
    End Sub

#Region " Matrix Members "

    Private Sub UpdateMatrix()
        ' The loop runs at most once and acts as a guard: a base path with fewer than two points
        ' throws MemberAccessException instead of being rotated.
        Do While (Me.BasePath.PointCount > 1)
            ' Reset first so RotateAt starts from the identity and angles do not add up across
            ' calls.
            Me._matrix.Reset()

            Me._matrix.RotateAt(Me.Angle, Me.PivotalPoint)

            Me._clone.Reset()
            ' The base path is copied and only the copy is transformed, keeping _basePath upright
            ' for the next rotation.
            Me._clone.AddPath(Me.BasePath, False)
            Me._clone.Transform(Me._matrix)
            Exit Sub
        Loop
        Throw New MemberAccessException(Me.GetType().Name _
                                       & StringResources.LookupString(37495))
    End Sub
#End Region

    Public Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs) Implements IElement.OnPropertyChanged
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IElement.PropertyChanged

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag stops the GDI+ objects from being disposed twice; it is set even when disposing
        ' is False.
        If Not Me.disposedValue Then
            If disposing Then
                Me._basePath.Dispose()
                Me._matrix.Dispose()
                Me._clone.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region " Private Members "

    Private Sub UpdateRegularBasePath()
        ' Step 1 - Reset Path
        Dim handPath As GraphicsPath = Me.BasePath
        handPath.Reset()

        ' Step 2 - Create Point A and Point B
        Dim a As PointF = New PointF(Me.PivotalPoint.X, _
                                     Me.PivotalPoint.Y - Me.PrimeLength)
        Dim b As PointF = New PointF(Me.PivotalPoint.X, _
                                     Me.PivotalPoint.Y + Me.TailLength)

        ' Step 3 - Create a Line Between Point A and Point B
        handPath.AddLine(a, b)

        ' Step 4 - Check Requirements to Invoke 'Widen' Method of 'GraphicsPath' Object
        If Me._width > 1 Then
            ' Step 7 - Invoke 'Widen' Method
            Dim pn As New Pen(System.Drawing.Color.Transparent, Me._width)
            ' Widen replaces the line with the outline of a stroke of the given width; the pen's
            ' colour is irrelevant, only its width shapes the path, so width 4 yields a strip 4
            ' units wide from A to B.
            handPath.Widen(pn)

            ' Step 8 - Release Resources
            pn.Dispose()
        End If

        handPath.CloseAllFigures()
    End Sub

    Private Sub UpdateArrowBasePath()
        ' Four vertices of a diamond: the tip above the pivot, the right shoulder, the tail end
        ' below, and the left shoulder; width 6 puts the shoulders 6 / 2.1 ≈ 2.86 units either
        ' side of the pivot.
        Dim points(3) As PointF
        points(0) = New PointF(Me.PivotalPoint.X, _
                                     Me.PivotalPoint.Y - Me.PrimeLength)
        points(1) = New PointF(Me.PivotalPoint.X + _
                               (Me._width / 2.1F), _
                               Me.PivotalPoint.Y)
        points(2) = New PointF(Me.PivotalPoint.X, _
                               Me.PivotalPoint.Y + Me.TailLength)
        points(3) = New PointF(Me.PivotalPoint.X - _
                               (Me._width / 2.1F), _
                               Me.PivotalPoint.Y)


        Dim handPath As GraphicsPath = Me.BasePath
        ' This shape is never widened, so at width 1 Paint strokes the diamond's outline instead
        ' of filling it.
        handPath.Reset()
        handPath.AddLines(points)
        handPath.CloseAllFigures()

    End Sub

#End Region

#Region " Private Variables "
    ''' <summary>
    ''' Only stored and validated; see Motion.
    ''' </summary>
    Private _motion As HandMotion
    Private ReadOnly _name As String
    ''' <summary>
    ''' Set by Dispose so the GDI+ objects are released at most once.
    ''' </summary>
    Private disposedValue As Boolean

#End Region
End Class
End Namespace
