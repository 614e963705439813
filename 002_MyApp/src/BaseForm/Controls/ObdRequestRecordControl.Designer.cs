namespace MyApp.BaseForm.Controls
{
    partial class ObdRequestRecordControl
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.checkBoxExtendedAddresing = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.panelFunctionalAddressing = new System.Windows.Forms.Panel();
            this.radioButtonFunctionalAddressing = new System.Windows.Forms.RadioButton();
            this.label3 = new System.Windows.Forms.Label();
            this.radioButtonPhysicalAddressing = new System.Windows.Forms.RadioButton();
            this.textBoxTargetAddress = new System.Windows.Forms.TextBox();
            this.textBoxSourceAddress = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.textBoxFrameAddress = new System.Windows.Forms.TextBox();
            this.checkBoxMultipleResponder = new System.Windows.Forms.CheckBox();
            this.checkBoxMotorola = new System.Windows.Forms.CheckBox();
            this.checkBoxSniffedData = new System.Windows.Forms.CheckBox();
            this.groupBoxRequestFrame = new System.Windows.Forms.GroupBox();
            this.textBoxSentMessage8 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage7 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage6 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage5 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage4 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage3 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage2 = new System.Windows.Forms.TextBox();
            this.textBoxSentMessage1 = new System.Windows.Forms.TextBox();
            this.numericUpDownPollingPeriodicity = new MyApp.BaseForm.Controls.ObdRequestRecordControl.LabelNum();
            this.labelPollingPeriodicity = new System.Windows.Forms.Label();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.numericUpDownDataStart = new MyApp.BaseForm.Controls.ObdRequestRecordControl.LabelNum();
            this.checkBoxSignedRawValue = new System.Windows.Forms.CheckBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.numericUpDownDataLength = new MyApp.BaseForm.Controls.ObdRequestRecordControl.LabelNum();
            this.numericUpDownOffset = new MyApp.BaseForm.Controls.ObdRequestRecordControl.LabelNum();
            this.label7 = new System.Windows.Forms.Label();
            this.numericUpDownResolution = new MyApp.BaseForm.Controls.ObdRequestRecordControl.LabelNum();
            this.checkBoxEnabled = new System.Windows.Forms.CheckBox();
            this.labelTitle = new System.Windows.Forms.Label();
            this.checkBoxReadOnCAN4 = new System.Windows.Forms.CheckBox();
            this.checkBoxJ1939IdFilter = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            this.panelFunctionalAddressing.SuspendLayout();
            this.groupBoxRequestFrame.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // checkBoxExtendedAddresing
            // 
            this.checkBoxExtendedAddresing.AutoSize = true;
            this.checkBoxExtendedAddresing.Location = new System.Drawing.Point(10, 19);
            this.checkBoxExtendedAddresing.Name = "checkBoxExtendedAddresing";
            this.checkBoxExtendedAddresing.Size = new System.Drawing.Size(120, 17);
            this.checkBoxExtendedAddresing.TabIndex = 2;
            this.checkBoxExtendedAddresing.Text = "Extended addresing";
            this.checkBoxExtendedAddresing.UseVisualStyleBackColor = true;
            this.checkBoxExtendedAddresing.CheckedChanged += new System.EventHandler(this.checkBoxExtendedAddresing_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.panelFunctionalAddressing);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.textBoxFrameAddress);
            this.groupBox1.Controls.Add(this.checkBoxMultipleResponder);
            this.groupBox1.Controls.Add(this.checkBoxExtendedAddresing);
            this.groupBox1.Location = new System.Drawing.Point(7, 56);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(426, 118);
            this.groupBox1.TabIndex = 7;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Addressing";
            // 
            // panelFunctionalAddressing
            // 
            this.panelFunctionalAddressing.Controls.Add(this.radioButtonFunctionalAddressing);
            this.panelFunctionalAddressing.Controls.Add(this.label3);
            this.panelFunctionalAddressing.Controls.Add(this.radioButtonPhysicalAddressing);
            this.panelFunctionalAddressing.Controls.Add(this.textBoxTargetAddress);
            this.panelFunctionalAddressing.Controls.Add(this.textBoxSourceAddress);
            this.panelFunctionalAddressing.Controls.Add(this.label1);
            this.panelFunctionalAddressing.Location = new System.Drawing.Point(10, 65);
            this.panelFunctionalAddressing.Margin = new System.Windows.Forms.Padding(0);
            this.panelFunctionalAddressing.Name = "panelFunctionalAddressing";
            this.panelFunctionalAddressing.Size = new System.Drawing.Size(294, 50);
            this.panelFunctionalAddressing.TabIndex = 15;
            // 
            // radioButtonFunctionalAddressing
            // 
            this.radioButtonFunctionalAddressing.AutoSize = true;
            this.radioButtonFunctionalAddressing.Checked = true;
            this.radioButtonFunctionalAddressing.Location = new System.Drawing.Point(0, 0);
            this.radioButtonFunctionalAddressing.Name = "radioButtonFunctionalAddressing";
            this.radioButtonFunctionalAddressing.Size = new System.Drawing.Size(128, 17);
            this.radioButtonFunctionalAddressing.TabIndex = 7;
            this.radioButtonFunctionalAddressing.TabStop = true;
            this.radioButtonFunctionalAddressing.Text = "Functional addressing";
            this.radioButtonFunctionalAddressing.UseVisualStyleBackColor = true;
            this.radioButtonFunctionalAddressing.CheckedChanged += new System.EventHandler(this.radioButtonFunctionalAddressing_CheckedChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(124, 26);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(81, 13);
            this.label3.TabIndex = 14;
            this.label3.Text = "Target address:";
            // 
            // radioButtonPhysicalAddressing
            // 
            this.radioButtonPhysicalAddressing.AutoSize = true;
            this.radioButtonPhysicalAddressing.Location = new System.Drawing.Point(134, 0);
            this.radioButtonPhysicalAddressing.Name = "radioButtonPhysicalAddressing";
            this.radioButtonPhysicalAddressing.Size = new System.Drawing.Size(118, 17);
            this.radioButtonPhysicalAddressing.TabIndex = 8;
            this.radioButtonPhysicalAddressing.Text = "Physical addressing";
            this.radioButtonPhysicalAddressing.UseVisualStyleBackColor = true;
            this.radioButtonPhysicalAddressing.CheckedChanged += new System.EventHandler(this.radioButtonPhysicalAddressing_CheckedChanged);
            // 
            // textBoxTargetAddress
            // 
            this.textBoxTargetAddress.Location = new System.Drawing.Point(211, 23);
            this.textBoxTargetAddress.MaxLength = 2;
            this.textBoxTargetAddress.Name = "textBoxTargetAddress";
            this.textBoxTargetAddress.Size = new System.Drawing.Size(31, 20);
            this.textBoxTargetAddress.TabIndex = 10;
            this.textBoxTargetAddress.Text = "00";
            this.textBoxTargetAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxTargetAddress.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxTargetAddress.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxTargetAddress.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSourceAddress
            // 
            this.textBoxSourceAddress.Location = new System.Drawing.Point(87, 23);
            this.textBoxSourceAddress.MaxLength = 2;
            this.textBoxSourceAddress.Name = "textBoxSourceAddress";
            this.textBoxSourceAddress.Size = new System.Drawing.Size(31, 20);
            this.textBoxSourceAddress.TabIndex = 9;
            this.textBoxSourceAddress.Text = "00";
            this.textBoxSourceAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSourceAddress.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSourceAddress.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSourceAddress.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(-3, 26);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(84, 13);
            this.label1.TabIndex = 12;
            this.label1.Text = "Source address:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(7, 45);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(105, 13);
            this.label2.TabIndex = 8;
            this.label2.Text = "Frame address (hex):";
            // 
            // textBoxFrameAddress
            // 
            this.textBoxFrameAddress.Location = new System.Drawing.Point(118, 42);
            this.textBoxFrameAddress.Name = "textBoxFrameAddress";
            this.textBoxFrameAddress.Size = new System.Drawing.Size(63, 20);
            this.textBoxFrameAddress.TabIndex = 6;
            this.textBoxFrameAddress.Text = "000";
            this.textBoxFrameAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxFrameAddress.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxFrameAddress.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxFrameAddress.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // checkBoxMultipleResponder
            // 
            this.checkBoxMultipleResponder.AutoSize = true;
            this.checkBoxMultipleResponder.Location = new System.Drawing.Point(137, 19);
            this.checkBoxMultipleResponder.Name = "checkBoxMultipleResponder";
            this.checkBoxMultipleResponder.Size = new System.Drawing.Size(112, 17);
            this.checkBoxMultipleResponder.TabIndex = 4;
            this.checkBoxMultipleResponder.Text = "Multiple responder";
            this.checkBoxMultipleResponder.UseVisualStyleBackColor = true;
            // 
            // checkBoxMotorola
            // 
            this.checkBoxMotorola.AutoSize = true;
            this.checkBoxMotorola.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxMotorola.Location = new System.Drawing.Point(211, 51);
            this.checkBoxMotorola.Name = "checkBoxMotorola";
            this.checkBoxMotorola.Padding = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.checkBoxMotorola.Size = new System.Drawing.Size(119, 20);
            this.checkBoxMotorola.TabIndex = 5;
            this.checkBoxMotorola.Text = "Motorola format";
            this.checkBoxMotorola.UseVisualStyleBackColor = true;
            // 
            // checkBoxSniffedData
            // 
            this.checkBoxSniffedData.AutoSize = true;
            this.checkBoxSniffedData.Location = new System.Drawing.Point(85, 33);
            this.checkBoxSniffedData.Name = "checkBoxSniffedData";
            this.checkBoxSniffedData.Size = new System.Drawing.Size(83, 17);
            this.checkBoxSniffedData.TabIndex = 3;
            this.checkBoxSniffedData.Text = "Sniffed data";
            this.checkBoxSniffedData.UseVisualStyleBackColor = true;
            this.checkBoxSniffedData.CheckedChanged += new System.EventHandler(this.checkBoxSniffedData_CheckedChanged);
            // 
            // groupBoxRequestFrame
            // 
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage8);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage7);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage6);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage5);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage4);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage3);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage2);
            this.groupBoxRequestFrame.Controls.Add(this.textBoxSentMessage1);
            this.groupBoxRequestFrame.Location = new System.Drawing.Point(7, 180);
            this.groupBoxRequestFrame.Name = "groupBoxRequestFrame";
            this.groupBoxRequestFrame.Size = new System.Drawing.Size(310, 46);
            this.groupBoxRequestFrame.TabIndex = 8;
            this.groupBoxRequestFrame.TabStop = false;
            this.groupBoxRequestFrame.Text = "Request frame - Sent message (hex)";
            // 
            // textBoxSentMessage8
            // 
            this.textBoxSentMessage8.Location = new System.Drawing.Point(269, 19);
            this.textBoxSentMessage8.MaxLength = 2;
            this.textBoxSentMessage8.Name = "textBoxSentMessage8";
            this.textBoxSentMessage8.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage8.TabIndex = 107;
            this.textBoxSentMessage8.Text = "00";
            this.textBoxSentMessage8.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage8.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage8.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage8.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage7
            // 
            this.textBoxSentMessage7.Location = new System.Drawing.Point(232, 19);
            this.textBoxSentMessage7.MaxLength = 2;
            this.textBoxSentMessage7.Name = "textBoxSentMessage7";
            this.textBoxSentMessage7.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage7.TabIndex = 106;
            this.textBoxSentMessage7.Text = "00";
            this.textBoxSentMessage7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage7.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage7.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage7.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage6
            // 
            this.textBoxSentMessage6.Location = new System.Drawing.Point(195, 19);
            this.textBoxSentMessage6.MaxLength = 2;
            this.textBoxSentMessage6.Name = "textBoxSentMessage6";
            this.textBoxSentMessage6.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage6.TabIndex = 105;
            this.textBoxSentMessage6.Text = "00";
            this.textBoxSentMessage6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage6.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage6.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage6.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage5
            // 
            this.textBoxSentMessage5.Location = new System.Drawing.Point(158, 19);
            this.textBoxSentMessage5.MaxLength = 2;
            this.textBoxSentMessage5.Name = "textBoxSentMessage5";
            this.textBoxSentMessage5.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage5.TabIndex = 104;
            this.textBoxSentMessage5.Text = "00";
            this.textBoxSentMessage5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage5.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage5.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage5.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage4
            // 
            this.textBoxSentMessage4.Location = new System.Drawing.Point(121, 19);
            this.textBoxSentMessage4.MaxLength = 2;
            this.textBoxSentMessage4.Name = "textBoxSentMessage4";
            this.textBoxSentMessage4.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage4.TabIndex = 103;
            this.textBoxSentMessage4.Text = "00";
            this.textBoxSentMessage4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage4.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage4.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage4.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage3
            // 
            this.textBoxSentMessage3.Location = new System.Drawing.Point(84, 19);
            this.textBoxSentMessage3.MaxLength = 2;
            this.textBoxSentMessage3.Name = "textBoxSentMessage3";
            this.textBoxSentMessage3.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage3.TabIndex = 102;
            this.textBoxSentMessage3.Text = "00";
            this.textBoxSentMessage3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage3.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage3.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage3.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage2
            // 
            this.textBoxSentMessage2.Location = new System.Drawing.Point(47, 19);
            this.textBoxSentMessage2.MaxLength = 2;
            this.textBoxSentMessage2.Name = "textBoxSentMessage2";
            this.textBoxSentMessage2.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage2.TabIndex = 101;
            this.textBoxSentMessage2.Text = "00";
            this.textBoxSentMessage2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage2.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage2.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // textBoxSentMessage1
            // 
            this.textBoxSentMessage1.Location = new System.Drawing.Point(10, 19);
            this.textBoxSentMessage1.MaxLength = 2;
            this.textBoxSentMessage1.Name = "textBoxSentMessage1";
            this.textBoxSentMessage1.Size = new System.Drawing.Size(31, 20);
            this.textBoxSentMessage1.TabIndex = 100;
            this.textBoxSentMessage1.Text = "00";
            this.textBoxSentMessage1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.textBoxSentMessage1.Enter += new System.EventHandler(this.textBox_HEX_Enter);
            this.textBoxSentMessage1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_HEX_KeyPress);
            this.textBoxSentMessage1.Leave += new System.EventHandler(this.textBox_HEX_Leave);
            // 
            // numericUpDownPollingPeriodicity
            // 
            this.numericUpDownPollingPeriodicity.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.numericUpDownPollingPeriodicity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDownPollingPeriodicity.DecimalPlaces = 0;
            this.numericUpDownPollingPeriodicity.Increment = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numericUpDownPollingPeriodicity.Location = new System.Drawing.Point(323, 199);
            this.numericUpDownPollingPeriodicity.Maximum = new decimal(new int[] {
            50000,
            0,
            0,
            0});
            this.numericUpDownPollingPeriodicity.Minimum = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.numericUpDownPollingPeriodicity.Name = "numericUpDownPollingPeriodicity";
            this.numericUpDownPollingPeriodicity.Size = new System.Drawing.Size(80, 20);
            this.numericUpDownPollingPeriodicity.TabIndex = 200;
            this.numericUpDownPollingPeriodicity.Text = "0";
            this.numericUpDownPollingPeriodicity.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.numericUpDownPollingPeriodicity.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            // 
            // labelPollingPeriodicity
            // 
            this.labelPollingPeriodicity.AutoSize = true;
            this.labelPollingPeriodicity.Location = new System.Drawing.Point(320, 180);
            this.labelPollingPeriodicity.Name = "labelPollingPeriodicity";
            this.labelPollingPeriodicity.Size = new System.Drawing.Size(113, 13);
            this.labelPollingPeriodicity.TabIndex = 15;
            this.labelPollingPeriodicity.Text = "Polling periodicity (ms):";
            // 
            // groupBox3
            // 
            this.groupBox3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox3.Controls.Add(this.tableLayoutPanel1);
            this.groupBox3.Location = new System.Drawing.Point(7, 232);
            this.groupBox3.Margin = new System.Windows.Forms.Padding(7, 3, 7, 7);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Padding = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.groupBox3.Size = new System.Drawing.Size(426, 91);
            this.groupBox3.TabIndex = 16;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Replay frame";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel1.Controls.Add(this.numericUpDownDataStart, 3, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSignedRawValue, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.label6, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.label8, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.label5, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.numericUpDownDataLength, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.numericUpDownOffset, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.label7, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.numericUpDownResolution, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxMotorola, 2, 2);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(4, 15);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(418, 74);
            this.tableLayoutPanel1.TabIndex = 19;
            // 
            // numericUpDownDataStart
            // 
            this.numericUpDownDataStart.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.numericUpDownDataStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDownDataStart.DecimalPlaces = 0;
            this.numericUpDownDataStart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.numericUpDownDataStart.Increment = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numericUpDownDataStart.Location = new System.Drawing.Point(336, 1);
            this.numericUpDownDataStart.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.numericUpDownDataStart.Maximum = new decimal(new int[] {
            255,
            0,
            0,
            0});
            this.numericUpDownDataStart.Minimum = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.numericUpDownDataStart.Name = "numericUpDownDataStart";
            this.numericUpDownDataStart.Size = new System.Drawing.Size(79, 22);
            this.numericUpDownDataStart.TabIndex = 302;
            this.numericUpDownDataStart.Text = "0";
            this.numericUpDownDataStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.numericUpDownDataStart.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            // 
            // checkBoxSignedRawValue
            // 
            this.checkBoxSignedRawValue.AutoSize = true;
            this.checkBoxSignedRawValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSignedRawValue.Location = new System.Drawing.Point(3, 51);
            this.checkBoxSignedRawValue.Name = "checkBoxSignedRawValue";
            this.checkBoxSignedRawValue.Padding = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.checkBoxSignedRawValue.Size = new System.Drawing.Size(119, 20);
            this.checkBoxSignedRawValue.TabIndex = 304;
            this.checkBoxSignedRawValue.Text = "Signed raw value";
            this.checkBoxSignedRawValue.UseVisualStyleBackColor = true;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label6.Location = new System.Drawing.Point(3, 25);
            this.label6.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(119, 22);
            this.label6.TabIndex = 15;
            this.label6.Text = "Offset";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label8.Location = new System.Drawing.Point(211, 25);
            this.label8.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(119, 22);
            this.label8.TabIndex = 17;
            this.label8.Text = "Data length (bit)";
            this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label5.Location = new System.Drawing.Point(3, 1);
            this.label5.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(119, 22);
            this.label5.TabIndex = 14;
            this.label5.Text = "Resolution";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // numericUpDownDataLength
            // 
            this.numericUpDownDataLength.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.numericUpDownDataLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDownDataLength.DecimalPlaces = 0;
            this.numericUpDownDataLength.Dock = System.Windows.Forms.DockStyle.Fill;
            this.numericUpDownDataLength.Increment = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numericUpDownDataLength.Location = new System.Drawing.Point(336, 25);
            this.numericUpDownDataLength.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.numericUpDownDataLength.Maximum = new decimal(new int[] {
            255,
            0,
            0,
            0});
            this.numericUpDownDataLength.Minimum = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.numericUpDownDataLength.Name = "numericUpDownDataLength";
            this.numericUpDownDataLength.Size = new System.Drawing.Size(79, 22);
            this.numericUpDownDataLength.TabIndex = 303;
            this.numericUpDownDataLength.Text = "0";
            this.numericUpDownDataLength.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.numericUpDownDataLength.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            // 
            // numericUpDownOffset
            // 
            this.numericUpDownOffset.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.numericUpDownOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDownOffset.DecimalPlaces = 5;
            this.numericUpDownOffset.Dock = System.Windows.Forms.DockStyle.Fill;
            this.numericUpDownOffset.Increment = new decimal(new int[] {
            1,
            0,
            0,
            327680});
            this.numericUpDownOffset.Location = new System.Drawing.Point(128, 25);
            this.numericUpDownOffset.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.numericUpDownOffset.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.numericUpDownOffset.Minimum = new decimal(new int[] {
            100000,
            0,
            0,
            -2147483648});
            this.numericUpDownOffset.Name = "numericUpDownOffset";
            this.numericUpDownOffset.Size = new System.Drawing.Size(77, 22);
            this.numericUpDownOffset.TabIndex = 301;
            this.numericUpDownOffset.Text = "0,00000";
            this.numericUpDownOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.numericUpDownOffset.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label7.Location = new System.Drawing.Point(211, 1);
            this.label7.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(119, 22);
            this.label7.TabIndex = 16;
            this.label7.Text = "Data start (bit)";
            this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // numericUpDownResolution
            // 
            this.numericUpDownResolution.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.numericUpDownResolution.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.numericUpDownResolution.DecimalPlaces = 5;
            this.numericUpDownResolution.Dock = System.Windows.Forms.DockStyle.Fill;
            this.numericUpDownResolution.Increment = new decimal(new int[] {
            1,
            0,
            0,
            327680});
            this.numericUpDownResolution.Location = new System.Drawing.Point(128, 1);
            this.numericUpDownResolution.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.numericUpDownResolution.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.numericUpDownResolution.Minimum = new decimal(new int[] {
            100000,
            0,
            0,
            -2147483648});
            this.numericUpDownResolution.Name = "numericUpDownResolution";
            this.numericUpDownResolution.Size = new System.Drawing.Size(77, 22);
            this.numericUpDownResolution.TabIndex = 300;
            this.numericUpDownResolution.Text = "0,00000";
            this.numericUpDownResolution.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.numericUpDownResolution.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            // 
            // checkBoxEnabled
            // 
            this.checkBoxEnabled.AutoSize = true;
            this.checkBoxEnabled.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.checkBoxEnabled.Location = new System.Drawing.Point(7, 33);
            this.checkBoxEnabled.Margin = new System.Windows.Forms.Padding(7, 3, 3, 3);
            this.checkBoxEnabled.Name = "checkBoxEnabled";
            this.checkBoxEnabled.Size = new System.Drawing.Size(72, 17);
            this.checkBoxEnabled.TabIndex = 1;
            this.checkBoxEnabled.Text = "Enabled";
            this.checkBoxEnabled.UseVisualStyleBackColor = true;
            this.checkBoxEnabled.CheckedChanged += new System.EventHandler(this.checkBoxEnabled_CheckedChanged);
            // 
            // labelTitle
            // 
            this.labelTitle.AutoSize = true;
            this.labelTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelTitle.ForeColor = System.Drawing.Color.Black;
            this.labelTitle.Location = new System.Drawing.Point(4, 7);
            this.labelTitle.Margin = new System.Windows.Forms.Padding(7, 7, 3, 7);
            this.labelTitle.Name = "labelTitle";
            this.labelTitle.Size = new System.Drawing.Size(50, 16);
            this.labelTitle.TabIndex = 201;
            this.labelTitle.Text = "TITLE";
            // 
            // checkBoxReadOnCAN4
            // 
            this.checkBoxReadOnCAN4.AutoSize = true;
            this.checkBoxReadOnCAN4.Location = new System.Drawing.Point(174, 33);
            this.checkBoxReadOnCAN4.Name = "checkBoxReadOnCAN4";
            this.checkBoxReadOnCAN4.Size = new System.Drawing.Size(98, 17);
            this.checkBoxReadOnCAN4.TabIndex = 202;
            this.checkBoxReadOnCAN4.Text = "Read on CAN4";
            this.checkBoxReadOnCAN4.UseVisualStyleBackColor = true;
            // 
            // checkBoxJ1939IdFilter
            // 
            this.checkBoxJ1939IdFilter.AutoSize = true;
            this.checkBoxJ1939IdFilter.Location = new System.Drawing.Point(278, 33);
            this.checkBoxJ1939IdFilter.Name = "checkBoxJ1939IdFilter";
            this.checkBoxJ1939IdFilter.Size = new System.Drawing.Size(88, 17);
            this.checkBoxJ1939IdFilter.TabIndex = 203;
            this.checkBoxJ1939IdFilter.Text = "J1939 id filter";
            this.checkBoxJ1939IdFilter.UseVisualStyleBackColor = true;
            // 
            // ObdRequestRecordControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.checkBoxJ1939IdFilter);
            this.Controls.Add(this.checkBoxReadOnCAN4);
            this.Controls.Add(this.labelTitle);
            this.Controls.Add(this.checkBoxEnabled);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.labelPollingPeriodicity);
            this.Controls.Add(this.numericUpDownPollingPeriodicity);
            this.Controls.Add(this.groupBoxRequestFrame);
            this.Controls.Add(this.checkBoxSniffedData);
            this.Controls.Add(this.groupBox1);
            this.Name = "ObdRequestRecordControl";
            this.Size = new System.Drawing.Size(440, 330);
            this.Load += new System.EventHandler(this.OBDRequestRecord_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.panelFunctionalAddressing.ResumeLayout(false);
            this.panelFunctionalAddressing.PerformLayout();
            this.groupBoxRequestFrame.ResumeLayout(false);
            this.groupBoxRequestFrame.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.CheckBox checkBoxExtendedAddresing;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox textBoxTargetAddress;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBoxSourceAddress;
        private System.Windows.Forms.RadioButton radioButtonPhysicalAddressing;
        private System.Windows.Forms.RadioButton radioButtonFunctionalAddressing;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textBoxFrameAddress;
        private System.Windows.Forms.CheckBox checkBoxMotorola;
        private System.Windows.Forms.CheckBox checkBoxMultipleResponder;
        private System.Windows.Forms.CheckBox checkBoxSniffedData;
        private System.Windows.Forms.GroupBox groupBoxRequestFrame;
        private System.Windows.Forms.TextBox textBoxSentMessage8;
        private System.Windows.Forms.TextBox textBoxSentMessage7;
        private System.Windows.Forms.TextBox textBoxSentMessage6;
        private System.Windows.Forms.TextBox textBoxSentMessage5;
        private System.Windows.Forms.TextBox textBoxSentMessage4;
        private System.Windows.Forms.TextBox textBoxSentMessage3;
        private System.Windows.Forms.TextBox textBoxSentMessage2;
        private System.Windows.Forms.TextBox textBoxSentMessage1;
        private ObdRequestRecordControl.LabelNum numericUpDownPollingPeriodicity;
        private System.Windows.Forms.Label labelPollingPeriodicity;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private ObdRequestRecordControl.LabelNum numericUpDownDataStart;
        private System.Windows.Forms.CheckBox checkBoxSignedRawValue;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label5;
        private ObdRequestRecordControl.LabelNum numericUpDownDataLength;
        private ObdRequestRecordControl.LabelNum numericUpDownOffset;
        private System.Windows.Forms.Label label7;
        private ObdRequestRecordControl.LabelNum numericUpDownResolution;
        private System.Windows.Forms.CheckBox checkBoxEnabled;
        private System.Windows.Forms.Panel panelFunctionalAddressing;
        private System.Windows.Forms.Label labelTitle;
        private System.Windows.Forms.CheckBox checkBoxReadOnCAN4;
        private System.Windows.Forms.CheckBox checkBoxJ1939IdFilter;
    }
}
