''' <summary>
''' Holds a fixed table of named parameters, each with a numeric code and an editable flag, and
''' answers lookups against it. Callers can map a code to its label or a label to its code, or get
''' an entry's position in the table. IsEditable gives a three-way answer: 1 for editable, 0 for not
''' editable, and -1 for unknown. TextList and IdList return the labels or codes of every entry
''' whose flag matches, in table order. All lookups are linear scans over the same private array, so
''' the first matching entry wins.
''' </summary>
Public Module SysVarCtrl

    ''' <summary>
    ''' One table row, pairing a display label with its numeric code and its editable flag.
    ''' </summary>
    Private Class ParameterEntry
        Public Label As String
        Public Code As Short
        Public Editable As Boolean

        Public Sub New(ByVal Text As String, ByVal Id As Short, ByVal Editable As Boolean)
            Me.Label = Text
            Me.Code = Id
            Me.Editable = Editable
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return Label
            End Get
        End Property

        Public ReadOnly Property Id() As Short
            Get
                Return Code
            End Get
        End Property

        Public ReadOnly Property IsEditable2() As Boolean
            Get
                Return Editable
            End Get
        End Property

        ''' <summary>
        ''' This returns the same field as IsEditable2. The module's own lookups read only
        ''' IsEditable2.
        ''' </summary>
        Public ReadOnly Property IsModifiable() As Boolean
            Get
                Return Editable
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Codes are not positions. For example, code 15 sits at index 2. Table order decides what
    ''' IndexOf returns and the order of the entries in TextList and IdList.
    ''' </summary>
    Private Arr() As ParameterEntry = { _
        New ParameterEntry("Ianni", 0, True), _
        New ParameterEntry("Form Toolbar", 1, True), _
        New ParameterEntry("IDmAcqTy", 15, True), _
        New ParameterEntry("IDmAcqCo", 5, True), _
        New ParameterEntry("IDmDpTy ", 6, True), _
        New ParameterEntry("IDmDpCo", 9, True), _
        New ParameterEntry("IDmSgnA", 11, True), _
        New ParameterEntry("Garp", 10, True), _
        New ParameterEntry("Rango", 13, True), _
        New ParameterEntry("SpanList", 14, True), _
        New ParameterEntry("Bool", 3, False), _
        New ParameterEntry("XmlObjects (Rango)", 21, False), _
        New ParameterEntry("Output", 22, False), _
        New ParameterEntry("Stats", 47, False), _
        New ParameterEntry("ListTable", 48, False), _
        New ParameterEntry("Connessione", 23, False), _
        New ParameterEntry("Immagine", 50, False), _
        New ParameterEntry("Tipo", 51, False), _
        New ParameterEntry("HistoryStorage", 53, False), _
        New ParameterEntry("SelectOptionParameters", 55, False), _
        New ParameterEntry("Notes", 57, False) _
    }

    ''' <summary>
    ''' Returns the label for the first row with this code, or an empty string if no row has it. For
    ''' example, FindText(15) gives "IDmAcqTy".
    ''' </summary>
    Public Function FindText(ByVal Id As Short) As String
        For ctr As Integer = 0 To Arr.Length - 1 Step 1
            If Id = Arr(ctr).Id Then Return Arr(ctr).Text
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Labels are matched ignoring case through StrComp with CompareMethod.Text. The function
    ''' returns -1 when no label matches.
    ''' </summary>
    Public Function FindId(ByVal Text As String) As Short
        For ctr As Integer = 0 To Arr.Length - 1 Step 1
            If StrComp(Text, Arr(ctr).Text, CompareMethod.Text) = 0 Then Return Arr(ctr).Id
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the table position of the first row with this code, or -1 if none has it.
    ''' </summary>
    Public Function IndexOf(ByVal Id As Short) As Short
        For ctr As Integer = 0 To Arr.Length - 1 Step 1
            If Id = Arr(ctr).Id Then Return ctr
        Next
        Return -1
    End Function

    Public Function IndexOf(ByVal Text As String) As Short
        For ctr As Integer = 0 To Arr.Length - 1 Step 1
            If StrComp(Text, Arr(ctr).Text, CompareMethod.Text) = 0 Then Return ctr
        Next
        Return -1
    End Function

    ''' <summary>
    ''' For example, IsEditable(47) finds "Stats" at index 13, whose flag is False, so it returns 0.
    ''' </summary>
    Public Function IsEditable(ByVal Id As Short) As Short
        Dim Index As Short = IndexOf(Id)
        Select Case Index
            Case -1
                Return -1
            Case Else
                If Arr(Index).IsEditable2 Then Return 1
                Return 0
        End Select
    End Function

    Public Function IsEditable(ByVal Text As String) As Short
        Dim Index As Short = IndexOf(Text)
        Select Case Index
            Case -1
                Return -1
            Case Else
                If Arr(Index).IsEditable2 Then Return 1
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Adds no logic of its own and gives exactly the same tri-state result as IsEditable.
    ''' </summary>
    Public Function IsParametro(ByVal Id As Short) As Short
        Return IsEditable(Id)
    End Function

    Public Function IsParametro(ByVal Text As String) As Short
        Return IsEditable(Text)
    End Function

    ''' <summary>
    ''' The array is grown by one slot with ReDim Preserve for each match. TextList(True) returns
    ''' the ten labels from "Ianni" through "SpanList".
    ''' </summary>
    Public Function TextList(ByVal Editable As Boolean) As String()
        Dim lst(0) As String
        Dim cnt As Integer = 0
        For ctr1 As Integer = 0 To Arr.Length - 1 Step 1
            If Arr(ctr1).IsEditable2 = Editable Then
                ReDim Preserve lst(cnt)
                lst(cnt) = Arr(ctr1).Text
                cnt += 1
            End If
        Next
        Return lst
    End Function

    Public Function IdList(ByVal Editable As Boolean) As Byte()
        Dim lst(0) As Byte
        Dim cnt As Integer = 0
        For ctr1 As Integer = 0 To Arr.Length - 1 Step 1
            If Arr(ctr1).IsEditable2 = Editable Then
                ReDim Preserve lst(cnt)
                ' Every code in the table lies between 0 and 57, so CByte does not overflow.
                ' IdList(True) gives {0,1,15,5,6,9,11,10,13,14}.
                lst(cnt) = CByte(Arr(ctr1).Id)
                cnt += 1
            End If
        Next
        Return lst
    End Function

End Module
