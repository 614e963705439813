using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace M48Lib.Forms
{
	public partial class Main : Form
	{
		private void InitializeComponent()
		{
			this.ComponentContainer = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Main));
			this.HintTip = new System.Windows.Forms.ToolTip(this.ComponentContainer);
			this.UploadWorker = new System.ComponentModel.BackgroundWorker();
			this.ToolbarImages = new System.Windows.Forms.ImageList(this.ComponentContainer);
			this.RefreshTimer = new System.Windows.Forms.Timer(this.ComponentContainer);
			this.ContentPanel = new System.Windows.Forms.Panel();
			this.MessageLabel = new System.Windows.Forms.Label();
			this.ConnectWorker = new System.ComponentModel.BackgroundWorker();
			this.MenuImages = new System.Windows.Forms.ImageList(this.ComponentContainer);
			this.PollTimer = new System.Windows.Forms.Timer(this.ComponentContainer);
			this.MainMenu = new System.Windows.Forms.MenuStrip();
			this.FileMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.NewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.OpenMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.LogMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.LogSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.SaveMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.SaveAsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.FileMenuSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.GoToMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ExportLogMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ClearLogMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.GoSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.CloseMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.RecentMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ExitMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ToolsSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.HelpMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.DeleteFormsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.OptionsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ImportSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.CopyFormsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.DisconnectMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.EditMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.UndoMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ImportLogMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.EditSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.RedoMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ShowRulersMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ViewSeparatorTop = new System.Windows.Forms.ToolStripSeparator();
			this.CopyMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ShowGridMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.PasteMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.SelectAllMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.FindMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.DeleteMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ZoomOutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.CompareSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.DebugMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ImportLanguageMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ResetLanguageMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.LanguageMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ConnectSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.RemoteConnectMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ChatMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ViewSeparatorBottom = new System.Windows.Forms.ToolStripSeparator();
			this.ToolsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.AboutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.FindSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.ReplaceMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ViewMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ZoomInMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ResetZoomMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.SendPendingItemsTimer = new System.Windows.Forms.Timer(this.ComponentContainer);
			this.MainToolStrip = new CommonLib.ToolStripEx();
			this.HelpButton = new System.Windows.Forms.ToolStripButton();
			this.ToolbarSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.ToolbarAboutButton = new System.Windows.Forms.ToolStripButton();
			this.ToolbarExitButton = new System.Windows.Forms.ToolStripButton();
			this.ReadButton = new System.Windows.Forms.ToolStripButton();
			this.WriteButton = new System.Windows.Forms.ToolStripButton();
			this.StopButton = new System.Windows.Forms.ToolStripButton();
			this.CompareButton = new System.Windows.Forms.ToolStripButton();
			this.MiddleToolbarSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.OpenWorkspaceButton = new System.Windows.Forms.ToolStripButton();
			this.RemoteSessionsButton = new System.Windows.Forms.ToolStripDropDownButton();
			this.DownloadMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
			this.UploadMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
			this.TopToolbarSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.SaveWorkspaceButton = new System.Windows.Forms.ToolStripButton();
			this.ConnectMenuButton = new System.Windows.Forms.ToolStripDropDownButton();
			this.ToolbarHelpButton = new System.Windows.Forms.ToolStripButton();
			this.WindowListButton = new System.Windows.Forms.ToolStripDropDownButton();
			this.DeviceLabel = new System.Windows.Forms.ToolStripLabel();
			this.StatusLabel = new System.Windows.Forms.ToolStripLabel();
			this.ConnectionLabel = new System.Windows.Forms.ToolStripLabel();
			this.WorkspaceWatcher = new System.IO.FileSystemWatcher();
			this.ContentPanel.SuspendLayout();
			this.MainMenu.SuspendLayout();
			this.MainToolStrip.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.WorkspaceWatcher)).BeginInit();
			this.SuspendLayout();
			// 
			// ToolbarImages
			// 
			this.ToolbarImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject(StringLookup.Get(30397))));
			this.ToolbarImages.TransparentColor = System.Drawing.Color.Transparent;
			this.ToolbarImages.Images.SetKeyName(0, StringLookup.Get(30279));
			this.ToolbarImages.Images.SetKeyName(1, StringLookup.Get(30302));
			this.ToolbarImages.Images.SetKeyName(2, StringLookup.Get(30314));
			this.ToolbarImages.Images.SetKeyName(3, StringLookup.Get(30333));
			this.ToolbarImages.Images.SetKeyName(4, StringLookup.Get(30218));
			this.ToolbarImages.Images.SetKeyName(5, StringLookup.Get(30232));
			this.ToolbarImages.Images.SetKeyName(6, StringLookup.Get(30079));
			this.ToolbarImages.Images.SetKeyName(7, StringLookup.Get(30050));
			this.ToolbarImages.Images.SetKeyName(8, StringLookup.Get(30034));
			this.ToolbarImages.Images.SetKeyName(9, StringLookup.Get(30028));
			// 
			// RefreshTimer
			// 
			this.RefreshTimer.Tick += new System.EventHandler(this.OnRefreshClick);
			// 
			// ContentPanel
			// 
			this.ContentPanel.BackColor = System.Drawing.Color.Black;
			this.ContentPanel.Controls.Add(this.MessageLabel);
			this.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ContentPanel.Location = new System.Drawing.Point(0, NumberLookup.GetInt(48));
			this.ContentPanel.Name = StringLookup.Get(30228);
			this.ContentPanel.Size = new System.Drawing.Size(NumberLookup.GetInt(202), NumberLookup.GetInt(203));
			this.ContentPanel.TabIndex = 11;
			// 
			// MessageLabel
			// 
			this.MessageLabel.BackColor = System.Drawing.Color.Black;
			this.MessageLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.MessageLabel.Font = new System.Drawing.Font(StringLookup.Get(16852), NumberLookup.GetFloat(17), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.MessageLabel.ForeColor = System.Drawing.Color.Gray;
			this.MessageLabel.Location = new System.Drawing.Point(0, 0);
			this.MessageLabel.Name = StringLookup.Get(30254);
			this.MessageLabel.Padding = new System.Windows.Forms.Padding(10, 10, 0, 0);
			this.MessageLabel.Size = new System.Drawing.Size(NumberLookup.GetInt(202), NumberLookup.GetInt(203));
			this.MessageLabel.TabIndex = 1;
			this.MessageLabel.Text = StringLookup.Get(30254);
			this.MessageLabel.Visible = false;
			// 
			// ConnectWorker
			// 
			this.ConnectWorker.WorkerReportsProgress = true;
			this.ConnectWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.OnConnectWorkerDoWork);
			this.ConnectWorker.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.OnConnectWorkerProgressChanged);
			this.ConnectWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.OnConnectWorkerCompleted);
			// 
			// MenuImages
			// 
			this.MenuImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject(StringLookup.Get(23143))));
			this.MenuImages.TransparentColor = System.Drawing.Color.Transparent;
			this.MenuImages.Images.SetKeyName(0, StringLookup.Get(24467));
			// 
			// PollTimer
			// 
			this.PollTimer.Interval = NumberLookup.GetInt(46);
			this.PollTimer.Tick += new System.EventHandler(this.OnPollTimerTick);
			// 
			// MainMenu
			// 
			this.MainMenu.ImageScalingSize = new System.Drawing.Size(20, 20);
			this.MainMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.FileMenuItem,
			this.EditMenuItem,
			this.PasteMenuItem,
			this.ViewMenuItem,
			this.ResetZoomMenuItem});
			this.MainMenu.Location = new System.Drawing.Point(0, 0);
			this.MainMenu.Name = StringLookup.Get(30267);
			this.MainMenu.Size = new System.Drawing.Size(NumberLookup.GetInt(202), NumberLookup.GetInt(60));
			this.MainMenu.TabIndex = 12;
			this.MainMenu.Text = StringLookup.Get(29129);
			// 
			// FileMenuItem
			// 
			this.FileMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.NewMenuItem,
			this.OpenMenuItem,
			this.LogMenuItem,
			this.LogSeparator,
			this.SaveMenuItem,
			this.SaveAsMenuItem,
			this.FileMenuSeparator,
			this.GoToMenuItem,
			this.ExportLogMenuItem,
			this.ClearLogMenuItem,
			this.GoSeparator,
			this.CloseMenuItem,
			this.RecentMenuItem,
			this.ExitMenuItem,
			this.ToolsSeparator,
			this.HelpMenuItem,
			this.DeleteFormsMenuItem,
			this.OptionsMenuItem,
			this.ImportSeparator,
			this.CopyFormsMenuItem,
			this.DisconnectMenuItem});
			this.FileMenuItem.Name = StringLookup.Get(29122);
			this.FileMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(204), 20);
			this.FileMenuItem.Text = StringLookup.Get(29139);
			// 
			// NewMenuItem
			// 
			this.NewMenuItem.Name = StringLookup.Get(29165);
			this.NewMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(205)));
			this.NewMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.NewMenuItem.Text = StringLookup.Get(29183);
			this.NewMenuItem.Click += new System.EventHandler(this.OnNewMenuItemClick);
			// 
			// OpenMenuItem
			// 
			this.OpenMenuItem.Name = StringLookup.Get(29171);
			this.OpenMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(206)));
			this.OpenMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.OpenMenuItem.Text = StringLookup.Get(29060);
			this.OpenMenuItem.Click += new System.EventHandler(this.OnOpenMenuItemClick);
			// 
			// LogMenuItem
			// 
			this.LogMenuItem.Name = StringLookup.Get(29084);
			this.LogMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.LogMenuItem.Text = StringLookup.Get(29094);
			// 
			// LogSeparator
			// 
			this.LogSeparator.Name = StringLookup.Get(29109);
			this.LogSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(207), 6);
			// 
			// SaveMenuItem
			// 
			this.SaveMenuItem.Name = StringLookup.Get(28998);
			this.SaveMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(208)));
			this.SaveMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.SaveMenuItem.Text = StringLookup.Get(29035);
			this.SaveMenuItem.Click += new System.EventHandler(this.OnSaveMenuItemClick);
			// 
			// SaveAsMenuItem
			// 
			this.SaveAsMenuItem.Name = StringLookup.Get(29038);
			this.SaveAsMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.SaveAsMenuItem.Text = StringLookup.Get(29045);
			this.SaveAsMenuItem.Click += new System.EventHandler(this.OnSaveAsMenuItemClick);
			// 
			// FileMenuSeparator
			// 
			this.FileMenuSeparator.Name = StringLookup.Get(28942);
			this.FileMenuSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(207), 6);
			// 
			// GoToMenuItem
			// 
			this.GoToMenuItem.Name = StringLookup.Get(28947);
			this.GoToMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(209)));
			this.GoToMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.GoToMenuItem.Text = StringLookup.Get(28964);
			this.GoToMenuItem.Click += new System.EventHandler(this.OnGoToMenuItemClick);
			// 
			// ExportLogMenuItem
			// 
			this.ExportLogMenuItem.Name = StringLookup.Get(28987);
			this.ExportLogMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(210)));
			this.ExportLogMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.ExportLogMenuItem.Text = StringLookup.Get(28868);
			this.ExportLogMenuItem.Click += new System.EventHandler(this.OnExportLogMenuItemClick);
			// 
			// ClearLogMenuItem
			// 
			this.ClearLogMenuItem.Name = StringLookup.Get(28882);
			this.ClearLogMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(211)));
			this.ClearLogMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.ClearLogMenuItem.Text = StringLookup.Get(28923);
			this.ClearLogMenuItem.Click += new System.EventHandler(this.OnClearLogMenuItemClick);
			// 
			// GoSeparator
			// 
			this.GoSeparator.Name = StringLookup.Get(28917);
			this.GoSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(207), 6);
			// 
			// CloseMenuItem
			// 
			this.CloseMenuItem.Name = StringLookup.Get(28806);
			this.CloseMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(212)));
			this.CloseMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.CloseMenuItem.Text = StringLookup.Get(28847);
			this.CloseMenuItem.Click += new System.EventHandler(this.OnCloseMenuItemClick);
			// 
			// RecentMenuItem
			// 
			this.RecentMenuItem.Name = StringLookup.Get(28859);
			this.RecentMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(213)));
			this.RecentMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.RecentMenuItem.Text = StringLookup.Get(28744);
			this.RecentMenuItem.Click += new System.EventHandler(this.OnRecentMenuItemClick);
			// 
			// ExitMenuItem
			// 
			this.ExitMenuItem.Name = StringLookup.Get(28742);
			this.ExitMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.ExitMenuItem.Text = StringLookup.Get(28759);
			this.ExitMenuItem.Click += new System.EventHandler(this.OnExitMenuItemClick);
			// 
			// ToolsSeparator
			// 
			this.ToolsSeparator.Name = StringLookup.Get(28773);
			this.ToolsSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(207), 6);
			// 
			// HelpMenuItem
			// 
			this.HelpMenuItem.Name = StringLookup.Get(28790);
			this.HelpMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.HelpMenuItem.Text = StringLookup.Get(28692);
			this.HelpMenuItem.Click += new System.EventHandler(this.OnHelpMenuItemClick);
			// 
			// DeleteFormsMenuItem
			// 
			this.DeleteFormsMenuItem.Name = StringLookup.Get(28710);
			this.DeleteFormsMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.DeleteFormsMenuItem.Text = StringLookup.Get(27082);
			this.DeleteFormsMenuItem.Click += new System.EventHandler(this.OnDeleteFormsMenuItemClick);
			// 
			// OptionsMenuItem
			// 
			this.OptionsMenuItem.Name = StringLookup.Get(29658);
			this.OptionsMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.OptionsMenuItem.Text = StringLookup.Get(29691);
			this.OptionsMenuItem.Click += new System.EventHandler(this.OnOptionsMenuItemClick);
			// 
			// ImportSeparator
			// 
			this.ImportSeparator.Name = StringLookup.Get(29571);
			this.ImportSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(207), 6);
			// 
			// CopyFormsMenuItem
			// 
			this.CopyFormsMenuItem.Name = StringLookup.Get(29588);
			this.CopyFormsMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.CopyFormsMenuItem.Text = StringLookup.Get(27371);
			this.CopyFormsMenuItem.Click += new System.EventHandler(this.OnCopyFormsMenuItemClick);
			// 
			// DisconnectMenuItem
			// 
			this.DisconnectMenuItem.Name = StringLookup.Get(29627);
			this.DisconnectMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(39), NumberLookup.GetInt(79));
			this.DisconnectMenuItem.Text = StringLookup.Get(29519);
			this.DisconnectMenuItem.Visible = false;
			this.DisconnectMenuItem.Click += new System.EventHandler(this.OnDisconnectMenuItemClick);
			// 
			// EditMenuItem
			// 
			this.EditMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.UndoMenuItem,
			this.ImportLogMenuItem,
			this.EditSeparator,
			this.RedoMenuItem,
			this.ShowRulersMenuItem,
			this.ViewSeparatorTop,
			this.CopyMenuItem,
			this.ShowGridMenuItem});
			this.EditMenuItem.Name = StringLookup.Get(29549);
			this.EditMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(214), 20);
			this.EditMenuItem.Text = StringLookup.Get(29564);
			// 
			// UndoMenuItem
			// 
			this.UndoMenuItem.Name = StringLookup.Get(29448);
			this.UndoMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.UndoMenuItem.Text = StringLookup.Get(29060);
			this.UndoMenuItem.Click += new System.EventHandler(this.OnUndoMenuItemClick);
			// 
			// ImportLogMenuItem
			// 
			this.ImportLogMenuItem.Name = StringLookup.Get(29471);
			this.ImportLogMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.ImportLogMenuItem.Text = StringLookup.Get(29094);
			// 
			// EditSeparator
			// 
			this.EditSeparator.Name = StringLookup.Get(29499);
			this.EditSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(216), 6);
			// 
			// RedoMenuItem
			// 
			this.RedoMenuItem.Name = StringLookup.Get(29390);
			this.RedoMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.RedoMenuItem.Text = StringLookup.Get(29397);
			this.RedoMenuItem.Click += new System.EventHandler(this.OnRedoMenuItemClick);
			// 
			// ShowRulersMenuItem
			// 
			this.ShowRulersMenuItem.Name = StringLookup.Get(29421);
			this.ShowRulersMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.ShowRulersMenuItem.Text = StringLookup.Get(29428);
			this.ShowRulersMenuItem.Click += new System.EventHandler(this.OnShowRulersMenuItemClick);
			// 
			// ViewSeparatorTop
			// 
			this.ViewSeparatorTop.Name = StringLookup.Get(29315);
			this.ViewSeparatorTop.Size = new System.Drawing.Size(NumberLookup.GetInt(216), 6);
			this.ViewSeparatorTop.Tag = StringLookup.Get(29334);
			// 
			// CopyMenuItem
			// 
			this.CopyMenuItem.Name = StringLookup.Get(29358);
			this.CopyMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.CopyMenuItem.Tag = StringLookup.Get(29334);
			this.CopyMenuItem.Text = StringLookup.Get(29367);
			this.CopyMenuItem.Click += new System.EventHandler(this.OnCopyMenuItemClick);
			// 
			// ShowGridMenuItem
			// 
			this.ShowGridMenuItem.Name = StringLookup.Get(29249);
			this.ShowGridMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(215), NumberLookup.GetInt(79));
			this.ShowGridMenuItem.Tag = StringLookup.Get(29334);
			this.ShowGridMenuItem.Text = StringLookup.Get(29289);
			this.ShowGridMenuItem.Click += new System.EventHandler(this.OnShowGridMenuItemClick);
			// 
			// PasteMenuItem
			// 
			this.PasteMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.SelectAllMenuItem,
			this.FindMenuItem,
			this.DeleteMenuItem,
			this.ZoomOutMenuItem,
			this.CompareSeparator,
			this.DebugMenuItem,
			this.ImportLanguageMenuItem,
			this.ResetLanguageMenuItem,
			this.LanguageMenuItem,
			this.ConnectSeparator,
			this.RemoteConnectMenuItem,
			this.ChatMenuItem,
			this.ViewSeparatorBottom,
			this.ToolsMenuItem,
			this.AboutMenuItem,
			this.FindSeparator,
			this.ReplaceMenuItem});
			this.PasteMenuItem.Name = StringLookup.Get(29282);
			this.PasteMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(217), 20);
			this.PasteMenuItem.Text = StringLookup.Get(29311);
			// 
			// SelectAllMenuItem
			// 
			this.SelectAllMenuItem.Name = StringLookup.Get(29301);
			this.SelectAllMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(218)));
			this.SelectAllMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.SelectAllMenuItem.Tag = "";
			this.SelectAllMenuItem.Text = StringLookup.Get(27770);
			this.SelectAllMenuItem.Click += new System.EventHandler(this.OnSelectAllMenuItemClick);
			// 
			// FindMenuItem
			// 
			this.FindMenuItem.Name = StringLookup.Get(29186);
			this.FindMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(220)));
			this.FindMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.FindMenuItem.Tag = StringLookup.Get(29334);
			this.FindMenuItem.Text = StringLookup.Get(29204);
			this.FindMenuItem.Click += new System.EventHandler(this.OnFindMenuItemClick);
			// 
			// DeleteMenuItem
			// 
			this.DeleteMenuItem.Name = StringLookup.Get(29231);
			this.DeleteMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.DeleteMenuItem.Tag = StringLookup.Get(29334);
			this.DeleteMenuItem.Text = StringLookup.Get(29235);
			this.DeleteMenuItem.Click += new System.EventHandler(this.OnDeleteMenuItemClick);
			// 
			// ZoomOutMenuItem
			// 
			this.ZoomOutMenuItem.Name = StringLookup.Get(32204);
			this.ZoomOutMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ZoomOutMenuItem.Text = StringLookup.Get(32211);
			this.ZoomOutMenuItem.Click += new System.EventHandler(this.OnZoomOutMenuItemClick);
			// 
			// CompareSeparator
			// 
			this.CompareSeparator.Name = StringLookup.Get(32224);
			this.CompareSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(221), 6);
			this.CompareSeparator.Tag = StringLookup.Get(29334);
			// 
			// DebugMenuItem
			// 
			this.DebugMenuItem.Name = StringLookup.Get(32241);
			this.DebugMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.DebugMenuItem.Tag = StringLookup.Get(29334);
			this.DebugMenuItem.Text = StringLookup.Get(32158);
			this.DebugMenuItem.Click += new System.EventHandler(this.OnDebugMenuItemClick);
			// 
			// ImportLanguageMenuItem
			// 
			this.ImportLanguageMenuItem.Name = StringLookup.Get(32167);
			this.ImportLanguageMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ImportLanguageMenuItem.Tag = StringLookup.Get(29334);
			this.ImportLanguageMenuItem.Text = StringLookup.Get(32064);
			this.ImportLanguageMenuItem.Click += new System.EventHandler(this.ImportLanguageFile);
			// 
			// ResetLanguageMenuItem
			// 
			this.ResetLanguageMenuItem.Enabled = false;
			this.ResetLanguageMenuItem.Name = StringLookup.Get(32086);
			this.ResetLanguageMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ResetLanguageMenuItem.Tag = StringLookup.Get(29334);
			this.ResetLanguageMenuItem.Text = StringLookup.Get(32114);
			this.ResetLanguageMenuItem.Click += new System.EventHandler(this.ResetTranslator);
			// 
			// LanguageMenuItem
			// 
			this.LanguageMenuItem.Enabled = false;
			this.LanguageMenuItem.Name = StringLookup.Get(32006);
			this.LanguageMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.LanguageMenuItem.Tag = StringLookup.Get(29334);
			this.LanguageMenuItem.Text = StringLookup.Get(32043);
			// 
			// ConnectSeparator
			// 
			this.ConnectSeparator.Name = StringLookup.Get(32039);
			this.ConnectSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(221), 6);
			this.ConnectSeparator.Tag = StringLookup.Get(29334);
			// 
			// RemoteConnectMenuItem
			// 
			this.RemoteConnectMenuItem.CheckOnClick = true;
			this.RemoteConnectMenuItem.Name = StringLookup.Get(32052);
			this.RemoteConnectMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.RemoteConnectMenuItem.Tag = StringLookup.Get(29334);
			this.RemoteConnectMenuItem.Text = StringLookup.Get(31953);
			this.RemoteConnectMenuItem.Click += new System.EventHandler(this.OnConnectToggled);
			// 
			// ChatMenuItem
			// 
			this.ChatMenuItem.Name = StringLookup.Get(31970);
			this.ChatMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ChatMenuItem.Tag = StringLookup.Get(29334);
			this.ChatMenuItem.Text = StringLookup.Get(22544);
			this.ChatMenuItem.Click += new System.EventHandler(this.OnChatClicked);
			// 
			// ViewSeparatorBottom
			// 
			this.ViewSeparatorBottom.Name = StringLookup.Get(31883);
			this.ViewSeparatorBottom.Size = new System.Drawing.Size(NumberLookup.GetInt(221), 6);
			this.ViewSeparatorBottom.Tag = StringLookup.Get(29334);
			// 
			// ToolsMenuItem
			// 
			this.ToolsMenuItem.Name = StringLookup.Get(31896);
			this.ToolsMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ToolsMenuItem.Tag = StringLookup.Get(29334);
			this.ToolsMenuItem.Text = StringLookup.Get(31917);
			this.ToolsMenuItem.Click += new System.EventHandler(this.OnToolsMenuItemClick);
			// 
			// AboutMenuItem
			// 
			this.AboutMenuItem.Name = StringLookup.Get(31928);
			this.AboutMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.AboutMenuItem.Tag = StringLookup.Get(29334);
			this.AboutMenuItem.Text = StringLookup.Get(31820);
			this.AboutMenuItem.Click += new System.EventHandler(this.OnAboutMenuItemClick);
			// 
			// FindSeparator
			// 
			this.FindSeparator.Name = StringLookup.Get(31851);
			this.FindSeparator.Size = new System.Drawing.Size(NumberLookup.GetInt(221), 6);
			// 
			// ReplaceMenuItem
			// 
			this.ReplaceMenuItem.Name = StringLookup.Get(31864);
			this.ReplaceMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)(NumberLookup.GetInt(222)));
			this.ReplaceMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(219), NumberLookup.GetInt(79));
			this.ReplaceMenuItem.Text = StringLookup.Get(30058);
			this.ReplaceMenuItem.Click += new System.EventHandler(this.OnReplaceMenuItemClick);
			// 
			// ViewMenuItem
			// 
			this.ViewMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.ZoomInMenuItem});
			this.ViewMenuItem.Name = StringLookup.Get(31754);
			this.ViewMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(60), 20);
			this.ViewMenuItem.Text = StringLookup.Get(24824);
			// 
			// ZoomInMenuItem
			// 
			this.ZoomInMenuItem.Name = StringLookup.Get(31748);
			this.ZoomInMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(127), NumberLookup.GetInt(79));
			this.ZoomInMenuItem.Text = StringLookup.Get(24826);
			this.ZoomInMenuItem.Click += new System.EventHandler(this.OpenSettingsDialog);
			// 
			// ResetZoomMenuItem
			// 
			this.ResetZoomMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.ResetZoomMenuItem.Enabled = false;
			this.ResetZoomMenuItem.Name = StringLookup.Get(31786);
			this.ResetZoomMenuItem.Size = new System.Drawing.Size(NumberLookup.GetInt(223), 20);
			this.ResetZoomMenuItem.Text = StringLookup.Get(31800);
			// 
			// SendPendingItemsTimer
			// 
			this.SendPendingItemsTimer.Interval = NumberLookup.GetInt(53);
			this.SendPendingItemsTimer.Tick += new System.EventHandler(this.SendPendingItems);
			// 
			// MainToolStrip
			// 
			this.MainToolStrip.AutoSize = false;
			this.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.MainToolStrip.ImageScalingSize = new System.Drawing.Size(20, 20);
			this.MainToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.HelpButton,
			this.ToolbarSeparator,
			this.ToolbarAboutButton,
			this.ToolbarExitButton,
			this.ReadButton,
			this.WriteButton,
			this.StopButton,
			this.CompareButton,
			this.MiddleToolbarSeparator,
			this.OpenWorkspaceButton,
			this.RemoteSessionsButton,
			this.DownloadMenuButton,
			this.UploadMenuButton,
			this.TopToolbarSeparator,
			this.SaveWorkspaceButton,
			this.ConnectMenuButton,
			this.ToolbarHelpButton,
			this.WindowListButton,
			this.DeviceLabel,
			this.StatusLabel,
			this.ConnectionLabel});
			this.MainToolStrip.Location = new System.Drawing.Point(0, NumberLookup.GetInt(60));
			this.MainToolStrip.Name = StringLookup.Get(32712);
			this.MainToolStrip.Size = new System.Drawing.Size(NumberLookup.GetInt(202), NumberLookup.GetInt(87));
			this.MainToolStrip.TabIndex = 4;
			this.MainToolStrip.Text = StringLookup.Get(32710);
			// 
			// HelpButton
			// 
			this.HelpButton.AutoSize = false;
			this.HelpButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.HelpButton.Font = new System.Drawing.Font(StringLookup.Get(16852), NumberLookup.GetFloat(18), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.HelpButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32723))));
			this.HelpButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.HelpButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.HelpButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.HelpButton.Name = StringLookup.Get(32765);
			this.HelpButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.HelpButton.ToolTipText = StringLookup.Get(28964);
			this.HelpButton.Click += new System.EventHandler(this.OnHelpButtonClick);
			// 
			// ToolbarSeparator
			// 
			this.ToolbarSeparator.Margin = new System.Windows.Forms.Padding(8, 0, 8, 0);
			this.ToolbarSeparator.Name = StringLookup.Get(32641);
			this.ToolbarSeparator.Size = new System.Drawing.Size(6, NumberLookup.GetInt(87));
			// 
			// ToolbarAboutButton
			// 
			this.ToolbarAboutButton.AutoSize = false;
			this.ToolbarAboutButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ToolbarAboutButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32662))));
			this.ToolbarAboutButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ToolbarAboutButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ToolbarAboutButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ToolbarAboutButton.Name = StringLookup.Get(32577);
			this.ToolbarAboutButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.ToolbarAboutButton.Tag = "";
			this.ToolbarAboutButton.ToolTipText = StringLookup.Get(21216);
			this.ToolbarAboutButton.Visible = false;
			this.ToolbarAboutButton.Click += new System.EventHandler(this.OnToolbarAboutButtonClick);
			// 
			// ToolbarExitButton
			// 
			this.ToolbarExitButton.AutoSize = false;
			this.ToolbarExitButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ToolbarExitButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32610))));
			this.ToolbarExitButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ToolbarExitButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ToolbarExitButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ToolbarExitButton.Name = StringLookup.Get(32541);
			this.ToolbarExitButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.ToolbarExitButton.Tag = "";
			this.ToolbarExitButton.ToolTipText = StringLookup.Get(16749);
			this.ToolbarExitButton.Visible = false;
			this.ToolbarExitButton.Click += new System.EventHandler(this.OnToolbarExitButtonClick);
			// 
			// ReadButton
			// 
			this.ReadButton.AutoSize = false;
			this.ReadButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ReadButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32574))));
			this.ReadButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ReadButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ReadButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ReadButton.Name = StringLookup.Get(32464);
			this.ReadButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.ReadButton.Tag = StringLookup.Get(29334);
			this.ReadButton.ToolTipText = StringLookup.Get(32508);
			this.ReadButton.Click += new System.EventHandler(this.OnReadButtonClick);
			// 
			// WriteButton
			// 
			this.WriteButton.AutoSize = false;
			this.WriteButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.WriteButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32394))));
			this.WriteButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.WriteButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.WriteButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.WriteButton.Name = StringLookup.Get(32431);
			this.WriteButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.WriteButton.Tag = StringLookup.Get(29334);
			this.WriteButton.ToolTipText = StringLookup.Get(25846);
			this.WriteButton.Click += new System.EventHandler(this.OnWriteButtonClick);
			// 
			// StopButton
			// 
			this.StopButton.AutoSize = false;
			this.StopButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.StopButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32330))));
			this.StopButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.StopButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.StopButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.StopButton.Name = StringLookup.Get(32367);
			this.StopButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.StopButton.Tag = StringLookup.Get(29334);
			this.StopButton.ToolTipText = StringLookup.Get(29795);
			this.StopButton.Click += new System.EventHandler(this.OnStopButtonClick);
			// 
			// CompareButton
			// 
			this.CompareButton.AutoSize = false;
			this.CompareButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.CompareButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(32266))));
			this.CompareButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.CompareButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.CompareButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.CompareButton.Name = StringLookup.Get(32289);
			this.CompareButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.CompareButton.Tag = StringLookup.Get(29334);
			this.CompareButton.ToolTipText = StringLookup.Get(31182);
			this.CompareButton.Click += new System.EventHandler(this.OnCompareButtonClick);
			// 
			// MiddleToolbarSeparator
			// 
			this.MiddleToolbarSeparator.Margin = new System.Windows.Forms.Padding(8, 0, 8, 0);
			this.MiddleToolbarSeparator.Name = StringLookup.Get(31188);
			this.MiddleToolbarSeparator.Size = new System.Drawing.Size(6, NumberLookup.GetInt(87));
			this.MiddleToolbarSeparator.Tag = "";
			// 
			// OpenWorkspaceButton
			// 
			this.OpenWorkspaceButton.AutoSize = false;
			this.OpenWorkspaceButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.OpenWorkspaceButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.OpenWorkspaceButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.OpenWorkspaceButton.Name = StringLookup.Get(31217);
			this.OpenWorkspaceButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.OpenWorkspaceButton.Text = StringLookup.Get(31110);
			this.OpenWorkspaceButton.Click += new System.EventHandler(this.OnOpenWorkspaceButtonClick);
			// 
			// RemoteSessionsButton
			// 
			this.RemoteSessionsButton.AutoSize = false;
			this.RemoteSessionsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.RemoteSessionsButton.Enabled = false;
			this.RemoteSessionsButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(31133))));
			this.RemoteSessionsButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.RemoteSessionsButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.RemoteSessionsButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.RemoteSessionsButton.Name = StringLookup.Get(31165);
			this.RemoteSessionsButton.Size = new System.Drawing.Size(NumberLookup.GetInt(224), NumberLookup.GetInt(97));
			this.RemoteSessionsButton.Tag = StringLookup.Get(29334);
			// 
			// DownloadMenuButton
			// 
			this.DownloadMenuButton.AutoSize = false;
			this.DownloadMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.DownloadMenuButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(31047))));
			this.DownloadMenuButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.DownloadMenuButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.DownloadMenuButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.DownloadMenuButton.Name = StringLookup.Get(31077);
			this.DownloadMenuButton.Size = new System.Drawing.Size(NumberLookup.GetInt(224), NumberLookup.GetInt(97));
			this.DownloadMenuButton.Tag = StringLookup.Get(29334);
			this.DownloadMenuButton.ToolTipText = StringLookup.Get(30989);
			// 
			// UploadMenuButton
			// 
			this.UploadMenuButton.AutoSize = false;
			this.UploadMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.UploadMenuButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(31017))));
			this.UploadMenuButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.UploadMenuButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.UploadMenuButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.UploadMenuButton.Name = StringLookup.Get(31029);
			this.UploadMenuButton.Size = new System.Drawing.Size(NumberLookup.GetInt(224), NumberLookup.GetInt(97));
			this.UploadMenuButton.Tag = StringLookup.Get(29334);
			this.UploadMenuButton.ToolTipText = StringLookup.Get(30939);
			// 
			// TopToolbarSeparator
			// 
			this.TopToolbarSeparator.Margin = new System.Windows.Forms.Padding(8, 0, 8, 0);
			this.TopToolbarSeparator.Name = StringLookup.Get(30948);
			this.TopToolbarSeparator.Size = new System.Drawing.Size(6, NumberLookup.GetInt(87));
			this.TopToolbarSeparator.Tag = StringLookup.Get(29334);
			// 
			// SaveWorkspaceButton
			// 
			this.SaveWorkspaceButton.AutoSize = false;
			this.SaveWorkspaceButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.SaveWorkspaceButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(30862))));
			this.SaveWorkspaceButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.SaveWorkspaceButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.SaveWorkspaceButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.SaveWorkspaceButton.Name = StringLookup.Get(30893);
			this.SaveWorkspaceButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.SaveWorkspaceButton.Tag = StringLookup.Get(29334);
			this.SaveWorkspaceButton.ToolTipText = StringLookup.Get(29204);
			this.SaveWorkspaceButton.Click += new System.EventHandler(this.OnSaveWorkspaceButtonClick);
			// 
			// ConnectMenuButton
			// 
			this.ConnectMenuButton.AutoSize = false;
			this.ConnectMenuButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ConnectMenuButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(30898))));
			this.ConnectMenuButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ConnectMenuButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ConnectMenuButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ConnectMenuButton.Name = StringLookup.Get(30803);
			this.ConnectMenuButton.Size = new System.Drawing.Size(NumberLookup.GetInt(224), NumberLookup.GetInt(97));
			this.ConnectMenuButton.Tag = StringLookup.Get(29334);
			this.ConnectMenuButton.ToolTipText = StringLookup.Get(30842);
			// 
			// ToolbarHelpButton
			// 
			this.ToolbarHelpButton.AutoSize = false;
			this.ToolbarHelpButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ToolbarHelpButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(30839))));
			this.ToolbarHelpButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.ToolbarHelpButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ToolbarHelpButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ToolbarHelpButton.Name = StringLookup.Get(30765);
			this.ToolbarHelpButton.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.ToolbarHelpButton.Tag = StringLookup.Get(29334);
			this.ToolbarHelpButton.ToolTipText = StringLookup.Get(31693);
			this.ToolbarHelpButton.Click += new System.EventHandler(this.OnToolbarHelpButtonClick);
			// 
			// WindowListButton
			// 
			this.WindowListButton.AutoSize = false;
			this.WindowListButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.WindowListButton.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(31710))));
			this.WindowListButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.WindowListButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.WindowListButton.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.WindowListButton.Name = StringLookup.Get(31729);
			this.WindowListButton.Size = new System.Drawing.Size(NumberLookup.GetInt(224), NumberLookup.GetInt(97));
			this.WindowListButton.Tag = StringLookup.Get(29334);
			this.WindowListButton.Text = StringLookup.Get(31642);
			// 
			// DeviceLabel
			// 
			this.DeviceLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.DeviceLabel.AutoSize = false;
			this.DeviceLabel.Font = new System.Drawing.Font(StringLookup.Get(16852), NumberLookup.GetFloat(5), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.DeviceLabel.Image = ((System.Drawing.Image)(resources.GetObject(StringLookup.Get(24151))));
			this.DeviceLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.DeviceLabel.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.DeviceLabel.Name = StringLookup.Get(24190);
			this.DeviceLabel.Size = new System.Drawing.Size(NumberLookup.GetInt(40), NumberLookup.GetInt(97));
			this.DeviceLabel.Text = StringLookup.Get(24067);
			this.DeviceLabel.TextAlign = ((System.Drawing.ContentAlignment)(NumberLookup.GetInt(95)));
			this.DeviceLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay;
			// 
			// StatusLabel
			// 
			this.StatusLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.StatusLabel.AutoSize = false;
			this.StatusLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.StatusLabel.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.StatusLabel.Name = StringLookup.Get(31657);
			this.StatusLabel.Size = new System.Drawing.Size(NumberLookup.GetInt(87), NumberLookup.GetInt(97));
			this.StatusLabel.Text = StringLookup.Get(31676);
			// 
			// ConnectionLabel
			// 
			this.ConnectionLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
			this.ConnectionLabel.Font = new System.Drawing.Font(StringLookup.Get(31669), NumberLookup.GetFloat(17), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ConnectionLabel.Margin = new System.Windows.Forms.Padding(3, 1, 3, 2);
			this.ConnectionLabel.Name = StringLookup.Get(31564);
			this.ConnectionLabel.Size = new System.Drawing.Size(NumberLookup.GetInt(46), NumberLookup.GetInt(94));
			this.ConnectionLabel.Text = StringLookup.Get(31569);
			// 
			// WorkspaceWatcher
			// 
			this.WorkspaceWatcher.EnableRaisingEvents = true;
			this.WorkspaceWatcher.NotifyFilter = System.IO.NotifyFilters.LastWrite;
			this.WorkspaceWatcher.SynchronizingObject = this;
			this.WorkspaceWatcher.Changed += new System.IO.FileSystemEventHandler(this.OnCalibrationFileChanged);
			// 
			// Main
			// 
			this.AllowDrop = true;
			this.AutoScaleDimensions = new System.Drawing.SizeF(NumberLookup.GetFloat(12), NumberLookup.GetFloat(13));
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(NumberLookup.GetInt(202), NumberLookup.GetInt(225));
			this.Controls.Add(this.ContentPanel);
			this.Controls.Add(this.MainToolStrip);
			this.Controls.Add(this.MainMenu);
			this.DoubleBuffered = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject(StringLookup.Get(27734))));
			this.KeyPreview = true;
			this.MainMenuStrip = this.MainMenu;
			this.MinimumSize = new System.Drawing.Size(NumberLookup.GetInt(50), NumberLookup.GetInt(226));
			this.Name = StringLookup.Get(31572);
			this.Text = StringLookup.Get(31572);
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OnFormClosing);
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.OnFormClosed);
			this.Load += new System.EventHandler(this.OnFormLoad);
			this.ResizeBegin += new System.EventHandler(this.OnFormResizeBegin);
			this.ResizeEnd += new System.EventHandler(this.OnFormResizeEnd);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnFormKeyDown);
			this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnFormKeyUp);
			this.Resize += new System.EventHandler(this.OnFormResize);
			this.ContentPanel.ResumeLayout(false);
			this.MainMenu.ResumeLayout(false);
			this.MainMenu.PerformLayout();
			this.MainToolStrip.ResumeLayout(false);
			this.MainToolStrip.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.WorkspaceWatcher)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
