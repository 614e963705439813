/*
 * Stores the settings of a parameter list form: a list font created lazily as 10-pixel bold
 * Verdana, column widths, a byte array of list state and a hidden integer, all added to
 * FormConfigBase and carried into clones.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using CommonLib;


namespace MyApp.FormConfig
{
    [Serializable]
    public class FormConfigParameter : FormConfigBase
    {

        protected const string _DEFAULT_TITLE = "Parameters List";
        private SerializableFont _ListFont;

        [Category("Options"), NotifyParentProperty(true),Browsable(false)]
        public int ListUpgradeValue
        {
            get;
            set;
        }
        public List<double> ColumnsWidth { get; set; }
        public byte[] ListState { get; set; }

        internal SerializableFont CreateFont() { return new SerializableFont(new System.Drawing.Font("Verdana",10, System.Drawing.FontStyle.Bold,System.Drawing.GraphicsUnit.Pixel)); }
	    /// <summary>Gets the font selected by the user.</summary>
	    public SerializableFont ListFont { get { return _ListFont ?? (_ListFont=CreateFont()); } set { _ListFont = value; } }
 

        public FormConfigParameter()
        {
        }

        public FormConfigParameter(int form_id, string page_key,int p_container_width): base(form_id, page_key,p_container_width)
        {
            Title = "Parameters List";
            this.ListFont = CreateFont();
            // A new 2-byte array of zeros; ColumnsWidth gets no value here and stays null until
            // assigned.
            this.ListState = new byte[2];
        }

        public override object Clone()
        {
            FormConfigParameter o = (FormConfigParameter)base.Clone();
            if (this.ListFont != null)
            {
                o.ListFont.FontValue = (System.Drawing.Font)this.ListFont.FontValue.Clone();
            }
            // ListState and ColumnsWidth are assigned by reference, so the clone and this instance
            // share one array and one list; the font, by contrast, gets a cloned Font object.
            o.ListState = this.ListState;
            o.ListUpgradeValue = this.ListUpgradeValue;
            o.ColumnsWidth = this.ColumnsWidth;
            return o;
        }
    }
}
