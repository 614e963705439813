/*
 * Runs one of three device jobs (upload, download or a continuous main loop) on a single
 * BackgroundWorker, with subclasses supplying the device steps through the virtual methods, whose
 * base versions throw NotImplementedException. Each Run* call attaches its job's DoWork handler
 * and starts the worker, and completion detaches all three handlers so the next run does only its
 * own job. The worker thread sends Report objects through ReportProgress, and _w_ProgressChanged
 * receives them through the synchronization context captured by RunWorkerAsync, turning them into
 * public events and calls on _base_forms. Every job leaves its outcome in e.Result for
 * RunCompleted subscribers.
 */
using System;
using System.Linq;
using System.ComponentModel;
using System.Diagnostics;
using CommonLib;
using CommonLib.Memory;
using M48Lib.Communication.Data;
using MyApp;
using MyApp.BaseForm;

namespace M48Lib.Communication.Workers
{
    public class BaseWorker : IWorker, IDisposable
    {
        #region Constructors

        /// <summary>
        /// Leaves _workspace and _base_forms null, so SetBaseForms must supply the collection
        /// before RunMain, and before any report that reaches _w_ProgressChanged and touches it.
        /// </summary>
        public BaseWorker()
        {
            _w = new BackgroundWorker();
            // With TimeSpan.MaxValue, no elapsed time can be greater than the interval, so
            // PERIODIC_TICK is never sent until SetPeriodicTickInterval is called.
            _periodic_tick_interval = TimeSpan.MaxValue;
            // Every Run* method returns false without starting anything while this is false;
            // subclasses can clear it through the protected field.
            _can_run = true;
            __init(null, null);
        }

        /// <summary>
        /// Shared by all three constructors. ProgressChanged and RunWorkerCompleted are attached
        /// once here for the worker's lifetime, while DoWork is attached per run by the Run*
        /// methods.
        /// </summary>
        private void __init(Workspace workspace, BaseFormCollection base_forms)
        {
            this.Connected = false;
            this.SuspendReport = false;
            // workspace...
            _workspace = workspace;
            // Base Forms (Report)...
            _base_forms = base_forms;
            // Background Worker...
            _w.WorkerSupportsCancellation = true;
            // Both flags are required by BackgroundWorker: ReportProgress throws
            // InvalidOperationException without WorkerReportsProgress, and CancelAsync throws
            // without WorkerSupportsCancellation.
            _w.WorkerReportsProgress = true;
            _w.ProgressChanged += new ProgressChangedEventHandler(_w_ProgressChanged);
            _w.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_w_RunWorkerCompleted);
            // Cancellation...
            this.CancelRun = false;
        }

        protected BaseWorker(Workspace workspace)
        {
            _w = new BackgroundWorker();
            _periodic_tick_interval = TimeSpan.MaxValue;
            _can_run = true;
            __init(workspace, null);
        }

        protected BaseWorker(Workspace workspace, BaseFormCollection base_forms)
        {
            _w = new BackgroundWorker();
            _periodic_tick_interval = TimeSpan.MaxValue;
            _can_run = true;
            __init(workspace, base_forms);
        }

        #endregion

        #region Arguments

        /// <summary>
        /// Argument of RunUpload; the upload job reads only MemoryMap.Ranges, which size the
        /// BlockCollection that is filled.
        /// </summary>
        public class UploadParams
        {
            public UploadParams(Map m)
            {
                MemoryMap = m;
            }

            public Map MemoryMap
            {
                get;
                set;
            }
        }

        /// <summary>
        /// Argument of RunDownload. The download job reads MemoryMap.NonVolatileMemory before
        /// choosing flash or RAM, so after the parameterless constructor MemoryMap must still be
        /// set. The download steps receive the whole object.
        /// </summary>
        public class DownloadParams
        {
            public DownloadParams(FileFormat f, Map m)
            {
                FileFormat = f;
                MemoryMap = m;
            }

            public DownloadParams()
            {
            }

            public FileFormat FileFormat
            {
                get;
                set;
            }

            public Map MemoryMap
            {
                get;
                set;
            }

            public object Tag
            {
                get;
                set;
            }
        }

        #endregion

        #region Results

        /// <summary>
        /// Result of the upload job. The blocks are created from the map's ranges before any step
        /// runs, and CurrentWorkerResult starts as a success and is replaced at the end by the
        /// result of the last step reached.
        /// </summary>
        public class UploadResult
        {
            public UploadResult(RangeCollection ranges)
            {
                this.Blocks = new BlockCollection(ranges);
                this.CurrentWorkerResult = new WorkerResult();
            }

            public BlockCollection Blocks
            {
                get;
                set;
            }

            public WorkerResult CurrentWorkerResult
            {
                get;
                set;
            }
        }

