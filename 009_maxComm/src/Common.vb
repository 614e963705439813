Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports System.Net
Imports System.Reflection
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports CommonLibVB
Imports max_Controlli

''' <summary>
''' Holds shared constants and the program identity strings. FormTextAndProgramStrings fills these
''' strings, the caption helpers read them, and the updater dialogs use PROGRAM_NAME as their title.
''' </summary>
Public Module Common

    Public Const DEFAULT_TEXTBOX_MSG_HEX As String = "firmware file name"
    Public Const DEFAULT_TEXTBOX_MSG_CAL As String = "calibration file name"

    Public Const COM_PORT_STRING_AUTO As String = "Auto"

    ''' <summary>
    ''' Ends with a backslash so callers can append a file name directly to the user's Documents
    ''' folder path.
    ''' </summary>
    Public DOC_TOOL As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\"

    ''' <summary>
    ''' These stay empty until FormTextAndProgramStrings runs. FormTextUpdateConfigRevAndDaysLeft
    ''' starts from PROGRAM_TITLE, so calling it first gives a caption with no program name.
    ''' </summary>
    Public PROGRAM_NAME As String = ""
    Public PROGRAM_RELEASE As String = ""
    Public PROGRAM_DATE As String = ""
    Public PROGRAM_TITLE As String = ""

    ''' <summary>
    ''' Sends a synchronous request and returns the response body only when it is wrapped in the two
    ''' marker comments, with the markers removed. A body of "&lt;!-- start PHP Output
    ''' --&gt;1.2.3&lt;!-- end PHP Output --&gt;" returns "1.2.3". A network error, a timeout
    ''' (personal_timeout is in milliseconds) or missing markers all give "", so callers treat an
    ''' empty result as failure.
    ''' </summary>
    Public Function OpenMessaggioURL(ByVal sInURL As String, ByVal personal_timeout As Integer) As String
        Dim objhTTPRequest As System.Net.HttpWebRequest
        Dim objhTTPResponse As System.Net.HttpWebResponse
        Dim objStream As Stream
        Dim sOutBuff As String
        Dim stx_to_eval As String
        Dim etx_to_eval As String
        Dim temp_poxy As String

        Try
            objhTTPRequest = CType(WebRequest.Create(sInURL), HttpWebRequest)
            'richiedo la connession
            ' accesso alla risorsa...
            objhTTPRequest.Timeout = personal_timeout
            ' The later ContentType assignment below replaces this value before the request is
            ' sent.
            objhTTPRequest.ContentType = "text/html"

            objhTTPRequest.Credentials = CredentialCache.DefaultCredentials
            objhTTPRequest.KeepAlive = False

            objhTTPRequest.Accept = "text/xml,application/xml,application/xhtml+xml,text/html;q=0.9,text/plain;q=0.8,image/png,*/*;q=0.5"
            objhTTPRequest.Headers.Add(HttpRequestHeader.AcceptLanguage, "it-IT,it;")
            objhTTPRequest.Headers.Add("Accept-Charset", "ISO-8859-1,utf-8;q=0.7,*;q=0.7")
            objhTTPRequest.UserAgent = "Mozilla/5.0 (Windows NT 6.1; WOW64; rv:30.0) Gecko/20100101 Firefox/30.0"
            objhTTPRequest.ContentType = "application/x-www-form-urlencoded; charset=UTF-8"

            ' verifico se c'è un proxy che può funzionare
            If Not objhTTPRequest.Proxy Is Nothing Then
                ' GetProxy returns the request URI itself when no proxy applies. Only when it
                ' returns a different address is that proxy set explicitly, using the logged-in
                ' user's credentials.
                temp_poxy = objhTTPRequest.Proxy.GetProxy(objhTTPRequest.RequestUri).ToString
                If temp_poxy <> objhTTPRequest.RequestUri.ToString Then
                    objhTTPRequest.UseDefaultCredentials = True
                    objhTTPRequest.Proxy = New WebProxy(temp_poxy, False)
                    objhTTPRequest.Proxy.Credentials = CredentialCache.DefaultCredentials
                End If
            End If


            ' GetResponse throws on a timeout or an error status, and the Catch below turns that
            ' into "".
            objhTTPResponse = CType(objhTTPRequest.GetResponse(), HttpWebResponse)
            Using objhTTPResponse
                objStream = objhTTPResponse.GetResponseStream()
                Using objStream
                    ' The body is decoded as UTF-8 and trimmed, so leading or trailing whitespace
                    ' cannot make the StartsWith and EndsWith marker checks fail.
                    sOutBuff = New StreamReader(objStream, System.Text.Encoding.UTF8).ReadToEnd().Trim()
                End Using
            End Using

            stx_to_eval = "<!-- start PHP Output -->"
            etx_to_eval = "<!-- end PHP Output -->"

            If sOutBuff.StartsWith(stx_to_eval) = False Then Return "" 'errore
            If sOutBuff.EndsWith(etx_to_eval) = False Then Return "" 'errore
            'phase STX
            sOutBuff = sOutBuff.Replace(stx_to_eval, "")

            ' Replace removes every occurrence of each marker, including any inside the payload,
            ' not just the outer pair.
            sOutBuff = sOutBuff.Replace(etx_to_eval, "")

            Return sOutBuff
        Catch exc As Exception
            Return ""
        End Try


    End Function

    ''' <summary>
    ''' Builds a pattern in which each field follows the start of the input or a delimiter. A field
    ''' is either wrapped in the qualifier, where a doubled qualifier stands for one qualifier, or
    ''' is a run of non-delimiter characters. Regex.Split also puts captured group text into the
    ''' result, so the named token captures appear in the returned array alongside the text between
    ''' matches.
    ''' </summary>
    Public Function Split(expression As String, delimiter As String, qualifier As String, ignoreCase As Boolean) As String()
        Dim pattern As String = String.Format("(?:^|{0})(?:{1}(?<token>(?:(?:[^{1}]|{1}{1})*)){1}|(?<token>[^{0}]*))", Regex.Escape(delimiter), Regex.Escape(qualifier))
        ' Multiline lets ^ match after each newline, so every line starts a new first field. The
        ' regex is compiled again on each call.
        Dim ro As RegexOptions = RegexOptions.Multiline Or RegexOptions.Compiled
        If ignoreCase Then
            ro = ro Or RegexOptions.IgnoreCase
        End If
        Dim r As Regex = New Regex(pattern, ro)
        Return r.Split(expression)
    End Function

    ''' <summary>
    ''' A positive err_code shows msg followed directly by "Error: N", then msg_help if given, and
    ''' returns False. For example, 5 with "Write failed. " shows "Write failed. Error: 5". A value
    ''' of -1 shows msg alone and returns False. Zero and any other negative value show a warning
    ''' icon and return True.
    ''' </summary>
    Public Function EcuOpInfoBox(ByVal err_code As Integer, ByVal msg As String, Optional ByVal title As String = "System", Optional ByVal msg_help As String = "") As Boolean
        Dim m_str As String

        Select Case err_code
            Case Is > 0
                m_str = "Error: " + CStr(err_code)
                If msg_help = "" Then
                    MsgBox(msg + m_str, vbOKOnly + vbInformation, title)
                Else
                    MsgBox(msg + m_str + msg_help, vbOKOnly + vbInformation, title)
                End If
                Return False
            Case -1
                MsgBox(msg, vbOKOnly + vbInformation, title)
                Return False
            Case Else
                MsgBox(msg, vbOKOnly + vbExclamation, title)
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Stores the identity strings and sets the caption. Name "Tool" with ver "2.1" gives "Tool
    ''' release 2.1", while an empty or blank ver gives just "Tool". PROGRAM_DATE is stored but not
    ''' shown in the caption.
    ''' </summary>
    Public Sub FormTextAndProgramStrings(ByRef f As System.Windows.Forms.Form, ByVal nome As String, Optional ByVal ver As String = "", Optional ByVal data As String = "")

        PROGRAM_NAME = nome
        PROGRAM_RELEASE = ver
        PROGRAM_DATE = data

        If PROGRAM_RELEASE.Trim <> "" Then
            PROGRAM_TITLE = PROGRAM_NAME + " release " + PROGRAM_RELEASE
        Else
            PROGRAM_TITLE = PROGRAM_NAME
        End If
        f.Text = PROGRAM_TITLE

    End Sub

    ''' <summary>
    ''' Rebuilds the caption from PROGRAM_TITLE on each call, so repeated calls do not pile up
    ''' suffixes. Val takes the leading number of the stored config name: "12_x" gives 12, and a
    ''' name with no leading number gives 0.
    ''' </summary>
    Public Sub FormTextUpdateConfigRevAndDaysLeft(ByRef f As System.Windows.Forms.Form, ByRef u As UserSettings, ByVal current_report As String, ByVal lic As LicenseManager)
        Dim configName As String = u.Load_LastConfigName()

        ' A stored report that differs from current_report marks the configuration as modified in
        ' the caption.
        Dim report_changed As Boolean = u.Load_LastConfigReport() <> current_report
        f.Text = PROGRAM_TITLE + " --- config rev: " + CStr(Val(configName))

        If report_changed Then
            f.Text = f.Text + " - config modified"
        End If

        ' Only time-limited licenses with days still left get the countdown suffix. With DaysLeft
        ' 3 the caption ends "--- days left: 3 - Expire days", and with exactly 1 it ends "- It
        ' expires tomorrow!".
        If lic.IsLicenzaTempo = False Then Exit Sub

        If lic.DaysLeft > 0 Then
            f.Text = f.Text + " --- days left: " + CStr(lic.DaysLeft)
        Else
            Exit Sub
        End If

        If lic.DaysLeft = 1 Then
            f.Text = f.Text + " - It expires tomorrow!"
        Else
            f.Text = f.Text + " - Expire days"
        End If
    End Sub

End Module

''' <summary>
''' Carries the details of a failed multi-variable read. ToString puts one field per CRLF-separated
''' line and adds the Message line only when Message is not empty.
''' </summary>
Public Class EventParam_Read_MultiSysVar_Error
    Public BytesReceived As Integer = 0
    Public ErrorCode As Integer = 0
    Public IsTimeout As Boolean = False
    Public Message As String = ""
    Public ErrorCounter As Integer = 0

    Public Overrides Function ToString() As String
        Dim out_string As String = ""
        out_string = out_string + "BytesReceived: " + BytesReceived.ToString + vbCrLf
        out_string = out_string + "ErrorCode: " + ErrorCode.ToString + vbCrLf
        out_string = out_string + "ErrorCounter: " + ErrorCounter.ToString + vbCrLf
        out_string = out_string + "IsTimeout: " + IsTimeout.ToString
        If Message <> "" Then
            out_string = out_string + vbCrLf + "Message: " + Message
        End If
        Return out_string
    End Function
End Class
