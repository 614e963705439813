/*
 * Stores the settings of a grid form in which each column is bound to a tree node and each row has
 * its own label, along with header fonts and colors for that grid. The outer class owns one
 * options object, creates it lazily, deep-copies it on Clone, and rebinds every column's node
 * through RefreshNodes while carrying the node's user properties across. The options object shows
 * its column and row lists in a property grid through custom converters, per-item property
 * descriptors and collection editors. When the OK button of either editor is clicked, the options
 * object's CollectionChanged event is raised, so listeners can rebuild the grid.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using static ASAP2Lib.ASAP2_SectionsForm;
using CommonLib;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.FormConfig
{
    /// <summary>
    /// Pairs the base form settings with one StructArrayOptions instance that holds the grid
    /// layout. Copies made with Clone get their own options object, so editing the copy's columns
    /// or rows does not change the original.
    /// </summary>
    [Serializable]
    public class FormConfigStructArray : FormConfigBase
    {
        /// <summary>
        /// Stays null until the property below is first read or assigned. The getter fills it, so
        /// callers never see null through the property.
        /// </summary>
        private StructArrayOptions _CurrentStructArrayOptions;
        protected const string _DEFAULT_TITLE = "Struct Array";

        /// <summary>
        /// The menu entry text is built from the same al.aaj argument that the form constructor
        /// uses for the default title.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo(global::al.aaj(5729));

        /// <summary>
        /// A null assignment is accepted, but the next read replaces it with a fresh default
        /// options object. Code that reads this property can therefore skip null checks.
        /// </summary>
        public StructArrayOptions CurrentStructArrayOptions
        {
            get
            {
                if (_CurrentStructArrayOptions == null)
                {
                    _CurrentStructArrayOptions = new StructArrayOptions();
                }
                return _CurrentStructArrayOptions;
            }
            set
            {
                _CurrentStructArrayOptions = value;
            }
        }

        /// <summary>
        /// Leaves the options unset; they are created with defaults the first time
        /// CurrentStructArrayOptions is read. XmlSerializer needs a public parameterless
        /// constructor, so this one must stay.
        /// </summary>
        public FormConfigStructArray()
        {
        }

        /// <summary>
        /// Forwards the form id, page key and container width to the base class, then sets the
        /// title and starts with default options: no columns, no rows, and the default fonts and
        /// colors.
        /// </summary>
        public FormConfigStructArray(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            base.Title = global::al.aaj(5729);
            CurrentStructArrayOptions = new StructArrayOptions();
        }

        /// <summary>
        /// Copies the base settings first, then replaces the options with a clone of this form's
        /// options, so the two forms share no columns, rows or font objects.
        /// </summary>
        public override object Clone()
        {
            FormConfigStructArray copy = (FormConfigStructArray)base.Clone();
            // Reading through the getter means a null options field is first replaced by defaults
            // and then cloned, so the copy always ends up with non-null options.
            copy.CurrentStructArrayOptions = (StructArrayOptions)CurrentStructArrayOptions.Clone();
            return copy;
        }

        /// <summary>
        /// Rebinds each grid column to the node that node_getter returns for its current node. If
        /// node_getter returns null, the column keeps its old node object, but its Value is cleared
        /// and its Deleted flag is set. Otherwise the new node takes the column's place, and the
        /// user properties saved from the old node are copied onto it.
        /// </summary>
        public override void RefreshNodes(Func<TreeNode, TreeNode> node_getter)
        {
            StructArrayOptions.GridColumnCollection columns = CurrentStructArrayOptions.GridColumns;
            // Walks the columns by index from the start value returned by ao.aan, stepping by
            // another ao.aan value. The list is changed in place, so nothing is added or removed
            // during the walk.
            for (int index = global::ao.aan(2); index < columns.Count; index += global::ao.aan(7))
            {
                // The user properties are captured before node_getter runs and before the column's
                // node is replaced. After replacement the old node is no longer reachable through
                // the column, so its settings could not be restored.
                TreeNode savedProps = columns[index].Node.CloneUserProp();
                // node_getter receives the column's current node, so any lookup it does, such as
                // matching by label or path, must work from that node's data.
                TreeNode newNode = node_getter(columns[index].Node);
                if (newNode == null)
                {
                    // The column's node did not resolve. Clearing its Value and setting Deleted
                    // keeps the column in the list, so its settings survive until the node
                    // reappears or the user removes it.
                    columns[index].Node.Value = "";
                    columns[index].Node.Deleted = global::ao.aan(7) != 0;
                }
                else
                {
                    // The new node replaces the old one in the column. Its Deleted flag is then
                    // set from an ao.aan comparison, so a column that failed to resolve earlier is
                    // revived here.
                    columns[index].Node = newNode;
                    columns[index].Node.Deleted = global::ao.aan(2) != 0;
                    // If the saved copy fails CheckUserProp, InitUserProp is called first, so
                    // RestoreUserProp always receives initialized user properties.
                    if (!savedProps.CheckUserProp())
                    {
                        savedProps.InitUserProp();
                    }
                    // Copies the saved user properties onto the newly bound node, so per-node
                    // settings made by the user are not lost when the node object changes.
                    columns[index].Node.RestoreUserProp(savedProps);
                }
            }
        }

        /// <summary>
        /// Holds everything the grid needs apart from its data: column definitions, row labels, and
        /// the fonts and colors of the header areas and the cell matrix. Each font and color
        /// appears twice. The Ex property carries the serializable wrapper, is used for storage and
        /// is hidden from the property grid. The plain Font or Color property shows the same value
        /// in the grid and is skipped by XML serialization.
        /// </summary>
        [Serializable]
        public class StructArrayOptions : ICloneable, IFormConfigOptions
        {
            private SerializableFont _ColumnsHeaderFont;
            private SerializableColor _ColumnsHeaderBackColor;
            private SerializableColor _ColumnsHeaderForeColor;
            private SerializableFont _RowsHeaderFont;
            private SerializableColor _RowsHeaderBackColor;
            private SerializableColor _RowsHeaderForeColor;
            private GridColumnCollection _GridColumns;
            private GridRowCollection _GridRows;
            private SerializableFont _MatrixFont;

            /// <summary>
            /// Raised by the column and row collection editors when their OK button is clicked. The
            /// sender is the editor, not this options object.
            /// </summary>
            public event EventHandler CollectionChanged;

            /// <summary>
            /// Creates a new font object on each call. The family comes from al.aaj(5879) and the
            /// size from ao.aap(3). Style and unit are cast from ao.aan values. The rows-header and
            /// matrix defaults use the same arguments.
            /// </summary>
            internal SerializableFont CreateDefaultColumnsHeaderFont()
            {
                return new SerializableFont(new Font(global::al.aaj(5879), global::ao.aap(3), (FontStyle)global::ao.aan(2), (GraphicsUnit)global::ao.aan(6)));
            }

            /// <summary>
            /// Serialization reads and writes the header font here. A null value is replaced by a
            /// new default font on the next read, so a saved file without this element still loads
            /// with a usable font.
            /// </summary>
            [Browsable(false)]
            public SerializableFont ColumnsHeaderFontEx
            {
                get
                {
                    if (_ColumnsHeaderFont == null)
                    {
                        _ColumnsHeaderFont = CreateDefaultColumnsHeaderFont();
                    }
                    return _ColumnsHeaderFont;
                }
                set
                {
                    _ColumnsHeaderFont = value;
                }
            }

            /// <summary>
            /// Shares its backing field with ColumnsHeaderFontEx. Setting a Font here converts it
            /// to a SerializableFont, so both views always agree.
            /// </summary>
            [Category("Columns")]
            [XmlIgnore]
            public Font ColumnsHeaderFont
            {
                get
                {
                    if (_ColumnsHeaderFont == null)
                    {
                        _ColumnsHeaderFont = CreateDefaultColumnsHeaderFont();
                    }
                    return (Font)_ColumnsHeaderFont;
                }
                set
                {
                    _ColumnsHeaderFont = (SerializableFont)value;
                }
            }

            /// <summary>
            /// Unlike the fonts, the colors have no lazy default. They rely on the values set in
            /// the constructor.
            /// </summary>
            [Browsable(false)]
            public SerializableColor ColumnsHeaderBackColorEx
            {
                get { return _ColumnsHeaderBackColor; }
                set { _ColumnsHeaderBackColor = value; }
            }

            /// <summary>
            /// Converts to and from the stored SerializableColor on every access. No Color object
            /// is cached separately.
            /// </summary>
            [Category("Columns")]
            [XmlIgnore]
            public Color ColumnsHeaderBackColor
            {
                get { return (Color)_ColumnsHeaderBackColor; }
                set { _ColumnsHeaderBackColor = (SerializableColor)value; }
            }

            [Browsable(false)]
            public SerializableColor ColumnsHeaderForeColorEx
            {
                get { return _ColumnsHeaderForeColor; }
                set { _ColumnsHeaderForeColor = value; }
            }

            [Category("Columns")]
            [XmlIgnore]
            public Color ColumnsHeaderForeColor
            {
                get { return (Color)_ColumnsHeaderForeColor; }
                set { _ColumnsHeaderForeColor = (SerializableColor)value; }
            }

            /// <summary>
            /// Builds its font from the same arguments as CreateDefaultColumnsHeaderFont. A change
            /// to one of these defaults has to be repeated in the other two factories.
            /// </summary>
            internal SerializableFont CreateDefaultRowsHeaderFont()
            {
                return new SerializableFont(new Font(global::al.aaj(5879), global::ao.aap(3), (FontStyle)global::ao.aan(2), (GraphicsUnit)global::ao.aan(6)));
            }

            /// <summary>
            /// Hidden from the grid and used for storage. Like the column header font, it falls
            /// back to a new default when the field is null.
            /// </summary>
            [Browsable(false)]
            public SerializableFont RowsHeaderFontEx
            {
                get
                {
                    if (_RowsHeaderFont == null)
                    {
                        _RowsHeaderFont = CreateDefaultRowsHeaderFont();
                    }
                    return _RowsHeaderFont;
                }
                set
                {
                    _RowsHeaderFont = value;
                }
            }

            /// <summary>
            /// Shows the rows-header font in the Rows category of the grid. It uses the same
            /// backing field as RowsHeaderFontEx.
            /// </summary>
            [Category("Rows")]
            [XmlIgnore]
            public Font RowsHeaderFont
            {
                get
                {
                    if (_RowsHeaderFont == null)
                    {
                        _RowsHeaderFont = CreateDefaultRowsHeaderFont();
                    }
                    return (Font)_RowsHeaderFont;
                }
                set
                {
                    _RowsHeaderFont = (SerializableFont)value;
                }
            }

            /// <summary>
            /// Storage side of the row header background color. The constructor sets it to light
            /// yellow.
            /// </summary>
            [Browsable(false)]
            public SerializableColor RowsHeaderBackColorEx
            {
                get { return _RowsHeaderBackColor; }
                set { _RowsHeaderBackColor = value; }
            }

            /// <summary>
            /// Property-grid side of the same row header background color, converted on each get
            /// and set.
            /// </summary>
            [Category("Rows")]
            [XmlIgnore]
            public Color RowsHeaderBackColor
            {
                get { return (Color)_RowsHeaderBackColor; }
                set { _RowsHeaderBackColor = (SerializableColor)value; }
            }

            /// <summary>
            /// Storage side of the row header text color. The constructor sets it to black.
            /// </summary>
            [Browsable(false)]
            public SerializableColor RowsHeaderForeColorEx
            {
                get { return _RowsHeaderForeColor; }
                set { _RowsHeaderForeColor = value; }
            }

            /// <summary>
            /// Property-grid side of the row header text color.
            /// </summary>
            [Category("Rows")]
            [XmlIgnore]
            public Color RowsHeaderForeColor
            {
                get { return (Color)_RowsHeaderForeColor; }
                set { _RowsHeaderForeColor = (SerializableColor)value; }
            }

            /// <summary>
            /// Hidden from the grid. NotifyParentProperty tells the property grid to refresh the
            /// parent entry when this value changes.
            /// </summary>
            [Category("Options")]
            [Browsable(false)]
            [NotifyParentProperty(true)]
            public int UpgradeValue { get; set; }

            /// <summary>
            /// The converter shows the collapsed column list as one line of joined column texts.
            /// The Editor attribute on GridColumnCollection opens the custom editor. The setter
            /// accepts any instance, including null.
            /// </summary>
            [TypeConverter(typeof(GridColumnCollectionConverter))]
            public GridColumnCollection GridColumns
            {
                get { return _GridColumns; }
                set { _GridColumns = value; }
            }

            /// <summary>
            /// Same arrangement as GridColumns, but for row labels.
            /// </summary>
            [TypeConverter(typeof(GridRowCollectionConverter))]
            public GridRowCollection GridRows
            {
                get { return _GridRows; }
                set { _GridRows = value; }
            }

            /// <summary>
            /// Font used for the data cells. It is built the same way as the two header fonts.
            /// </summary>
            internal SerializableFont CreateDefaultMatrixFont()
            {
                return new SerializableFont(new Font(global::al.aaj(5879), global::ao.aap(3), (FontStyle)global::ao.aan(2), (GraphicsUnit)global::ao.aan(6)));
            }

            /// <summary>
            /// Storage side of the matrix font. A null field is replaced by the default on the next
            /// read.
            /// </summary>
            [Browsable(false)]
            public SerializableFont MatrixFontEx
            {
                get
                {
                    if (_MatrixFont == null)
                    {
                        _MatrixFont = CreateDefaultMatrixFont();
                    }
                    return _MatrixFont;
                }
                set
                {
                    _MatrixFont = value;
                }
            }

            /// <summary>
            /// Property-grid side of the matrix font. It shares the backing field with
            /// MatrixFontEx.
            /// </summary>
            [Category("Matrix")]
            [XmlIgnore]
            public Font MatrixFont
            {
                get
                {
                    if (_MatrixFont == null)
                    {
                        _MatrixFont = CreateDefaultMatrixFont();
                    }
                    return (Font)_MatrixFont;
                }
                set
                {
                    _MatrixFont = (SerializableFont)value;
                }
            }

            /// <summary>
            /// Sets every color and font to its default and starts with empty column and row lists.
            /// No first row is added here; callers use GridRows.AddFirst, and the row editor's OK
            /// button adds a first row when the list is empty.
            /// </summary>
            public StructArrayOptions()
            {
                _ColumnsHeaderBackColor = (SerializableColor)Color.LightGreen;
                _ColumnsHeaderForeColor = (SerializableColor)Color.Black;
                _ColumnsHeaderFont = CreateDefaultColumnsHeaderFont();
                _RowsHeaderBackColor = (SerializableColor)Color.LightYellow;
                _RowsHeaderForeColor = (SerializableColor)Color.Black;
                _RowsHeaderFont = CreateDefaultRowsHeaderFont();
                _GridColumns = new GridColumnCollection();
                _GridRows = new GridRowCollection();
                _MatrixFont = CreateDefaultMatrixFont();
            }

            /// <summary>
            /// Copies simple settings through Reflection.CopyProperties onto a default-constructed
            /// instance. It then rebuilds both lists from per-item clones, so the copy shares no
            /// GridColumn or GridRow objects with this instance.
            /// </summary>
            public object Clone()
            {
                StructArrayOptions copy = new StructArrayOptions();
                // The exclusion list is built from al.aaj names and passed to CopyProperties.
                // Entries are filled at ao.aan indexes; keep the array size and those indexes in
                // step if names are added.
                string[] excluded = new string[global::ao.aan(6)];
                excluded[global::ao.aan(2)] = global::al.aaj(5714);
                excluded[global::ao.aan(7)] = global::al.aaj(5702);
                // Runs before the lists are rebuilt. Whatever CopyProperties leaves in GridColumns
                // or GridRows is replaced just below.
                global::Reflection.CopyProperties(this, copy, excluded);
                // A new collection is created, so adding clones cannot change this instance's
                // list.
                copy.GridColumns = new GridColumnCollection();
                foreach (GridColumn column in GridColumns)
                {
                    GridColumn columnCopy = (GridColumn)column.Clone();
                    copy.GridColumns.Add(columnCopy);
                }
                // Rows are cloned item by item in the same way as the columns, and their order is
                // kept.
                copy.GridRows = new GridRowCollection();
                foreach (GridRow row in GridRows)
                {
                    GridRow rowCopy = (GridRow)row.Clone();
                    copy.GridRows.Add(rowCopy);
                }
                return copy;
            }

            /// <summary>
            /// Makes a column expandable in the property grid. Its collapsed text is
            /// GridColumn.ToString, so a column with no node shows as empty.
            /// </summary>
            internal class GridColumnConverter : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
                {
                    if (destType == typeof(string) && value is GridColumn)
                    {
                        return ((GridColumn)value).ToString();
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            /// <summary>
            /// Produces the one-line summary for the whole column list. Conversions to other types
            /// go to the expandable base converter.
            /// </summary>
            internal class GridColumnCollectionConverter : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
                {
                    if (destType == typeof(string) && value is GridColumnCollection)
                    {
                        // Joins the column texts with the al.aaj(5668) separator. A separator is
                        // added only once text is non-empty. With texts "", "B", "C" the result is
                        // "B", then the separator, then "C"; the empty first entry leaves no
                        // leading separator.
                        string text = "";
                        foreach (GridColumn column in (GridColumnCollection)value)
                        {
                            if (text != "")
                            {
                                text += global::al.aaj(5668);
                            }
                            text += column.Text;
                        }
                        return text;
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            /// <summary>
            /// One grid column: its bound tree node, header text, colors, display options, and the
            /// range settings used for the background gradient. Equality compares only the bound
            /// node's labels, so two columns with different settings but the same node label count
            /// as equal.
            /// </summary>
            [Serializable]
            [TypeConverter(typeof(GridColumnConverter))]
            public class GridColumn : IEquatable<GridColumn>, ICloneable
            {
                /// <summary>
                /// Not written by XML serialization. Each constructor creates an empty dictionary,
                /// so a deserialized column starts with an empty map.
                /// </summary>
                [XmlIgnore]
                public Dictionary<float, string> ComboDict;
                private SerializableColor _ForeColor;
                private SerializableColor _BackColor;

                /// <summary>
                /// The grid shows this value but does not allow editing it. The node is changed
                /// through the constructor, RefreshNodes, or direct assignment in code.
                /// </summary>
                [Category("Column")]
                [NotifyParentProperty(true)]
                [ReadOnly(true)]
                public TreeNode Node { get; set; }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public string Text { get; set; }

                [Browsable(false)]
                public SerializableColor ForeColorEx
                {
                    get { return _ForeColor; }
                    set { _ForeColor = value; }
                }

                [XmlIgnore]
                [Category("Column")]
                [NotifyParentProperty(true)]
                public Color ForeColor
                {
                    get { return (Color)_ForeColor; }
                    set { _ForeColor = (SerializableColor)value; }
                }

                [Browsable(false)]
                public SerializableColor BackColorEx
                {
                    get { return _BackColor; }
                    set { _BackColor = value; }
                }

                [XmlIgnore]
                [Category("Column")]
                [NotifyParentProperty(true)]
                public Color BackColor
                {
                    get { return (Color)_BackColor; }
                    set { _BackColor = (SerializableColor)value; }
                }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public int NextItemOffset { get; set; }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public bool Hexadecimal { get; set; }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public double ColumnWidth { get; set; }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public bool ViewAsCheckbox { get; set; }

                [Category("Column")]
                [NotifyParentProperty(true)]
                public bool IsReadonly { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public bool AbsoluteGrad { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public float MinGradValue { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public float MaxGradValue { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public int BackColorMinGrad { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public int BackColorMaxGrad { get; set; }

                [Category("Grad")]
                [NotifyParentProperty(true)]
                public bool SaturateGrad { get; set; }

                /// <summary>
                /// Builds a column with no node and empty text. Clone uses this constructor as its
                /// starting point before copying properties. The defaults here must match the node
                /// constructor below.
                /// </summary>
                public GridColumn()
                {
                    ComboDict = new Dictionary<float, string>();
                    Node = null;
                    Text = "";
                    ForeColor = Color.Black;
                    BackColor = Color.OrangeRed;
                    BackColorMinGrad = global::ao.aan(2);
                    BackColorMaxGrad = global::ao.aan(25);
                    AbsoluteGrad = global::ao.aan(2) != 0;
                    SaturateGrad = global::ao.aan(7) != 0;
                    MinGradValue = global::ao.aap(5);
                    MaxGradValue = global::ao.aap(5);
                    NextItemOffset = global::ao.aan(2);
                    Hexadecimal = global::ao.aan(2) != 0;
                    ColumnWidth = global::ao.aaq(7);
                    ViewAsCheckbox = global::ao.aan(2) != 0;
                    IsReadonly = global::ao.aan(2) != 0;
                }

                /// <summary>
                /// Copies the node's label as the initial header text. A null node throws
                /// NullReferenceException when its Label is read.
                /// </summary>
                public GridColumn(TreeNode node)
                {
                    ComboDict = new Dictionary<float, string>();
                    Node = node;
                    Text = node.Label;
                    ForeColor = Color.Black;
                    BackColor = Color.OrangeRed;
                    BackColorMinGrad = global::ao.aan(2);
                    BackColorMaxGrad = global::ao.aan(25);
                    AbsoluteGrad = global::ao.aan(2) != 0;
                    SaturateGrad = global::ao.aan(7) != 0;
                    MinGradValue = global::ao.aap(5);
                    MaxGradValue = global::ao.aap(5);
                    NextItemOffset = global::ao.aan(2);
                    Hexadecimal = global::ao.aan(2) != 0;
                    ColumnWidth = global::ao.aaq(7);
                    ViewAsCheckbox = global::ao.aan(2) != 0;
                    IsReadonly = global::ao.aan(2) != 0;
                }

                /// <summary>
                /// Returns an empty string when no node is bound. When the header text equals the
                /// node label, only the text is returned. Otherwise the label is appended between
                /// two al.aaj pieces. For Text "Speed" and label "spd" the result is "Speed" +
                /// al.aaj(5567) + "spd" + al.aaj(5562).
                /// </summary>
                public override string ToString()
                {
                    if (Node == null)
                    {
                        return "";
                    }
                    StringBuilder sb = new StringBuilder();
                    // The comparison is ordinal and case-sensitive, because it is string equality.
                    if (Node.Label == Text)
                    {
                        sb.Append(Text);
                    }
                    else
                    {
                        sb.Append(Text);
                        sb.Append(global::al.aaj(5567));
                        sb.Append(Node.Label);
                        sb.Append(global::al.aaj(5562));
                    }
                    return sb.ToString();
                }

                /// <summary>
                /// Used by Collection.Contains and therefore by ContainsNode. A null argument
                /// returns the result of an ao.aan comparison without looking at this column's
                /// node.
                /// </summary>
                public bool Equals(GridColumn other)
                {
                    if (other == null)
                    {
                        return global::ao.aan(2) != 0;
                    }
                    // Only the node labels are compared. Text, colors and all other settings are
                    // ignored, so a renamed column still matches its node.
                    return Node.Label == other.Node.Label;
                }

                /// <summary>
                /// Starts from the parameterless constructor's defaults and then copies properties
                /// by reflection with no exclusions.
                /// </summary>
                public object Clone()
                {
                    GridColumn copy = new GridColumn();
                    global::Reflection.CopyProperties(this, copy, null);
                    return copy;
                }
            }

            /// <summary>
            /// Property-grid editor for the column list. It changes the stock collection form and
            /// raises CollectionChanged when OK is clicked.
            /// </summary>
            public class GridColumnCollectionEditor : CollectionEditor
            {
                public GridColumnCollectionEditor(Type type)
                    : base(type)
                {
                }

                /// <summary>
                /// Finds controls in the stock form by their position in the control tree. Each
                /// step uses an as cast and a null check, so if the layout differs the form is
                /// returned unchanged and nothing fails.
                /// </summary>
                protected override CollectionForm CreateCollectionForm()
                {
                    CollectionForm form = base.CreateCollectionForm();
                    // The first step takes the form's control at the ao.aan(2) index as the main
                    // table panel.
                    TableLayoutPanel mainPanel = form.Controls[global::ao.aan(2)] as TableLayoutPanel;
                    if (mainPanel != null)
                    {
                        TableLayoutPanel buttonsPanel = mainPanel.Controls[global::ao.aan(7)] as TableLayoutPanel;
                        // The count check makes sure the button index below is within range before
                        // the button is read.
                        if (buttonsPanel != null && buttonsPanel.Controls.Count > global::ao.aan(7))
                        {
                            Button addButton = buttonsPanel.Controls[global::ao.aan(2)] as Button;
                            if (addButton != null)
                            {
                                // Sets the Visible state of this button from an ao.aan comparison.
                                addButton.Visible = global::ao.aan(2) != 0;
                            }
                        }
                        // A different child panel of the main panel, at index ao.aan(23), holds
                        // the OK button.
                        buttonsPanel = mainPanel.Controls[global::ao.aan(23)] as TableLayoutPanel;
                        if (buttonsPanel != null && buttonsPanel.Controls.Count > global::ao.aan(7))
                        {
                            Button okButton = buttonsPanel.Controls[global::ao.aan(2)] as Button;
                            if (okButton != null)
                            {
                                // This handler is attached after the ones set up by the base form,
                                // so it runs after them on the same click.
                                okButton.Click += new EventHandler(OkButton_Click);
                            }
                        }
                    }
                    return form;
                }

                /// <summary>
                /// Raises the owning options object's CollectionChanged event. Context.Instance
                /// must be a StructArrayOptions; any other owner makes the cast throw
                /// InvalidCastException.
                /// </summary>
                private void OkButton_Click(object sender, EventArgs e)
                {
                    // Copying the delegate to a local before the null check means a handler
                    // removed between the check and the call cannot cause a null call.
                    EventHandler handler = ((StructArrayOptions)Context.Instance).CollectionChanged;
                    if (handler != null)
                    {
                        handler(this, new EventArgs());
                    }
                }
            }

            /// <summary>
            /// Column list that describes itself to the property grid. It returns one descriptor
            /// per column instead of the collection's own properties. RefreshProperties.All makes
            /// the grid re-read every property after a change, so the descriptors are rebuilt.
            /// </summary>
            [Serializable]
            [RefreshProperties(RefreshProperties.All)]
            [Editor(typeof(GridColumnCollectionEditor), typeof(UITypeEditor))]
            public class GridColumnCollection : Collection<GridColumn>, ICustomTypeDescriptor
            {
                public GridColumnCollection()
                {
                }

                /// <summary>
                /// Builds a temporary column from node and checks it with Contains, which uses
                /// GridColumn.Equals. The result is true when any column's node has the same label,
                /// even if it is a different node object. A null node throws.
                /// </summary>
                public bool ContainsNode(TreeNode node)
                {
                    GridColumn column = new GridColumn(node);
                    return Contains(column);
                }

                /// <summary>
                /// This and the following TypeDescriptor calls pass an ao.aan comparison as
                /// TypeDescriptor's noCustomTypeDesc flag. When the flag is true, TypeDescriptor
                /// does not call back into this class's own descriptor methods, which would
                /// otherwise recurse.
                /// </summary>
                public string GetClassName()
                {
                    return TypeDescriptor.GetClassName(this, global::ao.aan(7) != 0);
                }

                public AttributeCollection GetAttributes()
                {
                    return TypeDescriptor.GetAttributes(this, global::ao.aan(7) != 0);
                }

                public string GetComponentName()
                {
                    return TypeDescriptor.GetComponentName(this, global::ao.aan(7) != 0);
                }

                public TypeConverter GetConverter()
                {
                    return TypeDescriptor.GetConverter(this, global::ao.aan(7) != 0);
                }

                public EventDescriptor GetDefaultEvent()
                {
                    return TypeDescriptor.GetDefaultEvent(this, global::ao.aan(7) != 0);
                }

                public PropertyDescriptor GetDefaultProperty()
                {
                    return TypeDescriptor.GetDefaultProperty(this, global::ao.aan(7) != 0);
                }

                public object GetEditor(Type editorBaseType)
                {
                    return TypeDescriptor.GetEditor(this, editorBaseType, global::ao.aan(7) != 0);
                }

                public EventDescriptorCollection GetEvents(Attribute[] attributes)
                {
                    return TypeDescriptor.GetEvents(this, attributes, global::ao.aan(7) != 0);
                }

                public EventDescriptorCollection GetEvents()
                {
                    return TypeDescriptor.GetEvents(this, global::ao.aan(7) != 0);
                }

                /// <summary>
                /// Every descriptor returned by GetProperties belongs to the collection itself, so
                /// the grid passes the collection as the component.
                /// </summary>
                public object GetPropertyOwner(PropertyDescriptor pd)
                {
                    return this;
                }

                /// <summary>
                /// When the caller passes an attribute filter, this returns the same per-column
                /// entries built by the overload without parameters.
                /// </summary>
                public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
                {
                    return GetProperties();
                }

                /// <summary>
                /// Creates one GridColumnCollectionPropertyDescriptor for each column, in list
                /// order. The descriptors are created new on every call, so their names reflect the
                /// current column texts and nodes.
                /// </summary>
                public PropertyDescriptorCollection GetProperties()
                {
                    PropertyDescriptorCollection properties = new PropertyDescriptorCollection(null);
                    for (int index = global::ao.aan(2); index < Count; index += global::ao.aan(7))
                    {
                        GridColumnCollectionPropertyDescriptor descriptor = new GridColumnCollectionPropertyDescriptor(this, base[index]);
                        properties.Add(descriptor);
                    }
                    return properties;
                }
            }

            /// <summary>
            /// Shows one column as one entry in the property grid. The entry expands into the
            /// column's own properties through GridColumnConverter. The descriptor itself never
            /// replaces or resets the column.
            /// </summary>
            public class GridColumnCollectionPropertyDescriptor : PropertyDescriptor
            {
                private GridColumnCollection _collection;
                private GridColumn _item;

                /// <summary>
                /// The name passed to the base is taken from the column's ToString at construction
                /// time. The Name override below recomputes it on every call.
                /// </summary>
                public GridColumnCollectionPropertyDescriptor(GridColumnCollection p_coll, GridColumn p_item)
                    : base(p_item.ToString(), null)
                {
                    _collection = p_coll;
                    _item = p_item;
                }

                public override AttributeCollection Attributes
                {
                    get { return new AttributeCollection(null); }
                }

                public override bool CanResetValue(object component)
                {
                    return global::ao.aan(7) != 0;
                }

                public override Type ComponentType
                {
                    get { return _collection.GetType(); }
                }

                /// <summary>
                /// The grid shows the header text as the entry label, while Name uses ToString with
                /// the node label. A column whose text is empty therefore shows a blank label.
                /// </summary>
                public override string DisplayName
                {
                    get { return _item.Text; }
                }

                public override string Description
                {
                    get { return ""; }
                }

                /// <summary>
                /// Returns the stored column whatever component is passed in. Edits made in the
                /// grid change that column object directly.
                /// </summary>
                public override object GetValue(object component)
                {
                    return _item;
                }

                public override bool IsReadOnly
                {
                    get { return global::ao.aan(2) != 0; }
                }

                /// <summary>
                /// Recomputed from the column on every call, so it follows later changes to Text or
                /// Node.
                /// </summary>
                public override string Name
                {
                    get { return _item.ToString(); }
                }

                public override Type PropertyType
                {
                    get { return _item.GetType(); }
                }

                /// <summary>
                /// Does nothing. Reset requests from the grid leave the column unchanged.
                /// </summary>
                public override void ResetValue(object component)
                {
                }

                public override bool ShouldSerializeValue(object component)
                {
                    return global::ao.aan(7) != 0;
                }

                /// <summary>
                /// Does nothing. A column is changed only through its expanded properties, never by
                /// swapping in a new object.
                /// </summary>
                public override void SetValue(object component, object value)
                {
                }
            }

            /// <summary>
            /// Gives a row's collapsed text in the grid, which is the row's Text, and lets the grid
            /// expand the row.
            /// </summary>
            internal class GridRowConverter : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
                {
                    if (destType == typeof(string) && value is GridRow)
                    {
                        return ((GridRow)value).ToString();
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            /// <summary>
            /// Joins the row texts with the same al.aaj(5668) separator as the column summary.
            /// Empty texts are handled the same way: a separator is added only once the text is
            /// non-empty.
            /// </summary>
            internal class GridRowCollectionConverter : ExpandableObjectConverter
            {
                public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
                {
                    if (destType == typeof(string) && value is GridRowCollection)
                    {
                        string text = "";
                        foreach (GridRow row in (GridRowCollection)value)
                        {
                            if (text != "")
                            {
                                text += global::al.aaj(5668);
                            }
                            text += row.Text;
                        }
                        return text;
                    }
                    return base.ConvertTo(context, culture, value, destType);
                }
            }

            /// <summary>
            /// One grid row: its label and an optional text color for its cells.
            /// CellsForeColorEnabled decides whether that color is applied.
            /// </summary>
            [Serializable]
            [TypeConverter(typeof(GridRowConverter))]
            public class GridRow : ICloneable
            {
                private SerializableColor _CellsForeColor;
                public const string DEFAULT_ROW_TEXT_PREFIX = "Row";

                [Category("Row")]
                [NotifyParentProperty(true)]
                public string Text { get; set; }

                [Browsable(false)]
                public SerializableColor CellsForeColorEx
                {
                    get { return _CellsForeColor; }
                    set { _CellsForeColor = value; }
                }

                [Category("Row")]
                [XmlIgnore]
                public Color CellsForeColor
                {
                    get { return (Color)_CellsForeColor; }
                    set { _CellsForeColor = (SerializableColor)value; }
                }

                /// <summary>
                /// Flag that turns the row's cell text color on or off. It is copied with the other
                /// properties when a row is cloned.
                /// </summary>
                [Category("Row")]
                public bool CellsForeColorEnabled { get; set; }

                /// <summary>
                /// Sets the cell color field directly to black and sets the enabled flag from an
                /// ao.aan comparison.
                /// </summary>
                public GridRow()
                {
                    Text = "";
                    _CellsForeColor = (SerializableColor)Color.Black;
                    CellsForeColorEnabled = global::ao.aan(2) != 0;
                }

                /// <summary>
                /// Creates the row that the row editor's OK button and GridRowCollection.AddFirst
                /// insert. Its label comes from al.aaj(5560).
                /// </summary>
                public static GridRow CreateFirst()
                {
                    return new GridRow
                    {
                        Text = global::al.aaj(5560),
                        CellsForeColor = Color.Black,
                        CellsForeColorEnabled = global::ao.aan(2) != 0
                    };
                }

                /// <summary>
                /// Returns Text through a StringBuilder. A null Text gives an empty string.
                /// </summary>
                public override string ToString()
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append(Text);
                    return sb.ToString();
                }

                /// <summary>
                /// Starts from the parameterless constructor's defaults and copies every property
                /// by reflection, with no exclusions.
                /// </summary>
                public object Clone()
                {
                    GridRow copy = new GridRow();
                    global::Reflection.CopyProperties(this, copy, null);
                    return copy;
                }
            }

            /// <summary>
            /// Property-grid editor for the row list. It labels each newly added row and makes sure
            /// at least one row exists after OK.
            /// </summary>
            public class GridRowCollectionEditor : CollectionEditor
            {
                public GridRowCollectionEditor(Type type)
                    : base(type)
                {
                }

                /// <summary>
                /// Finds the Add and OK buttons by position, as the column editor does. Here the
                /// Add button is kept visible and gets an extra handler.
                /// </summary>
                protected override CollectionForm CreateCollectionForm()
                {
                    CollectionForm form = base.CreateCollectionForm();
                    TableLayoutPanel mainPanel = form.Controls[global::ao.aan(2)] as TableLayoutPanel;
                    if (mainPanel != null)
                    {
                        TableLayoutPanel buttonsPanel = mainPanel.Controls[global::ao.aan(7)] as TableLayoutPanel;
                        if (buttonsPanel != null && buttonsPanel.Controls.Count > global::ao.aan(7))
                        {
                            Button addButton = buttonsPanel.Controls[global::ao.aan(2)] as Button;
                            if (addButton != null)
                            {
                                // This handler runs after the base form's own Add handler, which
                                // is attached earlier.
                                addButton.Click += new EventHandler(AddButton_Click);
                            }
                        }
                        buttonsPanel = mainPanel.Controls[global::ao.aan(23)] as TableLayoutPanel;
                        if (buttonsPanel != null && buttonsPanel.Controls.Count > global::ao.aan(7))
                        {
                            Button okButton = buttonsPanel.Controls[global::ao.aan(2)] as Button;
                            if (okButton != null)
                            {
                                okButton.Click += new EventHandler(OkButton_Click);
                            }
                        }
                    }
                    return form;
                }

                /// <summary>
                /// Relabels a row after Add is clicked. Any exception, such as an out-of-range
                /// index when the list is empty, is caught and ignored, so the click never fails.
                /// </summary>
                private void AddButton_Click(object sender, EventArgs e)
                {
                    try
                    {
                        StructArrayOptions options = (StructArrayOptions)Context.Instance;
                        int count = options.GridRows.Count;
                        // The label is the al.aaj(5557) prefix followed by the row count. With
                        // three rows the row at index count minus ao.aan(7) gets the prefix
                        // followed by "3".
                        options.GridRows[count - global::ao.aan(7)].Text = global::al.aaj(5557) + count.ToString();
                    }
                    catch (Exception)
                    {
                    }
                }

                /// <summary>
                /// After the user confirms, an empty row list gets one first row before
                /// CollectionChanged is raised. Listeners therefore never see a grid with no rows
                /// from this editor.
                /// </summary>
                private void OkButton_Click(object sender, EventArgs e)
                {
                    StructArrayOptions options = (StructArrayOptions)Context.Instance;
                    // Only an empty list is changed. Existing rows and their order are kept.
                    if (options.GridRows.Count == 0)
                    {
                        options.GridRows.Add(GridRow.CreateFirst());
                    }
                    EventHandler handler = options.CollectionChanged;
                    if (handler != null)
                    {
                        handler(this, new EventArgs());
                    }
                }
            }

            /// <summary>
            /// Row list that describes itself to the property grid, with one descriptor per row. It
            /// is built the same way as GridColumnCollection.
            /// </summary>
            [Serializable]
            [RefreshProperties(RefreshProperties.All)]
            [Editor(typeof(GridRowCollectionEditor), typeof(UITypeEditor))]
            public class GridRowCollection : Collection<GridRow>, ICustomTypeDescriptor
            {
                public GridRowCollection()
                {
                }

                /// <summary>
                /// Appends the row from GridRow.CreateFirst. Nothing checks whether such a row is
                /// already present, so a second call adds a duplicate.
                /// </summary>
                public void AddFirst()
                {
                    GridRow row = GridRow.CreateFirst();
                    Add(row);
                }

                /// <summary>
                /// This and the following TypeDescriptor calls pass the noCustomTypeDesc flag,
                /// which stops them calling back into these overrides.
                /// </summary>
                public string GetClassName()
                {
                    return TypeDescriptor.GetClassName(this, global::ao.aan(7) != 0);
                }

                public AttributeCollection GetAttributes()
                {
                    return TypeDescriptor.GetAttributes(this, global::ao.aan(7) != 0);
                }

                public string GetComponentName()
                {
                    return TypeDescriptor.GetComponentName(this, global::ao.aan(7) != 0);
                }

                public TypeConverter GetConverter()
                {
                    return TypeDescriptor.GetConverter(this, global::ao.aan(7) != 0);
                }

                public EventDescriptor GetDefaultEvent()
                {
                    return TypeDescriptor.GetDefaultEvent(this, global::ao.aan(7) != 0);
                }

                public PropertyDescriptor GetDefaultProperty()
                {
                    return TypeDescriptor.GetDefaultProperty(this, global::ao.aan(7) != 0);
                }

                public object GetEditor(Type editorBaseType)
                {
                    return TypeDescriptor.GetEditor(this, editorBaseType, global::ao.aan(7) != 0);
                }

                public EventDescriptorCollection GetEvents(Attribute[] attributes)
                {
                    return TypeDescriptor.GetEvents(this, attributes, global::ao.aan(7) != 0);
                }

                public EventDescriptorCollection GetEvents()
                {
                    return TypeDescriptor.GetEvents(this, global::ao.aan(7) != 0);
                }

                public object GetPropertyOwner(PropertyDescriptor pd)
                {
                    return this;
                }

                /// <summary>
                /// When the caller passes an attribute filter, this returns the same per-row entries
                /// built by the overload without parameters.
                /// </summary>
                public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
                {
                    return GetProperties();
                }

                /// <summary>
                /// Creates a new descriptor for each row, in list order, every time the grid asks.
                /// </summary>
                public PropertyDescriptorCollection GetProperties()
                {
                    PropertyDescriptorCollection properties = new PropertyDescriptorCollection(null);
                    for (int index = global::ao.aan(2); index < Count; index += global::ao.aan(7))
                    {
                        GridRowCollectionPropertyDescriptor descriptor = new GridRowCollectionPropertyDescriptor(this, base[index]);
                        properties.Add(descriptor);
                    }
                    return properties;
                }
            }

            /// <summary>
            /// Shows one row as an expandable grid entry. GetValue returns the stored row, and
            /// SetValue and ResetValue do nothing.
            /// </summary>
            public class GridRowCollectionPropertyDescriptor : PropertyDescriptor
            {
                private GridRowCollection _collection;
                private GridRow _item;

                public GridRowCollectionPropertyDescriptor(GridRowCollection p_collection, GridRow p_item)
                    : base(p_item.ToString(), null)
                {
                    _collection = p_collection;
                    _item = p_item;
                }

                public override AttributeCollection Attributes
                {
                    get { return new AttributeCollection(null); }
                }

                public override bool CanResetValue(object component)
                {
                    return global::ao.aan(7) != 0;
                }

                public override Type ComponentType
                {
                    get { return _collection.GetType(); }
                }

                /// <summary>
                /// The entry label is the row's Text. The name is fixed from ToString when the
                /// descriptor is created.
                /// </summary>
                public override string DisplayName
                {
                    get { return _item.Text; }
                }

                public override string Description
                {
                    get { return ""; }
                }

                /// <summary>
                /// The component argument is ignored. The same row object is always returned, so
                /// grid edits change it directly.
                /// </summary>
                public override object GetValue(object component)
                {
                    return _item;
                }

                public override bool IsReadOnly
                {
                    get { return global::ao.aan(2) != 0; }
                }

                public override string Name
                {
                    get { return _item.ToString(); }
                }

                public override Type PropertyType
                {
                    get { return _item.GetType(); }
                }

                public override void ResetValue(object component)
                {
                }

                public override bool ShouldSerializeValue(object component)
                {
                    return global::ao.aan(7) != 0;
                }

                /// <summary>
                /// Does nothing. A row is changed only through its own expanded properties.
                /// </summary>
                public override void SetValue(object component, object value)
                {
                }
            }
        }
    }
}
