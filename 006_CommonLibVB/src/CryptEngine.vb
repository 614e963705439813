Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Compresses (Deflate) and encrypts (AES-256-CBC, random IV in front of the data) texts, byte
''' arrays and files. The key is derived from the password given to InitEngine.
''' </summary>
Public NotInheritable Class CryptEngine
    Private Shared _key As Byte() = DeriveKey("")

    Private Shared Function DeriveKey(ByVal password As String) As Byte()
        Dim salt As Byte() = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes("CommonLibVB.CryptEngine" & password))
        Using kdf As New Rfc2898DeriveBytes(password, salt, 10000)
            Return kdf.GetBytes(32)
        End Using
    End Function

    Public Shared Sub InitEngine(ByVal password As String)
        _key = DeriveKey(password)
    End Sub

    ''' <summary>Identifies this installation: a hash of the machine and user names.</summary>
    Public Shared ReadOnly Property SoftwareCode() As String
        Get
            Return MD5Helper.GenerateHashCodeHEX(Environment.MachineName & "|" & Environment.UserName).ToUpper()
        End Get
    End Property

    Public Shared Function Compress_Encrypt_ByteArray(ByVal data As Byte()) As Byte()
        Dim packed As New MemoryStream()
        Using z As New DeflateStream(packed, CompressionMode.Compress, True)
            z.Write(data, 0, data.Length)
        End Using
        Using aes As Aes = Aes.Create()
            aes.Key = _key
            aes.GenerateIV()
            Dim out As New MemoryStream()
            out.Write(aes.IV, 0, aes.IV.Length)
            Using cs As New CryptoStream(out, aes.CreateEncryptor(), CryptoStreamMode.Write)
                cs.Write(packed.ToArray(), 0, CInt(packed.Length))
            End Using
            Return out.ToArray()
        End Using
    End Function

    ''' <summary>Throws CryptographicException or InvalidDataException when the data was not made with this key.</summary>
    Public Shared Function Decrypt_Decompress_ByteArray(ByVal data As Byte()) As Byte()
        Using aes As Aes = Aes.Create()
            aes.Key = _key
            aes.IV = data.Take(16).ToArray()
            Using cs As New CryptoStream(New MemoryStream(data, 16, data.Length - 16), aes.CreateDecryptor(), CryptoStreamMode.Read),
                  z As New DeflateStream(cs, CompressionMode.Decompress),
                  out As New MemoryStream()
                z.CopyTo(out)
                Return out.ToArray()
            End Using
        End Using
    End Function

    Public Shared Function Compress_Encrypt_Text_To_ByteArray(ByVal text As String) As Byte()
        Return Compress_Encrypt_ByteArray(Encoding.UTF8.GetBytes(text))
    End Function

    Public Shared Function Decrypt_Decompress_ByteArray_To_Text(ByVal data As Byte()) As String
        Return Encoding.UTF8.GetString(Decrypt_Decompress_ByteArray(data))
    End Function

    Public Shared Function Compress_Encrypt_Text_To_File(ByVal text As String, ByVal file_name As String) As Boolean
        Try
            File.WriteAllBytes(file_name, Compress_Encrypt_Text_To_ByteArray(text))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function Decrypt_Decompress_File_To_Text(ByVal file_name As String) As String
        Return Decrypt_Decompress_ByteArray_To_Text(File.ReadAllBytes(file_name))
    End Function

    Public Shared Sub Compress_Encrypt_File_To_File(ByVal source As String, ByVal destination As String)
        File.WriteAllBytes(destination, Compress_Encrypt_ByteArray(File.ReadAllBytes(source)))
    End Sub

    Public Shared Sub Decrypt_Decompress_File_To_File(ByVal source As String, ByVal destination As String)
        File.WriteAllBytes(destination, Decrypt_Decompress_ByteArray(File.ReadAllBytes(source)))
    End Sub
End Class

