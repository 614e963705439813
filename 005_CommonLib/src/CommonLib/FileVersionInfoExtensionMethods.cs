/*
 * Extension methods expose selected FileVersionInfo fields under program-specific names.
 * ProgramTitle and BoxText both return the product name, a space and the file version.
 */
using System.Diagnostics;

namespace CommonLib
{
    public static class FileVersionInfoExtensionMethods
    {
        public static string ProgramTitle(this FileVersionInfo info)
        {
            return info.ProductName + " " + info.FileVersion.ToString();
        }

        public static string BoxText(this FileVersionInfo info)
        {
            return ProgramTitle(info);
        }
        public static string LicenseMode(this FileVersionInfo info)
        {
            return info.LegalTrademarks;
        }

        public static string ProgramSelector(this FileVersionInfo info)
        {
            return info.FileDescription;
        }
    }
}
