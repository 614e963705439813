/*
 * Finds form configuration classes and their matching form classes by reflection, pairs them into
 * CompItem records, and builds instances of them on request. Load reads every DLL in the
 * application folder and adds the assemblies already loaded in the AppDomain. It keeps each
 * concrete FormConfigBase subclass that has a MyMenuInfo static field and exactly one concrete
 * BaseForm subclass with the matching name. The result is stored once in the static CompItems
 * field when CompHelper's static fields are initialized. CompItemCollection looks items up by
 * StandardType or by type name, and CompItem creates both objects through constructors with fixed
 * argument lists.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Collections;

namespace MyApp.Comp
{
    public class CompHelper
    {
        /// <summary>
        /// Each name, prefixed with ".FormConfig", becomes a lookup key in CompItemCollection.Find.
        /// </summary>
        public enum StandardType {Data, Parameter, MapNumeric,Graphic}
        /// <summary>
        /// Used both to derive a form's class name from its config class name and to build Find
        /// keys.
        /// </summary>
        public const string FORM_CONFIG_SUFFIX = "FormConfig";
        //Typeから定数フィールドを取得
        private static FieldInfo[] GetConstants(System.Type type)
        {
            ArrayList constants = new ArrayList();

            FieldInfo[] fieldInfos = type.GetFields(
                // べんりな BindingFlags.FlattenHierarchy を含めると継承先のフィールドも含まれてしまう
                BindingFlags.Public | BindingFlags.Static);

            foreach (FieldInfo fi in fieldInfos)
            {
                // A const field is literal and not init-only, whereas a static readonly field is
                // init-only and not literal, so only consts pass.
                if (fi.IsLiteral && !fi.IsInitOnly)
                    constants.Add(fi);
            }

            return (FieldInfo[])constants.ToArray(typeof(FieldInfo));
        }
        //Typeからフィールドを取得
        public static object SearchFieldValue(System.Type type, string field_name)
        {
            // FlattenHierarchy adds public static fields inherited from base classes to the
            // search.
            FieldInfo[] fieldInfos = type.GetFields(BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy);
            foreach (FieldInfo fi in fieldInfos)
            {
                if (fi.Name == field_name) {
                    // Returns the first public static field with this exact name, whether const or
                    // not, the type's own before an inherited one (a config without its own menu
                    // entry gets the hidden one of FormConfigBase); null when absent.
                    return fi.GetValue(null);
                }
            }
            // Load reads null as "no menu entry" and skips the type.
            return null;
        }
        /// <summary>
        /// 基本フォーム設定で基本フォームの実装を検索し、実装してリストに格納
        /// </summary>
        /// <returns></returns>
        public static CompItemCollection Load()
        {
            // The same assembly can appear here twice, once from the folder and once from the
            // AppDomain; the Contains check below stops it from being added twice.
            List<Assembly> live_assys = new List<Assembly>();
            
            // A file that is not a managed assembly is skipped; any other failure here stops reading
            // the remaining files but keeps those already loaded;
            // the message is shown and the scan goes on with what was gathered.
            try
            {
                //基本フォールダからAssemblyを読み込み
                foreach (string path in Directory.GetFiles(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory),"*.dll"))
                {
                    try
                    {
                        // LoadFile loads from this exact path.
                        live_assys.Add(Assembly.LoadFile(path));
                    }
                    catch (BadImageFormatException)
                    {
                        // Not a managed assembly; go on with the next file.
                    }
                }
            }
            catch(Exception ex)
            {
                MessageBox.Show("FATAL Error:" + ex.Message);
            }

            //呼出し元外から取得したAssemblyも併せて取得
            live_assys.AddRange(AppDomain.CurrentDomain.GetAssemblies());

            // Items keep the order in which assemblies and types are scanned, and Find returns the
            // first match in that order.
            var comp_items = new CompItemCollection();

            foreach (var asm in live_assys)
            {
                //FormConfigBaseを継承したクラスだけを取得
                Type[] types;
                // An assembly whose dependencies are not all present still lists the types it could
                // load.
                try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(x => x != null).ToArray(); }
                // Abstract bases and interfaces are excluded, so only classes that can be
                // constructed are kept.
                foreach (Type t in types.Where(x => x.IsSubclassOf(typeof(FormConfig.FormConfigBase)) && x.IsClass && !x.IsAbstract).ToList())
                {
                    //StaticFieldからMenuInfoを取得する
                    object attr_obj = SearchFieldValue(t, "MyMenuInfo");
                    if (attr_obj != null) { 
                        //StaticFieldのオブジェクトもしくはタイトルからからフォーム名でソースを検索
                        var base_forms = types.Where(x => x.IsSubclassOf(typeof(BaseForm.BaseForm)) && x.IsClass && !x.IsAbstract && x.Name == t.Name.Replace(CompHelper.FORM_CONFIG_SUFFIX, "") + "Form").ToList();
                        // No match and several matches are both skipped; when a config's full name
                        // was already added from an earlier assembly, the earlier item is kept.
                        if (base_forms.Count == 1 && !comp_items.Contains(t.FullName))
                        {
                            // The assembly's full name is stored so that GetTypeNameString can
                            // build an assembly-qualified type name.
                            var item=new CompItem(asm.FullName, t.FullName);
                            // The cast throws InvalidCastException if MyMenuInfo holds some other
                            // type.
                            item.MenuInfo = (FormConfig.MenuInfo)attr_obj;
                            item.FormConfigType = t;
                            item.BaseFormType = base_forms[0];
                            comp_items.Add(item);
                        }

                    }
                }
            }
            return comp_items;
        }

        /// <summary>
        /// Load runs once here; later code reads this list and does not rescan.
        /// </summary>
        public static CompItemCollection CompItems = Load();
        }

    //格納用コレクション
    public class CompItemCollection : List<CompItem>
    {
        public CompItem Find(CompHelper.StandardType t) {
            // The key is "." + "FormConfig" plus the enum name, for example ".FormConfigGraphic",
            // found by substring in the full type name.
            return Find('.' + CompHelper.FORM_CONFIG_SUFFIX + t.ToString());
        }
        public CompItem Find(string form_config_name)
        {
            foreach (CompItem item in this)
            {
                // This is a substring match, unlike the exact comparison in Contains.
                if (item.FormConfigName.Contains(form_config_name)) return item;
            }
            return null;
        }
        public bool Contains(string form_config_name)
        {
            foreach (CompItem item in this)
            {
                if (item.FormConfigName == form_config_name) return true;
            }
            return false;
        }

        /// <summary>
        /// When no item matches, Find returns null and this call throws NullReferenceException.
        /// </summary>
        public FormConfig.IFormConfig CreateFormConfigInstance(CompHelper.StandardType std_type,int new_id,string selected_page_key,int p_container_width) { 
            return Find(std_type).CreateFormConfigInstance(new_id, selected_page_key,p_container_width);
        }
        public BaseForm.BaseForm CreateBaseFormInstance(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, FormConfig.IFormConfig form_config)
        {
            // The lookup uses the config object's runtime type, so the form built is the one
            // paired with that config class.
            return Find(form_config.GetType().FullName).CreateBaseFormInstance(p_current_asap2, send_to_page_max_value, form_config);
        }
    }

    //格納アイテム

    public class CompItem
    {
        private string _assembly_name;
        private string _form_config_name;
        private FormConfig.MenuInfo _menu_info;
        private System.Type _form_config_type;
        private System.Type _base_form_type;


        public string AssemblyName {
            get { return _assembly_name; }
            set { _assembly_name = value; }
        }
        public string FormConfigName
        {
            get { return _form_config_name; }
            set { _form_config_name = value; }
        }
        public FormConfig.MenuInfo MenuInfo
        {
            get { return _menu_info; }
            set { _menu_info = value; }
        }
        public System.Type FormConfigType
        {
            get { return _form_config_type; }
            set { _form_config_type = value; }
        }
        public System.Type BaseFormType
        {
            get { return _base_form_type; }
            set { _base_form_type = value; }
        }
        /// <summary>
        /// MenuInfo and both Type properties are left null here and are set by Load after
        /// construction.
        /// </summary>
        public CompItem(string assembly_name, string form_config_name)
        {
            this.AssemblyName=assembly_name;
            this.FormConfigName=form_config_name;
        }
        public string GetTypeNameString()
        {
            // This produces "Namespace.TypeName, AssemblyFullName", the assembly-qualified form
            // that Type.GetType accepts.
            return FormConfigName + ", " + AssemblyName;
        }
        public FormConfig.IFormConfig CreateFormConfigInstance(int new_id, string selected_page_key, int p_container_width) { 
            // The constructor is chosen by the argument types (int, string, int); if the type has
            // no such constructor, Activator throws MissingMethodException.
            return (FormConfig.IFormConfig)Activator.CreateInstance(FormConfigType, new object[] { new_id, selected_page_key, p_container_width });
        }
        public BaseForm.BaseForm CreateBaseFormInstance(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value, int new_id, string selected_page_key, int p_container_width)
        {
            // The config is created first because the form's constructor takes it as an argument.
            FormConfig.IFormConfig fc=CreateFormConfigInstance(new_id, selected_page_key, p_container_width);
            return CreateBaseFormInstance(p_current_asap2, send_to_page_max_value, fc);
        }
        public BaseForm.BaseForm CreateBaseFormInstance(ASAP2Lib.ASAP2 p_current_asap2, int send_to_page_max_value,FormConfig.IFormConfig form_config)
        {
            // BaseFormType needs a constructor that accepts (ASAP2, int, IFormConfig) in this
            // order.
            return (BaseForm.BaseForm)Activator.CreateInstance(BaseFormType, new object[] { p_current_asap2,send_to_page_max_value,form_config });
        }
    }
}
