namespace MyApp.FormConfig {
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Xml.Serialization;
  using System.Windows.Forms;
  using CommonLib;
  using Newtonsoft.Json;
  using static ASAP2Lib.ASAP2_SectionsForm;
  using System.Drawing.Design;
  using System.Collections.Generic;
  using System.Xml.Schema;
  using ASAP2Lib;
  using System.Text;
  using MyApp.Utils;
  using MyApp.Comp;
  using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

  /// <summary>IFormConfig の基底クラス。コンフィグ FORM を定義する上での基本的なプロパティと、取扱いに関するメソッドが定義されています。</summary>
  public abstract class FormConfigBase : IFormConfig, ICloneable, IFormConfigPageKey, IFormConfigCommonProperties {

    /// <summary>基本のとなる横幅サイズ 480px</summary>
    public static int BASE_WIDTH = 480;
    /// <summary>デフォルトの Window 表示域の横幅サイズ primary display monitor size</summary>
    public static int DEFAULT_SCREEN_WIDTH = Screen.PrimaryScreen.Bounds.Width;

    /// <summary>Separator of the keys in PageKey.</summary>
    public static readonly string SEPARATOR = GLB.PAGE_KEY_SEPARATOR.ToString();

    /// <summary>メニュー情報</summary>
    public static MenuInfo MyMenuInfo = new MenuInfo();

    /// <summary>タイトル表示用の文字列 : null</summary>
    public const string TITLE__STR_NULL = "null";
    /// <summary>タイトル表示用の文字列 : no item</summary>
    public const string TITLE__STR_NO_ITEM = "no item";
    /// <summary>タイトル表示用の文字列 : no items</summary>
    public const string TITLE__STR_NO_ITEMS = "no items";
    /// <summary>タイトル表示用の文字列 : not compatible</summary>
    public const string TITLE__STR_NOT_COMPATIBLE = "not compatible";
    /// <summary>タイトル表示用の文字列 : exception</summary>
    public const string TITLE__STR_EXCEPTION = "exception";

    /// <summary>この FormConfig を Page に追加したかどうかを示すフラグ</summary>
    public bool AddedToPage { get; set; }

    /// <summary>アップグレードの判別用</summary>
    public int UpgradeValue { get; set; }

    /// <summary>この FormConfig を追加した Page のコントロール領域の横幅 ( FormConfig の Size と Location の計算に利用する ）</summary>
    public int ContainerWidth { get; set; }

    //////////////////// INTERFACE IFormConfig IMPLEMENTATION ////////////////////

    /// <summary>Form config の ID </summary>
    public int Id { get; set; }

    /// <summary>Form config の タイトル</summary>
    public string Title { get; set; }

    /// <summary>選択された Page(s) の Key : BaseGrp=*{\r\n}TabName=*{\r\n}</summary>
    public string PageKey { get; set; }

    /// <summary>Form config にセットされる ASAP2 変数</summary>
    public virtual TreeNodes Items { get; set; }

    /// <summary>Form config の Size</summary>
    public SizeF Size { get; set; }

    /// <summary>Form の Location</summary>
    public PointF Location { get; set; }

    /// <summary>FormConfig の設定完了を示すフラグ</summary>
    public bool Marked { get; set; }

    /// <summary>選択された配列の Key : 空白文字は格納されていません.</summary>
    public string[] PageKeyArray {
      get {
        // RemoveEmptyEntries drops the blank pieces left by joining with Environment.NewLine,
        // because a separator split of "\r\n" leaves an empty entry between '\r' and '\n'. Throws
        // if PageKey is null, which the default constructor (used by XML deserialization) leaves
        // unset.
        return this.PageKey.Split(new char[1] { GLB.PAGE_KEY_SEPARATOR }, StringSplitOptions.RemoveEmptyEntries);
      }
    }

