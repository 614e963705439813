/*
 * Drives one target device through a communication exchanger, over a serial link or a TCP client
 * link, for three jobs: uploading memory blocks, downloading a binary image into RAM, and live
 * reading and writing of measurements, adjustables and maps. Each job runs in the same order: an
 * Init step creates the exchanger bound to the trace form, a Connect step opens and checks the
 * link, the transfer runs, and a Close step ends the link. Transfers are split into chunks sized
 * from the exchanger buffer and clamped to workspace limits, and failed chunks are retried. The
 * static Direct* methods do the same reads and writes on an exchanger passed in by the caller,
 * with no worker state.
 */
using System;
using System.Collections.Generic;

namespace M48Lib.Communication.Workers
{
    /// <summary>
    /// Worker that fills the BaseWorker stage hooks with exchanger calls; the fields below are
    /// shared by every stage, so Init must run before any other stage touches _exchanger.
    /// </summary>
    public class SmartWorker : BaseWorker, IWorker
    {
        public override string WorkerType()
        {
            return "Smart worker";
        }

        public override string WorkerText()
        {
            return "Standard";
        }

        /// <summary>
        /// Capability flags: upload and RAM download report true, ROM download reports false.
        /// </summary>
        public override bool UploadSupported()
        {
            return true;
        }

        public override bool RomDownloadSupported()
        {
            return false;
        }

        public override bool RamDownloadSupported()
        {
            return true;
        }

        /// <summary>
        /// Trace window created in every constructor and handed to each new exchanger in
        /// CreateExchanger; it is closed in Dispose and shown or hidden on request.
        /// </summary>
        private max_Comm.IEPR_Tracer _tracer;
        /// <summary>
        /// Active exchanger, replaced on every Init stage or by SetExchanger; the buffer-size
        /// helpers and all Main/Upload/Download transfers read from it.
        /// </summary>
        private max_Comm.EVSABEX_exchanger _exchanger;
        /// <summary>
        /// Selects the link type used by Connect; the TCP address and port matter only when this is
        /// false.
        /// </summary>
        private bool _useSerial;
        private string _tcpClientAddress;
        private int _tcpClientPort;

        /// <summary>
        /// Closes the trace window before the base dispose runs; the exchanger connection itself is
        /// closed by the Close stages, not here.
        /// </summary>
        public override void Dispose()
        {
            _tracer?.Close();
            base.Dispose();
        }

        public override void ShowTraceForm()
        {
            if (_tracer != null)
            {
                _tracer.Show();
                _tracer.BringToFront();
            }
        }

        public override void HideTraceForm()
        {
            if (_tracer != null)
                _tracer.Hide();
        }

        /// <summary>
        /// Lets outside code install an exchanger directly; a later Init stage overwrites it with a
        /// fresh one.
        /// </summary>
        public void SetExchanger(max_Comm.EVSABEX_exchanger ex)
        {
            _exchanger = ex;
        }

        /// <summary>
        /// Chunk size for multi-address measurement reads: the exchanger data buffer size, capped
        /// at the workspace multi-read limit.
        /// </summary>
        private int GetReadMultiBufferSize()
        {
            int size = _exchanger.DataBufferSize;
            if (size > _workspace.ReadMultiBufferMaxLength)
                size = _workspace.ReadMultiBufferMaxLength;
            return size;
        }

        /// <summary>
        /// Chunk size for plain reads: exchanger buffer size capped at the workspace read limit,
        /// returned unsigned for the address arithmetic in the read loops.
        /// </summary>
        private uint GetReadBufferSize()
        {
            int size = _exchanger.DataBufferSize;
            if (size > _workspace.ReadBufferMaxLength)
                size = _workspace.ReadBufferMaxLength;
            return (uint)size;
        }

        /// <summary>
        /// Chunk size for writes: the exchanger buffer size less NumberLookup.GetInt(6) bytes, then
        /// capped at the workspace write limit.
        /// </summary>
        private uint GetWriteBufferSize()
        {
            int size = _exchanger.DataBufferSize - NumberLookup.GetInt(6);
            if (size > _workspace.WriteBufferMaxLength)
                size = _workspace.WriteBufferMaxLength;
            return (uint)size;
        }

