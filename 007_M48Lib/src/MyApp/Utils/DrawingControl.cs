/*
 * Turns repainting of a control off and back on with the Win32 WM_SETREDRAW message. ResumeDrawing
 * must follow SuspendDrawing, and its Refresh repaints whatever changed in between.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace MyApp.Utils
{
    public class DrawingControl
    {
        [DllImport("user32.dll")]
        private static extern long SendMessage(IntPtr hWnd, int wMsg, bool wParam, int lParam);

        private const int WM_SETREDRAW = 11;

        public static void SuspendDrawing(Control parent)
        {
            SendMessage(parent.Handle, WM_SETREDRAW, false, 0);
        }

        public static void ResumeDrawing(Control parent)
        {
            SendMessage(parent.Handle, WM_SETREDRAW, true, 0);
            parent.Refresh();
        }
    }
}
