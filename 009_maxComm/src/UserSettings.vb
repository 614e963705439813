''' <summary>
''' Per-user settings of one tool, kept as name/value pairs in
''' ApplicationData\max_Comm\&lt;name&gt;.xml. The licence time stamps are kept encrypted.
''' </summary>
Public Class UserSettings

    Private ReadOnly _file As String

    Public Sub New(ByVal name As String)
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "max_Comm")
        IO.Directory.CreateDirectory(folder)
        _file = IO.Path.Combine(folder, name & ".xml")
    End Sub

    Private Function Load(ByVal key As String) As String
        If Not IO.File.Exists(_file) Then Return ""
        Dim e As XElement = XElement.Load(_file).Elements("v").FirstOrDefault(Function(x) x.@k = key)
        Return If(e Is Nothing, "", e.Value)
    End Function

    Private Sub Save(ByVal key As String, ByVal value As String)
        Dim root As XElement = If(IO.File.Exists(_file), XElement.Load(_file), New XElement("settings"))
        root.Elements("v").Where(Function(x) x.@k = key).Remove()
        root.Add(<v k=<%= key %>><%= value %></v>)
        root.Save(_file)
    End Sub

    Public Function Load_LastValidCom() As String
        Return Load("LastValidCom")
    End Function
    Public Sub Save_LastValidCom(ByVal port As String)
        Save("LastValidCom", port)
    End Sub

    Public Function Load_GridChangeMode() As Integer
        Return CInt(Val(Load("GridChangeMode")))
    End Function
    Public Sub Save_GridChangeMode(ByVal mode As Integer)
        Save("GridChangeMode", CStr(mode))
    End Sub

    Public Function Load_Language() As String
        Return Load("Language")
    End Function
    Public Sub Save_Language(ByVal tag As String)
        Save("Language", tag)
    End Sub

    Public Function Load_LastConfigName() As String
        Return Load("LastConfigName")
    End Function
    Public Function Load_LastConfigReport() As String
        Return Load("LastConfigReport")
    End Function

    Public Function Load_Crypted_TimeLicInfo(ByVal key As String) As String
        Dim s As String = Load("T" & key)
        If s = "" Then Return ""
        Return CommonLibVB.CryptEngine.Decrypt_Decompress_ByteArray_To_Text(Convert.FromBase64String(s))
    End Function
    Public Sub Save_Crypted_TimeLicInfo(ByVal key As String, Optional ByVal value As String = "")
        Save("T" & key, Convert.ToBase64String(CommonLibVB.CryptEngine.Compress_Encrypt_Text_To_ByteArray(value)))
    End Sub

End Class
