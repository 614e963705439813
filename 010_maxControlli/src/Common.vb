''' <summary>
''' Groups shared byte constants: variable widths of 1, 2 and 4 bytes, parameter versus variable
''' mode, signedness flags, operator levels numbered 0 to 4, and diagnostic modes 0 to 2.
''' </summary>
Public Class Common
    Public Const LEN_VAR_BYTE As Byte = 1
    Public Const LEN_VAR_WORD As Byte = 2
    Public Const LEN_VAR_LONG As Byte = 4
    Public Const MODE_PARAMETRO As Byte = 1
    Public Const MODE_VARIABILE As Byte = 0
    Public Const VAR_SIGNED As Byte = 1
    Public Const VAR_UNSIGNED As Byte = 0
    Public Const OPR_BASIC As Byte = 0
    Public Const OPR_STANDARD As Byte = 1
    Public Const OPR_ADVANCED As Byte = 2
    Public Const OPR_POWER As Byte = 3
    Public Const OPR_CHUPACABRAS As Byte = 4
    Public Const DIAG_MODE_ERRORE As Byte = 0
    Public Const DIAG_MODE_AZIONE As Byte = 1
    Public Const DIAG_MODE_RESET As Byte = 2
End Class
