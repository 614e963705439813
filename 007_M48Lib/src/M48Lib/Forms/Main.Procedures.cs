/*
 * Loads and saves workspaces for the main form, loads and checks the action document that sits
 * beside the workspace file, watches that file for edits, starts upload and download runs on the
 * worker, and builds the form through two constructors. LoadWorkspace is the main path: it closes
 * helper windows, parses the ASAP2 text, restores page configs through baseForms, then loads the
 * action document and empties the pending write queues. Each of the three action-document loaders
 * falls back to an empty document with no calibration callbacks when anything in its try block
 * throws. ProgressValue is shared by LoadCalibrationFile and the watcher handler as a counter of
 * change events. ShowPageInTitle, set by ApplyEditMode and cleared by RefreshEditState, decides
 * whether ConfirmExit asks the user.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using ASAP2Lib;
using M48Lib.Communication.Data;
using M48Lib.Communication.Workers;
using M48Lib.Controls;
using MyApp.BaseForm;
using MyApp.Interfaces;
using Newtonsoft.Json;

namespace M48Lib.Forms
{
    public partial class Main : Form
    {
        #region ================ Procedures =================

        /// <summary>
        /// Returns false only for a null workspace and true otherwise. The field is assigned first
        /// because the later steps read workspace.ASAP2Text and WorkspaceFileName. The busy state
        /// wraps the whole restore and is cleared just before returning.
        /// </summary>
        private bool LoadWorkspace(MyApp.Workspace ws)
        {
            var result = false;

            if (ws != null)
            {
                workspace = ws;
                SetBusyState(true);

                // The sections window is closed, disposed and set to null, while the preview
                // window is only closed and its field is kept.
                if (sectionsForm != null)
                {
                    sectionsForm.Close();
                    sectionsForm.Dispose();
                    sectionsForm = null;
                }

                if (previewForm != null)
                    previewForm.Close();

                CloseFindWindow();

                homePanel.ClearButtonStatus();

                ApplyPanelOptions();
                workspacePanel.StartNew();

                if (worker != null)
                    worker.HideTraceForm();

                ParseAsap2Text(workspace.ASAP2Text, false);
                // Shared properties are not pushed to every form while configs are applied.
                // Context menus are disabled and the release flag is set only when not in advanced
                // mode.
                baseForms.ApplyCommonPropertiesToAll = false;
                // ApplyFormConfigs calls this as (index, count, text), so ShowStatus gets the
                // count before the index. For the second of three configs it receives ("Restoring
                // application: ", 3, 2, newline + text).
                Action<int, int, string> progress
                    = new Action<int, int, string>((m, x, y) => ShowStatus("Restoring application: ", x, m, Environment.NewLine + y));
                ApplyFormConfigs(workspace.Configs, progress);
                baseForms.DisableContextMenu = (IsAdvancedMode == false);
                baseForms.ReleaseVersion = IsAdvancedMode == false;
                Action<int, int, string> restorePageProgress
                    = new Action<int, int, string>((m, x, y) =>
                        ShowStatus("Restoring pages: ", x, m, Environment.NewLine + y));
                // The current ASAP2 state is handed to baseForms before its configs are restored,
                // together with the content panel width.
                baseForms.SetCurrentAsap2(AppContext.GlobalState);
                baseForms.RestoreConfigs(workspace.Configs, restorePageProgress, ContentPanel.Width);

                RebuildWindowMenu();
                RebuildUploadMenus();

                if (IsAdvancedMode)
                {
                    // Advanced mode only. If no ini settings exist for this workspace a new set is
                    // created. Otherwise saved tree expansion and size are applied to the sections
                    // window, but only when one exists at this point.
                    IniSettings = WorkspaceSettings.Ini.Open(WorkspaceFileName, StringLookup.Get(21235));
                    if (IniSettings == null)
                        IniSettings = new WorkspaceSettings.Ini(WorkspaceFileName, StringLookup.Get(21235));
                    else if (sectionsForm != null)
                    {
                        sectionsForm.SetTreeState((List<string>)IniSettings.SectionsFormExpandedNodes);
                        sectionsForm.Size = IniSettings.SectionFormSize;
                    }
                }

                // The action document path is derived from the workspace file name, and this call
                // also points the file watcher at it.
                LoadCalibrationFile(WorkspaceFileName);

                // Both write queues are emptied after the restore and the action load, so the
                // freshly loaded workspace starts with nothing queued.
                baseForms.ClearAdjustablesToWrite();
                baseForms.ClearMapVectorsToWrite();

                RefreshEditState();
                SetBusyState(false);

                result = true;
            }

            return result;
        }

        /// <summary>
        /// Checks every action item against the loaded ASAP2 state and the open pages, and writes a
        /// text report only when something fails. A name first missing from the global state gets
        /// one prefix. A name present there but not in baseForms.ItemDict gets the other. HashSets
        /// drop repeated entries, so a name failing in several items is listed once.
        /// </summary>
        private void ValidateActions()
        {
            if (ActionDocument2 == null)
                return;

            var result = false;

            var invalidActionItems = new HashSet<string>();
            var invalidValues = new HashSet<string>();
            var invalidWindows = new HashSet<string>();
            var invalidCalibFiles = new HashSet<string>();

            foreach (var item in ActionDocument2.ActionItems)
            {
                // Items with at least one dependent value are checked as adjustables. Trigger
                // values are looked at only when DepValues is null or empty, and those names are
                // checked as measurements.
                if (item.DepValues != null && item.DepValues.Count >= 1)
                {
                    if (AppContext.GlobalState.Get_AdjustableObject(item.Name) == null)
                    {
                        invalidActionItems.Add(StringLookup.Get(26785) + item.Name);
                        result = true;
                    }
                    else if (!baseForms.ItemDict.ContainsKey(item.Name))
                    {
                        invalidActionItems.Add(StringLookup.Get(26802) + item.Name);
                        result = true;
                    }

                    foreach (var depValue in item.DepValues)
                    {
                        foreach (var depItem in depValue.DepItems)
                        {
                            if (AppContext.GlobalState.Get_AdjustableObject(depItem.Name) == null)
                            {
                                invalidValues.Add(StringLookup.Get(26785) + depItem.Name);
                                result = true;
                            }
                            else if (!baseForms.ItemDict.ContainsKey(depItem.Name))
                            {
                                invalidValues.Add(StringLookup.Get(26802) + depItem.Name);
                                result = true;
                            }
                        }

                        // A window counts as present when any base form has a config title equal
                        // to it. The scan stops at the first match.
                        foreach (var depWindow in depValue.DepWindows)
                        {
                            var has = false;
                            foreach (var form in baseForms)
                            {
                                if (form.Config.Title == depWindow.Title)
                                {
                                    has = true;
                                    break;
                                }
                            }

                            if (!has)
                            {
                                invalidWindows.Add(depWindow.Title);
                                result = true;
                            }
                        }

                        // Calibration files are resolved relative to the action document's folder,
                        // joined to the file name with a lookup string. A null file name skips the
                        // check.
                        var pathTo = Path.GetDirectoryName(ActionDocument2.CurrentFileName);
                        // ReSharper disable once PossibleNullReferenceException
                        if (depValue.DepCalibrationFileName != null
                            && !File.Exists(pathTo + StringLookup.Get(16392) + depValue.DepCalibrationFileName))
                        {
                            invalidCalibFiles.Add(depValue.DepCalibrationFileName);
                            result = true;
                        }
                    }
                }
                else if (item.TriggerValues != null && item.TriggerValues.Count > 0)
                {
                    if (AppContext.GlobalState.Get_MeasurementObject(item.Name) == null)
                    {
                        invalidActionItems.Add(StringLookup.Get(26785) + item.Name);
                        result = true;
                    }
                    else if (!baseForms.ItemDict.ContainsKey(item.Name))
                    {
                        invalidActionItems.Add(StringLookup.Get(26802) + item.Name);
                        result = true;
                    }
                }
            }

            // With nothing invalid, no report is written or opened.
            if (result == false) return;

            var timestamp = DateTime.Now.ToString(StringLookup.Get(16543));

            // All four sections are always written with their headings, even when a set is empty.
            var resultString = new StringBuilder();
            resultString.AppendLine(StringLookup.Get(26695));
            resultString.AppendLine(string.Join(Environment.NewLine, invalidActionItems));
            resultString.AppendLine();
            resultString.AppendLine(StringLookup.Get(26722));
            resultString.AppendLine(string.Join(Environment.NewLine, invalidValues));
            resultString.AppendLine();
            resultString.AppendLine(StringLookup.Get(26636));
            resultString.AppendLine(string.Join(Environment.NewLine, invalidWindows));
            resultString.AppendLine();
            resultString.AppendLine(StringLookup.Get(26664));
            resultString.AppendLine(string.Join(Environment.NewLine, invalidCalibFiles));
            resultString.AppendLine();

            // The report goes to the temp folder, named by the formatted timestamp. Process.Start
            // then opens it with the program associated with its extension.
            var filename = AppContext.Environment2.NewWorkspace.TempPath + StringLookup.Get(16392) + timestamp + StringLookup.Get(26674);
            File.WriteAllText(filename, resultString.ToString());
            Process.Start(filename);
        }

        /// <summary>
        /// The action document path is the workspace name with one lookup substring replaced by
        /// another. A missing file, bad JSON, or content that deserializes to null (the next
        /// assignment then throws) all land in the catch. An exception from ValidateActions does
        /// too, and it replaces the document just loaded with an empty one.
        /// </summary>
        private void LoadCalibrationFile(string fileName)
        {
            var tempFile = fileName.Replace(StringLookup.Get(17973),
                StringLookup.Get(27590));

            try
            {
                var content = File.ReadAllText(tempFile);
                ActionDocument2 = JsonConvert.DeserializeObject<MyApp.Actions.Document>(content);
                ActionDocument2.CurrentFileName = tempFile;
                ActionDocument2.Func_OpenCalibrationItemsFromFile = MyApp.Calibration2.Document.OpenCalibrationItemsFromFile;
                ActionDocument2.Func_OpenCalibrationItemsFromString = MyApp.Calibration2.Document.OpenCalibrationItemsFromString;
                ValidateActions();
            }
            catch (Exception)
            {
                ActionDocument2 = new MyApp.Actions.Document();
                ActionDocument2.CurrentFileName = "";
                ActionDocument2.Func_OpenCalibrationItemsFromFile = null;
                ActionDocument2.Func_OpenCalibrationItemsFromString = null;
            }

            // Events are turned off while the path and filter change, then back on. The watcher
            // then follows exactly this one file.
            WorkspaceWatcher.EnableRaisingEvents = false;
            WorkspaceWatcher.Path = Path.GetDirectoryName(tempFile);
            WorkspaceWatcher.Filter = Path.GetFileName(tempFile);
            WorkspaceWatcher.EnableRaisingEvents = true;

            // Resetting the counter means the next change event only arms the handler instead of
            // reloading.
            ProgressValue = 0;
        }

        /// <summary>
        /// Used by the first constructor for a document passed as a string. The file name is set to
        /// a lookup string and no validation runs. A string that yields no object throws on the
        /// next line and gets the empty fallback.
        /// </summary>
        private void LoadActionDocument(string s)
        {
            try
            {
                ActionDocument2 = JsonConvert.DeserializeObject<MyApp.Actions.Document>(s);
                ActionDocument2.CurrentFileName = StringLookup.Get(27604);
                ActionDocument2.Func_OpenCalibrationItemsFromFile = MyApp.Calibration2.Document.OpenCalibrationItemsFromFile;
                ActionDocument2.Func_OpenCalibrationItemsFromString = MyApp.Calibration2.Document.OpenCalibrationItemsFromString;
            }
            catch (Exception)
            {
                ActionDocument2 = new MyApp.Actions.Document();
                ActionDocument2.CurrentFileName = "";
                ActionDocument2.Func_OpenCalibrationItemsFromFile = null;
                ActionDocument2.Func_OpenCalibrationItemsFromString = null;
            }
        }

        /// <summary>
        /// Reloads on every second change event. The first event after a reset only raises
        /// ProgressValue from 0 to 1. The second resets it to 0, waits a looked-up number of
        /// milliseconds on this thread, then reads the file. Unlike the load at startup, a failure
        /// here is also shown to the user.
        /// </summary>
        private void OnCalibrationFileChanged(object source, FileSystemEventArgs e)
        {
            if (ProgressValue == 0)
            {
                ProgressValue += 1;
                return;
            }

            ProgressValue = 0;
            System.Threading.Thread.Sleep(NumberLookup.Get(137));

            try
            {
                var content = File.ReadAllText(e.FullPath);
                ActionDocument2 = JsonConvert.DeserializeObject<MyApp.Actions.Document>(content);
                ActionDocument2.CurrentFileName = e.FullPath;
                ActionDocument2.Func_OpenCalibrationItemsFromFile = MyApp.Calibration2.Document.OpenCalibrationItemsFromFile;
                ActionDocument2.Func_OpenCalibrationItemsFromString = MyApp.Calibration2.Document.OpenCalibrationItemsFromString;
                ValidateActions();
            }
            catch (Exception ex)
            {
                ActionDocument2 = new MyApp.Actions.Document();
                ActionDocument2.CurrentFileName = "";
                ActionDocument2.Func_OpenCalibrationItemsFromFile = null;
                ActionDocument2.Func_OpenCalibrationItemsFromString = null;

                AppContext.ShowError(ex.Message);
            }
        }

        /// <summary>
        /// Outside advanced mode nothing is saved and only the edit state is refreshed. wsForSave
        /// is the same object as workspace, so the collected configs are stored on the workspace
        /// itself. On a failed save the file name and edit state stay as they were. On success the
        /// new name is kept, the ini settings are saved beside it and the modified flag is cleared.
        /// </summary>
        private void SaveWorkspace(string filename)
        {
            var isAdvanced = IsAdvancedMode;
            if (isAdvanced)
            {
                var wsForSave = workspace;
                var workspaceConfigsToSave = baseForms.CollectConfigs("");
                wsForSave.Configs = workspaceConfigsToSave;
                if (! MyApp.Workspace.Save(filename, workspace, AppContext.Environment2.CurrentSettings.SaveOptions))
                {
                    AppContext.ShowError(StringLookup.Get(27628));
                    return;
                }
                WorkspaceFileName = filename;
                IniSettings.SaveNow(WorkspaceFileName, StringLookup.Get(21235));
            }
            RefreshEditState();
        }

        /// <summary>
        /// Does no restore work itself. For each config it reports 1-based progress, and when the
        /// sections window exists it refreshes the config's node references through its FindNode. A
        /// null collection does nothing.
        /// </summary>
        private void ApplyFormConfigs(MyApp.FormConfig.FormConfigCollection configs, Action<int, int, string> progress)
        {
            if (configs == null)
                return;

            for (var i = 0; i < configs.Count; i++)
            {
                var config = configs[i];
                progress?.Invoke(i + 1, configs.Count, config.ProgressText());
                if (sectionsForm != null)
                    config.RefreshNodes(sectionsForm.FindNode);
            }
        }

        /// <summary>
        /// A worker that cannot be prepared only warns, and a pending cancel returns silently
        /// before any handler is attached. Completion and progress handlers are attached before
        /// RunUpload so the run's events reach this form. The toolbar is disabled only after the
        /// run has actually started.
        /// </summary>
        private void UploadMap(CommonLib.Memory.Map dev)
        {
            var proxy = PrepareWorker(workspace.WorkerType, false);

            if (! proxy)
            {
                AppContext.ShowWarning(StringLookup.Get(27637));
                return;
            }

            if (worker.CancelRun)
                return;

            worker.RunCompleted += OnUploadCompleted;
            worker.ProgressOpBegin += OnProgressOpBegin;
            worker.ProgressOpStep += OnProgressOpStep;
            worker.ProgressOpEnd += OnProgressOpEnd;

            if (! worker.RunUpload(new BaseWorker.UploadParams(dev)))
            {
                AppContext.ShowError(StringLookup.Get(27547));
                return;
            }

            if (AppContext.Environment2.CurrentSettings.ShowInterfaces)
                worker?.ShowTraceForm();

            MainToolStrip.Enabled = false;
        }

        /// <summary>
        /// The file format is found before any worker is prepared. An unknown format stops with an
        /// error and touches nothing else. The whole source file is read as text into the download
        /// parameters' Tag after the handlers are attached.
        /// </summary>
        private void DownloadFile(string source, CommonLib.Memory.Map dev)
        {
            var fileFormat = M48Lib.Utils.Common.GetFileFormat(source);
            if (fileFormat == null)
            {
                AppContext.ShowError(StringLookup.Get(27552));
                return;
            }

            var proxy = PrepareWorker(workspace.WorkerType, false);

            if (! proxy)
            {
                AppContext.ShowWarning(StringLookup.Get(27637));
                return;
            }

            if (worker.CancelRun)
                return;

            worker.RunCompleted += OnDownloadCompleted;
            worker.ProgressOpBegin += OnProgressOpBegin;
            worker.ProgressOpStep += OnProgressOpStep;
            worker.ProgressOpEnd += OnProgressOpEnd;

            var downParams = new BaseWorker.DownloadParams(fileFormat, dev);
            downParams.Tag = File.ReadAllText(source);

            if (! worker.RunDownload(downParams))
            {
                AppContext.ShowError(StringLookup.Get(27547));
                return;
            }

            if (AppContext.Environment2.CurrentSettings.ShowInterfaces)
                worker?.ShowTraceForm();

            MainToolStrip.Enabled = false;
        }

        /// <summary>
        /// Returns true outside advanced mode. In advanced mode the user is asked only while
        /// ShowPageInTitle is set, and their answer is returned.
        /// </summary>
        private bool ConfirmExit()
        {
            if (!IsAdvancedMode)
                return true;

            if (ShowPageInTitle)
                return AppContext.ConfirmAction(StringLookup.Get(27583));

            return true;
        }


        /// <summary>
        /// Mirror of RefreshEditState. It marks the page as modified and, in advanced mode, enables
        /// Stop and Save, updates the title and shows the workspace revision string in
        /// ResetZoomMenuItem.
        /// </summary>
        private void ApplyEditMode()
        {
            ShowPageInTitle = true;

            if (IsAdvancedMode)
            {
                StopButton.Enabled = true;
                SaveMenuItem.Enabled = true;

                UpdateTitle();

                ResetZoomMenuItem.Text = workspace.GetRevString();
            }
        }

        /// <summary>
        /// Clears the modified mark. In advanced mode it disables Stop and Save, so ConfirmExit no
        /// longer prompts until ApplyEditMode runs again.
        /// </summary>
        private void RefreshEditState()
        {
            ShowPageInTitle = false;

            if (IsAdvancedMode)
            {
                StopButton.Enabled = false;
                SaveMenuItem.Enabled = false;

                UpdateTitle();

                ResetZoomMenuItem.Text = workspace.GetRevString();
            }
        }

        /// <summary>
        /// These four properties only forward to storage under other names and add no logic.
        /// </summary>
        private MyApp.Actions.Document ActionDocument2
        {
            get { return ActionDocument; }
            set { ActionDocument = value; }
        }

        private Dictionary<string, string> CalibDocuments
        {
            get { return Translations; }
            set { Translations = value; }
        }

        private MyApp.Calibration2.Document CurrentCalibration
        {
            get { return CalibrationDocument; }
            set { CalibrationDocument = value; }
        }

        private int StartupStateValue
        {
            get { return LastPageIndex; }
            set { LastPageIndex = value; }
        }

        /// <summary>
        /// Attaches fourteen handlers to baseForms. Each constructor calls this once, and a second
        /// call would attach every handler twice. UnsubscribeBaseFormEvents removes the same
        /// fourteen.
        /// </summary>
        private void SubscribeBaseFormEvents()
        {
            baseForms.RestoreCompleted += OnRestoreCompleted;
            baseForms.BaseFormCreated += OnBaseFormCreated;
            baseForms.BaseFormPageKeyChanged += OnBaseFormPageKeyChanged;
            baseForms.BaseFormNodeAdded += OnBaseFormNodeAdded;
            baseForms.BaseFormNodeRemoved += OnBaseFormNodeRemoved;
            baseForms.BaseFormAspectModified += OnBaseFormAspectModified;
            baseForms.BaseFormCopied += OnBaseFormCopied;
            baseForms.BaseFormDeleted += OnBaseFormDeleted;

            baseForms.BaseFormAdjustablesToWriteItemAdded += OnAdjustablesToWriteItemAdded;
            baseForms.BaseFormMapVectorsToWriteItemAdded += OnMapVectorsToWriteItemAdded;
            baseForms.BaseFormMeasurementsToWriteItemAdded += OnMeasurementsToWriteItemAdded;

            baseForms.BaseFormAdjustableUpdated += OnAdjustableUpdated;
            baseForms.BaseFormMeasurementUpdated += OnMeasurementUpdated;

            baseForms.BaseFormLoadCalibrationRequested += OnLoadCalibrationRequested;
        }

        private void UnsubscribeBaseFormEvents()
        {
            baseForms.RestoreCompleted -= OnRestoreCompleted;
            baseForms.BaseFormCreated -= OnBaseFormCreated;
            baseForms.BaseFormPageKeyChanged -= OnBaseFormPageKeyChanged;
            baseForms.BaseFormNodeAdded -= OnBaseFormNodeAdded;
            baseForms.BaseFormNodeRemoved -= OnBaseFormNodeRemoved;
            baseForms.BaseFormAspectModified -= OnBaseFormAspectModified;
            baseForms.BaseFormCopied -= OnBaseFormCopied;
            baseForms.BaseFormDeleted -= OnBaseFormDeleted;

            baseForms.BaseFormAdjustablesToWriteItemAdded -= OnAdjustablesToWriteItemAdded;
            baseForms.BaseFormMapVectorsToWriteItemAdded -= OnMapVectorsToWriteItemAdded;
            baseForms.BaseFormMeasurementsToWriteItemAdded -= OnMeasurementsToWriteItemAdded;

            baseForms.BaseFormAdjustableUpdated -= OnAdjustableUpdated;
            baseForms.BaseFormMeasurementUpdated -= OnMeasurementUpdated;

            baseForms.BaseFormLoadCalibrationRequested -= OnLoadCalibrationRequested;
        }

        /// <summary>
        /// If the required .NET check fails, the form is hidden, warns and closes before anything
        /// else is built. Outside advanced mode every menu and toolbar item is hidden. The form is
        /// shown before the panels are built. It starts minimized only when the command line parsed
        /// without error and asked for it.
        /// </summary>
        private void OnFormLoad(object sender, EventArgs e)
        {
            if (!CommonLib.Utils.IsDotNetInstalled(NumberLookup.Get(6), 0, false))
            {
                Hide();

                AppContext.ShowWarning(StringLookup.Get(16441));

                Close();
                return;
            }

            ResetZoomMenuItem.Text = "";

            if (IsAdvancedMode)
            {
                PopulateDropDownMenu();
                InitializeHomeView();
            }
            else
            {
                FileMenuItem.Visible = false;
                ViewMenuItem.Visible = false;
                // The ForEach helper sets each drop-down item's Visible flag to false.
                ASAP2Lib.SortedDictionaryEx.ForEach(EditMenuItem.DropDownItems.Cast<ToolStripItem>(),
                    c => c.Visible = false);

                ASAP2Lib.SortedDictionaryEx.ForEach(PasteMenuItem.DropDownItems.Cast<ToolStripItem>(),
                    c => c.Visible = false);

                ASAP2Lib.SortedDictionaryEx.ForEach(MainToolStrip.Items.Cast<ToolStripItem>(),
                    c => c.Visible = false);

                MainMenu.Visible = false;
            }

            LoadRecentFiles();
            RestoreWindowPlacement();
            Show();
            if (CommandLine.Error == CommandLineParams.ErrorType.OK && CommandLine.StartMinimized)
            {
                WindowState = FormWindowState.Minimized;
            }
            BuildWorkspacePanels();
            BuildContextMenu();
            SetBusyState(false);
            RebuildWindowMenu();
            worker?.HideTraceForm();
            RebuildUploadMenus();
            RefreshEditState();
            if (IsAdvancedMode)
            {
                // In advanced mode the home view opens when the command line does not open
                // anything.
                if (!ProcessCommandLine())
                    OnHomeClick(null, null);
            }
            else
            {
                // A workspace given to the first constructor is opened directly. Otherwise it is
                // opened from WorkspaceFileName together with the IsDirty flag.
                if (workspaceSupplied)
                {
                    OpenSuppliedWorkspace();
                }
                else
                {
                    OpenWorkspaceFromCx(WorkspaceFileName, IsDirty);
                }

                if (autoConnect == AutoConnect.On)
                {
                    // Calibration items passed in are applied first, and both write queues are
                    // emptied right after, so the connect that follows starts with nothing queued.
                    if (CurrentCalibration != null)
                    {
                        ApplyCalibrationItems(CurrentCalibration.CalibrationItems, false, true);
                        baseForms.ClearAdjustablesToWrite();
                        baseForms.ClearMapVectorsToWrite();
                    }

                    OnConnectClick(null, null);
                }
            }
        }

        #endregion ============ Procedures ==================
            #region ================ Constructors ================

        /// <summary>
        /// True only when the first constructor received a non-null workspace. The second
        /// constructor leaves it false, so OnFormLoad opens by file name instead.
        /// </summary>
        private readonly bool workspaceSupplied;

        /// <summary>
        /// Takes a ready BaseFormCollection plus optional action document text, calibration
        /// documents and current calibration, and wires the form's event handlers to it. The UI
        /// language is read from the registry. The pending write queues are emptied before the form
        /// is shown.
        /// </summary>
        public Main(string workspace_name, BaseFormCollection base_forms, MyApp.Workspace workspace,
            string action_document_string = "", Dictionary<string, string> cal_docs = null,
            MyApp.Calibration2.Document current_calibration = null, AutoConnect auto_connect = AutoConnect.On,
            CalibButtons calib_buttons = CalibButtons.Show)
        {
            InitializeComponent();

            IsAdvancedMode = false;

            Icon = Icon.ExtractAssociatedIcon(AppContext.Environment2.EntryAssemblyLocation);

            // The parameter shares the field's name, so this. is needed to store it.
            this.workspace = workspace;
            workspaceSupplied = workspace != null;
            WorkspaceFileName = workspace_name;
            IsDirty = false;
            autoConnect = auto_connect;
            baseForms = base_forms;
            SubscribeBaseFormEvents();
            LoadActionDocument(action_document_string);
            CalibDocuments = cal_docs;
            CurrentCalibration = current_calibration;

            ApplyLanguage(RegistryStore.ReadRegistryValue(AppContext.Environment2.GetRegistryPath(), StringLookup.Get(21114)));

            baseForms.ClearAdjustablesToWrite();
            baseForms.ClearMapVectorsToWrite();

            // Any value other than Hide only hides the middle separator. Hide instead shows the
            // About and Exit toolbar buttons.
            if (calib_buttons != CalibButtons.Hide)
            {
                MiddleToolbarSeparator.Visible = false;
            }
            else
            {
                ToolbarAboutButton.Visible = true;
                ToolbarExitButton.Visible = true;
            }

            SetModified(false);
        }

        /// <summary>
        /// Starts from a new workspace and a new BaseFormCollection built from the configured forms
        /// folder, the temp path and the translator. is_file becomes IsDirty, which OnFormLoad
        /// later passes to OpenWorkspaceFromCx. The action document and calibration data are not
        /// set here.
        /// </summary>
        public Main(string workspace_name, bool is_file = false)
        {
            InitializeComponent();

            IsAdvancedMode = false;

            Icon = Icon.ExtractAssociatedIcon(AppContext.Environment2.EntryAssemblyLocation);

            workspace = new MyApp.Workspace(true);
            WorkspaceFileName = workspace_name;
            IsDirty = is_file;
            baseForms = new BaseFormCollection(AppContext.Environment2.CurrentSettings.FormsFolder,
                AppContext.Environment2.NewWorkspace.TempPath, AppContext.Translator);
            SubscribeBaseFormEvents();

            MiddleToolbarSeparator.Visible = false;

            SetModified(false);
        }

        #endregion ============ Constructors ==================
    }
}
