using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using CommonLib.Properties;


namespace CommonLib
{
	/// <summary>
	/// MaxLabelPlus is a class that inherits from the Windows.Forms.label class. Think of it as a label on steroids. 
    /// It allows you to display a help icon and when clicked it will display the detailed help. 
    /// It also allows for the text be drawn vertically
	/// </summary>
	public class MaxLabelPlus : System.Windows.Forms.Label
	{
		/// <summary>
		/// Help Clicked event delegate
		/// </summary>
        public delegate void HelpClickedEventHandler( object sender, HelpClickedEventArgs e );

		/// <summary>
		/// Delegate event for when the help has been clicked
		/// </summary>
        public event HelpClickedEventHandler HelpClicked;

		/// <summary>
		/// Help Clicked event args that get bubbled upto the parent
		/// </summary>
        public class HelpClickedEventArgs : EventArgs
        {
            private string title = "";
            private string helptext = "";
            private Point m_location;
            
            /// <summary>
            /// Event arguments for the help clicked. We need the title of the help, the help text, and the location
            /// of the help. The hotspot
            /// </summary>
            /// <param name="help_title">Help title.</param>
            /// <param name="help_text">Help text.</param>
            /// <param name="location">Location.</param>
            public HelpClickedEventArgs( string help_title, string help_text, Point location )
            {
                this.title = help_title;
                this.helptext = help_text;
                this.m_location = location;
            }

            /// <summary>
            /// Gets the help text
            /// </summary>
            public string HelpText
            {
                get
                {
                    return this.helptext;
                }
            }

			/// <summary>
			///  Gets the help title
			/// </summary>
            public string HelpTitle
            {
                get
                {
                    return this.title;
                }
            }

            /// <summary>
            /// Gets the hotspot location
            /// </summary>
            public Point Location
            {
                get
                {
                    return this.m_location;
                }
            }
        }

		/// <summary>
		/// Determines whether the text is drawn from top to bottom or left to right and whatever.
		/// </summary>
        public enum DrawMode : int
        {
            /// <summary>
            /// DrawMode BottomUp (draw text from bottom upwards)
            /// </summary>
            BottomUp = 1,
            /// <summary>
            /// DrawMode TopBottom (draw text from top to bottom)
            /// </summary>
            TopBottom = 2,
            /// <summary>
            /// DrawMode LeftRight (draw text from left to right)
            /// </summary>
            LeftRight = 3,
            /// <summary>
            /// DrawMode RightLeft (draw text from right to left)
            /// </summary>
            RightLeft = 4,
        }

        string LabelTxt;
		bool imodomoAutodimensioni;
		/// <summary>
		/// Contains the set DrawMode
		/// </summary>
		DrawMode ModalitaDisegno;
		bool imodomoMiddlegrow;
		int iID;
		string iHelpMessage;
		string testoprec;
		string ultimoTesto;

		private System.Drawing.Region rgnEntireArea = null;
		/// <summary>
		/// Contains the outline of the clickable help icon.
		/// </summary>
		private System.Drawing.Drawing2D.GraphicsPath p1;

		/// <summary>
		/// Standard default constructor:
		/// </summary>
        public MaxLabelPlus()
            : base()
        {
            this.imodomoAutodimensioni = true;
            this.ModalitaDisegno = DrawMode.LeftRight;
            // HelpMessage must never be null. OnMouseClick calls Trim on it, and the setter
            // compares it with "".
            this.iHelpMessage = "";
            this.testoprec = "";
            this.ultimoTesto = "";

            this.CreateControl();
            // InitializeComponent sets LabelText before p1 exists. This works only because
            // HelpMessage is already "" here, so DrawLabel skips the code that touches p1.
            this.InitializeComponent();
        }


        [DebuggerStepThrough()]
#region " Componeneti generati da Progettazione componenti "
        private void InitializeComponent()
        {
            base.Size = new Size( 34, 11 );

            this.AutoSize = false;
            this.AutoDimensioni = true;
            this.Text = "";
            this.LabelText = "";
            this.ultimoTesto = "";

            this.p1 = new GraphicsPath();
            this.rgnEntireArea = new Region( this.p1 );
        }
#endregion


#region " Codice creato dal Progettazione componenti "
        /// <summary>
        /// Dispose method. Nothing fancy here...
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            base.Dispose( disposing );
        }

#endregion

