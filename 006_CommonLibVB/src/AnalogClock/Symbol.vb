' Represents one label on an analog clock face, holding its text, font, color, placement and text
' rendering hint, and drawing itself at a fixed angle around a pivot derived from the clock
' radius. Setters for appearance and layout values, when the value actually changes, pass a
' PropertyChanged notification to the owning Symbols collection through OnPropertyChanged, so
' Owner must be assigned before those setters run. Paint either centers upright text on a point
' from Clock.GetPoint or rotates the graphics so the text turns with the dial. SymbolConverter
' lets the designer rebuild a symbol through the twelve-argument constructor and shows it as text.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace AnalogClock

<TypeConverter(GetType(SymbolConverter))> _
<Serializable()> _
Public Class Symbol
    Implements IDisposable

    Friend Event PropertyChanged As PropertyChangedEventHandler

#Region "Fields"
    ''' <summary>
    ''' Angle in degrees, fixed at construction; Paint converts it to radians for the upright case
    ''' and uses it directly as a rotation for the rotated case.
    ''' </summary>
    Private ReadOnly _angle As Single
    Private _text As String
    Private _font As Font
    Private _color As Color
    Private _offset As Point
    Private _visible As Boolean
    ''' <summary>
    ''' Not serialized, so after deserialization Owner is Nothing and must be reassigned before any
    ''' notifying setter is called, because OnPropertyChanged reads it.
    ''' </summary>
    <NonSerialized()> _
    Private _symbols As Symbols
    Private _clockRadius As Single
    Private _relativeRadius As Single
    Private _upRight As Boolean
    Private _style As SymbolStyle
    Private ReadOnly _index As Integer
    Private _rendering As TextRenderingHint

    ''' <summary>
    ''' Indexed by _index, with index 0 as the twelve o'clock entry; the Style setter and the short
    ''' constructor need an index from 0 to 11.
    ''' </summary>
    Private Shared ReadOnly numerics() As String = {"12", "1", "2", "3", "4", "5", _
                                                    "6", "7", "8", "9", "10", "11"}
    Private Shared ReadOnly classics() As String = {"XII", "I", "II", "III", "IV", "V", _
                                                    "VI", "VII", "VIII", "IX", "X", "XI"}
#End Region

