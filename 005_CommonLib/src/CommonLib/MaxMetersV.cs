/*
 * Draws a semicircular meter on a WinForms control whose height is kept at 6/11 of its width.
 * AdjustProportionalVariables runs at construction and on every resize, and lays out nested
 * rectangles around the client area. OnPaint then draws layers in a fixed order, each reading
 * those rectangles. The scale is an ellipse twice the frame's height, centred on the frame's
 * bottom edge, so angles measured in degrees counterclockwise from the right place its upper half
 * on screen. Value, range, tick counts, angles and thresholds come from the MaxMeters base, and
 * every setter here repaints through Invalidate.
 */
namespace CommonLib
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Windows.Forms;
	using global::CommonLib.Properties;


	public partial class MaxMetersV : MaxMeters
	{
		private RectangleF shadowRect;

		private RectangleF frameRect;

		private RectangleF scaleRect;

		private RectangleF minorTickOuterRect;

		private RectangleF tickOuterRect;

		private RectangleF rect6;

		private RectangleF tickInnerRect;

		private RectangleF rect7;

		/// <summary>
		/// backColor0 is the lower colour of the background gradient. backColor1 takes its place
		/// while Value exceeds ThChangeBackColor and EnableChangeBackColor is set.
		/// </summary>
		private Color backColor0;

		private Color backColor1;

		private int borderWidth;

		private Color arrowColor;

		private Color barColor;

		private int decimals;

		/// <summary>
		/// When true, label and tick angles step up from StartAngle toward StopAngle and minor
		/// ticks are drawn. The constructor sets it to true.
		/// </summary>
		private bool barsCounterClockwise;

		private Brush borderBrush;

		private const int OriginalWidth = 450;

		private const int OriginalHeight = 250;

		private const int OriginalBarOuterMargin = 11;

		private const int OriginalBarInnerMargin = 100;

		private const int OriginalArrowAngleSpan = 0;

		private const int OriginalBarHeight = 90;

		private const int OriginalBorderWidth = 2;

		private const int DefaultBarOuterMargin = 2;

		private const int OriginalDecimals = 2;

		private const int DefaultBarInnerMargin = 5;

		private const int DefaultBarHeight = 5;

		private const int DefaultArrowAngleSpan = 10;

		private int barOuterMargin;

		private int barInnerMargin;

		private int arrowAngleSpan;

		private int barHeight;

		private const int minBorderWidth = 3;

		private const int minBorderWidthForDarkFrame = 1;

		private const int minValue = 0;

		/// <summary>
		/// Sum of both bar margins, bar height and 2. It is recomputed in
		/// AdjustProportionalVariables, which runs on resize, and not in the margin or bar height
		/// setters.
		/// </summary>
		private int minBorderWidthForClearFrame;

		[Browsable(true), Description("Gets or sets the decimals."), Category("Appearance"), DefaultValue(OriginalDecimals)]
		public int Decimals
		{
			get
			{
				return this.decimals;
			}
			set
			{
				// Math.Round in PaintNumbers takes 0 to 15 only; other input falls back to the
				// default, as in the range-checked setters below.
				if (value < 0 || value > 15)
				{
					value = OriginalDecimals;
				}
				this.decimals = value;
				base.Invalidate();
			}
		}

		/// <summary>
		/// Shadows the control's own BackColor. This value only tints the gradient, while
		/// SetDefault sets the base property to Transparent.
		/// </summary>
		[Browsable(true), Description("Set the background color of the control."), Category("Appearance"), DefaultValue(typeof(Color), "Peru")]
		public Color BackColor
		{
			get
			{
				return this.backColor0;
			}
			set
			{
				this.backColor0 = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("Set the background color 2 of the control."), Category("Appearance"), DefaultValue(typeof(Color), "Peru")]
		public Color BackColor_OverTh
		{
			get
			{
				return this.backColor1;
			}
			set
			{
				this.backColor1 = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("arrowAngleSpan"), Category("Appearance"), DefaultValue(DefaultArrowAngleSpan)]
		public int ArrowAngleSpan
		{
			get
			{
				return this.arrowAngleSpan;
			}
			set
			{
				// Out-of-range input is replaced by the default rather than clamped, so 35 becomes
				// 10, not 34. BarHeight and both margin setters behave the same way.
				if (value < 0 || value > 34)
				{
					value = DefaultArrowAngleSpan;
				}
				this.arrowAngleSpan = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("barHeight"), Category("Appearance"), DefaultValue(DefaultBarHeight)]
		public int BarHeight
		{
			get
			{
				return this.barHeight;
			}
			set
			{
				if (value < 0 || value > 30)
				{
					value = DefaultBarHeight;
				}
				this.barHeight = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("barOuterMargin"), Category("Appearance"), DefaultValue(DefaultBarOuterMargin)]
		public int BarOuterMargin
		{
			get
			{
				return this.barOuterMargin;
			}
			set
			{
				if (value < 0 || value > 30)
				{
					value = DefaultBarOuterMargin;
				}
				this.barOuterMargin = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("barInnerMargin"), Category("Appearance"), DefaultValue(DefaultBarInnerMargin)]
		public int BarInnerMargin
		{
			get
			{
				return this.barInnerMargin;
			}
			set
			{
				if (value < 0 || value > 30)
				{
					value = DefaultBarInnerMargin;
				}
				this.barInnerMargin = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("Gets or sets the width of the border."), Category("Appearance"), DefaultValue(OriginalBorderWidth)]
		public int BorderWidth
		{
			get
			{
				return this.borderWidth;
			}
			set
			{
				// A width of 0 is accepted. It turns off PaintBackground, PaintBorder and
				// PaintInnerShadow, and makes PaintBars draw an elliptical background instead.
				if (value < 0 || value > 10)
				{
					value = OriginalBorderWidth;
				}
				this.borderWidth = value;
				base.Invalidate();
			}
		}

		[Browsable(true), Description("Gets or sets the color of the arrow."), Category("Appearance"), DefaultValue(typeof(Color), "DarkRed"), Localizable(true)]
		public Color ArrowColor
		{
			get
			{
				return this.arrowColor;
			}
			set
			{
				this.arrowColor = value;
				base.Invalidate();
			}
		}

		public MaxMetersV()
		{
			this.backColor0 = Color.PowderBlue;
			this.backColor1 = Color.Red;
			this.barColor = Color.Black;
			this.barsCounterClockwise = true;
			// With UserPaint, AllPaintingInWmPaint and DoubleBuffer, all drawing happens in
			// OnPaint off screen, and ResizeRedraw repaints on every resize.
			// SupportsTransparentBackColor must be on before SetDefault assigns Transparent to the
			// base BackColor, which otherwise throws.
			base.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			base.SetStyle(ControlStyles.DoubleBuffer, true);
			base.SetStyle(ControlStyles.UserPaint, true);
			base.SetStyle(ControlStyles.ResizeRedraw, true);
			base.SetStyle(ControlStyles.ContainerControl, false);
			base.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			this.SetDefault();
			this.borderBrush = new TextureBrush(Resources.aww);
		}

		private void SetDefault()
		{
			this.Name = "uscStrumetro";
			this.ArrowColor = Color.DarkRed;
			this.BorderWidth = OriginalBorderWidth;
			this.Decimals = OriginalDecimals;
			base.StoreMax = true;
			base.StoredMax = 0f;
			// Width and Height are set before the Resize handler below is attached, so the layout
			// is built by the explicit call once the font is known.
			this.Width = OriginalWidth;
			this.Height = OriginalHeight;
			this.ArrowAngleSpan = DefaultArrowAngleSpan;
			this.BarOuterMargin = DefaultBarOuterMargin;
			this.BarInnerMargin = DefaultBarInnerMargin;
			this.Min = 0f;
			this.BarHeight = DefaultBarHeight;
			base.Max = 30f;
			// The font is set before AdjustProportionalVariables because its Size is part of the
			// scaleRect inset.
			this.Font = new Font("Arial", 35.85f, GraphicsUnit.Point);
			this.AdjustProportionalVariables();
			// From here on every resize reruns the layout, which also forces Height back to 6/11
			// of Width.
			base.Resize += delegate(object o, EventArgs e)
			{
				this.AdjustProportionalVariables();
			};
			base.BackColor = Color.Transparent;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
			this.PaintBackground(e.Graphics);
			this.PaintBorder(e.Graphics);
			this.PaintInnerShadow(e.Graphics);
			// PaintBars rebuilds scaleRect to tickInnerRect on every paint, and PaintNumbers and PaintText
			// read scaleRect afterwards. It has to stay ahead of them.
			this.PaintBars(e.Graphics);
			this.PaintArrows(e.Graphics);
			this.PaintNumbers(e.Graphics);
			this.PaintText(e.Graphics);
			this.PaintReflex(e.Graphics);
			e.Graphics.SmoothingMode = SmoothingMode.Default;
		}

		protected virtual void PaintShadow(Graphics g)
		{
			RectangleF r = this.shadowRect;
			r.Height *= 2f;
			if (r.IsEmpty)
			{
				return;
			}
			using (Pen pen = new Pen(Color.FromArgb(51, Color.Black), 0f))
			{
				g.DrawEllipse(pen, r);
			}
		}

		protected virtual void PaintBackground(Graphics g)
		{
			// With BorderWidth 0, PaintBars fills an ellipse instead, so this rectangle fill is
			// skipped.
			if (this.backColor0 == Color.Transparent || this.BorderWidth == 0)
			{
				return;
			}
			Color bot = this.backColor0;
			if (base.Value > base.ThChangeBackColor && base.EnableChangeBackColor)
			{
				bot = this.backColor1;
			}
			if (this.frameRect.IsEmpty)
			{
				return;
			}
			// An angle of 90 makes the gradient run top to bottom, from dark grey (84,84,84) to
			// the chosen colour.
			using (Brush brush = new LinearGradientBrush(this.frameRect, Color.FromArgb(84, 84, 84), bot, 90f))
			{
				g.FillRectangle(brush, this.frameRect);
			}
		}

		protected virtual void PaintBorder(Graphics g)
		{
			if (this.BorderWidth == 0)
			{
				return;
			}
			RectangleF r = this.frameRect;
			r.Inflate((float)(-this.BorderWidth / 2), (float)(-this.BorderWidth / 2));
			if (r.IsEmpty)
			{
				return;
			}
			using (Pen pen = new Pen(this.borderBrush, (float)this.BorderWidth))
			{
			}
		}

		protected virtual void PaintInnerShadow(Graphics g)
		{
			if (this.BorderWidth == 0)
			{
				return;
			}
			RectangleF bounds = this.frameRect;
			if (bounds.IsEmpty)
			{
				return;
			}
			// Both ends are black at alpha 51, about 20%, so the brush is a flat translucent
			// black. The brush is created outside the using block and is disposed by hand at the
			// end.
			Brush b = new LinearGradientBrush(this.frameRect, Color.FromArgb(51, Color.Black), Color.FromArgb(51, Color.Black), 90f);
			Rectangle r = new Rectangle((int)bounds.X, (int)bounds.Y, (int)bounds.Width, (int)bounds.Height);
			using (Pen pen = new Pen(b, 6f))
			{
				g.DrawRectangle(pen, r);
			}
			b.Dispose();
		}

		protected virtual void PaintNumbers(Graphics g)
		{
			// num is the angle step and num2 the value step between labels. With Min 0, Max 30 and
			// NumBars 7, num2 is 5, so labels read 0, 5, … 30; with StartAngle 0 and StopAngle
			// 180, num is 30 degrees.
			double num = (double)(this.StopAngle - this.StartAngle) / (double)(base.NumBars - 1);
			double num2 = (double)(base.Max - base.Min) / (double)(base.NumBars - 1);
			double num3 = (double)this.StartAngle;
			double num4 = (double)base.Min;
			for (int i = 0; i < base.NumBars; i++)
			{
				// Default ToString drops trailing zeros after rounding, so 2.5 prints as "2.5"
				// even with Decimals 2.
				string text = Math.Round(num4, this.Decimals).ToString();
				// The label is measured with scaleRect's width as its wrap limit. GetItemPosition
				// then shifts the box so it lies inside scaleRect's ellipse at that angle.
				PointF itemPosition2 = this.GetItemPosition(num3, MeasureString(g, text, this.Font, (int)this.scaleRect.Width));
				num4 += num2;
				if (this.barsCounterClockwise)
				{
					num3 += num;
				}
				else
				{
					num3 -= num;
				}
				using (Brush brush = new SolidBrush(this.ForeColor))
				{
					g.DrawString(text, this.Font, brush, itemPosition2);
				}
			}
		}

		/// <summary>
		/// Both conversions truncate toward zero, so 2.9 becomes 2 and -2.9 becomes -2.
		/// </summary>
		protected virtual RectangleF rect2rectF(Rectangle r)
		{
			return new RectangleF((float)r.X, (float)r.Y, (float)r.Width, (float)r.Height);
		}

		protected virtual Rectangle rectF2rect(RectangleF r)
		{
			return new Rectangle((int)r.X, (int)r.Y, (int)r.Width, (int)r.Height);
		}

		protected virtual void PaintBars(Graphics g)
		{
			RectangleF frame = this.frameRect;
			float x = frame.X;
			float y = frame.Y;
			float width = frame.Width;
			// Doubling the height gives a full ellipse centred on frameRect's bottom edge, so only
			// its upper half shows. With the defaults, frame is (-7,-7,464,518), and rect, inset
			// by 14 + 35.85, is about (42.85,42.85,364.3,418.3).
			float height = frame.Height * 2f;
			frame = new RectangleF(x, y, width, height);
			RectangleF rect = frame;
			rect.Inflate(-(this.minBorderWidthForClearFrame + this.Font.Size), -(this.minBorderWidthForClearFrame + this.Font.Size));
			this.minorTickOuterRect = frame;
			// The inset is border width plus outer margin, 4 with the defaults, and minor ticks
			// start from this ellipse.
			this.minorTickOuterRect.Inflate((float)(-(float)(this.borderWidth + this.barOuterMargin)), (float)(-(float)(this.borderWidth + this.barOuterMargin)));
			this.tickOuterRect = rect;
			// Positive Inflate grows these rects. tickOuterRect lies BarInnerMargin + barHeight
			// (10) outside rect and tickInnerRect lies 5 outside, so major ticks are barHeight
			// long and sit BarInnerMargin beyond the label ellipse.
			this.tickOuterRect.Inflate((float)(this.BarInnerMargin + this.barHeight), (float)(this.BarInnerMargin + this.barHeight));
			this.tickInnerRect = rect;
			this.tickInnerRect.Inflate((float)this.barInnerMargin, (float)this.barInnerMargin);
			if (this.BorderWidth == 0)
			{
				using (Brush brush = new LinearGradientBrush(this.frameRect, Color.FromArgb(34, Color.Black), Color.FromArgb(53, Color.White), 90f))
				{
					using (Pen pen2 = new Pen(brush, 6f))
					{
						g.DrawEllipse(pen2, frame);
					}
				}
				if (this.backColor0 != Color.Transparent)
				{
					Color backColor = this.backColor0;
					if (base.Value > base.ThChangeBackColor && base.EnableChangeBackColor)
					{
						backColor = this.backColor1;
					}
					using (Brush brush2 = new LinearGradientBrush(frame, backColor, Color.FromArgb(84, 84, 84), 90f))
					{
						g.FillEllipse(brush2, frame);
					}
				}
			}
			// This is the doubled-height rect, and PaintNumbers, GetItemPosition and PaintText all
			// rely on it.
			this.scaleRect = rect;
			double num = (double)(this.StopAngle - this.StartAngle) / (double)(base.NumBars - 1);
			double num2 = (double)this.StartAngle;
			for (int i = 0; i < base.NumBars; i++)
			{
				// DrawMeterBar joins the points at the same angle on two ellipses, giving a radial
				// stroke.
				DrawMeterBar(g, this.tickOuterRect, this.tickInnerRect, num2, 10f, this.barColor);
				// Minor ticks are drawn only in counterclockwise mode and never after the last
				// major tick. They run from minorTickOuterRect to tickOuterRect, 7 px wide against 10 for major ticks.
				if (this.barsCounterClockwise && i < base.NumBars - 1)
				{
					// With NumSubBars 4, the step is num/5 and the loop draws 6 ticks at offsets 0
					// to 5 steps. The first and last therefore land on the two neighbouring major
					// ticks.
					double num3 = num / (double)(base.NumSubBars + 1);
					double num4 = num2;
					for (int j = 0; j < base.NumSubBars + 2; j++)
					{
						DrawMeterBar(g, this.minorTickOuterRect, this.tickOuterRect, num4, 7f, this.barColor);
						num4 += num3;
					}
				}
				if (this.barsCounterClockwise)
				{
					num2 += num;
				}
				else
				{
					num2 -= num;
				}
			}
		}

		protected virtual void PaintArrows(Graphics g)
		{
			// The stored-maximum arrow is drawn first, so the live value arrow is painted over it.
			if (base.StoreMax)
			{
				DrawArrow(g, base.StoredMax, base.StoreMaxArrowColor);
			}
			DrawArrow(g, base.Value, this.ArrowColor);
		}

		protected virtual void PaintText(Graphics g)
		{
			// After PaintBars, scaleRect's centre is the ellipse centre on frameRect's bottom
			// edge: about (225,252) with the defaults. The value text therefore starts near y =
			// 252 - 418.3/9 ≈ 205.5.
			float x = this.scaleRect.Width / 2f + this.scaleRect.X;
			float num = this.scaleRect.Height / 2f + this.scaleRect.Y;
			PointF point = new PointF(x, num);
			// Formato is spliced into a composite format item, so if it is "0.00", a value of 12.3
			// prints as "12.30".
			string text = string.Format("{0:" + this.Formato + "}", this.RealValueToPrint);
			if (this.TextUnit.Length > 0)
			{
				text = text + "  " + this.TextUnit;
			}
			float num2;
			using (Font font = new Font(this.Font.FontFamily, this.Font.Size + 10f, FontStyle.Regular))
			{
				Color color = this.TextColor;
				SizeF sizeF = MeasureString(g, text, font, (int)this.scaleRect.Width);
				// The value is centred horizontally in scaleRect and starts one ninth of scaleRect's
				// height above its centre, in a font 10 points larger than Font. The description
				// is placed directly below it.
				PointF pointF = new PointF(point.X - sizeF.Width / 2f, point.Y - this.scaleRect.Height / 9f);
				g.DrawString(text, font, new SolidBrush(color), pointF);
				// num2 is the bottom of the value text, where the description line begins.
				num2 = sizeF.Height + pointF.Y;
			}
			if (this.TextDescription.Length <= 0)
			{
				return;
			}
			using (Font font2 = new Font(this.Font.FontFamily, this.Font.Size, FontStyle.Regular))
			{
				Color color2 = this.TextColor;
				SizeF sizeF2 = MeasureString(g, this.TextDescription, font2, (int)this.scaleRect.Width);
				PointF point2 = new PointF(point.X - sizeF2.Width / 2f, num2);
				g.DrawString(this.TextDescription, font2, new SolidBrush(color2), point2);
			}
		}

		protected virtual void PaintReflex(Graphics g)
		{
			if (this.frameRect.IsEmpty)
			{
				return;
			}
			using (Brush brush = new LinearGradientBrush(this.frameRect, Color.Transparent, Color.FromArgb(34, Color.White), 90f))
			{
				GraphicsPath graphicsPath = new GraphicsPath();
				RectangleF r = this.frameRect;
				r.Inflate((float)(-(float)this.borderWidth), (float)(-(float)this.borderWidth));
				if (r.IsEmpty)
				{
					return;
				}
				graphicsPath.AddArc(r, 0f, 180f);
				RectangleF rectangleF = r;
				rectangleF.Height /= 2f;
				rectangleF.Offset(0f, rectangleF.Height * 1.75f);
				rectangleF.Height /= 8f;
				graphicsPath.AddArc(rectangleF, 180f, -180f);
				graphicsPath.Dispose();
			}
		}

		private static void DrawMeterBar(Graphics g, RectangleF rInner, RectangleF rOuter, double angleRad, float width, Color color)
		{
			using (Pen pen = new Pen(color, width))
			{
				PointF pointF = MaxMetersV.RadPoint(rOuter, angleRad);
				PointF pointF2 = MaxMetersV.RadPoint(rInner, angleRad);
				g.DrawLine(pen, pointF, pointF2);
			}
		}

		private static SizeF MeasureString(Graphics g, string text, Font font, int width)
		{
			// A copy is taken so the shared GenericTypographic instance stays unchanged.
			// Typographic formatting drops the default padding, so the size reflects the glyphs
			// alone, and width sets where text wraps.
			StringFormat stringFormat = new StringFormat(StringFormat.GenericTypographic);
			stringFormat.FormatFlags |= StringFormatFlags.LineLimit | StringFormatFlags.LineLimit | StringFormatFlags.NoClip;
			stringFormat.Trimming = StringTrimming.None;
			return g.MeasureString(text, font, width, stringFormat);
		}

		/// <summary>
		/// At angle 0 the box is shifted left by its full width and up by half its height, so it
		/// ends at the ellipse point. At 90 it is centred horizontally and hangs below the point.
		/// At 180 it starts at the point.
		/// </summary>
		private PointF GetItemPosition(double angle, SizeF size)
		{
			PointF pointF = MaxMetersV.RadPoint(this.scaleRect, angle);
			pointF.X -= (float)(size.Width / 2f * (1.0 + Math.Cos(MaxMetersV.AngleMath.deg2rad(angle))));
			pointF.Y -= (float)(size.Height / 2f * (1.0 - Math.Sin(MaxMetersV.AngleMath.deg2rad(angle))));
			return pointF;
		}

		/// <summary>
		/// Maps an angle in degrees to the ellipse inscribed in wrapper, negating the sine because
		/// screen Y grows downward. For wrapper (0,0,100,50), angle 0 gives (100,25) and angle 90
		/// gives (50,0).
		/// </summary>
		private static PointF RadPoint(RectangleF wrapper, double angle)
		{
			double num = wrapper.Width / 2f;
			double num2 = wrapper.Height / 2f;
			double num3 = (double)(float)(num * Math.Cos(MaxMetersV.AngleMath.deg2rad(angle))) + num + (double)wrapper.X;
			double num4 = -(double)(float)(num2 * Math.Sin(MaxMetersV.AngleMath.deg2rad(angle))) + num2 + (double)wrapper.Y;
			return new PointF((float)num3, (float)num4);
		}

		private void AdjustProportionalVariables()
		{
			// 0.5454… is 6/11, so a width of 450 gives 245 after truncation. Setting Height from
			// inside the Resize handler raises Resize again, but the same width yields the same
			// height, so the nesting stops there.
			int height = (int)((double)base.Width * 0.5454545454545454);
			this.Height = height;
			// Must be set before scaleRect is derived from it. With the defaults it is 2 + 5 + 2 + 5 =
			// 14, so scaleRect sits 14 + 35.85 points of font size inside frameRect on each side.
			this.minBorderWidthForClearFrame = this.barOuterMargin + this.barInnerMargin + 2 + this.barHeight;
			// shadowRect ends up the size of the client area, moved up and left by 3:
			// (-3,-3,450,245) with the defaults.
			this.shadowRect = base.ClientRectangle;
			this.shadowRect.Inflate(3f, 3f);
			this.shadowRect.Width -= 6f;
			this.shadowRect.Height -= 6f;
			// frameRect grows by 7 per side and then shifts by 3, so (-3,-3,450,245) becomes
			// (-7,-7,464,259) and reaches 7 px past every client edge.
			this.frameRect = this.shadowRect;
			this.frameRect.Inflate(7f, 7f);
			this.frameRect.Offset(3f, 3f);
			this.scaleRect = this.frameRect;
			this.scaleRect.Inflate((float)(-(float)this.minBorderWidthForClearFrame - this.Font.Size), (float)(-(float)this.minBorderWidthForClearFrame - this.Font.Size));
			this.minorTickOuterRect = this.frameRect;
			this.minorTickOuterRect.Inflate((float)(-(float)this.borderWidth - this.barOuterMargin), (float)(-(float)this.borderWidth - this.barOuterMargin));
			this.tickOuterRect = this.scaleRect;
			this.tickOuterRect.Inflate((float)(this.BarInnerMargin + this.barHeight), (float)(this.BarInnerMargin + this.barHeight));
			this.tickInnerRect = this.scaleRect;
			this.tickInnerRect.Inflate((float)this.BarInnerMargin, (float)this.BarInnerMargin);
			this.rect6 = this.scaleRect;
			int num = this.BarInnerMargin + 10;
			this.rect6.Inflate((float)num, (float)num);
			this.rect7 = this.scaleRect;
			this.rect7.Inflate(-this.scaleRect.Width / 36f, -this.scaleRect.Width / 36f);
		}

		internal static class AngleMath
		{
			/// <summary>
			/// The constant is π/180. deg2radPi gives the same result by multiplying by π and
			/// dividing by 180.
			/// </summary>
			public static double deg2rad(double angle)
			{
				return 0.017453292519943295 * angle;
			}

			public static double deg2radPi(double angle)
			{
				return angle * 3.141592653589793 / 180.0;
			}
		}
	}
}
