/*
 * Draws a round gauge control on top of MaxMeters, with tick marks, number labels, arrows and a
 * value caption inside a shaded ring. The constructor sets paint styles and calls SetDefault,
 * which assigns the properties through their setters and then hooks Resize. updateRect derives
 * nested rectangles from the client area and forces Height from Width and dividerwidth. It runs on
 * each resize and again at the start of every OnPaint. The paint methods then read those rectangle
 * fields and map angles to points with the two PointAtAngle overloads, in a fixed order: shadow,
 * ticks, arrows, numbers, text.
 */
using System;
using Drawing = System.Drawing;
using System.Drawing.Drawing2D;
using WinForms = System.Windows.Forms;
using System.ComponentModel;
using CommonLib.Properties;
using CommonLib;

namespace CommonLib
{
    public partial class MaxMetersLeft : MaxMeters
    {
        #region Rects
        /// <summary>
        /// Layout rectangles shared between updateRect and the paint methods. Each is a copy of
        /// another one, inset or grown, so together they form concentric ellipse bounds for the
        /// ring, the ticks and the labels.
        /// </summary>
        private Drawing.RectangleF text_rect;
        private Drawing.RectangleF taskBar_rect;
        private Drawing.RectangleF outerbox;
        private Drawing.RectangleF thick_rect;
        private Drawing.RectangleF bar_rect;
        private Drawing.RectangleF bar_nextbox;
        private Drawing.RectangleF barOuterRect;
        private Drawing.RectangleF bar_olink1;
        #endregion

        #region Bar : колбаса
        private int bar_height;
        private Drawing.Color bar_bordercolor;
        private Drawing.Color bar_argbcolor;
        /// <summary>
        /// Chosen once in the constructor. PaintBars and PaintNumbers add the angular step when it
        /// is set and subtract it when it is not.
        /// </summary>
        private bool barsClockwise;
        private int bar_innermargin;
        private Drawing.Brush passive_Bar_brush;
        private int bar_outermargin;
        private int bar_borderwidth; //толщина бордюра колбасы
        #endregion

        #region Arrow: стрелка
        private int arrow_angleSpan;
        #endregion

        #region ring_depth
        /// <summary>
        /// Sum of the outer margin, inner margin, bar height and a bz term, recomputed in
        /// updateRect. outerbox is inset from taskBar_rect by this amount plus Font.Size.
        /// </summary>
        private int ring_depth;
        #endregion

        #region DividerWidth
        /// <summary>
        /// Divisor of Width in updateRect: Height becomes Width / dividerwidth, so for example 110
        /// / 0.5 gives 220.
        /// </summary>
        private float dividerwidth;
        private const float default_dividerwidth = 0.46f;

        #endregion

        #region DividerArrowBase
        private float divider_arrow_y;
        private const float default_divider_arrow_base = 1.4f;
        #endregion

        #region Decimals
        private int numdecimals;//количество цифирок после запятой
        #endregion

        #region BackColor
        private Drawing.Color backgound_color; //цвет фона
        #endregion

        #region Defaults
        private const int default_width = 110;
        private const int default_height = 110;
        private const int default_numbars = 9;
        private const int default_max = 100;
        private const int default_min = 0;
        private const int default_angle = 90;
        private const int default_borderwidth = 3;
        private const int default_decimals = 2;
        private const int default_outermargin = 5;
        private const int default_innermargin = 4;
        private const int default_barheight = 5;
        private const int default_arrowspan = 10;
        #endregion

        #region деления
        private const int pervodeleniye_level = 3;
        private const int podeleniye_level2 = 2;
        private const int podeleniye_level3 = 2;
        #endregion

        /// <summary>
        /// Hides the base Decimals. PaintNumbers passes this value to Math.Round, which takes 0 to
        /// 15 only.
        /// </summary>
        [Browsable(true)]
        [Description("Gets or sets the decimals.")]
        [Category("Appearance")]
        [DefaultValue(2)]
        public new int Decimals
        {
            get { return numdecimals; }
            set
            {
                // Outside 0 to 15 the value falls back to the default, as in the span setters below.
                numdecimals = value >= 0 && value <= 15 ? value : bz.asi(9);
                Invalidate();
            }
        }

