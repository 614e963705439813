/*
 * A user control for editing one decimal value that is held within a Min–Max range supplied by a
 * Params object. The user can change the value by typing and pressing Enter, by adding,
 * subtracting, multiplying or dividing with the two step boxes, with the Min, Mid and Max buttons,
 * or by clicking and dragging the bar. Every path ends in SetValue, which clamps the value, stores
 * it in current_value and redraws the text box and the bar. Paths through SetValueAndEvent then
 * raise ValueChanged; the public SetValue(string) and drag moves do not. Init must run first,
 * because every path reads prm.
 */
using System;
using System.Windows.Forms;

namespace MyApp.BaseForm.Controls
{
  public partial class SingleParameterControl : System.Windows.Forms.UserControl
  {
    public delegate void ValueChangedEventHandler(object sender, ValueChangedEventArgs e);
    /// <summary>
    /// Raised after a user action completes, carrying the clamped value rather than the requested
    /// one.
    /// </summary>
    public event ValueChangedEventHandler ValueChanged;
    /// <summary>
    /// Null until Init supplies the range and precision.
    /// </summary>
    Params prm = null;
    /// <summary>
    /// Last accepted value, kept within Min..Max by SetValue; Escape and the arithmetic buttons
    /// start from it.
    /// </summary>
    decimal current_value = 0.0M;


    /// <summary>
    /// True between a left press on the bar and its release; MouseMove changes the value only while
    /// it is set.
    /// </summary>
    bool dragging = false;

    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.Button btn_ValueAdd;
    private System.Windows.Forms.Button btn_ValueSub;
    private System.Windows.Forms.Button btn_ValueMul;
    private System.Windows.Forms.Button btn_ValueDiv;
    private System.Windows.Forms.NumericUpDown ud_ValueAdd;
    private System.Windows.Forms.NumericUpDown ud_ValueMul;
    private System.Windows.Forms.ProgressBar prgb_Value;
    private System.Windows.Forms.TextBox txt_Value;
    private System.Windows.Forms.Button btn_ValueMin;
    private System.Windows.Forms.Button btn_ValueMax;
    private System.Windows.Forms.Button btn_ValueMid;

    /// <summary>
    /// Updates the display without raising ValueChanged.
    /// </summary>
    public void SetValue(string s)
    {
      SetValue((decimal)ASAP2Lib.Common.StringToSingle(s));
    }
    private void EventValueChanged()
    {
      if (ValueChanged != null)
      {
        ValueChangedEventArgs e = new ValueChangedEventArgs(current_value);
        ValueChanged(this, e);
      }
    }
    /// <summary>
    /// Clamps before storing, so with Min 0 and Max 10 a request of 12 becomes 10. The bar then
    /// shows the value's share of the range as 0..100, so 2.5 gives 100*2.5/10 = 25. A zero-width
    /// range shows a full bar instead of dividing by zero.
    /// </summary>
    private void SetValue(decimal e)
    {
      if (e < prm.Min)
        e = prm.Min;
      else if (e > prm.Max)
        e = prm.Max;

      current_value = e;
      txt_Value.Text = e.ToString(n_TextFormat() + prm.DecimalPlaces.ToString());

      if (prm.Delta() == 0.0M)
        prgb_Value.Value = 100;
      else
        prgb_Value.Value = (int)(100 * (e - prm.Min) / prm.Delta());
    }

    private void SetValueAndEvent(decimal e)
    {
      SetValue(e);
      EventValueChanged();
    }

    private void Prepare_NumericUpDown(NumericUpDown nud)
    {
      nud.DecimalPlaces = prm.DecimalPlaces;
      // Wide fixed limits keep the step boxes from capping the operand; SetValue clamps the result
      // later.
      nud.Minimum = -1000000000M;
      nud.Maximum = 1000000000M;
      // The step is one unit of the last shown digit, so 2 decimal places gives 0.01.
      nud.Increment = (decimal)(1.0 / Math.Pow(10.0, prm.DecimalPlaces));
    }
    public SingleParameterControl()
    {
      InitializeComponent();
    }
    public void Init(Params p)
    {
      prm = p;

      Prepare_NumericUpDown(ud_ValueAdd);
      Prepare_NumericUpDown(ud_ValueMul);
      // Neutral operands: adding 0 or multiplying by 1 leaves the value unchanged.
      ud_ValueAdd.Value = 0.0M;
      ud_ValueMul.Value = 1.0M;

      SetValue(prm.Value);

      btn_ValueMid.Enabled = prm.MidEnabled();
    }

