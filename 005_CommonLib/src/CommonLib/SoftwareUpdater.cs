/*
 * Checks a web server for a newer release of the program, then fetches and launches its setup
 * either interactively or in the background. Server pages are read through OpenURL, which accepts
 * only bodies wrapped in <BODY> tags, and GetLastVersion turns one into a version that the
 * IsNewVersion methods compare with the running one. The interactive path asks the user, saves the
 * setup through a dialog and starts it. DownloadSetupData instead fetches the setup and its
 * checksum text in parallel and raises DownloadComplete once both have ended. The static
 * HasPending and RunPending methods look for verified setups left in version-named folders, run
 * the newest and delete the rest.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using System.IO;
using Microsoft.VisualBasic.Devices;

namespace CommonLib
{
    public class SoftwareUpdater
    {
        #region - CLASSES AND ENUMS -

        public enum SoftwareUpdaterLanguage
        {
            ENG = 0,
            ITA = 1,
        }

        /// <summary>
        /// Each value is used as an index into Messages, so the order here must match the order in
        /// which InitLanguage adds the strings: SU_WAITING is 0 (an empty text) and
        /// SU_UPDATER_ERROR is 8.
        /// </summary>
        private enum StatusBarLabels
        {
            SU_WAITING,
            SU_VERSION_CHECK,
            SU_CONNECTION_ERROR,
            SU_VERSION_ERROR,
            SU_NO_NEW_VERSION,
            SU_NEW_VERSION_FOUND,
            SU_DOWNLOAD_QUESTION,
            SU_SETUP_ERROR,
            SU_UPDATER_ERROR
        }

        public delegate void DownloadProgressEventHandler(object sender, DownloadProgressEventArgs e);
        public delegate void DownloadCompleteEventHandler(object sender, DownloadCompleteEventArgs e);

        // Custom Event Arguments
        public class DownloadProgressEventArgs : EventArgs
        {
            /// <summary>
            /// Carries the share of the setup executable received so far, on a 0 to 100 scale.
            /// </summary>
            public DownloadProgressEventArgs(float perc_complete)
            {
                PercComplete = perc_complete;
            }

            private float _PercComplete;
            public float PercComplete
            {
                get { return _PercComplete; }
                private set { _PercComplete = value; }
            }
        }

        public class DownloadCompleteEventArgs : EventArgs
        {
            /// <summary>
            /// A null setup_data means that verification of the downloaded pair failed; otherwise
            /// it holds both verified files.
            /// </summary>
            public DownloadCompleteEventArgs(SetupData setup_data)
            {
                CurrentSetupData = setup_data;
            }

            private SetupData _CurrentSetupData;
            public SetupData CurrentSetupData
            {
                get { return _CurrentSetupData; }
                private set { _CurrentSetupData = value; }
            }
        }

        #endregion

        #region - EVENTS -

        public event DownloadProgressEventHandler DownloadProgress;
        public event DownloadCompleteEventHandler DownloadComplete;

        #endregion

        #region - VARIABLES AND PROPERTIES -

        /// <summary>
        /// Status texts in the chosen language, filled by InitLanguage and indexed by
        /// StatusBarLabels.
        /// </summary>
        private List<string> Messages;
        private SoftwareUpdaterLanguage Language;
        private string Host = "";
        private string VersionURL = "";
        private string SetupPathURL = "";
        /// <summary>
        /// May be null, in which case UpdateStatusBar does nothing and the updater runs without
        /// visible progress.
        /// </summary>
        private Label StatusLabel;
        /// <summary>
        /// Created fresh by each DownloadSetupData call and filled by the two completion handlers.
        /// It also serves as their lock object.
        /// </summary>
        private SetupData CurrentSetupData = null;
        private string ProgramSelector = "";

        /// <summary>
        /// Holds a setup executable together with the text file that describes it. The text file's
        /// first line is the expected lowercase MD5 of the executable, and its second line is its
        /// size in bytes.
        /// </summary>
        public class SetupData
        {
            public byte[] ExeFile;
            public byte[] TxtFile;

            public SetupData()
            {
            }

            /// <summary>
            /// Loads both files from disk. If either read throws, both arrays stay null, so Verify
            /// returns false for this instance.
            /// </summary>
            public SetupData(string p_exe, string p_txt)
            {
                try
                {
                    ExeFile = File.ReadAllBytes(p_exe);
                    TxtFile = File.ReadAllBytes(p_txt);
                }
                catch (Exception) 
                {
                    ExeFile = null;
                    TxtFile = null;
                }
            }

            /// <summary>
            /// Returns true only when the text file parses and the executable passes both the size
            /// check and the hash check. Any exception, such as null arrays, fewer than two lines
            /// or an unparsable size, ends in false.
            /// </summary>
            public bool Verify()
            {
                string MD5 = "";
                try
                {
                    // txt file
                    string[] txt_lines = Encoding.ASCII.GetString(TxtFile).Split(new Char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
                    MD5 = txt_lines[0];
                    // Strips the word "Bytes" and any thousands separators before parsing, so
                    // "2,048,000 Bytes" or "2.048.000 Bytes" both become 2048000.
                    int size = Convert.ToInt32(txt_lines[1].Replace("Bytes", "").Replace(",", "").Replace(".", "").Trim());

                    // exe file
                    if (ExeFile.Length < 2000 * 1024) return false;
                    // The executable must also be at least 2000 * 1024 = 2,048,000 bytes, checked
                    // on the line above, before the exact size is compared.
                    if (ExeFile.Length != size) return false;
                    // The hash is formatted as lowercase hex without dashes, so the comparison
                    // below is case-sensitive and needs a lowercase value in the text file.
                    string hash_md5 = BitConverter.ToString(System.Security.Cryptography.MD5.Create().ComputeHash(ExeFile)).Replace("-", "").ToLower();
                    if (hash_md5 != MD5) return false;
                    return true;
                }
                catch(Exception) { }
                return false;
            }
        }

        #endregion

        #region - CONSTRUCTORS -

        /// <summary>
        /// host is the base URL that setup file names are appended to. version_url must serve the
        /// version and program_selector lines, and setup_path_url serves the setup file name.
        /// </summary>
        public SoftwareUpdater(string host, string version_url, string setup_path_url, SoftwareUpdaterLanguage lang, Label status_label, string program_selector)
        {
            Host = host;
            VersionURL = version_url;
            SetupPathURL = setup_path_url;
            InitLanguage(lang);
            StatusLabel = status_label;
            ProgramSelector = program_selector;
        }

        #endregion

        #region - METHODS -

        /// <summary>
        /// The order of the Add calls must follow the StatusBarLabels enum, because the texts are
        /// read back by enum index.
        /// </summary>
        private void InitLanguage(SoftwareUpdaterLanguage lang)
        {
            Messages = new List<string>();
            if (lang == SoftwareUpdaterLanguage.ITA)
            {
                Messages.Add("");
                Messages.Add("Verifica nuova versione in corso...");
                Messages.Add("Impossibile connettersi al server di aggiornamento.");
                Messages.Add("Informazioni sulla versione non valide.");
                Messages.Add("Nessuna nuova versione disponibile.");
                Messages.Add("È disponibile una nuova versione:");
                Messages.Add("Vuoi scaricarla ora?");
                Messages.Add("Impossibile avviare il programma di installazione.");
                Messages.Add("Errore dell'aggiornamento software.");
            }
            else
            {
                Messages.Add("");
                Messages.Add("Checking for a new version...");
                Messages.Add("Cannot connect to the update server.");
                Messages.Add("Invalid version information.");
                Messages.Add("No new version available.");
                Messages.Add("A new version is available:");
                Messages.Add("Do you want to download it now?");
                Messages.Add("Cannot start the setup program.");
                Messages.Add("Software updater error.");
            }
        }

        public Version GetLastVersion()
        {
            UpdateStatusBar(StatusBarLabels.SU_VERSION_CHECK);

            // read version in the server
            string text = OpenURL(VersionURL, 30000, Encoding.ASCII);

            // if connection or something went wrong, return 0
            if ((string.IsNullOrEmpty(text))) { UpdateStatusBar(StatusBarLabels.SU_CONNECTION_ERROR); return new System.Version(0, 0, 0, 0); }

            // if data is wrong, return 0
            string[] lines = text.Split(new Char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            if (lines.Length != 2) { UpdateStatusBar(StatusBarLabels.SU_VERSION_ERROR); return new System.Version(0, 0, 0, 0); };
            if (lines[1] != ProgramSelector) { UpdateStatusBar(StatusBarLabels.SU_VERSION_ERROR); return new System.Version(0, 0, 0, 0); };
            System.Version serverVersion;
            try
            {
                serverVersion = new System.Version(lines[0]);
            }
            catch (Exception) { UpdateStatusBar(StatusBarLabels.SU_VERSION_ERROR); return new System.Version(0, 0, 0, 0); };

            // else return parsed version
            return serverVersion;
        }

        private static long VersionAsLong(System.Version v)
        {
            return 0 + (v.Major * (long)Math.Pow(10, 14)) + (v.Minor * (long)Math.Pow(10, 13)) + v.Build;
        }

        private static bool IsNewVersionEx(System.Version ServerVersion, System.Version CurrentVersion, bool CheckAllNumbers)
        {
            if (CheckAllNumbers) return (ServerVersion > CurrentVersion);
            long Serv = VersionAsLong(ServerVersion);
            long Vers = VersionAsLong(CurrentVersion);
            return (Serv > Vers);
        }

        /// <summary>
        /// Returns the path the setup was saved to, or an empty string when the user cancels, the
        /// setup name cannot be read, or the download throws.
        /// </summary>
        private string DownloadSetup(System.Version ServerVersion)
        {
            // dialog where to save
            System.Windows.Forms.SaveFileDialog save_dialog = new System.Windows.Forms.SaveFileDialog();
            save_dialog.FileName = "SetupWebInstaller_v" + ServerVersion.ToString() + ".exe";
            save_dialog.Filter = "Executable files (*.exe)|*.exe";
            save_dialog.FilterIndex = 0;
            if (save_dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
            {
                return ""; // no filename
            }

            // get the name of the file to download
            string SetupName = OpenURL(SetupPathURL, 30000, Encoding.ASCII);
            if (string.IsNullOrEmpty(SetupName)) return ""; // cannot download target from the server

            // try to download
            try
            {
                string URI = Host + "/" + SetupName;
                Microsoft.VisualBasic.Devices.Network network = new Network();
                // The arguments mean no user name or password, the Visual Basic progress UI shown,
                // a 30-second connection timeout and an existing file overwritten.
                network.DownloadFile(URI, save_dialog.FileName, "", "", true, 30000, true);
            }
            catch (Exception) 
            { 
                return ""; // failed to download
            }
            return save_dialog.FileName;
        }

        /// <summary>
        /// Returns true once both asynchronous downloads have started, not once they have finished.
        /// The result arrives later through DownloadComplete, and DownloadProgress reports only the
        /// executable.
        /// </summary>
        public bool DownloadSetupData()
        {
            // get the name of the file to download
            string SetupName = OpenURL(SetupPathURL, 30000, Encoding.ASCII);
            if (string.IsNullOrEmpty(SetupName)) return false; // cannot download target from the server

            // try to download
            try
            {
                string URI_exe = Host + "/" + SetupName;
                // The checksum file is expected next to the setup, with the same name but .txt in
                // place of .exe.
                string URI_txt = Host + "/" + SetupName.Replace(".exe", ".txt");

                // proxy
                CurrentSetupData = new SoftwareUpdater.SetupData();

                string s1 = URI_exe;
                string s2 = URI_txt;

                System.Net.WebClient client_exe = new System.Net.WebClient();
                System.Net.IWebProxy proxy_exe = client_exe.Proxy;
                if (proxy_exe != null)
                {
                    // GetProxy returns the request URI itself when no proxy applies. A different
                    // value means a proxy is in use, so an explicit WebProxy with the logged-on
                    // user's credentials is put in its place.
                    string ProxyString1 = proxy_exe.GetProxy(new System.Uri(URI_exe)).ToString();
                    if (ProxyString1 != URI_exe)
                    {
                        client_exe.UseDefaultCredentials = true;
                        client_exe.Proxy = new System.Net.WebProxy(ProxyString1, false);
                        client_exe.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                    }
                }

                // The text file gets its own client because one WebClient cannot run two downloads
                // at the same time.
                System.Net.WebClient client_txt = new System.Net.WebClient();
                System.Net.IWebProxy proxy_txt = client_txt.Proxy;
                if (proxy_txt != null)
                {
                    string ProxyString2 = proxy_txt.GetProxy(new System.Uri(URI_txt)).ToString();
                    if (ProxyString2 != URI_txt)
                    {
                        client_txt.UseDefaultCredentials = true;
                        client_txt.Proxy = new System.Net.WebProxy(ProxyString2, false);
                        client_txt.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                    }
                }

                // EXE
                client_exe.DownloadProgressChanged += new DownloadProgressChangedEventHandler(client_exe_DownloadProgressChanged);
                client_exe.DownloadDataCompleted += new DownloadDataCompletedEventHandler(client_exe_DownloadDataCompleted);
                client_txt.DownloadDataCompleted += new DownloadDataCompletedEventHandler(client_txt_DownloadDataCompleted);

                client_exe.DownloadDataAsync(new Uri(s1), "SetupExecutable");
                client_txt.DownloadDataAsync(new Uri(s2), "SetupTextFile");

                return true; // download started
            }
            catch (Exception) { }

            return false;
        }

        public static bool IsNewVersion(Version last_version, Version current_version, bool check_all_numbers)
        {
            // Was not able to retreive version
            if (last_version == new System.Version(0, 0, 0, 0)) return false;

            // Check and return
            return IsNewVersionEx(last_version, current_version, check_all_numbers);
        }

        /// <summary>
        /// new System.Version throws on an unparsable string, and that exception reaches the caller
        /// before any network request.
        /// </summary>
        public bool IsNewVersionAvailable(string current_version, bool check_all_numbers)
        {
            return IsNewVersionAvailable(new System.Version(current_version), check_all_numbers);
        }

        public bool IsNewVersionAvailable(System.Version current_version, bool check_all_numbers)
        {
            // Get last version from server
            System.Version last_version = GetLastVersion();

            // Was not able to retreive version
            if (last_version == new System.Version(0, 0, 0, 0)) return false;

            // Check and return
            return IsNewVersionEx(last_version, current_version, check_all_numbers);
        }

        public bool DownloadNewVersionIfAvailable(string current_version, bool check_all_numbers)
        {
            return DownloadNewVersionIfAvailable(new System.Version(current_version), check_all_numbers);
        }

        /// <summary>
        /// Runs the whole interactive flow on the calling thread: version check, Yes/No prompt,
        /// save dialog, blocking download, then start of the setup. It returns true only when the
        /// setup process was started.
        /// </summary>
        public bool DownloadNewVersionIfAvailable(System.Version current_version, bool check_all_numbers)
        {
            // Get last version from server
            System.Version last_version = GetLastVersion();

            // Was not able to retreive version
            if (last_version == new System.Version(0, 0, 0, 0)) return false;

            // Check new version
            if (!IsNewVersionEx(last_version, current_version, check_all_numbers)) { UpdateStatusBar(StatusBarLabels.SU_NO_NEW_VERSION); return false; }

            // New version is available
            UpdateStatusBar(StatusBarLabels.SU_NEW_VERSION_FOUND);

            // Requesting a start
            string strLang = "";
            if (true)
            {
                string[] xx = new string[5];
                xx[0] = Messages[5];
                xx[1] = "\n";
                xx[2] = last_version.ToString();
                xx[3] = "\n\n";
                xx[4] = Messages[6];
                strLang = string.Concat(xx);
            }
            if (MessageBox.Show(strLang, "Software Updater", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) != System.Windows.Forms.DialogResult.Yes) 
            { 
                return false; 
            }

            // Download new version if available
            string setup_path = DownloadSetup(last_version); // full path in the disk where setup has been saved, "" if something went wrong
            if (string.IsNullOrEmpty(setup_path)) return false;
                
            // Execute
            try
            {
                // Launches setup program
                System.Diagnostics.Process.Start("\"" + setup_path + "\"");
                return true;
            }
            catch (Exception) 
            {
                UpdateStatusBar(StatusBarLabels.SU_SETUP_ERROR); 
            }
            return false;
        }

        /// <summary>
        /// Applies the text and then pumps the message loop, so the label repaints even though the
        /// network calls that follow block the UI thread. The short sleep keeps each text visible
        /// for a moment.
        /// </summary>
        private void UpdateStatusBar(StatusBarLabels this_label)
        {
            if (StatusLabel == null) return;
            StatusLabel.Text = Messages[(int)this_label];
            Application.DoEvents();
            Thread.Sleep(100);
        }

        /// <summary>
        /// Unlike OpenURL, this returns the trimmed raw body with no &lt;BODY&gt; check, and it
        /// returns an empty string on any failure.
        /// </summary>
        public static string DownloadJson(string url, int timeout)
        {
            try
            {
                HttpWebRequest req = (HttpWebRequest)HttpWebRequest.Create(url);
                req.Timeout = timeout;
                IWebProxy proxy = req.Proxy;
                if (proxy != null)
                {
                    string ProxyString = proxy.GetProxy(req.RequestUri).ToString();
                    if (ProxyString != req.RequestUri.ToString())
                    {
                        req.UseDefaultCredentials = true;
                        req.Proxy = new WebProxy(ProxyString, false);
                        req.Proxy.Credentials = CredentialCache.DefaultCredentials;
                    }
                }
                using (HttpWebResponse resp = (HttpWebResponse)req.GetResponse())
                using (Stream stream = resp.GetResponseStream())
                {
                    StreamReader sr = new StreamReader(stream);
                    return sr.ReadToEnd().Trim();
                }
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// Returns the trimmed body only if it starts with &lt;BODY&gt; and ends with
        /// &lt;/BODY&gt;, with every occurrence of both tags removed. For example,
        /// "&lt;BODY&gt;setup.exe&lt;/BODY&gt;" gives "setup.exe". Any other page, or any
        /// exception, gives an empty string.
        /// </summary>
        public static string OpenURL(string url, int timeout, Encoding enc, string content_type = "text/html")
        {
            try
            {
                HttpWebRequest req = (HttpWebRequest)HttpWebRequest.Create(url);
                req.Timeout = timeout;
                req.ContentType = content_type;
                req.Credentials = CredentialCache.DefaultCredentials;
                req.KeepAlive = false;
                req.Accept = "*/*";
                IWebProxy proxy = req.Proxy;
                if (proxy != null)
                {
                    string ProxyString = proxy.GetProxy(req.RequestUri).ToString();
                    if (ProxyString != req.RequestUri.ToString())
                    {
                        req.UseDefaultCredentials = true;
                        req.Proxy = new WebProxy(ProxyString, false);
                        req.Proxy.Credentials = CredentialCache.DefaultCredentials;
                    }
                }
                // Sends a fixed Last-Modified header with every request.
                req.Headers.Add(HttpRequestHeader.LastModified, "Mon, 05 Jan 2004 00:00:00 GMT");
                string page_content;
                using (HttpWebResponse resp = (HttpWebResponse)req.GetResponse())
                using (Stream stream = resp.GetResponseStream())
                {
                    StreamReader sr = new StreamReader(stream, enc);
                    page_content = sr.ReadToEnd().Trim();
                }
                string start_text = "<BODY>"; string end_text = "</BODY>";
                if (!page_content.StartsWith(start_text)) return "";
                if (!page_content.EndsWith(end_text)) return "";
                page_content = page_content.Replace(start_text, "");
                page_content = page_content.Replace(end_text, "");
                return page_content;
            }
            catch (Exception)
            {
                return "";
            }
        }

        private static void DeleteOldFolders(string BasePath)
        {
            DeleteOldFoldersEx(BasePath, new System.Version(0, 0, 0, 0));
        }

        private static void DeleteOldFoldersEx(string BasePath, System.Version ExcludeVersion)
        {
            DirectoryInfo src = new DirectoryInfo(BasePath);
            if (!src.Exists) return;

            foreach (DirectoryInfo version in src.GetDirectories())
            {
                try
                {
                    if ((new System.Version(version.Name) != ExcludeVersion) || (ExcludeVersion == new System.Version(0, 0, 0, 0)))
                    {
                        System.IO.Directory.Delete(version.FullName, true);
                    }
                }
                catch (Exception) 
                { 
                    // ignore is not cruitial
                }
            }
        }

        public static bool Ask(string box_text)
        {
            return (MessageBox.Show(box_text, "SetupWebUpdater", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == System.Windows.Forms.DialogResult.OK);
        }

        public static void Inform(string box_text)
        {
            MessageBox.Show(box_text, "SetupWebUpdater", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2);
        }

        public static bool HasPending(string setup_base_path, string setup_base_name, System.Version current_version)
        {
            // get path
            DirectoryInfo src = new DirectoryInfo(setup_base_path);
            if (!src.Exists) return false;

            // get setup versions
            List<System.Version> SetupVersions = new List<System.Version>();
            foreach (DirectoryInfo version in src.GetDirectories())
            {
                try
                {
                    System.Version SetupVersion = new System.Version(version.Name);
                    SetupVersions.Add(SetupVersion);
                }
                catch (Exception) { }
            }
            if (SetupVersions.Count == 0) return false;

            // get latest version
            SetupVersions.Sort();
            System.Version ReferenceVersion = SetupVersions[SetupVersions.Count - 1];

            // if latest version higher than current
            if (ReferenceVersion > current_version)
            {
                string ExeFile = setup_base_path + "\\" + ReferenceVersion.ToString() + "\\" + setup_base_name + ".exe";
                string TxtFile = setup_base_path + "\\" + ReferenceVersion.ToString() + "\\" + setup_base_name + ".txt";
                SoftwareUpdater.SetupData SetupData = new SoftwareUpdater.SetupData(ExeFile, TxtFile);
                if (!SetupData.Verify()) return false;

                // a verified setup is pending
                return true;
            }
            return false;
        }

        /// <summary>
        /// Runs the same selection as HasPending, but first deletes every other version folder. If
        /// the newest setup is not newer, fails Verify or cannot be started, all version folders
        /// are deleted. After a successful start, the chosen folder is kept and true is returned.
        /// </summary>
        public static bool RunPending(string setup_base_path, string setup_base_name, System.Version current_version)
        {
            // get path
            DirectoryInfo src = new DirectoryInfo(setup_base_path);
            if (!src.Exists) return false;

            // get setup versions
            List<System.Version> SetupVersions = new List<System.Version>();
            foreach (DirectoryInfo version in src.GetDirectories())
            {
                try
                {
                    System.Version SetupVersion = new System.Version(version.Name);
                    SetupVersions.Add(SetupVersion);
                }
                catch (Exception) { }
            }
            if (SetupVersions.Count == 0) return false;

            // get latest version
            SetupVersions.Sort();
            System.Version ReferenceVersion = SetupVersions[SetupVersions.Count - 1];

            // if latest version higher than current
            if (ReferenceVersion > current_version)
            {
                // delete old versions of updater
                DeleteOldFoldersEx(setup_base_path, ReferenceVersion); // this will delete any other folder except the reference one, which will be used to launch setup

                string ExeFile = setup_base_path + "\\" + ReferenceVersion.ToString() + "\\" + setup_base_name + ".exe";
                string TxtFile = setup_base_path + "\\" + ReferenceVersion.ToString() + "\\" + setup_base_name + ".txt";
                SoftwareUpdater.SetupData SetupData = new SoftwareUpdater.SetupData(ExeFile, TxtFile);
                if (SetupData.Verify()) // maybe was corrupted, otherwise delete all and continue
                {
                    // execute if it exist
                    try
                    {
                        // Launches setup program
                        System.Diagnostics.Process.Start("\"" + ExeFile + "\"");
                        return true;
                    }
                    catch (Exception) { }
                }
            }

            // delete dir
            DeleteOldFolders(setup_base_path);
            return false;
        }

        #endregion

        #region - EVENTS -

        void client_exe_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            // Scales bytes received to a percentage. For example, 512,000 of 2,048,000 bytes gives
            // 25.
            float perc_complete = ((float)e.BytesReceived / (float)e.TotalBytesToReceive) * 100f;
            if (DownloadProgress != null) DownloadProgress(this, new SoftwareUpdater.DownloadProgressEventArgs(perc_complete));
        }

        void client_exe_DownloadDataCompleted(object sender, DownloadDataCompletedEventArgs e)
        {
            // The two downloads end in either order, and the setup is verified once both have
            // ended. A failed download is kept as no bytes, which Verify refuses.
            lock (CurrentSetupData)
            {
                CurrentSetupData.ExeFile = e.Error == null ? e.Result : new byte[0];
                // Returning inside the lock when the text file has not ended yet leaves the
                // verification to that handler. Only whichever download finishes second reaches
                // SetupDataDownloaded.
                if (CurrentSetupData.TxtFile == null) return;
            }
            SetupDataDownloaded();
        }

        void client_txt_DownloadDataCompleted(object sender, DownloadDataCompletedEventArgs e)
        {
            lock (CurrentSetupData)
            {
                CurrentSetupData.TxtFile = e.Error == null ? e.Result : new byte[0];
                // Mirrors the executable handler: only whichever download finishes second goes on
                // to SetupDataDownloaded.
                if (CurrentSetupData.ExeFile == null) return;
            }
            SetupDataDownloaded();
        }

        /// <summary>
        /// Verification runs only when someone has subscribed to DownloadComplete. Subscribers
        /// receive the setup data when Verify passes, and null when it fails.
        /// </summary>
        void SetupDataDownloaded()
        {
            if (DownloadComplete != null) 
            {
                if (CurrentSetupData.Verify()) DownloadComplete(this, new SoftwareUpdater.DownloadCompleteEventArgs(CurrentSetupData)); 
                else DownloadComplete(this, new SoftwareUpdater.DownloadCompleteEventArgs(null));
            }
        }

        #endregion
    }
}
