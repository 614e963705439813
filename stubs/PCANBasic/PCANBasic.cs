// Stand-in for the PCAN-Basic .NET wrapper and its native PCANBasic.dll (PEAK-System CAN adapter
// driver), which cannot be had here. Only the members that CAN_LIB and the program call are present.
// The adapter is replaced by an in-process virtual CAN bus: a frame written on one initialized
// channel reaches every other initialized channel and every virtual node (see stubs/CcpEcu), and a
// node's replies reach the initialized channels. One plug-and-play channel, PCAN_USBBUS1, is available.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace CAN_LIB.Peak.Can.Basic
{
    [Flags]
    public enum TPCANStatus : uint
    {
        PCAN_ERROR_OK = 0,
        PCAN_ERROR_QRCVEMPTY = 0x1,
        PCAN_ERROR_INITIALIZE = 0x2,
        PCAN_ERROR_UNKNOWN = 0x4,
        PCAN_ERROR_ILLHANDLE = 0x8,
        PCAN_ERROR_ILLPARAMVAL = 0x10,
        PCAN_ERROR_ILLPARAMTYPE = 0x20,
    }

    [Flags]
    public enum TPCANMessageType : byte
    {
        PCAN_MESSAGE_STANDARD = 0,
        PCAN_MESSAGE_RTR = 1,
        PCAN_MESSAGE_EXTENDED = 2,
    }

    public enum TPCANParameter : byte
    {
        PCAN_RECEIVE_EVENT = 1,
        PCAN_CHANNEL_CONDITION = 2,
    }

    /// <summary>Bit rate of a channel; the value is the rate in bit/s.</summary>
    public enum TPCANBaudrate : uint
    {
        PCAN_BAUD_1M = 1000000,
        PCAN_BAUD_800K = 800000,
        PCAN_BAUD_500K = 500000,
        PCAN_BAUD_250K = 250000,
        PCAN_BAUD_125K = 125000,
        PCAN_BAUD_100K = 100000,
        PCAN_BAUD_95K = 95238,
        PCAN_BAUD_83K = 83333,
        PCAN_BAUD_57K6 = 57600,
        PCAN_BAUD_50K = 50000,
        PCAN_BAUD_47K = 47619,
        PCAN_BAUD_38K4 = 38400,
        PCAN_BAUD_33K = 33333,
        PCAN_BAUD_20K = 20000,
        PCAN_BAUD_10K = 10000,
        PCAN_BAUD_5K = 5000,
    }

    /// <summary>Hardware type of a non-plug-and-play channel; the virtual bus has none.</summary>
    public enum TPCANType : byte { }

    /// <summary>Device kind, the high nibble of a channel handle.</summary>
    public enum TPCANDevice : byte
    {
        PCAN_USB = 5,
    }

    public struct TPCANMsg
    {
        public uint ID;
        public TPCANMessageType MSGTYPE;
        public byte LEN;
        public byte[] DATA;
    }

    public struct TPCANTimestamp
    {
        public uint millis;
        public ushort millis_overflow;
        public ushort micros;
    }

    /// <summary>A participant of the virtual bus other than the channels (an emulated device).</summary>
    public interface IVirtualNode
    {
        void Receive(TPCANMsg msg);
    }

    public static class PCANBasic
    {
        public const byte PCAN_NONEBUS = 0x00;
        public const byte PCAN_DNGBRD = 0x31;
        public const byte PCAN_USBBUS1 = 0x51;
        public const byte PCAN_USBBUS2 = 0x52;
        public const byte PCAN_USBBUS3 = 0x53;
        public const byte PCAN_USBBUS4 = 0x54;
        public const byte PCAN_USBBUS5 = 0x55;
        public const byte PCAN_USBBUS6 = 0x56;
        public const byte PCAN_USBBUS7 = 0x57;
        public const byte PCAN_USBBUS8 = 0x58;

        class Channel
        {
            public readonly Queue<TPCANMsg> Queue = new Queue<TPCANMsg>();
            public readonly Queue<TPCANTimestamp> Times = new Queue<TPCANTimestamp>();
            public EventWaitHandle Event;
        }

        static readonly object Sync = new object();
        static readonly Dictionary<byte, Channel> Channels = new Dictionary<byte, Channel>();
        static readonly List<IVirtualNode> Nodes = new List<IVirtualNode>();
        static readonly Stopwatch Clock = Stopwatch.StartNew();

        static PCANBasic()
        {
            CcpEcu.StartFromEnvironment();
        }

        public static void Attach(IVirtualNode node) { lock (Sync) Nodes.Add(node); }
        public static void Detach(IVirtualNode node) { lock (Sync) Nodes.Remove(node); }

        public static TPCANStatus Initialize(byte channel, TPCANBaudrate btr0btr1, TPCANType hwType, uint ioPort, ushort interrupt)
        {
            lock (Sync)
            {
                if (channel != PCAN_USBBUS1) return TPCANStatus.PCAN_ERROR_ILLHANDLE;
                if (Channels.ContainsKey(channel)) return TPCANStatus.PCAN_ERROR_INITIALIZE;
                Channels[channel] = new Channel();
                return TPCANStatus.PCAN_ERROR_OK;
            }
        }

        public static TPCANStatus Uninitialize(byte channel)
        {
            lock (Sync) return Channels.Remove(channel) ? TPCANStatus.PCAN_ERROR_OK : TPCANStatus.PCAN_ERROR_INITIALIZE;
        }

        public static TPCANStatus Reset(byte channel)
        {
            lock (Sync)
            {
                Channel c;
                if (!Channels.TryGetValue(channel, out c)) return TPCANStatus.PCAN_ERROR_INITIALIZE;
                c.Queue.Clear();
                c.Times.Clear();
                return TPCANStatus.PCAN_ERROR_OK;
            }
        }

        public static TPCANStatus Read(byte channel, out TPCANMsg msg, out TPCANTimestamp timestamp)
        {
            msg = new TPCANMsg { DATA = new byte[8] };
            timestamp = new TPCANTimestamp();
            lock (Sync)
            {
                Channel c;
                if (!Channels.TryGetValue(channel, out c)) return TPCANStatus.PCAN_ERROR_INITIALIZE;
                if (c.Queue.Count == 0) return TPCANStatus.PCAN_ERROR_QRCVEMPTY;
                msg = c.Queue.Dequeue();
                timestamp = c.Times.Dequeue();
                return TPCANStatus.PCAN_ERROR_OK;
            }
        }

        public static TPCANStatus Write(byte channel, ref TPCANMsg msg)
        {
            TPCANMsg copy = Copy(msg);
            IVirtualNode[] nodes;
            lock (Sync)
            {
                if (!Channels.ContainsKey(channel)) return TPCANStatus.PCAN_ERROR_INITIALIZE;
                if (msg.LEN > 8) return TPCANStatus.PCAN_ERROR_ILLPARAMVAL;
                foreach (var kv in Channels)
                    if (kv.Key != channel) Enqueue(kv.Value, copy);
                nodes = Nodes.ToArray();
            }
            foreach (var node in nodes) node.Receive(Copy(copy));
            return TPCANStatus.PCAN_ERROR_OK;
        }

        /// <summary>Puts a frame sent by a virtual node on the bus: every initialized channel receives it.</summary>
        public static void Transmit(TPCANMsg msg)
        {
            lock (Sync)
                foreach (var c in Channels.Values) Enqueue(c, msg);
        }

        static void Enqueue(Channel c, TPCANMsg msg)
        {
            long us = Clock.ElapsedTicks * 1000000L / Stopwatch.Frequency;
            long ms = us / 1000;
            c.Queue.Enqueue(Copy(msg));
            c.Times.Enqueue(new TPCANTimestamp { millis = (uint)ms, millis_overflow = (ushort)(ms >> 32), micros = (ushort)(us % 1000) });
            try { if (c.Event != null) c.Event.Set(); }
            catch (ObjectDisposedException) { c.Event = null; }
        }

        static TPCANMsg Copy(TPCANMsg msg)
        {
            var data = new byte[8];
            if (msg.DATA != null) Array.Copy(msg.DATA, data, Math.Min(8, msg.DATA.Length));
            return new TPCANMsg { ID = msg.ID, MSGTYPE = msg.MSGTYPE, LEN = msg.LEN, DATA = data };
        }

        public static TPCANStatus GetValue(byte channel, TPCANParameter parameter, out uint buffer, uint bufferLength)
        {
            buffer = 0;
            if (parameter != TPCANParameter.PCAN_CHANNEL_CONDITION) return TPCANStatus.PCAN_ERROR_ILLPARAMTYPE;
            buffer = channel == PCAN_USBBUS1 ? 1u : 0u;
            return TPCANStatus.PCAN_ERROR_OK;
        }

        /// <summary>PCAN_RECEIVE_EVENT: buffer holds the handle of an event that is set whenever a frame arrives (0 removes it).</summary>
        public static TPCANStatus SetValue(byte channel, TPCANParameter parameter, ref ulong buffer, uint bufferLength)
        {
            if (parameter != TPCANParameter.PCAN_RECEIVE_EVENT) return TPCANStatus.PCAN_ERROR_ILLPARAMTYPE;
            lock (Sync)
            {
                Channel c;
                if (!Channels.TryGetValue(channel, out c)) return TPCANStatus.PCAN_ERROR_INITIALIZE;
                c.Event = null;
                if (buffer != 0)
                {
                    c.Event = new EventWaitHandle(false, EventResetMode.AutoReset);
                    c.Event.SafeWaitHandle = new SafeWaitHandle(new IntPtr((long)buffer), false);
                    if (c.Queue.Count > 0) c.Event.Set();
                }
                return TPCANStatus.PCAN_ERROR_OK;
            }
        }

        public static TPCANStatus GetErrorText(TPCANStatus error, ushort language, StringBuilder buffer)
        {
            buffer.Length = 0;
            buffer.Append(error == TPCANStatus.PCAN_ERROR_OK ? "No error" : "Virtual CAN bus error: " + error);
            return TPCANStatus.PCAN_ERROR_OK;
        }
    }
}
