/*
 * Describes one discovered worker class: its type key, display text, the Type used to build it and
 * three capability flags. It also offers two ways to construct a live worker from that Type.
 */
using M48Lib.Communication.Workers;
using MyApp;
using MyApp.BaseForm;
using System;

namespace M48Lib.Communication.Workers
{
    public class WorkerItem
    {
        private string type;
        private string text;
        private Type assembly_type;
        private bool upload_supported;
        private bool rom_download_supported;
        private bool ram_download_supported;

        public string Type
        {
            get { return type; }
            set { type = value; }
        }

        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        public Type AssemblyType
        {
            get { return assembly_type; }
            set { assembly_type = value; }
        }

        public bool UploadSupported
        {
            get { return upload_supported; }
            set { upload_supported = value; }
        }

        public bool RomDownloadSupported
        {
            get { return rom_download_supported; }
            set { rom_download_supported = value; }
        }

        public bool RamDownloadSupported
        {
            get { return ram_download_supported; }
            set { ram_download_supported = value; }
        }

        /// <summary>
        /// Activator picks the public constructor taking a Workspace and a BaseFormCollection; if
        /// the worker class has none, this throws rather than returning null.
        /// </summary>
        public BaseWorker CreateInstance(Workspace workspace, BaseFormCollection base_forms)
        {
            return (BaseWorker)Activator.CreateInstance(AssemblyType, new object[] { workspace, base_forms });
        }

        /// <summary>
        /// This works like the overload above but needs a constructor taking only a Workspace, so
        /// which overload succeeds depends on the constructors the worker class declares.
        /// </summary>
        public BaseWorker CreateInstance(Workspace workspace)
        {
            return (BaseWorker)Activator.CreateInstance(AssemblyType, new object[] { workspace });
        }
    }
}
