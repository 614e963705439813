using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ASAP2Lib;
using M48Lib.Communication.Data;
using MyApp.BaseForm;
using MyApp.BaseForm.Controls;
using MyApp.Comp;
using MyApp.FormConfig;
using Xunit;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

// The forms library: each form kind that CompHelper lists, created from its config through
// BaseFormCollection on a shown page, as the program's main window does.
public class FormsTests : IDisposable
{
    static readonly ASAP2 A2 = new ASAP2(File.ReadAllText("forms.a2l"), "Engine", true);
    static readonly ASAP2_SectionsForm Tree = new ASAP2_SectionsForm(A2, true);
    readonly Form host = new Form { Size = new Size(1000, 800) };
    readonly UserControl page = new UserControl { Dock = DockStyle.Fill };
    readonly BaseFormCollection forms = new BaseFormCollection(5, Path.GetTempPath(), null);

    public FormsTests()
    {
        host.Controls.Add(page);
        host.Show();
        forms.SetCurrentAsap2(A2);
        forms.ChangeVisiblePage("KEY1", page.Controls);
    }

    public void Dispose() => host.Dispose();

    static TreeNode Node(string label) => Tree.FindNode(new TreeNode(label) { IsMeasurement = A2.Get_MeasurementObject(label) != null });

    static string ItemOf(string kind) =>
        kind == "ObdRequestTable" ? "ObdTable" : kind == "MapNumeric" ? "TempMap" :
        kind.EndsWith("Parameter") ? "TempLimit" : "EngineTemp";

    static FormConfigBase Config(string kind, int id = 1, string page_key = "KEY1")
    {
        var config = (FormConfigBase)CompHelper.CompItems.Find("." + CompHelper.FORM_CONFIG_SUFFIX + kind).CreateFormConfigInstance(id, page_key, 480);
        config.Items.Add(Node(ItemOf(kind)));
        return config;
    }

    BaseForm Restore(FormConfigBase config)
    {
        forms.RestoreConfigs(new FormConfigCollection { config }, null, 480);
        return forms.Single();
    }

    void ReadMeasurement(string phys)
    {
        var m = A2.Get_MeasurementObject("EngineTemp");
        forms.UpdateMeasurementReadValue(new MeasurementRead(m, m.PHYS_to_Bytes(phys)));
        forms.RefreshData();
    }

    void ReadAdjustable(string name, byte[] b)
    {
        var r = new MapVectorRead(name, b.Length, 1);
        r.SetValues(b, 0, b.Length);
        string[] phys = null;
        forms.UpdateMapVectorReadValue(r, false, ref phys);
        var c = A2.Get_AdjustableObject(name);
        if (c.Is_Type_VALUE)
        {
            var a = new AdjustableRead(c);
            a.SetValues(b);
            forms.UpdateAdjustableReadValue(a, false);
        }
        forms.RefreshData();
    }

