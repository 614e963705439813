/*
 * Searches the items of each form in a collection for a piece of text and lets the user pick a hit
 * to navigate to. Typing enables the jump button, and Enter or the button runs the search. The
 * search skips forms whose page index is not below the page count, matches labels or comments
 * regardless of case, sorts the hits and fills the list. Double-click or Enter on a hit raises
 * ItemSelected with the label and a page key recovered from the displayed page name. Closing only
 * hides the window unless CloseExt is used, and each time it becomes visible the search reruns
 * with the current text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using MyApp.BaseForm;
using ASAP2Lib;
using MyApp.FormConfig;
using MyApp.Utils;

namespace M48Lib.Forms
{
    public partial class FindForm : Form
    {
        public delegate void ItemSelectedEventHandler(object sender, ItemSelectedEventArgs e);
        /// <summary>
        /// Raised only from send_selected, carrying the first column's text and the page key
        /// derived from the second column.
        /// </summary>
        public event ItemSelectedEventHandler ItemSelected;

        BaseFormCollection _base_forms;
        int _num_pages;
        /// <summary>
        /// Chooses whether each node's Label or its Comment is both matched and shown in results.
        /// </summary>
        bool _display_label;
        /// <summary>
        /// Set only by CloseExt; while false, FormClosing cancels the close and hides the form
        /// instead.
        /// </summary>
        bool _permit_hide;

        public FindForm(BaseFormCollection base_forms, int num_pages, bool display_label)
        {
            InitializeComponent();
            _base_forms = base_forms;
            _num_pages = num_pages;
            _display_label = display_label;
        }

        private void FindForm_Load(object sender, EventArgs e)
        {
            txt_find.Focus();
        }

        private void btn_find_Click(object sender, EventArgs e)
        {
            // Disabled at the start of each search and re-enabled only by the next text edit, so
            // repeating an unchanged search needs Enter.
            btn_jump.Enabled = false;
            // Trimmed and upper-cased once; an empty string is contained in every string, so an
            // empty box lists every item of each qualifying form.
            string text = txt_find.Text.Trim().ToUpper();
            List<SearchResult> results = new List<SearchResult>();
            foreach (BaseForm o in _base_forms)
            {
                IFormConfigPageKey config = o.Config;
                // Example: with _num_pages 4, forms on page indexes 0 to 3 are searched and index
                // 4 or higher is skipped.
                if (PageUtilities.PageKeyToPageIndex(config.PageKeyGetLower()) >= _num_pages) continue;
                foreach (ASAP2_SectionsForm.TreeNode n in o.Config.Items)
                {
                    // Both sides are upper-cased, so "abc" matches "xABCy".
                    if (_display_label ? n.Label.ToUpper().Contains(text) : n.Comment.ToUpper().Contains(text))
                    {
                        SearchResult res = new SearchResult();
                        res.FormId = o.Config.Id;
                        res.Label = _display_label ? n.Label : n.Comment;
                        res.PageKey = config.PageKeyGetLower();
                        res.FormText = o.GetFormTitle();
                        results.Add(res);
                    }
                }
            }
            // Uses SearchResult.CompareTo: label first, then page key, then form id.
            results.Sort();
            list_results.Items.Clear();
            foreach(SearchResult res in results)
            {
                ListViewItem item = new ListViewItem(res.ToStringArray());
                list_results.Items.Add(item);
            }
        }

        private void txt_find_KeyUp(object sender, KeyEventArgs e)
        {
            // The search handler ignores its arguments, so any EventArgs works here.
            if (e.KeyCode == Keys.Enter) btn_find_Click(null, new EventArgs());
        }

        private void FindForm_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
                Hide();
        }

        private void send_selected()
        {
            // Nothing happens when no row is selected; MultiSelect is off, so index 0 is the only
            // selection.
            if (list_results.SelectedItems.Count == 0) return;
            try
            {
                string strLabel = list_results.SelectedItems[0].SubItems[0].Text;
                string pageKey;
                // Column 1 holds the page name built by ToStringArray, so it is mapped back to a
                // page key before raising the event.
                PageUtilities.PageNameToPageKey(list_results.SelectedItems[0].SubItems[1].Text, out pageKey);
                ItemSelected?.Invoke(this, new ItemSelectedEventArgs(strLabel, pageKey));
            }
            catch (Exception) { }
        }

        private void list_results_DoubleClick(object sender, EventArgs e)
        {
            send_selected();
        }

        /// <summary>
        /// The only path that really closes the form; the flag lets FormClosing pass.
        /// </summary>
        public void CloseExt()
        {
            _permit_hide = true;
            Close();
        }

        private void FindForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_permit_hide)
                return;

            // Cancelling keeps the instance alive so it can be shown again later.
            e.Cancel = true;
            Hide();
        }

        private void list_results_KeyUp(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Enter)
                send_selected();
        }

        private void txt_find_TextChanged(object sender, EventArgs e)
        {
            btn_jump.Enabled = true;
        }

        private void FindForm_VisibleChanged(object sender, EventArgs e)
        {
            if (Visible)
            {
                // Null arguments are fine because btn_find_Click reads neither; this refreshes
                // results each time the form is shown.
                btn_find_Click(null, null);
                txt_find.Focus();
            }
        }

        /// <summary>
        /// One search hit; ordering is by Label, then PageKey, then FormId, all ascending.
        /// </summary>
        public class SearchResult : IComparable
        {
            public int FormId;
            public string Label;
            public string PageKey;
            public string FormText;

            public string[] ToStringArray()
            {
                string[] items = new string[3];
                items[0] = Label;
                // The name is built from the zero-based index plus one, and send_selected relies
                // on PageNameToPageKey to reverse it.
                items[1] = PageUtilities.GetPageName(PageUtilities.PageKeyToPageIndex(PageKey) + 1);
                items[2] = FormText;
                return items;
            }

            public int CompareTo(object obj)
            {
                // The cast throws InvalidCastException if obj is not a SearchResult.
                SearchResult other = (SearchResult)obj;
                if (Label == other.Label)
                {
                    if (PageKey == other.PageKey)
                    {
                        return FormId.CompareTo(other.FormId);
                    }
                    else
                    {
                        return PageKey.CompareTo(other.PageKey);
                    }
                }
                else
                {
                    return Label.CompareTo(other.Label);
                }
            }

        }

        /// <summary>
        /// Payload of ItemSelected: the selected label and the page key it was found on.
        /// </summary>
        public class ItemSelectedEventArgs
        {
            public string Label { get; set; }
            public string PageKey { get; set; }

            public ItemSelectedEventArgs(string label, string page_key)
            {
                Label = label;
                PageKey = page_key;
            }
        }
    }
}
