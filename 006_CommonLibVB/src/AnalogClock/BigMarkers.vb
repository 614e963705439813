Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D

Namespace AnalogClock
    ''' <summary>
    ''' Holds the twelve hour markers of a dial. A new clock radius is pushed down to every marker,
    ''' and each marker is painted with a chance for listeners to supply a brush first.
    ''' </summary>
    <Serializable(), DebuggerNonUserCode(), TypeConverter(GetType(ToStringConverter))> _
    Public Class BigMarkers
        Implements IDisposable

#Region " Events "
        Friend Event MarkerPropertyChanged As PropertyChangedEventHandler
        Friend Event ElementPainting As EventHandler(Of PaintEventArgs)
#End Region

#Region " Variables "
        ''' <summary>
        ''' Always twelve slots, indexed 0 to 11. The constructor fills them and the Items setter
        ''' refuses any other length.
        ''' </summary>
        Private _items As Marker() = New Marker(11) {}
        Private _clockRadius As Single
        Private disposedValue As Boolean ' Detects redundant calls
#End Region

#Region " Properties "
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Friend Property ClockRadius() As Single
            Get
                Return _clockRadius
            End Get
            Set(ByVal value As Single)
                ' No equality check and no change event here. The new radius is always pushed to
                ' every marker.
                _clockRadius = value
                Dim n As Integer = _items.Length
                ' The decrement happens before the test, so this visits indices Length-1 down to
                ' 0. Every slot must hold a marker, or the assignment throws.
                Do While (System.Threading.Interlocked.Decrement(n) >= 0)
                    _items(n).ClockRadius = value
                Loop
            End Set
        End Property

        <Description("Represents an array of clock's marker items."), Editor(GetType(MarkerArrayEditor), GetType(UITypeEditor)), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Items() As Marker()
            Get
                Return _items
            End Get
            Set(ByVal value As Marker())
                ' The array is stored by reference, not copied. Later edits to the caller's array
                ' therefore change these markers directly.
                If value Is Nothing Then
                    Throw New ArgumentNullException("value")
                ElseIf value.Length = 12 Then
                    _items = value
                Else
                    Throw New ArgumentException("The length must be 12.")
                End If
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Width and relative radius both default to 0.5.
        ''' </summary>
        Public Sub New(ByVal clockRadius As Single, ByVal relativeLength As Single)
            Me.New(clockRadius, relativeLength, 0.5F, 0.5F)
        End Sub

        Public Sub New(ByVal clockRadius As Single, ByVal relativeLength As Single, ByVal width As Single, ByVal relativeRadius As Single)
            _clockRadius = clockRadius
            For n As Integer = 0 To 11
                ' Each later marker steps back from a starting angle by a fixed amount. A negative
                ' result is raised back into range by one addition, which has to be enough for
                ' every n from 0 to 11.
                Dim m As Integer = NumericConstants.bcb(79) - (n * NumericConstants.bcb(108))
                If m < 0 Then m += NumericConstants.bcb(130)
                ' Every marker starts black and is named "Marker 0" to "Marker 11" after its slot.
                Dim markerItem As New Marker("Marker " & n, clockRadius, relativeRadius, CSng(m), Color.Black, width, relativeLength)
                _items(n) = markerItem
            Next n
        End Sub

        Friend Sub PaintMarkers(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim oldMode As SmoothingMode = e.Graphics.SmoothingMode

            For Each item As Marker In _items
                ' Markers placed in Items after construction may have no subscriber yet. They are
                ' attached to this object here, on their first paint.
                If item.Subscriber Is Nothing Then item.Subscriber = Me
                If item.Visible Then
                    ' Each visible marker gets its own args, so a brush set by an ElementPainting
                    ' handler applies to that marker only. The args are disposed right after the
                    ' paint, so handlers must not keep them.
                    Dim args As New PaintEventArgs(e.Graphics, e.ClipRectangle)
                    RaiseEvent ElementPainting(item, args)
                    item.Paint(args)
                    args.Dispose()
                End If
            Next item

            ' Markers may change the smoothing mode, so the caller's mode is put back once all of
            ' them are drawn.
            e.Graphics.SmoothingMode = oldMode
        End Sub

        ''' <summary>
        ''' Passes a marker's change on with that marker as the sender, not this object.
        ''' </summary>
        Friend Overridable Sub OnMarkerPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            RaiseEvent MarkerPropertyChanged(sender, e)
        End Sub

#Region " IDisposable "
        ''' <summary>
        ''' Releases the unmanaged resources used by the Markers and optionally releases the managed resources.
        ''' </summary>
        ''' <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    Dim n As Integer = _items.Length
                    Do While (System.Threading.Interlocked.Decrement(n) >= 0)
                        _items(n).Dispose()
                    Loop
                End If
            End If
            ' Set even when disposing is False, so a later Dispose(True) will not release the
            ' markers.
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Releases all resources used by the Markers.
        ''' </summary>
        ''' <remarks>
        ''' Calling <see cref="Dispose">Dispose</see> allows the resources used by the Markers to be reclaimed,
        ''' which reduces memory usage. However, you can't call Dispose before you are through using the Markers.
        ''' Once you call Dispose, the Markers is no longer usable; if you try to reference the Markers,
        ''' you will get an error. Instead of being disposed explicitly, an object's resources should be disposed
        ''' in its destructor. However, for destructors to be called, the garbage collector must assign the object
        ''' to the freachable queue and this does not always occur. Some objects, such as a file handle, can consume
        ''' a finite resource and should be freed at the earliest possible moment instead of waiting for the garbage
        ''' collector. In such cases, use the Dispose method of that type to free the handle. The method can also be
        ''' called by other methods that free their own resources (such as the one above) before returning to their
        ''' caller. For example, using the Dispose method on objects such as Font, Brush, Graphics, etc.
        ''' </remarks>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