    /// <summary>
    /// 指定された PageKey が、この FormConfig に設定 PageKey にあるかを取得する.
    /// </summary>
    /// <param name="selected_page_key">指定する Page Key</param>
    /// <returns>判定結果 : 含まれている場合 true、含まれていない場合 false</returns>
    public bool PageKeyIsIn(string selected_page_key) {
      // A null or empty key never matches, even when PageKey itself is empty.
      if (!string.IsNullOrEmpty(selected_page_key)) {
        string[] page_key_array = PageKeyArray;
        foreach (string key in page_key_array) {
          if (key == selected_page_key) {
            return true;
          }
        }
      }
      return false;
    }

    /// <summary>
    /// この FormConfig の設定 PageKey に要素を追加する.
    /// </summary>
    /// <param name="page_key">追加する PageKey</param>
    public void PageKeyAdd(string page_key) {
      if (string.IsNullOrEmpty(page_key)) {
        return;
      }
      // Duplicates are skipped, so each key appears at most once in PageKey.
      foreach (var k in PageKeyArray) {
        if (k == page_key) {
          return;
        }
      }
      // When PageKey starts empty the result begins with a newline; PageKeyArray hides it because
      // empty entries are removed.
      PageKey = PageKey + Environment.NewLine + page_key;
    }

    /// <summary>
    /// この FormConfig の設定 PageKey から要素を削除する.
    /// この削除対象となる PageKey がない場合、削除は行われない.
    /// </summary>
    /// <param name="page_key">削除対象の Page Key</param>
    public void PageKeyRemove(string page_key) {
      if (string.IsNullOrEmpty(page_key)) {
        return;
      }
      // Works on a copy so PageKey is rebuilt from the surviving keys only; every occurrence of
      // page_key is cleared, not just the first.
      string[] tmp = new string[this.PageKeyArray.Length];
      PageKeyArray.CopyTo(tmp, 0);

      for (int i = 0; i < tmp.Length; i++) {
        if (tmp[i] == page_key) {
          tmp[i] = "";
        }
      }
      string pk = "";
      for (int i = 0; i < tmp.Length; i++) {
        if (!string.IsNullOrEmpty(tmp[i])) {
          pk += tmp[i] + Environment.NewLine;
        }
      }
      // Trim drops the trailing newline; removing the last key leaves PageKey as "", which
      // PageKeyIsEmpty reports as empty.
      this.PageKey = pk.Trim();
    }

    /// <summary>
    /// Page Key を上書きセットする.
    /// </summary>
    /// <param name="page_key">セットする Page Key</param>
    public void PageKeySet(string page_key) {
      // Throws on null, unlike the constructor, which turns a null key into "".
      this.PageKey = page_key.Trim();
    }

    /// <summary>
    /// この FormConfig が Page を指定していないかどうか.
    /// </summary>
    /// <returns>判定結果 : 指定していない場合 true</returns>
    public bool PageKeyIsEmpty() {
      return string.IsNullOrEmpty(this.PageKey);
    }

    /// <summary>
    /// Page Key の配列から最小値を取得する.
    /// </summary>
    /// <returns>最小値</returns>
    public string PageKeyGetLower() {
      // Assumes every key is "KEY<n>" with n in the Int16 range, e.g. "KEY3" gives 3.
      // Any other text makes Convert.ToInt16 throw, and with no keys tmp[0] throws
      // IndexOutOfRangeException.
      short[] tmp = new short[this.PageKeyArray.Length];
      for (int i = 0; i < this.PageKeyArray.Length; i++) {
        tmp[i] = Convert.ToInt16(this.PageKeyArray[i].Replace(PageUtilities.PAGE_KEY_PREFIX, "").Trim());
      }
      Array.Sort(tmp);
      // Sorting numerically makes "KEY2" lower than "KEY10", where a string sort would
      // put 10 first.
      return PageUtilities.PAGE_KEY_PREFIX + tmp[0].ToString();
    }

    //////////////////// CREATING CONFIG GUI  ////////////////////

