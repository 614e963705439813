/*
 * Models one ASAP2 CHARACTERISTIC section. The positional header parameters are read through typed
 * properties, and the optional keywords (FORMAT, BIT_MASK, NUMBER, MATRIX_DIM, PHYS_UNIT,
 * READ_ONLY) are fetched by GetParam lookups that return null when the keyword is absent.
 * InitComponents must run before the conversion helpers give real results: it stores the byte
 * order, resolves O_Deposit and O_Conversion from the module dictionaries, initializes the axes
 * and builds the one shape object that matches the type. Conversions run bytes to integer or float
 * to physical string and back. Each one picks a float, integer or 64-bit path from the record
 * layout's data type. Format string, unit and limits come first from the characteristic's own
 * keywords and then from the COMPU_METHOD. The nested C_ classes arrange the converted cells into
 * rows and columns of padded <td> text, one line per row.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace ASAP2Lib.Sections
{
    public class T_CHARACTERISTIC : SectionBase, ISectionPhys

    {   //    /begin CHARACTERISTIC	name longIdentifier type address deposit maxDiff conversion lowerLimit upperLimit  /end CHARACTERISTIC 
        //                            [ecuAddressExtension ] [format ] [byteOrder ] [bitMask ] [number] [num matrixDim ] [physUnit ] [readOnly ]

        //                           [ecuAddressExtension]
		//                           [format <formatString >] optional !!!!
		//                           [byteOrder {MSB_LAST | MSB_FIRST | LITTLE_ENDIAN | BIG_ENDIAN}] Default (absent) in order of declaration!!
		//                           [bitMask <mask>] optional
		//                           [number <number>]
		//                           [matrixDim ]
	    //                           [physUnit <unit>] optional
        //                           [readOnly ] optional
        //                           {axisDescr }

        public enum Fields
        {
            /// <summary>
            /// Each member's numeric value is the index into Params that the getters below use, so
            /// the order must follow the header layout: name at index 0, upper limit at index 8.
            /// </summary>
            F_Name,                 //Name
            F_LongIdentifier,       //LongIdentifier
            F_Type,                 //Type
            F_Address,              //Address
            F_Deposit,              //Deposit
            F_MaxDiff,              //MaxDiff
            F_Conversion,           //Conversion
            F_LowerLimit,           //Lowerlimit
            F_UpperLimit            //Upperlimit
        }

        // CHARCTERISTIC is (at least) either of types VALUE, VAL_BLK, CURVE, MAP or ASCII
        // All types have either or many of the following:
        // a RECORD_LAYOUT component (a Deposit) - either in AXIS_DESCR (for MAP and CURVE) or in CHARACTERISTIC (for VALUE, ASCII or VAL_BLK)
        // a COMPU_METHOD component (Conversion) - sometimes it is given as global COMPU_METHOD object and sometimes as inline(in place COMPU_METHOD declaration)
        public T_RECORD_LAYOUT O_Deposit; //the deposit for Z axis/Value/ASCII/Val_block 
        /// <summary>
        /// Stays null when the header names NO_COMPU_METHOD. Every conversion method below then
        /// takes its plain-number branch.
        /// </summary>
        public T_COMPU_METHOD O_Conversion; // the conversion - specified as reference to a global COMPU_METHOD; Some platforms dictate the use of ClassCompuMethod, which supports inline conversion. It replaces the ClassCompuMethod with an in-place COMPU_METHOD instance

        /// <summary>
        /// InitComponents sets only the one field among O_CURVE through O_ASCII that matches
        /// P_Type; the other four stay null.
        /// </summary>
        public C_CURVE O_CURVE;
        public C_MAP O_MAP;
        public C_VAL_BLK O_VAL_BLK;
        public C_VALUE O_VALUE;
        public C_ASCII O_ASCII;
        /// <summary>
        /// False until InitComponents stores the module's byte order. Every E_DataType built for
        /// byte conversion reads it.
        /// </summary>
        private bool m_LeastSignificantByteFirst;

        /// <summary>
        /// The base constructor receives the parsed items. After construction O_Deposit and
        /// O_Conversion are still null, so data-type and conversion calls made before
        /// InitComponents take their null branches, for example get_DataType returning the enum's
        /// default value.
        /// </summary>
        public T_CHARACTERISTIC(KeyWords.Value v, List<string> items) : base(v, items)
		{
            ProcessParams<Fields>();     
	    }
        public string P_Name { get { return Params[(int)Fields.F_Name]; } }

        public string P_LongIdentifier { get { return Params[(int)Fields.F_LongIdentifier]; } }

        /// <summary>
        /// Calculated from P_LongIdentifier with removed excess spaces and If P_LongIdentifier == P_Name  return ""
        /// </summary>
        public string Get_TextForHelpMessage() 
        {     
            // An identifier that is empty or all spaces yields "", as does one that equals the
            // name once both are trimmed, e.g. name "RPM" with long identifier " RPM ".
            if ( String.IsNullOrEmpty(this.P_LongIdentifier.Trim()) )
                return "";

            if ( this.P_Name.Trim() == this.P_LongIdentifier.Trim() )
                return "";
                
            return P_LongIdentifier.Trim(); 
        }

        /// <summary>
        /// The stored text is parsed again on every access. Each Is_Type_ property below therefore
        /// repeats the parse.
        /// </summary>
        public E_Type.Values   P_Type { get { return E_Type.ToValue( Params[ (int)Fields.F_Type ]) ;  } }
        
        /// <summary>
        /// An address with a "0x" prefix has the prefix dropped and the rest read as hex; any other
        /// address is read as decimal. For example "0x00401000" gives 4198400.
        /// </summary>
        public UInt32 P_Address
        {
            get
            {
                string s = Params[(int)Fields.F_Address];
                if (s.StartsWith(Common.HEX_PREFIX, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToUInt32(s.Remove(0, 2), 16);
                // No "0x" prefix means base 10: "4096" gives 4096. Letters or a value above
                // UInt32.MaxValue make Convert throw instead of returning.
                return Convert.ToUInt32(s, 10);
            }
        }

        public string P_Deposit { get { return Params[(int)Fields.F_Deposit]; } }

        public double P_MaxDiff 
        {
            get
            {
                // Invariant culture fixes the decimal separator as a dot, so "0.5" parses the same
                // on any machine culture.
                return double.Parse(Params[ (int)Fields.F_MaxDiff ] , NumberFormatInfo.InvariantInfo );
            }
        }
        public string P_Conversion{ get { return Params[(int)Fields.F_Conversion]; } }
        public double P_LowerLimit 
        { 
            get 
            {
                //LowerLimit is a floating value
                double ll = double.Parse(Params[ (int)Fields.F_LowerLimit ] , NumberFormatInfo.InvariantInfo ) ;
                // Values below the library-wide floor ASAP2Data.P_LowerLimit_MIN are raised to it;
                // anything at or above it passes unchanged.
                ll = ll < ASAP2Data.P_LowerLimit_MIN ? ASAP2Data.P_LowerLimit_MIN : ll;
                return ll;
            } 
        }

        public double P_UpperLimit 
        { 
            get
            {  

                //UpperLimit is a floating value
                double ul = double.Parse(Params[ (int)Fields.F_UpperLimit ] , NumberFormatInfo.InvariantInfo );
                // Mirrors the lower limit: values above ASAP2Data.P_UpperLimit_MAX are cut to it.
                ul = ul > ASAP2Data.P_UpperLimit_MAX ? ASAP2Data.P_UpperLimit_MAX : ul;
                return ul; 
            } 
        }
        
        public bool Is_Type_VAL_BLK    { get { return this.P_Type == E_Type.Values.T_VAL_BLK;}}
        public bool Is_Type_CURVE      { get { return this.P_Type == E_Type.Values.T_CURVE;} }
        public bool Is_Type_MAP        { get { return this.P_Type == E_Type.Values.T_MAP;}}
        public bool Is_Type_VALUE      { get { return this.P_Type == E_Type.Values.T_VALUE;} }
        public bool Is_Type_ASCII      { get { return this.P_Type == E_Type.Values.T_ASCII;}}

        /// <summary>
        /// These typed lookups return null for an absent keyword, which the Has_, Get_ and Is_
        /// helpers below test.
        /// </summary>
        public T_MATRIX_DIM GetParam_MATRIX_DIM()               { return GetParam<T_MATRIX_DIM>();}
        public T_NUMBER GetParam_NUMBER()                       { return GetParam<T_NUMBER>();}
        public T_PHYS_UNIT GetParam_PHYS_UNIT()                 { return GetParam<T_PHYS_UNIT>();}
        public T_ECU_ADDRESS_EXTENSION GetParam_ECU_ADDRESS_EXTENSION() { return GetParam<T_ECU_ADDRESS_EXTENSION>(); }
        public T_FORMAT GetParam_FORMAT()                       { return GetParam<T_FORMAT>(); }
        public T_BIT_MASK GetParam_BIT_MASK()                   { return GetParam<T_BIT_MASK>(); }
        public T_READ_ONLY GetParam_READ_ONLY()                 { return GetParam<T_READ_ONLY>(); }

        /// <summary>
        //  Returns Empty string if T_FORMAT is abcent.
        /// </summary>
        private string Get_FormatString_From_T_FORMAT()
        {
             // The FORMAT keyword is checked first. Get_FormatString falls back to the
             // COMPU_METHOD only when this returns "".
             T_FORMAT f = GetParam_FORMAT();
             if (f == null) 
                 return "";

             return f.P_FormatString;
        }

        /// <summary>
        //  Returns Empty string if e_type is abcent.
        /// </summary>
        private string Get_FormatString_From_E_TYPE()
        {
            // A null conversion (NO_COMPU_METHOD or InitComponents not yet run) counts as no
            // format.
            if (this.O_Conversion == null) 
                return ""; //non existing format info

            return this.O_Conversion.P_Format;
        }
 
        /// <summary>
        /// The list keeps declaration order. C_CURVE reads entry 0, and C_MAP reads entry 0 as its
        /// Y axis and entry 1 as its X axis.
        /// </summary>
        public List<T_AXIS_DESCR> GetList_AXIS_DESCR() { return GetList<T_AXIS_DESCR>(); }

        #region ISectionPhys Members
        public string Get_Name() { return P_Name; }
        public UInt32 Get_Address() { return P_Address ;}
        public E_DataType.Values Get_DataType()
        {
            return get_DataType();
        }

        private E_DataType.Values get_DataType()
        {
            // Returns the enum's default value rather than throwing, so the conversion switches
            // below fall through to the integer path.
            if (this.O_Deposit == null) //?? this does not happen; There is always a standard ir a modified variant of the T_RECORD_LAYOUT
                return default(E_DataType.Values);

            return this.O_Deposit.Get_DataType();
        }

        public string Get_RECORD_LAYOUT__DataType_String()
        {
            return E_DataType.ToString(this.get_DataType());
        }

        public byte Get_RECORD_LAYOUT__DataType_Size()
        {
            // A size of 0 here makes the hex helpers ask for zero padding digits.
            if (this.O_Deposit == null) //?? this does not happen; There is always a standard ir a modified variant ofthe T_RECORD_LAYOUT
                return 0;

            return this.O_Deposit.Get_DataType_Size();
        }

        public bool LeastSignificantByteFirst
        {
            get { return m_LeastSignificantByteFirst; }
        }

        public void InitComponents(T_MODULE m, bool least_significant_byte_first)
        {
            m_LeastSignificantByteFirst = least_significant_byte_first;
            // Looks up the RECORD_LAYOUT by the deposit name from the header. The data type and
            // size methods, and every byte conversion, depend on this lookup.
            this.O_Deposit = m.DictRecordLayout[ this.P_Deposit ]; //the fetch of the RECORD_LAYOUT

            //when conversion is defined inline, it is replaced to ClassCompuMethod       
            if( this.P_Conversion != "NO_COMPU_METHOD")
                 this.O_Conversion = m.DictCompuMethod[ this.P_Conversion ]; // the fetch of the COMPU_METHOD

            // The axes get the same module and byte order. They are initialized before the shape
            // object is built below from these same AXIS_DESCR entries.
            foreach( T_AXIS_DESCR ax in GetList_AXIS_DESCR())
            {
                 ax.InitComponents(m, least_significant_byte_first );
            }

            // A type outside the five handled cases returns with all shape fields left null.
            switch (this.P_Type) 
            {
                case E_Type.Values.T_CURVE:
                    this.O_CURVE = new T_CHARACTERISTIC.C_CURVE((T_CHARACTERISTIC)this);
                    break;

                case E_Type.Values.T_MAP:
                    this.O_MAP = new T_CHARACTERISTIC.C_MAP((T_CHARACTERISTIC)this);
                    break;

                case E_Type.Values.T_VAL_BLK:
                    this.O_VAL_BLK = new T_CHARACTERISTIC.C_VAL_BLK((T_CHARACTERISTIC)this);
                    break;

                case E_Type.Values.T_VALUE:
                    this.O_VALUE = new T_CHARACTERISTIC.C_VALUE((T_CHARACTERISTIC)this);
                    break;

                case E_Type.Values.T_ASCII:
                    this.O_ASCII = new T_CHARACTERISTIC.C_ASCII((T_CHARACTERISTIC)this);
                    break;

                default:
                    return;
            }   
        }

        public string Get_Title()
        {
            // The trimmed unit is appended in parentheses, e.g. name "Idle" with unit " rpm "
            // gives "Idle (rpm)". An empty or blank unit gives just the name.
            if( Get_Unit().Trim().Length ==0)
                return P_Name;

            return P_Name + " (" + Get_Unit().Trim() + ")";
        }

        public decimal Get_LowerLimit()
        {
            // The do/while(false) runs its body once, and every path inside returns or throws.
            do
            {
                // A bit-masked value has 0 as its lower limit whatever the header says.
                if (this.Has_BitMask() == true)
                    return Decimal.Zero;

                switch (this.get_DataType())
                { 
                     case E_DataType.Values.T_A_UINT64:
                     // The 64-bit unsigned data type throws here instead of returning a limit.
                     throw new Exception("The Float data types do not support bit mask!");
                }

        		// The double-to-decimal cast throws OverflowException for magnitudes beyond
        		// decimal's range, about 7.9e28.
        		decimal lowerLimit = (decimal)this.P_LowerLimit;
                return lowerLimit;

            }while(false);
        }

        public decimal Get_UpperLimit()
        {
            do
            {
                //get upper limit when bitmask is present
                if (this.Has_BitMask() == true)
                {
                    // With a bit mask the header limit is ignored. If MaskNumberOfOne yields 3 for
                    // the mask, the result is 2^3 - 1 = 7.
                    int nrOfBit = E_DataType.MaskNumberOfOne(this.Get_BitMask()) ;

                    return (decimal)Math.Pow(2, nrOfBit) - 1;
                }

                switch (this.get_DataType())
                { 
                     case E_DataType.Values.T_A_UINT64:
                     throw new Exception(@"The Float data types do not support bit mask!");
                }

                decimal upperLimit = (decimal)this.P_UpperLimit;
                return upperLimit;

            }while(false);
        }

        public string FormattedLowerLimit()
        {
            // The limit goes through double again so Common.FormatNumber can apply the same format
            // string used for the values.
            decimal lowerLimit = this.Get_LowerLimit();
            return Common.FormatNumber((double)lowerLimit, this.Get_FormatString());
        }

        public string FormattedUpperLimit()
        {
            decimal upperLimit = this.Get_UpperLimit();
            return Common.FormatNumber((double)upperLimit, this.Get_FormatString());
        }

        public string Get_FormatString()
        {
            // Precedence is the FORMAT keyword, then the COMPU_METHOD's format, then "".
            string formatString = this.Get_FormatString_From_T_FORMAT();
            if (formatString == "") // no T_FORMAT was found in script
            {
                formatString = this.Get_FormatString_From_E_TYPE();
                //if the format is not found again , formatString remains = ""
                //such format is used by methods with TabVerb
            }

            return formatString;
        }

        public byte Get_DecimalPlaces()
        {
            string format_string = this.Get_FormatString();
            // An empty format means 0 decimals; otherwise Common.GetDecimalPlaces reads the count
            // from the format text.
            if (format_string == "")
                return 0;

            return Common.GetDecimalPlaces(format_string);
        }

        public string Get_Type_String()
        {
            return E_Type.ToString( this.P_Type );
        }

        public Int64 Bytes_to_INT_Value(byte[] b,  UInt16 offset)
        {
            // A fresh E_DataType is built on each call from the current data type and byte order,
            // so changes from InitComponents take effect on the next call.
            E_DataType dt = new E_DataType(this.get_DataType(), this.m_LeastSignificantByteFirst);
            // When no BIT_MASK keyword is present, the mask passed is 0xFFFFFFFF from Get_BitMask.
            return dt.Convert_Bytes_To_INT_Value(ref b, offset, this.Get_BitMask());
        }

        public float Bytes_to_FLOAT_Value(byte[] b, UInt16 offset)
        {
            E_DataType dt = new E_DataType(this.get_DataType(), this.m_LeastSignificantByteFirst);
            return dt.Convert_Bytes_To_FLOAT_Value(ref b, offset);
        }

        public byte[] INT_Value_to_Bytes(Int64 v_int )
        {
            E_DataType dt = new E_DataType(this.get_DataType(), this.m_LeastSignificantByteFirst);
            return dt.Convert_INT_Value_To_Bytes(ref v_int);
        }
        public byte[] FLOAT_Value_to_Bytes(double v_float)
        {
            E_DataType dt = new E_DataType(this.get_DataType(), this.m_LeastSignificantByteFirst);
            return dt.Convert_FLOAT_Value_To_Bytes(ref v_float);
        }

        public byte[] PHYS_to_Bytes( string v_phys )
        {
            // Only the IEEE 32-bit float type takes the float path. The 64-bit unsigned type
            // throws, and every other type is handled as an integer below.
            switch (this.get_DataType())
            { 
                case E_DataType.Values.T_FLOAT32_IEEE:
                    float v_float;
                    // With no COMPU_METHOD the text is parsed as a plain number, e.g. "12.5"
                    // becomes 12.5f, which is then encoded in the characteristic's byte order.
                    v_float = this.PHYS_to_FLOAT_Value(v_phys);
                    return this.FLOAT_Value_to_Bytes(v_float);

                case E_DataType.Values.T_A_UINT64:
                    throw new Exception("The Float data types do not support bit mask!");
            }

            Int64 v_int;
            v_int = this.PHYS_to_INT_Value(v_phys);
            return this.INT_Value_to_Bytes(v_int);
        }

        public string Bytes_to_HEX_String(byte[] b)
        {
            Int64 v_int = this.Bytes_to_INT_Value(b, 0);
            byte size = this.Get_RECORD_LAYOUT__DataType_Size();
            // The digit count appended to the hex format string is twice the byte size, e.g. "4"
            // for a 2-byte record layout.
            return E_DataType.HexCharPrefix + v_int.ToString(E_DataType.HexCharFormatString + (size * 2).ToString());
        }

        public string PHYS_to_HEX_String(string v_phys)
        {
            // Unlike Bytes_to_HEX_String, no bytes are read: the physical text is converted
            // straight to the raw integer before formatting.
            Int64 v_int = this.PHYS_to_INT_Value(v_phys);
            byte size =  this.Get_RECORD_LAYOUT__DataType_Size();
            return E_DataType.HexCharPrefix + v_int.ToString(E_DataType.HexCharFormatString + (size * 2).ToString());
        }

        /// <summary>
        ///   Converting PHYS to INTEGER
        ///
        /// 	Compute Couple Address
        /// </summary>
        public Int64 PHYS_to_INT_Value( string v_phys )
        {
            // Without a COMPU_METHOD the parsed number is cast to Int64, which truncates toward
            // zero, so "3.7" becomes 3 and "-3.7" becomes -3.
            if (this.O_Conversion == null) //there is no compu method => convert from string to float
                return (Int64)  Common.StringToSingle( v_phys );

            return this.O_Conversion.PHYS_to_INT_Value(v_phys);
        }

        /// <summary>
        ///   Converting PHYS to FLOAT
        /// 	Compute Couple Address
        /// </summary>
        public float PHYS_to_FLOAT_Value(string v_phys)
        {
            if (this.O_Conversion == null) //there is no compu method => convert from string to float
                return (float)Common.StringToSingle(v_phys);

            // The COMPU_METHOD's result is narrowed to float, so precision beyond single precision
            // is lost.
            return (float)this.O_Conversion.PHYS_to_FLOAT_Value(v_phys);
        }

        /// <summary>
        ///   Converting INTEGER TO PHYS
        /// 	Compute Physical Value
        /// </summary>
        public string INT_Value_to_PHYS(Int64 v_int)
        {
            if (this.O_Conversion == null) //there is no compu method => convert toooo - invariant string
                return v_int.ToString();

            // The COMPU_METHOD receives the characteristic's own format string, so a FORMAT
            // keyword here overrides the COMPU_METHOD's format.
            return this.O_Conversion.INT_Value_to_PHYS(v_int, this.Get_FormatString());
        }

        public string FLOAT_Value_to_PHYS(double v_float)
        {
            if (this.O_Conversion == null) //there is no compu method => convert toooo - invariant string
                return Common.FormatNumber(v_float, this.Get_FormatString());

            return this.O_Conversion.FLOAT_Value_to_PHYS(v_float, this.Get_FormatString());
        }

        public string Bytes_to_PHYS(Byte[] b, UInt16 offset)
        {
            // This is the read-side twin of PHYS_to_Bytes. Float32 values decode as float, the
            // 64-bit type gives "N/C", and all other types decode as integers with the bit mask
            // applied.
            switch (this.get_DataType())
            { 
                case E_DataType.Values.T_FLOAT32_IEEE:
                    float v_float;
                    v_float = this.Bytes_to_FLOAT_Value(b, offset);
                    return this.FLOAT_Value_to_PHYS(v_float);
                 
                case E_DataType.Values.T_A_UINT64:
                    //we can't convert a 64 bits hex value to a physical value
                    return "N/C";
            }

            Int64 v_int;
            v_int = this.Bytes_to_INT_Value(b, offset);
            return this.INT_Value_to_PHYS(v_int);
        }     

        public String Get_Unit()
        {
             // A PHYS_UNIT keyword on the characteristic wins over the COMPU_METHOD's unit.
             T_PHYS_UNIT pu = this.GetParam_PHYS_UNIT();
             if (pu != null )
                  return pu.P_Unit; 
             
             if( this.O_Conversion == null)
                 return ""; //there nether T_PHYS_UNIT or COMPU_METHOD in script

             return this.O_Conversion.P_Unit;  //unit can be applied in COMPU_METHOD
        }

        public bool Is_Combo()  //returns true if combobox is required
        {
            if (this.O_Conversion == null)
                return false;

            // Only a verbal-table (TAB_VERB) conversion turns the value into a choice list; every
            // other conversion type, or none, gives false.
            if (this.O_Conversion.P_ConversionType == E_ConversionType.Values.T_TAB_VERB)
                return true;

            return false;
        }

        public string[] Combo_Values()
        {
            // A non-combo gets an empty array, never null. Combo_Values_Dict below returns null in
            // the same case, so its callers must check.
            List<string> emptyList = new List<string>();

            if (this.Is_Combo() == false)
                return emptyList.ToArray();

            // One string is returned per value pair, in the table's order. Combo_Index and the
            // check-box helpers rely on this order.
            return this.O_Conversion.O_VTAB.O_VALUE_PAIRS.ToStrings().ToArray();     
        }

        public Dictionary<float, string> Combo_Values_Dict()
        {
            if (this.Is_Combo() == false)
                return null;

            // The dictionary is keyed by the table's numeric value as float.
            return this.O_Conversion.O_VTAB.O_VALUE_PAIRS.ToDict();
        }

        /// <summary>
        /// if some item of a is found among whole item of b, the index of item in a is returned
        /// </summary>
        private int IndexOfInArray(string[] a, string[] b)
        {
            string item;
            int ix;

            // Every entry of a is lowercased in place, so the caller's array is changed by this
            // call.
            for (int i = 0; i < a.Length; i++)
            {
                item = a[i].ToLower();
                a[i] = item;
            }

            // Candidates are tried in the order of b, and the first hit wins. For a = {"Off","On"}
            // and b = {"on","yes","1"} the result is 1. Matching is on whole entries only, so "On
            // " with a trailing space is not found.
            for (int j = 0; j < b.Length; j++)
            {
                item = b[j].ToLower();
                ix = System.Array.IndexOf(a, item);
                if (ix >= 0)
                    return ix;
            }

            return -1;
        }       
       
        public string Combo_Value_Get_CheckBox_Phys(bool value)
        {
            string[] a;       

            if (this.Is_Combo() == false)
                return "";

            // The entries of a are lowercased by IndexOfInArray below.
            a = this.Combo_Values();

            int idx = -1;

            if (value == true)
            {
                idx = this.IndexOfInArray(a, new string[] { "on", "yes", "1" });
            }
            else
            { 
                idx = this.IndexOfInArray(a, new string[] { "off", "no", "0" });
            }

            if (idx < 0)
                return "";
            
            // A fresh call to Combo_Values is used so the returned label keeps its original case,
            // e.g. "On" rather than "on".
            return this.Combo_Values()[idx];
        }


        public bool Combo_Value_Is_CheckBox_True(string phys)
        {
            string[] a;     

            if (this.Is_Combo() == false)
                return false;

            // A null phys is not caught here, and ToLower below would throw on it.
            if (phys == string.Empty)
                return false;

            // Only the given text is tested against the on-words. It is not checked against the
            // table, and it is not trimmed: "Yes" is true, "yes " is false.
            a = new string[] { phys.ToLower() };
            string[] b = new string[] { "on", "yes", "1" };

            //if found a of b, ie a = on or yes or 1 =>  full check box
            return this.IndexOfInArray(a, b) >= 0; 
        }      

        /// <summary>
        /// if combobox is nor required => true is returned
        /// if combobox is required a "yes" "no" strings are checkm if found return true.
        /// </summary>
        public bool Could_Be_CheckBox()  // 
        {
            string[] a;

            do
            {
                // Anything that is not a verbal table counts as check-box capable.
                if (this.Is_Combo() == false)
                    return true;

                a = this.Combo_Values();

                // A table with any count other than four entries is also accepted as is. Only
                // four-entry tables must pass the on/off test below.
                if (a.Length != 4) //Switch label has 4 elements by default ("on", "off", "yes" and "no")
                    return true;

                string[] onStates = new string[] { "on", "yes", "1" };

                //if found a of yes_on
                if (this.IndexOfInArray(a, onStates) < 0) 
                    break;

                string[] offStates = new string[] { "off", "no", "0" };

                if (this.IndexOfInArray(a, offStates) < 0) 
                    break;

                return true;

            }while(false);

            return false;
        }

        public int Combo_Index(string v_phys)
        {
            if( this.Is_Combo() ==false)
                return -1;  
        
            string[] c = this.Combo_Values();

            for(int i=0; i < c.Length; ++i)
            {
                // Table entries are trimmed but v_phys is not, and the comparison is
                // case-sensitive: entry " Off " matches "Off" but not "off" or " Off".
                if( c[i].Trim() == v_phys)
                    return i;
            }

            return -1;
        }


        /// <summary>
        ///
        /// </summary>
        /// <returns>returns bit mask or 0xFFFFFFFF if bitmask is absent</returns>
        public UInt32 Get_BitMask()
        {
             T_BIT_MASK bm = this.GetParam_BIT_MASK();
             // The all-ones default is what Bytes_to_INT_Value passes on when no BIT_MASK keyword
             // exists.
             if( bm == null)
                return 0xFFFFFFFF;

             return bm.P_Mask;
        }

        public bool  Has_BitMask()
        { 
            // This presence test, not the mask value, switches the limit getters to their bit-mask
            // rules.
            return (this.GetParam_BIT_MASK() != null); 
        }

        public bool Is_ReadOnly()
        { 
            return this.GetParam_READ_ONLY() != null; 
        }

        public int NumberOfValues()
        {
            //first try to find NUMBER
            T_NUMBER number = this.GetParam_NUMBER();
            // NUMBER takes precedence over MATRIX_DIM when both are present.
            if( number != null)
                 return number.P_Number;

            //..or the MATRIX_DIM
            T_MATRIX_DIM dim = this.GetParam_MATRIX_DIM();
            if( dim != null)
                 return dim.P_xDim * dim.P_yDim * dim.P_zDim;

            return 1;
        }

        #endregion

        #region manage C_ types
        /// <summary>
        /// A curve is one row with one column per X axis point, common or fixed. The Y accessors
        /// are always null here.
        /// </summary>
        public class C_CURVE : I_BASE_MAP
        {
            /// <summary>
            /// Exactly one of m_X and m_FIXED_X is set by the constructor; the other stays null.
            /// </summary>
            private M_AXIS m_X;
            private M_FIXED_AXIS m_FIXED_X;
            private M_CELLS m_C;

            public M_AXIS X { get { return m_X; } }
            public M_AXIS Y { get { return null; } }
            public M_FIXED_AXIS FIXED_X { get { return m_FIXED_X; } }
            public M_FIXED_AXIS FIXED_Y { get { return null; } }

            public M_CELLS C { get { return m_C; } }

            public UInt16 NumRows
            {
                // A curve is a single row, so the cell count equals the column count.
                get { return 1; }
            }
            public UInt16 NumCols
            {
                get
                {
                    // A common axis is asked first for its point count, then a fixed axis; 0 means
                    // neither exists.
                    if (m_X != null)
                        return m_X.NumPoints;

                    if (m_FIXED_X != null)
                        return m_FIXED_X.NumPoints;

                    return 0;
                }
            }


            public C_CURVE(T_CHARACTERISTIC s)
            {
                // The list must have at least one entry. An empty list makes l[0] throw
                // ArgumentOutOfRangeException.
                List<T_AXIS_DESCR> l = s.GetList_AXIS_DESCR();

                // A curve has a single axis, taken from the first AXIS_DESCR. A fixed axis has no
                // memory of its own, so X stays null and the cells follow its point count.
                if (l[0].P_Attribute == E_AxisPointsType.Values.T_COM_AXIS)
                    m_X = new M_AXIS(l[0]);

                else if (l[0].P_Attribute == E_AxisPointsType.Values.T_FIX_AXIS)
                    m_FIXED_X = new M_FIXED_AXIS(l[0]);

                else throw new Exception(" Wrong T_AXIS_DESCR.E_ATTRIBUTE.");


                // NumRows and NumCols are read after the axis is set, so a 10-point axis gives 1 x
                // 10 = 10 cells.
                m_C = new M_CELLS(s, (UInt16)(this.NumRows * this.NumCols));
            }

            public byte MaxLength()
            {
                byte ret = 0;
                // A fixed X axis contributes no width because only the common-axis field X is
                // measured.
                byte xl = this.X == null ? (byte)0 : this.X.MaxLength();
                byte yl = this.Y == null ? (byte)0 : this.Y.MaxLength();
                byte cl = this.C.MaxLength();
                if (ret < xl) ret = xl;
                if (ret < yl) ret = yl;
                if (ret < cl) ret = cl;

                return ret;
            }

            public override string ToString()
            {
                // Physical texts are refreshed before measuring so the width matches what is
                // printed.
                if (this.X != null) this.X.RefreshPhysValues();
                if (this.Y != null) this.Y.RefreshPhysValues();
                this.C.RefreshPhysValues();

                byte leng = this.MaxLength();
                // The alignment value right-aligns each cell in a column as wide as the longest
                // text, e.g. width 6 turns "1.5" into "   1.5".
                string format = "<td> {0," + leng.ToString() + "} </td>";

                UInt16 ic = 0;
                string ret = "";
                // The loops run to NumRows and NumCols inclusive because row 0 and column 0 hold
                // labels. A curve prints a header row "PHYS" plus the X values, then one row of a
                // blank label and the cells.
                for (UInt16 i = 0; i <= NumRows; ++i)
                {
                    for (UInt16 j = 0; j <= NumCols; ++j)
                    {
                        if (i == 0)
                        {
                            if (j == 0)
                            {
                                // Assignment, not append, starts the string. This works because
                                // this is the first cell written.
                                ret = String.Format(format, "PHYS");
                            }
                            else
                            {
                                // A fixed X axis prints blank header cells, since only the
                                // common-axis X has physical texts.
                                string p = this.X != null ? this.X.PhysValues[j - 1] : "";
                                ret += String.Format(format, p);
                            }
                            continue;
                        }

                        if (j == 0)
                        {
                            ret += String.Format(format, this.Y != null ? this.Y.PhysValues[i - 1] : "");
                            continue;
                        }

                        // ic walks the cells in row-major order, one step per data cell,
                        // independent of i and j.
                        ret += String.Format(format, this.C.PhysValues[ic]);
                        ic++;
                    }

                    ret += "\r\n";
                }


                return ret;
            }

            public String[] ToStrings()
            {
                string s = this.ToString();
                // The split treats '\r' and '\n' as separate separators; dropping empty entries
                // leaves one string per table row.
                return s.Split("\r\n".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            }
        }

        public class C_MAP : I_BASE_MAP
        {
            private M_AXIS m_X;
            private M_AXIS m_Y;
            private M_FIXED_AXIS m_FIXED_X;
            private M_FIXED_AXIS m_FIXED_Y;
            private M_CELLS m_C;

            public M_AXIS X { get { return m_X; } }
            public M_AXIS Y { get { return m_Y; } }
            public M_FIXED_AXIS FIXED_X { get { return m_FIXED_X; } }
            public M_FIXED_AXIS FIXED_Y { get { return m_FIXED_Y; } }
            public M_CELLS C { get { return m_C; } }

            public UInt16 NumRows
            {
                get
                {
                    if (m_Y != null)
                        return m_Y.NumPoints;

                    if (m_FIXED_Y != null)
                        return m_FIXED_Y.NumPoints;

                    return 0;
                }
            }
            public UInt16 NumCols
            {
                get
                {
                    if (m_X != null)
                        return m_X.NumPoints;

                    if (m_FIXED_X != null)
                        return m_FIXED_X.NumPoints;

                    return 0;
                }
            }


            /// <summary>
            /// A map needs at least two AXIS_DESCR entries. Entry 1 becomes the X axis, which sets
            /// the columns, and entry 0 becomes the Y axis, which sets the rows.
            /// </summary>
            public C_MAP(T_CHARACTERISTIC s)
            {
                List<T_AXIS_DESCR> l = s.GetList_AXIS_DESCR();

                if (l[1].P_Attribute == E_AxisPointsType.Values.T_COM_AXIS)
                    m_X = new M_AXIS(l[1]);

                else if (l[1].P_Attribute == E_AxisPointsType.Values.T_FIX_AXIS)
                    m_FIXED_X = new M_FIXED_AXIS(l[1]);
                else
                    throw new Exception(" Wrong T_AXIS_DESCR.E_ATTRIBUTE.");


                if (l[0].P_Attribute == E_AxisPointsType.Values.T_COM_AXIS)
                    m_Y = new M_AXIS(l[0]);

                else if (l[0].P_Attribute == E_AxisPointsType.Values.T_FIX_AXIS)
                    m_FIXED_Y = new M_FIXED_AXIS(l[0]);

                else throw new Exception(" Wrong T_AXIS_DESCR.E_ATTRIBUTE.");

                // For 8 Y points and 10 X points the map holds 8 x 10 = 80 cells. The int product
                // is cast to UInt16, which keeps only its low 16 bits in an unchecked context.
                m_C = new M_CELLS(s, (UInt16)(this.NumRows * this.NumCols));
            }



            public byte MaxLength()
            {
                byte ret = 0;
                byte xl = this.X == null ? (byte)0 : this.X.MaxLength();
                byte yl = this.Y == null ? (byte)0 : this.Y.MaxLength();
                byte cl = this.C.MaxLength();
                if (ret < xl) ret = xl;
                if (ret < yl) ret = yl;
                if (ret < cl) ret = cl;

                return ret;
            }

            public override string ToString()
            {
                if (this.X != null) this.X.RefreshPhysValues();
                if (this.Y != null) this.Y.RefreshPhysValues();
                this.C.RefreshPhysValues();

                byte leng = this.MaxLength();
                string format = "<td> {0," + leng.ToString() + "} </td>";

                UInt16 ic = 0;
                string ret = "";
                // The layout matches C_CURVE except that column 0 of each data row shows that
                // row's Y value, so 2 Y by 3 X prints a 3 x 4 grid.
                for (UInt16 i = 0; i <= NumRows; ++i)
                {
                    for (UInt16 j = 0; j <= NumCols; ++j)
                    {
                        if (i == 0)
                        {
                            if (j == 0)
                            {
                                ret = String.Format(format, "PHYS");
                            }
                            else
                            {
                                string p = this.X != null ? this.X.PhysValues[j - 1] : "";
                                ret += String.Format(format, p);
                            }
                            continue;
                        }

                        if (j == 0)
                        {
                            // Y values index from i - 1 because row 0 is the header row.
                            ret += String.Format(format, this.Y != null ? this.Y.PhysValues[i - 1] : "");
                            continue;
                        }

                        ret += String.Format(format, this.C.PhysValues[ic]);
                        ic++;
                    }

                    ret += "\r\n";
                }

                return ret;
            }

            public String[] ToStrings()
            {
                string s = this.ToString();
                return s.Split("\r\n".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            }
        }

        public class C_VAL_BLK : I_BASE_MAP
        {
            private M_CELLS m_C;
            private UInt16 m_NumberOfRows;
            private UInt16 m_NumberOfCols;

            public M_AXIS X { get { return null; } }
            public M_AXIS Y { get { return null; } }
            public M_FIXED_AXIS FIXED_X { get { return null; } }
            public M_FIXED_AXIS FIXED_Y { get { return null; } }
            public M_CELLS C { get { return m_C; } }


            public UInt16 NumRows { get { return m_NumberOfRows; } }
            public UInt16 NumCols { get { return m_NumberOfCols; } }

            public C_VAL_BLK(T_CHARACTERISTIC s)
            {
                // yDim gives the rows and xDim the columns, so 4 x 3 gives 12 cells. A block sized
                // by NUMBER alone is one row of that many values.
                T_MATRIX_DIM dim = s.GetParam_MATRIX_DIM();
                // Rows come from yDim and columns from xDim, so a 4 x 3 MATRIX_DIM gives 12 cells.
                // Without MATRIX_DIM the block is one row of NUMBER values, or one value if NUMBER
                // is absent too.
                m_NumberOfRows = dim == null ? (UInt16)1 : dim.P_yDim;
                m_NumberOfCols = dim == null ? (UInt16)s.NumberOfValues() : dim.P_xDim;
                m_C = new M_CELLS(s, (UInt16)(this.NumRows * this.NumCols));
            }

            public byte MaxLength()
            {
                byte ret = 0;
                byte xl = 0;
                byte yl = 0;
                // A value block has no axes, so the cell width alone sets the column width.
                byte cl = this.C.MaxLength();
                if (ret < xl) ret = xl;
                if (ret < yl) ret = yl;
                if (ret < cl) ret = cl;

                return ret;
            }

            public override string ToString()
            {
                this.C.RefreshPhysValues();
                byte leng = this.MaxLength();
                string format = "<td> {0," + leng.ToString() + "} </td>";

                UInt16 ic = 0;
                string ret = "";

                // NumRows - 1 is computed as int, so a count of 0 gives -1 and no row is written
                // instead of the UInt16 wrapping around.
                for (UInt16 i = 0; i <= NumRows - 1; ++i)
                {
                    for (UInt16 j = 0; j <= NumCols - 1; ++j)
                    {
                        // There are no label rows or columns here: cells go out row by row, one
                        // line per row.
                        ret += String.Format(format, this.C.PhysValues[ic]);
                        ic++;
                    }

                    ret += "\r\n";
                }


                return ret;
            }

            public String[] ToStrings()
            {
                string s = this.ToString();
                return s.Split("\r\n".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            }
        }

        public class C_VALUE : I_BASE_MAP
        {
            private M_CELLS m_C;

            public M_AXIS X { get { return null; } }
            public M_AXIS Y { get { return null; } }
            public M_FIXED_AXIS FIXED_X { get { return null; } }
            public M_FIXED_AXIS FIXED_Y { get { return null; } }
            public M_CELLS C { get { return m_C; } }


            /// <summary>
            /// A scalar is a 1 x 1 table.
            /// </summary>
            public UInt16 NumRows { get { return 1; } }
            public UInt16 NumCols { get { return 1; } }


            public C_VALUE(T_CHARACTERISTIC s)
            {
                // The cell container gets a count of 0 here, unlike the other shapes, which pass
                // rows times columns.
                m_C = new M_CELLS(s, 0);
            }

            public byte MaxLength()
            {
                byte ret = 0;
                byte xl = 0;
                byte yl = 0;
                byte cl = this.C.MaxLength();
                if (ret < xl) ret = xl;
                if (ret < yl) ret = yl;
                if (ret < cl) ret = cl;

                return ret;
            }


            public override string ToString()
            {
                this.C.RefreshPhysValues();
                byte leng = this.MaxLength();
                string format = "<td> {0," + leng.ToString() + "} </td>";

                UInt16 ic = 0;
                string ret = "";

                // The single cell PhysValues[0] is written as one padded <td> line.
                for (UInt16 i = 0; i <= NumRows - 1; ++i)
                {
                    for (UInt16 j = 0; j <= NumCols - 1; ++j)
                    {
                        ret += String.Format(format, this.C.PhysValues[ic]);
                        ic++;
                    }

                    ret += "\r\n";
                }

                return ret;
            }

            public String[] ToStrings()
            {
                string s = this.ToString();
                return s.Split("\r\n".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            }
        }

        public class C_ASCII : I_BASE_MAP
        {
            private M_CELLS m_C;
            private UInt16 m_NumberOfRows;
            private UInt16 m_NumberOfCols;

            public M_AXIS X { get { return null; } }
            public M_AXIS Y { get { return null; } }
            public M_FIXED_AXIS FIXED_X { get { return null; } }
            public M_FIXED_AXIS FIXED_Y { get { return null; } }
            public M_CELLS C { get { return m_C; } }


            public UInt16 NumRows { get { return m_NumberOfRows; } }
            public UInt16 NumCols { get { return m_NumberOfCols; } }


            public C_ASCII(T_CHARACTERISTIC s)
            {
                // An ASCII string is one row with NUMBER characters.
                m_NumberOfRows = 1;
                // NUMBER is required: where GetParam_NUMBER returns null, as the other getters
                // here allow, this dereference throws NullReferenceException.
                m_NumberOfCols = s.GetParam_NUMBER().P_Number;
                m_C = new M_CELLS(s, (UInt16)(this.NumRows * this.NumCols));
            }

            public byte MaxLength()
            {
                byte ret = 0; byte xl = 0; byte yl = 0;
                // The width is computed for the interface, but ToString below uses no padding.
                byte cl = this.C.MaxLength();
                if (ret < xl)
                    ret = xl;
                if (ret < yl)
                    ret = yl;
                if (ret < cl)
                    ret = cl;

                return ret;
            }

            public override string ToString()
            {
                this.C.RefreshPhysValues();

                UInt16 ic = 0;
                string ret = "";

                UInt16 i = 0;
                while (i <= NumRows - 1)
                {
                    UInt16 j = 0;

                    while (j <= NumCols - 1)
                    {
                        // Each cell's physical value is turned into one character and appended
                        // without separators or <td> markup, so the whole string forms a single
                        // run of text.
                        ret += (Convert.ToChar(this.C.PhysValues[ic])).ToString();
                        ic++;
                        ++j;
                    }

                    // No line break is appended after the row, unlike the other shapes.
                    ++i;
                }


                return ret;
            }

            public String[] ToStrings()
            {
                string s = this.ToString();
                // With no line breaks in the text, the split normally yields a single entry
                // holding the whole string.
                return s.Split("\r\n".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            }
        }
    #endregion
	}
}
