Imports System.IO
Imports System.Windows.Forms
Imports CommonLibVB
Imports Yogesh.ExcelXml

''' <summary>The language workbook, through the SpreadsheetML stand-in.</summary>
Public Class LanguageTests

    Private Shared Sub Fill(ByVal s As Worksheet, ParamArray rows()() As String)
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(r).Length - 1
                s(c, r).Value = rows(r)(c)
            Next
        Next
    End Sub

    <Fact>
    Public Sub WorkbookGivesTextsWithFallbackAndIsSavedAndReadBack()
        Dim f As String = Path.Combine(Path.GetTempPath(), "lang_" & Guid.NewGuid().ToString("N").Substring(0, 8)) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(f)
        Dim wb As New ExcelXmlWorkbook()
        Fill(wb("LANGUAGES"), {"TAG", "", "DESCRIPTION", "IMAGE"}, {"EN", "", "English", "en"}, {"IT", "", "Italiano", "it"})
        Dim head() As String = {"NAME", "TXT_EN", "TXT_IT", "CMT_EN", "CMT_IT"}
        Fill(wb("TABLES"), head, {"T1", "old1"}, {"T2", "old2"})
        Fill(wb("TEXTS"), head, {"HELLO", "Hello", "Ciao", "greeting", ""}, {"BYE", "Bye", "", "", ""})
        Fill(wb("COMBO"), head)
        wb.Export(f & "plain.xls")
        CryptEngine.Compress_Encrypt_File_To_File(f & "plain.xls", f & "languages.dat")

        Dim settings As New UserSettings("lang_" & Guid.NewGuid().ToString("N"))
        Dim button As New ToolStripDropDownButton()
        Dim lang As New UserLanguageXls(New ImageList(), button, f, Sub()
                                                                     End Sub, settings, "")
        Assert.True(lang.Open())
        Assert.Equal("EN", lang.CurrentLanguageTag)
        Assert.Equal("Hello", lang.GetText_MainText("HELLO"))
        Assert.Equal("NOT_THERE", lang.GetText_MainText("NOT_THERE"))

        ' import two controls whose keys are there: "Yes to all" on the first question replaces both
        Dim list As New max_Controlli.tag_CONTROLLO_BLUE_List()
        For Each k In {"T1", "T2"}
            Dim c As New max_Controlli.tag_CONTROLLO_BLUE()
            c.value(max_Controlli.tag_CONTROLLO_BLUE.ControlId.IDENTIFICATORE) = k
            c.value(max_Controlli.tag_CONTROLLO_BLUE.ControlId.ETICHETTA_ENGLISH) = "new" & k
            list.Items.Add(c)
        Next
        Dim asked As Integer = 0
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' any other window (an error box) is closed, so nothing waits for an answer
                                   For Each d In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       If TypeOf d IsNot DialogBoxMemory Then d.Close() : Continue For
                                       asked += 1
                                       CType(d.Controls.Find("YesToAll_Button", True)(0), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            lang.PopulateDbTableFromBlueList(list)
        End Using
        Assert.Equal(1, asked)
        Assert.Equal({"newT1", "newT2"}, {lang.GetText_TableLabel("T1"), lang.GetText_TableLabel("T2")})
        ' choose Italian from the menu; an empty cell falls back to English
        button.DropDownItems(1).PerformClick()
        Assert.Equal("Ciao", lang.GetText_MainText("HELLO"))
        Assert.Equal("Bye", lang.GetText_MainText("BYE"))
        Assert.Equal("greeting", lang.GetText_MainText_Commento("HELLO"))

        ' save (export and encrypt) and read it back in a new session, which keeps the language
        lang.UpdateDat(New Form(), False)
        lang.Close()
        Dim again As New UserLanguageXls(New ImageList(), New ToolStripDropDownButton(), f, Sub()
                                                                                          End Sub, settings, "")
        Assert.True(again.Open())
        Assert.Equal("IT", again.CurrentLanguageTag)
        Assert.Equal("Ciao", again.GetText_MainText("HELLO"))
    End Sub
End Class
