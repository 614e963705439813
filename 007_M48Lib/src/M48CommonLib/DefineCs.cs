namespace M48CommonLib
{
    /// <summary>HTML pieces of the A2L compare page built with DiffPlex.</summary>
    public static class DefineCs
    {
        public const string ASAP2_WINME_COMPARE_STYLE = "<style>.c{font-family:monospace;white-space:pre}.i{background:#cfc}.d{background:#fcc}.m{background:#ffc}.g{color:#999}</style>";
        public const string ASAP2_WINME_COMPARE_CONTAINER_DIV_BEGIN = "<div class=\"c\">";
        public const string ASAP2_WINME_COMPARE_CONTAINER_DIV_END = "</div>";
        public const string ASAP2_WINME_COMPARE_STYLE_INSERT_DIV_BEGIN = "<div class=\"i\">";
        public const string ASAP2_WINME_COMPARE_STYLE_INSERT_PREFIX = "+";
        public const string ASAP2_WINME_COMPARE_STYLE_DELETE_DIV_BEGIN = "<div class=\"d\">";
        public const string ASAP2_WINME_COMPARE_STYLE_DELETE_PREFIX = "-";
        public const string ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_BEGIN = "<div class=\"m\">";
        public const string ASAP2_WINME_COMPARE_STYLE_CHANGED_PREFIX = "~";
        public const string ASAP2_WINME_COMPARE_STYLE_IMAGINARY_DIV_BEGIN = "<div class=\"g\">";
        public const string ASAP2_WINME_COMPARE_STYLE_IMAGINARY_PREFIX = " ";
        public const string ASAP2_WINME_COMPARE_STYLE_UNCHANGED_DIV_BEGIN = "<div>";
        public const string ASAP2_WINME_COMPARE_STYLE_UNCHANGED_PREFIX = " ";
        public const string ASAP2_WINME_COMPARE_STYLE_CHANGED_DIV_NBSP = "&nbsp;";
        public const string ASAP2_WINME_COMPARE_STYLE_DIV_END = "</div>";
        public const string ASAP2_WINME_COMPARE_STYLE_SECTION_CHANGED_TEXT = "...";
    }
}