        /// <summary>
        /// Outcome of one step or job. The parameterless constructor means success; both
        /// constructors taking a ProcType set HasError, so the ProcType names the failing stage or
        /// kind of error.
        /// </summary>
        public class WorkerResult
        {
            public enum ProcType
            {
                None,
                Init,
                Connect,
                ReadAdjustables,
                ReadMaps,
                WriteAdjustables,
                WriteMaps,
                WriteMeasurements,
                ReadMeasurements,
                ReadMeasurementsAndMaps,
                Close,
                UploadBlocks,
                DownloadBlocksToRam,
                DownloadBlocksToFlash,
                GeneralException,
                ERROR,
                WARNING,
                EXCEPTION,
                Canceled,
                ObjectNotFoundError,
                MEASUREMENT_ERROR,
                ADJUSTABLE_ERROR,
                MAP_VECTOR_ERROR,
                SMART_CONNECTION_ERROR,
                SMART_DOWNLOAD_BLOCK_ERROR,
                Uploading,
                Downloading,
                ReadingAdjustables,
                ReadingMaps,
                ReadingMeasurements,
                WritingAdjustables,
                WritingMaps,
                WritingMeasurements
            }

            public const string STR__CANCELLED = "CANCELLED";
            public const string STR__HW_ERROR = "HW ERROR";
            public const string STR__CONNECT_ERROR = "CONNECT ERROR";
            public const string STR__ECU_LOCKED = "ECU LOCKED";
            public const string STR__ECU_VERSION_READ_ERROR = "ECU VERSION READ ERROR";
            public const string STR__READ_STATION_ID_ERROR = "READ STATION ID ERROR";
            public const string STR__WRONG_WORKSPACE = "WRONG WORKSPACE";
            public const string STR__SET_ADDR_ERROR = "SET ADDRESS ERROR";
            public const string STR__UPLOAD_ERROR = "UPLOAD ERROR";
            public const string STR__PROGRAM_ERROR = "PROGRAM ERROR";
            public const string STR__DOWNLOAD_ERROR = "DOWNLOAD ERROR";
            public const string STR__ADDRESS_WRITE_ERROR = "ADDRESS WRITE ERROR";
            public const string STR__ADDRESS_READ_ERROR = "ADDRESS READ ERROR";
            public const string STR__CLEAR_MEMORY_ERROR = "CLEAR MEMORY ERROR";
            public const string STR__SHORT_UP_ERROR = "SHORT UP ERROR";
            public const string STR__READ_MULTI_ERROR = "READ MULTI ERROR";
            public const string STR__ITEM_READ_ERROR = " READ ERROR";
            public const string STR__ITEM_WRITE_ERROR = " WRITE ERROR";

            public WorkerResult()
            {
                this.Proc = ProcType.None;
                this.Message = "";
                this.HasError = false;
            }

            /// <summary>
            /// A result built with a ProcType always counts as an error, even if the message is
            /// empty.
            /// </summary>
            public WorkerResult(ProcType proc)
            {
                this.Proc = proc;
                this.Message = "";
                this.HasError = true;
            }

            public WorkerResult(ProcType proc, string msg)
            {
                this.Proc = proc;
                this.Message = msg;
                this.HasError = true;
            }

            public ProcType Proc
            {
                get;
                set;
            }

            public string Message
            {
                get;
                set;
            }

            public bool HasError
            {
                get;
                set;
            }

            /// <summary>
            /// Example: Proc = Canceled with Message "CANCELLED" gives "[Canceled]:CANCELLED".
            /// </summary>
            public string ErrorString()
            {
                return "[" + this.Proc.ToString() + "]:" + this.Message;
            }
        }

        #endregion

        #region Report

        /// <summary>
        /// Only the first fourteen names have their own values, 0 to 13; every later name is an
        /// alias with the same value as one of them. A report sent as UPLOAD_STATUS therefore
        /// arrives as PROGRESS_OP_STEP and must carry an int. A switch may list only one name per
        /// value, since an alias and its base count as duplicate case labels.
        /// </summary>
        public enum ReportType
        {
            // Comunicazione...
            ECU_CONNECTED,
            ECU_DISCONNECTED,
            ECU_VERSION_READ,
            // Lettura procedimenti...
            READ_AJUSTABLES_STARTED,
            READ_AJUSTABLES_COMPLETED,
            // Dati vari...
            MEASUREMENT,
            ADJUSTABLE,
            VECTOR,
            // Barra e periodic tick...
            PROGRESS_OP_BEGIN,
            PROGRESS_OP_STEP,
            PROGRESS_OP_END,
            PERIODIC_TICK,
            TRIGGERS_TICK,
            MAIN_LOOP_COMPLETE,
            // Names the workers report with, for the kinds above.
            PROGRESS = PROGRESS_OP_STEP,
            Uploading = PROGRESS_OP_STEP,
            UPLOAD_STATUS = PROGRESS_OP_STEP,
            DOWNLOAD_STATUS = PROGRESS_OP_STEP,
            MEASUREMENT_VALUE = MEASUREMENT,
            ADJUSTABLE_VALUE = ADJUSTABLE,
            MAP_VECTOR_VALUE = VECTOR,
            RTE_MEASUREMENT = MEASUREMENT,
            PROGRESS_MEASUREMENT = MEASUREMENT,
            MeasurementRead = MEASUREMENT,
            ADJUSTABLE_READ = ADJUSTABLE,
            PROGRESS_ADJUSTABLE = ADJUSTABLE,
            AdjustableRead = ADJUSTABLE,
            MAP_READ = VECTOR,
            PROGRESS_MAP = VECTOR,
            MapVectorRead = VECTOR,
            CONNECTION_STATUS = ECU_VERSION_READ,
            CCP_STATION_ID = ECU_VERSION_READ,
            Connect = ECU_VERSION_READ,
            SMART_INFO = ECU_VERSION_READ,
        }

