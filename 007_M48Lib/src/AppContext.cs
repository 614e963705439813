using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using M48Lib.Utils;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MyApp.Tests")]

/// <summary>
/// The program's shared state: the licence source of the running product, the loaded ASAP2
/// definitions, the translator, and the message boxes every window uses. ccf is the short name of
/// Translator and Language.
/// </summary>
internal static class AppContext
{
    internal static LicenseSource Environment2;

    internal static ASAP2Lib.ASAP2 GlobalState;

    internal static Translator ccf = new Translator();

    internal static Translator Translator { get { return ccf; } set { ccf = value; } }

    internal static Translator Language { get { return ccf; } }

    /// <summary>Names of the form kinds set by the main window at start.</summary>
    internal static List<string> gn;

    internal static void ShowError(string text)
    {
        MessageBox.Show(text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    internal static void ShowWarning(string text)
    {
        MessageBox.Show(text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
    }

    internal static bool ConfirmAction(string text)
    {
        return MessageBox.Show(text, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
    }

    [DllImport("kernel32.dll")]
    private static extern bool AttachConsole(int processId);

    [DllImport("kernel32.dll")]
    private static extern bool FreeConsole();

    /// <summary>Attaches to the console of the given process (-1: the parent); false where there is none.</summary>
    internal static bool TryAttachConsole(int processId)
    {
        try { return AttachConsole(processId); }
        catch (Exception) { return false; }
    }

    internal static void DetachConsole()
    {
        try { FreeConsole(); }
        catch (Exception) { }
    }
}
