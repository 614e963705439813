<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_GridMod
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_GridMod))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txt_value = New System.Windows.Forms.TextBox()
        Me.radio1 = New System.Windows.Forms.RadioButton()
        Me.radio2 = New System.Windows.Forms.RadioButton()
        Me.radio3 = New System.Windows.Forms.RadioButton()
        Me.lbl_value = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn_header = New System.Windows.Forms.Button()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.radio4 = New System.Windows.Forms.RadioButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btn_copy_selected = New System.Windows.Forms.Button()
        Me.btn_copy_all = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel_Value = New System.Windows.Forms.Panel()
        Me.btn_undo = New System.Windows.Forms.Button()
        Me.btn_paste_all = New System.Windows.Forms.Button()
        Me.chk_collect = New System.Windows.Forms.CheckBox()
        Me.TimerAid = New System.Windows.Forms.Timer(Me.components)
        Me.btn_table_add = New System.Windows.Forms.Button()
        Me.txt_read = New System.Windows.Forms.TextBox()
        Me.btn_generate = New System.Windows.Forms.Button()
        Me.lbl_read = New System.Windows.Forms.Label()
        Me.Panel_Header = New System.Windows.Forms.Panel()
        Me.Panel_Aided = New System.Windows.Forms.Panel()
        Me.LinkLabel_Back1 = New System.Windows.Forms.LinkLabel()
        Me.btn_help = New System.Windows.Forms.Button()
        Me.btn_generate_header = New System.Windows.Forms.Button()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel_Main = New System.Windows.Forms.Panel()
        Me.num_value = New System.Windows.Forms.NumericUpDown()
        Me.btn_restore_default = New System.Windows.Forms.Button()
        Me.Panel_Linear = New System.Windows.Forms.Panel()
        Me.lbl_asse_x = New System.Windows.Forms.Label()
        Me.lbl_asse_y = New System.Windows.Forms.Label()
        Me.LinkLabel_Back2 = New System.Windows.Forms.LinkLabel()
        Me.lbl_lin_a = New System.Windows.Forms.Label()
        Me.lbl_lin_b = New System.Windows.Forms.Label()
        Me.txt_lin_a = New System.Windows.Forms.TextBox()
        Me.txt_lin_b = New System.Windows.Forms.TextBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.pict_linear = New System.Windows.Forms.PictureBox()
        Me.btn_lin_gen = New System.Windows.Forms.Button()
        Me.chk_linear = New System.Windows.Forms.CheckBox()
        Me.group_sensor_setup = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvHeaderCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvValueCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvDeleteCol = New System.Windows.Forms.DataGridViewButtonColumn()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Value.SuspendLayout()
        Me.Panel_Header.SuspendLayout()
        Me.Panel_Aided.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Main.SuspendLayout()
        CType(Me.num_value, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Linear.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pict_linear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_sensor_setup.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txt_value
        '
        Me.txt_value.Font = New System.Drawing.Font("Consolas", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_value.Location = New System.Drawing.Point(0, 96)
        Me.txt_value.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.txt_value.Name = "txt_value"
        Me.txt_value.Size = New System.Drawing.Size(97, 98)
        Me.txt_value.TabIndex = 100
        Me.txt_value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'radio1
        '
        Me.radio1.AutoSize = True
        Me.radio1.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radio1.Location = New System.Drawing.Point(0, 99)
        Me.radio1.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.radio1.Name = "radio1"
        Me.radio1.Size = New System.Drawing.Size(100, 41)
        Me.radio1.TabIndex = 101
        Me.radio1.TabStop = True
        Me.radio1.Text = "radio1"
        Me.radio1.UseVisualStyleBackColor = True
        '
        'radio2
        '
        Me.radio2.AutoSize = True
        Me.radio2.Checked = True
        Me.radio2.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radio2.Location = New System.Drawing.Point(0, 102)
        Me.radio2.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.radio2.Name = "radio2"
        Me.radio2.Size = New System.Drawing.Size(103, 41)
        Me.radio2.TabIndex = 104
        Me.radio2.TabStop = True
        Me.radio2.Text = "radio2"
        Me.radio2.UseVisualStyleBackColor = True
        '
        'radio3
        '
        Me.radio3.AutoSize = True
        Me.radio3.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radio3.Location = New System.Drawing.Point(0, 105)
        Me.radio3.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.radio3.Name = "radio3"
        Me.radio3.Size = New System.Drawing.Size(106, 41)
        Me.radio3.TabIndex = 107
        Me.radio3.TabStop = True
        Me.radio3.Text = "radio3"
        Me.radio3.UseVisualStyleBackColor = True
        '
        'lbl_value
        '
        Me.lbl_value.Font = New System.Drawing.Font("Consolas", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_value.Location = New System.Drawing.Point(95, 2)
        Me.lbl_value.Margin = New System.Windows.Forms.Padding(3, 2, 3, 1)
        Me.lbl_value.Name = "lbl_value"
        Me.lbl_value.Size = New System.Drawing.Size(108, 52)
        Me.lbl_value.TabIndex = 5
        Me.lbl_value.Text = "lbl_value"
        Me.lbl_value.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 41)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 41)
        Me.Label1.TabIndex = 109
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_header
        '
        Me.btn_header.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_header.Location = New System.Drawing.Point(0, 51)
        Me.btn_header.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_header.Name = "btn_header"
        Me.btn_header.Size = New System.Drawing.Size(97, 18)
        Me.btn_header.TabIndex = 110
        Me.btn_header.Text = "btn"
        Me.btn_header.UseVisualStyleBackColor = True
        '
        'btn_ok
        '
        Me.btn_ok.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btn_ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_ok.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ok.Location = New System.Drawing.Point(0, 111)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(97, 18)
        Me.btn_ok.TabIndex = 71
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'radio4
        '
        Me.radio4.AutoSize = True
        Me.radio4.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radio4.Location = New System.Drawing.Point(0, 112)
        Me.radio4.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.radio4.Name = "radio4"
        Me.radio4.Size = New System.Drawing.Size(64, 41)
        Me.radio4.TabIndex = 113
        Me.radio4.TabStop = True
        Me.radio4.Text = "del"
        Me.radio4.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox1.Location = New System.Drawing.Point(3, 114)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(41, 52)
        Me.PictureBox1.TabIndex = 115
        Me.PictureBox1.TabStop = False
        '
        'btn_copy_selected
        '
        Me.btn_copy_selected.Image = CType(resources.GetObject("btn_copy_selected.Image"), System.Drawing.Image)
        Me.btn_copy_selected.Location = New System.Drawing.Point(95, 114)
        Me.btn_copy_selected.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.btn_copy_selected.Name = "btn_copy_selected"
        Me.btn_copy_selected.Size = New System.Drawing.Size(116, 116)
        Me.btn_copy_selected.TabIndex = 117
        Me.btn_copy_selected.UseVisualStyleBackColor = True
        '
        'btn_copy_all
        '
        Me.btn_copy_all.Image = CType(resources.GetObject("btn_copy_all.Image"), System.Drawing.Image)
        Me.btn_copy_all.Location = New System.Drawing.Point(118, 114)
        Me.btn_copy_all.Name = "btn_copy_all"
        Me.btn_copy_all.Size = New System.Drawing.Size(116, 116)
        Me.btn_copy_all.TabIndex = 119
        Me.btn_copy_all.UseVisualStyleBackColor = True
        '
        'Panel_Value
        '
        Me.Panel_Value.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel_Value.Controls.Add(Me.btn_undo)
        Me.Panel_Value.Controls.Add(Me.btn_copy_all)
        Me.Panel_Value.Controls.Add(Me.PictureBox1)
        Me.Panel_Value.Controls.Add(Me.btn_copy_selected)
        Me.Panel_Value.Controls.Add(Me.lbl_value)
        Me.Panel_Value.Location = New System.Drawing.Point(0, 51)
        Me.Panel_Value.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.Panel_Value.Name = "Panel_Value"
        Me.Panel_Value.Size = New System.Drawing.Size(97, 45)
        Me.Panel_Value.TabIndex = 120
        '
        'btn_undo
        '
        Me.btn_undo.Image = CType(resources.GetObject("btn_undo.Image"), System.Drawing.Image)
        Me.btn_undo.Location = New System.Drawing.Point(3, 2)
        Me.btn_undo.Name = "btn_undo"
        Me.btn_undo.Size = New System.Drawing.Size(41, 52)
        Me.btn_undo.TabIndex = 121
        Me.btn_undo.UseVisualStyleBackColor = True
        '
        'btn_paste_all
        '
        Me.btn_paste_all.Image = CType(resources.GetObject("btn_paste_all.Image"), System.Drawing.Image)
        Me.btn_paste_all.Location = New System.Drawing.Point(45, 122)
        Me.btn_paste_all.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.btn_paste_all.Name = "btn_paste_all"
        Me.btn_paste_all.Size = New System.Drawing.Size(20, 18)
        Me.btn_paste_all.TabIndex = 123
        Me.btn_paste_all.UseVisualStyleBackColor = True
        '
        'chk_collect
        '
        Me.chk_collect.AutoSize = True
        Me.chk_collect.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_collect.Location = New System.Drawing.Point(3, 24)
        Me.chk_collect.Name = "chk_collect"
        Me.chk_collect.Size = New System.Drawing.Size(124, 24)
        Me.chk_collect.TabIndex = 68
        Me.chk_collect.Text = "Collect"
        Me.chk_collect.UseVisualStyleBackColor = True
        '
        'TimerAid
        '
        Me.TimerAid.Interval = 23
        '
        'btn_table_add
        '
        Me.btn_table_add.BackColor = System.Drawing.Color.Azure
        Me.btn_table_add.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btn_table_add.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_table_add.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_table_add.Image = CType(resources.GetObject("btn_table_add.Image"), System.Drawing.Image)
        Me.btn_table_add.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_table_add.Location = New System.Drawing.Point(125, 51)
        Me.btn_table_add.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.btn_table_add.Name = "btn_table_add"
        Me.btn_table_add.Size = New System.Drawing.Size(126, 98)
        Me.btn_table_add.TabIndex = 127
        Me.btn_table_add.Text = "Add Point"
        Me.btn_table_add.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_table_add.UseVisualStyleBackColor = False
        Me.btn_table_add.Visible = False
        '
        'txt_read
        '
        Me.txt_read.BackColor = System.Drawing.Color.Azure
        Me.txt_read.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_read.Font = New System.Drawing.Font("Consolas", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_read.Location = New System.Drawing.Point(0, 51)
        Me.txt_read.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.txt_read.Name = "txt_read"
        Me.txt_read.ReadOnly = True
        Me.txt_read.Size = New System.Drawing.Size(128, 98)
        Me.txt_read.TabIndex = 25
        Me.txt_read.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btn_generate
        '
        Me.btn_generate.BackColor = System.Drawing.Color.Gainsboro
        Me.btn_generate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_generate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn_generate.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btn_generate.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_generate.ForeColor = System.Drawing.Color.Black
        Me.btn_generate.Location = New System.Drawing.Point(129, 0)
        Me.btn_generate.Margin = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btn_generate.Name = "btn_generate"
        Me.btn_generate.Padding = New System.Windows.Forms.Padding(3)
        Me.btn_generate.Size = New System.Drawing.Size(130, 131)
        Me.btn_generate.TabIndex = 132
        Me.btn_generate.Text = "Generate"
        Me.btn_generate.UseVisualStyleBackColor = False
        '
        'lbl_read
        '
        Me.lbl_read.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_read.Location = New System.Drawing.Point(0, 0)
        Me.lbl_read.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.lbl_read.Name = "lbl_read"
        Me.lbl_read.Size = New System.Drawing.Size(128, 41)
        Me.lbl_read.TabIndex = 133
        Me.lbl_read.Text = "label1"
        Me.lbl_read.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel_Header
        '
        Me.Panel_Header.AutoSize = True
        Me.Panel_Header.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel_Header.Controls.Add(Me.Label1)
        Me.Panel_Header.Controls.Add(Me.btn_header)
        Me.Panel_Header.Location = New System.Drawing.Point(134, 0)
        Me.Panel_Header.Name = "Panel_Header"
        Me.Panel_Header.Size = New System.Drawing.Size(97, 103)
        Me.Panel_Header.TabIndex = 135
        Me.Panel_Header.Visible = False
        '
        'Panel_Aided
        '
        Me.Panel_Aided.AutoSize = True
        Me.Panel_Aided.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel_Aided.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel_Aided.Controls.Add(Me.LinkLabel_Back1)
        Me.Panel_Aided.Controls.Add(Me.btn_help)
        Me.Panel_Aided.Controls.Add(Me.dgv)
        Me.Panel_Aided.Controls.Add(Me.Label3)
        Me.Panel_Aided.Controls.Add(Me.lbl_read)
        Me.Panel_Aided.Controls.Add(Me.btn_table_add)
        Me.Panel_Aided.Controls.Add(Me.txt_read)
        Me.Panel_Aided.Location = New System.Drawing.Point(136, 0)
        Me.Panel_Aided.Name = "Panel_Aided"
        Me.Panel_Aided.Size = New System.Drawing.Size(137, 138)
        Me.Panel_Aided.TabIndex = 139
        Me.Panel_Aided.Visible = False
        '
        'LinkLabel_Back1
        '
        Me.LinkLabel_Back1.AutoSize = True
        Me.LinkLabel_Back1.Location = New System.Drawing.Point(140, 141)
        Me.LinkLabel_Back1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.LinkLabel_Back1.Name = "LinkLabel_Back1"
        Me.LinkLabel_Back1.Size = New System.Drawing.Size(142, 38)
        Me.LinkLabel_Back1.TabIndex = 143
        Me.LinkLabel_Back1.TabStop = True
        Me.LinkLabel_Back1.Text = "Link Back"
        '
        'btn_help
        '
        Me.btn_help.BackColor = System.Drawing.Color.Gainsboro
        Me.btn_help.BackgroundImage = CType(resources.GetObject("btn_help.BackgroundImage"), System.Drawing.Image)
        Me.btn_help.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btn_help.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btn_help.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_help.ForeColor = System.Drawing.Color.Black
        Me.btn_help.Location = New System.Drawing.Point(144, 145)
        Me.btn_help.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.btn_help.Name = "btn_help"
        Me.btn_help.Padding = New System.Windows.Forms.Padding(3)
        Me.btn_help.Size = New System.Drawing.Size(56, 131)
        Me.btn_help.TabIndex = 146
        Me.btn_help.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btn_help.UseVisualStyleBackColor = False
        Me.btn_help.Visible = False
        '
        'btn_generate_header
        '
        Me.btn_generate_header.BackColor = System.Drawing.Color.Gainsboro
        Me.btn_generate_header.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_generate_header.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn_generate_header.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btn_generate_header.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_generate_header.ForeColor = System.Drawing.Color.Black
        Me.btn_generate_header.Location = New System.Drawing.Point(0, 0)
        Me.btn_generate_header.Margin = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.btn_generate_header.Name = "btn_generate_header"
        Me.btn_generate_header.Padding = New System.Windows.Forms.Padding(3)
        Me.btn_generate_header.Size = New System.Drawing.Size(130, 131)
        Me.btn_generate_header.TabIndex = 147
        Me.btn_generate_header.Text = "Generate Header"
        Me.btn_generate_header.UseVisualStyleBackColor = False
        '
        'dgv
        '
        Me.dgv.AllowUserToResizeColumns = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvHeaderCol, Me.dgvValueCol, Me.dgvDeleteCol})
        Me.dgv.Location = New System.Drawing.Point(0, 148)
        Me.dgv.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(128, 149)
        Me.dgv.TabIndex = 150
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(116, 151)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 40)
        Me.Label3.TabIndex = 135
        Me.Label3.Text = "Label 3"
        '
        'Panel_Main
        '
        Me.Panel_Main.AutoSize = True
        Me.Panel_Main.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel_Main.Controls.Add(Me.num_value)
        Me.Panel_Main.Controls.Add(Me.btn_restore_default)
        Me.Panel_Main.Controls.Add(Me.Panel_Value)
        Me.Panel_Main.Controls.Add(Me.txt_value)
        Me.Panel_Main.Controls.Add(Me.radio1)
        Me.Panel_Main.Controls.Add(Me.radio2)
        Me.Panel_Main.Controls.Add(Me.btn_paste_all)
        Me.Panel_Main.Controls.Add(Me.radio3)
        Me.Panel_Main.Controls.Add(Me.Label2)
        Me.Panel_Main.Controls.Add(Me.radio4)
        Me.Panel_Main.Controls.Add(Me.btn_ok)
        Me.Panel_Main.Location = New System.Drawing.Point(36, 0)
        Me.Panel_Main.Name = "Panel_Main"
        Me.Panel_Main.Size = New System.Drawing.Size(153, 154)
        Me.Panel_Main.TabIndex = 155
        '
        'num_value
        '
        Me.num_value.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.num_value.Location = New System.Drawing.Point(0, 156)
        Me.num_value.Name = "num_value"
        Me.num_value.Size = New System.Drawing.Size(97, 50)
        Me.num_value.TabIndex = 69
        Me.num_value.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btn_restore_default
        '
        Me.btn_restore_default.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btn_restore_default.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_restore_default.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_restore_default.Location = New System.Drawing.Point(0, 157)
        Me.btn_restore_default.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.btn_restore_default.Name = "btn_restore_default"
        Me.btn_restore_default.Size = New System.Drawing.Size(97, 42)
        Me.btn_restore_default.TabIndex = 66
        Me.btn_restore_default.TabStop = False
        Me.btn_restore_default.Text = "Default"
        Me.btn_restore_default.UseVisualStyleBackColor = True
        '
        'Panel_Linear
        '
        Me.Panel_Linear.AutoSize = True
        Me.Panel_Linear.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel_Linear.Controls.Add(Me.lbl_asse_x)
        Me.Panel_Linear.Controls.Add(Me.lbl_asse_y)
        Me.Panel_Linear.Controls.Add(Me.LinkLabel_Back2)
        Me.Panel_Linear.Controls.Add(Me.lbl_lin_a)
        Me.Panel_Linear.Controls.Add(Me.lbl_lin_b)
        Me.Panel_Linear.Controls.Add(Me.txt_lin_a)
        Me.Panel_Linear.Controls.Add(Me.txt_lin_b)
        Me.Panel_Linear.Controls.Add(Me.PictureBox4)
        Me.Panel_Linear.Controls.Add(Me.PictureBox3)
        Me.Panel_Linear.Controls.Add(Me.pict_linear)
        Me.Panel_Linear.Controls.Add(Me.btn_lin_gen)
        Me.Panel_Linear.Location = New System.Drawing.Point(158, 0)
        Me.Panel_Linear.Name = "Panel_Linear"
        Me.Panel_Linear.Size = New System.Drawing.Size(159, 160)
        Me.Panel_Linear.TabIndex = 143
        Me.Panel_Linear.Visible = False
        '
        'lbl_asse_x
        '
        Me.lbl_asse_x.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_asse_x.AutoSize = True
        Me.lbl_asse_x.BackColor = System.Drawing.Color.Gainsboro
        Me.lbl_asse_x.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_asse_x.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_asse_x.ForeColor = System.Drawing.Color.Black
        Me.lbl_asse_x.Location = New System.Drawing.Point(161, 162)
        Me.lbl_asse_x.Name = "lbl_asse_x"
        Me.lbl_asse_x.Size = New System.Drawing.Size(163, 46)
        Me.lbl_asse_x.TabIndex = 164
        Me.lbl_asse_x.Text = "lbl_asse_x"
        '
        'lbl_asse_y
        '
        Me.lbl_asse_y.AutoSize = True
        Me.lbl_asse_y.BackColor = System.Drawing.Color.Gainsboro
        Me.lbl_asse_y.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_asse_y.Font = New System.Drawing.Font("Consolas", 1.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_asse_y.ForeColor = System.Drawing.Color.SteelBlue
        Me.lbl_asse_y.Location = New System.Drawing.Point(165, 17)
        Me.lbl_asse_y.Name = "lbl_asse_y"
        Me.lbl_asse_y.Size = New System.Drawing.Size(163, 46)
        Me.lbl_asse_y.TabIndex = 166
        Me.lbl_asse_y.Text = "lbl_asse_y"
        '
        'LinkLabel_Back2
        '
        Me.LinkLabel_Back2.AutoSize = True
        Me.LinkLabel_Back2.Location = New System.Drawing.Point(140, 167)
        Me.LinkLabel_Back2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.LinkLabel_Back2.Name = "LinkLabel_Back2"
        Me.LinkLabel_Back2.Size = New System.Drawing.Size(142, 38)
        Me.LinkLabel_Back2.TabIndex = 168
        Me.LinkLabel_Back2.TabStop = True
        Me.LinkLabel_Back2.Text = "Link Back"
        '
        'lbl_lin_a
        '
        Me.lbl_lin_a.AutoSize = True
        Me.lbl_lin_a.BackColor = System.Drawing.Color.White
        Me.lbl_lin_a.Location = New System.Drawing.Point(169, 137)
        Me.lbl_lin_a.Name = "lbl_lin_a"
        Me.lbl_lin_a.Padding = New System.Windows.Forms.Padding(3)
        Me.lbl_lin_a.Size = New System.Drawing.Size(170, 87)
        Me.lbl_lin_a.TabIndex = 171
        Me.lbl_lin_a.Text = "lbl_lin_a"
        '
        'lbl_lin_b
        '
        Me.lbl_lin_b.AutoSize = True
        Me.lbl_lin_b.BackColor = System.Drawing.Color.White
        Me.lbl_lin_b.Location = New System.Drawing.Point(169, 172)
        Me.lbl_lin_b.Name = "lbl_lin_b"
        Me.lbl_lin_b.Padding = New System.Windows.Forms.Padding(3)
        Me.lbl_lin_b.Size = New System.Drawing.Size(170, 87)
        Me.lbl_lin_b.TabIndex = 173
        Me.lbl_lin_b.Text = "lbl_lin_b"
        '
        'txt_lin_a
        '
        Me.txt_lin_a.BackColor = System.Drawing.Color.FromArgb(CType(CType(11, Byte), Integer), CType(CType(11, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.txt_lin_a.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.txt_lin_a.Location = New System.Drawing.Point(174, 128)
        Me.txt_lin_a.Name = "txt_lin_a"
        Me.txt_lin_a.Size = New System.Drawing.Size(175, 41)
        Me.txt_lin_a.TabIndex = 176
        '
        'txt_lin_b
        '
        Me.txt_lin_b.BackColor = System.Drawing.Color.FromArgb(CType(CType(11, Byte), Integer), CType(CType(11, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.txt_lin_b.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_lin_b.Location = New System.Drawing.Point(174, 177)
        Me.txt_lin_b.Name = "txt_lin_b"
        Me.txt_lin_b.Size = New System.Drawing.Size(175, 41)
        Me.txt_lin_b.TabIndex = 178
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(97, 179)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(180, 181)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 182
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(183, 184)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(52, 38)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 143
        Me.PictureBox3.TabStop = False
        '
        'pict_linear
        '
        Me.pict_linear.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pict_linear.Image = CType(resources.GetObject("pict_linear.Image"), System.Drawing.Image)
        Me.pict_linear.Location = New System.Drawing.Point(0, 3)
        Me.pict_linear.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.pict_linear.Name = "pict_linear"
        Me.pict_linear.Size = New System.Drawing.Size(159, 159)
        Me.pict_linear.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pict_linear.TabIndex = 146
        Me.pict_linear.TabStop = False
        '
        'btn_lin_gen
        '
        Me.btn_lin_gen.BackColor = System.Drawing.Color.Gainsboro
        Me.btn_lin_gen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_lin_gen.FlatAppearance.BorderColor = System.Drawing.Color.DimGray
        Me.btn_lin_gen.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btn_lin_gen.ForeColor = System.Drawing.Color.Black
        Me.btn_lin_gen.Location = New System.Drawing.Point(0, 185)
        Me.btn_lin_gen.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_lin_gen.Name = "btn_lin_gen"
        Me.btn_lin_gen.Padding = New System.Windows.Forms.Padding(3)
        Me.btn_lin_gen.Size = New System.Drawing.Size(159, 18)
        Me.btn_lin_gen.TabIndex = 186
        Me.btn_lin_gen.Text = "Generate"
        Me.btn_lin_gen.UseVisualStyleBackColor = False
        '
        'chk_linear
        '
        Me.chk_linear.AutoSize = True
        Me.chk_linear.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_linear.Location = New System.Drawing.Point(3, 187)
        Me.chk_linear.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.chk_linear.Name = "chk_linear"
        Me.chk_linear.Size = New System.Drawing.Size(65, 24)
        Me.chk_linear.TabIndex = 67
        Me.chk_linear.Text = "Linear"
        Me.chk_linear.UseVisualStyleBackColor = True
        '
        'group_sensor_setup
        '
        Me.group_sensor_setup.Controls.Add(Me.chk_collect)
        Me.group_sensor_setup.Controls.Add(Me.chk_linear)
        Me.group_sensor_setup.Location = New System.Drawing.Point(36, 188)
        Me.group_sensor_setup.Name = "group_sensor_setup"
        Me.group_sensor_setup.Size = New System.Drawing.Size(97, 60)
        Me.group_sensor_setup.TabIndex = 189
        Me.group_sensor_setup.TabStop = False
        Me.group_sensor_setup.Text = "Tipo String"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btn_generate_header, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btn_generate, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 190)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(128, 131)
        Me.TableLayoutPanel1.TabIndex = 191
        '
        'dgvHeaderCol
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.dgvHeaderCol.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgvHeaderCol.FillWeight = 50.0!
        Me.dgvHeaderCol.HeaderText = "Header value"
        Me.dgvHeaderCol.Name = "dgvHeaderCol"
        Me.dgvHeaderCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.dgvHeaderCol.ToolTipText = "Header values of the field value in row"
        '
        'dgvValueCol
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.dgvValueCol.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvValueCol.FillWeight = 50.0!
        Me.dgvValueCol.HeaderText = "Value"
        Me.dgvValueCol.Name = "dgvValueCol"
        Me.dgvValueCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.dgvValueCol.ToolTipText = "Field values"
        '
        'dgvDeleteCol
        '
        Me.dgvDeleteCol.FillWeight = 60.0!
        Me.dgvDeleteCol.HeaderText = "Delete"
        Me.dgvDeleteCol.Name = "dgvDeleteCol"
        Me.dgvDeleteCol.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDeleteCol.Text = "del"
        Me.dgvDeleteCol.UseColumnTextForButtonValue = True
        '
        'Form_GridMod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(192, 193)
        Me.Controls.Add(Me.group_sensor_setup)
        Me.Controls.Add(Me.Panel_Linear)
        Me.Controls.Add(Me.Panel_Main)
        Me.Controls.Add(Me.Panel_Aided)
        Me.Controls.Add(Me.Panel_Header)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_GridMod"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form_GridMod"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Value.ResumeLayout(False)
        Me.Panel_Header.ResumeLayout(False)
        Me.Panel_Aided.ResumeLayout(False)
        Me.Panel_Aided.PerformLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Main.ResumeLayout(False)
        Me.Panel_Main.PerformLayout()
        CType(Me.num_value, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Linear.ResumeLayout(False)
        Me.Panel_Linear.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pict_linear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_sensor_setup.ResumeLayout(False)
        Me.group_sensor_setup.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txt_value As System.Windows.Forms.TextBox
    Friend WithEvents radio1 As System.Windows.Forms.RadioButton
    Friend WithEvents radio2 As System.Windows.Forms.RadioButton
    Friend WithEvents radio3 As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_value As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn_header As System.Windows.Forms.Button
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents radio4 As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btn_copy_selected As System.Windows.Forms.Button
    Friend WithEvents btn_copy_all As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel_Value As System.Windows.Forms.Panel
    Friend WithEvents btn_paste_all As System.Windows.Forms.Button
    Friend WithEvents chk_collect As System.Windows.Forms.CheckBox
    Friend WithEvents TimerAid As System.Windows.Forms.Timer
    Friend WithEvents btn_table_add As System.Windows.Forms.Button
    Friend WithEvents txt_read As System.Windows.Forms.TextBox
    Friend WithEvents btn_generate As System.Windows.Forms.Button
    Friend WithEvents lbl_read As System.Windows.Forms.Label
    Friend WithEvents Panel_Header As System.Windows.Forms.Panel
    Friend WithEvents Panel_Aided As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents Panel_Main As System.Windows.Forms.Panel
    Friend WithEvents btn_generate_header As System.Windows.Forms.Button
    Friend WithEvents btn_help As System.Windows.Forms.Button
    Friend WithEvents Panel_Linear As System.Windows.Forms.Panel
    Friend WithEvents pict_linear As System.Windows.Forms.PictureBox
    Friend WithEvents btn_lin_gen As System.Windows.Forms.Button
    Friend WithEvents txt_lin_a As System.Windows.Forms.TextBox
    Friend WithEvents txt_lin_b As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_lin_a As System.Windows.Forms.Label
    Friend WithEvents lbl_lin_b As System.Windows.Forms.Label
    Friend WithEvents chk_linear As System.Windows.Forms.CheckBox
    Friend WithEvents group_sensor_setup As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel_Back1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel_Back2 As System.Windows.Forms.LinkLabel
    Friend WithEvents lbl_asse_y As System.Windows.Forms.Label
    Friend WithEvents lbl_asse_x As System.Windows.Forms.Label
    Friend WithEvents btn_restore_default As System.Windows.Forms.Button
    Friend WithEvents btn_undo As System.Windows.Forms.Button
    Friend WithEvents num_value As System.Windows.Forms.NumericUpDown
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dgvHeaderCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvValueCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvDeleteCol As System.Windows.Forms.DataGridViewButtonColumn
End Class
