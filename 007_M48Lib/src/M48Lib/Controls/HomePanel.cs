using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

using MyApp.Actions;
using MyApp.Calibration2;
using MyApp.Utils;
using M48Lib.Properties;

namespace M48Lib.Controls
{
    /// <summary>
    /// Panel with specifiec buttons fitted in screen area.
    /// </summary>
    public class HomePanel : ButtonPanel
    {
        /// <summary>
        /// Page panel.
        /// </summary>
        public class PagePanel
        {
            /// <summary>
            /// Panel text.
            /// </summary>
            public string Text;
            /// <summary>
            /// Panel page key.
            /// </summary>
            public string PageKey;
            /// <summary>
            /// Panel hotkey.
            /// </summary>
            public string HotKey;

            /// <summary>
            /// Panel preview.
            /// </summary>
            public Image Preview { get; private set; }

            /// <summary>
            /// Panel location.
            /// </summary>
            public Point Location { get; set; }

            /// <summary>
            /// Panel size.
            /// </summary>
            public Size Size { get; set; }

            /// <summary>
            /// Panel is empty.
            /// </summary>
            public bool IsEmpty { get; set; }

            /// <summary>
            /// Panel is enabled.
            /// </summary>
            public bool Enabled { get; set; }

            /// <summary>
            /// Panel is visible.
            /// </summary>
            public bool Visible { get; set; }

            /// <summary>
            /// Panel hitted.
            /// </summary>
            public bool Hitted;

            /// <summary>
            /// Constructor.
            /// </summary>
            public PagePanel()
            {
                Text = "";
                PageKey = "";
                HotKey = "";

                Enabled = true;
                Visible = true;
            }

            /// <summary>
            /// Test hit.
            /// </summary>
            /// <param name="x">X coordinate.</param>
            /// <param name="y">Y coordinate.</param>
            /// <returns></returns>
            public bool IsHit(int x, int y)
            {
                Rectangle r = new Rectangle(Location, Size);

                return r.Contains(x, y);
            }

            /// <summary>
            /// Sets preview image.
            /// </summary>
            /// <param name="img">Preview image.</param>
            public void SetPreview(Image img)
            {
                Preview = img;
            }
        }

        /// <summary>
        /// Panel click event handler.
        /// </summary>
        public delegate void PagePanelClickEventHandler(object sender, PagePanelClickEventArgs e);

        /// <summary>
        /// Event arguments.
        /// </summary>
        public class PagePanelClickEventArgs
        {
            /// <summary>
            /// Page key.
            /// </summary>
            public string PageKey;

            /// <summary>
            /// Mouse event argument.
            /// </summary>
            public MouseEventArgs    CurrentMouseEventArgs;
            
            /// <summary>
            /// Constructor.
            /// </summary>
            /// <param name="page_key">Page key.</param>
            /// <param name="args">Argument.</param>
            public PagePanelClickEventArgs(string page_key,MouseEventArgs args)
            {
                PageKey = page_key;
                CurrentMouseEventArgs = args;
            }
        };

        /// <summary>
        /// Number of button columns.
        /// </summary>
        private const int COLUMNS = 6;

        /// <summary>
        /// Base padding before zoom.
        /// </summary>
        private static readonly float PADDING_0 = NumberLookup.bxt(25);

        /// <summary>
        /// Width used to compute the zoom factor.
        /// </summary>
        private static readonly float REDUCE_FACTOR = NumberLookup.bxt(26);

        /// <summary>
        /// Width used to measure the hot key text.
        /// </summary>
        private static readonly int KEY_WIDTH = NumberLookup.bxr(63);

        /// <summary>
        /// Default hot key font.
        /// </summary>
        private static Font key_font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(0), FontStyle.Bold, GraphicsUnit.Point);