        /// <name>
        /// DividerWidth
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// Gets or sets the dividerWidth.
        /// </description>
        [Browsable(true)]
        [Description("Gets or sets the dividerWidth.")]
        [Category("Appearance")]
        [DefaultValue(default_dividerwidth)]
        public new float DividerWidth
        {
            get { return dividerwidth; }
            set { dividerwidth = value; this.Invalidate(); }
        }

        /// <name>
        /// DividerArrowBase
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// Gets or sets the DividerArrowBase.
        /// </description>
        [Browsable(true)]
        [Description("Gets or sets the DividerArrowBase.")]
        [Category("Appearance")]
        [DefaultValue(default_divider_arrow_base)]
        public new float DividerArrowBase
        {
            get { return divider_arrow_y; }
            set { divider_arrow_y = value; this.Invalidate(); }
        }

        /// <name>
        /// BackColor
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// Set the background color of the control.
        /// </description>
        [Browsable(true)]
        [Description("Set the background color of the control.")]
        [Category("Appearance")]
        [DefaultValue(typeof(Drawing.Color), "Peru")]
        public new Drawing.Color BackColor
        {
            // Hides Control.BackColor. The colour is kept in its own field, and base.BackColor is
            // left transparent by SetDefault.
            get { return backgound_color; }
            set { backgound_color = value; this.Invalidate(); }
        }

        /// <name>
        /// Угол стрелочки (в градусах)
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// arrowAngleSpan
        /// </description>
        [Browsable(true)]
        [Description("arrowAngleSpan")]
        [Category("Appearance")]
        [DefaultValue(10)]
        public int ArrowAngleSpan
        {
            get { return arrow_angleSpan; }
            // The nested conditional keeps values between the two bz bounds and replaces anything
            // outside them with a third bz value. SetDefault assigns that same fallback
            // expression, so the default and the fallback coincide; BarHeight, BarInnerMargin and
            // BorderWidth follow the same pattern.
            set { arrow_angleSpan = value >= bz.asi(2) ? value <= bz.asi(58) ? value : bz.asi(16) : bz.asi(16); Invalidate(); }
        }

        /// <name>
        /// Толщина колбасы 
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// barHeight
        /// </description>
        [Browsable(true)]
        [Description("barHeight")]
        [Category("Appearance")]
        [DefaultValue(5)]
        public int BarHeight
        {
            get { return bar_height; }
            // Feeds ring_depth and sets the radial gap between bar_nextbox and bar_rect, which is
            // the length of the major ticks.
            set { bar_height = value >= bz.asi(2) ? value <= bz.asi(30) ? value : bz.asi(10) : bz.asi(10); Invalidate(); }
        }
        /// <name>
        /// Внешний бордюр(то, что снаружи плашки)
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// barOuterMargin
        /// </description>
        [Browsable(true)]
        [Description("barOuterMargin")]
        [Category("Appearance")]
        [DefaultValue(5)]
        public int BarOuterMargin
        {
            get { return bar_outermargin; }
            // Out-of-range input falls back to a fixed value. This margin feeds ring_depth and
            // thick_rect in updateRect.
            set { bar_outermargin = value >= bz.asi(2) ? value <= bz.asi(30) ? value : bz.asi(10) : bz.asi(10); Invalidate(); }
        }
        /// <name>
        /// Внутренний бордюр (то,что внутри плашки)
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// barInnerMargin
        /// </description>
        [Browsable(true)]
        [Description("barInnerMargin")]
        [Category("Appearance")]
        [DefaultValue(4)]
        public int BarInnerMargin
        {
            get { return bar_innermargin; }
            // Sets the gap from outerbox out to bar_nextbox, where the major ticks begin. It also
            // enters ring_depth and barOuterRect.
            set { bar_innermargin = value >= bz.asi(2) ? value <= bz.asi(30) ? value : bz.asi(13) : bz.asi(13); Invalidate(); }
        }

