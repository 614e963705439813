/*
 * Wraps an IF_DATA block named by its first parameter and, for the CANAPE_EXT kind, parses the
 * remaining raw tokens into typed sub-records. Setup_Objects must be called before Get_CANAPE_EXT,
 * which otherwise returns null, and any other name leaves it null as well. The CANAPE_EXT parser
 * walks the token list once. When it meets a keyword, it hands the list and the next index to that
 * record's constructor, which reads a fixed count of tokens, and the parser then jumps past them.
 */
using System.Collections.Generic;

namespace ASAP2Lib.Sections
{
    public class T_IF_DATA : SectionBase
    {

        public enum Fields
        {
            F_Name
        }

        public T_IF_DATA(KeyWords.Value v, List<string> items)
            : base(v, items)
        {
            ProcessParams<Fields>();
        }

        public string P_Name { get { return Params[(int)Fields.F_Name]; } }

        public const string NAME__CANAPE_EXT = "CANAPE_EXT";
        public const string NAME__CANAPE_MODULE = "CANAPE_MODULE";
        public const string NAME__XCP = "XCP";
        public const string NAME__CANAPE_GROUP = "CANAPE_GROUP";

        /// <summary>
        /// Stays null unless Setup_Objects saw the CANAPE_EXT name.
        /// </summary>
        CANAPE_EXT canape_ext;

        public void Setup_Objects()
        {
            switch (P_Name)
            {
                case NAME__CANAPE_EXT:
                    canape_ext = new CANAPE_EXT(_unprocessed_items);
                    break;
            }
        }

        public CANAPE_EXT Get_CANAPE_EXT() { return canape_ext; }

        public class CANAPE_EXT
        {
            public string version_number;

            LINK_MAP link_map;
            DISPLAY display;
            VIRTUAL_CONVERSION virtual_conversion;

            public LINK_MAP Get_LINK_MAP() { return link_map; }
            public DISPLAY Get_DISPLAY() { return display; }
            public VIRTUAL_CONVERSION Get_VIRTUAL_CONVERSION() { return virtual_conversion; }
            /// <summary>
            /// items[0] is always taken as the version number, so an empty list throws. Tokens that
            /// are not keywords are stepped over one at a time, and a repeated keyword replaces the
            /// earlier record.
            /// </summary>
            public CANAPE_EXT(List<string> items)
            {
                version_number = items[0];

                for (int i = 1; i < items.Count; i++)
                {
                    switch (items[i])
                    {
                        case LINK_MAP.NAME:
                            link_map = new LINK_MAP(items, i + 1);
                            // Skipping NUM lets the loop's own increment land on the token after
                            // the record. For example, with [v, LINK_MAP, eight values, DISPLAY,
                            // c, lo, hi], LINK_MAP at i=1 reads indexes 2 to 9 and i becomes 9.
                            // The loop then reaches index 10, DISPLAY, which reads 11 to 13.
                            i = i + LINK_MAP.NUM;
                            break;
                        case DISPLAY.NAME:
                            display = new DISPLAY(items, i + 1);
                            i = i + DISPLAY.NUM;
                            break;
                        case VIRTUAL_CONVERSION.NAME:
                            virtual_conversion = new VIRTUAL_CONVERSION(items, i + 1);
                            i = i + VIRTUAL_CONVERSION.NUM;
                            break;
                    }
                }
            }

            public class LINK_MAP
            {
                public const string NAME = "LINK_MAP";
                /// <summary>
                /// NUM must equal the number of tokens the constructor reads; too few tokens after
                /// the keyword makes the list indexing throw.
                /// </summary>
                public const short NUM = 8;

                /// <summary>
                /// Every field keeps the raw token text; no number or address is parsed here.
                /// </summary>
                public string segment_name;
                public string base_address;
                public string address_extension;
                public string flag;
                public string offset;
                public string public_set;
                public string enum_datatyp;
                public string bit_offset;

                public LINK_MAP( List<string> items, int pos)
                {
                    segment_name = items[pos];
                    base_address = items[1 + pos];
                    address_extension = items[2 + pos];
                    flag = items[3 + pos];
                    offset = items[4 + pos];
                    public_set = items[5 + pos];
                    enum_datatyp = items[6 + pos];
                    bit_offset = items[7 + pos];
                }
            }

            public class DISPLAY
            {
                public const string NAME = "DISPLAY";
                public const short NUM = 3;

                public string display_color;
                public string min_display_value;
                public string max_display_value;

                public DISPLAY(List<string> items, int pos)
                {
                    display_color = items[pos];
                    min_display_value = items[1 + pos];
                    max_display_value = items[2 + pos];
                }
            }

            public class VIRTUAL_CONVERSION
            {
                public const string NAME = "VIRTUAL_CONVERSION";
                public const short NUM = 1;

                public string conv_formula_name;

                public VIRTUAL_CONVERSION(List<string> items, int pos)
                {
                    conv_formula_name = items[pos];
                }
            }
        }
    }
}
