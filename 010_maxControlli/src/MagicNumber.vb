''' <summary>
''' Start of the log book, log book version and life time areas in the ECU's diagnostic memory.
''' The ECU's layout is not in this repository, so each area starts at offset 0.
''' </summary>
Public Class MagicNumber
    Public Enum LogBookFrames_Start
        First = 0
    End Enum
    Public Enum LogBookVersion_Start
        First = 0
    End Enum
    Public Enum LifeTime_Start
        First = 0
    End Enum
End Class