        /// <summary>
        /// Unit passed from the worker thread to _w_ProgressChanged. The type of CurrentObject must
        /// match the report type, because the handler casts it: string for ECU_VERSION_READ,
        /// MeasurementRead, AdjustableRead or MapVectorRead for the three data kinds, ProgressOpIds
        /// for PROGRESS_OP_BEGIN and a boxed int for PROGRESS_OP_STEP. A mismatch throws
        /// InvalidCastException on the receiving side.
        /// </summary>
        public class Report
        {
            public Report(ReportType report_type, object current_object)
            {
                this.CurrentReportType = report_type;
                this.CurrentObject = current_object;
            }

            public ReportType CurrentReportType
            {
                get;
                set;
            }

            public object CurrentObject
            {
                get;
                set;
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// OP_DOWNLOAD also opens the bar for batched fast-trigger writes in the main loop, not
        /// only for the download job.
        /// </summary>
        public enum ProgressOpIds
        {
            OP_UPLOAD,
            OP_DOWNLOAD,
            OP_READ_ADJ
        }
        public class ProgressOpBeginEventArgs : EventArgs
        {
            public ProgressOpBeginEventArgs(ProgressOpIds op_id)
            {
                this.OpId = op_id;
            }

            public ProgressOpIds OpId
            {
                get;
                private set;
            }
        }

        public class ProgressOpStepEventArgs : EventArgs
        {
            /// <summary>
            /// The base helpers compute this as round(pos / tot * 100), and _report_progress__END
            /// sends 100.
            /// </summary>
            public ProgressOpStepEventArgs(int progress_perc)
            {
                this.ProgressPerc = progress_perc;
            }

            public int ProgressPerc
            {
                get;
                private set;
            }
        }

        public class EcuVersionReadEventArgs : EventArgs
        {
            public EcuVersionReadEventArgs(string ecu_version)
            {
                this.EcuVersion = ecu_version;
            }

            public string EcuVersion
            {
                get;
                private set;
            }
        }

        public delegate void ProgressOpBeginEventHandler(object sender, ProgressOpBeginEventArgs e);
        public delegate void ProgressOpStepEventHandler(object sender, ProgressOpStepEventArgs e);
        public delegate void EcuVersionReadEventHandler(object sender, EcuVersionReadEventArgs e);

        public virtual void ShowTraceForm()
        {
        }

        public virtual void HideTraceForm()
        {
        }

        #endregion

        #region IWorker

        // Eventi...
        // .ReadAdjustablesStarted 
        public event EventHandler ReadAdjustablesStarted;
        // .ReadAdjustablesCompleted
        public event EventHandler ReadAdjustablesCompleted;
        // .ProgressOpBegin
        public event ProgressOpBeginEventHandler ProgressOpBegin;
        // .ProgressOpStep 
        public event ProgressOpStepEventHandler ProgressOpStep;
        // .ProgressOpEnd
        public event EventHandler ProgressOpEnd;
        // .PeriodicTick
        public event EventHandler PeriodicTick;
        // .MainLoopCompleted
        public event EventHandler MainLoopCompleted;
        // .TriggersTick
        public event EventHandler TriggersTick;
        // .ECU version read
        public event EcuVersionReadEventHandler EcuVersionRead;
        // .ECU connected
        public event EventHandler EcuConnected;
        // .ECU disconnected
        public event EventHandler EcuDisconneted;
        // .RunCompleted (BackgroundWorker)
        public event RunWorkerCompletedEventHandler RunCompleted;

        // UI...
        public void SetBaseForms(BaseFormCollection base_forms)
        {
            // The main loop and the progress handler read the field at each use, so a replacement
            // takes effect from their next access.
            _base_forms = base_forms;
        }

        public virtual void SetDumpMemoryBlocks(CommonLib.Memory.BlockCollection blocks)
        {
            // Each MCU must override this...
        }

        // Stop after adjustable read...
        public void SetQuitAfterLoadingAdjustables()
        {
            // Read only in the initial-read branch of the main loop, so it has no effect when
            // SkipFirstReadAdjustables is true and that branch never runs.
            _quit_after_loading_adjustables = true;
        }

        public virtual string WorkerType()
        {
            return "";
        }

        public virtual string WorkerText()
        {
            return "";
        }

        /// <summary>
        /// The three capability defaults all return true; the Run* methods do not consult them.
        /// </summary>
        public virtual bool UploadSupported()
        {
            return true;
        }

        public virtual bool RomDownloadSupported()
        {
            return true;
        }

        public virtual bool RamDownloadSupported()
        {
            return true;
        }

        // Timings...
        public void SetPeriodicTickInterval(double ms)
        {
            // Example: 500 gives an interval of 500 ms. The main loop compares at the end of each
            // successful steady-state pass with a strict greater-than, so ticks come no closer
            // than 500 ms and often later, depending on how long a pass takes.
            _periodic_tick_interval = TimeSpan.FromMilliseconds(ms);
        }

        // Cancellation...
        public bool CancelRun
        {
            get
            {
                return _cancel_run;
            }
            protected set
            {
                _cancel_run = value;
            }
        }

