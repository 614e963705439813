namespace MyApp.FormConfig
{
    /// <summary>Settings of the OBD request table form: one VAL_BLK characteristic of OBD request records.</summary>
    public class FormConfigObdRequestTable : FormConfigBase
    {
        public static new MenuInfo MyMenuInfo = new MenuInfo("OBD Request Table");

        public FormConfigObdRequestTable() : base() { }

        public FormConfigObdRequestTable(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width) { }
    }
}
