namespace ASAP2Lib.Sections
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Globalization;

	/// <summary>
	/// Parsed MEASUREMENT block; its fixed fields are read by index from Params, optional keywords
	/// are fetched by type through GetParam.
	/// </summary>
	public class T_MEASUREMENT : SectionBase, ISectionPhys //'ANCHOR_MEAS
	{
		public const string NO_INPUT_QUANTITY_STR = "NO_INPUT_QUANTITY";

		public enum Fields
		{
			F_Name = 0, //string
			F_LongIdentifier, //string
			F_DataType, //ENUM
			F_Conversion, //ident of T_COMPU_METHOD
			F_Resolution, //hex
			F_Accuracy, //float
			F_LowerLimit, //float
			F_UpperLimit, //float
			//OptionalParams:
			//DISPLAY_IDENTIFIER
			//MATRIX_DIM
			//ECU_ADDRESS
			//PHYS_UNIT
			//ARRAY_SIZE
			//BIT_MASK
			//BYTE_ORDER
			//DISCRETE
			//ECU_ADDRESS_EXTENSION
			//ERROR_MASK
			//FORMAT
			//MAX_REFRESH
			//LAYOUT
			//MODEL_LINK
			//NUMBER
			//READ_ONLY
			//SI_EXPONENTS
			//STEP_SIZE
			//SYMBOL_LINK
			//VIRTUAL
		}

		public T_COMPU_METHOD O_Conversion;
		public C_PLOT_VAR O_PLOT_VAR;

		public T_IF_DATA O_IF_DATA;

		/// <summary>
		/// 'least_significant_byte_first' is taken from Module.MOD_COMMON.BYTE_ORDER
		///  that contains 'LITTLE_ENDIAN' or 'BIG_ENDIAN' which are rendered in code to
		///  'LETTLE_ENDIAN=true' and 'BIG_ENDIAN=false'
		/// </summary>
		public bool LeastSignificantByteFirst { get { return fLeastSignificantByteFirst; } }
		private bool fLeastSignificantByteFirst;

		public T_MEASUREMENT(KeyWords.Value v, List<string> items) //'ANCHOR_MEAS
			: base(v, items)
		{
			// Params must be filled here, because every P_ property indexes it by the Fields
			// order.
			this.ProcessParams<Fields>();
		}

		public string P_Name { get { return this.Params[(int)Fields.F_Name]; } }

		public string P_LongIdentifier { get { return this.Params[(int)Fields.F_LongIdentifier]; } }

		/// <summary>
		/// tip pro Label v Helpu
		/// </summary>
		public string Get_TextForHelpMessage()
		{
			// Returns empty when the long identifier is blank or just repeats the name, so no help
			// text is shown for it.
			if (string.IsNullOrEmpty(this.P_LongIdentifier.Trim()))
				return "";
			if (this.P_Name.Trim() == this.P_LongIdentifier.Trim())
				return "";
			return this.P_LongIdentifier.Trim();
		}

		public E_DataType.Values P_DataType { get { return E_DataType.ToValue(this.Params[(int)Fields.F_DataType]); } }

		public string P_Conversion { get { return this.Params[(int)Fields.F_Conversion]; } }

		/// <summary>
		/// Convert.ToUInt16 on a string parses decimal only; text with a hex prefix throws
		/// FormatException.
		/// </summary>
		public ushort P_Resolution { get { return Convert.ToUInt16(this.Params[(int)Fields.F_Resolution]); } }

		/// <summary>
		/// Absolute accuracy of this measurement
		/// </summary>
		public double P_Accuracy { get { return double.Parse(this.Params[(int)Fields.F_Accuracy], NumberFormatInfo.InvariantInfo); } }

		/// <summary>
		/// Lower Limit of effective physical-value range.
		/// This is clamped to ASAP2Data.P_LowerLimit_MIN.
		/// </summary>
		public double P_LowerLimit
		{
			get
			{
				// Parsed with invariant culture so a dot is the decimal separator whatever the
				// machine locale.
				double ret = double.Parse(this.Params[(int)Fields.F_LowerLimit], NumberFormatInfo.InvariantInfo);
				if (ret < ASAP2Data.P_LowerLimit_MIN)
					ret = ASAP2Data.P_LowerLimit_MIN;
				return ret;
			}
		}

		/// <summary>
		/// Upper Limit of effective physical-value range.
		/// This is clamped to ASAP2Data.P_UpperLimit_MAX.
		/// </summary>
		public double P_UpperLimit
		{
			get
			{
				double ret = double.Parse(this.Params[(int)Fields.F_UpperLimit], NumberFormatInfo.InvariantInfo);
				if (ret > ASAP2Data.P_UpperLimit_MAX)
					ret = ASAP2Data.P_UpperLimit_MAX;
				return ret;
			}
		}
		public T_MATRIX_DIM GetParam_MATRIX_DIM() { return this.GetParam<T_MATRIX_DIM>(); }

		public T_PHYS_UNIT GetParam_PHYS_UNIT() { return this.GetParam<T_PHYS_UNIT>(); }

		public T_ECU_ADDRESS GetParam_ECU_ADDRESS() { return this.GetParam<T_ECU_ADDRESS>(); }
		/// <summary>
		/// uint.MaxValue means "no ECU_ADDRESS", so callers must not treat it as a real address.
		/// </summary>
		public uint Get_ECU_ADDRESS__Address()
		{
			T_ECU_ADDRESS ea = this.GetParam_ECU_ADDRESS();
			if (ea == null)
				return uint.MaxValue;
			else
				return ea.P_Address;
		}

		public T_FORMAT GetParam_FORMAT() { return this.GetParam<T_FORMAT>(); }

		/// <summary>
		/// IMPORTANT: when available, this takes precedence before COMPU_FORMAT
		/// </summary>
		public string Get_FORMAT__FormatString()
		{
			T_FORMAT f = this.GetParam_FORMAT();
			if (f == null)
				return "";
			else
				return f.P_FormatString;
		}

		public T_BIT_MASK GetParam_BIT_MASK() { return this.GetParam<T_BIT_MASK>(); }

		public T_IF_DATA GetParam_IF_DATA() { return this.GetParam<T_IF_DATA>(); }

		public T_READ_ONLY GetParam_READ_ONLY() { return this.GetParam<T_READ_ONLY>(); }

		/// <summary>
		/// Formatstring obtained from CompuMethod
		/// </summary>
		public string Get_COMPU_METHOD__Format()
		{
			if (O_Conversion == null) return "";
			return O_Conversion.P_Format;
		}

		/// <summary>
		/// ANCHOR: (!)tady ten Calling pattern z M_IF_DATA pro Init_Objects
		/// </summary>
		public void InitComponents(T_MODULE m, bool least_significant_byte_first)
		{
			// Stored before anything else so that every later byte conversion uses the module's
			// byte order.
			this.fLeastSignificantByteFirst = least_significant_byte_first;
			// Throws KeyNotFoundException when the named conversion is absent from the module;
			// call only after T_MODULE.InitComponents has filled DictCompuMethod.
			if (this.P_Conversion != T_COMPU_METHOD.NO_COMPU_METHOD_STR)
				this.O_Conversion = m.DictCompuMethod[this.P_Conversion];
			// Built after O_Conversion is set; the plot limits come from P_UpperLimit and
			// P_LowerLimit, which are already clamped.
			this.O_PLOT_VAR = new C_PLOT_VAR(this);
			// Cached so display and combo lookups need not search the optional params again.
			this.O_IF_DATA = this.GetParam_IF_DATA();
			if (this.O_IF_DATA != null)
				this.O_IF_DATA.Setup_Objects();
		}

		/// <summary>
		/// Modify this into more convenient for display pourposes:
		/// e.g.: replacing COP by "P_Name + ' ' + '[' + Get_Unit().Trim() + ']'"
		/// </summary>
		public string Get_Title()
		{
			if (this.Get_Unit().Trim().Length == 0)
				return this.P_Name;
			else
				return this.P_Name + " [" + this.Get_Unit().Trim() + "]";
		}

		public decimal Get_INT_UpperLimit()
		{
			return (decimal)new E_DataType(this.P_DataType, this.LeastSignificantByteFirst).INT_MAX();
		}

		public decimal Get_INT_LowerLimit()
		{
			return (decimal)new E_DataType(this.P_DataType, this.LeastSignificantByteFirst).INT_MIN();
		}

		public decimal Get_UpperLimit()
		{
			if (this.Has_BitMask())
			{
				// With a mask the range is set by the count of set bits, not by the type: a mask
				// with 4 set bits gives 2^4 - 1 = 15.
				int num_of_one = E_DataType.MaskNumberOfOne(this.Get_BitMask());
				return (decimal)Math.Pow(2, num_of_one) - decimal.One;
			}

			switch (this.P_DataType)
			{
				case E_DataType.Values.T_UBYTE:
				case E_DataType.Values.T_UWORD:
				case E_DataType.Values.T_ULONG:
				case E_DataType.Values.T_A_UINT64:
				case E_DataType.Values.T_SLONG:
				case E_DataType.Values.T_SWORD:
				case E_DataType.Values.T_SBYTE:
				case E_DataType.Values.T_FLOAT32_IEEE:
					// 'Put INT types immediatelly after 'BIT_MASK' test
					break;
				case E_DataType.Values.T_FLOAT64_IEEE:
					throw new Exception("unexpected: testing for int_UpperLimit on float type");
				case E_DataType.Values.T_A_INT64:
				// not tested
				default:
					break;
			}
			// Without a mask the clamped physical limit from the file is returned, not the range
			// of the data type.
			return (decimal)this.P_UpperLimit;
		}

		public decimal Get_LowerLimit()
		{
			// Masked values are unsigned bit fields, so the lower limit is always 0.
			if (this.Has_BitMask())
				return decimal.Zero;

			switch (this.P_DataType)
			{
				case E_DataType.Values.T_UBYTE:
				case E_DataType.Values.T_UWORD:
				case E_DataType.Values.T_ULONG:
				case E_DataType.Values.T_A_UINT64:
				case E_DataType.Values.T_SLONG:
				case E_DataType.Values.T_SWORD:
				case E_DataType.Values.T_SBYTE:
				case E_DataType.Values.T_FLOAT32_IEEE:
					break;
				case E_DataType.Values.T_FLOAT64_IEEE:
					throw new Exception("unexpected: testing for int_UpperLimit on float type");
				case E_DataType.Values.T_A_INT64: // not tested
				default:
					break;
			}
			return (decimal)this.P_LowerLimit;
		}

		public string Get_Name() { return this.P_Name; }

		public uint Get_Address() { return this.Get_ECU_ADDRESS__Address(); }

		/// <summary>
		/// Position 1: overriden from FORMAT 'FormatString' parameter
		/// Position 2: adopted from FORMAT field in 'Conversion-Compu_Method'-object
		/// </summary>
		public string Get_FormatString()
		{
			// Position 1: overriden from 'FORMAT' parameter
			string fs = this.Get_FORMAT__FormatString();

			if (fs == "")
				// read format from 'Compu_Method'-object
				fs = this.Get_COMPU_METHOD__Format();

			return fs;
		}

		/// <summary>
		/// <see cref="E_DataType"/>
		/// </summary>
		public E_DataType.Values Get_DataType() { return this.P_DataType; }

		public byte Get_DataType_Size() { return E_DataType.To_Size(this.P_DataType); }

		/// <summary>
		/// Original string expression for P_DataType
		/// </summary>
		public string Get_DataType_String() { return E_DataType.ToString(this.P_DataType); }

		public long Bytes_to_INT_Value(byte[] b, ushort offset)
		{
			E_DataType dt = new E_DataType(this.P_DataType, this.fLeastSignificantByteFirst);
			// Get_BitMask returns uint.MaxValue when there is no BIT_MASK, so the mask has no
			// effect then.
			return dt.Convert_Bytes_To_INT_Value(ref b, offset, this.Get_BitMask());
		}

		public float Bytes_to_FLOAT_Value(byte[] b, ushort offset)
		{
			E_DataType dt = new E_DataType(this.P_DataType, this.fLeastSignificantByteFirst);
			return dt.Convert_Bytes_To_FLOAT_Value(ref b, offset);
		}

		public byte[] INT_Value_to_Bytes(long v_int)
		{
			// BIT_MASK containing MASK will be skipped
			E_DataType dt = new E_DataType(this.P_DataType, this.fLeastSignificantByteFirst);
			// No mask is passed here, so bits outside a BIT_MASK are not preserved on the way
			// back.
			return dt.Convert_INT_Value_To_Bytes(ref v_int);
		}

		public byte[] FLOAT_Value_to_Bytes(double v_float)
		{
			E_DataType dt = new E_DataType(this.P_DataType, this.fLeastSignificantByteFirst);
			return dt.Convert_FLOAT_Value_To_Bytes(ref v_float);
		}

		public byte[] PHYS_to_Bytes(string v_phys)
		{
			switch (this.P_DataType)
			{
				// FLOAT32 goes through the float path; every other non-FLOAT64 type is converted
				// as an integer below.
				case E_DataType.Values.T_FLOAT32_IEEE:
					//just return the value at float
					float v_float = this.PHYS_to_FLOAT_Value(v_phys);
					return this.FLOAT_Value_to_Bytes(v_float);
				case E_DataType.Values.T_FLOAT64_IEEE:
					throw new Exception("unexpected: testing for int_UpperLimit on float type");
				case E_DataType.Values.T_UBYTE:
				case E_DataType.Values.T_UWORD:
				case E_DataType.Values.T_ULONG:
				case E_DataType.Values.T_A_UINT64:
				case E_DataType.Values.T_SLONG:
				case E_DataType.Values.T_SWORD:
				case E_DataType.Values.T_SBYTE:
				default:
					//just return converted value at int
					break;
			} //switch

			long v_int = this.PHYS_to_INT_Value(v_phys);

			return this.INT_Value_to_Bytes(v_int);
		}

		public string Bytes_to_HEX_String(byte[] b)
		{
			long ret = this.Bytes_to_INT_Value(b, 0);

			int hex_size = this.Get_DataType_Size();
			// Pads to two hex digits per byte, e.g. a 2-byte UWORD gives four digits.
			return E_DataType.HexCharPrefix + ret.ToString(E_DataType.HexCharFormatString + (hex_size * 2).ToString());
		}

		public string PHYS_to_HEX_String(string v_phys)
		{
			long converted = this.PHYS_to_INT_Value(v_phys);
			int hex_size = this.Get_DataType_Size();
			return E_DataType.HexCharPrefix + converted.ToString(E_DataType.HexCharFormatString + (hex_size * 2).ToString());
		}

		public long PHYS_to_INT_Value(string v_phys)
		{
			if (this.O_Conversion == null)
				return (long)Common.StringToSingle(v_phys);
			else
				return this.O_Conversion.PHYS_to_INT_Value(v_phys);
		}

		public float PHYS_to_FLOAT_Value(string v_phys)
		{
			if (this.O_Conversion == null)
				return (float)Common.StringToSingle(v_phys);
			else
				return (float)this.O_Conversion.PHYS_to_FLOAT_Value(v_phys);
		}

		public string INT_Value_to_PHYS(long v_int)
		{
			if (this.O_Conversion == null)
				return v_int.ToString();
			else
				return this.O_Conversion.INT_Value_to_PHYS(v_int, this.Get_FormatString());
		}
		public string FLOAT_Value_to_PHYS(double v_float)
		{
			if (this.O_Conversion == null)
				return Common.FormatNumber(v_float, this.Get_FormatString());
			else
				return this.O_Conversion.FLOAT_Value_to_PHYS(v_float, this.Get_FormatString());
		}

		public string Bytes_to_PHYS(byte[] b, ushort offset)
		{
			switch (this.P_DataType)
			{
				case E_DataType.Values.T_FLOAT32_IEEE:
					// read protocol as float value
					float v_flt = this.Bytes_to_FLOAT_Value(b, offset);
					return this.FLOAT_Value_to_PHYS(v_flt);

				case E_DataType.Values.T_FLOAT64_IEEE:
					// FLOAT64 has no byte decoder here and yields this text rather than a value.
					return "Unexpected problem here";

				case E_DataType.Values.T_UBYTE:
				case E_DataType.Values.T_UWORD:
				case E_DataType.Values.T_ULONG:
				case E_DataType.Values.T_A_UINT64:
				case E_DataType.Values.T_SLONG:
				case E_DataType.Values.T_SWORD:
				case E_DataType.Values.T_SBYTE:
				default:
					// read protocol as integer value
					long v_int = this.Bytes_to_INT_Value(b, offset);
					return this.INT_Value_to_PHYS(v_int);
			} //switch
		}

		public string DisplayMin()
		{
			string default_min = this.FormattedLowerLimit();
			// Any failure while reading the display range from IF_DATA falls back to the formatted
			// file limit.
			try
			{
				if (this.O_IF_DATA == null)
					return default_min;

				T_IF_DATA.CANAPE_EXT ce = this.O_IF_DATA.Get_CANAPE_EXT();

				if (ce == null)
					return default_min;

				return ce.Get_DISPLAY().min_display_value;
			}
			catch (Exception)
			{
				return default_min;
			}
		}

		public string DisplayMax()
		{
			string default_max = this.FormattedUpperLimit();
			try
			{
				if (this.O_IF_DATA == null)
					return default_max;
				T_IF_DATA.CANAPE_EXT ce = this.O_IF_DATA.Get_CANAPE_EXT();
				if (ce == null)
					return default_max;
				return ce.Get_DISPLAY().max_display_value;
			}
			catch (Exception)
			{
				return default_max;
			}
		}

		/// <summary>
		/// Formatted P_DigitsAfterPoint LowerLimit
		/// </summary>
		public string FormattedLowerLimit()
		{
			return Common.FormatNumber(this.P_LowerLimit, this.Get_FormatString());
		}

		/// <summary>
		/// Formatted P_DigitsAfterPoint UpperLimit
		/// </summary>
		public string FormattedUpperLimit()
		{
			return Common.FormatNumber(this.P_UpperLimit, this.Get_FormatString());
		}

		/// <summary>
		/// A) if no 'PHYS_UNIT' then it reads 'UNIT' from CompuMethod,
		/// B) if there is no valid CompuMethod, it returns "" empty string
		/// This ensures ability to handle both versions
		/// </summary>
		public string Get_Unit()
		{
			T_PHYS_UNIT phys_unit = this.GetParam_PHYS_UNIT();

			// PHYS_UNIT on the measurement wins over the unit of the conversion method.
			if (phys_unit != null)
				return phys_unit.P_Unit;

			if (this.O_Conversion == null)
				// default behavior
				return "";
			else
				// in case 'PHYS_UNIT' is missing in MEAS we will read unit
				// from the 'UNIT' section within the 'Compu_Method'
				return this.O_Conversion.P_Unit;
		}

		public bool Is_Combo()
		{
			if (this.O_Conversion == null)
				return false;

			// Only a TAB_VERB conversion turns the measurement into a value list.
			if (this.O_Conversion.P_ConversionType == E_ConversionType.Values.T_TAB_VERB)
				return true;

			return false;
		}

		public string[] Combo_Values()
		{
			List<string> out_strings = new List<string>();
			if (this.Is_Combo() == false)
				return out_strings.ToArray();

			return this.O_Conversion.O_VTAB.O_VALUE_PAIRS.ToStrings().ToArray();
		}

		public Dictionary<float, string> Combo_Values_Dict()
		{
			if (!this.Is_Combo())
				return null;

			return this.O_Conversion.O_VTAB.O_VALUE_PAIRS.ToDict();
		}

		public int Combo_Index(string v_phys)
		{
			if (!this.Is_Combo())
				return -1;
			string[] cv = this.Combo_Values();
			{
				int id = 0;
				while (id < cv.Length)
				{
					// Only the list entry is trimmed, so the v_phys argument must already be
					// trimmed to match.
					if (cv[id].Trim() == v_phys)
						return id;
					++id;
				}
			}
			return -1;
		}

		/// <summary>
		/// If 'BIT_MASK' is not defined FFFFFFFF will be returned
		/// </summary>
		public uint Get_BitMask()
		{
			T_BIT_MASK bit_mask = this.GetParam_BIT_MASK();
			if (bit_mask == null)
				return uint.MaxValue;

			return bit_mask.P_Mask;
		}

		public bool Has_BitMask()
		{
			return this.GetParam_BIT_MASK() != null;
		}

		/// <summary>
		/// can the variable be changed at runtime?
		/// </summary>
		public bool Is_ReadOnly()
		{
			return this.GetParam_READ_ONLY() != null;
		}

		public int NumberOfValues()
		{
			T_MATRIX_DIM md = this.GetParam_MATRIX_DIM();
			if (md == null)
				return 1;
			// MATRIX_DIM gives the count as x*y*z, e.g. 2*3*1 = 6 values; without it there is one
			// value.
			return md.P_xDim * md.P_yDim * md.P_zDim;
		}

		//'ANCHOR_Internals - structures used place here
		#region Class C_PLOT_VAR
		public class C_PLOT_VAR
		{
			public T_MEASUREMENT CurrentSection { get { return this.s; } }
			private T_MEASUREMENT s;
			/// <summary>
			/// plot line color
			/// </summary>
			public Color PlotColor;
			/// <summary>
			/// Plot line width
			/// </summary>
			public float PlotWidth;
			/// <summary>
			/// Determines the lower limit of the Y axis of the oscilloscope. 
			/// Allows it to be changed independently of P_LowerLimit at A2L Parameter
			/// </summary>
			public decimal PlotYaxisMin;
			/// <summary>
			/// Determines the upper limit of the Y axis of the oscilloscope. 
			/// Allows it to be changed independently of P_UpperLimit at A2L Parameter
			/// </summary>
			public decimal PlotYaxisMax;

			public C_PLOT_VAR(T_MEASUREMENT s)
			{
				this.PlotColor = Color.White;
				this.PlotWidth = 0.5f;

				this.s = s;

				// The limits are clamped already, so these tests never pass and the axis always
				// starts at the file limits.
				this.PlotYaxisMax = (this.s.P_UpperLimit > ASAP2Data.P_UpperLimit_MAX) ?
					-1 : (decimal)this.s.P_UpperLimit;
				this.PlotYaxisMin = (this.s.P_LowerLimit < ASAP2Data.P_LowerLimit_MIN) ?
					-1 : (decimal)this.s.P_LowerLimit;
			} //constructor
		} //'ANCHOR_C_PLOT_VAR
		#endregion

		#region Class C_MATRIX
		public class C_MATRIX : I_BASE_MAP
		{
			public M_AXIS X { get { return null; } }
			public M_AXIS Y { get { return null; } }
			public M_FIXED_AXIS FIXED_X { get { return null; } }
			public M_FIXED_AXIS FIXED_Y { get { return null; } }
			public M_CELLS C { get { return this.o_cell; } }
			public ushort NumRows { get { return this.numRows; } }
			public ushort NumCols { get { return this.numCols; } }
			private M_CELLS o_cell;

			private ushort numRows, numCols;

			public C_MATRIX(T_MEASUREMENT s)
			{
				// Throws NullReferenceException when MATRIX_DIM is absent; only build this for
				// matrix measurements.
				this.numRows = s.GetParam_MATRIX_DIM().P_yDim;
				this.numCols = s.GetParam_MATRIX_DIM().P_xDim;

				// The ushort cast wraps when rows*cols is above 65535.
				this.o_cell = new M_CELLS(s, (ushort)(this.numRows * this.numCols));
			}

			/// <summary>
			///   CHAPTER 2.4.23  MATRIX_DIM Matrix dimension. Must be less than or equal to the size given by ARRAY_SIZE, if it is present.
			/// </summary>
			public byte MaxLength()
			{
				// The cell text length is the only source, so the result is simply C.MaxLength().
				byte ret = 0;

				byte txtLen = this.C.MaxLength();

				if (ret < txtLen)
					ret = txtLen;

				return ret;
			}

			public override string ToString()
			{
				// Refresh first so the text shows current values, not values from an earlier read.
				this.C.RefreshPhysValues();

				byte len = this.MaxLength();

				// Every cell is padded to the widest cell length so the columns line up.
				string ret = "", format = "{0:" + len.ToString() + "} ";

				// iteration for all rows
				for (int i = 0; i < this.NumRows; ++i)
				{
					// Cells are stored row after row, so row i starts at NumCols*i.
					int cnt = (this.NumCols * i);
					for (int j = 0; j < this.NumCols; ++j)
					{
						ret += string.Format(format, this.C.PhysValues[cnt]);
						++cnt;
					}
					ret += '\n';
				}
				return ret;
			}

			public string[] ToStrings()
			{
				string val = this.ToString();
				char[] separator = new char[1];
				separator[0] = (char)10;
				// Split on '\n' that ToString adds after each row; RemoveEmptyEntries drops the
				// empty entry after the last one.
				return val.Split(separator, StringSplitOptions.RemoveEmptyEntries);
			}
		} //'ANCHOR_C_MATRIX
		#endregion
	} //T_MEASUREMENT
}