    private void txt_Value_TextChanged(object sender, EventArgs e)
    {
    }

    private void txt_Value_KeyPress(object sender, KeyPressEventArgs e)
    {
    }
    private void txt_Value_KeyDown(object sender, KeyEventArgs e)
    {
      switch (e.KeyCode)
      {
        case Keys.Enter: break;

        default:
          return;
      }
    }
    private void txt_Value_KeyUp(object sender, KeyEventArgs e)
    {
      switch (e.KeyCode)
      {
        case Keys.Enter:
          // Enter commits the typed text: it is parsed, clamped and announced.
          SetValueAndEvent((decimal)ASAP2Lib.Common.StringToSingle(txt_Value.Text));
          break;
        case Keys.Escape:
          // Escape discards the typing by rewriting the text from the stored value, and raises no
          // event.
          SetValue(current_value);//restore previous value
          break;
      }

    }

    private void btn_ValueAdd_Click(object sender, EventArgs e)
    {
      decimal x = current_value + ud_ValueAdd.Value;
      SetValueAndEvent(x);
    }
    private void btn_ValueSub_Click(object sender, EventArgs e)
    {
      decimal x = current_value - ud_ValueAdd.Value;
      SetValueAndEvent(x);
    }
    private void btn_ValueMul_Click(object sender, EventArgs e)
    {
      decimal x = current_value * ud_ValueMul.Value;
      SetValueAndEvent(x);
    }
    private void btn_ValueDiv_Click(object sender, EventArgs e)
    {
      // A zero divisor is ignored and the value stays as it is.
      if (ud_ValueMul.Value == 0.0M)
        return;
      decimal x = current_value / ud_ValueMul.Value;
      SetValueAndEvent(x);
    }
    private void btn_ValueMin_Click(object sender, EventArgs e)
    {
      SetValueAndEvent(prm.Min);
    }
    private void btn_ValueMid_Click(object sender, EventArgs e)
    {
      SetValueAndEvent(prm.Mid());
    }
    private void btn_ValueMax_Click(object sender, EventArgs e)
    {
      SetValueAndEvent(prm.Max);
    }
    /// <summary>
    /// x is a pixel offset on the bar. With width 195, x = 97 gives (int)(97/195*100) = 49, and
    /// with Min 0 and Max 10 the value becomes 49/100*10 = 4.9, so drag input moves in 100 steps.
    /// </summary>
    private void SetValueFromBar(int x)
    {
      int v = (int)((float)x / prgb_Value.Width * 100F);
      // While dragging, the mouse can leave the bar, so the percent is limited to the bar's own
      // range.
      if (v < prgb_Value.Minimum)
        v = prgb_Value.Minimum;
      else if (v > prgb_Value.Maximum)
        v = prgb_Value.Maximum;
      prgb_Value.Value = v;

      decimal nv = (decimal)prgb_Value.Value / 100 * prm.Delta() + prm.Min;
      SetValue(nv);
    }
    private void prgb_Value_MouseDown(object sender, MouseEventArgs e)
    {
      switch (e.Button)
      {
        case MouseButtons.Left:
          dragging = true;
          SetValueFromBar(e.X);
          break;
      }
    }
    private void prgb_Value_MouseMove(object sender, MouseEventArgs e)
    {
      if (dragging)
        SetValueFromBar(e.X);
    }

