/*
 * Builds a table view of tree nodes on ObjectListView, where each row is a node and seven columns
 * read its label, physical value, unit, comment and integer, hex and binary forms.
 * ColumnPropCollection holds the default column layout in an order that must match its ColumnIndex
 * enum. CreateColumns, EditMode and the index helpers all address columns by those enum values.
 * The constructor builds the columns first, then loads the nodes, then applies any saved column
 * state. Subclasses set their name, row colour and whether the value columns can be edited.
 */
namespace MyApp.BaseForm.Controls
{
    #region IMPORTS
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Drawing;
    using BrightIdeasSoftware;
    using ASAP2Lib;
    using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;
    using TreeNodes = ASAP2Lib.ASAP2_SectionsForm.TreeNodes;
    #endregion

    public abstract class BaseListControl : FastObjectListView
    {
        #region NESTED
        /// <summary>
        /// Serializable, deep-cloneable list of column defaults, in which entry i describes the
        /// column at ColumnIndex i.
        /// </summary>
        [Serializable]
        public class ColumnPropCollection : 
            List<ColumnProp>, ICloneable

        {
            // has to be adapted if number of list columns changes
            // oder constants have to be modified
            public enum ColumnIndex
            {
                LABEL = 0,
                PHYSICAL,
                UNIT,
                COMMENT,
                INT,
                HEX,
                BIN,
                /// <summary>
                /// Not a column: its value, 7, is the number of columns and the count IsValid
                /// expects.
                /// </summary>
                __COUNT__,
            }

            /// <summary>
            /// True only when the list holds exactly one entry per column, seven in all; a
            /// collection built with init false stays invalid until entries are added.
            /// </summary>
            public bool IsValid()
            {
                // has to be adapted if above enum changes
                return this.Count == (int)ColumnIndex.__COUNT__;
            }

            /// <summary>
            /// Appends the seven defaults in ColumnIndex order, each with Pos equal to its enum
            /// value. Calling it on a filled list appends another seven, and IsValid then returns
            /// false. Only Label, Physical and Unit start visible; the rest are hidden but kept.
            /// </summary>
            public void Init()
            {
                this.Add(new ColumnProp(
                    Constants.Physical.LABEL,
                    128,
                    0,
                    true,
                    HorizontalAlignment.Left));

                // This name must equal PHYS_COL_NAME for IsEditableColumn and IsPhysColumn to
                // recognise the column; likewise "INT" and "HEX" below match INT_COL_NAME and
                // HEX_COL_NAME.
                this.Add(new ColumnProp(
                    PHYS_COL_NAME,
                    57,
                    1,
                    true,
                    HorizontalAlignment.Right));

                this.Add(new ColumnProp(
                    "UNIT",
                    57,
                    ( int ) ColumnIndex.UNIT,
                    true,
                    HorizontalAlignment.Left));

                this.Add(new ColumnProp(
                    "COMMENT",
                    57,
                    ( int ) ColumnIndex.COMMENT,
                    false,
                    HorizontalAlignment.Left));

                this.Add(new ColumnProp(
                    "INT",
                    57,
                    4,
                    false,
                    HorizontalAlignment.Right));

                this.Add(new ColumnProp(
                    "HEX",
                    57,
                    5,
                    false,
                    HorizontalAlignment.Right));

                this.Add(new ColumnProp(
                    "BIN",
                    57,
                    6,
                    false,
                    HorizontalAlignment.Right));
            }

            /// <summary>
            /// With init false the list starts empty, which Clone relies on so the copy does not
            /// end up holding the defaults plus the cloned entries.
            /// </summary>
            public ColumnPropCollection(bool init)
            {
                if (init) { this.Init(); };
            }

            /// <summary>
            /// Deep copy: each ColumnProp is cloned, so changing a width in the copy leaves the
            /// original untouched.
            /// </summary>
            public object Clone()
            {
                ColumnPropCollection newinstance = new ColumnPropCollection(false);
                foreach(ColumnProp cp in this)
                {
                    newinstance.Add((ColumnProp)(cp.Clone()));
                };
                return newinstance;
            }
        }

        /// <summary>
        /// One column's default name, width in pixels, position, visibility and text alignment.
        /// </summary>
        [Serializable]
        public class ColumnProp : ICloneable
        {
            public string Name
            {
                get;
                set;
            }

            public int Width
            {
                get;
                set;
            }

            public int Pos
            {
                get;
                set;
            }

            public bool Visible
            {
                get;
                set;
            }

            public HorizontalAlignment TextAlign
            {
                get;
                set;
            }

            /// <summary>
            /// Needed by the object initializer in Clone.
            /// </summary>
            public ColumnProp()
            {

            }

