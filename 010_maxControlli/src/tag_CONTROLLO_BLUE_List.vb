' Loads control definitions from an XML file into an in-memory list and writes that list back as a
' text file. ImportFromXml reads each "controllo" element into a tag_CONTROLLO_BLUE, storing most
' child values under prefixed keys and calling a caller-supplied converter to get combo texts. A
' successful load remembers the source path, which the parameterless Save uses to pick a ".txt"
' file beside it. Save writes one header, taken from the first item, followed by each item's
' string in list order.
Imports System.Xml

Public Class tag_CONTROLLO_BLUE_List

    ''' <summary>
    ''' Filled in document order by ImportFromXml and written in the same order by Save. Imports
    ''' append to it, so call Clear first to replace the contents.
    ''' </summary>
    Public Items As New List(Of tag_CONTROLLO_BLUE)

    ''' <summary>
    ''' Set only when ImportFromXml loads the file without error, so the parameterless Save returns
    ''' False until then.
    ''' </summary>
    Private _nome_file_lista As String = ""
    ''' <summary>
    ''' Builds the output path from the loaded XML path: same directory, and the base name with one
    ''' extra extension removed, plus ".txt". For example "C:\d\list.v1.xml" gives "list.v1" from
    ''' the first call, then "C:\d\list.txt" from the second. Returns "" when nothing has been
    ''' loaded.
    ''' </summary>
    Private Function storno_lista_controlli() As String

        If _nome_file_lista.Trim = "" Then
            Return ""
        End If

        Dim la As String = System.IO.Path.GetFileNameWithoutExtension(_nome_file_lista)
        Dim nome_file As String = la
        nome_file = System.IO.Path.GetDirectoryName(_nome_file_lista) & "\" & System.IO.Path.GetFileNameWithoutExtension(nome_file) & ".txt"

        Return nome_file

    End Function


    ''' <summary>
    ''' Linear scan returning the first item whose IdGui matches, or Nothing when none does.
    ''' </summary>
    Public Function SearchIdGui(id_gui As Integer) As tag_CONTROLLO_BLUE
        For Each cb As tag_CONTROLLO_BLUE In Me.Items
            If cb.IdGui = id_gui Then
                Return cb
            End If
        Next
        Return Nothing
    End Function

    ''' <summary> salva il file della lista menu associato al file
    '''           sovrascrivendolo senza chiedere conferma </summary>
    Public Function Save() As Boolean
        ' An empty path means no XML file has been loaded yet.
        Dim nome_file As String = storno_lista_controlli()
        If nome_file = "" Then
            Return False
        End If
        Return Me.Save(nome_file)
    End Function

    ''' <summary>
    ''' Opening with append set to False creates or truncates the file, so any earlier contents are
    ''' lost even if writing later fails. Returns False when the file cannot be opened or any write
    ''' throws.
    ''' </summary>
    Public Function Save(nome_file As String) As Boolean
        Dim outFile As System.IO.StreamWriter

        Try
            outFile = New System.IO.StreamWriter(nome_file, False)
        Catch ex As Exception
            Return False
        End Try

        Try
            ' The header comes from Items(0), so an empty list throws here. That is caught below
            ' and returns False, leaving an empty file.
            outFile.Write(Me.Items(0).get_header())
            For i As Integer = 0 To Me.Items.Count - 1
                outFile.Write(Me.Items(i).get_string())
            Next
            outFile.Close()
            Return True
        Catch ex As Exception
        End Try

        ' Reached only after a write error; the writer is closed so the file is released, and any
        ' error while closing is ignored.
        Try
            outFile.Close()
        Catch ex2 As Exception
        End Try
        Return False

    End Function

    Public Function Count() As Integer
        Return Me.Items.Count
    End Function

    Public Sub Clear()
        Me.Items.Clear()
    End Sub

    ''' <summary>
    ''' Callback that returns the display text for a combo, radio or action entry, given the control
    ''' being built and the element name. An empty result is treated as missing text and aborts the
    ''' import.
    ''' </summary>
    Public Delegate Function import_converter_texts(cb As tag_CONTROLLO_BLUE, tag_name As String) As String

    Public Function ImportFromXml(nome_file As String, import_func As import_converter_texts) As Boolean

        Dim XMLdoc As New System.Xml.XmlDocument
        ' With no resolver, external resources referenced by the XML, such as DTDs, are not
        ' fetched.
        XMLdoc.XmlResolver = Nothing
        Try
            XMLdoc.Load(nome_file)
            Me._nome_file_lista = nome_file
        Catch ex As Exception
            MsgBox("file xml di sistema corrotto" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "attenzione")
            ' Nothing converts to False for this Boolean function. The error message box is shown
            ' before returning.
            Return Nothing
        End Try

        ' GetElementsByTagName finds "controllo" elements at any depth, in document order. An
        ' exception thrown inside this loop leaves the controls already added in Items.
        For Each node As XmlNode In XMLdoc.GetElementsByTagName("controllo")
            Dim ctrl As New tag_CONTROLLO_BLUE
            Dim l_name As String = ""
            Dim l_pars As String = ""

            For Each node2 As XmlNode In node.ChildNodes
                Select Case node2.Name
                    Case "items"

                        For Each node3 As XmlNode In node2.ChildNodes
                            Select Case node3.Name

                                Case "CheckedListBox", "CheckBoxList"

                                    For Each node4 As XmlNode In node3.ChildNodes
                                        Select Case node4.Name
                                            Case "visible_par"
                                                ' True for a CheckedListBox element and False for a
                                                ' CheckBoxList element; the same flag is computed
                                                ' for visible_var.
                                                Dim pars As Boolean = (node3.Name = "CheckedListBox")
                                                ctrl.myBlueCheckItems.VisiblePars(pars, node4.InnerText)
                                            Case "visible_var"
                                                Dim vars As Boolean = (node3.Name = "CheckedListBox")
                                                ctrl.myBlueCheckItems.VisibleVars(vars, node4.InnerText)
                                        End Select
                                    Next

                                Case "BlueCombo"
                                    Dim i As Integer = 0
                                    For Each node4 As XmlNode In node3.ChildNodes
                                        Select Case node4.Name
                                            Case "item"

                                                For Each node5 As XmlNode In node4.ChildNodes
                                                    ctrl.add("COMBO_TEMP_" & node5.Name, node5.InnerText)
                                                Next

                                            Case "value"
                                                ' Val reads the leading number, so " 3 " gives 3 and
                                                ' non-numeric text gives 0. Each "value" immediately
                                                ' adds a combo entry with that index.
                                                i = CInt(Val(node4.InnerText.Trim))
                                                Dim txt As String = import_func(ctrl, node3.Name)
                                                If txt = "" Then
                                                    Throw New Exception("importazione file xml => nella combo manca il testo")
                                                End If
                                                ctrl.myBlueComboItemList.Add(New BlueComboItem(i, txt))
                                            Case "itemlist"

                                                For Each node5 As XmlNode In node4.ChildNodes
                                                    Select Case node5.Name
                                                        Case "visible_par"
                                                            ' Uses the index from the most recent "value", so an
                                                            ' "itemlist" must follow the "value" it belongs to;
                                                            ' before any "value" the index is 0.
                                                            ctrl.SetComboItemPars(i, node5.InnerText)
                                                        Case "visible_var"
                                                            ctrl.SetComboItemVars(i, node5.InnerText)
                                                    End Select
                                                Next

                                        End Select
                                    Next

                                Case "RadioButtonList"
                                    Dim i As Integer = 0
                                    For Each node4 As XmlNode In node3.ChildNodes
                                        Select Case node4.Name
                                            Case "item"

                                                For Each node5 As XmlNode In node4.ChildNodes
                                                    ctrl.add("ERRORE_TEMP_" & node5.Name, node5.InnerText)
                                                Next

                                            Case "value"
                                                i = CInt(Val(node4.InnerText.Trim))

                                        End Select
                                    Next
                                    ' Unlike BlueCombo, exactly one entry is added after all
                                    ' children are read, using the last "value" seen, or 0 if
                                    ' there is none.
                                    Dim txt As String = import_func(ctrl, node3.Name)
                                    If txt = "" Then
                                        Throw New Exception("importazione file xml => nella combo manca il testo")
                                    End If
                                    ctrl.myBlueComboItemList.Add(New BlueComboItem(i, txt))

                                Case "itemlist"
                                    Dim i As Integer = 0
                                    For Each node4 As XmlNode In node3.ChildNodes
                                        Select Case node4.Name
                                            Case "item"

                                                For Each node5 As XmlNode In node4.ChildNodes
                                                    ctrl.add("AZIONE_TEMP_" & node5.Name, node5.InnerText)
                                                Next

                                            Case "value"
                                                i = CInt(Val(node4.InnerText.Trim))
                                        End Select
                                    Next
                                    Dim txt As String = import_func(ctrl, node3.Name)
                                    If txt = "" Then
                                        Throw New Exception("importazione file xml => nella combo manca il testo")
                                    End If
                                    ctrl.myBlueComboItemList.Add(New BlueComboItem(i, txt))

                                Case "label_text"
                                    ' Label texts accumulate with a trailing space each, e.g. "A"
                                    ' and "B" give "A B ", and become def_text below.
                                    l_pars = l_pars & node3.InnerText.Trim & " "

                                Case "pars_par", "pars_var"

                                    For Each node4 As XmlNode In node3.ChildNodes

                                        Select Case node4.Name
                                            Case "text_par", "visible_var"
                                                ' Only text_par and visible_var children are kept,
                                                ' under keys such as "pars_pars_par_text_par".
                                                ctrl.add("pars_" & node3.Name & "_" & node4.Name, node4.InnerText.Trim())
                                        End Select

                                    Next

                                Case Else
                                    ' Any other element under "items" is stored whole under
                                    ' "pars_" plus its element name.
                                    ctrl.add("pars_" & node3.Name, node3.InnerText)
                            End Select
                        Next

                    Case "texts"

                        For Each node3 As XmlNode In node2.ChildNodes
                            ctrl.add("ETICHETTA_" & node3.Name, node3.InnerText)
                        Next

                    Case "values"

                        For Each node3 As XmlNode In node2.ChildNodes
                            ctrl.add("value_" & node3.Name, node3.InnerText)
                        Next

                    Case "item"

                        For Each node3 As XmlNode In node2.ChildNodes
                            ctrl.add("item_" & node3.Name, node3.InnerText)
                        Next

                    Case "name"
                        l_name = node2.InnerText.Trim()

                    Case Else
                        ' Unrecognised direct children keep their element name as the key, with no
                        ' prefix.
                        ctrl.add(node2.Name, node2.InnerText)
                End Select
            Next

            ' def_text prefers the joined label texts and otherwise uses the name element, which
            ' is "" when no name is present.
            If l_pars.Length > 0 Then
                ctrl.add("def_text", l_pars)
            Else
                ctrl.add("def_text", l_name)
            End If
            Me.Items.Add(ctrl)

        Next

        ' Reached only when the file loads and every control is read without an exception.
        Return True

    End Function


End Class