		/// <summary>
		/// Raises <see cref="OnMouseLeave"/>
		/// </summary>
        protected override void OnMouseLeave( EventArgs e )
        {
            base.OnMouseLeave( e );

            this.Cursor = Cursors.Arrow;
        }

		/// <summary>
		/// Raises the <see cref="OnMouseMove"/>
		/// </summary>
        protected override void OnMouseMove( System.Windows.Forms.MouseEventArgs e )
        {
            base.OnMouseMove( e );

        	if ( this.CanSelectHelp( e.Location ) )
            {
                this.Cursor = Cursors.Hand;
            }
            else
            {
                this.Cursor = Cursors.Arrow;
            }

        }

		/// <summary>
		/// Raises the <see cref="OnMouseClick" />
		/// </summary>
        protected override void OnMouseClick( System.Windows.Forms.MouseEventArgs e )
		{
			base.OnMouseClick( e );

            // Whitespace-only help still draws the icon in DrawLabel, but clicking it opens
            // nothing.
            if ( this.HelpMessage.Trim() == "" ) return ;

            if ( this.CanSelectHelp( e.Location ) )
			{
                MaxLabelPlusHelp f = new MaxLabelPlusHelp( new MaxLabelPlus.HelpClickedEventArgs( this.LabelText,this.HelpMessage,e.Location ) );

                // Adding Location and then subtracting it leaves the control's own top-left corner
                // in screen coordinates. The popup opens 10 px past the click point. For example,
                // a corner at (200,150) and a click at (5,4) give (215,164).
                Point pt = this.PointToScreen( this.Location );
                pt.X -= this.Location.X;
                pt.Y -= this.Location.Y;
                pt.Offset( e.Location );
                pt.Offset( new Point( 10, 10 ) );

                f.Location = pt;
                f.ShowDialog();
            }


		}

		/// <summary>
		/// Determins if the location of the help can be selected
		/// </summary>
        bool CanSelectHelp( Point a )
        {
            // The region is rebuilt on every draw that shows the icon. Until then it is empty and
            // never matches.
            return this.rgnEntireArea.IsVisible( a );
        }

		/// <summary>
		/// Paints the label text and the help icon
		/// </summary>
        protected override void OnPaint( PaintEventArgs e )
        {
            base.OnPaint( e );

            this.DrawLabel( e.Graphics );
        }

