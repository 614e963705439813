// Stand-in of the update and registration server that the splash asks about this release (compiled
// into MyApp). The server is not reachable here: every query answers that there is no connection.
internal partial class LicenseSource
{
    internal partial class ReportItem
    {
        internal static ReportItem gg(LicenseSource source)
        {
            return new ReportItem { err = RepErrors.NoConnection, prod_version = source.ccd };
        }
    }
}
