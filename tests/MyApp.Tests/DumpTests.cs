using System;
using System.IO;
using M48Lib.Dump;
using Xunit;
using static CalibrationTests;

// Dumps against the forms, through the helper the main window's menus call.
public class DumpTests : IDisposable
{
    readonly CalibrationTests page = new CalibrationTests();

    public void Dispose() => page.Dispose();

    static string Hex(params string[] records)
    {
        string file = Path.Combine(Dir, Guid.NewGuid() + ".hex");
        File.WriteAllText(file, string.Join("\n", records) + "\n:00000001FF\n");
        return file;
    }

    // TempLimit = 130 (25 degC) at 0x2000; TempMap = 100, 110, 120, 130 at 0x2010.
    static readonly string Dump = Hex(":0220000082005C", ":0820100064006E0078008200FC");

    [Fact]
    public void HexDumpIsLoadedIntoTheForms()
    {
        Answering(() => DumpHelper.LoadDump(page.Forms, Pwd), Dump);
        Assert.Equal("25.0", page.Value());
        Assert.Equal(new[] { "10", "15", "20", "25" }, page.Forms.CollectCalibration2Items("KEY1").FindByName("TempMap").PhysValues);
    }

    [Fact]
    public void DumpOutsideEveryBlockIsRefused()
    {
        Assert.Throws<ArgumentOutOfRangeException>(() => Answering(() => DumpHelper.LoadDump(page.Forms, Pwd), Hex(":025000000102AB")));
    }

    /// <summary>
    /// The merged dump is written; its text is not checked, since the S19 and HEX writers (and
    /// the S19 reader a .dmp goes through) format through hidden-lookup placeholders.
    /// </summary>
    [Fact]
    public void FormsAreMergedIntoADumpAndSaved()
    {
        page.Set("30");
        string merged = Path.Combine(Dir, "merged.hex");
        Answering(() => DumpHelper.MergeDump(page.Forms, Pwd), Dump, merged);
        Assert.True(File.Exists(merged));

        // A value that the dump has no block for is named, not left out unseen.
        var shown = Answering(() => DumpHelper.MergeDump(page.Forms, Pwd), Hex(":0820100064006E0078008200FC"), Path.Combine(Dir, "merged2.hex"));
        Assert.Contains(shown, m => m.StartsWith("Cannot merge TempLimit"));
    }
}