        // Connected...
        public bool Connected
        {
            get
            {
                return _connected;
            }
            // Set true on the receiving side when ECU_CONNECTED is handled, and false only in
            // _w_RunWorkerCompleted. An ECU_DISCONNECTED report alone leaves it true.
            protected set
            {
                _connected = value;
            }
        }

        // Report suppressed...
        public bool SuspendReport
        {
            get
            {
                return _suspend_report;
            }
            set
            {
                _suspend_report = value;
            }
        }

        // Adjustables...
        public bool SkipFirstReadAdjustables
        {
            get
            {
                return _skip_first_read_adjustables;
            }
            // When true, the main loop drops the first pulls of pending adjustable and map reads
            // right after connecting and skips the initial read phase with its progress bar.
            set
            {
                _skip_first_read_adjustables = value;
            }
        }

        // Run Upload...
        public bool RunUpload(UploadParams p)
        {
            // Call only when IsBusy() is false: RunWorkerAsync throws InvalidOperationException on
            // a busy worker, and by then the handler has already been attached.
            if (!_can_run)
                return false;

            // The handler stays attached until _w_RunWorkerCompleted removes it. This keeps one
            // DoWork handler attached per run when runs are started one after another.
            _w.DoWork += new DoWorkEventHandler(_w_Upload_DoWork);
            _w.RunWorkerAsync(p);
            return true;
        }

        // Run Download...
        public bool RunDownload(DownloadParams p)
        {
            if (!_can_run)
                return false;

            _w.DoWork += new DoWorkEventHandler(_w_Download_DoWork);
            _w.RunWorkerAsync(p);
            return true;
        }

        // Run Main...
        public bool RunMain()
        {
            if (!_can_run)
                return false;

            _w.DoWork += new DoWorkEventHandler(_w_Main_DoWork);
            _w.RunWorkerAsync();
            return true;
        }
        /// <summary>
        /// Only requests cancellation. The main loop notices it at the top of its next pass, so the
        /// current pass finishes first. The base upload and download sequences never read the flag,
        /// so only subclass steps can stop them early.
        /// </summary>
        public void Cancel()
        {
            _w.CancelAsync();
        }

        public bool IsBusy()
        {
            return _w.IsBusy;
        }

        #endregion

        #region Base Members

        protected bool _can_run;
        /// <summary>
        /// One worker, reused by every run of this instance.
        /// </summary>
        private readonly BackgroundWorker _w;

        private bool _cancel_run;
        private bool _connected;
        private bool _suspend_report;

        protected Workspace _workspace;
        protected BaseFormCollection _base_forms;

        private TimeSpan _periodic_tick_interval;

        private bool _skip_first_read_adjustables;
        private bool _quit_after_loading_adjustables;

        /// <summary>
        /// Counts the PERIODIC_TICK reports handled, one per tick, and wraps back to 0 at
        /// long.MaxValue.
        /// </summary>
        private long _uptime_ms;

        private ulong _suppressed_report_count;   // Suppressed reports counter
        private ulong _sent_report_count;  // Sent reports counter

        /// <summary>
        /// Runs on the worker thread: init, connect, upload blocks, with each step skipped once an
        /// earlier one reports an error. Close and the end of the progress bar follow in every case
        /// where nothing throws. An exception here is not caught, so it skips close and END and
        /// reaches RunWorkerCompleted as e.Error, where reading e.Result throws.
        /// </summary>
        protected void _w_Upload_DoWork(object sender, DoWorkEventArgs e)
        {
            UploadResult ur = new UploadResult(((UploadParams)e.Argument).MemoryMap.Ranges);

            _report_progress__BEGIN(ProgressOpIds.OP_UPLOAD);

            WorkerResult r = UploadInit();

            if (!r.HasError)
            {
                r = UploadConnect();
            }
            if (!r.HasError)
            {
                r = UploadBlocks(ur.Blocks);
            }

            // Called after a failed init or connect as well, so the close step must accept a
            // device that never finished connecting.
            this.UploadClose();

            _report_progress__END();

            // Holds the last step reached, so on failure it tells which stage stopped the upload.
            ur.CurrentWorkerResult = r;

            e.Result = ur;
        }

        /// <summary>
        /// Same shape as the upload job, but e.Result is a plain WorkerResult instead of an
        /// UploadResult, so RunCompleted handlers must cast according to the job they started.
        /// </summary>
        protected void _w_Download_DoWork(object sender, DoWorkEventArgs e)
        {
            DownloadParams p = (DownloadParams)e.Argument;

            _report_progress__BEGIN(ProgressOpIds.OP_DOWNLOAD);

            WorkerResult r = this.DownloadInit();

            if (!r.HasError)
            {
                r = this.DownloadConnect();
            }

            if (!r.HasError)
            {
                // The target map decides the path: non-volatile memory goes to the flash routine,
                // anything else to the RAM routine.
                if (p.MemoryMap.NonVolatileMemory)
                {
                    r = this.DownloadBlocksToFlash(p);
                }
                else
                {
                    r = this.DownloadBlocksToRam(p);
                }
            }

            this.DownloadClose();

            _report_progress__END();

            e.Result = r;
        }

