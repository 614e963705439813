' Holds the data for one tab-like item: a key, a caption, foreground and background images,
' enabled and visible flags, and links to an owner object and a RadioButton. Images can be given
' either as Image objects or as Base64 strings. ImageFromString decodes those strings, and
' ImageToString produces them as PNG. Every property setter except Owner and Radio stores its
' value and then calls update on the owner, if one is set, so the owner can refresh. All
' constructors go through SetVariables, and the Image overloads overwrite the image fields
' afterwards.
Imports System.ComponentModel.Design
Imports CommonLib.General
Imports System.Windows.Forms
Imports System.Drawing

Public Class MaxTabbedItem
    Implements ICloneable

    Private _Key As String = ""
    Private _Text As String
    Private _Immagine As Drawing.Image = Nothing
    Private _BackGroundImmagine As Drawing.Image = Nothing
    ''' <summary>
    ''' Both flags start False and stay False unless a constructor taking enabled and visibile is
    ''' used or the properties are set later.
    ''' </summary>
    Private _Enabled As Boolean = False
    Private _Visibile As Boolean = False
    ''' <summary>
    ''' Typed as Object so any container can be attached. The setters call its update method by late
    ''' binding, resolved at runtime, so whatever is assigned here must expose a parameterless
    ''' update.
    ''' </summary>
    Private _Owner As Object = Nothing
    Private _Radio As Windows.Forms.RadioButton = Nothing

    Public Sub New()
        Call SetVariables("", "", "", False, False, "")
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String)
        Call SetVariables(key, text, "", False, False, "")
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String, ByVal image_string As String)
        Call SetVariables(key, text, image_string, False, False, "")
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String, ByVal stringa_immagine As String, ByVal enabled As Boolean, ByVal visibile As Boolean)
        Call SetVariables(key, text, stringa_immagine, enabled, visibile, "")
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String, ByVal stringa_immagine As String, ByVal enabled As Boolean, ByVal visibile As Boolean, ByVal stringa_bg_immagine As String)
        Call SetVariables(key, text, stringa_immagine, enabled, visibile, stringa_bg_immagine)
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String, ByVal immagine As Image, ByVal enabled As Boolean, ByVal visibile As Boolean)
        ' Passing empty strings makes SetVariables leave both images Nothing, and then the given
        ' Image is assigned by reference.
        Call SetVariables(key, text, "", enabled, visibile, "")
        _Immagine = immagine
    End Sub

    Public Sub New(ByVal key As String, ByVal text As String, ByVal immagine As Image, ByVal enabled As Boolean, ByVal visibile As Boolean, bg_immagine As Image)
        Call SetVariables(key, text, "", enabled, visibile, "")
        _Immagine = immagine
        _BackGroundImmagine = bg_immagine
    End Sub

    Private Sub SetVariables(ByVal a As String, ByVal b As String, ByVal c As String, ByVal d As Boolean, ByVal e As Boolean, ByVal f As String)
        _Key = a
        _Text = b
        _Immagine = ImageFromString(c)
        _Enabled = d
        _Visibile = e
        _BackGroundImmagine = ImageFromString(f)
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The new item shares the same Image instances rather than copies of them. It also gets no
        ' Owner or Radio, so changes to a clone notify nobody until an owner is assigned.
        Return New MaxTabbedItem(_Key, _Text, _Immagine, _Enabled, _Visibile, _BackGroundImmagine)
    End Function

    Public Property Key As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property Immagine As Drawing.Image
        Get
            Return _Immagine
        End Get
        Set(value As Drawing.Image)
            _Immagine = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property StringaImmagine As String
        Get
            ' Re-encodes the current image as PNG on every read. The result can therefore differ
            ' from the string that was originally set if that string held another format.
            If Immagine IsNot Nothing Then Return ImageToString(Immagine)
            Return ""
        End Get
        Set(value As String)
            _Immagine = ImageFromString(value)
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property BackGroundImmagine As Drawing.Image
        Get
            Return _BackGroundImmagine
        End Get
        Set(value As Drawing.Image)
            _BackGroundImmagine = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property StringaBackGroundImmagine As String
        Get
            ' Same PNG re-encoding as StringaImmagine, applied to the background image.
            If BackGroundImmagine IsNot Nothing Then Return ImageToString(BackGroundImmagine)
            Return ""
        End Get
        Set(value As String)
            _BackGroundImmagine = ImageFromString(value)
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property Visibile As Boolean
        Get
            Return _Visibile
        End Get
        Set(ByVal value As Boolean)
            _Visibile = value
            If _Owner IsNot Nothing Then
                _Owner.update()
            End If
        End Set
    End Property

    Public Property Owner As Object
        Get
            Return _Owner
        End Get
        Set(value As Object)
            ' Assigning the owner does not itself trigger update, so the owner must read the
            ' item's current state on its own.
            _Owner = value
        End Set
    End Property

    Public Property Radio As Windows.Forms.RadioButton
        Get
            Return _Radio
        End Get
        Set(value As Windows.Forms.RadioButton)
            _Radio = value
        End Set
    End Property

    Private Function ImageToString(ByVal i As Image) As String
        Try
            If i Is Nothing Then Return ""
            Dim ms As New System.IO.MemoryStream()
            ' Always PNG regardless of the image's source format. Any exception while saving is
            ' swallowed and yields an empty string.
            i.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function ImageFromString(ByVal s As String) As Image
        Try
            ' A Nothing argument throws on Trim and lands in the Catch, so both Nothing and blank
            ' input give Nothing. Text that is not valid Base64 or not valid image data also gives
            ' Nothing instead of an error.
            If s.Trim() = "" Then Return Nothing
            Dim imageBytes() As Byte
            imageBytes = Convert.FromBase64String(s)
            ' The stream is not disposed. This matters because GDI+ needs the stream behind
            ' Image.FromStream to stay alive for as long as the image is used.
            Dim ms As New System.IO.MemoryStream()
            ms.Write(imageBytes, 0, imageBytes.Length)
            Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
            Return img

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


End Class
