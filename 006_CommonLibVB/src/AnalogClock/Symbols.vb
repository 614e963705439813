' Holds the twelve symbols drawn around an analog clock face and shows them in the designer as one
' expandable property. The constructor fills each slot with a positioned symbol. The ClockRadius
' setter pushes a new radius into every current symbol. Paint draws the visible symbols in slot
' order and raises ElementPainting just before each one. ToStringConverter supplies the short text
' the property grid shows for this and the other clock parts, and Dispose releases every held
' symbol.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing
Imports System.Globalization

Namespace AnalogClock
<Serializable(), _
DebuggerNonUserCode(), _
TypeConverter(GetType(ToStringConverter))> _
Public Class Symbols : Implements IDisposable

#Region " Properties "

    ''' <summary>
    ''' Content serialization makes the designer write out the settings of the symbols already in
    ''' the array; the collection editor edits those entries in place.
    ''' </summary>
    <Editor(GetType(SymbolCollectionEditor), GetType(UITypeEditor)), _
    Description("Represents an array of clock's symbols."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property Items As Symbol()
        Get
            Return _items
        End Get
        Set(value As Symbol())
            ' Exactly 12 entries are accepted, matching the 12 slots of _items; a null array or
            ' any other length throws and leaves the current items unchanged.
            If value Is Nothing Then
                Throw New ArgumentNullException("value")
            ElseIf value.Length = 12 Then
                _items = value
            Else
                Throw New ArgumentOutOfRangeException("value", value, "CC_ARR_NOT_12")
            End If
        End Set
    End Property

    Private _clockRadius As Single
    ''' <summary>
    ''' Hidden from the property grid and from designer code. The value is copied into each symbol
    ''' in _items only at the moment it is set, so an array assigned later through Items keeps
    ''' whatever radius its own symbols already had.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ClockRadius As Single
        Get
            Return _clockRadius
        End Get
        Set(value As Single)
            _clockRadius = value
            For Each tSymbol As Symbol In _items
                tSymbol.ClockRadius = value
            Next
        End Set
    End Property

#End Region

#Region " Ctors "

    ''' <summary>
    ''' Fills all twelve slots in order, giving symbol n the index n and an angle stepped down by
    ''' 108 from 79. Worked: n=0 gives 79; n=1 gives 79-108=-29, raised to 331; n=2 gives
    ''' 79-216=-137, raised to 223.
    ''' </summary>
    Public Sub New(clockRadius As Single, relativeRadius As Single, offset As Point)
        For n As Integer = 0 To 11  'Numbers
            Dim angle As Integer = 79 - (n * 108)
            If angle < 0 Then angle += 360
            Dim tSymbol As New Symbol(clockRadius, relativeRadius, angle, n, offset)
            _items(n) = tSymbol
        Next
    End Sub

#End Region

#Region " Paint "

    Friend Sub Paint(e As System.Windows.Forms.PaintEventArgs)
        ' The smoothing mode is saved here and restored after the loop, so any change a symbol
        ' makes while drawing does not carry into the clock's later painting.
        Dim tCurrentSmcode As Drawing2D.SmoothingMode = e.Graphics.SmoothingMode
        For Each tSymbol As Symbol In _items
            ' A symbol with no owner is attached to this collection on its first paint, so symbols
            ' assigned through Items also get an owner without the setter doing it.
            If tSymbol.Owner Is Nothing Then tSymbol.Owner = Me
            If tSymbol.Visible Then
                ' Each visible symbol gets its own event args, shared by the ElementPainting
                ' handlers and the symbol's Paint, so a handler works on the same Graphics the
                ' symbol will use. The args are disposed as soon as that symbol is drawn.
                Dim tEventArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)
                RaiseEvent ElementPainting(tSymbol, tEventArgs)
                tSymbol.Paint(tEventArgs)
                tEventArgs.Dispose()
            End If
        Next
        e.Graphics.SmoothingMode = tCurrentSmcode
    End Sub

#End Region

#Region " Events "

    Friend Event PropertyChanged As PropertyChangedEventHandler
    Friend Event ElementPainting As EventHandler(Of PaintEventArgs)

    ''' <summary>
    ''' Raises PropertyChanged with the caller's sender and args passed through unchanged, not with
    ''' this collection as sender.
    ''' </summary>
    Friend Overridable Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Twelve slots, indexes 0 to 11. The constructor fills every one, and the Items setter only
    ''' swaps in another 12-element array, so the length stays 12.
    ''' </summary>
    Private _items(11) As Symbol
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Symbols are disposed only on the first call and only when disposing is True. The flag is
        ' set either way, so every later call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                For Each tSymbol As Symbol In _items
                    tSymbol.Dispose()
                Next
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

<DebuggerNonUserCode()> _
Public Class ToStringConverter : Inherits ExpandableObjectConverter

#Region "ExpandableObjectConverter"

    ' Overrides the CanConvertTo method of TypeConverter.
    ' The ITypeDescriptorContext indicates the context of the conversion.
    ' The Type indicates the Type to which you want to convert.
    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        ' Only String is reported as a target, and the base class is not asked about other types.
        Return destinationType Is GetType(System.String)
    End Function

    ' Overrides the ConvertTo method of TypeConverter.
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        Dim result As Object
        If destinationType Is Nothing Then Throw New ArgumentNullException("destinationType")
        ' Collection-like parts show their item count; for example, a Symbols value gives
        ' "(Collection)[12]". A Hand shows its Style name in the same brackets, and a Center shows
        ' its PivotalPoint text. Anything else, including Nothing, goes to the base converter.
        If destinationType Is GetType(String) Then
            If value IsNot Nothing AndAlso TypeOf (value) Is BigMarkers Then
                Dim bm As BigMarkers = CType(value, BigMarkers)
                result = "(Collection)[" & bm.Items.Length & "]"
            ElseIf value IsNot Nothing AndAlso TypeOf (value) Is SmallMarkers Then
                Dim sm As SmallMarkers = CType(value, SmallMarkers)
                result = "(Collection)[" & sm.Items.Length & "]"
            ElseIf value IsNot Nothing AndAlso TypeOf (value) Is CommonLibVB.AnalogClock.Symbols Then
                Dim s As CommonLibVB.AnalogClock.Symbols = CType(value, CommonLibVB.AnalogClock.Symbols)
                result = "(Collection)[" & s.Items.Length & "]"
            ElseIf value IsNot Nothing AndAlso TypeOf (value) Is Hand Then
                Dim h As Hand = CType(value, Hand)
                result = "(Collection)[" & h.Style.ToString & "]"
            ElseIf value IsNot Nothing AndAlso TypeOf (value) Is Center Then
                Dim c As Center = CType(value, Center)
                result = c.PivotalPoint.ToString
            Else
                result = MyBase.ConvertTo(context, culture, value, destinationType)
            End If
        Else
            result = MyBase.ConvertTo(context, culture, value, destinationType)
        End If
        Return result
    End Function

#End Region

End Class
End Namespace
