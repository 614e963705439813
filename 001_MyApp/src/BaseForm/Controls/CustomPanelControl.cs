/*
 * Panel that paints a background image over its surface according to the layout chosen in
 * CustomPanelOptions. Painting reads CurrentOptions on every pass, so replacing the options object
 * or its image takes effect on the next repaint. Double buffering and an extended window style are
 * set up front to smooth redraws. The base Paint handlers run after the image, so anything they
 * draw lies on top.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using MyApp.FormConfig;
using static MyApp.FormConfig.FormConfigCustomPanel;
using CommonLib.MaxMeters2;
namespace MyApp.BaseForm.Controls
{
    public class CustomPanelControl : Panel
    {
        CustomPanelOptions currentOptions = null;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Painting dereferences this object, so it must stay non-null; the constructor supplies a
        /// default instance.
        /// </summary>
        public CustomPanelOptions CurrentOptions { get { return currentOptions; } set { currentOptions = value; } }
        public CustomPanelControl() : base()
        {
            InitializeComponent();
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            CurrentOptions = new CustomPanelOptions();
        }        
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams cp = base.CreateParams;
                // CreateParams is read when the window handle is created, so this extra
                // extended-style bit applies from creation and this class does not change it
                // later.
                cp.ExStyle |= 0x02000000;
                return cp;
            }
        }
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            e.Graphics.FillRectangle(new SolidBrush(CurrentOptions.PanelBackColor), this.ClientRectangle);
            base.OnPaintBackground(e);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            if (CurrentOptions.PanelBackgroundImage != null)
            {
                switch (CurrentOptions.PanelBackgroundImageLayout)
                {
                    case ImageLayout.Stretch:
                        e.Graphics.DrawImage(CurrentOptions.PanelBackgroundImage, this.ClientRectangle);
                        break;

                    // Scales the image to cover the whole client area, keeping its aspect ratio
                    // and centring the overflow. With a 400x200 client and a 100x100 image, width
                    // 400 gives height 400, which is not below 200. So Y is (200-400)/2 = -100,
                    // and the top and bottom are cut off.
                    case ImageLayout.Zoom:
                        Bitmap image = CurrentOptions.PanelBackgroundImage;
                        float ratio = (float)image.Width / (float)image.Height;
                        RectangleF ztrect = new RectangleF();
                        ztrect.Width = this.ClientRectangle.Width;
                        ztrect.Height = ztrect.Width / ratio;
                        // Fitting to width left a gap, so the image is scaled to the height
                        // instead and centred horizontally. A 200x400 client gives a 400x400 image
                        // at X = -100.
                        if (ztrect.Height < this.ClientRectangle.Height)
                        {
                            ztrect.Height = this.ClientRectangle.Height;
                            ztrect.Width = ztrect.Height * ratio;
                            ztrect.X = (this.ClientRectangle.Width - ztrect.Width) / 2F;
                            ztrect.Y = 0.0F;
                        }
                        else
                        {
                            ztrect.X = 0.0F;
                            ztrect.Y = (this.ClientRectangle.Height - ztrect.Height) / 2F;
                        }
                        e.Graphics.DrawImage(CurrentOptions.PanelBackgroundImage, ztrect);
                        break;

                    case ImageLayout.Center:
                        Bitmap ctimage = CurrentOptions.PanelBackgroundImage;
                        RectangleF ctrect = new RectangleF();
                        // Integer division truncates before the float is assigned, so a 301-wide
                        // client and a 100-wide image give X = 100. An image larger than the
                        // client gets a negative offset and is clipped on both sides.
                        ctrect.X = (this.ClientRectangle.Width - ctimage.Width) / 2;
                        ctrect.Y = (this.ClientRectangle.Height - ctimage.Height) / 2;
                        ctrect.Width = ctimage.Width;
                        ctrect.Height = ctimage.Height;
                        e.Graphics.DrawImage(CurrentOptions.PanelBackgroundImage, ctrect);
                        break;
                    
                    case ImageLayout.Tile:
                        Bitmap timage = CurrentOptions.PanelBackgroundImage;
                        float x = 0.0F, y = 0.0F;
                        RectangleF trect = new RectangleF();
                        trect.X = 0.0F;
                        trect.Y = 0.0F;
                        trect.Width = timage.Width;
                        trect.Height = timage.Height;
                        // Column and row counts round up so partial tiles cover the right and
                        // bottom edges. A 250-wide client with a 100-wide image draws 3 columns,
                        // the last one clipped.
                        for (int i = 0; i < (int)Math.Ceiling((double)this.ClientRectangle.Width / timage.Width); i++)
                        {
                            y = 0.0F;
                            for (int j = 0; j < (int)Math.Ceiling((double)this.ClientRectangle.Height / timage.Height); j++)
                            {
                                //For preventing the change of ImageSize, TopLeftImage is copied.
                                using (Bitmap tile = CurrentOptions.PanelBackgroundImage.Clone(trect, PixelFormat.Undefined))
                                {
                                    e.Graphics.DrawImage(tile, new RectangleF(x, y, timage.Width, timage.Height));
                                }
                                y += timage.Height; 
                            }
                            x += timage.Width;
                        }
                        break;

                    case ImageLayout.None:
                        break;
                }
            }
            // Runs after the image so Paint event subscribers draw over it.
            base.OnPaint(e);
        }
        public void UpdateData(float[] f)
        {
            return;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // CustomPanelControl
            // 
            this.BackColor = System.Drawing.Color.FloralWhite;
            this.ResumeLayout(false);
        }
    }
}
