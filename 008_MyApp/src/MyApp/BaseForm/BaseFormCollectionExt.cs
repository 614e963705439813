/*
 * Adds preview and user-guide builders to a collection of base forms as extension methods that
 * forward to the collection's nested PreviewBuilder and UserGuide, and defines the argument types
 * for form events: creation, deletion, copy, move, resize, page-key changes, node addition and
 * removal, and help requests. Each argument class only stores what its constructor is given,
 * through settable properties, so a handler can read or overwrite the values.
 */
using System.Drawing;
using System;
using System.Windows.Forms;

namespace MyApp.BaseForm
{
    public static class BaseFormCollectionExt
    {
        /// <summary>
        /// Renders a preview bitmap for the given page key, passing all four arguments unchanged to
        /// PreviewBuilder.Build.
        /// </summary>
        public static Bitmap BuildPreview(this BaseFormCollection base_forms, Size preview_size, string page_key, Size container_size)
        {
            return BaseFormCollection.PreviewBuilder.Build(base_forms, preview_size, page_key, container_size);
        }
        /// <summary>
        /// Same as the overload above, but takes the page key from the collection's
        /// SelectedPageKey, so the preview follows the page currently selected.
        /// </summary>
        public static Bitmap BuildPreview(this BaseFormCollection base_forms, Size preview_size, Size container_size)
        {
            return BaseFormCollection.PreviewBuilder.Build(base_forms, preview_size, base_forms.SelectedPageKey, container_size);
        }
        /// <summary>
        /// Forwards to UserGuide.Build with a help item id; the overload below calls the Build
        /// overload that takes none.
        /// </summary>
        public static void BuildUserGuide(this BaseFormCollection base_forms, int num_pages, string base_path, string help_item_id)
        {
            BaseFormCollection.UserGuide.Build(base_forms, num_pages, base_path, help_item_id);
        }
        public static void BuildUserGuide(this BaseFormCollection base_forms, int num_pages, string base_path)
        {
            BaseFormCollection.UserGuide.Build(base_forms, num_pages, base_path);
        }
    }
    /// <summary>
    /// Carries the form that was just created to handlers of the form-created event.
    /// </summary>
    public class FormCreatedEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        // ************************
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        // ************************
        public FormCreatedEventArgs(BaseForm base_form)
        {
            CurrentBaseForm = base_form;
        }
    }
    /// <summary>
    /// Carries only the removed node's label string, not the node itself.
    /// </summary>
    public class NodeRemovedEventArgs : EventArgs
    {
        private string _node_label;
        // ************************
        public string Label { get { return _node_label; } set { _node_label = value; } }
        // ************************
        public NodeRemovedEventArgs(string node_label)
        {
            Label = node_label;
        }
    }
    /// <summary>
    /// Pairs a form with the page key being set for it; both come straight from the constructor.
    /// </summary>
    public class PageKeySetEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        private string _selected_page_key;
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        public string SelectedPageKey { get { return _selected_page_key; } set { _selected_page_key = value; } }
        // ************************
        public PageKeySetEventArgs(BaseForm base_form, string page_key)
        {
            CurrentBaseForm = base_form;
            SelectedPageKey = page_key;
        }
    }
    /// <summary>
    /// Names the form to copy and, separately, the page key of the destination, so the copy can
    /// land on a different page than its source.
    /// </summary>
    public class FormCopiedEventArgs : EventArgs
    {
        private BaseForm _base_form_to_copy;
        private string _dest_page_key;
        // ************************
        public BaseForm BaseFormToCopy { get { return _base_form_to_copy; } set { _base_form_to_copy = value; } }
        public string DestPageKey { get { return _dest_page_key; } set { _dest_page_key = value; } }
        // ************************
        public FormCopiedEventArgs(BaseForm base_form, string page_key)
        {
            BaseFormToCopy = base_form;
            DestPageKey = page_key;
        }
    }
    public class FormDeletedEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        // ************************
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        // ************************
        public FormDeletedEventArgs(BaseForm base_form)
        {
            CurrentBaseForm = base_form;
        }
    }
    /// <summary>
    /// Holds the moved form and the Point it moved to, exactly as the constructor receives them.
    /// </summary>
    public class FormMovedEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        private Point _new_location;
        // ************************
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        public Point NewLocation { get { return _new_location; } set { _new_location = value; } }
        // ************************
        public FormMovedEventArgs(BaseForm base_form, Point p)
        {
            CurrentBaseForm = base_form;
            NewLocation = p;
        }
    }
    /// <summary>
    /// Carries both the last location and the new size, so a handler gets position and size from a
    /// single event.
    /// </summary>
    public class FormResizedEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        private Point _last_location;
        private Size _new_size;
        // ************************
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        public Point LastLocation { get { return _last_location; } set { _last_location = value; } }
        public Size NewSize { get { return _new_size; } set { _new_size = value; } }
        // ************************
        public FormResizedEventArgs(BaseForm base_form, Point p, Size s)
        {
            CurrentBaseForm = base_form;
            LastLocation = p;
            NewSize = s;
        }
    }
    /// <summary>
    /// Carries only an identifier string for the requested help item, like the help_item_id
    /// accepted by BuildUserGuide.
    /// </summary>
    public class HelpItemRequestedEventArgs : EventArgs
    {
        private string _help_item_id;
        public string HelpItemId { get { return _help_item_id; } set { _help_item_id = value; } }
        // ************************
        public HelpItemRequestedEventArgs(string help_item_id)
        {
            HelpItemId = help_item_id;
        }
    }
    public class NodeAddedEventArgs : EventArgs
    {
        /// <summary>
        /// Keeps a reference to the added tree node itself, unlike NodeRemovedEventArgs, which
        /// carries only a label.
        /// </summary>
        private ASAP2Lib.ASAP2_SectionsForm.TreeNode _new_node;
        public ASAP2Lib.ASAP2_SectionsForm.TreeNode NewNode { get { return _new_node; } set { _new_node = value; } }
        // ************************
        public NodeAddedEventArgs(ASAP2Lib.ASAP2_SectionsForm.TreeNode new_node)
        {
            NewNode = new_node;
        }
    }
    public class PageKeyChangedEventArgs : EventArgs
    {
        private BaseForm _current_baseform;
        private string _selected_page_key;
        private bool _add_key;
        public BaseForm CurrentBaseForm { get { return _current_baseform; } set { _current_baseform = value; } }
        public string SelectedPageKey { get { return _selected_page_key; } set { _selected_page_key = value; } }
        /// <summary>
        /// Extends the page-key-set arguments with an AddKey flag, passed as the constructor's
        /// third argument.
        /// </summary>
        public bool AddKey { get { return _add_key; } set { _add_key = value; } }
        public PageKeyChangedEventArgs(BaseForm base_form, string page_key, bool add_key)
        {
            CurrentBaseForm = base_form;
            SelectedPageKey = page_key;
            AddKey = add_key;
        }
    }
}
