using System;
using System.Drawing;
using System.Windows.Forms;
using static ASAP2Lib.ASAP2_SectionsForm;
using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

namespace MyApp.FormConfig
{
    /// <summary>Names and separators of the forms XML (FormConfigCollection) and of page keys.</summary>
    public static class GLB
    {
        public const char PAGE_KEY_SEPARATOR = '\n';
        public const string FORM_CONFIG_NODE = "FormConfig";
        public const string TYPE_ATTRIBUTE = "type";
        public const string UNKNOWN_TYPE = "Unknown form type: ";
        public const string TYPE_NOT_FOUND = "Form type not found: ";
    }

    public interface IFormConfigPageKey
    {
        bool PageKeyIsIn(string selected_page_key);
        string PageKeyGetLower();
    }

    /// <summary>The settings of a form: identity, pages, ASAP2 items, place and aspect.</summary>
    public interface IFormConfig : IFormConfigPageKey, IFormConfigCommonProperties
    {
        int Id { get; set; }
        string Title { get; set; }
        string PageKey { get; set; }
        string[] PageKeyArray { get; }
        string PageKeyGetLower();
        TreeNodes Items { get; set; }
        bool Marked { get; set; }
        int ContainerWidth { get; set; }
        Point GetFormLocation();
        Size GetFormSize();
        void SetConfigLocation(Point p);
        void SetConfigSize(Size s);
        void RefreshNodes(Func<TreeNode, TreeNode> node_getter);
        string ProgressText();
        object Clone();
    }

    /// <summary>The aspect shared by all forms (the "common properties").</summary>
    public interface IFormConfigCommonProperties
    {
        Color TitleForeColor_ { get; set; }
        Color TitleBackColor_ { get; set; }
        Color BorderColor_ { get; set; }
        Padding BorderSize { get; set; }
        bool HideWindowId { get; set; }
        bool HideCloseButton { get; set; }
        bool HideResizeDot { get; set; }
        bool HideTitleUnit { get; set; }
    }

    /// <summary>An options object edited in WindowOptionsForm.</summary>
    public interface IFormConfigOptions
    {
        event EventHandler CollectionChanged;
    }
}
