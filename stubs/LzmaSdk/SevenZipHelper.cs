// Stand-in for the LZMA SDK's SevenZipHelper (not served): the LZMA work is handed on to SharpCompress.
// Data is in the .lzma (LZMA-alone) layout: 5 property bytes, the length as 8 bytes little-endian, the stream.
using System;
using System.IO;
using SharpCompress.Compressors.LZMA;

namespace SevenZip.Compression.LZMA
{
    public static class SevenZipHelper
    {
        public static byte[] Compress(byte[] input)
        {
            MemoryStream packed = new MemoryStream();
            byte[] properties;
            using (LzmaStream lzma = new LzmaStream(new LzmaEncoderProperties(), false, packed))
            {
                properties = lzma.Properties;
                lzma.Write(input, 0, input.Length);
            }
            MemoryStream output = new MemoryStream();
            output.Write(properties, 0, 5);
            output.Write(BitConverter.GetBytes((long)input.Length), 0, 8);
            byte[] data = packed.ToArray();
            output.Write(data, 0, data.Length);
            return output.ToArray();
        }

        public static byte[] Decompress(byte[] input)
        {
            byte[] properties = new byte[5];
            Array.Copy(input, properties, 5);
            long length = BitConverter.ToInt64(input, 5);
            byte[] output = new byte[length];
            using (LzmaStream lzma = new LzmaStream(properties, new MemoryStream(input, 13, input.Length - 13), input.Length - 13, length))
            {
                int done = 0, n;
                while (done < length && (n = lzma.Read(output, done, (int)length - done)) > 0) done += n;
            }
            return output;
        }
    }
}
