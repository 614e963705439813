using System;
using System.Drawing;
using System.Windows.Forms;

namespace M48Lib.Controls
{
    /// <summary>
    /// Panel with text buttons.
    /// </summary>
    public class ButtonPanel : UserControl
    {
        /// <summary>
        /// Scrolled event handler.
        /// </summary>
        public delegate void ScrolledEventHandler(object sender, EventArgs e);

        /// <summary>
        /// Scrolled event.
        /// </summary>
        public event ScrolledEventHandler Scrolled;

#pragma warning disable 1591
        /// <summary>
        /// Window message and scroll bar codes from the Win32 API; only the scroll and mouse wheel
        /// codes are used below.
        /// </summary>
        private const int WM_VSCROLL = 0x115;
        private const int WM_HSCROLL = 0x114;
        private const int WM_MOUSEWHEEL = 0x20A;
        private const int WM_SIZING = 0x214;
        private const int WM_EXITSIZEMOVE = 0x232;
        private const int SB_ENDSCROLL = 8;
#pragma warning restore 1591

        /// <summary>
        /// Constructor.
        /// </summary>
        public ButtonPanel()
            : base()
        {

        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="name">Name of control.</param>
        public ButtonPanel(string name)
            : base()
        {
            this.Name = name;
        }

        /// <summary>
        /// Disable auto scrolling during navigation through tabs.
        /// </summary>
        /// <param name="activeControl"></param>
        /// <returns></returns>
        protected override Point ScrollToControl(Control activeControl)
        {
            // Returning the current display location keeps the scroll position when focus moves to
            // a child control, so tabbing does not make the panel jump.
            return this.DisplayRectangle.Location;
        }

        /// <summary>
        /// Raises the scrolled event on scroll and mouse wheel messages.
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            switch (m.Msg)
            {
                // Scrolled is raised before the base handler runs, so listeners see the position
                // from before this message takes effect. Every message, handled or not, is still
                // passed to the base class.
                case WM_HSCROLL:
                case WM_VSCROLL:
                case WM_MOUSEWHEEL:
                    if (Scrolled != null)
                        Scrolled(this, new EventArgs());

                    break;
            }

            base.WndProc(ref m);
        }

        /// <summary>
        /// Initializes control layout.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.BackColor = Color.Lime;
            this.Name = StringLookup.bxn(3937);
            this.ResumeLayout(false);
        }
    }
}
