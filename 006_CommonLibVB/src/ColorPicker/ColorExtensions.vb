' Gives a readable name to an arbitrary Color by picking the closest candidate in RGB space.
' GetNearestName and GetNearestKnownColor return a color's own name or KnownColor directly when it
' already has one. Otherwise they search Color's public static properties or the KnownColor names,
' respectively. Both searches keep the candidate with the smallest distance and return it as a
' ColorMatch.
Imports System.Drawing
Imports System.Reflection

Namespace ColorPicker
Public Module ColorExtensions


    ''' <summary>
    ''' Result of a search: the candidate's name, the candidate color itself and its transformed
    ''' distance from the searched color.
    ''' </summary>
    Friend Structure ColorMatch
        Public Name As String
        Public Color As Color
        Public Distance As Double
        Public Function FormatRgb() As String
            Return String.Format("RGB {0},{1},{2}", Color.R, Color.G, Color.B)
        End Function
    End Structure

    Public Function GetNearestName(unknownColor As Color) As String
        If unknownColor.IsNamedColor Then
            Return unknownColor.Name
        Else
            Return FindNearestNamedColor(unknownColor).Name
        End If
    End Function

    Public Function GetNearestKnownColor(unknownColor As Color) As KnownColor
        If unknownColor.IsKnownColor Then
            Return unknownColor.ToKnownColor
        Else
            ' The winning color was built by Color.FromName from a KnownColor name, so it converts
            ' back to that KnownColor.
            Return FindNearestKnownColor(unknownColor).Color.ToKnownColor
        End If
    End Function


    Friend Function FindNearestNamedColor(c As Color) As ColorMatch
        Dim result As ColorMatch = Nothing
        ' Starting at 1000 means the first candidate considered always wins at first. The largest
        ' possible RGB distance, about 441.7 between black and white, transforms to the square
        ' root of 44.17, about 6.65. Because the test is strict, ties keep the earlier candidate.
        Dim minDistance As Double = 1000
        ' Every public static property of Color is a candidate, except that a fully transparent
        ' one is only considered for a fully transparent color. The match takes the property's
        ' name.
        For Each pi As PropertyInfo In GetType(Color).GetProperties(BindingFlags.Public Or BindingFlags.Static)
            Dim c2 As Color = pi.GetValue(Nothing, Nothing)
            If c2.A = 0 AndAlso c.A <> 0 Then Continue For
            Dim diff As Double = _
                Math.Sqrt( _
                Math.Pow(CInt(c.R) - CInt(c2.R), 2) + _
                Math.Pow(CInt(c.G) - CInt(c2.G), 2) + _
                Math.Pow(CInt(c.B) - CInt(c2.B), 2))
            ' Both square root and division by 10 preserve order, so the ranking is the same as
            ' plain RGB distance. Alpha is otherwise ignored.
            diff = Math.Sqrt(diff / 10)
            If diff < minDistance Then
                minDistance = diff
                With result
                    .Name = pi.Name
                    .Distance = diff
                    .Color = c2
                End With
            End If
        Next
        Return result
    End Function

    Friend Function FindNearestKnownColor(c As Color) As ColorMatch
        Dim result As ColorMatch = Nothing
        Dim minDistance As Double = 1000
        ' Every KnownColor name is tried, including system colors, which Color.FromName resolves
        ' to the current system setting. Transparent candidates are not skipped here, and alpha
        ' plays no part in the distance.
        For Each col As String In System.[Enum].GetNames(GetType(KnownColor))
            Dim c2 As Color = Color.FromName(col)
            Dim diff As Double = _
                Math.Sqrt( _
                Math.Pow(CInt(c.R) - CInt(c2.R), 2) + _
                Math.Pow(CInt(c.G) - CInt(c2.G), 2) + _
                Math.Pow(CInt(c.B) - CInt(c2.B), 2))
            diff = Math.Sqrt(diff / 10)
            If diff < minDistance Then
                minDistance = diff
                With result
                    .Name = c2.Name
                    .Distance = diff
                    .Color = c2
                End With
            End If
        Next
        Return result
    End Function

End Module
End Namespace
