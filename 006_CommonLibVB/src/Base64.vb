''' <summary>
''' Converts between strings and Base64 text. The string overloads turn the text into ASCII bytes,
''' or ASCII bytes back into text, and pass the bytes through the byte-array helpers, which call
''' System.Convert.
''' </summary>
Public Class Base64

#Region " E n c o d e _ D e c o d e "

  Public Shared Function Encode(
    ByVal dec As String) As String

    Dim Buffer(dec.Length) As Byte
    Return EncodeFromBytes(System.Text.ASCIIEncoding.ASCII.GetBytes(dec))

  End Function

  Public Shared Function EncodeFromBytes(
    ByVal b() As Byte) As String

    Return System.Convert.ToBase64String(b)

  End Function

  Public Shared Function Decode(
    ByVal enc As String) As String

    Dim Buffer() As Byte = DecodeToBytes(enc)
    Return System.Text.ASCIIEncoding.ASCII.GetString(Buffer)

  End Function

  Public Shared Function DecodeToBytes(
    enc As String) As Byte()

    Return System.Convert.FromBase64String(enc)

  End Function

#End Region

End Class
