/*
 * Base user control for the application's floating data windows: a title bar (id, "?" help mark,
 * title, unit, close "x"), a content panel that subclasses fill, and a bottom-right resize grip.
 * Look, position, size and page membership are read from and written to the IFormConfig in Config.
 * The control does not move, resize, copy or delete itself; mouse and menu actions raise events
 * such as FormMoved, FormResized, FormCopied, FormDeleted and PageKeyChanged for the host to act
 * on. Virtual hooks let subclasses collect and restore measurement, adjustable, map-vector and
 * calibration values, and the base versions return empty collections or do nothing. Loading and
 * RestoreInProgress keep layout and node changes from being reported while a saved state is being
 * applied.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using BrightIdeasSoftware;
using M48Lib.Communication.Data;
using MyApp.Calibration2;
using MyApp.Forms;
using MyApp.FormConfig;
using MyApp.Help;
using MyApp.Utils;
using MyApp.MeasurementValue;
using MyApp.Interfaces;
using ASAP2Lib;
using System.Drawing;
using MyApp.Actions;
using System.ComponentModel;
using static ASAP2Lib.ASAP2_SectionsForm;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
  public partial class BaseForm : UserControl
  {
    #region components and settings
    /// <summary>
    /// Marker appended to a displayed value that has been edited but not yet written;
    /// ClearModSuffix strips it again once the written value matches.
    /// </summary>
    public const string MOD_SUFFIX = "*";
    protected const string WINDOW_OPTIONS_MENU_TEXT = "Options...";
    /// <summary>
    /// Border color used while the form is marked; FormMarked and the BorderColor setter choose
    /// between this and Config.BorderColor_. It is a mutable static, so changing it affects every
    /// BaseForm.
    /// </summary>
    public static Color MARKED_BACK_COLOR = Color.Red;
    public const bool NO_SCROLL_DISABLED = true;
    #endregion
    #region private local variables
    /// <summary>
    /// Time of the last SetScrollInProgress call; IsScrollInProgress compares against it so that
    /// location changes caused by scrolling are not stored as user moves.
    /// </summary>
    private DateTime _scroll_stop_time;
    private Point _location_last;
    private bool _restore_in_progress;
    /// <summary>
    /// Scroll-independent location written by BaseForm_LocationChanged after each real move.
    /// </summary>
    private Point _target_location;
    private IFormConfig _config;
    private AdjustableToReadCollection _adjustables_to_read;
    private AdjustableToWriteCollection _adjustables_to_write;
    private MapVectorToReadCollection _map_vectors_to_read;
    private MapVectorToWriteCollection _map_vectors_to_write;
    private MeasurementToWriteCollection _measurements_to_write;
    /// <summary>
    /// Point inside the title label or resize grip where the left button went down; drag and resize
    /// deltas are measured from it.
    /// </summary>
    private Point _mouse_pos_last = new Point(0, 0);
    /// <summary>
    /// Shared by drag and resize: set on left button down on either the title label or the grip,
    /// cleared on mouse up.
    /// </summary>
    private bool _mouse_down;
    private IContainer components;
    private TableLayoutPanel tableLayoutPanel1;
    protected Panel panelBase;
    private TableLayoutPanel tableLayoutPanel2;
    protected Label labelTitleMain;
    private PictureBox pictureBoxReSize;
    protected Label labelTitleId;
    protected Label labelTitleUnit;
    private Label label2;
    private Label labelClose;
    /// <summary>
    /// While true, SizeChanged and LocationChanged do not write to Config or raise AspectModified.
    /// </summary>
    private bool _loading = false;
    /// <summary>
    /// Set by DisableContextMenu; label_mouse_up then never shows contextMenuStrip1.
    /// </summary>
    private bool _context_menu_disabled = false;
    private ContextMenuStrip contextMenuStrip1;
    /// <summary>
    /// One checkable item per page in the "Forms" submenu, kept in page order so index i
    /// corresponds to the i-th page from PageUtilities.PAGE_START.
    /// </summary>
    private List<ToolStripMenuItem> _pageKeyMenuToolStripItems;
    private ToolStripMenuItem _menuMain_CopyEntireForm;
    private ToolStripMenuItem _menuMain_DeleteForm;
    #endregion
    #region public local variables
    protected string _temp_folder;
    private bool _has_error;
    private string _inner_error_msg;
    protected ASAP2 _current_asap2;
    protected ITranslator _translator;
    #endregion
    #region virtual get height fuctions
    public virtual int GetEstimatedHeight() => 0;
    public virtual int GetHeaderHeight() => 0;
    public virtual int GetRowHeight() => 0;
    #endregion
    #region get size of UI components
    /// <summary>
    /// Half the width difference between the control and its content panel. With the designer sizes
    /// (211 wide, panel 207) this is 2, matching the 2-pixel Padding.
    /// </summary>
    public int CalculatedBorderSize() => (Size.Width - panelBase.Width) / 2;
    /// <summary>
    /// Height left after removing top and bottom borders and the content panel. Designer sizes: 186
    /// - 2*2 - 157 = 25, the absolute height of the title row.
    /// </summary>
    public int TitleBarHeight() => Size.Height - CalculatedBorderSize() * 2 - panelBase.Height;
    public int GetBorderSize() => Padding.Left;
    public int GetTitleHeight() => labelTitleMain.Height;
    #endregion
    #region get default size
    /// <summary>
    /// Default size used when no subclass overrides it.
    /// </summary>
    public virtual Size GetDefaultSize() => new Size(186, 186);
    #endregion
    #region create params
    protected override CreateParams CreateParams
    {
      get
      {
        return base.CreateParams;
      }
    }
    #endregion
    #region handle keyboard events
    /// <summary>
    /// Subclasses get the key first through HandleCmdKey; if it returns true, the base WinForms
    /// processing is skipped for that key.
    /// </summary>
    protected override bool ProcessCmdKey(ref Message msg, Keys key)
    {
      return HandleCmdKey(ref msg, key) || base.ProcessCmdKey(ref msg, key);
    }
    #endregion
    #region form title and common properties
    /// <summary>
    /// Key used to look up the help comment for the whole window; it is the untranslated
    /// Config.Title.
    /// </summary>
    public string HelpItemId => Config.Title;
    /// <summary>
    /// Refreshes the whole title bar from Config. The "?" help mark is shown only when a translator
    /// is set and yields a non-empty comment for the title; without a translator the raw title is
    /// shown and the mark hidden. Needs Config assigned.
    /// </summary>
    public void UpdateFormTitleAndCommonProperties()
    {
      labelTitleId.Text = Config.Id.ToString();
      if (_translator != null)
      {
        label2.Visible = !string.IsNullOrEmpty(_translator.GetCOM(HelpItemId));
        labelTitleMain.Text = _translator.GetLBL(Config.Title);
      }
      else
      {
        label2.Visible = false;
        labelTitleMain.Text = Config.Title;
      }
      labelTitleId.Visible = !Config.HideWindowId;
      labelClose.Visible = !Config.HideCloseButton;
      pictureBoxReSize.Visible = !Config.HideResizeDot;
      labelTitleUnit.Visible = !Config.HideTitleUnit;
    }

    /// <summary>
    /// Lighter refresh that only rewrites the id and (translated if possible) title text, leaving
    /// visibility of the title bar parts unchanged.
    /// </summary>
    public void UpdateFormTitle()
    {
      labelTitleId.Text = Config.Id.ToString();
      labelTitleMain.Text = _translator != null ? _translator.GetLBL(Config.Title) : Config.Title;
    }

    /// <summary>
    /// Example: Id 3 with displayed title "Speed" gives "Id: 3 Name: Speed"; the name is the
    /// translated label text, not Config.Title.
    /// </summary>
    public string GetFormTitle()
    {
      return "Id: " + Config.Id.ToString() + " Name: " + labelTitleMain.Text;
    }

    public string TitleUnitText
    {
      get => labelTitleUnit.Text;
      // Blank or whitespace-only text hides the unit label; otherwise the trimmed text is shown
      // and the label made visible, overriding any earlier hide.
      set
      {
        if (value.Trim() == "")
        {
          labelTitleUnit.Text = "";
          labelTitleUnit.Visible = false;
          return;
        }
        labelTitleUnit.Text = value.Trim();
        labelTitleUnit.Visible = true;
      }
    }
    public Color TitleForeColor
    {
      get => labelTitleMain.ForeColor;
      set
      {
        // The unit label shares the title's text color so the two read as one caption.
        this.labelTitleMain.ForeColor = value;
        this.labelTitleUnit.ForeColor = value;
      }
    }
    public Color TitleBackColor
    {
      get => labelTitleMain.BackColor;
      set
      {
        // The whole title row, including the id, help and close labels and their table, takes the
        // same background so no gaps show between cells.
        this.labelTitleId.BackColor = value;
        this.label2.BackColor = value;
        this.labelTitleMain.BackColor = value;
        this.labelTitleUnit.BackColor = value;
        this.labelClose.BackColor = value;
        this.tableLayoutPanel2.BackColor = value;
      }
    }
    public Color BorderColor
    {
      get => this.BackColor;
      set => this.BackColor = Config.Marked ? MARKED_BACK_COLOR : Config.BorderColor_;
    }
    public Padding BorderSize
    {
      get => this.Padding;
      set => this.Padding = value;
    }
    /// <summary>
    /// Setting this both recolors the border (BackColor shows through the Padding) and stores the
    /// flag in Config so it persists.
    /// </summary>
    public bool FormMarked
    {
      get => Config.Marked;
      set
      {
        this.BackColor = value ? MARKED_BACK_COLOR : Config.BorderColor_;
        Config.Marked = value;
      }
    }
    #endregion
    #region scroll stop time
    /// <summary>
    /// True for 10 ms after SetScrollInProgress. Example: the host calls SetScrollInProgress at t,
    /// scrolling moves the control at t+4 ms, LocationChanged sees 4 &lt; 10 and ignores it.
    /// </summary>
    public bool IsScrollInProgress()
    {
      return (DateTime.Now - _scroll_stop_time).TotalMilliseconds < 10;
    }

    public void SetScrollInProgress()
    {
      _scroll_stop_time = DateTime.Now;
    }
    #endregion
    #region mouse location
    public Point LastLocation
    {
      get => _location_last;
      set => _location_last = value;
    }
    #endregion
    #region restore in progress
    /// <summary>
    /// While true, ModifyAspect and the AddNode/RemoveNode overloads raise no events, so restoring
    /// a saved layout is not reported as a user change.
    /// </summary>
    public bool RestoreInProgress
    {
      get => _restore_in_progress;
      set => _restore_in_progress = value;
    }
    #endregion
    #region target location
    public Point TargetLocation
    {
      get => _target_location;
      set => _target_location = value;
    }
    #endregion
    #region config interface
    /// <summary>
    /// Must be assigned by the host before any handler that reads it runs (title update, menu
    /// clicks, size and location changes).
    /// </summary>
    public IFormConfig Config
    {
      get => _config;
      set => _config = value;
    }
    #endregion
    #region measurement and adjustables collections
    /// <summary>
    /// Per-form collections of values to read or write; created in InitializeComponent(int) and
    /// replaced only through these setters, which do not re-subscribe ItemAdded on a new instance.
    /// </summary>
    public AdjustableToReadCollection AdjustablesToRead
    {
      get => _adjustables_to_read;
      set => _adjustables_to_read = value;
    }
    public AdjustableToWriteCollection AdjustablesToWrite
    {
      get => _adjustables_to_write;
      set => _adjustables_to_write = value;
    }
    public MapVectorToReadCollection MapVectorsToRead
    {
      get => _map_vectors_to_read;
      set => _map_vectors_to_read = value;
    }
    public MapVectorToWriteCollection MapVectorsToWrite
    {
      get => _map_vectors_to_write;
      set => _map_vectors_to_write = value;
    }
    public MeasurementToWriteCollection MeasurementsToWrite
    {
      get => _measurements_to_write;
      set => _measurements_to_write = value;
    }
    #endregion
    #region temp folder
    /// <summary>
    /// Virtual so subclasses can react when the host sets the folder.
    /// </summary>
    public virtual string TempFolder
    {
      get => _temp_folder;
      set => _temp_folder = value;
    }
    #endregion
    #region error handling
    public bool HasError
    {
      get => _has_error;
      set => _has_error = value;
    }
    public string InnerErrorMsg
    {
      get => _inner_error_msg;
      set => _inner_error_msg = value;
    }
    #endregion
    #region event handlers
    public event EventHandler<EventArgs> MenuApplyCommonPropertiesToAllClick;
    public event EventHandler<CommonPropertiesChangedEventArgs> CommonPropertiesChanged;
    /// <summary>
    /// Carries the FormConfigCommonProperties object just applied, so the host can pass the same
    /// settings on to other windows.
    /// </summary>
    public class CommonPropertiesChangedEventArgs : EventArgs
    {
      private object _obj;
      public object Obj { get => _obj; set => _obj = value; }
      public CommonPropertiesChangedEventArgs(object obj)
      {
        Obj = obj;
      }
    }
    public event EventHandler<ObjectPropertiesCopiedEventArgs> ObjectPropertiesCopied;
    /// <summary>
    /// Carries an object whose properties a form has copied; raised through
    /// SetObjectPropertiesCopied.
    /// </summary>
    public class ObjectPropertiesCopiedEventArgs : EventArgs
    {
      private object _obj;
      public object Obj { get => _obj; set => _obj = value; }
      public ObjectPropertiesCopiedEventArgs(object obj)
      {
        Obj = obj;
      }
    }
    public event EventHandler<ObjectPropertiesCopiedRequestedEventArgs> ObjectPropertiesCopiedRequested;
    /// <summary>
    /// Carries the form that asks for copied properties; raised through
    /// RequestObjectPropertiesCopied.
    /// </summary>
    public class ObjectPropertiesCopiedRequestedEventArgs : EventArgs
    {
      private BaseForm _base_form;
      public BaseForm RequestingBaseForm { get => _base_form; set => _base_form = value; }
      public ObjectPropertiesCopiedRequestedEventArgs(BaseForm base_form)
      {
        RequestingBaseForm = base_form;
      }
    }
    public event EventHandler<LoadCalibrationRequestedEventArgs> LoadCalibrationRequested;
    /// <summary>
    /// Carries the file name of a calibration that a form wants the host to load.
    /// </summary>
    public class LoadCalibrationRequestedEventArgs : EventArgs
    {
      private string _file_name;
      public string FileName { get => _file_name; set => _file_name = value; }
      public LoadCalibrationRequestedEventArgs(string file_name)
      {
        FileName = file_name;
      }
    }
    public void InvokeLoadCalibration(string file_name)
    {
      LoadCalibrationRequested?.Invoke(this, new LoadCalibrationRequestedEventArgs(file_name));
    }
    public event EventHandler<PageKeyChangedEventArgs> PageKeyChanged;
    public event EventHandler<PageKeySetEventArgs> PageKeySet;
    public event EventHandler<NodeAddedEventArgs> NodeAdded;
    public event EventHandler<NodeRemovedEventArgs> NodeRemoved;
    public event EventHandler<EventArgs> AspectModified;
    public event EventHandler<FormCopiedEventArgs> FormCopied;
    public event EventHandler<FormDeletedEventArgs> FormDeleted;
    public event EventHandler<FormMovedEventArgs> FormMoved;
    public event EventHandler<FormResizedEventArgs> FormResized;
    public event EventHandler<AdjustableToWriteCollection.ItemAddedEventArgs> AdjustablesToWriteItemAdded;
    public event EventHandler<MapVectorToWriteCollection.ItemAddedEventArgs> MapVectorsToWriteItemAdded;
    public event EventHandler<MeasurementToWriteCollection.ItemAddedEventArgs> MeasurementsToWriteItemAdded;
    public event EventHandler<HelpItemRequestedEventArgs> HelpItemRequested;
    #endregion
    #region constructor
    /// <summary>
    /// The translator starts null; SetTranslator must be called later for translated titles,
    /// comments and help.
    /// </summary>
    public BaseForm(ASAP2 p_current_asap2, int send_to_page_max_value)
    {
      this._current_asap2 = p_current_asap2;
      this._translator = null;
      InitializeComponent(send_to_page_max_value);
    }
    #region initialize component
    /// <summary>
    /// Order matters: the designer InitializeComponent must run first so the labels exist before
    /// their mouse handlers are attached; the write collections are created before their ItemAdded
    /// events are subscribed; TitleUnitText = "" hides the unit label; the context menu is built
    /// last. The drag handlers are attached only to labelTitleMain, while enter, leave and click go
    /// to the help, title and close labels.
    /// </summary>
    private void InitializeComponent(int send_to_page_max_value)
    {
      HasError = false;
      InitializeComponent();
      this.label2.MouseEnter += new System.EventHandler(this.label_mouse_enter);
      this.labelTitleMain.MouseEnter += new System.EventHandler(this.label_mouse_enter);
      this.labelClose.MouseEnter += new System.EventHandler(this.label_mouse_enter);
      this.label2.MouseLeave += new System.EventHandler(this.label_mouse_leave);
      this.labelTitleMain.MouseLeave += new System.EventHandler(this.label_mouse_leave);
      this.labelClose.MouseLeave += new System.EventHandler(this.label_mouse_leave);
      this.label2.MouseClick += new System.Windows.Forms.MouseEventHandler(this.label_mouse_click);
      this.labelTitleMain.MouseClick += new System.Windows.Forms.MouseEventHandler(this.label_mouse_click);
      this.labelClose.MouseClick += new System.Windows.Forms.MouseEventHandler(this.label_mouse_click);
      this.labelTitleMain.MouseDown += new MouseEventHandler(this.label_mouse_down);
      this.labelTitleMain.MouseMove += new MouseEventHandler(this.label_mouse_move);
      this.labelTitleMain.MouseUp += new MouseEventHandler(this.label_mouse_up);

      AdjustablesToRead = new AdjustableToReadCollection();
      MapVectorsToRead = new MapVectorToReadCollection();
      AdjustablesToWrite = new AdjustableToWriteCollection();
      MapVectorsToWrite = new MapVectorToWriteCollection();
      MeasurementsToWrite = new MeasurementToWriteCollection();
      AdjustablesToWrite.ItemAdded += AdjustablesToWrite_ItemAdded;
      MapVectorsToWrite.ItemAdded += MapVectorsToWrite_ItemAdded;
      MeasurementsToWrite.ItemAdded += MeasurementsToWrite_ItemAdded;

      TitleUnitText = "";
      CreateContextMenuStrip(send_to_page_max_value);
    }
    #endregion
    #region collection item added event handlers
    /// <summary>
    /// Relays an item added to this form's write collection to the host, with this form as sender
    /// instead of the collection.
    /// </summary>
    void AdjustablesToWrite_ItemAdded(object sender, AdjustableToWriteCollection.ItemAddedEventArgs e)
    {
      AdjustablesToWriteItemAdded?.Invoke(this, e);
    }

    void MapVectorsToWrite_ItemAdded(object sender, MapVectorToWriteCollection.ItemAddedEventArgs e)
    {
      MapVectorsToWriteItemAdded?.Invoke(this, e);
    }
    void MeasurementsToWrite_ItemAdded(object sender, MeasurementToWriteCollection.ItemAddedEventArgs e)
    {
      MeasurementsToWriteItemAdded?.Invoke(this, e);
    }
    #endregion
    #endregion
    #region setters
    /// <summary>
    /// Only swaps the ASAP2 model used for later lookups such as Get_MeasurementObject; nothing
    /// already displayed is refreshed.
    /// </summary>
    public void SetCurrentAsap2(ASAP2 p_current_asap2)
    {
      this._current_asap2 = p_current_asap2;
    }
    /// <summary>
    /// Sequence: refresh the title, rewrite each config item's comment and help text, let the
    /// subclass refresh through UpdateTranslations, then decide the "?" mark. Unlike
    /// UpdateFormTitleAndCommonProperties, the mark here also needs IsSet() to be true.
    /// </summary>
    public void SetTranslator(ITranslator p_translator)
    {
      this._translator = p_translator;
      UpdateFormTitle();
      HandleConfigSettings();
      UpdateTranslations();
      label2.Visible = false;
      if (_translator != null)
      {
        if (_translator.IsSet())
        {
          if (!string.IsNullOrEmpty(_translator.GetCOM(HelpItemId)))
            label2.Visible = true;
        }
      }
    }
    /// <summary>
    /// With an active translator, each item's comment is replaced by its translation, and the
    /// original is kept once in BackupComment behind a "*TRANSLATED*" prefix; it is written only
    /// while BackupComment is empty, so repeated calls keep the first original. Example: comment
    /// "Engine speed" becomes BackupComment "*TRANSLATED*Engine speed". Without a translator the
    /// prefix is removed to restore "Engine speed", the backup is cleared, and help falls back to
    /// the comment.
    /// </summary>
    private void HandleConfigSettings()
    {
      const string trs = "*TRANSLATED*";
      if (_translator != null && _translator.IsSet())
      {
        foreach (var node in _config.Items)
        {
          node.Translation = _translator.GetLBL(node.Label);
          if (string.IsNullOrEmpty(node.BackupComment))
            node.BackupComment = trs + node.Comment;
          node.Comment = node.Translation;
          node.HelpMessage = _translator.GetCOM(node.Label);
        }
      }
      else
      {
        foreach (var node in _config.Items)
        {
          node.Translation = node.Label;
          if (node.BackupComment.StartsWith(trs))
          {
            node.Comment = node.BackupComment.Remove(0, trs.Length);
            node.BackupComment = "";
          }
          node.HelpMessage = node.Comment;
        }
      }
    }
    #endregion
    #region disable context menu
    /// <summary>
    /// Clears the legacy ContextMenu property and sets the flag that stops label_mouse_up from
    /// showing contextMenuStrip1, the menu this class actually uses.
    /// </summary>
    public void DisableContextMenu()
    {
      this.labelTitleMain.ContextMenu = null;
      _context_menu_disabled = true;
    }
    #endregion
    #region modify aspect
    /// <summary>
    /// Use this rather than raising AspectModified directly when the change must not be reported
    /// during a restore; several handlers below raise the event directly and ignore
    /// RestoreInProgress.
    /// </summary>
    public void ModifyAspect()
    {
      if (AspectModified != null)
      {
        if (!_restore_in_progress)
        {
          AspectModified(this, new EventArgs());
        }
      }
    }
    #endregion
    #region object properties copied
    public void SetObjectPropertiesCopied(object o)
    {
      ObjectPropertiesCopied?.Invoke(this, new ObjectPropertiesCopiedEventArgs(o));
    }
    #endregion
    #region object properties copied requested (raised from a base form)
    public void RequestObjectPropertiesCopied(BaseForm f)
    {
      ObjectPropertiesCopiedRequested?.Invoke(this, new ObjectPropertiesCopiedRequestedEventArgs(f));
    }
    /// <summary>
    /// Hook for subclasses; the base form ignores the request.
    /// </summary>
    public virtual void EvalObjectPropertiesCopiedRequest(object obj)
    {
    }
    #endregion
    #region common properties
    /// <summary>
    /// Public access to the "Apply Common Attributes To All Windows" item so the host can change
    /// it.
    /// </summary>
    public ToolStripMenuItem _menu_main__apply_common_to_all
    {
      get => _menuItMain_ApplyCommonToAll;
      set => _menuItMain_ApplyCommonToAll = value;
    }
    private ToolStripMenuItem _menuItMain_ApplyCommonToAll;
    /// <summary>
    /// Copies the shared look settings into Config first and then applies them from Config to the
    /// controls. With skip_title_unit true, both the stored HideTitleUnit and the unit label's
    /// visibility are left as they were. The BorderColor setter picks the marked color when
    /// Config.Marked is set.
    /// </summary>
    public void SetCommonProperties(FormConfigCommonProperties props, bool skip_title_unit = false)
    {
      Config.TitleForeColor_ = props.TitleForeColor_;
      Config.TitleBackColor_ = props.TitleBackColor_;
      Config.BorderColor_ = props.BorderColor_;
      Config.BorderSize = props.BorderSize;
      Config.HideWindowId = props.HideWindowId;
      Config.HideCloseButton = props.HideCloseButton;
      Config.HideResizeDot = props.HideResizeDot;
      if (!skip_title_unit)
        Config.HideTitleUnit = props.HideTitleUnit;
      TitleForeColor = Config.TitleForeColor_;
      TitleBackColor = Config.TitleBackColor_;
      BorderColor = Config.BorderColor_;
      BorderSize = Config.BorderSize;
      labelTitleId.Visible = !Config.HideWindowId;
      labelClose.Visible = !Config.HideCloseButton;
      pictureBoxReSize.Visible = !Config.HideResizeDot;
      if (!skip_title_unit)
        labelTitleUnit.Visible = !Config.HideTitleUnit;
    }
    /// <summary>
    /// Builds a snapshot of Config (properties copied by reflection plus location and size) for the
    /// options dialog to edit. The dialog is placed at the right edge of this control and pushed
    /// back so it fits in the screen working area; changes arrive through
    /// CommonPropertiesOptions_Changed while the modal dialog is open.
    /// </summary>
    private void _menuItMain_CommonProperties_Click(object sender, EventArgs e)
    {
      var props = new FormConfigCommonProperties();
      Reflection.CopyProperties(Config, props, null);
      props.Location = Config.GetFormLocation();
      props.Size = Config.GetFormSize();
      var fWOF = new WindowOptionsForm(props);

      Point location = this.Parent.PointToScreen(this.Location);
      location.Offset(this.Size.Width, 0);
      Screen screen = Screen.FromControl(this);
      if (location.X + fWOF.Width > screen.WorkingArea.Width)
        location.X = screen.WorkingArea.Width - fWOF.Width;
      if (location.Y + fWOF.Height > screen.WorkingArea.Height)
        location.Y = screen.WorkingArea.Height - fWOF.Height;
      fWOF.Location = location;

      fWOF.OptionsChanged += CommonPropertiesOptions_Changed;
      fWOF.ShowDialog(this);
    }
    private void CommonPropertiesOptions_Changed(object sender, WindowOptionsForm.OptionsChangedEventArgs e)
    {
      // Copies the edited values back into Config, shifts the dialog location by the parent's
      // AutoScrollPosition before storing it, then moves and resizes the control from Config and
      // reapplies marking and look. CommonPropertiesChanged goes out before ModifyAspect, so the
      // host sees the new props before the aspect change.
      FormConfigCommonProperties props = (FormConfigCommonProperties)e.ObjectChanged;
      Reflection.CopyProperties(props, Config, null);
      Point location = Point.Round(props.Location);
      location.Offset(((ContainerControl)Parent).AutoScrollPosition);
      Config.SetConfigLocation(location);
      Config.SetConfigSize(Size.Round(props.Size));
      this.Location = Config.GetFormLocation();
      this.Size = Config.GetFormSize();
      FormMarked = Config.Marked;
      SetCommonProperties(props, false);
      CommonPropertiesChanged?.Invoke(this, new CommonPropertiesChangedEventArgs(props));
      ModifyAspect();
    }
    #endregion
    #region menu
    /// <summary>
    /// Builds the right-click menu once. The "Forms" and "Copy Form To..." submenus are reached as
    /// the last item in the strip right after each is added, so new top-level items must not be
    /// inserted between those Add calls and the Count - 1 lookups. Window options from a subclass
    /// are appended at the end after a separator; GetWindowOptions runs during base construction,
    /// before any subclass constructor body.
    /// </summary>
    private void CreateContextMenuStrip(int send_to_page_max_value)
    {
      contextMenuStrip1 = new ContextMenuStrip();
      // This item opens the common-properties dialog through _menuItMain_CommonProperties_Click.
      var pageMenuItem = new System.Windows.Forms.ToolStripMenuItem("Add Page...", null, this._menuItMain_CommonProperties_Click);
      int indexOfPageMenuItem = contextMenuStrip1.Items.Add(pageMenuItem);

      _menu_main__apply_common_to_all = new System.Windows.Forms.ToolStripMenuItem("Apply Common Attributes To All Windows", null, this._menuItMain_ApplyCommonToAll_Click);
      int indexOfApplyCommonAttributesToAllWindowsMenuItem = contextMenuStrip1.Items.Add(_menu_main__apply_common_to_all);
      _menu_main__rename = new System.Windows.Forms.ToolStripMenuItem("Rename...", null, this._menuItMain_Rename_Click);
      _menu_main__font = new System.Windows.Forms.ToolStripMenuItem("Set Font...", null, this._menu_main__font_Click);
      _menu_main__edit_mode = new System.Windows.Forms.ToolStripMenuItem("Use Edit Mode", null, this._menu_main__edit_mode_Click);
      // Font and edit-mode items start unavailable; subclasses turn them on through
      // _menu_main__font_Enable and _menu_main__edit_mode_Enable.
      _menu_main__font.Enabled = false;
      _menu_main__edit_mode.Visible = false;
      contextMenuStrip1.Items.Add(_menu_main__rename);
      contextMenuStrip1.Items.Add(_menu_main__font);
      contextMenuStrip1.Items.Add(_menu_main__edit_mode);
      contextMenuStrip1.Items.Add("-");
      contextMenuStrip1.Items.Add("Forms");

      //Cache collection for faster access
      _pageKeyMenuToolStripItems = new List<ToolStripMenuItem>();
      // Pages run from PageUtilities.PAGE_START to send_to_page_max_value inclusive; if the
      // maximum is below the start, the submenu has no page items.
      for (int i = PageUtilities.PAGE_START; i <= send_to_page_max_value; i += 1)
      {
        var item = new System.Windows.Forms.ToolStripMenuItem(PageUtilities.GetPageName(i), null, this.MenuItemPageNr_Click) { CheckOnClick = true };
        _pageKeyMenuToolStripItems.Add(item);
      }
      // Cancelling Closing when an item is clicked keeps the "Forms" dropdown open, so several
      // pages can be toggled in one visit.
      ToolStripItemCollection itemsPageToFormGroup = ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDownItems;
      itemsPageToFormGroup.AddRange(_pageKeyMenuToolStripItems.ToArray());
      ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDown.Closing += (s, ex) => { if (ex.CloseReason == ToolStripDropDownCloseReason.ItemClicked) ex.Cancel = true; };
      ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDownItems.Add("-");
      ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDownItems.Add("All Checked", null, this.MenuItemPageNrAllChecked_Click);
      ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDownItems.Add("All Unchecked", null, this.MenuItemPageNrAllUnchecked_Click);

      contextMenuStrip1.Items.Add("Copy Form To...");

      // Plain, non-checkable items: each click copies the form to that one page through
      // FormCopied.
      var pageKeyCopyFormToMenuToolStripItems = new List<ToolStripMenuItem>();
      for (int i = PageUtilities.PAGE_START; i <= send_to_page_max_value; i += 1)
      {
        var item = new System.Windows.Forms.ToolStripMenuItem(PageUtilities.GetPageName(i), null, this.MenuItemCopyFormToPageNr_Click);
        pageKeyCopyFormToMenuToolStripItems.Add(item);
      }
      //cache desired part for more speed
      ToolStripItemCollection itemsCopyFormToPage = ((ToolStripMenuItem)contextMenuStrip1.Items[contextMenuStrip1.Items.Count - 1]).DropDownItems;
      itemsCopyFormToPage.AddRange(pageKeyCopyFormToMenuToolStripItems.ToArray());

      _menuMain_CopyEntireForm = new System.Windows.Forms.ToolStripMenuItem("Copy Entire Form", null, this.MenuItemCopyEntireForm_Click);
      contextMenuStrip1.Items.Add(_menuMain_CopyEntireForm);

      _menuMain_DeleteForm = new System.Windows.Forms.ToolStripMenuItem("Delete Form", null, this.MenuItemDeleteForm_Click);
      contextMenuStrip1.Items.Add(_menuMain_DeleteForm);

      // Subclass items go last after a separator; a null result adds nothing.
      var window_options = GetWindowOptions();
      if (window_options != null)
      {
        contextMenuStrip1.Items.Add("-");
        contextMenuStrip1.Items.AddRange(window_options.ToArray());
      }
    }
    private ToolStripMenuItem _menu_main__rename;
    private ToolStripMenuItem _menu_main__font;
    private ToolStripMenuItem _menu_main__edit_mode;
    protected void _hide_resize_image()
    {
      pictureBoxReSize.Visible = false;
    }
    protected void _menu_main__rename_Disable()
    {
      _menu_main__rename.Enabled = false;
    }
    protected void _menu_main__font_Enable()
    {
      _menu_main__font.Enabled = true;
    }
    protected void _menu_main__edit_mode_Enable()
    {
      _menu_main__edit_mode.Visible = true;
    }
    /// <summary>
    /// Changes only Config.Title and the visible title; cancelling the dialog leaves everything
    /// unchanged.
    /// </summary>
    private void _menuItMain_Rename_Click(object sender, EventArgs e)
    {
      RenameForm df = new RenameForm(Config.Title);
      if (df.ShowDialog() == DialogResult.Cancel) return;
      Config.Title = df.NewText;
      UpdateFormTitle();
      AspectModified?.Invoke(this, new EventArgs());
    }
    protected virtual void _menu_main__edit_mode_Click(object sender, EventArgs e) { }
    /// <summary>
    /// Base version only reports a change; subclasses that enable the font item override it.
    /// </summary>
    protected virtual void _menu_main__font_Click(object sender, EventArgs e)
    {
      AspectModified?.Invoke(this, new EventArgs());
    }
    private void _menuItMain_ApplyCommonToAll_Click(object sender, EventArgs e)
    {
      MenuApplyCommonPropertiesToAllClick?.Invoke(this, new EventArgs());
    }
    /// <summary>
    /// Checks every page and sends the complete selection in one PageKeySet event. Each parsed key
    /// is followed by FormConfigBase.SEPARATOR, including the last one; names that do not parse to
    /// a key are left out.
    /// </summary>
    private void MenuItemPageNrAllChecked_Click(object sender, EventArgs e)
    {
      string selected_page_keys = "";
      foreach (var mi in _pageKeyMenuToolStripItems)
      {
        mi.Checked = true;
        if (PageUtilities.PageNameToPageKey(mi.Text, out string page_key) && mi.Checked)
        {
          selected_page_keys += page_key + FormConfigBase.SEPARATOR;
        }
      }
      PageKeySet?.Invoke(this, new PageKeySetEventArgs(this, selected_page_keys));
    }
    /// <summary>
    /// Unchecks all pages except the first, so the PageKeySet string holds only the first page's
    /// key followed by the separator.
    /// </summary>
    private void MenuItemPageNrAllUnchecked_Click(object sender, EventArgs e)
    {
      string selected_page_keys = "";
      for (int i = 0; i < _pageKeyMenuToolStripItems.Count; i++)
      {
        var mi = _pageKeyMenuToolStripItems[i];
        // We cannot have an empty list of PageKeys, so the first menu item stays checked.
        mi.Checked = i == 0;
        if (PageUtilities.PageNameToPageKey(mi.Text, out string page_key) && mi.Checked)
        {
          selected_page_keys += page_key + FormConfigBase.SEPARATOR;
        }
      }
      PageKeySet?.Invoke(this, new PageKeySetEventArgs(this, selected_page_keys));
    }
    /// <summary>
    /// CheckOnClick has already toggled p when this runs, so the count reflects the new state.
    /// Example: only page 1 is checked and the user clicks it; it becomes unchecked, the count is
    /// 0, it is checked again and no event is raised.
    /// </summary>
    private void MenuItemPageNr_Click(object sender, EventArgs e)
    {
      ToolStripMenuItem p = (ToolStripMenuItem)sender;

      // We cannot have an empty list of PageKeys. So we need to prevent to uncheck the last remaining menu item.
      int checked_count = 0;
      foreach (var mi in _pageKeyMenuToolStripItems)
      {
        if (mi.Checked)
        {
          checked_count++;
        }
      }
      if (checked_count == 0)
      {
        p.Checked = true;
        return;
      }

      // Sends only the clicked page and its new checked state; the host updates the form's page
      // keys.
      if (PageUtilities.PageNameToPageKey(p.Text, out string page_key))
      {
        PageKeyChanged?.Invoke(this, new PageKeyChangedEventArgs(this, page_key, p.Checked));
      }
    }
    private void MenuItemCopyFormToPageNr_Click(object sender, EventArgs e)
    {
      if (PageUtilities.PageNameToPageKey(((ToolStripMenuItem)sender).Text, out string page_key))
      {
        FormCopied?.Invoke(this, new FormCopiedEventArgs(this, page_key));
      }
    }
    /// <summary>
    /// CollectConfig runs first so a subclass can push its current state into Config before the
    /// config is serialized as a one-element FormConfigCollection to the clipboard text.
    /// </summary>
    private void MenuItemCopyEntireForm_Click(object sender, EventArgs e)
    {// copy entire form including position on all pages
      CollectConfig();
      Clipboard.SetText(MyApp.Utils.Common.Serialize(new FormConfigCollection
      {
        (FormConfigBase)Config
      }));
    }

    /// <summary>
    /// Asks for confirmation and raises FormDeleted only on Yes; removing the control is left to
    /// the host.
    /// </summary>
    private void MenuItemDeleteForm_Click(object sender, EventArgs e)
    {
      string tmp_msg = "Do you really want to delete this form?";
      if (Config.PageKeyArray.Length > 1)
      {
        tmp_msg += "\\n";
      }
      if (MessageBox.Show(tmp_msg, "Delete Form", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != System.Windows.Forms.DialogResult.Yes) { return; }
      FormDeleted?.Invoke(this, new FormDeletedEventArgs(this));
    }

    #endregion
    #region common methods (may be overridden)
    public virtual void ScaleContent(int panel_width) { }
    public virtual void UpdateTranslations() { }
    /// <summary>
    /// Turns the window into a fixed view: hides the id, help, close and resize controls, detaches
    /// the title-bar drag handlers, disables drop and hides the copy and delete menu items.
    /// Removing a newly created delegate works because delegates compare equal by target and
    /// method.
    /// </summary>
    public virtual void CreateReleaseVersion()
    {
      labelTitleId.Visible = false;
      label2.Visible = false;
      labelClose.Visible = false;
      pictureBoxReSize.Visible = false;
      this.labelTitleMain.MouseDown -= new MouseEventHandler(this.label_mouse_down);
      this.labelTitleMain.MouseMove -= new MouseEventHandler(this.label_mouse_move);
      this.labelTitleMain.MouseUp -= new MouseEventHandler(this.label_mouse_up);
      this.AllowDrop = false;
      _menuMain_CopyEntireForm.Visible = false;
      _menuMain_DeleteForm.Visible = false;
    }
    /// <summary>
    /// Subclasses return extra menu items for the context menu; null adds none.
    /// </summary>
    public virtual List<ToolStripMenuItem> GetWindowOptions() => null;
    /// <summary>
    /// Edits a fresh T filled from o_src by reflection, so the dialog never touches o_src directly.
    /// Each OptionsChanged copies the edited values back into o_src, runs the WindowOptionsChanged
    /// hook and reports the change. Placement example: control right edge at screen x 1900, dialog
    /// width 300, working area width 1920 gives 2200 &gt; 1920, so x becomes 1620.
    /// </summary>
    public void HandleWindowOptions<T>(object o_src) where T : new()
    {
      T o = new T();
      Reflection.CopyProperties(o_src, o, null);
      var fWOF = new WindowOptionsForm(o);

      Point location = this.Parent.PointToScreen(this.Location);
      location.Offset(this.Size.Width, 0);
      Screen screen = Screen.FromControl(this);
      if (location.X + fWOF.Width > screen.WorkingArea.Width)
        location.X = screen.WorkingArea.Width - fWOF.Width;
      if (location.Y + fWOF.Height > screen.WorkingArea.Height)
        location.Y = screen.WorkingArea.Height - fWOF.Height;
      fWOF.Location = location;

      fWOF.OptionsChanged += delegate (object sender1, WindowOptionsForm.OptionsChangedEventArgs e1)
      {
        object _changed_obj = e1.ObjectChanged;
        Reflection.CopyProperties(_changed_obj, o_src, null);
        WindowOptionsChanged();
        this.ModifyAspect();
      };

      fWOF.ShowDialog(this);
    }
    public virtual void WindowOptionsChanged() { }
    public virtual void CollectConfig() { }
    /// <summary>
    /// Base forms have no list state; an empty array rather than null.
    /// </summary>
    public virtual byte[] GetListState() => new byte[0];
    /// <summary>
    /// Null collections are ignored, which fits the drag helpers below that return null on failure.
    /// </summary>
    public void AddNodes(TreeNodes nodes)
    {
      if (nodes == null) return;
      foreach (var node in nodes)
        AddNode(node);
    }
    public void AddNodes(TreeNodes nodes, Point location)
    {
      if (nodes == null) return;
      foreach (var node in nodes)
        AddNode(node, location);
    }
    public virtual void AddNode(TreeNode node)
    {
      if (RestoreInProgress == false)
        NodeAdded?.Invoke(this, new NodeAddedEventArgs(node));
    }
    /// <summary>
    /// The base version ignores the drop location and reports the node like the overload without
    /// one.
    /// </summary>
    public virtual void AddNode(TreeNode node, Point location)
    {
      if (RestoreInProgress == false)
        NodeAdded?.Invoke(this, new NodeAddedEventArgs(node));
    }
    /// <summary>
    /// Only the node's label is passed on, matching the string overload.
    /// </summary>
    public virtual void RemoveNode(TreeNode node)
    {
      if (RestoreInProgress == false)
        NodeRemoved?.Invoke(this, new NodeRemovedEventArgs(node.Label));
    }
    public virtual void RemoveNode(string node_label)
    {
      if (RestoreInProgress == false)
        NodeRemoved?.Invoke(this, new NodeRemovedEventArgs(node_label));
    }
    /// <summary>
    /// Returns measurements only if this form is on the selected page. Any exception yields an
    /// empty collection rather than a partial one.
    /// </summary>
    public virtual MeasurementValueItemCollection CollectMeasurementValueItems(string selected_page_key)
    {
      var measurements = new MeasurementValueItemCollection();
      try
      {
        if (Config.PageKeyIsIn(selected_page_key))
        {
          foreach (var node in Config.Items)
          {

            if (node.IsMeasurement)
            {
              measurements.Add(new MeasurementValueItem(node.Label, node.Value, node.Unit));
            }
          }
        }
        return measurements;
      }
      catch (Exception)
      {
        return new MeasurementValueItemCollection();
      }
    }
    public virtual void RestoreMeasurementValueItem(MeasurementValueItem measurement_value_item)
    { }
    /// <summary>
    /// Only items that carry physical values reach the RestoreMeasurementValueItem hook.
    /// </summary>
    public void RestoreMeasurementValueItems(MeasurementValueItemCollection measurement_value_items)
    {
      foreach (var measurement_value_item in measurement_value_items)
      {
        if (measurement_value_item.HasPhysValues())
        {
          RestoreMeasurementValueItem(measurement_value_item);
        }
      }
    }
    /// <summary>
    /// Looks up each measurement item by label in the current ASAP2 model; any failure, including a
    /// lookup that throws, yields an empty collection.
    /// </summary>
    public virtual MeasurementToReadCollection CollectMeasurementsToRead(string selected_page_key)
    {
      var measurement_to_read_collection = new MeasurementToReadCollection();
      try
      {
        if (Config.PageKeyIsIn(selected_page_key))
        {
          foreach (var node in Config.Items)
          {
            if (node.IsMeasurement)
            {
              measurement_to_read_collection.Add(this._current_asap2.Get_MeasurementObject(node.Label));
            }
          }
        }
        return measurement_to_read_collection;
      }
      catch (Exception)
      {
        return new MeasurementToReadCollection();
      }
    }
    public virtual AdjustableToReadCollection CollectAdjustablesToRead()
    {
      return new AdjustableToReadCollection();
    }
    public virtual MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
    {
      return new MapVectorToReadCollection();
    }
    public virtual MapVectorToReadCollection CollectMeasurementMapVectorsToRead(string selected_page_key)
    {
      return new MapVectorToReadCollection();
    }
    public virtual CalibrationItemCollection CollectCalibration2Items() => new CalibrationItemCollection();
    public virtual void RestoreCalibration2Item(CalibrationItem calibration_item, bool add_mod_suffix) { }
    /// <summary>
    /// When called off the UI thread, the call is marshalled with Invoke, which blocks until the UI
    /// thread has run it. An exception while restoring one item is caught so the remaining items
    /// are still restored.
    /// </summary>
    public void RestoreCalibration2Items(CalibrationItemCollection calibration_items, bool add_mod_suffix)
    {
      //this has to be thread safe
      if (this.InvokeRequired)
      {
        this.Invoke(new Action(() => { RestoreCalibration2Items(calibration_items, add_mod_suffix); }));
        return;
      }
      foreach (var calibration_item in calibration_items)
      {
        if (calibration_item.HasPhysValues())
        {
          try
          {
            RestoreCalibration2Item(calibration_item, add_mod_suffix);
          }
          catch (Exception ex)
          {
            var errMsg = ex.Message;
          }
        }
      }
    }
    /// <summary>
    /// For each config item with the written name: strips the marker and, if the value then equals
    /// the written physical value, keeps the cleaned text. Example: "12.5 *" becomes "12.5" and is
    /// stored when PhysValue trims to "12.5"; otherwise the node still shows "12.5 *". Replace
    /// removes every "*", not only the last one.
    /// </summary>
    public virtual void ClearModSuffix(AdjustableToWrite item)
    {
      foreach (var node in Config.Items)
      {
        if (node.Label == item.Name)
        {
          string _value = node.Value;
          if (_value.EndsWith(MOD_SUFFIX))
            _value = _value.Replace(MOD_SUFFIX, "").Trim();
          if (_value == item.PhysValue.Trim())
          {
            node.Value = _value;
          }
        }
      }
    }
    public virtual void ClearModSuffix(MapVectorToWrite item)
    {
      foreach (var node in Config.Items)
      {
      }
    }
    public virtual AdjustableToWriteCollection ConvertValuesToAdjustablesToWrite()
    {
      return new AdjustableToWriteCollection();
    }
    public virtual MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
    {
      return new MapVectorToWriteCollection();
    }
    /// <summary>
    /// One help entry per config item, measurement or not, with its label and unit.
    /// </summary>
    public virtual HelpItemCollection CollectHelpItems()
    {
      var help_item_collection = new HelpItemCollection();
      foreach (var node in Config.Items)
      {
        help_item_collection.Add(new HelpItem(node.Label, node.Unit));
      }
      return help_item_collection;
    }
    public virtual void UpdateConnectedStatus(bool ecu_connected)
    {

    }
    public virtual void UpdateMeasurementReadValue(MeasurementRead item)
    {

    }
    public virtual void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
    {

    }
    public virtual void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
    { }

    #region others
    public virtual void AdjustDep(DepItem dep_item, bool vis_only = false) { }
    #endregion

    #endregion
    #region handle the command key
    /// <summary>
    /// Default lets every key through to the normal WinForms handling.
    /// </summary>
    public virtual bool HandleCmdKey(ref Message msg, Keys key) { return false; }
    #endregion
    #region drag and drop events
    public virtual void BaseForm_DragDrop(object sender, DragEventArgs e) { }
    public virtual void RefreshData() { }
    public virtual void RebuildList() { }
    /// <summary>
    /// Converts the visible location to a scroll-independent one. AutoScrollPosition is negative
    /// when scrolled, so with Location (10, 50) and AutoScrollPosition (0, -100) the result is (10,
    /// 150). Parent must be a ContainerControl.
    /// </summary>
    private Point GetScrollableLocation()
    {
      return (this.Parent == null) ? this.Location : this.Location - (Size)((ContainerControl)Parent).AutoScrollPosition;
    }
    /// <summary>
    /// Inverse of GetScrollableLocation: config (10, 150) plus AutoScrollPosition (0, -100) places
    /// the control at (10, 50).
    /// </summary>
    public void SetLocation(Point config_location)
    {
      if (this.Parent == null)
      {
        this.Location = config_location;
        return;
      }
      var autoScrollOffset = ((ContainerControl)Parent).AutoScrollPosition;
      autoScrollOffset.Offset(config_location);
      this.Location = autoScrollOffset;
    }
    /// <summary>
    /// Accepts any drag as a copy; what the drop contains is checked in the subclass's
    /// BaseForm_DragDrop.
    /// </summary>
    public void BaseForm_DragEnter(object sender, DragEventArgs e)
    {
      e.Effect = DragDropEffects.Copy;
    }
    #endregion
    #region standard functions
    /// <summary>
    /// Only the direct children of panelBase present at load get the bring-to-front handlers;
    /// controls added later do not.
    /// </summary>
    private void BaseForm_Load(object sender, EventArgs e)
    {
      foreach (Control ctrl in panelBase.Controls)
      {
        ctrl.GotFocus += new EventHandler(BaseForm_GotFocus);
        ctrl.MouseDown += new MouseEventHandler(BaseForm_MouseDown);
      }
    }
    public bool Loading { get => _loading; set => _loading = value; }
    private void BaseForm_MouseDown(object sender, MouseEventArgs e)
    {
      this.BringToFront();
    }
    private void BaseForm_GotFocus(object sender, EventArgs e)
    {
      this.BringToFront();
    }
    /// <summary>
    /// Stores the new size and scroll-independent location and reports a change unless loading.
    /// Exceptions, for example before Config is set, are swallowed.
    /// </summary>
    private void BaseForm_SizeChanged(object sender, EventArgs e)
    {
      try
      {
        if (Loading) return;
        var location = GetScrollableLocation();
        Config.SetConfigLocation(location);
        Config.SetConfigSize(this.Size);
        this.BringToFront();
        AspectModified?.Invoke(this, new EventArgs());
      }
      catch (Exception)
      {
      }
    }
    /// <summary>
    /// Ignores moves caused by scrolling (see IsScrollInProgress) and during loading; otherwise
    /// stores location and size, remembers the target location and reports a change.
    /// </summary>
    private void BaseForm_LocationChanged(object sender, EventArgs e)
    {
      bool scroll_in_progress = this.IsScrollInProgress();
      if (scroll_in_progress) return;
      if (Loading) return;
      var location = GetScrollableLocation();
      Config.SetConfigLocation(location);
      Config.SetConfigSize(this.Size);
      TargetLocation = GetScrollableLocation();
      AspectModified?.Invoke(this, new EventArgs());
    }
    #region WndProc
    /// <summary>
    /// Messages with the value 70 return without base.WndProc, so the default processing for that
    /// message does not happen for this control. Every other message goes to the base handler, and
    /// any exception it throws is swallowed.
    /// </summary>
    protected override void WndProc(ref Message m)
    {
      if (m.Msg == 70)
      {
        Size s = this.Size;
        IntPtr lparam = m.LParam;
        Point point2 = new Point((int)lparam.ToInt64());
        this.PointToClient(point2);
        RECT rect = (RECT)Marshal.PtrToStructure(m.LParam, typeof(RECT));
        lparam = m.WParam;
        int checkValue = (int)lparam.ToInt64();
        return;
      }
      try
      {
        base.WndProc(ref m);
      }
      catch (Exception)
      {
      }
    }
    #endregion
    #endregion
    #region open help item
    /// <summary>
    /// Lets the host show help for the given id.
    /// </summary>
    protected void OpenHelpItem(string help_item_id)
    {
      HelpItemRequested?.Invoke(this, new HelpItemRequestedEventArgs(help_item_id));
    }
    #endregion
    #region label events

    /// <summary>
    /// Hover feedback: the close and help labels turn black while hovered and back to red on leave.
    /// </summary>
    private void label_mouse_enter(object sender, EventArgs e)
    {
      bool enter_close_button = sender.Equals(labelClose);
      if (enter_close_button)
        labelClose.ForeColor = Color.Black;
      if (sender.Equals(label2))
        label2.ForeColor = Color.Black;
    }

    private void label_mouse_leave(object sender, EventArgs e)
    {
      bool leave_close_button = sender.Equals(labelClose);
      if (leave_close_button)
        labelClose.ForeColor = Color.Red;
      if (sender.Equals(label2))
        label2.ForeColor = Color.Red;
    }

    /// <summary>
    /// The close label asks for confirmation and raises FormDeleted on Yes. The help label shows
    /// the translated comment in a dialog just below and right of the "?" mark; this needs a
    /// translator, and the mark is shown only when one gives a comment.
    /// </summary>
    private void label_mouse_click(object sender, MouseEventArgs e)
    {
      bool click_close_button = sender.Equals(labelClose);
      if (click_close_button)
      {
        string tmp_msg = "Do you really want to delete this form?";
        if (Config.PageKeyArray.Length > 1)
        {
          tmp_msg += "\\n";
        }
        if (MessageBox.Show(tmp_msg, "Delete Form", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
          FormDeleted?.Invoke(this, new FormDeletedEventArgs(this));
      }
      if (sender.Equals(label2))
      {
        SimpleHelpForm simpleHelpForm = new SimpleHelpForm(labelTitleMain.Text, _translator.GetCOM(HelpItemId));
        // calculate position from object id
        Point formLocation = label2.Location;
        formLocation.Offset(new Point(label2.Width, label2.Height));
        simpleHelpForm.Location = PointToScreen(formLocation);
        simpleHelpForm.ShowDialog();
      }
    }
    #endregion
    #region title bar events
    #region drag control
    /// <summary>
    /// Records the grab point for a left-button drag; any button brings the form to the front.
    /// </summary>
    private void label_mouse_down(object sender, MouseEventArgs e)
    {
      switch (e.Button)
      {
        case System.Windows.Forms.MouseButtons.Left:
          _mouse_pos_last = e.Location;
          _mouse_down = true;
          break;
        default:
          break;
      }
      this.BringToFront();
    }

    /// <summary>
    /// Computes the new top-left from the offset since the grab without moving the control; the
    /// host moves it in response to FormMoved. Example: Left 100, grabbed at x 20, mouse now at x
    /// 35 gives x 115. The sender passed on is the title label, not this form.
    /// </summary>
    private void label_mouse_move(object sender, MouseEventArgs e)
    {
      if (_mouse_down == false) return;
      int y = this.Top + (e.Y - this._mouse_pos_last.Y);
      int x = this.Left + (e.X - this._mouse_pos_last.X);
      FormMovedEventArgs args = new FormMovedEventArgs(this, new Point(x, y));
      FormMoved?.Invoke(sender, args);
    }

    /// <summary>
    /// Right-click syncs each page item's check mark with Config before showing the menu, using
    /// page number i + 1 for item i.
    /// </summary>
    private void label_mouse_up(object sender, MouseEventArgs e)
    {
      bool rbutton_mouse_up = (e.Button == MouseButtons.Right);
      _mouse_down = false;
      if (rbutton_mouse_up && !_context_menu_disabled)
      {
        for (int i = 0; i < _pageKeyMenuToolStripItems.Count; i++)
        {//checked pages
          var page_name = PageUtilities.GetPageName(i + 1);
          var page_key = PageUtilities.GetPageKey(i + 1);
          _pageKeyMenuToolStripItems[i].Checked = Config.PageKeyIsIn(page_key);
        }
        contextMenuStrip1.Show(this.PointToScreen(e.Location));
      }
    }
    #endregion
    #region resize control
    /// <summary>
    /// Starts a resize from the grip; shares _mouse_down and _mouse_pos_last with the title-bar
    /// drag.
    /// </summary>
    private void pictureBoxReSize_MouseDown(object sender, MouseEventArgs e)
    {
      switch (e.Button)
      {
        case System.Windows.Forms.MouseButtons.Left:
          _mouse_pos_last = e.Location;
          _mouse_down = true;
          break;
        default:
          break;
      }
      this.BringToFront();
    }

    private void pictureBoxReSize_MouseEnter(object sender, EventArgs e)
    {
    }

    private void pictureBoxReSize_MouseLeave(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// Proposes a new size only when a FormResized handler exists. Example: Width 211, grabbed at x
    /// 5, mouse now at x 25 gives width 231. The grip is anchored bottom-right, so it follows the
    /// new size once the host applies it.
    /// </summary>
    private void pictureBoxReSize_MouseMove(object sender, MouseEventArgs e)
    {
      if (_mouse_down == false) return;
      if (FormResized == null) return;
      int x = this.Width + (e.X - this._mouse_pos_last.X);
      int y = this.Height + (e.Y - this._mouse_pos_last.Y);
      Size s = new Size(x, y);
      FormResizedEventArgs args = new FormResizedEventArgs(this, e.Location, s);
      FormResized.Invoke(sender, args);
    }
    private void pictureBoxReSize_MouseUp(object sender, MouseEventArgs e)
    { _mouse_down = false; }
    #endregion
    #endregion
    #region drag drop conversions from OLV to ASAP2
    /// <summary>
    /// Reads model objects from an ObjectListView drag; if the data is not an OLVDataObject or an
    /// object is not a TreeNode, null is returned instead of throwing.
    /// </summary>
    public static TreeNodes DragEventArgsToASAP2TreeNodes(DragEventArgs e)
    {
      try
      {
        var nodes = new TreeNodes();
        OLVDataObject dataObject = (OLVDataObject)e.Data;
        for (int i = 0; i < dataObject.ModelObjects.Count; i++)
          nodes.Add((ASAP2Lib.ASAP2_SectionsForm.TreeNode)dataObject.ModelObjects[i]);
        return nodes;
      }
      catch (Exception)
      {
        return null;
      }
    }
    #endregion
    #region drag drop conversions from ASAP2 to OLV
    /// <summary>
    /// Same conversion for an ObjectListView model drop; any cast failure returns null.
    /// </summary>
    public static TreeNodes ModelDropEventArgsToASAP2TreeNodes(ModelDropEventArgs e)
    {
      try
      {
        var nodes = new TreeNodes();
        for (int i = 0; i < e.SourceModels.Count; i++)
        {
          TreeNode tn = (TreeNode)e.SourceModels[i];
          nodes.Add(tn);
        }
        return nodes;
      }
      catch (Exception)
      {
        return null;
      }
    }
    #endregion
    #region rect
    /// <summary>
    /// Four ints in Win32 RECT order, so Marshal.PtrToStructure can read one from a message
    /// parameter.
    /// </summary>
    public struct RECT
    {
      public int Left;
      public int Top;
      public int Right;
      public int Bottom;
      /// <summary>
      /// Right and Bottom are the start point plus the size, e.g. (10, 20) with 100x50 gives right
      /// 110, bottom 70.
      /// </summary>
      public void Init(Point p, Size s)
      {
        Left = p.X;
        Top = p.Y;
        Right = p.X + s.Width;
        Bottom = p.Y + s.Height;
      }
      public void Init(BaseForm f)
      {
        Point p = f.Location;
        Size s = f.Size;
        p = f.PointToScreen(p);
        Left = p.X;
        Top = p.Y;
        Right = p.X + s.Width;
        Bottom = p.Y + s.Height;
      }
    }
    #endregion
    #region dispose and initalize component
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null) components.Dispose();
      base.Dispose(disposing);
    }
    /// <summary>
    /// Designer layout: tableLayoutPanel1 fills the control inside the 2-pixel Padding, with a
    /// 25-pixel title row (tableLayoutPanel2, five columns: id, help, title taking the remaining
    /// width, unit, close) above panelBase. The resize grip sits directly on the control, anchored
    /// bottom-right.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseForm));
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.panelBase = new System.Windows.Forms.Panel();
      this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
      this.label2 = new System.Windows.Forms.Label();
      this.labelTitleId = new System.Windows.Forms.Label();
      this.labelTitleUnit = new System.Windows.Forms.Label();
      this.labelTitleMain = new System.Windows.Forms.Label();
      this.labelClose = new System.Windows.Forms.Label();
      this.pictureBoxReSize = new System.Windows.Forms.PictureBox();
      this.tableLayoutPanel1.SuspendLayout();
      this.tableLayoutPanel2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.pictureBoxReSize)).BeginInit();
      this.SuspendLayout();
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.BackColor = System.Drawing.Color.Red;
      this.tableLayoutPanel1.ColumnCount = 1;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel1.Controls.Add(this.panelBase, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel2, 0, 0);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(2, 2);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 2;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.Size = new System.Drawing.Size(207, 182);
      this.tableLayoutPanel1.TabIndex = 0;
      // 
      // panelBase
      // 
      this.panelBase.AutoSize = true;
      this.panelBase.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.panelBase.BackColor = System.Drawing.Color.White;
      this.panelBase.Dock = System.Windows.Forms.DockStyle.Fill;
      this.panelBase.Location = new System.Drawing.Point(0, 25);
      this.panelBase.Margin = new System.Windows.Forms.Padding(0);
      this.panelBase.Name = "panelBase";
      this.panelBase.Size = new System.Drawing.Size(207, 157);
      this.panelBase.TabIndex = 0;
      // 
      // tableLayoutPanel2
      // 
      this.tableLayoutPanel2.BackColor = System.Drawing.Color.White;
      this.tableLayoutPanel2.ColumnCount = 5;
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.Controls.Add(this.label2, 1, 0);
      this.tableLayoutPanel2.Controls.Add(this.labelTitleId, 0, 0);
      this.tableLayoutPanel2.Controls.Add(this.labelTitleUnit, 3, 0);
      this.tableLayoutPanel2.Controls.Add(this.labelTitleMain, 2, 0);
      this.tableLayoutPanel2.Controls.Add(this.labelClose, 4, 0);
      this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
      this.tableLayoutPanel2.Name = "tableLayoutPanel2";
      this.tableLayoutPanel2.RowCount = 1;
      this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
      this.tableLayoutPanel2.Size = new System.Drawing.Size(207, 25);
      this.tableLayoutPanel2.TabIndex = 0;
      // 
      // label2
      // 
      this.label2.AutoSize = true;
      this.label2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.label2.Font = new System.Drawing.Font("Calibri", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.label2.ForeColor = System.Drawing.Color.Red;
      this.label2.Location = new System.Drawing.Point(23, 0);
      this.label2.Margin = new System.Windows.Forms.Padding(0);
      this.label2.Name = "label2";
      this.label2.Padding = new System.Windows.Forms.Padding(3, 3, 0, 0);
      this.label2.Size = new System.Drawing.Size(18, 25);
      this.label2.TabIndex = 4;
      this.label2.Text = "?";
      this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      this.label2.Visible = false;
      // 
      // labelTitleId
      // 
      this.labelTitleId.AutoEllipsis = true;
      this.labelTitleId.AutoSize = true;
      this.labelTitleId.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelTitleId.Font = new System.Drawing.Font("Calibri", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelTitleId.ForeColor = System.Drawing.Color.Gray;
      this.labelTitleId.Location = new System.Drawing.Point(0, 0);
      this.labelTitleId.Margin = new System.Windows.Forms.Padding(0);
      this.labelTitleId.Name = "labelTitleId";
      this.labelTitleId.Padding = new System.Windows.Forms.Padding(3, 3, 0, 0);
      this.labelTitleId.Size = new System.Drawing.Size(23, 25);
      this.labelTitleId.TabIndex = 3;
      this.labelTitleId.Text = "labelTitleId";
      this.labelTitleId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // labelTitleUnit
      // 
      this.labelTitleUnit.AutoEllipsis = true;
      this.labelTitleUnit.AutoSize = true;
      this.labelTitleUnit.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelTitleUnit.Font = new System.Drawing.Font("Calibri", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelTitleUnit.Location = new System.Drawing.Point(151, 0);
      this.labelTitleUnit.Margin = new System.Windows.Forms.Padding(0);
      this.labelTitleUnit.Name = "labelTitleUnit";
      this.labelTitleUnit.Padding = new System.Windows.Forms.Padding(0, 3, 3, 0);
      this.labelTitleUnit.Size = new System.Drawing.Size(40, 25);
      this.labelTitleUnit.TabIndex = 2;
      this.labelTitleUnit.Text = "labelTitleUnit";
      this.labelTitleUnit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      this.labelTitleUnit.Visible = false;
      // 
      // labelTitleMain
      // 
      this.labelTitleMain.AutoEllipsis = true;
      this.labelTitleMain.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelTitleMain.Font = new System.Drawing.Font("Calibri", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelTitleMain.Location = new System.Drawing.Point(41, 0);
      this.labelTitleMain.Margin = new System.Windows.Forms.Padding(0);
      this.labelTitleMain.Name = "labelTitleMain";
      this.labelTitleMain.Padding = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.labelTitleMain.Size = new System.Drawing.Size(110, 25);
      this.labelTitleMain.TabIndex = 0;
      this.labelTitleMain.Text = "labelTitleMain";
      this.labelTitleMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.labelTitleMain.UseCompatibleTextRendering = true;
      // 
      // labelClose
      // 
      this.labelClose.AutoSize = true;
      this.labelClose.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelClose.Font = new System.Drawing.Font("Calibri", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelClose.ForeColor = System.Drawing.Color.Red;
      this.labelClose.Location = new System.Drawing.Point(191, 0);
      this.labelClose.Margin = new System.Windows.Forms.Padding(0);
      this.labelClose.Name = "labelClose";
      this.labelClose.Padding = new System.Windows.Forms.Padding(0, 3, 3, 0);
      this.labelClose.Size = new System.Drawing.Size(16, 25);
      this.labelClose.TabIndex = 1;
      this.labelClose.Text = "x";
      this.labelClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // pictureBoxReSize
      // 
      this.pictureBoxReSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.pictureBoxReSize.BackColor = System.Drawing.Color.White;
      this.pictureBoxReSize.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBoxReSize.BackgroundImage")));
      this.pictureBoxReSize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
      this.pictureBoxReSize.Location = new System.Drawing.Point(77, 81);
      this.pictureBoxReSize.Name = "pictureBoxReSize";
      this.pictureBoxReSize.Size = new System.Drawing.Size(16, 16);
      this.pictureBoxReSize.TabIndex = 0;
      this.pictureBoxReSize.TabStop = false;
      this.pictureBoxReSize.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBoxReSize_MouseDown);
      this.pictureBoxReSize.MouseEnter += new System.EventHandler(this.pictureBoxReSize_MouseEnter);
      this.pictureBoxReSize.MouseLeave += new System.EventHandler(this.pictureBoxReSize_MouseLeave);
      this.pictureBoxReSize.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pictureBoxReSize_MouseMove);
      this.pictureBoxReSize.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBoxReSize_MouseUp);
      // 
      // BaseForm
      // 
      this.AllowDrop = true;
      this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.Chartreuse;
      this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
      this.Controls.Add(this.pictureBoxReSize);
      this.Controls.Add(this.tableLayoutPanel1);
      this.DoubleBuffered = true;
      this.Name = "BaseForm";
      this.Padding = new System.Windows.Forms.Padding(2);
      this.Size = new System.Drawing.Size(211, 186);
      this.Load += new System.EventHandler(this.BaseForm_Load);
      this.LocationChanged += new System.EventHandler(this.BaseForm_LocationChanged);
      this.SizeChanged += new System.EventHandler(this.BaseForm_SizeChanged);
      this.DragDrop += new System.Windows.Forms.DragEventHandler(this.BaseForm_DragDrop);
      this.DragEnter += new System.Windows.Forms.DragEventHandler(this.BaseForm_DragEnter);
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.tableLayoutPanel2.ResumeLayout(false);
      this.tableLayoutPanel2.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.pictureBoxReSize)).EndInit();
      this.ResumeLayout(false);

    }
    #endregion
  }
}
