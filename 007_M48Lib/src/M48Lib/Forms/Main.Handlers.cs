using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using M48Lib.Communication.Data;
using M48Lib.Communication.Workers;
using M48Lib.Dump;
using M48Lib.Utils;
using MyApp.BaseForm;
using MyApp.Calibration2;
using MyApp.Utils;
using static CommonLibVB.Dialog;

namespace M48Lib.Forms
{
    /// <summary>
    /// The main window's menu, toolbar, timer and worker handlers, and the worker core they share.
    /// </summary>
    public partial class Main
    {
        private const string RecentFilesValue = "RECENT";
        private const string WindowPlacementValue = "WINDOW";
        private const int MaxRecentFiles = 8;
        private const int MaxConnectRetries = 3;

        #region ================ Pages =================

        /// <summary>Language menu and saved language; the panels are built later, in OnFormLoad.</summary>
        void InitializeHomeView()
        {
            LanguageMenuItem.DropDown = AppContext.ccf.BuildDropDownMenuLang(OnLanguageMenuClicked);
            string lang = RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), StringLookup.Get(21114));
            if (!string.IsNullOrEmpty(lang))
                ApplyLanguage(lang);
        }

        void OnHomeClick(object sender, EventArgs e)
        {
            baseForms.SelectedPageKey = "";
            workspacePanel.Visible = false;
            homePanel.Visible = true;
            homePanel.BringToFront();
            RefreshPageButtons();
            RebuildWindowMenu();
            UpdateTitle();
        }

        void OpenPage(string page_key)
        {
            baseForms.SelectedPageKey = page_key;
            homePanel.Visible = false;
            workspacePanel.Visible = true;
            workspacePanel.BringPageToFront(baseForms, page_key);
            workspaceSync?.SetCurrentPageKey(page_key);
            RebuildWindowMenu();
            UpdateTitle();
        }

        void OpenSuppliedWorkspace()
        {
            if (LoadWorkspace(workspace))
                OnHomeClick(null, null);
        }

        /// <summary>Commits the edit in progress before the window changes state.</summary>
        void PrepareStateChange()
        {
            Validate();
        }

        void SetModified(bool modified)
        {
            IsCalibrating = modified;
            WriteButton.Enabled = modified;
        }

        void ApplyCalibrationItems(CalibrationItemCollection items, bool add_mod_suffix, bool refresh)
        {
            baseForms.RestoreCalibration2Items(items, add_mod_suffix);
            homePanel?.SetButtonsStatus(ActionDocument2, items);
            ActionDocument2?.Apply(baseForms, items, true);
            if (refresh)
                baseForms.RefreshData();
            SetModified(add_mod_suffix);
        }

        void OnCalibrationSaved(string filename)
        {
            CurrentCalibration = Helper.Open(filename, StringLookup.Get(21235));
            Messages.Add(filename);
        }

        void OnRestoreCompleted(object sender, EventArgs e)
        {
            RefreshPageButtons();
        }

        void OnBaseFormCreated(object sender, FormCreatedEventArgs e) { OnFormsChanged(); }
        void OnBaseFormPageKeyChanged(object sender, PageKeyChangedEventArgs e) { OnFormsChanged(); }
        void OnBaseFormNodeAdded(object sender, NodeAddedEventArgs e) { ApplyEditMode(); }
        void OnBaseFormNodeRemoved(object sender, NodeRemovedEventArgs e) { ApplyEditMode(); }
        void OnBaseFormAspectModified(object sender, EventArgs e) { ApplyEditMode(); }
        void OnBaseFormCopied(object sender, FormCopiedEventArgs e) { OnFormsChanged(); }
        void OnBaseFormDeleted(object sender, FormDeletedEventArgs e) { OnFormsChanged(); }

        void OnFormsChanged()
        {
            RebuildWindowMenu();
            ApplyEditMode();
        }

        /// <summary>A value queued for the ECU marks the calibration as modified.</summary>
        void OnAdjustablesToWriteItemAdded(object sender, AdjustableToWriteCollection.ItemAddedEventArgs e)
        {
            SetModified(true);
            ActionDocument2?.Apply(baseForms, new CalibrationItemCollection { new CalibrationItem(e.Item.Name, e.Item.PhysValue, "") }, false);
        }
        void OnMapVectorsToWriteItemAdded(object sender, MapVectorToWriteCollection.ItemAddedEventArgs e) { SetModified(true); }
        void OnMeasurementsToWriteItemAdded(object sender, MeasurementToWriteCollection.ItemAddedEventArgs e) { SetModified(true); }

        /// <summary>A value read from the ECU updates the buttons whose rules depend on it.</summary>
        void OnAdjustableUpdated(object sender, AdjustableRead e)
        {
            CalibrationItemCollection items = baseForms.CollectCalibration2Items("");
            homePanel?.SetButtonsStatus(ActionDocument2, items);
            ActionDocument2?.Apply(baseForms, items, true);
        }

        void OnMeasurementUpdated(object sender, MeasurementRead e)
        {
            baseForms.RefreshData();
            ActionDocument2?.Apply(baseForms, new CalibrationItemCollection { new CalibrationItem(e.Section.P_Name, e.Section.Bytes_to_PHYS(e.Values, 0), "") }, true);
        }

        /// <summary>A calibration button loads its file, named relative to the workspace (and its rules file).</summary>
        void OnLoadCalibrationRequested(object sender, BaseForm.LoadCalibrationRequestedEventArgs e)
        {
            string file_name = Path.Combine(Path.GetDirectoryName(WorkspaceFileName), e.FileName);
            Document doc = Helper.Open(file_name, StringLookup.Get(21235));
            if (doc == null)
            {
                AppContext.ShowError(file_name);
                return;
            }
            ApplyCalibrationItems(doc.CalibrationItems, true, true);
        }

        #endregion ============ Pages ==================

        #region ================ Workspace menu =================

        void OnNewMenuItemClick(object sender, EventArgs e)
        {
            if (!ConfirmExit()) return;
            OpenFileDialog d = new OpenFileDialog { Filter = "A2L (*.a2l)|*.a2l|Zip (*.zip)|*.zip" };
            if (d.ShowDialog() != DialogResult.OK) return;
            CloseWorkspace();
            LoadAsap2File(d.FileName, Path.GetExtension(d.FileName).ToLower() == ".zip" ? DialogExt.TipoFile.Asap2_zip_file : DialogExt.TipoFile.Asap2_a2l_file);
        }

        void OnOpenMenuItemClick(object sender, EventArgs e)
        {
            if (!ConfirmExit()) return;
            if (OpenWorkspace(""))
            {
                AddRecentFile(WorkspaceFileName);
                OnHomeClick(sender, e);
            }
        }

        void OnUndoMenuItemClick(object sender, EventArgs e) { OnOpenMenuItemClick(sender, e); }
        void OnOpenWorkspaceButtonClick(object sender, EventArgs e) { OnOpenMenuItemClick(sender, e); }

        void OnSaveMenuItemClick(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(WorkspaceFileName))
                OnSaveAsMenuItemClick(sender, e);
            else
                SaveWorkspace(WorkspaceFileName);
        }

        void OnSaveAsMenuItemClick(object sender, EventArgs e)
        {
            SaveFileDialog d = new SaveFileDialog { Filter = "Workspace (*" + StringLookup.Get(17973) + ")|*" + StringLookup.Get(17973), FileName = WorkspaceFileName };
            if (d.ShowDialog() != DialogResult.OK) return;
            SaveWorkspace(d.FileName);
            AddRecentFile(WorkspaceFileName);
        }

        void OnCloseMenuItemClick(object sender, EventArgs e)
        {
            if (!ConfirmExit()) return;
            CloseWorkspace();
        }

        void CloseWorkspace()
        {
            if (worker != null && worker.IsBusy())
                worker.Cancel();
            baseForms.RemoveAll();
            if (sectionsForm != null)
            {
                sectionsForm.Close();
                sectionsForm.Dispose();
                sectionsForm = null;
            }
            AppContext.GlobalState = null;
            workspace = new MyApp.Workspace(true);
            WorkspaceFileName = "";
            RebuildUploadMenus();
            OnHomeClick(null, null);
            RefreshEditState();
        }

        void LoadRecentFiles()
        {
            PendingFiles = RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), RecentFilesValue)
                .Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            RecentMenuItem.DropDownItems.Clear();
            foreach (string file in PendingFiles)
                RecentMenuItem.DropDownItems.Add(file, null, OnRecentFileClick);
        }

        void AddRecentFile(string file)
        {
            PendingFiles.Remove(file);
            PendingFiles.Insert(0, file);
            RegistryStore.WriteRegistryValue(AppContext.Environment2.fo(), RecentFilesValue, string.Join("|", PendingFiles.Take(MaxRecentFiles)));
            LoadRecentFiles();
        }

        /// <summary>The recent menu itself opens the last workspace; its items open theirs.</summary>
        void OnRecentMenuItemClick(object sender, EventArgs e)
        {
            if (PendingFiles.Count > 0 && sender == RecentMenuItem)
                OpenRecentFile(PendingFiles[0]);
        }

        void OnRecentFileClick(object sender, EventArgs e)
        {
            OpenRecentFile(((ToolStripItem)sender).Text);
        }

        void OpenRecentFile(string file)
        {
            if (!ConfirmExit()) return;
            if (!File.Exists(file))
            {
                AppContext.ShowError(StringLookup.Get(30151));
                return;
            }
            if (OpenWorkspace(file))
            {
                AddRecentFile(file);
                OnHomeClick(null, null);
            }
        }

        void OnExitMenuItemClick(object sender, EventArgs e) { Close(); }
        void OnToolbarExitButtonClick(object sender, EventArgs e) { Close(); }

        void RestoreWindowPlacement()
        {
            string[] p = RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), WindowPlacementValue).Split(',');
            int x, y, w, h;
            if (p.Length != 4 || !int.TryParse(p[0], out x) || !int.TryParse(p[1], out y) || !int.TryParse(p[2], out w) || !int.TryParse(p[3], out h))
                return;
            StartPosition = FormStartPosition.Manual;
            Bounds = new Rectangle(x, y, w, h);
        }

        void OnFormResizeBegin(object sender, EventArgs e)
        {
            ContentPanel.SuspendLayout();
        }

        void OnFormResizeEnd(object sender, EventArgs e)
        {
            ContentPanel.ResumeLayout();
            RegistryStore.WriteRegistryValue(AppContext.Environment2.fo(), WindowPlacementValue,
                string.Join(",", Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height));
        }

        void OnFormResize(object sender, EventArgs e)
        {
            workspacePanel?.Invalidate();
        }

        /// <summary>Escape goes back from a page to the home panel.</summary>
        void OnFormKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape && homePanel != null && baseForms.SelectedPageKey != "")
                OnHomeClick(sender, e);
        }

        #endregion ============ Workspace menu ==================

        #region ================ Edit menu =================

        void OnFindMenuItemClick(object sender, EventArgs e)
        {
            if (FindWindow == null)
            {
                FindWindow = new FindForm(baseForms, AppContext.Environment2.Settings.PanelResources, IsAdvancedMode);
                FindWindow.ItemSelected += OnFindItemSelected;
                FindWindow.Owner = this;
            }
            FindWindow.Show();
            FindWindow.BringToFront();
        }

        void OnSaveWorkspaceButtonClick(object sender, EventArgs e) { OnFindMenuItemClick(sender, e); }

        void OnFindItemSelected(object sender, FindForm.ItemSelectedEventArgs e)
        {
            OpenPage(e.PageKey);
        }

        /// <summary>Asks for a page number and opens that page.</summary>
        void OnGoToMenuItemClick(object sender, EventArgs e)
        {
            MyApp.Forms.InputForm input = new MyApp.Forms.InputForm(GoToMenuItem.Text, "1 - " + AppContext.Environment2.Settings.PanelResources, "");
            if (input.ShowDialog() != DialogResult.OK) return;
            int page;
            if (!int.TryParse(input.NewValue.Trim(), out page) || page < PageUtilities.PAGE_START || page > AppContext.Environment2.Settings.PanelResources)
            {
                AppContext.ShowError(input.NewValue);
                return;
            }
            OpenPage(PageUtilities.GetPageKey(page));
        }

        void OnHelpButtonClick(object sender, EventArgs e) { OnGoToMenuItemClick(sender, e); }

        void OnCopyFormsMenuItemClick(object sender, EventArgs e) { CopyMarkedForms(sender, e); }
        void OnCopyMenuItemClick(object sender, EventArgs e) { CopyMarkedForms(sender, e); }
        void OnDeleteFormsMenuItemClick(object sender, EventArgs e) { DeleteMarkedForms(sender, e); }
        void OnDeleteMenuItemClick(object sender, EventArgs e) { DeleteMarkedForms(sender, e); }

        IEnumerable<BaseForm> MarkedForms()
        {
            return baseForms.Where(f => f.Config.Marked && f.Config.PageKeyIsIn(baseForms.SelectedPageKey)).ToList();
        }

        /// <summary>Copies the marked forms of the open page to the clipboard, for the paste items.</summary>
        void CopyMarkedForms(object sender, EventArgs e)
        {
            MyApp.FormConfig.FormConfigCollection configs = new MyApp.FormConfig.FormConfigCollection();
            foreach (BaseForm f in MarkedForms())
                configs.Add(f.Config);
            if (configs.Count == 0) return;
            Clipboard.SetText(MyApp.Utils.Common.Serialize(configs));
        }

        /// <summary>Deletes the marked forms of the open page.</summary>
        void DeleteMarkedForms(object sender, EventArgs e)
        {
            List<BaseForm> marked = MarkedForms().ToList();
            if (marked.Count == 0 || !AppContext.ConfirmAction(StringLookup.Get(27032))) return;
            foreach (BaseForm f in marked)
                baseForms.RemoveForm(f);
            OnFormsChanged();
        }

        /// <summary>Options of the page panels.</summary>
        void OnWorkspacePanelOptionsClick(object sender, EventArgs e)
        {
            HandleWorkspacePanelOptions(workspace.WorkspacePanelOptions);
            ApplyEditMode();
        }

        void OnSelectAllMenuItemClick(object sender, EventArgs e)
        {
            BaseFormCollection.WindowCollection wc = baseForms.GetCurrentWindows();
            foreach (BaseFormCollection.Window w in wc)
                baseForms.MarkForm(w.Id, true);
            RebuildWindowMenu();
        }

        /// <summary>Loads a calibration document into the forms.</summary>
        void OnRedoMenuItemClick(object sender, EventArgs e)
        {
            string file_name = Helper.OpenDialog(AppContext.Environment2.Settings.DialogOptions);
            if (string.IsNullOrEmpty(file_name)) return;
            Document doc = Helper.Open(file_name, StringLookup.Get(21235));
            if (doc == null)
            {
                AppContext.ShowError(file_name);
                return;
            }
            CurrentCalibration = doc;
            ApplyCalibrationItems(doc.CalibrationItems, true, true);
        }

        void OnReplaceMenuItemClick(object sender, EventArgs e)
        {
            Helper.ExportCalibration(baseForms, baseForms.SelectedPageKey);
        }

        #endregion ============ Edit menu ==================

        #region ================ View and tools menus =================

        void OnShowGridMenuItemClick(object sender, EventArgs e)
        {
            DumpHelper.LoadDump(baseForms, StringLookup.Get(21235));
            baseForms.RefreshData();
        }

        void OnShowRulersMenuItemClick(object sender, EventArgs e)
        {
            DumpHelper.MergeDump(baseForms, StringLookup.Get(21235));
        }

        /// <summary>Reads another A2L file into the open workspace.</summary>
        void OnZoomOutMenuItemClick(object sender, EventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog { Filter = "A2L (*.a2l)|*.a2l|Zip (*.zip)|*.zip" };
            if (d.ShowDialog() != DialogResult.OK) return;
            LoadAsap2File(d.FileName, Path.GetExtension(d.FileName).ToLower() == ".zip" ? DialogExt.TipoFile.Asap2_zip_file : DialogExt.TipoFile.Asap2_a2l_file);
        }

        void OnToolsMenuItemClick(object sender, EventArgs e)
        {
            PlotViewerHelper.Open();
        }

        void OnOptionsMenuItemClick(object sender, EventArgs e)
        {
            SettingsForm settings = new SettingsForm(workspace, WorkerHelper.WorkerItems);
            if (settings.ShowDialog(this) != DialogResult.OK) return;
            RebuildUploadMenus();
            ApplyEditMode();
        }

        /// <summary>Shows or hides the protocol trace of the worker.</summary>
        void OnDebugMenuItemClick(object sender, EventArgs e)
        {
            AppContext.Environment2.CurrentSettings.ShowInterfaces = !AppContext.Environment2.CurrentSettings.ShowInterfaces;
            DebugMenuItem.Checked = AppContext.Environment2.CurrentSettings.ShowInterfaces;
            if (DebugMenuItem.Checked)
                worker?.ShowTraceForm();
            else
                worker?.HideTraceForm();
        }

        void OnClearLogMenuItemClick(object sender, EventArgs e)
        {
            Messages.Clear();
        }

        void OnExportLogMenuItemClick(object sender, EventArgs e)
        {
            string file_name = Path.Combine(AppContext.Environment2.ProgInfo.TempPath, "log_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".txt");
            File.WriteAllLines(file_name, Messages);
            Process.Start(file_name);
        }

        void OnCompareButtonClick(object sender, EventArgs e)
        {
            Helper.CompareCalibration(StringLookup.Get(21235));
        }

        void OnHelpMenuItemClick(object sender, EventArgs e) { OnUserGuideClicked(sender, e); }
        void OnToolbarHelpButtonClick(object sender, EventArgs e) { OnUserGuideClicked(sender, e); }

        void OnAboutMenuItemClick(object sender, EventArgs e)
        {
            MessageBox.Show(this, AppContext.Environment2.GetAppTitle() + Environment.NewLine + AppContext.Environment2.ccd, AboutMenuItem.Text);
        }

        void OnToolbarAboutButtonClick(object sender, EventArgs e) { OnAboutMenuItemClick(sender, e); }

        #endregion ============ View and tools menus ==================

        #region ================ Worker =================

        /// <summary>
        /// Makes the worker of the given type for the open workspace and forms. False while a
        /// worker still runs or when no worker has that type.
        /// </summary>
        bool PrepareWorker(string worker_type, bool main_loop)
        {
            if (worker != null && worker.IsBusy())
                return false;
            WorkerItem wi = WorkerHelper.WorkerItems.Find(worker_type);
            if (wi == null)
                return false;
            worker?.Dispose();
            worker = wi.CreateInstance(workspace, baseForms);
            if (worker == null)
                return false;
            if (main_loop)
            {
                worker.EcuConnected += OnEcuConnected;
                worker.EcuVersionRead += OnEcuVersionRead;
                worker.RunCompleted += OnMainCompleted;
            }
            return true;
        }

        void OnConnectClick(object sender, EventArgs e)
        {
            if (!PrepareWorker(workspace.WorkerType, true))
            {
                AppContext.ShowWarning(StringLookup.Get(27637));
                return;
            }
            if (!worker.RunMain())
            {
                AppContext.ShowError(StringLookup.Get(27547));
                return;
            }
            if (AppContext.Environment2.CurrentSettings.ShowInterfaces)
                worker.ShowTraceForm();
            AutoConnectPending = autoConnect == AutoConnect.On && !IsAdvancedMode;
            DisableTransferMenus();
            ReadButton.Enabled = false;
            PollTimer.Start();
            RefreshTimer.Start();
        }

        void OnReadButtonClick(object sender, EventArgs e) { OnConnectClick(sender, e); }

        void OnDisconnectMenuItemClick(object sender, EventArgs e)
        {
            AutoConnectPending = false;
            worker?.Cancel();
        }

        void OnStopButtonClick(object sender, EventArgs e) { OnDisconnectMenuItemClick(sender, e); }

        /// <summary>Queues every value of the forms for the ECU; the main loop writes them.</summary>
        void OnWriteButtonClick(object sender, EventArgs e)
        {
            if (worker == null || !worker.Connected)
            {
                AppContext.ShowWarning(StringLookup.Get(27637));
                return;
            }
            baseForms.SetAdjustablesToBePulledForWrite(baseForms.ConvertValuesToAdjustablesToWrite());
            baseForms.SetMapVectorsToBePulledForWrite(baseForms.ConvertValuesToMapVectorsToWrite());
            SetModified(false);
        }

        void OnEcuConnected(object sender, EventArgs e)
        {
            RetryCount = 0;
            ConnectionLabel.Text = worker.WorkerText();
        }

        void OnEcuVersionRead(object sender, BaseWorker.EcuVersionReadEventArgs e)
        {
            FirmwareVersion = e.EcuVersion;
            DeviceLabel.Text = FirmwareVersion;
        }

        void OnPollTimerTick(object sender, EventArgs e)
        {
            ConnectionLabel.Enabled = worker != null && worker.Connected;
        }

        void OnMainCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            BaseWorker w = (BaseWorker)sender;
            w.EcuConnected -= OnEcuConnected;
            w.EcuVersionRead -= OnEcuVersionRead;
            w.RunCompleted -= OnMainCompleted;
            PollTimer.Stop();
            RefreshTimer.Stop();
            ConnectionLabel.Enabled = false;
            ReadButton.Enabled = true;
            RebuildUploadMenus();
            BaseWorker.WorkerResult r = e.Error != null ? new BaseWorker.WorkerResult(BaseWorker.WorkerResult.ProcType.GeneralException, e.Error.Message) : e.Result as BaseWorker.WorkerResult;
            if (r == null || !r.HasError) return;
            Messages.Add(r.ErrorString());
            // An embedded window that connects by itself tries again a few times.
            if (AutoConnectPending && RetryCount < MaxConnectRetries && !ConnectWorker.IsBusy)
            {
                RetryCount++;
                ConnectWorker.RunWorkerAsync(PollTimer.Interval);
                return;
            }
            AppContext.ShowError(r.ErrorString());
        }

        void OnConnectWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            ConnectWorker.ReportProgress(0, RetryCount);
            System.Threading.Thread.Sleep((int)e.Argument);
        }

        void OnConnectWorkerProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            ShowStatus(ConnectionLabel.Text, (int)e.UserState, MaxConnectRetries, "");
        }

        void OnConnectWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            MessageLabel.Text = "";
            if (AutoConnectPending)
                OnConnectClick(sender, e);
        }

        void TsmiDataUpload_Click(object sender, EventArgs e)
        {
            UploadMap(workspace.MemoryMaps.FindByName(((ToolStripItem)sender).Text));
        }

        void TsmiDataDownload_Click(object sender, EventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog { Filter = "S19 (*.s19)|*.s19|HEX (*.hex)|*.hex" };
            if (d.ShowDialog() != DialogResult.OK) return;
            DownloadFile(d.FileName, workspace.MemoryMaps.FindByName(((ToolStripItem)sender).Text));
        }

        void DetachTransferHandlers(object sender)
        {
            BaseWorker w = (BaseWorker)sender;
            w.RunCompleted -= OnUploadCompleted;
            w.RunCompleted -= OnDownloadCompleted;
            w.ProgressOpBegin -= OnProgressOpBegin;
            w.ProgressOpStep -= OnProgressOpStep;
            w.ProgressOpEnd -= OnProgressOpEnd;
            MainToolStrip.Enabled = true;
        }

        /// <summary>The uploaded memory is saved as an S19 file the user names.</summary>
        void OnUploadCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            DetachTransferHandlers(sender);
            BaseWorker.UploadResult ur = e.Result as BaseWorker.UploadResult;
            if (e.Error != null || ur == null || ur.CurrentWorkerResult.HasError)
            {
                AppContext.ShowError(e.Error != null ? e.Error.Message : ur == null ? StringLookup.Get(27547) : ur.CurrentWorkerResult.ErrorString());
                return;
            }
            SaveFileDialog d = new SaveFileDialog { Filter = "S19 (*.s19)|*.s19" };
            if (d.ShowDialog() != DialogResult.OK) return;
            new CommonLib.BinaryConverterMotorolaS19(ur.Blocks).Save(d.FileName);
        }

        void OnDownloadCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            DetachTransferHandlers(sender);
            BaseWorker.WorkerResult r = e.Result as BaseWorker.WorkerResult;
            if (e.Error != null || r == null || r.HasError)
                AppContext.ShowError(e.Error != null ? e.Error.Message : r == null ? StringLookup.Get(27547) : r.ErrorString());
        }

        void OnProgressOpBegin(object sender, BaseWorker.ProgressOpBeginEventArgs e)
        {
            ProgressWindow = new ProgressForm();
            ProgressWindow.SetTitle(e.OpId.ToString());
            ProgressWindow.Show(this);
        }

        void OnProgressOpStep(object sender, BaseWorker.ProgressOpStepEventArgs e)
        {
            ProgressWindow?.SetPerc(Math.Max(0, Math.Min(100, e.ProgressPerc)));
        }

        void OnProgressOpEnd(object sender, EventArgs e)
        {
            ProgressWindow?.Close();
            ProgressWindow = null;
        }

        #endregion ============ Worker ==================

        #region ================ Remote session =================

        /// <summary>A remote station's workspace is open: no other station can be picked.</summary>
        void DisableSessionPicking()
        {
            RemoteSessionsButton.Enabled = false;
            RemoteConnectMenuItem.Enabled = false;
        }

        void EnableSessionPicking()
        {
            RemoteConnectMenuItem.Enabled = true;
            RemoteSessionsButton.Enabled = workspaceSync.ConnectInfos.Count > 0;
        }

        void ShowSyncStatus(Connects.ReportType type, object status)
        {
            string text = status == null ? "" : status.ToString();
            if (type == Connects.ReportType.AdminLog)
                Messages.Add(text);
            StatusLabel.Text = text;
        }

        void OnChatMessageEntered(object sender, M48Lib.Main.ChatForm.MessageEnteredEventArgs e)
        {
            workspaceSync.SendAdminChat(e.Text);
            ChatWindow.AddMessage(e.Text + Environment.NewLine);
        }

        void OnSyncLogMessage(object sender, WorkspaceSync.LogEventArgs e)
        {
            ChatWindow.AddMessage(e.Text + Environment.NewLine);
        }

        static void OnWorkspaceReady(object sender, EventArgs e)
        {
            Trace.WriteLine("Workspace ready");
        }

        #endregion ============ Remote session ==================
    }
}
