/*
 * Static helpers for ASAP2 comparison and byte-level conversions. They unpack zip archives into
 * in-memory maps of entry name to bytes. They diff texts and logger sections into HTML built from
 * DiffPlex inline models. They launch an external compare program, or an HTML report as a
 * fallback. They convert between hex strings, byte arrays and 32-bit epoch seconds.
 * ASAP2_WinMergeCompare first gives both loggers the same section titles, then either writes both
 * texts to temp files for the external program or hands over to Show_ASAP2_HtmlCompare, which
 * writes ASAP2_HtmlCompare's markup to a temp .html file. All HTML builders share the markup
 * constants of M48CommonLib.DefineCs.
 */
using CommonLib;
using DiffPlex;
using DiffPlex.DiffBuilder;
using DiffPlex.DiffBuilder.Model;
using Ionic.Zip;
using SharpCompress.Archives;
using SharpCompress.Archives.Zip;
using SharpCompress.Common;
using SharpCompress.Readers;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace M48Lib.Utils
{
    /// <summary>
    /// Holds no fields, so its methods share no state and can be called in any order.
    /// </summary>
    public static class Common
    {
        /// <summary>
        /// Decompress .zip and return file(s) as byte[]
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        public static SortedDictionary<string, byte[]> ZipDecompress(byte[] b, string pwd = "")
        {
            // Keys are entry names kept in the order of the default string comparer, so callers
            // see entries sorted by name, not in archive order.
            SortedDictionary<string, byte[]> dic = new SortedDictionary<string, byte[]>();

            // Any failure (unreadable archive, wrong password, or a duplicate entry name making
            // Add throw) is caught, and whatever entries were already added are returned, possibly
            // none.
            try
            {
                using (ZipFile zip = ZipFile.Read(new MemoryStream(b)))
                {
                    // An empty or null pwd leaves the archive's password unset, so only
                    // unencrypted entries can be extracted.
                    if(!String.IsNullOrEmpty(pwd))
                    {
                        zip.Password = pwd;
                        zip.Encryption = EncryptionAlgorithm.WinZipAes256;
                    }

                    foreach (ZipEntry z in zip)
                    {
                        // Each entry gets its own stream, so ToArray yields exactly that entry's
                        // bytes.
                        MemoryStream ms = new MemoryStream();
                        z.Extract(ms);

                        dic.Add(z.FileName, ms.ToArray());
                    }
                }
            }
            catch (Exception)
            {
            }

            return dic;
        }

        /// <summary>
        /// Same flow as the byte[] overload, but ZipFile.Read opens the archive from a path on
        /// disk.
        /// </summary>
        public static SortedDictionary<string, byte[]> ZipDecompress(string zip_file, string pwd = "")
        {
            SortedDictionary<string, byte[]> dic = new SortedDictionary<string, byte[]>();

            try
            {
                using (ZipFile zip = ZipFile.Read(zip_file))
                {
                    if (!String.IsNullOrEmpty(pwd))
                    {
                        zip.Password = pwd;
                        zip.Encryption = EncryptionAlgorithm.WinZipAes256;
                    }

                    foreach (ZipEntry z in zip)
                    {
                        MemoryStream ms = new MemoryStream();
                        z.Extract(ms);

                        dic.Add(z.FileName, ms.ToArray());
                    }
                }
            }
            catch (Exception)
            {
            }

            return dic;
        }

        /// <summary>
        /// SharpCompress variant: entries are read forward once through a reader, directories are
        /// left out, and the entry Key becomes the dictionary key.
        /// </summary>
        public static SortedDictionary<string, byte[]> ZipDecompress2(string zip_file, string pwd = "")
        {
            SortedDictionary<string, byte[]> dic = new SortedDictionary<string, byte[]>();

            try
            {
                IReader rd;

                // The password goes into ReaderOptions even when it is empty; the archive and its
                // reader are both disposed when the block ends.
                using (ZipArchive archive = ZipArchive.Open(zip_file, new ReaderOptions { Password = pwd }))
                using (rd = archive.ExtractAllEntries())
                {
                    // MoveToNextEntry advances the single forward reader, so each entry must be
                    // written out before the next call.
                    while (rd.MoveToNextEntry())
                    {
                        if (!rd.Entry.IsDirectory)
                        {
                            MemoryStream ms = new MemoryStream();
                            rd.WriteEntryTo(ms);

                            dic.Add(rd.Entry.Key, ms.ToArray());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return dic;
        }

        /// <summary>
        /// Checks the 32-bit Program Files location first and then the 64-bit one, returning the
        /// first executable that exists. If neither exists it returns an empty string, which
        /// ASAP2_WinMergeCompare treats as "not installed".
        /// </summary>
        public static string GetWinMergePath()
        {
            string path = @"C:\Program Files (x86)\WinMerge\WinMergeU.exe";

            if (!String.IsNullOrEmpty(path) && File.Exists(path))
            {
                return path;
            }

            path = @"C:\Program Files\WinMerge\WinMergeU.exe";

            if (!String.IsNullOrEmpty(path) && File.Exists(path))
            {
                return path;
            }

            return ""; 
        }

        /// <summary>
        /// Writes text with code page 65001, creating the parent folder first, so a path under a
        /// missing temp directory still works.
        /// </summary>
        public static void WriteAllText(string file_path, string file_content)
        {
            try
            {
                FileInfo info;

                info = new System.IO.FileInfo(file_path);
                // Directory.Create does nothing when the folder already exists.
                info.Directory.Create();

                // Any exception is caught and dropped here, so the caller gets no sign whether the
                // file was written.
                File.WriteAllText(info.FullName, file_content, Encoding.GetEncoding(65001));
            }
            catch(Exception ex)
            {
            }
        }

        private static string GetCompareContainerDivBegin()
        {
            return M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_CONTAINER_DIV_BEGIN;
        }

        /// <summary>
        /// Builds a complete HTML fragment of a line-by-line inline diff. It opens with the style
        /// block and container, then writes one div per diff line, and ends with the container
        /// close. Line text is HTML-encoded, so markup characters in either input are shown
        /// literally.
        /// </summary>
        public static string CompareText(string oldText, string newText)
        {
            StringBuilder sb;
            InlineDiffBuilder inlineDiffBuilder;
            DiffPaneModel diff;

            sb = new StringBuilder();

            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE);
            sb.Append(GetCompareContainerDivBegin());

            inlineDiffBuilder = new InlineDiffBuilder(new Differ());
            diff = inlineDiffBuilder.BuildDiffModel(oldText, newText);

            foreach (var line in diff.Lines)
            {
                // Each case writes the div start and prefix for its change type; a type not listed
                // here gets only the shared spacer, text and div end below.
                switch (line.Type)
                {
                    case ChangeType.Inserted:
                        {
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_INSERT_DIV_BEGIN);
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_INSERT_PREFIX);
                        }
                        break;
                    case ChangeType.Deleted:
                        {
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DELETE_DIV_BEGIN);
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DELETE_PREFIX);
                        }
                        break;
                    case ChangeType.Modified:
                        {
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_BEGIN);
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_PREFIX);
                        }
                        break;
                    case ChangeType.Imaginary:
                        {
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_IMAGINARY_DIV_BEGIN);
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_IMAGINARY_PREFIX);
                        }
                        break;
                    case ChangeType.Unchanged:
                        {
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_UNCHANGED_DIV_BEGIN);
                            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_UNCHANGED_PREFIX);
                        }
                        break;
                }

                // These three appends run for every line whatever its type, so each per-type div
                // opened above is closed here.
                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_NBSP);
                sb.Append(System.Net.WebUtility.HtmlEncode(line.Text));
                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DIV_END);
            }

            sb.AppendLine(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_CONTAINER_DIV_END);

            return sb.ToString();
        }

        /// <summary>
        /// Strips double quotes so a title cannot end the quoted /dl or /dr argument early; null
        /// passes through unchanged.
        /// </summary>
        private static string RemoveQuotes(string s)
        {
            return s == null ? s : s.Replace("\"", "");
        }

        /// <summary>
        /// Opens both loggers side by side in WinMerge, or in the HTML report where WinMerge is not
        /// installed. Returns false when the texts are equal,
        /// WinMerge is not installed or the process fails to start, and true only after the process
        /// has started.
        /// </summary>
        public static bool ASAP2_WinMergeCompare(ASAP2Lib.Logger old_log, ASAP2Lib.Logger new_log, string old_title, string new_title)
        {
            string old_log_str;
            string new_log_str;
            string winmerge_path;
            string time_str;
            string old_file;
            string new_file;
            string arguments;

            // Adds to new_log each section title it lacks. Titles are matched by IndexOf on the
            // title, so both loggers get the same set of section titles. Both input loggers are
            // changed by this.
            foreach (ASAP2Lib.Logger.Section o in old_log.Sections)
            {
                if (new_log.Sections.IndexOf(o.Title) != -1)
                {
                    continue;
                }
                new_log.AddSection(o.Title);
            }

            // Second pass the other way, so titles present only in new_log also appear in old_log.
            foreach (ASAP2Lib.Logger.Section n in new_log.Sections)
            {
                if (old_log.Sections.IndexOf(n.Title) == -1)
                {
                    old_log.AddSection(n.Title);
                }
            }

            old_log_str = old_log.ToString();
            new_log_str = new_log.ToString();

            // The texts are compared only after alignment, so loggers that differ only by missing
            // empty sections can still come out equal and return false.
            if (old_log_str == new_log_str)
            {
                return false;
            }

            winmerge_path = GetWinMergePath();

            // Without WinMerge the differences are shown as the DiffPlex HTML report instead.
            if (winmerge_path == "")
            {
                Show_ASAP2_HtmlCompare(old_log, new_log);
                return false;
            }

            // The timestamp gives both temp files a shared prefix, so one run's _old and _new
            // files stay paired.
            time_str = DateTime.Now.ToString("yyyyMMdd_hhmmss");

            old_file = AppContext.Environment2.fd.TempPath + @"\" + time_str + @"_old.txt";
            new_file = AppContext.Environment2.fd.TempPath + @"\" + time_str + @"_new.txt";

            // Every value is wrapped in double quotes so paths and titles with spaces stay single
            // arguments; the two file paths come last, left side first.
            arguments = "/m Full /u /wl /wr /e /wd" + " /dl " + "\"" + RemoveQuotes(old_title) + "\"" + " /dr " + "\"" + RemoveQuotes(new_title) + "\"" + " " + "\"" + old_file + "\"" + " " + "\"" + new_file + "\"";

            // Both files are written before the process starts, so the program finds them on
            // launch; a failed write is not detected here.
            WriteAllText(old_file, old_log_str);
            WriteAllText(new_file, new_log_str);

            try
            {
                Process.Start(winmerge_path, arguments);
            }
            catch (System.Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Renders ASAP2_HtmlCompare to a timestamped .html file in the temp folder and passes that
        /// path to Process.Start to open it as a document. Failures while writing or opening are
        /// caught and ignored.
        /// </summary>
        public static void Show_ASAP2_HtmlCompare(ASAP2Lib.Logger old_log, ASAP2Lib.Logger new_log)
        {
            string s = ASAP2_HtmlCompare(old_log, new_log);

            string time_str = DateTime.Now.ToString("yyyyMMdd_mmss");
            string file = AppContext.Environment2.fd.TempPath + @"\" + time_str + ".html";

            try
            {
                FileInfo info = new System.IO.FileInfo(file);
                info.Directory.Create();

                File.WriteAllText(info.FullName, s, System.Text.Encoding.GetEncoding(65001));

                System.Diagnostics.Process.Start(file);
            }
            catch (System.Exception e)
            {
            }
        }

        /// <summary>
        /// Builds an HTML report that lists only the changed lines of each section. It repeats the
        /// section alignment, so every old section title has a match in new_log. Called from
        /// ASAP2_WinMergeCompare after that alignment, it adds nothing more.
        /// </summary>
        public static string ASAP2_HtmlCompare(ASAP2Lib.Logger old_log, ASAP2Lib.Logger new_log)
        {
            StringBuilder sb;

            foreach (ASAP2Lib.Logger.Section o in old_log.Sections)
            {
                if (new_log.Sections.IndexOf(o.Title) != -1)
                {
                    continue;
                }
                new_log.AddSection(o.Title);
            }

            foreach (ASAP2Lib.Logger.Section n in new_log.Sections)
            {
                if (old_log.Sections.IndexOf(n.Title) == -1)
                {
                    old_log.AddSection(n.Title);
                }
            }

            sb = new StringBuilder();

            sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE);
            sb.Append(GetCompareContainerDivBegin());

            // The header shows the new logger's title, HTML-encoded like all text written here.
            sb.AppendLine("<div class=\"changed\">ASAP2 NEW FILE : " + System.Net.WebUtility.HtmlEncode(new_log.Title) + "</div>");

            // Walks the sections in old_log order; the matching new section is looked up by title,
            // and IndexOf returns the first match.
            for (int i = 0; i < old_log.Sections.Count; i++)
            {
                // After the alignment above this index is never -1 for a title present in old_log,
                // so the indexer below gets a valid position.
                int n = new_log.Sections.IndexOf(old_log.Sections[i].Title);

                ASAP2Lib.Logger.Section o_section = old_log.Sections[i];
                ASAP2Lib.Logger.Section n_section = new_log.Sections[n];

                InlineDiffBuilder inlineDiffBuilder;
                DiffPaneModel diff;

                inlineDiffBuilder = new InlineDiffBuilder(new Differ());
                diff = inlineDiffBuilder.BuildDiffModel(o_section.Text, n_section.Text);

                sb.AppendLine("<div class=\"changed\">SECTION : " + System.Net.WebUtility.HtmlEncode(o_section.Title) + "</div>");

                // Stays true only while every diff line in the section is Unchanged; any other
                // line type clears it.
                bool unchanged_section = true;

                foreach (var line in diff.Lines)
                {
                    bool skip_output = false;

                    switch (line.Type)
                    {
                        case ChangeType.Inserted:
                            {
                                unchanged_section = false;
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_INSERT_DIV_BEGIN);
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_INSERT_PREFIX);
                            }
                            break;
                        case ChangeType.Deleted:
                            {
                                unchanged_section = false;
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DELETE_DIV_BEGIN);
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DELETE_PREFIX);
                            }
                            break;
                        case ChangeType.Modified:
                            {
                                unchanged_section = false;
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_BEGIN);
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_PREFIX);
                            }
                            break;
                        case ChangeType.Imaginary:
                            {
                                unchanged_section = false;
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_IMAGINARY_DIV_BEGIN);
                                sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_IMAGINARY_PREFIX);
                            }
                            break;
                        // Unchanged lines are left out of the report, so a section shows only its
                        // differences.
                        case ChangeType.Unchanged:
                            {
                                skip_output = true;
                            }
                            break;
                    }

                    if (!skip_output)
                    {
                        sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_NBSP);
                        sb.Append(System.Net.WebUtility.HtmlEncode(line.Text));
                        sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DIV_END);
                    }
                }

                // A section with no differing lines gets a single marker div instead of an empty
                // list.
                if (unchanged_section)
                {
                    sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_UNCHANGED_DIV_BEGIN);
                    sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_SECTION_CHANGED_TEXT);
                    sb.Append(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_DIV_END);
                }


            }

            sb.AppendLine(M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_CONTAINER_DIV_END);

            return sb.ToString();
        }

        /// <summary>
        /// Runs two replacements. First, each shortest span from begin to the next end on one line
        /// is removed; each delimiter is escaped with a backslash in the pattern. For example,
        /// begin '[' and end ']' turn "a[b]c[d]e" into "ace". Then, whatever the delimiters, each
        /// innermost parenthesised group is replaced with the spacer constant. Since the first
        /// match is lazy, with '(' and ')' the text "x(a(b)c)y" becomes "xc)y".
        /// </summary>
        public static string RemoveBetween(string s, char begin, char end)
        {
            Regex regex = new Regex(string.Format("\\{0}.*?\\{1}", begin, end));

            Regex regex2 = new Regex(@"\([^()]*\)");

            string t = regex.Replace(s, string.Empty);

            return regex2.Replace(t, M48CommonLib.DefineCs.ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_NBSP);

        }

        /// <summary>
        /// Builds a preview of the window that will be captured.
        /// </summary>
        public static System.Drawing.Bitmap BuildPreview(int w, Panel p)
        {
            // Draws a blue square on the panel's screen surface, then captures the panel into a
            // bitmap and scales it to width w with the panel's aspect ratio kept.
            Graphics g;
            Pen rP;
            int x;
            int y;
            int width;
            int height;

            g = p.CreateGraphics();
            rP = System.Drawing.Pens.Blue;
            x = 11;
            y = 11;
            width = 56;
            height = 56;
            g.DrawRectangle(rP, x, y, width, height);

            Bitmap img = new Bitmap(p.Width, p.Height);
            p.DrawToBitmap(img, p.ClientRectangle);

            // k is width over height, so the height is w / k: a 400x300 panel gives k of about
            // 1.333, and w = 200 gives a 200x150 preview.
            float k = (float)p.Width / (float)p.Height;

            return ImageUtilities.ResizeImage(img, w, (int)(w / k));
        }

        /// <summary>
        /// Get file format
        /// </summary>
        /// <param name="file_name"></param>
        /// <returns></returns>
        public static FileFormat GetFileFormat(string file_name)
        {
            // Matching ignores case through ToUpper, so "a.s19" and "A.HEX" are recognised. Any
            // other extension returns null, and a null file_name throws.
            FileFormat format = null;

            if ((file_name.ToUpper().EndsWith(".S19")))
                format = new FileFormatMotorolaS19(file_name);
            else if ((file_name.ToUpper().EndsWith(".HEX")))
                format = new FileFormatIntelHex(file_name);

            return format;
        }

        /// <summary>
        /// Byte array to String
        /// </summary>
        /// <param name="ba"></param>
        /// <returns></returns>
        public static string ByteArrayToHexString(byte[] ba)
        {
            // BitConverter gives "0A-1F" for bytes 0x0A, 0x1F; removing the dashes leaves
            // uppercase "0A1F".
            return BitConverter.ToString(ba).Replace("-", "");
        }

        /// <summary>
        /// Hex Sting to Byte Array
        /// </summary>
        /// <param name="hex"></param>
        /// <returns></returns>
        public static byte[] HexStringToByteArray(string hex)
        {
            // Reads two characters per byte, so "0A1F" becomes {0x0A, 0x1F}. An odd-length string
            // makes the final Substring throw, and a non-hex pair makes Convert.ToByte throw.
            int NumberChars = hex.Length;
            byte[] bytes = new byte[NumberChars / 2];
            for (int i = 0; i < NumberChars; i += 2)
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);

            return bytes;
        }

        /// <summary>
        /// ByteArray to Epoch Time UTC
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        public static DateTime ByteArrayToEpochTimeUtc(byte[] b)
        {
            // Reads the first four bytes as a signed Int32 in the machine's byte order, so fewer
            // than four bytes throws. On little-endian, {0x3C, 0, 0, 0} is 60 seconds, one minute
            // after the epoch.
            DateTime dateTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            return dateTime.AddSeconds(BitConverter.ToInt32(b, 0));
        }

        /// <summary>
        /// ByteArray to Epoch Time Local
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        public static DateTime ByteArrayToEpochTimeLocal(byte[] b)
        {
            // Same decoding as the UTC version, but the result is marked Local, with no time-zone
            // offset applied to the seconds.
            DateTime dateTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Local);
            return dateTime.AddSeconds(BitConverter.ToInt32(b, 0));
        }

        /// <summary>
        /// Current Epoch Time UTC
        /// </summary>
        /// <returns></returns>
        public static DateTime CurrentEpochTimeUtc()
        {
            // Returns the epoch start itself with Kind Utc, not a time based on the clock.
            return new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
        }

        /// <summary>
        /// Current Epoch Time Local
        /// </summary>
        /// <returns></returns>
        public static DateTime CurrentEpochTimeLocal()
        {
            // Returns the epoch start itself with Kind Local, not a time based on the clock.
            return new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Local);
        }

        /// <summary>
        /// Current Epoch Time Local to Byte Array
        /// </summary>
        /// <returns></returns>
        public static byte[] CurrentEpochTimeLocalToByteArray()
        {
            // Passes the local clock time to EpochTimeLocalToByteArray, which measures it from a
            // Local-kind epoch.
            return EpochTimeLocalToByteArray(DateTime.Now);
        }

        /// <summary>
        /// Epoch Time Local to Byte Array
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static byte[] EpochTimeLocalToByteArray(DateTime date)
        {
            DateTime p1 = date;
            DateTime p2 = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Local);

            // DateTime subtraction compares ticks only and ignores Kind, so the seconds count is
            // the plain distance from the epoch's wall-clock value.
            TimeSpan t = p1 - p2;

            // The cast truncates fractions toward zero: 90.7 seconds gives 90, which on
            // little-endian is {0x5A, 0, 0, 0}, the layout ByteArrayToEpochTimeUtc and
            // ByteArrayToEpochTimeLocal read back.
            return BitConverter.GetBytes((Int32)t.TotalSeconds);
        }
        /// <summary>
        /// Current Epoch Time UTC to Byte Array
        /// </summary>
        /// <returns></returns>
        public static byte[] CurrentEpochTimeUtcToByteArray()
        {
            // Uses UtcNow so the value matches the Utc-kind epoch in EpochTimeUtcToByteArray.
            return EpochTimeUtcToByteArray(DateTime.UtcNow);
        }

        /// <summary>
        /// EPoch Time UTC to Byte Array
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static byte[] EpochTimeUtcToByteArray(DateTime date)
        {
            DateTime p1 = date;
            DateTime p2 = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

            TimeSpan t = p1 - p2;

            // Same truncating Int32 conversion as the local version, so the two produce the same
            // byte layout.
            return BitConverter.GetBytes((Int32)t.TotalSeconds);
        }
    }
}
