// Stand-in for the LCAN (CCP over LIN) vendor driver DLL that CcpLcanDirectWorker calls. It keeps the
// driver's settings and carries each call as CCP commands, through CAN_LIB's CCP master, to the ECU on
// the virtual CAN bus of the PCAN-Basic stand-in (stubs/PCANBasic, ECU: stubs/CcpEcu). The LIN bit rate
// is kept but has no effect there. Calls return 0 on success, like the DLL.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using CAN_LIB;

namespace Drivers
{
    public static class LcanDriver
    {
        public enum BitRate { BITRATE_9K6, BITRATE_19K2 }

        /// <summary>Locking features and their keys.</summary>
        public enum PL { UNLOCK_KEY, FLASH_PROGRAM, SINGLE_PAGEMODE }

        public delegate int ProgramEcuCallback(int current_progress);

        public const bool LIB_AVAILABLE = true;
        /// <summary>Bytes one CCP reply (UPLOAD, SHORT_UP) or DNLOAD carries.</summary>
        public const int USB_UPLOAD_BUFFER_SIZE = 5;
        public const int USB_DOWNLOAD_BUFFER_SIZE = 5;

        const int Error = 1;
        const ushort Timeout = 50;

        static CAN_HW hw;
        static CCP ccp;
        static BitRate bitrate;
        static ushort cro, dto, station;
        static bool lsb;
        static string expectedStationId = "";
        static readonly Dictionary<PL, bool> features = new Dictionary<PL, bool>();
        static readonly Dictionary<PL, byte[]> keys = new Dictionary<PL, byte[]>();
        static ProgramEcuCallback progress;

        public static int Init()
        {
            features.Clear();
            keys.Clear();
            return 0;
        }

        public static void SetBitrate(BitRate b) { bitrate = b; }
        public static void SetCRO(ushort id) { cro = id; }
        public static void SetDTO(ushort id) { dto = id; }
        public static void SetStationAddress(ushort address) { station = address; }
        public static void SetEndianess(bool least_significant_byte_first) { lsb = least_significant_byte_first; }
        public static void SetLockUnlockFeature(PL level, bool enabled) { features[level] = enabled; }
        public static void SetStationID(string expected) { expectedStationId = expected ?? ""; }
        public static void SetProgressHandler(ProgramEcuCallback callback) { progress = callback; }

        public static void SetKeyHex(PL level, string hex)
        {
            hex = (hex ?? "").Replace(" ", "");
            keys[level] = Enumerable.Range(0, hex.Length / 2).Select(i => byte.Parse(hex.Substring(2 * i, 2), NumberStyles.HexNumber)).ToArray();
        }

        /// <summary>Opens the bus and connects the station.</summary>
        public static int Connect()
        {
            if (hw == null)
            {
                hw = new CAN_HW();
                string message = "";
                if (hw.Connect(ref message, false) != CAN_HW.ConnectError.NO_ERROR)
                {
                    hw = null;
                    return Error;
                }
                hw.CCP_start();
                ccp = hw.CCP;
            }
            ccp.CRO = cro;
            ccp.DTO = dto;
            return ccp.CONNECT(station, Timeout) ? 0 : Error;
        }

        /// <summary>With the unlock feature on, answers the ECU's seed with the unlock key; with single page
        /// mode on, the programming level's seed with its key. A reply that grants no privilege is an error.</summary>
        public static int Unlock()
        {
            foreach (PL level in new[] { PL.UNLOCK_KEY, PL.SINGLE_PAGEMODE })
            {
                bool on;
                if (!features.TryGetValue(level, out on) || !on)
                    continue;
                byte[] key;
                keys.TryGetValue(level, out key);
                byte[] six = new byte[6];
                Array.Copy(key ?? new byte[0], six, Math.Min(6, key == null ? 0 : key.Length));
                if (!ccp.GET_SEED(level == PL.UNLOCK_KEY ? CCP.PrivilegeLevel.PL_CAL : CCP.PrivilegeLevel.PL_PGM) || !ccp.UNLOCK(six) || ccp.ReceivedMsg.Message.DATA[3] == 0)
                    return Error;
            }
            return 0;
        }

