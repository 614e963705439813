' Extends the standard paint arguments with an optional brush and a path for one clock element.
' The arguments own a copy of any brush assigned and dispose it with themselves, while the path is
' only referenced.
Imports System, system.windows.forms, system.drawing
Imports system.drawing.drawing2d
Namespace AnalogClock
Public Class ElementPaintEventArgs
    Inherits System.Windows.Forms.PaintEventArgs

    Private _brush As Brush
    Private _path As GraphicsPath

    Public Property Brush() As Brush
        Get
            Return Me._brush
        End Get
        Set(ByVal value As Brush)
            ' Nothing is ignored, so once set the brush cannot be cleared. Each new brush is
            ' cloned and the previous clone disposed, so the caller keeps and disposes its own
            ' brush.
            If value IsNot Nothing Then
                Dim oldBrush As Brush = Me._brush
                Me._brush = CType(value.Clone(), Brush)
                If oldBrush IsNot Nothing Then oldBrush.Dispose()
            End If
        End Set
    End Property

    Public ReadOnly Property Path() As GraphicsPath
        Get
            Return Me._path
        End Get
    End Property

    Public Sub New(ByVal graphics As Graphics, _
                   ByVal clipRectangle As Rectangle, _
                   ByVal path As GraphicsPath)
        MyBase.New(graphics, clipRectangle)
        Me._path = path
    End Sub

    ''' <summary>
    ''' Only the cloned brush is released; the path passed to New still belongs to the caller.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Me._brush IsNot Nothing Then _
                    Me._brush.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
