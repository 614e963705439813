namespace M48Lib.Communication.Workers
{
    /// <summary>What every ECU worker is: BaseWorker and the workers built on it.</summary>
    public interface IWorker
    {
        string WorkerType();
        string WorkerText();
        bool UploadSupported();
        bool RomDownloadSupported();
        bool RamDownloadSupported();
    }

    /// <summary>Timing of the worker main loop.</summary>
    public static class CommonData
    {
        public const int TRIGGERS_TICK_INTERVAL_MS = 100;
        public const int STEPS_MODULO_FOR_PROGRESS_BAR = 10;
    }
}
