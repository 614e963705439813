using System.Windows.Forms;

namespace CommonLib
{
    /// <summary>
    /// ListView that draws with less flicker.
    /// </summary>
    public class ListViewNF: ListView
    {
        public ListViewNF() : base()
        {
            // Activate double buffering
            SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, true);

            // Enable the OnNotifyMessage event so we get a chance to filter out 
            // Windows messages before they get to the form's WndProc
            SetStyle(System.Windows.Forms.ControlStyles.EnableNotifyMessage, true);
        }

        /// <summary>
        /// Dropping the erase-background message stops the control clearing itself before each
        /// repaint, which with double buffering removes the flicker.
        /// </summary>
        protected override void OnNotifyMessage(System.Windows.Forms.Message m)
        {
            // Filter out the WM_ERASEBKGND message
            if (m.Msg != 0x14)
            {
                base.OnNotifyMessage(m);
            }
        }
    }
}
