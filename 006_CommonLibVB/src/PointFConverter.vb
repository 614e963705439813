' Type converter that lets a property grid show a PointF as expandable sub-properties and parse it
' back from text such as "1.5, 2".
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Design

Class PointFConverter
    Inherits ExpandableObjectConverter


    Public Overloads Overrides Function CanConvertFrom(ByVal context As _
       ITypeDescriptorContext, ByVal sourceType As Type) As Boolean


        If sourceType Is GetType(String) Then

            Return True

        End If


        Return MyBase.CanConvertFrom(context, sourceType)

    End Function

    Public Overloads Overrides Function ConvertFrom(ByVal context As _
       ITypeDescriptorContext, ByVal culture As _
        System.Globalization.CultureInfo, ByVal value As Object) As Object


        Dim s As String = TryCast(value, String)

        If s IsNot Nothing Then

            Try

                Dim temp(1) As String

                ' Parts beyond the second are ignored, so "1,2,3" gives (1, 2). Text without a
                ' comma yields one part, so reading temp(1) throws and ends in the
                ' ArgumentException.
                Dim src() As String = Split(s, ",")

                temp = src
                If IsNothing(temp) Then Exit Try
                If IsNothing(temp(0)) Then temp(0) = "0"
                If IsNothing(temp(1)) Then temp(1) = "0"
                ' CSng parses with the current culture, so the decimal separator in the text must
                ' match it.
                Dim x As Single = CSng(temp(0).Trim())

                Dim y As Single = CSng(temp(1).Trim())

                Return New PointF(x, y)

            Catch inner As Exception

                ' Every failure, whether a missing part or non-numeric text, is reported the same
                ' way, naming the input.
                Throw New ArgumentException _
                          ("Can not convert '" + _
                           s + _
                           "' to type Point")

            End Try

            Return MyBase.ConvertFrom(context, culture, value)

        End If


        ' Non-string values give the origin instead of being passed to the base converter.
        Return New PointF(0, 0)

    End Function

End Class
