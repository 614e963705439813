''' <summary>Text patterns shared by the configuration files.</summary>
Public Class Literals
    ''' <summary>UTC creation and modification stamps of a configuration's SETUP section.</summary>
    Public Const DatePattern_CfgFile As String = "yyyy-MM-dd HH:mm:ss"
End Class

''' <summary>Column names of a configuration's LAYOUT section.</summary>
Public Enum FieldsSectionLayout As Integer
    NAME
    VALUE
End Enum

''' <summary>The "all ports" entry of the port choice; a Config_server port equal to it is stored as "".</summary>
Friend Class ComboAssAll
    Public Shared ReadOnly Text As String = "ALL"
End Class

Partial Class CustomGridMixed
    ''' <summary>Prefix of the grid's column names.</summary>
    Private Const CC_COLUMN As String = "CC_COLUMN"
End Class

Namespace My.Resources
    ''' <summary>The part's resources (Resources.resx); the help pages are blank placeholders.</summary>
    Friend Module Resources
        Private ReadOnly _rm As New Global.System.Resources.ResourceManager("max_Comm.Resources", GetType(Resources).Assembly)
        Friend ReadOnly Property help_interpola_pag1 As Bitmap
            Get
                Return CType(_rm.GetObject("help_interpola_pag1"), Bitmap)
            End Get
        End Property
        Friend ReadOnly Property help_interpola_pag2 As Bitmap
            Get
                Return CType(_rm.GetObject("help_interpola_pag2"), Bitmap)
            End Get
        End Property
        Friend ReadOnly Property help_interpola_pag3 As Bitmap
            Get
                Return CType(_rm.GetObject("help_interpola_pag3"), Bitmap)
            End Get
        End Property
        Friend ReadOnly Property help_interpola_pag4 As Bitmap
            Get
                Return CType(_rm.GetObject("help_interpola_pag4"), Bitmap)
            End Get
        End Property
    End Module
End Namespace