        /// <summary>
        /// Each pass of the loop does one phase. The first pass connects, the second does the
        /// initial read of adjustables and maps unless it is skipped, and every later pass reads
        /// queued items, writes batched and measurement values, reads measurements and sends ticks.
        /// The loop ends on cancellation, on an error result or after the quit flag is set, and
        /// then closes and reports the disconnection.
        /// </summary>
        protected void _w_Main_DoWork(object sender, DoWorkEventArgs e)
        {
            // Both timers start at job start, so each tick first fires only after one full
            // interval.
            DateTime periodic_tick_dt = DateTime.Now;
            DateTime readings_dt = DateTime.Now;

            WorkerResult r;

            // Las operaciones se ejecutan en un try, para capturar las eventuales (pero poco probables) excepciones...
            try
            {
                bool initialized = false;
                // True until the initial read has been done once.
                bool init_read_adjustables_b = true;

                // Position shared by reference between the adjustable and map reads, so both fill
                // one progress bar.
                int c = 0;
                bool quit_b = false;
                // Fast-trigger gate: 0 means idle, 1 means writes were seen and the stopwatch is
                // timing the 100 ms wait before they are pulled.
                int w = 0;

                Stopwatch fast_triggers_sw = new Stopwatch();

                // If MainInit fails, the first check of the loop breaks at once, so MainClose and
                // ECU_DISCONNECTED run without any connect attempt.
                r = this.MainInit();

                while (true)
                {
                    // Within a pass, the !r.HasError guards skip the remaining steps after a
                    // failure, and this check then ends the loop.
                    if (_cancellation_pending() || r.HasError)
                        break;

                    if (quit_b)
                        break;

                    if (!initialized)
                    {
                        initialized = true;

                        r = this.MainConnect();

                        if (!r.HasError)
                        {
                            // Connected becomes true only when this report is handled on the
                            // receiving side, not here on the worker thread.
                            _report_progress(ReportType.ECU_CONNECTED);
                        }

                        if (this.SkipFirstReadAdjustables)
                        {
                            // Runs even if the connect failed, and the returned collections are
                            // discarded; only the effect of these calls on _base_forms is kept.
                            _base_forms.PullAdjustablesToRead();
                            _base_forms.PullMapVectorsToRead();
                        }
                    }
                    else if (init_read_adjustables_b && !this.SkipFirstReadAdjustables)
                    {
                        init_read_adjustables_b = false;

                        // Indica inizializzazione a UI...
                        _report_progress(ReportType.READ_AJUSTABLES_STARTED);

                        // Lettura adjustables iniziale...
                        _report_progress__BEGIN(ProgressOpIds.OP_READ_ADJ);

                        AdjustableToReadCollection initial_adjustables = this._base_forms.CollectAdjustablesToRead();
                        MapVectorToReadCollection initial_maps = this._base_forms.CollectAdjustableMapVectorsToRead();
                        c = 0;

                        // Example: 30 adjustables and 20 maps give 50. The adjustables report
                        // positions 0 to 29, and the maps continue from c = 30, so their first
                        // step shows 60%.
                        int initial_tot = initial_adjustables.Count + initial_maps.Count;

                        if (!r.HasError) r = this.MainReadAdjustables(initial_adjustables, ref c, initial_tot);
                        if (!r.HasError) r = this.MainReadMaps(initial_maps, ref c, initial_tot);

                        _report_progress__END();

                        // Indica completamento a UI...
                        _report_progress(ReportType.READ_AJUSTABLES_COMPLETED);

                        // The Pull results are discarded, so the steady-state passes begin from
                        // what these calls leave in _base_forms.
                        _base_forms.PullAdjustablesToRead();
                        _base_forms.PullMapVectorsToRead();

                        if (_quit_after_loading_adjustables)
                        {
                            // Takes effect at the top of the next pass, which leaves the loop
                            // through MainClose.
                            quit_b = true;
                        }
                    }
                    else
                    {
                        // Lettura adjustables e maps...
                        if (!r.HasError) r = this.MainReadAdjustables(this._base_forms.PullAdjustablesToRead(), ref c, 0);
                        // A total of 0 turns off progress reporting, and pos is not advanced
                        // because it only moves when tot > 0.
                        if (!r.HasError) r = this.MainReadMaps(this._base_forms.PullMapVectorsToRead(), ref c, 0);

                        // Scrittura fast-triggers...
                        if (!r.HasError)
                        {
                            // Batches writes: the first pass that sees queued writes only starts
                            // the stopwatch, and a pass more than 100 ms later pulls everything
                            // queued by then in one go. Example: a write queued at 0 ms and
                            // another at 40 ms are both written by the first pass after 100 ms.
                            if (w == 0)
                            {
                                int n = this._base_forms.CountAdjustablesToWrite();
                                int nm = this._base_forms.CountMapVectorsToWrite();

                                if (n + nm > 0)
                                {
                                    w = 1;
                                    fast_triggers_sw.Start();
                                }
                            }
                            else if (fast_triggers_sw.Elapsed.TotalMilliseconds > 100)
                            {
                                w = 0;
                                fast_triggers_sw.Stop();
                                fast_triggers_sw.Reset();

                                // Write fast-triggers...
                                AdjustableToWriteCollection fast_adjustables_to_write = this._base_forms.PullAdjustablesToWrite();
                                MapVectorToWriteCollection fast_maps_to_write = this._base_forms.PullMapVectorsToWrite();

                                int n = 0;
                                // A single item gets no bar: tot is set to 0, so neither BEGIN nor
                                // step reports are sent, and no END follows either.
                                int tot = fast_adjustables_to_write.Count() + fast_maps_to_write.Count();

                                if (tot > 1)
                                {
                                    _report_progress__BEGIN(ProgressOpIds.OP_DOWNLOAD);
                                }
                                else
                                {
                                    tot = 0;
                                }

                                // n runs across the adjustables and the maps, so both share one
                                // bar out of tot.
                                if (!r.HasError) r = this.MainWriteAdjustables(fast_adjustables_to_write, ref n, tot);
                                if (!r.HasError) r = this.MainWriteMaps(fast_maps_to_write, ref n, tot);

                                // If more writes were queued while this batch ran, the gate is
                                // rearmed for the next batch. The bar is closed with END either
                                // way, since the next batch may hold a single item and open none.
                                if (tot > 1)
                                {
                                    // Reset has already zeroed the stopwatch, so a rearmed gate
                                    // waits a full 100 ms again.
                                    int na = this._base_forms.CountAdjustablesToWrite();
                                    int nm = this._base_forms.CountMapVectorsToWrite();

                                    if (na + nm > 0)
                                    {
                                        w = 1;
                                        fast_triggers_sw.Start();
                                    }
                                    _report_progress__END();
                                }
                            }
                        }

                        // Scrittura measurements...
                        if (!r.HasError) r = this.MainWriteMeasurements(this._base_forms.PullMeasurementsToWrite());

                        // Lettura measurements e maps...
                        if (!r.HasError) r = this.MainReadMeasurementsAndMaps(this._base_forms.CollectMeasurementsToRead(), this._base_forms.CollectMeasurementMapVectorsToRead());

                        if (!r.HasError)
                        {
                            // Report di PeriodicTick...
                            if ((DateTime.Now - periodic_tick_dt) > _periodic_tick_interval)
                            {
                                periodic_tick_dt = DateTime.Now;
                                _report_progress(ReportType.PERIODIC_TICK);
                            }

                            // Report di TriggersTick...
                            if ((DateTime.Now - readings_dt) > TimeSpan.FromMilliseconds(CommonData.TRIGGERS_TICK_INTERVAL_MS))
                            {
                                readings_dt = DateTime.Now;
                                _report_progress(ReportType.TRIGGERS_TICK);
                            }

                            // Report di MainLoopCompleted...
                            _report_progress(ReportType.MAIN_LOOP_COMPLETE);
                        }
                    }
                }

                // Reached only when the loop exits without an exception; an exception skips both
                // MainClose and the disconnect report.
                this.MainClose();

                _report_progress(ReportType.ECU_DISCONNECTED);
            }
            catch (Exception ex)
            {
                // Keeps only the exception message; the result replaces whatever the last step
                // returned.
                r = new WorkerResult(WorkerResult.ProcType.GeneralException, ex.Message);
            }

            e.Result = r;
        }