#Region "Properties"

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Category("Appearance")> _
    <Description("Indicates the symbol's text.")> _
           <DefaultValue("")> _
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals accepts Nothing on either side, so an unchanged value,
            ' including Nothing to Nothing, raises no notification.
            If String.Equals(_text, value) Then Return

            _text = value
            OnPropertyChanged(New PropertyChangedEventArgs("Text"))
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Category("Appearance")> _
    <Description("Indicates the symbol's color.")> _
           <DefaultValue(GetType(Color), "Black")> _
    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            If _color.Equals(value) Then Return

            _color = value
            OnPropertyChanged(New PropertyChangedEventArgs("Color"))
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Category("Appearance")> _
    <Description("Indicates the symbol's Font.")> _
              <DefaultValue(GetType(Font), "Engravers MT, 9.75pt, style=Bold")> _
    Public Property Font() As Font
        Get
            Return _font
        End Get
        Set(ByVal value As Font)
            ' A null font is rejected, an equal font returns without cloning, and otherwise the
            ' previous font is disposed before a clone replaces it.
            If value Is Nothing Then
                Throw New ArgumentNullException("value")
            ElseIf _font.Equals(value) Then
                Return
            ElseIf _font IsNot value Then
                _font.Dispose()
            End If

            ' Storing a clone means the symbol owns and later disposes its own copy, while the
            ' caller keeps ownership of the font it passed in.
            _font = DirectCast(value.Clone(), Font)
            OnPropertyChanged(New PropertyChangedEventArgs("Font"))
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Indicates whether the symbol is visible.")> _
              <DefaultValue(True)> _
    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            If _visible = value Then Return

            _visible = value
            OnPropertyChanged(New PropertyChangedEventArgs("Visible"))
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Angle() As Single
        Get
            Return _angle
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <TypeConverter(GetType(PercentageConverter))> _
    <Category("Layout")> _
    <Description("Indicates the symbol's relative radius(from the center point to the symbol) that is directly proportional to the clock's radius.")> _
    <DefaultValue(0.82F)> _
    Public Property RelativeRadius() As Single
        Get
            Return _relativeRadius
        End Get
        Set(ByVal value As Single)
            ' The equality check runs before the range check, so assigning the current value never
            ' throws even if it lies out of range.
            If _relativeRadius.Equals(value) Then Return

            ' Accepts 0 through 1 inclusive; with a clock radius of 100, a value of 0.82 places
            ' the text 82 units from the pivot.
            If value < 0 OrElse value > 1 Then
                Throw New ArgumentOutOfRangeException("value", value, "Indicates the symbol's relative radius.")
            End If
            _relativeRadius = value
            OnPropertyChanged(New PropertyChangedEventArgs("RelativeRadius"))
        End Set
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Category("Layout")> _
    <Description("Indicates the symbol's offset from the clock's center point (assuming the clock's center at {0, 0}).")> _
           <DefaultValue(GetType(Point), "0,0")> _
    Public Property Offset() As Point
        Get
            Return _offset
        End Get
        Set(ByVal value As Point)
            If _offset.Equals(value) Then Return

            _offset = value
            OnPropertyChanged(New PropertyChangedEventArgs("Offset"))
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Indicates whether the symbol is printed in vertical position.")> _
               <DefaultValue(True)> _
    Public Property Upright() As Boolean
        Get
            Return _upRight
        End Get
        Set(ByVal value As Boolean)
            If _upRight.Equals(value) Then Return

            _upRight = value
            OnPropertyChanged(New PropertyChangedEventArgs("Upright"))
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Indicates the symbol's style.")> _
               <DefaultValue(GetType(SymbolStyle), "Numeric")> _
    Public Property Style() As SymbolStyle
        Get
            Return _style
        End Get
        Set(ByVal value As SymbolStyle)
            If _style.Equals(value) Then
                Return
            End If
            ' Rejects integers cast to SymbolStyle that name no defined member.
            If Not [Enum].IsDefined(GetType(SymbolStyle), value) Then
                Throw New InvalidEnumArgumentException("value", CInt(value), GetType(SymbolStyle))
            End If
            _style = value

            ' Changing the style overwrites any custom Text with the table entry for this index,
            ' for example index 4 becomes "4" or "IV", and only a "Style" change is announced.
            If _style = SymbolStyle.Numeric Then
                _text = numerics(_index)
            Else
                _text = classics(_index)
            End If

            OnPropertyChanged(New PropertyChangedEventArgs("Style"))
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Indicates the rendering mode for all symbol's.")> _
               <DefaultValue(GetType(TextRenderingHint), "SystemDefault")> _
    Public Property Rendering() As TextRenderingHint
        Get
            Return _rendering
        End Get
        Set(ByVal value As TextRenderingHint)
            If _rendering.Equals(value) Then
                Return
            End If
            If Not [Enum].IsDefined(GetType(TextRenderingHint), value) Then
                Throw New InvalidEnumArgumentException("value", CInt(value), GetType(TextRenderingHint))
            End If
            _rendering = value
            OnPropertyChanged(New PropertyChangedEventArgs("Rendering"))
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property ClockRadius() As Single
        Get
            Return _clockRadius
        End Get
        Set(ByVal value As Single)
            ' Negatives are rejected before the equality check; unlike the other setters, this one
            ' raises no PropertyChanged.
            If value < 0 Then
                Throw New ArgumentOutOfRangeException("value", value, "Indicates the clock's radius that symbol belong to. MINIMUM 22.")
            End If

            If _clockRadius = value Then Return

            _clockRadius = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Friend Property Owner() As Symbols
        Get
            Return _symbols
        End Get
        Set(ByVal value As Symbols)
            _symbols = value
        End Set
    End Property


    <Browsable(False)> _
    Public ReadOnly Property PivotalPoint() As PointF
        Get
            ' The pivot sits at clockRadius - 23 on both axes, so a radius of 100 gives (77, 77);
            ' Offset is added to it when painting.
            Return New PointF(_clockRadius - 23, _clockRadius - 23)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Radius() As Single
        Get
            ' Distance from the pivot to the symbol, for example 100 * 0.82 = 82.
            Return _clockRadius * _relativeRadius
        End Get
    End Property

    <Browsable(False)> _
    Friend ReadOnly Property Index() As Integer
        Get
            Return _index
        End Get
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Starts with numeric text chosen by index, black color, visible and upright, and passes
    ''' Nothing for the font so the full constructor creates the default font.
    ''' </summary>
    Public Sub New(ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal angle As Single, ByVal index As Integer, ByVal offset As Point)
        Me.New(angle, _
                Symbol.numerics(index), _
                Nothing, _
                Color.Black, _
                offset, _
                index, _
                True, _
                True, _
                SymbolStyle.Numeric, _
                clockRadius, _
                relativeRadius, _
                TextRenderingHint.SystemDefault)
    End Sub

    ''' <summary>
    ''' SymbolConverter calls this constructor through an InstanceDescriptor, so its parameter order
    ''' and types must stay in step with the type array and argument list there.
    ''' </summary>
    Public Sub New(ByVal angle As Single, ByVal text As String, ByVal font As Font, ByVal col As Color, ByVal off As Point, ByVal index As Integer, ByVal visible As Boolean, ByVal upright As Boolean, ByVal style As SymbolStyle, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal rendering As TextRenderingHint)
        _angle = angle
        _text = text
        If font IsNot Nothing Then
            ' A supplied font is cloned so the symbol owns the instance that Dispose releases.
            _font = DirectCast(font.Clone(), Font)
        Else
            _font = New Font("Engravers MT", 9.75F, FontStyle.Bold)
        End If
        _color = col
        _offset = off
        _index = index
        _visible = visible
        _upRight = upright
        _style = style
        _clockRadius = clockRadius
        _relativeRadius = relativeRadius
        _rendering = rendering
    End Sub
