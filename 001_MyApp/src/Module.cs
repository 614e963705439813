using System;
using System.Windows.Forms;

// The launcher finds the release descriptor by this version (Release_del_1.0.0.0.zip beside the program).
[assembly: System.Reflection.AssemblyFileVersion("1.0.0.0")]

/// <summary>
/// Entry class: starts the launcher on its licence path (descriptor, splash, licence status, watchdog).
/// </summary>
class Module
{
    [STAThread]
    static void Main()
    {
        Application.EnableVisualStyles();
        new M48Lib.Common().StartTest();
    }


}
