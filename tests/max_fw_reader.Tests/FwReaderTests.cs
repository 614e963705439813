using System.Linq;
using System.Text;
using max_fw_reader;
using Xunit;

public class FwReaderTests
{
    // One Intel HEX record line: count, address, type, data and the two's complement checksum.
    static string Rec(int addr, int type, params byte[] data)
    {
        byte[] all = new[] { (byte)data.Length, (byte)(addr >> 8), (byte)addr, (byte)type }.Concat(data).ToArray();
        byte sum = (byte)-all.Sum(b => b);
        return ":" + string.Concat(all.Select(b => b.ToString("X2"))) + sum.ToString("X2") + "\n";
    }

    static byte[] Image(params string[] records) => Encoding.ASCII.GetBytes(string.Concat(records) + Rec(0, 1));

    [Fact]
    public void LoadsImageWithoutCalibration()
    {
        var fw = new fw_reader(Image(Rec(0, 4, 0, 0), Rec(0x8000, 0, 0x12, 0x34, 0x00, 0x01), Rec(0x8100, 0, 0xAB, 0xCD)));
        Assert.Equal(0, fw.CurrentError());
        Assert.True(fw.IsFlashImageLoaded());
        Assert.False(fw.HasCalibData);
        Assert.Equal(0x8000u, fw.StartAddress());
        Assert.Equal(0x8101u, fw.StopAddress());
        Assert.Equal(0x102u, fw.CodeSize());
        Assert.Equal(2, fw.NumBlocks());
        // 16-bit word sum: 0x1234 + 0x0001 + 126 blank words 0xFFFF + 0xABCD, modulo 0x10000
        Assert.Equal(unchecked((ushort)(0x1234 + 0x0001 + 126 * 0xFFFF + 0xABCD)), fw.CRC());
    }

    [Fact]
    public void CalibrationLayoutCopiesCalibrationArea()
    {
        var fw = new fw_reader(Image(Rec(0x2000, 0, 0x11, 0x22), Rec(0x8000, 0, 0x01, 0x02)));
        Assert.Equal(0, fw.CurrentError());
        Assert.True(fw.HasCalibData);
        Assert.Equal(new byte[] { 0x11, 0x22, 0xFF }, fw.CalibImage.Take(3));
        Assert.Equal(unchecked((ushort)(0x1122 + 0xFFF * 0xFFFF)), fw.CalibCRC());
        Assert.Equal(0x8000u, fw.StartAddress());
    }

    [Fact]
    public void RejectsBadChecksumAndUnknownLayout()
    {
        string bad = Rec(0x8000, 0, 0x12, 0x34).Replace("12", "13");
        Assert.Equal(1, new fw_reader(Image(bad)).CurrentError());
        Assert.Equal(409, new fw_reader(Image(Rec(0x9000, 0, 0x12))).CurrentError());
    }
}
