using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using ASAP2Lib.Sections;
using BrightIdeasSoftware;

namespace ASAP2Lib
{
    /// <summary>
    /// Captions of the top branches of the sections tree.
    /// </summary>
    public class SectionsResources
    {
        public string MeasurementsCaption { get; set; } = "MEASUREMENT";
        public string CharacteristicsCaption { get; set; } = "CHARACTERISTIC";
        public string FunctionsCaption { get; set; } = "FUNCTION";
        public string GroupsCaption { get; set; } = "GROUP";
    }

    /// <summary>
    /// Shows the MEASUREMENTs and CHARACTERISTICs of the loaded A2L as a tree (all measurements,
    /// all characteristics, then the FUNCTIONs and GROUPs with their items). Its item nodes are
    /// dragged onto the workspace forms, whose configs keep them.
    /// </summary>
    public class ASAP2_SectionsForm : Form
    {
        public class NodeCollapsedEventArgs : EventArgs
        {
            public NodeCollapsedEventArgs(string label) { Label = label; }
            public string Label { get; private set; }
        }

        public class NodeExpandedEventArgs : EventArgs
        {
            public NodeExpandedEventArgs(string label) { Label = label; }
            public string Label { get; private set; }
        }

        public event EventHandler<NodeCollapsedEventArgs> NodeCollapsed;
        public event EventHandler<NodeExpandedEventArgs> NodeExpanded;

        private readonly TreeNodes roots = new TreeNodes();
        private readonly TreeNode measurements;
        private readonly TreeNode characteristics;
        private readonly TreeListView tree;

        /// <param name="asap2">The parsed A2L.</param>
        /// <param name="only_nodes">True builds the nodes without the tree control, for FindNode alone.</param>
        public ASAP2_SectionsForm(ASAP2 asap2, bool only_nodes) : this(asap2, new SectionsResources(), only_nodes) { }

        /// <summary>Builds the tree and shows it; the program's main window keeps it beside itself.</summary>
        public ASAP2_SectionsForm(ASAP2 asap2, SectionsResources resources) : this(asap2, resources, false)
        {
            Show();
        }

        private ASAP2_SectionsForm(ASAP2 asap2, SectionsResources resources, bool only_nodes)
        {
            measurements = new TreeNode(resources.MeasurementsCaption);
            foreach (T_MEASUREMENT m in asap2.MeasurementObjects.Values)
                measurements.Children.Add(new TreeNode(m));
            characteristics = new TreeNode(resources.CharacteristicsCaption);
            foreach (T_CHARACTERISTIC c in asap2.AdjustableObjects.Values)
                characteristics.Children.Add(new TreeNode(c));
            roots.Add(measurements);
            roots.Add(characteristics);

            var functions = new TreeNode(resources.FunctionsCaption);
            foreach (T_FUNCTION f in asap2.Functions.Values)
                functions.Children.Add(BranchNode(f.P_Name, f.O_Measurements, f.O_Adjustables));
            var groups = new TreeNode(resources.GroupsCaption);
            foreach (T_GROUP g in asap2.Groups.Values.Where(g => g.IsRoot()))
                groups.Children.Add(GroupNode(g));
            if (functions.HasChildren) roots.Add(functions);
            if (groups.HasChildren) roots.Add(groups);

            Text = "ASAP2";
            ShowInTaskbar = false;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            Size = new Size(400, 600);
            if (only_nodes)
                return;

            tree = new TreeListView { Dock = DockStyle.Fill, FullRowSelect = true, IsSimpleDragSource = true };
            tree.CanExpandGetter = model => ((TreeNode)model).HasChildren;
            tree.ChildrenGetter = model => ((TreeNode)model).Children;
            tree.Columns.Add(new OLVColumn("Label", "") { Width = 200, AspectGetter = model => ((TreeNode)model).LabelText });
            tree.Columns.Add(new OLVColumn("Unit", "") { Width = 60, AspectGetter = model => ((TreeNode)model).Unit });
            tree.Columns.Add(new OLVColumn("Comment", "") { Width = 200, AspectGetter = model => ((TreeNode)model).Comment });
            tree.Expanded += (s, e) => NodeExpanded?.Invoke(this, new NodeExpandedEventArgs(((TreeNode)e.Model).Label));
            tree.Collapsed += (s, e) => NodeCollapsed?.Invoke(this, new NodeCollapsedEventArgs(((TreeNode)e.Model).Label));
            tree.Roots = roots;
            Controls.Add(tree);
        }

