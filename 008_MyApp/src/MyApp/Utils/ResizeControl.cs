/*
 * Lets a user move and resize the child controls of a container by dragging nine small handles
 * placed around one selected control, snapping its edges to neighbouring controls, to the
 * container padding or to a grid. Items are found by name: a caption is named "Itm_" plus a base
 * name and its data field "Dat_" plus the same base name, so one base name joins the pair. The
 * handles share one mouse state: a left press records the press point, and each handle's move
 * handler turns the pointer offset into left, top, width and height deltas for one common routine.
 * That routine builds the proposed rectangle, snaps and clamps it, applies it to the target, drags
 * the paired caption and any multi-selected items, repositions the handles, repaints and raises
 * ResizeBoxMoved. A target must be chosen through ShowResizeBoxes while DesignMode is true before
 * the handles do anything.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;

namespace MyApp.Utils
{
    /// <summary>
    /// Owns the nine handles as children of the given container; disposal only hides them.
    /// </summary>
    public class ResizeControl : IDisposable
    {
        /// <summary>
        /// Raised at the end of each drag step that reaches the target, even when snapping or the
        /// size limits leave every delta at zero.
        /// </summary>
        public event EventHandler<EventArgs> ResizeBoxMoved;
        /// <summary>
        /// PanelPaddingLeft and PanelPaddingTop are extra snap candidates for the target's left and
        /// top edges, measured from the container's origin.
        /// </summary>
        public int PanelPaddingLeft { get; set; }
        public int PanelPaddingTop { get; set; }
        /// <summary>
        /// Gap kept between data fields when one is snapped beside or below another; the
        /// TextControls pair does the same for captions.
        /// </summary>
        public int DataControlsMarginLeft { get; set; }
        public int DataControlsMarginTop { get; set; }
        public int TextControlsMarginLeft { get; set; }
        public int TextControlsMarginTop { get; set; }
        /// <summary>
        /// Snap threshold in pixels: a candidate edge is applied only when its distance is strictly
        /// below this, so with 12 a gap of 11 snaps and a gap of 12 does not.
        /// </summary>
        public int AnchorValue { get; set; }
        /// <summary>
        /// When set, grid rounding replaces neighbour and padding snapping entirely.
        /// </summary>
        public bool AlignToGrid { get; set; }
        /// <summary>
        /// Must be nonzero while AlignToGrid is set, because the location is divided by it.
        /// </summary>
        public int GridValue { get; set; }
        /// <summary>
        /// While false, ShowResizeBoxes only clears the selection, so no handle can become visible.
        /// </summary>
        public bool DesignMode = false;

        /// <summary>
        /// The handles are added to the same container as the items, so they also appear in the
        /// child scans done by get_control_ and shift_location_.
        /// </summary>
        public ResizeControl(Control container)
        {
            PanelPaddingLeft = 10;
            PanelPaddingTop = 10;
            DataControlsMarginLeft = 5;
            DataControlsMarginTop = 5;
            TextControlsMarginLeft = 0;
            TextControlsMarginTop = 0;
            AnchorValue = 12;
            container_ = container;
            control_move_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.xy);
            control_t_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.top);
            control_b_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.bottom);
            control_l_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.left);
            control_r_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.right);
            control_lt_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.left_top);
            control_rt_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.right_top);
            control_lb_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.left_bottom);
            control_rb_ = new ResizeBoxPoint(ResizeBoxPoint.Pos.right_bottom);
            // All handles share one press and one release handler, so mouse_down_ and mouse_loc_
            // hold a single drag state whichever handle is pressed.
            control_move_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_lt_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_t_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_rt_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_l_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_r_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_lb_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_b_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_rb_.MouseDown += new MouseEventHandler(resize_box_mouse_down_);
            control_move_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_lt_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_t_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_rt_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_l_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_r_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_lb_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_b_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            control_rb_.MouseUp += new MouseEventHandler(resize_box_mouse_up_);
            // Each handle gets its own move handler, because each one decides which edges follow
            // the pointer.
            control_move_.MouseMove += new MouseEventHandler(resize_box_mouse_move_);
            control_lt_.MouseMove += new MouseEventHandler(resize_box_lt_mouse_move_);
            control_t_.MouseMove += new MouseEventHandler(resize_box_t_mouse_move_);
            control_rt_.MouseMove += new MouseEventHandler(resize_box_rt_mouse_move_);
            control_l_.MouseMove += new MouseEventHandler(resize_box_l_mouse_move_);
            control_r_.MouseMove += new MouseEventHandler(resize_box_r_mouse_move_);
            control_lb_.MouseMove += new MouseEventHandler(resize_box_lb_mouse_move_);
            control_b_.MouseMove += new MouseEventHandler(resize_box_b_mouse_move_);
            control_rb_.MouseMove += new MouseEventHandler(resize_box_rb_mouse_move_);
            container_.Controls.Add(control_move_);
            container_.Controls.Add(control_t_);
            container_.Controls.Add(control_b_);
            container_.Controls.Add(control_l_);
            container_.Controls.Add(control_r_);
            container_.Controls.Add(control_lt_);
            container_.Controls.Add(control_rt_);
            container_.Controls.Add(control_lb_);
            container_.Controls.Add(control_rb_);
            // The container's Paint draws the dotted outline around the current target.
            container_.Paint += new PaintEventHandler(container__Paint);
            // Handles stay hidden until ShowResizeBoxes selects a target.
            _hide_resize_box();
        }

        /// <summary>
        /// Draws a 2-pixel dotted black rectangle 4 pixels outside the target, so a target at
        /// (10,20) sized 100x30 gets an outline at (6,16) sized 108x38; with no target nothing is
        /// drawn.
        /// </summary>
        private void container__Paint(object sender, PaintEventArgs e)
        {
            if (resize_box_target_ != null)
            {
                //Create a graphics object
                Graphics g = e.Graphics;
                Pen p = new Pen(Brushes.Black, 2);
                p.DashStyle = DashStyle.Dot;
                g.DrawRectangle(p, new Rectangle(resize_box_target_.Left - 4, resize_box_target_.Top - 4, resize_box_target_.Width + 8, resize_box_target_.Height + 8));
            }
        }

        /// <summary>
        /// The target is cleared before the invalidate, so the repaint this queues no longer draws
        /// the outline.
        /// </summary>
        public void ClearSelection()
        {
            _hide_resize_box();
            resize_box_target_ = null;
            container_.Invalidate();
        }

        /// <summary>
        /// Replace removes every occurrence, not only the leading one, and both prefixes are
        /// checked in turn: "Itm_Dat_x" becomes "Dat_x" and then "x". The name must not be null.
        /// </summary>
        public static string FixTargetItemName(string target_name)
        {
            string str = target_name;
            if (str.StartsWith("Itm_"))
            {
                str = str.Replace("Itm_", "");
            }
            if (str.StartsWith("Dat_"))
            {
                str = str.Replace("Dat_", "");
            }
            return str;
        }

        /// <summary>
        /// Returns the base name of the selection, or an empty string when nothing is selected.
        /// </summary>
        public string GetTargetItemName()
        {
            if (resize_box_target_ == null)
                return "";

            return FixTargetItemName(resize_box_target_.Name);
        }

        /// <summary>
        /// Removes the caption and the data field of a base name from the container's child list;
        /// either may be absent.
        /// </summary>
        public void DeleteTarget(string item_name)
        {
            var txtbox = get_control_("Itm_" + item_name);
            if (txtbox != null) container_.Controls.Remove(txtbox);
            var txtdata = get_control_("Dat_" + item_name);
            if(txtdata != null) container_.Controls.Remove(txtdata);
        }

        /// <summary>
        /// Returns the caption for a base name, or null when the container has none.
        /// </summary>
        public Control GetItemText(string item_name)
        {
            return get_control_("Itm_" + item_name);
        }

        /// <summary>
        /// Returns the data field for a base name, or null when the container has none.
        /// </summary>
        public Control GetItemData(string item_name)
        {
            return get_control_("Dat_" + item_name);
        }

        /// <summary>
        /// The data field must exist, since it is used to test InvokeRequired; from another thread
        /// the call is re-run on the control's UI thread through Invoke, and the caption is
        /// optional.
        /// </summary>
        public void SetEnabled(string item_name, bool enabled)
        {
            var txtdata = get_control_("Dat_" + item_name);
            if (txtdata.InvokeRequired)
            {
                txtdata.Invoke(new System.Action(() => SetEnabled(item_name, enabled)));
                return;
            }
            txtdata.Enabled = enabled;
            Control c = get_control_("Itm_" + item_name);
            if (c != null) c.Enabled = enabled;
        }

        /// <summary>
        /// Same rules as SetEnabled: the data field must exist, off-thread calls are marshalled
        /// through Invoke, and a missing caption is skipped.
        /// </summary>
        public void SetVisible(string item_name, bool visible)
        {
            var txtdata = get_control_("Dat_" + item_name);
            if (txtdata.InvokeRequired)
            {
                txtdata.Invoke(new System.Action(() => SetVisible(item_name, visible)));
                return;
            }
            txtdata.Visible = visible;
            Control c = get_control_("Itm_" + item_name);
            if (c != null) c.Visible = visible;
        }

        /// <summary>
        /// Chooses which handles ShowResizeBoxes shows: all nine, only the move, left and right
        /// handles, or only the move handle.
        /// </summary>
        public enum BoxMode
        {
            ALL = 0,
            WIDTH_AND_MOVE,
            ONLY_MOVE
        };

        /// <summary>
        /// The handles are positioned around the new target before they are made visible, and the
        /// final invalidate draws or erases the outline.
        /// </summary>
        public void ShowResizeBoxes(Control target, BoxMode box_mode)
        {
            if (!DesignMode)
            {
                ClearSelection();
            }
            else
            {
                resize_box_target_ = target;
                _fix_child_controls();
                switch (box_mode)
                {
                    case BoxMode.ALL:
                        control_move_.Visible = true;
                        control_t_.Visible = true;
                        control_b_.Visible = true;
                        control_l_.Visible = true;
                        control_r_.Visible = true;
                        control_lt_.Visible = true;
                        control_rt_.Visible = true;
                        control_lb_.Visible = true;
                        control_rb_.Visible = true;
                        break;
                    case BoxMode.WIDTH_AND_MOVE:
                        control_move_.Visible = true;
                        control_t_.Visible = false;
                        control_b_.Visible = false;
                        control_l_.Visible = true;
                        control_r_.Visible = true;
                        control_lt_.Visible = false;
                        control_rt_.Visible = false;
                        control_lb_.Visible = false;
                        control_rb_.Visible = false;
                        break;
                    case BoxMode.ONLY_MOVE:
                        control_move_.Visible = true;
                        control_t_.Visible = false;
                        control_b_.Visible = false;
                        control_l_.Visible = false;
                        control_r_.Visible = false;
                        control_lt_.Visible = false;
                        control_rt_.Visible = false;
                        control_lb_.Visible = false;
                        control_rb_.Visible = false;
                        break;
                }
                
                // Raising the handles in the z-order keeps them above the target and the other
                // items, so they get the clicks where they overlap.
                control_move_.BringToFront();
                control_t_.BringToFront();
                control_b_.BringToFront();
                control_l_.BringToFront();
                control_r_.BringToFront();
                control_lt_.BringToFront();
                control_rt_.BringToFront();
                control_lb_.BringToFront();
                control_rb_.BringToFront();
            }
            container_.Invalidate();
        }

        /// <summary>
        /// Hides the handles but keeps the target, so the outline is still drawn until the target
        /// is cleared.
        /// </summary>
        public void _hide_resize_box()
        {
            control_move_.Visible = false;
            control_t_.Visible = false;
            control_b_.Visible = false;
            control_l_.Visible = false;
            control_r_.Visible = false;
            control_lt_.Visible = false;
            control_rt_.Visible = false;
            control_lb_.Visible = false;
            control_rb_.Visible = false;
        }
        /// <summary>
        /// Only hides the handles; they stay in the container and the Paint handler stays attached.
        /// </summary>
        void IDisposable.Dispose()
        {
            _hide_resize_box();
        }

        /// <summary>
        /// True for any selected target whose name does not start with "Itm_", including names with
        /// neither prefix.
        /// </summary>
        public bool IsTargetData()
        {
            if (resize_box_target_ == null)
                return false;
            if (resize_box_target_.Name.StartsWith("Itm_"))
                return false;
            return true;
        }

        /// <summary>
        /// Base names (without prefix) of a multi-selection: a move drags each listed item's
        /// caption and data field along with the target, and data snapping ignores the listed items
        /// so they do not snap to one another.
        /// </summary>
        public List<string> SelectedItems = new List<string>();
        string _selected_item_prefix = "";

        /// <summary>
        /// Parent of both the items and the handles; every name lookup scans only its direct
        /// children.
        /// </summary>
        Control container_;
        /// <summary>
        /// The control being dragged, or null when nothing is selected.
        /// </summary>
        Control resize_box_target_;
        /// <summary>
        /// True from a left press on a handle until any release; the move handlers do nothing while
        /// it is false.
        /// </summary>
        bool mouse_down_ = false;
        /// <summary>
        /// Press point in the pressed handle's own coordinates.
        /// </summary>
        Point mouse_loc_;
        ResizeBoxPoint control_move_;
        ResizeBoxPoint control_t_;
        ResizeBoxPoint control_b_;
        ResizeBoxPoint control_l_;
        ResizeBoxPoint control_r_;
        ResizeBoxPoint control_lt_;
        ResizeBoxPoint control_rt_;
        ResizeBoxPoint control_lb_;
        ResizeBoxPoint control_rb_;
        
        /// <summary>
        /// Linear scan of the container's direct children by exact name; the first match wins and
        /// null means none.
        /// </summary>
        Control get_control_(string a)
        {
            for (int i = 0; i < container_.Controls.Count; i += 1)
            {
                var wind = container_.Controls[i];
                if (wind.Name == a)
                    return wind;
            }
            return null;
        }

        /// <summary>
        /// Snaps a proposed rectangle. For each candidate neighbour the target's edges are compared
        /// with the neighbour's edges; compare_and_assign_min_ keeps, per edge, the candidate value
        /// with the smallest distance, and it is applied only if that distance is below
        /// AnchorValue. For example, with AnchorValue 12, a left edge of 103 and a neighbour whose
        /// left is 100, the distance 3 wins and the left becomes 100.
        /// </summary>
        rect shift_location_(rect p)
        {
            // Outside a drag or without a target the rectangle is returned unchanged.
            if (!mouse_down_)
                return p;
            if (resize_box_target_ == null)
                return p;

            // int.MaxValue marks an edge with no candidate yet; such an edge never passes the
            // AnchorValue test, so it is left alone.
            int left_min = int.MaxValue;
            int top_min = int.MaxValue;
            int right_min = int.MaxValue;
            int bottom_min = int.MaxValue;
            int left_shift = 0;
            int top_shift = 0;
            int right_shift = 0;
            int bottom_shift = 0;
            if (AlignToGrid)
            {
                // Only the top-left corner is rounded, and because location_pd stays put, a resize
                // changes size to match. With GridValue 10, X 47 gives 4.7, rounds to 5 and
                // becomes 50; Math.Round rounds halves to even, so X 45 gives 4.5, then 4, then
                // 40.
                double grid = Math.Round((double)GridValue);
                p.location_.X = (int)(Math.Round(p.location_.X / grid) * grid);
                p.location_.Y = (int)(Math.Round(p.location_.Y / grid) * grid);
                // Clamps X to at least 4 and Y to at least 5, keeps X at most the parent width
                // minus 39 (a width of 500 turns 470 into 461), and keeps Y at most the parent
                // height; the target must have a Parent.
                if (p.location_.X - 4 < 0)
                    p.location_.X = 4;
                if (p.location_.Y - 7 + 2 < 0)
                    p.location_.Y = 5;
                if (p.location_.X + 19 + 20 > resize_box_target_.Parent.Width)
                    p.location_.X = resize_box_target_.Parent.Width - 19 - 20;
                if (p.location_.Y > resize_box_target_.Parent.Height)
                    p.location_.Y = resize_box_target_.Parent.Height;
                return p;
            }

            // For a caption, the candidates are controls whose name ends with the caption's base
            // name, such as its own data field, plus every other caption; only the left edge and
            // the vertical position are snapped.
            if (resize_box_target_.Name.StartsWith("Itm_"))
            {
                // Text box matches
                var txtname = resize_box_target_.Name.Replace("Itm_", "");
                for (int i = 0; i < container_.Controls.Count; i += 1)
                {
                    var wind = container_.Controls[i];
                    bool ok = false;
                    if (wind.Name.EndsWith(txtname) && wind.Name != resize_box_target_.Name)
                    {
                        ok = true;
                    }else if (wind.Name.StartsWith("Itm_") && wind.Name != resize_box_target_.Name)
                    {
                        ok = true;
                    }
                    if (ok)
                    {
                        rect pp = new rect(wind);
                        // Left candidates: line up with the neighbour's left edge, or sit
                        // TextControlsMarginLeft past its right edge.
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_.X, pp.location_.X)) ;
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_.X, pp.location_pd.X + TextControlsMarginLeft)) ;
                        // Matches the caption's bottom to the neighbour's top minus the margin,
                        // then turns that bottom into a top: with height 20 and a neighbour top of
                        // 100, the top becomes 80. A later, closer candidate overwrites this
                        // value.
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_pd.Y, pp.location_.Y - TextControlsMarginTop))
                            top_shift -= p.Height;
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_.Y, pp.location_pd.Y + TextControlsMarginTop)) ;
                        // Centres the caption on the neighbour: a neighbour at top 50 with height
                        // 30 has its centre at 65, so a caption of height 20 gets top 55.
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_.Y + p.Height / 2, pp.location_.Y + pp.Height / 2))
                            top_shift -= p.Height / 2;
                    }
                }
            }
            else // Data control matches
            {
                // For a data field, captions, multi-selected items, the handles (which all carry
                // the name "resize_box_target_") and the target itself are skipped.
                for (int i = 0; i < container_.Controls.Count; i += 1)
                {
                    var wind = container_.Controls[i];
                    if (wind.Name.StartsWith("Itm_"))
                        continue;

                    var targetname = wind.Name.Replace("Dat_", "");
                    if (SelectedItems.Contains(targetname))
                        continue;
                    if (wind.Name == "resize_box_target_")
                        continue;

                    // Normal matches
                    if (wind.Name != resize_box_target_.Name)
                    {
                        rect pp = new rect(wind);
                        // location
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_.X, pp.location_.X)) ;
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_.X, pp.location_pd.X + DataControlsMarginLeft)) ;
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_pd.X, pp.location_pd.X))
                            left_shift -= p.Width;
                        if (compare_and_assign_min_(ref left_shift, ref left_min, p.location_pd.X, pp.location_.X - DataControlsMarginLeft))
                            left_shift -= p.Width;
                        // The same four cases on the vertical axis, with bottom matches turned
                        // back into a top by subtracting the height.
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_.Y, pp.location_.Y)) ;
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_.Y, pp.location_pd.Y + DataControlsMarginTop)) ;
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_pd.Y, pp.location_pd.Y))
                            top_shift -= p.Height;
                        if (compare_and_assign_min_(ref top_shift, ref top_min, p.location_pd.Y, pp.location_.Y - DataControlsMarginTop))
                            top_shift -= p.Height;

                        // Multi select matches
                        if (compare_and_assign_min_(ref right_shift, ref right_min, p.location_pd.X, pp.location_.X - DataControlsMarginLeft)) ;
                        if (compare_and_assign_min_(ref right_shift, ref right_min, p.location_pd.X, pp.location_pd.X)) ;
                        if (compare_and_assign_min_(ref bottom_shift, ref bottom_min, p.location_pd.Y, pp.location_.Y - DataControlsMarginTop)) ;
                        if (compare_and_assign_min_(ref bottom_shift, ref bottom_min, p.location_pd.Y, pp.location_pd.Y)) ;
                    }
                }
            }

            // The padding candidates are always offered, so the left and top edges each have at
            // least one candidate.
            compare_and_assign_min_(ref left_shift, ref left_min, p.location_.X, PanelPaddingLeft);
            compare_and_assign_min_(ref top_shift, ref top_min, p.location_.Y, PanelPaddingTop);
            // Each edge is decided on its own, so the left and right edges can both snap in one
            // step.
            if (left_min < AnchorValue)
                p.location_.X = left_shift;
            if (top_min < AnchorValue)
                p.location_.Y = top_shift;
            if (right_min < AnchorValue)
                p.location_pd.X = right_shift;
            if (bottom_min < AnchorValue)
                p.location_pd.Y = bottom_shift;
            // Same clamping as in grid mode.
            if (p.location_.X - 4 < 0)
                p.location_.X = 4;
            if (p.location_.Y - 7 + 2 < 0)
                p.location_.Y = 5;
            if (p.location_.X + 19 + 20 > resize_box_target_.Parent.Width)
                p.location_.X = resize_box_target_.Parent.Width - 19 - 20;
            if (p.location_.Y > resize_box_target_.Parent.Height)
                p.location_.Y = resize_box_target_.Parent.Height;
            return p;
        }

        /// <summary>
        /// Keeps the best candidate: min2 holds the smallest distance so far and min1 its value,
        /// and only a strictly smaller distance replaces them, so ties keep the earlier candidate.
        /// With min2 5, ori_val 100 and val 103 the distance 3 wins, so min2 becomes 3, min1
        /// becomes 103, and true is returned so the caller can adjust the value.
        /// </summary>
        bool compare_and_assign_min_(ref int min1, ref int min2, int ori_val, int val)
        {
            var test = Math.Abs(ori_val - val);
            if (test < min2)
            {
                min2 = test;
                min1 = val;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only the left button starts a drag.
        /// </summary>
        void resize_box_mouse_down_(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                mouse_loc_ = e.Location;
                mouse_down_ = true;
            }
        }

        /// <summary>
        /// Any button release ends the drag.
        /// </summary>
        void resize_box_mouse_up_(object sender, MouseEventArgs e)
        {
            mouse_down_ = false;
        }

        /// <summary>
        /// dx and dy move the top-left corner, dw and dh change the size, and move marks the move
        /// handle. The deltas actually applied come from the snapped rectangle minus the target's
        /// current bounds; on a move only the position counts.
        /// </summary>
        void resize_box_mouse_move_(int dx, int dy, int dw, int dh, bool move)
        {
            if (!mouse_down_)
                return;
            if (resize_box_target_ == null)
                return;
            resize_box_target_.BringToFront();
            rect rc = new rect(new Rectangle(resize_box_target_.Left + dx, resize_box_target_.Top + dy, resize_box_target_.Width + dw, resize_box_target_.Height + dh));
            rect rc2 = shift_location_(rc);
            int _dx = rc2.location_.X - resize_box_target_.Left;
            int _dy = rc2.location_.Y - resize_box_target_.Top;
            int _dw = 0;
            int _dh = 0;
            if(!move)
            {
                _dw = rc2.Width - resize_box_target_.Width;
                _dh = rc2.Height - resize_box_target_.Height;
            }
            // When the handle did not move the left edge but snapping did, that shift is folded
            // into the width so the left stays put. Left 100, width 50, dw 5, with snapping moving
            // the left to 98: _dx is -2 and _dw is 7, which become 0 and 5, so the right edge
            // lands at 155.
            if(_dx != 0 && _dw != 0 && dx == 0)
            {
                _dw += _dx;
                _dx = 0;
            }
            if (_dy != 0 && _dh != 0 && dy == 0)
            {
                _dh += _dy;
                _dy = 0;
            }
            // A width of 23 or less cancels this step's horizontal change: width 30 with _dw -8
            // gives 22 and is dropped. Height is limited to more than 20 on its own.
            if (resize_box_target_.Width + _dw <= 23)
            {
                _dx = 0;
                _dw = 0;
            }
            resize_box_target_.Left += _dx;
            resize_box_target_.Width += _dw;
            if (resize_box_target_.Height + _dh <= 20)
            {
                _dy = 0;
                _dh = 0;
            }
            resize_box_target_.Top += _dy;
            resize_box_target_.Height += _dh;
            // Only a data field ("Dat_") drags its caption. For a multi-selection, every selected
            // item's caption and data field is moved by the same delta. A missing caption is
            // skipped; the data field is assumed to exist for each name.
            if (resize_box_target_.Name.StartsWith("Dat_"))
            {
                var txtname = resize_box_target_.Name.Replace("Dat_", "");
                var txtbox_ = get_control_("Itm_" + txtname);
                if (move)
                {
                    if (txtbox_ != null) { txtbox_.Left += _dx; txtbox_.Top += _dy; }
                    foreach (var x in SelectedItems)
                    {
                        if (x != txtname)
                        {
                            txtbox_ = get_control_("Itm_" + x);
                            if (txtbox_ != null) { txtbox_.Left += _dx; txtbox_.Top += _dy; }
                            txtbox_ = get_control_("Dat_" + x);
                            txtbox_.Left += _dx;
                            txtbox_.Top += _dy;
                        }
                    }
                }
                else
                {
                    // On a resize the caption follows only when it lies right of the data field's
                    // left edge, and it shifts by the movement of the right edge (_dx + _dw): a
                    // right-handle drag of 10 moves it 10.
                    if (txtbox_ != null && txtbox_.Left > resize_box_target_.Left)
                    {
                        txtbox_.Left += _dx + _dw;
                        txtbox_.Top += _dy;
                    }

                }
            }
            // Moving the handles with the target means the next pointer offset, taken inside the
            // pressed handle, holds only the movement not yet applied.
            _fix_child_controls();
            container_.Invalidate();
            if(ResizeBoxMoved != null) ResizeBoxMoved(this, new EventArgs());
        }

        /// <summary>
        /// Moves without resizing. Windows Forms captures the mouse for the pressed handle, so it
        /// keeps getting moves until release.
        /// </summary>
        void resize_box_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(dx, dy, 0, 0, true);
        }

        /// <summary>
        /// Moves the left and top edges by the offset and shrinks the size by the same amount, so
        /// the right and bottom stay fixed: dx -5 gives left -5 and width +5.
        /// </summary>
        void resize_box_lt_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(dx, dy, -dx, -dy, false);
        }

        /// <summary>
        /// Only the top edge follows the pointer; the bottom stays fixed.
        /// </summary>
        void resize_box_t_mouse_move_(object sender, MouseEventArgs e)
        {
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(0, dy, 0, -dy, false);
        }

        /// <summary>
        /// The top edge and the right edge follow the pointer; the left and bottom stay fixed.
        /// </summary>
        void resize_box_rt_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(0, dy, dx, -dy, false);
        }

        /// <summary>
        /// Only the left edge follows the pointer; the right stays fixed.
        /// </summary>
        void resize_box_l_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            resize_box_mouse_move_(dx, 0, -dx, 0, false);
        }

        /// <summary>
        /// Only the width changes, moving the right edge.
        /// </summary>
        void resize_box_r_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            resize_box_mouse_move_(0, 0, dx, 0, false);
        }

        /// <summary>
        /// The left edge and the bottom edge follow the pointer; the right and top stay fixed.
        /// </summary>
        void resize_box_lb_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(dx, 0, -dx, dy, false);
        }

        /// <summary>
        /// Only the height changes, moving the bottom edge.
        /// </summary>
        void resize_box_b_mouse_move_(object sender, MouseEventArgs e)
        {
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(0, 0, 0, dy, false);
        }

        /// <summary>
        /// The width and height change, moving the right and bottom edges.
        /// </summary>
        void resize_box_rb_mouse_move_(object sender, MouseEventArgs e)
        {
            var dx = e.X - mouse_loc_.X;
            var dy = e.Y - mouse_loc_.Y;
            resize_box_mouse_move_(0, 0, dx, dy, false);
        }

        /// <summary>
        /// Places the side handles 1 pixel outside the target and centred on each side, the corner
        /// handles just outside the corners, and the move handle above the top edge, 19 pixels in
        /// from the left. With the target at left 40 and width 100, an 8-wide top handle gets left
        /// 40 + 50 - 4 = 86. A target must be set.
        /// </summary>
        void _fix_child_controls()
        {
            control_move_.Top = resize_box_target_.Top - control_move_.Height - 1;
            control_move_.Left = resize_box_target_.Left + 19;
            control_t_.Top = resize_box_target_.Top - control_t_.Height - 1;
            control_t_.Left = resize_box_target_.Left + resize_box_target_.Width / 2 - control_t_.Width / 2;
            control_b_.Top = resize_box_target_.Top + resize_box_target_.Height + 1;
            control_b_.Left = resize_box_target_.Left + resize_box_target_.Width / 2 - control_b_.Width / 2;
            control_l_.Top = resize_box_target_.Top + resize_box_target_.Height / 2 - control_l_.Height / 2;
            control_l_.Left = resize_box_target_.Left - control_l_.Width - 1;
            control_r_.Top = resize_box_target_.Top + resize_box_target_.Height / 2 - control_r_.Height / 2;
            control_r_.Left = resize_box_target_.Left + resize_box_target_.Width + 1;
            control_lt_.Top = resize_box_target_.Top - control_lt_.Height - 1;
            control_lt_.Left = resize_box_target_.Left - control_lt_.Width - 1;
            control_rt_.Top = resize_box_target_.Top - control_rt_.Height - 1;
            control_rt_.Left = resize_box_target_.Left + resize_box_target_.Width + 1;
            control_lb_.Top = resize_box_target_.Top + resize_box_target_.Height + 1;
            control_lb_.Left = resize_box_target_.Left - control_l_.Width - 1;
            control_rb_.Top = resize_box_target_.Top + resize_box_target_.Height + 1;
            control_rb_.Left = resize_box_target_.Left + resize_box_target_.Width + 1;
        }

        /// <summary>
        /// Black, bordered handle control that remembers its position so it can show the matching
        /// resize cursor on hover.
        /// </summary>
        class ResizeBoxPoint : UserControl
        {
            public const int width_ = 8;
            public const int height_ = 14;
            public enum Pos
            {
                xy = 0,
                top = 1,
                bottom = 2,
                left = 3,
                right = 4,
                left_top = 5,
                right_top = 6,
                left_bottom = 7,
                right_bottom = 8
            }
            private IContainer components;
            private Pos pos_;
            /// <summary>
            /// The move handle is enlarged to 20x20; the others keep the 8x8 size set in
            /// InitializeComponent.
            /// </summary>
            public ResizeBoxPoint(Pos p)
            {
                InitializeComponent();
                pos = p;
                if(pos == Pos.xy)
                    Size = new Size(17 + 3, 17 + 3);
                
            }
            /// <summary>
            /// Releases the designer component container before the base cleanup.
            /// </summary>
            protected override void Dispose(bool disposing)
            {
                if (disposing && (components != null))
                {
                    components.Dispose();
                }
                base.Dispose(disposing);
            }

            #region Component Designer generated code

            /// <summary>
            /// Gives every handle the same name, "resize_box_target_", which shift_location_ relies
            /// on to skip handles.
            /// </summary>
            private void InitializeComponent()
            {
                this.SuspendLayout();
                // 
                // ResizeBoxPoint
                // 
                this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
                this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
                this.BackColor = System.Drawing.Color.Black;
                this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
                this.Name = "resize_box_target_";
                this.Size = new System.Drawing.Size(8, 8);
                this.MouseEnter += new System.EventHandler(ResizeBoxPoint__MouseEnter);
                this.MouseLeave += new System.EventHandler(ResizeBoxPoint__MouseLeave);
                this.ResumeLayout(false);
            }
            #endregion
            /// <summary>
            /// Chooses the cursor on hover; the move handlers are wired separately by the owner.
            /// </summary>
            public Pos pos { get => pos_; set => pos_ = value; }

            /// <summary>
            /// Top and bottom get the vertical arrow, left and right the horizontal one, and
            /// opposite corners share a diagonal; default covers values outside the enum.
            /// </summary>
            void ResizeBoxPoint__MouseEnter(object sender, EventArgs e)
            {
                switch (pos)
                {
                    case Pos.xy:
                        Cursor = Cursors.SizeAll;
                        break;
                    case Pos.top:
                        Cursor = Cursors.SizeNS;
                        break;
                    case Pos.bottom:
                        Cursor = Cursors.SizeNS;
                        break;
                    case Pos.left:
                        Cursor = Cursors.SizeWE;
                        break;
                    case Pos.right:
                        Cursor = Cursors.SizeWE;
                        break;
                    case Pos.left_top:
                        Cursor = Cursors.SizeNWSE;
                        break;
                    case Pos.right_bottom:
                        Cursor = Cursors.SizeNWSE;
                        break;
                    case Pos.right_top:
                        Cursor = Cursors.SizeNESW;
                        break;
                    case Pos.left_bottom:
                        Cursor = Cursors.SizeNESW;
                        break;
                    default:
                        Cursor = Cursors.No;
                        break;
                }
            }

            /// <summary>
            /// Restores the normal cursor once the pointer leaves the handle.
            /// </summary>
            void ResizeBoxPoint__MouseLeave(object sender, EventArgs e)
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// A rectangle given by its top-left and bottom-right corners
        /// </summary>
        class rect
        {
            /// <summary>
            /// Top-left corner, relative to the parent.
            /// </summary>
            public Point location_;
            /// <summary>
            /// Bottom-right corner, exclusive: a control at X 10 with width 30 gives an X of 40.
            /// </summary>
            public Point location_pd;
            /// <summary>
            /// Width and Height are derived, so moving location_ alone resizes the rectangle:
            /// raising location_.X from 10 to 15 with location_pd.X at 40 cuts Width from 30 to 25.
            /// </summary>
            public int Width { get { return location_pd.X - location_.X; } }
            public int Height { get { return location_pd.Y - location_.Y; } }
            /// <summary>
            /// Takes the two corners as given.
            /// </summary>
            public rect(Point l1, Point l2)
            {
                location_ = l1;
                location_pd = l2;
            }
            /// <summary>
            /// Uses the control's Location, so the corners are in its parent's coordinates.
            /// </summary>
            public rect(Control r)
            {
                location_ = new Point(r.Location.X, r.Location.Y);
                location_pd = new Point(location_.X + r.Width, location_.Y + r.Height);
            }
            /// <summary>
            /// Converts a position-and-size rectangle into two corners.
            /// </summary>
            public rect(Rectangle r)
            {
                location_ = new Point(r.X, r.Y);
                location_pd = new Point(r.X + r.Width, r.Y + r.Height);
            }
            /// <summary>
            /// Text form "[x1,y1],[x2,y2]" of the two corners.
            /// </summary>
            public string to_string()
            {
                return "[" + location_.X.ToString() + "," + location_.Y.ToString() + "],[" + location_pd.X.ToString() + "," + location_pd.Y.ToString() + "]";
            }

        }
    }
}
