/*
 * Holds a single parameter, the deposit mode, which P_Mode converts from text to an E_DepositType
 * value through E_DepositType.ToValue on every read.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_DEPOSIT : SectionBase
    {
        public enum Fields : int
        {
            F_Mode = 0,
        }

        public T_DEPOSIT(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }


        //----------------------------------------------
        //
        //  ACCESSORS
        //
        //----------------------------------------------
        public E_DepositType.Values P_Mode
        {
            get
            {
                return E_DepositType.ToValue(Params[(int)Fields.F_Mode]);
            }
        }

    }
}