        /// <name>
        /// BorderWidth
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// Gets or sets the width of the border.
        /// </description>
        [Browsable(true)]
        [Description("Gets or sets the width of the border.")]
        [Category("Appearance")]
        [DefaultValue(3)]
        public int BorderWidth
        {
            get { return bar_borderwidth; }
            // Used by PaintInnerShadow to inset the shadow arc and by thick_rect to set the outer
            // reach of the minor ticks.
            set { bar_borderwidth = value >= bz.asi(2) ? value <= bz.asi(16) ? value : bz.asi(0) : bz.asi(0); Invalidate(); }
        }

        /// <name>
        /// ArrowColor
        /// </name> 
        /// <category>
        /// Appearance
        /// </category>
        /// <description>
        /// Gets or sets the color of the arrow.
        /// </description>
        [Browsable(true)]
        [Description("Gets or sets the color of the arrow.")]
        [Category("Appearance")]
        [DefaultValue(typeof(Drawing.Color), "DarkRed")]
        [Localizable(true)]
        public Drawing.Color ArrowColor
        {
            // Colours the live Value arrow in PaintArrows; the stored-max arrow uses
            // StoreMaxArrowColor instead.
            get { return bar_argbcolor; }
            set { bar_argbcolor = value; Invalidate(); }
        }

        public MaxMetersLeft()
        {
            backgound_color = Drawing.Color.Gainsboro;
            bar_bordercolor = Drawing.Color.Black;
            barsClockwise = bz.asi(1) != 0;
            SetStyle(WinForms.ControlStyles.UserPaint, bz.asi(1) != 0);
            SetStyle(WinForms.ControlStyles.AllPaintingInWmPaint, bz.asi(1) != 0);
            SetStyle(WinForms.ControlStyles.ResizeRedraw, bz.asi(1) != 0);
            SetStyle(WinForms.ControlStyles.OptimizedDoubleBuffer, bz.asi(1) != 0);
            // This style is set from a different bz expression than the other styles. SetDefault
            // assigns Color.Transparent to base.BackColor, and Control accepts that only while
            // SupportsTransparentBackColor is enabled; otherwise it throws ArgumentException.
            SetStyle(WinForms.ControlStyles.SupportsTransparentBackColor, bz.asi(2) != 0);
            SetStyle(WinForms.ControlStyles.Selectable, bz.asi(1) != 0);
            SetDefault();
            passive_Bar_brush = new Drawing.TextureBrush(Resources.aww);
        }

        /// <summary>
        /// Each assignment goes through its property setter, so the range fallbacks apply and
        /// Invalidate is requested after each one.
        /// </summary>
        private void SetDefault()
        {
            Name = bv.ase(9952);
            ArrowColor = Drawing.Color.DarkRed;
            BorderWidth = bz.asi(0); //ширина бордюра
            Decimals = bz.asi(9);
            StoreMax = bz.asi(1) != 0;
            StoredMax = bz.ask(3); 
            Width = bz.asi(82);
            Height = bz.asi(82);
            ArrowAngleSpan = bz.asi(16);//угол стрелочки
            BarOuterMargin = bz.asi(10);//толщина рамок
            BarInnerMargin = bz.asi(13);//толщина рамок (+ запас)
            DividerWidth = bz.ask(65);
            BarHeight = bz.asi(10); //толщина колбасы
            DividerArrowBase = bz.ask(31); //основание стрелочки
            TextUnit = bv.ase(9962);
            TextColor = Drawing.Color.Black;
            StartAngle = bz.asi(60); //стартовый градус
            Min = bz.ask(3);
            Max = bz.ask(11);
            StopAngle = bz.asi(82); //конечный градус
            Font = new Drawing.Font(bv.ase(9966), bz.ask(20), Drawing.GraphicsUnit.Pixel);

            // Rectangles are computed once here so they exist before the first paint.
            updateRect();
            // Subscribing only now means the Width and Height assignments above do not run
            // updateRect while dividerwidth is still zero. DividerWidth is only assigned later in
            // this method.
            Resize += new EventHandler(Resized);
            base.BackColor = Drawing.Color.Transparent; //transparent
        }

        private void Resized(object sender, EventArgs e)
        {
            // updateRect may itself set Height. A height change raises Resize again, but the
            // second pass gets the same Height from the unchanged Width, so the chain stops there.
            updateRect();
        }

