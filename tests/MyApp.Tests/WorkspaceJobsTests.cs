using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using M48Lib.Forms;
using MyApp.BaseForm;
using MyApp.Calibration2;
using Xunit;
using static M48LibTests;

// Rules, language, plots and the A2L compare, run from the main window (issue 13, items 4, 5, 6, 9).
static class Ui
{
    const BindingFlags Any = BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance;
    static Timer timer;

    /// <summary>
    /// Answers the file dialogs that open from now on with these paths, in turn, and closes
    /// message boxes, whose texts it collects.
    /// </summary>
    internal static List<string> Answer(params string[] files)
    {
        var shown = new List<string>();
        var queue = new Queue<string>(files);
        timer?.Dispose();
        var t = timer = new Timer { Interval = 50 };
        t.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (f.GetType().Name == "MessageBoxForm")
                {
                    shown.Add((string)f.GetType().GetField("msgbox_text", Any).GetValue(f));
                    f.Close();
                }
                else if (f.GetType().Name == "DialogForm" && queue.Count > 0)
                {
                    object dialog = f.GetType().GetField("owner", Any).GetValue(f);
                    ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", Any).GetValue(dialog)).Text = queue.Dequeue();
                    ((Button)typeof(FileDialog).GetField("openSaveButton", Any).GetValue(dialog)).PerformClick();
                }
            }
        };
        t.Start();
        return shown;
    }

    internal static void Pump(Func<bool> until)
    {
        for (DateTime end = DateTime.Now.AddSeconds(10); !until() && DateTime.Now < end;)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(20);
        }
    }

    internal static string NewFile(string ext, string text)
    {
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ext);
        File.WriteAllText(file, text);
        return file;
    }
}

public class RulesTests
{
    [Fact]
    public void RulesBesideTheWorkspaceAreValidatedWatchedAndApplied()
    {
        Main main = OpenMain();
        string ws = WriteWorkspace("");
        string rules = ws.Replace(StringLookup.Get(17973), StringLookup.Get(27590));
        File.WriteAllText(rules, "{action_items:[{name:'Nothing',values:[{value:'1'}]}]}");
        string reports = AppContext.Environment2.NewWorkspace.TempPath;
        int before = Directory.GetFiles(reports).Length;
        Assert.True((bool)Call(main, "OpenWorkspace", ws));
        Call(main, "OpenPage", "KEY1");
        // An item the definitions lack is written to a report.
        Assert.Equal(before + 1, Directory.GetFiles(reports).Length);

        var forms = Field<BaseFormCollection>(main, "baseForms");
        List<string> shown = Ui.Answer();
        File.WriteAllText(rules, "{action_items:[{name:'TempLimit',values:[{value:'20',dep_items:[{name:'EngineTemp',visible:false,enabled:false}]," +
            "dep_windows:[{title:'" + forms[1].Config.Title + "',visible:false}]}]}]}");
        Ui.Pump(() => Field<MyApp.Actions.Document>(main, "ActionDocument").ActionItems.Count == 1);
        Call(main, "ApplyCalibrationItems", new CalibrationItemCollection { new CalibrationItem("TempLimit", "20", "") }, false, true);
        Assert.False(forms[0].Config.Items[0].Visible);
        Assert.False(forms[1].Visible);

        // A malformed file is reported and leaves no rules.
        File.WriteAllText(rules, "{action_items:[");
        Ui.Pump(() => shown.Count > 0);
        Assert.Single(shown);
        Assert.Empty(Field<MyApp.Actions.Document>(main, "ActionDocument").ActionItems);
        main.Dispose();
    }
}

public class PlotTests
{
    static object Member(object o, string name) =>
        (object)o.GetType().GetProperty(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance)?.GetValue(o) ?? Field<object>(o, name);

    [Fact]
    public void ALogFileIsShownInThePlotViewer()
    {
        var wb = new Yogesh.ExcelXml.ExcelXmlWorkbook();
        var ws = wb["ZedGraphData"];
        ws[0, 0].Value = "Temp";
        ws[0, 1].Value = "Name:1";
        ws[0, 7].Value = "x";
        ws[1, 7].Value = "Options:c";
        for (int r = 0; r < 3; r++) { ws[0, 8 + r].Value = r; ws[1, 8 + r].Value = 10 * r; }
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
        wb.Export(file);

        Ui.Answer(file);
        M48Lib.Utils.PlotViewerHelper.Open();
        var viewer = Application.OpenForms.OfType<CommonLibVB.ZedGraphViewer>().Single();
        var chart = (CommonLibVB.ZedGraphParams)Member(viewer, "GraphControl");
        Assert.Equal("Temp", chart.GraphVars[0].Name);
        Assert.Equal(20.0, ((ZedGraph.ZedGraphControl)Member(chart, "GraphControl")).GraphPane.CurveList[0].Points[2].Y);
        viewer.Dispose();
    }

