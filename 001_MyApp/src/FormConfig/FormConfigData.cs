/*
 * Configures a data list page beyond FormConfigBase: column widths, an opaque list state byte
 * array, an upgrade counter and the list font. The font defaults lazily to 16 pixels. The full
 * constructor sets the title, the default font and an empty state, and Clone copies these extra
 * fields onto the base clone.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;

using CommonLib;
using System.Drawing;

namespace MyApp.FormConfig
{
    [Serializable()]
    public class FormConfigData : FormConfigBase
    {

        protected const string _DEFAULT_TITLE = "Data List";

        #region defines

        [Category("Options"), Browsable(false), NotifyParentProperty(true)]
        public Int32 ListUpgradeValue { get; set; }

        public List<Double> ColumnsWidth { get; set; }

        public byte[] ListState { get; set; }

        SerializableFont _ListFont;
        internal SerializableFont defaultListFont()
        {
            return new SerializableFont(new Font("微软雅黑", 16, FontStyle.Regular, GraphicsUnit.Pixel));
        }
        /// <summary>
        /// The getter recreates the default font whenever the field is null, so ListFont never
        /// reads as null.
        /// </summary>
        public SerializableFont ListFont { get { return _ListFont ?? (_ListFont = defaultListFont()); } set { _ListFont = value; } }

        #endregion

        #region  构造虚类

        public FormConfigData()
            : base()
        {
        }

        public FormConfigData(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            this.Title = _DEFAULT_TITLE;

            ListFont = defaultListFont();
            // An empty array rather than null gives new pages a defined, empty state.
            ListState = new byte[0];
        }



        public override object Clone()
        {
            FormConfigData new_fm = (FormConfigData)base.Clone();

            if (ListFont != null)
                new_fm.ListFont.FontValue = (Font)ListFont.FontValue.Clone();
            // Arrays and lists are assigned by reference, so the clone and this object share the
            // same ListState array and ColumnsWidth list.
            new_fm.ListState = ListState;
            new_fm.ListUpgradeValue = ListUpgradeValue;
            new_fm.ColumnsWidth = ColumnsWidth;

            return new_fm;
        }

        #endregion
    }
}
