using System.IO;
using ASAP2Lib;
using ASAP2Lib.Sections;
using Xunit;

public class ParseTests
{
    internal static ASAP2 Load() => new ASAP2(File.ReadAllText("test.a2l"), "Engine", true);

    [Fact]
    public void ParsesObjectsAndConverts()
    {
        var a = Load();
        T_MEASUREMENT m = a.Get_MeasurementObject("EngineTemp");
        Assert.Equal(0x1000u, m.Get_ECU_ADDRESS__Address());
        Assert.Equal("degC", m.Get_Unit());
        // raw 200 (LSB first) * 0.5 - 40 = 60
        Assert.Equal("60.0", m.Bytes_to_PHYS(new byte[] { 200, 0 }, 0));
        Assert.Equal(new byte[] { 200, 0 }, m.PHYS_to_Bytes("60.0"));
        Assert.Equal("ON", a.Get_MeasurementObject("FanState").Bytes_to_PHYS(new byte[] { 1 }, 0));
        T_CHARACTERISTIC c = a.Get_AdjustableObject("TempLimit");
        Assert.Equal(E_DataType.Values.T_UWORD, c.Get_DataType());
        Assert.Equal(1, c.Get_DecimalPlaces());
        Assert.Equal(E_Type.Values.T_CURVE, a.Get_AdjustableObject("TempCurve").P_Type);
        // The curve editor's view of a curve on a fixed axis of 4 points holds 4 values.
        Assert.Equal(4, new T_CHARACTERISTIC.C_CURVE(a.Get_AdjustableObject("TempCurve")).C.NumPoints);
        // A fixed axis given by FIX_AXIS_PAR, which is not read, leaves the curve empty but the file loads.
        var par = new ASAP2(File.ReadAllText("test.a2l").Replace("FIX_AXIS_PAR_DIST", "FIX_AXIS_PAR"), "Engine", true);
        Assert.Equal(0, new T_CHARACTERISTIC.C_CURVE(par.Get_AdjustableObject("TempCurve")).C.NumPoints);
        // A value block sized by NUMBER, without MATRIX_DIM, is one row of that many values.
        var blk = new ASAP2(File.ReadAllText("test.a2l").Replace("  /end MODULE", "    /begin CHARACTERISTIC Table \"\" VAL_BLK 0x3000 RL_UBYTE 0 CM_TEMP -40 150\n      NUMBER 6\n    /end CHARACTERISTIC\n  /end MODULE"), "Engine", true);
        Assert.Equal(6, new T_CHARACTERISTIC.C_VAL_BLK(blk.Get_AdjustableObject("Table")).C.NumPoints);
        Assert.Null(a.Get_AdjustableObject("nothing"));
    }

    [Fact]
    public void FloatRangeLimitsAreClampedIntoTheDecimalRange()
    {
        // The editors and the plots take the limits as decimals.
        var a = new ASAP2(File.ReadAllText("test.a2l").Replace("VALUE 0x2000 RL_UWORD 0 CM_TEMP -40 150", "VALUE 0x2000 RL_UWORD 0 CM_TEMP -3.4E38 3.4E38").Replace("UWORD CM_TEMP 0 0 -40 150", "UWORD CM_TEMP 0 0 -3.4E38 3.4E38"), "Engine", true);
        T_CHARACTERISTIC c = a.Get_AdjustableObject("TempLimit");
        Assert.Equal(-7.9E28m, c.Get_LowerLimit());
        Assert.Equal(7.9E28m, c.Get_UpperLimit());
        Assert.Equal(7.9E28m, a.Get_MeasurementObject("EngineTemp").Get_UpperLimit());
    }

    [Fact]
    public void DecimalAddressAndExtensionAreReadAsDecimal()
    {
        var a = new ASAP2(File.ReadAllText("test.a2l").Replace("VALUE 0x2000 RL_UWORD 0 CM_TEMP -40 150", "VALUE 8192 RL_UWORD 0 CM_TEMP -40 150 ECU_ADDRESS_EXTENSION 1"), "Engine", true);
        T_CHARACTERISTIC c = a.Get_AdjustableObject("TempLimit");
        Assert.Equal(0x2000u, c.P_Address);
        Assert.Equal(1, c.GetParam_ECU_ADDRESS_EXTENSION().P_Extension);
    }

    [Fact]
    public void AxisPointIsWrittenTheSameUnderACommaCulture()
    {
        var a = new ASAP2(File.ReadAllText("test.a2l").Replace("  /end MODULE", "    /begin RECORD_LAYOUT RL_AXIS\n      AXIS_PTS_X 1 UWORD INDEX_INCR DIRECT\n    /end RECORD_LAYOUT\n" +
            "    /begin AXIS_PTS TempAxis \"\" 0x2020 NO_INPUT_QUANTITY RL_AXIS 0 CM_TEMP 4 -40 150\n    /end AXIS_PTS\n  /end MODULE"), "Engine", true);
        var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("it-IT");
        try
        {
            // (12.5 + 40) / 0.5 = 105
            Assert.Equal(new byte[] { 105, 0 }, a.AxisPointsObjects["TempAxis"].PHYS_to_Bytes("12.5"));
        }
        finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
    }

    [Fact]
    public void UnclosedSectionThrows()
    {
        var e = Assert.ThrowsAny<System.Exception>(() => new ASAP2("/begin PROJECT P \"\" /begin MODULE M \"\"", "M", true));
        Assert.Equal("Error: incomplete section", (e.InnerException ?? e).Message);
    }
}
