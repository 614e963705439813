using System;
using System.Collections.Generic;

namespace CommonLib.Memory
{
    /// <summary>
    /// Inclusive address range: 0x1000 to 0x10FF is 256 bytes.
    /// </summary>
    [Serializable]
    public class Range
    {
        public uint StartAddress { get; set; }
        public uint StopAddress { get; set; }

        public Range() { }
        public Range(uint start_address, uint stop_address)
        {
            StartAddress = start_address;
            StopAddress = stop_address;
        }

        public uint Size() { return StopAddress - StartAddress + 1; }
        public bool IsInRange(uint address) { return address >= StartAddress && address <= StopAddress; }
        public bool IsTouchedBy(Range r) { return r.StartAddress <= StopAddress && r.StopAddress >= StartAddress; }

        public override string ToString()
        {
            return "0x" + StartAddress.ToString("x8") + " - 0x" + StopAddress.ToString("x8");
        }

        /// <summary>
        /// Reads the text of ToString back; null when it is not two "0x" hex numbers split by '-'.
        /// </summary>
        public static Range StringToRange(string s)
        {
            string[] parts = s.Split(new char[] { '-' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length != 2)
                return null;
            try
            {
                return new Range(ToAddress(parts[0]), ToAddress(parts[1]));
            }
            catch (FormatException) { return null; }
            catch (OverflowException) { return null; }
        }

        private static uint ToAddress(string s)
        {
            s = s.Trim().ToLower();
            if (!s.StartsWith("0x"))
                throw new FormatException();
            return Convert.ToUInt32(s.Substring(2), 16);
        }
    }

    [Serializable]
    public class RangeCollection : List<Range>
    {
        public bool IsInRange(uint address)
        {
            return Exists(r => r.IsInRange(address));
        }
    }

    /// <summary>
    /// Bytes of memory from Range.StartAddress on; Data[0] is the byte at the start address.
    /// </summary>
    [Serializable]
    public class Block
    {
        public Range Range { get; set; }
        public List<byte> Data { get; set; }

        public Block() : this(0, 0) { }
        public Block(uint start_address, uint stop_address)
        {
            Range = new Range(start_address, stop_address);
            Data = new List<byte>();
        }

        /// <summary>
        /// The part of this block that lies inside r.
        /// </summary>
        public Block Shrink(Range r)
        {
            uint start = Math.Max(Range.StartAddress, r.StartAddress);
            uint stop = Math.Min(Range.StopAddress, r.StopAddress);
            Block b = new Block(start, stop);
            int first = (int)(start - Range.StartAddress);
            int count = Math.Min((int)(stop - start + 1), Data.Count - first);
            if (count > 0)
                b.Data.AddRange(Data.GetRange(first, count));
            return b;
        }
    }

    [Serializable]
    public class BlockCollection : List<Block>
    {
        public BlockCollection() { }

        /// <summary>
        /// One empty block per range, to be filled by an upload.
        /// </summary>
        public BlockCollection(RangeCollection ranges)
        {
            foreach (Range r in ranges)
                Add(new Block(r.StartAddress, r.StopAddress));
        }

        public byte[] GetBytes(uint address, uint length)
        {
            byte[] bytes = new byte[length];
            for (uint i = 0; i < length; i++)
            {
                Block b = _find(address + i);
                bytes[i] = b.Data[(int)(address + i - b.Range.StartAddress)];
            }
            return bytes;
        }

        public void SetBytes(uint address, uint length, byte[] data)
        {
            for (uint i = 0; i < length; i++)
            {
                Block b = _find(address + i);
                b.Data[(int)(address + i - b.Range.StartAddress)] = data[i];
            }
        }

        private Block _find(uint address)
        {
            Block b = Find(x => x.Range.IsInRange(address) && address - x.Range.StartAddress < x.Data.Count);
            if (b == null)
                throw new ArgumentOutOfRangeException("address", "0x" + address.ToString("x8") + " is in no block");
            return b;
        }
    }

    [Serializable]
    public class Map
    {
        public string Name { get; set; }
        public RangeCollection Ranges { get; set; }
        public bool NonVolatileMemory { get; set; }
        public bool SkipEmptyBlocks { get; set; }
        public bool SkipByte { get; set; }
        public byte ByteToSkip { get; set; }

        public Map() : this("") { }
        public Map(string name)
        {
            Name = name;
            Ranges = new RangeCollection();
            NonVolatileMemory = true;
            ByteToSkip = 0xFF;
        }
    }

    [Serializable]
    public class MapCollection : List<Map>, ICloneable
    {
        /// <summary>
        /// The first map whose name matches exactly, or null.
        /// </summary>
        public Map FindByName(string name)
        {
            return Find(m => m.Name == name);
        }

        /// <summary>
        /// A deep copy: editing the copy leaves these maps unchanged.
        /// </summary>
        public object Clone()
        {
            MapCollection c = new MapCollection();
            foreach (Map m in this)
            {
                Map n = new Map(m.Name) { NonVolatileMemory = m.NonVolatileMemory, SkipEmptyBlocks = m.SkipEmptyBlocks, SkipByte = m.SkipByte, ByteToSkip = m.ByteToSkip };
                foreach (Range r in m.Ranges)
                    n.Ranges.Add(new Range(r.StartAddress, r.StopAddress));
                c.Add(n);
            }
            return c;
        }
    }
}
