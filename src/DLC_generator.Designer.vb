<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DLC_generator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DLC_generator))
        Me.lb_record = New System.Windows.Forms.Label()
        Me.rbtn_parked = New System.Windows.Forms.RadioButton()
        Me.g_idling = New System.Windows.Forms.GroupBox()
        Me.idling12_ck = New System.Windows.Forms.CheckBox()
        Me.idling9_ck = New System.Windows.Forms.CheckBox()
        Me.idling8_ck = New System.Windows.Forms.CheckBox()
        Me.idling2_ck = New System.Windows.Forms.CheckBox()
        Me.idling3_ck = New System.Windows.Forms.CheckBox()
        Me.idling5_ck = New System.Windows.Forms.CheckBox()
        Me.idling7_ck = New System.Windows.Forms.CheckBox()
        Me.idling4_ck = New System.Windows.Forms.CheckBox()
        Me.idling6_ck = New System.Windows.Forms.CheckBox()
        Me.idling10_ck = New System.Windows.Forms.CheckBox()
        Me.idling13_ck = New System.Windows.Forms.CheckBox()
        Me.idling1_ck = New System.Windows.Forms.CheckBox()
        Me.idling11_ck = New System.Windows.Forms.CheckBox()
        Me.idling14_ck = New System.Windows.Forms.CheckBox()
        Me.rbtn_idling = New System.Windows.Forms.RadioButton()
        Me.rbtn_power = New System.Windows.Forms.RadioButton()
        Me.parked_txt = New System.Windows.Forms.TextBox()
        Me.parked_btn = New System.Windows.Forms.Button()
        Me.directory_txt = New System.Windows.Forms.TextBox()
        Me.directory_btn = New System.Windows.Forms.Button()
        Me.wind_txt = New System.Windows.Forms.TextBox()
        Me.wind_btn = New System.Windows.Forms.Button()
        Me.xls_txt = New System.Windows.Forms.TextBox()
        Me.xls_btn = New System.Windows.Forms.Button()
        Me.g_parked = New System.Windows.Forms.GroupBox()
        Me.parked2_ck = New System.Windows.Forms.CheckBox()
        Me.parked3_ck = New System.Windows.Forms.CheckBox()
        Me.parked4_ck = New System.Windows.Forms.CheckBox()
        Me.parked5_ck = New System.Windows.Forms.CheckBox()
        Me.parked6_ck = New System.Windows.Forms.CheckBox()
        Me.parked1_ck = New System.Windows.Forms.CheckBox()
        Me.parked7_ck = New System.Windows.Forms.CheckBox()
        Me.idling_txt = New System.Windows.Forms.TextBox()
        Me.idling_btn = New System.Windows.Forms.Button()
        Me.btn_rii = New System.Windows.Forms.Button()
        Me.g_2 = New System.Windows.Forms.GroupBox()
        Me.eqk_btn = New System.Windows.Forms.Button()
        Me.iced_txt = New System.Windows.Forms.TextBox()
        Me.iced_btn = New System.Windows.Forms.Button()
        Me.eqk_txt = New System.Windows.Forms.TextBox()
        Me.power_txt = New System.Windows.Forms.TextBox()
        Me.power_btn = New System.Windows.Forms.Button()
        Me.g_1 = New System.Windows.Forms.GroupBox()
        Me.g_typhoon = New System.Windows.Forms.GroupBox()
        Me.T1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.T2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox14 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.CheckBox11 = New System.Windows.Forms.CheckBox()
        Me.CheckBox12 = New System.Windows.Forms.CheckBox()
        Me.g_power = New System.Windows.Forms.GroupBox()
        Me.CheckBox34 = New System.Windows.Forms.CheckBox()
        Me.CheckBox35 = New System.Windows.Forms.CheckBox()
        Me.CheckBox36 = New System.Windows.Forms.CheckBox()
        Me.CheckBox37 = New System.Windows.Forms.CheckBox()
        Me.CheckBox38 = New System.Windows.Forms.CheckBox()
        Me.CheckBox39 = New System.Windows.Forms.CheckBox()
        Me.CheckBox40 = New System.Windows.Forms.CheckBox()
        Me.CheckBox27 = New System.Windows.Forms.CheckBox()
        Me.CheckBox28 = New System.Windows.Forms.CheckBox()
        Me.CheckBox29 = New System.Windows.Forms.CheckBox()
        Me.CheckBox30 = New System.Windows.Forms.CheckBox()
        Me.CheckBox31 = New System.Windows.Forms.CheckBox()
        Me.CheckBox32 = New System.Windows.Forms.CheckBox()
        Me.CheckBox33 = New System.Windows.Forms.CheckBox()
        Me.CheckBox20 = New System.Windows.Forms.CheckBox()
        Me.CheckBox21 = New System.Windows.Forms.CheckBox()
        Me.CheckBox22 = New System.Windows.Forms.CheckBox()
        Me.CheckBox23 = New System.Windows.Forms.CheckBox()
        Me.CheckBox24 = New System.Windows.Forms.CheckBox()
        Me.CheckBox25 = New System.Windows.Forms.CheckBox()
        Me.CheckBox26 = New System.Windows.Forms.CheckBox()
        Me.CheckBox19 = New System.Windows.Forms.CheckBox()
        Me.CheckBox18 = New System.Windows.Forms.CheckBox()
        Me.CheckBox17 = New System.Windows.Forms.CheckBox()
        Me.CheckBox16 = New System.Windows.Forms.CheckBox()
        Me.CheckBox15 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.g_turbine = New System.Windows.Forms.GroupBox()
        Me.rbtn_swt = New System.Windows.Forms.RadioButton()
        Me.rbtn_elrotor = New System.Windows.Forms.RadioButton()
        Me.g_standard = New System.Windows.Forms.GroupBox()
        Me.rbtn_iec_3 = New System.Windows.Forms.RadioButton()
        Me.rbtn_iec_1 = New System.Windows.Forms.RadioButton()
        Me.confirm_ck = New System.Windows.Forms.CheckBox()
        Me.g_s = New System.Windows.Forms.GroupBox()
        Me.rbtn_typhoon = New System.Windows.Forms.RadioButton()
        Me.rbtn_arb = New System.Windows.Forms.RadioButton()
        Me.Open_idling = New System.Windows.Forms.OpenFileDialog()
        Me.Open_xls = New System.Windows.Forms.OpenFileDialog()
        Me.Folder_directory = New System.Windows.Forms.FolderBrowserDialog()
        Me.go_btn = New System.Windows.Forms.Button()
        Me.Folder_wind = New System.Windows.Forms.FolderBrowserDialog()
        Me.Open_power = New System.Windows.Forms.OpenFileDialog()
        Me.Open_parked = New System.Windows.Forms.OpenFileDialog()
        Me.Open_iced = New System.Windows.Forms.OpenFileDialog()
        Me.Folder_eqk = New System.Windows.Forms.FolderBrowserDialog()
        Me.txt_jobhead = New System.Windows.Forms.TextBox()
        Me.txt_jobrun = New System.Windows.Forms.TextBox()
        Me.txt_jobend = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btn_generator_joblist = New System.Windows.Forms.Button()
        Me.rbtn_n = New System.Windows.Forms.RadioButton()
        Me.rbtn_y = New System.Windows.Forms.RadioButton()
        Me.btn_get_dlc = New System.Windows.Forms.Button()
        Me.clb_dlc = New System.Windows.Forms.CheckedListBox()
        Me.txt_batch_out = New System.Windows.Forms.TextBox()
        Me.txt_runin = New System.Windows.Forms.TextBox()
        Me.cb_dtbladed = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.g_idling.SuspendLayout()
        Me.g_parked.SuspendLayout()
        Me.g_2.SuspendLayout()
        Me.g_1.SuspendLayout()
        Me.g_typhoon.SuspendLayout()
        Me.g_power.SuspendLayout()
        Me.g_turbine.SuspendLayout()
        Me.g_standard.SuspendLayout()
        Me.g_s.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lb_record
        '
        Me.lb_record.AutoSize = True
        Me.lb_record.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lb_record.Location = New System.Drawing.Point(486, 672)
        Me.lb_record.Name = "lb_record"
        Me.lb_record.Size = New System.Drawing.Size(35, 14)
        Me.lb_record.TabIndex = 163
        Me.lb_record.Text = "record"
        Me.lb_record.Visible = False
        '
        'rbtn_parked
        '
        Me.rbtn_parked.AutoSize = True
        Me.rbtn_parked.Location = New System.Drawing.Point(252, 10)
        Me.rbtn_parked.Name = "rbtn_parked"
        Me.rbtn_parked.Size = New System.Drawing.Size(55, 18)
        Me.rbtn_parked.TabIndex = 133
        Me.rbtn_parked.Text = "Parked"
        Me.rbtn_parked.UseVisualStyleBackColor = True
        '
        'g_idling
        '
        Me.g_idling.Controls.Add(Me.idling12_ck)
        Me.g_idling.Controls.Add(Me.idling9_ck)
        Me.g_idling.Controls.Add(Me.idling8_ck)
        Me.g_idling.Controls.Add(Me.idling2_ck)
        Me.g_idling.Controls.Add(Me.idling3_ck)
        Me.g_idling.Controls.Add(Me.idling5_ck)
        Me.g_idling.Controls.Add(Me.idling7_ck)
        Me.g_idling.Controls.Add(Me.idling4_ck)
        Me.g_idling.Controls.Add(Me.idling6_ck)
        Me.g_idling.Controls.Add(Me.idling10_ck)
        Me.g_idling.Controls.Add(Me.idling13_ck)
        Me.g_idling.Controls.Add(Me.idling1_ck)
        Me.g_idling.Controls.Add(Me.idling11_ck)
        Me.g_idling.Controls.Add(Me.idling14_ck)
        Me.g_idling.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.g_idling.Location = New System.Drawing.Point(325, 59)
        Me.g_idling.Name = "g_idling"
        Me.g_idling.Size = New System.Drawing.Size(140, 159)
        Me.g_idling.TabIndex = 128
        Me.g_idling.TabStop = False
        Me.g_idling.Text = "Idling"
        '
        'idling12_ck
        '
        Me.idling12_ck.AutoSize = True
        Me.idling12_ck.Enabled = False
        Me.idling12_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling12_ck.Location = New System.Drawing.Point(8, 18)
        Me.idling12_ck.Name = "idling12_ck"
        Me.idling12_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling12_ck.TabIndex = 134
        Me.idling12_ck.Text = "dlc"
        Me.idling12_ck.UseVisualStyleBackColor = True
        '
        'idling9_ck
        '
        Me.idling9_ck.AutoSize = True
        Me.idling9_ck.Enabled = False
        Me.idling9_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling9_ck.Location = New System.Drawing.Point(8, 37)
        Me.idling9_ck.Name = "idling9_ck"
        Me.idling9_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling9_ck.TabIndex = 133
        Me.idling9_ck.Text = "dlc"
        Me.idling9_ck.UseVisualStyleBackColor = True
        '
        'idling8_ck
        '
        Me.idling8_ck.AutoSize = True
        Me.idling8_ck.Enabled = False
        Me.idling8_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling8_ck.Location = New System.Drawing.Point(8, 58)
        Me.idling8_ck.Name = "idling8_ck"
        Me.idling8_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling8_ck.TabIndex = 132
        Me.idling8_ck.Text = "dlc"
        Me.idling8_ck.UseVisualStyleBackColor = True
        '
        'idling2_ck
        '
        Me.idling2_ck.AutoSize = True
        Me.idling2_ck.Enabled = False
        Me.idling2_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling2_ck.Location = New System.Drawing.Point(8, 78)
        Me.idling2_ck.Name = "idling2_ck"
        Me.idling2_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling2_ck.TabIndex = 131
        Me.idling2_ck.Text = "dlc"
        Me.idling2_ck.UseVisualStyleBackColor = True
        '
        'idling3_ck
        '
        Me.idling3_ck.AutoSize = True
        Me.idling3_ck.Enabled = False
        Me.idling3_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling3_ck.Location = New System.Drawing.Point(8, 98)
        Me.idling3_ck.Name = "idling3_ck"
        Me.idling3_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling3_ck.TabIndex = 130
        Me.idling3_ck.Text = "dlc"
        Me.idling3_ck.UseVisualStyleBackColor = True
        '
        'idling5_ck
        '
        Me.idling5_ck.AutoSize = True
        Me.idling5_ck.Enabled = False
        Me.idling5_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling5_ck.Location = New System.Drawing.Point(8, 116)
        Me.idling5_ck.Name = "idling5_ck"
        Me.idling5_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling5_ck.TabIndex = 126
        Me.idling5_ck.Text = "dlc"
        Me.idling5_ck.UseVisualStyleBackColor = True
        '
        'idling7_ck
        '
        Me.idling7_ck.AutoSize = True
        Me.idling7_ck.Enabled = False
        Me.idling7_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling7_ck.Location = New System.Drawing.Point(8, 136)
        Me.idling7_ck.Name = "idling7_ck"
        Me.idling7_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling7_ck.TabIndex = 124
        Me.idling7_ck.Text = "dlc"
        Me.idling7_ck.UseVisualStyleBackColor = True
        '
        'idling4_ck
        '
        Me.idling4_ck.AutoSize = True
        Me.idling4_ck.Enabled = False
        Me.idling4_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling4_ck.Location = New System.Drawing.Point(74, 18)
        Me.idling4_ck.Name = "idling4_ck"
        Me.idling4_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling4_ck.TabIndex = 129
        Me.idling4_ck.Text = "dlc"
        Me.idling4_ck.UseVisualStyleBackColor = True
        '
        'idling6_ck
        '
        Me.idling6_ck.AutoSize = True
        Me.idling6_ck.Enabled = False
        Me.idling6_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling6_ck.Location = New System.Drawing.Point(74, 38)
        Me.idling6_ck.Name = "idling6_ck"
        Me.idling6_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling6_ck.TabIndex = 125
        Me.idling6_ck.Text = "dlc"
        Me.idling6_ck.UseVisualStyleBackColor = True
        '
        'idling10_ck
        '
        Me.idling10_ck.AutoSize = True
        Me.idling10_ck.Enabled = False
        Me.idling10_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling10_ck.Location = New System.Drawing.Point(74, 58)
        Me.idling10_ck.Name = "idling10_ck"
        Me.idling10_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling10_ck.TabIndex = 128
        Me.idling10_ck.Text = "dlc"
        Me.idling10_ck.UseVisualStyleBackColor = True
        '
        'idling13_ck
        '
        Me.idling13_ck.AutoSize = True
        Me.idling13_ck.Enabled = False
        Me.idling13_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling13_ck.Location = New System.Drawing.Point(74, 78)
        Me.idling13_ck.Name = "idling13_ck"
        Me.idling13_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling13_ck.TabIndex = 127
        Me.idling13_ck.Text = "dlc"
        Me.idling13_ck.UseVisualStyleBackColor = True
        '
        'idling1_ck
        '
        Me.idling1_ck.AutoSize = True
        Me.idling1_ck.Enabled = False
        Me.idling1_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling1_ck.Location = New System.Drawing.Point(74, 98)
        Me.idling1_ck.Name = "idling1_ck"
        Me.idling1_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling1_ck.TabIndex = 121
        Me.idling1_ck.Text = "dlc"
        Me.idling1_ck.UseVisualStyleBackColor = True
        '
        'idling11_ck
        '
        Me.idling11_ck.AutoSize = True
        Me.idling11_ck.Enabled = False
        Me.idling11_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling11_ck.Location = New System.Drawing.Point(74, 116)
        Me.idling11_ck.Name = "idling11_ck"
        Me.idling11_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling11_ck.TabIndex = 123
        Me.idling11_ck.Text = "dlc"
        Me.idling11_ck.UseVisualStyleBackColor = True
        '
        'idling14_ck
        '
        Me.idling14_ck.AutoSize = True
        Me.idling14_ck.Enabled = False
        Me.idling14_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling14_ck.Location = New System.Drawing.Point(74, 135)
        Me.idling14_ck.Name = "idling14_ck"
        Me.idling14_ck.Size = New System.Drawing.Size(41, 20)
        Me.idling14_ck.TabIndex = 122
        Me.idling14_ck.Text = "dlc"
        Me.idling14_ck.UseVisualStyleBackColor = True
        '
        'rbtn_idling
        '
        Me.rbtn_idling.AutoSize = True
        Me.rbtn_idling.Location = New System.Drawing.Point(177, 11)
        Me.rbtn_idling.Name = "rbtn_idling"
        Me.rbtn_idling.Size = New System.Drawing.Size(50, 18)
        Me.rbtn_idling.TabIndex = 132
        Me.rbtn_idling.Text = "Idling"
        Me.rbtn_idling.UseVisualStyleBackColor = True
        '
        'rbtn_power
        '
        Me.rbtn_power.AutoSize = True
        Me.rbtn_power.Location = New System.Drawing.Point(98, 10)
        Me.rbtn_power.Name = "rbtn_power"
        Me.rbtn_power.Size = New System.Drawing.Size(52, 18)
        Me.rbtn_power.TabIndex = 131
        Me.rbtn_power.Text = "Power"
        Me.rbtn_power.UseVisualStyleBackColor = True
        '
        'parked_txt
        '
        Me.parked_txt.Enabled = False
        Me.parked_txt.Location = New System.Drawing.Point(110, 80)
        Me.parked_txt.Name = "parked_txt"
        Me.parked_txt.Size = New System.Drawing.Size(429, 19)
        Me.parked_txt.TabIndex = 122
        '
        'parked_btn
        '
        Me.parked_btn.Enabled = False
        Me.parked_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked_btn.Location = New System.Drawing.Point(19, 78)
        Me.parked_btn.Name = "parked_btn"
        Me.parked_btn.Size = New System.Drawing.Size(85, 25)
        Me.parked_btn.TabIndex = 121
        Me.parked_btn.Text = "Parked.$pj"
        Me.parked_btn.UseVisualStyleBackColor = True
        '
        'directory_txt
        '
        Me.directory_txt.Enabled = False
        Me.directory_txt.Location = New System.Drawing.Point(111, 225)
        Me.directory_txt.Name = "directory_txt"
        Me.directory_txt.Size = New System.Drawing.Size(428, 19)
        Me.directory_txt.TabIndex = 94
        Me.directory_txt.Text = "F:\OneClick\test"
        '
        'directory_btn
        '
        Me.directory_btn.Enabled = False
        Me.directory_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.directory_btn.Location = New System.Drawing.Point(20, 223)
        Me.directory_btn.Name = "directory_btn"
        Me.directory_btn.Size = New System.Drawing.Size(85, 25)
        Me.directory_btn.TabIndex = 93
        Me.directory_btn.Text = "Directory"
        Me.directory_btn.UseVisualStyleBackColor = True
        '
        'wind_txt
        '
        Me.wind_txt.Enabled = False
        Me.wind_txt.Location = New System.Drawing.Point(110, 166)
        Me.wind_txt.Name = "wind_txt"
        Me.wind_txt.Size = New System.Drawing.Size(429, 19)
        Me.wind_txt.TabIndex = 92
        Me.wind_txt.Text = "F:\OneClick\test\Template\wind"
        '
        'wind_btn
        '
        Me.wind_btn.Enabled = False
        Me.wind_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.wind_btn.Location = New System.Drawing.Point(20, 164)
        Me.wind_btn.Name = "wind_btn"
        Me.wind_btn.Size = New System.Drawing.Size(85, 25)
        Me.wind_btn.TabIndex = 91
        Me.wind_btn.Text = "wind"
        Me.wind_btn.UseVisualStyleBackColor = True
        '
        'xls_txt
        '
        Me.xls_txt.Enabled = False
        Me.xls_txt.Location = New System.Drawing.Point(110, 137)
        Me.xls_txt.Name = "xls_txt"
        Me.xls_txt.Size = New System.Drawing.Size(429, 19)
        Me.xls_txt.TabIndex = 90
        Me.xls_txt.Text = "F:\OneClick\test\Template\DLC_iec61400-3_ML_20160129.xlsm"
        '
        'xls_btn
        '
        Me.xls_btn.Enabled = False
        Me.xls_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.xls_btn.Location = New System.Drawing.Point(20, 135)
        Me.xls_btn.Name = "xls_btn"
        Me.xls_btn.Size = New System.Drawing.Size(85, 25)
        Me.xls_btn.TabIndex = 89
        Me.xls_btn.Text = "*.xlsm"
        Me.xls_btn.UseVisualStyleBackColor = True
        '
        'g_parked
        '
        Me.g_parked.Controls.Add(Me.parked2_ck)
        Me.g_parked.Controls.Add(Me.parked3_ck)
        Me.g_parked.Controls.Add(Me.parked4_ck)
        Me.g_parked.Controls.Add(Me.parked5_ck)
        Me.g_parked.Controls.Add(Me.parked6_ck)
        Me.g_parked.Controls.Add(Me.parked1_ck)
        Me.g_parked.Controls.Add(Me.parked7_ck)
        Me.g_parked.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.g_parked.Location = New System.Drawing.Point(471, 60)
        Me.g_parked.Name = "g_parked"
        Me.g_parked.Size = New System.Drawing.Size(75, 158)
        Me.g_parked.TabIndex = 129
        Me.g_parked.TabStop = False
        Me.g_parked.Text = "Parked"
        '
        'parked2_ck
        '
        Me.parked2_ck.AutoSize = True
        Me.parked2_ck.Enabled = False
        Me.parked2_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked2_ck.Location = New System.Drawing.Point(6, 18)
        Me.parked2_ck.Name = "parked2_ck"
        Me.parked2_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked2_ck.TabIndex = 138
        Me.parked2_ck.Text = "dlc"
        Me.parked2_ck.UseVisualStyleBackColor = True
        '
        'parked3_ck
        '
        Me.parked3_ck.AutoSize = True
        Me.parked3_ck.Enabled = False
        Me.parked3_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked3_ck.Location = New System.Drawing.Point(6, 38)
        Me.parked3_ck.Name = "parked3_ck"
        Me.parked3_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked3_ck.TabIndex = 137
        Me.parked3_ck.Text = "dlc"
        Me.parked3_ck.UseVisualStyleBackColor = True
        '
        'parked4_ck
        '
        Me.parked4_ck.AutoSize = True
        Me.parked4_ck.Enabled = False
        Me.parked4_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked4_ck.Location = New System.Drawing.Point(6, 57)
        Me.parked4_ck.Name = "parked4_ck"
        Me.parked4_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked4_ck.TabIndex = 136
        Me.parked4_ck.Text = "dlc"
        Me.parked4_ck.UseVisualStyleBackColor = True
        '
        'parked5_ck
        '
        Me.parked5_ck.AutoSize = True
        Me.parked5_ck.Enabled = False
        Me.parked5_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked5_ck.Location = New System.Drawing.Point(6, 76)
        Me.parked5_ck.Name = "parked5_ck"
        Me.parked5_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked5_ck.TabIndex = 135
        Me.parked5_ck.Text = "dlc"
        Me.parked5_ck.UseVisualStyleBackColor = True
        '
        'parked6_ck
        '
        Me.parked6_ck.AutoSize = True
        Me.parked6_ck.Enabled = False
        Me.parked6_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked6_ck.Location = New System.Drawing.Point(6, 95)
        Me.parked6_ck.Name = "parked6_ck"
        Me.parked6_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked6_ck.TabIndex = 134
        Me.parked6_ck.Text = "dlc"
        Me.parked6_ck.UseVisualStyleBackColor = True
        '
        'parked1_ck
        '
        Me.parked1_ck.AutoSize = True
        Me.parked1_ck.Enabled = False
        Me.parked1_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked1_ck.Location = New System.Drawing.Point(6, 116)
        Me.parked1_ck.Name = "parked1_ck"
        Me.parked1_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked1_ck.TabIndex = 132
        Me.parked1_ck.Text = "dlc"
        Me.parked1_ck.UseVisualStyleBackColor = True
        '
        'parked7_ck
        '
        Me.parked7_ck.AutoSize = True
        Me.parked7_ck.Enabled = False
        Me.parked7_ck.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.parked7_ck.Location = New System.Drawing.Point(6, 135)
        Me.parked7_ck.Name = "parked7_ck"
        Me.parked7_ck.Size = New System.Drawing.Size(41, 20)
        Me.parked7_ck.TabIndex = 133
        Me.parked7_ck.Text = "dlc"
        Me.parked7_ck.UseVisualStyleBackColor = True
        '
        'idling_txt
        '
        Me.idling_txt.Enabled = False
        Me.idling_txt.Location = New System.Drawing.Point(110, 52)
        Me.idling_txt.Name = "idling_txt"
        Me.idling_txt.Size = New System.Drawing.Size(429, 19)
        Me.idling_txt.TabIndex = 88
        Me.idling_txt.Text = "F:\OneClick\test\Template\idling.$PJ"
        '
        'idling_btn
        '
        Me.idling_btn.Enabled = False
        Me.idling_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.idling_btn.Location = New System.Drawing.Point(19, 50)
        Me.idling_btn.Name = "idling_btn"
        Me.idling_btn.Size = New System.Drawing.Size(85, 25)
        Me.idling_btn.TabIndex = 87
        Me.idling_btn.Text = "Idling.$pj"
        Me.idling_btn.UseVisualStyleBackColor = True
        '
        'btn_rii
        '
        Me.btn_rii.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btn_rii.Location = New System.Drawing.Point(347, 672)
        Me.btn_rii.Name = "btn_rii"
        Me.btn_rii.Size = New System.Drawing.Size(130, 22)
        Me.btn_rii.TabIndex = 162
        Me.btn_rii.Text = "Record_input_information"
        Me.btn_rii.UseVisualStyleBackColor = True
        '
        'g_2
        '
        Me.g_2.Controls.Add(Me.eqk_btn)
        Me.g_2.Controls.Add(Me.iced_txt)
        Me.g_2.Controls.Add(Me.iced_btn)
        Me.g_2.Controls.Add(Me.parked_txt)
        Me.g_2.Controls.Add(Me.parked_btn)
        Me.g_2.Controls.Add(Me.directory_txt)
        Me.g_2.Controls.Add(Me.directory_btn)
        Me.g_2.Controls.Add(Me.eqk_txt)
        Me.g_2.Controls.Add(Me.wind_txt)
        Me.g_2.Controls.Add(Me.wind_btn)
        Me.g_2.Controls.Add(Me.xls_txt)
        Me.g_2.Controls.Add(Me.xls_btn)
        Me.g_2.Controls.Add(Me.idling_txt)
        Me.g_2.Controls.Add(Me.idling_btn)
        Me.g_2.Controls.Add(Me.power_txt)
        Me.g_2.Controls.Add(Me.power_btn)
        Me.g_2.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.g_2.Location = New System.Drawing.Point(12, 407)
        Me.g_2.Name = "g_2"
        Me.g_2.Size = New System.Drawing.Size(549, 255)
        Me.g_2.TabIndex = 161
        Me.g_2.TabStop = False
        Me.g_2.Text = "Input_and_Output"
        '
        'eqk_btn
        '
        Me.eqk_btn.Enabled = False
        Me.eqk_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.eqk_btn.Location = New System.Drawing.Point(20, 193)
        Me.eqk_btn.Name = "eqk_btn"
        Me.eqk_btn.Size = New System.Drawing.Size(85, 25)
        Me.eqk_btn.TabIndex = 125
        Me.eqk_btn.Text = "earthquake"
        Me.eqk_btn.UseVisualStyleBackColor = True
        '
        'iced_txt
        '
        Me.iced_txt.Enabled = False
        Me.iced_txt.Location = New System.Drawing.Point(111, 108)
        Me.iced_txt.Name = "iced_txt"
        Me.iced_txt.Size = New System.Drawing.Size(428, 19)
        Me.iced_txt.TabIndex = 124
        '
        'iced_btn
        '
        Me.iced_btn.Enabled = False
        Me.iced_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.iced_btn.Location = New System.Drawing.Point(19, 106)
        Me.iced_btn.Name = "iced_btn"
        Me.iced_btn.Size = New System.Drawing.Size(85, 25)
        Me.iced_btn.TabIndex = 123
        Me.iced_btn.Text = "Iced.$pj"
        Me.iced_btn.UseVisualStyleBackColor = True
        '
        'eqk_txt
        '
        Me.eqk_txt.Enabled = False
        Me.eqk_txt.Location = New System.Drawing.Point(110, 196)
        Me.eqk_txt.Name = "eqk_txt"
        Me.eqk_txt.Size = New System.Drawing.Size(429, 19)
        Me.eqk_txt.TabIndex = 92
        Me.eqk_txt.Text = "E:\One-click\temp01\earthquake"
        '
        'power_txt
        '
        Me.power_txt.Enabled = False
        Me.power_txt.Location = New System.Drawing.Point(110, 24)
        Me.power_txt.Name = "power_txt"
        Me.power_txt.Size = New System.Drawing.Size(429, 19)
        Me.power_txt.TabIndex = 86
        Me.power_txt.Text = "F:\OneClick\test\Template\powprod.$PJ"
        '
        'power_btn
        '
        Me.power_btn.Enabled = False
        Me.power_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.power_btn.Location = New System.Drawing.Point(19, 22)
        Me.power_btn.Name = "power_btn"
        Me.power_btn.Size = New System.Drawing.Size(85, 25)
        Me.power_btn.TabIndex = 85
        Me.power_btn.Text = "Power.$pj"
        Me.power_btn.UseVisualStyleBackColor = True
        '
        'g_1
        '
        Me.g_1.Controls.Add(Me.g_typhoon)
        Me.g_1.Controls.Add(Me.g_power)
        Me.g_1.Controls.Add(Me.g_turbine)
        Me.g_1.Controls.Add(Me.g_standard)
        Me.g_1.Controls.Add(Me.confirm_ck)
        Me.g_1.Controls.Add(Me.g_s)
        Me.g_1.Controls.Add(Me.g_parked)
        Me.g_1.Controls.Add(Me.g_idling)
        Me.g_1.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.g_1.Location = New System.Drawing.Point(12, 12)
        Me.g_1.Name = "g_1"
        Me.g_1.Size = New System.Drawing.Size(549, 389)
        Me.g_1.TabIndex = 164
        Me.g_1.TabStop = False
        Me.g_1.Text = "Load_Case_Selection"
        '
        'g_typhoon
        '
        Me.g_typhoon.Controls.Add(Me.T1)
        Me.g_typhoon.Controls.Add(Me.CheckBox2)
        Me.g_typhoon.Controls.Add(Me.CheckBox3)
        Me.g_typhoon.Controls.Add(Me.CheckBox4)
        Me.g_typhoon.Controls.Add(Me.T2)
        Me.g_typhoon.Controls.Add(Me.CheckBox6)
        Me.g_typhoon.Controls.Add(Me.CheckBox7)
        Me.g_typhoon.Controls.Add(Me.CheckBox8)
        Me.g_typhoon.Controls.Add(Me.CheckBox9)
        Me.g_typhoon.Controls.Add(Me.CheckBox14)
        Me.g_typhoon.Controls.Add(Me.CheckBox10)
        Me.g_typhoon.Controls.Add(Me.CheckBox13)
        Me.g_typhoon.Controls.Add(Me.CheckBox11)
        Me.g_typhoon.Controls.Add(Me.CheckBox12)
        Me.g_typhoon.Location = New System.Drawing.Point(21, 277)
        Me.g_typhoon.Name = "g_typhoon"
        Me.g_typhoon.Size = New System.Drawing.Size(525, 84)
        Me.g_typhoon.TabIndex = 219
        Me.g_typhoon.TabStop = False
        Me.g_typhoon.Text = "Typhoon_case"
        '
        'T1
        '
        Me.T1.AutoSize = True
        Me.T1.Enabled = False
        Me.T1.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T1.Location = New System.Drawing.Point(15, 18)
        Me.T1.Name = "T1"
        Me.T1.Size = New System.Drawing.Size(41, 20)
        Me.T1.TabIndex = 218
        Me.T1.Text = "dlc"
        Me.T1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Enabled = False
        Me.CheckBox2.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(81, 18)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox2.TabIndex = 217
        Me.CheckBox2.Text = "dlc"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Enabled = False
        Me.CheckBox3.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox3.Location = New System.Drawing.Point(153, 18)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox3.TabIndex = 216
        Me.CheckBox3.Text = "dlc"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Enabled = False
        Me.CheckBox4.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox4.Location = New System.Drawing.Point(216, 18)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox4.TabIndex = 215
        Me.CheckBox4.Text = "dlc"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'T2
        '
        Me.T2.AutoSize = True
        Me.T2.Enabled = False
        Me.T2.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.T2.Location = New System.Drawing.Point(282, 18)
        Me.T2.Name = "T2"
        Me.T2.Size = New System.Drawing.Size(41, 20)
        Me.T2.TabIndex = 214
        Me.T2.Text = "dlc"
        Me.T2.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Enabled = False
        Me.CheckBox6.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox6.Location = New System.Drawing.Point(360, 18)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox6.TabIndex = 213
        Me.CheckBox6.Text = "dlc"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Enabled = False
        Me.CheckBox7.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox7.Location = New System.Drawing.Point(15, 39)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox7.TabIndex = 212
        Me.CheckBox7.Text = "dlc"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Enabled = False
        Me.CheckBox8.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox8.Location = New System.Drawing.Point(81, 39)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox8.TabIndex = 211
        Me.CheckBox8.Text = "dlc"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Enabled = False
        Me.CheckBox9.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox9.Location = New System.Drawing.Point(153, 39)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox9.TabIndex = 210
        Me.CheckBox9.Text = "dlc"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox14
        '
        Me.CheckBox14.AutoSize = True
        Me.CheckBox14.Enabled = False
        Me.CheckBox14.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox14.Location = New System.Drawing.Point(216, 39)
        Me.CheckBox14.Name = "CheckBox14"
        Me.CheckBox14.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox14.TabIndex = 205
        Me.CheckBox14.Text = "dlc"
        Me.CheckBox14.UseVisualStyleBackColor = True
        '
        'CheckBox10
        '
        Me.CheckBox10.AutoSize = True
        Me.CheckBox10.Enabled = False
        Me.CheckBox10.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox10.Location = New System.Drawing.Point(282, 39)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox10.TabIndex = 209
        Me.CheckBox10.Text = "dlc"
        Me.CheckBox10.UseVisualStyleBackColor = True
        '
        'CheckBox13
        '
        Me.CheckBox13.AutoSize = True
        Me.CheckBox13.Enabled = False
        Me.CheckBox13.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox13.Location = New System.Drawing.Point(360, 39)
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox13.TabIndex = 206
        Me.CheckBox13.Text = "dlc"
        Me.CheckBox13.UseVisualStyleBackColor = True
        '
        'CheckBox11
        '
        Me.CheckBox11.AutoSize = True
        Me.CheckBox11.Enabled = False
        Me.CheckBox11.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox11.Location = New System.Drawing.Point(15, 59)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox11.TabIndex = 208
        Me.CheckBox11.Text = "dlc"
        Me.CheckBox11.UseVisualStyleBackColor = True
        '
        'CheckBox12
        '
        Me.CheckBox12.AutoSize = True
        Me.CheckBox12.Enabled = False
        Me.CheckBox12.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBox12.Location = New System.Drawing.Point(81, 59)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(41, 20)
        Me.CheckBox12.TabIndex = 207
        Me.CheckBox12.Text = "dlc"
        Me.CheckBox12.UseVisualStyleBackColor = True
        '
        'g_power
        '
        Me.g_power.Controls.Add(Me.CheckBox34)
        Me.g_power.Controls.Add(Me.CheckBox35)
        Me.g_power.Controls.Add(Me.CheckBox36)
        Me.g_power.Controls.Add(Me.CheckBox37)
        Me.g_power.Controls.Add(Me.CheckBox38)
        Me.g_power.Controls.Add(Me.CheckBox39)
        Me.g_power.Controls.Add(Me.CheckBox40)
        Me.g_power.Controls.Add(Me.CheckBox27)
        Me.g_power.Controls.Add(Me.CheckBox28)
        Me.g_power.Controls.Add(Me.CheckBox29)
        Me.g_power.Controls.Add(Me.CheckBox30)
        Me.g_power.Controls.Add(Me.CheckBox31)
        Me.g_power.Controls.Add(Me.CheckBox32)
        Me.g_power.Controls.Add(Me.CheckBox33)
        Me.g_power.Controls.Add(Me.CheckBox20)
        Me.g_power.Controls.Add(Me.CheckBox21)
        Me.g_power.Controls.Add(Me.CheckBox22)
        Me.g_power.Controls.Add(Me.CheckBox23)
        Me.g_power.Controls.Add(Me.CheckBox24)
        Me.g_power.Controls.Add(Me.CheckBox25)
        Me.g_power.Controls.Add(Me.CheckBox26)
        Me.g_power.Controls.Add(Me.CheckBox19)
        Me.g_power.Controls.Add(Me.CheckBox18)
        Me.g_power.Controls.Add(Me.CheckBox17)
        Me.g_power.Controls.Add(Me.CheckBox16)
        Me.g_power.Controls.Add(Me.CheckBox15)
        Me.g_power.Controls.Add(Me.CheckBox5)
        Me.g_power.Controls.Add(Me.CheckBox1)
        Me.g_power.Location = New System.Drawing.Point(19, 60)
        Me.g_power.Name = "g_power"
        Me.g_power.Size = New System.Drawing.Size(295, 158)
        Me.g_power.TabIndex = 206
        Me.g_power.TabStop = False
        Me.g_power.Text = "Power_production"
        '
        'CheckBox34
        '
        Me.CheckBox34.AutoSize = True
        Me.CheckBox34.Location = New System.Drawing.Point(12, 16)
        Me.CheckBox34.Name = "CheckBox34"
        Me.CheckBox34.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox34.TabIndex = 27
        Me.CheckBox34.Text = "dlc"
        Me.CheckBox34.UseVisualStyleBackColor = True
        '
        'CheckBox35
        '
        Me.CheckBox35.AutoSize = True
        Me.CheckBox35.Location = New System.Drawing.Point(12, 36)
        Me.CheckBox35.Name = "CheckBox35"
        Me.CheckBox35.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox35.TabIndex = 26
        Me.CheckBox35.Text = "dlc"
        Me.CheckBox35.UseVisualStyleBackColor = True
        '
        'CheckBox36
        '
        Me.CheckBox36.AutoSize = True
        Me.CheckBox36.Location = New System.Drawing.Point(12, 55)
        Me.CheckBox36.Name = "CheckBox36"
        Me.CheckBox36.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox36.TabIndex = 25
        Me.CheckBox36.Text = "dlc"
        Me.CheckBox36.UseVisualStyleBackColor = True
        '
        'CheckBox37
        '
        Me.CheckBox37.AutoSize = True
        Me.CheckBox37.Location = New System.Drawing.Point(12, 74)
        Me.CheckBox37.Name = "CheckBox37"
        Me.CheckBox37.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox37.TabIndex = 24
        Me.CheckBox37.Text = "dlc"
        Me.CheckBox37.UseVisualStyleBackColor = True
        '
        'CheckBox38
        '
        Me.CheckBox38.AutoSize = True
        Me.CheckBox38.Location = New System.Drawing.Point(12, 92)
        Me.CheckBox38.Name = "CheckBox38"
        Me.CheckBox38.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox38.TabIndex = 23
        Me.CheckBox38.Text = "dlc"
        Me.CheckBox38.UseVisualStyleBackColor = True
        '
        'CheckBox39
        '
        Me.CheckBox39.AutoSize = True
        Me.CheckBox39.Location = New System.Drawing.Point(12, 111)
        Me.CheckBox39.Name = "CheckBox39"
        Me.CheckBox39.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox39.TabIndex = 22
        Me.CheckBox39.Text = "dlc"
        Me.CheckBox39.UseVisualStyleBackColor = True
        '
        'CheckBox40
        '
        Me.CheckBox40.AutoSize = True
        Me.CheckBox40.Location = New System.Drawing.Point(12, 130)
        Me.CheckBox40.Name = "CheckBox40"
        Me.CheckBox40.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox40.TabIndex = 21
        Me.CheckBox40.Text = "dlc"
        Me.CheckBox40.UseVisualStyleBackColor = True
        '
        'CheckBox27
        '
        Me.CheckBox27.AutoSize = True
        Me.CheckBox27.Location = New System.Drawing.Point(81, 17)
        Me.CheckBox27.Name = "CheckBox27"
        Me.CheckBox27.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox27.TabIndex = 20
        Me.CheckBox27.Text = "dlc"
        Me.CheckBox27.UseVisualStyleBackColor = True
        '
        'CheckBox28
        '
        Me.CheckBox28.AutoSize = True
        Me.CheckBox28.Location = New System.Drawing.Point(81, 37)
        Me.CheckBox28.Name = "CheckBox28"
        Me.CheckBox28.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox28.TabIndex = 19
        Me.CheckBox28.Text = "dlc"
        Me.CheckBox28.UseVisualStyleBackColor = True
        '
        'CheckBox29
        '
        Me.CheckBox29.AutoSize = True
        Me.CheckBox29.Location = New System.Drawing.Point(81, 56)
        Me.CheckBox29.Name = "CheckBox29"
        Me.CheckBox29.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox29.TabIndex = 18
        Me.CheckBox29.Text = "dlc"
        Me.CheckBox29.UseVisualStyleBackColor = True
        '
        'CheckBox30
        '
        Me.CheckBox30.AutoSize = True
        Me.CheckBox30.Location = New System.Drawing.Point(81, 75)
        Me.CheckBox30.Name = "CheckBox30"
        Me.CheckBox30.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox30.TabIndex = 17
        Me.CheckBox30.Text = "dlc"
        Me.CheckBox30.UseVisualStyleBackColor = True
        '
        'CheckBox31
        '
        Me.CheckBox31.AutoSize = True
        Me.CheckBox31.Location = New System.Drawing.Point(81, 93)
        Me.CheckBox31.Name = "CheckBox31"
        Me.CheckBox31.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox31.TabIndex = 16
        Me.CheckBox31.Text = "dlc"
        Me.CheckBox31.UseVisualStyleBackColor = True
        '
        'CheckBox32
        '
        Me.CheckBox32.AutoSize = True
        Me.CheckBox32.Location = New System.Drawing.Point(81, 112)
        Me.CheckBox32.Name = "CheckBox32"
        Me.CheckBox32.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox32.TabIndex = 15
        Me.CheckBox32.Text = "dlc"
        Me.CheckBox32.UseVisualStyleBackColor = True
        '
        'CheckBox33
        '
        Me.CheckBox33.AutoSize = True
        Me.CheckBox33.Location = New System.Drawing.Point(81, 131)
        Me.CheckBox33.Name = "CheckBox33"
        Me.CheckBox33.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox33.TabIndex = 14
        Me.CheckBox33.Text = "dlc"
        Me.CheckBox33.UseVisualStyleBackColor = True
        '
        'CheckBox20
        '
        Me.CheckBox20.AutoSize = True
        Me.CheckBox20.Location = New System.Drawing.Point(153, 17)
        Me.CheckBox20.Name = "CheckBox20"
        Me.CheckBox20.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox20.TabIndex = 13
        Me.CheckBox20.Text = "dlc"
        Me.CheckBox20.UseVisualStyleBackColor = True
        '
        'CheckBox21
        '
        Me.CheckBox21.AutoSize = True
        Me.CheckBox21.Location = New System.Drawing.Point(153, 37)
        Me.CheckBox21.Name = "CheckBox21"
        Me.CheckBox21.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox21.TabIndex = 12
        Me.CheckBox21.Text = "dlc"
        Me.CheckBox21.UseVisualStyleBackColor = True
        '
        'CheckBox22
        '
        Me.CheckBox22.AutoSize = True
        Me.CheckBox22.Location = New System.Drawing.Point(153, 56)
        Me.CheckBox22.Name = "CheckBox22"
        Me.CheckBox22.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox22.TabIndex = 11
        Me.CheckBox22.Text = "dlc"
        Me.CheckBox22.UseVisualStyleBackColor = True
        '
        'CheckBox23
        '
        Me.CheckBox23.AutoSize = True
        Me.CheckBox23.Location = New System.Drawing.Point(153, 75)
        Me.CheckBox23.Name = "CheckBox23"
        Me.CheckBox23.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox23.TabIndex = 10
        Me.CheckBox23.Text = "dlc"
        Me.CheckBox23.UseVisualStyleBackColor = True
        '
        'CheckBox24
        '
        Me.CheckBox24.AutoSize = True
        Me.CheckBox24.Location = New System.Drawing.Point(153, 93)
        Me.CheckBox24.Name = "CheckBox24"
        Me.CheckBox24.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox24.TabIndex = 9
        Me.CheckBox24.Text = "dlc"
        Me.CheckBox24.UseVisualStyleBackColor = True
        '
        'CheckBox25
        '
        Me.CheckBox25.AutoSize = True
        Me.CheckBox25.Location = New System.Drawing.Point(153, 112)
        Me.CheckBox25.Name = "CheckBox25"
        Me.CheckBox25.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox25.TabIndex = 8
        Me.CheckBox25.Text = "dlc"
        Me.CheckBox25.UseVisualStyleBackColor = True
        '
        'CheckBox26
        '
        Me.CheckBox26.AutoSize = True
        Me.CheckBox26.Location = New System.Drawing.Point(153, 131)
        Me.CheckBox26.Name = "CheckBox26"
        Me.CheckBox26.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox26.TabIndex = 7
        Me.CheckBox26.Text = "dlc"
        Me.CheckBox26.UseVisualStyleBackColor = True
        '
        'CheckBox19
        '
        Me.CheckBox19.AutoSize = True
        Me.CheckBox19.Location = New System.Drawing.Point(224, 16)
        Me.CheckBox19.Name = "CheckBox19"
        Me.CheckBox19.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox19.TabIndex = 6
        Me.CheckBox19.Text = "dlc"
        Me.CheckBox19.UseVisualStyleBackColor = True
        '
        'CheckBox18
        '
        Me.CheckBox18.AutoSize = True
        Me.CheckBox18.Location = New System.Drawing.Point(224, 36)
        Me.CheckBox18.Name = "CheckBox18"
        Me.CheckBox18.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox18.TabIndex = 5
        Me.CheckBox18.Text = "dlc"
        Me.CheckBox18.UseVisualStyleBackColor = True
        '
        'CheckBox17
        '
        Me.CheckBox17.AutoSize = True
        Me.CheckBox17.Location = New System.Drawing.Point(224, 55)
        Me.CheckBox17.Name = "CheckBox17"
        Me.CheckBox17.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox17.TabIndex = 4
        Me.CheckBox17.Text = "dlc"
        Me.CheckBox17.UseVisualStyleBackColor = True
        '
        'CheckBox16
        '
        Me.CheckBox16.AutoSize = True
        Me.CheckBox16.Location = New System.Drawing.Point(224, 74)
        Me.CheckBox16.Name = "CheckBox16"
        Me.CheckBox16.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox16.TabIndex = 3
        Me.CheckBox16.Text = "dlc"
        Me.CheckBox16.UseVisualStyleBackColor = True
        '
        'CheckBox15
        '
        Me.CheckBox15.AutoSize = True
        Me.CheckBox15.Location = New System.Drawing.Point(224, 92)
        Me.CheckBox15.Name = "CheckBox15"
        Me.CheckBox15.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox15.TabIndex = 2
        Me.CheckBox15.Text = "dlc"
        Me.CheckBox15.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(224, 111)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox5.TabIndex = 1
        Me.CheckBox5.Text = "dlc"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(224, 130)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(39, 18)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "dlc"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'g_turbine
        '
        Me.g_turbine.Controls.Add(Me.rbtn_swt)
        Me.g_turbine.Controls.Add(Me.rbtn_elrotor)
        Me.g_turbine.Location = New System.Drawing.Point(325, 18)
        Me.g_turbine.Name = "g_turbine"
        Me.g_turbine.Size = New System.Drawing.Size(217, 36)
        Me.g_turbine.TabIndex = 139
        Me.g_turbine.TabStop = False
        Me.g_turbine.Text = "Turbine"
        '
        'rbtn_swt
        '
        Me.rbtn_swt.AutoSize = True
        Me.rbtn_swt.Location = New System.Drawing.Point(137, 14)
        Me.rbtn_swt.Name = "rbtn_swt"
        Me.rbtn_swt.Size = New System.Drawing.Size(44, 18)
        Me.rbtn_swt.TabIndex = 137
        Me.rbtn_swt.Text = "SWT"
        Me.rbtn_swt.UseVisualStyleBackColor = True
        '
        'rbtn_elrotor
        '
        Me.rbtn_elrotor.AutoSize = True
        Me.rbtn_elrotor.Checked = True
        Me.rbtn_elrotor.Location = New System.Drawing.Point(40, 14)
        Me.rbtn_elrotor.Name = "rbtn_elrotor"
        Me.rbtn_elrotor.Size = New System.Drawing.Size(41, 18)
        Me.rbtn_elrotor.TabIndex = 136
        Me.rbtn_elrotor.TabStop = True
        Me.rbtn_elrotor.Text = "ELROTOR"
        Me.rbtn_elrotor.UseVisualStyleBackColor = True
        '
        'g_standard
        '
        Me.g_standard.Controls.Add(Me.rbtn_iec_3)
        Me.g_standard.Controls.Add(Me.rbtn_iec_1)
        Me.g_standard.Location = New System.Drawing.Point(18, 18)
        Me.g_standard.Name = "g_standard"
        Me.g_standard.Size = New System.Drawing.Size(296, 36)
        Me.g_standard.TabIndex = 138
        Me.g_standard.TabStop = False
        Me.g_standard.Text = "Standard"
        '
        'rbtn_iec_3
        '
        Me.rbtn_iec_3.AutoSize = True
        Me.rbtn_iec_3.Location = New System.Drawing.Point(110, 14)
        Me.rbtn_iec_3.Name = "rbtn_iec_3"
        Me.rbtn_iec_3.Size = New System.Drawing.Size(73, 18)
        Me.rbtn_iec_3.TabIndex = 131
        Me.rbtn_iec_3.Text = "IEC61400-3"
        Me.rbtn_iec_3.UseVisualStyleBackColor = True
        '
        'rbtn_iec_1
        '
        Me.rbtn_iec_1.AutoSize = True
        Me.rbtn_iec_1.Checked = True
        Me.rbtn_iec_1.Location = New System.Drawing.Point(19, 14)
        Me.rbtn_iec_1.Name = "rbtn_iec_1"
        Me.rbtn_iec_1.Size = New System.Drawing.Size(73, 18)
        Me.rbtn_iec_1.TabIndex = 130
        Me.rbtn_iec_1.TabStop = True
        Me.rbtn_iec_1.Text = "IEC61400-1"
        Me.rbtn_iec_1.UseVisualStyleBackColor = True
        '
        'confirm_ck
        '
        Me.confirm_ck.AutoSize = True
        Me.confirm_ck.Location = New System.Drawing.Point(21, 367)
        Me.confirm_ck.Name = "confirm_ck"
        Me.confirm_ck.Size = New System.Drawing.Size(60, 18)
        Me.confirm_ck.TabIndex = 135
        Me.confirm_ck.Text = "Confirm"
        Me.confirm_ck.UseVisualStyleBackColor = True
        '
        'g_s
        '
        Me.g_s.Controls.Add(Me.rbtn_typhoon)
        Me.g_s.Controls.Add(Me.rbtn_parked)
        Me.g_s.Controls.Add(Me.rbtn_idling)
        Me.g_s.Controls.Add(Me.rbtn_power)
        Me.g_s.Controls.Add(Me.rbtn_arb)
        Me.g_s.Enabled = False
        Me.g_s.Location = New System.Drawing.Point(18, 224)
        Me.g_s.Name = "g_s"
        Me.g_s.Size = New System.Drawing.Size(525, 35)
        Me.g_s.TabIndex = 134
        Me.g_s.TabStop = False
        '
        'rbtn_typhoon
        '
        Me.rbtn_typhoon.AutoSize = True
        Me.rbtn_typhoon.Enabled = False
        Me.rbtn_typhoon.Location = New System.Drawing.Point(345, 11)
        Me.rbtn_typhoon.Name = "rbtn_typhoon"
        Me.rbtn_typhoon.Size = New System.Drawing.Size(65, 18)
        Me.rbtn_typhoon.TabIndex = 134
        Me.rbtn_typhoon.Text = "Typhoon"
        Me.rbtn_typhoon.UseVisualStyleBackColor = True
        '
        'rbtn_arb
        '
        Me.rbtn_arb.AutoSize = True
        Me.rbtn_arb.Checked = True
        Me.rbtn_arb.Location = New System.Drawing.Point(15, 10)
        Me.rbtn_arb.Name = "rbtn_arb"
        Me.rbtn_arb.Size = New System.Drawing.Size(61, 18)
        Me.rbtn_arb.TabIndex = 130
        Me.rbtn_arb.TabStop = True
        Me.rbtn_arb.Text = "Arbitrary"
        Me.rbtn_arb.UseVisualStyleBackColor = True
        '
        'Open_idling
        '
        Me.Open_idling.FileName = "Open_idling"
        '
        'Open_xls
        '
        Me.Open_xls.FileName = "Open_xls"
        '
        'go_btn
        '
        Me.go_btn.Enabled = False
        Me.go_btn.Font = New System.Drawing.Font("Microsoft YaHei", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.go_btn.Location = New System.Drawing.Point(36, 668)
        Me.go_btn.Name = "go_btn"
        Me.go_btn.Size = New System.Drawing.Size(81, 30)
        Me.go_btn.TabIndex = 160
        Me.go_btn.Text = "Run"
        Me.go_btn.UseVisualStyleBackColor = True
        '
        'Open_power
        '
        Me.Open_power.FileName = "Open_power"
        '
        'Open_parked
        '
        Me.Open_parked.FileName = "OpenFileDialog1"
        '
        'Open_iced
        '
        Me.Open_iced.FileName = "OpenFileDialog1"
        '
        'txt_jobhead
        '
        Me.txt_jobhead.Location = New System.Drawing.Point(643, 157)
        Me.txt_jobhead.Name = "txt_jobhead"
        Me.txt_jobhead.Size = New System.Drawing.Size(159, 21)
        Me.txt_jobhead.TabIndex = 165
        Me.txt_jobhead.Text = "<?xml version=""1.0""?>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<JobList xmlns:xsi=""http://www.w3.org/2001/XML" & _
            "Schema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  <JobRuns>"
        Me.txt_jobhead.Visible = False
        '
        'txt_jobrun
        '
        Me.txt_jobrun.Location = New System.Drawing.Point(643, 201)
        Me.txt_jobrun.Name = "txt_jobrun"
        Me.txt_jobrun.Size = New System.Drawing.Size(158, 21)
        Me.txt_jobrun.TabIndex = 166
        Me.txt_jobrun.Text = "<Run id=""index_str_01"" ToReload=""true"" ToRunInputs=""true"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "      <Job JobFile=""index_str_0" & _
            "2"" ToRun=""true"" RunInBladed=""index_str_03"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        <Inputs>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "          <Input path=""i" & _
            "nd" & _
            "ex_str_04"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "            <Files xsi:nil=""true"" />" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "            <Folder path=""ind" &
            "ex_str_05\Template"" Action=""None"" />" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "          </Input>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "          <Input p" & _
            "ath=""i" & _
            "nd" & _
            "ex_str_06\Input"" />" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        </Inputs>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        <Outputs>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "          <Output " & _
            "pa" & _
            "th=""i" & _
            "nd" & _
            "ex_str_07\Output\"" />" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "        </Outputs>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "      </Job>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    </Run>"
        Me.txt_jobrun.Visible = False
        '
        'txt_jobend
        '
        Me.txt_jobend.Location = New System.Drawing.Point(641, 248)
        Me.txt_jobend.Name = "txt_jobend"
        Me.txt_jobend.Size = New System.Drawing.Size(159, 21)
        Me.txt_jobend.TabIndex = 167
        Me.txt_jobend.Text = "</JobRuns>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  <Id ProductName=""Batch"" ProductVersion=""1.4.0.57"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    <Text>af85f3c3-81d8-4143-892f-524913fbbf6a</Text>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  </Id>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "</JobList>"
        Me.txt_jobend.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btn_generator_joblist)
        Me.GroupBox1.Controls.Add(Me.rbtn_n)
        Me.GroupBox1.Controls.Add(Me.rbtn_y)
        Me.GroupBox1.Controls.Add(Me.btn_get_dlc)
        Me.GroupBox1.Controls.Add(Me.clb_dlc)
        Me.GroupBox1.Controls.Add(Me.txt_batch_out)
        Me.GroupBox1.Controls.Add(Me.txt_runin)
        Me.GroupBox1.Controls.Add(Me.cb_dtbladed)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft YaHei", 7.5!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(596, 289)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(345, 373)
        Me.GroupBox1.TabIndex = 168
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Creat_JobList"
        '
        'btn_generator_joblist
        '
        Me.btn_generator_joblist.Location = New System.Drawing.Point(83, 334)
        Me.btn_generator_joblist.Name = "btn_generator_joblist"
        Me.btn_generator_joblist.Size = New System.Drawing.Size(122, 28)
        Me.btn_generator_joblist.TabIndex = 12
        Me.btn_generator_joblist.Text = "Generator Joblist"
        Me.btn_generator_joblist.UseVisualStyleBackColor = True
        '
        'rbtn_n
        '
        Me.rbtn_n.AutoSize = True
        Me.rbtn_n.Location = New System.Drawing.Point(27, 173)
        Me.rbtn_n.Name = "rbtn_n"
        Me.rbtn_n.Size = New System.Drawing.Size(34, 20)
        Me.rbtn_n.TabIndex = 11
        Me.rbtn_n.TabStop = True
        Me.rbtn_n.Text = "N"
        Me.rbtn_n.UseVisualStyleBackColor = True
        '
        'rbtn_y
        '
        Me.rbtn_y.AutoSize = True
        Me.rbtn_y.Location = New System.Drawing.Point(27, 147)
        Me.rbtn_y.Name = "rbtn_y"
        Me.rbtn_y.Size = New System.Drawing.Size(32, 20)
        Me.rbtn_y.TabIndex = 10
        Me.rbtn_y.TabStop = True
        Me.rbtn_y.Text = "Y"
        Me.rbtn_y.UseVisualStyleBackColor = True
        '
        'btn_get_dlc
        '
        Me.btn_get_dlc.Location = New System.Drawing.Point(0, 118)
        Me.btn_get_dlc.Name = "btn_get_dlc"
        Me.btn_get_dlc.Size = New System.Drawing.Size(68, 23)
        Me.btn_get_dlc.TabIndex = 9
        Me.btn_get_dlc.Text = "Get DLC"
        Me.btn_get_dlc.UseVisualStyleBackColor = True
        '
        'clb_dlc
        '
        Me.clb_dlc.FormattingEnabled = True
        Me.clb_dlc.Location = New System.Drawing.Point(113, 118)
        Me.clb_dlc.Name = "clb_dlc"
        Me.clb_dlc.Size = New System.Drawing.Size(217, 180)
        Me.clb_dlc.TabIndex = 8
        '
        'txt_batch_out
        '
        Me.txt_batch_out.Location = New System.Drawing.Point(114, 85)
        Me.txt_batch_out.Name = "txt_batch_out"
        Me.txt_batch_out.Size = New System.Drawing.Size(217, 21)
        Me.txt_batch_out.TabIndex = 6
        '
        'txt_runin
        '
        Me.txt_runin.Location = New System.Drawing.Point(113, 58)
        Me.txt_runin.Name = "txt_runin"
        Me.txt_runin.Size = New System.Drawing.Size(218, 21)
        Me.txt_runin.TabIndex = 5
        '
        'cb_dtbladed
        '
        Me.cb_dtbladed.Location = New System.Drawing.Point(113, 27)
        Me.cb_dtbladed.Name = "cb_dtbladed"
        Me.cb_dtbladed.Size = New System.Drawing.Size(218, 21)
        Me.cb_dtbladed.TabIndex = 4
        Me.cb_dtbladed.Text = "D:\Program Files (x86)\DNV GL\Bladed 4.8"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Joblist_out"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Run_in"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Path_of_Bladed"
        '
        'DLC_generator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 716)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txt_jobend)
        Me.Controls.Add(Me.txt_jobrun)
        Me.Controls.Add(Me.txt_jobhead)
        Me.Controls.Add(Me.lb_record)
        Me.Controls.Add(Me.btn_rii)
        Me.Controls.Add(Me.g_2)
        Me.Controls.Add(Me.g_1)
        Me.Controls.Add(Me.go_btn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "DLC_generator"
        Me.Text = " DLC_generator_ED4_AutoBatch"
        Me.g_idling.ResumeLayout(False)
        Me.g_idling.PerformLayout()
        Me.g_parked.ResumeLayout(False)
        Me.g_parked.PerformLayout()
        Me.g_2.ResumeLayout(False)
        Me.g_2.PerformLayout()
        Me.g_1.ResumeLayout(False)
        Me.g_1.PerformLayout()
        Me.g_typhoon.ResumeLayout(False)
        Me.g_typhoon.PerformLayout()
        Me.g_power.ResumeLayout(False)
        Me.g_power.PerformLayout()
        Me.g_turbine.ResumeLayout(False)
        Me.g_turbine.PerformLayout()
        Me.g_standard.ResumeLayout(False)
        Me.g_standard.PerformLayout()
        Me.g_s.ResumeLayout(False)
        Me.g_s.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_record As System.Windows.Forms.Label
    Friend WithEvents rbtn_parked As System.Windows.Forms.RadioButton
    Friend WithEvents g_idling As System.Windows.Forms.GroupBox
    Friend WithEvents rbtn_idling As System.Windows.Forms.RadioButton
    Friend WithEvents rbtn_power As System.Windows.Forms.RadioButton
    Friend WithEvents parked_txt As System.Windows.Forms.TextBox
    Friend WithEvents parked_btn As System.Windows.Forms.Button
    Friend WithEvents directory_txt As System.Windows.Forms.TextBox
    Friend WithEvents directory_btn As System.Windows.Forms.Button
    Friend WithEvents wind_txt As System.Windows.Forms.TextBox
    Friend WithEvents wind_btn As System.Windows.Forms.Button
    Friend WithEvents xls_txt As System.Windows.Forms.TextBox
    Friend WithEvents xls_btn As System.Windows.Forms.Button
    Friend WithEvents g_parked As System.Windows.Forms.GroupBox
    Friend WithEvents idling_txt As System.Windows.Forms.TextBox
    Friend WithEvents idling_btn As System.Windows.Forms.Button
    Friend WithEvents btn_rii As System.Windows.Forms.Button
    Friend WithEvents g_2 As System.Windows.Forms.GroupBox
    Friend WithEvents power_txt As System.Windows.Forms.TextBox
    Friend WithEvents power_btn As System.Windows.Forms.Button
    Friend WithEvents g_1 As System.Windows.Forms.GroupBox
    Friend WithEvents confirm_ck As System.Windows.Forms.CheckBox
    Friend WithEvents g_s As System.Windows.Forms.GroupBox
    Friend WithEvents rbtn_arb As System.Windows.Forms.RadioButton
    Friend WithEvents Open_idling As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Open_xls As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Folder_directory As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents go_btn As System.Windows.Forms.Button
    Friend WithEvents Folder_wind As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Open_power As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Open_parked As System.Windows.Forms.OpenFileDialog
    Friend WithEvents idling12_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling9_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling8_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling2_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling3_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling4_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling10_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling13_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling5_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling6_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling7_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling11_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling14_ck As System.Windows.Forms.CheckBox
    Friend WithEvents idling1_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked2_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked3_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked4_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked5_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked6_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked7_ck As System.Windows.Forms.CheckBox
    Friend WithEvents parked1_ck As System.Windows.Forms.CheckBox
    Friend WithEvents iced_txt As System.Windows.Forms.TextBox
    Friend WithEvents iced_btn As System.Windows.Forms.Button
    Friend WithEvents Open_iced As System.Windows.Forms.OpenFileDialog
    Friend WithEvents rbtn_swt As System.Windows.Forms.RadioButton
    Friend WithEvents rbtn_elrotor As System.Windows.Forms.RadioButton
    Friend WithEvents g_turbine As System.Windows.Forms.GroupBox
    Friend WithEvents T1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents T2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents g_typhoon As System.Windows.Forms.GroupBox
    Friend WithEvents rbtn_typhoon As System.Windows.Forms.RadioButton
    Friend WithEvents eqk_txt As System.Windows.Forms.TextBox
    Friend WithEvents eqk_btn As System.Windows.Forms.Button
    Friend WithEvents Folder_eqk As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents g_power As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox19 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox18 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox17 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox16 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox15 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox34 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox35 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox36 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox37 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox38 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox39 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox40 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox27 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox28 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox29 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox30 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox31 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox32 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox33 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox22 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox23 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox24 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox25 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox26 As System.Windows.Forms.CheckBox
    Friend WithEvents g_standard As System.Windows.Forms.GroupBox
    Friend WithEvents rbtn_iec_3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtn_iec_1 As System.Windows.Forms.RadioButton
    Friend WithEvents txt_jobhead As System.Windows.Forms.TextBox
    Friend WithEvents txt_jobrun As System.Windows.Forms.TextBox
    Friend WithEvents txt_jobend As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_runin As System.Windows.Forms.TextBox
    Friend WithEvents cb_dtbladed As System.Windows.Forms.TextBox
    Friend WithEvents txt_batch_out As System.Windows.Forms.TextBox
    Friend WithEvents rbtn_n As System.Windows.Forms.RadioButton
    Friend WithEvents rbtn_y As System.Windows.Forms.RadioButton
    Friend WithEvents btn_get_dlc As System.Windows.Forms.Button
    Friend WithEvents clb_dlc As System.Windows.Forms.CheckedListBox
    Friend WithEvents btn_generator_joblist As System.Windows.Forms.Button

End Class
