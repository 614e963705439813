namespace CommonLib
{
    /// <summary>
    /// A module for Visual Basic callers, which read its members as CommonLib.UtcDateTimeFormat.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class DateTimeFormats
    {
        /// <summary>
        /// Sortable UTC time stamp, e.g. 2024-05-01T13:45:00Z.
        /// </summary>
        public const string UtcDateTimeFormat = "yyyy-MM-ddTHH:mm:ssZ";
    }
}
