/*
 * Makes the tool strip take keyboard focus on mouse activation when it can focus and lacks focus,
 * then passes every message to ToolStrip.
 */
using Ionic.Zip;
using System.Windows.Forms;

namespace CommonLib
{
    public class ToolStripEx : ToolStrip
    {
        protected override void WndProc(ref Message m)
        {
            // take focus when activated by a mouse click
            const int WM_MOUSEACTIVATE = 0x0021;
            if (m.Msg == WM_MOUSEACTIVATE)
            {
                if (this.CanFocus)
                {
                    if (!this.Focused) this.Focus();
                }
            }
            base.WndProc(ref m);
        }
    }
}
