namespace M48Lib.Forms.Connects
{
    /// <summary>Kind of a status report of a connect window: none, or a line of the admin log.</summary>
    public enum ReportType
    {
        None = 0,
        AdminLog = 1
    }
}
