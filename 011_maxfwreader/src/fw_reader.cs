using System;
using System.IO;

namespace max_fw_reader
{
    // error LIST for ProcessHexBytes(byte[] btemp) and CurrentError()
    //  -1: THE FIRMWARE FILE DOES NOT EXIST
    //   0: NO ERRORS
    //   1: A HEX LINE CAN'T BE PROCESSED
    //   8: AN EMBEDDED ADDRESS IS BEYOND THE LAST FIRMWARE ADDRESS
    //   9: THE CODE STARTS BEFORE THE FIRST FIRMWARE ADDRESS
    // 409: UNKNOWN FIRMWARE LAYOUT

    public partial class fw_reader : IDisposable
    {
        // Memory layout values of the supported processor families.
        private const uint NORMAL_DS30_MASK = 0x2000;
        private const uint NORMAL_ALT_MASK = 0x2000;
        private const uint SECURE12_MASK = 0x6000;
        private const uint SECURE20_MASK = 0x4000;
        private const uint SECURE21_MASK = 0x6000;
        private const uint BOOT18_MASK = 0x2000;
        private const uint BOOT24_MASK = 0x2000;
        private const uint RESET_MASK = 0x0000;
        private const uint uXXX_DEVID_MASK = 0x18000;
        private const uint PMC24_DEVID_MASK = 0x2000;
        private const uint PMC33_DEVID_MASK = 0x2000;
        private const uint BOOT1X_MASK = 0x8000;
        /// <summary> 
        /// An EEprom configuration setting for USB product ID
        /// </summary>
        private const uint EEPROM_DEVID_USB_OFFSET = 0x2000;

        /// <summary>
        /// Our instance of the hex reader class, used by the function HexRecord().
        /// </summary>
        private BitReader bit_reader;

        /// <summary>
        /// The minimum address stored in the firmware.
        /// </summary>
        private uint firmware_min;
        /// <summary>
        /// The maximum address stored in the firmware.
        /// </summary>
        private uint firmware_max;
        /// <summary>
        /// The maximum size of the firmware memory area.
        /// </summary>
        private uint firmware_max_size;
        /// <summary>
        /// The number of bytes of the processor block.
        /// </summary>
        private ushort row_size;
        /// <summary>
        /// The number of instructions of the processor block.
        /// </summary>
        private ushort row_size_xt;

        /// <summary>
        /// A flag that signals whether the firmware we are reading is an old firmware.
        /// </summary>
        private bool old_firmware;
        /// <summary>
        /// A flag that signals whether the firmware we are reading has a calibration area.
        /// </summary>
        private bool calib_data;
        /// <summary>
        /// A flag that signals whether the firmware image has been loaded without errors.
        /// </summary>
        private bool flash_loaded;

        /// <summary>
        /// Error codes list for fw_reader.
        /// </summary>
        private int lastHexError;

        /// <summary>
        /// The first address of the firmware code.
        /// </summary>
        private uint code_addr_start;
        /// <summary>
        /// The last address of the firmware code.
        /// </summary>
        private uint code_addr_end;

        /// <summary>
        /// The base address set by an extended segment address record.
        /// </summary>
        private uint segment_offset;
        /// <summary>
        /// The base address set by an extended linear address record.
        /// </summary>
        private uint linear_offset;
        /// <summary>
        /// Set to 1 once an extended segment address record has been read.
        /// </summary>
        private byte segment_flag;
        /// <summary>
        /// Set to 1 once an extended linear address record has been read.
        /// </summary>
        private byte linear_flag;

        /// <summary>
        /// This is the image of the entire firmware
        /// </summary>
        public byte[] FlashImage;

        /// <summary>
        /// This is the image of the calibration values, if they exist.
        /// </summary>
        public byte[] CalibImage;

        /// <summary>
        /// This is the image of the EEprom configuration data, if it exists.
        /// </summary>
        public byte[] EEpromImage1;
        /// <summary>
        /// This is the image of the EEprom configuration data, if it exists.
        /// </summary>
        public byte[] EEpromImage2;

        /// <summary>
        /// This is the image of the 1st boot area.
        /// </summary>
        public byte[] BootImage1;
        /// <summary>
        /// This is the image of the 2nd boot area for new firmwares.
        /// </summary>
        public byte[] BootImage2;
        /// <summary>
        /// This is the image of the 2nd boot area for old firmwares.
        /// </summary>
        public byte[] BootImage2_old;

