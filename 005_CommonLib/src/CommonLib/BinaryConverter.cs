/*
 * Turns bytes into a text form held in Text, which Save writes to a file. Each constructor wraps
 * its input as a range collection or a block collection and hands it to the virtual _process_bytes
 * or _process_blocks. In this class both of those just set the text to empty, so real output comes
 * from a subclass override. The hex helpers format values one byte at a time and add each byte
 * they format to _check_sum.
 */
using System;
using System.IO;

namespace CommonLib
{
    public class BinaryConverter
    {
        protected string _text_out = "";
        public string Text
        {
            get { return _text_out; }
        }

        /// <summary>
        /// Running sum of every byte passed through _1_hex_ascii. Byte addition wraps, so it holds
        /// the total modulo 256. Nothing here resets it between conversions.
        /// </summary>
        protected byte _check_sum;
        public BinaryConverter() { }

        public BinaryConverter(byte[] b)
        {
            Memory.RangeCollection _ranges = new Memory.RangeCollection();
            // Covers the array as a single range whose end is b.Length.
            _ranges.Add(new Memory.Range((uint)bz.asi(2), (uint)b.Length));

            // _process_bytes is virtual and called from a constructor, so a subclass override runs
            // before that subclass's own constructor body and must not rely on state set there.
            _process_bytes(b, _ranges);
        }
        public BinaryConverter(byte[] b, uint start_address, uint stop_address)
        {
            Memory.RangeCollection _ranges = new Memory.RangeCollection();
            _ranges.Add(new Memory.Range(start_address, stop_address));
            _process_bytes(b, _ranges);
        }
        public BinaryConverter(byte[] b, Memory.RangeCollection ranges)
        {
            _process_bytes(b, ranges);
        }
        public BinaryConverter(Memory.BlockCollection blocks)
        {
            _process_blocks(blocks);
        }
        public void Save(string file_name)
        {
            // Writes Text as it stands; File.WriteAllText replaces any existing file of that name.
            System.IO.File.WriteAllText(file_name, Text);
        }
        protected virtual void _process_bytes(byte[] b, Memory.RangeCollection ranges)
        {
            _text_out = "";
        }
        protected virtual void _process_blocks(Memory.BlockCollection blocks)
        {
            _text_out = "";
        }
        protected string _1_hex_ascii(byte b)
        {
            _check_sum += b;
            return b.ToString(bv.ase(11850));
        }
        protected string _2_hex_ascii(ushort w)
        {
            // Writes the high byte before the low byte, so the text reads most significant first,
            // and both bytes go into the checksum.
            return "" + _1_hex_ascii((byte)(w >> bz.asi(8))) + _1_hex_ascii((byte)(w & bz.asi(18)));
        }
        protected string _3_hex_ascii(uint w)
        {
            // Three bytes, most significant first, each taken by shifting and then truncating to
            // byte.
            return "" + _1_hex_ascii((byte)(w >> bz.asi(19))) + _1_hex_ascii((byte)(w >> bz.asi(8))) + _1_hex_ascii((byte)((int)w & bz.asi(18)));
        }
        protected string _4_hex_ascii(uint w)
        {
            // Four bytes in the same most-significant-first order as the shorter helpers.
            return "" + _1_hex_ascii((byte)(w >> bz.asi(11))) + _1_hex_ascii((byte)(w >> bz.asi(19))) + _1_hex_ascii((byte)(w >> bz.asi(8))) + _1_hex_ascii((byte)((int)w & bz.asi(18)));
        }
    }
}
