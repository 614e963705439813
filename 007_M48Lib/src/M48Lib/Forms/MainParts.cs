using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace M48Lib.Forms
{
    /// <summary>Captions of the home panel's page menu and of the A2L load messages.</summary>
    internal static class Labels
    {
        internal const string Ctxm_Cap_Rename = "Rename";
        internal const string Ctxm_Cap_CloseWindows = "Close windows";
        internal const string Ctxw_Cap_CloseWindowsButThis = "Close windows of the other pages";
        internal const string Ctxm_Cap_ExportData = "Export calibration";
        internal const string Main_LoadAsap2SuccessAndConfirm = "The A2L file was loaded and differs from the previous one.";
        internal const string Main_LoadAsap2Error = "The A2L file could not be loaded.";
    }

    internal static class Encodings
    {
        internal const int CP1251 = 1251;
    }

    /// <summary>Window that shows a page preview.</summary>
    internal class PreviewForm : Form
    {
    }

    /// <summary>The A2L text to parse and the main window it is parsed for.</summary>
    internal class TextLoadState
    {
        internal string Text;
        internal Main Owner;

        /// <summary>Shows the parse step in the owner's caption.</summary>
        internal void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is string) Owner.Text = (string)e.UserState;
        }
    }

    /// <summary>Parses the A2L text of the owner's workspace on a background worker.</summary>
    internal class LoadWorker : ASAP2Lib.IProgressReporter
    {
        internal TextLoadState State;
        internal BackgroundWorker Worker;

        internal void DoWork(object sender, DoWorkEventArgs e)
        {
            MyApp.Workspace ws = State.Owner.workspace;
            e.Result = new ASAP2Lib.ASAP2(State.Text, ws.MainModuleName, ws.LeastSignificantByteFirst, this);
        }

        public void ReportProgress(string step, int total, int stepNo, string text)
        {
            Worker.ReportProgress(total > 0 ? Math.Min(100, 100 * stepNo / total) : 0, step + " " + text);
        }
    }

    /// <summary>Completion of an A2L parse: its result becomes the program's definitions, or none on failure.</summary>
    internal class LoadCallbacks
    {
        internal static readonly LoadCallbacks Instance = new LoadCallbacks();

        internal void OnLoadCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            AppContext.GlobalState = e.Error == null ? e.Result as ASAP2Lib.ASAP2 : null;
        }
    }
}
