/*
 * Derives window frame sizes from the gap between a form's outer and client sizes.
 */
using System.Windows.Forms;

internal static class FormMetrics
{
	public static int TitleBarHeight(Form form) { return form.Height - form.ClientSize.Height - 2 * FormMetrics.BorderWidth(form); }
	public static int BorderWidth(Form form) { return (form.Width - form.ClientSize.Width) / 2; }
}
