/*
 * Shows a settings object in a PropertyGrid and reports both grid edits and the object's
 * CollectionChanged through one OptionsChanged event that carries the whole object.
 */
using System;
using System.Windows.Forms;
using MyApp.FormConfig;

namespace MyApp.Forms
{
	public partial class WindowOptionsForm : Form
	{
        public IFormConfigOptions CurrentObject;

		public WindowOptionsForm(object o)
		{
            InitializeComponent();

            // The argument must implement IFormConfigOptions; otherwise the cast yields null and
            // the subscription below throws.
            this.CurrentObject = o as IFormConfigOptions;

            this.CurrentObject.CollectionChanged += CurrentObject_CollectionChanged;

        }

        private void OptionForm_Load(object sender, EventArgs e)
        {
            // The grid is bound at Load, and its edits then write straight into CurrentObject.
            this.propertyGrid.SelectedObject = this.CurrentObject;
        }

        private void OptionForm_KeyUp(object sender, KeyEventArgs e)
        {
            var keyCode = e.KeyCode;
        }

        /// <summary>
        /// Passes the whole CurrentObject, not the single changed item, so listeners read all of
        /// the settings again.
        /// </summary>
        private void propertyGrid_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            if( OptionsChanged != null)
            {
                OptionsChanged(this, new OptionsChangedEventArgs(this.CurrentObject));
            }
        }

        private void CurrentObject_CollectionChanged(object sender, EventArgs e)
        {
            if (OptionsChanged != null)
            {
                OptionsChanged(this, new OptionsChangedEventArgs(this.CurrentObject));
            }
        }

    }
}
