/*
 * Runs the calibration file workflow for the user interface: choosing files, opening and saving
 * Documents in three formats, comparing two calibrations and exporting one as text. The format is
 * chosen only by the ending of the file name. .xml and .mbc are read and written as plain text
 * through Document's file methods, while .mbc2 is the XML form packed into a password-protected
 * zip through ZipHelper. The open and save dialogs share the last calibration file name stored in
 * the registry: they are preset from it and update it only when the user confirms. Failures are
 * shown with AppContext.ShowError and returned as an empty string, null or false.
 */
using CustomLib;
using MyApp;
using MyApp.BaseForm;
using MyApp.Utils;
using System;
using System.Windows.Forms;
using System.IO;
using static CommonLibVB.Dialog;
using System.Diagnostics;

namespace MyApp.Calibration2
{
    public static class Helper
    {
        /// <summary>
        /// Returns an empty string when the user cancels, leaving the stored name unchanged.
        /// </summary>
        public static string OpenDialog(bool show_xml, string title = "Open calibration")
        {
            string filter = "";
            if (show_xml==true)
                filter = "Calibration files (*.xml)|*.xml|";
            filter += "Compressed calibration files (*.mbc2)|*.mbc2|Old compressed calibration files (*.mbc)|*.mbc";
            OpenFileDialog d = new OpenFileDialog();
            d.Filter = filter;
            // FilterIndex counts from 1, so what it selects depends on show_xml. With the xml
            // entry present, index 2 is .mbc2; without it, index 2 is the old .mbc entry.
            d.FilterIndex = 2;
            d.Title = title;
            d.FileName = RegistryStore.ReadRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename);
            if (d.ShowDialog() != DialogResult.OK)
                return "";
            RegistryStore.WriteRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename, d.FileName);
            return d.FileName;
        }

        public static string SaveDialog(bool show_xml, string suggested_name = "")
        {
            string filter = "";
            if (show_xml==true)
                filter ="Calibration files (*.xml)|*.xml|";
            filter += "Compressed calibration files (*.mbc2)|*.mbc2|Old compressed calibration files (*.mbc)|*.mbc";
            SaveFileDialog d = new SaveFileDialog();
            d.Filter = filter;
            d.FilterIndex = 2;
            d.Title = "Save calibration";
            // A non-empty suggested_name replaces the stored last file name.
            if (suggested_name=="")
                d.FileName = RegistryStore.ReadRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename);
            else
                d.FileName = suggested_name;
            if (d.ShowDialog() != DialogResult.OK)
                return "";
            RegistryStore.WriteRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename, d.FileName);
            return d.FileName;
        }

        /// <summary>
        /// .xml, .mbc and .mbc2 are handled, compared case-insensitively; other names return null.
        /// </summary>
        public static Document Open(string file_name, string pwd)
        {
            Document doc;
            // Endings are matched on the lower-cased name. E.g. CAL.MBC2 becomes cal.mbc2, which
            // does not end with .mbc and so reaches the .mbc2 branch.
            if (file_name.ToLower().EndsWith(".mbc") || file_name.ToLower().EndsWith(".xml"))
            {
                // Plain or old format: plain text read directly from disk, so the password is not used.
                doc = Document.Open(file_name);
            }
            else if (file_name.ToLower().EndsWith(".mbc2"))
            {
                // New format: the zip is decrypted with pwd and the bytes are deserialized.
                // Document.Open(Stream) returns null when it fails. A wrong password or a damaged
                // archive throws before that, while the entry is read.
                try
                {
                    doc = Document.Open(CustomLib.ZipHelper.UnzipBinary(file_name, pwd));
                }
                catch (Exception ex)
                {
                    AppContext.ShowError(ex.Message);
                    doc = null;
                }
            }
            else
            {
                AppContext.ShowError("Selected calibration file is not supported.");
                doc = null;
            }
            return doc;
        }

        /// <summary>
        /// p.base_forms must be set. Time is left at its default here, because the save methods
        /// stamp it.
        /// </summary>
        public static Document CreateCalibrationDocument(CalibrationDocumentParams p, string selected_page_key="")
        {
            Document d = new Document(p.base_forms.CollectCalibration2Items(selected_page_key));
            d.WorkspaceFileName = p.workspace_filename;
            d.WorkspaceRevision = p.workspace_revision;
            d.ExpectedFirmwareVersion = p.expected_fw_version;
            d.FirmwareVersionRead = p.fw_version_read;
            return d;
        }

        /// <summary>
        /// Returns false after showing an error when the extension is unsupported or serialization
        /// or writing the file fails.
        /// </summary>
        public static bool SaveCalibrationDocument(string file_name, string pwd, Document c)
        {
            // An .mbc name is saved the same way as .xml, which matches Open, since Open reads
            // both as plain text.
            if(file_name.ToLower().EndsWith(".mbc") || file_name.ToLower().EndsWith(".xml"))
            {
                if(Document.Save(file_name, c)==false)
                {
                    AppContext.ShowError("Error saving calibration.");
                    return false;
                }
            }
            else
            {
                if(file_name.ToLower().EndsWith(".mbc2"))
                {
                    // The document is first serialized into memory. The whole byte array then goes
                    // to ZipHelper with pwd, and the fourth argument comes from StringLookup.
                    MemoryStream ms = new MemoryStream();
                    if (Document.Save(ms, c) == false)
                    {
                        AppContext.ShowError("Error saving calibration.");
                        return false;
                    }
                    try
                    {
                        ZipHelper.ZipBinary(file_name, pwd, ms.ToArray(), StringLookup.Get(16700));
                    }
                    catch (Exception ex)
                    {
                        // Two messages appear here: first the exception text, then the general
                        // save error.
                        AppContext.ShowError(ex.Message);
                        AppContext.ShowError("Error saving calibration.");
                        return false;
                    }
                } 
                else
                {
                    AppContext.ShowError("Error saving calibration: file extension isn't valid");
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds the document from p and the selected page key, then follows the same extension
        /// rules and messages as the overload above.
        /// </summary>
        public static bool SaveCalibrationDocument(string file_name, string pwd, CalibrationDocumentParams p, string selected_page_key="")
        {
            Document c = CreateCalibrationDocument(p, selected_page_key);

            if (file_name.ToLower().EndsWith(".mbc") || file_name.ToLower().EndsWith(".xml"))
            {
                if (Document.Save(file_name, c) == false)
                {
                    AppContext.ShowError("Error saving calibration.");
                    return false;
                }
            }
            else
            {
                if (file_name.ToLower().EndsWith(".mbc2"))
                {
                    MemoryStream ms = new MemoryStream();
                    if (Document.Save(ms, c) == false)
                    {
                        AppContext.ShowError("Error saving calibration.");
                        return false;
                    }
                    try
                    {
                        ZipHelper.ZipBinary(file_name, pwd, ms.ToArray(), StringLookup.Get(16700));
                    }
                    catch (Exception ex)
                    {
                        AppContext.ShowError(ex.Message);
                        AppContext.ShowError("Error saving calibration.");
                        return false;
                    }
                }
                else
                {
                    AppContext.ShowError("Error saving calibration: file extension isn't valid");
                    return false;
                }
            }
            return true;

        }

        /// <summary>
        /// Asks for two files in turn and stops silently after any cancel or failed open; Open has
        /// already shown its own error for a failure. Both files are opened with the same pwd.
        /// </summary>
        public static void CompareCalibration(string pwd)
        {
            string fn1 = OpenDialog(true, "Open calibration to compare");
            if (fn1 == "") return;
            Document c1 = Open(fn1, pwd);
            if (c1 == null) return;

            string fn2 = OpenDialog(true, "Open second calibration to compare");
            if (fn2 == "") return;
            Document c2 = Open(fn2, pwd);
            if (c2 == null) return;

            // Document.ToString calls SortByName on each collection before taking its text.
            string txt1 = c1.ToString().Trim();
            string txt2 = c2.ToString().Trim();

            string fn1_name = Path.GetFileNameWithoutExtension(fn1);
            string fn2_name = Path.GetFileNameWithoutExtension(fn2);
            string data_text = DateTime.Now.ToString("dd-MM-yyyy_HH-mm");
            // The diff goes under the temp path, in a folder named after the current minute. E.g.
            // base.mbc2 against tuned.xml gives base_vs_tuned.diff there, so two comparisons of
            // the same names within the same minute share one path.
            string file_name = AppContext.Environment2.ProgInfo.TempPath + "\\" + data_text + "\\" + fn1_name + "_vs_" + fn2_name + ".diff";


            String result = M48Lib.Utils.Common.CompareText(txt1, txt2);
            M48Lib.Utils.Common.WriteAllText(file_name, result);

            try
            {
                // A failure to start Notepad is ignored, and nothing further is shown.
                Process.Start("notepad.exe", file_name);
            }
            catch (Exception)
            {
            }


        }

        public static void ExportCalibration(BaseFormCollection base_forms)
        {
            ExportCalibration(base_forms, "");
        }

        /// <summary>
        /// The dialog starts in the folder of the last calibration file. It falls back to the
        /// desktop when no name is stored or when reading or parsing that name throws. The exported
        /// text is the document's ToString result, not the XML form, written in code page 1252. A
        /// write failure is shown but not returned to the caller.
        /// </summary>
        public static void ExportCalibration(BaseFormCollection base_forms, string selected_page_key)
        {
            string file_name;
            try
            {
                if (String.IsNullOrEmpty(RegistryStore.ReadRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename)))
                    file_name = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                else
                    file_name = Path.GetDirectoryName(RegistryStore.ReadRegistryValue(AppContext.Environment2.GetRegistryPath(), M48Lib.Properties.Resources.last_calibration_filename));
            } catch(Exception)
            {
                file_name = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }
            // The default name is Calibration_export_ followed by a day-month-year and hour-minute
            // stamp, then .txt.
            file_name = file_name + "\\Calibration_export_" + DateTime.Now.ToString("dd-MM-yyyy_HH-mm") + ".txt";
            DialogExt d = new DialogExt(DialogExt.TipoFile.TXT, "Save calibration", file_name);
            if (d.SaveFile() != System.Windows.Forms.DialogResult.OK)
                return;
            Document doc = new Document(base_forms.CollectCalibration2Items(selected_page_key));
            try
            {
                System.IO.File.WriteAllText(d.GetFileName(), doc.ToString(), System.Text.Encoding.GetEncoding(1252));
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
        }

        /// <summary>
        /// Field values for CreateCalibrationDocument. The strings start empty, so unset values
        /// reach the document as empty rather than null. workspace_revision defaults to 0, and
        /// base_forms defaults to null and must be set before use.
        /// </summary>
        public class CalibrationDocumentParams
        {
            public BaseFormCollection base_forms;
            public string workspace_filename="";
            public ushort workspace_revision;
            public string expected_fw_version = "";
            public string fw_version_read = "";
        }
    }
}
