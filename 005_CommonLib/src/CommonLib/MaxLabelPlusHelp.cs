using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace CommonLib {
    /// <summary>
    /// The form that pops up when you click the help image on a MaxLabelPlus control:
    /// </summary>
    /// <example>
    ///    MaxLabelPlusHelp f = new MaxLabelPlusHelp(new MaxLabelPlus.HelpClickedEventArgs(LabelText, HelpMessage, e.Location));
    ///   Point pt = this.PointToScreen(this.Location);
    ///   pt.X -= this.Location.X;
    ///   pt.Y -= this.Location.Y;
    ///   pt.Offset(e.Location);
    ///   pt.Offset(new Point(10,10));
    ///   f.Location = pt;
    ///   f.ShowDialog();
    /// </example>
    public class MaxLabelPlusHelp : System.Windows.Forms.Form
    {
        private string HelpTitle;
        private string HelpText;
        private Point location;

        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd,
        uint Msg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern bool CreateCaret(IntPtr hWnd, IntPtr hBitmap,
        int nWidth, int nHeight);

        [DllImport("user32.dll")]
        public static extern bool ShowCaret(IntPtr hWnd);

        /// <summary>
        /// Gets the number of lines in a text box.
        /// </summary>
        /// <param name="t">The Windows.Forms.TextBox for which to evaluate lines.</param>
        /// <returns>The number of lines in the textbox.</returns>
        public int GetLineCount(TextBoxBase t)
        {
            // Counted from the wrapped text, as EM_GETLINECOUNT did, which does not exist under Mono.
            return t.GetLineFromCharIndex(t.TextLength) + 1;
        }
        /// <summary>
        /// Standard default constructor:
        /// </summary>
        public MaxLabelPlusHelp(MaxLabelPlus.HelpClickedEventArgs e)
        {
            InitializeComponent();
            this.HelpTitle = e.HelpTitle;
            this.HelpText = e.HelpText;
            this.location = e.Location;
        }

        private void MaxLabelPlusHelp_Load(object sender, System.EventArgs e)
        {

            // The thickness of one side border. For example, Width 80 and ClientSize.Width 74 give
            // 3.
            int margini = (this.Width - this.ClientSize.Width) / 2;

            // The rest of the non-client height once two side borders are removed. For example,
            // Height 100, ClientSize.Height 75 and margini 3 give 19.
            int bordoinf = (this.Height - this.ClientSize.Height) - (margini * 2);

            this.Text = this.HelpTitle;
            this.LabelHelp.Text = this.HelpTitle;
            //qui correggo la larghezza del form se necessario
            if (this.LabelHelp.Width > this.textBoxHelp.Width)
            {
                // Widens the form so the bold title fits, with its left offset mirrored on the
                // right. The text box then keeps equal side margins.
                this.Width = this.LabelHelp.Width + (this.LabelHelp.Left * 2) + (margini * 2);
                this.textBoxHelp.Width = this.Width - ((this.textBoxHelp.Left * 2) + (margini * 2));
            }

            // This must run after the width is final, because the wrapped line count depends on
            // the text box width.
            int numerolinee = this.Sviluppaaltezza();

            // Help longer than 30 wrapped lines gets the maximum form width. It is then measured
            // again, because wrapping at the new width changes both the line count and the height.
            if (numerolinee > 30)
            {
                this.Width = this.MaximumSize.Width;
                this.textBoxHelp.Width = this.Width - ((this.textBoxHelp.Left * 2) + (margini * 2));

                this.Sviluppaaltezza();
            }

            // The margin below the text box equals its Left offset. bordoinf and the two margini
            // add the non-client area back.
            this.Height = this.textBoxHelp.Top + this.textBoxHelp.Height + this.textBoxHelp.Left + (margini * 2) + bordoinf;

            // This runs last because it reads the final Width and Height.
            this.Correggiposizione();
        }

        private int Sviluppaaltezza()
        {
            //qui i conti per l'altezza della finestra. Le ultime due righe ('this.textBoxHelp.SelectionStart = 0;' e 'this.textBoxHelp.SelectionLength = 0;') servono a
            //correggere la posizione del cursore: se non ci fossero, l'area di testo scroll down automaticamente
            this.textBoxHelp.Text = this.HelpText;

            Graphics g = this.textBoxHelp.CreateGraphics();

            float fsize = 2.5F;
            // Each line gets 2.5 times the font's line height, truncated to an int. For example, a
            // 12.07 px line gives 30 px, so 4 lines make the box 120 px tall.
            float xchar = this.textBoxHelp.Font.GetHeight(g) * fsize;
            g.Dispose();
            // GetLineCount counts lines as wrapped at the box's current width, so Width has to be
            // set before this call.
            int lc = this.GetLineCount(this.textBoxHelp);
            this.textBoxHelp.Height = Convert.ToInt32(lc) * (int)xchar;

            this.textBoxHelp.SelectionStart = 0;
            this.textBoxHelp.SelectionLength = 0;

            return lc;
        }

        private void MostraCursore(System.Windows.Forms.TextBox TBox)
        {
            // Tell Windows you are going to fake this control
            // but actually display a bitmap of your choice:
            TextBox txt = TBox;
            // A 10×10 black bitmap becomes the caret shape. ShowCaret is needed because a newly
            // created caret starts hidden.
            Bitmap bm = new Bitmap(10, 10);
            Graphics graphics = Graphics.FromImage(bm);
            graphics.Clear(System.Drawing.Color.Black);

            // Create the caret using the handle to this control,
            // the returned Bitmap and its dimensions:
            CreateCaret(txt.Handle, bm.GetHbitmap(), 10, 10);

            // Finally, show the caret, which in this case is your image:
            ShowCaret(TBox.Handle);
            graphics.Dispose();
        }

        private void MaxLabelPlusHelp_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Escape reaches the form even while the text box has focus, because KeyPreview is
            // set.
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
        }

        /// <summary>
        /// Moves the form left or up so its right and bottom edges stay within the primary screen's
        /// working area. The left and top edges are not adjusted.
        /// </summary>
        private void Correggiposizione()
        {
            //Qui è il caso di controllare che il form non venga mostrato fuori dallo schermo
            Rectangle scrwng = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;

            int xmax = scrwng.Width;

            //SE LA FINESTRA SI ESTENDE OLTRE IL BORDO DESTRO DELLO SCHERMO
            if (this.Left + this.Width > xmax)
            {
                //LA SPOSTO A SINISTRA
                this.Left = xmax - this.Width;
            }

            scrwng = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
            int ymax = scrwng.Height;

            //SE LA FINESTRA SI ESTENDE OLTRE IL BORDO INFERIORE DELLO SCHERMO
            if (this.Top + this.Height > ymax)
            {
                //LA SPOSTO IN ALTO
                this.Top = ymax - this.Height;
            }


        }

        private void textBoxHelp_GotFocus(object sender, System.EventArgs e)
        {
            // The caret is rebuilt on every focus gain, so each time it replaces the one the text
            // box shows by default.
            this.MostraCursore(textBoxHelp);
        }

        /// <summary>
        /// Required designer variable:
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        public System.Windows.Forms.Label LabelHelp;
        private System.Windows.Forms.TextBox textBoxHelp;
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MaxLabelPlusHelp));
            this.LabelHelp = new System.Windows.Forms.Label();
            this.textBoxHelp = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // LabelHelp
            // 
            this.LabelHelp.AutoSize = true;
            this.LabelHelp.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelHelp.Location = new System.Drawing.Point(32, 32);
            this.LabelHelp.Name = "LabelHelp";
            this.LabelHelp.Size = new System.Drawing.Size(70, 71);
            this.LabelHelp.TabIndex = 0;
            this.LabelHelp.Text = "LabelHelp";
            // 
            // textBoxHelp
            // 
            this.textBoxHelp.BackColor = System.Drawing.Color.Yellow;
            this.textBoxHelp.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxHelp.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.textBoxHelp.Font = new System.Drawing.Font("Tahoma", 7.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBoxHelp.Location = new System.Drawing.Point(26, 53);
            this.textBoxHelp.Multiline = true;
            this.textBoxHelp.Name = "textBoxHelp";
            this.textBoxHelp.ReadOnly = true;
            this.textBoxHelp.Size = new System.Drawing.Size(72, 73);
            this.textBoxHelp.TabIndex = 1;
            this.textBoxHelp.Text = "blabla";
            this.textBoxHelp.GotFocus += new System.EventHandler(this.textBoxHelp_GotFocus);
            // 
            // MaxLabelPlusHelp
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.Color.Yellow;
            this.ClientSize = new System.Drawing.Size(74, 75);
            this.Controls.Add(this.textBoxHelp);
            this.Controls.Add(this.LabelHelp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(76, 77);
            this.MinimizeBox = false;
            this.Name = "";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "";
            this.Load += new System.EventHandler(this.MaxLabelPlusHelp_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MaxLabelPlusHelp_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
