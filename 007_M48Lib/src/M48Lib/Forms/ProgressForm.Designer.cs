using System.Drawing;
using System.Windows.Forms;

namespace M48Lib.Forms
{
    partial class ProgressForm
    {
        private System.ComponentModel.IContainer components = null;
        private CommonLib.ProgressBarSimple prg_status;
        private Label lbl_title;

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
            this.prg_status = new CommonLib.ProgressBarSimple();
            this.lbl_title = new Label();
            this.SuspendLayout();
            // 
            // prg_status
            // 
            this.prg_status.Anchor = (AnchorStyles)NumberLookup.bxr(75);
            this.prg_status.CustomText = null;
            this.prg_status.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(71));
            this.prg_status.Name = StringLookup.bxn(27658);
            this.prg_status.Size = new Size(NumberLookup.bxr(169), NumberLookup.bxr(170));
            this.prg_status.TabIndex = 0;
            this.prg_status.TextColor = Color.Black;
            this.prg_status.TextFont = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            // 
            // lbl_title
            // 
            this.lbl_title.AutoSize = true;
            this.lbl_title.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(1), FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            this.lbl_title.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(10));
            this.lbl_title.Name = StringLookup.bxn(27892);
            this.lbl_title.Size = new Size(NumberLookup.bxr(171), NumberLookup.bxr(81));
            this.lbl_title.TabIndex = 1;
            this.lbl_title.Text = StringLookup.bxn(27679);
            // 
            // ProgressForm
            // 
            this.AutoScaleDimensions = new SizeF(NumberLookup.bxt(12), NumberLookup.bxt(13));
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(NumberLookup.bxr(172), NumberLookup.bxr(154));
            this.ControlBox = false;
            this.Controls.Add(this.lbl_title);
            this.Controls.Add(this.prg_status);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Name = StringLookup.bxn(27687);
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = (FormStartPosition)NumberLookup.bxr(6);
            this.Load += new System.EventHandler(this.ProgressForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