            public ColumnProp(string p_name, int p_width, int p_pos, bool p_visible, HorizontalAlignment p_text_align)
            {
                this.Name = p_name;
                this.Width = p_width;
                this.Pos = p_pos;
                this.Visible = p_visible;
                this.TextAlign = p_text_align;
            }

            /// <summary>
            /// Copies all five properties, which are a string and value types, so the copy shares
            /// nothing mutable with the original.
            /// </summary>
            public object Clone()
            {
                return new ColumnProp() { Name = this.Name, Width = this.Width, Pos = this.Pos, Visible = this.Visible, TextAlign = this.TextAlign };
            }
        }
        #endregion

        #region CONST
        public const int LIST_HEADER_HEIGHT = 26;

        public const int EST_HEIGHT_EXTRA = 10;

        public const string PHYS_COL_NAME = "Physical";

        public const string INT_COL_NAME = "INT";

        public const string HEX_COL_NAME = "HEX";
        #endregion

        #region static
        /// <summary>
        /// Matches by exact, case-sensitive name, so "Physical", "INT" and "HEX" return true while
        /// "hex" or "UNIT" return false. These are the same three columns that EditMode toggles.
        /// </summary>
        public static bool IsEditableColumn(string col_name)
        {
            if (col_name == PHYS_COL_NAME)
            {
                return true;
            }
            if (col_name == INT_COL_NAME)
            {
                return true;
            }
            if (col_name == HEX_COL_NAME)
            {
                return true;
            }
            return false;
        }

