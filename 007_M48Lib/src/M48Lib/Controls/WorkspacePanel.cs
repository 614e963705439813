/*
 * Hosts BaseForm controls grouped into pages and remembers each page's scroll offset and
 * scroll-area size, so switching pages returns the user to where they were. BringPageToFront saves
 * the outgoing page's values into the two lists, shows the new page's forms through
 * BaseFormCollection.ChangeVisiblePage, then restores the saved values. A 500 ms timer repaints
 * when AutoScrollMinSize changes and keeps the scroll area large enough for the current page's
 * forms. An empty page_current means no page is shown yet, and StartNew returns the panel to that
 * state.
 */
#region Using

using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using MyApp.BaseForm;
using MyApp.FormConfig;
using MyApp.Utils;

#endregion

namespace M48Lib.Controls
{
	public class WorkspacePanel : ButtonPanel
	{
		#region Fields

		// This lists are used to store the scroll position of each window
		private List<Point> scroll_position;
		private List<Size> page_size;

		private string page_current;

		/// <summary>
		/// Last AutoScrollMinSize seen by the timer, compared on each tick to detect a change.
		/// </summary>
		private Size min_size;
		private Timer timer;

		#endregion

		#region Constructor

		public WorkspacePanel(string nome, int page_start, int page_end)
			: base(nome)
		{
			DoubleBuffered = true;
			SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			page_current = "";

			// Create page dim
			scroll_position = new List<Point>();
			page_size = new List<Size>();
			for (int i = page_start; i <= page_end; ++i)
			{
				scroll_position.Add(new Point(0, 0));
				page_size.Add(new Size(0, 0));
			}

			timer = new Timer();
			timer.Interval = 500;
			timer.Tick += timer_Tick;
			timer.Start();
		}

		#endregion

		#region Events

		private void timer_Tick(object sender, System.EventArgs e)
		{
			// A change in either dimension copies both and repaints.
			if (min_size.Width != AutoScrollMinSize.Width)
			{
				min_size.Width = AutoScrollMinSize.Width;
				min_size.Height = AutoScrollMinSize.Height;
				Invalidate();
			}
			else if (min_size.Height != AutoScrollMinSize.Height)
			{
				min_size.Width = AutoScrollMinSize.Width; 
				min_size.Height = AutoScrollMinSize.Height;
				Invalidate();
			}

			// Runs on every tick, even when nothing changed, so forms moved or resized on the
			// current page keep extending the scroll area.
			AdjustParentWindowScrollbars();
		}

		#endregion

		#region Methods

		private void AdjustParentWindowScrollbars()
		{
			int max_w = 0;
			int max_h = 0;
			if (page_current == "")
				return;

			// Every child control must be a BaseForm, or the foreach cast throws.
			foreach (BaseForm form in this.Controls)
			{
				if (!((IFormConfigPageKey)form.Config).PageKeyIsIn(page_current))
					continue;

				// Form locations are relative to the scrolled view, so adding the scroll value
				// gives content coordinates: scroll 100, X 50 and width 200 give a right edge of
				// 350.
				int width = HorizontalScroll.Value + form.Location.X + form.Width;
				if (width > max_w)
					max_w = width;

				int height = VerticalScroll.Value + form.Location.Y + form.Height;
				if (height > max_h)
					max_h = height;
			}

			// Only grows the area; a smaller content extent keeps the current minimum.
			max_w = max_w > AutoScrollMinSize.Width ? max_w : AutoScrollMinSize.Width;
			max_h = max_h > AutoScrollMinSize.Height ? max_h : AutoScrollMinSize.Height;

			AutoScrollMinSize = new Size(max_w, max_h);
		}

		public void StartNew()
		{
			page_current = "";
			ResetScrollPosition();
		}

		public void ResetScrollPosition()
		{
			AutoScrollPosition = new Point(0, 0);
			for (int i = 0; i < scroll_position.Count; ++i)
			{
				scroll_position[i] = new Point(0, 0);
				page_size[i] = new Size(0, 0);
			}
		}

		public void AddBaseForm(BaseForm base_form)
		{
			Controls.Add(base_form);
		}

		public void BringPageToFront(BaseFormCollection base_forms, string page_key)
		{
			// The old page is saved only if one was shown.
			if (page_current != "")
			{
				int old_index = PageUtilities.PageKeyToPageIndex(page_current);
				scroll_position[old_index] = new Point(HorizontalScroll.Value, VerticalScroll.Value); // Save the current scroll
				page_size[old_index] = AutoScrollMinSize;
			}

			// Paired with ResumeDrawing at the end so the page swap is not drawn step by step.
			DrawingControl.SuspendDrawing(this);
			SuspendLayout();

			page_current = page_key;
			int new_index = PageUtilities.PageKeyToPageIndex(page_key);

			AutoScrollPosition = new Point(0, 0);
			AutoScrollMinSize = page_size[new_index];
			base_forms.ChangeVisiblePage(page_key, Controls);

			AdjustParentWindowScrollbars();

			// A saved offset can exceed the new range's maximum, and assigning a scroll value
			// above Maximum throws, so it is clamped.
			HorizontalScroll.Value = scroll_position[new_index].X > HorizontalScroll.Maximum ?
									 HorizontalScroll.Maximum : scroll_position[new_index].X;
			VerticalScroll.Value = scroll_position[new_index].Y > VerticalScroll.Maximum ? 
								   VerticalScroll.Maximum : scroll_position[new_index].Y;

			AdjustFormScrollbars(true);
			ResumeLayout(false);
			DrawingControl.ResumeDrawing(this);
			BringToFront();
			Focus();
		}

		#endregion
	}
}
