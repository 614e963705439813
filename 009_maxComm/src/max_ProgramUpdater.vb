Imports CommonLibVB
Imports max_Crc
Imports max_fw_reader
Imports max_Controlli
Imports System.Threading
Imports System.Web

''' <summary>
''' The constructors query a remote endpoint synchronously and store the latest and current
''' versions. DownloadNuovaVersione later compares these, asks the user, downloads the package and
''' opens it. Progress and errors go to an optional label and, on request, to dialogs.
''' </summary>
Public Class max_ProgramUpdater

    ''' <summary>
    ''' Only the exact replies "registered" and "unregistered" map to the first two states. Any
    ''' other reply, including a failed request, maps to ReturnError.
    ''' </summary>
    Public Enum ProgramRegState
        NotRegistered = 0
        Registered = 1
        ReturnError = 2
    End Enum

    ''' <summary>
    ''' These values index msg_lang, so their order must match the order of the Add calls in
    ''' Load_LangFile. Each language adds nine entries, starting with an empty one at index 0.
    ''' </summary>
    Private Enum lang_list As Integer
        dwl_questions_1 = 0
        dwl_questions_2
        web_check
        dwl_questions_3
        updated_alert_title
        updated_alert_msg
        updated_questions_1
        updated_questions_2
        check_reg_error
    End Enum

    Private msg_lang As List(Of String)
    Private SITE_PACK As String = "http://www.software-updates.example/"
    Private PATH_CHECK_UPDATE As String
    Private last_ver_chk_lib As Version = New Version(0, 0, 0, 0)
    Private actual_ver_chk_lib As Version = New Version(0, 0, 0, 0)
    Private NAME_LIB_CHK As String = ""
    Private langs As String() = New String() {"it", "en"}
    Private w_label As Windows.Forms.Label
    Private program_name As String
    Private program_ver As String
    Private program_user_code As String
    Private program_user_mode As Integer
    Private program_config_rev As Integer
    Private program_config_mod As Boolean
    Private path_updated_msg As String

    Private Sub Load_LangFile(ByVal act_lang As String)
        ' An unknown code falls back to the first entry, so "de" gets IndexOf -1 and loads the
        ' "it" messages.
        Dim i As Integer = Array.IndexOf(langs, act_lang)
        If i = -1 Then
            act_lang = langs(0)
        Else
            act_lang = langs(i)
        End If
        'aggiungendoli in quest'ordine l'indice per l'accesso è già quello enumerato
        msg_lang = New List(Of String)
        Select Case act_lang
            Case langs(0)
                msg_lang.Add("")
                msg_lang.Add("E' disponibile una nuova versione del programma, vuoi visitare la sezione materiale ora o più tardi?")
                msg_lang.Add("Collegamento col Web...")
                msg_lang.Add("E' disponibile una nuova versione del programma, vuoi scaricarla ora? Sarai guidato nel processo di download e installazione.")
                msg_lang.Add("E' disponibile una nuova versione del programma.")
                msg_lang.Add("Il download del programma ti permetterà di avere l'ultima versione del software.")
                msg_lang.Add("Procedere al  download?")
                msg_lang.Add("L'applicazione è già aggiornata all'ultima versione disponibile.")
                msg_lang.Add("Si è verificato un'errore durante l'aggiornamento del programma: ")
            Case langs(1)
                msg_lang.Add("")
                msg_lang.Add("A new version of the software is available, do you want to see it now or later?")
                msg_lang.Add("Loading web...")
                msg_lang.Add("A new version of the software is available, would you like to download it now?")
                msg_lang.Add("A new version of the software is vailable.")
                msg_lang.Add("Download the program will allow you to get the latest version of the software.")
                msg_lang.Add("Download now?")
                msg_lang.Add("The application is already up to date version.")
                msg_lang.Add("It has occurred while updating the program: ")
        End Select

    End Sub

    Private Sub reset_version_info()
        last_ver_chk_lib = New Version(0, 0, 0, 0)
        actual_ver_chk_lib = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Sends the program name and version to the update endpoint and stores the reply as the latest
    ''' version. When the check is disabled, the reply is empty, or a version string cannot be
    ''' parsed, both versions are reset to zero.
    ''' </summary>
    Public Sub New(ByVal p_label As Windows.Forms.Label, ByVal p_program_name As String, ByVal p_ver_sw As String, ByVal p_ask_version As Boolean, ByVal p_lang As String, Optional ByVal p_show_alert_box As Boolean = False)
        NAME_LIB_CHK = p_program_name
        PATH_CHECK_UPDATE = SITE_PACK + "updates.php?app_name="
        path_updated_msg = SITE_PACK + NAME_LIB_CHK + "-updated_message.html"

        w_label = p_label
        program_name = p_program_name
        program_ver = p_ver_sw

        'lettura  messaggi nella lingua scelta 
        Call Load_LangFile(p_lang)

        Dim url As String
        url = PATH_CHECK_UPDATE + HttpUtility.UrlEncode(p_program_name) + "&curr_ver=" + HttpUtility.UrlEncode(p_ver_sw)
        'abilito la richiesta
        If p_ask_version = False Then
            Call reset_version_info()
            Exit Sub
        End If

        ' Shows the progress text before the blocking request, because the UI thread is busy until
        ' the response arrives or the 178 ms timeout expires.
        Call LabelAggiorna(msg_lang(lang_list.dwl_questions_2), False)

        Dim new_ver As String = Common.OpenMessaggioURL(url, 178)

        If new_ver = "" Then
            Call HelpMessaggio(msg_lang(lang_list.updated_alert_title), p_show_alert_box, msg_lang(lang_list.check_reg_error), path_updated_msg)
            Call reset_version_info()
            Exit Sub
        End If

        Try
            ' Version parsing throws for text that is not two to four dotted numbers. A failure on
            ' either string resets both versions.
            last_ver_chk_lib = New Version(new_ver)
            actual_ver_chk_lib = New Version(p_ver_sw)

        Catch ex As Exception
            Call HelpMessaggio(msg_lang(lang_list.updated_alert_msg), p_show_alert_box, msg_lang(lang_list.check_reg_error), path_updated_msg)
            Call reset_version_info()
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Uses the serial-number endpoint and keeps the user code, mode and configuration data in
    ''' fields, so GetRemoteControlSessionId and IsProgramRegistered can rebuild the same query
    ''' later. When p_update_label is False, label and dialog output is suppressed, but a failure
    ''' still resets the versions.
    ''' </summary>
    Public Sub New(ByVal p_label As Windows.Forms.Label, ByVal p_program_name As String, ByVal p_ver_sw As String, ByVal p_user_code As String, ByVal p_user_mode As Integer, ByVal p_config_rev As Integer, ByVal p_config_mod As Boolean, ByVal p_check_version As Boolean, ByVal p_lang As String, Optional ByVal p_show_alert_box As Boolean = False, Optional ByVal p_update_label As Boolean = True)
        'senza asincronismo faccio il controllo con tutti i parametri
        Dim new_ver As String
        'costruisco la stringa web

        NAME_LIB_CHK = p_program_name
        PATH_CHECK_UPDATE = SITE_PACK + "serial_number_access.php?app_name="
        path_updated_msg = SITE_PACK + NAME_LIB_CHK + "-updated_message.html"

        w_label = p_label
        program_name = p_program_name
        program_ver = p_ver_sw
        program_user_code = p_user_code
        program_user_mode = p_user_mode
        program_config_rev = p_config_rev
        program_config_mod = p_config_mod

        'lettura  messaggi nella lingua scelta 
        Call Load_LangFile(p_lang)

        ' CStr turns the Boolean into "True" or "False" in the query string.
        Dim url As String = PATH_CHECK_UPDATE + HttpUtility.UrlEncode(p_program_name) + "&curr_ver=" + HttpUtility.UrlEncode(p_ver_sw) + "&u_code=" + HttpUtility.UrlEncode(p_user_code) + "&u_mode=" + CStr(p_user_mode) + "&u_conf_rev=" + CStr(p_config_rev) + "&u_conf_mod=" + CStr(p_config_mod)


        If p_check_version = False Then
            Call reset_version_info()
            Exit Sub
        End If
        If p_update_label = True Then
            Call LabelAggiorna(msg_lang(lang_list.dwl_questions_2), False)
        End If

        new_ver = Common.OpenMessaggioURL(url, 178)
        If new_ver = "" Then
            If p_update_label = True Then
                Call HelpMessaggio(msg_lang(lang_list.updated_alert_title), p_show_alert_box, msg_lang(lang_list.check_reg_error), path_updated_msg)
            End If
            Call reset_version_info()
            Exit Sub
        End If

        Try
            last_ver_chk_lib = New Version(new_ver)
            actual_ver_chk_lib = New Version(p_ver_sw)
        Catch ex As Exception
            'probabilmente c'è un errore all'interno della istruzione, 
            If p_update_label = True Then
                Call HelpMessaggio(msg_lang(lang_list.updated_alert_msg), p_show_alert_box, msg_lang(lang_list.check_reg_error), path_updated_msg)
            End If
            Call reset_version_info()
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Compresses and encrypts the text through the library, then Base64-encodes the bytes so they
    ''' can travel as text.
    ''' </summary>
    Private Function stringEnCrypt(ByVal str As String) As String
        Dim my_str As String
        my_str = System.Convert.ToBase64String(CommonLibVB.CryptEngine.Compress_Encrypt_Text_To_ByteArray(str))
        Return my_str
    End Function

    ''' <summary>
    ''' DoEvents lets the label repaint while the UI thread is blocked, and the 150 ms pause keeps
    ''' the text visible. When wait is True, a modal info dialog showing the same text follows.
    ''' </summary>
    Private Sub LabelAggiorna(ByVal t As String, ByVal wait As Boolean)
        If IsNothing(w_label) Then Exit Sub
        w_label.Text = t
        Windows.Forms.Application.DoEvents()

        Thread.Sleep(150)


        If wait = False Then Exit Sub

        Dim my_f As New CommonLibVB.DialogBoxInfoLink(Common.PROGRAM_NAME, t)
        my_f.ShowDialog()
    End Sub

    ''' <summary>
    ''' With show_box set, the dialog text is msg, a CRLF, then msg1. It is passed msg.Length + 2,
    ''' which is where msg1 starts after the two CRLF characters, together with msg1's length and
    ''' msg2.
    ''' </summary>
    Private Sub HelpMessaggio(ByVal msg As String, ByVal show_box As Boolean, ByVal msg1 As String, ByVal msg2 As String)
        If IsNothing(w_label) Then Exit Sub
        w_label.Text = msg
        Windows.Forms.Application.DoEvents()
        Threading.Thread.Sleep(150)
        If show_box = False Then Exit Sub
        Dim t As String = msg
        msg = msg + vbCrLf + msg1
        Dim my_f As New CommonLibVB.DialogBoxInfoLink(Common.PROGRAM_NAME, msg, t.Length + 2, msg1.Length, msg2)
        my_f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns -1 for an empty or non-numeric reply, otherwise the numeric value, so a reply of
    ''' "42" returns 42. The query uses the fields set by the second constructor. After the first
    ''' constructor, the user code is Nothing and the numeric fields are 0.
    ''' </summary>
    Public Function GetRemoteControlSessionId() As Long
        Dim programma_web_mess As String

        programma_web_mess = Common.OpenMessaggioURL(PATH_CHECK_UPDATE + HttpUtility.UrlEncode(program_name) + "&curr_ver=" + HttpUtility.UrlEncode(program_ver) + "&u_code=" + HttpUtility.UrlEncode(program_user_code) + "&u_mode=" + CStr(program_user_mode) + "&u_conf_rev=" + CStr(program_config_rev) + "&u_conf_mod=" + CStr(program_config_mod) + "&session_code=1", 178)

        If programma_web_mess = "" OrElse IsNumeric(programma_web_mess) = False Then Return -1

        Return CLng(Val(programma_web_mess))


    End Function

    ''' <summary>
    ''' Compares the reply exactly, so case or extra text gives ReturnError.
    ''' </summary>
    Public Function IsProgramRegistered() As ProgramRegState
        Dim programma_web_mess As String

        programma_web_mess = Common.OpenMessaggioURL(PATH_CHECK_UPDATE + program_name + "&curr_ver=" + program_ver + "&u_code=" + program_user_code + "&u_mode=" + CStr(program_user_mode) + "&u_conf_rev=" + CStr(program_config_rev) + "&u_conf_mod=" + CStr(program_config_mod) + "&reg_status_chk", 178)


        If programma_web_mess = "registered" Then
            Return ProgramRegState.Registered
        ElseIf programma_web_mess = "unregistered" Then
            Return ProgramRegState.NotRegistered
        Else
            Return ProgramRegState.ReturnError
        End If
    End Function

    Public Function GetRegistrationLink(ByVal status As ProgramRegState) As String
        Dim web_str, to_str As String

        ' The user code is sent twice: encrypted and Base64-encoded as mail_to, and as an MD5 hash
        ' in check_sum. Both are URL-encoded.
        web_str = "&mail_to=" + HttpUtility.UrlEncode(stringEnCrypt(program_user_code)) + "&check_sum=" + HttpUtility.UrlEncode(MD5Helper.GenerateHashCode(program_user_code))
        Select Case status
            Case ProgramRegState.Registered
                to_str = SITE_PACK + NAME_LIB_CHK + "&reg_status_chk" + web_str
            Case ProgramRegState.NotRegistered
                to_str = SITE_PACK + NAME_LIB_CHK + "&no_serial_file" + web_str
            ' ReturnError and any other state give an empty link.
            Case Else
                to_str = ""
        End Select

        Return to_str

    End Function

    Public Function NuovaVersione() As String
        Return last_ver_chk_lib.ToString
    End Function

    ''' <summary>
    ''' Packs Major into the bits from 32 upward, Minor from bit 16 and Build in the low bits, and
    ''' ignores Revision. Version 1.2.3 gives 4294967296 + 131072 + 3 = 4295098371.
    ''' </summary>
    Private Function EncodeVersionNumber(ByVal v As Version) As Long
        Return (CLng(v.Major) << 32) + (CLng(v.Minor) << 16) + v.Build
    End Function

    Private Function DetermineIfNewVerIsAvaiable(ByVal check_all_numbers As Boolean) As Boolean
        If check_all_numbers = True Then
            Return (last_ver_chk_lib > actual_ver_chk_lib)
        Else
            Return (EncodeVersionNumber(last_ver_chk_lib) > EncodeVersionNumber(actual_ver_chk_lib))
        End If
    End Function

    ''' <summary>
    ''' Asks the user for a destination first. It then asks the server for the package path and
    ''' downloads SITE_PACK plus that path, showing progress, with a 100000 ms connection timeout
    ''' and overwrite enabled. Returns the chosen path, or "" on cancel or failure.
    ''' </summary>
    Private Function SaveNewVersionFromWeb() As String
        '//creo una nuova istanza della finestra di dialogo 
        Dim FileBrowse As New SaveFileDialog
        With FileBrowse
            '//imposto il nome al file

            .FileName = "Update " + last_ver_chk_lib.ToString + ".zip"

            .Filter = "Zip Files (*.zip)|*.zip"
            '//laso l'indice dei filtri a 0, quindi selezionerà il primo filtro 
            '// di default
            .FilterIndex = 0

            '//Ora mostro la finestra di dialogo, se l'utente presserà il tasto
            '//Salva il numero di file avrò il numeraro DialogResult.OK
            If FileBrowse.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return "" 'exit function

            ' The reply must carry the same output markers as every other request, and this call
            ' has a 260 ms timeout.
            Dim file_from_web As String = Common.OpenMessaggioURL(PATH_CHECK_UPDATE + NAME_LIB_CHK + "&downl", 260)
            If file_from_web = "" Then Return "" ' something goes wrong

            Try
                'effettuo il download del file
                My.Computer.Network.DownloadFile(SITE_PACK + file_from_web, FileBrowse.FileName, "", "", True, 100000, True)
            Catch ex As Exception
                Call HelpMessaggio(msg_lang(lang_list.check_reg_error), True, ex.Message, path_updated_msg)
                Return "" ' -- ERRORE 
            End Try

            Return FileBrowse.FileName


        End With
    End Function

    Public Function DownloadNuovaVersione(ByVal check_all_numbers As Boolean) As Boolean
        Dim file_name As String
        ' Version equality compares values, so this stops when the construction-time check failed
        ' or was skipped.
        If last_ver_chk_lib = New Version(0, 0, 0, 0) Then Return False
        ' verifico se c'è una nuova versione disponuile
        If DetermineIfNewVerIsAvaiable(check_all_numbers) = False Then
            Call LabelAggiorna(msg_lang(lang_list.updated_questions_2), False)
            Return False
        End If

        'scarico nuova versione
        Call LabelAggiorna(msg_lang(lang_list.updated_alert_msg), False)

        ' Only a Yes answer goes on to the download.
        If MsgBox(msg_lang(lang_list.updated_alert_msg) + vbCrLf + "Versione: " + NuovaVersione() + vbCrLf + msg_lang(lang_list.updated_questions_1), vbInformation + vbYesNo, Common.PROGRAM_NAME) <> vbYes Then Return False

        file_name = SaveNewVersionFromWeb()

        If file_name = "" Then Return False

        Try
            ' Starting the saved .zip path opens it with the program associated with that file
            ' type. Only a successful start returns True.
            System.Diagnostics.Process.Start(file_name)
        Catch ex As Exception
            Call HelpMessaggio(msg_lang(lang_list.check_reg_error), True, ex.Message, path_updated_msg)
            Return False
        End Try
        Return True

    End Function

End Class
