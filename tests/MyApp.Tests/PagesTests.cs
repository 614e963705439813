using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BrightIdeasSoftware;
using M48Lib.Controls;
using MyApp.BaseForm;
using MyApp.Comp;
using MyApp.FormConfig;
using MyApp.Utils;
using Xunit;

// The page jobs, through the classes the main window calls for them (Main itself
// cannot be built while the number placeholders return their keys): the workspace's forms
// restored into the page canvas, the insert menu's form kinds, dropped A2L items, and each form's
// window menu (copy to a page, copy entire form and the main window's three pastes, delete,
// common properties, rename, font, pages).
public class PagesTests : IDisposable
{
    readonly BaseFormCollection forms = M48LibWorkerTests.Forms(MyApp.Workspace.OpenCx(M48LibTests.WriteWorkspace(""), true));
    readonly WorkspacePanel panel = new WorkspacePanel("pageView", 1, AppContext.Environment2.Settings.PanelResources) { Dock = DockStyle.Fill };
    readonly Form host = new Form { Size = new Size(800, 600) };

    // The page width the forms were restored for (M48LibWorkerTests.Forms), as Main uses ContentPanel.Width throughout.
    const int W = 800;

    public PagesTests()
    {
        host.Controls.Add(panel);
        host.Show();
        panel.BringPageToFront(forms, "KEY1");
    }

    public void Dispose() => host.Dispose();

