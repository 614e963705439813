/// <summary>
/// Base of BufferRecord: fields are 16-bit words at an offset from the record start.
/// </summary>
internal abstract class RecordBase
{
    private byte[] _data;
    private uint _offset;

    protected RecordBase(byte[] data, uint offset)
    {
        _data = data;
        _offset = offset;
    }

    protected ushort GetUWord(int field_offset)
    {
        return CommonLib.MyBuffer.GetUWord(ref _data, (ushort)(_offset + field_offset));
    }
}