    /// <summary>Title プロパティに設定される値の初期値</summary>
    protected const string _DEFAULT_TITLE = "";

    private SerializableColor _TitleForeColor;
    private SerializableColor _TitleBackColor;
    private SerializableColor _BorderColor;

    /// <summary> Window の タイトル署名のテキストの Fore Color の初期値 </summary>
    internal SerializableColor Get_TitleForeColor() { return new SerializableColor(Color.Black); }
    /// <summary> Window の タイトル署名のテキストの Fore Color </summary>
    [Browsable(false)]
    public SerializableColor TitleForeColor {
      // Lazily creates the default color, so a config built by the default constructor or
      // deserialized without this element still returns a color, never null.
      get { return _TitleForeColor ?? (_TitleForeColor = Get_TitleForeColor()); }
      set { _TitleForeColor = value; }
    }
    /// <summary> Window の タイトル署名のテキストの Fore Color </summary>
    [Category("General")]
    [NotifyParentProperty(true)]
    [XmlIgnore]
    public Color TitleForeColor_ {
      // Color-typed twin shown in the property grid; XmlIgnore keeps the SerializableColor
      // property as the only form written to XML.
      get { return (Color)(_TitleForeColor ?? (_TitleForeColor = Get_TitleForeColor())); }
      set { _TitleForeColor = (SerializableColor)value; }
    }

    /// <summary> Window の タイトル署名のテキストの Back Color の初期値 </summary>
    internal SerializableColor Get_TitleBackColor() { return new SerializableColor(Color.White); }
    /// <summary> Window の タイトル署名のテキストの Back Color </summary>
    [Browsable(false)]
    public SerializableColor TitleBackColor {
      get { return _TitleBackColor ?? (_TitleBackColor = Get_TitleBackColor()); }
      set { _TitleBackColor = value; }
    }
    /// <summary> Window の タイトル署名のテキストの Back Color </summary>
    [Category("General")]
    [NotifyParentProperty(true)]
    [XmlIgnore]
    public Color TitleBackColor_ {
      get { return (Color)(_TitleBackColor ?? (_TitleBackColor = Get_TitleBackColor())); }
      set { _TitleBackColor = (SerializableColor)value; }
    }

    /// <summary> Window の Border Color の初期値 </summary>
    internal SerializableColor Get_BorderColor() { return new SerializableColor(Color.Silver); }
    /// <summary> Window の Border Color </summary>
    [Browsable(false)]
    public SerializableColor BorderColor {
      get { return _BorderColor ?? (_BorderColor = Get_BorderColor()); }
      set { _BorderColor = value; }
    }
    /// <summary> Window の Border Color </summary>
    [Category("General")]
    [NotifyParentProperty(true)]
    [XmlIgnore]
    public Color BorderColor_ {
      get { return (Color)(_BorderColor ?? (_BorderColor = Get_BorderColor())); }
      set { _BorderColor = (SerializableColor)value; }
    }

    /// <summary>Window のボーダーサイズ デフォルトは 2px</summary>
    public Padding BorderSize { get; set; }

    /// <summary>Form (Window) 名 を非表示にする</summary>
    public bool HideWindowId { get; set; }

    /// <summary>Window の Close ボタンを非表示にする</summary>
    public bool HideCloseButton { get; set; }

    /// <summary>Window 右下のドットを非表示にする</summary>
    public bool HideResizeDot { get; set; }

    /// <summary>Window の タイトル署名の付帯情報を非表示にする</summary>
    public bool HideTitleUnit { get; set; }

    /// <summary>Window にスクロールバーを表示しない．</summary>
    public bool NoScroll { get; set; }

    // constructor

    /// <summary>IFormConfig の デフォルト コンストラクタ</summary>
    public FormConfigBase() { }

