/*
 * Holds a single address parameter and parses it to an unsigned 32-bit value on each read,
 * accepting either hex or decimal text.
 */
using System;
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_ECU_ADDRESS : SectionBase
    {
        public enum Fields : int
        {
            F_Address = 0,
        }

        public T_ECU_ADDRESS(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public UInt32 P_Address
        {
            get
            {
                string address = Params[(int)Fields.F_Address];
                {
                    // After upper-casing, text starting with Common.HEX_PREFIX has its first two
                    // characters dropped and the rest read as base 16, so remaining digits "1F"
                    // give 31; anything else is read as decimal. Values above UInt32.MaxValue
                    // throw OverflowException.
                    if (address.ToUpper().StartsWith(Common.HEX_PREFIX))
                    {
                        address = address.Remove(0, 2); // Remove "0x"
                        return Convert.ToUInt32(address, 16);
                    }
                    return Convert.ToUInt32(address);
                }
            }
        }
    }
}
