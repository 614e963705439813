/*
 * RSA helpers over BouncyCastle, each using PKCS#1 v1.5 padding through Pkcs1Encoding around a raw
 * RsaEngine. Keys travel as Base64 DER strings: SubjectPublicKeyInfo for public keys and PKCS#8
 * PrivateKeyInfo for private keys, which is the format GenerateKeyPair produces. Every call parses
 * its key afresh, so no key state is shared between calls. String overloads use UTF-8 text with
 * Base64 ciphertext, while byte overloads work on raw bytes. RsaDecryptLongWithPublic reverses
 * private-key encryption over ciphertext made of several concatenated blocks.
 */
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Encodings;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;
using System;
using System.Collections.Generic;
using System.Text;

namespace M48Lib.Utils
{
  public static class TFRSAEncryption
  {
    /// <summary>
    /// Splits the input into block_len-sized slices and decrypts each slice separately. Each slice
    /// must be one whole RSA ciphertext, so block_len has to equal the key's modulus size in bytes.
    /// For example, 600 bytes with block_len 256 gives 600/256 = 2 full blocks, and the remainder
    /// 88 adds a third. An empty input yields zero blocks and an empty array, while a block_len of
    /// 0 throws DivideByZeroException.
    /// </summary>
    public static byte[] RsaDecryptLongWithPublic(byte[] b0, string serializedPublic, int block_len = 256) {
      int blockLength = block_len;
      int blockCount = b0.Length / blockLength;
      if (b0.Length % blockLength != 0) {
        blockCount++;
      }
      List<byte> list = new List<byte>();
      int offset = 0;
      for (int i = 0; i < blockCount; i++) {
        // The remaining byte count is capped at block_len, so only the final slice can be shorter.
        int size = b0.Length - i * blockLength;
        if (size > blockLength) {
          size = blockLength;
        }
        byte[] bytesToDecrypt = new byte[size];
        Array.Copy(b0, offset, bytesToDecrypt, 0, size);
        byte[] collection = TFRSAEncryption.RsaDecryptWithPublic(bytesToDecrypt, serializedPublic);
        list.AddRange(collection);
        offset += size;
      }
      return list.ToArray();
    }
    public static TFRSAEncryption.SerializedKeyPair GenerateKeyPair()
    {
      RsaKeyPairGenerator rsaKeyPairGenerator = new RsaKeyPairGenerator();
      // The key size comes from the lookup, and SecureRandom supplies the randomness.
      rsaKeyPairGenerator.Init(new KeyGenerationParameters(new SecureRandom(), NumberLookup.bxr(66)));
      AsymmetricCipherKeyPair asymmetricCipherKeyPair = rsaKeyPairGenerator.GenerateKeyPair();
      string priv = Convert.ToBase64String(PrivateKeyInfoFactory.CreatePrivateKeyInfo(asymmetricCipherKeyPair.Private).ToAsn1Object().GetDerEncoded());
      string pub = Convert.ToBase64String(SubjectPublicKeyInfoFactory.CreateSubjectPublicKeyInfo(asymmetricCipherKeyPair.Public).ToAsn1Object().GetDerEncoded());
      return new TFRSAEncryption.SerializedKeyPair(priv, pub);
    }

    /// <summary>
    /// ProcessBlock handles one block only, so the input may be at most the modulus length minus 11
    /// padding bytes; longer input throws.
    /// </summary>
    public static string RsaEncryptWithPublic(string clearText, string serializedPublic)
    {
      RsaKeyParameters rsaKeyParameters = (RsaKeyParameters)PublicKeyFactory.CreateKey(Convert.FromBase64String(serializedPublic));
      byte[] bytes = Encoding.UTF8.GetBytes(clearText);
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(true, rsaKeyParameters);
      return Convert.ToBase64String(pkcs1Encoding.ProcessBlock(bytes, 0, bytes.Length));
    }

    public static byte[] RsaEncryptWithPublic(byte[] bytesToEncrypt, string serializedPublic)
    {
      RsaKeyParameters rsaKeyParameters = (RsaKeyParameters)PublicKeyFactory.CreateKey(Convert.FromBase64String(serializedPublic));
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(true, rsaKeyParameters);
      return pkcs1Encoding.ProcessBlock(bytesToEncrypt, 0, bytesToEncrypt.Length);
    }