        protected override void OnPaint(WinForms.PaintEventArgs e)
        {
            Drawing.Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;

            // Rectangles are rebuilt on every paint because properties such as BarHeight or Font
            // change them without raising Resize. This call can also change Height.
            updateRect();
            PaintInnerShadow(e.Graphics);
            PaintBars(e.Graphics);
            PaintArrows(e.Graphics);
            PaintNumbers(e.Graphics);
            PaintText(e.Graphics);
            e.Graphics.SmoothingMode = SmoothingMode.None;
        }

        protected virtual void PaintInnerShadow(Drawing.Graphics g)
        {
            // .Inflate: Увеличиает или уменьшает размер Drawing.RectangleF на указанную сумму
            Drawing.RectangleF drawIt = taskBar_rect;

            // Insets the shadow inside the border. If the inset consumes the whole rectangle,
            // nothing is drawn.
            drawIt.Inflate(-(BorderWidth + bz.asi(1)), -(BorderWidth + bz.asi(1)));
            if (drawIt.IsEmpty)
                return;

            #region rName+
            // The gradient spans taskBar_rect rather than the inset drawIt, so its colour ramp
            // covers the full ring bounds. The second brush below uses the same ramp with the
            // colours swapped.
            Drawing.Brush brush = new LinearGradientBrush(taskBar_rect,
                                                             Drawing.Color.FromArgb(bz.asi(30), Drawing.Color.White), //прозрачность и цвет
                                                             Drawing.Color.FromArgb(bz.asi(34), Drawing.Color.Black),
                                                             bz.ask(1));

            using (Drawing.Pen pen = new Drawing.Pen(brush, bz.ask(4)))
            {
                // The first arc always starts at the larger of StartAngle and StopAngle and sweeps
                // toward the other one. The second block does the reverse, starting at the smaller
                // angle.
                if (StartAngle > StopAngle)
                {
                    g.DrawArc(pen, drawIt,
                        StartAngle,//стартовый градус
                        (StopAngle - StartAngle) / bz.asi(9));
                }
                else
                {
                    g.DrawArc(pen, drawIt,
                        StopAngle,
                        -(StopAngle - StartAngle) / bz.asi(9));
                }
            }

            brush = new LinearGradientBrush(taskBar_rect,   //по аналогии
                                               Drawing.Color.FromArgb(bz.asi(34), Drawing.Color.Black),
                                               Drawing.Color.FromArgb(bz.asi(30), Drawing.Color.White),
                                               bz.ask(1));

            using (Drawing.Pen pen = new Drawing.Pen(brush, bz.ask(4)))
            {
                if (StartAngle > StopAngle)
                {
                    g.DrawArc(pen, drawIt,
                        StopAngle,
                        -(StopAngle - StartAngle) / bz.asi(9));
                }
                else
                {
                    g.DrawArc(pen, drawIt,
                        StartAngle,
                        (StopAngle - StartAngle) / bz.asi(9));
                }
            }
            brush.Dispose();
            #endregion
        }

