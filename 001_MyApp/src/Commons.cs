using System;

namespace MyApp.BaseForm
{
    /// <summary>Texts and markers shared by the list forms.</summary>
    public static class Commons
    {
        /// <summary>Link shown in a cell whose item has a help comment.</summary>
        public const string DESIRED_HELP_PAGE = "help";
        public const string MSG_DND_NO_OBJECT = "No object dragged";
        public const string MSG_DND_ONLY_SINGLE_OBJECT = "Only single objects can be dropped, not groups";
        public const string MSG_DND_MEASUREMENT_DRAGGED = "Measurements cannot be dropped here";
        public const string MSG_ASAP2_OBJECT_NOT_SET = "No ASAP2 data loaded";
        public const string MSG_ALREADY_SHOWN = "Object already shown";
        public const string MSG_INVALID_ASAP2_OBJECT_TYPE = "Invalid object type";
        public const string MSG_CONFIRM_DELETE = "Do you really want to remove the selected items?";
        public const string MSGTTL_CONFIRM_DELETE = "Remove Items";
        /// <summary>Marks a value edited here and not yet confirmed by the ECU (see BaseForm.ClearModSuffix).</summary>
        public const string MOD_SUFFIX = BaseForm.MOD_SUFFIX;
        /// <summary>The suffix the ASAP2 node gives an edited value; stripped before a value is parsed or saved.</summary>
        public const string ASAP2_SEPARATOR = BaseForm.MOD_SUFFIX;
        /// <summary>A value restored without marking it modified is shown plain.</summary>
        public const string RES_SUFFIX = "";
    }
}

namespace MyApp
{
    internal static class Constants
    {
        /// <summary>How long the splash and the station keep each status line on screen.</summary>
        internal const int ProgressTickInMs = 500;

        internal static class Physical
        {
            public const string LABEL = "Label";
            public const string FONT_5 = "Microsoft Sans Serif";
            public const string FORM_K = "DataControl";
            public const string FORM_P = "ParameterControl";
        }
    }

    /// <summary>Identity of the basic form components (CompBasic.CompInfo).</summary>
    internal static class Global
    {
        public const string CompName = "CompBasic";
        /// <summary>No product id is made here.</summary>
        public const string pid_guid = "";
    }

    /// <summary>Language strings of the forms, from the resources; an unknown key comes back as itself.</summary>
    internal static class MyLang
    {
        public static string GetString(string key) => Properties.Resources.ResourceManager.GetString(key) ?? key;
    }
}

namespace MyApp.Properties
{
    /// <summary>Fixed texts of the volt and button parameter forms.</summary>
    internal static class Txt
    {
        public const string unassigned = "unassigned";
        public const string cannot_find_asap_data = "cannot find ASAP2 data";
        public const string voltpanel_options = "Options...";
        public const string button_parameter_options = "Options...";
        public const string send_suffix = " (Sent)";
        public const string adjustable_wrong_type = "The parameter has the wrong type";
        public const string invalid_adjustable_type = "Invalid parameter type";
        public const string value_not_supported = "value not supported";
        /// <summary>The line break marker of a button text.</summary>
        public const string lf = "\\n";
    }
}