    /// <summary>IFormConfig の コンストラクタ</summary>
    /// <param name="form_id">指定する Id 番号</param>
    /// <param name="page_key">指定する Page Key</param>
    /// <param name="p_container_width">使用する Page の横幅より遅延バインディング</param>
    public FormConfigBase(int form_id, string page_key, int p_container_width) {

      this.Id = form_id;
      // A null page key becomes "" so the PageKey helpers can split it without a null check.
      this.PageKey = page_key == null ? "" : page_key;
      ContainerWidth = p_container_width;

      // set / initialize properties value :

      Items = new TreeNodes();
      Marked = false;

      // Assigns fresh instances so each config owns its own default colors.
      TitleForeColor = Get_TitleForeColor();
      TitleBackColor = Get_TitleBackColor();
      BorderColor = Get_BorderColor();
      BorderSize = new Padding(2);

      HideWindowId = false;
      HideCloseButton = false;
      HideResizeDot = false;
      HideTitleUnit = false;
      NoScroll = false;

      // upgrade value : upgrade counter
      UpgradeValue = 1;
    }

    /// <summary>
    /// Builds "[page] Title (Id) __" with a 1-based page number from the lowest page key, e.g. "[1]
    /// Speed (5) __" for a lowest index of 0. Throws under the same conditions as PageKeyGetLower.
    /// </summary>
    public string ProgressText() {
      StringBuilder buff = new StringBuilder();
      buff.Append("[");
      buff.Append(PageUtilities.PageKeyToPageIndex(PageKeyGetLower()) + 1);
      buff.Append("] ");
      buff.Append(Title);
      buff.Append(" (");
      buff.Append(Id);
      buff.Append(") __");

      return buff.ToString();
    }

    /// <summary>FormConfig で定義されているプロパティから Font を取得する</summary>
    public static Font GetConfigFont(Font f, double w) {
      // r = BASE_WIDTH / w. For w = 960, r = 0.5, so a 10pt control font is stored as 5pt.
      // GetControlFont applies the inverse and returns it to 10pt.
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new Font(f.FontFamily, f.Size * (float)r, f.Style);
    }

    /// <summary>実際に表示される Window から Font を取得する</summary>
    public static Font GetControlFont(Font f, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new Font(f.FontFamily, f.Size / (float)r, f.Style);
    }

    /// <summary>FormConfig で定義されているプロパティから PointF を取得する</summary>
    public static double GetConfigCoord(double x, double w) {
      // Control-to-config coordinate: with w = 960, x = 200 is stored as 100. A w of 0 gives an
      // infinite ratio rather than an exception, because this is double division.
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return x * r;
    }
    /// <summary>FormConfig で定義されているプロパティから PointF を取得する</summary>
    public static double GetConfigCoord(int x, double w) {
      return FormConfigBase.GetConfigCoord((double)x, w);
    }

    /// <summary>FormConfig で定義されているプロパティから PointF を取得する</summary>
    public static PointF GetConfigLocation(double x, double y, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new PointF((float)(x * r), (float)(y * r));
    }
    /// <summary>FormConfig で定義されているプロパティから PointF を取得する</summary>
    public static PointF GetConfigLocation(int x, int y, double w) {
      return FormConfigBase.GetConfigLocation((double)x, (double)y, w);
    }
    /// <summary>FormConfig で定義されているプロパティから PointF を取得する</summary>
    public static PointF GetConfigLocation(PointF p, double w) {
      return FormConfigBase.GetConfigLocation(p.X, p.Y, w);
    }

    /// <summary>FormConfig で定義されているプロパティから SizeF を取得する</summary>
    public static SizeF GetConfigSize(double width, double height, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new SizeF((float)(width * r), (float)(height * r));
    }
    /// <summary>FormConfig で定義されているプロパティから SizeF を取得する</summary>
    public static SizeF GetConfigSize(int width, int height, double w) {
      return FormConfigBase.GetConfigSize((double)width, (double)height, w);
    }
    /// <summary>FormConfig で定義されているプロパティから SizeF を取得する</summary>
    public static SizeF GetConfigSize(SizeF s, double w) {
      return FormConfigBase.GetConfigSize(s.Width, s.Height, w);
    }