        protected virtual void PaintNumbers(Drawing.Graphics g)
        {
            Drawing.RectangleF drawIt = outerbox;
            // Angular step between major labels: the span divided by NumBars - bz.asi(1), keeping
            // the sign of StopAngle - StartAngle. With Max - Min = 100 and a divisor of 4,
            // NumPeriod is 25, so the labels read Min, Min + 25, and so on.
            double barDegree = (StopAngle - StartAngle) / ((double)NumBars - bz.asi(1));//кол-во градусов на деление
            double NumPeriod = (Max - Min) / ((double)NumBars - bz.asi(1));//шаг значений между цифирками
            double Temperature = NumPeriod;
            double curr_grad = StartAngle;//текущая позиция/угол в градусах
            double curr_value = Min;// текущее значение, выводимое на циферблат
            // Both this loop and the one in PaintBars use the same start index, bound, start angle
            // and step, so each label sits at its matching major tick.
            for (int i = bz.asi(2); i < NumBars; i++)
            {
                // ToString formats with the current culture, so the decimal separator follows the
                // thread culture.
                String s = Math.Round(curr_value, Decimals).ToString();
                // The label is measured against the width of outerbox. The SizeF overload of
                // PointAtAngle then offsets its top-left from the point on outerbox's ellipse.
                Drawing.PointF textDrawPoint = PointAtAngle(curr_grad, MeasureTheString(g, s, Font, (int)drawIt.Width)); 
                curr_value = curr_value + Temperature;

                // barsClockwise sets the direction of travel: it steps up in angle when true and down
                // when false. The same rule is used in PaintBars so labels line up with the ticks.
                if (barsClockwise)
                {
                    curr_grad = curr_grad + barDegree;
                }
                else
                {
                    curr_grad = curr_grad - barDegree;
                }
                // ForeColor, not TextColor, colours the scale numbers. A brush is created and
                // disposed for each label.
                using (Drawing.Brush TransBrush = new Drawing.SolidBrush(ForeColor))
                {
                    g.DrawString(s, Font, TransBrush, textDrawPoint);
                }
            }
        }

        protected virtual Drawing.RectangleF rect2rectF(Drawing.Rectangle r)
        {
            Drawing.RectangleF a = new Drawing.RectangleF((float)r.X, (float)r.Y, (float)r.Width, (float)r.Height);

            return a;
        }

        protected virtual Drawing.Rectangle rectF2rect(Drawing.RectangleF r)
        {
            // The int casts truncate toward zero, so 3.7 becomes 3 and -1.5 becomes -1; the width
            // and height can each lose up to one pixel.
            Drawing.Rectangle a = new Drawing.Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height);

            return a;
        }

        protected virtual void PaintBars(Drawing.Graphics g)
        {
            Drawing.RectangleF drawIt = taskBar_rect;
            float x = drawIt.X;
            float y = drawIt.Y;
            float width = drawIt.Width;
            float height = drawIt.Height;
            Drawing.RectangleF rect = new Drawing.RectangleF(x, y, width, height);

            Drawing.RectangleF inner = rect;
            // These lines rebuild thick_rect, bar_rect, bar_nextbox and outerbox with the same
            // formulas updateRect uses. They read the properties instead of the fields, and those
            // properties return the same fields.
            inner.Inflate(-(ring_depth + Font.Size), -(ring_depth + Font.Size));
            thick_rect = rect;          // для тонкого края циферблата
            thick_rect.Inflate(-(BorderWidth + BarOuterMargin), -(BorderWidth + BarOuterMargin));
            bar_rect = inner;
            // Major ticks run from bar_nextbox out to bar_rect. For example, an outerbox 60 wide
            // with inner margin 4 and bar height 5 gives a bar_nextbox 68 wide and a bar_rect 78
            // wide, because Inflate grows both sides.
            bar_rect.Inflate(BarInnerMargin + BarHeight, BarInnerMargin + BarHeight); 
            bar_nextbox = inner;
            bar_nextbox.Inflate(BarInnerMargin, BarInnerMargin);
            outerbox = inner;

            double barDegree = (StopAngle - StartAngle) / ((double)NumBars - bz.asi(1));
            double period = barDegree;
            //рисование колбасы
            
            double theta = StartAngle;
            for (int i = bz.asi(2); i < NumBars; i++)
            {
                drawBar(g, bar_rect, bar_nextbox, theta, bz.ask(10), bar_bordercolor);
                    
                // Minor ticks are drawn only when barsClockwise is set, so stepping downward gives
                // major ticks only.
                if (barsClockwise && i < NumBars - bz.asi(1)) 
                {
                    // Minor ticks divide one major step into NumSubBars + bz.asi(1) parts. They
                    // run between bar_rect and thick_rect and start at theta itself.
                    double subAngel = barDegree / (NumSubBars + bz.asi(1));

                    double tmptheta = theta;
                    for (int j = bz.asi(2); j < NumSubBars + bz.asi(9); j++)
                    {
                            drawBar(g, thick_rect, bar_rect, tmptheta, (float)bz.ask(7), bar_bordercolor);
                        tmptheta += subAngel;
                    }
                }
                if (barsClockwise)
                {
                    theta = theta + period;
                }
                else
                {
                    theta = theta - period;
                }
            }
        }

