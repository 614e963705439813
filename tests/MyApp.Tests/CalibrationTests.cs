using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ASAP2Lib;
using MyApp.BaseForm;
using MyApp.Calibration2;
using MyApp.Comp;
using MyApp.FormConfig;
using Xunit;

// Calibration documents of the forms, through the helper the main window's menus call
// (Main's InitializeComponent stops at a number placeholder: ContentAlignment 95).
public class CalibrationTests : IDisposable
{
    const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
    internal static readonly string Pwd = StringLookup.Get(21235);
    internal static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
    internal readonly Form Host = new Form { Size = new Size(1000, 800) };
    internal readonly BaseFormCollection Forms = new BaseFormCollection(5, Path.GetTempPath(), null);

    /// <summary>A shown page with a parameter list of TempLimit and a map of TempMap, as Main builds it.</summary>
    public CalibrationTests()
    {
        M48LibTests.BehindLicence();
        AppContext.GlobalState = new ASAP2(File.ReadAllText("forms.a2l"), "Engine", true);
        var tree = new ASAP2_SectionsForm(AppContext.GlobalState, true);
        var configs = new FormConfigCollection();
        foreach (var kind in new[] { "Parameter", "MapNumeric" })
        {
            var config = (FormConfigBase)CompHelper.CompItems.Find("." + CompHelper.FORM_CONFIG_SUFFIX + kind).CreateFormConfigInstance(configs.Count + 1, "KEY1", 480);
            config.Items.Add(tree.FindNode(new ASAP2_SectionsForm.TreeNode(kind == "Parameter" ? "TempLimit" : "TempMap")));
            configs.Add(config);
        }
        Host.Show();
        Forms.SetCurrentAsap2(AppContext.GlobalState);
        Forms.ChangeVisiblePage("KEY1", Host.Controls);
        Forms.RestoreConfigs(configs, null, 480);
    }

    public void Dispose() => Host.Dispose();

    /// <summary>
    /// Runs a job and answers the modal dialogs it opens: each file dialog takes the next name (or is
    /// cancelled when none is left), each message box is noted and answered Yes. Returns the message texts.
    /// </summary>
    internal static List<string> Answering(Action job, params string[] files)
    {
        var shown = new List<string>();
        var names = new Queue<string>(files);
        var done = new HashSet<Form>();
        using (var t = new Timer { Interval = 50 })
        {
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(done.Add).ToList())
                    if (f.GetType().Name == "MessageBoxForm")
                    {
                        shown.Add((string)f.GetType().GetField("msgbox_text", Any).GetValue(f));
                        f.DialogResult = DialogResult.Yes;
                    }
                    else if (f.GetType().Name == "DialogForm" && names.Count == 0)
                        f.DialogResult = DialogResult.Cancel;
                    else if (f.GetType().Name == "DialogForm")
                    {
                        object d = f.GetType().GetField("owner", Any).GetValue(f);
                        ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", Any).GetValue(d)).Text = names.Dequeue();
                        typeof(FileDialog).GetMethod("OnClickOpenSaveButton", Any).Invoke(d, new object[] { null, EventArgs.Empty });
                    }
            };
            t.Start();
            job();
        }
        return shown;
    }

    internal void Set(string value, params string[] more)
    {
        var items = new CalibrationItemCollection { new CalibrationItem("TempLimit", value, "") };
        for (int i = 0; i < more.Length; i += 2)
            items.Add(new CalibrationItem(more[i], more[i + 1], ""));
        Forms.RestoreCalibration2Items(items, true);
    }

    internal string Value() => Forms.CollectCalibration2Items("KEY1").FindByName("TempLimit").PhysValues[0];

    string Save(string name)
    {
        string file = Path.Combine(Dir, name);
        Assert.True(Helper.SaveCalibrationDocument(file, Pwd, new Helper.CalibrationDocumentParams { base_forms = Forms, workspace_filename = "ws" }, "KEY1"));
        return file;
    }

    [Theory]
    [InlineData("a.mbc2")]
    [InlineData("a.xml")]
    public void PageCalibrationIsSavedAndLoadedBack(string name)
    {
        Set("25");
        string file = Save(name);
        Set("30");
        Document doc = Helper.Open(file, Pwd);
        Assert.Equal("ws", doc.WorkspaceFileName);
        Forms.RestoreCalibration2Items(doc.CalibrationItems, true);
        Assert.Equal("25.0", Value());
    }

    [Fact]
    public void UnknownLabelsAndExtensionsAreLeftOut()
    {
        Set("20", "Unknown", "1");
        Assert.Equal("20.0", Value());
        var shown = Answering(() => Assert.Null(Helper.Open(Path.Combine(Dir, "a.txt"), Pwd)));
        Assert.Equal(new[] { "Selected calibration file is not supported." }, shown);
        // An archive whose entry is no calibration is refused as well, not read as an empty one.
        string other = Path.Combine(Dir, "other.mbc2");
        CustomLib.ZipHelper.ZipBinary(other, Pwd, System.Text.Encoding.ASCII.GetBytes("no calibration"), "a");
        shown = Answering(() => Assert.Null(Helper.Open(other, Pwd)));
        Assert.Single(shown);
        // A file that cannot be written is reported, not thrown.
        shown = Answering(() => Assert.False(Helper.SaveCalibrationDocument(Path.Combine(Dir, "missing", "a.mbc2"), Pwd, new Helper.CalibrationDocumentParams { base_forms = Forms }, "KEY1")));
        Assert.Equal("Error saving calibration.", shown.Last());
        CustomLib.ZipHelper.ZipBinary(other, Pwd + "x", File.ReadAllBytes(Save("one.xml")), "a");
        shown = Answering(() => Assert.Null(Helper.Open(other, Pwd)));
        Assert.Single(shown);
    }

    [Fact]
    public void TwoCalibrationsAreComparedAndAPageExported()
    {
        Set("25");
        string one = Save("one.mbc2");
        Set("30");
        string two = Save("two.xml");
        Answering(() => Helper.CompareCalibration(Pwd), one, two);
        string diff = Directory.GetFiles(AppContext.Environment2.ProgInfo.TempPath, "one_vs_two.diff", SearchOption.AllDirectories).OrderBy(File.GetLastWriteTime).Last();
        Assert.Contains("25.0", File.ReadAllText(diff));
        Assert.Contains("30.0", File.ReadAllText(diff));

        string text = Path.Combine(Dir, "page.txt");
        Answering(() => Helper.ExportCalibration(Forms, "KEY1"), text);
        Assert.StartsWith("TempLimit [degC]:30.0", File.ReadAllText(text));
    }
}
