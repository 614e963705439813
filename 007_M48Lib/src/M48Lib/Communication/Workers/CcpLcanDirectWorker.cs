/*
 * Talks CCP to an ECU through the static LcanDriver API, so all connection state lives in that
 * driver rather than in this object. Each mode runs init, connect, work and close. DoInit pushes
 * bitrate, CRO/DTO, station address, byte order and unlock keys into the driver; DoConnect retries
 * connect and unlock and checks the ECU ID; DoClose disconnects. Reads use Upload or ShortUpload,
 * and writes set MTA0 and then call DNLOAD, each with a budget of UPDATE_NO_OF_RETRIES attempts.
 * Flash writes instead hand S-record text to the driver, and results travel back through
 * WorkerResult values and _report_progress.
 */
namespace M48Lib.Communication.Workers
{
    #region Namespace CcpLcanDirectWorker Using Directives
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;
    using CAN_LIB;
    using static CAN_LIB.CAN_HW;
    using CAN_LIB.Peak.Can.Basic;
    using CommonLib;
    using CommonLib.Memory;
    using Data;
    using Drivers;
    using static Drivers.LcanDriver;
    using AppContext = global::AppContext;
    using MyApp;
    using ASAP2Lib;
    using ASAP2Lib.Sections;
    #endregion

    /// <summary>
    /// Class CcpLcanDirectWorker.
    /// Implements the <see cref="BaseWorker" />
    /// Implements the <see cref="IWorker" />
    /// </summary>
    /// <seealso cref="BaseWorker" />
    /// <seealso cref="IWorker" />
    public class CcpLcanDirectWorker : BaseWorker, IWorker
    {
        #region Fields and Properties

        /// <summary>
        /// The trace form
        /// </summary>
        private CAN_Logger m_trace_form;

        /// <summary>
        /// The update no of retries
        /// </summary>
        private const int UPDATE_NO_OF_RETRIES = 10;

        /// <summary>
        /// The update seconds per step
        /// </summary>
        private const int UPDATE_SECONDS_PER_STEP = 1;

        /// <summary>
        /// The upload steps
        /// </summary>
        private const int UPLOAD_STEPS = 4;

        /// <summary>
        /// The program progress callback
        /// </summary>
        private LcanDriver.ProgramEcuCallback m_program_progress_callback;


        /// <summary>
        /// Returns the type of the worker.
        /// </summary>
        /// <returns>System.String.</returns>
        public override String WorkerType()
        {
            // The returned label names the transport; WorkerText returns the same wording split
            // over two lines with a line break.
            return "CCP via LIN-BUS (PEAK PCAN-LAN)";
        }

        /// <summary>
        /// Returns the display text of the worker.
        /// </summary>
        /// <returns></returns>
        public override String WorkerText()
        {
            return "CCP via LIN-BUS\r\n(PEAK PCAN-LAN)";
        }

        /// <summary>
        /// Determines whether this instance [can support upload].
        /// </summary>
        /// <returns><c>true</c> if this instance [can support upload]; otherwise, <c>false</c>.</returns>
        public override Boolean UploadSupported()
        {
            // Upload, ROM download and RAM download are all offered exactly when the driver
            // reports its library as available, so the three answers always agree.
            return LcanDriver.LIB_AVAILABLE;
        }

        /// <summary>
        /// Determines whether [can support rom download].
        /// </summary>
        /// <returns><c>true</c> if [can support rom download]; otherwise, <c>false</c>.</returns>
        public override Boolean RomDownloadSupported()
        {
            return LcanDriver.LIB_AVAILABLE;
        }

        /// <summary>
        /// Determines whether [can support ram download].
        /// </summary>
        /// <returns><c>true</c> if [can support ram download]; otherwise, <c>false</c>.</returns>
        public override Boolean RamDownloadSupported()
        {
            return LcanDriver.LIB_AVAILABLE;
        }

        #endregion

        #region Methods


        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public override void Dispose()
        {
            // The form is closed before base cleanup; when m_trace_form is null only the base
            // dispose runs.
            m_trace_form?.Close();
            base.Dispose();
        }


        /// <summary>
        /// Shows the trace form.
        /// </summary>
        public override void ShowTraceForm()
        {
            // Both calls are null-conditional, so showing, raising or hiding does nothing when no
            // trace form exists.
            m_trace_form?.Show();
            m_trace_form?.BringToFront();
        }

        /// <summary>
        /// Hides the trace form.
        /// </summary>
        public override void HideTraceForm()
        {
            m_trace_form?.Hide();
        }

