' Holds a fixed-length array of Marker objects for a clock face and paints them in order. The
' constructor builds one marker per index, and the angles step down by a constant amount and wrap
' once when negative. DrawMarkers makes this object the subscriber of any marker that has none,
' raises Paint before each visible marker draws itself, and then restores the caller's smoothing
' mode. Setting ClockRadius pushes the new radius to every marker, and Dispose disposes all of
' them.
Imports CommonLibVB.AnalogClock
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace AnalogClock
    <DebuggerNonUserCode()> _
    <TypeConverter(GetType(ToStringConverter))> _
    Public Class SmallMarkers
        Implements IDisposable

        Public Sub New(clockRadius As Single, relativeLength As Single)
            ' Passes the same constant as both the marker width and the relative radius.
            Me.New(clockRadius, relativeLength, NumericConstants.GetSingle(3), NumericConstants.GetSingle(3))
        End Sub

        Public Sub New(clockRadius As Single, relativeLength As Single, width As Single, relativeRadius As Single)
            Me._ClockRadius = clockRadius
            ' The loop bound and the array length come from separate constants, so every index
            ' this loop reaches has to fit inside _Items.
            For i As Integer = 0 To NumericConstants.GetInt32(166)
                Dim angle As Integer = NumericConstants.GetInt32(79) - (i * NumericConstants.GetInt32(14))

                If angle < 0 Then
                    angle = angle + NumericConstants.GetInt32(130)
                End If

                Dim m As Marker = New Marker("Mark" & i, clockRadius, relativeRadius, angle, Color.Black, width, relativeLength, True)
                Me._Items(i) = m
            Next
        End Sub

        Friend Sub DrawMarkers(e As System.Windows.Forms.PaintEventArgs)
            ' Saved so that smoothing changes made by a marker or a handler do not leak back to
            ' the caller.
            Dim mode As Drawing2D.SmoothingMode = e.Graphics.SmoothingMode

            For Each m As Marker In Me._Items
                ' Wiring the subscriber at paint time also covers markers set through Items or the
                ' designer.
                If m.Subscriber Is Nothing Then
                    m.Subscriber = Me
                End If

                If m.Visible Then
                    ' Each marker gets its own event args, shared by the handlers and the marker,
                    ' and disposed right after use.
                    Dim ee As PaintEventArgs = New PaintEventArgs(e.Graphics, e.ClipRectangle)
                    RaiseEvent Paint(m, ee)
                    m.Paint(ee)
                    ee.Dispose()
                End If
            Next
            e.Graphics.SmoothingMode = mode
        End Sub

        Friend Overridable Sub ForwardPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(sender, e)
        End Sub

        Private _ClockRadius As Single
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Protected Friend Property ClockRadius() As Single
            Get
                Return Me._ClockRadius
            End Get
            Set(value As Single)
                ' Only the markers in the current array are updated, so an array assigned later
                ' keeps its own radii.
                Me._ClockRadius = value
                For Each m As Marker In Me._Items
                    m.ClockRadius = value
                Next
            End Set
        End Property

        Private _Items As Marker() = New Marker(NumericConstants.GetInt32(191) - 1) {}
        <Description("Represents an array of clock's marker items.")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        <Editor(GetType(MarkerArrayEditor), GetType(UITypeEditor))>
        Public Property Items() As Marker()
            Get
                Return Me._Items
            End Get
            Set(value As Marker())
                ' Null and wrong-length arrays are rejected. The array is stored by reference, so
                ' later changes the caller makes to it show up when painting.
                If value IsNot Nothing Then
                    If value.Length = NumericConstants.GetInt32(191) Then
                        Me._Items = value
                    Else
                        Throw New ArgumentException("Items array has invalid length.")
                    End If
                Else
                    Throw New ArgumentNullException("Items could not be null.")
                End If
            End Set
        End Property

        Friend Event Paint As EventHandler(Of PaintEventArgs)
        Friend Event PropertyChanged As PropertyChangedEventHandler


#Region "Disposing"

        Private _disposed As Boolean

        ''' <summary>
        ''' Markers are disposed only on the Dispose() path. The flag is set either way, so later
        ''' calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If (Not Me._disposed) Then
                If disposing Then
                    For Each m As Marker In Me._Items
                        m.Dispose()
                    Next
                End If
            End If
            Me._disposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region


    End Class


End Namespace
