using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using CommonLib;
using CommonLib.Checksum;
using CommonLib.Memory;
using CommonLib.MaxMeters2;
using CustomLib;
using Xunit;

public class CommonLibTests
{
    static byte[] Ascii(string s) { return Encoding.ASCII.GetBytes(s.Replace("\n", "\r\n")); }

    [Fact]
    public void IntelHexLoadsImageAndBlocks()
    {
        // Two data records at 0x10000 (after an extended linear address) and one further on.
        var hex = new FileFormatIntelHex(Ascii(
            ":020000040001F9\n:0400000001020304F2\n:02000500AABB94\n:00000001FF\n"));
        Assert.Equal(0x10000u, hex.StartAddress);
        Assert.Equal(0x10006u, hex.StopAddress);
        Assert.Equal(new byte[] { 1, 2, 3, 4, 0, 0xAA, 0xBB }, hex.BinaryData(0x10000, 0x10006, 0));
        var blocks = hex.MemoryBlocks();
        Assert.Equal(2, blocks.Count);
        Assert.Equal("0x00010005 - 0x00010006", blocks[1].Range.ToString());
        Assert.Equal(new byte[] { 0xAA, 0xBB }, blocks[1].Data.ToArray());
    }

    [Fact]
    public void IntelHexRejectsBadChecksum()
    {
        Assert.Throws<FormatException>(() => new FileFormatIntelHex(Ascii(":0400000001020304F3\n")));
    }

    [Fact]
    public void ChecksumsGiveTheirCheckValues()
    {
        byte[] check = Encoding.ASCII.GetBytes("123456789");
        Assert.Equal(0x340BC6D9u, new CRC_32().Compute(check, 9));          // CRC-32 register, no final XOR (JAMCRC)
        Assert.Equal((ushort)0x31C3, new CRC_16_CCITT().Compute(check, 9)); // XMODEM
        Assert.Equal((ushort)0xBB3D, new CRC_16_IBM().Compute(check, 9));   // ARC
        byte[] framed = { 0x10, 0xF0, 0x05, 0x05, 0x01 };                    // sum 0x0105, stored LSB first
        Assert.True(Checksum_16.CheckBuffer(framed, 3, 0, true));
        framed[0] ^= 1;
        Assert.False(Checksum_16.CheckBuffer(framed, 3, 0, true));
    }

    [Fact]
    public void SeedKeyXorsSeedWithSecret()
    {
        var sk = new SeedKey("41,42", true);                                // secret "AB"
        byte[] key = new byte[6];
        Assert.True(sk.ComputeKey(new byte[] { 1, 2, 3, 4 }, ref key));      // starts at index 1 % 2
        Assert.Equal(new byte[] { 1 ^ 0x42, 2 ^ 0x41, 3 ^ 0x42, 4 ^ 0x41, 0, 0 }, key);
        uint k;
        Assert.True(sk.ComputeKey(0x04030201u, out k));
        Assert.Equal(BitConverter.ToUInt32(key, 0), k);
        Assert.False(sk.ComputeKey(new byte[3], ref key));
    }

