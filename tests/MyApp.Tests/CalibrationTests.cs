using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using M48Lib.Controls;
using M48Lib.Forms;
using MyApp.BaseForm;
using MyApp.Calibration2;
using Xunit;
using static M48LibTests;

// Calibration documents from the main window: save, load, the button, compare, export.
public class CalibrationTests
{
    const BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;

    /// <summary>
    /// Runs a job and answers the modal dialogs it opens: each file dialog takes the next name,
    /// each message box is noted and answered Yes. Returns the message texts.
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

    internal static string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;

    internal static Main OpenedMain(out BaseFormCollection forms)
    {
        Main main = OpenMain();
        Assert.True((bool)Call(main, "OpenWorkspace", WriteWorkspace("")));
        Call(main, "OpenPage", "KEY1");
        forms = Field<BaseFormCollection>(main, "baseForms");
        return main;
    }

    internal static void Set(BaseFormCollection forms, string label, string value)
    {
        forms.RestoreCalibration2Items(new CalibrationItemCollection { new CalibrationItem(label, value, "") }, false);
    }

    static string Value(BaseFormCollection forms) => forms.CollectCalibration2Items("").Single().PhysValues[0];

    [Theory]
    [InlineData(".mbc2")]
    [InlineData(".xml")]
    public void PageCalibrationIsSavedAndLoadedBack(string extension)
    {
        Main main = OpenedMain(out BaseFormCollection forms);
        Set(forms, "TempLimit", "25");
        HomePanel home = Field<HomePanel>(main, "homePanel");
        home.PagePanels.First(p => p.PageKey == "KEY1").Hitted = true;
        string file = Path.Combine(Dir, "cal" + extension);
        Answering(() => Call(main, "SaveCalibration", new MenuItem(), EventArgs.Empty), file);
        Assert.Equal("25.0", Helper.Open(file, StringLookup.Get(21235)).CalibrationItems.Single(i => i.Name == "TempLimit").PhysValues[0]);

        Set(forms, "TempLimit", "30");
        Answering(() => Call(main, "OnRedoMenuItemClick", null, EventArgs.Empty), file);
        Assert.Equal("25.0", Value(forms));
        main.Dispose();
    }
}
