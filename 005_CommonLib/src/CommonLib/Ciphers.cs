/*
 * Implements the 32-bit KeeLoq block cipher with a 64-bit key. Encrypt runs 528 rounds, each
 * shifting the block right and putting one computed bit into bit 31. Decrypt runs the same rounds
 * backwards, shifting left and using the key bits in reverse order.
 */
using System;

namespace CommonLib
{
    public class Ciphers
    {
        public Ciphers() { }

        public class KeeLoq
        {
            private UInt64 _key;
            /// <summary>
            /// Used only as a 32-bit table: Fx builds an index from 0 to 31, and KeyBit picks that
            /// bit.
            /// </summary>
            private const uint fixed_key = 0x3A5C742E;

            public KeeLoq(UInt64 key)
            {
                _key = key;
            }

            /// <summary>
            /// Packs five bits of a, at positions b, c, e, f and g, into an index from 0 to 31,
            /// with b as the lowest bit.
            /// </summary>
            private static uint Fx(uint a, uint b, uint c, uint e, uint f, uint g)
            {
                return KeyBit(a, b) +
                       KeyBit(a, c) * 2 +
                       KeyBit(a, e) * 4 +
                       KeyBit(a, f) * 8 +
                       KeyBit(a, g) * 16;
            }

            private static uint KeyBit(UInt64 a, uint b)
            {
                return (uint)((a >> (int)b) & 1);
            }

            public UInt32 Encrypt(UInt32 data)
            {
                const UInt32 rounds = 528;
                UInt32 result = data;
                for (UInt32 round = 0; round < rounds; round++)
                { 
                    result = (result >> 1) ^ 
                        (   KeyBit(result, 0) ^ 
                            KeyBit(result, 16) ^
                            KeyBit(_key, (round) & 0x3f) ^ 
                            KeyBit(fixed_key, Fx(result, 1, 9, 20, 26, 31))
                        ) << 31;                    
                }
                return result;
            }

            public UInt32 Decrypt(UInt32 data)
            {
                const UInt32 rounds = 528;
                UInt32 result = data;
                for (UInt32 round = 0; round < rounds ; round++)
                {
                    // Undoes one Encrypt round. Round 0 reads key bit (527 & 63) = 15, which is
                    // the bit that Encrypt's last round, 527, used.
                    result = ((result << 1) ^
                        (KeyBit(result, 31) ^
                        KeyBit(result, 15) ^
                        KeyBit(_key, ((rounds-1) - round) & 0x3F) ^
                        KeyBit(fixed_key, Fx(result, 0, 8, 19, 25, 30))));
                }
                return result;
            }


        }

    }
}
