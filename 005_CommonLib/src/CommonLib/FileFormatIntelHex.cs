using System;
using CommonLib.Memory;

// uint8  Unsigned byte.
// uint16 16-bit unsigned integer.
// uint32 32-bit unsigned integer.

//
// Read Intel Hex files (.hex, .mcs)
//
namespace CommonLib
{
    public class FileFormatIntelHex : FileFormat
    {
        // :LLAAAATT[DD...]CC
        // :04000000DEADBEEFC4
        // :02000002000200F8
        // :080000007F3744718BF03FE07F
        // :00000001FF

        // LL = Byte count
        // AAAA = 16-bit addres
        // TT = Type
        // CC = Crc

        // Extended Segment Address Record
        // :02 0000 02 1000 EC
        // The address specified in an ESA, or :020000021000EC is 10000. Multiply the extended segment address value by 0x10 and add to the addresses in :10 records.

        // Linear Segment Address Record
        // :02 0000 04 800 7A
        //The address specified in a :02 record, for example :0200000480007A is 80000000. Ignore the lower four digits, this becomes the upper four bytes for the addresses in the succeeding :10 records, or the extended linear address becomes :10246200.

        private static uint _iExtendedSegmentAddress;
        private static uint _iExtendedlinearAddress;
        private static byte _bLinear;
        private static byte _bSegmented;

        #region - INITIALIZERS -

        public FileFormatIntelHex(byte[] b)
            : base(b)
        {
            _parse_intel_hex(0x00);
        }

        public FileFormatIntelHex(byte[] b, byte fill)
            : base(b)
        {
            _parse_intel_hex(fill);
        }

        public FileFormatIntelHex(string file_name)
            : base(file_name)
        {
            _parse_intel_hex(0x00); 
        }

        public FileFormatIntelHex(string file_name, byte fill)
            : base(file_name)
        {
            _parse_intel_hex(fill); 
        }

        #endregion - INITIALIZERS -

        private void _parse_intel_hex(byte fill)
        {
            int error = 0;
            _iExtendedSegmentAddress = 0x0000;
            _iExtendedlinearAddress = 0x0000;

            _bLinear = (byte)0;
            _bSegmented = (byte)0;

            try
            {
                error = _hex2bin(_b, fill, ref _b_out, ref _start_address, ref _stop_address, _blocks);
            }
            catch
            {
                throw new ArgumentException("Parse error");
            }

            if (error != 0)
                throw new FormatException("Error at line " + error.ToString());
            
            StartAddress = _start_address;
            StopAddress = _stop_address;
        }

        private static int _hex2bin(byte[] hex, byte b, ref byte[] bin, ref uint start_addr, ref uint stop_addr, BlockCollection blocks)
        {
            uint line_idx = 0;
            uint hex_idx = 0;
            // this buffer stores the last line read from the hex file
            byte[] ihc_line = new byte[256];

            //          : + 04 + _4bytes_ + 00 + _dddddddd_ + cc /r/n
            // EJ: 00h, 01h, 02h, 03h, 04h, 05h, 06h, 07h, 08h, 09h, 0Ah, 0Bh, 0Ch, 0Dh, 0Eh, 0Fh
            // --------------------------
            // :01005F0000A1 
            // --------------------------            
            // :10005000000F1F4E501F82002314EC7100331EF72F
            // --------------------------

            stop_addr = 0;
            start_addr = 0xFFFFFFFF;

            while (hex_idx < hex.Length)
            {
                ihc_line[line_idx] = hex[hex_idx++];

                const byte _k_lineEndByte = 10; // '\n'
                if (ihc_line[line_idx] != _k_lineEndByte)
                {
                    line_idx++;
                    continue;                                                   // read more bytes from the hex file
                }

                if (ihc_line[0] != 0x3a) // ':'
                {
                    _reset_buffer(ref ihc_line, (uint)ihc_line.Length, 0x00);
                    line_idx = 0;
                    continue;                                                   // read more bytes from the hex file
                }

                // Decode line
                int error = _process_ihc_line(ihc_line, b, ref bin, ref start_addr, ref stop_addr, blocks);
                if (error != 0)
                    return (error);

                _reset_buffer(ref ihc_line, (uint)ihc_line.Length, 0x00);
                line_idx = 0;
            }

            return (0);                                                         // return successfully
        }

