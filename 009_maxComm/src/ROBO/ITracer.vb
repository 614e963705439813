' Declares a contract for a tracer window that callers can show, hide, close or bring forward, and
' feed messages as bytes, text, or both.
Namespace ROBO

    Public Interface ITracer
        Sub Show()
        Sub Hide()
        Sub Close()
        Sub BringToFront()
        Sub AddMessage(ByVal b() As Byte)
        Sub AddMessage(ByVal b() As Byte, ByVal len As Integer)
        Sub AddMessage(ByVal s As String, ByVal b() As Byte)
        Sub AddMessage(ByVal s As String, ByVal b() As Byte, ByVal len As Integer)
        Sub AddMessage(ByVal s As String)
    End Interface

End Namespace