    static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
    static T Find<T>(Control c) => All(c).OfType<T>().First();
    static object Prop(object o, string name) => o.GetType().GetProperty(name).GetValue(o);
    static void Click(Control c) => c.GetType().GetMethod("OnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(c, new object[] { EventArgs.Empty });

    // What the control paints.
    static byte[] Snap(Control c)
    {
        using (var b = new Bitmap(c.Width, c.Height))
        using (var s = new MemoryStream())
        {
            using (var g = Graphics.FromImage(b))
                c.GetType().GetMethod("OnPaint", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(c, new object[] { new PaintEventArgs(g, c.ClientRectangle) });
            b.Save(s, System.Drawing.Imaging.ImageFormat.Bmp);
            return s.ToArray();
        }
    }

    [Fact]
    public void CompHelperListsEveryFormKindWithItsForm()
    {
        var kinds = CompHelper.CompItems.ToDictionary(c => c.FormConfigType.Name.Replace("FormConfig", ""), c => c);
        Assert.Equal(new[] { "AdvGauge", "ButtonCalibration", "ButtonParameter", "CustomPanel", "Data", "Graphic", "LedDisplay", "LinearGauge",
            "MapNumeric", "Meter", "ObdRequestTable", "Parameter", "SingleParameter", "StructArray", "Volt" }, kinds.Keys.OrderBy(k => k));
        Assert.All(kinds, k => Assert.Equal(k.Key + "Form", k.Value.BaseFormType.Name));
        // The forms the program builds from dropped ASAP2 items have no menu entry.
        Assert.Equal(new[] { "Data", "MapNumeric", "Parameter" }, kinds.Where(k => !k.Value.MenuInfo.Visible).Select(k => k.Key).OrderBy(k => k));
    }

    [Theory]
    [InlineData("Data")]
    [InlineData("Meter")]
    [InlineData("Volt")]
    [InlineData("AdvGauge")]
    [InlineData("LinearGauge")]
    [InlineData("LedDisplay")]
    [InlineData("Graphic")]
    public void MeasurementFormShowsReadValue(string kind)
    {
        var f = Restore(Config(kind));
        f.Size = new Size(320, 240);
        Assert.Equal(new[] { "EngineTemp" }, forms.CollectMeasurementsToRead().Select(m => m.Name));
        Control shown = All(f).FirstOrDefault(c => c.GetType().Name == kind + "Control") ?? f;
        byte[] before = Snap(shown);
        ReadMeasurement("10");
        Assert.Equal("10.0", f.Config.Items[0].Value.Trim());
        if (kind == "Data")
            Assert.Contains("10.0", Find<ListView>(f).Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text.Trim()));
        else if (kind == "Graphic")
            Assert.Equal(1, Find<ZedGraph.ZedGraphControl>(f).GraphPane.CurveList[0].Points.Count);
        else if (kind == "LinearGauge")
        {
            Assert.Equal("10.0", M48LibTests.Field<string>(shown, "strValue"));
            // A scale number as the gauge paints it.
            Assert.Equal("-40", (-40f).ToString(M48LibTests.Field<string>(shown, "strFormat")));
        }
        else if (kind == "LedDisplay")
            Assert.NotEqual(before, Snap(shown));
        else
        {
            var meter = All(f).First(c => c.GetType().Name == "MeterEx");
            Assert.Equal(10f, Prop(meter, "Value"));
            // The value text as the dial gauge paints it.
            if (kind == "AdvGauge")
            {
                Assert.Equal("10", 10f.ToString((string)Prop(meter, "FormatString")));
                // A range wholly above the current one.
                ((AdvGaugeControl)shown).Init(200, 300, "F2", "");
                Assert.Equal(new object[] { 200f, 300f }, new[] { Prop(meter, "Min"), Prop(meter, "Max") });
            }
        }
    }

    [Fact]
    public void ParameterListShowsReadValueAndQueuesCellEdit()
    {
        var f = Restore(Config("Parameter"));
        var c = A2.Get_AdjustableObject("TempLimit");
        ReadAdjustable("TempLimit", c.PHYS_to_Bytes("20"));
        var list = Find<BrightIdeasSoftware.ObjectListView>(f);
        Assert.Contains("20.0", list.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(x => x.Text.Trim()));

        list.StartCellEdit((BrightIdeasSoftware.OLVListItem)list.Items[0], list.Columns.IndexOfKey(BaseListControl.PHYS_COL_NAME));
        Find<NumericUpDown>(list).Value = 30;
        list.FinishCellEdit(false);
        var w = forms.PullAdjustablesToWrite().Single();
        Assert.Equal(new byte[] { 140, 0 }, c.PHYS_to_Bytes(w.PhysValue));
        Assert.Equal("30.0" + BaseForm.MOD_SUFFIX, f.Config.Items[0].Value);
        // The ECU confirms the write: the mark goes.
        forms.ClearModSuffix(new ItemsToWrite(new AdjustableToWriteCollection(w), new MapVectorToWriteCollection(), new MeasurementToWriteCollection()));
        Assert.Equal("30.0", f.Config.Items[0].Value);
    }

    [Fact]
    public void DataListInEditModeQueuesMeasurementWrite()
    {
        var f = Restore(Config("Data"));
        // The window menu's "Use Edit Mode".
        f.GetType().GetMethod("_menu_main__edit_mode_Click", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
            .Invoke(f, new object[] { new ToolStripMenuItem(), EventArgs.Empty });
        var list = Find<BaseListControl>(f);
        Assert.True(list.EditMode);
        list.StartCellEdit((BrightIdeasSoftware.OLVListItem)list.Items[0], list.Columns.IndexOfKey(BaseListControl.PHYS_COL_NAME));
        Find<NumericUpDown>(list).Value = 12;
        list.FinishCellEdit(false);
        Assert.Equal(new byte[] { 104, 0 }, A2.Get_MeasurementObject("EngineTemp").PHYS_to_Bytes(forms.PullMeasurementsToWrite().Single().PhysValue));
    }

    [Fact]
    public void MapWindowWithNoItemIsRestoredAndLeftOutOfReadsAndSaves()
    {
        var empty = Config("MapNumeric");
        empty.Items.Clear();
        empty.SetConfigSize(new Size(300, 200));
        Restore(empty).CollectConfig();
        forms.RefreshData();
        Assert.Empty(forms.CollectAdjustableMapVectorsToRead());
        Assert.Empty(forms.CollectMeasurementMapVectorsToRead("KEY1"));
        Assert.Empty(forms.CollectMeasurementValueItems("KEY1"));
        Assert.Empty(forms.CollectCalibration2Items(""));
    }

    [Fact]
    public void SingleParameterAddButtonQueuesValue()
    {
        var f = Restore(Config("SingleParameter"));
        var c = A2.Get_AdjustableObject("TempLimit");
        ReadAdjustable("TempLimit", c.PHYS_to_Bytes("20"));
        Assert.Equal("20.0", All(f).OfType<TextBox>().First(t => t.Name.EndsWith("prg_Value")).Text);
        // A value in step with the ECU carries the " 0" mark, not the "modified" one.
        Assert.Equal("20.0 0", f.Config.Items[0].Value);
        // The mark stays out of the saved calibration and of the value to write.
        Assert.Equal("20.0", forms.CollectCalibration2Items("").Single().PhysValues[0]);
        Assert.Equal("20.0", forms.ConvertValuesToAdjustablesToWrite().Single().PhysValue);

        All(f).OfType<NumericUpDown>().First(n => n.Name.EndsWith("ValueAdd")).Value = 1;
        Click(All(f).First(b => b.Name.EndsWith("btn_ValueAdd")));
        Assert.Equal(new byte[] { 122, 0 }, c.PHYS_to_Bytes(forms.PullAdjustablesToWrite().Single().PhysValue));
        Assert.Equal("21", forms.CollectCalibration2Items("").Single().PhysValues[0]);

        // A window with no parameter dropped on it yet has nothing to write.
        var empty = Config("SingleParameter");
        empty.Items.Clear();
        Restore(empty);
        Assert.Empty(forms.ConvertValuesToAdjustablesToWrite());
    }

    [Fact]
    public void ButtonsQueueTheirValueOrAskForCalibration()
    {
        var config = Config("ButtonParameter");
        ((FormConfigButtonParameter)config).CurrentButtonParameterOptions.ValueToSend = "25";
        Click(Find<ButtonParameterForm.LabelButton>(Restore(config)));
        Assert.Equal(new byte[] { 130, 0 }, A2.Get_AdjustableObject("TempLimit").PHYS_to_Bytes(forms.PullAdjustablesToWrite().Single().PhysValue));

        config = Config("ButtonCalibration");
        ((FormConfigButtonCalibration)config).CurrentButtonCalibrationOptions.FileName = "cal.xml";
        string requested = null;
        forms.BaseFormLoadCalibrationRequested += (s, e) => requested = e.FileName;
        Click(Find<ButtonCalibrationForm.LabelButton>(Restore(config)));
        Assert.Equal("cal.xml", requested);
    }

    [Fact]
    public void MapGridShowsReadCurveAndQueuesEdit()
    {
        var f = forms.CreateBaseForm(new[] { Node("TempMap") }, Point.Empty, 480);
        Assert.IsType<MapNumericForm>(f);
        var c = A2.Get_AdjustableObject("TempMap");
        ReadAdjustable("TempMap", new byte[] { 100, 0, 110, 0, 120, 0, 130, 0 });
        var grid = Find<max_Comm.CustomGrid>(f);
        Assert.Equal(new[] { "10", "15", "20", "25" }, grid.CellsInLine());

        grid.ChangeMatrixValues(new[] { "10", "15", "20", "30" }, true, true);
        // Each changed cell is queued.
        var w = forms.PullMapVectorsToWrite();
        Assert.Equal(new[] { "TempMap 0 100,0", "TempMap 1 110,0", "TempMap 2 120,0", "TempMap 3 140,0" }, w.Select(x => x.Name + " " + x.SourceIndex + " " + string.Join(",", x.ByteArray)).OrderBy(x => x));
    }

    [Fact]
    public void ObdTableShowsReadRecordsAndWritesThem()
    {
        var f = Restore(Config("ObdRequestTable"));
        var b = new byte[56];
        b[0] = 1; b[3] = 100; b[5] = 8; b[33] = 8; b[10] = 0x02; b[11] = 0x01; b[12] = 0x0C; b[19] = 16;
        ReadAdjustable("ObdTable", b);
        var table = Find<MyApp.BaseForm.Controls.ObdRequestTableControl>(f);
        Assert.Equal(2, table.Records.Count);
        Click(All(table).OfType<Button>().First(x => x.Text == "Write"));
        var w = forms.PullMapVectorsToWrite().Single();
        // The CAN id field (bytes 6-9) is rebuilt from the id kind flags.
        Assert.Equal(b.Take(6).Concat(b.Skip(10).Take(18)), w.ByteArray.Take(6).Concat(w.ByteArray.Skip(10).Take(18)));
    }

    [Fact]
    public void CustomPanelShowsMeasurementAndQueuesParameterEdit()
    {
        var f = forms.CreateBaseForm(CompHelper.CompItems.Find(".FormConfigCustomPanel"), 480);
        Point p = f.PointToScreen(new Point(10, 40));
        f.AddNode(Node("EngineTemp"), p);
        f.AddNode(Node("RpmLimit"), new Point(p.X, p.Y + 40));
        f.AddNode(Node("DriveMode"), new Point(p.X, p.Y + 80));
        ReadMeasurement("10");
        Assert.Equal("10.0", Find<MyApp.BaseForm.Controls.CustomPanelDataLabel>(f).Text.Trim());
        var editor = Find<MyApp.BaseForm.Controls.CustomPanelDataNumericUpDown>(f);
        // 6000 with no decimals: under Mono the editor's own text does not change before the read.
        ReadAdjustable("RpmLimit", new byte[] { 0x70, 0x17 });
        Assert.Equal(6000m, editor.Value);
        // A value-list value read from the ECU is shown, not queued to be written back.
        ReadAdjustable("DriveMode", new byte[] { 2 });
        Assert.Equal("SPORT", Find<MyApp.BaseForm.Controls.CustomPanelDataComboBox>(f).Text);
        Assert.DoesNotContain(forms.PullAdjustablesToWrite(), a => a.Name == "DriveMode" && a.PhysValue == "SPORT");

        editor.Value = 35;
        Assert.Equal(new byte[] { 35, 0 }, A2.Get_AdjustableObject("RpmLimit").PHYS_to_Bytes(forms.PullAdjustablesToWrite().Single().PhysValue));
        // A rule's load value reaches the number editor.
        f.AdjustDep(new MyApp.Actions.DepItem { Name = "RpmLimit", LoadValue = "40", Visible = true, Enabled = true });
        Assert.Equal(40m, editor.Value);
        Assert.Equal("40", forms.PullAdjustablesToWrite().Single().PhysValue);
    }

    [Fact]
    public void CustomPanelItemOptionsAreStoredInConfigUnits()
    {
        // On a 960-pixel page a config font is half the size of the dialog's pixel font.
        var f = (MyApp.BaseForm.CustomPanelForm)forms.CreateBaseForm(CompHelper.CompItems.Find(".FormConfigCustomPanel"), 960);
        f.AddNode(Node("EngineTemp"), f.PointToScreen(new Point(10, 40)));
        var items = M48LibTests.Field<CustomPanelControl>(f, "_panel").CurrentOptions.PanelItems;
        M48LibTests.Field<MyApp.Utils.ResizeControl>(f, "_resizer").SelectedItems.Add("EngineTemp");
        var edited = new MyApp.FormConfig.FormConfigCustomPanel.CustomPanelOptions.PanelItem();
        Reflection.CopyProperties(items[0], edited, null);
        edited.TextFont = new Font(edited.TextFont.FontFamily, 20f);
        typeof(MyApp.BaseForm.CustomPanelForm).GetMethod("Frm_OptionsChanged", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
            .Invoke(f, new object[] { 0, new MyApp.Forms.WindowOptionsForm.OptionsChangedEventArgs(edited) });
        Assert.Equal(10f, M48LibTests.Field<CustomPanelControl>(f, "_panel").CurrentOptions.PanelItems[0].TextFont.Size);
    }

    [Fact]
    public void ConfigsSavedAsXmlRebuildTheSameForms()
    {
        var configs = new FormConfigCollection();
        string[] kinds = { "Data", "Parameter", "Meter", "LedDisplay", "ObdRequestTable" };
        for (int i = 0; i < kinds.Length; i++) configs.Add(Config(kinds[i], i + 1, i == 0 ? "KEY1\nKEY2" : "KEY2"));
        forms.RestoreConfigs(configs, null, 480);
        forms[2].Location = new Point(48, 96);
        string xml = MyApp.Utils.Common.Serialize(forms.CollectConfigs(""));

        var again = new BaseFormCollection(5, Path.GetTempPath(), null);
        again.SetCurrentAsap2(A2);
        var loaded = MyApp.Utils.Common.Deserialize<FormConfigCollection>(xml);
        Assert.Equal("[1] Data List (1) __", loaded[0].ProgressText());
        again.RestoreConfigs(loaded, null, 960);
        Assert.Equal(forms.Select(f => f.GetType()), again.Select(f => f.GetType()));
        Assert.Equal(forms.Select(f => f.Config.Title + f.Config.Items[0].Label + f.Config.PageKey), again.Select(f => f.Config.Title + f.Config.Items[0].Label + f.Config.PageKey));
        // Places are kept relative to the page width.
        Assert.Equal(new Point(96, 192), again[2].Location);
        Assert.Equal(new[] { "EngineTemp" }, again.CollectMeasurementsToRead("KEY1").Select(m => m.Name));
    }

    [Fact]
    public void UnknownConfigTypeInXmlIsReportedAndSkipped()
    {
        var configs = new FormConfigCollection { Config("Meter", 1), Config("Data", 2) };
        string xml = MyApp.Utils.Common.Serialize(configs).Replace(typeof(FormConfigMeter).FullName, "MyApp.FormConfig.FormConfigRemoved");
        var shown = new List<string>();
        using (var t = new Timer { Interval = 50 })
        {
            t.Tick += (s, e) =>
            {
                foreach (var box in Application.OpenForms.Cast<Form>().Where(x => x.GetType().Name == "MessageBoxForm").ToList())
                {
                    shown.Add((string)box.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(box));
                    box.Close();
                }
            };
            t.Start();
            var loaded = MyApp.Utils.Common.Deserialize<FormConfigCollection>(xml);
            Assert.IsType<FormConfigData>(loaded.Single());
        }
        Assert.Equal(new[] { GLB.UNKNOWN_TYPE + "MyApp.FormConfig.FormConfigRemoved" }, shown);
    }

    [Fact]
    public void PageKeysDecideWhichFormsAreShownAndRead()
    {
        forms.RestoreConfigs(new FormConfigCollection { Config("Meter", 1, "KEY2"), Config("Graphic", 2, "KEY2") }, null, 480);
        Assert.Empty(page.Controls);
        forms.ChangeVisiblePage("KEY2", page.Controls);
        Assert.Equal(2, page.Controls.Count);
        Assert.Equal("[2] EngineTemp (1) __", forms[0].Config.ProgressText());
        // A graph reads its measurements whatever page is shown.
        Assert.Equal(new[] { "EngineTemp" }, forms[1].CollectMeasurementsToRead("KEY1").Select(m => m.Name));
        Assert.Empty(forms[0].CollectMeasurementsToRead("KEY1"));
    }
}