        /// <summary>
        /// All constructors start on the serial link with an empty TCP address and create their own
        /// trace form; they differ only in what they pass to the base class.
        /// </summary>
        public SmartWorker()
        {
            _tracer = new Forms.TraceForm.SimpleTraceForm();
            _useSerial = true;
            _tcpClientAddress = "";
        }

        public SmartWorker(MyApp.Workspace workspace) : base(workspace)
        {
            _tracer = new Forms.TraceForm.SimpleTraceForm();
            _useSerial = true;
            _tcpClientAddress = "";
        }

        public SmartWorker(MyApp.Workspace workspace, MyApp.BaseForm.BaseFormCollection base_forms) : base(workspace, base_forms)
        {
            _tracer = new Forms.TraceForm.SimpleTraceForm();
            _useSerial = true;
            _tcpClientAddress = "";
        }

        /// <summary>
        /// Switches back to the serial link and clears the TCP settings; it takes effect on the
        /// next Connect.
        /// </summary>
        public void SetSerialCommunication()
        {
            _useSerial = true;
            _tcpClientAddress = "";
            _tcpClientPort = 0;
        }

        /// <summary>
        /// Switches to the TCP client link; the address and port are used as given on the next
        /// Connect.
        /// </summary>
        public void SetTcpClientCommunication(string tcp_client_addr, int tcp_client_port)
        {
            _useSerial = false;
            _tcpClientAddress = tcp_client_addr;
            _tcpClientPort = tcp_client_port;
        }

