/*
 * Extends a list of WorkerItem with lookup by type key, creation of a worker by key, and filtering
 * down to the keys a user may use.
 */
using M48Lib.Communication.Workers;
using MyApp;
using MyApp.BaseForm;
using System;
using System.Collections.Generic;

namespace M48Lib.Communication.Workers
{
    public class WorkerItemCollection : List<WorkerItem>
    {
        /// <summary>
        /// A linear scan with ordinal string equality returns the first match, so with duplicate
        /// keys the later items are never found; it returns null when nothing matches.
        /// </summary>
        public WorkerItem Find(string worker_type)
        {
            foreach (WorkerItem i in this)
            {
                if (i.Type == worker_type)
                {
                    return i;
                }
            }

            return null;
        }

        public bool Contains(string worker_type)
        {
            foreach (WorkerItem i in this)
            {
                if (i.Type == worker_type)
                {
                    return true;
                }
            }

            return false;
        }

        public BaseWorker CreateInstance(string worker_type, Workspace workspace, BaseFormCollection base_forms)
        {
            WorkerItem item = Find(worker_type);
            // An unknown key yields null instead of an exception, so callers must check the
            // result.
            return item?.CreateInstance(workspace, base_forms);
        }

        public BaseWorker CreateInstance(string worker_type, Workspace workspace)
        {
            WorkerItem item = Find(worker_type);
            return item?.CreateInstance(workspace);
        }

        /// <summary>
        /// The result keeps this collection's order, not the order of user_workers, and a key
        /// listed twice in user_workers still adds each matching item only once.
        /// </summary>
        public WorkerItemCollection GetAvailables(List<string> user_workers)
        {
            WorkerItemCollection wc = new WorkerItemCollection();

            foreach (WorkerItem i in this)
            {
                if (!user_workers.Contains(i.Type))
                {
                    continue;
                }

                wc.Add(i);

            }
            return wc;
        }
    }
}
