using System;

namespace CommonLib.I18n
{
    /// <summary>
    /// Texts of the map and grid forms.
    /// </summary>
    public static class I18nBase
    {
        public static string Unknown = "Unknown";
        public static string SelectObjectsGrid = "Select the objects of the grid";
        public static string ObjGridError = "Error in the objects of the grid";
        public static string GridError = "Grid error";
        public static string Options = "Options";
        public static string Copy = "Copy";
        public static string Paste = "Paste";
        public static string SomePropertysCopiedNotAvailableThisForm = "Some of the copied properties are not available in this form";
        public static string ObjectErrorToRead = "Error reading the object ";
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
    /// Labels named by the LBL* enums; the text of a label is its name with spaces for '_'.
    /// </summary>
    public class Translator
    {
        private static readonly Translator _instance = new Translator();
        public static Translator Instance { get { return _instance; } }

        public string GetLBL(Enum id)
        {
            return id.ToString().Replace('_', ' ');
        }
    }
}