    private void prgb_Value_MouseUp(object sender, MouseEventArgs e)
    {
      switch (e.Button)
      {
        case MouseButtons.Left:
          if (dragging)
          {
            dragging = false;
            // The event fires once per drag, on release, with the final value.
            EventValueChanged();
          }
          break;
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }


    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SingleParameterControl));
      this.btn_ValueAdd = new System.Windows.Forms.Button();
      this.btn_ValueSub = new System.Windows.Forms.Button();
      this.btn_ValueMul = new System.Windows.Forms.Button();
      this.btn_ValueDiv = new System.Windows.Forms.Button();
      this.ud_ValueAdd = new System.Windows.Forms.NumericUpDown();
      this.ud_ValueMul = new System.Windows.Forms.NumericUpDown();
      this.prgb_Value = new System.Windows.Forms.ProgressBar();
      this.txt_Value = new System.Windows.Forms.TextBox();
      this.btn_ValueMin = new System.Windows.Forms.Button();
      this.btn_ValueMax = new System.Windows.Forms.Button();
      this.btn_ValueMid = new System.Windows.Forms.Button();
      ((System.ComponentModel.ISupportInitialize)(this.ud_ValueAdd)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.ud_ValueMul)).BeginInit();
      this.SuspendLayout();
      this.btn_ValueAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btn_ValueAdd.Image = ((global::System.Drawing.Image)resources.GetObject("ReiToolButton_Minus.Image"));
      this.btn_ValueAdd.Location = new System.Drawing.Point(180, 10);
      this.btn_ValueAdd.Margin = new System.Windows.Forms.Padding(3, 10, 10, 3);
      this.btn_ValueAdd.Name = "XXXbtn_ValueAdd";
      this.btn_ValueAdd.Padding = new System.Windows.Forms.Padding(0, 0, 1, 1);
      this.btn_ValueAdd.Size = new System.Drawing.Size(25, 25);
      this.btn_ValueAdd.TabIndex = 0;
      this.btn_ValueAdd.UseVisualStyleBackColor = true;
      this.btn_ValueAdd.Click += new System.EventHandler(this.btn_ValueAdd_Click);
      this.btn_ValueSub.Image = ((global::System.Drawing.Image)resources.GetObject("btn_ValueSub.Image"));
      this.btn_ValueSub.Location = new System.Drawing.Point(10, 10);
      this.btn_ValueSub.Margin = new System.Windows.Forms.Padding(10, 10, 3, 3);
      this.btn_ValueSub.Name = "XXXbtn_ValueSub";
      this.btn_ValueSub.Padding = new System.Windows.Forms.Padding(0, 0, 1, 1);
      this.btn_ValueSub.Size = new System.Drawing.Size(25, 25);
      this.btn_ValueSub.TabIndex = 1;
      this.btn_ValueSub.UseVisualStyleBackColor = true;
      this.btn_ValueSub.Click += new System.EventHandler(this.btn_ValueSub_Click);
      this.btn_ValueMul.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btn_ValueMul.Image = ((global::System.Drawing.Image)resources.GetObject("btn_ValueMul.Image"));
      this.btn_ValueMul.Location = new System.Drawing.Point(180, 38);
      this.btn_ValueMul.Margin = new System.Windows.Forms.Padding(3, 3, 10, 10);
      this.btn_ValueMul.Name = "XXXbtn_ValueMul";
      this.btn_ValueMul.Size = new System.Drawing.Size(25, 25);
      this.btn_ValueMul.TabIndex = 2;
      this.btn_ValueMul.UseVisualStyleBackColor = true;
      this.btn_ValueMul.Click += new System.EventHandler(this.btn_ValueMul_Click);
      this.btn_ValueDiv.Image = ((global::System.Drawing.Image)resources.GetObject("btn_ValueDiv.Image"));
      this.btn_ValueDiv.Location = new System.Drawing.Point(10, 38);
      this.btn_ValueDiv.Margin = new System.Windows.Forms.Padding(10, 3, 3, 10);
      this.btn_ValueDiv.Name = "XXXbtn_ValueDiv";
      this.btn_ValueDiv.Size = new System.Drawing.Size(25, 25);
      this.btn_ValueDiv.TabIndex = 3;
      this.btn_ValueDiv.UseVisualStyleBackColor = true;
      this.btn_ValueDiv.Click += new System.EventHandler(this.btn_ValueDiv_Click);
      this.ud_ValueAdd.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
      this.ud_ValueAdd.BackColor = System.Drawing.Color.White;
      this.ud_ValueAdd.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.ud_ValueAdd.DecimalPlaces = 2;
      this.ud_ValueAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.ud_ValueAdd.Location = new System.Drawing.Point(38, 11);
      this.ud_ValueAdd.Name = "XXXud_ValueAdd";
      this.ud_ValueAdd.Size = new System.Drawing.Size(139, 27);
      this.ud_ValueAdd.TabIndex = 4;
      this.ud_ValueAdd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.ud_ValueAdd.ThousandsSeparator = true;
      this.ud_ValueMul.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
      this.ud_ValueMul.BackColor = System.Drawing.Color.White;
      this.ud_ValueMul.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.ud_ValueMul.DecimalPlaces = 2;
      this.ud_ValueMul.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.ud_ValueMul.Location = new System.Drawing.Point(38, 39);
      this.ud_ValueMul.Name = "XXXud_ValueDiv";
      this.ud_ValueMul.Size = new System.Drawing.Size(139, 27);
      this.ud_ValueMul.TabIndex = 5;
      this.ud_ValueMul.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.ud_ValueMul.ThousandsSeparator = true;
      this.ud_ValueMul.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.prgb_Value.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
      this.prgb_Value.Location = new System.Drawing.Point(10, 89);
      this.prgb_Value.Margin = new System.Windows.Forms.Padding(10, 3, 10, 10);
      this.prgb_Value.Name = "XXXprgb_Value";
      this.prgb_Value.Size = new System.Drawing.Size(195, 16);
      this.prgb_Value.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
      this.prgb_Value.TabIndex = 6;
      this.prgb_Value.Value = 50;
      this.prgb_Value.MouseDown += new System.Windows.Forms.MouseEventHandler(this.prgb_Value_MouseDown);
      this.prgb_Value.MouseMove += new System.Windows.Forms.MouseEventHandler(this.prgb_Value_MouseMove);
      this.prgb_Value.MouseUp += new System.Windows.Forms.MouseEventHandler(this.prgb_Value_MouseUp);
      this.txt_Value.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
      this.txt_Value.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
      this.txt_Value.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txt_Value.Location = new System.Drawing.Point(10, 66);
      this.txt_Value.Margin = new System.Windows.Forms.Padding(10, 0, 10, 3);
      this.txt_Value.Name = "XXXprg_Value";
      this.txt_Value.Size = new System.Drawing.Size(195, 20);
      this.txt_Value.TabIndex = 7;
      this.txt_Value.Text = "0.0000000e0";
      this.txt_Value.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
      this.txt_Value.TextChanged += new System.EventHandler(this.txt_Value_TextChanged);
      this.txt_Value.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_Value_KeyDown);
      this.txt_Value.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_Value_KeyPress);
      this.txt_Value.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txt_Value_KeyUp);
      this.btn_ValueMin.Location = new System.Drawing.Point(10, 115);
      this.btn_ValueMin.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
      this.btn_ValueMin.Name = "XXX_ValueMin";
      this.btn_ValueMin.Size = new System.Drawing.Size(60, 23);
      this.btn_ValueMin.TabIndex = 8;
      this.btn_ValueMin.Text = "XXX_ValueMin";
      this.btn_ValueMin.UseVisualStyleBackColor = true;
      this.btn_ValueMin.Click += new System.EventHandler(this.btn_ValueMin_Click);
      this.btn_ValueMax.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.btn_ValueMax.Location = new System.Drawing.Point(145, 115);
      this.btn_ValueMax.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
      this.btn_ValueMax.Name = "XXX_ValueMax";
      this.btn_ValueMax.Size = new System.Drawing.Size(60, 23);
      this.btn_ValueMax.TabIndex = 9;
      this.btn_ValueMax.Text = "XXX_ValueMax";
      this.btn_ValueMax.UseVisualStyleBackColor = true;
      this.btn_ValueMax.Click += new System.EventHandler(this.btn_ValueMax_Click);
      this.btn_ValueMid.Anchor = System.Windows.Forms.AnchorStyles.Top;
      this.btn_ValueMid.Location = new System.Drawing.Point(78, 115);
      this.btn_ValueMid.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
      this.btn_ValueMid.Name = "XXX_ValueLog";
      this.btn_ValueMid.Size = new System.Drawing.Size(60, 23);
      this.btn_ValueMid.TabIndex = 10;
      this.btn_ValueMid.Text = "XXX_ValueLog";
      this.btn_ValueMid.UseVisualStyleBackColor = true;
      this.btn_ValueMid.Click += new System.EventHandler(this.btn_ValueMid_Click);
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.Silver;
      this.Controls.Add(this.btn_ValueMid);
      this.Controls.Add(this.btn_ValueMax);
      this.Controls.Add(this.btn_ValueMin);
      this.Controls.Add(this.txt_Value);
      this.Controls.Add(this.prgb_Value);
      this.Controls.Add(this.ud_ValueMul);
      this.Controls.Add(this.ud_ValueAdd);
      this.Controls.Add(this.btn_ValueDiv);
      this.Controls.Add(this.btn_ValueMul);
      this.Controls.Add(this.btn_ValueSub);
      this.Controls.Add(this.btn_ValueAdd);
      this.MinimumSize = new System.Drawing.Size(215, 145);
      this.Name = "RtxValueBoxSetup";
      this.Size = new System.Drawing.Size(215, 148);
      ((System.ComponentModel.ISupportInitialize)(this.ud_ValueAdd)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.ud_ValueMul)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion
  }

}//namespace
