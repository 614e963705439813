using System;

namespace M48Lib.Forms.Connects
{
    /// <summary>
    /// Carrier for a connection report: a kind plus an optional payload object.
    /// </summary>
    public class Report
    {
        public Report(ReportType report_type, Object current_object)
        {
            this.CurrentReportType = report_type;
            this.CurrentObject = current_object;
        }

        /// <summary>
        /// Reports that carry only a kind leave CurrentObject null; readers must allow for that.
        /// </summary>
        public Report(ReportType report_type)
        {
            this.CurrentReportType = report_type;
            this.CurrentObject = null;
        }
        private ReportType _CurrentReportType;
        public ReportType CurrentReportType
        {
            get { return _CurrentReportType; }
            set { _CurrentReportType = value; }
        }
        private Object _CurrentObject;

        public Object CurrentObject
        {
            get { return _CurrentObject; }
            set { _CurrentObject = value; }
        }
    }
}