        /// <summary>
        /// Receives each Report sent through ReportProgress, one at a time, and turns it into a
        /// public event or a call on _base_forms. Every distinct ReportType value has a case. An
        /// integer outside those values is ignored.
        /// </summary>
        protected void _w_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            Report report = (Report)e.UserState;

            switch (report.CurrentReportType)
            {
                case ReportType.ECU_CONNECTED:
                    // Set before EcuConnected is raised, so its handlers already see Connected as
                    // true.
                    this.Connected = true;

                    if (EcuConnected != null) EcuConnected(this, new EventArgs());

                    // Dereferences _base_forms, so a worker built without base forms must have had
                    // SetBaseForms called by the time this runs.
                    _base_forms.UpdateConnectedStatus(true);
                    break;
                case ReportType.ECU_DISCONNECTED:
                    if (EcuDisconneted != null) EcuDisconneted(this, new EventArgs());

                    _base_forms.UpdateConnectedStatus(false);
                    break;
                case ReportType.ECU_VERSION_READ:
                    {
                        string ecu_version = (string)report.CurrentObject;

                        if (EcuVersionRead != null) EcuVersionRead(this, new EcuVersionReadEventArgs(ecu_version));
                    }
                    break;
                case ReportType.READ_AJUSTABLES_STARTED:
                    if (ReadAdjustablesStarted != null) ReadAdjustablesStarted(this, new EventArgs());
                    break;
                case ReportType.READ_AJUSTABLES_COMPLETED:
                    if (ReadAdjustablesCompleted != null) ReadAdjustablesCompleted(this, new EventArgs());
                    break;
                case ReportType.MEASUREMENT:
                    {
                        MeasurementRead mr = (MeasurementRead)report.CurrentObject;

                        _base_forms.UpdateMeasurementReadValue(mr);
                    }
                    break;
                case ReportType.ADJUSTABLE:
                    {
                        AdjustableRead ar = (AdjustableRead)report.CurrentObject;

                        _base_forms.UpdateAdjustableReadValue(ar, false);
                    }
                    break;
                case ReportType.VECTOR:
                    {
                        MapVectorRead r = (MapVectorRead)report.CurrentObject;

                        string[] m = null;

                        // The array returned through m is not used here.
                        _base_forms.UpdateMapVectorReadValue(r, false, ref m);
                    }
                    break;
                case ReportType.PROGRESS_OP_BEGIN:
                    {
                        ProgressOpIds op_id = (ProgressOpIds)report.CurrentObject;

                        if (ProgressOpBegin != null) ProgressOpBegin(this, new ProgressOpBeginEventArgs(op_id));
                    }
                    break;
                case ReportType.PROGRESS_OP_STEP:
                    {
                        int p = (int)report.CurrentObject;

                        if (ProgressOpStep != null) ProgressOpStep(this, new ProgressOpStepEventArgs(p));
                    }
                    break;
                case ReportType.PROGRESS_OP_END:
                    if (ProgressOpEnd != null) ProgressOpEnd(this, new EventArgs());
                    break;
                case ReportType.PERIODIC_TICK:
                    // The increment is one per handled tick, not a count of milliseconds.
                    _uptime_ms = (_uptime_ms < long.MaxValue) ? _uptime_ms + 1 : 0;
                    if (PeriodicTick != null) PeriodicTick(this, new EventArgs());
                    break;
                case ReportType.TRIGGERS_TICK:
                    if (TriggersTick != null) TriggersTick(this, new EventArgs());
                    break;
                case ReportType.MAIN_LOOP_COMPLETE:
                    if (MainLoopCompleted != null) MainLoopCompleted(this, new EventArgs());
                    break;
            }
        }

