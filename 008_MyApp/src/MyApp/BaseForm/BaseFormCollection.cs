using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using ASAP2Lib;
using static ASAP2Lib.ASAP2_SectionsForm;
using M48Lib.Communication.Data;
using MyApp.Actions;
using MyApp.Calibration2;
using MyApp.Comp;
using MyApp.FormConfig;
using MyApp.Forms;
using MyApp.Interfaces;
using MyApp.MeasurementValue;
using MyApp.Utils;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.BaseForm
{
    /// <summary>
    /// The forms of a workspace and their page host: creates, restores, collects and removes the
    /// forms, shows those of the selected page, carries their write queues and read lists to the
    /// worker and hands their events on.
    /// </summary>
    public class BaseFormCollection : List<BaseForm>
    {
        private readonly int _num_pages;
        private ITranslator _translator;
        private ASAP2 _current_asap2;
        private Control.ControlCollection _container;
        private object _copied_properties;
        private readonly AdjustableToWriteCollection _adjustables_to_be_pulled = new AdjustableToWriteCollection();
        private readonly MapVectorToWriteCollection _map_vectors_to_be_pulled = new MapVectorToWriteCollection();
        private readonly MeasurementToWriteCollection _measurements_to_be_pulled = new MeasurementToWriteCollection();

        public string FormsFolder { get; private set; }
        public string TempPath { get; private set; }
        public string SelectedPageKey { get; set; } = "";
        public bool ApplyCommonPropertiesToAll { get; set; }
        public bool DisableContextMenu { get; set; }
        public bool ReleaseVersion { get; set; }
        /// <summary>ASAP2 label to the forms that show it.</summary>
        public Dictionary<string, List<BaseForm>> ItemDict { get; } = new Dictionary<string, List<BaseForm>>();

        public event EventHandler<EventArgs> RestoreCompleted;
        public event EventHandler<FormCreatedEventArgs> BaseFormCreated;
        public event EventHandler<PageKeyChangedEventArgs> BaseFormPageKeyChanged;
        public event EventHandler<NodeAddedEventArgs> BaseFormNodeAdded;
        public event EventHandler<NodeRemovedEventArgs> BaseFormNodeRemoved;
        public event EventHandler<EventArgs> BaseFormAspectModified;
        public event EventHandler<FormCopiedEventArgs> BaseFormCopied;
        public event EventHandler<FormDeletedEventArgs> BaseFormDeleted;
        public event EventHandler<AdjustableToWriteCollection.ItemAddedEventArgs> BaseFormAdjustablesToWriteItemAdded;
        public event EventHandler<MapVectorToWriteCollection.ItemAddedEventArgs> BaseFormMapVectorsToWriteItemAdded;
        public event EventHandler<MeasurementToWriteCollection.ItemAddedEventArgs> BaseFormMeasurementsToWriteItemAdded;
        public event EventHandler<AdjustableRead> BaseFormAdjustableUpdated;
        public event EventHandler<MeasurementRead> BaseFormMeasurementUpdated;
        public event EventHandler<BaseForm.LoadCalibrationRequestedEventArgs> BaseFormLoadCalibrationRequested;

        public BaseFormCollection(string forms_folder, string temp_path, ITranslator translator)
            : this(PageUtilities.MAX_PAGE_END, temp_path, translator)
        {
            FormsFolder = forms_folder;
        }

        public BaseFormCollection(int num_pages, string temp_path, ITranslator translator)
        {
            _num_pages = num_pages;
            TempPath = temp_path;
            _translator = translator;
        }

        public ITranslator Translator
        {
            get => _translator;
            set
            {
                _translator = value;
                foreach (var f in this) f.SetTranslator(value);
            }
        }

        public void SetCurrentAsap2(ASAP2 asap2)
        {
            _current_asap2 = asap2;
            foreach (var f in this) f.SetCurrentAsap2(asap2);
        }

        private IEnumerable<BaseForm> OnPage(string page_key) => this.Where(f => f.Config.PageKeyIsIn(page_key)).ToList();

        #region create, restore, copy, remove
        private int NewId() => this.Count == 0 ? 1 : this.Max(f => f.Config.Id) + 1;

        private BaseForm AddForm(IFormConfig config, int container_width)
        {
            config.ContainerWidth = container_width;
            BaseForm f = CompHelper.CompItems.CreateBaseFormInstance(_current_asap2, _num_pages, config);
            f.TempFolder = TempPath;
            f.RestoreInProgress = true;
            f.Loading = true;
            // A new config has no size yet: the form's default size is taken into it.
            if (((FormConfigBase)f.Config).Size.IsEmpty) f.Config.SetConfigSize(f.GetDefaultSize());
            f.Location = f.Config.GetFormLocation();
            f.Size = f.Config.GetFormSize();
            if (_translator != null) f.SetTranslator(_translator);
            if (ReleaseVersion) f.CreateReleaseVersion();
            if (DisableContextMenu) f.DisableContextMenu();
            Attach(f);
            Add(f);
            f.ScaleContent(container_width);
            if (_container != null && f.Config.PageKeyIsIn(SelectedPageKey))
            {
                _container.Add(f);
                f.SetLocation(f.Config.GetFormLocation());
            }
            // Placing the form is not an edit of its config.
            f.Loading = false;
            f.RestoreInProgress = false;
            RebuildItemDict();
            BaseFormCreated?.Invoke(this, new FormCreatedEventArgs(f));
            return f;
        }

        public BaseForm CreateBaseForm(CompItem comp_item, int container_width)
        {
            return CreateBaseForm(comp_item, container_width, new Point(0, 0));
        }

        public BaseForm CreateBaseForm(CompItem comp_item, int container_width, Point location)
        {
            IFormConfig config = comp_item.CreateFormConfigInstance(NewId(), SelectedPageKey, container_width);
            config.SetConfigLocation(location);
            var f = AddForm(config, container_width);
            f.ModifyAspect();
            return f;
        }

        /// <summary>Dropped ASAP2 nodes: measurements go to a data list, values to a parameter list, other characteristics to a map grid.</summary>
        public BaseForm CreateBaseForm(TreeNode[] nodes, Point location, int container_width)
        {
            if (nodes == null || nodes.Length == 0) return null;
            var type = CompHelper.StandardType.Data;
            if (!nodes[0].IsMeasurement)
            {
                var ch = _current_asap2?.Get_AdjustableObject(nodes[0].Label);
                type = ch == null || ch.Is_Type_VALUE || ch.Is_Type_ASCII ? CompHelper.StandardType.Parameter : CompHelper.StandardType.MapNumeric;
            }
            // The form is built bound to the first node, as a restored one; the others are added to it.
            IFormConfig config = CompHelper.CompItems.CreateFormConfigInstance(type, NewId(), SelectedPageKey, container_width);
            config.SetConfigLocation(location);
            config.Items.Add(nodes[0]);
            var f = AddForm(config, container_width);
            foreach (var node in nodes.Skip(1)) f.AddNode(node);
            f.ModifyAspect();
            return f;
        }

        public void RestoreConfigs(FormConfigCollection configs, Action<int, int, string> progress, int container_width)
        {
            RemoveAll();
            for (int i = 0; i < configs.Count; i++)
            {
                progress?.Invoke(configs.Count, i + 1, configs[i].ProgressText());
                AddForm(configs[i], container_width);
            }
            RestoreCompleted?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Pasted forms get new ids and land on the selected page, the first one at location.</summary>
        public void AddCopied(FormConfigCollection configs, Point location, int container_width)
        {
            if (configs == null || configs.Count == 0) return;
            Point first = configs[0].GetFormLocation();
            foreach (FormConfigBase c in configs)
            {
                c.ContainerWidth = container_width;
                Point p = c.GetFormLocation();
                c.SetConfigLocation(new Point(location.X + p.X - first.X, location.Y + p.Y - first.Y));
                c.Id = NewId();
                c.PageKeySet(SelectedPageKey);
                AddForm(c, container_width).ModifyAspect();
            }
        }

        /// <summary>Pinned forms keep their pages and places; others go to the selected page.</summary>
        public void AddCopied(FormConfigCollection configs, int container_width, bool pinned)
        {
            if (configs == null) return;
            foreach (FormConfigBase c in configs)
            {
                c.Id = NewId();
                if (!pinned) c.PageKeySet(SelectedPageKey);
                AddForm(c, container_width).ModifyAspect();
            }
        }

        public void RemoveForm(BaseForm f)
        {
            Detach(f);
            _container?.Remove(f);
            Remove(f);
            f.Dispose();
            RebuildItemDict();
        }

        public void RemoveAll()
        {
            foreach (var f in this.ToList()) RemoveForm(f);
        }

        /// <summary>Forms of the page lose it; those on no other page are removed.</summary>
        public void RemoveForms(string page_key)
        {
            foreach (var f in OnPage(page_key))
            {
                ((FormConfigBase)f.Config).PageKeyRemove(page_key);
                if (((FormConfigBase)f.Config).PageKeyIsEmpty()) RemoveForm(f);
                else if (page_key == SelectedPageKey) _container?.Remove(f);
            }
        }

        /// <summary>Removes every form that is not on the page.</summary>
        public void RemoveFormsButThis(string page_key)
        {
            foreach (var f in this.Where(f => !f.Config.PageKeyIsIn(page_key)).ToList()) RemoveForm(f);
        }

        public bool IsEmpty(string page_key) => !OnPage(page_key).Any();
        #endregion

        #region form events
        private void Attach(BaseForm f)
        {
            f.FormMoved += Form_Moved;
            f.FormResized += Form_Resized;
            f.FormDeleted += Form_Deleted;
            f.FormCopied += Form_Copied;
            f.PageKeyChanged += Form_PageKeyChanged;
            f.PageKeySet += Form_PageKeySet;
            f.NodeAdded += Form_NodeAdded;
            f.NodeRemoved += Form_NodeRemoved;
            f.AspectModified += Form_AspectModified;
            f.CommonPropertiesChanged += Form_CommonPropertiesChanged;
            f.MenuApplyCommonPropertiesToAllClick += Form_ApplyCommonPropertiesToAllClick;
            f.ObjectPropertiesCopied += Form_ObjectPropertiesCopied;
            f.ObjectPropertiesCopiedRequested += Form_ObjectPropertiesCopiedRequested;
            f.LoadCalibrationRequested += Form_LoadCalibrationRequested;
            f.HelpItemRequested += Form_HelpItemRequested;
            f.AdjustablesToWriteItemAdded += Form_AdjustablesToWriteItemAdded;
            f.MapVectorsToWriteItemAdded += Form_MapVectorsToWriteItemAdded;
            f.MeasurementsToWriteItemAdded += Form_MeasurementsToWriteItemAdded;
        }

        private void Detach(BaseForm f)
        {
            f.FormMoved -= Form_Moved;
            f.FormResized -= Form_Resized;
            f.FormDeleted -= Form_Deleted;
            f.FormCopied -= Form_Copied;
            f.PageKeyChanged -= Form_PageKeyChanged;
            f.PageKeySet -= Form_PageKeySet;
            f.NodeAdded -= Form_NodeAdded;
            f.NodeRemoved -= Form_NodeRemoved;
            f.AspectModified -= Form_AspectModified;
            f.CommonPropertiesChanged -= Form_CommonPropertiesChanged;
            f.MenuApplyCommonPropertiesToAllClick -= Form_ApplyCommonPropertiesToAllClick;
            f.ObjectPropertiesCopied -= Form_ObjectPropertiesCopied;
            f.ObjectPropertiesCopiedRequested -= Form_ObjectPropertiesCopiedRequested;
            f.LoadCalibrationRequested -= Form_LoadCalibrationRequested;
            f.HelpItemRequested -= Form_HelpItemRequested;
            f.AdjustablesToWriteItemAdded -= Form_AdjustablesToWriteItemAdded;
            f.MapVectorsToWriteItemAdded -= Form_MapVectorsToWriteItemAdded;
            f.MeasurementsToWriteItemAdded -= Form_MeasurementsToWriteItemAdded;
        }

        private void Form_Moved(object sender, FormMovedEventArgs e) => e.CurrentBaseForm.Location = e.NewLocation;
        private void Form_Resized(object sender, FormResizedEventArgs e) => e.CurrentBaseForm.Size = e.NewSize;

        private void Form_Deleted(object sender, FormDeletedEventArgs e)
        {
            RemoveForm(e.CurrentBaseForm);
            BaseFormDeleted?.Invoke(this, e);
        }

        private void Form_Copied(object sender, FormCopiedEventArgs e)
        {
            BaseForm src = e.BaseFormToCopy;
            src.CollectConfig();
            var config = (FormConfigBase)src.Config.Clone();
            config.Id = NewId();
            config.PageKeySet(e.DestPageKey);
            AddForm(config, src.Config.ContainerWidth);
            BaseFormCopied?.Invoke(this, e);
        }

        private void Form_PageKeyChanged(object sender, PageKeyChangedEventArgs e)
        {
            var config = (FormConfigBase)e.CurrentBaseForm.Config;
            if (e.AddKey) config.PageKeyAdd(e.SelectedPageKey);
            else config.PageKeyRemove(e.SelectedPageKey);
            UpdateVisibility(e.CurrentBaseForm);
            BaseFormPageKeyChanged?.Invoke(this, e);
        }

        private void Form_PageKeySet(object sender, PageKeySetEventArgs e)
        {
            ((FormConfigBase)e.CurrentBaseForm.Config).PageKeySet(e.SelectedPageKey);
            UpdateVisibility(e.CurrentBaseForm);
            BaseFormPageKeyChanged?.Invoke(this, new PageKeyChangedEventArgs(e.CurrentBaseForm, e.SelectedPageKey, true));
        }

        private void UpdateVisibility(BaseForm f)
        {
            if (_container == null) return;
            if (f.Config.PageKeyIsIn(SelectedPageKey)) { if (!_container.Contains(f)) _container.Add(f); }
            else _container.Remove(f);
        }

        private void Form_NodeAdded(object sender, NodeAddedEventArgs e)
        {
            RebuildItemDict();
            BaseFormNodeAdded?.Invoke(sender, e);
        }

        private void Form_NodeRemoved(object sender, NodeRemovedEventArgs e)
        {
            RebuildItemDict();
            BaseFormNodeRemoved?.Invoke(sender, e);
        }

        private void Form_AspectModified(object sender, EventArgs e) => BaseFormAspectModified?.Invoke(sender, e);

        private void Form_CommonPropertiesChanged(object sender, BaseForm.CommonPropertiesChangedEventArgs e)
        {
            if (!ApplyCommonPropertiesToAll) return;
            foreach (var f in this) if (f != sender) f.SetCommonProperties((FormConfigCommonProperties)e.Obj, true);
        }

        private void Form_ApplyCommonPropertiesToAllClick(object sender, EventArgs e)
        {
            var props = new FormConfigCommonProperties();
            Reflection.CopyProperties(((BaseForm)sender).Config, props, null);
            foreach (var f in this) if (f != sender) { f.SetCommonProperties(props, true); f.ModifyAspect(); }
        }

        private void Form_ObjectPropertiesCopied(object sender, BaseForm.ObjectPropertiesCopiedEventArgs e) => _copied_properties = e.Obj;

        private void Form_ObjectPropertiesCopiedRequested(object sender, BaseForm.ObjectPropertiesCopiedRequestedEventArgs e)
        {
            if (_copied_properties != null) e.RequestingBaseForm.EvalObjectPropertiesCopiedRequest(_copied_properties);
        }

        private void Form_LoadCalibrationRequested(object sender, BaseForm.LoadCalibrationRequestedEventArgs e) => BaseFormLoadCalibrationRequested?.Invoke(sender, e);

        private void Form_HelpItemRequested(object sender, HelpItemRequestedEventArgs e)
        {
            string text = _translator != null ? _translator.GetCOM(e.HelpItemId) : "";
            if (string.IsNullOrEmpty(text)) return;
            using (var h = new SimpleHelpForm(e.HelpItemId, text) { Location = Cursor.Position })
                h.ShowDialog();
        }

        private void Form_AdjustablesToWriteItemAdded(object sender, AdjustableToWriteCollection.ItemAddedEventArgs e) => BaseFormAdjustablesToWriteItemAdded?.Invoke(sender, e);
        private void Form_MapVectorsToWriteItemAdded(object sender, MapVectorToWriteCollection.ItemAddedEventArgs e) => BaseFormMapVectorsToWriteItemAdded?.Invoke(sender, e);
        private void Form_MeasurementsToWriteItemAdded(object sender, MeasurementToWriteCollection.ItemAddedEventArgs e) => BaseFormMeasurementsToWriteItemAdded?.Invoke(sender, e);

        private void RebuildItemDict()
        {
            ItemDict.Clear();
            foreach (var f in this)
                foreach (var node in f.Config.Items)
                {
                    if (!ItemDict.TryGetValue(node.Label, out var forms)) ItemDict[node.Label] = forms = new List<BaseForm>();
                    if (!forms.Contains(f)) forms.Add(f);
                }
        }
        #endregion

        #region pages and windows
        /// <summary>Shows the forms of the page in the host's controls and takes the others out.</summary>
        public void ChangeVisiblePage(string page_key, Control.ControlCollection controls)
        {
            SelectedPageKey = page_key;
            _container = controls;
            foreach (var f in this)
            {
                if (f.Config.PageKeyIsIn(page_key))
                {
                    f.Loading = true;
                    if (!controls.Contains(f)) controls.Add(f);
                    f.SetLocation(f.Config.GetFormLocation());
                    f.Loading = false;
                }
                else controls.Remove(f);
            }
        }

        public void SetScrollInProgressFlag(string page_key)
        {
            foreach (var f in OnPage(page_key)) f.SetScrollInProgress();
        }

        public void PaintBaseForms(string page_key)
        {
            foreach (var f in OnPage(page_key)) f.Refresh();
        }

        public void MarkForm(int id, bool marked)
        {
            foreach (var f in this) if (f.Config.Id == id) f.FormMarked = marked;
        }

        public class Window
        {
            public string FormText { get; set; }
            public int Id { get; set; }
            public bool Marked { get; set; }
        }

        public class WindowCollection : List<Window>
        {
            public Window FindByFormText(string text) => this.FirstOrDefault(w => w.FormText == text);
        }

        public WindowCollection GetWindows(string page_key)
        {
            var wc = new WindowCollection();
            foreach (var f in OnPage(page_key)) wc.Add(new Window { FormText = f.GetFormTitle(), Id = f.Config.Id, Marked = f.FormMarked });
            return wc;
        }

        public WindowCollection GetCurrentWindows() => GetWindows(SelectedPageKey);
        #endregion

        #region configs, labels, nodes
        /// <summary>Each form copies its state into its config first; an empty key collects all forms.</summary>
        public FormConfigCollection CollectConfigs(string page_key)
        {
            var configs = new FormConfigCollection();
            foreach (var f in this)
            {
                if (page_key != "" && !f.Config.PageKeyIsIn(page_key)) continue;
                f.CollectConfig();
                configs.Add(f.Config);
            }
            return configs;
        }

        public string CollectLabels(string page_key)
        {
            var sb = new StringBuilder();
            foreach (var f in OnPage(page_key))
                foreach (var node in f.Config.Items) sb.AppendLine(node.Label);
            return sb.ToString();
        }

        /// <summary>A JSON list of dependency items (actions file) for the items of the page.</summary>
        public string GenDepItems(string page_key)
        {
            var items = new DepItemCollection();
            foreach (var f in OnPage(page_key))
                foreach (var node in f.Config.Items)
                    if (!items.Any(i => i.Name == node.Label)) items.Add(new DepItem { Name = node.Label, Visible = true, Enabled = true });
            return Newtonsoft.Json.JsonConvert.SerializeObject(items, Newtonsoft.Json.Formatting.Indented);
        }

        public void RefreshNodes(Func<TreeNode, TreeNode> node_getter)
        {
            foreach (var f in this) f.Config.RefreshNodes(node_getter);
            RebuildItemDict();
        }

        public void RebuildList()
        {
            foreach (var f in this) f.RebuildList();
        }

        public void RefreshData()
        {
            foreach (var f in this) f.RefreshData();
        }

        public void UpdateConnectedStatus(bool ecu_connected)
        {
            foreach (var f in this) f.UpdateConnectedStatus(ecu_connected);
        }
        #endregion

        #region reads
        public MeasurementToReadCollection CollectMeasurementsToRead(string page_key = null)
        {
            var c = new MeasurementToReadCollection();
            foreach (var f in this) c.AddRange(f.CollectMeasurementsToRead(page_key ?? SelectedPageKey));
            return c;
        }

        public MapVectorToReadCollection CollectMeasurementMapVectorsToRead(string page_key = null)
        {
            var c = new MapVectorToReadCollection();
            foreach (var f in this) c.AddRange(f.CollectMeasurementMapVectorsToRead(page_key ?? SelectedPageKey));
            return c;
        }

        public AdjustableToReadCollection CollectAdjustablesToRead()
        {
            var c = new AdjustableToReadCollection();
            foreach (var f in this) c.AddRange(f.CollectAdjustablesToRead());
            return c;
        }

        public MapVectorToReadCollection CollectAdjustableMapVectorsToRead()
        {
            var c = new MapVectorToReadCollection();
            foreach (var f in this) c.AddRange(f.CollectAdjustableMapVectorsToRead());
            return c;
        }

        /// <summary>The reads the forms asked for since the last pull.</summary>
        public AdjustableToReadCollection PullAdjustablesToRead()
        {
            var c = new AdjustableToReadCollection();
            foreach (var f in this) { c.AddRange(f.AdjustablesToRead); f.AdjustablesToRead.Clear(); }
            return c;
        }

        public MapVectorToReadCollection PullMapVectorsToRead()
        {
            var c = new MapVectorToReadCollection();
            foreach (var f in this) { c.AddRange(f.MapVectorsToRead); f.MapVectorsToRead.Clear(); }
            return c;
        }

        public void UpdateMeasurementReadValue(MeasurementRead item)
        {
            foreach (var f in this) f.UpdateMeasurementReadValue(item);
            BaseFormMeasurementUpdated?.Invoke(this, item);
        }

        public void UpdateAdjustableReadValue(AdjustableRead item, bool add_to_write_list)
        {
            foreach (var f in this) f.UpdateAdjustableReadValue(item, add_to_write_list);
            BaseFormAdjustableUpdated?.Invoke(this, item);
        }

        public void UpdateMapVectorReadValue(MapVectorRead item, bool add_to_write_list, ref string[] phys_values)
        {
            foreach (var f in this) f.UpdateMapVectorReadValue(item, add_to_write_list, ref phys_values);
        }
        #endregion

        #region writes
        public int CountAdjustablesToWrite() => _adjustables_to_be_pulled.Count + this.Sum(f => f.AdjustablesToWrite.Count);
        public int CountMapVectorsToWrite() => _map_vectors_to_be_pulled.Count + this.Sum(f => f.MapVectorsToWrite.Count);

        public void ClearAdjustablesToWrite()
        {
            _adjustables_to_be_pulled.Clear();
            foreach (var f in this) f.AdjustablesToWrite.Clear();
        }

        public void ClearMapVectorsToWrite()
        {
            _map_vectors_to_be_pulled.Clear();
            foreach (var f in this) f.MapVectorsToWrite.Clear();
        }

        /// <summary>Takes the queued writes of all forms (and those handed in remotely), emptying the queues.</summary>
        public AdjustableToWriteCollection PullAdjustablesToWrite()
        {
            var c = new AdjustableToWriteCollection();
            c.AddRange(_adjustables_to_be_pulled);
            _adjustables_to_be_pulled.Clear();
            foreach (var f in this) { c.AddRange(f.AdjustablesToWrite); f.AdjustablesToWrite.Clear(); }
            return c;
        }

        public MapVectorToWriteCollection PullMapVectorsToWrite()
        {
            var c = new MapVectorToWriteCollection();
            c.AddRange(_map_vectors_to_be_pulled);
            _map_vectors_to_be_pulled.Clear();
            foreach (var f in this) { c.AddRange(f.MapVectorsToWrite); f.MapVectorsToWrite.Clear(); }
            return c;
        }

        public MeasurementToWriteCollection PullMeasurementsToWrite()
        {
            var c = new MeasurementToWriteCollection();
            c.AddRange(_measurements_to_be_pulled);
            _measurements_to_be_pulled.Clear();
            foreach (var f in this) { c.AddRange(f.MeasurementsToWrite); f.MeasurementsToWrite.Clear(); }
            return c;
        }

        public ItemsToWrite PullItemsToWrite() => new ItemsToWrite(PullAdjustablesToWrite(), PullMapVectorsToWrite(), PullMeasurementsToWrite());

        public void SetAdjustablesToBePulledForWrite(AdjustableToWriteCollection c) { if (c != null) _adjustables_to_be_pulled.AddRange(c); }
        public void SetMapVectorsToBePulledForWrite(MapVectorToWriteCollection c) { if (c != null) _map_vectors_to_be_pulled.AddRange(c); }
        public void SetMeasurementsToBePulledForWrite(MeasurementToWriteCollection c) { if (c != null) _measurements_to_be_pulled.AddRange(c); }

        public AdjustableToWriteCollection ConvertValuesToAdjustablesToWrite()
        {
            var c = new AdjustableToWriteCollection();
            foreach (var f in this) c.AddRange(f.ConvertValuesToAdjustablesToWrite());
            return c;
        }

        public MapVectorToWriteCollection ConvertValuesToMapVectorsToWrite()
        {
            var c = new MapVectorToWriteCollection();
            foreach (var f in this) c.AddRange(f.ConvertValuesToMapVectorsToWrite());
            return c;
        }

        /// <summary>The ECU confirmed these writes: the forms drop their "modified" marks.</summary>
        public void ClearModSuffix(ItemsToWrite items)
        {
            foreach (var f in this)
            {
                if (items.AdjustablesToWrite != null) foreach (var a in items.AdjustablesToWrite) f.ClearModSuffix(a);
                if (items.MapVectorsToWrite != null) foreach (var m in items.MapVectorsToWrite) f.ClearModSuffix(m);
            }
        }
        #endregion

        #region calibration and snapshots
        public CalibrationItemCollection CollectCalibration2Items(string page_key)
        {
            var c = new CalibrationItemCollection();
            foreach (var f in this)
                if (string.IsNullOrEmpty(page_key) || f.Config.PageKeyIsIn(page_key)) c.AddRange(f.CollectCalibration2Items());
            return c;
        }

        public void RestoreCalibration2Items(CalibrationItemCollection items, bool add_mod_suffix)
        {
            foreach (var f in this) f.RestoreCalibration2Items(items, add_mod_suffix);
        }

        public MeasurementValueItemCollection CollectMeasurementValueItems(string page_key = null)
        {
            var c = new MeasurementValueItemCollection();
            foreach (var f in this) c.AddRange(f.CollectMeasurementValueItems(page_key ?? SelectedPageKey));
            return c;
        }

        public void RestoreMeasurementValueItems(MeasurementValueItemCollection items)
        {
            foreach (var f in this) f.RestoreMeasurementValueItems(items);
        }
        #endregion

        /// <summary>Draws the forms of a page, scaled from the container size to the preview size.</summary>
        public static class PreviewBuilder
        {
            public static Bitmap Build(BaseFormCollection base_forms, Size preview_size, string page_key, Size container_size)
            {
                var preview = new Bitmap(Math.Max(1, preview_size.Width), Math.Max(1, preview_size.Height));
                using (var page = new Bitmap(Math.Max(1, container_size.Width), Math.Max(1, container_size.Height)))
                {
                    foreach (var f in base_forms.OnPage(page_key))
                    {
                        var r = new Rectangle(f.Config.GetFormLocation(), f.Size);
                        if (r.Width > 0 && r.Height > 0 && r.IntersectsWith(new Rectangle(Point.Empty, page.Size)))
                            f.DrawToBitmap(page, r);
                    }
                    using (var g = Graphics.FromImage(preview))
                        g.DrawImage(page, new Rectangle(Point.Empty, preview.Size));
                }
                return preview;
            }
        }

        /// <summary>Writes an HTML guide of the pages: each form with its help items and comments.</summary>
        public static class UserGuide
        {
            public static void Build(BaseFormCollection base_forms, int num_pages, string base_path)
            {
                Build(base_forms, num_pages, base_path, null);
            }

            public static void Build(BaseFormCollection base_forms, int num_pages, string base_path, string help_item_id)
            {
                string file = Path.Combine(base_path, "UserGuide.html");
                File.WriteAllText(file, BuildHtml(base_forms, num_pages, help_item_id), Encoding.UTF8);
                try { System.Diagnostics.Process.Start(file); } catch (Exception) { }
            }

            public static string BuildHtml(BaseFormCollection base_forms, int num_pages, string help_item_id)
            {
                var t = base_forms.Translator;
                var sb = new StringBuilder("<html><body>");
                for (int i = PageUtilities.PAGE_START; i <= num_pages; i++)
                {
                    var forms = base_forms.OnPage(PageUtilities.GetPageKey(i)).ToList();
                    if (forms.Count == 0) continue;
                    sb.AppendFormat("<h1>{0}</h1>", PageUtilities.GetPageName(i));
                    foreach (var f in forms)
                    {
                        if (help_item_id != null && f.HelpItemId != help_item_id && !f.CollectHelpItems().Any(h => h.Id == help_item_id)) continue;
                        sb.AppendFormat("<h2>{0}</h2><ul>", System.Net.WebUtility.HtmlEncode(f.GetFormTitle()));
                        foreach (var h in f.CollectHelpItems())
                            sb.AppendFormat("<li><b>{0}</b> [{1}] {2}</li>", System.Net.WebUtility.HtmlEncode(h.Id), System.Net.WebUtility.HtmlEncode(h.Unit ?? ""),
                                System.Net.WebUtility.HtmlEncode(t != null ? t.GetCOM(h.Id) ?? "" : ""));
                        sb.Append("</ul>");
                    }
                }
                return sb.Append("</body></html>").ToString();
            }
        }
    }
}
