using System;
using CommonLib.Memory;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Linq;

// uint8  Unsigned byte.
// uint16 16-bit unsigned integer.
// uint32 32-bit unsigned integer.

namespace CommonLib
{
    public partial class FileFormat
    {
        protected const int    _k_size = 1048576;

        protected uint _start_address;
        public    uint  StartAddress { get { return (_start_address); } set { _start_address = value; } }

        protected uint _stop_address;
        public    uint  StopAddress { get { return (_stop_address); } set { _stop_address = value; } }

        public    uint  Size { get { return (_stop_address - _start_address + 1); } }

        //************************************************************
        //  To store memory blocks/groups of original binary data;
        //  can be contiguous (onecontiguous) or non-contiguous block
        //  (like in the .mcs files).
        //************************************************************
        protected BlockCollection _blocks = new BlockCollection();

        // Byte-array: It's a buffer (stream) or block of bytes.
        protected byte[]       _b = new byte[0];

        // Destination buffer to return/save processed data.
        protected byte[]     _b_out = new byte[0];


        #region - INITIALIZE -

        //********************************************************
        // Constructor 
        //
        public FileFormat(byte[] b)
        {
            _b = b;
        }

        //********************************************************
        // Constructor 
        //
        public FileFormat(string file_name)
        {
            try
            {
                _b = File.ReadAllBytes(file_name);
            }
            catch
            {
                throw new ArgumentException("Cannot read file");
            }
        }

        #endregion - INITIALIZE -


        #region - PUBLIC -

        // Get the memory segments to which each block of binary data 
        // belongs (from .mcs, srecord files, etc. formats).
        //
        public BlockCollection MemoryBlocks()
        {
            return (_blocks);
        }

        /// <summary>
        /// Get whole length binary data according with address data in original format
        /// </summary>
        public byte[] BinaryData()
        {
            return (_b_out);
        }

        /// <summary>
        /// Get data in range specified
        /// </summary>
        public byte[] BinaryData(uint start_address,uint stop_address, byte fill)
        {
            if (stop_address < start_address)
                throw new ArgumentException("End address less than start");

            int array_size = (int)(stop_address - start_address)  + 1;
            byte[] out_b;

            if (stop_address > _stop_address)
            {
                // More than available, create fill array
                out_b = new byte[array_size];
                _reset_buffer(ref out_b, (uint)array_size, fill);

                if (start_address < _stop_address)
                    Array.Copy(_b_out, start_address, out_b, 0, (_stop_address - start_address) + 1);
             
            }
            else
            {
                out_b = new byte[array_size];
                Array.Copy(_b_out, start_address, out_b, 0, array_size);
            }

            return (out_b);
        }


        /// <summary>
        /// Gets a string representation of the binary data in text vieWidth
        /// </summary>
        public string BinaryText(byte fill, int bytes_per_line)
        {
            return (BinaryText(StartAddress, StopAddress, fill, bytes_per_line));
        }

        /// <summary>
        /// Gets a string representation of the binary data in text vieWidth
        /// </summary>
        public string BinaryText(uint start_address, uint stop_address, byte fill,int bytes_per_line)
        {
            byte[] data = BinaryData(0, stop_address, fill);
            return (BinaryText(ref data, start_address, stop_address, bytes_per_line));
        }

        /// <summary>
        /// Gets a string representation of the binary data in text vieWidth
        /// </summary>
        public static string BinaryText(ref byte[] bytes, uint start_address, uint stop_address, int bytes_per_line)
        {
            StringBuilder sb    = new StringBuilder();
            int     i           = (int)start_address;
            int     pcol        = 0;
            List<byte> printableChars = new List<byte>();

            while (i <= stop_address)
            {
                if (pcol == 0)
                {
                    sb.Append(i.ToString("000000") + " ");
                }

                sb.Append(bytes[i].ToString("X").PadLeft(2, '0') + " ");

                printableChars.Add(bytes[i]);
                                
                i++;
                ++pcol;

                // completed a line?
                if (i % bytes_per_line == 0)
                {
                    // print the printable column
                    string sPrintableChars = CharsToString(printableChars);
                    sb.AppendLine(sPrintableChars);
                    printableChars.Clear();

                    //start the next line
                    pcol = 0;
                }
            }

            // print the rest of the line
            if (i % bytes_per_line != 0)
            {
                while (i % bytes_per_line != 0)
                {
                    printableChars.Add(0);
                    sb.Append("   ");
                    i++;
                }
                string sPrintableChars = CharsToString(printableChars);
                sb.AppendLine(sPrintableChars);
            }
            return sb.ToString();
        }

        public static string CharsToString(List<byte> chars)
        {
            string sPrintableChars = " ";
            foreach (byte b in chars)
            {
                if (
                    ((b >= 25 && b <= 125) ||       //reg letters (48-57 are numbers)
                     (b >= 126 && b <= 127) ||
                     (b >= 128 && b <= 129)))
                {
                     sPrintableChars += Convert.ToChar(b).ToString();       //change them only if printable.
                } 
                else sPrintableChars += ".";
            }
            return sPrintableChars;
        }

        /// <summary>
        /// Save current data to file
        /// </summary>
        public void Save(string file_name)
        {
            byte[] b = BinaryData();
            File.WriteAllBytes(file_name, b);
        }

        /// <summary>
        /// Save data in address range. All other bytes on memory if out of range data, 
        /// will be written with the fill parameter
        /// </summary>
        public void Save(string file_name, uint start_address, uint stop_address, byte fill)
        {
            byte[] b = BinaryData(start_address, stop_address, fill);
            File.WriteAllBytes(file_name, b);
        }

        #endregion - PUBLIC -

        #region - PROTECTED -

        protected static void _reset_buffer(ref byte[] b, uint len, byte fill)
        {
            for (uint i = 0; i < len; ++i)
                b[i] = fill;
        }

        // Resize buffer to the lower 128 boundary bigger or equal to 
        // passed size
        // 
        protected static void _resize_buffer(ref byte[] b, uint new_size, byte fill)
        {
            int size = b.Length;
            // Resize to next 
            int t_size = ((int)(new_size / (128)) * 128) + 128;

            System.Array.Resize(ref b, t_size);

            int i = 0;
            if (size == 0)
                _set_bytes(ref b, b.Length, fill);

            for (i = size; i < b.Length; i++) 
                b[i] = fill;
        }

        #endregion - PROTECTED -

    }
}
