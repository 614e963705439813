/*
 * Serializes primitive values to byte arrays in whichever byte order the caller asks for,
 * regardless of the machine's own order. Each overload gets the machine-order bytes from
 * System.BitConverter and passes them through one shared reversal helper.
 */
using System;
using System.Text;

namespace CommonLib {
    public static class BitEndianConverter {
        /// <summary>
        /// A bool encodes to a single byte, so reversing it has no effect and both orders return
        /// the same array.
        /// </summary>
        public static byte[] GetBytes(bool value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(char value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(double value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(float value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(int value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(long value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(short value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(uint value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(ulong value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        public static byte[] GetBytes(ushort value, bool littleEndian) {
            return EndianAwareCopy(BitConverter.GetBytes(value), littleEndian);
        }

        /// <summary>
        /// Reverses the array in place only when the requested order differs from the machine's.
        /// For example, int 1 with littleEndian false on a little-endian machine turns [1,0,0,0]
        /// into [0,0,0,1]. The array comes fresh from BitConverter.GetBytes, so nothing else sees
        /// the reversal.
        /// </summary>
        private static byte[] EndianAwareCopy(byte[] array, bool littleEndian) {
            if (littleEndian != BitConverter.IsLittleEndian) {
                Array.Reverse(array);
            }
            return array;
        }
    }
}
