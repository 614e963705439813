using CommonLib.Memory;

namespace CommonLib
{
    /// <summary>
    /// Motorola S-record file (.s19, .s28, .s37) as a FileFormat: the blocks come from
    /// FileFormatMotorolaS19Blocks, and BinaryData() is the image indexed by address, with the
    /// gaps set to the fill byte.
    /// </summary>
    public class FileFormatMotorolaS19 : FileFormat
    {
        public FileFormatMotorolaS19(byte[] b) : this(b, 0x00) { }

        public FileFormatMotorolaS19(byte[] b, byte fill) : base(b)
        {
            _parse(fill);
        }

        public FileFormatMotorolaS19(string file_name) : this(file_name, 0x00) { }

        public FileFormatMotorolaS19(string file_name, byte fill) : base(file_name)
        {
            _parse(fill);
        }

        private void _parse(byte fill)
        {
            _blocks = new FileFormatMotorolaS19Blocks(_b).Blocks;
            _start_address = 0xFFFFFFFF;
            _stop_address = 0;
            foreach (Block block in _blocks)
            {
                if (block.Range.StartAddress < _start_address)
                    _start_address = block.Range.StartAddress;
                if (block.Range.StopAddress > _stop_address)
                    _stop_address = block.Range.StopAddress;
            }
            _b_out = new byte[_blocks.Count > 0 ? _stop_address + 1 : 0];
            _set_bytes(ref _b_out, _b_out.Length, fill);
            foreach (Block block in _blocks)
                block.Data.CopyTo(_b_out, (int)block.Range.StartAddress);
        }
    }
}
