' Placeholders for the hidden lookup classes (see README, "Hidden lookups"):
' a string lookup returns its key as decimal text, a number lookup returns its key.
' The files call each lookup by several names; the other names are Import aliases in CommonLibVB.vbproj.

Namespace Global
    ''' <summary>Number lookup placeholder; also holds STRING_COLON. In the global namespace so that it is found before Microsoft.VisualBasic.Constants.</summary>
    Friend NotInheritable Class Constants
        Public Const STRING_COLON As String = ":"
        Public Shared Function bcb(ByVal key As Integer) As Integer
            Return key
        End Function
        Public Shared Function bcd(ByVal key As Integer) As Single
            Return key
        End Function
        Public Shared Function bce(ByVal key As Integer) As Double
            Return key
        End Function
        Public Shared Function GetInt32(ByVal key As Integer) As Integer
            Return key
        End Function
        Public Shared Function GetSingle(ByVal key As Integer) As Single
            Return key
        End Function
    End Class
End Namespace

''' <summary>String lookup placeholder.</summary>
Friend NotInheritable Class StringLookup
    Public Shared Function bbx(ByVal key As Integer) As String
        Return key.ToString()
    End Function
    Public Shared Function LookupString(ByVal key As Integer) As String
        Return key.ToString()
    End Function
End Class
