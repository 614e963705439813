''' <summary>ZedGraphControl whose painting can be suspended while many curves change.</summary>
Public Class ZedGraphControlEx
    Inherits ZedGraph.ZedGraphControl

    Private _suspend_paint As Boolean

    Public Property SuspendPaint() As Boolean
        Get
            Return _suspend_paint
        End Get
        Set(ByVal value As Boolean)
            _suspend_paint = value
            If Not value Then Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not _suspend_paint Then MyBase.OnPaint(e)
    End Sub
End Class
