Imports System.IO
Imports max_Controlli
Imports Xunit

Public Class ControlliTests
    Private Shared Function TempFile(text As String) As String
        Dim f = Path.GetTempFileName()
        File.WriteAllText(f, text)
        Return f
    End Function

    ' The field separator and line end are hidden strings; their placeholders are the key numbers.
    Private Shared Function Records(file As String) As String()()
        Return IO.File.ReadAllText(file).Split({"25466"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.Split({"25464"}, StringSplitOptions.None)).ToArray()
    End Function

    <Fact>
    Public Sub BlueControlsImportAndSave()
        Dim xml = "<blue_controlli>" &
            "<controllo><ID_GUI>1</ID_GUI><GRAFICA_CATEGORIA>PAR_CHECK</GRAFICA_CATEGORIA><items><CheckedListBox><visible_par>4;5</visible_par></CheckedListBox></items><texts><english>Lamp</english></texts></controllo>" &
            "<controllo><ID_GUI>2</ID_GUI><GRAFICA_CATEGORIA>PAR_COMBO</GRAFICA_CATEGORIA><items><BlueCombo><item><english>Off</english></item><value>0</value><item><english>On</english></item><value>1</value><itemlist><visible_var>7</visible_var></itemlist></BlueCombo></items></controllo>" &
            "<controllo><ID_GUI>3</ID_GUI><GRAFICA_CATEGORIA>PAR_TABLE</GRAFICA_CATEGORIA><GRAFICA_PRIMA_RIGA_ID_VAR>8</GRAFICA_PRIMA_RIGA_ID_VAR></controllo>" &
            "<controllo><ID_GUI>4</ID_GUI><GRAFICA_CATEGORIA>DIAG_ERRORE</GRAFICA_CATEGORIA><items><RadioButtonList><item><english>Overheat</english></item><value>2</value></RadioButtonList></items></controllo>" &
            "<controllo><ID_GUI>5</ID_GUI><GRAFICA_CATEGORIA>DIAG_AZIONE</GRAFICA_CATEGORIA><GRAFICA_ID_AZIONE>9</GRAFICA_ID_AZIONE><items><itemlist><item><english>Fan test</english></item><value>3</value></itemlist></items></controllo>" &
            "<controllo><ID_GUI>6</ID_GUI><GRAFICA_CATEGORIA>DIAG_RESET</GRAFICA_CATEGORIA></controllo></blue_controlli>"
        Dim list As New tag_CONTROLLO_BLUE_List
        Dim seen As New List(Of String)
        Assert.True(list.ImportFromXml(TempFile(xml), Function(c, tag)
                                                           Dim t = c.text(If(tag = "BlueCombo", "COMBO_TEMP_ENGLISH", If(tag = "RadioButtonList", "ERRORE_TEMP_ENGLISH", "AZIONE_TEMP_ENGLISH")))
                                                           seen.Add(t)
                                                           Return "id_" & t
                                                       End Function))
        Assert.Equal({"Off", "On", "Overheat", "Fan test"}, seen)
        Assert.True(list.SearchIdGui(1).IsParCheck)
        Assert.Equal({4, 5}, list.SearchIdGui(1).myBlueCheckItems.IdParsVisibili(1))
        Assert.Equal("Lamp", list.SearchIdGui(1).text(tag_CONTROLLO_BLUE.ControlId.ETICHETTA_ENGLISH))
        Dim combo = list.SearchIdGui(2)
        Assert.True(combo.IsParCombo)
        Assert.Equal({"id_Off", "id_On"}, combo.myBlueComboItemList.Select(Function(i) i.TestoId))
        Assert.Equal({7}, combo.myBlueComboItemList(1).IdVarsVisibili)
        Assert.Equal(8, list.SearchIdGui(3).IdTableRowVar)
        Assert.True(list.SearchIdGui(4).IsDiagErrore)
        Assert.Equal(9, list.SearchIdGui(5).IdDiagAzione)
        Assert.True(list.SearchIdGui(6).IsDiagReset)

        Dim out = Path.GetTempFileName()
        Assert.True(list.Save(out))
        Dim rows = Records(out)
        Assert.Equal(7, rows.Length)
        Assert.Equal("GRAFICA_CATEGORIA", rows(0)(tag_CONTROLLO_BLUE.ControlId.GRAFICA_CATEGORIA))
        Assert.Equal({"PAR_CHECK", "PAR_COMBO", "PAR_TABLE", "DIAG_ERRORE", "DIAG_AZIONE", "DIAG_RESET"}, rows.Skip(1).Select(Function(r) r(tag_CONTROLLO_BLUE.ControlId.GRAFICA_CATEGORIA)))
        Assert.Equal("Fan test", rows(5)(tag_CONTROLLO_BLUE.ControlId.AZIONE_TEMP_ENGLISH))
    End Sub

    <Fact>
    Public Sub BlueLayoutImport()
        Dim xml = "<root><blue><cella><codice>11</codice><row>0</row><col>2</col></cella><barra><len_row>2</len_row><len_col>9</len_col></barra></blue>" &
            "<blue_interfaccia><tab><id_tab>3</id_tab><nome>Main</nome><etichette><serbian>Glavni</serbian></etichette><barra><len_row>5</len_row><len_col>7</len_col></barra>" &
            "<cella><codice>12</codice><row>1</row><col>1</col></cella></tab></blue_interfaccia></root>"
        Dim ui As New tag_BLUE_interfaccia(New tag_CONTROLLO_BLUE_List, New tag_CONTROLLO_BLUE_List)
        Assert.True(ui.ImportFromXml(TempFile(xml), Function(t) "PV_" & t.text(tag_BLUE_tab.CTRL_ID.ETICHETTA_SERBIAN)))
        Assert.Equal(New Drawing.Size(7, 5), ui(3))
        Assert.Equal(New Drawing.Size(8, 6), ui(4))
        Assert.Equal(9, ui.Barra_W_Cols)
        Assert.Equal("PV_Glavni", ui.Tab(0).text(tag_BLUE_tab.CTRL_ID.GLOBAL_LABEL))
        Assert.Equal({"12", "1", "1", "3"}, ui.Pos(1).value)
        Assert.True(ui.Pos(1).IsParametro)
    End Sub

    Private Shared Function Diag(nome As String, modo As Integer, offset As String, Optional extra As String = "") As tag_CONTROLLO_DIAG
        Dim d As New tag_CONTROLLO_DIAG
        For Each kv In ("NOME=" & nome & ";MODO=" & modo & ";OFFSET=" & offset & ";TIPO=2;SEGNO=False;LEN=1" & extra).Split(";"c)
            d.add(kv.Split("="c)(0), kv.Split("="c)(1))
        Next
        Return d
    End Function

    <Fact>
    Public Sub DiagnosticsBuildEcuReadRequests()
        Dim conv As New tag_Converter With {.NomeID = "ERR", .CurrentMode = tag_Converter.Mode.Verbali, .VerbalX = {0, 1, 4}, .VerbalTextIds = {"ok", "low", "high"}}
        Dim cvs As New tag_ConverterList
        cvs.Items.Add(conv)
        Dim list As New tag_CONTROLLO_DIAG_List
        list.Add(Diag("Pressure", 0, "10", ";CURRENT_STATUS_OFFSET=20;LOG_BOOK_OFFSET=100;AZIONE=LogMap;CONVERTITORE=ERR"))
        list.Add(Diag("LogMap", 1, "NO_OFFSET", ";LEN=1X4;VECTOR_MAP=0+5+6+7"))
        list.Add(Diag("Clear", 2, "30"))
        For Each d In list.Items : d.TakeConverter(cvs) : Next
        list.Sort()

        Dim reads = list.BuildDiagMessages()
        Assert.Equal({10, 20}, reads.Select(Function(m) m.Offset))
        Assert.Equal({2, 2}, reads.Select(Function(m) m.Size))
        Assert.Equal(tag_CONTROLLO_DIAG_List.DiagOffsetType.CurrentStatus, reads(1).CurrentDiagOffsetType)
        Assert.Same(list.Items(reads(0).ListIndex), list.Search("Pressure"))
        ' Error codes 0, 1 and 4 sit in log book slots 0, 5 and 7 (VectorMap of the action entry).
        Dim book = list.BuildLogBookMessages()
        Assert.Equal({100, 130, 142, 0}, book.Select(Function(m) m.Offset))
        Assert.Equal("Clear", list.Get_Reset_Button().NomeID)
        Assert.Equal("high", list.Search("Pressure").ExtComboCurrentVerbalId(2))

        Dim out = Path.GetTempFileName()
        Assert.True(list.Save(out))
        Assert.Equal({"NOME", "Clear", "LogMap", "Pressure"}, Records(out).Select(Function(r) r(1)))
    End Sub

    <Fact>
    Public Sub ValuesAreEncodedForEcuWrite()
        Dim conv As New tag_Converter With {.Fattore = 0.5, .Offset = -10}
        Dim msg As New max_Message With {.Size = 2}
        msg.Add_Write_Values({"2.5", "-11", "40000"}, conv)
        ' 2.5 -> 25 (19 00), -11 -> -2 wraps to FF FE, 40000 -> 80020 saturates at FF FF.
        Assert.Equal(New Byte() {&H19, 0, &HFE, &HFF, &HFF, &HFF}, msg.Vwrite.Items)
        Assert.Equal(2.5, conv.Compute(BitConverter.ToInt16(msg.Vwrite.Items.ToArray(), 0)))
        Assert.Equal(-11.0, conv.Compute(BitConverter.ToInt16(msg.Vwrite.Items.ToArray(), 2)))
    End Sub

    <Fact>
    Public Sub ControlNamesAreBuiltAndParsed()
        Dim par As New maxObjG("P7", "13", False)
        Assert.Equal("MaxCtrl_Rango____________PAR_P7", par.NomeOggetto)
        Assert.Equal(IdControl.Rango, par.TipoComponenteId)
        Dim back As New maxObjG(par.NomeOggetto)
        Assert.True(back.IsValid AndAlso back.IsParametro)
        Assert.Equal("P7", back.NomeID)
        Assert.Equal(Drawing.Color.Green, New maxObjG("V1", "3", True).GetSuffixColor)
        Assert.True(New maxObjG("T1", "table").IsTable)
        Assert.True(New maxObjG("C1", "combobox").CanHaveDep)
        Assert.False(New maxObjG("X", "nothing").IsValid)
        Assert.False(New maxObjG("MaxCtrl_short").IsValid)
    End Sub
End Class
