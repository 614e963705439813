' Named strings and constants that the files of this part use.

''' <summary>File-dialog filters and titles used by Dialog and Dialog.DialogExt.</summary>
Friend NotInheritable Class CultureString
    Public Const filterall As String = "All files (*.*)|*.*"
    Public Const TxtFiles As String = "Text files (*.txt)|*.txt"
    Public Const BinFile As String = "Binary files (*.bin)|*.bin"
    Public Const HexFile As String = "Intel hex files (*.hex)|*.hex"
    Public Const Intel32Files As String = "S19 files (*.s19)|*.s19"
    Public Const A2LFilter As String = "ASAP2 files (*.a2l)|*.a2l"
    Public Const LogFilter As String = "Log files (*.log)|*.log"
    Public Const ZipFile As String = "Zip files (*.zip)|*.zip"
    Public Const XmlFiles As String = "XML files (*.xml)|*.xml"
    Public Const UcfFiles As String = "UCF files (*.ucf)|*.ucf"
    Public Const UcfFiles2 As String = "UCF2 files (*.ucf2)|*.ucf2"
    Public Const Da2Files As String = "DA2 files (*.da2)|*.da2"
    Public Const DatFilter As String = "DAT files (*.dat)|*.dat"
    Public Const EcuUpdateArchiveFiles As String = "ECU update archives (*.ecu_update_archive)|*.ecu_update_archive"
    Public Const D2xxBinFiles As String = "Firmware images (*.hex)|*.hex"
    Public Const Asap2A2lFiles As String = "ASAP2 files (*.a2l)|*.a2l"
    Public Const Asap2ZipFiles As String = "Zipped ASAP2 files (*.zip)|*.zip"
    Public Const DialogOpenTitle As String = "Open"
    Public Const DialogSaveTitle As String = "Save as"
    Public Const DialogOpenST10FlasherDumpTitle As String = "Open ST10 flasher dump"
    Public Const DialogOpenEEpromDescriptorTitle As String = "Open EEPROM descriptor"
End Class

Namespace WorkSpaceDB
    Friend NotInheritable Class WorkSpaceVersion
        Public Shared Function getFilter() As String
            Return "Workspace files (*.workspace)|*.workspace"
        End Function
    End Class
End Namespace

Namespace CalibrationDB
    Friend NotInheritable Class CalibrationVersion
        Public Shared Function getFilter() As String
            Return "Calibration files (*.calibration)|*.calibration"
        End Function
    End Class
End Namespace

''' <summary>Shadows Microsoft.VisualBasic.FileSystem inside this part; Dialog only reads Dot.</summary>
Friend NotInheritable Class FileSystem
    Public Const Dot As String = "."
End Class

Friend Module GlobalVars
    Public ReadOnly SLASH As String = IO.Path.DirectorySeparatorChar
    ''' <summary>Character codes that Utils.XmlSplit splits an XML id list on.</summary>
    Public Const XMLTREE_SEPARATOR As Integer = 59
    Public Const XMLNODE_SEPARATOR As Integer = 44
End Module

Friend NotInheritable Class ZedGraphDef
    Public Const MAX_YAXIS As Double = 1.0E+15
    Public Const MSG_YSCALE_ERROR As String = "The maximum must not be below the minimum."
    Public Const MSG_CURVE_DELETE As String = "Delete this curve?"
End Class

Namespace Global.CommonLib
    ''' <summary>Read as CommonLib.UtcDateTimeFormat by EcuUpdateManager.</summary>
    <HideModuleName()> Friend Module CommonLibVBDefs
        Public Const UtcDateTimeFormat As String = "yyyy-MM-dd HH:mm:ss"
    End Module
End Namespace

Namespace My.Resources
    Friend NotInheritable Class Messaggi
        Public Const MSG_0121 As String = "The selected file does not exist."
    End Class
End Namespace