        /// <summary>
        /// Builds a new exchanger from the workspace checksum type and the trace form, and always
        /// reports success.
        /// </summary>
        private BaseWorker.WorkerResult CreateExchanger()
        {
            _exchanger = new max_Comm.EVSABEX_exchanger(_workspace.ChecksumType, _tracer);
            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Tries to open the link up to NumberLookup.GetInt(6) times, pausing between failed tries.
        /// After a link opens it queries system status, may raise the baud rate, and reads the
        /// firmware info. A firmware mismatch returns a connection error at once, with no further
        /// tries.
        /// </summary>
        private BaseWorker.WorkerResult Connect()
        {
            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                // On serial the serial connect must succeed; on TCP the serial step is skipped by
                // short-circuit and the TCP connect below must succeed instead.
                if (!_useSerial || _exchanger.App_Connect_SERIAL("", _workspace.IdMessageHexValues, _workspace.DefaultBaudRate, _workspace.FirmwareVersionMaxLength))
                {
                    if (_useSerial || _exchanger.App_Connect_TCP(_tcpClientAddress, _tcpClientPort))
                    {
                        _exchanger.App_System_Status();
                        // The baud rate goes up only when the workspace allows it, the device is
                        // not in slow mode, and the device accepts the change; the local rate is
                        // then set to match, followed by a pause so both sides settle.
                        if (_workspace.ChangeBaudRateFlag && !_exchanger.APP_FLAG_Slow_Mode && _exchanger.App_Change_Bps(_workspace.MaxBaudRate))
                        {
                            _exchanger.SetBaudRate(_workspace.MaxBaudRate);
                            System.Threading.Thread.Sleep(NumberLookup.GetInt(137));
                        }
                        string info = _exchanger.App_Info(_workspace.FirmwareVersionMaxLength);
                        // The raw firmware info is reported to the caller before the check, so it
                        // is shown even when the check fails.
                        _report_progress(BaseWorker.ReportType.SMART_INFO, info);
                        // Leading and trailing whitespace is trimmed, then the info must begin
                        // with the expected version prefix; any extra text after the prefix is
                        // accepted.
                        if (!info.Trim().StartsWith(_workspace.ExpectedFirmwareVersion))
                        {
                            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_CONNECTION_ERROR, "");
                        }
                        return new BaseWorker.WorkerResult();
                    }
                }
                // Reached only when the link failed to open; the pause is skipped on a successful
                // connect.
                System.Threading.Thread.Sleep(NumberLookup.GetInt(137));
            }
            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_CONNECTION_ERROR, "");
        }

        /// <summary>
        /// Any exception raised while closing is caught and discarded, so the Close stages never
        /// throw.
        /// </summary>
        private void CloseConnection()
        {
            try
            {
                _exchanger.CloseConnection();
            }
            catch (Exception ex)
            {
                string _ = ex.Message;
            }
        }

        /// <summary>
        /// Upload stages delegate to the shared exchanger creation, connect and close helpers.
        /// </summary>
        protected override BaseWorker.WorkerResult UploadInit()
        {
            return CreateExchanger();
        }

        protected override BaseWorker.WorkerResult UploadConnect()
        {
            return Connect();
        }

        /// <summary>
        /// Reads every block in address order and appends the bytes to block.Data. Progress is the
        /// share of bytes read so far across all blocks. If the exchanger reports a failed read,
        /// only that chunk is retried.
        /// </summary>
        protected override BaseWorker.WorkerResult UploadBlocks(CommonLib.Memory.BlockCollection blocks)
        {
            ulong total = 0UL;
            foreach (CommonLib.Memory.Block block in blocks)
            {
                // Total byte count is summed first so that the progress percentage covers all
                // blocks, not just the current one.
                total += block.Range.Size();
            }
            ulong done = 0UL;
            uint bufferSize = GetReadBufferSize();
            foreach (CommonLib.Memory.Block block in blocks)
            {
                if (block.Data == null)
                {
                    // Existing Data is appended to rather than cleared, so a block that already
                    // holds bytes keeps them in front of the new ones.
                    block.Data = new List<byte>();
                }

                // Per-block retry budget; it is reset after every successful chunk, so an error is
                // returned only after NumberLookup.GetInt(11) + 1 failures in a row on the same
                // chunk.
                int retries = NumberLookup.GetInt(11);
                uint address = block.Range.StartAddress;
                while (address <= block.Range.StopAddress)
                {
                    // StopAddress is inclusive, hence the +1. Example with a buffer size of 32 and
                    // range 0x1000..0x104F (80 bytes): chunks of 32, 32 and 16 bytes at 0x1000,
                    // 0x1020 and 0x1040.
                    uint size = block.Range.StopAddress - address + 1U;
                    if (size > bufferSize)
                    {
                        size = bufferSize;
                    }

                    // The size is narrowed to a byte for the exchanger call; the address only
                    // advances on success, so a failed chunk is retried at the same address.
                    if (!_exchanger.App_Address_Read(address, (byte)size, _workspace.FourByteAddressFlag))
                    {
                        if (retries == 0)
                        {
                            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_DOWNLOAD_BLOCK_ERROR, "");
                        }
                        retries--;
                    }
                    else
                    {
                        // Only the first size bytes of RxData belong to this chunk and are copied.
                        for (int i = 0; i < size; i++)
                        {
                            block.Data.Add(_exchanger.RxData[i]);
                        }

                        done += size;
                        // Bytes done over bytes total, scaled by NumberLookup.GetDouble(4) and
                        // rounded.
                        int percent = (int)Math.Round((double)done / (double)total * NumberLookup.GetDouble(4));
                        _report_progress(BaseWorker.ReportType.PROGRESS, percent);
                        retries = NumberLookup.GetInt(11);
                        address += size;
                    }

                    // Cancellation is checked after every chunk, success or failure, and ends the
                    // upload with a block error.
                    if (_cancellation_pending())
                    {
                        return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_DOWNLOAD_BLOCK_ERROR, "");
                    }
                }
            }

            // A final progress report with a fixed value is sent once every block is read.
            _report_progress(BaseWorker.ReportType.PROGRESS, NumberLookup.GetInt(55));
            return new BaseWorker.WorkerResult();
        }

        protected override void UploadClose()
        {
            CloseConnection();
        }

        /// <summary>
        /// Download stages reuse the same exchanger creation, connect and close helpers as upload.
        /// </summary>
        protected override BaseWorker.WorkerResult DownloadInit()
        {
            return CreateExchanger();
        }

        protected override BaseWorker.WorkerResult DownloadConnect()
        {
            return Connect();
        }

        /// <summary>
        /// Writes each range of the memory map from the file image, chunked by the write buffer
        /// size. The image is indexed by absolute address, so a range address is also the offset
        /// into BinaryData. No chunk is retried; the first failed write ends the download.
        /// </summary>
        protected override BaseWorker.WorkerResult DownloadBlocksToRam(BaseWorker.DownloadParams p)
        {
            uint bufferSize = GetWriteBufferSize();
            ulong done = 0L;
            ulong total = 0L;
            foreach (CommonLib.Memory.Range range in p.MemoryMap.Ranges)
            {
                total += range.Size();
            }

            foreach (CommonLib.Memory.Range range in p.MemoryMap.Ranges)
            {
                uint address = range.StartAddress;
                while (address <= range.StopAddress)
                {
                    uint size = range.StopAddress - address + 1U;
                    if (size > bufferSize)
                    {
                        size = bufferSize;
                    }

                    // Bytes of a chunk that lie past the end of the binary image are sent as zero.
                    // For example, an image of 0x1010 bytes and a chunk at 0x1000 of 32 bytes give
                    // 16 file bytes followed by 16 zeros.
                    byte[] data = new byte[size];
                    for (int i = 0; (long)(ulong)size - 1L >= i; i++)
                    {
                        if ((long)(ulong)address + i >= p.FileFormat.BinaryData().Length)
                        {
                            data[i] = 0;
                            continue;
                        }

                        data[i] = p.FileFormat.BinaryData()[(long)(ulong)address + i];
                    }

                    if (!_exchanger.App_Address_Write(address, data, _workspace.FourByteAddressFlag))
                    {
                        return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_DOWNLOAD_BLOCK_ERROR, "");
                    }

                    // Progress uses the same byte-share formula as upload, summed over all ranges.
                    done += size;
                    int percent = (int)Math.Round((double)done / (double)total * NumberLookup.GetDouble(4));
                    _report_progress(BaseWorker.ReportType.PROGRESS, percent);
                    address += size;
                }

                // Cancellation is checked only between ranges, so a long range runs to its end
                // before a cancel takes effect.
                if (_cancellation_pending())
                {
                    return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.SMART_DOWNLOAD_BLOCK_ERROR, "");
                }
            }

            _report_progress(BaseWorker.ReportType.PROGRESS, NumberLookup.GetInt(55));
            return new BaseWorker.WorkerResult();
        }

        protected override void DownloadClose()
        {
            CloseConnection();
        }

        /// <summary>
        /// Main-session stages use the same exchanger creation, connect and close helpers as the
        /// transfer jobs.
        /// </summary>
        public override BaseWorker.WorkerResult MainInit()
        {
            return CreateExchanger();
        }

        public override BaseWorker.WorkerResult MainConnect()
        {
            return Connect();
        }

        /// <summary>
        /// Reads the requested measurements and reports each value as it arrives. With an empty
        /// list it only checks that the device still answers. An error is returned as soon as one
        /// item runs out of attempts, so the values already reported stay reported.
        /// </summary>
        public override BaseWorker.WorkerResult MainReadMeasurements(Data.MeasurementToReadCollection items)
        {
            if (items.Count != 0)
            {
                // Grouped multi-address reads are used only when the exchanger reports support and
                // the workspace uses four-byte addresses; otherwise each measurement is read on
                // its own.
                if (_exchanger.APP_FLAG_4B_Multi && _workspace.FourByteAddressFlag)
                {
                    Data.MeasurementToReadCollection.MultiAddrCollection multiAddrs = items.ToMultiAddrs(GetReadMultiBufferSize());
                    foreach (Data.MeasurementToReadCollection.MultiAddr multiAddr in multiAddrs)
                    {
                        bool success = false;
                        // Up to MaxSerialReadErrors tries per group; if that setting is zero or
                        // less, no try is made and the group fails.
                        for (int attempts = _workspace.MaxSerialReadErrors; !success && attempts > 0; attempts--)
                        {
                            if (_exchanger.APP_4B_Multi(multiAddr))
                            {
                                success = true;
                            }
                        }

                        if (!success)
                        {
                            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MEASUREMENT_ERROR, "");
                        }

                        // The reply bytes are split back onto the group variables, and empty
                        // entries are dropped before each remaining variable is reported.
                        multiAddr.SetReceivedBytes(_exchanger.RxData);
                        multiAddr.RemoveEmptyVars();
                        foreach (max_Comm.IMultiAddrVar var in multiAddr.Vars)
                        {
                            Data.MeasurementToReadCollection.MultiAddrVar multiAddrVar = (Data.MeasurementToReadCollection.MultiAddrVar)var;
                            _report_progress(BaseWorker.ReportType.MEASUREMENT_VALUE, new Data.MeasurementRead(multiAddrVar.Section, multiAddrVar.ReceivedBytes));
                        }
                    }
                }
                else
                {
                    foreach (Data.MeasurementToRead measurement in items)
                    {
                        // Measurements with no section are skipped silently, with no read and no
                        // report.
                        if (measurement.Section == null)
                            continue;

                        bool success = false;
                        int attempts = _workspace.MaxSerialReadErrors;
                        while (!success && attempts > 0)
                        {
                            if (_exchanger.App_Address_Read(measurement.Section.Get_ECU_ADDRESS__Address(), measurement.Section.Get_DataType_Size(), _workspace.FourByteAddressFlag))
                            {
                                success = true;
                                continue;
                            }

                            attempts--;
                        }

                        if (!success)
                        {
                            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MEASUREMENT_ERROR, measurement.Name + " - Atividade cancelada.");
                        }

                        _report_progress(BaseWorker.ReportType.MEASUREMENT_VALUE, new Data.MeasurementRead(measurement.Section, _exchanger.RxData));
                    }
                }
            }
            else
            {
                // Liveness check for an empty list: the device counts as alive once App_Info
                // returns a non-empty string within MaxSerialReadErrors tries.
                bool alive = false;
                int attempts = _workspace.MaxSerialReadErrors;
                while (!alive && attempts > 0)
                {
                    if (_exchanger.App_Info(_workspace.FirmwareVersionMaxLength) != "")
                    {
                        alive = true;
                        continue;
                    }

                    attempts--;
                }

                if (!alive)
                {
                    return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MEASUREMENT_ERROR, "");
                }
            }

            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Writes one adjustable by name; a name that is not found returns success without touching
        /// the device. Each of NumberLookup.GetInt(6) attempts either writes the whole value or
        /// does a read-modify-write for bit-masked values, and the first successful write returns.
        /// </summary>
        public override BaseWorker.WorkerResult MainWriteAdjustable(Data.AdjustableToWrite item)
        {
            ASAP2Lib.Sections.T_CHARACTERISTIC characteristic = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (characteristic == null)
            {
                return new BaseWorker.WorkerResult();
            }

            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                // Without a bit mask the physical value is converted straight to bytes and
                // written; a failed write moves on to the next attempt.
                if (!characteristic.Has_BitMask())
                {
                    if (_exchanger.App_Address_Write(characteristic.P_Address, characteristic.PHYS_to_Bytes(item.PhysValue), _workspace.FourByteAddressFlag))
                    {
                        return new BaseWorker.WorkerResult();
                    }
                    continue;
                }

                // Masked values first read the current bytes so that bits outside the mask are
                // kept; a failed read uses up an attempt.
                if (!_exchanger.App_Address_Read(characteristic.P_Address, characteristic.Get_RECORD_LAYOUT__DataType_Size(), _workspace.FourByteAddressFlag))
                {
                    continue;
                }

                byte[] current = new byte[characteristic.Get_RECORD_LAYOUT__DataType_Size()];
                Array.Copy(_exchanger.RxData, current, characteristic.Get_RECORD_LAYOUT__DataType_Size());
                // Merges the new field into the current word. Example: mask 0x00F0, current
                // 0x1234, new raw value 5, and MaskToRightShift giving 4: kept = 0x1234 & ~0x00F0
                // = 0x1204, field = (5 << 4) & 0x00F0 = 0x0050, written = 0x1254.
                uint keepMask = ~characteristic.Get_BitMask();
                ASAP2Lib.E_DataType dataType = new ASAP2Lib.E_DataType(characteristic.Get_DataType(), characteristic.LeastSignificantByteFirst);
                long kept = dataType.Convert_Bytes_To_INT_Value(ref current, 0, uint.MaxValue) & keepMask;
                int shift = ASAP2Lib.E_DataType.MaskToRightShift(characteristic.Get_BitMask());
                long value = characteristic.PHYS_to_INT_Value(item.PhysValue);
                // The shift count is limited to 0..63, and the result is re-masked so that a raw
                // value too wide for the field cannot spill into neighbouring bits.
                value = (value << (shift & 0x3F)) & characteristic.Get_BitMask();
                value = kept | value;
                if (_exchanger.App_Address_Write(characteristic.P_Address, characteristic.INT_Value_to_Bytes(value), _workspace.FourByteAddressFlag))
                {
                    return new BaseWorker.WorkerResult();
                }
            }

            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.ADJUSTABLE_ERROR, item.Name + " - Atividade cancelada.");
        }

        /// <summary>
        /// Static form of MainWriteAdjustable with the same attempt count and read-modify-write
        /// path, run on a caller-supplied exchanger and address-width flag; it reports no progress.
        /// </summary>
        public static BaseWorker.WorkerResult DirectWriteAdjustable(max_Comm.EVSABEX_exchanger ex, bool four_byte_addr_flag, Data.AdjustableToWrite item)
        {
            ASAP2Lib.Sections.T_CHARACTERISTIC characteristic = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (characteristic == null)
            {
                return new BaseWorker.WorkerResult();
            }

            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                if (!characteristic.Has_BitMask())
                {
                    if (ex.App_Address_Write(characteristic.P_Address, characteristic.PHYS_to_Bytes(item.PhysValue), four_byte_addr_flag))
                    {
                        return new BaseWorker.WorkerResult();
                    }
                    continue;
                }

                if (!ex.App_Address_Read(characteristic.P_Address, characteristic.Get_RECORD_LAYOUT__DataType_Size(), four_byte_addr_flag))
                {
                    continue;
                }

                byte[] current = new byte[characteristic.Get_RECORD_LAYOUT__DataType_Size()];
                Array.Copy(ex.RxData, current, characteristic.Get_RECORD_LAYOUT__DataType_Size());
                uint keepMask = ~characteristic.Get_BitMask();
                ASAP2Lib.E_DataType dataType = new ASAP2Lib.E_DataType(characteristic.Get_DataType(), characteristic.LeastSignificantByteFirst);
                long kept = dataType.Convert_Bytes_To_INT_Value(ref current, 0, uint.MaxValue) & keepMask;
                int shift = ASAP2Lib.E_DataType.MaskToRightShift(characteristic.Get_BitMask());
                long value = characteristic.PHYS_to_INT_Value(item.PhysValue);
                value = (value << (shift & 0x3F)) & characteristic.Get_BitMask();
                value = kept | value;
                if (ex.App_Address_Write(characteristic.P_Address, characteristic.INT_Value_to_Bytes(value), four_byte_addr_flag))
                {
                    return new BaseWorker.WorkerResult();
                }
            }

            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.ADJUSTABLE_ERROR, item.Name + " - Atividade cancelada.");
        }

        /// <summary>
        /// Writes a map or vector byte array from its write address, in chunks of the write buffer
        /// size. The NumberLookup.GetInt(6) failure budget is shared by the whole array, not reset
        /// per chunk, and a failed chunk is resent at the same offset. An empty array writes
        /// nothing and succeeds.
        /// </summary>
        public override BaseWorker.WorkerResult MainWriteMap(Data.MapVectorToWrite item)
        {
            uint remaining = (uint)item.ByteArray.Length;
            uint bufferSize = GetWriteBufferSize();
            uint offset = 0U;
            long address = item.GetWriteAddress();
            int attempts = NumberLookup.GetInt(6);
            while (remaining > 0 && attempts > 0)
            {
                uint size = bufferSize;
                if (size > remaining)
                {
                    size = remaining;
                }

                byte[] chunk = new byte[size];
                // Copies the next size bytes from the running offset; offset and address move
                // together only after a successful write.
                Array.Copy(item.ByteArray, offset, chunk, 0L, size);
                if (!_exchanger.App_Address_Write((uint)address, chunk, _workspace.FourByteAddressFlag))
                {
                    attempts--;
                    continue;
                }

                remaining -= size;
                address += size;
                offset += size;
            }

            // A zero budget means the loop stopped on failures with bytes still unwritten.
            if (attempts == 0)
            {
                return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MAP_VECTOR_ERROR, item.Name + " - Atividade cancelada.");
            }

            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Static form of MainWriteMap with the chunk size supplied by the caller instead of
        /// derived from the worker's exchanger and workspace.
        /// </summary>
        public static BaseWorker.WorkerResult DirectWriteMap(max_Comm.EVSABEX_exchanger ex, bool four_byte_addr_flag, Data.MapVectorToWrite item, uint buffer_size)
        {
            uint remaining = (uint)item.ByteArray.Length;
            uint offset = 0U;
            long address = item.GetWriteAddress();
            int attempts = NumberLookup.GetInt(6);
            while (remaining > 0 && attempts > 0)
            {
                uint size = buffer_size;
                if (size > remaining)
                {
                    size = remaining;
                }

                byte[] chunk = new byte[size];
                Array.Copy(item.ByteArray, offset, chunk, 0L, size);
                if (!ex.App_Address_Write((uint)address, chunk, four_byte_addr_flag))
                {
                    attempts--;
                    continue;
                }

                remaining -= size;
                address += size;
                offset += size;
            }

            if (attempts == 0)
            {
                return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MAP_VECTOR_ERROR, item.Name + " - Atividade cancelada.");
            }

            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Writes one measurement by name, following the same path as MainWriteAdjustable but using
        /// the measurement's ECU address, data-type size and data type. A name that is not found
        /// returns success without touching the device.
        /// </summary>
        public override BaseWorker.WorkerResult MainWriteMeasurement(Data.MeasurementToWrite item)
        {
            ASAP2Lib.Sections.T_MEASUREMENT measurement = AppContext.GlobalState.Get_MeasurementObject(item.Name);
            if (measurement == null)
            {
                return new BaseWorker.WorkerResult();
            }

            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                if (!measurement.Has_BitMask())
                {
                    if (_exchanger.App_Address_Write(measurement.Get_ECU_ADDRESS__Address(), measurement.PHYS_to_Bytes(item.PhysValue), _workspace.FourByteAddressFlag))
                    {
                        return new BaseWorker.WorkerResult();
                    }
                    continue;
                }

                if (!_exchanger.App_Address_Read(measurement.Get_ECU_ADDRESS__Address(), measurement.Get_DataType_Size(), _workspace.FourByteAddressFlag))
                {
                    continue;
                }

                byte[] current = new byte[measurement.Get_DataType_Size()];
                Array.Copy(_exchanger.RxData, current, measurement.Get_DataType_Size());
                uint keepMask = ~measurement.Get_BitMask();
                ASAP2Lib.E_DataType dataType = new ASAP2Lib.E_DataType(measurement.P_DataType, measurement.LeastSignificantByteFirst);
                long kept = dataType.Convert_Bytes_To_INT_Value(ref current, 0, uint.MaxValue) & keepMask;
                int shift = ASAP2Lib.E_DataType.MaskToRightShift(measurement.Get_BitMask());
                long value = measurement.PHYS_to_INT_Value(item.PhysValue);
                value = (value << (shift & 0x3F)) & measurement.Get_BitMask();
                value = kept | value;
                if (_exchanger.App_Address_Write(measurement.Get_ECU_ADDRESS__Address(), measurement.INT_Value_to_Bytes(value), _workspace.FourByteAddressFlag))
                {
                    return new BaseWorker.WorkerResult();
                }
            }

            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MEASUREMENT_ERROR, item.Name + " - Atividade cancelada.");
        }

        /// <summary>
        /// Reads one adjustable at its address and reports it, trying up to NumberLookup.GetInt(6)
        /// times. An unknown name returns success with nothing reported.
        /// </summary>
        public override BaseWorker.WorkerResult MainReadAdjustable(Data.AdjustableToRead item)
        {
            ASAP2Lib.Sections.T_CHARACTERISTIC characteristic = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (characteristic == null)
            {
                return new BaseWorker.WorkerResult();
            }

            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                if (_exchanger.App_Address_Read(characteristic.P_Address, characteristic.Get_RECORD_LAYOUT__DataType_Size(), _workspace.FourByteAddressFlag))
                {
                    Data.AdjustableRead adjustableRead = new Data.AdjustableRead(characteristic);
                    adjustableRead.SetValues(_exchanger.RxData);
                    _report_progress(BaseWorker.ReportType.ADJUSTABLE_VALUE, adjustableRead);
                    return new BaseWorker.WorkerResult();
                }
            }

            return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.ADJUSTABLE_ERROR, item.Name + " - Atividade cancelada.");
        }

        /// <summary>
        /// Static read of one adjustable on a caller-supplied exchanger; it returns null when the
        /// name is unknown or all attempts fail.
        /// </summary>
        public static Data.AdjustableRead DirectReadAdjustable(max_Comm.EVSABEX_exchanger ex, bool four_byte_addr_flag, Data.AdjustableToRead item)
        {
            ASAP2Lib.Sections.T_CHARACTERISTIC characteristic = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (characteristic == null)
            {
                return null;
            }

            for (int attempts = NumberLookup.GetInt(6); attempts > 0; attempts--)
            {
                if (ex.App_Address_Read(characteristic.P_Address, characteristic.Get_RECORD_LAYOUT__DataType_Size(), four_byte_addr_flag))
                {
                    Data.AdjustableRead adjustableRead = new Data.AdjustableRead(characteristic);
                    adjustableRead.SetValues(ex.RxData);
                    return adjustableRead;
                }
            }

            return null;
        }

        /// <summary>
        /// Reads a map or vector in chunks of the read buffer size and places each chunk at its
        /// running offset in one result, which is reported only after the whole read succeeds. The
        /// failure budget is shared across all chunks.
        /// </summary>
        public override BaseWorker.WorkerResult MainReadMap(Data.MapVectorToRead item)
        {
            uint remaining = (uint)item.GetNumberOfBytesToRead();
            uint address = (uint)item.StartAddress;
            uint bufferSize = GetReadBufferSize();
            uint offset = 0u;
            int attempts = NumberLookup.GetInt(6);
            Data.MapVectorRead mapVectorRead = new Data.MapVectorRead(item);
            // A failed chunk is retried at the same address and offset until the shared budget
            // runs out.
            while (remaining > 0 && attempts > 0)
            {
                uint size = remaining;
                if (size > bufferSize)
                {
                    size = bufferSize;
                }

                // The size is narrowed to a byte for the exchanger call, as in UploadBlocks.
                if (!_exchanger.App_Address_Read(address, (byte)size, _workspace.FourByteAddressFlag))
                {
                    attempts--;
                    continue;
                }

                mapVectorRead.SetValues(_exchanger.RxData, (int)offset, (int)size);
                remaining -= size;
                address += size;
                offset += size;
            }

            if (attempts == 0)
            {
                return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.MAP_VECTOR_ERROR, item.Name + " - Atividade cancelada.");
            }

            _report_progress(BaseWorker.ReportType.MAP_VECTOR_VALUE, mapVectorRead);
            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Static chunked map read using the caller's exchanger and chunk size; it returns null
        /// instead of an error result once the shared budget is used up.
        /// </summary>
        public static Data.MapVectorRead DirectReadMap(max_Comm.EVSABEX_exchanger ex, bool four_byte_addr_flag, Data.MapVectorToRead item, uint buffer_size)
        {
            uint remaining = (uint)item.GetNumberOfBytesToRead();
            uint address = (uint)item.StartAddress;
            uint bufferSize = buffer_size;
            uint offset = 0u;
            int attempts = NumberLookup.GetInt(6);
            Data.MapVectorRead mapVectorRead = new Data.MapVectorRead(item);
            while (remaining > 0 && attempts > 0)
            {
                uint size = remaining;
                if (size > bufferSize)
                {
                    size = bufferSize;
                }

                if (!ex.App_Address_Read(address, (byte)size, four_byte_addr_flag))
                {
                    attempts--;
                    continue;
                }

                mapVectorRead.SetValues(ex.RxData, (int)offset, (int)size);
                remaining -= size;
                address += size;
                offset += size;
            }

            if (attempts == 0)
            {
                return null;
            }

            return mapVectorRead;
        }

        /// <summary>
        /// Ends the main session by closing the link; close errors are swallowed by
        /// CloseConnection.
        /// </summary>
        public override void MainClose()
        {
            CloseConnection();
        }
    }
}
