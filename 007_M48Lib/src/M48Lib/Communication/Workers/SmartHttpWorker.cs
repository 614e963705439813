/*
 * Worker for an HTTP link built on an EVSABEX_exchanger that performs no device transfer. Init
 * creates the exchanger with the workspace checksum type and the tracer, and connect always
 * succeeds without contacting anything. Upload and RAM download return error results. Every Main
 * read or write returns success without a report, and close shuts the connection while swallowing
 * any error.
 */
using System;
using CommonLib.Memory;

namespace M48Lib.Communication.Workers
{
    public class SmartHttpWorker : BaseWorker, IWorker
    {
        /// <summary>
        /// Replaced by each init call; close uses it.
        /// </summary>
        private max_Comm.EVSABEX_exchanger comOb = null;

        private max_Comm.IEPR_Tracer m_tracer = new Forms.TraceForm.SimpleTraceForm();

        public override string WorkerType() { return "SmartEmbeddedHttp"; }
        public override string WorkerText() { return "Http connection"; }
        /// <summary>
        /// All three capability flags are false, matching the upload and download methods that only
        /// return errors.
        /// </summary>
        public override bool UploadSupported() { return false; }
        public override bool RomDownloadSupported() { return false; }
        public override bool RamDownloadSupported() { return false; }

        public SmartHttpWorker() { }
        public SmartHttpWorker(MyApp.Workspace workspace, MyApp.BaseForm.BaseFormCollection base_forms) : base(workspace, base_forms) { }
        public SmartHttpWorker(MyApp.Workspace workspace) : base(workspace) { }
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
        /// Replaces the exchanger each time it runs. It does not open the connection and always
        /// reports success.
        /// </summary>
        private WorkerResult log_upload_init()
        {
            //--- Connect
            comOb = new max_Comm.EVSABEX_exchanger(_workspace.ChecksumType, m_tracer);
            return new WorkerResult();
        }
        /// <summary>
        /// No handshake happens here; it always returns a result without error.
        /// </summary>
        private WorkerResult log_upload_connect()
        {
            return new WorkerResult();
        }
        private void log_upload_close()
        {
            // Exceptions are caught and dropped, including the one raised when no init ran and
            // comOb is null, so close never throws.
            try
            {
                comOb.CloseConnection();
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
        /// Returns an error carrying the cancellation message without reading anything.
        /// </summary>
        protected override WorkerResult UploadBlocks(BlockCollection blocks)
        {
            return new WorkerResult(WorkerResult.ProcType.Uploading, "Your operation was cancelled");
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
        /// Returns an error carrying the cancellation message without writing anything.
        /// </summary>
        protected override WorkerResult DownloadBlocksToRam(DownloadParams p)
        {
            return new WorkerResult(WorkerResult.ProcType.Downloading, "Your operation was cancelled");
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

        public override WorkerResult MainReadMeasurements(Data.MeasurementToReadCollection items)
        {

            // Nothing to read: only check the connection
            if (items.Count == 0)
            {
                var reps = 0;
                // The check calls log_upload_connect up to MaxSerialReadErrors times. Because that
                // never fails, the first pass returns success, and only a limit of 0 or less
                // reaches the timeout error.
                while ((reps += 1) <= _workspace.MaxSerialReadErrors)
                {
                    if (!log_upload_connect().HasError)
                    {
                        return new WorkerResult();
                    }
                }

                return new WorkerResult(WorkerResult.ProcType.ReadingMeasurements, "Timed out trying to read measurements.");
            }

            // Non-empty requests succeed without reading or reporting any value.
            return new WorkerResult();
        }

        /// <summary>
        /// This write, and the map and read calls below, are accepted as successful without sending
        /// anything.
        /// </summary>
        public override WorkerResult MainWriteAdjustable(Data.AdjustableToWrite item)
        {
            return new WorkerResult();
        }

        public override WorkerResult MainWriteMap(Data.MapVectorToWrite item)
        {
            return new WorkerResult();
        }

        public override WorkerResult MainWriteMeasurement(Data.MeasurementToWrite item)
        {
            return new WorkerResult();
        }

        public override WorkerResult MainReadAdjustable(Data.AdjustableToRead item)
        {
            return new WorkerResult();
        }

        public override WorkerResult MainReadMap(Data.MapVectorToRead item)
        {
            return new WorkerResult();
        }

        public override void MainClose()
        {
            log_upload_close();
        }

    }
}