        public static bool IsPhysColumn(string col_name)
        {
            if(col_name == PHYS_COL_NAME)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reads the text of the active cell editor. Only an editor whose type is exactly TextBox,
        /// ComboBox or NumericUpDown is read, so a subclass of these or any other control yields an
        /// empty string.
        /// </summary>
        public static string GetItemControlText(CellEditEventArgs e)
        {
            string s = "";
            if(e.Control.GetType() == typeof(TextBox))
            {
                s = (( TextBox ) ( e.Control )).Text;
            }
            else
            {
                if(e.Control.GetType() == typeof(ComboBox))
                {
                    s = (( ComboBox ) ( e.Control )).Text;
                }
                else
                {
                    if (e.Control.GetType() == typeof(NumericUpDown))
                    {
                        s = (( NumericUpDown ) ( e.Control )).Text;
                    };
                };
            };
            return s;
        }
        #endregion

        #region LAYOUT
        /// <summary>
        /// Adds 3 pixels to the row height the list actually uses, so an effective height of 17
        /// gives 20.
        /// </summary>
        public int GetRowHeight()
        {
            return this.RowHeightEffective + 3;
        }
        #endregion

        #region CONSTRUCTION
        /// <summary>
        /// Order matters: CreateColumns must run before SetObjects and RestoreState, since both
        /// work on the columns it creates. Later assignments win, and subclasses can change any of
        /// these settings after this constructor returns.
        /// </summary>
        public BaseListControl( TreeNodes p_items, byte[] p_list_state )
        {
            this.Visible = true;
            this.AutoSize = false;
            this.Dock = DockStyle.Fill;
            this.Padding = new Padding( 4 );
            this.Font = new Font( Constants.Physical.FONT_5, 10.0f, FontStyle.Regular, GraphicsUnit.Pixel );
            this.FullRowSelect = true;
            this.IsSimpleDragSource = true;
            this.UseCellFormatEvents = true;
            this.ShowGroups = false;
            this.DoubleBuffered = true;
            this.CreateColumns();
            this.UseTranslucentHotItem = false;
            this.UseHotItem = true;
            this.FullRowSelect = true;
            this.UseAlternatingBackColors = true;
            this.AlternateRowBackColor = Color.FromArgb( 255, 235, 235 );
            this.UseHotItem = true;
            this.UseTranslucentSelection = true;
            // Overrides the false set a few lines above, so the translucent hot item ends up on.
            this.UseTranslucentHotItem = true;
            this.FullRowSelect = true;
            this.UseExplorerTheme = true;
            this.AddDecoration( new EditingCellBorderDecoration( true ) );
            // With EditMode on, one click on a Physical, INT or HEX cell opens its editor.
            this.CellEditActivation = CellEditActivateMode.SingleClick;
            this.SelectColumnsMenuStaysOpen = true;
            this.SelectColumnsOnRightClickBehaviour = ColumnSelectBehaviour.InlineMenu;
            this.AllowColumnReorder = true;
            this.DragSource = new SimpleDragSource();
            // Lets dropped rows be rearranged in the list; DisableDragDrop removes this together
            // with the drag source.
            this.DropSink = new RearrangingDropSink( true );
            this.SetObjects( p_items );
            this.BorderStyle = BorderStyle.None;
            this.DisabledItemStyle = new SimpleItemStyle();
            this.DisabledItemStyle.ForeColor = Color.LightGray;
            this.UseHyperlinks = true;
            // restore users column settings
            if(p_list_state != null)
            {
                // Applied last so the saved column settings replace the defaults from
                // CreateColumns; a null state keeps the defaults.
                this.RestoreState( p_list_state );
            };
        }

        /// <summary>
        /// Clears the drag source and drop sink set by the constructor, turning off both dragging
        /// rows and rearranging them by drop.
        /// </summary>
        public void DisableDragDrop()
        {
            this.DragSource = null;
            this.DropSink = null;
        }

        // has to be adapted if subclasses differ concerning this approach
        private void CreateColumns()
        {
            // Always starts from the built-in defaults; the user's saved settings are applied
            // later by RestoreState in the constructor.
            ColumnPropCollection cpc = new ColumnPropCollection( true );
            //
            this.AllColumns.Clear();
            foreach(ColumnProp cp in cpc)
            {
                // Every column starts read-only and unsortable, and EditMode later opens up the
                // value columns.
                OLVColumn column = new OLVColumn();
                column.Text = cp.Name;
                column.Name = cp.Name;
                column.IsEditable = false;
                column.Width = cp.Width;
                column.TextAlign = cp.TextAlign;
                column.IsVisible = cp.Visible;
                column.Sortable = false;
                //
                this.Columns.Add( column );
                // Each column goes into both collections, and AllColumns keeps every column,
                // hidden or not, which is what EditMode indexes.
                this.AllColumns.Add( column );
            };
            // getter
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.LABEL ] )).AspectGetter = delegate(object obj)
            {
                // The getters are looked up by ColumnIndex in Columns before RebuildColumns, while
                // Columns still holds all seven columns in Init order. Each getter casts the row
                // to TreeNode and returns an empty string for a null row.
                if (obj != null)
                {
                    return ((TreeNode)obj).LabelText;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.PHYSICAL ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).Value;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.UNIT ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).Unit;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.COMMENT ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).Comment;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.INT ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).IntValue;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.HEX ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).HexValue;
                }
                return String.Empty;
            };
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.BIN ] )).AspectGetter = delegate (object obj)
            {
                if (obj != null)
                {
                    return ((TreeNode)obj).BinValue;
                }
                return String.Empty;
            };
            // commit changes
            this.RebuildColumns();
        }

        /// <summary>
        /// The getter reads only the Physical column's flag, while the setter switches Physical,
        /// INT and HEX together. AllColumns is used so the hidden INT and HEX columns still change.
        /// </summary>
        public bool EditMode
        {
            get
            {
                return this.AllColumns[ (int)ColumnPropCollection.ColumnIndex.PHYSICAL ].IsEditable;
            }
            set
            {
                this.AllColumns[ ( int ) ColumnPropCollection.ColumnIndex.PHYSICAL ].IsEditable = value;
                this.AllColumns[ ( int ) ColumnPropCollection.ColumnIndex.INT ].IsEditable = value;
                this.AllColumns[ (int)ColumnPropCollection.ColumnIndex.HEX ].IsEditable = value;
            }
        }

        /// <summary>
        /// Returns 1, the Physical position in ColumnIndex and in AllColumns.
        /// </summary>
        public int PhysicalColumnIndex()
        {
            return ( int ) ColumnPropCollection.ColumnIndex.PHYSICAL;
            // has to be the index of the column "Physical"
        }

        /// <summary>
        /// Returns 3, the Comment position in ColumnIndex.
        /// </summary>
        public int CommentColumnIndex()
        {
            return (int)ColumnPropCollection.ColumnIndex.COMMENT;
        }

        /// <summary>
        /// Appends the nodes whose Visible is true to the current rows rather than replacing them,
        /// and an empty collection adds nothing.
        /// </summary>
        public void AddVisibleObjects(TreeNodes items)
        {
            foreach (TreeNode tn in items)
            {
                if (tn.Visible)
                {
                    this.AddObject( tn );
                }
            }
        }

        /// <summary>
        /// Width 0 hides the column's content while leaving the column in place.
        /// </summary>
        public void HideLabelColumn()
        {
            (( OLVColumn ) ( this.Columns[ ( int ) ColumnPropCollection.ColumnIndex.LABEL ] )).Width = 0;
        }
        #endregion
    } // class BaseListControl : FastObjectListView
} // namespace MyApp.BaseForm.Controls