    [Fact]
    public void ZipHelperRoundTrip()
    {
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".zip");
        byte[] data = Enumerable.Range(0, 200000).Select(i => (byte)('a' + i % 7 * i % 26)).ToArray();
        ZipHelper.ZipBinary(file, "pw", data, "doc.xml");
        Assert.Equal(data, ((MemoryStream)ZipHelper.UnzipBinary(file, "pw")).ToArray());
        Assert.Equal(Encoding.ASCII.GetString(data), ZipHelper.UnzipText(file, "pw"));
        File.Delete(file);
    }

    [Fact]
    public void EndianHelpers()
    {
        Assert.Equal(new byte[] { 0x44, 0x33, 0x22, 0x11 }, Utils.BitConverter.GetBytes(0x11223344u, Utils.BitConverter.ByteOrder.Intel));
        Assert.Equal(new byte[] { 0x11, 0x22, 0x33, 0x44 }, Utils.BitConverter.GetBytes(0x11223344u, Utils.BitConverter.ByteOrder.BigEndian));
        byte[] b = { 0, 0x11, 0x22, 0x33, 0x44 };
        Assert.Equal(0x44332211u, MyBuffer.GetULong(ref b, 1, true));
        Assert.Equal(0x11223344u, MyBuffer.GetULong(ref b, 1, false));
        Assert.Equal(new byte[] { 0x12, 0x34 }, BitEndianConverter.GetBytes((ushort)0x1234, false));
    }

    [Fact]
    public void RangesBlocksAndMaps()
    {
        Range r = Range.StringToRange(new Range(0x100, 0x1FF).ToString());
        Assert.Equal(0x100u, r.StartAddress);
        Assert.Equal(256u, r.Size());
        Assert.Null(Range.StringToRange("100 - 1FF"));
        Assert.True(r.IsTouchedBy(new Range(0x1FF, 0x300)));
        Assert.False(r.IsTouchedBy(new Range(0x200, 0x300)));

        var block = new Block(0xF0, 0x10F);
        block.Data.AddRange(Enumerable.Range(0, 32).Select(i => (byte)i));
        Block part = block.Shrink(r);
        Assert.Equal(0x100u, part.Range.StartAddress);
        Assert.Equal(0x10Fu, part.Range.StopAddress);
        Assert.Equal(16, part.Data[0]);

        var blocks = new BlockCollection { part, new Block(0x110, 0x111) { Data = { 0xAA, 0xBB } } };
        blocks.SetBytes(0x10F, 2, new byte[] { 1, 2 });
        Assert.Equal(new byte[] { 1, 2, 0xBB }, blocks.GetBytes(0x10F, 3));
        Assert.Throws<ArgumentOutOfRangeException>(() => blocks.GetBytes(0x111, 2));

        var maps = new MapCollection { new Map("flash") };
        maps[0].Ranges.Add(r);
        var copy = (MapCollection)maps.Clone();
        copy.FindByName("flash").Ranges[0].StopAddress = 0x2FF;
        Assert.Equal(0x1FFu, maps[0].Ranges[0].StopAddress);
        Assert.Null(copy.FindByName("ram"));
        Assert.Single(new BlockCollection(maps[0].Ranges));
    }

    [Fact]
    public void MeterNeedleFollowsValue()
    {
        var meter = new VoltMeter { ArrowColor = Color.FromArgb(255, 0, 255), EnableMaxValueArrow = false };
        Func<float, Point[]> needle = v =>
        {
            meter.Value = v;
            using (var bmp = new Bitmap(meter.Width, meter.Height))
            {
                meter.DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
                return (from x in Enumerable.Range(0, bmp.Width) from y in Enumerable.Range(0, bmp.Height)
                        where bmp.GetPixel(x, y).ToArgb() == meter.ArrowColor.ToArgb() select new Point(x, y)).ToArray();
            }
        };
        Point[] low = needle(meter.Min), high = needle(meter.Max);
        Assert.NotEmpty(low);
        Assert.NotEmpty(high);
        Assert.NotEqual(low.Average(p => p.X + 1000 * p.Y), high.Average(p => p.X + 1000 * p.Y));
    }

    [Fact]
    public void MeterLimitsKeepMaxAboveMin()
    {
        var meter = new MaxMetersV { Min = 10, Max = 50 };
        meter.Max = 5;
        meter.Min = 60;
        Assert.Equal(10f, meter.Max);
        Assert.Equal(10f, meter.Min);
        // A decimals count that Math.Round refuses still lets the scale be drawn.
        meter.Decimals = -1;
        foreach (MaxMeters m in new MaxMeters[] { meter, new MaxMetersLeft { Decimals = -1 } })
            using (var bmp = new Bitmap(m.Width, m.Height))
                m.DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
    }
}
