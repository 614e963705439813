namespace MyApp.Forms
{
	partial class WindowOptionsForm
	{
		private System.ComponentModel.IContainer components = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowOptionsForm));
            this.propertyGrid = new System.Windows.Forms.PropertyGrid();
            this.SuspendLayout();
            // 
            // propertyGrid
            // 
            this.propertyGrid.CategoryForeColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGrid.Location = new System.Drawing.Point(0, 0);
            this.propertyGrid.Name = "propertyGrid";
            this.propertyGrid.Size = new System.Drawing.Size(243, 336);
            this.propertyGrid.TabIndex = 3;
            this.propertyGrid.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGrid_PropertyValueChanged);
            // 
            // OptionForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(243, 336);
            this.Controls.Add(this.propertyGrid);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Name = "OptionsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Options";
            this.Load += new System.EventHandler(this.OptionForm_Load);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OptionForm_KeyUp);
            this.ResumeLayout(false);

		}

        private System.Windows.Forms.PropertyGrid propertyGrid;

        public event OptionsChangedEventHandler OptionsChanged;

        public class OptionsChangedEventArgs : System.EventArgs
        {
            private object objectChanged;

            public OptionsChangedEventArgs(object o)
            {
                ObjectChanged = o;
            }

            public object ObjectChanged
            {
                get
                {
                    return objectChanged;
                }
                private set
                {
                    objectChanged = value;
                }
            }
        }
        public delegate void OptionsChangedEventHandler(object sender, OptionsChangedEventArgs e);


    }
}
