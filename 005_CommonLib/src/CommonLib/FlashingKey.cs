/*
 * Issues a short challenge code and checks the unlock code a user types in reply. A seed from 0 to
 * 30 is hashed with MD5 into 32 hex characters, and a 10-character window at a random per-instance
 * offset forms the base code. CheckUnlockCode derives the expected reply from that same window
 * using a fixed salt string. GetBaseCode should come first because the seed is picked there, and
 * the seed is then kept until 12 minutes pass or Reset is called.
 */
using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;

namespace CommonLib
{
    public class FlashingKey
    {
        private int m_Seed;
        private int m_Offset;
        private DateTime m_SeedTime;
        private bool m_Renew;
        private Random m_Random;
        private int m_CodeLength = 10;

        public FlashingKey()
        {
            m_SeedTime = DateTime.Now;
            m_Renew = true;
            m_Random = new Random();
            string EncCodes = EncryptString("1234567880*-+9");
            // EncCodes only supplies a length, which is 32 for any MD5 hex string. The offset
            // therefore falls in 0..20, and Substring(offset, 10) always fits.
            m_Offset = m_Random.Next(0, EncCodes.Length - m_CodeLength - 1);
        }

        public string GetBaseCode()
        {
            if (m_Renew)
            {
                m_SeedTime = DateTime.Now;
                m_Seed = m_Random.Next(31);
                m_Renew = false;
            }
            else
            {
                // The seed changes only when GetBaseCode is called after 12 minutes have passed,
                // and CheckUnlockCode never renews it.
                if (DateTime.Now.Subtract(m_SeedTime).TotalMinutes > 12)
                {
                    m_SeedTime = DateTime.Now;
                    m_Seed = m_Random.Next(31);
                }
            }
            return EncryptString(m_Seed.ToString()).Substring(m_Offset, m_CodeLength);
        }

        private static byte[] GetBytes(string str)
        {
            return Encoding.ASCII.GetBytes(str);
        }

        public bool CheckUnlockCode(string unlock_code)
        {
            unlock_code = unlock_code.Trim();
            if (unlock_code.Length == m_CodeLength)
            {
                string expectedCode = EncryptString(m_Seed.ToString());
                expectedCode = expectedCode.Substring(m_Offset, m_CodeLength);
                byte[] saltBytes = GetBytes("12345678809632080808");
                byte[] expectedBytes = GetBytes(expectedCode);
                byte[] codeBytes = GetBytes(unlock_code);
                // The starting index into the 20-byte salt depends on the first expected
                // character.
                int saltIndex = expectedBytes[0] % saltBytes.Length;
                for (int i = 0; i < m_CodeLength; i++)
                {
                    byte saltByte = saltBytes[saltIndex % saltBytes.Length];
                    // XOR followed by % 19 yields 0..18, so the first branch applies and the byte
                    // lands in 25..43. For example, expected 'A' (65) with salt '1' (49) gives
                    // 65^49 = 112, then 112 % 19 = 17, then 17 + 25 = 42, the character '*'.
                    var codeByte = (byte)((expectedBytes[i] ^ saltByte) % 19);
                    if (codeByte <= 32)
                    {
                        codeByte += 25;
                    }
                    else
                    {
                        codeByte += 33;
                    }
                    // A mismatch at any position rejects the code, so all 10 characters must match
                    // in order.
                    if (codeByte != codeBytes[i])
                    {
                        return false;
                    }
                    saltIndex++;
                }
                return true;
            }
            return false;
        }

        public void Reset()
        {
            m_Renew = true;
        }

        /// <summary>
        /// Function to encrypt string using MD5 hashing algorithm. It returns
        /// hash as hexadecimal string.
        /// </summary>
        /// <param name="Str">String to encrypt</param>
        /// <returns></returns>
        private string EncryptString(string Str)
        {
            MD5 Md5;

            // Create a new instance of the MD5 object.
            Md5 = MD5.Create();

            // Convert input string to byte array.
            byte[] HashBytes = ASCIIEncoding.ASCII.GetBytes(Str);
            // Create MD5 hash.
            byte[] ResultBytes = Md5.ComputeHash(HashBytes);

            // Convert encrypted bytes back to a string.
            StringBuilder Result = new StringBuilder();
            // X2 writes each of the 16 hash bytes as two uppercase hex digits.
            for (int i = 0; i < ResultBytes.Length; i++)
            {
                Result.Append(ResultBytes[i].ToString("X2"));
            }

            return Result.ToString();
        }
    }
}
