using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using ASAP2Lib;
using M48Lib;
using MyApp.BaseForm;
using MyApp.FormConfig;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// The launcher, the licence and the main window of 007, as the program joins them.
public class M48LibTests
{
    internal const string A2L = "ASAP2_VERSION 1 61\n/begin PROJECT P \"\"\n /begin MODULE M \"\"\n" +
        "  /begin COMPU_METHOD CM \"\" LINEAR \"%6.1\" \"degC\"\n   COEFFS_LINEAR 0.5 -40\n  /end COMPU_METHOD\n" +
        "  /begin RECORD_LAYOUT RL\n   FNC_VALUES 1 UWORD COLUMN_DIR DIRECT\n  /end RECORD_LAYOUT\n" +
        "  /begin MEASUREMENT EngineTemp \"\" UWORD CM 0 0 -40 150\n   ECU_ADDRESS 0x1000\n  /end MEASUREMENT\n" +
        "  /begin CHARACTERISTIC TempLimit \"\" VALUE 0x2000 RL 0 CM -40 150\n  /end CHARACTERISTIC\n /end MODULE\n/end PROJECT\n";

    static LicenseSource NewSource()
    {
        string exe = typeof(M48Lib.Common).Assembly.Location;
        return new LicenseSource(FileVersionInfo.GetVersionInfo(exe), new ReleaseInfo { ProductId = "P0001", ProductName = "M48Test", Release = "1", LicenseMode = "level3required" });
    }

    /// <summary>
    /// Tests begin behind the licence, where the launcher's splash-less start leaves it: a
    /// validator in mode 3 (its constructor, which reads the licence, is not run).
    /// </summary>
    internal static void BehindLicence()
    {
        if (AppContext.Environment2 != null) return;
        AppContext.Environment2 = NewSource();
        LicenseValidator v = (LicenseValidator)FormatterServices.GetUninitializedObject(typeof(LicenseValidator));
        v.Mode = 3;
        typeof(LicenseSource).GetField("validator", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(AppContext.Environment2, v);
    }

    internal static object Call(object o, string method, params object[] args)
    {
        return o.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public).Invoke(o, args);
    }

    internal static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
    }

    internal static string WriteWorkspace(string worker_type)
    {
        MyApp.Workspace ws = new MyApp.Workspace(true) { ASAP2Text = A2L, MainModuleName = "M", WorkerType = worker_type };
        FormConfigData data = new FormConfigData(1, "KEY1", 800);
        data.Items.Add(new ASAP2_SectionsForm.TreeNode("EngineTemp") { IsMeasurement = true });
        ws.Configs.Add(data);
        MyApp.FormConfig.FormConfigParameter parameter = new MyApp.FormConfig.FormConfigParameter(2, "KEY1", 800);
        parameter.Items.Add(new ASAP2_SectionsForm.TreeNode("TempLimit"));
        ws.Configs.Add(parameter);
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + StringLookup.Get(17973));
        Assert.True(MyApp.Workspace.Save(file, ws, true));
        return file;
    }

    [Fact]
    public void ReleaseDescriptorBesideTheProgramOpensWithThePasswordOfItsResource()
    {
        string zip = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Release_del_1.0.0.0.zip");
        ReleaseInfo info = (ReleaseInfo)Call(new M48Lib.Common(), "getRelInfo", zip);
        Assert.Equal("P0001", info.ProductId);
        Assert.Null(Call(new M48Lib.Common(), "getRelInfo", zip + ".missing"));
    }

    /// <summary>
    /// The validator reads the licence text first: with no licence file, or one not encrypted for
    /// this key, it gets its fallback text, no licence. The parse that follows (ParseLicense) is
    /// placeholder-bound: its split option is a number placeholder, so it throws for any text. The
    /// test checks the refusal here, before that parse.
    /// </summary>
    static bool Refused(LicenseSource source)
    {
        return (string)typeof(LicenseValidator).GetMethod("ReadLicenseText", BindingFlags.NonPublic | BindingFlags.Static)
            .Invoke(null, new object[] { source.LicensePath, source.fn() }) == StringLookup.bxn(513);
    }

    [Fact]
    public void LicenceIsRefusedWithoutALicenceAndWithOneOfAnotherKey()
    {
        LicenseSource source = NewSource();
        File.Delete(source.LicensePath);
        Assert.True(Refused(source));
        using (var rsa = new System.Security.Cryptography.RSACryptoServiceProvider(1024))
            File.WriteAllBytes(source.LicensePath, rsa.Encrypt(System.Text.Encoding.ASCII.GetBytes("PROGRAM NAME=M48Test"), false));
        try { Assert.True(Refused(source)); }
        finally { File.Delete(source.LicensePath); }
    }

    [Fact]
    public void WorkspaceSavedThenOpenedKeepsItsFormsAndSettings()
    {
        MyApp.Workspace ws = MyApp.Workspace.OpenCx(WriteWorkspace("ccp_pcan"), true);
        ws.PageTitles[0] = "Engine \u00b0C";
        ws.MemoryMaps.Add(new CommonLib.Memory.Map("RAM"));
        string plain = Path.GetTempFileName();
        Assert.True(MyApp.Workspace.Save(plain, ws, false));
        MyApp.Workspace back = MyApp.Workspace.Open(ref plain, true);
        Assert.Equal(new[] { "EngineTemp", "TempLimit" }, back.Configs.Select(c => c.Items[0].Label));
        Assert.Equal("ccp_pcan", back.WorkerType);
        Assert.Equal("Engine \u00b0C", back.PageTitles[0]);
        string zipped = Path.GetTempFileName();
        Assert.True(MyApp.Workspace.Save(zipped, ws, true));
        Assert.Equal("Engine \u00b0C", MyApp.Workspace.OpenCx(zipped, true).PageTitles[0]);
        Assert.Equal("RAM", back.MemoryMaps.Single().Name);
        // Its page shows its forms, restored and brought to front as the main window's LoadWorkspace and OpenPage do.
        BaseFormCollection forms = M48LibWorkerTests.Forms(back);
        new M48Lib.Controls.WorkspacePanel("pageView", 1, AppContext.Environment2.Settings.PanelResources).BringPageToFront(forms, "KEY1");
        Assert.Equal(2, forms.Count(f => f.Visible && f.Parent != null));
        File.WriteAllText(plain, "not a workspace");
        Assert.Null(MyApp.Workspace.OpenCx(plain, true));
    }
}