        //  ":"    10    0000    00    = Description
        //  3A     0A    0000    00    = HEX VALUES 
        //  31     31    3031    30    = ascii
        //
        private static int _process_ihc_line(byte[] line, byte fill, ref byte[] bin, ref uint start_addr, ref uint stop_addr, BlockCollection blocks)
        {
            byte tipo = line[0];
            if (tipo != 0x3a) // ':'
                return (-1);

            // Get byte count
            byte bCount = FileFormatUtils.GetByteFrom2HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.ByteCountIdx);

            // Check sum
            bool caseChecksumOK = FileFormatUtils.IntelHexChecksum(line, bCount);
            if (caseChecksumOK == false)
            {
                return (-1);
            }

            // Get record addr
            UInt32 record_addr = FileFormatUtils.GetUInt16From4HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.AddressIdx);

            // Get frame type
            byte frameType = FileFormatUtils.GetByteFrom2HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TypeIdx);

            UInt32 memory_address;

            switch (frameType)
            {
                //
                // Data
                //
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_DATA:

                    for (UInt32 u = 0; u < bCount; ++u)
                    {
                        byte data = FileFormatUtils.GetByteFrom2HexASCII(line, (ushort)((int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx + (int)u * 2));

                        memory_address = record_addr + u;

                        if (_bLinear == (byte)1)
                            memory_address += _iExtendedlinearAddress;

                        if (_bSegmented == (byte)1)
                            memory_address += _iExtendedSegmentAddress;

                        if (start_addr > memory_address)
                            start_addr = memory_address;

                        if (stop_addr < memory_address)
                            stop_addr = memory_address;

                        // buffer size check
                        if (bin.Length < stop_addr + 1)
                            _resize_buffer(ref bin, stop_addr + 1, fill);
                        
                        bin[memory_address] = data;

                        // Contiguous data goes into one block; a jump in address starts the next.
                        Block last = blocks.Count > 0 ? blocks[blocks.Count - 1] : null;
                        if (last != null && last.Range.StopAddress + 1 == memory_address)
                            last.Range.StopAddress = memory_address;
                        else
                            blocks.Add(last = new Block(memory_address, memory_address));
                        last.Data.Add(data);
                    }
                    break;

                //
                //End Of file
                //
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_EOF:
                     if ((bCount != 0x00) || (record_addr != 0x0000))
                        return (-1);
                break;

                //
                // Extended Segment Address 
                //  
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_EXT_SEG_ADDR:

                    if ((bCount != (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.EXT_SEG_ADDR_BYTE_COUNT) ||
                        (record_addr != 0x0000))
                        return (-1);

                    _bSegmented = (byte)1;
                    _iExtendedSegmentAddress = 0x0000;

                    UInt32 var = FileFormatUtils.GetUInt16From4HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx);
                    var = (UInt32)(var << 4);

                    _iExtendedSegmentAddress = var;
                    break;
                  
                //
                // Start Segment Address
                //
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_START_SEG_ADDR:
                    if ((bCount != (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.START_SEG_ORG_BYTE_COUNT) ||
                        (record_addr != 0x0000))
                        return (-1);

                    FileFormatUtils.GetUInt16From4HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx);
                    FileFormatUtils.GetUInt16From4HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx + 4);
                break;

                //
                //Extended Linear address
                //
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_EXT_LIN_ADDR:

                    if ((bCount != (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.EXT_LIN_ADDR_BYTE_COUNT) ||
                        (record_addr != 0x0000))
                        return (-1);

                    _bLinear = (byte)1;
                    _iExtendedlinearAddress = 0x00000000;

                    UInt32 var3 = FileFormatUtils.GetUInt16From4HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx);
                    _iExtendedlinearAddress = (var3 << 16);
                break;

                //
                // start linear user/microntroller defined address
                //
                case (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.TYPE_START_LIN_ADDR:
                      
                    if ((bCount != (byte)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.START_LIN_ADDR_BYTE_COUNT) ||
                        (record_addr != 0x0000))
                    {
                        return (-1);
                    }

                    // read start linear address bytes
                    FileFormatUtils.GetUInt32From8HexASCII(line, (int)FileFormatIntelHEX_Constants.INTEL_HEX_RECORD.DataIdx);
                    break;

                default:
                    return (-1);

            }

            return (0);
        }

    }
}
