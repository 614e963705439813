using System;

namespace CommonLib.I18n
{
    /// <summary>
    /// Texts of the map and grid forms; placeholders that hold their keys, the field names.
    /// </summary>
    public static class I18nBase
    {
        public static string Unknown = "Unknown";
        public static string SelectObjectsGrid = "SelectObjectsGrid";
        public static string ObjGridError = "ObjGridError";
        public static string GridError = "GridError";
        public static string Options = "Options";
        public static string Copy = "Copy";
        public static string Paste = "Paste";
        public static string SomePropertysCopiedNotAvailableThisForm = "SomePropertysCopiedNotAvailableThisForm";
        public static string ObjectErrorToRead = "ObjectErrorToRead";
    }
}

namespace CommonLib.MultiLanguages
{
    public enum LBLErrors
    {
        Cannot_add_node_with_children,
        Invalid_type,
        Node_already_present,
        Unloaded_ASAP2,
        Variable_not_present,
    }

    public enum LBLOptions
    {
        Options,
    }

    /// <summary>
    /// Labels named by the LBL* enums; a placeholder that returns the label's key, its name.
    /// </summary>
    public class Translator
    {
        private static readonly Translator _instance = new Translator();
        public static Translator Instance { get { return _instance; } }

        public string GetLBL(Enum id)
        {
            return id.ToString();
        }
    }
}
