/*
 * Parses A2L text into a section tree, selects one module from it, and exposes that module's
 * object dictionaries by name and by address. The constructor runs a fixed pipeline: split the
 * text into words, build the tree with SectionHelper.ProcessWords, pick the module by
 * module_ident, initialise the module, then initialise each object category in turn. The
 * categories run in this order: compu methods, compu tabs, measurements, axis points, record
 * layouts, characteristics, functions, groups. Each category writes an aligned name list into the
 * Logger. Each step is timed with one shared stopwatch and reported through the static progress
 * reporter. Every dictionary property and lookup reads selected_module, so they rely on the
 * constructor having set it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;

using ASAP2Lib.Sections;

namespace ASAP2Lib
{
    public class ASAP2
    {
        #region private members

        /// <summary>
        /// Root of the parsed tree, built once in the constructor from the word list.
        /// </summary>
        private T__A2L_FILE a2lFile;
        /// <summary>
        /// Module picked by module_ident; every dictionary property and lookup below reads from it.
        /// </summary>
        private T_MODULE selected_module;
        /// <summary>
        /// Readonly, so it is assigned only in the constructor, right after parsing, labelled with
        /// the file's ASAP2 version.
        /// </summary>
        private readonly Logger _logger;
        /// <summary>
        /// Total constructor duration in seconds, set at its end; the public setter lets callers
        /// overwrite it.
        /// </summary>
        private double processTime;

        #endregion


        #region public members
        
        /// <summary>
        /// sollte bei Nutzung durch externe Anwendungsprogramme einmal gesetzt werden
        /// </summary>
        public static IProgressReporter _progress_reporter;

        /// <summary>
        /// Holds the overview sections the constructor writes, one per object category.
        /// </summary>
        public Logger Logger
        {
            get { return _logger; }
        }

        /// <summary>
        /// Seconds with a fraction, e.g. 1234 ms of construction gives 1.234.
        /// </summary>
        public double ProcessTime
        {
            get { return processTime; }
            set { processTime = value; }
        }

        /// <summary>
        /// Each of these dictionary properties reads from selected_module at call time.
        /// </summary>
        public SortedDictionary<string, T_CHARACTERISTIC> AdjustableObjects
        {
            get { return selected_module.DictCharacteristic; }
        }

        public SortedDictionary<string, T_MEASUREMENT> MeasurementObjects
        {
            get { return selected_module.DictMeasurement; }
        }

        public SortedDictionary<string, T_AXIS_PTS> AxisPointsObjects
        {
            get { return selected_module.DictAxisPoints ; }
        }

        public SortedDictionary<string, T_RECORD_LAYOUT> RecordLayoutObjects
        {
            get { return selected_module.DictRecordLayout; }
        }

        public SortedDictionary<string, T_COMPU_METHOD> CompuMethodObjects
        {
            get { return selected_module.DictCompuMethod; }
        }

        public SortedDictionary<string, T_COMPU_TAB> CompuTabObjects
        {
            get { return selected_module.DictCompuTab ; }
        }

        public SortedDictionary<string, T_COMPU_VTAB> CompuVTabObjects
        {
            get { return selected_module.DictCompuVTab; }
        }

        public SortedDictionary<string, T_FUNCTION> Functions
        {
            get { return selected_module.DictFunction; }
        }

        public SortedDictionary<string, T_GROUP> Groups
        {
            get { return selected_module.DictGroup; }
        }

        /// <summary>
        /// gibt ein bestimmtes Adjustable Object zurück
        /// </summary>
        /// <param name="ident">Name des Objektes</param>
        /// <returns></returns>
        public T_CHARACTERISTIC Get_AdjustableObject(string ident)
        {
            // TryGetValue leaves the out value null for a missing name; a null ident makes
            // SortedDictionary throw ArgumentNullException.
            T_CHARACTERISTIC characteristic;
            if (this.AdjustableObjects.TryGetValue(ident, out characteristic))
            {
                return characteristic;
            }
            return null;
        }

        /// <summary>
        /// gibt ein bestimmtes MeasurementObject zurück
        /// </summary>
        /// <param name="ident">Name des Objektes</param>
        /// <returns></returns>
        public T_MEASUREMENT Get_MeasurementObject(string ident)
        {
            T_MEASUREMENT measurement;
            // Same lookup as for characteristics: null when the name is not present.
            if (this.MeasurementObjects.TryGetValue(ident, out measurement))
            {
                return measurement;
            }
            return null;
        }

        /// <summary>
        /// das Char.-Item an der Speicheradresse 'start_item.P_Address + address_offset'
        /// </summary>
        /// <param name="start_item"></param>
        /// <param name="address_offset"></param>
        /// <returns></returns>
        public T_CHARACTERISTIC Get_AdjustableObject(T_CHARACTERISTIC start_item,
                                                     uint address_offset)
        {
            // Unchecked uint addition, so a sum past uint.MaxValue wraps around. Example:
            // P_Address 0x1000 and offset 4 give 0x1004.
            uint index_address = start_item.P_Address + address_offset;
            // Linear scan in the dictionary's key order; the first item matching all four checks
            // is returned, so with offset 0 the start item itself or an equal earlier one comes
            // back.
            foreach (T_CHARACTERISTIC testItem in this.AdjustableObjects.Values)
            {
                if (testItem.P_Address == index_address)
                {
                    // Besides the address, the data type string, bit mask and conversion must
                    // equal the start item's, so a differently typed neighbour at that address is
                    // skipped.
                    if (testItem.Get_RECORD_LAYOUT__DataType_String() == start_item.Get_RECORD_LAYOUT__DataType_String())
                    {
                        if (testItem.Get_BitMask() == start_item.Get_BitMask())
                        {
                            if (testItem.P_Conversion == start_item.P_Conversion)
                            {
                                return testItem;
                            }
                        }
                    }
                }
            }
            // Null when no characteristic at the computed address passes all checks.
            return null;
        }

        /// <summary>
        /// das Measurement-Item an der Speicheradresse 'start_item.P_Address + address_offset'
        /// </summary>
        /// <param name="start_item"></param>
        /// <param name="address_offset"></param>
        /// <returns></returns>
        public T_MEASUREMENT Get_MeasurementObject(T_MEASUREMENT start_item,
                                                     uint address_offset)
        {
            // Measurements are addressed through their ECU_ADDRESS rather than P_Address.
            uint index_address = start_item.Get_ECU_ADDRESS__Address() + address_offset;
            foreach (T_MEASUREMENT testItem in this.MeasurementObjects.Values)
            {
                if (testItem.Get_ECU_ADDRESS__Address() == index_address)
                {
                    // Compares P_DataType directly, where the characteristic lookup compares
                    // record layout type strings.
                    if (testItem.P_DataType == start_item.P_DataType)
                    {
                        if (testItem.Get_BitMask() == start_item.Get_BitMask())
                        {
                            if (testItem.P_Conversion == start_item.P_Conversion)
                            {
                                return testItem;
                            }
                        }
                    }
                }
            }
            return null;
        }

        #endregion

        #region process time measurement

        /// <summary>
        /// One stopwatch shared by every step; each step resets it, so a report shows only that
        /// step's time.
        /// </summary>
        private Stopwatch _sw_progress = new Stopwatch();


        private void start_progress_time_measurement()
        {
            this._sw_progress.Reset();
            this._sw_progress.Start();
        }

        /// <summary>
        /// Stops the watch even without a reporter; with no reporter the step counter is not
        /// advanced.
        /// </summary>
        private void stop_progress_time_measurement(string _bearbeitung_str)
        {
            _sw_progress.Stop();
            if (_progress_reporter == null) return;

            // The prefix-style += yields the incremented value, so the first report carries step
            // 1. With the default format, the label is padded to 30 columns and 57 ms prints as "
            // 57 ms".
            _progress_reporter.ReportProgress(_current_step_description, _current_steps_quantitiy, _aktual_step_number += 1,
                    string.Format(_default_report_format, _bearbeitung_str, _sw_progress.ElapsedMilliseconds));
        }

        #endregion

        /// <summary>
        /// Format for each step message; argument 0 is the step label, argument 1 the elapsed
        /// milliseconds.
        /// </summary>
        private string _default_report_format;
        private string _current_step_description = "Verarbeitung A2L-Textinhalt";
        private int _current_steps_quantitiy = 1;
        /// <summary>
        /// Reset to 0 by each constructor call before the first step is reported.
        /// </summary>
        private int _aktual_step_number;

        /// <summary>
        /// Any exception from parsing or initialisation leaves the constructor, so no half-built
        /// instance is returned; least_significant_byte_first goes to the measurement, axis point
        /// and characteristic initialisation.
        /// </summary>
        public ASAP2(string text,
                     string module_ident,
                     bool least_significant_byte_first,
                     IProgressReporter progress_reporter = null,
                     string default_report_format = "{0,-30} {1,5} ms")
        {
            // The reporter is static, so this replaces it for every instance; passing null turns
            // reporting off.
            _progress_reporter = progress_reporter;
            _default_report_format = default_report_format;

            _aktual_step_number = 0;

            // A separate stopwatch spans the whole constructor, independent of the per-step one.
            Stopwatch gesamtzeit = new Stopwatch();
            gesamtzeit.Reset(); 
            gesamtzeit.Start();


            start_progress_time_measurement();

            // The word list is the only input the section parser receives.
            List<string> inputWordDeque = Common.GetWords(text).ToList();

            stop_progress_time_measurement("Wörter aus dem A2L-Textinhalt ausgeschnitten");

            start_progress_time_measurement();
            
            // Builds the complete tree before any module is selected.
            this.a2lFile = SectionHelper.ProcessWords(inputWordDeque);
            
            // The Logger exists only from here on, so all AddSection calls come after this line.
            this._logger = new Logger(a2lFile.GetParam_ASAP2_VERSION().ToString());


            // welches MODULE ist gerade vorrangig Projekt-Gegentand
            this.selected_module = this.a2lFile.GetParam_PROJECT().GetParam_MODULE(module_ident);

            stop_progress_time_measurement("A2L File vollständig eingelesen");

            //*****************************
            // rückwärtige Pointer anknüpfen
            //*****************************
            
            start_progress_time_measurement();

            // Runs before any per-object InitComponents call in the category steps below.
            this.selected_module.InitComponents();

            stop_progress_time_measurement("Pointer (R&S) angeknüpft");


            //*****************************
            // Stringlisten detaillieren
            //*****************************

            start_progress_time_measurement();
 
            // COMPU_METHOD
            
            this.Logger.AddSection("COMPU_METHOD Übersicht");

            // Widest name sets the column width. Example: names "CM_A" and "CM_LONG" give lenMax
            // 7, and "{0,7}" right-aligns "CM_A" as "   CM_A". An empty dictionary leaves 0, which
            // pads nothing.
            int lenMax = 0;
            foreach (T_COMPU_METHOD _cm_obj in this.CompuMethodObjects.Values)
            {
                if (lenMax < _cm_obj.P_Name.Length)
                {
                    lenMax = _cm_obj.P_Name.Length;
                }
            }


            StringBuilder writer = new StringBuilder();
            foreach (T_COMPU_METHOD _cm_obj in this.CompuMethodObjects.Values)
            {
                // Initialisation happens inside the output loop, so each compu method is
                // initialised once per construction.
                _cm_obj.InitComponents(selected_module); // Referenz zu '_PROJECT' herstellen

                writer.AppendLine(string.Format("\t{0," + lenMax + "}\t{1}", _cm_obj.P_Name, _cm_obj.P_ConversionType));
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste COMPU_METHOD detailliert");

            // COMPU_TAB

            start_progress_time_measurement();

            this.Logger.AddSection("COMPU_TAB Übersicht");

            lenMax = 0;
            foreach (T_COMPU_TAB _ct_obj in this.CompuTabObjects.Values)
            {
                if (lenMax < _ct_obj.P_Name.Length)
                {
                    lenMax = _ct_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            // Compu tabs are only listed here, with no InitComponents call.
            foreach (T_COMPU_TAB _ct_obj in this.CompuTabObjects.Values)
            {
                writer.AppendLine(string.Format("\t{0," + lenMax + "}\t{1}", _ct_obj.P_Name, _ct_obj.P_ConversionType));
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste COMPU_TAB detailliert");

            // IN_MEASUREMENT

            start_progress_time_measurement();

            this.Logger.AddSection("IN_MEASUREMENT Übersicht");

            lenMax = 0;
            foreach (T_MEASUREMENT _In_Meas_obj in this.MeasurementObjects.Values)
            {
                if (lenMax < _In_Meas_obj.P_Name.Length)
                {
                    lenMax = _In_Meas_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_MEASUREMENT In_Meas_obj in this.MeasurementObjects.Values)
            {
                // Both the initialisation and the formatting are wrapped; any failure is replaced
                // by a new exception naming the object, without the original as inner exception.
                try
                {
                    In_Meas_obj.InitComponents(selected_module, least_significant_byte_first); // Referenz zu '_PROJECT' herstellen
                    // Addresses print as eight hex digits, e.g. 0xABCD as 0x0000ABCD.
                    writer.AppendLine(string.Format("\t{0," + lenMax + "}\t0x{1:X8}\t{2}\t{3}\t{4}\t{5}",
                            In_Meas_obj.P_Name,
                            In_Meas_obj.Get_ECU_ADDRESS__Address(),
                            In_Meas_obj.Get_DataType_Size(),
                            In_Meas_obj.Get_DataType_String(),
                            In_Meas_obj.Get_FormatString(),
                            In_Meas_obj.P_Conversion));
                }
                catch (Exception)
                { throw new Exception("INFO:  Problem bei Measurement Objekt: " + In_Meas_obj.P_Name); }
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste IN_MEASUREMENT detailliert");

            // AXIS_PTS

            start_progress_time_measurement();

            this.Logger.AddSection("AXIS_PTS Übersicht");

            // finde längsten Namen
            lenMax = 0;
            foreach (T_AXIS_PTS _Point_obj in this.AxisPointsObjects.Values)
            {
                if (lenMax < _Point_obj.P_Name.Length)
                {
                    lenMax = _Point_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_AXIS_PTS _Point_obj in this.AxisPointsObjects.Values)
            {
                // Only the name is listed for axis points; their initialisation takes the byte
                // order flag.
                _Point_obj.InitComponents(selected_module, least_significant_byte_first); // Referenz zu '_PROJECT' herstellen
                writer.AppendLine(string.Format("\t{0," + lenMax + "}", _Point_obj.P_Name));
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste AXIS_PTS detailliert");

            // RECORD_LAYOUT

            start_progress_time_measurement();

            this.Logger.AddSection("RECORD_LAYOUT Übersicht");

            lenMax = 0;
            foreach (T_RECORD_LAYOUT _RecLayout_obj in this.RecordLayoutObjects.Values)
            {
                if (lenMax < _RecLayout_obj.P_Name.Length)
                {
                    lenMax = _RecLayout_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_RECORD_LAYOUT rec_layout in this.RecordLayoutObjects.Values)
            {
                // Record layouts are initialised after measurements and axis points in this order.
                rec_layout.InitComponents(this.selected_module); // hier nur Referenz auf mathematische Konversionsmethoden
                writer.AppendLine(string.Format("\t{0," + lenMax + "}\t{1}", rec_layout.P_Name, rec_layout.Get_DataStructure_KeyWord_String()));
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste RECORD_LAYOUT detailliert");


            // CHARACTERISTIC

            start_progress_time_measurement();

            this.Logger.AddSection("CHARACTERISTIC Übersicht");

            lenMax = 0;
            foreach (T_CHARACTERISTIC tmp_obj in this.AdjustableObjects.Values)
            {
                if (lenMax < tmp_obj.P_Name.Length)
                {
                    lenMax = tmp_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_CHARACTERISTIC tmp_obj in this.AdjustableObjects.Values)
            {
                // Only the initialisation is wrapped; errors while formatting the line below
                // propagate unchanged.
                try
                {
                    tmp_obj.InitComponents(selected_module, least_significant_byte_first);
                }
                catch (Exception)
                { throw new Exception("INFO:  Problem bei Measurement Objekt: " + tmp_obj.P_Name); }

                writer.AppendLine(string.Format("\t{0," + lenMax + "}\t0x{1:X8}\t{2}\t{3}\t{4}\t{5}",
                    tmp_obj.P_Name,
                    tmp_obj.P_Address,
                    tmp_obj.Get_RECORD_LAYOUT__DataType_Size(),
                    tmp_obj.Get_Type_String(),
                    tmp_obj.Get_FormatString(),
                    tmp_obj.P_Conversion));

                E_Type.Values _type = tmp_obj.P_Type;
                if (_type != E_Type.Values.T_ASCII &&
                    _type != E_Type.Values.T_CURVE &&
                    _type != E_Type.Values.T_MAP &&
                    _type != E_Type.Values.T_VAL_BLK &&
                    _type != E_Type.Values.T_VALUE)
                {
                    throw new Exception(tmp_obj.P_Type.ToString() + " wird beim Variablenhandling nicht unterstützt");
                }
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste CHARACTERISTIC detailliert");

            // FUNCTION

            start_progress_time_measurement();

            this.Logger.AddSection("FUNCTION Übersicht");

            lenMax = 0;
            foreach (T_FUNCTION _Func_obj in this.Functions.Values)
            {
                if (lenMax < _Func_obj.P_Name.Length)
                {
                    lenMax = _Func_obj.P_Name.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_FUNCTION _Func_obj in this.Functions.Values)
            {
                _Func_obj.InitComponents(selected_module); // Referenz zum Projekt herstellen
                writer.AppendLine(string.Format("\t{0," + lenMax + "}", _Func_obj.P_Name));
            }
            this.Logger.SetLastSectionText(writer.ToString());

            stop_progress_time_measurement("Liste FUNCTION detailliert");

            // GROUP

            start_progress_time_measurement();

            this.Logger.AddSection("GROUP Übersicht");

            lenMax = 0;
            foreach (T_GROUP _Group_obj in this.Groups.Values)
            {
                // Groups are measured and listed by P_GroupName instead of P_Name.
                if (lenMax < _Group_obj.P_GroupName.Length)
                {
                    lenMax = _Group_obj.P_GroupName.Length;
                }
            }

            writer = new StringBuilder();
            foreach (T_GROUP _Group_obj in this.Groups.Values)
            {
                _Group_obj.InitComponents(selected_module); // Referenz zum Projekt herstellen
                writer.AppendLine(string.Format("\t{0," + lenMax + "}", _Group_obj.P_GroupName));
            }
            this.Logger.SetLastSectionText(writer.ToString());


            stop_progress_time_measurement("Liste GROUP detailliert");

            // Stopped after the last step, so the total includes all logging work.
            gesamtzeit.Stop();

            // The cast before dividing keeps the fraction, e.g. 2500 ms gives 2.5.
            this.ProcessTime = ((double)gesamtzeit.ElapsedMilliseconds)/1000;
        }
    }
}
