/*
 * Collects the measurements to read, keeps them unique by name and packs them into multi-address
 * read requests. ToMultiAddrs sorts the items by ECU address and groups them into telegrams. Each
 * telegram has a base address and a list of variables, each at a one-byte offset, with every
 * measurement taking whole 4-byte blocks. After a telegram's reply arrives,
 * MultiAddr.SetReceivedBytes splits the reply back into the bytes of each variable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;

using ASAP2Lib;
using ASAP2Lib.Sections;

using max_Comm;

namespace M48Lib.Communication.Data
{
    public class MeasurementToReadCollection : Collection<MeasurementToRead>
    {
        /// <summary>
        /// One 4-byte slot in a telegram; Section is null for the leading slots of a measurement
        /// that spans several blocks. ReceivedBytes stays null until SetReceivedBytes is called.
        /// </summary>
        public class MultiAddrVar : IMultiAddrVar
        {
            private T_MEASUREMENT m_section;
            private int m_offset;
            private byte[] m_received_bytes;

            public MultiAddrVar(T_MEASUREMENT p_section, int p_offset)
            {
                this.Section = p_section;
                this.Offset = p_offset;
            }

            public T_MEASUREMENT Section 
            { 
                get 
                {
                    return m_section;
                }
                set 
                {
                    m_section = value;
                }
            }
            public int Offset 
            {
                get
                {
                    return m_offset;
                }
                set
                {
                    m_offset = value;
                }
            }
            public byte[] ReceivedBytes
            {
                get
                {
                    return m_received_bytes;
                }
                private set
                {
                    m_received_bytes = value;
                }
            }

            public void SetReceivedBytes(byte[] b)
            {
                ReceivedBytes = new byte[b.Length];
                b.CopyTo(ReceivedBytes, 0);
            }
        }

        public class MultiAddrVarCollection : max_Comm.MultiAddrVarCollection
        {
            public MultiAddrVarCollection()
                : base()
            {
            }
        }

        public class MultiAddr : max_Comm.MultiAddr
        {
            public MultiAddr(long first_addr)
                : base(first_addr)
            {
            }

            public MultiAddr(long first_addr, MultiAddrVarCollection items)
                : base(first_addr, items)
            {
            }

            /// <summary>
            /// Walks Vars in order and takes Get_DataType_Size() bytes for each one that has a
            /// section. Null-section placeholders are skipped without moving the read position.
            /// Each cast assumes Vars holds only this file's MultiAddrVar.
            /// </summary>
            public void SetReceivedBytes(byte[] b)
            {
                List<byte> l = new List<byte>();

                int k = 0;
                int j = 0;
                while (j < Vars.Count)
                {
                    MultiAddrVar v = (MultiAddrVar)Vars[j];
                    T_MEASUREMENT m = v.Section;
                    if (m != null)
                    {
                        for (int i = 0; i < v.Section.Get_DataType_Size(); i += 1)
                        {
                            l.Add(b[k]);
                            k += 1;
                        }

                        // Each value starts on a 4-byte boundary; for example, a 2-byte value read
                        // at 4 leaves k at 6, which is padded to 8. A placeholder followed by an
                        // 8-byte value then reads that value from bytes 8 to 15.
                        if (k % 4 != 0)
                        {
                            k += 4 - (k % 4);
                        }

                        v.SetReceivedBytes(l.ToArray());
                        l.Clear();
                    }
                    j += 1;
                }
            }

            /// <summary>
            /// Removes the null-section placeholders and steps i forward only when nothing was
            /// removed, so no entry is skipped.
            /// </summary>
            public void RemoveEmptyVars()
            {
                int i = 0;
                while (i < Vars.Count)
                {
                    T_MEASUREMENT s = ((MultiAddrVar)Vars[i]).Section;
                    if (s == null)
                        Vars.RemoveAt(i);
                    else
                        i += 1;
                }
            }
        }


        public class  MultiAddrCollection : Collection<MultiAddr>
        {
            public MultiAddrCollection()
                : base()
            {

            }
        }

        /// <summary>
        /// Casting Items to List works because the parameterless Collection constructor wraps a
        /// List; Sort then uses MeasurementToRead.CompareTo, which orders by name.
        /// </summary>
        public void SortByName()
        {
            ((List<MeasurementToRead>)this.Items).Sort();
        }

        public void SortByAddress()
        {
            ((List<MeasurementToRead>)this.Items).Sort(delegate(MeasurementToRead a, MeasurementToRead b)
                { return a.Address.CompareTo(b.Address); } );
        }

        public int IndexOf(string name)
        {
            int i = 0;
            while (i < Count)
            {
                bool b = (Items[i].Name == name);
                if (b)
                    return i;
                else
                    i += 1;
            }

            return -1;
        }

        /// <summary>
        /// Null sections and names already present are ignored.
        /// </summary>
        public void Add(T_MEASUREMENT s)
        {
            if (s != null)
            {
                if (IndexOf(s.P_Name) == -1)
                    base.Add(new MeasurementToRead(s));
            }
        }

        /// <summary>
        /// Contains uses Equals, which matches by name only, so a second item with the same name is
        /// not added.
        /// </summary>
        public void Add(MeasurementToRead item)
        {
            if (item != null)
            {
                if (!this.Items.Contains(item))
                {
                    try
                    {
                        base.Add(item);
                    }
                    catch(Exception)
                    { }
                }
            }
        }

        public void AddRange(MeasurementToReadCollection c)
        {
            if (c != null)
            {
                int i = 0;
                while (i < c.Count)
                {
                    if (c.Items[i] != null)
                        this.Add(c.Items[i]);
                    i += 1;
                }
            }
        }

        /// <summary>
        /// Items must be sorted by address first so that offsets from the telegram's base address
        /// stay small. j counts 4-byte blocks and num_bytes_remaining counts bytes. A telegram
        /// closes when the next item exceeds either limit or its offset would go past 255.
        /// </summary>
        public MultiAddrCollection ToMultiAddrs(int data_buffer_size)
        {
            MultiAddrCollection r = new MultiAddrCollection();
            try
            {
                SortByAddress();

                // This is the block limit per telegram; for example, a buffer of 20 allows (20 -
                // 4) / 4 = 4 blocks.
                int num_bytes_per_telegram = (data_buffer_size - 4) / 4;

                int i = 0;
                while (i < Count)
                {
                    MultiAddr m = new MultiAddr(Items[i].Section.Get_ECU_ADDRESS__Address());
                    int num_bytes_remaining = data_buffer_size;

                    int j = 0;
                    bool full = false;

                    while ((i < Count) && (j < num_bytes_per_telegram) && !full)
                    {
                        byte num_bytes = Items[i].Section.Get_DataType_Size();
                        uint current_addr = Items[i].Section.Get_ECU_ADDRESS__Address();

                        // For example, a 2-byte value needs 1 block (4 bytes) and an 8-byte value
                        // needs 2 blocks (8 bytes).
                        int blocks_required = (int)Math.Ceiling(num_bytes / 4.0f);
                        int bytes_required = blocks_required * 4;

                        if ((j + blocks_required <= num_bytes_per_telegram) && ((num_bytes_remaining - bytes_required) >= 0))
                        {
                            int k = 0;
                            bool done = false;
                            while ((k < blocks_required) && !done)
                            {
                                // Only the last block carries the section, and earlier blocks are
                                // null placeholders. With buffer 20, A(0x100, 4 bytes), B(0x104, 2
                                // bytes) and C(0x108, 8 bytes) become offsets 0 (A), 4 (B), 8
                                // (null) and 12 (C), which uses all 4 blocks.
                                T_MEASUREMENT v = (k == (blocks_required - 1)) ? Items[i].Section : null;
                                int diff = (int)(current_addr - m.BaseAddr) + k * 4;
                                // Offsets must fit in one byte; a farther address closes the
                                // telegram. Any placeholders already added for this item stay in
                                // Vars.
                                if (diff <= byte.MaxValue)
                                {
                                    m.Vars.Add(new MultiAddrVar(v, diff));
                                    k += 1;
                                }
                                else
                                    done = true;
                            }
                            
                            // Only a measurement whose blocks were all placed counts toward the
                            // limits and moves i on; otherwise the same item starts the next
                            // telegram.
                            if (!done)
                            {
                                j += blocks_required;
                                num_bytes_remaining -= bytes_required;
                                i += 1;
                            }
                            else
                            {
                                full = true;
                            }
                        }
                        else
                        {
                            full = true;
                        }
                    }
                    // A measurement that fits no empty telegram is skipped, so no empty telegram
                    // is added. Any exception ends the loop and returns the telegrams built so far.
                    if (j == 0)
                    {
                        i += 1;
                        continue;
                    }
                    r.Add(m);
                } // while (i < Count)
            }
            catch(Exception)
            {

            }

            return r;
        } // method
    } // class
}