        /// <summary>
        /// Default title font.
        /// </summary>
        private static Font title_font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(1), FontStyle.Regular, GraphicsUnit.Point);

        private bool _DisableEmptyPages;
        private bool _DisablePreview;
        private bool _HideNotEmptyIcon;
        private int pages;
        private double _ButtonMarginLeft;
        private double _ButtonMarginTop;
        private double _ButtonHorizontalSpacing;
        private double _ButtonVerticalSpacing;
        private bool _ButtonsFit;
        private Color _ButtonBackColor;
        private Color _ButtonBorderColor;
        private double _ButtonBorderSize;
        private Color _ButtonKeyForeColor;
        private Color _ButtonTitleForeColor;
        private Font _ButtonKeyFont;
        private Font _ButtonTitleFont;
        private int rows;
        private float PADDING = PADDING_0;

        /// <summary>
        /// Collection of page panels.
        /// </summary>
        public List<PagePanel> PagePanels;

        /// <summary>
        /// Disable empty pages.
        /// </summary>
        public bool DisableEmptyPages
        {
            get
            {
                return _DisableEmptyPages;
            }
            set
            {
                _DisableEmptyPages = value;
            }
        }

        /// <summary>
        /// Disable preview mode.
        /// </summary>
        public bool DisablePreview
        {
            get
            {
                return _DisablePreview;
            }
            set
            {
                _DisablePreview = value;
            }
        }

        /// <summary>
        /// Hides red icons.
        /// </summary>
        public bool HideNotEmptyIcon
        {
            get
            {
                return _HideNotEmptyIcon;
            }
            set
            {
                _HideNotEmptyIcon = value;
            }
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="num_pag"></param>
        public HomePanel(int num_pag)
        {
            PagePanels = new List<PagePanel>();
            _DisableEmptyPages = false;
            _DisablePreview = false;
            _HideNotEmptyIcon = false;
            pages          = num_pag;
            _ButtonMarginLeft = 10;
            _ButtonMarginTop = 10;
            _ButtonHorizontalSpacing = 8;
            _ButtonVerticalSpacing = 8;
            _ButtonBackColor = Color.White;
            _ButtonBorderColor = Color.FromArgb(35, 36, 37);
            _ButtonBorderSize = 2;
            _ButtonKeyForeColor = Color.FromArgb(0, 33, 34);
            _ButtonTitleForeColor = Color.Black;
            _ButtonKeyFont = key_font;
            _ButtonTitleFont = title_font;
           
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            // Rows are the ceiling of pages divided by COLUMNS, so 13 pages over 6 columns give 2
            // full rows plus 1 partial row, 3 in all; zero pages give zero rows.
            rows = pages / COLUMNS;

            if ((pages % COLUMNS) != 0)
                rows++;

            // Page numbers passed to PageUtilities start at 1, while PagePanels is indexed from 0,
            // so the panel for page i sits at index i - 1.
            for (int i = 1; i <= pages; i++)
            {
                PagePanel panel = new PagePanel();
                string key = PageUtilities.GetPageKey(i);
                panel.PageKey = key;
                panel.HotKey = PageUtilities.GetPageName(i);
                PagePanels.Add(panel);
            }
        }

        /// <summary>
        /// Sets all buttons disabled and not visible.
        /// </summary>
        public void ClearButtonStatus()
        {
            foreach (PagePanel panel in PagePanels)
            {
                panel.Enabled = false;
                panel.Visible = false;
            }
        }

        /// <summary>
        /// Sets button status from calibration items.
        /// </summary>
        public void SetButtonsStatus(MyApp.Actions.Document doc, CalibrationItemCollection items)
        {
            foreach (MyApp.Calibration2.CalibrationItem calItem in items)
            {
                // Only calibration items with exactly one physical value take part; items with
                // zero or several values leave the buttons as they are.
                if (calItem.PhysValues.Length != 1)
                    continue;

                SetButtonsStatus(doc, calItem.Name, calItem.PhysValues[0]);
            }
        }

        /// <summary>
        /// Sets button status from fast check.
        /// </summary>
        public void SetButtonsStatus(MyApp.Actions.Document doc, string item_name, string phys)
        {
            if (doc.ActionItems == null)
                return;
            
            ActionItem action_item = doc.ActionItems.FindByName(item_name);
            if (action_item == null) return;

            // Only the first matching dependency value is applied; with no match the buttons keep
            // their current state.
            DepValueCollection action_item_dep_collection = action_item.DepValues.FindByPhys(phys);            
            if (action_item_dep_collection.Count == 0) return;

            foreach (DepPage dep_page in action_item_dep_collection[0].DepPages)
                SetButtonStatus(dep_page);
        }

        /// <summary>
        /// Sets status of passed button.
        /// </summary>
        /// <param name="dpage">Button to set status to.</param>
        private void SetButtonStatus(DepPage dpage)
        {
            int index = dpage.Index;

            // A DepPage index at or past the panel count is ignored, so calibration data may name
            // more pages than this control holds; a negative index is not checked and would throw.
            if (index < PagePanels.Count)
            {
                PagePanels[dpage.Index].Enabled = dpage.Enabled;
                PagePanels[dpage.Index].Visible = dpage.Visible;

                this.Invalidate();
            }
        }

        /// <summary>
        /// Test enable button.
        /// </summary>
        /// <param name="index">Button index.</param>
        /// <returns></returns>
        public bool IsPanelEnabled(int index)
        {
            // Every pass reads PagePanels[index], not PagePanels[i], so the loop decides on its
            // first pass: the result is Enabled when the panel is visible, otherwise false.
            for (int i = index; i < PagePanels.Count; ++i)
            {
                if (PagePanels[index].Visible)
                   return PagePanels[index].Enabled;
            }

            return false;
        }
        
        /// <summary>
        /// Test visible button.
        /// </summary>
        /// <param name="index">Button index.</param>
        /// <returns></returns>
        public bool IsPanelVisible(int index)
        {
            if (index < PagePanels.Count)
               return PagePanels[index].Visible;

            return false;
        }

        /// <summary>
        /// Sets text to passed button.
        /// </summary>
        /// <param name="text">Button title text.</param>
        /// <param name="index">Button index.</param>
        public void SetText(string text, int index)
        {
            if (index < PagePanels.Count)
            {
                PagePanels[index].Text = text;
            }
        }

        /// <summary>
        /// Sets preview image to page panel.
        /// </summary>
        /// <param name="img">Page image.</param>
        /// <param name="index">Panel index.</param>
        public void SetPreview(Image img, int index)
        {
            if (index < PagePanels.Count)
            {
                PagePanels[index].SetPreview(img);
            }
        }

        /// <summary>
        /// Page click event handler.
        /// </summary>
        public event PagePanelClickEventHandler PagePanelClick;

        /// <summary>
        ///  Refreshes buttons.
        /// </summary>
        public void RefreshButtons()
        {
            this.Invalidate();
        }

        /// <summary>
        /// Test if button is interaptable.
        /// </summary>
        /// <param name="p">Page panel.</param>
        /// <returns></returns>
        private bool IsEnableHit(PagePanel p)
        {
            // Drawing uses this to pick normal or gray text; unlike IsHit it ignores Visible,
            // because hidden panels are never drawn.
            bool test = p.Enabled;
            if (test)
            {
                if (DisableEmptyPages)
                {
                    if (p.IsEmpty)
                        return false;
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Test if button can be clicked.
        /// </summary>
        /// <param name="p">Page panel.</param>
        /// <param name="e">Mouse events.</param>
        /// <returns></returns>
        private bool IsHit(PagePanel p, MouseEventArgs e)
        {
            // A panel is clickable only when the point lies inside its last painted bounds and it
            // is enabled, visible, and not an empty page while DisableEmptyPages is set. Location
            // and Size are only set in OnPaint, so before the first paint every panel has a zero
            // size and nothing is hit.
            bool hitted = p.IsHit(e.X,e.Y);
           
            if (!hitted)
                return false;              

            bool enabled = p.Enabled;
            if (!enabled) return false;

            if (!p.Visible) return false;

            if (DisableEmptyPages)
            {
                if (p.IsEmpty)
                    return false;
            }

            return true;
        }
        
        /// <summary>
        /// Processes mouse up event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            foreach (PagePanel panel in PagePanels)
            {
                if (IsHit(panel,e))
                {
                    bool secondaryButton = false;

                    // A right click still raises PagePanelClick but keeps the hover state, so a
                    // menu opened from the handler can still read the hovered page through
                    // GetHittedPageKey.
                    if (e.Button == System.Windows.Forms.MouseButtons.Right)
                        secondaryButton = true;                    

                    if (PagePanelClick != null)
                        PagePanelClick(this, new PagePanelClickEventArgs(panel.PageKey,e));

                    if (secondaryButton)
                        continue;

                    // After a left click the hover flag is cleared, so the preview or highlight is
                    // removed until the mouse moves again.
                    panel.Hitted = false;

                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Gets hitted page key.
        /// </summary>
        /// <returns></returns>
        public string GetHittedPageKey()
        {
            // Returns the first hovered panel's key, or an empty string when no panel is under the
            // mouse.
            foreach (PagePanel panel in PagePanels)
            {
                if (panel.Hitted)
                {
                    return panel.PageKey;
                }
            }

            return "";
        }

        /// <summary>
        /// Processes mouse move event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            bool check_flag = false;

            foreach (PagePanel panel in PagePanels)
            {

                bool test = IsHit(panel, e);

                // Invalidates only when some panel's hover state changed, so moving within one
                // button does not repaint the control.
                if (test != panel.Hitted)
                {
                    panel.Hitted = test;
                    check_flag = true;
                }
            }

            if(check_flag)
                this.Invalidate();
         }

        /// <summary>
        /// Gets/sets top left buttons margin.
        /// </summary>
        public double ButtonsMarginLeft
        {
            get { return _ButtonMarginLeft; }
            set { _ButtonMarginLeft = value; }
        }

        /// <summary>
        /// Gets/sets top top buttons margin.
        /// </summary>
        public double ButtonsMarginTop
        {
            get { return _ButtonMarginTop; }
            set { _ButtonMarginTop = value; }
        }

        /// <summary>
        /// Gets/sets horizontal buttons spacing.
        /// </summary>
        public double ButtonsHorizontalSpacing
        {
            get { return _ButtonHorizontalSpacing; }
            set { _ButtonHorizontalSpacing = value; }
        }

        /// <summary>
        /// Gets/sets vertical buttons spacing.
        /// </summary>
        public double ButtonsVerticalSpacing
        {
            get { return _ButtonVerticalSpacing; }
            set { _ButtonVerticalSpacing = value; }
        }

        /// <summary>
        /// Gets/sets buttons fit mode.
        /// </summary>
        public bool ButtonsFit
        {
            get { return _ButtonsFit; }
            set { _ButtonsFit = value; }
        }

        /// <summary>
        /// Gets/sets buttons back color.
        /// </summary>
        public Color ButtonsBackColor
        {
            get { return _ButtonBackColor; }
            set { _ButtonBackColor = value; }
        }

        /// <summary>
        /// Gets/sets buttons border color.
        /// </summary>
        public Color ButtonsBorderColor
        {
            get { return _ButtonBorderColor; }
            set { _ButtonBorderColor = value; }
        }

        /// <summary>
        /// Gets/sets buttons border size.
        /// </summary>
        public double ButtonsBorderSize
        {
            get { return _ButtonBorderSize; }
            set { _ButtonBorderSize = value; }
        }

        /// <summary>
        /// Gets/sets buttons key foreground.
        /// </summary>
        public Color ButtonsKeyForeColor
        {
            get { return _ButtonKeyForeColor; }
            set { _ButtonKeyForeColor = value; }
        }

        /// <summary>
        /// Gets/sets buttons title foreground.
        /// </summary>
        public Color ButtonsTitleForeColor
        {
            get { return _ButtonTitleForeColor; }
            set { _ButtonTitleForeColor = value; }
        }

        /// <summary>
        /// Gets/sets buttons key font.
        /// </summary>
        public Font ButtonsKeyFont
        {
            get { return _ButtonKeyFont; }
            set { _ButtonKeyFont = value; }
        }

        /// <summary>
        ///  Gets/sets buttons title font.
        /// </summary>
        public Font ButtonsTitleFont
        {
            get { return _ButtonTitleFont; }
            set { _ButtonTitleFont = value; }
        }

        /// <summary>
        /// Calculates fitted buttons size.
        /// </summary>
        /// <returns></returns>
        public Size CalcButtonSize()
        {
            bool fit = ButtonsFit;

            // With ButtonsFit the height is shared among the rows the pages actually need;
            // otherwise it is divided as if there were COLUMNS rows, giving a square 6 by 6 grid
            // layout.
            int r = fit ? rows : COLUMNS;

            // Width takes off both side margins and the five gaps between six columns. For
            // example, a 500 wide client area with margin 10 and spacing 8 gives (500 - 20 - 40) /
            // 6, about 73.
            int width = (int) Math.Round((this.ClientSize.Width - ButtonsMarginLeft * 2 - ButtonsHorizontalSpacing * (COLUMNS - 1)) / COLUMNS);
            // If r is zero, as with no pages and ButtonsFit set, this divides by zero; the double
            // result is then not finite and the int cast gives an undefined value.
            int height = (int)Math.Round((this.ClientSize.Height - ButtonsMarginTop * 2 - ButtonsVerticalSpacing * (r - 1)) / r);

            return new Size(width, height);
        }

        /// <summary>
        /// Draws button hot key and title text.
        /// </summary>
        /// <param name="g">Graphics to use.</param>
        /// <param name="panel">Page panel.</param>
        private void DrawText(Graphics g, PagePanel panel)
        {
            SizeF stringSizeKey = MeasureString(g, panel.HotKey, ButtonsKeyFont, KEY_WIDTH);

            SolidBrush keyBrush;
            SolidBrush titleBrush;

            if (IsEnableHit(panel))
            {
                keyBrush = new SolidBrush(ButtonsKeyForeColor);
                titleBrush = new SolidBrush(ButtonsTitleForeColor);
            }
            else
            {
                keyBrush = new SolidBrush(Color.Gray);
                titleBrush = new SolidBrush(Color.Gray);
            }

            // The title is placed just under the measured height of the hotkey, with a smaller top
            // padding, so the hotkey height fixes where the title starts.
            g.DrawString(panel.HotKey, ButtonsKeyFont, keyBrush, new PointF(panel.Location.X + PADDING, panel.Location.Y + PADDING));

            // A "|" in the page text marks a line break in the title.
            g.DrawString(panel.Text.Replace("|", Environment.NewLine), ButtonsTitleFont, titleBrush, new PointF(panel.Location.X + PADDING, panel.Location.Y + PADDING / 1.4f + stringSizeKey.Height));
            keyBrush.Dispose();
            titleBrush.Dispose();
        }

        /// <summary>
        /// Measures string into buffer.
        /// </summary>
        /// <param name="graphics">Graphics used.</param>
        /// <param name="text">Text.</param>
        /// <param name="font">Font.</param>
        /// <param name="width">Buffer width.</param>
        /// <returns></returns>
        private static SizeF MeasureString(Graphics graphics, string text, Font font, int width)
        {
            // GenericTypographic leaves out the extra padding of the default format, so the
            // measured height fits the drawn key tightly; LineLimit counts only whole lines that
            // fit within the width.
            StringFormat format = new StringFormat(StringFormat.GenericTypographic);
            format.FormatFlags |= StringFormatFlags.LineLimit;
            format.Trimming = StringTrimming.None;
            return graphics.MeasureString(text, font, width, format);
        }

        /// <summary>
        /// Called on paint event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            Bitmap on_img = new Bitmap(M48Lib.Properties.Resources.BitmapResource2);

            // Padding and the marker size scale with the control width relative to REDUCE_FACTOR,
            // so the layout grows and shrinks with the control.
            float zoom = (float)this.Width / REDUCE_FACTOR;

            this.PADDING = PADDING_0 * zoom;
            int x = 0;
            int y = 0;
            int w = (int)(on_img.Width * zoom);
            int h = (int)(on_img.Height * zoom);

            Rectangle r = new Rectangle(x, y, w, h);

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            int size_x;
            int size_y; 
            Size s = CalcButtonSize();
            size_x = s.Width;
            size_y = s.Height;
            
            int k = 0;

            // The outer loop runs over rows; when ButtonsFit is off it allows COLUMNS rows, and
            // panels past that are neither placed nor drawn.
            int items_per_row = ButtonsFit ? rows : COLUMNS;

            for (int i = 0; i < items_per_row; ++i)
            {
                for (int j = 0; j < COLUMNS; ++j)
                {
                    if (k >= this.PagePanels.Count)
                        break;                       

                    PagePanel panel = this.PagePanels[k];

                    int xx = (int)Math.Round(ButtonsMarginLeft + (size_x + ButtonsHorizontalSpacing) * j);
                    int yy = (int)Math.Round(ButtonsMarginTop + (size_y + ButtonsVerticalSpacing) * i);
                    // Positions are stored even for hidden panels, so hit tests follow the current
                    // layout; hidden panels still fail IsHit through their Visible flag.
                    panel.Location = new Point(xx,yy);
                    panel.Size = new Size(size_x, size_y);

                    if(panel.Visible == false)
                    {
                        k++;
                        continue;
                    }

                    Rectangle rect = new Rectangle(panel.Location, panel.Size);

                    using (LinearGradientBrush brush = new LinearGradientBrush(rect, ButtonsBackColor, ButtonsBackColor, LinearGradientMode.Horizontal))
                    {
                        e.Graphics.FillRectangle(brush, rect);
                    }

                    //
                    // Border edges
                    //
                    using (Pen pen = new Pen(System.Drawing.Color.DarkGray, (float)ButtonsBorderSize / 1.4f))
                    {
                        // Only the bottom and right edges are drawn, each moved in by the pen
                        // width at the far end, which gives a shadow look.
                        e.Graphics.DrawLine(pen, rect.Left + (float)ButtonsBorderSize / 1.4f, rect.Bottom, rect.Right, rect.Bottom);
                        e.Graphics.DrawLine(pen, rect.Right, rect.Bottom, rect.Right, rect.Top + (float)ButtonsBorderSize / 1.4f);
                    }

                    if (DisablePreview)
                    {
                        DrawText(e.Graphics, panel);

                        //
                        // Show red not empty icon.
                        //
                        if (!HideNotEmptyIcon)
                        {
                            // The marker is placed at the bottom left of the button, inside the
                            // scaled padding; r keeps its scaled size and only its location
                            // changes for each panel.
                            Point point = new Point((int)Math.Round(panel.Location.X + PADDING),
                                                    (int)Math.Round(panel.Location.Y + panel.Size.Height - r.Height - PADDING));

                            if (!panel.IsEmpty)
                            {
                                r.Location = point;
                                e.Graphics.DrawImage(on_img, r);
                            }
                        }

                        if (panel.Hitted)
                        {
                            using (Pen pen = new Pen(ButtonsBorderColor, (float)ButtonsBorderSize))
                                e.Graphics.DrawRectangle(pen, rect);
                        }
                    }
                    else
                    {
                        //If page is hitted draws preview over it
                        if (panel.Hitted)
                        {
                            // In preview mode a hovered panel shows its preview drawn at native
                            // size from the top left corner instead of the text and marker;
                            // without a preview only the border is drawn.
                            if (panel.Preview != null)
                                e.Graphics.DrawImage(panel.Preview, new Point(xx, yy));

                            using (Pen pen = new Pen(ButtonsBorderColor, (float)ButtonsBorderSize))
                                e.Graphics.DrawRectangle(pen, rect);
                        }
                        else
                        {
                            DrawText(e.Graphics, panel);

                            //
                            // Show red not empty icon.
                            //
                            if (!HideNotEmptyIcon)
                            {
                                Point point = new Point((int)Math.Round(panel.Location.X + PADDING),
                                                        (int)Math.Round(panel.Location.Y + panel.Size.Height - r.Height - PADDING));

                                if (!panel.IsEmpty)
                                {
                                    r.Location = point;
                                    e.Graphics.DrawImage(on_img, r);
                                }
                            }
                        }
                    }
                    k++; 
                } 
            }

            on_img.Dispose();
        }
    }
}
