Imports max_Controlli

''' <summary>
''' Names of the language workbook (file names, sheet names, column prefixes), the columns of a
''' BLUE control that hold its texts, and the messages the workbook code shows.
''' </summary>
Partial Class UserLanguageXls
    Private Const LANGUAGES_FILE_NO_PATH As String = "languages.xls"
    Private Const LANGUAGES_FILE_ENCRYPTED As String = "languages.dat"
    Private Const LANGUAGE_XLS_EXPORT_FILE As String = "languages_export.xls"
    Private Const DOC_FOLDER As String = "Excel XML (*.xls)|*.xls"
    ' sheets
    Private Const DB_COL_IT As String = "LANGUAGES"
    Private Const DB_COL_TESTO As String = "TEXTS"
    Private Const DB_COL_TABELLE_TESTO As String = "TABLES"
    Private Const DB_COL_COMBO_TESTO As String = "COMBO"
    ' columns and keys
    Private Const LANGUAGE_XLS_DEFAULT As String = "DEFAULT"
    Private Const ASAP2_INDEX As String = "EN"
    Private Const SUFFISSO_X64 As String = "X64_"
    Private Const LANGUAGE_XLS_EMPTY_COLUMN As String = "EMPTY"
    Private Const DB_COL_PREFISSO_TESTO As String = "TXT"
    Private Const DB_COL_PREFISSO_TESTO_SEP As String = DB_COL_PREFISSO_TESTO & ETICHETTA_SEPARAZIONE_INDICE
    Private Const DB_COL_PREFISSO_COMMENTO As String = "CMT"
    Private Const DB_COL_PREFISSO_COMMENTO_SEP As String = DB_COL_PREFISSO_COMMENTO & ETICHETTA_SEPARAZIONE_INDICE
    Private Const ETICHETTA_SEPARAZIONE_INDICE As String = "_"
    Private Const ETICHETTA_SEPARAZIONE_INDICE_BLUE As String = "."
    Private Const STRINGA_SEPARATRICE As String = vbCrLf
    Private Const STRINGA_SUFFISSO_HASH As String = "#"
    Private Const PV_SEPARATOR As String = ";"
    Private Const PANNELLO_ING_PV As String = "PV_"
    Private Const BUSSOLA_COMBO_NAME As String = "COMBO"
    Private Const BUSSOLA_ERRORI_NAME As String = "ERRORI"
    Private Const BUSSOLA_AZIONI_NAME As String = "AZIONI"
    Private Const BUSSOLA_COMBO_PV As String = "PV_COMBO_"
    Private Const BUSSOLA_ERRORI_PV As String = "PV_ERRORI_"
    Private Const BUSSOLA_AZIONI_PV As String = "PV_AZIONI_"
    Private Const DEVELOPER_LANGUAGE_TAG As String = "DEV"
    Private Const DEVELOPER_LANGUAGE_TEXT As String = "Developer"
    Private Const DEVELOPER_LANGUAGE_IMAGE As String = "DEV#"
    ' columns of a BLUE control
    Private Const BLUE_ID As Integer = tag_CONTROLLO_BLUE.ControlId.IDENTIFICATORE
    Private Const DB_COL_BLUE_TESTO As Integer = tag_CONTROLLO_BLUE.ControlId.ETICHETTA_ITALIANO
    Private Const DB_COL_BLUE_COMMENTO As Integer = tag_CONTROLLO_BLUE.ControlId.COMMENTO_ITALIANO
    Private Const DB_COL_BLUE_DESC_Z As Integer = tag_CONTROLLO_BLUE.ControlId.COMBO_TEMP_ITALIANO
    Private Const DB_COL_BLUE_DESC_E As Integer = tag_CONTROLLO_BLUE.ControlId.ERRORE_TEMP_ITALIANO
    Private Const DB_COL_BLUE_DESC_AE As Integer = tag_CONTROLLO_BLUE.ControlId.AZIONE_TEMP_ITALIANO
    Private Const BUSSOLA_COMBO_BLUE_COL As Integer = tag_CONTROLLO_BLUE.ControlId.IDENTIFICATORE
    Private Const BUSSOLA_ERRORI_BLUE_COL As Integer = tag_CONTROLLO_BLUE.ControlId.IDENTIFICATORE
    Private Const BUSSOLA_AZIONI_BLUE_COL As Integer = tag_CONTROLLO_BLUE.ControlId.IDENTIFICATORE
    ' messages
    Private Const SOFTWARE_MSGBOX_TITLE As String = "Languages"
    Private Const BUSSOLA_DEVELOPER_ERROR_NO_MODE As String = "Unknown text group"
    Private Const LANGUAGE_COPY_EXPORT As String = "Export a copy of the language workbook?"
    Private Const LANGUAGE_DIALOG_FORM As String = " (dialog)"
    Private Const LANGUAGE_XLS_WARNING As String = "WARNING"
    Private Const LANGUAGE_XLS_ERR1 As String = "The language workbook cannot be read."
    Private Const LANGUAGE_XLS_ERR3_1 As String = "Text "
    Private Const LANGUAGE_XLS_ERR3_2 As String = " already present. "
    Private Const LANGUAGE_XLS_ERR3_3 As String = "Old: "
    Private Const LANGUAGE_XLS_ERR3_4 As String = "New: "
    Private Const LANGUAGE_XLS_ERR3_5 As String = "Replace it?"
    Private Const LANGUAGE_XLS_DEFAULT_NOT_EXPORTED As String = "The default workbook was not exported."
    Private Const LANGUAGE_XLS_DEFAULT_NOT_IMPORTED As String = "The default workbook was not imported."
    Private Const LANGUAGE_XLS_SAVE_ERR_1 As String = "The language workbook "
    Private Const LANGUAGE_XLS_SAVE_ERR_2 As String = " cannot be saved"
    Private Const LANGUAGE_XLS_SAVE_ERR_3 As String = " to "
    Private Const LANGUAGE_XLS_SAVE_ERR_4 As String = "."
    Private Const LANGUAGE_DAT_WRITE_MSG_1 As String = "The language workbook has changed."
    Private Const LANGUAGE_DAT_WRITE_MSG_2 As String = "Save it"
    Private Const LANGUAGE_DAT_WRITE_MSG_3 As String = " into the configuration folder"
    Private Const LANGUAGE_DAT_WRITE_MSG_4 As String = " (the old one is replaced)"
    Private Const LANGUAGE_DAT_WRITE_MSG_5 As String = "?"
    Private Const LANGUAGE_DAT_WRITE_MSG_6 As String = "Yes: save."
    Private Const LANGUAGE_DAT_WRITE_MSG_7 As String = "No: discard the changes."
    Private Const LANGUAGE_DAT_WRITE_MSG_8 As String = "Cancel: keep working."

    ''' <summary>Sheet-name parts of the six text sections.</summary>
    Private Class DESCRIZIONI_SEZIONI
        Public Const SENSORI As String = "SENSORS"
        Public Const ADDITIONALS As String = "ADDITIONALS"
        Public Const DEVICE_CONTROL As String = "DEVICE_CONTROL"
        Public Const INSTRUMENT_CLUSTER As String = "INSTRUMENT_CLUSTER"
        Public Const SECURITY_ACCESS As String = "SECURITY_ACCESS"
        Public Const TPMS As String = "TPMS"
    End Class
End Class
