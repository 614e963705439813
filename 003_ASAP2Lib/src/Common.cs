/*
 * Static helpers for float tolerance checks and a quadratic solver, text cleanup that strips
 * comments and blank lines and splits text into words, conversion between enum members and their
 * prefixed names, reading and writing signed, unsigned and IEEE float values in byte arrays with a
 * selectable byte order, and turning printf-like display formats into .NET format strings. The
 * signed byte readers build on the unsigned ones. BYTES_TO_FLOAT builds on two private LSB-first
 * helpers. The format helpers first call getDecimalPlacesFromProjectNoFormat on the raw text, and
 * they fall back to three decimals when it reports 15 or more.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace ASAP2Lib
{
    public static class Common
    {   // Double comparison precision
        /// <summary>
        /// Tolerance for FloatZero; since its arguments are float, in practice only exact zero or
        /// extremely small values fall below it.
        /// </summary>
        public const double FLOAT_ZERO = 1E-12;

        /// <summary>
        /// Decimal counts at or above this are treated as invalid and replaced by the defaults
        /// below.
        /// </summary>
        private const int MAX_DECIMAL_PLACES = 15;
        private const int DEFAULT_DECIMAL_PLACES = 3;
        /// <summary>
        /// printf-like fallback with no width and three decimals; GetFormatExpression turns it into
        /// "F3".
        /// </summary>
        private const string DEFAULT_FORMAT = "%.3";
        public const string default_display_format = DEFAULT_FORMAT;
        public const string HEX_PREFIX = "0X";

        public static bool FloatZero(float n)
        {
            if(Math.Abs(n) < FLOAT_ZERO) return true;
            return false;
        }

        public static bool FloatEqual(float n1, float n2)
        {
            // Equal when the float difference of the two values lies within FLOAT_ZERO of zero.
            return FloatZero(n1 - n2);
        }

        /// <summary>
        /// Returns both roots of a*x^2 + b*x + c = 0 in a two-element array. Example: a=1, b=-3,
        /// c=2 gives d=1 and roots 2 then 1. When a is near zero, the linear root -c/b fills both
        /// slots. When a and b are both near zero, or d is negative, both slots hold 0, so a zero
        /// result does not tell a real root from no real root.
        /// </summary>
        public static float[] SolEq2(float a, float b, float c)
        {
            float[] rv = new float[2];

            if(FloatZero(a))
            {
                if(FloatZero(b))
                    rv[1] = rv[0] = 0;
                else
                    rv[1] = rv[0] = -c/b;
            }
            else
            {   float d = b*b - 4*a*c;
                if(d < 0)
                    rv[1] = rv[0] = 0;
                else
                {   rv[0] = (float)(-b + Math.Sqrt(d))/(2*a);
                    rv[1] = (float)(-b - Math.Sqrt(d))/(2*a);
                }
            }
        
            return rv;
        }

        /// <summary>
        /// Splits on CRLF or LF, drops empty lines and rejoins with CRLF, and the final Trim
        /// removes the last CRLF and any blanks at both ends. Example: "a\n\n b\n" becomes "a\r\n
        /// b". Lines holding only blanks are not empty and stay.
        /// </summary>
        public static void RemoveEmptyLines(ref string t)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            string[] s = t.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries);

            for (int i = 0; i < s.Length; i++)
                sb.Append(s[i] + "\r\n");

            t = sb.ToString().Trim();
        }

        public static bool RemoveComments(ref string t)
        {
            int opc_comment_begin = t.IndexOf("/*");
            while(opc_comment_begin >= 0)
            {   // Search for the closing delimiter
                int opc_comment_end = t.IndexOf("*/");
                if (opc_comment_end == -1) return false;
                if (opc_comment_begin > opc_comment_end - 2) return false;

                t = t.Remove(opc_comment_begin, opc_comment_end - opc_comment_begin + "*/".Length);
                opc_comment_begin = t.IndexOf("/*");
            }

            // Splitting is on CRLF only, so LF-only text counts as one line here and everything
            // after its first // goes. Empty lines are dropped, and each kept line is written back
            // ending in CRLF.
            string[] token_lines = t.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            foreach (string s in token_lines)
            {   int opc_line_comment = s.IndexOf("//");
                if(opc_line_comment >= 0)
                    sb.Append(s.Remove(opc_line_comment));
                else sb.Append(s);
                sb.Append("\r\n");
            }

            t = sb.ToString();

            return true;
        }

        public static System.Collections.Generic.IEnumerable<string> GetWords(string txt)
        {
            // A word is a run of non-blank characters or a quoted string. Quoted strings keep
            // inner blanks, an empty "" gives an empty word, and double quotes are removed from
            // the result.
            Regex rgx = new Regex(@"([^\s""']+)|\""([^\""]*)\""|\'([^\']+)\'", RegexOptions.None);
            // Single-quoted matches keep their quotes, since only double quotes are removed. Two
            // single quotes with nothing between them match nothing, because that form needs at
            // least one character.
            return rgx.Matches(txt).OfType<Match>().Select(m => m.Value.Replace("\"", ""));
        }

        /// <summary>
        /// Parses with the invariant culture, so the decimal separator is always '.', whatever the
        /// host locale. Returns a double and throws FormatException on text that is not a number.
        /// </summary>
        public static double StringToSingle(string s)
        {   return Double.Parse(s, NumberFormatInfo.InvariantInfo);
        }

        /// <summary>
        /// Drops as many leading characters as common_prefix has, without checking that they match
        /// it; e.g. KEY_ASAP2_VERSION with prefix KEY_ gives ASAP2_VERSION.
        /// </summary>
        public static string EnumValueToString<T>(T v, string common_prefix = "") 
        {   return v.ToString().Remove(0, common_prefix.Length);
        }

        /// <summary>
        /// Linear, case-sensitive search of T's members for the name common_prefix + s; throws a
        /// plain Exception when none matches.
        /// </summary>
        public static T StringToEnumValue<T>(string s, string common_prefix = "")
        {
            foreach(object o in Enum.GetValues(typeof(T)))
                if (o.ToString() == common_prefix + s) return (T)o;
            throw new Exception("Invalid input data");
        }

    #region byte parsing
        /// <summary>
        /// Reads the byte as two's complement: values above 127 lose 256, so 0xFF gives -1.
        /// </summary>
        public static sbyte BYTES_TO_SBYTE(ref Byte[] b, UInt16 offset)
        {
            short u = BYTES_TO_UBYTE(ref b, offset);
            if(u > Math.Pow(2,7) - 1) u -= (short)Math.Pow(2,8);
            return (sbyte)u;
        }

        /// <summary>
        /// Same idea on 16 bits: LSB-first bytes FE FF read as 65534, minus 65536 gives -2.
        /// </summary>
        public static Int16 BYTES_TO_SWORD(ref Byte[] b, UInt16 offset, bool least_significant_byte_first = true)
        {
            int u = BYTES_TO_UWORD(ref b, offset, least_significant_byte_first);
            if(u > Math.Pow(2,15) - 1) u -= (int)Math.Pow(2,16);
            return (Int16)u;
        }

        /// <summary>
        /// Reads four bytes as unsigned and maps values above 2^31-1 to negatives by subtracting
        /// 2^32, e.g. FF FF FF FF gives -1.
        /// </summary>
        public static Int32 BYTES_TO_SLONG(ref Byte[] b, UInt16 offset, bool least_significant_byte_first = true)
        {
            long u = BYTES_TO_ULONG(ref b, offset, least_significant_byte_first);
            if (u > Math.Pow(2, 31) - 1) u -= (long)Math.Pow(2, 32);
            return (int)u;
        }

        public static byte BYTES_TO_UBYTE(ref Byte[] b, UInt16 offset)
        {   return b[offset];
        }

        /// <summary>
        /// Weights the two bytes by 1 and 256 in the requested order; bytes 34 12 give 0x1234 =
        /// 4660 LSB-first and 0x3412 MSB-first. offset + 1 must lie inside b.
        /// </summary>
        public static UInt16 BYTES_TO_UWORD(ref Byte[] b, UInt16 offset, bool least_significant_byte_first = true)
        {
            if (least_significant_byte_first)
                return (UInt16)(b[offset] * Math.Pow(256, 0) + b[offset + 1] * Math.Pow(256, 1));
            else return (UInt16)(b[offset + 1] * Math.Pow(256, 0) + b[offset] * Math.Pow(256, 1));
        }

        /// <summary>
        /// Four-byte form: the byte at offset has weight 1 when LSB-first and 256^3 otherwise.
        /// offset + 3 must lie inside b.
        /// </summary>
        public static UInt32 BYTES_TO_ULONG(ref Byte[] b, UInt16 offset, bool least_significant_byte_first = true)
        {
            if (least_significant_byte_first)
                return (UInt32)(b[offset] * Math.Pow(256, 0) + b[offset + 1] * Math.Pow(256, 1) +
                                b[offset + 2] * Math.Pow(256, 2) + b[offset + 3] * Math.Pow(256, 3));
            else return (UInt32)(b[offset + 3] * Math.Pow(256, 0) + b[offset + 2] * Math.Pow(256, 1) +
                                 b[offset + 1] * Math.Pow(256, 2) + b[offset]     * Math.Pow(256, 3));
        }

        /// <summary>
        /// Returns the float value of the next 32-bits in the byte stream with the
        /// least significant byte first, IEEE-format
        /// </summary>
        private static unsafe float getFloatLsbFirstCitt(byte[] bytes, int offset)
        {
            uint b = getDwordLsbFirst(bytes, offset);
            // The assembled integer's bit pattern is reused unchanged as an IEEE 754 single; e.g.
            // bytes 00 00 80 3F give 0x3F800000, which is 1.0.
            return *((float*)&b);
        }

        /// <summary>
        /// Returns the double-word (32-bit value) starting at the next byte in the byte stream with the
        /// least significant byte first
        /// </summary>
        private static UInt32 getDwordLsbFirst(byte[] bytes, int offset)
        {
            // The byte at offset lands in bits 0-7 and the one at offset + 3 in bits 24-31,
            // whatever the host byte order.
            return ((uint)bytes[0 + offset] << 0
                | (uint)bytes[1 + offset] << 8
                | (uint)bytes[2 + offset] << 16
                | (uint)bytes[3 + offset] << 24);
        }

        public static float BYTES_TO_FLOAT(ref Byte[] b, UInt16 offset, bool least_significant_byte_first = true)
        {
            // For MSB-first input the four bytes are reversed in the caller's array itself. b
            // therefore stays in LSB-first order after the call, and a second MSB-first read of
            // the same bytes sees them swapped back.
            if(!least_significant_byte_first)
                System.Array.Reverse(b, offset, 4);

            return getFloatLsbFirstCitt(b, offset);
        }

        public static Byte[] FloatValueToByteArray(double d, int size, bool least_significant_byte_first)
        {
            // Narrows d to float and returns its four IEEE bytes. BitConverter yields host order,
            // which is reversed when it differs from the requested order.
            float f = (float)d;
            if(least_significant_byte_first == BitConverter.IsLittleEndian)
                return BitConverter.GetBytes(f);
            else return BitConverter.GetBytes(f).Reverse().ToArray();
        }

        /// <summary>
        /// Writes d as a size-byte integer. A negative value is first shifted by 256^size into
        /// two's complement; e.g. -1 with size 2 becomes 65535, bytes FF FF. Fractions are cut
        /// toward zero by the long cast.
        /// </summary>
        public static Byte[] IntValueToByteArray(double d, int size, bool least_significant_byte_first)
        {
            Byte[] data = new Byte[size];

            double v = d;
            if(v < 0)
                d = d + Math.Pow(256, size);

            long n = (long)d;
            // Takes bytes from the highest weight 256^(size-1) down. Example: 258 with size 2,
            // LSB-first. At i=1, c=1 goes into data[1] and n becomes 2; at i=0, c=2 goes into
            // data[0]; the result is 02 01.
            for(int i = size - 1; i >= 0; i--)
            {   long c = (long)((n)/Math.Pow(256, i));
                // A value too large for size bytes saturates at 255 instead of wrapping in the
                // byte cast.
                if(c > 255) c = 255;

                int k = i;
                // For MSB-first order the byte of weight 256^i goes to the mirrored index, so the
                // highest weight lands at index 0.
                if(!least_significant_byte_first)
                    k = size - 1 - i;
                data[k] = (byte)c;
                n -= (long)(data[k]*Math.Pow(256, i));
            }

            return data;
        }
    #endregion

        public static string FixDegreeChar(string s)
        {
            return s;
        }

        /// <summary>
        /// Only space, tab, CR and LF count; other whitespace such as form feed does not.
        /// </summary>
        public static bool IsSpacer(char c)
        {
            char[] spacers = { ' ', '\t', '\r', '\n' };
            foreach(char s in spacers)
                if (c == s) return true;

            return false;
        }

        public static string GetFormatExpression(string format_string)
        {
            // Runs on the raw text first, so a non-numeric decimal part already throws here. A
            // count of 15 or more, e.g. %4.20, switches to %.3 and gives F3.
            byte n = getDecimalPlacesFromProjectNoFormat(format_string);
            if(n >= MAX_DECIMAL_PLACES) format_string = DEFAULT_FORMAT;

            // Leading blanks, quotes and percent signs go, but a closing quote stays. It then
            // counts as the non-digit last character dropped below; e.g. "%6.2" in quotes yields
            // F2.
            string a = format_string.Trim().TrimStart('"', '%');

            int opc = a.IndexOf('.');
            if(opc == -1) return "";

            string s_width;
            // A dot in first place, as in %.3, gives width 0.
            if(opc == 0) s_width = "0";
            else s_width = a.Substring(0, opc);

            string s_decimal_places;
            // A trailing digit keeps the whole tail as the decimal count; otherwise the last
            // character is dropped.
            if(a[a.Length - 1] >= '0' && a[a.Length - 1] <= '9')
                s_decimal_places = a.Substring(opc + 1, a.Length - opc - 1);
            else s_decimal_places = a.Substring(opc + 1, a.Length - opc - 2);

            // byte.Parse throws FormatException on non-digit text and OverflowException above 255.
            int width = byte.Parse(s_width);
            int decimal_places = byte.Parse(s_decimal_places);

            // Example: input %8.3 gives "F3"; the width has no .NET counterpart.
            return "F" + decimal_places.ToString();
        }

        /// <summary>
        /// Like GetFormatExpression, but after trimming the text must start with a double quote, or
        /// "" is returned, and the result keeps a printf-like % form. Example: 8.3 in quotes leaves
        /// 8.3 plus the closing quote, which is dropped, giving %3.
        /// </summary>
        public static string GetFormatExpressionForMaps(string format_string)
        {
            byte n = getDecimalPlacesFromProjectNoFormat(format_string);
            if(n >= MAX_DECIMAL_PLACES) format_string = DEFAULT_FORMAT;

            string a = format_string.Trim();
            if(!a.StartsWith("\"")) return "";
            a = a.Remove(0, 1);

            int opc = a.IndexOf('.');
            if(opc == -1) return "";

            string s_width;
            if(opc == 0) s_width = "0";
            else s_width = a.Substring(0, opc);

            string s_decimal_places;
            if(a[a.Length - 1] >= '0' && a[a.Length - 1] <= '9')
                s_decimal_places = a.Substring(opc + 1, a.Length - opc - 1);
            else s_decimal_places = a.Substring(opc + 1, a.Length - opc - 2);

            // The result is discarded, but a non-numeric width still throws here.
            byte.Parse(s_width);
            int decimal_places = byte.Parse(s_decimal_places);

            return "%" + decimal_places.ToString();
        }

        /// <summary>
        /// Decimal count from the format text, with counts of 15 or more replaced by 3; text
        /// without a dot gives 0.
        /// </summary>
        public static byte GetDecimalPlaces(string format_string)
        {
            byte n = getDecimalPlacesFromProjectNoFormat(format_string);
            if (n >= MAX_DECIMAL_PLACES) n = DEFAULT_DECIMAL_PLACES;
            return n;
        }

        /// <summary>
        /// Returns 0 when the text lacks a dot. A non-numeric decimal
        /// part throws.
        /// </summary>
        static byte getDecimalPlacesFromProjectNoFormat(string a)
        {   a = a.Trim().TrimStart('"', '%');
        
            int opc = a.IndexOf('.');
            if(opc == -1) return 0;

            // Distance of the last character from '/', the character just before '0', so it is 1
            // to 10 exactly when the last character is a digit. A digit keeps the whole tail after
            // the dot as the count. Any other last character, such as the f in %8.3f, is dropped,
            // giving 3.
            int displ_characters_count = Convert.ToInt32(a[a.Length - 1]) - Convert.ToInt32('/');
            string s_decimal_places;
            if(displ_characters_count >= 1 && displ_characters_count <= 10)
                s_decimal_places = a.Substring(opc + 1, a.Length - opc - 1);
            else s_decimal_places = a.Substring(opc + 1, a.Length - opc - 2);

            return byte.Parse(s_decimal_places);
        }

        public static string FormatNumber(double num, string format_string)
        {
            // Formats with the expression from GetFormatExpression under the current culture, then
            // replaces every '.' in the result with Strings.COMMA.
            return String.Format("{0:" + GetFormatExpression(format_string) + "}", num)   
                    .Replace(".", Strings.COMMA);
        }
    }
}