    /// <summary>
    /// With a private key in encrypt mode, Pkcs1Encoding applies block type 1 padding, which the
    /// RsaDecryptWithPublic methods can then remove.
    /// </summary>
    public static string RsaEncryptWithPrivate(string clearText, string serializedPrivate)
    {
      RsaPrivateCrtKeyParameters rsaPrivateCrtKeyParameters = (RsaPrivateCrtKeyParameters)PrivateKeyFactory.CreateKey(Convert.FromBase64String(serializedPrivate));
      byte[] bytes = Encoding.UTF8.GetBytes(clearText);
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(true, rsaPrivateCrtKeyParameters);
      return Convert.ToBase64String(pkcs1Encoding.ProcessBlock(bytes, 0, bytes.Length));
    }

    public static byte[] RsaEncryptWithPrivate(byte[] bytesToEncrypt, string serializedPrivate)
    {
      RsaPrivateCrtKeyParameters rsaPrivateCrtKeyParameters = (RsaPrivateCrtKeyParameters)PrivateKeyFactory.CreateKey(Convert.FromBase64String(serializedPrivate));
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(true, rsaPrivateCrtKeyParameters);
      return pkcs1Encoding.ProcessBlock(bytesToEncrypt, 0, bytesToEncrypt.Length);
    }

    public static string RsaDecryptWithPrivate(string base64Input, string serializedPrivate)
    {
      RsaPrivateCrtKeyParameters rsaPrivateCrtKeyParameters = (RsaPrivateCrtKeyParameters)PrivateKeyFactory.CreateKey(Convert.FromBase64String(serializedPrivate));
      byte[] bytesToDecrypt = Convert.FromBase64String(base64Input);
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(false, rsaPrivateCrtKeyParameters);
      return Encoding.UTF8.GetString(pkcs1Encoding.ProcessBlock(bytesToDecrypt, 0, bytesToDecrypt.Length));
    }

    public static byte[] RsaDecryptWithPrivate(byte[] bytesToDecrypt, string serializedPrivate)
    {
      RsaPrivateCrtKeyParameters rsaPrivateCrtKeyParameters = (RsaPrivateCrtKeyParameters)PrivateKeyFactory.CreateKey(Convert.FromBase64String(serializedPrivate));
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(false, rsaPrivateCrtKeyParameters);
      return pkcs1Encoding.ProcessBlock(bytesToDecrypt, 0, bytesToDecrypt.Length);
    }

    /// <summary>
    /// Inverse of RsaEncryptWithPrivate for a single block; the recovered bytes are decoded as
    /// UTF-8.
    /// </summary>
    public static string RsaDecryptWithPublic(string base64Input, string serializedPublic)
    {
      RsaKeyParameters rsaKeyParameters = (RsaKeyParameters)PublicKeyFactory.CreateKey(Convert.FromBase64String(serializedPublic));
      byte[] bytesToDecrypt = Convert.FromBase64String(base64Input);
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(false, rsaKeyParameters);
      return Encoding.UTF8.GetString(pkcs1Encoding.ProcessBlock(bytesToDecrypt, 0, bytesToDecrypt.Length));
    }

    public static byte[] RsaDecryptWithPublic(byte[] bytesToDecrypt, string serializedPublic)
    {
      RsaKeyParameters rsaKeyParameters = (RsaKeyParameters)PublicKeyFactory.CreateKey(Convert.FromBase64String(serializedPublic));
      Pkcs1Encoding pkcs1Encoding = new Pkcs1Encoding(new RsaEngine());
      pkcs1Encoding.Init(false, rsaKeyParameters);
      return pkcs1Encoding.ProcessBlock(bytesToDecrypt, 0, bytesToDecrypt.Length);
    }

    /// <summary>
    /// Pairs the two Base64 key strings. Note that the constructor takes the private key first.
    /// </summary>
    public class SerializedKeyPair
    {
      private string serializedPublic;
      private string serializedPrivate;

      public string SerializedPublic
      {
        get
        {
          return this.serializedPublic;
        }
        set
        {
          this.serializedPublic = value;
        }
      }

      public string SerializedPrivate
      {
        get
        {
          return this.serializedPrivate;
        }
        set
        {
          this.serializedPrivate = value;
        }
      }

      public SerializedKeyPair(string priv, string pub)
      {
        this.SerializedPrivate = priv;
        this.SerializedPublic = pub;
      }
    }
  }
}