		/// <summary>
		/// Draws text onto a graphics object
		/// </summary>
        void DrawLabel( Graphics gfx )
        {
            Color ctrlBack = this.BackColor;
            Pen p = new Pen( ctrlBack, 3F );
            SolidBrush b = new SolidBrush( ctrlBack );

            SolidBrush foreBrush = new SolidBrush( this.ForeColor );

            // With AutoDimensioni false nothing here is drawn, so LabelText does not appear and
            // the size is left alone.
            if (this.AutoDimensioni)
            {
                // Both texts are measured at a 255 px layout width, so longer text wraps.
                SizeF OldSize = this.MeasureTxt(gfx, this.ultimoTesto, this.Font, 255);
                SizeF NewSize = this.MeasureTxt(gfx, this.LabelText, this.Font, 255);

                int w = (int)NewSize.Width;
                if (w == 0)
                {
                    w = 1;
                }

                int h = (int)NewSize.Height;
                if (h == 0)
                {
                    h = 1;
                }

                // The label is shifted only when the text actually changed and there was earlier
                // text. The very first text keeps the current Location.
                if (this.ultimoTesto != this.LabelText && this.ultimoTesto != "")
                {
                    int xx;
                    int yy;
                    int newX, newY;
                    Point newLocation;

                    if (this.MiddleGrow)
                    {
                        // Moves the label back by half the growth so its centre stays put. For
                        // example, a width going from 40 to 60 moves X left by 10.
                        newX = this.Location.X - ((int)NewSize.Width - (int)OldSize.Width) / 2;
                        newY = this.Location.Y - ((int)NewSize.Height - (int)OldSize.Height) / 2;

                        newLocation = new Point(newX, newY);

                        this.Location = newLocation;
                    }
                    else
                    {
                        switch (this.TextDrawMode)
                        {
                            // BottomUp keeps the bottom edge fixed and RightLeft keeps the right
                            // edge fixed. LeftRight and TopBottom keep the top-left corner, so
                            // they need no shift.
                            case (DrawMode.BottomUp):
                                xx = this.Location.X;
                                yy = this.Location.Y + (int)OldSize.Height - (int)NewSize.Height;
                                newLocation = new Point(xx, yy);
                                this.Location = newLocation;
                                break;
                            case (DrawMode.RightLeft):
                                xx = this.Location.X + (int)OldSize.Width - (int)NewSize.Width;
                                yy = this.Location.Y;
                                newLocation = new Point(xx, yy);
                                this.Location = newLocation;
                                break;
                        }
                    }
                }

                // These are read before Size changes below, so the background and the rotation
                // origins use the size from before this draw.
                float xsize = (float)this.Size.Width;
                float ysize = (float)this.Size.Height;

                gfx.DrawRectangle(p, 3, 3, xsize, ysize);
                gfx.FillRectangle(b, 3, 3, xsize, ysize);

                //Ora, se ho un messaggio di Help, devo tenere conto dello spazio necessario ad ospitare l'immagine
                //di aiuto: 
                if (this.HelpMessage != "")
                {
                    int iconSize;
                    int nx;
                    Bitmap ImmagineHelp;
                    switch (this.TextDrawMode)
                    {
                        case (MaxLabelPlus.DrawMode.BottomUp):
                            {
                                // For vertical text the measured Width is the line thickness, so
                                // the icon is a square of that side.
                                iconSize = (int)NewSize.Width;

                                using (Icon ico = Properties.Resources.awu)
                                using (Bitmap src = ico.ToBitmap())
                                    ImmagineHelp = SistemaBitmap(src, iconSize, iconSize);
                                ImmagineHelp.RotateFlip(RotateFlipType.Rotate270FlipNone);

                                // The text height grows by a 4 px gap plus the icon. BottomUp
                                // draws the icon at the top, because the text runs upward from the
                                // bottom.
                                int yy = h + 4;
                                h = yy + iconSize;

                                gfx.DrawImage(ImmagineHelp, new Point(1, 1));
                                ImmagineHelp.Dispose();

                                this.p1.Reset();
                                this.p1.AddRectangle(new Rectangle(1, 1, iconSize, iconSize));
                                this.rgnEntireArea = new Region(this.p1);

                                break;
                            }
                        case (MaxLabelPlus.DrawMode.TopBottom):
                            {
                                iconSize = (int)NewSize.Width;

                                using (Icon ico = Properties.Resources.awu)
                                using (Bitmap src = ico.ToBitmap())
                                    ImmagineHelp = SistemaBitmap(src, iconSize, iconSize);
                                ImmagineHelp.RotateFlip(RotateFlipType.Rotate90FlipNone);

                                int yy = h + 4;
                                h = yy + iconSize;

                                gfx.DrawImage(ImmagineHelp, new Point(1, yy));
                                ImmagineHelp.Dispose();

                                this.p1.Reset();
                                this.p1.AddRectangle(new Rectangle(1, yy, iconSize, iconSize));
                                this.rgnEntireArea = new Region(this.p1);

                                break;
                            }
                        case (MaxLabelPlus.DrawMode.LeftRight):
                            {
                                iconSize = (int)NewSize.Height;

                                using (Icon ico = Properties.Resources.awu)
                                using (Bitmap src = ico.ToBitmap())
                                    ImmagineHelp = SistemaBitmap(src, iconSize, iconSize);
                                // The icon sits 4 px right of the text. For example, w 50 and iconSize
                                // 17 give nx 54 and w 71.
                                nx = w + 4;
                                w = nx + iconSize;

                                gfx.DrawImage(ImmagineHelp, new Point(nx, 1));
                                ImmagineHelp.Dispose();

                                this.p1.Reset();
                                this.p1.AddRectangle(new Rectangle(nx, 1, iconSize, iconSize));
                                this.rgnEntireArea = new Region(this.p1);

                                break;
                            }
                        case (MaxLabelPlus.DrawMode.RightLeft):
                            {
                                iconSize = (int)NewSize.Height;

                                using (Icon ico = Properties.Resources.awu)
                                using (Bitmap src = ico.ToBitmap())
                                    ImmagineHelp = SistemaBitmap(src, iconSize, iconSize);
                                ImmagineHelp.RotateFlip(RotateFlipType.Rotate180FlipNone);

                                nx = 1;
                                // The icon sits at the left edge and the width grows by iconSize + 2.
                                // For example, w 50 and iconSize 17 give 69.
                                w = w + 1 + nx + iconSize;

                                gfx.DrawImage(ImmagineHelp, new Point(nx, 1));
                                ImmagineHelp.Dispose();

                                this.p1.Reset();
                                this.p1.AddRectangle(new Rectangle(nx, 1, iconSize, iconSize));
                                this.rgnEntireArea = new Region(this.p1);

                                break;
                            }
                    }
                }

                // Adds 2 px to each side of the total.
                this.Size = new Size(w + 2, h + 2);
            
                switch (this.TextDrawMode)
                {
                    case (DrawMode.BottomUp):
                        // Rotating 270 around (3, ysize) makes the text run upward from the
                        // bottom-left corner.
                        gfx.TranslateTransform(3, ysize);
                        gfx.RotateTransform(270);
                        gfx.DrawString(this.LabelText, this.Font, foreBrush, 3, 3, StringFormat.GenericTypographic);
                        break;
                    case (DrawMode.TopBottom):
                        // Rotating 90 around (xsize, 3) makes the text run downward along the
                        // right side.
                        gfx.TranslateTransform(xsize, 3);
                        gfx.RotateTransform(90);
                        gfx.DrawString(this.LabelText, this.Font, foreBrush, 3, 3, StringFormat.GenericTypographic);
                        break;
                    case (DrawMode.LeftRight):
                        gfx.DrawString(this.LabelText, this.Font, foreBrush, 3, 3, StringFormat.GenericTypographic);
                        break;
                    case (DrawMode.RightLeft):
                        // Rotating 180 around the bottom-right corner draws the text upside down.
                        gfx.TranslateTransform(xsize, ysize);
                        gfx.RotateTransform(180);

                        gfx.DrawString(this.LabelText, this.Font, foreBrush, 3, 3, StringFormat.GenericTypographic);
                        break;
                }

                // The drawn text is kept so the next change can compare old and new sizes.
                if (this.ultimoTesto != this.LabelText)
                {
                    this.ultimoTesto = this.LabelText;
                }
            }
        }

		
		/// <summary>
		/// Used to scale the image from a bitmap 
		/// </summary>
        private System.Drawing.Bitmap SistemaBitmap(System.Drawing.Bitmap iconaridotta, int larghezza, int altezza)
        {

            //ridimensiono l'immagine
		    Bitmap immagine = new System.Drawing.Bitmap(larghezza,altezza);
		    using (System.Drawing.Graphics G = System.Drawing.Graphics.FromImage(immagine))
		    {
			    G.DrawImage(iconaridotta,0,0,larghezza,altezza);
		    }
		    return immagine;
        }

