/*
 * Exposes a record held in a byte buffer as read-only properties, each reading an unsigned 16-bit
 * word through GetUWord at a position taken from BitLayout.asi, over the data and offset given to
 * the base class.
 */
using System;

internal class BufferRecord : RecordBase
{
    // ***** IMPLEMENTATION: CONSTRUCTORS ***
    internal BufferRecord(byte[] data, uint offset) : base(data, offset) { }
    /// <summary>
    /// Starts the record at BitLayout.asi(2), the same index that Version reads from.
    /// </summary>
    internal BufferRecord(byte[] data) : this(data, (uint) BitLayout.asi(2)) { }

    // ***** IMPLEMENTATION: PROPERTIES ***
    public ushort Version { get { return GetUWord(BitLayout.asi(2)); } }
    public ushort Channel { get { return GetUWord(BitLayout.asi(9)); } }
    public ushort Priority { get { return GetUWord(BitLayout.asi(13)); } }
    public ushort Length { get { return GetUWord(BitLayout.asi(21)); } }
    /// <summary>
    /// Because RecordKind is a flags enum, a stored word of 3 reads as First | Second.
    /// </summary>
    public BufferRecord.RecordKind Kind { get { return (BufferRecord.RecordKind) GetUWord(BitLayout.asi(8)); } }
    public ushort Checksum { get { return GetUWord(BitLayout.asi(16)); } }
    public ushort Offset { get { return GetUWord(BitLayout.asi(26)); } }
    public ushort Mode { get { return GetUWord(BitLayout.asi(3)); } }
    public ushort Count { get { return GetUWord(BitLayout.asi(19)); } }

    [Flags]
    public enum RecordKind : ushort
    {
        First = 1,
        Second = 2,
        Fourth = 8,
        Fifth = 16,
        Sixth = 32,
    }
}
