/*
 * Converts a binary Excel workbook, stored as a stream inside a compound file, into a DataSet that
 * holds one DataTable of string columns per worksheet. All the work happens in the constructor. It
 * first locates the workbook stream. It then has _readRecords collect the global records: the
 * sheet list, the code page and the shared string table. Finally it runs _processSheet on each
 * collected sheet, which seeks back into the same BIFFStream. _processSheet relies on _version,
 * _encoding and _globals.SST, which _readRecords sets, so that call order must stay. Once the
 * tables are built, the parsing state is released and only WorkbookData remains.
 */
using System;
using System.Data;
using System.IO;
using CommonLib.ExcelDataReaderCore;
using CommonLib;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace CommonLib {
    /// <summary>
    /// A library designed to read Microsoft Excel spreadsheets natively
    /// </summary>
    public class ExcelDataReader {
        /// <summary>
        /// Your external storage
        /// </summary>
        Stream _stream;
        /// <summary>
        /// Parsing state shared by _readRecords and _processSheet. The constructor nulls these
        /// fields once the DataSet is built, so nothing may use them afterwards.
        /// </summary>
        CFBinary _cfb;
        BIFFStream _workbookStream;
        GlobalsData _globals;
        DataSet _data;
        List<Sheet> _sheets = new List<Sheet>();
        /// <summary>
        /// Replaced by the version in the globals BOF record. A value of 0x0600 or more makes
        /// BOUNDSHEET, INDEX and DIMENSIONS records be read with their IsV8 layout.
        /// </summary>
        ushort _version = 0x0600;
        /// <summary>
        /// Becomes Unicode when _readRecords starts, and is replaced whenever a CODEPAGE record is
        /// read.
        /// </summary>
        Encoding _encoding = Encoding.Default;

        /// <summary>
        /// Reads, parses and stores the information from the specified file
        /// </summary>
        public ExcelDataReader(Stream file) {
            _stream = file;
            //cfb initialization and folder retrieval
            _cfb = CFBinary.GetInstance(_stream);
            CFBinaryDirectory directory = new CFBinaryDirectory(_cfb);
            // The stream is looked up as "Workbook" first and "Book" second; with neither present,
            // a FileNotFoundException is thrown.
            CFBinaryDirectoryEntry workbook = directory.FindEntry("Workbook");
            if (workbook == null) {
                workbook = directory.FindEntry("Book");
                if (workbook == null)
                    throw new FileNotFoundException("File contains no 'Workbook' nor 'Book' streams. Must be an invalid excel file");
            }
            if (workbook.Type != STGTY.STGTY_STREAM)
                throw new FormatException("Invalid Excel File. 'Workbook' or 'Book' stream is invalid");

            _workbookStream = new BIFFStream(_cfb, workbook.StartSID);
            _readRecords();
            System.GC.Collect();
            _data = new DataSet();
            // Sheets for which _processSheet returns false are left out, so the DataSet can hold
            // fewer tables than there are worksheets.
            for (int i = 0; i < _sheets.Count; ++i)
                if (_processSheet(_sheets[i]))
                    _data.Tables.Add(_sheets[i].Table);
            // SST is cleared before _globals is dropped; after this, only _data is kept.
            _globals.SST = null;
            _globals = null;
            _sheets = null;
            _workbookStream = null;
            _cfb = null;
            System.GC.Collect();
        }

        /// <summary>
        /// Gets the DataSet representing the entire workbook
        /// </summary>
        public DataSet WorkbookData { get { return _data; } }

        #region Globals

        /// <summary>
        /// This method reads ExcelDataReaderCore records from the Workbook stream and fills alot of data
        /// </summary>
        void _readRecords() {
            _globals = new GlobalsData();
            // The globals substream must start at offset 0 with a BOF of type WorkbookGlobals,
            // otherwise InvalidDataException is thrown.
            _workbookStream.Seek(0, System.IO.SeekOrigin.Begin);
            Record record = _workbookStream.Read();
            BOF bof = record as BOF;
            if (bof == null || bof.Type != BOFType.WorkbookGlobals)
                throw new InvalidDataException("Invalid workbook globals stream");

            _version = bof.Version;
            _encoding = Encoding.Unicode;
            bool isV8 = _version >= 0x0600;
            bool sstContinues = false;

            // Records with IDs not listed below are read and skipped. The loop also ends if Read
            // returns null before any EOF record, in which case SST is not flushed.
            while ((record = _workbookStream.Read()) != null) {
                switch (record.ID) {
                    #region Records
                    case BIFFRecordType.INTERFACEHDR:
                        _globals.InterfaceHdr = (INTERFACEHDR)record;
                        break;
                    case BIFFRecordType.BOUNDSHEET:
                        BOUNDSHEET boundSheet = (BOUNDSHEET)record;
                        // Only worksheets are kept. Each one gets the current count of
                        // _globals.Sheets as its index, so worksheets are numbered 0, 1, 2 even
                        // when other sheet types lie between them.
                        if (boundSheet.Type != SheetType.Worksheet)
                            break;
                        boundSheet.IsV8 = isV8;
                        // The encoding in effect at this point is copied, so a BOUNDSHEET read
                        // before any CODEPAGE record gets Unicode.
                        boundSheet.UseEncoding = _encoding;
                        _sheets.Add(new Sheet(_globals.Sheets.Count, boundSheet));
                        _globals.Sheets.Add(boundSheet);
                        break;
                    case BIFFRecordType.MMS:
                        _globals.MMS = record;
                        break;
                    case BIFFRecordType.COUNTRY:
                        _globals.Country = record;
                        break;
                    case BIFFRecordType.CODEPAGE:
                        _globals.CodePage = (CODEPAGE)record;
                        //correct the encoding stuff
                        _encoding = Encoding.GetEncoding((int)_globals.CodePage.Value);
                        break;
                    case BIFFRecordType.FONT:
                    case BIFFRecordType.FONT_V34:
                        _globals.Fonts.Add(record);
                        break;
                    case BIFFRecordType.FORMAT_V23:
                    case BIFFRecordType.FORMAT:
                        _globals.Formats.Add(record);
                        break;
                    case BIFFRecordType.XF:
                    case BIFFRecordType.XF_V2:
                    case BIFFRecordType.XF_V3:
                    case BIFFRecordType.XF_V4:
                        _globals.ExtendedFormats.Add(record);
                        break;
                    case BIFFRecordType.SST:
                        _globals.SST = (SST)record;
                        // CONTINUE records are appended to the SST only between the SST record and
                        // the next EXTSST; elsewhere they are ignored.
                        sstContinues = true;
                        break;
                    case BIFFRecordType.CONTINUE:
                        if (!sstContinues)
                            break;
                        _globals.SST.Append((CONTINUE)record);
                        break;
                    case BIFFRecordType.EXTSST:
                        _globals.ExtSST = record;
                        sstContinues = false;
                        break;
                    case BIFFRecordType.EOF:
                        if (_globals.SST != null)
                            _globals.SST.Flush();
                        return;
                    #endregion Records
                }
            }
        }

        #endregion Globals

        /// <summary>
        /// Processes a single sheet so that we may retrieve the information we need.
        /// </summary>
        /// <param name="sheet">Sheet.</param>
        /// <returns>true if the sheet was read; false otherwise</returns>
        bool _processSheet(Sheet sheet) {
            // DataOffset must point at a Worksheet BOF, and the INDEX record must follow it
            // directly; otherwise the sheet is skipped.
            _workbookStream.Seek((int)sheet.DataOffset, System.IO.SeekOrigin.Begin);
            BOF bof = _workbookStream.Read() as BOF;
            if (bof == null || bof.Type != BOFType.Worksheet)
                return false;

            INDEX index = _workbookStream.Read() as INDEX;
            bool isV8 = _version >= 0x0600;
            if (index == null)
                return false;
            index.IsV8 = isV8;

            DataTable sheetTable = new DataTable(sheet.Name);

            Record record;
            DIMENSIONS dim = null;
            // Scans forward for a DIMENSIONS record and stops at the first ROW; without
            // DIMENSIONS, 256 columns are created.
            do {
                record = _workbookStream.Read();
                if (record.ID == BIFFRecordType.DIMENSIONS) {
                    dim = (DIMENSIONS)record;
                    break;
                }
            } while (record.ID != BIFFRecordType.ROW);

            int maxColumns = 256;
            if (dim != null) {
                dim.IsV8 = isV8;
                // LastColumn is used as the column count; for example, 5 gives Column1 to Column5
                // at indexes 0 to 4.
                maxColumns = dim.LastColumn;
                sheet.Dimensions = dim;
            }

            for (int col = 0; col < maxColumns; ++col)
                sheetTable.Columns.Add("Column" + (col + 1).ToString(), typeof(string));

            // The table is attached before the row check. A sheet whose LastExistingRow is not
            // above FirstExistingRow therefore still yields a table with columns but no rows, and
            // counts as read.
            sheet.Table = sheetTable;

            uint lastRow = index.LastExistingRow;
            if (index.LastExistingRow <= index.FirstExistingRow)
                return true;

            sheetTable.BeginLoadData();
            // Rows 0 through lastRow are created up front so that cells can be written by index in
            // any order; a lastRow of 3 gives four rows.
            for (int row = 0; row <= lastRow; ++row)
                sheetTable.Rows.Add(sheetTable.NewRow());

            uint[] dbCellAddresses = index.DbCellAddresses;
            for (int i = 0; i < dbCellAddresses.Length; ++i) {
                DBCELL dbCell = (DBCELL)_workbookStream.ReadAt((int)dbCellAddresses[i]);
                ROW rowRecord = null;
                int offset = dbCell.RowAddress;
                //skip the row records of this block
                do {
                    // Starting at the DBCELL's row address, consecutive ROW records are stepped
                    // over by their Size. The first non-ROW record is where the block's cells
                    // begin.
                    rowRecord = _workbookStream.ReadAt(offset) as ROW;
                    if (rowRecord == null)
                        break;
                    offset += rowRecord.Size;
                } while (rowRecord != null);

                //go through the cells until the next DBCELL or the end of the sheet
                while (true) {
                    // ReadAt reads at an absolute offset, and adding the record's Size moves to
                    // the next record. The block ends at the next DBCELL or at EOF.
                    record = _workbookStream.ReadAt(offset);
                    offset += record.Size;
                    if (record is DBCELL || record is EOF)
                        break;

                    Cell cell = record as Cell;
                    // Non-cell records, and cells at or beyond maxColumns or past lastRow, are
                    // skipped.
                    if (cell == null || cell.ColumnIndex >= maxColumns || cell.RowIndex > lastRow)
                        continue;

                    switch (cell.ID) {
                        case BIFFRecordType.INTEGER_OLD:
                        case BIFFRecordType.INTEGER:
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = ((INTEGER)cell).Value.ToString();
                            break;
                        case BIFFRecordType.NUMBER_OLD:
                        case BIFFRecordType.NUMBER: //Number cell
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = _getStringValueFromNumber(((NUMBER)cell).Value);
                            break;
                        case BIFFRecordType.LABEL_OLD:
                        case BIFFRecordType.LABEL:
                        case BIFFRecordType.RSTRING:
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = ((LABEL)cell).Value;
                            break;
                        case BIFFRecordType.LABELSST: //LABEL SST Cell
                            string text = _globals.SST.GetString(((LABELSST)cell).SSTIndex);
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = text;
                            break;
                        case BIFFRecordType.RK: //RK Cell
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = _getStringValueFromNumber(((RK)cell).Value);
                            break;
                        case BIFFRecordType.MULRK:
                            MULRK mulRk = (MULRK)cell;
                            // Fills consecutive columns of one row, from the record's first column
                            // through LastColumnIndex, with GetValue for each column.
                            for (ushort col = cell.ColumnIndex; col <= mulRk.LastColumnIndex; col = (ushort)(col + 1))
                                sheetTable.Rows[(int)cell.RowIndex][(int)col] = _getStringValueFromNumber(mulRk.GetValue(col));
                            break;
                        case BIFFRecordType.FORMULA_OLD:
                        case BIFFRecordType.FORMULA: //FORMULA Cell
                            FORMULA formula = (FORMULA)cell;
                            formula.UseEncoding = _encoding;
                            // The formula's value becomes text. Null gives an empty string, and an
                            // error gives "ERROR:" followed by the error's text. A double goes
                            // through _getStringValueFromNumber, and any other value uses its own
                            // ToString.
                            object obj = formula.Value;
                            if (obj == null)
                                obj = string.Empty;
                            else if (obj is FORMULAERROR)
                                obj = "ERROR:" + ((FORMULAERROR)obj).ToString();
                            else if (obj is double)
                                obj = _getStringValueFromNumber((double)obj);
                            sheetTable.Rows[(int)cell.RowIndex][(int)cell.ColumnIndex] = obj.ToString();
                            break;
                        default:
                            break;
                    }
                }
            }
            sheetTable.EndLoadData();
            return true;
        }

        /// <summary>
        /// Whole numbers are written with the current culture, so 7.0 gives "7". Other values are
        /// rounded to two decimals and written with the invariant culture, so 3.14159 gives "3.14"
        /// and 1.999 gives "2".
        /// </summary>
        private string _getStringValueFromNumber(double num) {
            double floored;
            if (Math.Floor(num) != num) {
                floored = Math.Round(num, 2); //round it to 2 decimal points. 
            } else {
                floored = Math.Floor(num);
                return floored.ToString();
            }
            return floored.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
