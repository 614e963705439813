/*
 * Configuration of the Single Parameter form, which adds nothing to FormConfigBase beyond its
 * title and a static MenuInfo built from the default title and the afh resource.
 */
using System;
using CommonLib;


namespace MyApp.FormConfig
{
    [Serializable]
    public class FormConfigSingleParameter : FormConfigBase
    {
        public static MenuInfo MyMenuInfo = new MenuInfo(_DEFAULT_TITLE,global::MyApp.Properties.Resources.afh);

        protected const string _DEFAULT_TITLE = "Single Parameter";

        public FormConfigSingleParameter()
        {
        }

        public FormConfigSingleParameter(int form_id, string page_key,int p_container_width): base(form_id, page_key,p_container_width)
        {
            Title = "Single Parameter";
        }
    }
}
