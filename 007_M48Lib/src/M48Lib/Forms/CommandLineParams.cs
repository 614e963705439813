using System;

namespace M48Lib.Forms
{
    public enum AutoConnect { Off, On }

    public enum CalibButtons { Show, Hide }

    /// <summary>
    /// The program's command line: -workspace FILE, -map NAME, -service NONE|PROGRAM|MEM_COMPARE|CONNECT,
    /// -input FILE, -minimized. Other arguments are left to the host.
    /// </summary>
    public class CommandLineParams
    {
        public enum ErrorType { OK, MissingValue, UnknownService }

        public enum ServiceType { NONE, PROGRAM, MEM_COMPARE, CONNECT }

        public ErrorType Error { get; private set; }
        public string WorkspaceFile { get; private set; } = "";
        public string MemoryMap { get; private set; } = "";
        public ServiceType Service { get; private set; }
        public string InputFile { get; private set; } = "";
        public bool StartMinimized { get; private set; }

        public CommandLineParams() { }

        public CommandLineParams(string[] args)
        {
            for (int i = 0; i < args.Length; i++)
            {
                string name = args[i].ToLowerInvariant();
                if (name == "-minimized") { StartMinimized = true; continue; }
                if (name != "-workspace" && name != "-map" && name != "-service" && name != "-input") continue;
                if (i + 1 >= args.Length) { Error = ErrorType.MissingValue; return; }
                string value = args[++i];
                if (name == "-workspace") WorkspaceFile = value;
                else if (name == "-map") MemoryMap = value;
                else if (name == "-input") InputFile = value;
                else
                {
                    ServiceType service;
                    if (!Enum.TryParse(value, true, out service)) { Error = ErrorType.UnknownService; return; }
                    Service = service;
                }
            }
        }
    }
}
