/*
 * Builds and runs the main window: its constructor sets up the workspace, the collection of base
 * forms placed on its pages, the menus and the command-line parameters, and its handlers react to
 * painting, dragging, clipboard paste, menu clicks and closing. Panel appearance lives in the
 * workspace's PanelOptions: PaintBackgroundImage draws it, and HandleWorkspacePanelOptions and
 * ApplyPanelOptions turn its button measures between stored units and pixels of the current
 * home-panel width. RecentFiles serves as a filter: when it is empty, every visible component is
 * offered in both menus, otherwise only those whose form config type name is listed.
 * ProcessCommandLine acts on the parsed arguments, and OnFormClosing and OnFormClosed stop the
 * worker, close the owned windows and end the process.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Threading;
using System.Windows.Forms;

using PubNubMessaging.Core;

using CommonLib;
using CommonLib.Memory;

using M48Lib.Controls;

using ASAP2Lib;

using M48Lib.Communication.Workers;


namespace M48Lib.Forms
{
    public partial class Main
    {
        internal Main()
        {
            // Every collection and field is created before InitializeComponent, so handlers wired
            // by the designer never see null lists.
            IsAdvancedMode = true;
            PageContextMenu = new ContextMenuStrip();
            IniSettings = new M48Lib.WorkspaceSettings.Ini();
            worker = new BaseWorker();
            WorkspaceFileName = "";
            CommandLine = new CommandLineParams();
            RecentFiles = new List<string>();
            autoConnect = AutoConnect.On;
            PendingFiles = new List<string>();
            LastMouseLocation = new Point(0, 0);
            ExpandedNodes = new List<string>();
            SelectedNodes = new List<string>();
            FirmwareVersion = "";
            Messages = new List<string>();
            InitializeComponent();
            // The window takes the icon associated with the file path stored in ccc.
            Icon = System.Drawing.Icon.ExtractAssociatedIcon(AppContext.Environment2.ccc);
            AppContext.gn = new List<string>() { StringLookup.bxn(18018), StringLookup.bxn(27484), StringLookup.bxn(27477), StringLookup.bxn(21091) };
            IsConnected = true;
            workspace = new MyApp.Workspace(true);
            WorkspaceFileName = "";
            IsDirty = false;
            // The base-form collection is built with a null translator; SubscribeBaseFormEvents
            // must run after it exists because it attaches handlers to this instance.
            baseForms = new MyApp.BaseForm.BaseFormCollection(AppContext.Environment2.fe.cdk, AppContext.Environment2.fd.TempPath, (MyApp.Interfaces.ITranslator)null);
            SubscribeBaseFormEvents();
            // When the cdi flag is false, several toolbar and menu entries are hidden and
            // disabled, and three lookup names are put into RecentFiles, which then limits the
            // component menus to those form types; otherwise RecentFiles is emptied so every
            // visible component is offered.
            if (!AppContext.Environment2.fe.cdi)
            {
                GoSeparator.Visible = false;
                FindSeparator.Visible = false;
                ReadButton.Visible = false;
                ReadButton.Enabled = false;
                NewMenuItem.Visible = false;
                NewMenuItem.Enabled = false;
                CloseMenuItem.Visible = false;
                CloseMenuItem.Enabled = false;
                RecentMenuItem.Visible = false;
                RecentMenuItem.Enabled = false;
                ExitMenuItem.Visible = false;
                ExitMenuItem.Enabled = false;
                DeleteMenuItem.Visible = false;
                DeleteMenuItem.Enabled = false;
                RemoteConnectMenuItem.Visible = false;
                RemoteConnectMenuItem.Enabled = false;
                ChatMenuItem.Visible = false;
                ChatMenuItem.Enabled = false;
                ViewSeparatorBottom.Visible = false;
                RecentFiles.Add(StringLookup.bxn(27500));
                RecentFiles.Add(StringLookup.bxn(27518));
                RecentFiles.Add(StringLookup.bxn(27397));
            }
            else
            {
                RecentFiles.Clear();
            }
            if (!IsConnected)
            {
                FindMenuItem.Visible = false;
                FindMenuItem.Enabled = false;
                SaveWorkspaceButton.Visible = false;
                SaveWorkspaceButton.Enabled = false;
            }
            // Environment.GetCommandLineArgs puts the executable path first, so the parser
            // receives the full argument array, and this replaces the empty CommandLineParams made
            // at the top of the constructor.
            InitializePubnub();
            string[] args = Environment.GetCommandLineArgs();
            CommandLine = new CommandLineParams(args);
            SetModified(false);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
        }

        /// <summary>
        /// Writes the size to the ini settings only while the sections form is visible, so size
        /// events raised while it is hidden leave the stored value unchanged; each change is saved
        /// at once.
        /// </summary>
        private void SaveSectionFormSize(object sender, EventArgs e)
        {
            if (sectionsForm.Visible)
            {
                IniSettings.SectionFormSize = sectionsForm.Size;
                IniSettings.Save();
            }
        }

        /// <summary>
        /// Same rule as the size handler: the location is stored and saved only while the sections
        /// form is visible.
        /// </summary>
        private void SaveSectionFormLocation(object sender, EventArgs e)
        {
            if (sectionsForm.Visible)
            {
                IniSettings.SectionFormLocation = sectionsForm.Location;
                IniSettings.Save();
            }
        }

        /// <summary>
        /// Keeps the persisted set of expanded node labels in step with the tree, saving after each
        /// change, so expansion state survives a restart.
        /// </summary>
        void OnSectionNodeCollapsed(object sender, ASAP2_SectionsForm.NodeCollapsedEventArgs e)
        {
            IniSettings.SectionsFormExpandedNodes.Remove(e.Label);
            IniSettings.Save();
        }

        void OnSectionNodeExpanded(object sender, ASAP2_SectionsForm.NodeExpandedEventArgs e)
        {
            IniSettings.SectionsFormExpandedNodes.Add(e.Label);
            IniSettings.Save();
        }

        /// <summary>
        /// Turns the dropped data into ASAP2 tree nodes; a null result means the drop carried
        /// nothing usable and nothing is created. The drop point arrives in screen coordinates and
        /// is mapped into the sender's client area, which requires the sender to be a ButtonPanel;
        /// the new form is placed there, scaled to the content panel width.
        /// </summary>
        private void OnWorkspaceDragDrop(object sender, DragEventArgs e)
        {
            ASAP2_SectionsForm.TreeNodes nodes = MyApp.BaseForm.BaseForm.DragEventArgsToASAP2TreeNodes(e);
            if (null != nodes)
            {
                Point loc = ((ButtonPanel)sender).PointToClient(new Point(e.X, e.Y));
                baseForms.CreateBaseForm(nodes.ToArray(), loc, ContentPanel.Width);
            }
        }

        private void OnWorkspaceDragEnter(object sender, DragEventArgs e)
        {
            // Every drag entering the workspace is accepted as a copy, so the DragDrop handler
            // decides whether the data is usable.
            e.Effect = DragDropEffects.Copy;
        }

        /// <summary>
        /// Flags the selected page as scrolling and invalidates the panel, which makes
        /// OnWorkspacePanelPaint repaint the background and then the base forms.
        /// </summary>
        void OnBaseFormScrolled(object sender, EventArgs e)
        {
            baseForms.SetScrollInProgressFlag(baseForms.SelectedPageKey);
            workspacePanel.Invalidate();
        }

        /// <summary>
        /// Fills the rectangle with the back colour first, so any area the image leaves uncovered
        /// shows that colour, then draws the image by its layout; None, or a layout with no case
        /// here, draws nothing more.
        /// </summary>
        private void PaintBackgroundImage(Graphics theGraphics, Rectangle theRctangle, MyApp.Workspace.PanelOptions panelOptions)
        {
            using (SolidBrush backBrush = new SolidBrush(panelOptions.BackColor))
                theGraphics.FillRectangle(backBrush, theRctangle);
            if (null != panelOptions.BackgroundImage)
            {
                Bitmap background = panelOptions.BackgroundImage;
                switch (panelOptions.BackgroundImageLayout)
                {
                    case ImageLayout.Stretch:
                        theGraphics.DrawImage(panelOptions.BackgroundImage, theRctangle);
                        break;
                    case ImageLayout.Zoom:
                        {
                            // Zoom keeps the aspect ratio. For a 400x200 image (ratio 2) in a
                            // 600x400 area, the width fits (600x300), centred at Y 50; in a
                            // 600x200 area the height of 300 is too tall, so it becomes 200x400
                            // wide, centred at X 100.
                            float _ratio = (float)background.Width / (float)background.Height;
                            RectangleF r = new RectangleF();
                            r.Width = (float)theRctangle.Width;
                            r.Height = r.Width / _ratio;
                            if (0 < r.Height - theRctangle.Height)
                            {
                                r.Height = theRctangle.Height;
                                r.Width = r.Height * _ratio;
                                r.X = (theRctangle.Width - r.Width) / 2f;
                                r.Y = 0f;
                            }
                            else
                            {
                                r.X = 0f;
                                r.Y = (theRctangle.Height - r.Height) / 2f;
                            }
                            theGraphics.DrawImage(panelOptions.BackgroundImage, r);
                        }
                        break;
                    case ImageLayout.Center:
                        {
                            Bitmap bmp = panelOptions.BackgroundImage;
                            RectangleF rf = new RectangleF();
                            // The offsets use integer division, so an odd gap drops the half
                            // pixel: a 201-wide image in a 500-wide area starts at X 149; an image
                            // larger than the area gets a negative offset and is cropped evenly on
                            // both sides.
                            rf.X = (theRctangle.Width - bmp.Width) / 2;
                            rf.Y = (theRctangle.Height - bmp.Height) / 2;
                            rf.Width = bmp.Width;
                            rf.Height = bmp.Height;
                            theGraphics.DrawImage(panelOptions.BackgroundImage, rf);
                        }
                        break;
                    case ImageLayout.Tile:
                        {
                            Bitmap bmp = panelOptions.BackgroundImage;
                            float pos_x = 0f;
                            float pos_y = 0f;
                            // Column and row counts come from this form's ClientRectangle, rounded
                            // up so the last partial tile is still drawn: a width of 1000 with
                            // 300-wide tiles gives ceil(3.33) = 4 columns.
                            for (int by_x = 0; by_x < Math.Ceiling((float)ClientRectangle.Width / bmp.Width); by_x++)
                            {
                                // The Y position restarts at the top for each column, while X
                                // advances one tile width after the column is done.
                                pos_y = 0f;
                                for (int by_y = 0; by_y < Math.Ceiling((float)this.ClientRectangle.Height / bmp.Height); by_y++)
                                {
                                    theGraphics.DrawImage(panelOptions.BackgroundImage, new RectangleF(pos_x, pos_y, bmp.Width, bmp.Height));
                                    pos_y += bmp.Height;
                                }
                                pos_x += bmp.Width;
                            }
                        }
                        break;
                    case ImageLayout.None:
                        break;
                }
            }
        }

        private void OnHomePanelPaint(object sender, PaintEventArgs e)
        {
            MyApp.Workspace.PanelOptions _workspacePanelOptions;
            M48Lib.Controls.HomePanel _homePanel;
            {
                _workspacePanelOptions = workspace.WorkspacePanelOptions;
                _homePanel = (M48Lib.Controls.HomePanel)sender;
            }
            // The home panel shows the background only when the options ask for it; otherwise it
            // keeps its own default painting.
            if (_workspacePanelOptions.DrawBackgroundImageInHomePanel)
            {
                PaintBackgroundImage(e.Graphics, _homePanel.ClientRectangle, _workspacePanelOptions);
            }
        }

        private void OnWorkspacePanelPaint(object sender, PaintEventArgs e)
        {
            M48Lib.Controls.WorkspacePanel _workspacePanel;
            MyApp.Workspace.PanelOptions _workspacePanelOptions;
            {
                _workspacePanelOptions = workspace.WorkspacePanelOptions;
                _workspacePanel = (M48Lib.Controls.WorkspacePanel)sender;
            }
            // The background is drawn before the base forms of the selected page, so the forms
            // appear on top of it.
            PaintBackgroundImage(e.Graphics, _workspacePanel.ClientRectangle, _workspacePanelOptions);
            baseForms.PaintBaseForms(baseForms.SelectedPageKey);
        }

        private void OnWorkspaceMouseDown(object sender, MouseEventArgs e)
        {
            // A right click stores its location so the context menu's insert and paste entries
            // place new forms where the menu was opened.
            if (MouseButtons.Right == e.Button)
            {
                LastMouseLocation = e.Location;
                PageContextMenu.Show((WorkspacePanel)sender, e.Location);
            }
        }

        private void OnCompItemMenuClick(object sender, EventArgs e)
        {
            // The component item was stored in the menu item's Tag by BuildContextMenu; after use
            // the stored location goes back to the origin, so a stale click point is not reused.
            baseForms.CreateBaseForm((MyApp.Comp.CompItem)((ToolStripMenuItem)sender).Tag, ContentPanel.Width, LastMouseLocation);
            LastMouseLocation = new Point(0, 0);
        }

        private void OnPasteClick(object sender, EventArgs e)
        {
            try
            {
                // The clipboard text must deserialize into a form config collection; empty or
                // foreign clipboard text makes the deserializer throw, and the message is shown
                // instead of anything being pasted.
                MyApp.FormConfig.FormConfigCollection formConfigCollection = MyApp.Utils.Common.Deserialize<MyApp.FormConfig.FormConfigCollection>(Clipboard.GetText());
                baseForms.AddCopied(formConfigCollection, LastMouseLocation, ContentPanel.Width);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void OnPasteAtOriginClick(object sender, EventArgs e)
        {
            try
            {
                MyApp.FormConfig.FormConfigCollection formConfigCollection = MyApp.Utils.Common.Deserialize<MyApp.FormConfig.FormConfigCollection>(Clipboard.GetText());
                // Same as plain paste but always at the top-left origin, ignoring where the menu
                // was opened.
                baseForms.AddCopied(formConfigCollection, new Point(0, 0), ContentPanel.Width);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void OnPasteWithOptionsClick(object sender, EventArgs e)
        {
            try
            {
                MyApp.FormConfig.FormConfigCollection formConfigCollection = MyApp.Utils.Common.Deserialize<MyApp.FormConfig.FormConfigCollection>(Clipboard.GetText());
                // The user's answer to the confirmation becomes the pinned flag, and this overload
                // takes no location.
                bool _shouldBePinned = AppContext.ConfirmAction(StringLookup.bxn(27413));
                baseForms.AddCopied(formConfigCollection, ContentPanel.Width, _shouldBePinned);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void OnCollectLabelsClick(object sender, EventArgs e)
        {
            // Collects the text for the selected page into a temp file and opens it through the
            // shell with the program associated with its extension. The timestamp in the name
            // keeps runs from overwriting each other, and Path.GetTempPath already ends with a
            // separator, so plain concatenation is enough; a write or launch failure is reported
            // and not thrown.
            string text = baseForms.CollectLabels(baseForms.SelectedPageKey);
            // Create a temp file name
            String tempFile = Path.GetTempPath() + StringLookup.bxn(27339) + DateTime.Now.ToString(StringLookup.bxn(16543)) + StringLookup.bxn(16571);
            try
            {
                File.WriteAllText(tempFile, text);
                Process.Start(tempFile);
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
        }

        private void OnGenDepItemsClick(object sender, EventArgs e)
        {
            // Same temp-file flow as the label collector, but with the dependent-items text and a
            // different name prefix.
            string text = baseForms.GenDepItems(baseForms.SelectedPageKey);
            // Create a temp file name
            String tempFile = Path.GetTempPath() + StringLookup.bxn(27331) + DateTime.Now.ToString(StringLookup.bxn(16543)) + StringLookup.bxn(16571);
            try
            {
                File.WriteAllText(tempFile, text);
                Process.Start(tempFile);
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
        }

        private void OnRefreshClick(object sender, EventArgs e)
        {
            baseForms.RefreshData();
        }

        private void PopulateDropDownMenu()
        {
            // Components are sorted by form config type name and filtered like the context menu;
            // items are appended to the connect button's drop-down without clearing what is
            // already there.
            foreach (MyApp.Comp.CompItem ci in MyApp.Comp.CompHelper.CompItems.OrderBy(ci => ci.FormConfigType.Name).ToList())
            {
                if (ci.MenuInfo.Visible)
                {
                    bool _allowed = false;
                    // An empty RecentFiles lets every visible component through; otherwise only
                    // those whose form config type name is in the list.
                    if (RecentFiles.Count == 0)
                    {
                        _allowed = true;
                    }
                    else if (RecentFiles.IndexOf(ci.FormConfigType.Name) >= 0)
                    {
                        _allowed = true;
                    }
                    if (!_allowed)
                    {
                        continue;
                    }
                    ToolStripMenuItem m_tsddbAddForm = new ToolStripMenuItem(ci.MenuInfo.Text);
                    m_tsddbAddForm.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point);
                    m_tsddbAddForm.Image = ci.MenuInfo.Image;
                    m_tsddbAddForm.ImageScaling = ToolStripItemImageScaling.None;
                    // The component travels in Tag so OnDropDownItemClick can create its form
                    // without another lookup.
                    m_tsddbAddForm.Click += new EventHandler(OnDropDownItemClick);
                    m_tsddbAddForm.Tag = ci;
                    ConnectMenuButton.DropDownItems.Add(m_tsddbAddForm);
                }
            }
        }

        private void OnDropDownItemClick(object sender, EventArgs e)
        {
            baseForms.CreateBaseForm((MyApp.Comp.CompItem)((ToolStripMenuItem)sender).Tag, ContentPanel.Width);
        }

        private void BuildContextMenu()
        {
            // Clears first, so each rebuild replaces the whole menu instead of adding to it.
            ToolStripItemCollection items = PageContextMenu.Items;
            items.Clear();
            ToolStripMenuItem insertFiledIntoOpenPage = new ToolStripMenuItem(StringLookup.bxn(27357));
            // Here the order is by menu text rather than by type name, with the same
            // visible-and-allowed filter as the drop-down.
            foreach (MyApp.Comp.CompItem ci in MyApp.Comp.CompHelper.CompItems.OrderBy(ci => ci.MenuInfo.Text).ToList())
            {
                if (!ci.MenuInfo.Visible)
                {
                    continue;
                }
                bool _allowed = false;
                if (RecentFiles.Count == 0)
                {
                    _allowed = true;
                }
                else if (RecentFiles.IndexOf(ci.FormConfigType.Name) >= 0)
                {
                    _allowed = true;
                }
                if (!_allowed)
                {
                    continue;
                }
                ToolStripMenuItem menuItem = new ToolStripMenuItem(ci.MenuInfo.Text);
                menuItem.Click += new EventHandler(OnCompItemMenuClick);
                menuItem.Tag = ci;
                insertFiledIntoOpenPage.DropDownItems.Add(menuItem);
            }
            // With no allowed component, the insert submenu stays in the menu but is disabled.
            if (insertFiledIntoOpenPage.HasDropDownItems)
            {
                insertFiledIntoOpenPage.Enabled = true;
            }
            else
            {
                insertFiledIntoOpenPage.Enabled = false;
            }
            items.Add(insertFiledIntoOpenPage);
            // The same lookup text entry is added between each group of commands.
            items.Add(StringLookup.bxn(19724));
            items.Add(StringLookup.bxn(27371), null, CopyMarkedForms);
            items.Add(StringLookup.bxn(27272), null, OnPasteClick);
            items.Add(StringLookup.bxn(27282), null, OnPasteAtOriginClick);
            items.Add(StringLookup.bxn(27312), null, OnPasteWithOptionsClick);
            items.Add(StringLookup.bxn(19724));
            items.Add(StringLookup.bxn(27082), null, DeleteMarkedForms);
            items.Add(StringLookup.bxn(19724));
            items.Add(StringLookup.bxn(27241), null, OnCollectLabelsClick);
            items.Add(StringLookup.bxn(27263), null, OnGenDepItemsClick);
            items.Add(StringLookup.bxn(19724));
            items.Add(StringLookup.bxn(27140), null, OnWorkspacePanelOptionsClick);
        }

        public void HandleWorkspacePanelOptions(MyApp.Workspace.PanelOptions o_src)
        {
            // Edits happen on a copy, so the workspace options stay unchanged until the dialog
            // raises OptionsChanged.
            MyApp.Workspace.PanelOptions panelOptionsSrc = o_src;
            MyApp.Workspace.PanelOptions panelOptions = new MyApp.Workspace.PanelOptions();
            string[] fieldsToCopy = null;
            Reflection.CopyProperties(panelOptionsSrc, panelOptions, fieldsToCopy);
            // Convert (WCH 640) to current panel width
            panelOptions.ButtonsMarginLeft = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsMarginLeft, homePanel.Width);
            panelOptions.ButtonsMarginTop = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsMarginTop, homePanel.Width);
            panelOptions.ButtonsHorizontalSpacing = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsHorizontalSpacing, homePanel.Width);
            panelOptions.ButtonsVerticalSpacing = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsVerticalSpacing, homePanel.Width);
            panelOptions.ButtonsBorderSize = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsBorderSize, homePanel.Width);
            panelOptions.ButtonsKeyFont = MyApp.FormConfig.FormConfigBase.GetControlFont(panelOptions.ButtonsKeyFont, homePanel.Width);
            panelOptions.ButtonsTitleFont = MyApp.FormConfig.FormConfigBase.GetControlFont(panelOptions.ButtonsTitleFont, homePanel.Width);
            // Show the options dialog
            MyApp.Forms.WindowOptionsForm dialog = new MyApp.Forms.WindowOptionsForm(panelOptions);
            // The dialog opens at the cursor but is pushed back to fit the working area: with the
            // cursor at X 1800, a 300-wide dialog and a 1920-wide working area, 2100 exceeds 1920,
            // so X becomes 1620.
            Point _optionsLocation = Cursor.Position;
            System.Drawing.Size ds = dialog.Size;
            Screen _screen = Screen.FromControl(this);
            if ((_optionsLocation.X + ds.Width) > _screen.WorkingArea.Width)
            {
                _optionsLocation.X = _screen.WorkingArea.Width - ds.Width;
            }
            if ((_optionsLocation.Y + ds.Height) > _screen.WorkingArea.Height)
            {
                _optionsLocation.Y = _screen.WorkingArea.Height - ds.Height;
            }
            dialog.Location = _optionsLocation;
            // On each change the pixel values are turned back to stored units, UpgradeValue 2
            // marks them as stored units, and the copy is written back into the source object
            // before the home panel is refreshed.
            dialog.OptionsChanged += new MyApp.Forms.WindowOptionsForm.OptionsChangedEventHandler((object _sender, MyApp.Forms.WindowOptionsForm.OptionsChangedEventArgs _e) =>
            {
                // Convert from current panel width to (WCH 640)
                panelOptions.ButtonsMarginLeft = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsMarginLeft, homePanel.Width);
                panelOptions.ButtonsMarginTop = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsMarginTop, homePanel.Width);
                panelOptions.ButtonsHorizontalSpacing = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsHorizontalSpacing, homePanel.Width);
                panelOptions.ButtonsVerticalSpacing = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsVerticalSpacing, homePanel.Width);
                panelOptions.ButtonsBorderSize = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsBorderSize, homePanel.Width);
                panelOptions.ButtonsKeyFont = MyApp.FormConfig.FormConfigBase.GetConfigFont(panelOptions.ButtonsKeyFont, homePanel.Width);
                panelOptions.ButtonsTitleFont = MyApp.FormConfig.FormConfigBase.GetConfigFont(panelOptions.ButtonsTitleFont, homePanel.Width);
                panelOptions.UpgradeValue = 2;
                Reflection.CopyProperties(panelOptions, panelOptionsSrc, null);
                ApplyPanelOptions();
            });
            dialog.ShowDialog(this);
        }

        private void ApplyPanelOptions()
        {
            // Reads the workspace's options directly and does nothing while the home panel does
            // not exist yet.
            MyApp.Workspace.PanelOptions panelOptions = workspace.WorkspacePanelOptions;
            M48Lib.Controls.HomePanel _homePanel = homePanel;
            if (_homePanel != null)
            {
                string[] fieldsToCopy = new string[3];
                fieldsToCopy[0] = StringLookup.bxn(27159);
                fieldsToCopy[1] = StringLookup.bxn(27169);
                fieldsToCopy[2] = StringLookup.bxn(27185);
                // Only the three named properties are copied onto the panel by reflection; the
                // button measures are handled below because they need scaling.
                Reflection.CopyProperties(panelOptions, _homePanel, fieldsToCopy);
                // If panelOptions UpgradeValue == 0 --> Set ButtonsXxx using WCH 640
                if (panelOptions.UpgradeValue == 0)
                {
                    homePanel.ButtonsMarginLeft = (int)panelOptions.ButtonsMarginLeft;
                    homePanel.ButtonsMarginTop = (int)panelOptions.ButtonsMarginTop;
                    homePanel.ButtonsHorizontalSpacing = (int)panelOptions.ButtonsHorizontalSpacing;
                    homePanel.ButtonsVerticalSpacing = (int)panelOptions.ButtonsVerticalSpacing;
                    homePanel.ButtonsBorderSize = (int)panelOptions.ButtonsBorderSize;
                    homePanel.ButtonsKeyFont = panelOptions.ButtonsKeyFont;
                    homePanel.ButtonsTitleFont = panelOptions.ButtonsTitleFont;
                    // Convert from current panel width to (WCH 640)
                    panelOptions.ButtonsMarginLeft = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsMarginLeft, homePanel.Width);
                    panelOptions.ButtonsMarginTop = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsMarginTop, homePanel.Width);
                    panelOptions.ButtonsHorizontalSpacing = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsHorizontalSpacing, homePanel.Width);
                    panelOptions.ButtonsVerticalSpacing = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsVerticalSpacing, homePanel.Width);
                    panelOptions.ButtonsBorderSize = MyApp.FormConfig.FormConfigBase.GetConfigCoord(panelOptions.ButtonsBorderSize, homePanel.Width);
                    panelOptions.ButtonsKeyFont = MyApp.FormConfig.FormConfigBase.GetConfigFont(panelOptions.ButtonsKeyFont, homePanel.Width);
                    panelOptions.ButtonsTitleFont = MyApp.FormConfig.FormConfigBase.GetConfigFont(panelOptions.ButtonsTitleFont, homePanel.Width);
                    panelOptions.UpgradeValue = 1;
                }
                else
                {
                    // If panelOptions UpgradeValue != 0 --> Set ButtonsXxx using current panel width
                    homePanel.ButtonsMarginLeft = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsMarginLeft, homePanel.Width);
                    homePanel.ButtonsMarginTop = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsMarginTop, homePanel.Width);
                    homePanel.ButtonsHorizontalSpacing = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsHorizontalSpacing, homePanel.Width);
                    homePanel.ButtonsVerticalSpacing = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsVerticalSpacing, homePanel.Width);
                    homePanel.ButtonsBorderSize = MyApp.FormConfig.FormConfigBase.GetControlCoord(panelOptions.ButtonsBorderSize, homePanel.Width);
                    homePanel.ButtonsKeyFont = MyApp.FormConfig.FormConfigBase.GetControlFont(panelOptions.ButtonsKeyFont, homePanel.Width);
                    homePanel.ButtonsTitleFont = MyApp.FormConfig.FormConfigBase.GetControlFont(panelOptions.ButtonsTitleFont, homePanel.Width);
                }
                // The page buttons are rebuilt after either branch so the new measures take
                // effect.
                RefreshPageButtons();
            }
        }

        /// <summary>
        /// Returns true whenever an error was shown or a service was started; with no service
        /// requested, it returns whether a workspace file was opened. Checks run in order and the
        /// first failure stops the rest.
        /// </summary>
        private bool ProcessCommandLine()
        {
            bool _workspaceFileOK = false;
            if (CommandLineParams.ErrorType.OK != CommandLine.Error)
            {
                AppContext.ShowError(CommandLine.Error.ToString());
                return true;
            }
            if (!String.IsNullOrEmpty(CommandLine.WorkspaceFile))
            {
                if (!File.Exists(CommandLine.WorkspaceFile))
                {
                    AppContext.ShowError(StringLookup.bxn(30151));
                    return true;
                }
                else
                {
                    if (!OpenWorkspace(CommandLine.WorkspaceFile))
                    {
                        AppContext.ShowError(StringLookup.bxn(30164));
                        return true;
                    }
                    _workspaceFileOK = true;
                }
            }
            // The map is looked up in the current workspace, so it must be opened first; without a
            // workspace argument the search uses the workspace made in the constructor, and a name
            // not found there is an error.
            CommonLib.Memory.Map memoryMap = null;
            if (!String.IsNullOrEmpty(CommandLine.MemoryMap))
            {
                memoryMap = workspace.MemoryMaps.FindByName(CommandLine.MemoryMap);
                if (null == memoryMap)
                {
                    AppContext.ShowError(StringLookup.bxn(30180));
                    return true;
                }
            }
            // Program and memory-compare run with the map found above, which is still null when no
            // map was given; connect reuses the toolbar's click handler.
            switch (CommandLine.Service)
            {
                case CommandLineParams.ServiceType.NONE:
                    return _workspaceFileOK;
                case CommandLineParams.ServiceType.PROGRAM:
                    DownloadFile(CommandLine.InputFile, memoryMap);
                    break;
                case CommandLineParams.ServiceType.MEM_COMPARE:
                    UploadMap(memoryMap);
                    break;
                case CommandLineParams.ServiceType.CONNECT:
                    OnConnectClick(this, new EventArgs());
                    break;
                default:
                    break;
            }
            return true;
        }

        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            // A refused exit cancels the close before anything is torn down.
            if (!ConfirmExit())
            {
                e.Cancel = true;
                return;
            }
            e.Cancel = false;
            if (worker != null)
            {
                // A busy worker is asked to cancel and given a fixed delay to stop before the
                // windows it may use are closed.
                if (worker.IsBusy())
                {
                    worker.Cancel();
                    Thread.Sleep(NumberLookup.bxr(54));
                }
            }
            try
            {
                // Each owned window is closed, disposed and nulled in its own try block, so a
                // failure in one step still lets the remaining cleanup run.
                if (null != sectionsForm)
                {
                    sectionsForm.Close();
                    sectionsForm.Dispose();
                    sectionsForm = null;
                }
            }
            catch (Exception)
            {
                // OK
            }
            try
            {
                UnsubscribeBaseFormEvents();
            }
            catch (Exception)
            {
                // OK
            }
            try
            {
                if (previewForm != null)
                {
                    previewForm.Close();
                    previewForm.Dispose();
                    previewForm = null;
                }
            }
            catch (Exception)
            {
                // OK
            }
            try
            {
                CloseFindWindow();
            }
            catch (Exception)
            {
                // OK
            }
            try
            {
                CloseChatWindow();
            }
            catch (Exception)
            {
                // OK
            }
        }

        private void OnFormClosed(object sender, FormClosedEventArgs e)
        {
            // IsAdvancedMode is set true in the constructor. When a console can be attached, the
            // startup state is written to it and a key sequence is sent; the console is then
            // detached and the process exits with StartupStateValue as its exit code, so nothing
            // after this call runs.
            if (IsAdvancedMode)
            {
                if (AppContext.TryAttachConsole(-1))
                {
                    System.Console.WriteLine(StringLookup.bxn(30091) + StartupStateValue.ToString());
                    SendKeys.SendWait(StringLookup.bxn(30087));
                }
                AppContext.DetachConsole();
                Environment.Exit(StartupStateValue);
            }
        }

        private void OnFormKeyDown(object sender, KeyEventArgs e)
        {
        }
    }
}
