using System.Collections.Generic;
using System.Linq;
using M48Lib.Forms;
using MyApp.Utils;
using Xunit;

// Edit > Find. The FindForm window cannot be built while the number placeholders return their
// keys (FindForm.Designer.cs: lbl_hint.TextAlign = (ContentAlignment)NumberLookup.bxr(40)), so its
// results go through their own class: the order of the list and the page name that the jump
// turns back into the page to open.
public class FindTests
{
    static FindForm.SearchResult Result(string label, string page_key, int id) =>
        new FindForm.SearchResult { Label = label, PageKey = page_key, FormId = id, FormText = "[" + id + "]" };

    [Fact]
    public void ResultsSortByLabelPageAndFormAndNameThePageToOpen()
    {
        var results = new List<FindForm.SearchResult> { Result("TempLimit", "KEY3", 2), Result("EngineTemp", "KEY30", 4), Result("EngineTemp", "KEY1", 5), Result("EngineTemp", "KEY1", 1) };
        results.Sort();
        Assert.Equal(new[] { 1, 5, 4, 2 }, results.Select(r => r.FormId));
        foreach (var r in results)
        {
            string[] row = r.ToStringArray();
            Assert.Equal(new[] { r.Label, r.FormText }, new[] { row[0], row[2] });
            Assert.True(PageUtilities.PageNameToPageKey(row[1], out string key));
            Assert.Equal(r.PageKey, key);
        }
        Assert.Equal("F3_3 Front", results[3].ToStringArray()[1]);
    }
}