        private static TreeNode BranchNode(string label, IDictionary<string, T_MEASUREMENT> m, IDictionary<string, T_CHARACTERISTIC> c)
        {
            var node = new TreeNode(label);
            node.Children.AddRange(m.Values.Select(x => new TreeNode(x)));
            node.Children.AddRange(c.Values.Select(x => new TreeNode(x)));
            return node;
        }

        private static TreeNode GroupNode(T_GROUP g)
        {
            TreeNode node = BranchNode(g.P_GroupName, g.O_Measurements, g.O_Adjustables);
            T_SUB_GROUP sub = g.GetParam_SUB_GROUP();
            if (sub != null)
                node.Children.InsertRange(0, sub.O_Groups.Values.Select(GroupNode));
            return node;
        }

        /// <summary>The top branches of the tree.</summary>
        public TreeNodes Roots { get { return roots; } }

        /// <summary>
        /// The node of this A2L with the label (and kind) of the given node, or null; rebinds the
        /// nodes saved in the form configs to a newly loaded A2L.
        /// </summary>
        public TreeNode FindNode(TreeNode node)
        {
            TreeNode branch = node.IsMeasurement ? measurements : characteristics;
            return branch.Children.FirstOrDefault(n => n.Label == node.Label);
        }

        public void BuildFormText(string file_name, DateTime date_utc)
        {
            Text = Path.GetFileName(file_name) + " - " + date_utc.ToLocalTime().ToString("g");
        }

        /// <summary>Collapses the tree, then expands the branches whose labels are listed.</summary>
        public void SetTreeState(List<string> expanded_labels)
        {
            if (tree == null)
                return;
            tree.CollapseAll();
            Expand(roots, expanded_labels);
        }

        private void Expand(TreeNodes nodes, List<string> labels)
        {
            foreach (TreeNode n in nodes.Where(n => n.HasChildren))
            {
                if (labels.Contains(n.Label))
                    tree.Expand(n);
                Expand(n.Children, labels);
            }
        }

        /// <summary>
        /// One A2L item (or a branch of the tree) as the forms show it: its value with the int,
        /// hex and bin texts of the raw value, and the user's display properties, saved with the
        /// form configs.
        /// </summary>
        [Serializable]
        public class TreeNode
        {
            private double displayMin = double.NaN, displayMax = double.NaN;
            [NonSerialized]
            private T_MEASUREMENT.C_PLOT_VAR plotDefaults;

            public TreeNode() { }

            public TreeNode(string label) { Label = label; }

            public TreeNode(T_MEASUREMENT m)
            {
                Label = m.P_Name;
                Unit = m.Get_Unit();
                Comment = m.P_LongIdentifier;
                HelpMessage = m.Get_TextForHelpMessage();
                IsMeasurement = true;
                IsCombo = m.Is_Combo();
                plotDefaults = m.O_PLOT_VAR;
                InitUserProp();
            }

            public TreeNode(T_CHARACTERISTIC c)
            {
                Label = c.P_Name;
                Unit = c.Get_Unit();
                Comment = c.P_LongIdentifier;
                HelpMessage = c.Get_TextForHelpMessage();
                IsCombo = c.Is_Combo();
                InitUserProp();
            }

            public string Label { get; set; } = "";
            /// <summary>The translated label when there is one, else the label.</summary>
            public string LabelText { get { return string.IsNullOrEmpty(Translation) ? Label : Translation; } }
            /// <summary>The caption of an item: LabelText and, when there is one, the unit, as "Speed [km/h]".</summary>
            public string TranslationWithUnit() { return string.IsNullOrWhiteSpace(Unit) ? LabelText : LabelText + " [" + Unit + "]"; }
            public string Value { get; set; } = "";
            public string IntValue { get; set; } = "";
            public string HexValue { get; set; } = "";
            public string BinValue { get; set; } = "";
            public string Unit { get; set; } = "";
            public string Comment { get; set; } = "";
            public string BackupComment { get; set; } = "";
            public string Translation { get; set; } = "";
            public string HelpMessage { get; set; } = "";
            public bool IsMeasurement { get; set; }
            public bool IsCombo { get; set; }
            public bool Visible { get; set; } = true;
            public bool Enabled { get; set; } = true;
            public bool Deleted { get; set; }
            public decimal PlotYaxisMin { get; set; }
            public decimal PlotYaxisMax { get; set; }
            public float PlotWidth { get; set; }
            public CommonLib.SerializableColor PlotColorEx { get; set; }

