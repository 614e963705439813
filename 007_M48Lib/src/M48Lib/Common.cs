/*
 * Starts the application from release archives that sit next to the entry executable. Start runs
 * every archive matching Release_del_*zip with the splash skipped, while StartTest runs only the
 * archive named after the executable's file version, with the splash shown. Both pass each path to
 * starter. starter reads a ReleaseInfo out of the password-protected archive through getRelInfo,
 * stores a LicenseSource built from it in AppContext.Environment2, and then opens the form that
 * the release's product ID selects. The blnSkipSplash field is the only state the entry points
 * share with starter.
 */
using System;
using CustomLib;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Diagnostics;
using M48Lib.Forms;
using M48Lib.Forms.Connects;
using M48Lib.Properties;
using System.Reflection;
using System.IO;
using System.Text;
using Ionic.Zip;
using Newtonsoft.Json;
using System.Collections.Generic;

namespace M48Lib
{
    public class Common
    {

        /// <summary>
        /// Read by starter to choose between two paths: the splash and license-status path, or the
        /// direct path that only sets Validator.Mode to 3. Only Start sets it to true.
        /// </summary>
        private bool blnSkipSplash;

        public Common()
        {
            blnSkipSplash = false;
        }

        public bool StartTest()
        {

            string mainFile = Assembly.GetEntryAssembly().Location;
            string dir = Path.GetDirectoryName(mainFile);
            FileVersionInfo fi = FileVersionInfo.GetVersionInfo(mainFile);
            
            string ris = dir + "\\Release_del_" + fi.FileVersion.ToString() + ".zip";
            MessageBox.Show("Testing " + fi.FileVersion.ToString() + ".zip");
            starter(fi, ris);
            return true;
        }

        public bool Start()
        {

            string mainFile = Assembly.GetEntryAssembly().Location;
            string dir = Path.GetDirectoryName(mainFile);
            FileVersionInfo fi = FileVersionInfo.GetVersionInfo(mainFile);

            blnSkipSplash = true;
            // With no matching file the loop does nothing and true is still returned.
            // Application.Run inside starter blocks, so each archive starts only after the
            // previous one's window loop has ended.
            string[] filePaths = Directory.GetFiles(dir, "Release_del_*zip");
            foreach (String ris in filePaths)
            {
                
                starter(fi, ris);
            }
            return true;
        }


        /// <summary>
        /// Despite its name, pwd is the archive path. Any exception gives null, which starter
        /// reports: a missing password key, a missing entry, a wrong password or JSON that does not
        /// parse.
        /// </summary>
        private ReleaseInfo getRelInfo(string pwd)
        {

            try
            {
                // Passwords are looked up by archive name, so every archive needs a matching key
                // in this resource.
                Dictionary<string, string> pw = JsonConvert.DeserializeObject<Dictionary<string, string>>(Resources.StringResource2);

                // The entry read has the archive's own name without extension; e.g.
                // Release_del_1.2.3.4.zip must hold an entry Release_del_1.2.3.4.
                string filename = Path.GetFileNameWithoutExtension(pwd);
                MemoryStream memoru = new MemoryStream();

                StringBuilder sb;
                using (ZipFile zip = ZipFile.Read(pwd))
                {
                    zip[filename].ExtractWithPassword(memoru, pw[filename]);
                    StreamReader sr = new StreamReader(memoru);
                    // Extraction leaves the stream at its end, so it is rewound before ReadToEnd;
                    // otherwise the text read would be empty.
                    memoru.Position = 0;
                    sb = new StringBuilder(sr.ReadToEnd());
                }
                return JsonConvert.DeserializeObject<ReleaseInfo>(sb.ToString());
            }
            catch (Exception)
            {
                return null;
            }

        }


        /// <summary>
        /// Every path returns false, including the paths where a product form has run.
        /// </summary>
        private bool starter(FileVersionInfo fi, string pwd)
        {
            if (CommonLib.Utils.IsDotNetInstalled(4,5, false) == true)
            {

                ReleaseInfo myReleaseInfo = getRelInfo(pwd);
                if (myReleaseInfo == null)
                {
                    MessageBox.Show("Can not open file " + pwd);
                    return false;
                }


                // Set before the splash and any product form are created, so all of them start
                // after the shared environment holds this release.
                AppContext.Environment2 = new LicenseSource(fi, myReleaseInfo);

                if (blnSkipSplash == false)
                {
                    SplashForm splashForm = new SplashForm(AppContext.Environment2);
                    if (splashForm.ShowDialog() == DialogResult.Abort) { return false; }
                    // Status is read only after EndFromSplashScreen. Any status other than the two
                    // handled cases starts the watchdog and goes on to the product form.
                    AppContext.Environment2.EndFromSplashScreen();

                    switch (AppContext.Environment2.Validator.Status)
                    {
                        case LicenseValidator.LicenseStatus.UserDoesNotDecryptAnyCalibration:
                        {
                            UpdateCheckForm updateForm = new UpdateCheckForm(AppContext.Environment2);
                            updateForm.ShowDialog();
                            return false;
                        }
                        case LicenseValidator.LicenseStatus.StopAfterExit:
                        {
                            MessageBox.Show("Edit ECU Full was successfully updated. It will restart");
                            return false;
                        }
                        default:
                        {
                            AppContext.Environment2.Validator.StartWatchdog();
                            break;
                        }
                    }
                }
                else
                {
                    AppContext.Environment2.Validator.Mode = 3;
                }
                
                // IDs are compared exactly and case-sensitively. Each recognised ID sets the ini
                // text it needs before its form is constructed, except the P0001 pair, which
                // leaves IniFile as it was.
                string str = myReleaseInfo.ProductId;
                
                if (str != null)
                {
                    if ((str == "P0001") || (str == "Test_P0001"))
                    {
                        Application.Run(new Forms.Main());                            
                    }
                    else
                    {
                        if (str == "P0002")
                        {
                            AppContext.Environment2.IniFile = Resources.StringResource3;
                            Application.Run(new ConnectDDF());
                        }
                        else
                        {
                            if (str == "P0011")
                            {
                                AppContext.Environment2.IniFile = Resources.StringResource4;
                                Application.Run(new ConnectFord());                            
                            }
                            else
                            {
                                if ((str == "P0018") || (str == "Test_P0018"))
                                {
                                    AppContext.Environment2.IniFile = Resources.StringResource5;
                                    Application.Run(new ConnectOmegas());
                                } else
	                            {
                                    MessageBox.Show("Wrong Product ID");
	                            }

                            }
                        }
                    }
                    return false;
                }
                else
                {
                    MessageBox.Show("Wrong Product ID");
                    return false;
                }

            } else
            {
                return false;
            }
        }
    }
}
