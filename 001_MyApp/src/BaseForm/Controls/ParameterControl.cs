/*
 * Editable list of parameter nodes: the shared list control under its own name and alternate-row
 * colour, with value editing switched on.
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

    public class ParameterControl : BaseListControl
    {
        public ParameterControl( TreeNodes p_items, byte[] p_list_state ) : base( p_items, p_list_state )
        {
            // overrides
            this.Name = Constants.Physical.FORM_P;
            this.AlternateRowBackColor = Color.FromArgb(255, 235, 235);
            // Set after the base constructor built the columns, making Physical, INT and HEX
            // editable with a single click.
            this.EditMode = true;
        }
    } // public class ParameterControl : BaseListControl
} // namespace MyApp.BaseForm.Controls
