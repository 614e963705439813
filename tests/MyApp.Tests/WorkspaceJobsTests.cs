using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MyApp.BaseForm;
using MyApp.Calibration2;
using Xunit;
using static M48LibTests;

// Rules, language, plots and the A2L compare, through the classes
// the main window calls for them: the window itself cannot be built while the number lookup is a
// placeholder.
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

    internal static void Stop() => timer?.Dispose();
}

public class PlotTests : IDisposable
{
    public void Dispose() => Ui.Stop();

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
        ws[0, 8].Value = ws[1, 8].Value = "Red";
        for (int r = 0; r < 3; r++) { ws[0, 9 + r].Value = r; ws[1, 9 + r].Value = 10 * r; }
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
        wb.Export(file);

        Ui.Answer(file);
        M48Lib.Utils.PlotViewerHelper.Open();
        var viewer = Application.OpenForms.OfType<CommonLibVB.ZedGraphViewer>().Single();
        var chart = (CommonLibVB.ZedGraphParams)Member(viewer, "GraphControl");
        Assert.Equal("Temp", chart.GraphVars[0].Name);
        Assert.Equal(20.0, ((ZedGraph.ZedGraphControl)Member(chart, "GraphControl")).GraphPane.CurveList[0].Points[2].Y);
        viewer.Dispose();

        // A file that holds no workbook is reported and leaves the viewer empty.
        File.WriteAllText(file, "t;v\n0;1\n");
        var shown = Ui.Answer(file);
        M48Lib.Utils.PlotViewerHelper.Open();
        viewer = Application.OpenForms.OfType<CommonLibVB.ZedGraphViewer>().Single();
        Assert.Single(shown);
        Assert.Empty(((CommonLibVB.ZedGraphParams)Member(viewer, "GraphControl")).GraphVars);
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

public class RulesTests : IDisposable
{
    static readonly ASAP2Lib.ASAP2 A2 = new ASAP2Lib.ASAP2(A2L, "M", true);
    readonly Form host = new Form();
    readonly BaseFormCollection forms = new BaseFormCollection(5, Path.GetTempPath(), null);

    public RulesTests()
    {
        var tree = new ASAP2Lib.ASAP2_SectionsForm(A2, true);
        var data = new MyApp.FormConfig.FormConfigData(1, "KEY1", 800) { Title = "Temps" };
        data.Items.Add(tree.FindNode(new ASAP2Lib.ASAP2_SectionsForm.TreeNode("EngineTemp") { IsMeasurement = true }));
        var parameter = new MyApp.FormConfig.FormConfigParameter(2, "KEY1", 800);
        parameter.Items.Add(tree.FindNode(new ASAP2Lib.ASAP2_SectionsForm.TreeNode("TempLimit")));
        forms.SetCurrentAsap2(A2);
        forms.RestoreConfigs(new MyApp.FormConfig.FormConfigCollection { data, parameter }, null, 800);
        host.Show();
        forms.ChangeVisiblePage("KEY1", host.Controls);
    }

    public void Dispose() => host.Dispose();

    [Fact]
    public void AValueHidesWhatItsRuleNamesAndATriggerShowsItAgain()
    {
        // The page's items, as "dependent items" writes them, are the rule's dep_items.
        var dep_items = Newtonsoft.Json.JsonConvert.DeserializeObject<MyApp.Actions.DepItemCollection>(forms.GenDepItems("KEY1"));
        Assert.Equal(new[] { "EngineTemp", "TempLimit" }, dep_items.Select(d => d.Name));
        dep_items[0].Visible = false;
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(dir);
        Assert.True(Document.Save(Path.Combine(dir, "cal.xml"), new Document(new CalibrationItemCollection { new CalibrationItem("TempLimit", "30", "") })));
        string json = "{action_items:[{name:'TempLimit',values:[{value:'20',dep_items:" + Newtonsoft.Json.JsonConvert.SerializeObject(dep_items) + ",dep_windows:[{title:'Temps',visible:false}],dep_cal_file:'cal.xml'}]}," +
            "{name:'EngineTemp',triggers:[{value:'*',mod_windows:[{title:'Temps',visible:true}]}]}]}";
        var rules = Newtonsoft.Json.JsonConvert.DeserializeObject<MyApp.Actions.Document>(json);
        rules.CurrentFileName = Path.Combine(dir, "rules.json");
        rules.Func_OpenCalibrationItemsFromFile = Document.OpenCalibrationItemsFromFile;

        rules.Apply(forms, new CalibrationItemCollection { new CalibrationItem("TempLimit", "20", "") }, false);
        Assert.False(forms[0].Config.Items[0].Visible);
        Assert.True(forms[1].Config.Items[0].Visible);
        Assert.False(forms[0].Visible);
        Assert.StartsWith("30", forms.CollectCalibration2Items("").FindByName("TempLimit").PhysValues[0]);

        rules.Apply(forms, new CalibrationItemCollection { new CalibrationItem("EngineTemp", "55", "") }, true);
        Assert.True(forms[0].Visible);
    }
}

public class LanguageTests
{
    [Fact]
    public void AnImportedLanguageFileFillsTheMenuAndTranslatesTheForms()
    {
        BehindLicence();
        AppContext.Environment2.fd.BuildLangLegacy(StringLookup.bxn(30521), "{LANG:[{id:'ENG',name:'English',enabled:'17224'},{id:'ITA',name:'Italiano',enabled:'17224'}," +
            "{id:'DEU',name:'Deutsch',enabled:'0'}],LBL:[{id:'Temps',eng:'Temperatures',ita:'Temperature'}],DOC_INFO:[]}", null, false);
        var menu = AppContext.ccf.BuildDropDownMenuLang(null);
        Assert.Equal(new[] { "English", "Italiano" }, menu.Items.Cast<ToolStripItem>().Select(i => i.Text));
        AppContext.ccf.SelectedLangId = AppContext.ccf.GetLangIdFromName(menu.Items[1].Text);

        var forms = new BaseFormCollection(5, Path.GetTempPath(), null);
        forms.SetCurrentAsap2(new ASAP2Lib.ASAP2(A2L, "M", true));
        forms.RestoreConfigs(new MyApp.FormConfig.FormConfigCollection { new MyApp.FormConfig.FormConfigData(1, "KEY1", 800) { Title = "Temps" } }, null, 800);
        forms.Translator = AppContext.ccf;
        Assert.Equal("Temperature", Field<Label>(forms[0], "labelTitleMain").Text);

        // Reset: an empty translator, which the forms then show untranslated.
        forms.Translator = AppContext.ccf = new M48Lib.Utils.Translator();
        Assert.False(AppContext.ccf.IsSet());
        Assert.Equal("Temps", Field<Label>(forms[0], "labelTitleMain").Text);
    }
}