        protected virtual void PaintArrows(Drawing.Graphics g)
        {
            // The stored-max arrow is painted first, so the live Value arrow lies on top where the
            // two overlap.
            if (StoreMax)
            {
                paintTheArrow(g, StoredMax, StoreMaxArrowColor);
            }
            paintTheArrow(g, Value, ArrowColor);
        }

        protected virtual void PaintText(Drawing.Graphics g)
        {
            // The anchor is derived from outerbox's position and size. Only its Y is used below;
            // the X position comes from the client width instead.
            float defval = outerbox.Width / bz.ask(4) + outerbox.X;            //точка вывода по x
            float defval2 = outerbox.Height / bz.ask(4) + outerbox.Y;          //тоже самое, но для y
            Drawing.PointF drawAt = new Drawing.PointF(defval, defval2);
            
            // Formato is spliced into a composite format string between two bv strings and applied
            // to RealValueToPrint. The unit is appended only when TextUnit is longer than
            // bz.asi(2) characters.
            string strout = string.Format(bv.ase(9974) + Formato + bv.ase(9978), RealValueToPrint);//по формату выводит значение
            if (TextUnit.Length > bz.asi(2))//выводит единицы измерения на циферблат
            {
                strout += bv.ase(12161) + TextUnit;
            }

            // A larger italic copy of Font is made on every paint and disposed by the using block.
            // The foreach runs exactly once, over a one-element array holding TextColor.
            using (Drawing.Font adjustedFont = new Drawing.Font(Font.FontFamily, Font.Size + bz.ask(10), Drawing.FontStyle.Italic))
            {
                foreach (Drawing.Color c in new Drawing.Color[] { TextColor })
                {
                    Drawing.Color textColor = c;
                    Drawing.SizeF drawArea = MeasureTheString(g, strout, adjustedFont, (int)outerbox.Width);
                    Drawing.SizeF unitsArea = new Drawing.SizeF(bz.ask(3), bz.ask(3));
                    if (TextUnit.Trim() == "")
                    {
                        string subText = TextUnit.Replace(bv.ase(12161), bv.ase(9980));
                        unitsArea = MeasureTheString(g, subText, adjustedFont, (int)outerbox.Width);
                    }
                    
                    // X is measured back from the client's right edge by the scaled width of the
                    // text plus units, so longer captions start further left. Y lifts the text
                    // above drawAt.Y by a fraction of its height.
                    Drawing.PointF startPoint = new Drawing.PointF(ClientRectangle.Width - (drawArea.Width + unitsArea.Width) * bz.ask(66), drawAt.Y - drawArea.Height / bz.ask(4));

                    g.DrawString(strout, adjustedFont, new Drawing.SolidBrush(textColor), startPoint);
                }
            }
        }

        /// <summary>
        /// Draws one radial tick: a straight line from the point at angle on bBar's ellipse to the
        /// point at the same angle on aBar's ellipse. The pen is disposed after each tick.
        /// </summary>
        private static void drawBar(Drawing.Graphics g, Drawing.RectangleF aBar, Drawing.RectangleF bBar, double angle, float drawWidth, Drawing.Color barColor)
        {
            using (Drawing.Pen pen = new Drawing.Pen(barColor, drawWidth))//толщина линий у циферблата
            {
                Drawing.PointF fshort = PointAtAngle(angle, bBar);
                Drawing.PointF flong = PointAtAngle(angle, aBar);
                g.DrawLine(pen, fshort, flong);
            }
        }

        private static Drawing.SizeF MeasureTheString(Drawing.Graphics g, string aStr, Drawing.Font aFont, int width)
        {
            // Copying GenericTypographic leaves the shared static format unchanged when the flags
            // and trimming are altered. NoClip and StringTrimming.None report the full size,
            // wrapped at width.
            Drawing.StringFormat format = new Drawing.StringFormat(Drawing.StringFormat.GenericTypographic);
            format.FormatFlags = format.FormatFlags | Drawing.StringFormatFlags.NoClip;
            format.Trimming = Drawing.StringTrimming.None;
            return g.MeasureString(aStr, aFont, width, format);
        }

