''' <summary>
''' Converts between the ECU value of a control and the value the user sees: linear (user = ECU *
''' Fattore + Offset) or verbal, where the user value is the position of the ECU value in VerbalX and
''' VerbalTextIds holds the text id shown at each position.
''' </summary>
Public Class tag_Converter
    Public Enum Mode
        Lineare = 0
        Verbali = 1
        ASAP2_index = 2
    End Enum

    Public NomeID As String = ""
    Public CurrentMode As Mode = Mode.Lineare
    Public Fattore As Double = 1
    Public Offset As Double = 0
    Public VerbalX() As Integer = {}
    Public VerbalTextIds() As String = {}

    ''' <summary>
    ''' ECU value to user value.
    ''' </summary>
    Public Function Compute(ByVal x As Double) As Double
        If CurrentMode = Mode.Lineare Then Return x * Fattore + Offset
        Return Array.IndexOf(VerbalX, CInt(x))
    End Function

    ''' <summary>
    ''' User value to ECU value, rounded to the given number of decimals.
    ''' </summary>
    Public Function ToEcu(ByVal y As Double, ByVal decimals As Integer) As Double
        If CurrentMode = Mode.Lineare Then Return Math.Round((y - Offset) / Fattore, decimals)
        Return VerbalX(CInt(y))
    End Function
End Class

Public Class tag_ConverterList
    Public Items As New List(Of tag_Converter)

    ''' <summary>
    ''' Position of the converter with that name, or -1.
    ''' </summary>
    Public Function SearchIndex(ByVal nome As String) As Integer
        Return Items.FindIndex(Function(c) c.NomeID = nome)
    End Function
End Class
