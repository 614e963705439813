using System;
using System.Collections.Generic;

namespace M48Lib.Forms.DDF
{
    public static class Market
    {
        /// <summary>
        /// Codes 0 and 1 and the four HD customisation constants all count as one high-definition
        /// family.
        /// </summary>
        public static Boolean IsHighDefinition(byte customization)
        {
            switch (customization)
            {
                case 0:
                case 1:
                case GlobalResources.CUST_ALFAHD:
                case GlobalResources.CUST_GIULIAHD:
                case GlobalResources.CUST_STELVIOHD:
                case GlobalResources.CUST_MULTIAHD:
                    return true;
                default:
                    return false;
            }
        }
        public static Boolean IsAUTO(byte customization)
        {
            return (customization == 2);
        }
        public static Boolean IsLcv(byte customization)
        {
            return (customization == 3);
        }

        /// <summary>
        /// Two codes are compatible only if both fall into the same family; a first code in no
        /// family is never compatible.
        /// </summary>
        public static Boolean CheckCompatibility(byte c0, byte c1)
        {
            if (IsHighDefinition(c0))
                return IsHighDefinition(c1);
            if (IsAUTO(c0))
                return IsAUTO(c1);
            if (IsLcv(c0))
                return IsLcv(c1);
            return false;
        }

        /// <summary>
        /// returns true if auth
        /// </summary>
        public static Boolean IsAuth(List<String> markets, byte customization)
        {
            // Any market list that contains Europe authorises every customisation, including
            // unknown codes.
            int search = markets.IndexOf(GlobalResources.EUROPE);
            if (search >= 0)
                return true;
            // Otherwise each family needs its own market: high definition needs USA, 2 needs Japan
            // and 3 needs Brazil; any other code is refused.
            switch (customization)
            {
                case 0:
                case 1:
                    {
                        return markets.IndexOf(GlobalResources.USA) >= 0 ? true : false;
                    }
                case 2:
                    {
                        return (markets.IndexOf(GlobalResources.JAPAN) >= 0 ? true : false);
                    }
                case 3:
                    {
                        return (markets.IndexOf(GlobalResources.BRASIL) >= 0 ? true : false);
                    }
                case GlobalResources.CUST_ALFAHD:
                case GlobalResources.CUST_GIULIAHD:
                case GlobalResources.CUST_STELVIOHD:
                case GlobalResources.CUST_MULTIAHD:
                    {
                        return markets.IndexOf(GlobalResources.USA) >= 0 ? true : false;
                    }
            }
            return false;
        }
        /// <summary>
        /// Only 1, 2 and 3 have names; code 0, the HD constants and unknown codes all give an empty
        /// string.
        /// </summary>
        public static String Name(byte customization)
        {
            switch (customization)
            {
                case 1:
                    return GlobalResources.USA;
                case 2:
                    return GlobalResources.JAPAN;
                case 3:
                    return GlobalResources.BRASIL;
            }
            return "";
        }
    }
}