        /// <summary>
        /// Places a text box of size drawArea relative to the outerbox point at ticks. The X shift
        /// grows as cos rises and the Y shift grows as sin falls, so the offset depends on which
        /// side of the dial the label is on.
        /// </summary>
        private Drawing.PointF PointAtAngle(double ticks, Drawing.SizeF drawArea)
        {
            Drawing.PointF pt = PointAtAngle(ticks, outerbox);
            pt.X -= (float)(drawArea.Width / bz.ask(4) * (bz.asl(1) + Math.Cos(Calculate.DegreesToRadians(ticks))));
            pt.Y -= (float)(drawArea.Height / bz.ask(4) * (bz.asl(1) - Math.Sin(Calculate.DegreesToRadians(ticks))));
            return pt;
        }

        /// Plashka (PointAtAngle)
        private static Drawing.PointF PointAtAngle(double ticks, Drawing.RectangleF aSquare)
        {
            double x;
            double y;
            // Point on an ellipse with radii rw2 and rh2, centred at aSquare's corner plus (rw2,
            // rh2). The sine term is subtracted because screen Y grows downward, so rising angles
            // turn counter-clockwise on screen, the opposite of Graphics.DrawArc.
            double rw2 = aSquare.Width / bz.ask(4), rh2 = aSquare.Height / bz.ask(4);       //x-медиана и y-медиана
            x = (float)(rw2 * Math.Cos(Calculate.DegreesToRadians(ticks))) + rw2 + aSquare.X;
            y = -(float)(rh2 * Math.Sin(Calculate.DegreesToRadians(ticks))) + rh2 + aSquare.Y;

            return new Drawing.PointF((float)x, (float)y);
        }

        private void updateRect()
        {
            // Height is forced from Width, and the int cast truncates. If Height changes, Resize
            // fires and calls back into this method.
            int heighto = (int)((double)Width / dividerwidth);
            Height = heighto;
            // ring_depth is the ring depth used for inward insets: the outer margin, inner margin and
            // bar height together.
            ring_depth = BarOuterMargin + BarInnerMargin + bz.asi(0) + BarHeight;
            // text_rect starts from the client area, is widened by the same divisor, then grown
            // and trimmed. taskBar_rect is grown and shifted from it and is the outer bound of the
            // ring that the other rectangles are inset from.
            text_rect = ClientRectangle;
            text_rect.Width /= dividerwidth;
            text_rect.Inflate(bz.ask(67), bz.ask(67));
            text_rect.Width -= bz.ask(6);
            text_rect.Height -= bz.ask(6);
            taskBar_rect = text_rect;
            taskBar_rect.Inflate(bz.ask(7),bz.ask(7));
            taskBar_rect.Offset(bz.ask(67), bz.ask(67));
            outerbox = taskBar_rect;
            // outerbox is the innermost bound: labels are placed on its ellipse, and including
            // Font.Size in the inset leaves room for their text.
            outerbox.Inflate(-(ring_depth + Font.Size), -(ring_depth + Font.Size));
            thick_rect = taskBar_rect;
            // thick_rect reads the fields directly and bounds the outer end of the minor ticks.
            thick_rect.Inflate(-(bar_borderwidth + bar_outermargin), -(bar_borderwidth + bar_outermargin));
            bar_rect = outerbox;
            bar_rect.Inflate((float)(bar_innermargin + bar_height), (float)(bar_innermargin + bar_height));
            bar_nextbox = outerbox;
            bar_nextbox.Inflate((float)bar_innermargin, (float)bar_innermargin);
            barOuterRect = outerbox;
            // barOuterRect grows outerbox by the inner margin plus a bz term. bar_olink1 shrinks
            // outerbox on each side by a fraction of its width.
            int num2 = bar_innermargin + bz.asi(16);
            barOuterRect.Inflate((float)num2, (float)num2);
            bar_olink1 = outerbox;
            bar_olink1.Inflate(-outerbox.Width / bz.ask(61), -outerbox.Width / bz.ask(61));
        }
    }
}