    /// <summary>FormConfig で定義されているプロパティから PaddingF を取得する</summary>
    public static PaddingF GetConfigPadding(PaddingF p, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      PaddingF pf = new PaddingF(p);
      pf.Scale(r);
      return pf;
    }

    /// <summary>実際に表示される Window から丸められた座標値を取得する</summary>
    public static int RoundControlCoord(double x, double w) {
      // Rounding happens only after scaling, so stored fractions survive repeated round trips
      // between config and control values.
      return (int)Math.Round(FormConfigBase.GetControlCoord(x, w));
    }

    /// <summary>実際に表示される Window から座標値を取得する</summary>
    public static double GetControlCoord(double x, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      // Inverse of GetConfigCoord: with w = 960, stored 100 returns to 200.
      return x / r;
    }

    /// <summary>実際に表示される Window から丸められた Point を取得する</summary>
    public static Point RoundControlLocation(double x, double y, double w) {
      return Point.Round(FormConfigBase.GetControlLocation(x, y, w));
    }

    /// <summary>実際に表示される Window から丸められた Point を取得する</summary>
    public static Point RoundControlLocation(PointF p, double w) {
      return Point.Round(FormConfigBase.GetControlLocation(p.X, p.Y, w));
    }

    /// <summary>実際に表示される Window から PointF を取得する</summary>
    public static PointF GetControlLocation(double x, double y, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new PointF((float)(x / r), (float)(y / r));
    }
    /// <summary>実際に表示される Window から PointF を取得する</summary>
    public static PointF GetControlLocation(PointF p, double w) {
      return FormConfigBase.GetControlLocation(p.X, p.Y, w);
    }

    /// <summary>実際に表示される Window から丸められた Size を取得する</summary>
    public static Size RoundControlSize(double width, double height, double w) {
      return System.Drawing.Size.Round(FormConfigBase.GetControlSize(width, height, w));
    }
    /// <summary>実際に表示される Window から丸められた Size を取得する</summary>
    public static Size RoundControlSize(SizeF s, double w) {
      return System.Drawing.Size.Round(FormConfigBase.GetControlSize(s.Width, s.Height, w));
    }

    /// <summary>実際に表示される Window から SizeF を取得する</summary>
    public static SizeF GetControlSize(double width, double height, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      return new SizeF((float)(width / r), (float)(height / r));
    }
    /// <summary>実際に表示される Window から SizeF を取得する</summary>
    public static SizeF GetControlSize(SizeF s, double w) {
      return FormConfigBase.GetControlSize(s.Width, s.Height, w);
    }

    /// <summary>実際に表示される Window から丸められた Padding を取得する</summary>
    public static Padding RoundControlPadding(PaddingF p, double w) {
      return FormConfigBase.GetControlPadding(p, w).Round();
    }

    /// <summary>実際に表示される Window から PaddingF を取得する</summary>
    public static PaddingF GetControlPadding(PaddingF p, double w) {
      double r = MyApp.FormConfig.FormConfigBase.BASE_WIDTH / w;
      PaddingF pf = new PaddingF(p);
      // Scales by 1/r to undo GetConfigPadding, e.g. a stored padding of 1 at w = 960 becomes 2.
      pf.Scale(1.00 / r);
      return pf;
    }

    /// <summary>Float のプロパティから実際の大きさに変換し Point を取得する</summary>
    public Point GetFormLocation() {
      // Treats the stored values as raw control pixels and rescales them once into the BASE_WIDTH
      // scale. UpgradeValue is set first, so a second call never repeats the conversion.
      if (UpgradeValue == 0) {
        UpgradeValue = 1;
        SetConfigLocation(Point.Round(this.Location));
        SetConfigSize(System.Drawing.Size.Round(this.Size));
      }
      // ContainerWidth must be the current page width; the same stored Location gives larger
      // pixels on a wider page.
      return FormConfigBase.RoundControlLocation(Location, (double)ContainerWidth);
    }

