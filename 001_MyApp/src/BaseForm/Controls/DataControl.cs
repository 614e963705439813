/*
 * Read-only list of data nodes: the shared list control under its own name and alternate-row
 * colour, with editing switched off.
 */
namespace MyApp.BaseForm.Controls
{
    #region IMPORTS
    using System.Windows.Forms;
    using System.Drawing;
    using BrightIdeasSoftware;
    using ASAP2Lib;
    using TreeNodes = ASAP2Lib.ASAP2_SectionsForm.TreeNodes;
    #endregion

    public class DataControl : BaseListControl
    {
        public DataControl( TreeNodes p_items, byte[] p_list_state ) : base( p_items, p_list_state )
        {
            // overrides
            this.Name = Constants.Physical.FORM_K;
            this.AlternateRowBackColor = Color.FromArgb(240, 235, 240);
            // Runs after the base constructor has built the columns, so Physical, INT and HEX stay
            // read-only.
            this.EditMode = false;
        }
    } // public class DataControl: BaseListControl
} // namespace MyApp.BaseForm.Controls