            [XmlIgnore]
            public TreeNodes Children { get; } = new TreeNodes();
            public bool HasChildren { get { return Children.Count > 0; } }

            public void UpdateMeasurementValue(T_MEASUREMENT m, byte[] b)
            {
                Value = m.Bytes_to_PHYS((byte[])b.Clone(), 0);
                SetRaw(m.Bytes_to_INT_Value(b, 0), m.Get_DataType_Size());
                displayMin = ParseOrNaN(m.DisplayMin());
                displayMax = ParseOrNaN(m.DisplayMax());
            }

            public void UpdateMeasurementValue(T_MEASUREMENT m, string phys)
            {
                UpdateMeasurementValue(m, m.PHYS_to_Bytes(phys));
            }

            /// <summary>Shows the value with the suffix appended; returns the value alone.</summary>
            public string UpdateAdjustableValue(T_CHARACTERISTIC c, byte[] b, string suffix)
            {
                string value = c.Bytes_to_PHYS((byte[])b.Clone(), 0);
                Value = value + suffix;
                SetRaw(c.Bytes_to_INT_Value(b, 0), c.Get_RECORD_LAYOUT__DataType_Size());
                return value;
            }

            public string UpdateAdjustableValue(T_CHARACTERISTIC c, string phys, string suffix)
            {
                return UpdateAdjustableValue(c, c.PHYS_to_Bytes(phys), suffix);
            }

            private void SetRaw(long raw, int size)
            {
                IntValue = raw.ToString(CultureInfo.InvariantCulture);
                string hex = raw.ToString("X" + (size * 2));
                HexValue = E_DataType.HexCharPrefix + hex.Substring(hex.Length - size * 2);
                string bin = Convert.ToString(raw, 2).PadLeft(size * 8, '0');
                BinValue = bin.Substring(bin.Length - size * 8);
            }

            private static double ParseOrNaN(string s)
            {
                double d;
                return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : double.NaN;
            }

            public void ClearMeasurement()
            {
                Value = IntValue = HexValue = BinValue = "";
            }

            /// <summary>True when the numeric value lies outside the measurement's display range.</summary>
            public bool IsOutDisplayRange()
            {
                double v = ParseOrNaN(Value);
                return v < displayMin || v > displayMax;
            }

            /// <summary>A node holding only the label and the user's display properties.</summary>
            public TreeNode CloneUserProp()
            {
                var copy = new TreeNode(Label) { plotDefaults = plotDefaults };
                copy.RestoreUserProp(this);
                return copy;
            }

            /// <summary>True when the display properties hold a usable plot setting.</summary>
            public bool CheckUserProp()
            {
                return PlotColorEx != null && PlotWidth > 0 && PlotYaxisMin <= PlotYaxisMax;
            }

            /// <summary>Sets the display properties to the measurement's plot defaults.</summary>
            public void InitUserProp()
            {
                Visible = true;
                PlotColorEx = plotDefaults != null ? plotDefaults.PlotColor : Color.White;
                PlotWidth = plotDefaults != null ? plotDefaults.PlotWidth : 0.5f;
                PlotYaxisMin = plotDefaults != null ? plotDefaults.PlotYaxisMin : 0;
                PlotYaxisMax = plotDefaults != null ? plotDefaults.PlotYaxisMax : 0;
            }

            public void RestoreUserProp(TreeNode from)
            {
                Visible = from.Visible;
                PlotColorEx = from.PlotColorEx;
                PlotWidth = from.PlotWidth;
                PlotYaxisMin = from.PlotYaxisMin;
                PlotYaxisMax = from.PlotYaxisMax;
            }

            public override string ToString() { return Label; }
        }

        /// <summary>A list of nodes, found and removed by label.</summary>
        [Serializable]
        public class TreeNodes : List<TreeNode>
        {
            public TreeNode FindMeasurementByLabel(string label)
            {
                return Find(n => n.IsMeasurement && n.Label == label);
            }

            public void RemoveMeasurementByLabel(string label)
            {
                RemoveAll(n => n.IsMeasurement && n.Label == label);
            }

            public void RemoveByLabel(string label)
            {
                RemoveAll(n => n.Label == label);
            }

            public void RemoveRangeByLabel(IList nodes)
            {
                foreach (TreeNode n in nodes)
                    RemoveByLabel(n.Label);
            }

            public int IndexOf(string label)
            {
                return FindIndex(n => n.Label == label);
            }
        }
    }
}