    /// <summary>Float のプロパティから実際の大きさに変換し Size を取得する</summary>
    public Size GetFormSize() {
      // Same one-time conversion as in GetFormLocation, so calling either method first gives the
      // same result.
      if (UpgradeValue == 0) {
        UpgradeValue = 1;
        SetConfigLocation(Point.Round(this.Location));
        SetConfigSize(System.Drawing.Size.Round(this.Size));
      }
      return FormConfigBase.RoundControlSize(Size, (double)ContainerWidth);
    }

    /// <summary>PointF を Float のプロパティに設定する</summary>
    public void SetConfigLocation(Point p) {
      // With ContainerWidth 960, a point (200, 100) is stored as (100, 50). ContainerWidth 0
      // yields infinities.
      double r = (double)FormConfigBase.BASE_WIDTH / (double)ContainerWidth;
      Location = new PointF(p.X * (float)r, p.Y * (float)r);
    }

    /// <summary>SizeF を Float のプロパティに設定する</summary>
    public void SetConfigSize(Size s) {
      double r = (double)FormConfigBase.BASE_WIDTH / (double)ContainerWidth;
      Size = new SizeF(s.Width * (float)r, s.Height * (float)r);
    }

    // general method:

    /// <summary>この FormConfig の clone を作成する</summary>
    public virtual object Clone() {
      Type type = this.GetType();
      // Runs the subtype's (int, string, int) constructor; every subclass needs one or
      // CreateInstance throws MissingMethodException. That constructor also resets the defaults,
      // which the lines below overwrite.
      FormConfigBase clone = (FormConfigBase)Activator.CreateInstance(type, new object[] { Id, PageKey, ContainerWidth });
      clone.Title = this.Title;
      clone.Size = Size;
      clone.Location = Location;

      for (int i = 0; i < this.Items.Count; i++) {
        // Copies references into the clone's new list; both configs share the same TreeNode
        // objects.
        clone.Items.Add(Items[i]);
      }
      clone.TitleForeColor = this.TitleForeColor;
      clone.TitleBackColor = this.TitleBackColor;
      clone.BorderColor = this.BorderColor;
      clone.BorderSize = this.BorderSize;
      clone.HideWindowId = this.HideWindowId;
      clone.HideCloseButton = this.HideCloseButton;
      clone.HideResizeDot = this.HideResizeDot;
      clone.HideTitleUnit = this.HideTitleUnit;
      clone.NoScroll = this.NoScroll;

      // マークされているかどうか
      clone.Marked = this.Marked;

      // upgrade value : upgrade counter
      clone.UpgradeValue = this.UpgradeValue;
      return clone;
    }

    /// <summary>ASAP2 プロジェクトと読み込んた ASAP2 データファイルとの照合．</summary>
    virtual public void RefreshNodes(Func<TreeNode, TreeNode> node_getter) {

      for (int i = 0; i < this.Items.Count; i++) {
        // Saves the user settings before the node is replaced, so they can be put back onto the
        // freshly loaded node.
        TreeNode copy = this.Items[i].CloneUserProp();
        TreeNode node = node_getter(this.Items[i]);
        if (node != null) {
          // The node returned by node_getter takes the old slot, keeping the item order and count.
          this.Items[i] = node;
          this.Items[i].Deleted = false;
          // Invalid saved settings are reset to defaults rather than copied onto the new node.
          if (!copy.CheckUserProp()) {
            copy.InitUserProp();
          }
          this.Items[i].RestoreUserProp(copy);

        } else {
          // A variable missing from the loaded data stays in the list, marked Deleted with its
          // value cleared, so it can be found again by a later refresh.
          this.Items[i].Value = "";
          this.Items[i].Deleted = true;
        }
      }
    }
  }
}
