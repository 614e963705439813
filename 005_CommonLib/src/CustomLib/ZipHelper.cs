using CommonLib;
using Ionic.Zip;
using Ionic.Zlib;
using Ionic.Crc;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace CustomLib
{
    public class ZipHelper
    {
        /// <summary>
        /// Only an archive with exactly one entry is read; any other entry count returns an empty
        /// string. The text is read as UTF-8, as the workspace and dump files are written.
        /// </summary>
        public static string UnzipText(string p_filename, string p_password)
        {
            ZipFile _zip = new ZipFile(p_filename);

            byte[] _buffer;
            // The password has to be set before OpenReader so the entry can be decrypted.
            _zip.Password = p_password;
            _zip.Encryption = EncryptionAlgorithm.WinZipAes256;
            if (_zip.Entries.Count == 1)
            {
                ZipEntry _entry = _zip[0];
                CrcCalculatorStream _stream = _entry.OpenReader();

                // ReadBytes reads on until it has the whole entry, as one Read need not.
                _buffer = new BinaryReader(_stream).ReadBytes((int)_stream.Length);
            }
            else
            {
                return "";
            }

            return System.Text.Encoding.UTF8.GetString(_buffer);
        }

        /// <summary>
        /// Same single-entry rule as UnzipText, but other entry counts return null, so callers must
        /// check for it.
        /// </summary>
        public static Stream UnzipBinary(string p_filename, string p_password)
        {
            ZipFile _zip = new ZipFile(p_filename);

            byte[] _buffer;
            _zip.Password = p_password;
            _zip.Encryption = EncryptionAlgorithm.WinZipAes256;
            if (_zip.Entries.Count == 1)
            {
                ZipEntry _entry = _zip[0];
                CrcCalculatorStream _stream = _entry.OpenReader();

                // ReadBytes reads on until it has the whole entry, as one Read need not.
                _buffer = new BinaryReader(_stream).ReadBytes((int)_stream.Length);
            }
            else
            {
                return null;
            }

            return new MemoryStream(_buffer);
        }

        /// <summary>
        /// Builds a new archive with one AES-256 entry at the root and saves it over any existing
        /// file of that name.
        /// </summary>
        public static void ZipBinary(string p_filename, string p_password, byte[] p_bytearray, string p_entryname)
        {
            ZipFile _zip = new ZipFile();
            _zip.Password = p_password;
            _zip.Encryption = EncryptionAlgorithm.WinZipAes256;
            _zip.AddEntry(p_entryname, p_bytearray);

            _zip.Save(p_filename);
        }
    }
}
