using System;
using System.IO;
using System.Windows.Forms;
using MyApp.BaseForm;
using M48Lib.PubnubHelper;
using M48Lib.Utils;

namespace M48Lib.Forms
{
public partial class Main : Form
    {
        private void ImportLanguageFile(object sender, EventArgs e)
        {
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            string filter = "";
            filter += StringLookup.bxn(30428);
            filter += StringLookup.bxn(16797);
            filter += StringLookup.bxn(16821);
            openFileDialog1.Filter = filter;
            openFileDialog1.FilterIndex = 1;
            openFileDialog1.Title = StringLookup.bxn(30457);
            openFileDialog1.FileName = RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(30451));
            DialogResult dialogResult = openFileDialog1.ShowDialog();
            if (dialogResult != DialogResult.OK)
            {
                return;
            }
            // The chosen path is saved before the file is read, so the dialog opens at this file
            // next time even if loading fails.
            RegistryStore.WriteRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(30451), openFileDialog1.FileName);
            string value = File.ReadAllText(openFileDialog1.FileName);
            AppContext.Environment2.fd.BuildLangLegacy(StringLookup.bxn(30521), value, null, false);
            // The language menu is rebuilt from the translator after the new file is merged, so
            // newly added languages appear.
            LanguageMenuItem.DropDown = AppContext.ccf.BuildDropDownMenuLang(OnLanguageMenuClicked);
            LanguageMenuItem.Enabled = true;
            ResetLanguageMenuItem.Enabled = true;
            // A default language id is stored only when none is saved yet; a language the user
            // picked earlier is kept.
            if (string.IsNullOrEmpty(RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(21114))))
            {
                RegistryStore.WriteRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(21114), StringLookup.bxn(22512));
            }
            ApplyLanguage(RegistryStore.ReadRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(21114)));
        }
        private void OnLanguageMenuClicked(object sender, EventArgs e)
        {
            ToolStripMenuItem toolStripMenuItem = (ToolStripMenuItem)sender;
            ApplyLanguage(AppContext.ccf.GetLangIdFromName(toolStripMenuItem.Text));
        }
        /// <summary>
        /// Stores the id both on the translator and in the registry, then refreshes every text that
        /// depends on it: tooltips, menu caption, page buttons and title.
        /// </summary>
        private void ApplyLanguage(string langId)
        {
            Translator translatorMain = AppContext.ccf;
            string selectedLangId = langId;
            translatorMain.SelectedLangId = selectedLangId;
            string value = langId;
            RegistryStore.WriteRegistryValue(AppContext.Environment2.fo(), StringLookup.bxn(21114), value);
            UpdateToolTips();
            LanguageMenuItem.Text = StringLookup.bxn(30338) + AppContext.ccf.SelectedLangId + StringLookup.bxn(30367);
            baseForms.Translator = AppContext.ccf;
            RefreshPageButtons();
            UpdateTitle();
        }
        private void UpdateToolTips()
        {
            ToolbarAboutButton.ToolTipText = AppContext.ccf.GetLBL(StringLookup.bxn(25918));
            ToolbarExitButton.ToolTipText = AppContext.ccf.GetLBL(StringLookup.bxn(25792));
        }
        /// <summary>
        /// Replaces the shared translator with an empty one and hands it to the forms; the language
        /// and compare menus are disabled until another file is imported.
        /// </summary>
        private void ResetTranslator(object sender, EventArgs e)
        {
            BaseFormCollection baseFormCollection = baseForms;
            Translator translator = new Translator();
            AppContext.ccf = translator;
            baseFormCollection.Translator = translator;
            RefreshPageButtons();
            UpdateTitle();
            LanguageMenuItem.Enabled = false;
            ResetLanguageMenuItem.Enabled = false;
        }
        private void OpenSettingsDialog(object sender, EventArgs e)
        {
            UpdateCheckForm updateCheckForm = new UpdateCheckForm(AppContext.Environment2);
            updateCheckForm.ShowDialog();
        }
        private void OnUserGuideClicked(object sender, EventArgs e)
        {
            baseForms.BuildUserGuide(AppContext.Environment2.fe.cdk, AppContext.Environment2.fd.TempPath);
        }
        private void InitializePubnub()
        {
            ChatWindow = new M48Lib.Main.ChatForm();
            ChatWindow.SetTitle(StringLookup.bxn(30357));
            ChatWindow.MessageEntered += OnChatMessageEntered;
            workspaceSync = new WorkspaceSync(AppContext.Environment2.fo() + StringLookup.bxn(18027) + AppContext.Environment2.gf());
            workspaceSync.ConnectionChanged += OnConnectionStateChanged;
            workspaceSync.StatusChanged += OnSyncStatusChanged;
            workspaceSync.DocumentReceived += OnCalibrationUpdated;
            workspaceSync.MeasurementReceived += OnMeasurementUpdated;
            workspaceSync.ItemsToWriteReceived += OnModSuffixUpdated;
            workspaceSync.WorkerCompleted += OnSyncWorkerCompleted;
            workspaceSync.LogMessage += OnSyncLogMessage;
            workspaceSync.WorkspaceReady += OnWorkspaceReady;
        }
        private void OnConnectToggled(object sender, EventArgs e)
        {
            // Checked means connect: subscribing starts the session list. Unchecking clears the
            // list directly, because no further connection events are relied on to do it.
            bool @checked = RemoteConnectMenuItem.Checked;
            if (@checked)
            {
                workspaceSync.StartSubscribe();
                return;
            }
            workspaceSync.Unsubscribe();
            RemoteSessionsButton.DropDownItems.Clear();
            RemoteSessionsButton.Enabled = false;
        }
        private void OnChatClicked(object sender, EventArgs e)
        {
            ChatWindow.Show();
        }
        private void OnConnectionStateChanged(object sender, EventArgs e)
        {
            // Events from the sync object can arrive off the UI thread; each handler re-posts
            // itself through Invoke so the menu and forms are only touched on the thread that owns
            // them.
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnConnectionStateChanged(sender, e)));
                return;
            }
            // With the connect menu item disabled, the session list is emptied and the button
            // disabled, whatever sessions are known.
            if (!RemoteConnectMenuItem.Enabled)
            {
                RemoteSessionsButton.DropDownItems.Clear();
                RemoteSessionsButton.Enabled = false;
            }
            else if (workspaceSync.ConnectInfos.Count > 0)
            {
                // The list is rebuilt from scratch on every change, so a session that has gone
                // away disappears from the menu.
                RemoteSessionsButton.DropDownItems.Clear();
                foreach (PubnubHelper.ConnectInfo item in workspaceSync.ConnectInfos)
                {
                    ToolStripMenuItem toolStripMenuItem = new ToolStripMenuItem(item.GetMenuText());
                    toolStripMenuItem.Visible = true;
                    toolStripMenuItem.Enabled = true;
                    RemoteSessionsButton.DropDownItems.Add(toolStripMenuItem);
                    toolStripMenuItem.Click += OnChannelMenuClicked;
                }
                RemoteSessionsButton.Enabled = true;
            }
            else
            {
                // With no open sessions the old items stay in the list, but the disabled button
                // keeps them from being picked.
                RemoteSessionsButton.Enabled = false;
            }
        }
        private void OnChannelMenuClicked(object sender, EventArgs e)
        {
            ToolStripMenuItem toolStripMenuItem = sender as ToolStripMenuItem;
            string text = toolStripMenuItem.Text;
            // The clicked item's text is passed as the session key; it must match the menu text
            // built from ConnectInfo.GetMenuText. Chat and the timer start only if the workspace
            // could be joined.
            if (workspaceSync.TryStartWorkspace(text, workspace))
            {
                DisableSessionPicking();
                ChatWindow.Show();
                SendPendingItemsTimer.Start();
            }
        }
        private void OnSyncStatusChanged(object sender, WorkspaceSync.StatusEventArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnSyncStatusChanged(sender, e)));
                return;
            }
            ShowSyncStatus(Connects.ReportType.AdminLog, e.StatusText);
        }
        /// <summary>
        /// Applies a full calibration document from the remote side, which replaces local state;
        /// pending adjustables and map vectors are then cleared so values queued against the old
        /// document are not sent back.
        /// </summary>
        private void OnCalibrationUpdated(object sender, WorkspaceSync.DocumentReceivedArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnCalibrationUpdated(sender, e)));
                return;
            }
            ApplyCalibrationItems(e.Document.CalibrationItems, false, true);
            baseForms.ClearAdjustablesToWrite();
            baseForms.ClearMapVectorsToWrite();
            baseForms.UpdateConnectedStatus(true);
            ChatWindow.AddMessage(StringLookup.bxn(20209) + Environment.NewLine);
            ChatWindow.EnableSend();
        }
        private void OnMeasurementUpdated(object sender, WorkspaceSync.MeasurementReceivedArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnMeasurementUpdated(sender, e)));
                return;
            }
            baseForms.RestoreMeasurementValueItems(e.Measurement.MeasurementValueItems);
            baseForms.RefreshData();
        }
        private void SendPendingItems(object sender, EventArgs e)
        {
            // PullItemsToWrite takes the pending items from the forms; the remote side confirms
            // them through ItemsToWriteReceived, which clears their modification marks.
            workspaceSync.StartItemsToWrite(baseForms.PullItemsToWrite());
        }
        private void OnModSuffixUpdated(object sender, WorkspaceSync.ItemsToWriteReceivedArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnModSuffixUpdated(sender, e)));
                return;
            }
            baseForms.ClearModSuffix(e.Items);
            baseForms.RefreshData();
        }
        private void OnSyncWorkerCompleted(object sender, WorkspaceSync.WorkerCompletedArgs e)
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() => OnSyncWorkerCompleted(sender, e)));
                return;
            }
            // Runs for every worker completion, with or without an error: periodic sending stops,
            // the forms are marked disconnected and the chat can no longer send until a new
            // document arrives.
            SendPendingItemsTimer.Stop();
            // The error dialog is modal, so the disconnected status and the chat notice are
            // applied only after the user closes it.
            if (e.Result.HasError)
            {
                CommonLibVB.MemeDialogForm memeDialogForm = new CommonLibVB.MemeDialogForm(e.Result.ErrorString());
                memeDialogForm.ShowDialog();
            }
            baseForms.UpdateConnectedStatus(false);
            EnableSessionPicking();
            ChatWindow.DisableSend();
            ChatWindow.AddMessage(StringLookup.bxn(30382) + Environment.NewLine);
        }
        protected override void Dispose(bool disposing)
        {
            // The component container may be null when the form was never fully initialised, so it
            // is checked before disposal.
            if (disposing && ComponentContainer != null)
            {
                ComponentContainer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
