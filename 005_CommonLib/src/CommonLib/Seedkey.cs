using System;
using System.Text;

namespace CommonLib
{
	public class SeedKey
	{
		private byte[] SecretCode;

		public SeedKey(string unlock_string, bool is_hex_values)
		{
			if (is_hex_values)
			{
				string[] array = unlock_string.Split(new char[]
				{
					','
				}, StringSplitOptions.RemoveEmptyEntries);
				this.SecretCode = new byte[array.Length];
				for (int i = 0; i < array.Length; i++)
				{
					this.SecretCode[i] = Convert.ToByte(array[i], 16);
				}
			}
			else
			{
				this.SecretCode = SeedKey.StringToByteArray(unlock_string);
			}
		}

		public SeedKey(byte[] unlock_bytes)
		{
			this.SecretCode = unlock_bytes;
		}

		private static byte[] StringToByteArray(string str)
		{
			return Encoding.ASCII.GetBytes(str);
		}

		public bool ComputeKey(uint seed, out uint key)
		{
			byte[] array = new byte[4];
			byte[] array2 = new byte[6];
			byte[] result = array2;
			byte[] array3 = array;
			array3[0] = (byte)(seed & 255u);
			array3[1] = (byte)(seed >> 8 & 255u);
			array3[2] = (byte)(seed >> 16 & 255u);
			array3[3] = (byte)(seed >> 24 & 255u);
			key = 0u;
			if (!this.ComputeKey(array, ref result))
			{
				return false;
			}
			key += (uint)result[0];
			key += (uint)((uint)result[1] << 8);
			key += (uint)((uint)result[2] << 16);
			key += (uint)((uint)result[3] << 24);
			return true;
		}

		/// <summary>
		/// Key of a CCP GET_SEED reply: the 4 seed bytes XOR the secret code, read round from
		/// index seed[0]; the last 2 of the 6 key bytes are 0.
		/// </summary>
		public bool ComputeKey(byte[] b_seed, ref byte[] b_key)
		{
			if (b_seed.Length != 4)
			{
				return false;
			}
			if (b_key.Length != 6)
			{
				return false;
			}
			int num = this.SecretCode.Length;
			int num2 = (int)b_seed[0] % num;
			for (int i = 0; i < 4; i++)
			{
				byte b = this.SecretCode[num2 % num];
				b_key[i] = (byte)((int)b_seed[i] ^ (int)b);
				num2++;
			}
			b_key[4] = 0;
			b_key[5] = 0;
			return true;
		}
	}
}
