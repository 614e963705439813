''' <summary>
''' Control kinds by their SysVarCtrl code; Nessuno is the code of an unknown label.
''' </summary>
Public Enum IdControl As Short
    Nessuno = -1
    Ianni = 0
    FormToolbar = 1
    Bool = 3
    IDmAcqCo = 5
    IDmDpTy = 6
    IDmDpCo = 9
    Garp = 10
    IDmSgnA = 11
    Rango = 13
    SpanList = 14
    IDmAcqTy = 15
    XmlObjects = 21
    Output = 22
    Connessione = 23
    Stats = 47
    ListTable = 48
    Immagine = 50
    Tipo = 51
    HistoryStorage = 53
    SelectOptionParameters = 55
    Notes = 57
End Enum