''' <summary>MD5 digests of UTF-8 text in the forms the licence code uses.</summary>
Public NotInheritable Class MD5Helper
    Private Shared Function Digest(ByVal s As String) As Byte()
        Using m As MD5 = MD5.Create()
            Return m.ComputeHash(Encoding.UTF8.GetBytes(s))
        End Using
    End Function

    ''' <summary>Base64 of the digest.</summary>
    Public Shared Function GenerateHashCode(ByVal s As String) As String
        Return Convert.ToBase64String(Digest(s))
    End Function

    ''' <summary>Lower-case hex of the digest (32 characters).</summary>
    Public Shared Function GenerateHashCodeHEX(ByVal s As String) As String
        Return BitConverter.ToString(Digest(s)).Replace("-", "").ToLower()
    End Function

    ''' <summary>The first 8 hex characters of the digest.</summary>
    Public Shared Function GenerateShortHashCode(ByVal s As String) As String
        Return GenerateHashCodeHEX(s).Substring(0, 8)
    End Function

    ''' <summary>The first 10 hex characters of the digest.</summary>
    Public Shared Function GenerateShortHashCode10(ByVal s As String) As String
        Return GenerateHashCodeHEX(s).Substring(0, 10)
    End Function
End Class

''' <summary>Reads and writes a DataSet as XML with its schema, encrypted through CryptEngine when asked.</summary>
Public NotInheritable Class DataSetManager
    Public Shared Sub Write(ByVal ds As DataSet, ByVal file_name As String, ByVal encrypt As Boolean)
        Dim ms As New MemoryStream()
        ds.WriteXml(ms, XmlWriteMode.WriteSchema)
        Dim data As Byte() = ms.ToArray()
        If encrypt Then data = CryptEngine.Compress_Encrypt_ByteArray(data)
        File.WriteAllBytes(file_name, data)
    End Sub

    Public Shared Sub Read(ByVal ds As DataSet, ByVal file_name As String)
        Read(ds, File.ReadAllBytes(file_name))
    End Sub

    ''' <summary>Plain XML starts with "&lt;" (or a UTF-8 mark); anything else is taken as encrypted.</summary>
    Public Shared Sub Read(ByVal ds As DataSet, ByVal data As Byte())
        If data.Length > 0 AndAlso data(0) <> AscW("<"c) AndAlso data(0) <> &HEF Then
            data = CryptEngine.Decrypt_Decompress_ByteArray(data)
        End If
        ds.ReadXml(New MemoryStream(data), XmlReadMode.ReadSchema)
    End Sub
End Class

''' <summary>Colour brightness through the HSL model.</summary>
Public NotInheritable Class RGBHSL
    ''' <summary>Returns c with its HSL lightness set to brightness (0 black .. 1 white), keeping hue and saturation.</summary>
    Public Shared Function SetBrightness(ByVal c As Color, ByVal brightness As Double) As Color
        Dim l As Double = Math.Max(0, Math.Min(1, brightness))
        Dim h As Double = c.GetHue() / 360.0, s As Double = c.GetSaturation()
        If s = 0 Then
            Dim g As Integer = CInt(l * 255)
            Return Color.FromArgb(c.A, g, g, g)
        End If
        Dim q As Double = If(l < 0.5, l * (1 + s), l + s - l * s)
        Dim p As Double = 2 * l - q
        Return Color.FromArgb(c.A, Channel(p, q, h + 1 / 3.0), Channel(p, q, h), Channel(p, q, h - 1 / 3.0))
    End Function

    Private Shared Function Channel(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Integer
        If t < 0 Then t += 1
        If t > 1 Then t -= 1
        Dim v As Double
        If t < 1 / 6.0 Then
            v = p + (q - p) * 6 * t
        ElseIf t < 0.5 Then
            v = q
        ElseIf t < 2 / 3.0 Then
            v = p + (q - p) * (2 / 3.0 - t) * 6
        Else
            v = p
        End If
        Return CInt(Math.Round(v * 255))
    End Function
End Class
