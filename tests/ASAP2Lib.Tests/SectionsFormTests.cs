using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using ASAP2Lib;
using BrightIdeasSoftware;
using Xunit;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;
using TreeNodes = ASAP2Lib.ASAP2_SectionsForm.TreeNodes;

public class SectionsFormTests
{
    [Fact]
    public void ListsItemsExpandsAndFindsNodes()
    {
        var a = ParseTests.Load();
        using (var form = new ASAP2_SectionsForm(a, new SectionsResources()))
        {
            var tree = form.Controls.OfType<TreeListView>().Single();
            var expanded = new List<string>();
            form.NodeExpanded += (s, e) => expanded.Add(e.Label);
            Assert.Equal(2, tree.Items.Count);
            form.SetTreeState(new List<string> { "MEASUREMENT" });
            Assert.Equal(new[] { "MEASUREMENT" }, expanded);
            Assert.Equal(4, tree.Items.Count);
            Assert.Equal(new[] { "EngineTemp", "FanState" }, form.Roots[0].Children.Select(n => n.Label));
            Assert.Equal(new[] { "TempCurve", "TempLimit" }, form.Roots[1].Children.Select(n => n.Label));
            TreeNode found = form.FindNode(new TreeNode("EngineTemp") { IsMeasurement = true });
            Assert.Same(form.Roots[0].Children[0], found);
            Assert.Equal("degC", found.Unit);
            Assert.Null(form.FindNode(new TreeNode("EngineTemp")));
        }
    }

    [Fact]
    public void UpdatesValuesFromBytesAndFlagsDisplayRange()
    {
        var a = ParseTests.Load();
        var form = new ASAP2_SectionsForm(a, true);
        TreeNode m = form.Roots[0].Children[0];
        m.UpdateMeasurementValue(a.Get_MeasurementObject("EngineTemp"), new byte[] { 200, 0 });
        Assert.Equal(new[] { "60.0", "200", "0x00C8", "0000000011001000" }, new[] { m.Value, m.IntValue, m.HexValue, m.BinValue });
        Assert.False(m.IsOutDisplayRange());
        m.UpdateMeasurementValue(a.Get_MeasurementObject("EngineTemp"), "160");
        Assert.Equal("400", m.IntValue);
        Assert.True(m.IsOutDisplayRange());
        TreeNode c = form.Roots[1].Children[1];
        Assert.Equal("-30.0", c.UpdateAdjustableValue(a.Get_AdjustableObject("TempLimit"), new byte[] { 20, 0 }, " *"));
        Assert.Equal("-30.0 *", c.Value);
    }

    [Fact]
    public void BigEndianFloatItemsReadTheCallersBytesUnchanged()
    {
        var a = new ASAP2(File.ReadAllText("test.a2l").Replace("UWORD", "FLOAT32_IEEE"), "Engine", false);
        var form = new ASAP2_SectionsForm(a, true);
        // 200.0f, most significant byte first; each read leaves the bytes for the next form.
        var b = new byte[] { 0x43, 0x48, 0, 0 };
        TreeNode m = form.Roots[0].Children[0], c = form.Roots[1].Children[1];
        for (int i = 0; i < 2; i++)
        {
            m.UpdateMeasurementValue(a.Get_MeasurementObject("EngineTemp"), b);
            Assert.Equal(new[] { "60.0", "0x43480000" }, new[] { m.Value, m.HexValue });
            Assert.Equal("60.0", c.UpdateAdjustableValue(a.Get_AdjustableObject("TempLimit"), b, ""));
            Assert.Equal("0x43480000", c.HexValue);
        }
    }

    [Fact]
    public void NodesRoundTripThroughXmlAndAreFoundByLabel()
    {
        var nodes = new TreeNodes
        {
            new TreeNode("A") { IsMeasurement = true, Translation = "Alpha", PlotColorEx = Color.Red, PlotWidth = 2, PlotYaxisMax = 5 },
            new TreeNode("B")
        };
        var xs = new XmlSerializer(typeof(TreeNodes));
        var sw = new StringWriter();
        xs.Serialize(sw, nodes);
        var back = (TreeNodes)xs.Deserialize(new StringReader(sw.ToString()));
        TreeNode a = back.FindMeasurementByLabel("A");
        Assert.Equal("Alpha", a.LabelText);
        Assert.Equal(Color.Red.ToArgb(), ((Color)a.PlotColorEx).ToArgb());
        Assert.True(a.CheckUserProp());
        Assert.Null(back.FindMeasurementByLabel("B"));
        Assert.Equal(1, back.IndexOf("B"));
        back.RemoveRangeByLabel(new[] { a });
        Assert.Equal(0, back.IndexOf("B"));
    }
}