#End Region

    ''' <summary>
    ''' Draws nothing when hidden; otherwise it sets this symbol's rendering hint, draws, and
    ''' restores the previous hint so later drawing on the same Graphics is unaffected.
    ''' </summary>
    Friend Sub Paint(ByVal e As PaintEventArgs)
        If _visible Then
            Dim oldHint As TextRenderingHint = e.Graphics.TextRenderingHint
            e.Graphics.TextRenderingHint = _rendering

            If Upright Then
                Dim size As SizeF = e.Graphics.MeasureString(_text, _font)
                ' The angle goes from degrees to radians, and the target is the point at distance
                ' Radius from the offset pivot; the text is then centered on it by subtracting
                ' half its measured size.
                Dim point As PointF = Clock.GetPoint(New PointF(PivotalPoint.X + _offset.X, PivotalPoint.Y + _offset.Y), _angle * Math.PI / 180, Radius)

                ' A brush supplied in the event arguments replaces the symbol's own color; a
                ' locally created brush is disposed right after drawing.
                If e.Brush Is Nothing Then
                    Dim b As New SolidBrush(_color)
                    e.Graphics.DrawString(_text, _font, b, point.X - size.Width / 2, point.Y - size.Height / 2)
                    b.Dispose()
                Else
                    e.Graphics.DrawString(_text, _font, e.Brush, point.X - size.Width / 2, point.Y - size.Height / 2)
                End If
            Else
                ' In rotated mode any existing transform is cleared, the graphics are rotated
                ' about the offset pivot by 360 - angle degrees, and the text is drawn Radius
                ' units above the pivot so the rotation carries it to its place.
                Dim transform As New Matrix()
                e.Graphics.ResetTransform()
                Dim pt As New PointF(PivotalPoint.X + _offset.X, PivotalPoint.Y + _offset.Y)
                Dim size As SizeF = e.Graphics.MeasureString(_text, _font)

                transform.Reset()
                transform.RotateAt(360 - _angle, pt)
                e.Graphics.Transform = transform

                If e.Brush Is Nothing Then
                    Dim b As New SolidBrush(_color)
                    e.Graphics.DrawString(_text, _font, b, pt.X - size.Width / 2, pt.Y - size.Height / 2 - Radius)
                    b.Dispose()
                Else
                    e.Graphics.DrawString(_text, _font, e.Brush, pt.X - size.Width / 2, pt.Y - size.Height / 2 - Radius)
                End If

                ' The transform is reset after drawing, so a transform the caller set before Paint
                ' does not survive this path.
                e.Graphics.ResetTransform()
                transform.Dispose()
            End If

            e.Graphics.TextRenderingHint = oldHint
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the owning collection with this symbol as the source, and fails if Owner has not
    ''' been set.
    ''' </summary>
    Protected Overridable Overloads Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        _symbols.OnPropertyChanged(Me, e)
    End Sub

    Private disposedValue As Boolean = False

    ''' <summary>
    ''' The font is released only on an explicit Dispose call, and disposedValue makes any further
    ''' call do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If _font IsNot Nothing Then
                    _font.Dispose()
                End If
            End If
        End If
        disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

''' <summary>
''' Designer type converter that expands a Symbol into its properties and adds conversion to an
''' InstanceDescriptor and to a display string.
''' </summary>
Friend Class SymbolConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        ' Advertising InstanceDescriptor lets designer code generation recreate a symbol with a
        ' constructor call.
        If destinationType Is GetType(InstanceDescriptor) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        Dim s As Symbol = TryCast(value, Symbol)

        If s IsNot Nothing Then
            If destinationType Is GetType(InstanceDescriptor) Then
                Dim con As InstanceDescriptor = Nothing
                ' The lookup matches exact parameter types; if the full constructor's signature
                ' changes, this returns Nothing and conversion falls through to the base class.
                Dim constructor As ConstructorInfo = GetType(Symbol).GetConstructor(New Type() {GetType(Single), GetType(String), GetType(Font), GetType(Color), GetType(Point), GetType(Integer), GetType(Boolean), GetType(Boolean), GetType(SymbolStyle), GetType(Single), GetType(Single), GetType(TextRenderingHint)})

                If constructor IsNot Nothing Then
                    ' Passing False marks the description as incomplete, so the serializer may
                    ' still write browsable, non-hidden properties after the constructor call.
                    con = New InstanceDescriptor(constructor, New Object() {s.Angle, s.Text, _
                                                                            s.Font, s.Color, s.Offset, s.Index, _
                                                                            s.Visible, s.Upright, s.Style, s.ClockRadius, s.RelativeRadius, s.Rendering}, False)
                End If

                If con IsNot Nothing Then
                    Return con
                End If
            End If

            If destinationType Is GetType(String) Then
                ' Shows the current text, for example "Symbol(IV)" for a classic-style symbol at
                ' index 4.
                Return "Symbol(" & s.Text & ")"
            End If
        End If

        ' Handles every other destination type, and any value that is not a Symbol.
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class
End Namespace
