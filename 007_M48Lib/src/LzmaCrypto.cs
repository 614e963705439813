/*
 * Turns text into a Base64 string by LZMA-compressing it and then encrypting it with Triple DES,
 * and undoes those steps in reverse order on read. There are two pairs of entry points. One pair
 * uses the fixed Key and IV fields and a file on disk. The other takes its key and IV characters
 * from a caller-supplied string. The private Decrypt and Encrypt helpers do the cipher work for
 * the file pair, and Decrypt also serves DecryptWithKeyText.
 */
using SevenZip.Compression.LZMA;
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

internal static class LzmaCrypto
{
	/// <summary>
	/// Key used by both SaveCompressedEncrypted and ReadCompressedEncrypted; a file written with it
	/// can be read back only while this array stays unchanged.
	/// </summary>
	private static byte[] Key = new byte[]
	{
		0x01,
		0x02,
		0x03,
		0x04,
		0x05,
		0x06,
		0x07,
		0x08,
		0x09,
		0x0A,
		0x0B,
		0x0C,
		0x0D,
		0x0E,
		0x0F,
		0x10,
		0x11,
		0x12,
		0x13,
		0x14,
		0x15,
		0x16,
		0x17,
		0x18
	};
	/// <summary>
	/// IV paired with Key; Triple DES works on 8-byte blocks, so the IV must match that block size.
	/// </summary>
	private static byte[] IV = new byte[]
	{
		0x01,
		0x02,
		0x03,
		0x04,
		0x05,
		0x06,
		0x07,
		0x08
	};
	/// <summary>
	/// Pushes data through a Triple DES decryptor into a memory stream and returns the plaintext
	/// bytes; a CryptographicException is swallowed and null is returned instead, so callers must
	/// expect null.
	/// </summary>
	private static byte[] Decrypt(byte[] data, byte[] key, byte[] iv)
	{
		TripleDESCryptoServiceProvider tripleDESCryptoServiceProvider = new TripleDESCryptoServiceProvider();
		MemoryStream memoryStream = new MemoryStream();
		byte[] result = null;
		try
		{
			CryptoStream cryptoStream = new CryptoStream(memoryStream, tripleDESCryptoServiceProvider.CreateDecryptor(key, iv), CryptoStreamMode.Write);
			cryptoStream.Write(data, 0, data.Length);
			// FlushFinalBlock must run before ToArray because the last block and its padding are
			// processed only here; reading the stream earlier would drop the tail.
			cryptoStream.FlushFinalBlock();
			result = memoryStream.ToArray();
			memoryStream.Close();
			cryptoStream.Close();
		}
		catch (CryptographicException)
		{
		}
		return result;
	}
	/// <summary>
	/// Mirror of Decrypt using an encryptor, with the same null result when a
	/// CryptographicException occurs.
	/// </summary>
	private static byte[] Encrypt(byte[] data, byte[] key, byte[] iv)
	{
		TripleDESCryptoServiceProvider tripleDESCryptoServiceProvider = new TripleDESCryptoServiceProvider();
		MemoryStream memoryStream = new MemoryStream();
		byte[] result = null;
		try
		{
			CryptoStream cryptoStream = new CryptoStream(memoryStream, tripleDESCryptoServiceProvider.CreateEncryptor(key, iv), CryptoStreamMode.Write);
			cryptoStream.Write(data, 0, data.Length);
			cryptoStream.FlushFinalBlock();
			result = memoryStream.ToArray();
			memoryStream.Close();
			cryptoStream.Close();
		}
		catch (CryptographicException)
		{
		}
		return result;
	}
	/// <summary>
	/// Encodes text with the code page given by NumberLookup.bxr(32), compresses it, encrypts it
	/// with the fixed Key and IV, and writes Base64 text to path; every exception is caught, so a
	/// failed save gives the caller no signal.
	/// </summary>
	internal static void SaveCompressedEncrypted(string path, string text)
	{
		try
		{
			byte[] bytes = Encoding.GetEncoding(NumberLookup.bxr(32)).GetBytes(text);
			byte[] array = SevenZipHelper.Compress(bytes);
			byte[] bytes2 = LzmaCrypto.Encrypt(array, LzmaCrypto.Key, LzmaCrypto.IV);
			string contents = Convert.ToBase64String(bytes2);
			File.WriteAllText(path, contents);
		}
		catch (Exception)
		{
		}
	}
	/// <summary>
	/// Reverse of SaveCompressedEncrypted: decode Base64, decrypt, decompress, then decode with the
	/// same code page; any failure, including a missing file or a null from Decrypt, ends in an
	/// empty string, so empty means both no content and unreadable.
	/// </summary>
	internal static string ReadCompressedEncrypted(string path)
	{
		try
		{
			byte[] array = Convert.FromBase64String(File.ReadAllText(path));
			byte[] array2 = LzmaCrypto.Decrypt(array, LzmaCrypto.Key, LzmaCrypto.IV);
			byte[] array3 = SevenZipHelper.Decompress(array2);
			return Encoding.GetEncoding(NumberLookup.bxr(32)).GetString(array3);
		}
		catch (Exception)
		{
			return "";
		}
	}
	/// <summary>
	/// The key is the first NumberLookup.bxr(60) characters of keyText and the IV is the next
	/// NumberLookup.bxr(9) characters, each converted to bytes as ASCII; a keyText too short for
	/// these Substring calls throws, and the catch turns that into an empty string.
	/// </summary>
	internal static string DecryptWithKeyText(byte[] data, string keyText)
	{
		try
		{
			string s = keyText.Substring(0, NumberLookup.bxr(60));
			string text = keyText.Substring(NumberLookup.bxr(60), NumberLookup.bxr(9));
			byte[] bytes = Encoding.ASCII.GetBytes(s);
			byte[] bytes2 = Encoding.ASCII.GetBytes(text);
			byte[] array = LzmaCrypto.Decrypt(data, bytes, bytes2);
			byte[] array2 = SevenZipHelper.Decompress(array);
			return Encoding.ASCII.GetString(array2);
		}
		catch (Exception)
		{
			return "";
		}
	}
	/// <summary>
	/// Splits keyText the same way as DecryptWithKeyText, so both sides must be given the same
	/// keyText; here only CryptographicException is caught, so a null or short keyText throws out
	/// of this method.
	/// </summary>
	internal static string EncryptWithKeyText(string plainText, string keyText)
	{
		byte[] data = SevenZipHelper.Compress(Encoding.ASCII.GetBytes(plainText));
		string s = keyText.Substring(0, NumberLookup.bxr(60));
		string text = keyText.Substring(NumberLookup.bxr(60), NumberLookup.bxr(9));
		byte[] bytes = Encoding.ASCII.GetBytes(s);
		byte[] bytes2 = Encoding.ASCII.GetBytes(text);
		TripleDESCryptoServiceProvider tripleDESCryptoServiceProvider = new TripleDESCryptoServiceProvider();
		MemoryStream memoryStream = new MemoryStream();
		byte[] inArray = null;
		try
		{
			CryptoStream cryptoStream = new CryptoStream(memoryStream, tripleDESCryptoServiceProvider.CreateEncryptor(bytes, bytes2), CryptoStreamMode.Write);
			cryptoStream.Write(data, 0, data.Length);
			cryptoStream.FlushFinalBlock();
			inArray = memoryStream.ToArray();
			memoryStream.Close();
			cryptoStream.Close();
		}
		catch (CryptographicException)
		{
			return "";
		}
		return Convert.ToBase64String(inArray);
	}
}