        /// <summary>
        /// The standard dispose method.
        /// </summary>
        public void Dispose()
        {
            // The finalizer has nothing left to do after an explicit Dispose.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// The (overloaded) standard dispose method.
        /// </summary>
        /// <param name="disposing">Signals whether the object has to be disposed.</param>
        protected virtual void Dispose(bool disposing)
        {
            // nothing to release, since it works on the managed heap
            FlashImage = null;
            CalibImage = null;

            BootImage1 = null;
            BootImage2 = null;
            BootImage2_old = null;
        }

        /// <summary>
        /// The class destructor.
        /// </summary>
        ~fw_reader()
        {
            // Runs only when Dispose was never called. It just drops references to managed arrays.
            Dispose(false);
        }

        /// <summary>
        /// Initializes the object and if required it allocates and blanks the memory images.
        /// </summary>
        /// <param name="first_address">The firmware starting address.</param>
        /// <param name="load_image">A flag that signals whether we want to allocate and blank the firmware images.</param>
        private void _Init(uint first_address, bool load_image)
        {
            firmware_min = first_address;
            // The upper limit is the same whatever first address is given.
            firmware_max = 0x2AFFF;
            firmware_max_size = 0x15800;
            row_size = 0x100;
            row_size_xt = 0x2000;

            if (load_image)
            {
                // The image holds firmware_max_size * 2 = 0x2B000 bytes, one per address from 0 to
                // firmware_max (0x2AFFF).
                FlashImage = new byte[firmware_max_size * 2];
                CalibImage = new byte[0x4000];

                uint tmp;

                // Cells no record writes stay at 0xFF, the blank value that the trimming loops
                // look for.
                for (tmp = 0; tmp < firmware_max_size * 2; tmp++)
                    FlashImage[tmp] = 0xFF;

                for (tmp = 0; tmp < 0x4000; tmp++)
                    CalibImage[tmp] = 0xFF;
                // The boot arrays must be allocated before _Init is called with load_image true.
                // Every constructor allocates them first.
                for (tmp = 0; tmp < BOOT_BLOCK_SIZE1; tmp += 1)
                    BootImage1[tmp] = 0xFF;
                for (tmp = 0; tmp < BOOT_BLOCK_SIZE2; tmp += 1)
                    BootImage2[tmp] = 0xFF;
                for (tmp = 0; tmp < BOOT_BLOCK_SIZE2_old; tmp += 1)
                    BootImage2_old[tmp] = 0xFF;
            }
        }

        /// <summary>
        /// Processes a single Intel Hex record and stores its data in the image.
        /// </summary>
        /// <param name="image">The firmware image.</param>
        /// <param name="line">The record line.</param>
        /// <param name="start">The lowest code address found so far.</param>
        /// <param name="end">The highest code address found so far.</param>
        /// <returns>0 if the record is valid, -1 otherwise.</returns>
        private int HexRecord(ref byte[] image, ref byte[] line, ref uint start, ref uint end)
        {
            if (line[0] != 0x3a)
                return -1;

            byte length = bit_reader.ReadHexByte(ref line, 1);

            // The checksum is checked before any field is used, so a damaged line is rejected as a
            // whole.
            if (!bit_reader.IsChecksumValid(ref line, length))
                return -1;

            ushort address = bit_reader.ReadHexWord(ref line, 3);
            byte type = bit_reader.ReadHexByte(ref line, 7);
            uint full_addr;
            byte i, value;

            switch (type)
            {
                case 0: // data record
                    full_addr = 0;
                    for (i = 0; i < length; i++)
                    {
                        // Data characters begin at column 9, and each byte takes two hex
                        // characters.
                        value = bit_reader.ReadHexByte(ref line, (ushort)(9 + i * 2));
                        full_addr = (uint)address + i;
                        // Both offsets are added when both kinds of extended address record have
                        // been read, and they stay in force for every later data record.
                        if (linear_flag == 1)
                            full_addr += linear_offset;
                        if (segment_flag == 1)
                            full_addr += segment_offset;
                        // Bytes above firmware_max are dropped, which keeps writes inside the
                        // image array.
                        if (full_addr <= firmware_max)
                            image[full_addr] = value;
                    }
                    // The record's first address is full_addr - length + 1. For example, address
                    // 0x2000 with 16 bytes ends at 0x200F and starts at 0x2000. Only starts at or
                    // above firmware_min lower the running minimum.
                    if ((full_addr - length + 1 >= firmware_min) && (start > full_addr - length + 1))
                        start = full_addr - length + 1;
                    if ((full_addr <= firmware_max) && (end < full_addr))
                        end = full_addr;
                    break;
                case 1: // end of file record
                    if (length != 0 || address != 0)
                        return -1;
                    break;
                case 2: // extended segment address record
                    if (length != 2 || address != 0)
                        return -1;
                    segment_flag = 1;
                    segment_offset = 0;
                    full_addr = bit_reader.ReadHexWord(ref line, 9);
                    // The segment base is the record value times 16. For example, 0x1000 gives
                    // 0x10000.
                    full_addr = full_addr << 4;
                    segment_offset = full_addr;
                    break;
                case 3: // start segment address record
                    if (length != 4 || address != 0)
                        return -1;
                    // The start address fields are read but not stored, since they do not affect
                    // the image.
                    bit_reader.ReadHexWord(ref line, 10);
                    bit_reader.ReadHexWord(ref line, 14);
                    break;
                case 4: // extended linear address record
                    if (length != 2 || address != 0)
                        return -1;
                    linear_flag = 1;
                    linear_offset = 0;
                    full_addr = bit_reader.ReadHexWord(ref line, 9);
                    // The linear base supplies the upper 16 bits. For example, 0x0002 gives
                    // 0x20000.
                    linear_offset = full_addr << 16;
                    break;
                case 5: // start linear address record
                    if (length != 4 || address != 0)
                        return -1;
                    bit_reader.ReadHexDWord(ref line, 10);
                    break;
                default:
                    return -1;
            }

            return 0;
        }

        /// <summary>
        /// Gets the boot block 1 start address; it depends on the PIC model.
        /// </summary>
        public uint BOOT_BLOCK_START1 { get { return 0; } }
        /// <summary>
        /// Gets the boot block 2 start address; it depends on the PIC model.
        /// </summary>
        public uint BOOT_BLOCK_START2 { get { return 0x6000; } }
        /// <summary>
        /// Gets the boot block 1 size; it depends on the PIC model.
        /// </summary>
        public uint BOOT_BLOCK_SIZE1 { get { return 0x2000; } }
        /// <summary>
        /// Gets the boot block 2 size; it depends on the PIC model.
        /// </summary>
        public uint BOOT_BLOCK_SIZE2 { get { return 0x2000; } }
        
        /// <summary>
        /// Gets the old boot block 2 size; it depends on the PIC model.
        /// </summary>
        public uint BOOT_BLOCK_SIZE2_old { get { return 0x2000; } }

        /// <summary>
        /// Signals whether the firmware image has been loaded without errors.
        /// </summary>
        public bool IsFlashImageLoaded() { return flash_loaded; }

        /// <summary>
        /// Signals whether the firmware loaded has to be considered an old one.
        /// </summary>
        public bool IsOldFirmware { get { return old_firmware; } }
        /// <summary>
        /// Signals whether the firmware loaded has a calibration area.
        /// </summary>
        public bool HasCalibData { get { return calib_data; } }

        /// <summary>
        /// Gets the calibration data area start address.
        /// </summary>
        public uint CALIB_START { get { return 0x2000; } }
        /// <summary>
        /// Gets the calibration data size.
        /// </summary>
        public uint CALIB_MAX_SIZE { get { return 0x2000; } }

        /// <summary>
        /// Gets the first address of the firmware; from this value the firmware begins.
        /// </summary>
        public uint FLASH_START { get { return firmware_min; } }
        /// <summary>
        /// Gets the last address of the firmware.
        /// </summary>
        public uint FLASH_END { get { return firmware_max; } }
        /// <summary>
        /// Gets the firmware size, that is, the size of the whole firmware area.
        /// </summary>
        public uint FLASH_SIZE { get { return firmware_max - firmware_min + 1; } }
        /// <summary>
        /// Gets the maximum firmware size, that is, the maximum size of the firmware memory area.
        /// </summary>
        public uint FLASH_MAX_SIZE { get { return firmware_max_size; } }

        /// <summary>
        /// Gets the bytes the PIC must program at once.
        /// </summary>
        public ushort BLOCK_SIZE { get { return row_size; } }
        /// <summary>
        /// Gets the instructions the PIC must program at once.
        /// </summary>
        public ushort BLOCK_SIZE_XT { get { return row_size_xt; } }

        public enum ReaderMode
        {
            Standard,
            Boot,
            EEprom
        }

        /// <summary>
        /// The standard constructor.
        /// It takes the firmware as a byte array and loads it.
        /// </summary>
        /// <param name="btemp">The byte array containing the firmware.</param>
        public fw_reader(byte[] btemp)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            _ReadData(btemp);
        }
        /// <summary>
        /// The constructor with the boot mode option.
        /// </summary>
        /// <param name="btemp">The byte array containing the firmware.</param>
        /// <param name="boot_mode">The boot mode flag.</param>
        public fw_reader(byte[] btemp, bool boot_mode)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            if (!boot_mode)
                _ReadData(btemp);
            else
                _ReadDataWithBoot(btemp);
        }

