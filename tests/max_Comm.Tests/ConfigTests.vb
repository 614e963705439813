Imports System.IO
Imports CommonLibVB

''' <summary>Licence manager.</summary>
Public Class ConfigTests

    Private Shared Function Folder() As String
        Dim f As String = Path.Combine(Path.GetTempPath(), "mc_" & Guid.NewGuid().ToString("N").Substring(0, 8)) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(f)
        Return f
    End Function

    <Fact>
    Public Sub LicenceRefusesAFileForAnotherPc()
        Dim f As String = Folder()
        ' A basic licence that grants nothing.
        Dim lic As New LicenseManager(CryptEngine.Compress_Encrypt_Text_To_ByteArray(""), f, New UserSettings("max_Comm.Tests"))
        Assert.False(lic.SalvaCalibrazione)
        Assert.False(lic.IsConfigAuthorized("AB_engine"))
        Dim other As String = f & "other.txt"
        CryptEngine.Compress_Encrypt_Text_To_File("CODICE SOFTWARE: " & CryptEngine.SoftwareCode & "X" & vbCrLf & "CONFIGURAZIONI PC VISIBILI: TUTTI", other)
        Assert.False(lic.LicenseUpload(other))
        Assert.False(File.Exists(lic.NomeFileUser))
    End Sub
End Class