    [Fact]
    public void TheGraphicFormRecordsReadingsIntoAWorkbook()
    {
        var a2 = new ASAP2Lib.ASAP2(A2L, "M", true);
        var forms = new BaseFormCollection(5, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), null);
        forms.SetCurrentAsap2(a2);
        var config = new MyApp.FormConfig.FormConfigGraphic(1, "KEY1", 800);
        config.Items.Add(new ASAP2Lib.ASAP2_SectionsForm(a2, true).FindNode(new ASAP2Lib.ASAP2_SectionsForm.TreeNode("EngineTemp") { IsMeasurement = true }));
        forms.RestoreConfigs(new MyApp.FormConfig.FormConfigCollection { config }, null, 800);
        using (var host = new Form())
        {
            host.Show();
            forms.ChangeVisiblePage("KEY1", host.Controls);
            var chart = Field<CommonLibVB.ZedGraphParams>(forms[0], "_zedGraphParams");
            var button = (ToolStripButton)Member(chart, "StartRecorderButton");
            button.PerformClick();
            var m = a2.Get_MeasurementObject("EngineTemp");
            for (int i = 1; i <= 3; i++)
            {
                forms.UpdateMeasurementReadValue(new M48Lib.Communication.Data.MeasurementRead(m, m.PHYS_to_Bytes((10 * i).ToString())));
                System.Threading.Thread.Sleep(30);
                forms.RefreshData();
            }
            string xls = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xls");
            Ui.Answer(xls);
            button.PerformClick();
            var sheet = Yogesh.ExcelXml.ExcelXmlWorkbook.Import(xls)["Sheet1"];
            Assert.Equal(new[] { "10", "20", "30" }, Enumerable.Range(2, 3).Select(r => sheet[1, r].Value.ToString()));
        }
    }
}

public class CompareTests
{
    [Fact]
    public void ADifferentA2LIsComparedInTheHtmlReportWithoutWinMerge()
    {
        BehindLicence();
        var old_log = new ASAP2Lib.ASAP2(A2L, "M", true).Logger;
        var new_log = new ASAP2Lib.ASAP2(A2L.Replace("/end MODULE", "/begin MEASUREMENT OilTemp \"\" UWORD CM 0 0 -40 150\n ECU_ADDRESS 0x1002\n/end MEASUREMENT\n/end MODULE"), "M", true).Logger;
        string temp = AppContext.Environment2.fd.TempPath;
        var before = Directory.GetFiles(temp, "*.html");
        Assert.False(M48Lib.Utils.Common.ASAP2_WinMergeCompare(old_log, new_log, "old", "new"));
        string html = File.ReadAllText(Directory.GetFiles(temp, "*.html").Except(before).Single());
        Assert.Contains("OilTemp", html);
    }
}

public class LanguageTests
{
    [Fact]
    public void AnImportedLanguageIsChosenFromTheRebuiltMenuAndReset()
    {
        Main main = OpenMain();
        // The import's file dialog takes a hidden filter string (placeholder: no "|"), so the
        // test reads the file as the import does after its dialog.
        AppContext.Environment2.fd.BuildLangLegacy(StringLookup.bxn(30521), "{LANG:[{id:'ENG',name:'English',enabled:'17224'},{id:'ITA',name:'Italiano',enabled:'17224'}]," +
            "LBL:[{id:'25918',eng:'About',ita:'Informazioni'}],DOC_INFO:[]}", null, false);
        var menu = Field<ToolStripMenuItem>(main, "WindowMenuItem");
        menu.DropDown = AppContext.ccf.BuildDropDownMenuLang((EventHandler)Delegate.CreateDelegate(typeof(EventHandler), main, "OnLanguageMenuClicked"));
        menu.DropDownItems[1].PerformClick();
        Assert.Equal("Informazioni", Field<ToolStripButton>(main, "ToolbarAboutButton").ToolTipText);
        Assert.Same(AppContext.ccf, Field<BaseFormCollection>(main, "baseForms").Translator);

        Call(main, "ResetTranslator", null, EventArgs.Empty);
        Assert.False(AppContext.ccf.IsSet());
        Assert.False(menu.Enabled);
        main.Dispose();
    }
}
