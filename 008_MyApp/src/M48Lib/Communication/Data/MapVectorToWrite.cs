/*
 * Describes one block of bytes to write to a map or vector in memory. It holds the target's name,
 * number of points, element size, start address and the index of the element the write starts at.
 * The static factories build an item from an ASAP2 vector or ASCII characteristic, either from raw
 * bytes or by converting physical value strings. The item is stamped with its creation time.
 * Equality and ordering let collections find and merge duplicate writes.
 */
using System;
using System.Collections.Generic;

using ASAP2Lib;
using ASAP2Lib.Sections;

namespace M48Lib.Communication.Data
{
    [Serializable()]
    public class MapVectorToWrite : IComparable<Data.MapVectorToWrite>, IEquatable<Data.MapVectorToWrite>
    {
        /// <summary>
        /// Uses the given bytes as they are; the two-argument constructor leaves SourceIndex at 0,
        /// so the write starts at StartAddress.
        /// </summary>
        public static MapVectorToWrite BuildWriteItem(M_VECTOR v, byte[] b)
        {
            return new MapVectorToWrite(v.Name, (int)(v.NumPoints), (int)(v.DataType.Get_Size()),
                (long)v.StartAddress, b);
        }

        /// <summary>
        /// Name, size and address come from the characteristic's cell part C, and the bytes are
        /// whatever C.GetAsciiBytes makes of the phys string.
        /// </summary>
        public static MapVectorToWrite BuildWriteItem(T_CHARACTERISTIC.C_ASCII a, string phys)
        {
            M_CELLS c = a.C;
            byte[] b = c.GetAsciiBytes(phys);
            return new MapVectorToWrite(c.Name, (int)(c.NumPoints), (int)(c.DataType.Get_Size()),
                (long)c.StartAddress, b);
        }

        public MapVectorToWrite() { }

        /// <summary>
        /// SourceIndex is 0 and Time is the moment of construction; the array is assigned by
        /// reference, so later changes by the caller show up in the item.
        /// </summary>
        public MapVectorToWrite(string name, int num_points, int data_type_size, long start_address,
            byte[] byte_array)
        {
            Name = name;
            NumPoints = num_points;
            DataTypeSize = data_type_size;
            StartAddress = start_address;
            SourceIndex = 0;
            Time = DateTime.Now;
            ByteArray = byte_array;
        }

        public MapVectorToWrite(string name, int num_points, int data_type_size, long start_address,
            byte[] byte_array, int source_index)
        {
            Name = name;
            NumPoints = num_points;
            DataTypeSize = data_type_size;
            StartAddress = start_address;
            SourceIndex = source_index;
            Time = DateTime.Now;
            ByteArray = byte_array;
        }

        public string Name { get; set; }

        public int NumPoints { get; set; }

        public int DataTypeSize { get; set; }

        public long StartAddress {get; set;}

        public int SourceIndex { get; set; }

        public byte[] ByteArray { get; set; }

        public DateTime Time { get; set; }

        /// <summary>
        /// Offsets the start address by whole elements; for example StartAddress 0x1000,
        /// SourceIndex 3 and DataTypeSize 2 give 0x1000 + 3 * 2 = 0x1006.
        /// </summary>
        public int GetWriteAddress()
        {
            return (int)(StartAddress + SourceIndex * DataTypeSize);
        }

        /// <summary>
        /// Copies b into a new array, so the caller can reuse or change b afterwards without
        /// altering this item.
        /// </summary>
        public void UpdateByteArray(byte[] b)
        {
            ByteArray = new byte[b.Length];
            b.CopyTo(ByteArray, 0);
        }

        /// <summary>
        /// Orders by Name, then StartAddress, then SourceIndex, and finally by byte array length
        /// only; the byte contents are never compared here.
        /// </summary>
        public int CompareTo(MapVectorToWrite other)
        {
            if (Name != other.Name)
            {
                return Name.CompareTo(other.Name);
            }
            else
            {
                if (this.StartAddress != other.StartAddress)
                {
                    return this.StartAddress.CompareTo(other.StartAddress);
                }
                else
                {
                    if (this.SourceIndex != other.SourceIndex)
                    {
                        return this.SourceIndex.CompareTo(other.SourceIndex);
                    }
                    else
                    {
                        return this.ByteArray.Length.CompareTo(other.ByteArray.Length);
                    }
                }
            }
        }

        /// <summary>
        /// Two items are equal when Name, StartAddress and SourceIndex match and the byte arrays
        /// match byte for byte; NumPoints, DataTypeSize and Time are not checked.
        /// </summary>
        public bool Equals(MapVectorToWrite other)
        {
            if (Name != other.Name)
            {
                return false;
            }
            else
            {
                if (this.StartAddress != other.StartAddress)
                {
                    return false;
                }
                else
                {
                    if (this.SourceIndex != other.SourceIndex)
                    {
                        return false;
                    }
                    else
                    {
                        // Two null arrays count as equal, and a null array never equals a non-null
                        // one.
                        if (this.ByteArray == null)
                        {
                            return other.ByteArray == null;
                        }
                        else if (other.ByteArray == null)
                        {
                            return this.ByteArray == null;
                        }
                        else
                        {
                            if (!(this.ByteArray.Length.Equals(other.ByteArray.Length)))
                                return false;
                            
                            // Stops at the first differing byte, so the arrays are equal only when
                            // i reaches the full length.
                            int i = 0;
                            while ((i < this.ByteArray.Length) && (this.ByteArray[i] == other.ByteArray[i]))
                            {
                                i += 1;
                            }

                            return (i >= this.ByteArray.Length);
                        } // else
                    } // else
                } // else
            } // else
        } // method

        /// <summary>
        /// Turns the phys strings into bytes with PhysValuesToByteArray; source_index picks the
        /// element that GetWriteAddress offsets to.
        /// </summary>
        public static MapVectorToWrite BuildItem(M_VECTOR v, string[] phys, int source_index)
        {
            return new MapVectorToWrite(v.Name, (int)(v.NumPoints), (int)(v.DataType.Get_Size()),
                (long)v.StartAddress, v.PhysValuesToByteArray(phys), source_index
                );
        }
        public static MapVectorToWrite BuildItem(M_VECTOR v, string[] phys)
        {
            return new MapVectorToWrite(v.Name, (int)(v.NumPoints), (int)(v.DataType.Get_Size()),
                (long)v.StartAddress, v.PhysValuesToByteArray(phys)
                );
        }
        public static MapVectorToWrite BuildItem(M_VECTOR v, byte[] b)
        {
            return new MapVectorToWrite(v.Name, (int)(v.NumPoints), (int)(v.DataType.Get_Size()),
                (long)v.StartAddress, b
                );
        }
    }
}
