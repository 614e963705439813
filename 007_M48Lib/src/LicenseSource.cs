using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using M48Lib;
using M48Lib.Utils;
using Newtonsoft.Json;

/// <summary>
/// What the running product knows of itself: its release descriptor, its version and paths, its
/// software code, and the licence validator that decides what it may do. The short names (fo, gf,
/// fd, fe, ccc, ...) are the second naming layer of the same members.
/// </summary>
internal partial class LicenseSource
{
    private readonly FileVersionInfo version;
    private readonly ReleaseInfo release;

    private LicenseValidator validator;
    internal ReportItem fa;
    internal string IniFile;
    internal readonly ProgramInfo ProgInfo;
    internal readonly ProgramSettings CurrentSettings;
    internal readonly ProgramResources Settings = new ProgramResources();

    internal LicenseSource(FileVersionInfo fi, ReleaseInfo info)
    {
        version = fi;
        release = info;
        ProgInfo = new ProgramInfo(Path.Combine(Path.GetTempPath(), fo()));
        CurrentSettings = new ProgramSettings(this);
    }

    /// <summary>The licence is read when it is first asked for, and again after the splash.</summary>
    internal LicenseValidator Validator
    {
        get { return validator ?? (validator = new LicenseValidator(LicensePath, this)); }
    }

    internal string LicensePath
    {
        get { return Path.Combine(Path.GetDirectoryName(EntryAssemblyLocation), StringLookup.bxn(4473)); }
    }

    internal string EntryAssemblyLocation { get { return version.FileName; } }
    internal string ccc { get { return EntryAssemblyLocation; } }

    /// <summary>The client version, compared with the version the report gives.</summary>
    internal string ccd { get { return version.FileVersion; } }

    internal ProgramInfo NewWorkspace { get { return ProgInfo; } }
    internal ProgramInfo fd { get { return ProgInfo; } }
    internal ProgramSettings fe { get { return CurrentSettings; } }

    /// <summary>The program's name: registry section, licence program name, PubNub prefix.</summary>
    internal string GetRegistryPath() { return release.ProductName; }
    internal string fo() { return GetRegistryPath(); }

    /// <summary>The software code of this installation, which a licence must name.</summary>
    internal string gf() { return StringHasher.ComputeHash(Environment.MachineName + Environment.UserName).ToString("X8"); }

    /// <summary>The key text a licence file is encrypted with.</summary>
    internal string fn() { return gf(); }

    /// <summary>The licence policy of the release.</summary>
    internal string fq() { return release.LicenseMode; }

    internal string GetAppTitle() { return release.ProductName + " " + release.Release; }
    internal string fr() { return GetAppTitle(); }

    /// <summary>The product id, the folder of its update page.</summary>
    internal string fk() { return release.ProductId; }

    /// <summary>The registration page.</summary>
    internal string fl() { return release.HomePageUrl; }

    internal void EndFromSplashScreen()
    {
        validator = new LicenseValidator(LicensePath, this);
    }

    /// <summary>Installs a licence file the user picks, if the validator accepts it.</summary>
    internal bool fi()
    {
        OpenFileDialog dialog = new OpenFileDialog();
        if (dialog.ShowDialog() != DialogResult.OK) return false;
        if (!Validator.ValidateFile(dialog.FileName))
        {
            AppContext.ShowError("Invalid licence file");
            return false;
        }
        File.Copy(dialog.FileName, LicensePath, true);
        validator = new LicenseValidator(LicensePath, this);
        return true;
    }

    internal bool fj() { return true; }

    /// <summary>Folders and language tables of the running program.</summary>
    internal class ProgramInfo
    {
        internal readonly string TempPath;

        internal ProgramInfo(string temp_path)
        {
            TempPath = temp_path;
            Directory.CreateDirectory(TempPath);
        }

        /// <summary>Makes the translator from a language JSON file; its flags come from images.</summary>
        internal void BuildLangLegacy(string name, string json, ImageList images, bool keep_selected)
        {
            Translator translator = JsonConvert.DeserializeObject<Translator>(Translator.SanitizeReceivedJson(json));
            translator.SetImages(images);
            if (keep_selected) translator.SelectedLangId = AppContext.ccf.SelectedLangId;
            AppContext.ccf = translator;
        }
    }

    internal class ProgramSettings
    {
        private readonly LicenseSource source;
        internal string FormsFolder;
        internal bool ShowInterfaces;
        /// <summary>Workspaces are saved zipped.</summary>
        internal bool SaveOptions = true;

        internal ProgramSettings(LicenseSource source)
        {
            this.source = source;
            FormsFolder = Path.GetDirectoryName(source.EntryAssemblyLocation);
        }

        /// <summary>Number of workspace pages.</summary>
        internal int cdk { get { return source.Settings.PanelResources; } }
        /// <summary>The licence mode.</summary>
        internal int cdm { get { return source.Validator.Mode; } }
        /// <summary>Editing features are offered only under a licence mode.</summary>
        internal bool cdi { get { return source.Validator.Mode >= 0; } }
    }

    internal class ProgramResources
    {
        /// <summary>Number of workspace pages.</summary>
        internal int PanelResources = MyApp.Utils.PageUtilities.MAX_PAGE_END;
        /// <summary>Whether the file dialogs offer the plain XML formats too.</summary>
        internal bool DialogOptions = true;
        internal ASAP2Lib.SectionsResources SectionsResources = new ASAP2Lib.SectionsResources();
    }

    /// <summary>The update server's report on this release (its query, gg, is in stubs/UpdateServer).</summary>
    internal partial class ReportItem
    {
        internal enum RepErrors { NoError = 0, NoConnection, TimeOut, ServerError }

        internal RepErrors err;
        internal string prod_version;
        internal bool reg;
    }
}
