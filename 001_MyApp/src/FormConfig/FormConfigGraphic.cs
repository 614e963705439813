/*
 * Configures a graphic page that adds nothing to FormConfigBase beyond its default title and a
 * menu entry.
 */
using System;
using System.Xml.Serialization;

using MyApp.Properties;

namespace MyApp.FormConfig
{
    [Serializable()]
    public class FormConfigGraphic : FormConfigBase
    {

        protected const string _DEFAULT_TITLE = "Graphic";

        #region  构造虚类

        public FormConfigGraphic()
            : base()
        {
        }

        public FormConfigGraphic(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            this.Title = _DEFAULT_TITLE;

        }

        #endregion

        /// <summary>
        /// Pairs the title with the Graphic resource image; it is created once, at type
        /// initialisation.
        /// </summary>
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE, MyApp.Properties.Resources.Graphic);
    }
}
