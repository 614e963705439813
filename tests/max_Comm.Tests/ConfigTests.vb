Imports System.IO
Imports CommonLibVB

''' <summary>Licence manager and configuration manager.</summary>
Public Class ConfigTests

    Private Shared Function Folder() As String
        Dim f As String = Path.Combine(Path.GetTempPath(), "mc_" & Guid.NewGuid().ToString("N").Substring(0, 8)) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(f)
        Return f
    End Function

    ''' <summary>A basic licence showing configurations whose names start with AB.</summary>
    Private Shared Function Licence(ByVal f As String) As LicenseManager
        Dim basic() As Byte = CryptEngine.Compress_Encrypt_Text_To_ByteArray("CONFIGURAZIONI PC VISIBILI: AB" & vbCrLf & "SALVA CALIBRAZIONE: SI # comment" & vbCrLf)
        Return New LicenseManager(basic, f, New UserSettings("max_Comm.Tests"))
    End Function

    <Fact>
    Public Sub LicenceRefusesAFileForAnotherPc()
        Dim f As String = Folder()
        Dim lic As LicenseManager = Licence(f)
        Assert.True(lic.IsFileBasic)
        Assert.True(lic.SalvaCalibrazione)
        Assert.True(lic.IsConfigAuthorized("AB_engine"))
        Assert.False(lic.IsConfigAuthorized("CD_engine"))
        Dim other As String = f & "other.txt"
        CryptEngine.Compress_Encrypt_Text_To_File("CODICE SOFTWARE: " & CryptEngine.SoftwareCode & "X" & vbCrLf & "CONFIGURAZIONI PC VISIBILI: TUTTI", other)
        Assert.False(lic.LicenseUpload(other))
        Assert.False(File.Exists(lic.NomeFileUser))
    End Sub

    <Fact>
    Public Sub ConfigurationIsWrittenAndReadBack()
        Dim f As String = Folder()
        Dim cm As New ConfigManager_Base("1.0", f, Licence(f))
        Assert.False(cm.Add("CD_engine"))
        Assert.True(cm.Add("AB_engine"))
        cm(ConfigManager_Base.FieldsSectionSetup.Bps) = "19200"
        DataSetManager.Write(cm._ds, cm.NomeFile, False)
        Assert.False(cm.Add("AB_engine"))

        Dim back As New ConfigManager_Base("1.0", f, Licence(f))
        Assert.True(back.Open("AB_engine"))
        Assert.Equal("19200", back.SetupBps)
        Assert.Equal("AB_engine", back.SetupConfigName)
        Assert.True(back.CopyTo("AB_copy"))
        Assert.True(File.Exists(f & "AB_copy.dat"))
        Assert.False(back.Open("AB_missing"))
    End Sub
End Class
