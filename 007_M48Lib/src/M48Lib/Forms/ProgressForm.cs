/*
 * Shows a fixed-border window without a control box, holding a title label and a progress bar
 * whose overlaid text is either a percentage or caller-supplied text. SetPerc overwrites any text
 * set earlier by SetText.
 */
using System;
using System.Windows.Forms;

namespace M48Lib.Forms
{
    public partial class ProgressForm : Form
    {
        public ProgressForm()
        {
            InitializeComponent();
            this.lbl_title.Text = "Progress...";
        }

        private void ProgressForm_Load(object sender, EventArgs e)
        {
        }

        public void SetTitle(string title)
        {
            // A null or empty title keeps the previous one.
            if (!string.IsNullOrEmpty(title))
            this.lbl_title.Text = title;
        }

        public void SetPerc(int perc)
        {
            this.prg_status.Value = perc;
            this.prg_status.CustomText = perc.ToString() + "%";
        }

        public void SetText(string t)
        {
            this.prg_status.CustomText = t;
        }

    }
}