        /// <summary>
        /// Initializes the worker.
        /// </summary>
        private void InitializeWorker()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CcpLcanDirectWorker"/> class.
        /// </summary>
        public CcpLcanDirectWorker()
        {
            // All three constructors end by calling InitializeWorker, which has an empty body;
            // they differ only in what they pass to BaseWorker.
            InitializeWorker();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CcpLcanDirectWorker"/> class.
        /// </summary>
        /// <param name="workspace">The workspace.</param>
        public CcpLcanDirectWorker(MyApp.Workspace workspace)
            : base(workspace)
        {
            InitializeWorker();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CcpLcanDirectWorker"/> class.
        /// </summary>
        /// <param name="workspace">The workspace.</param>
        /// <param name="base_forms">The base forms.</param>
        public CcpLcanDirectWorker(MyApp.Workspace workspace, MyApp.BaseForm.BaseFormCollection base_forms)
            : base(workspace, base_forms)
        {
            InitializeWorker();
        }

        /// <summary>
        /// Initializes the driver with the workspace settings.
        /// </summary>
        /// <param name="priv">The privilege level.</param>
        /// <returns>WorkerResult.</returns>
        private WorkerResult DoInit(CAN_LIB.CCP.PrivilegeLevel priv)
        {
            // Settings are pushed into the static driver in a fixed order. In priv, the value-2
            // bit enables the unlock key and the 0x30 bits enable single page mode. UploadInit and
            // MainInit pass 2, so unlock is on and single page mode is off. DownloadInit passes
            // 0x30, so single page mode is on and unlock is off. The flash-program feature is
            // always off and its key is always empty.
            Int32 l_ccp_ok;

            // initialize the magic dll
            do
            {
                // The loop body runs exactly once because its condition is the constant false.
                l_ccp_ok = LcanDriver.Init();
            }
            while (false);

            // set the baud rate
            {
                // convert can to lin bitrate
                LcanDriver.BitRate l_bitrate;
                // The workspace stores only a combo box index; CanBaudRateCollection maps it to a
                // PCAN baud rate, which is then translated into a LIN bitrate.
                TPCANBaudrate baudrate = new CanBaudRateCollection().GetBaudrate(_workspace.CCP_Baudrate_ComboBoxIndex);
                TPCANBaudrate l_can_bitrate = baudrate;

                // should really be ok, but well...
                switch (l_can_bitrate)
                {
                    // Only two CAN settings are accepted: 38.4 kBd maps to LIN 19.2 kBit (half)
                    // and 57.6 kBd maps to LIN 9.6 kBit (one sixth).
                    case TPCANBaudrate.PCAN_BAUD_38K4:
                        l_bitrate = LcanDriver.BitRate.BITRATE_19K2;
                        break;

                    case TPCANBaudrate.PCAN_BAUD_57K6:
                        l_bitrate = LcanDriver.BitRate.BITRATE_9K6;
                        break;

                    // Any other selection ends init here with an ERROR, before the CRO, DTO,
                    // station address, unlock features or keys are set, so the driver keeps
                    // whatever it held before.
                    default:

                        // conversion error
                        return new WorkerResult(WorkerResult.ProcType.ERROR, "Cannot convert CAN baudrate to LIN baudrate.");
                }

                LcanDriver.SetBitrate(l_bitrate);
            }

            // define the channels by telegram numbers
            {
                // Per CCP, the CRO telegram carries commands to the ECU and the DTO carries its
                // replies; both identifiers come from the workspace.
                LcanDriver.SetCRO(_workspace.CCP_CRO);
                LcanDriver.SetDTO(_workspace.CCP_DTO);
            }

            // set the stationID
            {
                // This station address is separate from the station ID that DoConnect later sets
                // from the expected firmware version.
                LcanDriver.SetStationAddress(_workspace.CCP_StationId);
            }

            // set endianess. false = Motorola/HighByteFirst, true = Intel/LowByteFirst
            {
                LcanDriver.SetEndianess(_workspace.LeastSignificantByteFirst);
            }

            // configure internal or external unlocking features
            {
                // strings are delivered in HEX because this might also contain seed and key data
                // as a result of the LockUnlock-Feature...
                // and we don't want any further conversion to ASCII or anything else..
                LcanDriver.SetLockUnlockFeature(LcanDriver.PL.UNLOCK_KEY, ((((Int32) priv) & 2 /* UNLOCK - PrivilegeLevel*/) > 0));
                
                // when using ...true the ecu sends a seed for every unlock command...
                LcanDriver.SetLockUnlockFeature(LcanDriver.PL.FLASH_PROGRAM, false);

                // single pagemode is required to have a possibility to switch the page.
                // with multipage=enabled the page segment code is nested in block commands
                // and no extra page switch happens..
                LcanDriver.SetLockUnlockFeature(LcanDriver.PL.SINGLE_PAGEMODE, ((((Int32) priv) & 48 /*MEMORY*/) > 0));
            }

            // set ECU-UNLOCK-KEY
            LcanDriver.SetKeyHex(LcanDriver.PL.UNLOCK_KEY, Workspace.UnlockToKeyString(_workspace.UnlockString, _workspace.UnlockStringIsHexValues));

            // no seedKey configured. This is set by default but just to make PL stuff understandable i do this here...
            LcanDriver.SetKeyHex(LcanDriver.PL.FLASH_PROGRAM, "");

            // set the programming level key
            LcanDriver.SetKeyHex(LcanDriver.PL.SINGLE_PAGEMODE, Workspace.UnlockToKeyString(_workspace.PGM_UnlockString, _workspace.UnlockStringIsHexValues));

            // Success here only means the driver was configured; no ECU has been contacted yet.
            return new WorkerResult();
        }

        /// <summary>
        /// Do CCP Connect
        /// </summary>
        /// <param name="skip_station_id_check">Skip the ECU-ID check if set.</param>
        /// <returns><see cref="BaseWorker.WorkerResult"/></returns>
        private WorkerResult DoConnect(bool skip_station_id_check)
        {
            // A single budget of UPDATE_NO_OF_RETRIES attempts is shared by connect and unlock
            // failures. For example, three failed connects followed by seven failed unlocks end
            // with the session error. Each failure except the last sleeps one second, so ten
            // failures cost about nine seconds.
            Int32 l_iNumberOfRetries = UPDATE_NO_OF_RETRIES;

            // OK search for a valid FW
            //
            for (;;)
            {
                {
                    // b becomes true only after both Connect and Unlock return 0; that is the
                    // loop's only exit other than returning an error.
                    Boolean b = false;
                    Int32 l_ccp_ok;

                    // The expected firmware version is pushed as the station ID before every
                    // connect attempt.
                    LcanDriver.SetStationID(_workspace.ExpectedFirmwareVersion);

                    {
                        l_ccp_ok = LcanDriver.Connect();
                    }

                    if (l_ccp_ok != 0)
                    {
                        if (--l_iNumberOfRetries == 0)
                        {
                            return new WorkerResult(WorkerResult.ProcType.ERROR, "Error establishing a physical CCP connection");
                        }
                        else
                        {
                            // UPDATE_SECONDS_PER_STEP is in seconds, so 1 × 1000 gives a 1000 ms
                            // sleep.
                            Thread.Sleep(UPDATE_SECONDS_PER_STEP * 1000);
                        }
                    }
                    else
                    {
                        do
                        {
                            // Unlock runs once after each successful connect; a failed unlock goes
                            // back through a fresh Connect on the next pass rather than retrying
                            // Unlock alone.
                            l_ccp_ok = LcanDriver.Unlock();
                        }
                        while (false);
                        if (l_ccp_ok == 0)
                        {
                            b = true /*right HW target ready to rock'n roll*/;
                        }
                        else
                        {
                            if (--l_iNumberOfRetries == 0)
                            {
                                return new WorkerResult(WorkerResult.ProcType.ERROR, "Error establishing a CCP session");
                            }
                            else
                            {
                                Thread.Sleep(UPDATE_SECONDS_PER_STEP * 1000);
                            }
                        }
                    }

                    if (b)
                    {
                        break;
                    }
                    continue;
                }
            }

            // OK connection sequence done...
            // At this point we are in contact with the Hardware and know it's ecuId....
            //

            if (_cancellation_pending())
            {
                // Cancellation is checked only after the session is up, not during the retry
                // sleeps.
                return new WorkerResult(WorkerResult.ProcType.ERROR, "Download aborted.");
            }

            {
                // The ID read back is reported as connection status before it is compared, so it
                // is shown even when the check fails.
                String ecu_tag_from_hardware = LcanDriver.GetStationID();
                _report_progress(ReportType.CONNECTION_STATUS, ecu_tag_from_hardware);

                // The ECU's tag is trimmed and must start with the expected version, so an
                // expected "A1" accepts " A1.02 " but rejects "xA1". Passing true skips the check,
                // but every call in this class passes false.
                if (!skip_station_id_check && !ecu_tag_from_hardware.Trim().StartsWith(_workspace.ExpectedFirmwareVersion))
                {
                    // A mismatch returns ERROR with both IDs in the message, before any memory is
                    // read or written.
                    return new BaseWorker.WorkerResult(WorkerResult.ProcType.ERROR,
                        "ECU-ID read from ECU ('" + ecu_tag_from_hardware + "') does not match your ECU-ID ('" + _workspace.ExpectedFirmwareVersion + "') in the options.\r\n" +
                        "Perhaps you have not selected the right BIN-File for your specific ECU.");
                }
            }

            return new WorkerResult();
        }

        /// <summary>
        /// Disconnects the station and closes the communication.
        /// </summary>
        private void DoClose()
        {
            // The station is disconnected before communication is closed. Any exception from
            // either call is caught and only its message is read, so the close methods never throw
            // from here. A disconnect that throws also skips the close call.
            try
            {
                LcanDriver.DisconnectStation();
                LcanDriver.CloseCommunication();
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
            }
        }

        /// <summary>
        /// Sets the memory transfer address.
        /// </summary>
        /// <param name="address">The address.</param>
        /// <param name="retries">The retries.</param>
        /// <returns>System.Boolean.</returns>
        private static Boolean SET_MTA0(UInt32 address, Int32 retries = UPDATE_NO_OF_RETRIES)
        {
            do
            {
                {
                    {
                        // Success needs both the driver status and lReturnValue to be 0; if either
                        // is nonzero the method returns false.
                        Int32 lReturnValue = 0;

                        // ok send memory transfer command...
                        if (LcanDriver.SetMemoryTransferAddress(0, 0, address, ref lReturnValue) == 0)
                        {
                            if (lReturnValue == 0)
                            {
                                return true;
                            }
                            else
                            {
                                return false;
                            }
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
            }
            while (--retries > 0);
            return false;
        }

        /// <summary>
        /// Downloads data to the current memory transfer address.
        /// </summary>
        /// <param name="address">The address.</param>
        /// <param name="items">The items.</param>
        /// <param name="retries">The retries.</param>
        /// <returns>System.Boolean.</returns>
        private static Boolean DNLOAD(UInt32 address, Byte[] items, Int32 retries = UPDATE_NO_OF_RETRIES)
        {
            do
            {
                {
                    // lReturnValue starts at 255, so if the driver leaves it untouched the call
                    // counts as a failure, not a success.
                    Int32 lReturnValue = 255;

                    // Sends items at the current MTA0; a nonzero driver status returns false with
                    // no further attempts.
                    if (LcanDriver.DataDownload((Byte)items.Length, items, ref lReturnValue) == 0)
                    {
                        // If the driver call succeeds but the ECU reports a nonzero result, MTA0
                        // is set back to address and the same bytes are sent again, up to retries
                        // passes; a failed reset returns false.
                        if (lReturnValue == 0)
                        {
                            return true;
                        }

                        // do a proper! set memory transfer address nonetheless there is data loss....
                        if (!SET_MTA0(address))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            } while (--retries > 0);

            return false;
        }

        /// <summary>
        /// Sets the memory transfer address and downloads the data.
        /// </summary>
        /// <param name="address">The address.</param>
        /// <param name="items">The items.</param>
        /// <returns>System.Boolean.</returns>
        private static Boolean SET_AND_DNLOAD(UInt32 address, Byte[] items)
        {
            // Each step uses its own UPDATE_NO_OF_RETRIES budget, and the same address is passed
            // to DNLOAD so it can reposition MTA0 before resending.
            if (SET_MTA0(address, UPDATE_NO_OF_RETRIES))
            {
                if (DNLOAD(address, items, UPDATE_NO_OF_RETRIES))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Performs UploadInit.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult UploadInit()
        {
            // Privilege 2 turns on the unlock key and leaves single page mode off, per the bit
            // tests in DoInit.
            return DoInit((CCP.PrivilegeLevel) 2);
        }

        /// <summary>
        /// Performs UploadConnect.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult UploadConnect()
        {
            // False means the ECU ID check is performed.
            return DoConnect(false);
        }

        /// <summary>
        /// Performs UploadBlocks.
        /// </summary>
        /// <param name="blocks">The blocks.</param>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult UploadBlocks(BlockCollection blocks)
        {
            // l counts the bytes received so far, and l_byte_total_count is the sum of all block
            // sizes; their ratio gives the percentage, e.g. 508 of 1016 bytes reports 50.
            UInt64 l = 0;
            UInt64 l_byte_total_count = 0;
            // calculate total upload size
            do
            {
                foreach (Block block in blocks)
                {
                    l_byte_total_count += block.Range.Size();
                }
            }
            while (false);

            // ok start uploading
            {
                // Each Upload asks for at most 254 bytes (0xfe), so a 600-byte block is read as
                // 254, 254 and 92.
                Byte chunk_size = 0xfe;

                Byte[] array = new byte[(Int32) chunk_size];
                Int32 report_counter = 0;
                foreach (Block block in blocks)
                {
                    // Bytes are appended to block.Data, so a block that already holds data keeps
                    // it and the new bytes follow; a null list is replaced by an empty one.
                    if (block.Data == null)
                    {
                        block.Data = new List<byte>();
                    }
                    // MTA0 is set once per block. CCP's UPLOAD advances MTA0 by the bytes read, so
                    // the local address only mirrors the ECU's position.
                    if (!SET_MTA0(block.Range.StartAddress, UPDATE_NO_OF_RETRIES))
                    {
                        return new WorkerResult(WorkerResult.ProcType.WARNING, "Error setting the Memory Transfer Address.");
                    }
                    // errors_left counts consecutive failed chunks and is refilled after every
                    // success, so ten failures in a row end the upload with a WARNING.
                    int errors_left = UPDATE_NO_OF_RETRIES;
                    for (UInt32 address = block.Range.StartAddress; address <= block.Range.StopAddress;)
                    {
                        // count is the number of bytes left up to and including StopAddress,
                        // capped at chunk_size; for Start 0x100 and Stop 0x1FF it starts at 256
                        // and is cut to 254.
                        UInt32 count = ((block.Range.StopAddress - address) + 1);
                        if (count >= chunk_size)
                        {
                            count = chunk_size;
                        }
                        Int32 bytes_moved = 0;
                        Byte[] data = new byte[(int)count];
                        // On failure nothing is appended and address is not advanced; MTA0 is set
                        // back to address so the same chunk is requested again.
                        if (LcanDriver.Upload((byte)count, ref bytes_moved, data) != 0)
                        {
                            if ((--errors_left) == 0)
                            {
                                return new WorkerResult(WorkerResult.ProcType.WARNING, "Too much errors.");
                            }
                            if (!SET_MTA0(address, UPDATE_NO_OF_RETRIES))
                            {
                                return new WorkerResult(WorkerResult.ProcType.WARNING, "Error setting the Memory Transfer Address.");
                            }
                        }
                        else
                        {
                            for (Int32 i = 0; i < count; i++)
                            {
                                block.Data.Add(data[i]);
                            }
                            // update the upload count
                            l += count;
                            // Progress is reported on every 47th successful chunk. The counter
                            // climbs from 0 to 46 (255 - 209), and the chunk that finds it at 46
                            // reports and resets it to 0.
                            if (report_counter < (255 - 209))
                            {
                                report_counter += 1;
                            }
                            else
                            {
                                report_counter = 0;
                                // The percentage is rounded, e.g. 254 of 1016 bytes gives 25.
                                _report_progress(ReportType.UPLOAD_STATUS, (Int32) Math.Round(100.0 * ((Double) l / (Double) l_byte_total_count)));
                            }
                            errors_left = UPDATE_NO_OF_RETRIES;
                            address += count;
                        }
                        // Cancellation is checked after every chunk, whether it failed or not, and
                        // returns a WARNING with the message "Download aborted.".
                        if (_cancellation_pending())
                        {
                            return new WorkerResult(WorkerResult.ProcType.WARNING, "Download aborted.");
                        }
                    }
                }
            }

            // A final 100 is always sent on success because the periodic reports only fire every
            // 47 chunks.
            _report_progress(ReportType.UPLOAD_STATUS, 100);
            return new WorkerResult();
        }

        /// <summary>
        /// Performs UploadClose.
        /// </summary>
        protected override void UploadClose()
        {
            DoClose();
        }

        /// <summary>
        /// Checks whether the first bytes of the buffer all equal the given value.
        /// </summary>
        /// <param name="items">The items.</param>
        /// <param name="num">The number of bytes to check.</param>
        /// <param name="ch">The expected value.</param>
        /// <returns>System.Boolean.</returns>
        private Boolean CheckBufferContent(Byte[] items, UInt32 num, Byte ch)
        {
            {
                // Compares items[0] through items[num-1] with ch and returns false at the first
                // mismatch; num 0 returns true, and a num beyond the array's length throws
                // IndexOutOfRangeException.
                for (Int32 i = 0; i < num; i++)
                {
                    if (items[i] != ch)
                    {
                        return false;
                    }
                }

                // success
                return true;
            }
        }

        /// <summary>
        /// Performs DownloadInit.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult DownloadInit()
        {
           // Privilege 0x30 turns on single page mode and turns off the unlock key, per the bit
           // tests in DoInit.
           return DoInit(((CCP.PrivilegeLevel)0x30 /* FLASH */));
        }
      
        /// <summary>
        /// Performs DownloadConnect.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult DownloadConnect()
        {
            return DoConnect(false);
        }

        /// <summary>
        /// Performs DownloadBlocksToRam.
        /// </summary>
        /// <param name="p">The <see cref="DownloadParams" /> instance containing the event data.</param>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult DownloadBlocksToRam(DownloadParams p)
        {
            // The total is taken from the memory map ranges, not from the file size, so bytes
            // padded past the end of the image still count toward 100 percent.
            UInt64 l = 0;
            UInt64 l_total_byte_count = 0;
            RangeCollection ranges;

            // calculate total upload size
            do
            {
                foreach (Range range in p.MemoryMap.Ranges)
                {
                    l_total_byte_count += range.Size();
                }
            }
            while (false);

            // try to download all about to download blocks
            {
                // MTA0 is set once per range. Per CCP, each DNLOAD advances MTA0 by the chunk it
                // wrote, and DNLOAD only resets it to address when the ECU reports a problem.
                ranges = p.MemoryMap.Ranges;
                foreach (Range range in ranges)
                {
                    if (!SET_MTA0(range.StartAddress, UPDATE_NO_OF_RETRIES))
                    {
                        return new WorkerResult(WorkerResult.ProcType.ERROR, "Error setting the Memory Transfer Address.");
                    }
                    else
                    {
                        if (_cancellation_pending())
                        {
                            return new WorkerResult(WorkerResult.ProcType.ERROR, "Download aborted.");
                        }

                        // The report counter restarts for each range, so a range shorter than 97
                        // chunks never sends an intermediate report.
                        Int32 report_counter = 0;
                        for (UInt32 address = range.StartAddress; address <= range.StopAddress;)
                        {
                            // Chunks are capped at USB_DOWNLOAD_BUFFER_SIZE; the last chunk of a
                            // range is whatever remains up to and including StopAddress.
                            UInt32 count = ((range.StopAddress - address) + 1);
                            if (count > USB_DOWNLOAD_BUFFER_SIZE)
                            {
                                count = USB_DOWNLOAD_BUFFER_SIZE;
                            }
                            Byte[] items = new byte[(int)count];
                            for (Int32 i = 0; i < count; i++)
                            {
                                // The binary image is indexed directly by ECU address, so address
                                // 0x1000 takes byte 0x1000 of BinaryData; addresses past its end
                                // are sent as 0x00.
                                if (address + i >= p.FileFormat.BinaryData().Length)
                                {
                                    items[i] = 0x00;
                                }
                                else
                                {
                                    items[i] = p.FileFormat.BinaryData()[address + i];
                                }
                            }

                            if (!DNLOAD(address, items, UPDATE_NO_OF_RETRIES))
                            {
                                // A failed chunk ends the whole download with ERROR; the message
                                // gives the address as six hex digits and the chunk size.
                                return new WorkerResult(WorkerResult.ProcType.ERROR, "Error while transfering data to ECU [A= " + String.Format("{0:X6}", address) + " N=" + count + "].");
                            }

                            // move forward
                            address += count;
                            l += count;

                            // The counter is compared before it is incremented, so it reports when
                            // it has reached 96 (greater than 0xff - 0xa0 = 95), which is every
                            // 97th chunk of a range.
                            if (report_counter++ > (0xff - 0xa0))
                            {
                                _report_progress(ReportType.DOWNLOAD_STATUS, (Int32) (Math.Round((100.0d*(((Double) l)/((Double) l_total_byte_count))))));
                                report_counter = 0;
                            }

                            // Cancellation is checked both before the first chunk of each range
                            // and after every chunk.
                            if (_cancellation_pending())
                            {
                                return new WorkerResult(WorkerResult.ProcType.ERROR, "Download aborted.");
                            }
                        }
                    }
                }
            }

            _report_progress(ReportType.DOWNLOAD_STATUS, 100);
            return new WorkerResult();
        }

        /// <summary>
        /// Forwards the flash progress of the driver.
        /// </summary>
        /// <param name="current_progress">The current progress.</param>
        /// <returns>System.Int32.</returns>
        private Int32 HandleProgramEcuCallback(Int32 current_progress)
        {
            // Forwards the driver's value unchanged as a DOWNLOAD_STATUS percentage; returning 0
            // tells the driver to proceed.
            _report_progress(ReportType.DOWNLOAD_STATUS, current_progress);

            // ok i wanna proceed
            return 0;
        }

        /// <summary>
        /// Performs DownloadBlocksToFlash.
        /// </summary>
        /// <param name="p">The <see cref="DownloadParams" /> instance containing the event data.</param>
        /// <returns>WorkerResult.</returns>
        protected override WorkerResult DownloadBlocksToFlash(DownloadParams p)
        {
            // Collects, for each map range, every file block that overlaps it, cut down to that
            // range. A block that overlaps two ranges contributes two pieces, in range order. The
            // pieces are then rendered as Motorola S19 text, which is the only form in which the
            // data reaches the driver.
            BlockCollection list = new BlockCollection();

            // find blocks relevant for downloading
            foreach (Range r in p.MemoryMap.Ranges)
            {
                for (Int32 i = 0; i < p.FileFormat.MemoryBlocks().Count; i++)
                {
                    Block block = p.FileFormat.MemoryBlocks()[i];

                    if (r.IsTouchedBy(block.Range))
                    {
                        list.Add(block.Shrink(r));
                    }
                }
            }

            // init S-record trace stuff
            String l_record_file_content = 
                (new BinaryConverterMotorolaS19(list)).Text;

            {
                // The delegate is stored in a field so this object keeps a reference to it after
                // registration; the driver reports flashing progress through it to
                // HandleProgramEcuCallback.
                m_program_progress_callback = new LcanDriver.ProgramEcuCallback(HandleProgramEcuCallback);
                LcanDriver.SetProgressHandler(m_program_progress_callback);

                // The whole S19 text and its character count go to ProgramEcu in a single call,
                // and the driver carries out the flashing.
                Int32 erg = LcanDriver.ProgramEcu(
                    l_record_file_content, 
                    l_record_file_content.Length);
                
                // Any nonzero result is reported as a flash error with no retry here.
                if (erg != 0)
                {
                    return new WorkerResult(WorkerResult.ProcType.ERROR, "Error flashing data to ECU. Retry.");
                }
            }

            _report_progress(ReportType.UPLOAD_STATUS, 100);
            return new WorkerResult();
        }

        /// <summary>
        /// Performs DownloadClose.
        /// </summary>
        protected override void DownloadClose()
        {
            DoClose();
        }

        /// <summary>
        /// Initializes the driver for the main communication.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainInit()
        {
            // Main mode uses the same privilege as upload: unlock key on, single page mode off.
            return DoInit(((CCP.PrivilegeLevel)2));
        }
  
        /// <summary>
        /// Connects for the main communication.
        /// </summary>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainConnect()
        {
            return DoConnect(false);
        }

        /// <summary>
        /// Reads the measurements from the ECU.
        /// </summary>
        /// <param name="items">The items.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainReadMeasurements(MeasurementToReadCollection items)
        {
            // With no items to read, the call sleeps one second, so an empty request still takes
            // about a second instead of returning at once.
            if (items.Count == 0)
            {
                Thread.Sleep(UPDATE_SECONDS_PER_STEP*1000);
            }
            else
            {
                foreach (MeasurementToRead item in items)
                {
                    // Items without a section are skipped without any driver call or report.
                    if (item.Section != null)
                    {
                        // The read size is the measurement's data type size, and the address is
                        // its ECU_ADDRESS.
                        Byte l_length = item.Section.Get_DataType_Size();
                        UInt32 l_address = item.Section.Get_ECU_ADDRESS__Address();
                        Boolean done = false;
                        Int32 retries2 = UPDATE_NO_OF_RETRIES;
                        // Each item gets its own ten-attempt budget. An attempt fails when the
                        // driver returns no buffer or a nonzero pointer-moved value. A nonzero
                        // driver status instead aborts the whole call with a WARNING at once.
                        while (!done && (retries2 > 0))
                        {
                            // ok read from ecu short upload
                            Int32 out_pointer_moved = 0;
                            Byte[] out_bytes = new byte[l_length];
                            Int32 err_code2 = LcanDriver.ShortUpload(l_length, 0, l_address, ref out_pointer_moved, out_bytes);
                            {
                                if (err_code2 != 0)
                                {
                                    return new WorkerResult(WorkerResult.ProcType.WARNING, "Error during Short Upload. Error-Code: " + err_code2);
                                }

                                // ok try to handle pointer
                                if (out_bytes == null)
                                {
                                    retries2--;
                                }
                                else
                                {
                                    if (out_pointer_moved == 0)
                                    {
                                        // Each value is reported as soon as it is read, so items
                                        // before a failing one have already been delivered when
                                        // the WARNING is returned.
                                        _report_progress(ReportType.RTE_MEASUREMENT, new MeasurementRead(item.Section, out_bytes, 0));
                                        done = true;
                                    }
                                    else
                                    {
                                        retries2--;
                                    }
                                }
                            }
                        }
                        if (!done)
                        {
                            // Ten unusable replies for one item stop the loop, and the remaining
                            // items are not read.
                            return new WorkerResult(WorkerResult.ProcType.WARNING, "Read no success.");
                        }

                        // A 2 ms pause follows each successful item before the next request.
                        Thread.Sleep(2);
                    }
                }
            }
            return new WorkerResult();
        }

        /// <summary>
        /// Performs MainWriteAdjustable.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainWriteAdjustable(M48Lib.Communication.Data.AdjustableToWrite item)
        {
            // The logic lives in the static DirectWriteAdjustable, which uses only the driver and
            // global state, not this instance.
            return DirectWriteAdjustable(item);
        }

        /// <summary>
        /// Writes an adjustable directly to the ECU.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public static BaseWorker.WorkerResult DirectWriteAdjustable(M48Lib.Communication.Data.AdjustableToWrite item)
        {
            T_CHARACTERISTIC adjustable;

            // An unknown name and an exception during lookup both return an empty, successful
            // WorkerResult, so nothing is written and no error is reported.
            try
            {
                adjustable = AppContext.GlobalState.Get_AdjustableObject(item.Name);
                if (adjustable == null)
                {
                    return new BaseWorker.WorkerResult();
                }
            }
            catch (System.Exception)
            {
                return new BaseWorker.WorkerResult();
            }

            // Each bitmask pass costs one retry whether or not it writes, while the plain path
            // costs one only when SET_AND_DNLOAD fails; both stop with ERROR after
            // UPDATE_NO_OF_RETRIES passes.
            int retries = UPDATE_NO_OF_RETRIES;
            while (retries > 0)
            {
                // Characteristics without a bitmask are written straight from the physical value
                // via PHYS_to_Bytes, with no read first.
                if (adjustable.Has_BitMask())
                {
                    retries--;
                    {
                        Byte datasize = adjustable.Get_RECORD_LAYOUT__DataType_Size();
                        UInt32 address = adjustable.P_Address;

                        int out_pointer_moved = 0;
                        Byte[] out_bytes = new byte[datasize];

                        // A bitmask write first reads the current raw value so that the bits
                        // outside the mask survive; a nonzero driver status ends the write with
                        // ERROR and no further tries.
                        int error_code = LcanDriver.ShortUpload(datasize, 0, address, ref out_pointer_moved, out_bytes);
                        if (error_code != 0)
                        {
                            return new BaseWorker.WorkerResult(WorkerResult.ProcType.ERROR, "Error during Short Upload. Error-Code: " + error_code);
                        }

                        // save to frames array
                        if ((out_bytes != null) && out_pointer_moved == 0)
                        {
                            Byte[] buffer = out_bytes;
                            // mask is the inverted bitmask, used to clear the target bits from the
                            // value read back.
                            UInt32 mask = ~adjustable.Get_BitMask();

                            E_DataType type = new E_DataType(adjustable.Get_DataType(), adjustable.LeastSignificantByteFirst);

                            // For a bitmask of 0x00F0 and a current raw value of 0x1234, ANDing
                            // with the inverted mask leaves 0x1204.
                            Int64 original_value = type.Convert_Bytes_To_INT_Value(ref buffer, 0, 0xffffffff) & mask;
                            // If MaskToRightShift gives 4 for that mask, a new integer value of 7
                            // becomes 7 << 4 = 0x70 on the next line.
                            Int32 rightshift_needed = E_DataType.MaskToRightShift(adjustable.Get_BitMask());

                            Int64 nibble_value = adjustable.PHYS_to_INT_Value(item.PhysValue);
                            // The shift count is limited to 0..63 by & 0x3f, and ANDing with the
                            // bitmask trims any bits that spill outside the field.
                            nibble_value = (nibble_value << (rightshift_needed & 0x3f)) & adjustable.Get_BitMask();
                            // ORing gives 0x1274 in the example: the new field value with every
                            // other bit unchanged.
                            nibble_value = original_value | nibble_value;

                            // The merged integer is converted back to bytes for the
                            // characteristic's layout and written at P_Address.
                            if (SET_AND_DNLOAD(adjustable.P_Address, adjustable.INT_Value_to_Bytes(nibble_value)))
                            {
                                return new BaseWorker.WorkerResult();
                            }
                        }
                    }
                }
                else if (SET_AND_DNLOAD(adjustable.P_Address, adjustable.PHYS_to_Bytes(item.PhysValue)))
                {
                    return new BaseWorker.WorkerResult();
                }
                else
                {
                    retries--;
                }
            }

            return new BaseWorker.WorkerResult(WorkerResult.ProcType.ERROR, item.Name + "(Failed-Write)");
        }

        /// <summary>
        /// Performs MainWriteMap.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainWriteMap(M48Lib.Communication.Data.MapVectorToWrite item)
        {
            return DirectWriteMap(item);
        }

        /// <summary>
        /// Writes a map or vector directly to the ECU.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public static BaseWorker.WorkerResult DirectWriteMap(M48Lib.Communication.Data.MapVectorToWrite item)
        {
            // The byte array is split into chunks of at most USB_UPLOAD_BUFFER_SIZE, each written
            // with its own SET_MTA0 and DNLOAD at the next address. The retry budget is shared by
            // all chunks and never refilled, so ten failed chunks across the whole map end the
            // write.
            Int32 bytes_left = item.ByteArray.Length;
            Int32 retries = UPDATE_NO_OF_RETRIES;
            // The address is held as Int64 and cast to UInt32 for each chunk.
            Int64 address = item.GetWriteAddress();
            Int32 startIndex = 0;
            while ((bytes_left > 0) && (retries > 0))
            {
                int length = bytes_left;
                if (length > USB_UPLOAD_BUFFER_SIZE)
                {
                    length = USB_UPLOAD_BUFFER_SIZE;
                }
                byte[] destinationArray = new byte[length];
                Array.Copy(item.ByteArray, startIndex, destinationArray, 0, length);
                if (SET_AND_DNLOAD(((uint) address), destinationArray))
                {
                    // The three counters move together, so the next chunk starts where this one
                    // ended, both in the array and in ECU memory.
                    bytes_left -= length;
                    address += length;
                    startIndex += length;
                }
                else
                {
                    retries--;
                }
            }

            // An empty array skips the loop and returns success without any driver call.
            if (retries == 0)
            {
                return new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.ERROR, item.Name + "(Failed-Write)");
            }
            return new BaseWorker.WorkerResult();
        }

        /// <summary>
        /// Performs MainWriteMeasurement.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainWriteMeasurement(M48Lib.Communication.Data.MeasurementToWrite item)
        {
            // The measurement is looked up by name; an unknown name returns success without
            // writing.
            T_MEASUREMENT measurement = AppContext.GlobalState.Get_MeasurementObject(item.Name);
            if (measurement == null)
            {
                return new WorkerResult();
            }

            // Uses the same retry and bitmask scheme as DirectWriteAdjustable, but the address
            // comes from ECU_ADDRESS and the type from P_DataType.
            Int32 retries = UPDATE_NO_OF_RETRIES;
            while (retries > 0)
            {
                if (measurement.Has_BitMask())
                {
                    retries--;
                    Byte l_dtype_size = measurement.Get_DataType_Size();
                    UInt32 l_address = measurement.Get_ECU_ADDRESS__Address();
                    Int32 out_bytes_moved = 0;
                    Byte[] out_bytes = new byte[l_dtype_size];
                    Int32 l_return_code = LcanDriver.ShortUpload(l_dtype_size, 0, l_address, ref out_bytes_moved, out_bytes);
                    if (l_return_code != 0)
                    {
                        return new WorkerResult(WorkerResult.ProcType.ERROR, "Error during Short Upload. Error-Code: " + l_return_code);
                    }

                    // save to frames array
                    if ((out_bytes != null) && out_bytes_moved == 0)
                    {
                        // rawvalue to buffer
                        byte[] buffer = out_bytes;

                        UInt32 bitmask_inverted = ~measurement.Get_BitMask();
                        ASAP2Lib.E_DataType vc_dummy = new ASAP2Lib.E_DataType(measurement.P_DataType, measurement.LeastSignificantByteFirst);
                        // Clears the masked bits of the value read back and keeps all the others.
                        Int64 rawvalue = vc_dummy.Convert_Bytes_To_INT_Value(ref buffer, 0, 0xffffffff) & bitmask_inverted;

                        Int32 l_rightshift_needed = ASAP2Lib.E_DataType.MaskToRightShift(measurement.Get_BitMask());
                        Int64 hex = measurement.PHYS_to_INT_Value(item.PhysValue);
                        // The new value is shifted into the mask's position and trimmed to it,
                        // then merged with the bits that were kept.
                        hex = (hex << (l_rightshift_needed & 0x3f)) & measurement.Get_BitMask();
                        hex = rawvalue | hex;

                        if (SET_AND_DNLOAD(measurement.Get_ECU_ADDRESS__Address(), measurement.INT_Value_to_Bytes(hex)))
                        {
                            return new BaseWorker.WorkerResult();
                        }
                    }
                }
                else if (SET_AND_DNLOAD(measurement.Get_ECU_ADDRESS__Address(), measurement.PHYS_to_Bytes(item.PhysValue)))
                {
                    return new BaseWorker.WorkerResult();
                }
                else
                {
                    retries--;
                }
            }
            return new WorkerResult(WorkerResult.ProcType.ERROR, item.Name + "(Failed-Write)");
        }

        /// <summary>
        /// Performs MainReadAdjustable.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainReadAdjustable(M48Lib.Communication.Data.AdjustableToRead item)
        {
            // Reads one value, sized by the record layout's data type, from P_Address and reports
            // it as ADJUSTABLE_READ; an unknown name returns success without any driver call.
            var section = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (section != null)
            {
                Int32 retries = UPDATE_NO_OF_RETRIES;
                while (retries > 0)
                {
                    {
                        Byte l_dtype_size = section.Get_RECORD_LAYOUT__DataType_Size();
                        UInt32 address = section.P_Address;

                        Int32 out_buffer_size = 0;
                        Byte[] out_bytes = new byte[l_dtype_size];

                        // A nonzero driver status returns a WARNING at once; only a missing buffer
                        // or a nonzero pointer-moved value uses up a retry.
                        Int32 error_code = LcanDriver.ShortUpload(l_dtype_size, 0, address, ref out_buffer_size, out_bytes);
                        if (error_code != 0)
                        {
                            return new WorkerResult(WorkerResult.ProcType.WARNING, "Error during Short Upload. Error-Code: " + error_code);
                        }

                        // save to frames array
                        if ((out_bytes != null) && (out_buffer_size == 0))
                        {
                            AdjustableRead data = new AdjustableRead(section);
                            data.SetValues(out_bytes, 0, 0);
                            _report_progress(ReportType.ADJUSTABLE_READ, data);

                            // A 2 ms pause follows a successful read before returning.
                            Thread.Sleep(2);
                            return new WorkerResult();
                        }
                    }

                    retries--;
                }
                // Ten unusable replies produce a WARNING, not an ERROR.
                return new WorkerResult(WorkerResult.ProcType.WARNING, item.Name + "(Failed-Read)");
            }
            return new WorkerResult();
        }

        /// <summary>
        /// Reads an adjustable directly from the ECU.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>AdjustableRead.</returns>
        public static AdjustableRead DirectReadAdjustable(M48Lib.Communication.Data.AdjustableToRead item)
        {
            // Performs the same read as MainReadAdjustable but returns the value instead of
            // reporting it. null stands for an unknown name, a driver error or ten unusable
            // replies alike, so callers cannot tell these apart.
            var section = AppContext.GlobalState.Get_AdjustableObject(item.Name);
            if (section != null)
            {
                Int32 retries = UPDATE_NO_OF_RETRIES;
                while (retries > 0)
                {
                    {
                        Byte l_dtype_size = section.Get_RECORD_LAYOUT__DataType_Size();
                        UInt32 address = section.P_Address;

                        Int32 out_buffer_size = 0;
                        Byte[] out_bytes = new byte[l_dtype_size];
                        if (LcanDriver.ShortUpload(l_dtype_size, 0, address, ref out_buffer_size, out_bytes) != 0)
                        {
                            return null;
                        }

                        // save to frames array
                        if ((out_bytes != null) && (out_buffer_size == 0))
                        {
                            AdjustableRead data = new AdjustableRead(section);
                            data.SetValues(out_bytes, 0, 0);
                            return data;
                        }
                    }

                    retries--;
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Performs MainReadMap.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>WorkerResult.</returns>
        public override WorkerResult MainReadMap(M48Lib.Communication.Data.MapVectorToRead item)
        {
            // The map is read in chunks of at most USB_UPLOAD_BUFFER_SIZE with ShortUpload, each
            // at an explicit address, so no MTA0 state carries between chunks. One budget of ten
            // unusable replies covers all chunks.
            Int32 bytes_left = item.GetNumberOfBytesToRead();
            Int32 retries = UPDATE_NO_OF_RETRIES;
            MapVectorRead read = new MapVectorRead(item);
            Int64 startAddress = item.StartAddress;
            Int32 dest_offset = 0;
            while (bytes_left > 0)
            {
                Int32 count = bytes_left;
                if (count > USB_UPLOAD_BUFFER_SIZE)
                {
                    count = USB_UPLOAD_BUFFER_SIZE;
                }
                Int32 amount = count;
                // The running address is truncated to UInt32 for each request.
                UInt32 address = (UInt32) startAddress;
                Int32 pointer_moved = 0;

                Byte[] out_bytes = new byte[amount];
                Int32 error_code = LcanDriver.ShortUpload((Byte)amount, (Byte)0, address, ref pointer_moved, out_bytes);
                if (error_code != 0)
                {
                    // A nonzero driver status returns a WARNING at once, and the chunks already
                    // collected are dropped.
                    return new WorkerResult(WorkerResult.ProcType.WARNING, "Error during Short Upload. Error-Code: " + error_code);
                }

                // save to frames array
                if ((out_bytes == null) || (pointer_moved != 0))
                {
                    retries--;
                }
                else
                {
                    // The first chunk lands at offset 0 and each following one directly after the
                    // previous, so the map is filled in address order.
                    read.SetValues(out_bytes, 0, dest_offset, amount);
                    bytes_left -= amount;
                    startAddress += amount;
                    dest_offset += amount;
                }

                // The 2 ms pause also follows an unusable reply before the retry.
                Thread.Sleep(2);

                // check break condition
                if (retries <= 0)
                {
                    break;
                }
            }

            // MAP_READ is reported only when every byte arrived; a partial map is never delivered.
            if (retries == 0)
            {
                return new WorkerResult(WorkerResult.ProcType.ERROR, item.Name + "(Failed-Read)");
            }
            else
            {
                _report_progress(ReportType.MAP_READ, read);
            }

            return new WorkerResult();
        }

        /// <summary>
        /// Reads a map or vector directly from the ECU.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>MapVectorRead.</returns>
        public static MapVectorRead DirectReadMap(M48Lib.Communication.Data.MapVectorToRead item)
        {
            // Performs the same chunked read as MainReadMap but returns the filled map or null,
            // with no pause between chunks and no progress report.
            Int32 bytes_left = item.GetNumberOfBytesToRead();
            Int32 retries = UPDATE_NO_OF_RETRIES;
            MapVectorRead read = new MapVectorRead(item);
            Int64 startAddress = item.StartAddress;
            Int32 dest_offset = 0;
            while (bytes_left > 0)
            {
                Int32 count = bytes_left;
                if (count > USB_UPLOAD_BUFFER_SIZE)
                {
                    count = USB_UPLOAD_BUFFER_SIZE;
                }
                Int32 amount = count;
                UInt32 address = (UInt32) startAddress;
                Int32 pointer_moved = 0;

                Byte[] out_bytes = new byte[amount];
                Int32 error_code = LcanDriver.ShortUpload((Byte)amount, (Byte)0, address, ref pointer_moved, out_bytes);
                if (error_code != 0)
                {
                    return null;
                }

                // save to frames array
                if ((out_bytes == null) || (pointer_moved != 0))
                {
                    retries--;
                }
                else
                {
                    read.SetValues(out_bytes, 0, dest_offset, amount);
                    bytes_left -= amount;
                    startAddress += amount;
                    dest_offset += amount;
                }

                // check break condition
                if (retries <= 0)
                {
                    break;
                }
            }

            if (retries == 0)
            {
                // Ten unusable replies return null; a driver error has already returned null
                // above.
                return null;
            }

            // success! if not returned earlier...
            return read;
        }

        /// <summary>
        /// Performs MainClose.
        /// </summary>
        public override void MainClose()
        {
            // Main mode closes through the same disconnect-and-close path as upload and download.
            DoClose();
        }
        #endregion
    }
}