        /// <summary>
        /// Another constructor, suited for a read only firmware image file.
        /// It reads the firmware as an Intel Hex file and then loads it.
        /// </summary>
        /// <param name="nome_file">The firmware file name.</param>
        public fw_reader(string nome_file)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            // When the file is missing, no image is allocated and the error is -1. Callers must
            // check CurrentError before using the images.
            if (!File.Exists(nome_file))
            {
                lastHexError = -1;
                return;
            }

            byte[] btemp = File.ReadAllBytes(nome_file);

            _ReadData(btemp);
        }

        /// <summary>
        /// A standard constructor with boot option.
        /// </summary>
        /// <param name="nome_file">The firmware file name.</param>
        /// <param name="boot_mode">The boot mode flag.</param>
        public fw_reader(string nome_file, bool boot_mode)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            if (!File.Exists(nome_file))
            {
                lastHexError = -1;
                return;
            }

            byte[] btemp = File.ReadAllBytes(nome_file);

            if (!boot_mode)
                _ReadData(btemp);
            else
                _ReadDataWithBoot(btemp);
        }

        /// <summary>
        /// Another constructor with boot mode and old boot mode options.
        /// </summary>
        /// <param name="nome_file">The firmware file name.</param>
        /// <param name="boot_mode">The boot mode flag.</param>
        /// <param name="is_old_boot">A flag that signals whether the firmware is an old one.</param>
        public fw_reader(string nome_file, bool boot_mode, bool is_old_boot)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            if (!File.Exists(nome_file))
            {
                lastHexError = -1;
                return;
            }

            byte[] btemp = File.ReadAllBytes(nome_file);

            if (!boot_mode)
                _ReadData(btemp);
            else
            {
                if (is_old_boot)
                    _ReadDataWithOldBoot(btemp);
                else
                    _ReadDataWithBoot(btemp);
            }
        }

        /// <summary>
        /// Another constructor for selecting the reading mode.
        /// Included here to ease automatic reading mode selection.
        /// </summary>
        /// <param name="nome_file">The firmware file name.</param>
        /// <param name="mode">The (boot, EEprom or standard) mode we want to use.</param>
        public fw_reader(string nome_file, ReaderMode mode)
        {
            bit_reader = new BitReader();
            old_firmware = true;

            EEpromImage1 = new byte[EEPROM_DEVID_USB_OFFSET];
            EEpromImage2 = new byte[EEPROM_DEVID_USB_OFFSET];
            BootImage1 = new byte[BOOT_BLOCK_SIZE1];
            BootImage2 = new byte[BOOT_BLOCK_SIZE2];
            BootImage2_old = new byte[BOOT_BLOCK_SIZE2_old];

            if (!File.Exists(nome_file))
            {
                lastHexError = -1;
                return;
            }

            byte[] btemp = File.ReadAllBytes(nome_file);

            switch (mode)
            {
                case ReaderMode.Boot:
                    _ReadDataWithBoot(btemp);
                    break;
                case ReaderMode.EEprom:
                    _ReadDataWithEEprom(btemp);
                    break;
                default:
                    _ReadData(btemp);
                    break;
            }
        }

        /// <summary>
        /// Reads the firmware as a byte array, detects its layout and
        /// blanks all the memory cells outside the firmware area.
        /// </summary>
        /// <param name="b">The firmware as a vector of bytes.</param>
        private void _ReadData(byte[] b)
        {
            _Init(NORMAL_DS30_MASK, true);
            flash_loaded = false;
            lastHexError = ProcessHexBytes(b);
            // The start is trimmed before the error check because _ReadData picks the layout from
            // code_addr_start. The trim has to see the image exactly as the records left it.
            _TrimCodeStart();

            if (lastHexError != 0)
                return;

            // The trimmed start address alone selects the layout. Any start not listed here gives
            // error 409 and leaves flash_loaded false.
            switch (code_addr_start)
            {
                case NORMAL_DS30_MASK:
                    old_firmware = false;
                    calib_data = true;
                    // Passing false only resets the limits to the new first address. The image
                    // already loaded is kept.
                    _Init(BOOT1X_MASK, false);
                    CropArea();
                    break;
                case SECURE12_MASK:
                    old_firmware = true;
                    calib_data = false;
                    _Init(SECURE12_MASK, false);
                    break;
                case BOOT1X_MASK:
                // These two start values get the same layout as a start at BOOT1X_MASK.
                case 0x18000:
                case 0x18001:
                    old_firmware = false;
                    calib_data = false;
                    _Init(BOOT1X_MASK, false);
                    break;
                default:
                    lastHexError = 409; // unknown firmware layout
                    break;
            }

            if (lastHexError == 0)
            {
                flash_loaded = true;
                // This resets code_addr_start to the layout's first address, so CodeSize, CRC and
                // SpaceUsed measure from the area start and not from the first programmed byte.
                _ClearOutsideArea(firmware_min, firmware_max);
                _TrimCodeEnd();
            }
        }

        /// <summary>
        /// Reads the firmware as a byte array, with boot mode support, and copies the boot areas.
        /// </summary>
        /// <param name="b">The firmware as a vector of bytes.</param>
        private void _ReadDataWithBoot(byte[] b)
        {
            // Boot, old boot and EEprom modes start at address 0, so error 9 cannot arise. They
            // also skip layout detection and trimming.
            _Init(0x000000, true);
            flash_loaded = false;

            lastHexError = ProcessHexBytes(b);

            if (lastHexError == 0)
            {
                flash_loaded = true;
                System.Array.Copy(FlashImage, BOOT_BLOCK_START1, BootImage1, 0, BOOT_BLOCK_SIZE1);
                System.Array.Copy(FlashImage, BOOT_BLOCK_START2, BootImage2, 0, BOOT_BLOCK_SIZE2);
            }
        }

        /// <summary>
        /// Reads the firmware as a byte array, with old boot mode support, and copies the boot areas.
        /// </summary>
        /// <param name="b">The firmware as a vector of bytes.</param>
        private void _ReadDataWithOldBoot(byte[] b)
        {
            _Init(0x000000, true);
            flash_loaded = false;

            lastHexError = ProcessHexBytes(b);

            if (lastHexError == 0)
            {
                flash_loaded = true;
                System.Array.Copy(FlashImage, BOOT_BLOCK_START1, BootImage1, 0, BOOT_BLOCK_SIZE1);
                // In the old layout, boot area 2 directly follows area 1 at offset
                // BOOT_BLOCK_SIZE1 (0x2000), not at BOOT_BLOCK_START2 (0x6000).
                System.Array.Copy(FlashImage, BOOT_BLOCK_SIZE1, BootImage2_old, 0, BOOT_BLOCK_SIZE2_old);
            }
        }

        /// <summary>
        /// Reads the firmware as a byte array and copies the EEprom configuration areas.
        /// </summary>
        /// <param name="b">The firmware as a vector of bytes.</param>
        private void _ReadDataWithEEprom(byte[] b)
        {
            _Init(0x000000, true);
            flash_loaded = false;

            lastHexError = ProcessHexBytes(b);

            if (lastHexError == 0)
            {
                flash_loaded = true;
                // The two EEprom areas are 0x2000 bytes each, taken from 0x2000 and 0x4000.
                System.Array.Copy(FlashImage, 0x2000, EEpromImage1, 0, EEPROM_DEVID_USB_OFFSET);
                System.Array.Copy(FlashImage, 0x4000, EEpromImage2, 0, EEPROM_DEVID_USB_OFFSET);
            }
        }

        /// <summary>
        /// Processes the firmware input by evaluating the Intel Hex format.
        /// </summary>
        /// <param name="btemp">The firmware byte array.</param>
        /// <returns>An error code, with the error type.</returns>
        public int ProcessHexBytes(byte[] btemp)
        {
            // The sentinels let the first data record set both limits. Start begins high and only
            // moves down, and end begins at 0 and only moves up.
            code_addr_start = 0xbfffff;
            code_addr_end = 0x000000;

            byte[] data_buffer;
            ushort data_count, required_length;
            uint instr_addr;
            bool hex_line_err;

            // A line must fit in 0x400 bytes including its \r and \n. A longer line runs past the
            // buffer.
            required_length = 0x400; // room for the longest Intel Hex line
            data_buffer = new byte[required_length];
            data_count = 0;
            instr_addr = 0;
            hex_line_err = false;

            // Parsing stops at the first rejected record. Bytes after the last \n are never
            // processed, so the file must end with a newline.
            while ((instr_addr < (uint)btemp.Length) && !hex_line_err)
            {
                // From the array of bytes, we form a string line (by accumulating characters, up to \n).
                // Every line we find is processed and deleted.
                data_buffer[data_count] = btemp[instr_addr++];

                // Once we have a whole line, we process it, otherwise we skip to the next cycle.
                if (data_buffer[data_count] != 10)
                {
                    ++data_count;
                }
                else if (data_buffer[0] != 0x3a) // lines that are not Intel Hex records are skipped
                {
                    _ResetDataBufferTo(ref data_buffer, required_length, 0x00);
                    data_count = 0;
                }
                else if (HexRecord(ref FlashImage, ref data_buffer, ref code_addr_start, ref code_addr_end) == -1) // processes \n-terminated lines
                {
                    hex_line_err = true;
                }
                else // reset for the next string line
                {
                    _ResetDataBufferTo(ref data_buffer, required_length, 0x00);
                    data_count = 0;
                }
            }

            // Checks run in this order: a bad line gives 1, an end past the last address gives 8,
            // and a start before the first address gives 9.
            if ((hex_line_err))
                return 1;

            if (code_addr_end > firmware_max)
                return 8;

            if (code_addr_start < firmware_min)
                return 9;

            return 0;
        }

        /// <summary>
        /// Resets a byte array to a given value.
        /// </summary>
        /// <param name="b">The array.</param>
        /// <param name="new_len">The number of elements to reset.</param>
        /// <param name="value">The value that have to be assigned to array elements.</param>
        private void _ResetDataBufferTo(ref byte[] b, ushort new_len, byte value)
        {
            ushort i = 0;

            while (i < new_len)
                b[i++] = value;
        }

        /// <summary>
        /// Swaps little and big endian representations (works only on a 32-bit variable).
        /// </summary>
        /// <param name="a"></param>
        /// <returns>The value re-ordered in other endianness.</returns>
        private uint _ByteSwap(uint a)
        {
            // Reverses the byte order. For example, 0x00001234 becomes 0x34120000.
            uint responce = ((a & 0x000000FF) << 24) |
                            ((a & 0x0000FF00) << 8) |
                            ((a & 0x00FF0000) >> 8) |
                            ((a & 0xFF000000) >> 24);

            return responce;
        }

        /// <summary>
        /// Gets the code size, with same endianness as the hexadecimal file.
        /// </summary>
        /// <returns>A 32-bit code size value.</returns>
        public uint CodeSize() // return the size in hex bytes
        {
            // The size is inclusive of both ends. For example, 0x8000 to 0x80FF gives 0x100.
            return code_addr_end - code_addr_start + 1;
        }
        /// <summary>
        /// Gets the code size in a byte array format, most significant byte first.
        /// </summary>
        /// <returns>An array of bytes with the value of the CodeSize.</returns>
        public byte[] CodeSize_ByteArray()
        {
            uint __CodeSize = CodeSize();
            byte[] retVal = new byte[4];
            // The most significant byte goes first. For example, a size of 0x1234 gives 00 00 12
            // 34.
            retVal[0] = (byte)((__CodeSize & 0xFF000000) >> 24);
            retVal[1] = (byte)((__CodeSize & 0x00FF0000) >> 16);
            retVal[2] = (byte)((__CodeSize & 0x0000FF00) >> 8);
            retVal[3] = (byte)(__CodeSize & 0xFF);

            return retVal;
        }
        /// <summary>
        /// Gets the code size in a byte array format, least significant byte first.
        /// </summary>
        /// <returns>An array of bytes with the value of the CodeSize.</returns>
        public byte[] CodeSize_ByteArrayLsbFirst()
        {
            uint __CodeSize = CodeSize();
            byte[] retVal = new byte[4];
            retVal[3] = (byte)((__CodeSize & 0xFF000000) >> 24);
            retVal[2] = (byte)((__CodeSize & 0x00FF0000) >> 16);
            retVal[1] = (byte)((__CodeSize & 0x0000FF00) >> 8);
            retVal[0] = (byte)(__CodeSize & 0xFF);

            return retVal;
        }
        /// <summary>
        /// Gets the code size. It's used to compare with the device firmware size. It is byte swapped to manage an endianness issue between firmware and device.
        /// </summary>
        /// <returns>A 32-bit code size value with the representation with opposite endinness compared to the firmware's.</returns>
        public uint CodeSizeSwapped() // return the size in hex bytes swapped
        {
            return _ByteSwap(CodeSize());
        }
        /// <summary>
        /// Gets the code with opposite endianness size in a byte array format.
        /// </summary>
        /// <returns>An array of bytes with the value of the CodeSizeSwapped.</returns>
        public byte[] CodeSizeSwapped_ByteArray()
        {
            // Swapping and then writing the most significant byte first gives the same bytes as
            // CodeSize_ByteArrayLsbFirst.
            uint __CodeSize = CodeSizeSwapped();
            byte[] retVal = new byte[4];
            retVal[0] = (byte)((__CodeSize & 0xFF000000) >> 24);
            retVal[1] = (byte)((__CodeSize & 0x00FF0000) >> 16);
            retVal[2] = (byte)((__CodeSize & 0x0000FF00) >> 8);
            retVal[3] = (byte)(__CodeSize & 0xFF);

            return retVal;
        }

        /// <summary>
        /// Gets the firmware used portion. It's intended to evaluate the percentage of use of the memory.
        /// </summary>
        /// <returns>A percent value, that is, the ratio between the firmware used memory area and its full size, times 100.</returns>
        public float SpaceUsed()
        {
            // For example, with the layout starting at 0x8000, FLASH_SIZE is 0x2AFFF - 0x8000 + 1
            // = 0x23000.
            return ((float)CodeSize() / (float)FLASH_SIZE) * 100.0f;
        }

        /// <summary>
        /// Gets the number of blocks required for firmware programming.
        /// </summary>
        /// <returns>The block number required to program the device.</returns>
        public ushort NumBlocks()
        {
            // Rounds up to whole blocks. For example, a code size of 0x1234 with 0x100-byte blocks
            // gives 0x12 full blocks plus 1, which is 0x13.
            ushort numBlocks = (ushort)(CodeSize() / BLOCK_SIZE);

            if (CodeSize() % BLOCK_SIZE != 0)
                numBlocks++;

            return numBlocks;
        }
        /// <summary>
        /// Gets the number of blocks required for firmware programming (XT version).
        /// </summary>
        /// <returns>The block number required to program the device (XT version).</returns>
        public ushort NumBlocks_XT()
        {
            // Same rounding with 0x2000-byte blocks. For example, 0x1234 gives 1.
            ushort numBlocks_XT = (ushort)(CodeSize() / BLOCK_SIZE_XT);
            
            if (CodeSize() % BLOCK_SIZE_XT != 0)
                numBlocks_XT++;

            return numBlocks_XT;
        }

        /// <summary>
        /// Gets the number of blocks required for calibration data programming.
        /// </summary>
        /// <returns>The block number required to program the calibration data.</returns>
        public ushort CalibBlocks()
        {
            // With the fixed sizes, this is 0x2000 / 0x100 = 32 blocks.
            ushort calibBlocks = (ushort)(CALIB_MAX_SIZE / BLOCK_SIZE);
            
            if (CALIB_MAX_SIZE % BLOCK_SIZE != 0)
                calibBlocks++;

            return calibBlocks;
        }
        /// <summary>
        /// Gets the number of blocks required for calibration data programming (XT version).
        /// </summary>
        /// <returns>The block number required to program the calibration data (XT version).</returns>
        public ushort CalibBlocks_XT()
        {
            // With the fixed sizes, this is 0x2000 / 0x2000 = 1 block.
            ushort calibBlocks_XT = (ushort)(CALIB_MAX_SIZE / BLOCK_SIZE_XT);
            
            if (CALIB_MAX_SIZE % BLOCK_SIZE_XT != 0)
                calibBlocks_XT++;

            return calibBlocks_XT;
        }

        /// <summary>
        /// Evaluates the CRC code, as the low portion of the sum of all the 16-bit words of a firmware block.
        /// </summary>
        /// <param name="b">The firmware's block byte array.</param>
        /// <param name="addr">The offset where the block starts.</param>
        /// <param name="block_size">The block size.</param>
        /// <returns>The block's CRC value.</returns>
        private ushort _GetCRC(ref byte[] b, uint addr, uint block_size)
        {
            ushort retValue = 0;
            uint i = 0;

            while (i < block_size)
            {
                // Each word is read high byte first, and the sum wraps modulo 65536. For example,
                // bytes 0x12 and 0x34 add 0x1234. block_size is expected to be even.
                retValue += (ushort)((b[i + addr] << 8) | b[i + addr + 1]);
                i += 2;
            }

            return retValue;
        }

        /// <summary>
        /// Calculates the firmware's CRC.
        /// </summary>
        /// <returns>The whole firmware's CRC.</returns>
        public ushort CRC()
        {
            // The CRC covers code_addr_start through code_addr_end, so it depends on the trimming
            // done while loading.
            return _GetCRC(ref FlashImage, code_addr_start, CodeSize());
        }

        /// <summary>
        /// Calculates the calibration data's CRC.
        /// </summary>
        /// <returns>The calibration data's CRC.</returns>
        public ushort CalibCRC()
        {
            return _GetCRC(ref CalibImage, 0, CALIB_MAX_SIZE);
        }

        /// <summary>
        /// Gets the firmware code start address.
        /// </summary>
        /// <returns>The first address of the firmware code.</returns>
        public uint StartAddress() { return code_addr_start; }
        /// <summary>
        /// Gets the firmware code end address.
        /// </summary>
        /// <returns>The last address of the firmware code.</returns>
        public uint StopAddress() { return code_addr_end; }
        /// <summary>
        /// Gets the last error code of the file loading function
        /// </summary>
        /// <returns>the error codes list</returns>
        public int CurrentError() { return lastHexError; }

        /// <summary>
        /// Sets the code limits to the given area and blanks the image outside it.
        /// </summary>
        /// <param name="min">The first address of the area.</param>
        /// <param name="max">The last address of the area.</param>
        private void _ClearOutsideArea(uint min, uint max)
        {
            code_addr_start = min;
            // The end is only lowered, never raised.
            if (code_addr_end > max)
                code_addr_end = max;

            uint i;
            for (i = 0; i < firmware_max_size * 2; i++)
            {
                if (i < min)
                    FlashImage[i] = 0xFF;
                if (i > max)
                    FlashImage[i] = 0xFF;
            }
        }

        /// <summary>
        /// Moves the code end address back to the last programmed cell, outside the extended data area.
        /// </summary>
        private void _TrimCodeEnd()
        {
            // the last 0x800 bytes of the firmware area hold the extended data
            if (code_addr_end > firmware_max - 0x800)
                code_addr_end = firmware_max - 0x800;

            uint i = code_addr_end;
            // Walks back over blank 0xFF cells, so the end points at the last programmed byte
            // below the extended data area. Trailing 0xFF bytes that are real code are trimmed
            // too.
            while ((i >= code_addr_start) && (FlashImage[i] == 0xFF))
                i--;

            code_addr_end = i;
        }

        /// <summary>
        /// Moves the code start address forward to the first programmed cell.
        /// </summary>
        private void _TrimCodeStart()
        {
            uint i = code_addr_start;
            while ((i <= code_addr_end) && (FlashImage[i] == 0xFF))
                i++;

            // a first programmed cell inside the calibration area leaves the start address as it is
            if ((i >= 0x2000) && (i < 0x4000))
                return;

            code_addr_start = i;
        }

        /// <summary>
        /// Gets the extended data stored at the end of the firmware area.
        /// </summary>
        /// <returns>A copy of the extended data.</returns>
        public byte[] GetExtData()
        {
            byte[] ext_data = new byte[0x80];
            System.Array.Copy(FlashImage, firmware_max + 1 - 0x800, ext_data, 0, 0x80);
            return ext_data;
        }
    }
}