        /// <summary>
        /// Runs once per job, after any of the three DoWork handlers returns or throws. Removing a
        /// handler that is not attached does nothing, so all three removals are harmless.
        /// Subscribers of RunCompleted receive the BackgroundWorker arguments: e.Result holds an
        /// UploadResult or a WorkerResult, and reading it throws when e.Error is set.
        /// </summary>
        protected void _w_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Cleared for every job, including upload and download, which never send
            // ECU_CONNECTED.
            this.Connected = false;

            // The job's DoWork handler is detached, so the next run does only its own job.
            _w.DoWork -= _w_Upload_DoWork;
            _w.DoWork -= _w_Download_DoWork;
            _w.DoWork -= _w_Main_DoWork;

            if (RunCompleted != null) RunCompleted(this, e);
        }

        /// <summary>
        /// Lets subclass steps check cancellation between device operations.
        /// </summary>
        protected bool _cancellation_pending()
        {
            return _w.CancellationPending;
        }

        protected void _report_progress(Report r)
        {
            // While reports are suspended, nothing reaches the UI thread. The report is dropped
            // and only counted in _suppressed_report_count, so nothing queued during suspension is replayed later.
            if (this.SuspendReport)
            {
                _suppressed_report_count = _suppressed_report_count + 1;

                // The counter never holds UInt64.MaxValue: reaching it resets the count to 0.
                if (_suppressed_report_count >= UInt64.MaxValue)
                {
                    _suppressed_report_count = 0;
                }
            }
            else
            {
                _sent_report_count = _sent_report_count + 1;

                if (_sent_report_count >= UInt64.MaxValue)
                {
                    _sent_report_count = 0;
                }

                // The percentage argument is always 0; the real progress value travels inside the
                // Report as a PROGRESS_OP_STEP payload.
                _w.ReportProgress(0, r);
            }
        }

        protected void _report_progress(ReportType report_type)
        {
            _report_progress(new Report(report_type, null));
        }

        protected void _report_progress(ReportType report_type, object current_object)
        {
            _report_progress(new Report(report_type, current_object));
        }

        protected void _report_progress__BEGIN(ProgressOpIds op_id)
        {
            _report_progress(ReportType.PROGRESS_OP_BEGIN, op_id);
        }

        /// <summary>
        /// Ends a bar with a final 100% step and then the end report. The 250 ms sleep happens on
        /// the worker thread, so each bar adds that delay to the job.
        /// </summary>
        protected void _report_progress__END()
        {
            _report_progress(ReportType.PROGRESS_OP_STEP, 100);
            System.Threading.Thread.Sleep(250);
            _report_progress(ReportType.PROGRESS_OP_END);
        }

        #endregion

        #region Main Methods with Base Disposition

        /// <summary>
        /// Reads the items in order and returns the first error at once, leaving pos at the failing
        /// item. An empty collection returns a new success result. When tot &gt; 0, a step is
        /// reported only when pos is a multiple of CommonData.STEPS_MODULO_FOR_PROGRESS_BAR, and
        /// pos advances by one per item.
        /// </summary>
        public virtual WorkerResult MainReadAdjustables(AdjustableToReadCollection items, ref int pos, int tot)
        {
            WorkerResult r = new WorkerResult();

            foreach (AdjustableToRead i in items)
            {
                r = MainReadAdjustable(i);

                if (r.HasError)
                    return r;
                if (tot > 0)
                {
                    if (pos % CommonData.STEPS_MODULO_FOR_PROGRESS_BAR == 0)
                    {
                        _report_progress(BaseWorker.ReportType.PROGRESS_OP_STEP, (int)Math.Round(pos / (double)tot * 100));
                    }
                    pos++;
                }
            }

            return r;
        }