    /// <summary>Runs act while a timer gives each modal dialog that opens (message box, form) the answer.</summary>
    static List<string> Answering(Func<Form, DialogResult> answer, Action act)
    {
        var seen = new List<string>();
        using (var t = new Timer { Interval = 50 })
        {
            t.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    seen.Add(f.GetType().Name);
                    f.DialogResult = answer(f);
                }
            };
            t.Start();
            act();
        }
        return seen;
    }

    static ToolStripMenuItem Item(ToolStripItemCollection items, string text) => items.OfType<ToolStripMenuItem>().First(i => i.Text == text);

    static ToolStripItemCollection WindowMenu(BaseForm f) =>
        ((ContextMenuStrip)typeof(BaseForm).GetField("contextMenuStrip1", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Items;

    static byte[] Pixels(Bitmap b)
    {
        using (var s = new MemoryStream()) { b.Save(s, System.Drawing.Imaging.ImageFormat.Bmp); return s.ToArray(); }
    }

    IEnumerable<BaseForm> Shown() => panel.Controls.OfType<BaseForm>();

    /// <summary>Main's three paste items: the clipboard text back to configs, added at the pointer, at the origin, or pinned.</summary>
    void Paste(int variant, bool pinned = false)
    {
        var configs = MyApp.Utils.Common.Deserialize<FormConfigCollection>(Clipboard.GetText());
        if (variant == 0) forms.AddCopied(configs, new Point(96, 48), W);
        else if (variant == 1) forms.AddCopied(configs, new Point(0, 0), W);
        else forms.AddCopied(configs, W, pinned);
    }

    [Fact]
    public void HomeButtonPreviewsShowTheFormsOfTheirPage()
    {
        var size = new Size(160, 120);
        Assert.False(forms.IsEmpty("KEY1"));
        Assert.True(forms.IsEmpty("KEY2"));
        Assert.NotEqual(Pixels(forms.BuildPreview(size, "KEY2", panel.Size)), Pixels(forms.BuildPreview(size, "KEY1", panel.Size)));
        Assert.Equal(size, forms.BuildPreview(size, "KEY1", panel.Size).Size);
    }

    [Fact]
    public void InsertMenuAddsEachFormKindToTheOpenPage()
    {
        panel.BringPageToFront(forms, "KEY2");
        // The kinds of Main's "insert into open page" menu; a struct array's options are built from hidden numbers.
        var kinds = CompHelper.CompItems.Where(c => c.MenuInfo.Visible && c.BaseFormType != typeof(StructArrayForm)).OrderBy(c => c.MenuInfo.Text).ToList();
        foreach (CompItem ci in kinds) forms.CreateBaseForm(ci, W, new Point(10, 20));
        Assert.Equal(kinds.Select(k => k.BaseFormType), Shown().Select(f => f.GetType()));
        Assert.All(Shown(), f => Assert.Equal("KEY2", f.Config.PageKey));
        Assert.Equal(Enumerable.Range(3, kinds.Count), Shown().Select(f => f.Config.Id));
    }

    [Fact]
    public void DroppedA2LItemsGoIntoTheFormOrMakeANewOne()
    {
        var node = new ASAP2Lib.ASAP2_SectionsForm(AppContext.GlobalState, true).FindNode(new ASAP2Lib.ASAP2_SectionsForm.TreeNode("EngineTemp") { IsMeasurement = true });
        var e = new DragEventArgs(new OLVDataObject(null, new[] { node }), 0, 10, 10, DragDropEffects.Copy, DragDropEffects.Copy);
        BaseForm meter = forms.CreateBaseForm(CompHelper.CompItems.Find(".FormConfigMeter"), W);
        typeof(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(meter, new object[] { e });
        Assert.Equal("EngineTemp", meter.Config.Items.Single().Label);
        // Dropped on the page (Main.OnWorkspaceDragDrop), they make a data list there.
        forms.CreateBaseForm(BaseForm.DragEventArgsToASAP2TreeNodes(e).ToArray(), new Point(5, 5), W);
        Assert.IsType<DataForm>(forms.Last());
        Assert.Equal("EngineTemp", forms.Last().Config.Items.Single().Label);
        Assert.Contains(forms.Last(), Shown());
        // Anything else dropped is no ASAP2 item.
        Assert.Null(BaseForm.DragEventArgsToASAP2TreeNodes(new DragEventArgs(new DataObject("text"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)));
    }

    [Fact]
    public void WindowMenuCopiesTheFormToAnotherPage()
    {
        Item(Item(WindowMenu(forms[0]), "Copy Form To...").DropDownItems, PageUtilities.GetPageName(3)).PerformClick();
        Assert.Equal(3, forms.Count);
        Assert.Equal("KEY3", forms[2].Config.PageKey);
        Assert.Equal(3, forms[2].Config.Id);
        Assert.Equal("EngineTemp", forms[2].Config.Items.Single().Label);
        Assert.DoesNotContain(forms[2], Shown());
    }

    [Fact]
    public void CopiedEntireFormPastesAtThePointerAtTheOriginOrPinned()
    {
        forms[0].Location = new Point(160, 80);
        Item(WindowMenu(forms[0]), "Copy Entire Form").PerformClick();
        panel.BringPageToFront(forms, "KEY2");
        Paste(0);
        Paste(1);
        Paste(2, pinned: true);
        Paste(2, pinned: false);
        var pasted = forms.Skip(2).ToList();
        Assert.Equal(new[] { "KEY2", "KEY2", "KEY1", "KEY2" }, pasted.Select(f => f.Config.PageKey));
        Assert.Equal(new[] { 3, 4, 5, 6 }, pasted.Select(f => f.Config.Id));
        Assert.Equal(new[] { new Point(96, 48), Point.Empty, new Point(160, 80) }, pasted.Take(3).Select(f => f.Config.GetFormLocation()));
        Assert.All(pasted, f => Assert.Equal("EngineTemp", f.Config.Items.Single().Label));
        // Text that holds no forms: Main shows the error and adds nothing.
        Clipboard.SetText("no forms");
        Assert.ThrowsAny<Exception>(() => Paste(0));
        Assert.Equal(6, forms.Count);
    }

    [Fact]
    public void WindowMenuDeletesTheFormOnlyWhenConfirmed()
    {
        BaseForm data = forms[0];
        Assert.Equal(new[] { "MessageBoxForm" }, Answering(f => DialogResult.No, () => Item(WindowMenu(data), "Delete Form").PerformClick()));
        Assert.Equal(2, forms.Count);
        Answering(f => DialogResult.Yes, () => Item(WindowMenu(data), "Delete Form").PerformClick());
        Assert.Equal(new[] { "TempLimit" }, forms.Select(f => f.Config.Items[0].Label));
        Assert.DoesNotContain(data, Shown());
    }

    [Fact]
    public void WindowMenuSetsCommonPropertiesTitleFontAndPages()
    {
        BaseForm data = forms[0], parameter = forms[1];
        data.Config.BorderSize = new Padding(7);
        data.Config.TitleBackColor_ = Color.Red;
        Item(WindowMenu(data), "Apply Common Attributes To All Windows").PerformClick();
        Assert.Equal(new Padding(7), parameter.Config.BorderSize);
        Assert.Equal(Color.Red.ToArgb(), parameter.Config.TitleBackColor_.ToArgb());
        // "Add Page..." opens the common properties of the form; each grid edit applies at once.
        Answering(f =>
        {
            ((FormConfigCommonProperties)((MyApp.Forms.WindowOptionsForm)f).CurrentObject).HideWindowId = true;
            f.GetType().GetMethod("propertyGrid_PropertyValueChanged", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(f, new object[] { null, null });
            return DialogResult.OK;
        }, () => WindowMenu(data)[0].PerformClick());
        Assert.True(data.Config.HideWindowId);
        Assert.False(parameter.Config.HideWindowId);

        Answering(f => { f.Controls.OfType<TextBox>().Single().Text = "Temps"; return DialogResult.OK; },
            () => Item(WindowMenu(data), "Rename...").PerformClick());
        Assert.Equal("Temps", data.Config.Title);
        Answering(f => DialogResult.Cancel, () => Item(WindowMenu(data), "Rename...").PerformClick());
        Assert.Equal("Temps", data.Config.Title);

        Assert.True(Item(WindowMenu(data), "Set Font...").Enabled);
        Assert.Single(Answering(f => DialogResult.OK, () => Item(WindowMenu(data), "Set Font...").PerformClick()));

        var pages = Item(WindowMenu(data), "Forms").DropDownItems;
        Item(pages, PageUtilities.GetPageName(2)).PerformClick();
        Assert.Equal(new[] { "KEY1", "KEY2" }, data.Config.PageKeyArray);
        Item(pages, "All Unchecked").PerformClick();
        Assert.Equal(new[] { "KEY1" }, data.Config.PageKeyArray);
        Item(pages, "All Checked").PerformClick();
        Assert.Equal(AppContext.Environment2.Settings.PanelResources, data.Config.PageKeyArray.Length);
    }
}
