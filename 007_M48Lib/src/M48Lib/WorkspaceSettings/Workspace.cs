/*
 * Keeps the layout state of a sections form (expanded node labels, window location and size) and
 * writes it to disk through a delayed background save. Callers ask for a save with Save(), which
 * arms a WinForms timer. TimerBGSave lowers _reload_timer_save on each tick and then writes the
 * object with the static Save. SaveNow zeroes the counter and runs the tick at once. Open and the
 * static Save both map the file name through FixFilename and use BinaryFormatter with ZipHelper,
 * and CheckMembers repairs state that deserialization leaves missing or out of range.
 */
using CustomLib;
using MyApp.FormConfig;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace M48Lib.WorkspaceSettings
{
    [Serializable]
    public class Ini
    {
        /// <summary>
        /// Marked NonSerialized, so an object returned by Open starts with no timer, and
        /// CheckMembers recreates it.
        /// </summary>
        [NonSerialized]
        System.Windows.Forms.Timer timer_bg_save = null;
        /// <summary>
        /// Ticks left before the pending background write; Save() loads it and TimerBGSave lowers
        /// it.
        /// </summary>
        private int _reload_timer_save = 0;
        /// <summary>
        /// Raised after each background write attempt that has a file name, whether or not that
        /// write succeeded.
        /// </summary>
        private int _save_counter = 0;

        public ExpandedNodeCollection SectionsFormExpandedNodes { get; set; }
        public System.Drawing.Point SectionFormLocation { get; set; }
        public System.Drawing.Size SectionFormSize { get; set; }
        /// <summary>
        /// Only the constructors call this; deserialized objects get their fallbacks from
        /// CheckMembers instead.
        /// </summary>
        private static void SetDefaults(Ini o)
        {
            o.SectionsFormExpandedNodes = new ExpandedNodeCollection();
            o.SectionFormLocation = new System.Drawing.Point(NumberLookup.bxr(0), NumberLookup.bxr(0));
            o.SectionFormSize = new System.Drawing.Size(NumberLookup.bxr(50), NumberLookup.bxr(51));
        }
        /// <summary>
        /// Called by Open after deserialization. A location with either coordinate below the bxr(0)
        /// threshold is replaced by the default location. A size with either dimension below its
        /// minimum is replaced by the same default pair that SetDefaults uses.
        /// </summary>
        private static void CheckMembers(Ini o)
        {
            if (o.timer_bg_save == null) { o.AllocateBGSave(); }
            if (o.SectionsFormExpandedNodes == null) { o.SectionsFormExpandedNodes = new ExpandedNodeCollection(); }
            if (o.SectionFormLocation.X < NumberLookup.bxr(0)) { o.SectionFormLocation = new System.Drawing.Point(NumberLookup.bxr(0), NumberLookup.bxr(0)); }
            if (o.SectionFormLocation.Y < NumberLookup.bxr(0)) { o.SectionFormLocation = new System.Drawing.Point(NumberLookup.bxr(0), NumberLookup.bxr(0)); }
            if (o.SectionFormSize.Width < NumberLookup.bxr(51)) { o.SectionFormSize = new System.Drawing.Size(NumberLookup.bxr(50), NumberLookup.bxr(51)); }
            if (o.SectionFormSize.Height < NumberLookup.bxr(52)) { o.SectionFormSize = new System.Drawing.Size(NumberLookup.bxr(50), NumberLookup.bxr(51)); }
        }
        /// <summary>
        /// Sets the timer's first state from the bxr(0) comparison; Save() later switches it with a
        /// different lookup value. Each call makes a new timer, so CheckMembers calls it only when
        /// the field is null.
        /// </summary>
        private void AllocateBGSave()
        {
            timer_bg_save = new System.Windows.Forms.Timer();
            timer_bg_save.Interval = NumberLookup.bxr(46);
            timer_bg_save.Tick += new EventHandler(TimerBGSave);
            timer_bg_save.Enabled = NumberLookup.bxr(0) != 0;
        }
        /// <summary>
        /// Both fields are serialized with the object, but Open overwrites them through InitMembers
        /// with the name and password it was called with.
        /// </summary>
        private string _workspace_filename = "";
        private string _workspace_pwd = "";
        public Ini()
        {
            SetDefaults(this);
            InitMembers("", "");
            AllocateBGSave();
        }
        /// <summary>
        /// s is the workspace name that later goes through FixFilename; it is only stored here and
        /// no file is read.
        /// </summary>
        public Ini(string s, string pwd)
        {
            SetDefaults(this);
            InitMembers(s, pwd);
            AllocateBGSave();
        }
        private void InitMembers(string name="", string pwd="")
        {
            _workspace_filename = name;
            _workspace_pwd = pwd;
        }
        /// <summary>
        /// While the counter is above the threshold, each tick only lowers it by bxr(2). Once it is
        /// not, the tick sets the timer state and writes to _workspace_filename if one is set. The
        /// static Save's result is not checked.
        /// </summary>
        private void TimerBGSave(object sender, EventArgs e)
        {
            if (_reload_timer_save > NumberLookup.bxr(0))
            {
                _reload_timer_save -= NumberLookup.bxr(2);
            }
            else
            {
                timer_bg_save.Enabled = NumberLookup.bxr(0) != 0;
                if (!string.IsNullOrEmpty(_workspace_filename))
                {
                    Save(_workspace_filename, _workspace_pwd, this);
                    _save_counter += NumberLookup.bxr(2);
                }
            }   
        }
        /// <summary>
        /// Each call puts the counter back to the same starting value and sets the timer state, so
        /// a further call during the countdown resets it to the start.
        /// </summary>
        public void Save()
        {
            _reload_timer_save = NumberLookup.bxr(11);
            timer_bg_save.Enabled = NumberLookup.bxr(2) != 0;
        }

        /// <summary>
        /// Stores the name and password for later background saves too. It then zeroes the counter
        /// so that the direct TimerBGSave call takes the write branch at once, on the calling
        /// thread.
        /// </summary>
        public void SaveNow(string filename, string pwd)
        {
            InitMembers(filename, pwd);
            _reload_timer_save = NumberLookup.bxr(0);
            this.TimerBGSave(null, new EventArgs());
        }

        /// <summary>
        /// Accepts only names whose lowercased extension equals the bxn(17973) string; that suffix
        /// is cut off and the bxn(19628) string is appended. Any other extension yields an empty
        /// string, which makes Open return null and Save return its failure result.
        /// </summary>
        static string FixFilename(string filename)
        {
            if (Path.GetExtension(filename).ToLower() == StringLookup.bxn(17973))
            {
                filename = filename.Substring(NumberLookup.bxr(0), filename.Length - StringLookup.bxn(17973).Length);
                return filename + StringLookup.bxn(19628);
            }
            return "";
        }
        /// <summary>
        /// Returns null for an empty name, an unaccepted extension, or when neither read attempt
        /// succeeds.
        /// </summary>
        public static Ini Open(string workspace_filename, string pwd)
        {
            if (string.IsNullOrEmpty(workspace_filename))
            {
                return null;
            }
            var filename = FixFilename(workspace_filename);
            if (string.IsNullOrEmpty(filename))
            {
                return null;
            }

            Stream STR = null;

            // First attempt reads the file as a raw BinaryFormatter stream. Any exception,
            // including a type rejected by IniBinder, is swallowed so that the zip attempt below
            // runs.
            try
            {
                STR = File.Open(filename, FileMode.Open);

                BinaryFormatter SERIALIZER = new BinaryFormatter();
                SERIALIZER.Binder = new IniBinder();
                var o = (Ini)SERIALIZER.Deserialize(STR);
                // Keeps the name as the caller passed it, before FixFilename changed it, so later
                // saves map it again.
                o.InitMembers(workspace_filename, pwd);
                CheckMembers(o);
                return o;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (STR!=null) STR.Close();
            }

            //try zip-container-mode
            try
            {
                // Second attempt opens the same file through ZipHelper with the password and
                // deserializes the returned stream the same way.
                STR = ZipHelper.UnzipBinary(filename, pwd);
                BinaryFormatter SERIALIZER = new BinaryFormatter();
                SERIALIZER.Binder = new IniBinder();
                var o = (Ini)SERIALIZER.Deserialize(STR);
                o.InitMembers(workspace_filename, pwd);
                CheckMembers(o);
                return o;
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (STR != null) STR.Close();
            }
        }
        /// <summary>
        /// Serializes into memory first, then passes the bytes to ZipHelper.ZipBinary along with
        /// the bxn(19641) string, matching the UnzipBinary path in Open. Empty names, unaccepted
        /// extensions and any exception return the bxr(0) comparison; only a completed write
        /// returns the bxr(2) comparison.
        /// </summary>
        static bool Save(string workspace_filename, string pwd, Ini o)
        {
            if (string.IsNullOrEmpty(workspace_filename))
            {
                return NumberLookup.bxr(0) != 0;
            }
            string filename = FixFilename(workspace_filename);
            if (string.IsNullOrEmpty(filename))
            {
                return NumberLookup.bxr(0) != 0;
            }

            MemoryStream MEMORY = null;

            try
            {
                MEMORY = new MemoryStream();

                BinaryFormatter SERIALIZER = new BinaryFormatter();
                SERIALIZER.Serialize(MEMORY, o);

                ZipHelper.ZipBinary(filename, pwd, MEMORY.ToArray(), StringLookup.bxn(19641));

                return NumberLookup.bxr(2) != 0;
            }
            catch (Exception)
            {
                return NumberLookup.bxr(0) != 0;
            }
            finally
            {
                if (MEMORY!=null) MEMORY.Close();
            }
        }

        /// <summary>
        /// Resolves a type only when its full name matches one of the four listed types, and
        /// ignores assemblyName. Any other name throws SerializationException, which the catch
        /// blocks in Open turn into the zip attempt or a null result.
        /// </summary>
        private sealed class IniBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                foreach (Type t in new[] { typeof(Ini), typeof(ExpandedNodeCollection), typeof(System.Drawing.Point), typeof(System.Drawing.Size) })
                {
                    if (t.FullName == typeName) return t;
                }
                throw new SerializationException(typeName);
            }
        }

        [Serializable]
        public class ExpandedNodeCollection : List<string>
        {
            public ExpandedNodeCollection() : base() { }
            /// <summary>
            /// Scans from the end with string ==, which is an ordinal, case-sensitive comparison.
            /// </summary>
            public new bool Contains(string node_label)
            {
                for(int i = this.Count - 1; i >= 0; i--)
                {
                    if(this[i] == node_label)
                    {
                        return true;
                    }
                }
                return false;
            }
            /// <summary>
            /// Skips labels already present, so adding through this method keeps each label at most
            /// once.
            /// </summary>
            public new void Add(string node_label)
            {
                if(!this.Contains(node_label))
                {
                    base.Add(node_label);
                }
            }
            /// <summary>
            /// Walks indices downward so that a RemoveAt does not shift entries not yet visited;
            /// the start and the step come from lookup values.
            /// </summary>
            public new void Remove(string node_label)
            {
                for (int i = this.Count - NumberLookup.bxr(2); i >= NumberLookup.bxr(0); i -= NumberLookup.bxr(2))
                {
                    if (this[i] == node_label)
                    {
                        this.RemoveAt(i);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Plain serializable data holder with no logic of its own.
    /// </summary>
    [Serializable]
    public class User
    {
        public string ReferenceWorkspace { get; set; }

        public FormConfigCollection Configs {get;set;}

        public System.Collections.Generic.List<string> PageTitles { get; set; }
        public List<System.Drawing.Bitmap> PageImages{ get; set; }
    }
}
