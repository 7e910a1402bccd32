Partial Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmM_EGFDat))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Tab_C000 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Opt_gm0103 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0102 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0101 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0100 = New System.Windows.Forms.RadioButton()
        Me.Chk_gm100 = New System.Windows.Forms.CheckBox()
        Me.Btn_gm101 = New System.Windows.Forms.Button()
        Me.Gpb_gm000 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cmb_gm011 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm010 = New System.Windows.Forms.ComboBox()
        Me.Bt_Help00 = New System.Windows.Forms.Button()
        Me.Gpb_gm101 = New System.Windows.Forms.GroupBox()
        Me.Btn_gm100 = New System.Windows.Forms.Button()
        Me.Btn_gm001 = New System.Windows.Forms.Button()
        Me.Gpb_gm100 = New System.Windows.Forms.GroupBox()
        Me.Opt_gm001 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm000 = New System.Windows.Forms.RadioButton()
        Me.Pic_gm00 = New System.Windows.Forms.PictureBox()
        Me.Btn_gm000 = New System.Windows.Forms.Button()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Opt_gm0203 = New System.Windows.Forms.RadioButton()
        Me.Chk_gm101 = New System.Windows.Forms.CheckBox()
        Me.Opt_gm0202 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0201 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0200 = New System.Windows.Forms.RadioButton()
        Me.Gpb_gm001 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cmb_gm021 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm020 = New System.Windows.Forms.ComboBox()
        Me.Btn_gm003 = New System.Windows.Forms.Button()
        Me.Pic_gm01 = New System.Windows.Forms.PictureBox()
        Me.Gpb_gm200 = New System.Windows.Forms.GroupBox()
        Me.Gpb_gm202 = New System.Windows.Forms.GroupBox()
        Me.Chk_gm011 = New System.Windows.Forms.CheckBox()
        Me.Chk_gm001 = New System.Windows.Forms.CheckBox()
        Me.Pnl_gm001 = New System.Windows.Forms.Panel()
        Me.Btn_gm021 = New System.Windows.Forms.Button()
        Me.Btn_gm020 = New System.Windows.Forms.Button()
        Me.Cmb_gm001 = New System.Windows.Forms.ComboBox()
        Me.Gpb_gm301 = New System.Windows.Forms.GroupBox()
        Me.Chk_gm012 = New System.Windows.Forms.CheckBox()
        Me.Chk_gm002 = New System.Windows.Forms.CheckBox()
        Me.Pnl_gm002 = New System.Windows.Forms.Panel()
        Me.Btn_gm031 = New System.Windows.Forms.Button()
        Me.Btn_gm030 = New System.Windows.Forms.Button()
        Me.Cmb_gm002 = New System.Windows.Forms.ComboBox()
        Me.Gpb_gm201 = New System.Windows.Forms.GroupBox()
        Me.Chk_gm010 = New System.Windows.Forms.CheckBox()
        Me.Chk_gm000 = New System.Windows.Forms.CheckBox()
        Me.Pnl_gm000 = New System.Windows.Forms.Panel()
        Me.Btn_gm011 = New System.Windows.Forms.Button()
        Me.Btn_gm010 = New System.Windows.Forms.Button()
        Me.Cmb_gm000 = New System.Windows.Forms.ComboBox()
        Me.Gpb_gm203 = New System.Windows.Forms.GroupBox()
        Me.Btn_gm200 = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Lbl_gm001 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Lbl_gm000 = New System.Windows.Forms.Label()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Btn_gm002 = New System.Windows.Forms.Button()
        Me.Bt_Help01 = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Opt_gm0303 = New System.Windows.Forms.RadioButton()
        Me.Chk_gm102 = New System.Windows.Forms.CheckBox()
        Me.Opt_gm0302 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0301 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0300 = New System.Windows.Forms.RadioButton()
        Me.Bt_Help02 = New System.Windows.Forms.Button()
        Me.Pic_gm02 = New System.Windows.Forms.PictureBox()
        Me.Gpb_gm300 = New System.Windows.Forms.GroupBox()
        Me.Btn_gm301 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Lbl_gm003 = New System.Windows.Forms.Label()
        Me.Chk_gm033 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Lbl_gm002 = New System.Windows.Forms.Label()
        Me.Chk_gm032 = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Lbl_gm004 = New System.Windows.Forms.Label()
        Me.Chk_gm031 = New System.Windows.Forms.CheckBox()
        Me.Btn_gm300 = New System.Windows.Forms.Button()
        Me.Gpb_gm002 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Cmb_gm031 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm030 = New System.Windows.Forms.ComboBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Opt_gm0403 = New System.Windows.Forms.RadioButton()
        Me.Chk_gm103 = New System.Windows.Forms.CheckBox()
        Me.Opt_gm0402 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0401 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0400 = New System.Windows.Forms.RadioButton()
        Me.Btn_gm402 = New System.Windows.Forms.Button()
        Me.Btn_gm401 = New System.Windows.Forms.Button()
        Me.Gpb_gm003 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Cmb_gm041 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm040 = New System.Windows.Forms.ComboBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Btn_gm400 = New System.Windows.Forms.Button()
        Me.Btn_gm004 = New System.Windows.Forms.Button()
        Me.Bt_Help03 = New System.Windows.Forms.Button()
        Me.Pic_gm03 = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Pnl_gm011 = New System.Windows.Forms.Panel()
        Me.Pnl_gm010 = New System.Windows.Forms.Panel()
        Me.Btn_gm201 = New System.Windows.Forms.Button()
        Me.GridofJbn = New EQW_CRX.GARDENIA_GRID()
        Me.Tab_C000.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Gpb_gm000.SuspendLayout()
        Me.Gpb_gm101.SuspendLayout()
        Me.Gpb_gm100.SuspendLayout()
        CType(Me.Pic_gm00, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Gpb_gm001.SuspendLayout()
        CType(Me.Pic_gm01, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_gm200.SuspendLayout()
        Me.Gpb_gm202.SuspendLayout()
        Me.Pnl_gm001.SuspendLayout()
        Me.Gpb_gm301.SuspendLayout()
        Me.Pnl_gm002.SuspendLayout()
        Me.Gpb_gm201.SuspendLayout()
        Me.Pnl_gm000.SuspendLayout()
        Me.Gpb_gm203.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        CType(Me.Pic_gm02, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_gm300.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Gpb_gm002.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Gpb_gm003.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.Pic_gm03, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.GridofJbn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Tab_C000
        '
        Me.Tab_C000.Controls.Add(Me.TabPage2)
        Me.Tab_C000.Controls.Add(Me.TabPage1)
        Me.Tab_C000.Controls.Add(Me.TabPage3)
        Me.Tab_C000.Controls.Add(Me.TabPage4)
        Me.Tab_C000.ItemSize = New System.Drawing.Size(160, 24)
        Me.Tab_C000.Location = New System.Drawing.Point(13, 27)
        Me.Tab_C000.Margin = New System.Windows.Forms.Padding(4)
        Me.Tab_C000.Name = "Tab_C000"
        Me.Tab_C000.SelectedIndex = 0
        Me.Tab_C000.Size = New System.Drawing.Size(944, 566)
        Me.Tab_C000.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.Tab_C000.TabIndex = 15
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel3)
        Me.TabPage2.Controls.Add(Me.Btn_gm101)
        Me.TabPage2.Controls.Add(Me.Gpb_gm000)
        Me.TabPage2.Controls.Add(Me.Bt_Help00)
        Me.TabPage2.Controls.Add(Me.Gpb_gm101)
        Me.TabPage2.Controls.Add(Me.Gpb_gm100)
        Me.TabPage2.Controls.Add(Me.Pic_gm00)
        Me.TabPage2.Controls.Add(Me.Btn_gm000)
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(936, 534)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "参照地点（引き上げ）"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Opt_gm0103)
        Me.Panel3.Controls.Add(Me.Opt_gm0102)
        Me.Panel3.Controls.Add(Me.Opt_gm0101)
        Me.Panel3.Controls.Add(Me.Opt_gm0100)
        Me.Panel3.Controls.Add(Me.Chk_gm100)
        Me.Panel3.Location = New System.Drawing.Point(634, 434)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(290, 40)
        Me.Panel3.TabIndex = 17
        '
        'Opt_gm0103
        '
        Me.Opt_gm0103.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0103.Image = CType(resources.GetObject("Opt_gm0103.Image"), System.Drawing.Image)
        Me.Opt_gm0103.Location = New System.Drawing.Point(237, 3)
        Me.Opt_gm0103.Name = "Opt_gm0103"
        Me.Opt_gm0103.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0103.TabIndex = 19
        Me.Opt_gm0103.TabStop = True
        Me.Opt_gm0103.UseVisualStyleBackColor = True
        '
        'Opt_gm0102
        '
        Me.Opt_gm0102.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0102.Image = CType(resources.GetObject("Opt_gm0102.Image"), System.Drawing.Image)
        Me.Opt_gm0102.Location = New System.Drawing.Point(191, 3)
        Me.Opt_gm0102.Name = "Opt_gm0102"
        Me.Opt_gm0102.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0102.TabIndex = 18
        Me.Opt_gm0102.TabStop = True
        Me.Opt_gm0102.UseVisualStyleBackColor = True
        '
        'Opt_gm0101
        '
        Me.Opt_gm0101.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0101.Image = CType(resources.GetObject("Opt_gm0101.Image"), System.Drawing.Image)
        Me.Opt_gm0101.Location = New System.Drawing.Point(145, 3)
        Me.Opt_gm0101.Name = "Opt_gm0101"
        Me.Opt_gm0101.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0101.TabIndex = 17
        Me.Opt_gm0101.TabStop = True
        Me.Opt_gm0101.UseVisualStyleBackColor = True
        '
        'Opt_gm0100
        '
        Me.Opt_gm0100.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0100.Image = CType(resources.GetObject("Opt_gm0100.Image"), System.Drawing.Image)
        Me.Opt_gm0100.Location = New System.Drawing.Point(99, 3)
        Me.Opt_gm0100.Name = "Opt_gm0100"
        Me.Opt_gm0100.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0100.TabIndex = 0
        Me.Opt_gm0100.TabStop = True
        Me.Opt_gm0100.UseVisualStyleBackColor = True
        '
        'Chk_gm100
        '
        Me.Chk_gm100.AutoSize = True
        Me.Chk_gm100.Location = New System.Drawing.Point(3, 11)
        Me.Chk_gm100.Name = "Chk_gm100"
        Me.Chk_gm100.Size = New System.Drawing.Size(86, 19)
        Me.Chk_gm100.TabIndex = 16
        Me.Chk_gm100.Text = "注釈表記"
        Me.Chk_gm100.UseVisualStyleBackColor = True
        '
        'Btn_gm101
        '
        Me.Btn_gm101.Location = New System.Drawing.Point(636, 239)
        Me.Btn_gm101.Name = "Btn_gm101"
        Me.Btn_gm101.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm101.TabIndex = 3
        Me.Btn_gm101.Text = "「サイト増幅特性×伝達関数」Excelファイル出力"
        Me.Btn_gm101.UseVisualStyleBackColor = True
        '
        'Gpb_gm000
        '
        Me.Gpb_gm000.Controls.Add(Me.Label5)
        Me.Gpb_gm000.Controls.Add(Me.Cmb_gm011)
        Me.Gpb_gm000.Controls.Add(Me.Cmb_gm010)
        Me.Gpb_gm000.Location = New System.Drawing.Point(630, 480)
        Me.Gpb_gm000.Name = "Gpb_gm000"
        Me.Gpb_gm000.Size = New System.Drawing.Size(299, 47)
        Me.Gpb_gm000.TabIndex = 4
        Me.Gpb_gm000.TabStop = False
        Me.Gpb_gm000.Text = "周波数表記範囲"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(140, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(22, 15)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "～"
        '
        'Cmb_gm011
        '
        Me.Cmb_gm011.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm011.FormattingEnabled = True
        Me.Cmb_gm011.Location = New System.Drawing.Point(176, 18)
        Me.Cmb_gm011.Name = "Cmb_gm011"
        Me.Cmb_gm011.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm011.TabIndex = 19
        '
        'Cmb_gm010
        '
        Me.Cmb_gm010.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm010.FormattingEnabled = True
        Me.Cmb_gm010.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm010.Name = "Cmb_gm010"
        Me.Cmb_gm010.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm010.TabIndex = 18
        '
        'Bt_Help00
        '
        Me.Bt_Help00.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help00.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help00.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help00.Name = "Bt_Help00"
        Me.Bt_Help00.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help00.TabIndex = 15
        Me.Bt_Help00.Text = "ヘルプ"
        Me.Bt_Help00.UseVisualStyleBackColor = True
        '
        'Gpb_gm101
        '
        Me.Gpb_gm101.Controls.Add(Me.Btn_gm100)
        Me.Gpb_gm101.Controls.Add(Me.Btn_gm001)
        Me.Gpb_gm101.Location = New System.Drawing.Point(631, 144)
        Me.Gpb_gm101.Name = "Gpb_gm101"
        Me.Gpb_gm101.Size = New System.Drawing.Size(301, 73)
        Me.Gpb_gm101.TabIndex = 2
        Me.Gpb_gm101.TabStop = False
        '
        'Btn_gm100
        '
        Me.Btn_gm100.Location = New System.Drawing.Point(3, 40)
        Me.Btn_gm100.Name = "Btn_gm100"
        Me.Btn_gm100.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm100.TabIndex = 1
        Me.Btn_gm100.Text = "「伝達関数による引き上げ」処理"
        Me.Btn_gm100.UseVisualStyleBackColor = True
        '
        'Btn_gm001
        '
        Me.Btn_gm001.Location = New System.Drawing.Point(3, 11)
        Me.Btn_gm001.Name = "Btn_gm001"
        Me.Btn_gm001.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm001.TabIndex = 0
        Me.Btn_gm001.Text = "「伝達関数（参照地点）」ファイルを開く"
        Me.Btn_gm001.UseVisualStyleBackColor = True
        '
        'Gpb_gm100
        '
        Me.Gpb_gm100.Controls.Add(Me.Opt_gm001)
        Me.Gpb_gm100.Controls.Add(Me.Opt_gm000)
        Me.Gpb_gm100.Location = New System.Drawing.Point(632, 64)
        Me.Gpb_gm100.Name = "Gpb_gm100"
        Me.Gpb_gm100.Size = New System.Drawing.Size(300, 74)
        Me.Gpb_gm100.TabIndex = 1
        Me.Gpb_gm100.TabStop = False
        Me.Gpb_gm100.Text = "計測地点"
        '
        'Opt_gm001
        '
        Me.Opt_gm001.AutoSize = True
        Me.Opt_gm001.Location = New System.Drawing.Point(10, 43)
        Me.Opt_gm001.Name = "Opt_gm001"
        Me.Opt_gm001.Size = New System.Drawing.Size(145, 19)
        Me.Opt_gm001.TabIndex = 1
        Me.Opt_gm001.TabStop = True
        Me.Opt_gm001.Text = "地震基盤～地表面"
        Me.Opt_gm001.UseVisualStyleBackColor = True
        '
        'Opt_gm000
        '
        Me.Opt_gm000.AutoSize = True
        Me.Opt_gm000.Location = New System.Drawing.Point(10, 20)
        Me.Opt_gm000.Name = "Opt_gm000"
        Me.Opt_gm000.Size = New System.Drawing.Size(175, 19)
        Me.Opt_gm000.TabIndex = 0
        Me.Opt_gm000.TabStop = True
        Me.Opt_gm000.Text = "地震基盤～工学的基盤"
        Me.Opt_gm000.UseVisualStyleBackColor = True
        '
        'Pic_gm00
        '
        Me.Pic_gm00.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm00.Name = "Pic_gm00"
        Me.Pic_gm00.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm00.TabIndex = 12
        Me.Pic_gm00.TabStop = False
        '
        'Btn_gm000
        '
        Me.Btn_gm000.Location = New System.Drawing.Point(634, 30)
        Me.Btn_gm000.Name = "Btn_gm000"
        Me.Btn_gm000.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm000.TabIndex = 0
        Me.Btn_gm000.Text = "「サイト増幅特性（参照地点）」ファイルを開く"
        Me.Btn_gm000.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.Gpb_gm001)
        Me.TabPage1.Controls.Add(Me.Btn_gm003)
        Me.TabPage1.Controls.Add(Me.Pic_gm01)
        Me.TabPage1.Controls.Add(Me.Gpb_gm200)
        Me.TabPage1.Controls.Add(Me.Btn_gm002)
        Me.TabPage1.Controls.Add(Me.Bt_Help01)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(936, 534)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "竹Ver1補正"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Opt_gm0203)
        Me.Panel4.Controls.Add(Me.Chk_gm101)
        Me.Panel4.Controls.Add(Me.Opt_gm0202)
        Me.Panel4.Controls.Add(Me.Opt_gm0201)
        Me.Panel4.Controls.Add(Me.Opt_gm0200)
        Me.Panel4.Location = New System.Drawing.Point(634, 436)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(290, 40)
        Me.Panel4.TabIndex = 25
        '
        'Opt_gm0203
        '
        Me.Opt_gm0203.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0203.Image = CType(resources.GetObject("Opt_gm0203.Image"), System.Drawing.Image)
        Me.Opt_gm0203.Location = New System.Drawing.Point(237, 3)
        Me.Opt_gm0203.Name = "Opt_gm0203"
        Me.Opt_gm0203.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0203.TabIndex = 19
        Me.Opt_gm0203.TabStop = True
        Me.Opt_gm0203.UseVisualStyleBackColor = True
        '
        'Chk_gm101
        '
        Me.Chk_gm101.AutoSize = True
        Me.Chk_gm101.Location = New System.Drawing.Point(3, 11)
        Me.Chk_gm101.Name = "Chk_gm101"
        Me.Chk_gm101.Size = New System.Drawing.Size(86, 19)
        Me.Chk_gm101.TabIndex = 12
        Me.Chk_gm101.Text = "注釈表記"
        Me.Chk_gm101.UseVisualStyleBackColor = True
        '
        'Opt_gm0202
        '
        Me.Opt_gm0202.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0202.Image = CType(resources.GetObject("Opt_gm0202.Image"), System.Drawing.Image)
        Me.Opt_gm0202.Location = New System.Drawing.Point(191, 3)
        Me.Opt_gm0202.Name = "Opt_gm0202"
        Me.Opt_gm0202.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0202.TabIndex = 18
        Me.Opt_gm0202.TabStop = True
        Me.Opt_gm0202.UseVisualStyleBackColor = True
        '
        'Opt_gm0201
        '
        Me.Opt_gm0201.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0201.Image = CType(resources.GetObject("Opt_gm0201.Image"), System.Drawing.Image)
        Me.Opt_gm0201.Location = New System.Drawing.Point(145, 3)
        Me.Opt_gm0201.Name = "Opt_gm0201"
        Me.Opt_gm0201.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0201.TabIndex = 17
        Me.Opt_gm0201.TabStop = True
        Me.Opt_gm0201.UseVisualStyleBackColor = True
        '
        'Opt_gm0200
        '
        Me.Opt_gm0200.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0200.Image = CType(resources.GetObject("Opt_gm0200.Image"), System.Drawing.Image)
        Me.Opt_gm0200.Location = New System.Drawing.Point(99, 3)
        Me.Opt_gm0200.Name = "Opt_gm0200"
        Me.Opt_gm0200.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0200.TabIndex = 0
        Me.Opt_gm0200.TabStop = True
        Me.Opt_gm0200.UseVisualStyleBackColor = True
        '
        'Gpb_gm001
        '
        Me.Gpb_gm001.Controls.Add(Me.Label2)
        Me.Gpb_gm001.Controls.Add(Me.Cmb_gm021)
        Me.Gpb_gm001.Controls.Add(Me.Cmb_gm020)
        Me.Gpb_gm001.Location = New System.Drawing.Point(630, 480)
        Me.Gpb_gm001.Name = "Gpb_gm001"
        Me.Gpb_gm001.Size = New System.Drawing.Size(299, 47)
        Me.Gpb_gm001.TabIndex = 3
        Me.Gpb_gm001.TabStop = False
        Me.Gpb_gm001.Text = "周波数表記範囲"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(140, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(22, 15)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "～"
        '
        'Cmb_gm021
        '
        Me.Cmb_gm021.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm021.FormattingEnabled = True
        Me.Cmb_gm021.Location = New System.Drawing.Point(176, 18)
        Me.Cmb_gm021.Name = "Cmb_gm021"
        Me.Cmb_gm021.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm021.TabIndex = 1
        '
        'Cmb_gm020
        '
        Me.Cmb_gm020.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm020.FormattingEnabled = True
        Me.Cmb_gm020.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm020.Name = "Cmb_gm020"
        Me.Cmb_gm020.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm020.TabIndex = 0
        '
        'Btn_gm003
        '
        Me.Btn_gm003.Location = New System.Drawing.Point(631, 25)
        Me.Btn_gm003.Name = "Btn_gm003"
        Me.Btn_gm003.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm003.TabIndex = 0
        Me.Btn_gm003.Text = "「H/Vスペクトル（参照地点）」ファイルを開く"
        Me.Btn_gm003.UseVisualStyleBackColor = True
        '
        'Pic_gm01
        '
        Me.Pic_gm01.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm01.Name = "Pic_gm01"
        Me.Pic_gm01.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm01.TabIndex = 11
        Me.Pic_gm01.TabStop = False
        '
        'Gpb_gm200
        '
        Me.Gpb_gm200.Controls.Add(Me.Btn_gm200)
        Me.Gpb_gm200.Controls.Add(Me.Btn_gm201)
        Me.Gpb_gm200.Controls.Add(Me.Gpb_gm202)
        Me.Gpb_gm200.Controls.Add(Me.Gpb_gm301)
        Me.Gpb_gm200.Controls.Add(Me.Gpb_gm201)
        Me.Gpb_gm200.Location = New System.Drawing.Point(626, 86)
        Me.Gpb_gm200.Name = "Gpb_gm200"
        Me.Gpb_gm200.Size = New System.Drawing.Size(306, 340)
        Me.Gpb_gm200.TabIndex = 2
        Me.Gpb_gm200.TabStop = False
        Me.Gpb_gm200.Text = "竹Ver1補正"
        '
        'Gpb_gm202
        '
        Me.Gpb_gm202.Controls.Add(Me.Chk_gm011)
        Me.Gpb_gm202.Controls.Add(Me.Chk_gm001)
        Me.Gpb_gm202.Controls.Add(Me.Pnl_gm001)
        Me.Gpb_gm202.Location = New System.Drawing.Point(4, 165)
        Me.Gpb_gm202.Name = "Gpb_gm202"
        Me.Gpb_gm202.Size = New System.Drawing.Size(298, 68)
        Me.Gpb_gm202.TabIndex = 2
        Me.Gpb_gm202.TabStop = False
        Me.Gpb_gm202.Text = "H/Vスペクトル（対象地点）　ピーク値"
        '
        'Chk_gm011
        '
        Me.Chk_gm011.AutoSize = True
        Me.Chk_gm011.Location = New System.Drawing.Point(205, 47)
        Me.Chk_gm011.Name = "Chk_gm011"
        Me.Chk_gm011.Size = New System.Drawing.Size(88, 19)
        Me.Chk_gm011.TabIndex = 24
        Me.Chk_gm011.Text = "グラフ表示"
        Me.Chk_gm011.UseVisualStyleBackColor = True
        '
        'Chk_gm001
        '
        Me.Chk_gm001.AutoSize = True
        Me.Chk_gm001.Location = New System.Drawing.Point(5, 47)
        Me.Chk_gm001.Name = "Chk_gm001"
        Me.Chk_gm001.Size = New System.Drawing.Size(116, 19)
        Me.Chk_gm001.TabIndex = 1
        Me.Chk_gm001.Text = "ピーク値の表示"
        Me.Chk_gm001.UseVisualStyleBackColor = True
        '
        'Pnl_gm001
        '
        Me.Pnl_gm001.Controls.Add(Me.Btn_gm021)
        Me.Pnl_gm001.Controls.Add(Me.Btn_gm020)
        Me.Pnl_gm001.Controls.Add(Me.Cmb_gm001)
        Me.Pnl_gm001.Location = New System.Drawing.Point(2, 18)
        Me.Pnl_gm001.Name = "Pnl_gm001"
        Me.Pnl_gm001.Size = New System.Drawing.Size(294, 28)
        Me.Pnl_gm001.TabIndex = 0
        '
        'Btn_gm021
        '
        Me.Btn_gm021.Location = New System.Drawing.Point(240, 2)
        Me.Btn_gm021.Name = "Btn_gm021"
        Me.Btn_gm021.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm021.TabIndex = 2
        Me.Btn_gm021.Text = ">"
        Me.Btn_gm021.UseVisualStyleBackColor = True
        '
        'Btn_gm020
        '
        Me.Btn_gm020.Location = New System.Drawing.Point(188, 2)
        Me.Btn_gm020.Name = "Btn_gm020"
        Me.Btn_gm020.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm020.TabIndex = 1
        Me.Btn_gm020.Text = "<"
        Me.Btn_gm020.UseVisualStyleBackColor = True
        '
        'Cmb_gm001
        '
        Me.Cmb_gm001.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm001.FormattingEnabled = True
        Me.Cmb_gm001.Location = New System.Drawing.Point(3, 3)
        Me.Cmb_gm001.Name = "Cmb_gm001"
        Me.Cmb_gm001.Size = New System.Drawing.Size(184, 23)
        Me.Cmb_gm001.TabIndex = 0
        '
        'Gpb_gm301
        '
        Me.Gpb_gm301.Controls.Add(Me.Chk_gm012)
        Me.Gpb_gm301.Controls.Add(Me.Chk_gm002)
        Me.Gpb_gm301.Controls.Add(Me.Pnl_gm002)
        Me.Gpb_gm301.Location = New System.Drawing.Point(5, 91)
        Me.Gpb_gm301.Name = "Gpb_gm301"
        Me.Gpb_gm301.Size = New System.Drawing.Size(298, 68)
        Me.Gpb_gm301.TabIndex = 1
        Me.Gpb_gm301.TabStop = False
        Me.Gpb_gm301.Text = "H/Vスペクトル（参照地点）　ピーク値"
        '
        'Chk_gm012
        '
        Me.Chk_gm012.AutoSize = True
        Me.Chk_gm012.Location = New System.Drawing.Point(205, 47)
        Me.Chk_gm012.Name = "Chk_gm012"
        Me.Chk_gm012.Size = New System.Drawing.Size(88, 19)
        Me.Chk_gm012.TabIndex = 24
        Me.Chk_gm012.Text = "グラフ表示"
        Me.Chk_gm012.UseVisualStyleBackColor = True
        '
        'Chk_gm002
        '
        Me.Chk_gm002.AutoSize = True
        Me.Chk_gm002.Location = New System.Drawing.Point(5, 47)
        Me.Chk_gm002.Name = "Chk_gm002"
        Me.Chk_gm002.Size = New System.Drawing.Size(116, 19)
        Me.Chk_gm002.TabIndex = 1
        Me.Chk_gm002.Text = "ピーク値の表示"
        Me.Chk_gm002.UseVisualStyleBackColor = True
        '
        'Pnl_gm002
        '
        Me.Pnl_gm002.Controls.Add(Me.Btn_gm031)
        Me.Pnl_gm002.Controls.Add(Me.Btn_gm030)
        Me.Pnl_gm002.Controls.Add(Me.Cmb_gm002)
        Me.Pnl_gm002.Location = New System.Drawing.Point(2, 18)
        Me.Pnl_gm002.Name = "Pnl_gm002"
        Me.Pnl_gm002.Size = New System.Drawing.Size(294, 28)
        Me.Pnl_gm002.TabIndex = 0
        '
        'Btn_gm031
        '
        Me.Btn_gm031.Location = New System.Drawing.Point(240, 2)
        Me.Btn_gm031.Name = "Btn_gm031"
        Me.Btn_gm031.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm031.TabIndex = 2
        Me.Btn_gm031.Text = ">"
        Me.Btn_gm031.UseVisualStyleBackColor = True
        '
        'Btn_gm030
        '
        Me.Btn_gm030.Location = New System.Drawing.Point(188, 2)
        Me.Btn_gm030.Name = "Btn_gm030"
        Me.Btn_gm030.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm030.TabIndex = 1
        Me.Btn_gm030.Text = "<"
        Me.Btn_gm030.UseVisualStyleBackColor = True
        '
        'Cmb_gm002
        '
        Me.Cmb_gm002.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm002.FormattingEnabled = True
        Me.Cmb_gm002.Location = New System.Drawing.Point(3, 3)
        Me.Cmb_gm002.Name = "Cmb_gm002"
        Me.Cmb_gm002.Size = New System.Drawing.Size(184, 23)
        Me.Cmb_gm002.TabIndex = 0
        '
        'Gpb_gm201
        '
        Me.Gpb_gm201.Controls.Add(Me.Chk_gm010)
        Me.Gpb_gm201.Controls.Add(Me.Chk_gm000)
        Me.Gpb_gm201.Controls.Add(Me.Pnl_gm000)
        Me.Gpb_gm201.Location = New System.Drawing.Point(4, 18)
        Me.Gpb_gm201.Name = "Gpb_gm201"
        Me.Gpb_gm201.Size = New System.Drawing.Size(298, 68)
        Me.Gpb_gm201.TabIndex = 0
        Me.Gpb_gm201.TabStop = False
        Me.Gpb_gm201.Text = "サイト増幅特性　ピーク値"
        '
        'Chk_gm010
        '
        Me.Chk_gm010.AutoSize = True
        Me.Chk_gm010.Location = New System.Drawing.Point(205, 47)
        Me.Chk_gm010.Name = "Chk_gm010"
        Me.Chk_gm010.Size = New System.Drawing.Size(88, 19)
        Me.Chk_gm010.TabIndex = 23
        Me.Chk_gm010.Text = "グラフ表示"
        Me.Chk_gm010.UseVisualStyleBackColor = True
        '
        'Chk_gm000
        '
        Me.Chk_gm000.AutoSize = True
        Me.Chk_gm000.Location = New System.Drawing.Point(5, 47)
        Me.Chk_gm000.Name = "Chk_gm000"
        Me.Chk_gm000.Size = New System.Drawing.Size(116, 19)
        Me.Chk_gm000.TabIndex = 1
        Me.Chk_gm000.Text = "ピーク値の表示"
        Me.Chk_gm000.UseVisualStyleBackColor = True
        '
        'Pnl_gm000
        '
        Me.Pnl_gm000.Controls.Add(Me.Btn_gm011)
        Me.Pnl_gm000.Controls.Add(Me.Btn_gm010)
        Me.Pnl_gm000.Controls.Add(Me.Cmb_gm000)
        Me.Pnl_gm000.Location = New System.Drawing.Point(2, 18)
        Me.Pnl_gm000.Name = "Pnl_gm000"
        Me.Pnl_gm000.Size = New System.Drawing.Size(294, 28)
        Me.Pnl_gm000.TabIndex = 0
        '
        'Btn_gm011
        '
        Me.Btn_gm011.Location = New System.Drawing.Point(240, 2)
        Me.Btn_gm011.Name = "Btn_gm011"
        Me.Btn_gm011.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm011.TabIndex = 2
        Me.Btn_gm011.Text = ">"
        Me.Btn_gm011.UseVisualStyleBackColor = True
        '
        'Btn_gm010
        '
        Me.Btn_gm010.Location = New System.Drawing.Point(188, 2)
        Me.Btn_gm010.Name = "Btn_gm010"
        Me.Btn_gm010.Size = New System.Drawing.Size(52, 25)
        Me.Btn_gm010.TabIndex = 1
        Me.Btn_gm010.Text = "<"
        Me.Btn_gm010.UseVisualStyleBackColor = True
        '
        'Cmb_gm000
        '
        Me.Cmb_gm000.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm000.FormattingEnabled = True
        Me.Cmb_gm000.Location = New System.Drawing.Point(3, 3)
        Me.Cmb_gm000.Name = "Cmb_gm000"
        Me.Cmb_gm000.Size = New System.Drawing.Size(184, 23)
        Me.Cmb_gm000.TabIndex = 0
        '
        'Gpb_gm203
        '
        Me.Gpb_gm203.Controls.Add(Me.Panel5)
        Me.Gpb_gm203.Controls.Add(Me.Panel1)
        Me.Gpb_gm203.Location = New System.Drawing.Point(637, 851)
        Me.Gpb_gm203.Name = "Gpb_gm203"
        Me.Gpb_gm203.Size = New System.Drawing.Size(298, 97)
        Me.Gpb_gm203.TabIndex = 3
        Me.Gpb_gm203.TabStop = False
        Me.Gpb_gm203.Text = "サイト増幅特性　平行移動ピッチ"
        '
        'Btn_gm200
        '
        Me.Btn_gm200.Location = New System.Drawing.Point(4, 286)
        Me.Btn_gm200.Name = "Btn_gm200"
        Me.Btn_gm200.Size = New System.Drawing.Size(298, 45)
        Me.Btn_gm200.TabIndex = 20
        Me.Btn_gm200.Text = "「竹Ver1補正」Excelファイル出力"
        Me.Btn_gm200.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label3)
        Me.Panel5.Controls.Add(Me.Lbl_gm001)
        Me.Panel5.Location = New System.Drawing.Point(5, 41)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(287, 24)
        Me.Panel5.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(192, 15)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "H/Vスペクトルとピーク周波数差"
        '
        'Lbl_gm001
        '
        Me.Lbl_gm001.AutoSize = True
        Me.Lbl_gm001.Location = New System.Drawing.Point(213, 5)
        Me.Lbl_gm001.Name = "Lbl_gm001"
        Me.Lbl_gm001.Size = New System.Drawing.Size(42, 15)
        Me.Lbl_gm001.TabIndex = 2
        Me.Lbl_gm001.Text = "0.000"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Lbl_gm000)
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Location = New System.Drawing.Point(5, 17)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(287, 24)
        Me.Panel1.TabIndex = 0
        '
        'Lbl_gm000
        '
        Me.Lbl_gm000.AutoSize = True
        Me.Lbl_gm000.Location = New System.Drawing.Point(213, 5)
        Me.Lbl_gm000.Name = "Lbl_gm000"
        Me.Lbl_gm000.Size = New System.Drawing.Size(64, 15)
        Me.Lbl_gm000.TabIndex = 1
        Me.Lbl_gm000.Text = "0.000 Hz"
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(5, 1)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(190, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'Btn_gm002
        '
        Me.Btn_gm002.Location = New System.Drawing.Point(631, 54)
        Me.Btn_gm002.Name = "Btn_gm002"
        Me.Btn_gm002.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm002.TabIndex = 1
        Me.Btn_gm002.Text = "「H/Vスペクトル（対象地点）」ファイルを開く"
        Me.Btn_gm002.UseVisualStyleBackColor = True
        '
        'Bt_Help01
        '
        Me.Bt_Help01.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help01.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help01.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help01.Name = "Bt_Help01"
        Me.Bt_Help01.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help01.TabIndex = 6
        Me.Bt_Help01.Text = "ヘルプ"
        Me.Bt_Help01.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Panel6)
        Me.TabPage3.Controls.Add(Me.Bt_Help02)
        Me.TabPage3.Controls.Add(Me.Pic_gm02)
        Me.TabPage3.Controls.Add(Me.Gpb_gm300)
        Me.TabPage3.Controls.Add(Me.Gpb_gm002)
        Me.TabPage3.Location = New System.Drawing.Point(4, 28)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(936, 534)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "竹Ver3補正"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Opt_gm0303)
        Me.Panel6.Controls.Add(Me.Chk_gm102)
        Me.Panel6.Controls.Add(Me.Opt_gm0302)
        Me.Panel6.Controls.Add(Me.Opt_gm0301)
        Me.Panel6.Controls.Add(Me.Opt_gm0300)
        Me.Panel6.Location = New System.Drawing.Point(634, 434)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(290, 40)
        Me.Panel6.TabIndex = 24
        '
        'Opt_gm0303
        '
        Me.Opt_gm0303.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0303.Image = CType(resources.GetObject("Opt_gm0303.Image"), System.Drawing.Image)
        Me.Opt_gm0303.Location = New System.Drawing.Point(237, 3)
        Me.Opt_gm0303.Name = "Opt_gm0303"
        Me.Opt_gm0303.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0303.TabIndex = 19
        Me.Opt_gm0303.TabStop = True
        Me.Opt_gm0303.UseVisualStyleBackColor = True
        '
        'Chk_gm102
        '
        Me.Chk_gm102.AutoSize = True
        Me.Chk_gm102.Location = New System.Drawing.Point(3, 11)
        Me.Chk_gm102.Name = "Chk_gm102"
        Me.Chk_gm102.Size = New System.Drawing.Size(86, 19)
        Me.Chk_gm102.TabIndex = 23
        Me.Chk_gm102.Text = "注釈表記"
        Me.Chk_gm102.UseVisualStyleBackColor = True
        '
        'Opt_gm0302
        '
        Me.Opt_gm0302.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0302.Image = CType(resources.GetObject("Opt_gm0302.Image"), System.Drawing.Image)
        Me.Opt_gm0302.Location = New System.Drawing.Point(191, 3)
        Me.Opt_gm0302.Name = "Opt_gm0302"
        Me.Opt_gm0302.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0302.TabIndex = 18
        Me.Opt_gm0302.TabStop = True
        Me.Opt_gm0302.UseVisualStyleBackColor = True
        '
        'Opt_gm0301
        '
        Me.Opt_gm0301.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0301.Image = CType(resources.GetObject("Opt_gm0301.Image"), System.Drawing.Image)
        Me.Opt_gm0301.Location = New System.Drawing.Point(145, 3)
        Me.Opt_gm0301.Name = "Opt_gm0301"
        Me.Opt_gm0301.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0301.TabIndex = 17
        Me.Opt_gm0301.TabStop = True
        Me.Opt_gm0301.UseVisualStyleBackColor = True
        '
        'Opt_gm0300
        '
        Me.Opt_gm0300.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0300.Image = CType(resources.GetObject("Opt_gm0300.Image"), System.Drawing.Image)
        Me.Opt_gm0300.Location = New System.Drawing.Point(99, 3)
        Me.Opt_gm0300.Name = "Opt_gm0300"
        Me.Opt_gm0300.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0300.TabIndex = 0
        Me.Opt_gm0300.TabStop = True
        Me.Opt_gm0300.UseVisualStyleBackColor = True
        '
        'Bt_Help02
        '
        Me.Bt_Help02.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help02.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help02.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help02.Name = "Bt_Help02"
        Me.Bt_Help02.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help02.TabIndex = 22
        Me.Bt_Help02.Text = "ヘルプ"
        Me.Bt_Help02.UseVisualStyleBackColor = True
        '
        'Pic_gm02
        '
        Me.Pic_gm02.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm02.Name = "Pic_gm02"
        Me.Pic_gm02.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm02.TabIndex = 21
        Me.Pic_gm02.TabStop = False
        '
        'Gpb_gm300
        '
        Me.Gpb_gm300.Controls.Add(Me.Btn_gm301)
        Me.Gpb_gm300.Controls.Add(Me.GroupBox2)
        Me.Gpb_gm300.Controls.Add(Me.GroupBox1)
        Me.Gpb_gm300.Controls.Add(Me.Panel2)
        Me.Gpb_gm300.Controls.Add(Me.Chk_gm031)
        Me.Gpb_gm300.Controls.Add(Me.Btn_gm300)
        Me.Gpb_gm300.Location = New System.Drawing.Point(627, 57)
        Me.Gpb_gm300.Name = "Gpb_gm300"
        Me.Gpb_gm300.Size = New System.Drawing.Size(304, 286)
        Me.Gpb_gm300.TabIndex = 0
        Me.Gpb_gm300.TabStop = False
        Me.Gpb_gm300.Text = "竹Ver3補正"
        '
        'Btn_gm301
        '
        Me.Btn_gm301.Location = New System.Drawing.Point(6, 249)
        Me.Btn_gm301.Name = "Btn_gm301"
        Me.Btn_gm301.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm301.TabIndex = 4
        Me.Btn_gm301.Text = "「竹Ver3補正」Excelファイル出力"
        Me.Btn_gm301.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Lbl_gm003)
        Me.GroupBox2.Controls.Add(Me.Chk_gm033)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 42)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(298, 69)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "H/Vスペクトル（参照地点）　ピーク値"
        '
        'Lbl_gm003
        '
        Me.Lbl_gm003.Location = New System.Drawing.Point(6, 22)
        Me.Lbl_gm003.Name = "Lbl_gm003"
        Me.Lbl_gm003.Size = New System.Drawing.Size(207, 16)
        Me.Lbl_gm003.TabIndex = 20
        '
        'Chk_gm033
        '
        Me.Chk_gm033.AutoSize = True
        Me.Chk_gm033.Location = New System.Drawing.Point(6, 44)
        Me.Chk_gm033.Name = "Chk_gm033"
        Me.Chk_gm033.Size = New System.Drawing.Size(247, 19)
        Me.Chk_gm033.TabIndex = 18
        Me.Chk_gm033.Text = "H/Vスペクトル（参照地点）グラフ表示"
        Me.Chk_gm033.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Lbl_gm002)
        Me.GroupBox1.Controls.Add(Me.Chk_gm032)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 116)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(298, 69)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "H/Vスペクトル（対象地点）　ピーク値"
        '
        'Lbl_gm002
        '
        Me.Lbl_gm002.Location = New System.Drawing.Point(6, 22)
        Me.Lbl_gm002.Name = "Lbl_gm002"
        Me.Lbl_gm002.Size = New System.Drawing.Size(207, 16)
        Me.Lbl_gm002.TabIndex = 20
        '
        'Chk_gm032
        '
        Me.Chk_gm032.AutoSize = True
        Me.Chk_gm032.Location = New System.Drawing.Point(6, 44)
        Me.Chk_gm032.Name = "Chk_gm032"
        Me.Chk_gm032.Size = New System.Drawing.Size(247, 19)
        Me.Chk_gm032.TabIndex = 18
        Me.Chk_gm032.Text = "H/Vスペクトル（対象地点）グラフ表示"
        Me.Chk_gm032.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Lbl_gm004)
        Me.Panel2.Location = New System.Drawing.Point(10, 189)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(287, 24)
        Me.Panel2.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 15)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "パラメタ　R"
        '
        'Lbl_gm004
        '
        Me.Lbl_gm004.AutoSize = True
        Me.Lbl_gm004.Location = New System.Drawing.Point(213, 5)
        Me.Lbl_gm004.Name = "Lbl_gm004"
        Me.Lbl_gm004.Size = New System.Drawing.Size(64, 15)
        Me.Lbl_gm004.TabIndex = 2
        Me.Lbl_gm004.Text = "0.000 Hz"
        '
        'Chk_gm031
        '
        Me.Chk_gm031.AutoSize = True
        Me.Chk_gm031.Location = New System.Drawing.Point(9, 21)
        Me.Chk_gm031.Name = "Chk_gm031"
        Me.Chk_gm031.Size = New System.Drawing.Size(273, 19)
        Me.Chk_gm031.TabIndex = 0
        Me.Chk_gm031.Text = "サイト増幅特性（竹Ver1補正）グラフ表示"
        Me.Chk_gm031.UseVisualStyleBackColor = True
        '
        'Btn_gm300
        '
        Me.Btn_gm300.Location = New System.Drawing.Point(6, 218)
        Me.Btn_gm300.Name = "Btn_gm300"
        Me.Btn_gm300.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm300.TabIndex = 3
        Me.Btn_gm300.Text = "「竹Ver3補正」処理"
        Me.Btn_gm300.UseVisualStyleBackColor = True
        '
        'Gpb_gm002
        '
        Me.Gpb_gm002.Controls.Add(Me.Label6)
        Me.Gpb_gm002.Controls.Add(Me.Cmb_gm031)
        Me.Gpb_gm002.Controls.Add(Me.Cmb_gm030)
        Me.Gpb_gm002.Location = New System.Drawing.Point(630, 480)
        Me.Gpb_gm002.Name = "Gpb_gm002"
        Me.Gpb_gm002.Size = New System.Drawing.Size(299, 47)
        Me.Gpb_gm002.TabIndex = 1
        Me.Gpb_gm002.TabStop = False
        Me.Gpb_gm002.Text = "周波数表記範囲"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(140, 23)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(22, 15)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "～"
        '
        'Cmb_gm031
        '
        Me.Cmb_gm031.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm031.FormattingEnabled = True
        Me.Cmb_gm031.Location = New System.Drawing.Point(176, 18)
        Me.Cmb_gm031.Name = "Cmb_gm031"
        Me.Cmb_gm031.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm031.TabIndex = 19
        '
        'Cmb_gm030
        '
        Me.Cmb_gm030.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm030.FormattingEnabled = True
        Me.Cmb_gm030.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm030.Name = "Cmb_gm030"
        Me.Cmb_gm030.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm030.TabIndex = 18
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel7)
        Me.TabPage4.Controls.Add(Me.Btn_gm402)
        Me.TabPage4.Controls.Add(Me.Btn_gm401)
        Me.TabPage4.Controls.Add(Me.Gpb_gm003)
        Me.TabPage4.Controls.Add(Me.GroupBox5)
        Me.TabPage4.Controls.Add(Me.Bt_Help03)
        Me.TabPage4.Controls.Add(Me.Pic_gm03)
        Me.TabPage4.Location = New System.Drawing.Point(4, 28)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(936, 534)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "対象地点（引き戻し）"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Opt_gm0403)
        Me.Panel7.Controls.Add(Me.Chk_gm103)
        Me.Panel7.Controls.Add(Me.Opt_gm0402)
        Me.Panel7.Controls.Add(Me.Opt_gm0401)
        Me.Panel7.Controls.Add(Me.Opt_gm0400)
        Me.Panel7.Location = New System.Drawing.Point(634, 434)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(290, 40)
        Me.Panel7.TabIndex = 18
        '
        'Opt_gm0403
        '
        Me.Opt_gm0403.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0403.Image = CType(resources.GetObject("Opt_gm0403.Image"), System.Drawing.Image)
        Me.Opt_gm0403.Location = New System.Drawing.Point(237, 3)
        Me.Opt_gm0403.Name = "Opt_gm0403"
        Me.Opt_gm0403.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0403.TabIndex = 19
        Me.Opt_gm0403.TabStop = True
        Me.Opt_gm0403.UseVisualStyleBackColor = True
        '
        'Chk_gm103
        '
        Me.Chk_gm103.AutoSize = True
        Me.Chk_gm103.Location = New System.Drawing.Point(3, 11)
        Me.Chk_gm103.Name = "Chk_gm103"
        Me.Chk_gm103.Size = New System.Drawing.Size(86, 19)
        Me.Chk_gm103.TabIndex = 17
        Me.Chk_gm103.Text = "注釈表記"
        Me.Chk_gm103.UseVisualStyleBackColor = True
        '
        'Opt_gm0402
        '
        Me.Opt_gm0402.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0402.Image = CType(resources.GetObject("Opt_gm0402.Image"), System.Drawing.Image)
        Me.Opt_gm0402.Location = New System.Drawing.Point(191, 3)
        Me.Opt_gm0402.Name = "Opt_gm0402"
        Me.Opt_gm0402.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0402.TabIndex = 18
        Me.Opt_gm0402.TabStop = True
        Me.Opt_gm0402.UseVisualStyleBackColor = True
        '
        'Opt_gm0401
        '
        Me.Opt_gm0401.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0401.Image = CType(resources.GetObject("Opt_gm0401.Image"), System.Drawing.Image)
        Me.Opt_gm0401.Location = New System.Drawing.Point(145, 3)
        Me.Opt_gm0401.Name = "Opt_gm0401"
        Me.Opt_gm0401.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0401.TabIndex = 17
        Me.Opt_gm0401.TabStop = True
        Me.Opt_gm0401.UseVisualStyleBackColor = True
        '
        'Opt_gm0400
        '
        Me.Opt_gm0400.Appearance = System.Windows.Forms.Appearance.Button
        Me.Opt_gm0400.Image = CType(resources.GetObject("Opt_gm0400.Image"), System.Drawing.Image)
        Me.Opt_gm0400.Location = New System.Drawing.Point(99, 3)
        Me.Opt_gm0400.Name = "Opt_gm0400"
        Me.Opt_gm0400.Size = New System.Drawing.Size(47, 33)
        Me.Opt_gm0400.TabIndex = 0
        Me.Opt_gm0400.TabStop = True
        Me.Opt_gm0400.UseVisualStyleBackColor = True
        '
        'Btn_gm402
        '
        Me.Btn_gm402.Location = New System.Drawing.Point(636, 273)
        Me.Btn_gm402.Name = "Btn_gm402"
        Me.Btn_gm402.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm402.TabIndex = 2
        Me.Btn_gm402.Text = "「竹Ver3補正÷伝達関数」Excelファイル出力"
        Me.Btn_gm402.UseVisualStyleBackColor = True
        '
        'Btn_gm401
        '
        Me.Btn_gm401.Location = New System.Drawing.Point(636, 239)
        Me.Btn_gm401.Name = "Btn_gm401"
        Me.Btn_gm401.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm401.TabIndex = 1
        Me.Btn_gm401.Text = "「竹Ver1補正÷伝達関数」Excelファイル出力"
        Me.Btn_gm401.UseVisualStyleBackColor = True
        '
        'Gpb_gm003
        '
        Me.Gpb_gm003.Controls.Add(Me.Label1)
        Me.Gpb_gm003.Controls.Add(Me.Cmb_gm041)
        Me.Gpb_gm003.Controls.Add(Me.Cmb_gm040)
        Me.Gpb_gm003.Location = New System.Drawing.Point(630, 480)
        Me.Gpb_gm003.Name = "Gpb_gm003"
        Me.Gpb_gm003.Size = New System.Drawing.Size(299, 47)
        Me.Gpb_gm003.TabIndex = 3
        Me.Gpb_gm003.TabStop = False
        Me.Gpb_gm003.Text = "周波数表記範囲"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(140, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 15)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "～"
        '
        'Cmb_gm041
        '
        Me.Cmb_gm041.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm041.FormattingEnabled = True
        Me.Cmb_gm041.Location = New System.Drawing.Point(176, 18)
        Me.Cmb_gm041.Name = "Cmb_gm041"
        Me.Cmb_gm041.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm041.TabIndex = 19
        '
        'Cmb_gm040
        '
        Me.Cmb_gm040.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm040.FormattingEnabled = True
        Me.Cmb_gm040.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm040.Name = "Cmb_gm040"
        Me.Cmb_gm040.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm040.TabIndex = 18
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Btn_gm400)
        Me.GroupBox5.Controls.Add(Me.Btn_gm004)
        Me.GroupBox5.Location = New System.Drawing.Point(631, 144)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(301, 73)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        '
        'Btn_gm400
        '
        Me.Btn_gm400.Location = New System.Drawing.Point(3, 40)
        Me.Btn_gm400.Name = "Btn_gm400"
        Me.Btn_gm400.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm400.TabIndex = 1
        Me.Btn_gm400.Text = "「伝達関数による引き戻し」処理"
        Me.Btn_gm400.UseVisualStyleBackColor = True
        '
        'Btn_gm004
        '
        Me.Btn_gm004.Location = New System.Drawing.Point(3, 11)
        Me.Btn_gm004.Name = "Btn_gm004"
        Me.Btn_gm004.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm004.TabIndex = 0
        Me.Btn_gm004.Text = "「伝達関数（対象地点）」ファイルを開く"
        Me.Btn_gm004.UseVisualStyleBackColor = True
        '
        'Bt_Help03
        '
        Me.Bt_Help03.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help03.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help03.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help03.Name = "Bt_Help03"
        Me.Bt_Help03.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help03.TabIndex = 16
        Me.Bt_Help03.Text = "ヘルプ"
        Me.Bt_Help03.UseVisualStyleBackColor = True
        '
        'Pic_gm03
        '
        Me.Pic_gm03.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm03.Name = "Pic_gm03"
        Me.Pic_gm03.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm03.TabIndex = 13
        Me.Pic_gm03.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GridofJbn)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Location = New System.Drawing.Point(653, 615)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(300, 199)
        Me.GroupBox3.TabIndex = 18
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(6, 173)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(288, 28)
        Me.Button1.TabIndex = 16
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Pnl_gm011
        '
        Me.Pnl_gm011.Location = New System.Drawing.Point(353, 615)
        Me.Pnl_gm011.Name = "Pnl_gm011"
        Me.Pnl_gm011.Size = New System.Drawing.Size(187, 333)
        Me.Pnl_gm011.TabIndex = 24
        '
        'Pnl_gm010
        '
        Me.Pnl_gm010.Location = New System.Drawing.Point(145, 615)
        Me.Pnl_gm010.Name = "Pnl_gm010"
        Me.Pnl_gm010.Size = New System.Drawing.Size(187, 333)
        Me.Pnl_gm010.TabIndex = 23
        '
        'Btn_gm201
        '
        Me.Btn_gm201.Location = New System.Drawing.Point(3, 237)
        Me.Btn_gm201.Name = "Btn_gm201"
        Me.Btn_gm201.Size = New System.Drawing.Size(298, 45)
        Me.Btn_gm201.TabIndex = 3
        Me.Btn_gm201.Text = "「竹Ver1補正」処理"
        Me.Btn_gm201.UseVisualStyleBackColor = True
        '
        'GridofJbn
        '
        Me.GridofJbn.GARDENIA_Cell_Col_Flg = True
        Me.GridofJbn.GARDENIA_Cell_EditFlg = True
        Me.GridofJbn.GARDENIA_Cell_MAX_Value = 0
        Me.GridofJbn.GARDENIA_Cell_MIN_Value = 0
        Me.GridofJbn.GARDENIA_CellBackColorNotEdit = System.Drawing.Color.LightGray
        Me.GridofJbn.GARDENIA_CellColorCheckOn = System.Drawing.Color.LightGreen
        Me.GridofJbn.GARDENIA_CellForeColorNotEdit = System.Drawing.Color.Black
        Me.GridofJbn.GARDENIA_CellPst_ReadOnlyFlg = False
        Me.GridofJbn.GARDENIA_EnterFlg = False
        Me.GridofJbn.GARDENIA_GridName = ""
        Me.GridofJbn.GARDENIA_Gyo_CFlg = False
        Me.GridofJbn.GARDENIA_Gyo_Nmax = 0
        Me.GridofJbn.GARDENIA_HelpMsgCtl = Nothing
        Me.GridofJbn.GARDENIA_HelpMsgFlag = False
        Me.GridofJbn.Gardenia_Img_Click_Flg = True
        Me.GridofJbn.GARDENIA_Img_Enb_Change = 0
        Me.GridofJbn.GARDENIA_KeyCmdDelFlg = False
        Me.GridofJbn.GARDENIA_LeaveEv_Flg = 0
        Me.GridofJbn.GARDENIA_LineMenuFlag = False
        Me.GridofJbn.GARDENIA_LineNoFlag = False
        Me.GridofJbn.GARDENIA_ReadOnly_Flg = False
        Me.GridofJbn.GARDENIA_RowCount = 0
        Me.GridofJbn.GARDENIA_SelectCellColor_Flg = False
        Me.GridofJbn.GARDENIA_Txt_Enb_Change = 0
        Me.GridofJbn.AllowUserToAddRows = False
        Me.GridofJbn.AllowUserToDeleteRows = False
        Me.GridofJbn.AllowUserToResizeColumns = False
        Me.GridofJbn.AllowUserToResizeRows = False
        Me.GridofJbn.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridofJbn.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.GridofJbn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridofJbn.DefaultCellStyle = DataGridViewCellStyle3
        Me.GridofJbn.Location = New System.Drawing.Point(2, 21)
        Me.GridofJbn.Name = "GridofJbn"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridofJbn.RowHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.GridofJbn.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.GridofJbn.RowTemplate.Height = 18
        Me.GridofJbn.ShowCellToolTips = False
        Me.GridofJbn.Size = New System.Drawing.Size(295, 148)
        Me.GridofJbn.TabIndex = 17
        '
        'FrmM_EGFDat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1067, 1043)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Pnl_gm011)
        Me.Controls.Add(Me.Tab_C000)
        Me.Controls.Add(Me.Gpb_gm203)
        Me.Controls.Add(Me.Pnl_gm010)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FrmM_EGFDat"
        Me.Text = "FrmM_SitDat"
        Me.Tab_C000.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Gpb_gm000.ResumeLayout(False)
        Me.Gpb_gm000.PerformLayout()
        Me.Gpb_gm101.ResumeLayout(False)
        Me.Gpb_gm100.ResumeLayout(False)
        Me.Gpb_gm100.PerformLayout()
        CType(Me.Pic_gm00, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Gpb_gm001.ResumeLayout(False)
        Me.Gpb_gm001.PerformLayout()
        CType(Me.Pic_gm01, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_gm200.ResumeLayout(False)
        Me.Gpb_gm202.ResumeLayout(False)
        Me.Gpb_gm202.PerformLayout()
        Me.Pnl_gm001.ResumeLayout(False)
        Me.Gpb_gm301.ResumeLayout(False)
        Me.Gpb_gm301.PerformLayout()
        Me.Pnl_gm002.ResumeLayout(False)
        Me.Gpb_gm201.ResumeLayout(False)
        Me.Gpb_gm201.PerformLayout()
        Me.Pnl_gm000.ResumeLayout(False)
        Me.Gpb_gm203.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        CType(Me.Pic_gm02, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_gm300.ResumeLayout(False)
        Me.Gpb_gm300.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Gpb_gm002.ResumeLayout(False)
        Me.Gpb_gm002.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Gpb_gm003.ResumeLayout(False)
        Me.Gpb_gm003.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.Pic_gm03, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.GridofJbn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