        /// <summary>
        /// Each item is written and then read back by its name. An exception from either call is
        /// caught and ignored; r then keeps its earlier value and the loop goes on to the read-back
        /// or the next item. Unlike the reads, a step is reported for every item when tot &gt; 0.
        /// </summary>
        public virtual WorkerResult MainWriteAdjustables(AdjustableToWriteCollection items, ref int pos, int tot)
        {
            WorkerResult r = new WorkerResult();

            foreach (AdjustableToWrite i in items)
            {
                try
                {
                    r = MainWriteAdjustable(i);
                    if (r.HasError)
                        return r;
                }
                catch (Exception) {}

                try
                {
                    r = MainReadAdjustable(new AdjustableToRead(i.Name));
                    if (r.HasError)
                        return r;
                }
                catch (Exception) {}

                if (tot > 0)
                {
                    _report_progress(BaseWorker.ReportType.PROGRESS_OP_STEP, (int)Math.Round(pos / (double)tot * 100));
                    pos++;
                }
            }

            return r;
        }

        /// <summary>
        /// Same as MainReadMaps except for a fixed modulo of 10. Example with tot = 50 and pos
        /// starting at 30: steps at pos 30 and 40 report 60% and 80%.
        /// </summary>
        public virtual WorkerResult MainReadMaps(MapVectorToReadCollection items, ref int pos, int tot)
        {
            WorkerResult r = new WorkerResult();

            foreach (MapVectorToRead i in items)
            {
                r = MainReadMap(i);

                if (r.HasError)
                {
                    return r;
                }
                if (tot > 0)
                {
                    if (pos % 10 == 0)
                    {
                        _report_progress(BaseWorker.ReportType.PROGRESS_OP_STEP, (int)Math.Round(pos / (double)tot * 100));
                    }
                    pos++;
                }
            }

            return r;
        }

        /// <summary>
        /// Writes every item first, then reads back one map per unique name, so repeated writes to
        /// one map cost a single read. Progress advances once for the whole call, not per item.
        /// Example: 2 adjustables and 3 maps give tot = 5, the adjustables report 0% and 20%, and
        /// the maps report one step at 40% before END sends 100.
        /// </summary>
        public virtual WorkerResult MainWriteMaps(MapVectorToWriteCollection items, ref int pos, int tot)
        {
            WorkerResult r = new WorkerResult();

            if (items.Count > 0)
            {
                foreach (MapVectorToWrite i in items)
                {
                    r = MainWriteMap(i);

                    if (r.HasError)
                        return r;
                }

                foreach (MapVectorToWrite i in items.ItemsWithUniqueName())
                {
                    r = MainReadMap(new MapVectorToRead(i));

                    if (r.HasError)
                        return r;
                }

                if (tot > 0)
                {
                    _report_progress(BaseWorker.ReportType.PROGRESS_OP_STEP, (int)Math.Round(pos / (double)tot * 100));
                    pos++;
                }
            }

            return r;
        }

        /// <summary>
        /// Writes without read-back or progress and stops at the first error; an empty collection
        /// returns a success result.
        /// </summary>
        public virtual WorkerResult MainWriteMeasurements(MeasurementToWriteCollection items)
        {
            WorkerResult r = new WorkerResult();

            foreach (MeasurementToWrite i in items)
            {
                r = MainWriteMeasurement(i);

                if (r.HasError)
                    break;
            }

            return r;
        }

        #endregion

        #region Methods to Override

        /// <summary>
        /// The base versions of these steps throw NotImplementedException. In the main job the
        /// exception becomes a GeneralException result, while in the upload and download jobs it
        /// reaches RunWorkerCompleted as e.Error.
        /// </summary>
        public virtual WorkerResult MainInit()
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainConnect()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Reads measurements first and maps only if that succeeded. A total of 0 keeps the map
        /// reads from reporting progress, and the local position is discarded.
        /// </summary>
        public virtual WorkerResult MainReadMeasurementsAndMaps(MeasurementToReadCollection measurements_items, MapVectorToReadCollection maps_items)
        {
            WorkerResult r = this.MainReadMeasurements(measurements_items);

            if (!r.HasError)
            {
                int ex = 0;

                r = this.MainReadMaps(maps_items, ref ex, 0);
            }

            return r;
        }

        public virtual WorkerResult MainReadMeasurements(MeasurementToReadCollection items)
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainWriteAdjustable(AdjustableToWrite item)
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainWriteMap(MapVectorToWrite item)
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainWriteMeasurement(MeasurementToWrite item)
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainReadAdjustable(AdjustableToRead item)
        {
            throw new NotImplementedException();
        }

        public virtual WorkerResult MainReadMap(MapVectorToRead item)
        {
            throw new NotImplementedException();
        }

        public virtual void MainClose()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult UploadInit()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult UploadConnect()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult UploadBlocks(BlockCollection blocks)
        {
            throw new NotImplementedException();
        }

        protected virtual void UploadClose()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult DownloadInit()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult DownloadConnect()
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult DownloadBlocksToRam(DownloadParams p)
        {
            throw new NotImplementedException();
        }

        protected virtual WorkerResult DownloadBlocksToFlash(DownloadParams p)
        {
            throw new NotImplementedException();
        }

        protected virtual void DownloadClose()
        {
            throw new NotImplementedException();
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Disposes only the BackgroundWorker. It does not call Cancel and does not detach any
        /// handler.
        /// </summary>
        public virtual void Dispose()
        {
            this._w.Dispose();
        }

        #endregion
    }
}
