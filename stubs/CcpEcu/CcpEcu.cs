// Stand-in for an ECU that speaks CCP (CAN Calibration Protocol) as a slave on the virtual CAN bus of
// the PCAN-Basic stand-in (stubs/PCANBasic). It holds a byte memory image and answers the commands
// that CAN_LIB's CCP master sends. Its setting is a text "key=value;..." read from the environment
// variable CCP_ECU when the virtual bus starts, or handed to CcpEcu.Start:
//   cro, dto      CAN ids of commands and replies (hex with 0x, or decimal)
//   station, boot application and boot station addresses that CONNECT accepts
//   id            station id text read through EXCHANGE_ID and UPLOAD
//   image, base   file loaded into memory at address base (unwritten memory reads 0xFF)
//   seed, key     hex bytes; with a seed, memory commands are refused (access denied) until UNLOCK
//                 sends the key (any key when key is empty)
//   lsb           1 when addresses and sizes are sent least significant byte first
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace CAN_LIB.Peak.Can.Basic
{
    public sealed class CcpEcu : IVirtualNode, IDisposable
    {
        const byte ErrUnknownCommand = 0x30, ErrAccessDenied = 0x33;
        const byte Resources = 0x43; // calibration, data acquisition, programming

        public uint Cro, Dto;
        public ushort Station, Boot;
        public string Id = "";
        public byte[] Seed = new byte[0], Key = new byte[0];
        public bool LsbFirst;
        public readonly Dictionary<uint, byte> Memory = new Dictionary<uint, byte>();

        uint mta;
        bool connected, onId;
        byte unlocked;

        public static void StartFromEnvironment()
        {
            string s = Environment.GetEnvironmentVariable("CCP_ECU");
            if (!string.IsNullOrEmpty(s)) Start(s);
        }

        /// <summary>Creates an ECU from its setting text and puts it on the virtual bus.</summary>
        public static CcpEcu Start(string setting)
        {
            var e = new CcpEcu();
            string image = null;
            uint at = 0;
            foreach (var pair in setting.Split(';').Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2))
            {
                string k = pair[0].Trim().ToLowerInvariant(), v = pair[1].Trim();
                switch (k)
                {
                    case "cro": e.Cro = Number(v); break;
                    case "dto": e.Dto = Number(v); break;
                    case "station": e.Station = (ushort)Number(v); break;
                    case "boot": e.Boot = (ushort)Number(v); break;
                    case "id": e.Id = v; break;
                    case "seed": e.Seed = Hex(v); break;
                    case "key": e.Key = Hex(v); break;
                    case "lsb": e.LsbFirst = v == "1"; break;
                    case "image": image = v; break;
                    case "base": at = Number(v); break;
                }
            }
            if (image != null) e.Load(File.ReadAllBytes(image), at);
            PCANBasic.Attach(e);
            return e;
        }

        public void Dispose() { PCANBasic.Detach(this); }

        public void Load(byte[] data, uint address)
        {
            lock (Memory) for (int i = 0; i < data.Length; i++) Memory[address + (uint)i] = data[i];
        }

        public byte Peek(uint address)
        {
            byte b;
            lock (Memory) return Memory.TryGetValue(address, out b) ? b : (byte)0xFF;
        }

        static uint Number(string v)
        {
            v = v.Trim();
            return v.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? uint.Parse(v.Substring(2), NumberStyles.HexNumber) : uint.Parse(v);
        }

        static byte[] Hex(string v)
        {
            var r = new byte[v.Length / 2];
            for (int i = 0; i < r.Length; i++) r[i] = byte.Parse(v.Substring(2 * i, 2), NumberStyles.HexNumber);
            return r;
        }

        uint Dword(byte[] d, int at)
        {
            return LsbFirst
                ? (uint)(d[at] | d[at + 1] << 8 | d[at + 2] << 16 | d[at + 3] << 24)
                : (uint)(d[at] << 24 | d[at + 1] << 16 | d[at + 2] << 8 | d[at + 3]);
        }

        byte IdByte(uint a)
        {
            byte[] id = Encoding.ASCII.GetBytes(Id);
            return a < id.Length ? id[a] : (byte)0;
        }

        void Write(byte[] d, int at, int n)
        {
            lock (Memory) for (int i = 0; i < n; i++) Memory[mta++] = d[at + i];
        }

        public void Receive(TPCANMsg msg)
        {
            if (msg.ID != Cro || msg.LEN < 2) return;
            byte[] d = msg.DATA;
            byte[] r = { 0xFF, 0x00, d[1], 0, 0, 0, 0, 0 };
            bool locked = Seed.Length > 0 && unlocked == 0;
            ushort station = (ushort)(d[2] | d[3] << 8);
            switch (d[0])
            {
                case 0x01: // CONNECT
                    if (station != Station && station != Boot) return;
                    connected = true;
                    break;
                case 0x07: // DISCONNECT
                    if (!connected) return;
                    if ((ushort)(d[4] | d[5] << 8) != Station && (ushort)(d[4] | d[5] << 8) != Boot) return;
                    connected = false;
                    unlocked = 0;
                    break;
                default:
                    if (!connected) return;
                    if (!Execute(d, r, locked)) r[1] = locked ? ErrAccessDenied : ErrUnknownCommand;
                    break;
            }
            PCANBasic.Transmit(new TPCANMsg { ID = Dto, LEN = 8, MSGTYPE = TPCANMessageType.PCAN_MESSAGE_STANDARD, DATA = r });
        }

        /// <summary>Carries out one command after CONNECT; false when it is unknown or refused.</summary>
        bool Execute(byte[] d, byte[] r, bool locked)
        {
            switch (d[0])
            {
                case 0x17: // EXCHANGE_ID: MTA0 now points at the station id text
                    onId = true;
                    mta = 0;
                    r[3] = (byte)Id.Length;
                    r[5] = Resources;
                    r[6] = Seed.Length > 0 ? Resources : (byte)0;
                    return true;
                case 0x12: // GET_SEED
                    r[3] = (byte)(Seed.Length > 0 && (unlocked & d[2]) == 0 ? 1 : 0);
                    for (int i = 0; i < 4 && i < Seed.Length; i++) r[4 + i] = Seed[i];
                    return true;
                case 0x13: // UNLOCK
                    if (Key.Length == 0 || Key.Select((b, i) => b == d[2 + i]).All(x => x)) unlocked = Resources;
                    r[3] = unlocked;
                    return true;
                case 0x02: // SET_MTA
                    onId = false;
                    mta = Dword(d, 4);
                    return true;
                case 0x04: // UPLOAD
                case 0x0F: // SHORT_UP
                    bool id = d[0] == 0x04 && onId;
                    if (d[2] > 5 || locked && !id) return false;
                    uint a = d[0] == 0x04 ? mta : Dword(d, 4);
                    for (int i = 0; i < d[2]; i++) r[3 + i] = id ? IdByte(a + (uint)i) : Peek(a + (uint)i);
                    if (d[0] == 0x04) mta += d[2];
                    return true;
                case 0x03: // DNLOAD
                case 0x18: // PROGRAM (size 0 ends programming)
                    if (d[2] > 5 || locked || onId) return false;
                    Write(d, 3, d[2]);
                    return true;
                case 0x23: // DNLOAD_6
                case 0x22: // PROGRAM_6
                    if (locked || onId) return false;
                    Write(d, 2, 6);
                    return true;
                case 0x10: // CLEAR_MEMORY: erases size bytes from MTA0
                    if (locked || onId) return false;
                    uint size = Dword(d, 2);
                    lock (Memory) for (uint i = 0; i < size; i++) Memory.Remove(mta + i);
                    return true;
            }
            return false;
        }
    }
}
