/*
 * Runs the main window of the program. It builds the title bar text, a home panel of page previews
 * and a workspace panel, and handles the home panel's page context menu (rename, close windows,
 * export calibration). It loads an ASAP2 description from a plain or zipped file and parses it on
 * a BackgroundWorker while the UI thread pumps messages. After a successful parse it replaces the
 * sections window and refreshes the open forms from AppContext.GlobalState, then calls
 * ApplyEditMode. It also rebuilds the upload, download and window-list drop-downs, toggles a busy
 * state that locks the toolbar and menu, and opens workspaces through LoadWorkspace. Most methods
 * share baseForms, workspace and sectionsForm.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

using ASAP2Lib;
using CommonLib;
using static CommonLibVB.Dialog;

using M48Lib.Communication.Workers;
using M48Lib.Controls;
using M48Lib.Main;
using M48Lib.Utils;
using M48Lib.WorkspaceSettings;

using MyApp;
using MyApp.BaseForm;
using MyApp.Forms;
using MyApp.Utils;


namespace M48Lib.Forms
{
    public partial class Main : Form
    {
        private const bool EnableDebugFeatures = false;

        /// <summary>
        /// Gates the page context menu, the offline title suffix, right-clicks on the workspace
        /// panel, the transfer menus, and warnings and errors during ASAP2 loading.
        /// </summary>
        internal bool IsAdvancedMode;
        /// <summary>
        /// Set and cleared only by SetBusyState.
        /// </summary>
        private bool IsBusy;
        private int ProgressValue;

        private ContextMenuStrip PageContextMenu = new ContextMenuStrip();
        private BaseFormCollection baseForms;
        /// <summary>
        /// Supplies page titles, ASAP2 file name, date and text, memory maps, worker type and
        /// revision to the methods below.
        /// </summary>
        internal Workspace workspace;
        private MyApp.Actions.Document ActionDocument;
        private Dictionary<string, string> Translations;
        private MyApp.Calibration2.Document CalibrationDocument;
        private Ini IniSettings = new Ini();
        /// <summary>
        /// Replaced on each successful ASAP2 parse and set to null when a parse fails with an
        /// exception; LoadAsap2File treats non-null as a usable parse.
        /// </summary>
        private ASAP2_SectionsForm sectionsForm;
        private BaseWorker worker;
        /// <summary>
        /// Set by OpenWorkspace, shortened into the title, and passed into calibration exports.
        /// </summary>
        private string WorkspaceFileName;
        private bool IsDirty;
        private CommandLineParams CommandLine = new CommandLineParams();
        private int LastPageIndex;
        private bool ShowPageInTitle;
        private HomePanel homePanel;
        private WorkspacePanel workspacePanel;
        private PreviewForm previewForm;
        private FindForm FindWindow;
        private List<string> RecentFiles = new List<string>();
        private bool AutoConnectPending;
        private AutoConnect autoConnect;
        private bool IsConnected;
        private List<string> PendingFiles = new List<string>();
        private Point LastMouseLocation;
        private List<string> ExpandedNodes;
        private List<string> SelectedNodes;
        private bool IsLoading;
        private ProgressForm ProgressWindow;
        /// <summary>
        /// Passed as the firmware version read into calibration exports; starts empty.
        /// </summary>
        private string FirmwareVersion = "";
        private bool IsCalibrating;
        private List<string> Messages = new List<string>();
        private int RetryCount;
        private float ScaleFactor;
        private WorkspaceSync workspaceSync;
        private M48Lib.Main.ChatForm ChatWindow;
        private IContainer ComponentContainer;
        private ToolTip HintTip;
        private ToolStripButton OpenWorkspaceButton;
        private ToolStripButton SaveWorkspaceButton;
        private BackgroundWorker UploadWorker;
        private ToolStripButton ReadButton;
        private ToolStripButton WriteButton;
        private ToolStripButton CompareButton;
        private ToolStripSeparator TopToolbarSeparator;
        private ToolStripSeparator StatusSeparator;
        private ImageList ToolbarImages;
        private ToolStripLabel StatusLabel;
        private ToolStripLabel ConnectionLabel;
        private ToolStripDropDownButton ConnectMenuButton;
        private ToolStripDropDownButton DownloadMenuButton;
        private ToolStripDropDownButton UploadMenuButton;
        private Timer RefreshTimer;
        private ToolStripLabel DeviceLabel;
        private ToolStripButton StopButton;
        private Panel ContentPanel;
        private ToolStripDropDownButton WindowListButton;
        private Label MessageLabel;
        private BackgroundWorker ConnectWorker;
        private ImageList MenuImages;
        private Timer PollTimer;
        private ToolStripEx MainToolStrip;
        private ToolStripButton HelpButton;
        private ToolStripSeparator ToolbarSeparator;
        private MenuStrip MainMenu;
        private ToolStripMenuItem FileMenuItem;
        private ToolStripMenuItem NewMenuItem;
        private ToolStripMenuItem OpenMenuItem;
        private ToolStripMenuItem SaveMenuItem;
        private ToolStripMenuItem SaveAsMenuItem;
        private ToolStripSeparator FileMenuSeparator;
        private ToolStripMenuItem CloseMenuItem;
        private ToolStripMenuItem RecentMenuItem;
        private ToolStripMenuItem ExitMenuItem;
        private ToolStripMenuItem EditMenuItem;
        private ToolStripMenuItem UndoMenuItem;
        private ToolStripMenuItem RedoMenuItem;
        private ToolStripSeparator EditSeparator;
        private ToolStripMenuItem CopyMenuItem;
        private ToolStripMenuItem PasteMenuItem;
        private ToolStripMenuItem DeleteMenuItem;
        private ToolStripMenuItem SelectAllMenuItem;
        private ToolStripMenuItem FindMenuItem;
        private ToolStripSeparator FindSeparator;
        private ToolStripMenuItem ReplaceMenuItem;
        private ToolStripMenuItem GoToMenuItem;
        private ToolStripSeparator GoSeparator;
        private ToolStripMenuItem ViewMenuItem;
        private ToolStripMenuItem ZoomInMenuItem;
        private ToolStripMenuItem ZoomOutMenuItem;
        private ToolStripMenuItem ResetZoomMenuItem;
        private ToolStripMenuItem ShowGridMenuItem;
        private ToolStripMenuItem ShowRulersMenuItem;
        private ToolStripSeparator ViewSeparatorTop;
        private ToolStripSeparator ViewSeparatorBottom;
        private ToolStripMenuItem ToolsMenuItem;
        private ToolStripMenuItem OptionsMenuItem;
        private ToolStripSeparator ToolsSeparator;
        private ToolStripMenuItem HelpMenuItem;
        private ToolStripMenuItem AboutMenuItem;
        private ToolStripMenuItem RemoteConnectMenuItem;
        private ToolStripDropDownButton RemoteSessionsButton;
        private Timer SendPendingItemsTimer;
        private ToolStripMenuItem LogMenuItem;
        private ToolStripSeparator LogSeparator;
        private ToolStripMenuItem ClearLogMenuItem;
        private ToolStripMenuItem ExportLogMenuItem;
        private ToolStripMenuItem ImportLogMenuItem;
        private ToolStripSeparator ImportSeparator;
        private ToolStripMenuItem CopyFormsMenuItem;
        private ToolStripMenuItem DisconnectMenuItem;
        private ToolStripMenuItem DeleteFormsMenuItem;
        private ToolStripSeparator ConnectSeparator;
        private ToolStripMenuItem ChatMenuItem;
        private ToolStripMenuItem ImportLanguageMenuItem;
        private ToolStripMenuItem ResetLanguageMenuItem;
        private ToolStripSeparator CompareSeparator;
        private ToolStripMenuItem LanguageMenuItem;
        private FileSystemWatcher WorkspaceWatcher;
        private ToolStripMenuItem DebugMenuItem;
        private ToolStripButton ToolbarHelpButton;
        private ToolStripButton ToolbarAboutButton;
        private ToolStripButton ToolbarExitButton;
        private ToolStripSeparator MiddleToolbarSeparator;

        ///////// Captions section: begin
        #region Captions section

        void UpdateTitle()
        {
            // Builds the caption as app title, then page number, localized page title, shortened
            // workspace path and an offline marker, each joined with " - ".
            var s_fmt_prj = AppContext.Environment2.GetAppTitle();

            // A negative index skips both page parts, so only the title and path remain.
            var page_index = PageUtilities.PageKeyToPageIndex(baseForms.SelectedPageKey);
            if (page_index >= 0)
            {
                // The zero-based index is passed plus one; for example, index 2 asks GetPageName
                // for page 3.
                s_fmt_prj += @" - " + PageUtilities.GetPageName(page_index + 1);
                // Doubled backslashes in the localized label collapse to one; for example, a label
                // stored as A\\B shows as A\B.
                string s_lbl = AppContext.Language.GetLBL(workspace.PageTitles[page_index]).Replace(@"\\", @"\");
                if (!string.IsNullOrEmpty(s_lbl))
                {
                    s_fmt_prj += @" - " + s_lbl;
                }
            }

            if (!string.IsNullOrEmpty(WorkspaceFileName))
            {
                s_fmt_prj += @" - " + WorkspaceFileName.ShrinkPath(300);
            }

            if (ShowPageInTitle)
            {
                // The offline suffix needs both ShowPageInTitle and IsAdvancedMode to be true.
                if (IsAdvancedMode)
                {
                    s_fmt_prj += @" - offline";
                }
            }

            this.Text = s_fmt_prj;
        }

        #endregion Captions section
        ///////// Captions section: end

        ///////// Home section: begin
        #region Home section

        void BuildWorkspacePanels()
        {
            // Both panels are created here and docked to fill ContentPanel, so they occupy the
            // same area. Must run before RefreshPageButtons can do any work, because that method
            // returns while homePanel is null.
            workspacePanel = new WorkspacePanel("pageView", 1, AppContext.Environment2.Settings.PanelResources)
            {
                AllowDrop = true,
                AutoScroll = true,
                Visible = true,
            };
            workspacePanel.Dock = DockStyle.Fill;
            workspacePanel.BackColor = ContentPanel.BackColor;
            workspacePanel.DragDrop += OnWorkspaceDragDrop;
            workspacePanel.DragEnter += OnWorkspaceDragEnter;
            workspacePanel.Scrolled += OnBaseFormScrolled;
            workspacePanel.Paint += OnWorkspacePanelPaint;

            // Mouse-up events reach OnWorkspaceMouseDown only in advanced mode; otherwise the
            // panel has no mouse handler.
            if (IsAdvancedMode)
            {
                workspacePanel.MouseUp += OnWorkspaceMouseDown;
            }

            // Outside advanced mode, empty pages are disabled, previews are off and the not-empty
            // icon is hidden.
            homePanel = new HomePanel(AppContext.Environment2.Settings.PanelResources)
            {
                DisableEmptyPages = IsAdvancedMode == false,
                DisablePreview = IsAdvancedMode == false,
                HideNotEmptyIcon = IsAdvancedMode == false,
                Visible = true,
                Dock = DockStyle.Fill,
                BackColor = ContentPanel.BackColor,
                Name = "homePanel",
                AllowDrop = false,
                AutoScroll = false
            };
            homePanel.PagePanelClick += OnPagePanelClick;
            homePanel.SizeChanged += HomePanelSizeChanged;
            homePanel.Paint += OnHomePanelPaint;
            // Both panels take ContentPanel's background colour and are added to its controls.
            ContentPanel.Controls.Add(homePanel);
            ContentPanel.Controls.Add(workspacePanel);
            ContentPanel.Padding = new Padding(0, 0, 0, 0);
        }

        private void HomePanelSizeChanged(object sender, EventArgs e)
        {
            // An empty SelectedPageKey is the same no-page test used by RebuildWindowMenu;
            // previews are rebuilt only then, at the new size.
            if (baseForms.SelectedPageKey == "")
            {
                RefreshPageButtons();
            }
        }

        void OnPagePanelClick(object sender, HomePanel.PagePanelClickEventArgs e)
        {
            // A right click shows the menu only in advanced mode and otherwise does nothing; any
            // other button opens the clicked page.
            if (e.CurrentMouseEventArgs.Button == MouseButtons.Right)
            {
                if (IsAdvancedMode)
                {
                    var ctms = new ContextMenu();
                    // The handlers do not receive e.PageKey; each asks homePanel.GetHittedPageKey
                    // for the clicked page instead.
                    ctms.MenuItems.Add(new MenuItem(Labels.Ctxm_Cap_Rename, new EventHandler(RenamePage)));
                    ctms.MenuItems.Add(new MenuItem(Labels.Ctxm_Cap_CloseWindows, new EventHandler(RemovePageForms)));
                    ctms.MenuItems.Add(new MenuItem(Labels.Ctxw_Cap_CloseWindowsButThis, new EventHandler(RemoveOtherPageForms)));
                    ctms.MenuItems.Add("-");
                    ctms.MenuItems.Add(new MenuItem(Labels.Ctxm_Cap_ExportData, new EventHandler(SaveCalibration)));
                    // The menu appears at the click position relative to homePanel.
                    ctms.Show(homePanel, new Point(e.CurrentMouseEventArgs.X, e.CurrentMouseEventArgs.Y));
                    return;
                }
            }
            else
            {
                OpenPage(e.PageKey);
            }
        }

        void RenamePage(object sender, EventArgs e)
        {
            // Acts only when called from a menu item, not from other senders.
            if (!(sender is MenuItem)) return;
            if (homePanel.GetHittedPageKey() == "") return;
            var page_index = PageUtilities.PageKeyToPageIndex(homePanel.GetHittedPageKey());
            // -1 marks a key that does not map to a page index.
            if (page_index == -1) return;

            var frm = new RenameForm(workspace.PageTitles[page_index])
            {
                StartPosition = FormStartPosition.CenterParent
            };

            // Cancel leaves the title unchanged; any other dialog result stores NewText.
            if (frm.ShowDialog() == DialogResult.Cancel) return;

            workspace.PageTitles[page_index] = frm.NewText;

            // Rebuilds the buttons so the new label shows, then reapplies the edit mode.
            RefreshPageButtons();
            ApplyEditMode();
        }

        void RemovePageForms(object sender, EventArgs e)
        {
            if (!(sender is MenuItem)) return;
            // Asks for confirmation before removing anything; a declined prompt leaves the page
            // untouched.
            if (AppContext.ConfirmAction(StringLookup.Get(27032)) == false) return;
            string page_key = homePanel.GetHittedPageKey();
            if (page_key == "") return;
            {
                var page_index = PageUtilities.PageKeyToPageIndex(page_key);
                // The index is only validated; removal itself is done by page key.
                if (page_index == -1) return;

                baseForms.RemoveForms(page_key);
            }

            RefreshPageButtons();
            ApplyEditMode();
        }

        void RemoveOtherPageForms(object sender, EventArgs e)
        {
            if (!(sender is MenuItem)) return;
            // Same flow as RemovePageForms, but keeps the clicked page's forms and removes the
            // others through RemoveFormsButThis.
            if (AppContext.ConfirmAction(StringLookup.Get(27042)) == false) return;
            string page_key = homePanel.GetHittedPageKey();
            if (page_key == "") return;
            {
                var page_index = PageUtilities.PageKeyToPageIndex(page_key);
                if (page_index == -1) return;

                baseForms.RemoveFormsButThis(page_key);
            }

            RefreshPageButtons();
            ApplyEditMode();
        }

        void SaveCalibration(object sender, EventArgs e)
        {
            if (!(sender is MenuItem)) return;
            string page_key = homePanel.GetHittedPageKey();
            if (page_key == "") return;

            // An empty or null file name from the save dialog means the user cancelled, so nothing
            // is written.
            string filename = MyApp.Calibration2.Helper.SaveDialog(AppContext.Environment2.Settings.DialogOptions, "");
            if (string.IsNullOrEmpty(filename)) return;

            // Bundles the open forms with workspace metadata, including the expected firmware
            // version next to the one actually read, so both go into the exported document.
            MyApp.Calibration2.Helper.CalibrationDocumentParams cdp = new MyApp.Calibration2.Helper.CalibrationDocumentParams()
            {
                base_forms = baseForms,
                workspace_filename = WorkspaceFileName,
                workspace_revision = workspace.Revision,
                expected_fw_version = workspace.ExpectedFirmwareVersion,
                fw_version_read = FirmwareVersion
            };
            // OnCalibrationSaved runs only when saving succeeds and advanced mode is on.
            if (MyApp.Calibration2.Helper.SaveCalibrationDocument(filename, StringLookup.Get(21235), cdp, page_key))
            {
                if (IsAdvancedMode)
                {
                    OnCalibrationSaved(filename);
                }
            }
        }

        void RefreshPageButtons()
        {
            // Does nothing until BuildWorkspacePanels has created homePanel.
            if (homePanel == null) return;

            // The button size is computed once and used for every preview.
            Size button_size = homePanel.CalcButtonSize();
            // First pass sets each preview and empty flag by page key; second pass sets labels by
            // position, so PageTitles needs at least as many entries as there are page panels.
            for (var i = 0; i < homePanel.PagePanels.Count; i++)
            {
                HomePanel.PagePanel page_panel = homePanel.PagePanels[i];
                page_panel.SetPreview(baseForms.BuildPreview(button_size, page_panel.PageKey, homePanel.Size));
                page_panel.IsEmpty = baseForms.IsEmpty(page_panel.PageKey);
            }

            for (var i = 0; i < homePanel.PagePanels.Count; i++)
            {
                string s_lbl = AppContext.Language.GetLBL(workspace.PageTitles[i]);
                homePanel.SetText(s_lbl, i);
            }

            // Redraws after both passes have updated every panel.
            homePanel.RefreshButtons();
        }
        #endregion Home section
        ///////// Home section: end

        ///////// ASAP2 A2L Section: begin
        #region ASAP2 A2L Section
        void LoadAsap2File(string fn, DialogExt.TipoFile file_type)
        {
            // Reads the file into s, stamps its name and UTC write time on the workspace, parses
            // it, and refreshes forms only if parsing produced a sections window.
            string s = "";

            try
            {
                if (file_type == DialogExt.TipoFile.Asap2_a2l_file)
                {
                    // A plain .a2l file is decoded with the CP1251 code page.
                    s = File.ReadAllText(fn, Encoding.GetEncoding(Encodings.CP1251));
                }
                else if (file_type == DialogExt.TipoFile.Asap2_zip_file)
                {
                    s = CustomLib.ZipHelper.UnzipText(fn, StringLookup.Get(26945));
                    // An empty result from unzipping counts as failure and stops the load.
                    if (s == "")
                    {
                        AppContext.ShowError(StringLookup.Get(26964));
                        return;
                    }
                }
                else
                {
                    AppContext.ShowError(StringLookup.Get(27006));
                    return;
                }
            }
            catch (Exception)
            {
                // Any read error stops the load before the workspace is changed.
                AppContext.ShowError(StringLookup.Get(26882));
                return;
            }

            try
            {
                // The name and date are recorded before parsing, so they stay set even if the
                // parse then fails.
                workspace.ASAP2FileName = Path.GetFileName(fn);
                workspace.ASAP2FileDateUTC = File.GetLastWriteTimeUtc(fn);
            }
            catch (Exception)
            {
                AppContext.ShowError(StringLookup.Get(26903));
                return;
            }

            this.Cursor = Cursors.WaitCursor;
            // Passing true asks ParseAsap2Text to compare the new load with the previous one.
            ParseAsap2Text(s, true);
            // A non-null sectionsForm means parsing succeeded. Node lookup, the current ASAP2
            // state and the form list are refreshed in that order from the new data.
            if (sectionsForm != null)
            {
                baseForms.RefreshNodes(sectionsForm.FindNode);

                baseForms.SetCurrentAsap2(AppContext.GlobalState);

                baseForms.RebuildList();
            }

            // Runs whether or not parsing succeeded, and the cursor is restored afterwards in both
            // cases.
            ApplyEditMode();

            this.Cursor = Cursors.Default;
        }

        bool ParseAsap2Text(string a2l_text, bool ask_on_compare)
        {
            // Runs LoadWorker on a BackgroundWorker and waits for it, then rebuilds the sections
            // window from AppContext.GlobalState. Returns true only on that success path.
            var state = new TextLoadState();
            state.Text = a2l_text;
            state.Owner = this;

            // Keeps the previous load's logger before the new load starts, so the old and new
            // loads can be compared. With no previous state, a new empty Logger is used.
            var l = new ASAP2Lib.Logger();
            if (AppContext.GlobalState != null)
            {
                l = AppContext.GlobalState.Logger;
            }

            try
            {
                var loader = new LoadWorker();
                loader.State = state;
                loader.Worker = new BackgroundWorker()
                {
                    WorkerSupportsCancellation = true,
                    WorkerReportsProgress = true
                };
                loader.Worker.DoWork += loader.DoWork;
                loader.Worker.ProgressChanged += loader.State.OnProgressChanged;
                // Completion is handled by the shared LoadCallbacks instance, not by this form.
                loader.Worker.RunWorkerCompleted += LoadCallbacks.Instance.OnLoadCompleted;
                loader.Worker.RunWorkerAsync();

                // Spins on DoEvents until the worker finishes. The call therefore blocks its
                // caller while the window keeps processing messages.
                while (loader.Worker.IsBusy)
                {
                    Application.DoEvents();
                }

                // Closes and disposes the old sections window before deciding whether a new one
                // can be built.
                if (sectionsForm != null)
                {
                    sectionsForm.Close();
                    sectionsForm.Dispose();
                    sectionsForm = null;
                }

                // A non-null GlobalState after the worker finishes is taken as success.
                if (AppContext.GlobalState != null)
                {
                    sectionsForm = new ASAP2_SectionsForm(AppContext.GlobalState, AppContext.Environment2.Settings.SectionsResources);
                    sectionsForm.Owner = this;
                    sectionsForm.BuildFormText(workspace.ASAP2FileName, workspace.ASAP2FileDateUTC);

                    // Collapse, expand, move and resize events of the new window are wired to this
                    // form's handlers.
                    sectionsForm.NodeCollapsed += OnSectionNodeCollapsed;
                    sectionsForm.NodeExpanded += OnSectionNodeExpanded;
                    sectionsForm.LocationChanged += SaveSectionFormLocation;
                    sectionsForm.SizeChanged += SaveSectionFormSize;

                    workspace.ASAP2Text = loader.State.Text;
                    // When comparison is requested and the compare call returns false, advanced
                    // mode shows a warning, but the method still returns true.
                    if (ask_on_compare && !Utils.Common.ASAP2_WinMergeCompare(l, AppContext.GlobalState.Logger, StringLookup.Get(26928), workspace.ASAP2FileName))
                    {
                        if (IsAdvancedMode)
                        {
                            AppContext.ShowWarning(Labels.Main_LoadAsap2SuccessAndConfirm);
                        }
                    }

                    return true;
                }
                else
                {
                    // On failure the stored ASAP2 text is cleared; the error is shown only in
                    // advanced mode.
                    workspace.ASAP2Text = "";
                    if (IsAdvancedMode)
                    {
                        AppContext.ShowError(Labels.Main_LoadAsap2Error);
                    }
                }
            }
            catch (Exception e)
            {
                // An exception resets the global state, the sections window and the stored text
                // together, then shows the message with a fixed prefix.
                AppContext.GlobalState = null;
                if (sectionsForm != null)
                {
                    sectionsForm.Close();
                    sectionsForm.Dispose();
                    sectionsForm = null;
                }
                workspace.ASAP2Text = "";
                AppContext.ShowError(@"ImportWorkspaceFromAsap2String. " + e.Message);
            }

            // Reached on both failure paths.
            return false;
        }
        #endregion ASAP2 A2L Section
        ///////// ASAP2 A2L Section: end

        void RebuildUploadMenus()
        {
            // Rebuilt only in advanced mode. Both drop-downs are emptied first, then filled with
            // one item per memory map, labelled with the map's name.
            if (!IsAdvancedMode) return;

            var items = UploadMenuButton.DropDownItems;
            items.Clear();

            var items2 = DownloadMenuButton.DropDownItems;
            items2.Clear();

            // With no matching worker entry for the workspace's WorkerType, no items are added and
            // both buttons end up disabled.
            var wi = WorkerHelper.WorkerItems.Find(workspace.WorkerType);

            if (wi != null)
            {
                foreach (var map in workspace.MemoryMaps)
                {
                    if (wi.UploadSupported)
                    {
                        var tsmi_upload = new ToolStripMenuItem(map.Name);
                        tsmi_upload.Visible = true;
                        tsmi_upload.Enabled = true;
                        UploadMenuButton.DropDownItems.Add(tsmi_upload);
                        tsmi_upload.Click += TsmiDataUpload_Click;
                    }
                    // A download item needs ROM support for a non-volatile map or RAM support for
                    // a volatile one. For example, with ROM support only, a map with
                    // NonVolatileMemory true gets an item and a volatile map gets none.
                    if (((wi.RomDownloadSupported && map.NonVolatileMemory) || (wi.RamDownloadSupported && !map.NonVolatileMemory)))
                    {
                        var tsmi_download = new ToolStripMenuItem(map.Name);
                        tsmi_download.Visible = true;
                        tsmi_download.Enabled = true;
                        DownloadMenuButton.DropDownItems.Add(tsmi_download);
                        tsmi_download.Click += TsmiDataDownload_Click;
                    }
                }
            }

            // Each button is enabled only if it received at least one item.
            UploadMenuButton.Enabled = UploadMenuButton.DropDownItems.Count > 0;
            DownloadMenuButton.Enabled = DownloadMenuButton.DropDownItems.Count > 0;
        }

        private void RebuildWindowMenu()
        {
            // Lists the windows of the selected page, with a check mark on each marked window.
            // Hovering marks a window, leaving unmarks it unless it is checked, and clicking
            // toggles the check.
            var items = WindowListButton.DropDownItems;
            items.Clear();

            // KeepMenuOpen stops item clicks from closing the list, so several windows can be
            // toggled in one visit.
            WindowListButton.DropDown.Closing += KeepMenuOpen;

            // An empty SelectedPageKey means no page is open, so the button is disabled and left
            // empty.
            if (baseForms.SelectedPageKey == "")
            {
                WindowListButton.Enabled = false;
                return;
            }
            BaseFormCollection.WindowCollection wc = baseForms.GetWindows(baseForms.SelectedPageKey);

            foreach (BaseFormCollection.Window w in wc)
            {
                var tsmi = new ToolStripMenuItem(w.FormText)
                {
                    Visible = true,
                    Enabled = true,
                    Checked = w.Marked
                };
                WindowListButton.DropDownItems.Add(tsmi);

                tsmi.MouseEnter += MarkWindowOnHover;
                tsmi.MouseLeave += UnmarkWindowOnLeave;
                tsmi.Click += ToggleWindowMark;
            }
            // A page without windows leaves the button disabled.
            WindowListButton.Enabled = wc.Count > 0;
        }

        void KeepMenuOpen(object sender, ToolStripDropDownClosingEventArgs e)
        {
            if (e.CloseReason == ToolStripDropDownCloseReason.ItemClicked)
            {
                // Only closes caused by an item click are cancelled. Invalidate repaints the
                // changed check marks.
                e.Cancel = true;
                (sender as ToolStripDropDownMenu).Invalidate();
            }
        }

        void MarkWindowOnHover(object sender, EventArgs e)
        {
            // The window is found by matching the item text against the form texts of the current
            // page.
            var text = (sender as ToolStripMenuItem).Text;

            BaseFormCollection.WindowCollection wc = baseForms.GetCurrentWindows();
            if (wc == null) return;

            BaseFormCollection.Window w = wc.FindByFormText(text);
            if (w == null) return;
            // Marks the window while the pointer is over its item.
            baseForms.MarkForm(w.Id, true);
        }

        void UnmarkWindowOnLeave(object sender, EventArgs e)
        {
            var tsmi = sender as ToolStripMenuItem;
            var text = tsmi.Text;

            // Checked items stay marked when the pointer leaves.
            if (tsmi.Checked) return;

            BaseFormCollection.WindowCollection wc = baseForms.GetCurrentWindows();
            if (wc == null) return;

            BaseFormCollection.Window w = wc.FindByFormText(text);
            if (w == null) return;
            baseForms.MarkForm(w.Id, false);
        }

        void ToggleWindowMark(object sender, EventArgs e)
        {
            var tsmi = sender as ToolStripMenuItem;
            var text = tsmi.Text;
            // The check mark flips before the lookup, so it changes even when no matching window
            // is found.
            var check = !tsmi.Checked;

            tsmi.Checked = check;

            BaseFormCollection.WindowCollection wc = baseForms.GetCurrentWindows();
            if (wc == null) return;

            BaseFormCollection.Window w = wc.FindByFormText(text);
            if (w == null) return;

            // Sets the window's mark to the new check state and reapplies the edit mode.
            baseForms.MarkForm(w.Id, tsmi.Checked);
            ApplyEditMode();
        }

        void DisableTransferMenus()
        {
            // Only advanced mode changes these buttons; RebuildUploadMenus sets them again from
            // the item counts.
            if (!IsAdvancedMode) return;

            DownloadMenuButton.Enabled = false;
            UploadMenuButton.Enabled = false;
        }

        void CloseFindWindow()
        {
            if (FindWindow != null)
            {
                // Closes, disposes and clears the reference, so the next request creates a new
                // window.
                FindWindow.CloseExt();
                FindWindow.Dispose();
                FindWindow = null;
            }
        }

        void CloseChatWindow()
        {
            if (ChatWindow != null)
            {
                // Same close, dispose and clear sequence as CloseFindWindow.
                ChatWindow.CloseExt();
                ChatWindow.Dispose();
                ChatWindow = null;
            }
        }

        void ShowStatus(string text, int current, int total, string suffix)
        {
            // The four arguments fill the format string in the order text, current, total, suffix.
            MessageLabel.Text = string.Format(StringLookup.Get(26777), text, current, total, suffix);
        }

        void SetBusyState(bool busy)
        {
            // Runs before both the busy and the idle branch.
            PrepareStateChange();

            if (busy)
            {
                // Busy locks the toolbar and menu and brings the empty message label to the front.
                // DoEvents lets that paint before layout is suspended and the wait cursor is set.
                IsBusy = true;
                MessageLabel.Text = "";
                MessageLabel.Visible = true;
                MessageLabel.BringToFront();
                MainToolStrip.Enabled = false;
                MainMenu.Enabled = false;
                Application.DoEvents();
                this.SuspendLayout();
                this.Cursor = Cursors.WaitCursor;
                return;
            }

            // Reverses the busy branch. Layout resumes before DoEvents, and IsBusy clears last.
            // Each busy call needs a matching idle call to balance SuspendLayout.
            MessageLabel.Text = "";
            MessageLabel.Visible = false;
            MainToolStrip.Enabled = true;
            MainMenu.Enabled = true;
            this.ResumeLayout();
            Application.DoEvents();
            this.Cursor = Cursors.Default;
            IsBusy = false;
        }

        bool OpenWorkspaceFromCx(string file_name, bool flag)
        {
            // Unlike OpenWorkspace, this leaves WorkspaceFileName unchanged and passes the result
            // straight to LoadWorkspace.
            Workspace ws = Workspace.OpenCx(file_name, flag);
            return LoadWorkspace(ws);
        }

        bool OpenWorkspace(string file_name)
        {
            // The name is passed by ref, so Open can change it; the value after the call is the
            // one stored.
            Workspace ws = Workspace.Open(ref file_name, AppContext.Environment2.Settings.DialogOptions);
            // A null workspace returns false before any form state changes.
            if (ws == null)
            {
                return false;
            }

            WorkspaceFileName = file_name;
            return LoadWorkspace(ws);
        }
    }
}
