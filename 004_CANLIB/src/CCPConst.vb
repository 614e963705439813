''' <summary>
''' Limits and wait times of the CCP master (CCP.vb).
''' </summary>
Public Class CCPTypeConst
    'valeur maximale du compteur de lecture (CounterMaxLen chiffres)
    Public Const CCP_COUNTER_THRESHOLD As UInt32 = 999999UI
    'taille maximale des listes de messages
    Public Const CCP_MAX_PROCESS_MSG_NUMBER As Integer = 100
    Public Const CCP_MAX_DISPLAY_MSG_NUMBER As Integer = 1000
    'attente de la réponse en ms
    Public Const CCP_MSG_TIMEOUT As UInt32 = 100UI
    Public Const SELECT_CONFLICT_MSG_NUMBER As UInt32 = 100UI
End Class

Public Class CCPConst
    'le compteur de commande repart a 0 apres cette valeur
    Public Const PERIODE_MASK As UInt16 = &HFFUS
End Class
