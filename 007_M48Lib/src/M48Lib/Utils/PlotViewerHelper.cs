/*
 * Lets the user pick a csv or log file, then opens it in a new ZedGraphViewer window; a cancelled
 * dialog does nothing.
 */
using System.Windows.Forms;
using CommonLibVB;

namespace M48Lib.Utils
{
    public static class PlotViewerHelper
    {
		public static void Open()
		{
			var dialog = new OpenFileDialog();
			var filter = "";
			filter += "csv files (*.csv)|*csv";
			filter += "|";
			filter += "log files (*.log)|*log";
			dialog.Filter = filter;
			// FilterIndex is 1-based, so 1 preselects the csv entry.
			dialog.FilterIndex = 1;
			dialog.Title = "Open data file";

			if (dialog.ShowDialog() == DialogResult.OK)
			{
				var zedGraphForm = new ZedGraphViewer(dialog.FileName);
				zedGraphForm.Show();
			}
		}


	}
}
