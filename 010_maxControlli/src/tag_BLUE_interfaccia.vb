' Loads a grid layout from an XML file into cell positions and tab definitions. The constructor
' receives the parameter and variable lists, which ClearAnything empties together with this
' class's own position and tab lists. ImportFromXml reads in two passes. The first pass reads
' "blue" elements for free-standing cells and the global bar size. The second pass reads
' "blue_interfaccia" elements for tabs and their own cells, and asks a caller-supplied delegate
' for each tab's global label. TabCellsSize then looks up a tab's grid size by its id.
Imports System.Drawing
Imports System.Xml
Public Class tag_BLUE_interfaccia
    Private lista_par As tag_CONTROLLO_BLUE_List
    Private lista_var As tag_CONTROLLO_BLUE_List
    Private lista_pos As New List(Of tag_BLUE_pos)
    Private lista_tab As New List(Of tag_BLUE_tab)
    ''' <summary>
    ''' Filled from the "barra" child of a "blue" element; stays 0 when the file has none.
    ''' </summary>
    Public Barra_H_Rows As Integer = 0
    Public Barra_W_Cols As Integer = 0
    ''' <summary>
    ''' Set only after XmlDocument.Load succeeds, so a failed load leaves the previous path in
    ''' place.
    ''' </summary>
    Private nome_file_corrente As String = ""
    Public ReadOnly Property Pos() As List(Of tag_BLUE_pos)
        Get
            Return lista_pos
        End Get
    End Property
    Public ReadOnly Property Tab() As List(Of tag_BLUE_tab)
        Get
            Return lista_tab
        End Get
    End Property
    ''' <summary>
    ''' Default property, so indexing an instance by tab id calls it. It returns Size(width = cols,
    ''' height = rows) of the first tab with that id, e.g. h_rows "4" and w_cols "10" give Size(10,
    ''' 4). With no matching tab it falls back to 8 columns by 6 rows. A matching tab with blank
    ''' sizes gives Size(-1, -1).
    ''' </summary>
    Default Public ReadOnly Property TabCellsSize(ByVal id_tab As Integer) As Size
        Get
            For Each t As tag_BLUE_tab In lista_tab
                If t.IdTab = id_tab Then
                    Dim rows As Integer = t.H_Rows
                    Dim cols As Integer = t.W_Cols
                    Return New Size(cols, rows)
                End If
            Next
            Return New Size(8, 6)
        End Get
    End Property
    ''' <summary>
    ''' The lists are kept as the caller's own objects, so ClearAnything also empties the caller's
    ''' lists.
    ''' </summary>
    Public Sub New(ByRef lista_par As tag_CONTROLLO_BLUE_List, ByRef lista_var As tag_CONTROLLO_BLUE_List)
        Me.lista_par = lista_par
        Me.lista_var = lista_var
    End Sub
    Public Sub ClearAnything()
        lista_par.Clear()
        lista_var.Clear()
        lista_pos.Clear()
        lista_tab.Clear()
    End Sub
    ''' <summary>
    ''' Receives a fully parsed tab and must return non-empty text; an empty result makes
    ''' ImportFromXml throw.
    ''' </summary>
    Public Delegate Function import_converter_texts(ByVal p As tag_BLUE_tab) As String
    ''' <summary>
    ''' Returns False only when the file cannot be loaded or parsed; delegate exceptions propagate.
    ''' Entries are appended and never replaced, so a second import without ClearAnything duplicates
    ''' positions and tabs.
    ''' </summary>
    Public Function ImportFromXml(ByVal nome_file As String, ByVal import_func As import_converter_texts) As Boolean
        Dim objXml As New XmlDocument
        Dim s As String
        Try
            objXml.Load(nome_file)
            nome_file_corrente = nome_file
        Catch ex As Exception
            Return False
        End Try
        ' GetElementsByTagName searches the whole document, so "blue" elements at any depth are
        ' read.
        For Each nodes As XmlNode In objXml.GetElementsByTagName("blue")
            For Each subnodes As XmlNode In nodes.ChildNodes
                Select Case subnodes.Name
                    Case "cella"
                        Dim c As New tag_BLUE_pos
                        For Each leaves As XmlNode In subnodes.ChildNodes
                            Select Case leaves.Name
                                Case "codice"
                                    c.Add("codice", leaves.InnerText)
                                Case "row"
                                    c.Add("row", leaves.InnerText)
                                Case "col"
                                    c.Add("col", leaves.InnerText)
                            End Select
                        Next

                        ' Cells outside a tab get SetBarra and are flagged as non-parameters,
                        ' unlike the tab cells below, which get a tab index and IsParametro True.
                        c.SetBarra()
                        c.IsParametro = False
                        lista_pos.Add(c)

                    Case "barra"
                        For Each leaves As XmlNode In subnodes.ChildNodes
                            Select Case leaves.Name
                                Case "len_row"
                                    ' Val parses the leading number, so "12px" gives 12 and
                                    ' non-numeric text gives 0.
                                    Barra_H_Rows = Val(leaves.InnerText)
                                Case "len_col"
                                    Barra_W_Cols = Val(leaves.InnerText)
                            End Select
                        Next
                End Select
            Next
        Next

        ' Second, independent pass; tabs found here never affect the positions or bar sizes read
        ' above.
        For Each nodes As XmlNode In objXml.GetElementsByTagName("blue_interfaccia")
            For Each subnodes As XmlNode In nodes.ChildNodes
                Select Case subnodes.Name
                    Case "tab"
                        Dim c As New tag_BLUE_tab

                        For Each leaves As XmlNode In subnodes.ChildNodes
                            Select Case leaves.Name
                                Case "id_tab"
                                    c.Add("id_tab", leaves.InnerText)
                                Case "nome"
                                    c.Add("nome", leaves.InnerText)
                                ' Each child's element name becomes part of the key, e.g.
                                ' <italiano> is stored under "etichetta_italiano".
                                Case "etichette"
                                    For Each label As XmlNode In leaves.ChildNodes
                                        c.Add("etichetta_" & label.Name, label.InnerText)
                                    Next
                                Case "barra"
                                    For Each leaves_2 As XmlNode In leaves.ChildNodes
                                        Select Case leaves_2.Name
                                            Case "len_row"
                                                ' The tab's own bar dimensions are stored as h_rows
                                                ' and w_cols, which H_Rows, W_Cols and TabCellsSize
                                                ' read back.
                                                c.Add("h_rows", leaves_2.InnerText)
                                            Case "len_col"
                                                c.Add("w_cols", leaves_2.InnerText)
                                        End Select
                                    Next
                                Case "cella"
                                    Dim c2 As New tag_BLUE_pos
                                    For Each leaves_2 As XmlNode In leaves.ChildNodes
                                        Select Case leaves_2.Name
                                            Case "codice"
                                                c2.Add("codice", leaves_2.InnerText)
                                            Case "row"
                                                c2.Add("row", leaves_2.InnerText)
                                            Case "col"
                                                c2.Add("col", leaves_2.InnerText)
                                        End Select
                                    Next
                                    ' c.IdTab is read when each cella is met, so only an id_tab
                                    ' element that comes earlier in the same tab can be seen here.
                                    c2.SetTabIndex(c.IdTab)
                                    c2.IsParametro = True
                                    lista_pos.Add(c2)
                            End Select
                        Next

                        ' Called once per tab, after all its child elements have been parsed.
                        s = import_func.Invoke(c)

                        ' Throwing aborts the whole import, but positions and tabs added before
                        ' this point remain in the lists.
                        If s = "" Then
                            Throw New Exception("ATTENZIONENE nella funzione di conversione e'presente un errore")
                        End If

                        c.Add("global_label", s)
                        lista_tab.Add(c)
                End Select
            Next
        Next
        Return True
    End Function
End Class
