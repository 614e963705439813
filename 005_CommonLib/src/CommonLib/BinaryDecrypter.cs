/*
 * Unpacks a protected byte buffer by XORing each byte with an IV byte and a key byte chosen by its
 * position. A decoded header gives the payload length and an expected checksum, and the payload is
 * returned only when CRC_32 reproduces that checksum. A caller builds the object with ASCII key
 * and IV strings (the defaults or its own), passes the encrypted buffer to ProcessBytes and reads
 * the result from Data. Data is an empty array before any call and whenever the input is too
 * short, the length doesn't fit or the checksum differs.
 */
using System;
using System.Text;
using CommonLib.Checksum;

namespace CommonLib
{
    public class BinaryDecrypter
    {
        /// <summary>
        /// c_Trigger is 8. It is the payload's start offset in the input, the slack added in the
        /// length check and a value passed to CRC_32. Inside BitmapDecode it also gives the
        /// position mask 7 and the step 8 / 8 = 1.
        /// </summary>
        private const UInt32 c_Trigger = (32 / 4);  //32-bits / csByteWidth
        private string m_Key = "ALPHA";
        private string m_IV = "SUZY";
        private byte[] m_Keys;
        private byte[] m_IVs;
        private byte[] m_Data = new byte[0];
        public byte[] Data { get { return m_Data; } }
        public BinaryDecrypter()
        {
            Initiate();
        }
        public BinaryDecrypter(string key)
        {
            m_Key = key;
            Initiate();
        }
        public BinaryDecrypter(string key, string iv)
        {
            m_Key = key;
            m_IV = iv;
            Initiate();
        }

        private void Initiate()
        {
            m_Keys = Encoding.ASCII.GetBytes(m_Key);
            m_IVs = Encoding.ASCII.GetBytes(m_IV);
            // The key must encode to exactly 5 ASCII bytes and the IV to exactly 4, otherwise
            // construction throws.
            if (m_Keys.Length != 5) throw new ArgumentOutOfRangeException("key");
            if (m_IVs.Length != 4) throw new ArgumentOutOfRangeException("key");
        }
        public void ProcessBytes(byte[] b)
        {
            BitmapDecrypt(b, ref m_Data);
        }
        private void BitmapDecode(byte[] p_Enc, uint p_LocalOldDataPtr, ref byte[] p_Out, uint p_LocalNewDataPtr, uint p_Len)
        {
            uint NewWL = 0;
            uint MaxLB = p_Len;

            while (NewWL < MaxLB)
            {
                uint localNewPtr = NewWL + p_LocalNewDataPtr;
                uint localOldPtr = NewWL + p_LocalOldDataPtr;
                // The mask keeps the low three bits of the source position, so position 10 selects
                // index 2 in both the IV and key bytes.
                int CompareWL = (int)localOldPtr & (int)(c_Trigger - 1);
                p_Out[(int)localNewPtr] = (byte)(p_Enc[(int)localOldPtr] ^ m_IVs[CompareWL]);
                p_Out[(int)localNewPtr] = (byte)(p_Out[(int)localNewPtr] ^ m_Keys[CompareWL]);
                NewWL += c_Trigger / 8;
            }
        }

        private void BitmapDecrypt(byte[] p_Enc, ref byte[] p_Out)
        {
            byte[] ageBin = new byte[13];
            byte[] lenBin = new byte[13];

            // Inputs shorter than 26 bytes, the two 13-byte header blocks, yield empty output.
            if (p_Enc.Length < lenBin.Length + ageBin.Length)
            {
                p_Out = new byte[0];
                return;
            }

            // Input bytes 0 to 12 decode into the length block and bytes 13 to 25 into the
            // checksum block, and each value is then read from offset 0 of its block.
            BitmapDecode(p_Enc, 0, ref lenBin, 0, 13);
            BitmapDecode(p_Enc, 13, ref ageBin, 0, 13);

            uint InitialLength = MyBuffer.GetULong(ref lenBin, 0, true);
            // The long cast stops the sum wrapping in uint. A payload of InitialLength bytes must
            // fit after offset 8, so a length of 100 needs at least 108 input bytes.
            if ((long)InitialLength + c_Trigger > p_Enc.Length)
            {
                p_Out = new byte[0];
                return;
            }
            uint CalculateSigns = new CRC_32().Compute(p_Enc, InitialLength, c_Trigger);

            uint localValidateSigns = MyBuffer.GetULong(ref ageBin, 0, true);

            if (localValidateSigns != CalculateSigns)
            {
                p_Out = new byte[0];
                return;
            }

            p_Out = new byte[(int)InitialLength];

            // The payload is decoded from input offset 8 into p_Out starting at index 0.
            BitmapDecode(p_Enc, c_Trigger, ref p_Out, 0, InitialLength);
        }
    }
}
