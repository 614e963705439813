// Stand-in for ObjectListView (BrightIdeasSoftware), which no package registry serves. Only the
// types and members that this project calls, written on the WinForms ListView: columns show the
// values of their aspect getters, rows are the model objects, a cell edit starts on a click and
// raises the starting/validating/finishing events, cells can be formatted by events, rows can be
// dragged as an OLVDataObject and dropped with ModelCanDrop/ModelDropped, a column can fill the
// free width, and TreeListView shows a tree of models as indented rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate object AspectGetterDelegate(object rowObject);
    public delegate bool CanExpandGetterDelegate(object model);
    public delegate IEnumerable ChildrenGetterDelegate(object model);
    public delegate void CellEditEventHandler(object sender, CellEditEventArgs e);

    public enum CellEditActivateMode { None, SingleClick, DoubleClick, F2Only }
    public enum ColumnSelectBehaviour { None, InlineMenu, Submenu, ModelDialog }
    public enum DropTargetLocation { None, Background, Item, AboveItem, BelowItem }

    public class OLVColumn : ColumnHeader
    {
        public OLVColumn() { }
        public OLVColumn(string title, string aspectName) { Text = title; AspectName = aspectName; }

        public string AspectName { get; set; }
        public AspectGetterDelegate AspectGetter { get; set; }
        public bool IsEditable { get; set; } = true;
        public bool IsVisible { get; set; } = true;
        public bool Sortable { get; set; } = true;
        public bool Searchable { get; set; } = true;
        public Font HeaderFont { get; set; }
        public bool FillsFreeSpace { get; set; }

        public object GetValue(object rowObject)
        {
            if (AspectGetter != null)
                return AspectGetter(rowObject);
            if (string.IsNullOrEmpty(AspectName) || rowObject == null)
                return null;
            var p = rowObject.GetType().GetProperty(AspectName);
            return p == null ? null : p.GetValue(rowObject, null);
        }

        public string GetStringValue(object rowObject) { return Convert.ToString(GetValue(rowObject)); }
    }

    public class OLVListItem : ListViewItem
    {
        public OLVListItem(object model) { RowObject = model; }
        public object RowObject { get; set; }
    }

    public class OLVListSubItem : ListViewItem.ListViewSubItem
    {
        public OLVListSubItem(string text) { Text = text; }
        public string Url { get; set; }
    }

    public class SimpleItemStyle
    {
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Font Font { get; set; }
    }

    public interface IDecoration { }

    /// <summary>Marks the cell being edited (kept; the stand-in draws the editor only).</summary>
    public class EditingCellBorderDecoration : IDecoration
    {
        public EditingCellBorderDecoration(bool useLightbox) { }
    }

    public interface IDragSource
    {
        object StartDrag(ObjectListView olv, MouseButtons button, OLVListItem item);
    }

    public class SimpleDragSource : IDragSource
    {
        public virtual object StartDrag(ObjectListView olv, MouseButtons button, OLVListItem item)
        {
            return new OLVDataObject(olv, olv.SelectedObjects);
        }
    }

    public interface IDropSink { }

    public class SimpleDropSink : IDropSink { }

    public class RearrangingDropSink : SimpleDropSink
    {
        public RearrangingDropSink(bool acceptDropsFromOtherLists) { }
    }

    /// <summary>The data of a drag started from a list: the dragged models and their list.</summary>
    public class OLVDataObject : DataObject
    {
        public OLVDataObject(ObjectListView olv, IList modelObjects)
        {
            ListView = olv;
            ModelObjects = modelObjects;
            SetData(DataFormats.UnicodeText, string.Join("\t", modelObjects.Cast<object>().Select(m => Convert.ToString(m))));
        }
        public ObjectListView ListView { get; private set; }
        public IList ModelObjects { get; private set; }
    }

    public class CellEditEventArgs : EventArgs
    {
        public CellEditEventArgs(OLVColumn column, Control control, Rectangle cellBounds, OLVListItem item, int subItemIndex)
        {
            Column = column; Control = control; CellBounds = cellBounds; ListViewItem = item; SubItemIndex = subItemIndex;
            Value = column.GetValue(item.RowObject);
        }
        public OLVColumn Column { get; private set; }
        public Control Control { get; set; }
        public Rectangle CellBounds { get; private set; }
        public OLVListItem ListViewItem { get; private set; }
        public object RowObject { get { return ListViewItem.RowObject; } }
        public int SubItemIndex { get; private set; }
        public object Value { get; private set; }
        public bool Cancel { get; set; }
    }

    public class FormatRowEventArgs : EventArgs
    {
        public ObjectListView ListView { get; internal set; }
        public OLVListItem Item { get; internal set; }
        public object Model { get { return Item.RowObject; } }
        public int RowIndex { get; internal set; }
    }

    public class FormatCellEventArgs : FormatRowEventArgs
    {
        public int ColumnIndex { get; internal set; }
        public OLVColumn Column { get; internal set; }
        public OLVListSubItem SubItem { get; internal set; }
    }

    public class HyperlinkClickedEventArgs : EventArgs
    {
        public object Model { get; internal set; }
        public OLVColumn Column { get; internal set; }
        public string Url { get; internal set; }
        public bool Handled { get; set; }
    }

    public class ModelDropEventArgs : EventArgs
    {
        public IList SourceModels { get; internal set; }
        public ObjectListView SourceListView { get; internal set; }
        public ObjectListView ListView { get; internal set; }
        public object TargetModel { get; internal set; }
        /// <summary>Row index of the target, -1 when the drop is not over a row.</summary>
        public int DropTargetIndex { get; internal set; }
        public DropTargetLocation DropTargetLocation { get; internal set; }
        public DragDropEffects Effect { get; set; }
        public string InfoMessage { get; set; }
        public bool Handled { get; set; }

        /// <summary>Rebuilds the rows of the source and the target list.</summary>
        public void RefreshObjects()
        {
            if (SourceListView != null && SourceListView != ListView)
                SourceListView.BuildList(true);
            ListView.BuildList(true);
        }
    }

    public class TreeBranchExpandedEventArgs : EventArgs
    {
        public TreeBranchExpandedEventArgs(object model) { Model = model; }
        public object Model { get; private set; }
    }

    public class TreeBranchCollapsedEventArgs : EventArgs
    {
        public TreeBranchCollapsedEventArgs(object model) { Model = model; }
        public object Model { get; private set; }
    }

    public class ObjectListView : ListView
    {
        protected readonly List<object> objects = new List<object>();
        private readonly HashSet<object> disabled = new HashSet<object>();
        private readonly List<OLVColumn> allColumns = new List<OLVColumn>();
        private readonly List<IDecoration> decorations = new List<IDecoration>();
        private IDropSink dropSink;
        private CellEditEventArgs editArgs;

        public ObjectListView()
        {
            View = View.Details;
            HideSelection = false;
            AlternateRowBackColor = Color.Empty;
        }

        public event CellEditEventHandler CellEditStarting;
        public event CellEditEventHandler CellEditValidating;
        public event CellEditEventHandler CellEditFinishing;
        public event EventHandler<ModelDropEventArgs> ModelCanDrop;
        public event EventHandler<ModelDropEventArgs> ModelDropped;
        public event EventHandler<FormatRowEventArgs> FormatRow;
        public event EventHandler<FormatCellEventArgs> FormatCell;
        public event EventHandler<HyperlinkClickedEventArgs> HyperlinkClicked;

        /// <summary>All columns, shown or hidden; filled from Columns when nothing was added.</summary>
        public List<OLVColumn> AllColumns
        {
            get
            {
                if (allColumns.Count == 0)
                    allColumns.AddRange(Columns.OfType<OLVColumn>());
                return allColumns;
            }
        }

        public new bool DoubleBuffered { get { return base.DoubleBuffered; } set { base.DoubleBuffered = value; } }
        public bool UseCellFormatEvents { get; set; }
        public bool UseHyperlinks { get; set; }
        public bool UseExplorerTheme { get; set; }
        public bool UseTranslucentSelection { get; set; }
        public bool UseTranslucentHotItem { get; set; }
        public bool UseHotItem { get; set; }
        public bool UseAlternatingBackColors { get; set; }
        public Color AlternateRowBackColor { get; set; }
        public SimpleItemStyle DisabledItemStyle { get; set; }
        public bool SelectColumnsMenuStaysOpen { get; set; }
        public ColumnSelectBehaviour SelectColumnsOnRightClickBehaviour { get; set; }
        public CellEditActivateMode CellEditActivation { get; set; }
        public IDragSource DragSource { get; set; }

        public IDropSink DropSink
        {
            get { return dropSink; }
            set { dropSink = value; AllowDrop = value != null; }
        }

        public bool IsSimpleDragSource
        {
            get { return DragSource != null; }
            set { DragSource = value ? new SimpleDragSource() : null; }
        }

        public IList SelectedObjects
        {
            get { return SelectedItems.OfType<OLVListItem>().Select(i => i.RowObject).ToList(); }
        }

        public int RowHeightEffective
        {
            get { return Items.Count > 0 ? Items[0].Bounds.Height : Font.Height + 4; }
        }

        public void AddDecoration(IDecoration decoration) { decorations.Add(decoration); }

        public virtual void SetObjects(IEnumerable collection)
        {
            objects.Clear();
            if (collection != null)
                objects.AddRange(collection.Cast<object>());
            BuildList(true);
        }

        public void AddObject(object model)
        {
            objects.Add(model);
            BuildList(true);
        }

        public void ClearObjects()
        {
            objects.Clear();
            disabled.Clear();
            BuildList(false);
        }

        public void EnableObject(object model) { disabled.Remove(model); RefreshObject(model); }
        public void DisableObject(object model) { disabled.Add(model); RefreshObject(model); }

        public void RefreshObject(object model)
        {
            OLVListItem item = ModelToItem(model);
            if (item != null)
                RefreshItem(item);
        }

        /// <summary>The rows, in display order.</summary>
        protected virtual IEnumerable<object> RowObjects() { return objects; }

        /// <summary>The text of the first cell; TreeListView indents it.</summary>
        protected virtual string FirstCellText(object model, string text) { return text; }

        public void RebuildColumns()
        {
            BeginUpdate();
            List<OLVColumn> all = AllColumns.ToList();
            Columns.Clear();
            foreach (OLVColumn c in all.Where(c => c.IsVisible))
                Columns.Add(c);
            EndUpdate();
            BuildList(true);
        }

        public void BuildList(bool shouldPreserveState)
        {
            List<object> selected = shouldPreserveState ? SelectedObjects.Cast<object>().ToList() : new List<object>();
            BeginUpdate();
            Items.Clear();
            foreach (object model in RowObjects())
            {
                OLVListItem item = new OLVListItem(model);
                Items.Add(item);
                FillItem(item);
                item.Selected = selected.Contains(model);
            }
            EndUpdate();
        }

        public OLVListItem ModelToItem(object model)
        {
            return Items.OfType<OLVListItem>().FirstOrDefault(i => Equals(i.RowObject, model));
        }

        public void RefreshItem(OLVListItem item) { FillItem(item); }

        private void FillItem(OLVListItem item)
        {
            object model = item.RowObject;
            item.UseItemStyleForSubItems = false;
            Color fore = disabled.Contains(model) && DisabledItemStyle != null ? DisabledItemStyle.ForeColor : ForeColor;
            Color back = UseAlternatingBackColors && item.Index % 2 == 1 ? AlternateRowBackColor : BackColor;
            for (int i = 0; i < Math.Max(1, Columns.Count); i++)
            {
                OLVColumn col = i < Columns.Count ? Columns[i] as OLVColumn : null;
                string text = col == null ? Convert.ToString(model) : col.GetStringValue(model);
                OLVListSubItem sub = new OLVListSubItem(i == 0 ? FirstCellText(model, text) : text);
                sub.ForeColor = fore;
                sub.BackColor = back;
                sub.Font = Font;
                if (i < item.SubItems.Count)
                    item.SubItems[i] = sub;
                else
                    item.SubItems.Add(sub);
            }
            FormatRow?.Invoke(this, new FormatRowEventArgs { ListView = this, Item = item, RowIndex = item.Index });
            if (!UseCellFormatEvents || FormatCell == null)
                return;
            for (int i = 0; i < Columns.Count; i++)
                FormatCell(this, new FormatCellEventArgs
                {
                    ListView = this, Item = item, RowIndex = item.Index, ColumnIndex = i,
                    Column = Columns[i] as OLVColumn, SubItem = (OLVListSubItem)item.SubItems[i]
                });
        }

        /// <summary>Column visibility, width and order, to give back to RestoreState.</summary>
        public byte[] SaveState()
        {
            var sb = new StringBuilder();
            foreach (OLVColumn c in AllColumns)
                sb.AppendFormat("{0},{1},{2};", c.IsVisible ? 1 : 0, c.Width, c.ListView == this ? c.DisplayIndex : -1);
            return Encoding.UTF8.GetBytes(sb.ToString());
        }

        public bool RestoreState(byte[] state)
        {
            string[] cols = Encoding.UTF8.GetString(state).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            if (cols.Length != AllColumns.Count)
                return false;
            for (int i = 0; i < cols.Length; i++)
            {
                string[] v = cols[i].Split(',');
                AllColumns[i].IsVisible = v[0] == "1";
                AllColumns[i].Width = int.Parse(v[1]);
            }
            RebuildColumns();
            for (int i = 0; i < cols.Length; i++)
            {
                int display = int.Parse(cols[i].Split(',')[2]);
                if (display >= 0 && display < Columns.Count && AllColumns[i].ListView == this)
                    AllColumns[i].DisplayIndex = display;
            }
            return true;
        }

        #region cell editing
        /// <summary>
        /// Offers a text box editor through CellEditStarting and shows the control the handler
        /// leaves; Enter or leaving it finishes, Escape cancels.
        /// </summary>
        public void StartCellEdit(OLVListItem item, int subItemIndex)
        {
            if (item == null || subItemIndex >= Columns.Count || editArgs != null)
                return;
            OLVColumn col = (OLVColumn)Columns[subItemIndex];
            Rectangle bounds = item.SubItems[subItemIndex].Bounds;
            if (subItemIndex == 0 && Columns.Count > 1)
                bounds.Width = Columns[0].Width;
            var text = new TextBox { Text = col.GetStringValue(item.RowObject) };
            var args = new CellEditEventArgs(col, text, bounds, item, subItemIndex);
            CellEditStarting?.Invoke(this, args);
            if (args.Cancel || args.Control == null)
                return;
            editArgs = args;
            Control ctl = args.Control;
            ctl.Bounds = args.CellBounds;
            Controls.Add(ctl);
            ctl.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) FinishCellEdit(false);
                else if (e.KeyCode == Keys.Escape) FinishCellEdit(true);
            };
            ctl.Leave += (s, e) => FinishCellEdit(false);
            ctl.Focus();
        }

        public void FinishCellEdit(bool cancel)
        {
            CellEditEventArgs args = editArgs;
            if (args == null)
                return;
            editArgs = null;
            args.Cancel = cancel;
            if (!cancel)
                CellEditValidating?.Invoke(this, args);
            CellEditFinishing?.Invoke(this, args);
            Controls.Remove(args.Control);
            RefreshItem(args.ListViewItem);
        }

        // A column that fills free space takes the width the other columns leave.
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            int free = ClientSize.Width - Columns.Cast<ColumnHeader>().Where(c => !(c is OLVColumn o && o.FillsFreeSpace)).Sum(c => c.Width);
            if (free > 0)
                foreach (OLVColumn c in Columns.OfType<OLVColumn>().Where(c => c.FillsFreeSpace))
                    c.Width = free;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            ListViewHitTestInfo hit = HitTest(e.Location);
            OLVListItem item = hit.Item as OLVListItem;
            if (item == null || hit.SubItem == null)
                return;
            int index = item.SubItems.IndexOf(hit.SubItem);
            OLVListSubItem sub = hit.SubItem as OLVListSubItem;
            if (UseHyperlinks && sub != null && sub.Url != null && HyperlinkClicked != null)
            {
                HyperlinkClicked(this, new HyperlinkClickedEventArgs { Model = item.RowObject, Column = Columns[index] as OLVColumn, Url = sub.Url });
                return;
            }
            if (CellEditActivation == CellEditActivateMode.SingleClick && ((OLVColumn)Columns[index]).IsEditable)
                StartCellEdit(item, index);
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            ListViewHitTestInfo hit = HitTest(e.Location);
            if (CellEditActivation == CellEditActivateMode.DoubleClick && hit.Item is OLVListItem && hit.SubItem != null)
            {
                int index = hit.Item.SubItems.IndexOf(hit.SubItem);
                if (((OLVColumn)Columns[index]).IsEditable)
                    StartCellEdit((OLVListItem)hit.Item, index);
            }
        }
        #endregion

        #region drag and drop
        protected override void OnItemDrag(ItemDragEventArgs e)
        {
            base.OnItemDrag(e);
            if (DragSource == null)
                return;
            object data = DragSource.StartDrag(this, e.Button, e.Item as OLVListItem);
            if (data != null)
                DoDragDrop(data, DragDropEffects.All);
        }

        /// <summary>Builds the drop arguments for a drag over this list and asks ModelCanDrop.</summary>
        protected ModelDropEventArgs CanDrop(DragEventArgs e)
        {
            OLVDataObject data = e.Data as OLVDataObject;
            Point p = PointToClient(new Point(e.X, e.Y));
            OLVListItem target = GetItemAt(p.X, p.Y) as OLVListItem;
            var args = new ModelDropEventArgs
            {
                ListView = this,
                SourceListView = data == null ? null : data.ListView,
                SourceModels = data == null ? null : data.ModelObjects,
                TargetModel = target == null ? null : target.RowObject,
                DropTargetIndex = target == null ? -1 : target.Index,
                DropTargetLocation = target == null ? DropTargetLocation.Background
                    : !(DropSink is RearrangingDropSink) ? DropTargetLocation.Item
                    : p.Y < target.Bounds.Top + target.Bounds.Height / 2 ? DropTargetLocation.AboveItem : DropTargetLocation.BelowItem,
                Effect = data == null ? DragDropEffects.None : DragDropEffects.Move
            };
            ModelCanDrop?.Invoke(this, args);
            e.Effect = args.Effect;
            return args;
        }

        protected override void OnDragEnter(DragEventArgs e)
        {
            base.OnDragEnter(e);
            if (DropSink != null) CanDrop(e);
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            base.OnDragOver(e);
            if (DropSink != null) CanDrop(e);
        }

        protected override void OnDragDrop(DragEventArgs e)
        {
            base.OnDragDrop(e);
            if (DropSink == null)
                return;
            ModelDropEventArgs args = CanDrop(e);
            if (args.Effect != DragDropEffects.None)
                ModelDropped?.Invoke(this, args);
        }
        #endregion
    }

    public class FastObjectListView : ObjectListView { }

    /// <summary>
    /// A tree of models shown as rows: a row's children follow it, indented, while it is expanded.
    /// A click on the +/- sign, a double click on the row or the Right/Left keys open and close it.
    /// </summary>
    public class TreeListView : ObjectListView
    {
        private readonly HashSet<object> expanded = new HashSet<object>();
        private readonly Dictionary<object, object> parents = new Dictionary<object, object>();
        private readonly Dictionary<object, int> depths = new Dictionary<object, int>();
        private const int IndentWidth = 3;

        public CanExpandGetterDelegate CanExpandGetter { get; set; }
        public ChildrenGetterDelegate ChildrenGetter { get; set; }

        public event EventHandler<TreeBranchExpandedEventArgs> Expanded;
        public event EventHandler<TreeBranchCollapsedEventArgs> Collapsed;

        public IEnumerable Roots
        {
            get { return objects; }
            set { SetObjects(value); }
        }

        public bool CanExpand(object model) { return CanExpandGetter != null && CanExpandGetter(model); }

        public bool IsExpanded(object model) { return expanded.Contains(model); }

        public object GetParent(object model)
        {
            object p;
            return parents.TryGetValue(model, out p) ? p : null;
        }

        public void Expand(object model)
        {
            if (!CanExpand(model) || !expanded.Add(model))
                return;
            BuildList(true);
            Expanded?.Invoke(this, new TreeBranchExpandedEventArgs(model));
        }

        public void Collapse(object model)
        {
            if (!expanded.Remove(model))
                return;
            BuildList(true);
            Collapsed?.Invoke(this, new TreeBranchCollapsedEventArgs(model));
        }

        public void ToggleExpansion(object model)
        {
            if (IsExpanded(model)) Collapse(model); else Expand(model);
        }

        public void CollapseAll()
        {
            expanded.Clear();
            BuildList(true);
        }

        protected override IEnumerable<object> RowObjects()
        {
            parents.Clear();
            depths.Clear();
            var rows = new List<object>();
            foreach (object root in objects)
                AddBranch(rows, root, null, 0);
            return rows;
        }

        private void AddBranch(List<object> rows, object model, object parent, int depth)
        {
            rows.Add(model);
            parents[model] = parent;
            depths[model] = depth;
            if (!expanded.Contains(model) || ChildrenGetter == null)
                return;
            IEnumerable children = ChildrenGetter(model);
            if (children != null)
                foreach (object child in children)
                    AddBranch(rows, child, model, depth + 1);
        }

        protected override string FirstCellText(object model, string text)
        {
            int depth;
            depths.TryGetValue(model, out depth);
            string sign = CanExpand(model) ? (IsExpanded(model) ? "- " : "+ ") : "  ";
            return new string(' ', depth * IndentWidth) + sign + text;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            OLVListItem item = GetItemAt(e.X, e.Y) as OLVListItem;
            if (item != null && CanExpand(item.RowObject))
                ToggleExpansion(item.RowObject);
            else
                base.OnMouseDoubleClick(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            OLVListItem item = GetItemAt(e.X, e.Y) as OLVListItem;
            if (item != null && CanExpand(item.RowObject))
            {
                int depth;
                depths.TryGetValue(item.RowObject, out depth);
                int signRight = item.Bounds.Left + TextRenderer.MeasureText(new string(' ', depth * IndentWidth) + "- ", Font).Width;
                if (e.X < signRight)
                {
                    ToggleExpansion(item.RowObject);
                    return;
                }
            }
            base.OnMouseClick(e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            OLVListItem item = FocusedItem as OLVListItem;
            if (item != null && e.KeyCode == Keys.Right) Expand(item.RowObject);
            else if (item != null && e.KeyCode == Keys.Left) Collapse(item.RowObject);
            else base.OnKeyDown(e);
        }
    }
}
