/*
 * Modal dialog for choosing one memory map by name from a MapCollection. On Load the list box is
 * filled with every map's Name and the first entry is preselected. Each selection change copies
 * the selected text into Name. OK or a double-click closes the dialog with DialogResult.OK, while
 * Cancel closes it without setting OK, so callers should read Name only after an OK result.
 */
#region Using

using System;
using System.Windows.Forms;
using CommonLib.Memory;

#endregion

namespace M48Lib.Main
{
	public class MemoryMapSelectionForm : Form
	{
		#region Fields

		private MapCollection maps;
		private System.ComponentModel.IContainer components;
		private Button button_ok;
		private Button button_cancel;
		private ListBox listBox_map;
		private string name;

		#endregion

		#region Properties

		/// <summary>
		/// Stays null until a selection happens, so an empty collection leaves it null.
		/// </summary>
		public string Name
		{
			get { return name; }
			private set { name = value; }
		}

		#endregion

		#region Constructor

		public MemoryMapSelectionForm(MapCollection maps)
		{
			InitializeComponent();

			this.maps = maps;
		}

		#endregion

		#region Events

		private void button_ok_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.OK;
			Close();
		}

		private void button_cancel_Click(object sender, EventArgs e)
		{
			Close();
		}

		private void MemoryMapSelectionForm_Load(object sender, EventArgs e)
		{
			foreach (Map map in maps)
			{
				listBox_map.Items.Add(map.Name);
			}

			if (listBox_map.Items.Count > 0)
			{
				listBox_map.SelectedIndex = 0;
			}
		}

		private void listBox_map_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The cast holds because Load adds only map name strings.
			Name = (string)listBox_map.SelectedItem;
		}

		private void listBox_map_DoubleClick(object sender, EventArgs e)
		{
			DialogResult = DialogResult.OK;
			Close();
		}

		#endregion

		#region Methods

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.listBox_map = new System.Windows.Forms.ListBox();
			this.button_ok = new System.Windows.Forms.Button();
			this.button_cancel = new System.Windows.Forms.Button();
			this.SuspendLayout();

			// listBox_map
			this.listBox_map.FormattingEnabled = true;
			this.listBox_map.Location = new System.Drawing.Point(42, 42);
			this.listBox_map.Name = "listBox_map";
			this.listBox_map.Size = new System.Drawing.Size(322, 323);
			this.listBox_map.TabIndex = 0;
			this.listBox_map.SelectedIndexChanged += new System.EventHandler(this.listBox_map_SelectedIndexChanged);
			this.listBox_map.DoubleClick += new System.EventHandler(this.listBox_map_DoubleClick);

			// button_ok
			this.button_ok.Location = new System.Drawing.Point(137, 37);
			this.button_ok.Name = "button_ok";
			this.button_ok.Size = new System.Drawing.Size(301, 73);
			this.button_ok.TabIndex = 1;
			this.button_ok.Text = "OK";
			this.button_ok.UseVisualStyleBackColor = true;
			this.button_ok.Click += new System.EventHandler(this.button_ok_Click);

			// button_cancel
			this.button_cancel.Location = new System.Drawing.Point(324, 37);
			this.button_cancel.Name = "button_cancel";
			this.button_cancel.Size = new System.Drawing.Size(301, 73);
			this.button_cancel.TabIndex = 2;
			this.button_cancel.Text = "Cancel";
			this.button_cancel.UseVisualStyleBackColor = true;
			this.button_cancel.Click += new System.EventHandler(this.button_cancel_Click);

			// MemoryMapSelectionForm
			this.AutoScaleDimensions = new System.Drawing.SizeF(12F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(325, 131);
			this.Controls.Add(this.button_cancel);
			this.Controls.Add(this.button_ok);
			this.Controls.Add(this.listBox_map);
			this.Name = "MemoryMapSelectionForm";
			this.Text = "MemoryMapSelectionForm";
			this.Load += new System.EventHandler(this.MemoryMapSelectionForm_Load);

			this.ResumeLayout(false);
		}

		#endregion
	}
}
