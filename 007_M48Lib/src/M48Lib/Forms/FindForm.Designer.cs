using System.Drawing;
using System.Windows.Forms;

namespace M48Lib.Forms
{
    partial class FindForm
    {
        private System.ComponentModel.IContainer components = null;
        private TextBox txt_find;
        private Label lbl_find;
        private Button btn_jump;
        private ListView list_results;
        private Label lbl_hint;
        private ColumnHeader col_label;
        private ColumnHeader col_page;
        private ColumnHeader col_form;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FindForm));
            this.txt_find = new TextBox();
            this.lbl_find = new Label();
            this.btn_jump = new Button();
            this.list_results = new ListView();
            this.col_label = new ColumnHeader();
            this.col_page = new ColumnHeader();
            this.col_form = new ColumnHeader();
            this.lbl_hint = new Label();
            this.SuspendLayout();
            // 
            // txt_find
            // 
            this.txt_find.Anchor = (AnchorStyles)NumberLookup.bxr(82);
            this.txt_find.Location = new Point(NumberLookup.bxr(154), NumberLookup.bxr(74));
            this.txt_find.Margin = new Padding(NumberLookup.bxr(6), NumberLookup.bxr(1), NumberLookup.bxr(6), NumberLookup.bxr(1));
            this.txt_find.Name = StringLookup.bxn(27897);
            this.txt_find.Size = new Size(NumberLookup.bxr(155), NumberLookup.bxr(156));
            this.txt_find.TabIndex = 0;
            this.txt_find.TextChanged += new System.EventHandler(this.txt_find_TextChanged);
            this.txt_find.KeyUp += new KeyEventHandler(this.txt_find_KeyUp);
            // 
            // lbl_find
            // 
            this.lbl_find.AutoSize = true;
            this.lbl_find.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(78));
            this.lbl_find.Margin = new Padding(NumberLookup.bxr(6), 0, NumberLookup.bxr(6), 0);
            this.lbl_find.Name = StringLookup.bxn(27892);
            this.lbl_find.Size = new Size(NumberLookup.bxr(48), NumberLookup.bxr(81));
            this.lbl_find.TabIndex = 1;
            this.lbl_find.Text = StringLookup.bxn(27789);
            // 
            // btn_jump
            // 
            this.btn_jump.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.btn_jump.Enabled = false;
            this.btn_jump.Location = new Point(NumberLookup.bxr(157), NumberLookup.bxr(74));
            this.btn_jump.Margin = new Padding(NumberLookup.bxr(6), NumberLookup.bxr(1), NumberLookup.bxr(6), NumberLookup.bxr(1));
            this.btn_jump.Name = StringLookup.bxn(27778);
            this.btn_jump.Size = new Size(NumberLookup.bxr(158), NumberLookup.bxr(156));
            this.btn_jump.TabIndex = 2;
            this.btn_jump.Text = StringLookup.bxn(27792);
            this.btn_jump.UseVisualStyleBackColor = true;
            this.btn_jump.Click += new System.EventHandler(this.btn_find_Click);
            // 
            // list_results
            // 
            this.list_results.Anchor = (AnchorStyles)NumberLookup.bxr(75);
            this.list_results.Columns.AddRange(new ColumnHeader[] {
            this.col_label,
            this.col_page,
            this.col_form});
            this.list_results.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(159));
            this.list_results.Margin = new Padding(3, 0, 3, 3);
            this.list_results.MultiSelect = false;
            this.list_results.Name = StringLookup.bxn(27819);
            this.list_results.Size = new Size(NumberLookup.bxr(160), NumberLookup.bxr(161));
            this.list_results.TabIndex = 3;
            this.list_results.UseCompatibleStateImageBehavior = false;
            this.list_results.View = View.Details;
            this.list_results.DoubleClick += new System.EventHandler(this.list_results_DoubleClick);
            this.list_results.KeyUp += new KeyEventHandler(this.list_results_KeyUp);
            // 
            // col_label
            // 
            this.col_label.Text = StringLookup.bxn(27825);
            this.col_label.Width = NumberLookup.bxr(162);
            // 
            // col_page
            // 
            this.col_page.Text = StringLookup.bxn(27828);
            this.col_page.Width = NumberLookup.bxr(163);
            // 
            // col_form
            // 
            this.col_form.Text = StringLookup.bxn(27723);
            this.col_form.Width = NumberLookup.bxr(127);
            // 
            // lbl_hint
            // 
            this.lbl_hint.Anchor = (AnchorStyles)NumberLookup.bxr(82);
            this.lbl_hint.BackColor = Color.FromArgb(NumberLookup.bxr(164), NumberLookup.bxr(164), NumberLookup.bxr(164));
            this.lbl_hint.BorderStyle = BorderStyle.FixedSingle;
            this.lbl_hint.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(61));
            this.lbl_hint.Margin = new Padding(NumberLookup.bxr(6), NumberLookup.bxr(11), NumberLookup.bxr(6), 0);
            this.lbl_hint.Name = StringLookup.bxn(27712);
            this.lbl_hint.Size = new Size(NumberLookup.bxr(160), NumberLookup.bxr(153));
            this.lbl_hint.TabIndex = NumberLookup.bxr(6);
            this.lbl_hint.Text = StringLookup.bxn(27737);
            this.lbl_hint.TextAlign = (ContentAlignment)NumberLookup.bxr(40);
            // 
            // FindForm
            // 
            this.AutoScaleDimensions = new SizeF(NumberLookup.bxt(15), NumberLookup.bxt(16));
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(NumberLookup.bxr(165), NumberLookup.bxr(166));
            this.Controls.Add(this.lbl_hint);
            this.Controls.Add(this.list_results);
            this.Controls.Add(this.btn_jump);
            this.Controls.Add(this.lbl_find);
            this.Controls.Add(this.txt_find);
            this.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(1), FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            this.Icon = (Icon)resources.GetObject(StringLookup.bxn(27734));
            this.KeyPreview = true;
            this.Margin = new Padding(NumberLookup.bxr(6), NumberLookup.bxr(1), NumberLookup.bxr(6), NumberLookup.bxr(1));
            this.MinimumSize = new Size(NumberLookup.bxr(167), NumberLookup.bxr(168));
            this.Name = StringLookup.bxn(27747);
            this.Text = StringLookup.bxn(27770);
            this.FormClosing += new FormClosingEventHandler(this.FindForm_FormClosing);
            this.Load += new System.EventHandler(this.FindForm_Load);
            this.VisibleChanged += new System.EventHandler(this.FindForm_VisibleChanged);
            this.KeyUp += new KeyEventHandler(this.FindForm_KeyUp);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