		/// <summary>
		/// Measures the size of the text for the current draw mode, 
		/// adding a margin of 6 in each direction.
		/// </summary>
        private SizeF MeasureTxt( Graphics gfx, string txt, Font f, int width )
        {
            StringFormat sf = new StringFormat( StringFormat.GenericTypographic );
            // tldef is the same object as sf, so the extra flag is set on sf itself.
            StringFormat tldef = sf;
            // DisplayFormatControl makes control characters count in the measured size.
            int tempo = (int)sf.FormatFlags | (int)StringFormatFlags.DisplayFormatControl;

            tldef.FormatFlags = (StringFormatFlags)tempo;

            switch( this.TextDrawMode )
            {
                case DrawMode.BottomUp:
                case DrawMode.TopBottom:
                    // With DirectionVertical the returned Width is the line thickness and Height
                    // is the text length.
                    sf.FormatFlags |= StringFormatFlags.DirectionVertical;
                    break;
                case DrawMode.RightLeft:
                    sf.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
                    break;
            }

            sf.Trimming = StringTrimming.None;

            SizeF tMeas = gfx.MeasureString( txt, f, width, sf );

            // Adds a 6 px margin in each direction, 3 px per side, to match the (3,3) drawing
            // offset. For example, 40×13 becomes 46×19.
            tMeas.Width += 6;
            tMeas.Height += 6;

            return tMeas;
        }

		
		/// <summary>
		/// Gets or sets the label's text.
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("Text is displayed vertically in container.")]
        public string LabelText
        {
            get { return this.LabelTxt; }
            set
            {
                // The old text is saved before DrawLabel so the shift uses the old versus new
                // size. DrawLabel then sets ultimoTesto to the new text, so the Refresh paint that
                // follows sees equal texts and does not shift again.
                this.ultimoTesto = this.LabelTxt;
                this.LabelTxt = value;
                using (Graphics g = this.CreateGraphics())
                    this.DrawLabel(g);
                this.Invalidate();
                this.Refresh();
            }
        }

        /// <summary>
		/// HelpMessage is text that sets messages for the Help. 
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("Help text.")]
        public string HelpMessage
        {
            get { return this.iHelpMessage; }
            set
            {
                // When the icon first appears, BottomUp moves up by Width + 2 and RightLeft moves
                // left by Height, so the text keeps its place. The second block undoes this when
                // the help is cleared. Other modes grow right or down and need no move.
                if (this.iHelpMessage == "" & value != "")
                {
                    switch (this.TextDrawMode)
                    {
                        case (DrawMode.BottomUp):
                            {
                                int xx = this.Location.X;
                                int yy = this.Location.Y - this.Width - 2;
                                this.Location = new Point(xx, yy);
                                break;
                            }
                        case (DrawMode.RightLeft):
                            {
                                int xx = this.Location.X - this.Height;
                                int yy = this.Location.Y;
                                this.Location = new Point(xx, yy);
                                break;
                            }
                    }
                }

                if (this.iHelpMessage != "" & value == "")
                {
                    switch (this.TextDrawMode)
                    {
                        case (DrawMode.BottomUp):
                            {
                                int xx = this.Location.X;
                                int yy = this.Location.Y + this.Width + 2;
                                this.Location = new Point(xx, yy);
                                break;
                            }
                        case (DrawMode.RightLeft):
                            {
                                int xx = this.Location.X + this.Height;
                                int yy = this.Location.Y;
                                this.Location = new Point(xx, yy);
                                break;
                            }
                    }
                }

                this.iHelpMessage = value;

                using (Graphics g = this.CreateGraphics())
                    this.DrawLabel(g);
                this.Invalidate();
                this.Refresh();
            }
        }

		/// <summary>
		/// Sets whether the label grows from its middle when the text changes.
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("Text grow from the middle.")]
        public bool MiddleGrow
        {
            get { return this.imodomoMiddlegrow; }
            set
            {
                // This only affects later text changes. The current Location is not moved.
                this.imodomoMiddlegrow = value;
                this.Invalidate();
                this.Refresh();
            }
        }

		/// <summary>
		/// Sets the ID of the controlled label. 
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("ID.")]
        public int ID
        {
            get { return this.iID; }
            set { this.iID = value; }
        }

		/// <summary>
		/// Sets the drawing mode for how the text is displayed...
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("Whether the text will be drawn from Bottom or from Top.")]
        public DrawMode TextDrawMode
        {
            get { return this.ModalitaDisegno; }
            set
            {
                // Changing the mode does not reposition the label.
                this.ModalitaDisegno = value;
                this.Invalidate();
                this.Refresh();
            }
        }

		/// <summary>
		/// Sets the AutoDimensioni. Determines whether the label sizes itself to its text and draws it.
		/// </summary>
        [System.ComponentModel.Category("MaxLabelPlus")]
        [Description("Set the autosize mdoe.")]
        public bool AutoDimensioni
        {
            get { return this.imodomoAutodimensioni; }
            set
            {
                this.imodomoAutodimensioni = value;
                this.Invalidate();
                this.Refresh();
            }
        }
	}
}