        public static string GetStationID()
        {
            return ccp == null ? "" : ccp.ReadStationId();
        }

        public static void DisconnectStation()
        {
            if (ccp != null) ccp.DISCONNECT(station, Timeout);
        }

        public static void CloseCommunication()
        {
            if (hw == null) return;
            hw.CCP_stop();
            hw.Disconnect();
            hw = null;
            ccp = null;
        }

        public static int SetMemoryTransferAddress(byte mta, byte extension, uint address, ref int result)
        {
            if (ccp == null) return Error;
            result = ccp.SET_MTA(address, lsb) ? 0 : Error;
            return 0;
        }

        public static int DataDownload(byte length, byte[] data, ref int result)
        {
            if (ccp == null) return Error;
            result = ccp.DOWNLOAD(data, length) ? 0 : Error;
            return 0;
        }

        /// <summary>Reads count bytes from the transfer address, which moves on by count, as UPLOADs of at
        /// most USB_UPLOAD_BUFFER_SIZE bytes.</summary>
        public static int Upload(byte count, ref int moved, byte[] data)
        {
            if (ccp == null) return Error;
            for (int at = 0; at < count; at += USB_UPLOAD_BUFFER_SIZE)
            {
                byte n = (byte)Math.Min(USB_UPLOAD_BUFFER_SIZE, count - at);
                if (!ccp.UPLOAD(n)) return Error;
                Array.Copy(ccp.ReceivedMsg.Message.DATA, 3, data, at, n);
            }
            moved = count;
            return 0;
        }

        /// <summary>Reads length bytes at address, as SHORT_UPs of at most USB_UPLOAD_BUFFER_SIZE bytes;
        /// moved tells how far the transfer address went.</summary>
        public static int ShortUpload(byte length, byte extension, uint address, ref int moved, byte[] data)
        {
            if (ccp == null) return Error;
            for (int at = 0; at < length; at += USB_UPLOAD_BUFFER_SIZE)
            {
                byte n = (byte)Math.Min(USB_UPLOAD_BUFFER_SIZE, length - at);
                if (!ccp.SHORT_UP(n, address + (uint)at, lsb)) return Error;
                Array.Copy(ccp.ReceivedMsg.Message.DATA, 3, data, at, n);
            }
            moved = 0; // SHORT_UP leaves the transfer address where it was
            return 0;
        }

        /// <summary>Programs the S-records of the text: each data record is erased, then written.</summary>
        public static int ProgramEcu(string s_records, int length)
        {
            if (ccp == null) return Error;
            List<KeyValuePair<uint, byte[]>> records = new List<KeyValuePair<uint, byte[]>>();
            foreach (string line in s_records.Substring(0, Math.Min(length, s_records.Length)).Split('\n').Select(l => l.Trim()))
            {
                if (line.Length < 4 || line[0] != 'S' || line[1] < '1' || line[1] > '3') continue;
                int address_size = line[1] - '0' + 1;
                byte[] bytes = Enumerable.Range(0, (line.Length - 2) / 2).Select(i => byte.Parse(line.Substring(2 + 2 * i, 2), NumberStyles.HexNumber)).ToArray();
                uint address = 0;
                for (int i = 0; i < address_size; i++) address = (address << 8) | bytes[1 + i];
                records.Add(new KeyValuePair<uint, byte[]>(address, bytes.Skip(1 + address_size).Take(bytes[0] - address_size - 1).ToArray()));
            }
            for (int r = 0; r < records.Count; r++)
            {
                uint address = records[r].Key;
                byte[] data = records[r].Value;
                if (!ccp.SET_MTA(address, lsb) || !ccp.CLEAR_MEMORY((uint)data.Length, Timeout, lsb) || !ccp.SET_MTA(address, lsb)) return Error;
                for (int i = 0; i < data.Length; i += USB_DOWNLOAD_BUFFER_SIZE)
                {
                    byte[] chunk = data.Skip(i).Take(USB_DOWNLOAD_BUFFER_SIZE).ToArray();
                    if (!ccp.PROGRAM(chunk, (byte)chunk.Length)) return Error;
                }
                if (progress != null) progress(100 * (r + 1) / records.Count);
            }
            return 0;
        }
    }
}
