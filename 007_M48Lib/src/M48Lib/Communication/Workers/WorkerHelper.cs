/*
 * Builds a registry of worker classes by reflecting over every assembly loaded in the current
 * application domain and instantiating each concrete BaseWorker subclass once. Each probe instance
 * supplies its type key, display text and upload/ROM/RAM download capabilities and is then
 * disposed. The results land in a WorkerItemCollection kept in a static field, which later code
 * uses to find workers by key and create live instances through WorkerItem.
 */
using System;
using System.Drawing.Design;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using M48Lib.Communication.Workers;
using MyApp;
using MyApp.BaseForm;

namespace M48Lib.Communication.Workers
{
    public static class WorkerHelper
    {
        /// <summary>
        /// Returns all types when the assembly loads fully; otherwise it falls back to the partial
        /// array carried by the exception.
        /// </summary>
        private static Type[] GetLoadableTypes(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException ex)
            {
                // The exception's array holds null in the slot of each type that failed to load,
                // so those slots are dropped.
                return ex.Types.Where(t => t != null).ToArray();
            }
        }

        public static WorkerItemCollection Load()
        {
            WorkerItemCollection Workers = new WorkerItemCollection();
            var AssemblyInstance = AppDomain.CurrentDomain.GetAssemblies();
            for(int i = 0; i < AssemblyInstance.Length; i++)
            {
                // GetTypes throws ReflectionTypeLoadException for assemblies with unloadable
                // types; only the types that did load are scanned for those assemblies.
                var _listOfClasses = GetLoadableTypes(AssemblyInstance[i]).Where(
                    p => p.IsSubclassOf(typeof(BaseWorker)) && p.IsClass && !p.IsAbstract).ToList();
                foreach (var _class in _listOfClasses)
                {

                    try
                    {
                        // This needs a public parameterless constructor; a class without one
                        // throws here and is reported by the catch instead of being added.
                        var instance = (BaseWorker)Activator.CreateInstance(_class);
                        WorkerItem worker = new WorkerItem();
                        worker.Type = instance.WorkerType();
                        worker.Text = instance.WorkerText();
                        worker.AssemblyType = _class;
                        worker.UploadSupported = instance.UploadSupported();
                        worker.RomDownloadSupported = instance.RomDownloadSupported();
                        worker.RamDownloadSupported = instance.RamDownloadSupported();

                        Workers.Add(worker);

                        instance.Dispose();
                    }
                    catch (Exception ex)
                    {
                        // A failing worker class only shows its message, and scanning goes on with
                        // the next class.
                        MessageBox.Show(ex.Message);
                    }

                }
            }
            return Workers;
        }

        /// <summary>
        /// This runs once, when the class is first touched, so only assemblies already loaded at
        /// that moment are scanned.
        /// </summary>
        public static WorkerItemCollection WorkerItems = Load();

        public const string DEFAULT_WORKER = "Smart worker";
        public const string PUBNUB_WORKER = "Smart worker";
        public const string PUBNUB_WORKER_2 = "CCP via LIN-BUS (PEAK PCAN-LAN)";
    }
}
