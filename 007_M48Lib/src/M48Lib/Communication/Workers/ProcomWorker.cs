/*
 * Drives a serial controller link through an LC02_exchanger. One init/connect/close sequence backs
 * all three modes: memory upload, RAM download and the live Main mode. Init must run before
 * Connect and before any read or write, because every operation uses the exchanger that Init
 * creates. Connect retries the link, checks the firmware version and may raise the baud rate.
 * Reads and writes are split into chunks bounded by a 250-byte local buffer and the workspace
 * limits, retried on failure and reported through _report_progress. Bit-masked values are written
 * by read-modify-write, and Close shuts the port while swallowing any error.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CommonLib.Memory;

namespace M48Lib.Communication.Workers
{
    public class ProcomWorker : BaseWorker, IWorker
    {
        /// <summary>
        /// Replaced by each init call and shared by connect, every transfer and close; it stays
        /// null until an init runs.
        /// </summary>
        private max_Comm.LC02_exchanger comOb = null;

        /// <summary>
        /// Trace window created together with the worker; it is handed to each new exchanger, shown
        /// or hidden on request and closed on Dispose.
        /// </summary>
        private max_Comm.IEPR_Tracer m_tracer = new Forms.TraceForm.SimpleTraceForm();

        /// <summary>
        /// Largest read chunk in bytes; write chunks are 6 bytes smaller. Upload and map reads use
        /// it directly, while measurement reads also cap it by the workspace limit.
        /// </summary>
        private int m_localBufferSize = 250;

        private const int logBufferSize = 10;
        public override string WorkerType() { return "Procom"; }
        public override string WorkerText() { return "Procom Interface : Electro Technology, ODESSA"; }
        /// <summary>
        /// These capability flags tell callers which modes this worker accepts: upload and RAM
        /// download are accepted, ROM download is not.
        /// </summary>
        public override bool UploadSupported() { return true; }
        public override bool RomDownloadSupported() { return false; }
        public override bool RamDownloadSupported() { return true; }

        public ProcomWorker() { }
        public ProcomWorker(MyApp.Workspace workspace) : base(workspace) { }
        public ProcomWorker(MyApp.Workspace workspace, MyApp.BaseForm.BaseFormCollection base_forms) : base(workspace, base_forms) { }
        /// <summary>
        /// Closes the trace window before the base class disposes the rest.
        /// </summary>
        public override void Dispose()
        {
            if (m_tracer != null)
                m_tracer.Close();
            base.Dispose();
        }
        public override void ShowTraceForm()
        {
            if (m_tracer != null)
                m_tracer.Show();
            if (m_tracer != null)
                m_tracer.BringToFront();
        }
        public override void HideTraceForm()
        {
            if (m_tracer != null)
                m_tracer.Hide();
        }

        /// <summary>
        /// Chunk size for multi-address measurement reads is the smaller of the local buffer and
        /// the workspace read limit, e.g. min(250, 200) = 200.
        /// </summary>
        private int log_buffer_size()
        {
            return Math.Min(m_localBufferSize, _workspace.ReadMultiBufferMaxLength);
        }
        /// <summary>
        /// Write chunk size is six bytes under the local buffer, then capped by the workspace
        /// limit: with WriteBufferMaxLength 300 the result is 244, with 128 it is 128.
        /// </summary>
        private int log_write_buffer_size()
        {
            return Math.Min(m_localBufferSize - 6, _workspace.WriteBufferMaxLength);
        }


        /// <summary>
        /// Replaces any previous exchanger with a new one bound to the tracer. It does not open the
        /// link and always reports success.
        /// </summary>
        private WorkerResult log_upload_init()
        {
            //--- Connect
            comOb = new max_Comm.LC02_exchanger(m_tracer);
            return new WorkerResult();
        }
        private WorkerResult log_upload_connect()
        {
            // Allows up to 10 connect attempts, 100 ms apart; only a failed Connect uses up an
            // attempt.
            var remainingRetries = 10;
            while (remainingRetries > 0)
            {
                var connectionSuccess = comOb.Connect("");
                if (!connectionSuccess)
                {
                    remainingRetries -= 1;
                    System.Threading.Thread.Sleep(100);
                    continue;
                }
                var deviceVersion = comOb.Get_Version();
                _report_progress(ReportType.Connect, deviceVersion);
                // A version mismatch fails at once without retrying. The reported version is
                // trimmed before the comparison, the expected one is not.
                if (deviceVersion.Trim() != _workspace.ExpectedFirmwareVersion)
                    return new WorkerResult(WorkerResult.ProcType.Connect, "Expected controller version does not match the current version.");
                // The local port switches to MaxBaudRate only after Set_BitRate succeeds on the
                // device. If the device refuses, the link stays at its current rate and connect
                // still succeeds; the 50 ms pause follows the switch.
                if (_workspace.ChangeBaudRateFlag && comOb.Set_BitRate(_workspace.MaxBaudRate.ToString()))
                {
                    comOb.ChangeBps(_workspace.MaxBaudRate);
                    System.Threading.Thread.Sleep(50);
                }
                return new WorkerResult();
            }
            return new WorkerResult(WorkerResult.ProcType.Connect, "Connect failed");
        }
        private void log_upload_close()
        {
            // Any exception from closing is caught and dropped, so close never throws; this
            // includes the one raised when no init ran and comOb is null.
            try
            {
                comOb.CloseComPort();
            }
            catch (Exception ex)
            {
                var errorMessage = ex.Message;
            }
        }

        protected override WorkerResult UploadInit()
        {
            return log_upload_init();
        }
        protected override WorkerResult UploadConnect()
        {
            return log_upload_connect();
        }

        /// <summary>
        /// Reads each block's range in chunks of at most 250 bytes and appends them to block.Data,
        /// reporting overall percent progress. Progress is bytes read over the sum of all block
        /// sizes, e.g. 500 of 2000 gives 25.
        /// </summary>
        protected override WorkerResult UploadBlocks(BlockCollection blocks)
        {
            ulong totalUploadedBytes = 0;
            ulong totalUploadableBytes = 0;
            foreach (var block in blocks)
                totalUploadableBytes += block.Range.Size();


            // Buffer size
            var bufferSize = (byte)m_localBufferSize;

            foreach (var block in blocks)
            {
                // Data already in the list is kept; new bytes are appended after it.
                if (block.Data == null)
                    block.Data = new List<byte>();

                // The retry budget is per block and reset after every good chunk. The upload fails
                // only when a read fails with the counter already at 0, i.e. on the eleventh
                // consecutive failure.
                var remainingRetries = 10;
                var readAddress = block.Range.StartAddress;
                while (readAddress <= block.Range.StopAddress)
                {
                    // The range is inclusive: 0x100..0x1FF holds 256 bytes, read as a chunk of 250
                    // and then one of 6.
                    var bytesToRead = block.Range.StopAddress - readAddress + 1;
                    if (bytesToRead >= bufferSize)
                        bytesToRead = bufferSize;

                    // Try to read
                    var readSuccessFlag = comOb.App_4B_Address_Read(readAddress, (byte)bytesToRead);

                    // Read success
                    if (readSuccessFlag)
                    {
                        // Only the first bytesToRead bytes of the exchanger buffer belong to this
                        // chunk.
                        for (int i = 0; i < bytesToRead; i++)
                            block.Data.Add(comOb.Get_Local_Buffer()[i]);

                        totalUploadedBytes += bytesToRead;

                        _report_progress(ReportType.Uploading, (int)Math.Round((double)totalUploadedBytes / totalUploadableBytes * 100.0));

                        // Reset the error counters
                        remainingRetries = 10;

                        readAddress += bytesToRead;
                    }
                    // Read try again
                    else
                    {
                        if (remainingRetries == 0)
                            return new WorkerResult(WorkerResult.ProcType.Uploading, "Timed out trying to read blocks.");
                        remainingRetries -= 1;
                    }

                    // Cancellation is polled after every attempt, failed or not, so a stalled read
                    // can still be stopped.
                    if (_cancellation_pending())
                        return new WorkerResult(WorkerResult.ProcType.Uploading, "Your operation was cancelled");
                }
            }

            _report_progress(ReportType.Uploading, 100);

            return new WorkerResult();
        }

        protected override void UploadClose()
        {
            log_upload_close();
        }

        protected override WorkerResult DownloadInit()
        {
            return log_upload_init();
        }
        protected override WorkerResult DownloadConnect()
        {
            return log_upload_connect();
        }
        /// <summary>
        /// Writes each memory-map range to device RAM in chunks of log_write_buffer_size(), taking
        /// bytes from the file image at the same absolute address. A failed write aborts at once
        /// without retry.
        /// </summary>
        protected override WorkerResult DownloadBlocksToRam(DownloadParams p)
        {
            // Progress bar
            ulong totalWrittenBytes = 0;
            ulong totalWritableBytes = 0;
            foreach (var range in p.MemoryMap.Ranges)
                totalWritableBytes += range.Size();

            foreach (var range in p.MemoryMap.Ranges)
            {
                var writeAddress = range.StartAddress;

                while (writeAddress <= range.StopAddress)
                {
                    var bytesToWrite = range.StopAddress - writeAddress + 1;
                    if (bytesToWrite > log_write_buffer_size())
                        bytesToWrite = (uint)log_write_buffer_size();

                    // Copy bytes
                    var buf = new byte[(int)bytesToWrite];
                    for (int i = 0; i <= (int)bytesToWrite - 1; i++)
                    {
                        // Addresses past the end of the binary image are padded with zeros. With a
                        // 0x1000-byte image, a chunk covering 0xFF8..0x1007 gets 0 in its last 8
                        // bytes.
                        if (writeAddress + i >= p.FileFormat.BinaryData().Length)
                            buf[i] = 0;
                        else
                            buf[i] = p.FileFormat.BinaryData()[writeAddress + i];
                    }

                    var writeOk = comOb.App_4B_Address_Write(writeAddress, buf);

                    // Write failed
                    if (!writeOk)
                        return new WorkerResult(WorkerResult.ProcType.Downloading, "An error occurred while writing the memory locations, the operation was cancelled.");

                    totalWrittenBytes += bytesToWrite;
                    // Progress is bytes written over the total map size, and it uses the Uploading
                    // report type here as well.
                    _report_progress(ReportType.Uploading, (int)Math.Round((double)totalWrittenBytes / totalWritableBytes * 100));

                    writeAddress += bytesToWrite;
                }

                // Cancellation is checked only after a whole range has been written.
                if (_cancellation_pending())
                    return new WorkerResult(WorkerResult.ProcType.Downloading, "Your operation was cancelled");
            }

            _report_progress(ReportType.Uploading, 100);

            return new WorkerResult();
        }

        protected override void DownloadClose()
        {
            log_upload_close();
        }

        //--- mode of operating
        public override WorkerResult MainInit()
        {
            return log_upload_init();
        }

        public override WorkerResult MainConnect()
        {
            return log_upload_connect();
        }
        /// <summary>
        /// With no items, only probes the link. Otherwise it groups the items into multi-address
        /// requests no larger than log_buffer_size() and reports each value read.
        /// </summary>
        public override WorkerResult MainReadMeasurements(Data.MeasurementToReadCollection items)
        {
            // Nothing to read: only test the wire between adapter and computer
            if (items.Count == 0)
            {
                bool flag = false;
                // The probe makes up to MaxSerialReadErrors version requests, and any non-empty
                // reply counts as success. A limit of 0 or less makes no request and fails.
                int num0 = _workspace.MaxSerialReadErrors;
                while (!flag && num0 > 0)
                {
                    bool isAdaptorCommunicating = comOb.Get_Version() != "";
                    if (isAdaptorCommunicating)
                        flag = true;
                    else
                        num0 -= 1;
                }

                if (!flag)
                    return new WorkerResult(WorkerResult.ProcType.ReadingMeasurements, "failed to communicate with microcontroller");
                return new WorkerResult();
            }

            // Main loop
            foreach (var multiAddr in items.ToMultiAddrs(log_buffer_size()))
            {
                bool readSuccess = false;

                // Each request gets MaxSerialReadErrors attempts. A request that still fails ends
                // the whole read, and values already reported stay reported.
                var reps = _workspace.MaxSerialReadErrors;
                while ((!readSuccess && reps > 0))
                {
                    if (comOb.App_4B_Multi(multiAddr))
                        readSuccess = true;
                    else
                        reps -= 1;
                }

                // Error
                if (!(readSuccess))
                    return new WorkerResult(WorkerResult.ProcType.ReadingMeasurements, "Timed out trying to read measurements.");

                // Get bytes
                multiAddr.SetReceivedBytes(comOb.Get_Local_Buffer());

                // Remove remaining empty vars (that we could not read)
                multiAddr.RemoveEmptyVars();

                // For each measurement read
                foreach (var var in ((max_Comm.MultiAddr)multiAddr).Vars)
                {
                    // Each remaining var is reported separately, with its section and its own
                    // received bytes.
                    var measurement = (M48Lib.Communication.Data.MeasurementToReadCollection.MultiAddrVar)var;

                    // Yield
                    _report_progress(ReportType.MeasurementRead, new Data.MeasurementRead(measurement.Section, measurement.ReceivedBytes));
                }
            }

            return new WorkerResult();
        }

        /// <summary>
        /// Unknown names return success without touching the device. Masked values are written
        /// read-modify-write so that bits outside the mask keep their device value; unmasked values
        /// are written whole. Both paths share 10 attempts in total.
        /// </summary>
        public override WorkerResult MainWriteAdjustable(Data.AdjustableToWrite item)
        {
            var adjustable = global::AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (adjustable == null)
                return new WorkerResult();

            var writeRetries = 10;
            while (writeRetries > 0)
            {
                // Mask or non mask
                var hasBitMask = adjustable.Has_BitMask();

                // Mask
                if (hasBitMask)
                {
                    // The attempt is counted before the read, so a failed read and a failed write
                    // both use one up.
                    writeRetries -= 1;

                    if (!comOb.App_4B_Address_Read(adjustable.P_Address, adjustable.Get_RECORD_LAYOUT__DataType_Size()))
                        continue;

                    // Get value to write
                    var valueReadBytes = new byte[(int)adjustable.Get_RECORD_LAYOUT__DataType_Size()];
                    Array.Copy(comOb.Get_Local_Buffer(), valueReadBytes, (int)adjustable.Get_RECORD_LAYOUT__DataType_Size());

                    // Complement: not Bitmask
                    var bitMaskComplement = ~adjustable.Get_BitMask();

                    // Binary value
                    var dataTypes = new ASAP2Lib.E_DataType(adjustable.Get_DataType(), adjustable.LeastSignificantByteFirst);
                    // Keeps only the bits of the current device value that lie outside the mask.
                    long valueByteBits = dataTypes.Convert_Bytes_To_INT_Value(ref valueReadBytes, 0, uint.MaxValue) & bitMaskComplement;

                    // Read value
                    var _splitted = ASAP2Lib.E_DataType.MaskToRightShift(adjustable.Get_BitMask());

                    // Write value
                    long valueWriteBits = adjustable.PHYS_to_INT_Value(item.PhysValue);
                    // The new raw value is shifted into the mask's position and clipped to it; &
                    // 0x3F keeps the shift count within 0..63. Example: with mask 0x0F0 and a
                    // shift count of 4, current 0xABC and new value 5 give kept 0xA0C and new
                    // 0x050, so 0xA5C is written.
                    valueWriteBits = valueWriteBits << (_splitted & 0x3F) & adjustable.Get_BitMask();

                    // Combine the value read and the value to write
                    valueWriteBits = valueByteBits | valueWriteBits;
                    if (comOb.App_4B_Address_Write(adjustable.P_Address, adjustable.INT_Value_to_Bytes(valueWriteBits)))
                        return new WorkerResult();
                }
                // Write value
                else
                {
                    if (comOb.App_4B_Address_Write(adjustable.P_Address, adjustable.PHYS_to_Bytes(item.PhysValue)))
                        return new WorkerResult();
                    writeRetries -= 1;
                }
            }

            return new WorkerResult(WorkerResult.ProcType.WritingAdjustables, item.Name + ": Timed out trying to write adjustable.");
        }

        /// <summary>
        /// Writes the map bytes in chunks of log_write_buffer_size(), starting at the item's write
        /// address. The 10 allowed failures are counted over the whole map, not per chunk, and a
        /// failed chunk is retried from the same offset.
        /// </summary>
        public override WorkerResult MainWriteMap(Data.MapVectorToWrite item)
        {
            int _bytesToWrite = item.ByteArray.Length;
            long _writeAddress = (long)item.GetWriteAddress();
            int _arrayIndex = 0;
            int remainingRetries = 10;

            while (_bytesToWrite > 0 && remainingRetries > 0)
            {
                var bytesToWrite = _bytesToWrite;

                if (bytesToWrite > log_write_buffer_size())
                    bytesToWrite = log_write_buffer_size();

                var buf = new byte[bytesToWrite];
                Array.Copy(item.ByteArray, _arrayIndex, buf, 0, bytesToWrite);

                if (comOb.App_4B_Address_Write((uint)_writeAddress, buf))
                {
                    _bytesToWrite -= bytesToWrite;
                    _writeAddress += bytesToWrite;
                    _arrayIndex += bytesToWrite;
                }
                else
                {
                    remainingRetries -= 1;
                }
            }

            // Retries reach 0 only through a failure while bytes are still pending, so this result
            // means the write is unfinished.
            if (remainingRetries == 0)
                return new WorkerResult(WorkerResult.ProcType.WritingMaps, item.Name + ": Timed out trying to write MAP/VECTOR.");

            return new WorkerResult();
        }

        /// <summary>
        /// Uses the same masked read-modify-write or whole-value write as MainWriteAdjustable, but
        /// at the measurement's ECU address and with its own data type size. Unknown names succeed
        /// silently.
        /// </summary>
        public override WorkerResult MainWriteMeasurement(Data.MeasurementToWrite item)
        {
            var measurement = global::AppContext.GlobalState.Get_MeasurementObject(item.Name);
            if (measurement == null)
                return new WorkerResult();

            var writeRetries = 10;
            while (writeRetries > 0)
            {
                // Mask
                if (measurement.Has_BitMask())
                {
                    writeRetries -= 1;

                    // Reading measurement
                    if (!comOb.App_4B_Address_Read(measurement.Get_ECU_ADDRESS__Address(), measurement.Get_DataType_Size()))
                        continue;

                    var messureReadBytes = new byte[(int)measurement.Get_DataType_Size()];
                    Array.Copy(comOb.Get_Local_Buffer(), messureReadBytes, (int)measurement.Get_DataType_Size());

                    var bitMaskComplement = ~measurement.Get_BitMask();

                    var dataType = new ASAP2Lib.E_DataType(measurement.P_DataType, measurement.LeastSignificantByteFirst);
                    long valueReadBits = dataType.Convert_Bytes_To_INT_Value(ref messureReadBytes, 0, uint.MaxValue) & bitMaskComplement;

                    var splitted = ASAP2Lib.E_DataType.MaskToRightShift(measurement.Get_BitMask());

                    long valueWriteBits = measurement.PHYS_to_INT_Value(item.PhysValue);
                    valueWriteBits = valueWriteBits << (splitted & 0x3F) & measurement.Get_BitMask();

                    valueWriteBits = valueReadBits | valueWriteBits;
                    if (comOb.App_4B_Address_Write(measurement.Get_ECU_ADDRESS__Address(), measurement.INT_Value_to_Bytes(valueWriteBits)))
                        return new WorkerResult();
                }
                // Write value
                else
                {
                    if (comOb.App_4B_Address_Write(measurement.Get_ECU_ADDRESS__Address(), measurement.PHYS_to_Bytes(item.PhysValue)))
                        return new WorkerResult();
                    writeRetries -= 1;
                }
            }

            return new WorkerResult(WorkerResult.ProcType.WritingMeasurements, item.Name + ": Timed out trying to write measurement.");
        }

        /// <summary>
        /// Makes up to 10 reads of the value's size at its address. The first success decodes the
        /// local buffer into an AdjustableRead and reports it; unknown names succeed without a
        /// report.
        /// </summary>
        public override WorkerResult MainReadAdjustable(Data.AdjustableToRead item)
        {
            var adjustable = global::AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (adjustable == null)
                return new WorkerResult();

            var remainingRetries = 10;

            while (remainingRetries > 0)
            {
                if (comOb.App_4B_Address_Read(adjustable.P_Address, adjustable.Get_RECORD_LAYOUT__DataType_Size()))
                {
                    var adjustableRead = new Data.AdjustableRead(adjustable);
                    adjustableRead.SetValues(comOb.Get_Local_Buffer());

                    // Report progress
                    _report_progress(ReportType.AdjustableRead, adjustableRead);
                    return new WorkerResult();
                }
                remainingRetries -= 1;
            }
            return new WorkerResult(WorkerResult.ProcType.ReadingAdjustables, item.Name + ": Timed out trying to read adjustable.");
        }

        /// <summary>
        /// Reads the map in chunks of at most 250 bytes, capped by the local buffer rather than the
        /// workspace limit, and decodes each chunk into translated at its running offset. Failures
        /// are counted over the whole map, and the result is reported once, only after every byte
        /// has been read.
        /// </summary>
        public override WorkerResult MainReadMap(Data.MapVectorToRead item)
        {
            int _bytesToRead = item.GetNumberOfBytesToRead();

            // Address of the start
            int _writeAddress = (int)item.StartAddress;
            // Buffer index
            int _arrayIndex = 0;
            var _remainingRetries = 10;

            // The item with translated bytes
            var translated = new Data.MapVectorRead(item);

            // Loop till retries or till bytes to read
            while (_remainingRetries > 0 && _bytesToRead > 0)
            {
                // Bytes to read
                int bytesToRead = _bytesToRead;

                // Limit the number of bytes to read
                if (bytesToRead > m_localBufferSize)
                    bytesToRead = m_localBufferSize;

                // Read bytes
                if (comOb.App_4B_Address_Read((uint)_writeAddress, (byte)bytesToRead))
                {
                    // Translate the readed bytes to map_vector
                    translated.SetValues(comOb.Get_Local_Buffer(), _arrayIndex, bytesToRead);

                    // Decrement and increment
                    _bytesToRead -= bytesToRead;
                    _writeAddress += bytesToRead;
                    _arrayIndex += bytesToRead;
                }
                else
                {
                    _remainingRetries -= 1;
                }
            }

            // Check if all bytes were read
            if (_remainingRetries == 0)
                return new WorkerResult(WorkerResult.ProcType.ReadingMaps, item.Name + ": Timed out trying to read map.");

            // Finally yield results
            _report_progress(ReportType.MapVectorRead, translated);

            return new WorkerResult();

        }

        /// <summary>
        /// Closes the port through the same error-swallowing close used by upload and download.
        /// </summary>
        public override void MainClose()
        {
            log_upload_close();
        }

    }
}
