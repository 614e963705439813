' Converts text such as "50%", "75" or "0.5" into a Single fraction from 0 to 1, and formats such
' a Single back into percentage text. ConvertFrom removes the percent sign, parses the number,
' rescales it to a fraction, checks the range, and throws if the value falls outside it. ConvertTo
' handles only String targets and passes every other type to the base converter.
Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text

Namespace AnalogClock
    <DebuggerNonUserCode()>
    Public Class PercentageConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            Return (sourceType Is GetType(String))
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
            Dim strValue As String = TryCast(value, String)
            If strValue IsNot Nothing Then
                Dim temp As String = strValue.Replace("%"c, " "c).Trim()
                Dim num As Single = Single.Parse(temp, culture)
                ' A "%" at index 0 does not count as a sign. An in-range value is divided by 100,
                ' so "50%" becomes 0.5. "150%" stays 150, the rule below turns it into 1.5, and
                ' the range check then rejects it.
                If strValue.IndexOf("%", StringComparison.Ordinal) > 0 AndAlso num >= 0 AndAlso num <= 100 Then
                    temp = (num / 100).ToString(culture)
                End If

                Dim final As Single = 1
                Try
                    final = CSng(TypeDescriptor.GetConverter(GetType(Single)).ConvertFrom(context, culture, temp))
                    ' Any value above 1 is read as a percentage even without a sign, so "75" gives
                    ' 0.75, while "1" stays 1.
                    If final > 1 Then
                        final /= 100
                    End If
                Catch ex As FormatException
                    Throw New FormatException(New StringBuilder("The specified value """ & temp & """ could not be converted to a single number between 0 and 1 (specified in percentage).").ToString(), ex)
                End Try

                ' Negative input such as "-5" is not rescaled and ends here as out of range.
                If (final >= 0) AndAlso (final <= 1) Then
                    Return final
                End If

                Throw New ArgumentOutOfRangeException(New StringBuilder("The specified value """ & temp & """ could not be converted to a single number between 0 and 1 (specified in percentage).").ToString())
            End If
            ' Anything that is not a string is left to the base converter.
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is Nothing Then
                Throw New ArgumentNullException("destinationType")
            End If
            Select Case destinationType
                Case GetType(String)
                    Dim final As Single = CSng(value)
                    ' Uses the current culture rather than the culture argument, so 0.5 prints as
                    ' 50.00% under en-US.
                    Return final.ToString("P2", CultureInfo.CurrentCulture)
            End Select
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Namespace
