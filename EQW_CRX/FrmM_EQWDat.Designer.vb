<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmM_EQWDat
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmM_EQWDat))
        Me.Tab_C000 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Opt_gm0103 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0102 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0101 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm0100 = New System.Windows.Forms.RadioButton()
        Me.Chk_gm100 = New System.Windows.Forms.CheckBox()
        Me.Gpb_gm003 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cmb_gm011 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm010 = New System.Windows.Forms.ComboBox()
        Me.Bt_Help00 = New System.Windows.Forms.Button()
        Me.Pic_gm00 = New System.Windows.Forms.PictureBox()
        Me.Gpb_gm000 = New System.Windows.Forms.GroupBox()
        Me.Gpb_gm002 = New System.Windows.Forms.GroupBox()
        Me.Opt_gm013 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm012 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm014 = New System.Windows.Forms.RadioButton()
        Me.Btn_gm001 = New System.Windows.Forms.Button()
        Me.Opt_gm011 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm010 = New System.Windows.Forms.RadioButton()
        Me.Gpb_gm001 = New System.Windows.Forms.GroupBox()
        Me.Opt_gm001 = New System.Windows.Forms.RadioButton()
        Me.Opt_gm002 = New System.Windows.Forms.RadioButton()
        Me.Btn_gm000 = New System.Windows.Forms.Button()
        Me.Opt_gm000 = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Lbl_gm01 = New System.Windows.Forms.Label()
        Me.Lbl_gm00 = New System.Windows.Forms.Label()
        Me.Btn_gm101 = New System.Windows.Forms.Button()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Btn_gm100 = New System.Windows.Forms.Button()
        Me.Bt_Help01 = New System.Windows.Forms.Button()
        Me.Pic_gm02 = New System.Windows.Forms.PictureBox()
        Me.Btn_gm011 = New System.Windows.Forms.Button()
        Me.Btn_gm010 = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Btn_gm102 = New System.Windows.Forms.Button()
        Me.Bt_Help02 = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cmb_gm031 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm030 = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Cmb_gm021 = New System.Windows.Forms.ComboBox()
        Me.Cmb_gm020 = New System.Windows.Forms.ComboBox()
        Me.Pic_gm01 = New System.Windows.Forms.PictureBox()
        Me.Pnl_gm011 = New System.Windows.Forms.Panel()
        Me.Pnl_gm010 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Tab_C000.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Gpb_gm003.SuspendLayout()
        CType(Me.Pic_gm00, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_gm000.SuspendLayout()
        Me.Gpb_gm002.SuspendLayout()
        Me.Gpb_gm001.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.Pic_gm02, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.Pic_gm01, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab_C000
        '
        Me.Tab_C000.Controls.Add(Me.TabPage1)
        Me.Tab_C000.Controls.Add(Me.TabPage2)
        Me.Tab_C000.Controls.Add(Me.TabPage3)
        Me.Tab_C000.ItemSize = New System.Drawing.Size(160, 24)
        Me.Tab_C000.Location = New System.Drawing.Point(13, 28)
        Me.Tab_C000.Margin = New System.Windows.Forms.Padding(4)
        Me.Tab_C000.Name = "Tab_C000"
        Me.Tab_C000.SelectedIndex = 0
        Me.Tab_C000.Size = New System.Drawing.Size(944, 566)
        Me.Tab_C000.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.Tab_C000.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Gpb_gm003)
        Me.TabPage1.Controls.Add(Me.Bt_Help00)
        Me.TabPage1.Controls.Add(Me.Pic_gm00)
        Me.TabPage1.Controls.Add(Me.Gpb_gm000)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(936, 534)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "サイト増幅特性"
        Me.TabPage1.UseVisualStyleBackColor = True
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
        Me.Panel3.TabIndex = 18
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
        'Gpb_gm003
        '
        Me.Gpb_gm003.Controls.Add(Me.Label5)
        Me.Gpb_gm003.Controls.Add(Me.Cmb_gm011)
        Me.Gpb_gm003.Controls.Add(Me.Cmb_gm010)
        Me.Gpb_gm003.Location = New System.Drawing.Point(630, 480)
        Me.Gpb_gm003.Name = "Gpb_gm003"
        Me.Gpb_gm003.Size = New System.Drawing.Size(299, 47)
        Me.Gpb_gm003.TabIndex = 1
        Me.Gpb_gm003.TabStop = False
        Me.Gpb_gm003.Text = "周波数表記範囲"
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
        Me.Cmb_gm011.TabIndex = 1
        '
        'Cmb_gm010
        '
        Me.Cmb_gm010.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm010.FormattingEnabled = True
        Me.Cmb_gm010.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm010.Name = "Cmb_gm010"
        Me.Cmb_gm010.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm010.TabIndex = 0
        '
        'Bt_Help00
        '
        Me.Bt_Help00.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help00.Location = New System.Drawing.Point(868, 7)
        Me.Bt_Help00.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help00.Name = "Bt_Help00"
        Me.Bt_Help00.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help00.TabIndex = 10
        Me.Bt_Help00.Text = "ヘルプ"
        Me.Bt_Help00.UseVisualStyleBackColor = True
        '
        'Pic_gm00
        '
        Me.Pic_gm00.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm00.Name = "Pic_gm00"
        Me.Pic_gm00.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm00.TabIndex = 12
        Me.Pic_gm00.TabStop = False
        '
        'Gpb_gm000
        '
        Me.Gpb_gm000.Controls.Add(Me.Gpb_gm002)
        Me.Gpb_gm000.Controls.Add(Me.Gpb_gm001)
        Me.Gpb_gm000.Location = New System.Drawing.Point(626, 30)
        Me.Gpb_gm000.Name = "Gpb_gm000"
        Me.Gpb_gm000.Size = New System.Drawing.Size(306, 347)
        Me.Gpb_gm000.TabIndex = 0
        Me.Gpb_gm000.TabStop = False
        Me.Gpb_gm000.Text = "サイト増幅特性"
        '
        'Gpb_gm002
        '
        Me.Gpb_gm002.Controls.Add(Me.Opt_gm013)
        Me.Gpb_gm002.Controls.Add(Me.Opt_gm012)
        Me.Gpb_gm002.Controls.Add(Me.Opt_gm014)
        Me.Gpb_gm002.Controls.Add(Me.Btn_gm001)
        Me.Gpb_gm002.Controls.Add(Me.Opt_gm011)
        Me.Gpb_gm002.Controls.Add(Me.Opt_gm010)
        Me.Gpb_gm002.Location = New System.Drawing.Point(3, 158)
        Me.Gpb_gm002.Name = "Gpb_gm002"
        Me.Gpb_gm002.Size = New System.Drawing.Size(300, 182)
        Me.Gpb_gm002.TabIndex = 1
        Me.Gpb_gm002.TabStop = False
        Me.Gpb_gm002.Text = "対象地点"
        '
        'Opt_gm013
        '
        Me.Opt_gm013.AutoSize = True
        Me.Opt_gm013.Location = New System.Drawing.Point(10, 96)
        Me.Opt_gm013.Name = "Opt_gm013"
        Me.Opt_gm013.Size = New System.Drawing.Size(236, 19)
        Me.Opt_gm013.TabIndex = 3
        Me.Opt_gm013.TabStop = True
        Me.Opt_gm013.Text = "竹Ver3補正（地震基盤～地表面）"
        Me.Opt_gm013.UseVisualStyleBackColor = True
        '
        'Opt_gm012
        '
        Me.Opt_gm012.AutoSize = True
        Me.Opt_gm012.Location = New System.Drawing.Point(10, 71)
        Me.Opt_gm012.Name = "Opt_gm012"
        Me.Opt_gm012.Size = New System.Drawing.Size(236, 19)
        Me.Opt_gm012.TabIndex = 2
        Me.Opt_gm012.TabStop = True
        Me.Opt_gm012.Text = "竹Ver1補正（地震基盤～地表面）"
        Me.Opt_gm012.UseVisualStyleBackColor = True
        '
        'Opt_gm014
        '
        Me.Opt_gm014.AutoSize = True
        Me.Opt_gm014.Location = New System.Drawing.Point(10, 121)
        Me.Opt_gm014.Name = "Opt_gm014"
        Me.Opt_gm014.Size = New System.Drawing.Size(101, 19)
        Me.Opt_gm014.TabIndex = 4
        Me.Opt_gm014.TabStop = True
        Me.Opt_gm014.Text = "ファイルを開く"
        Me.Opt_gm014.UseVisualStyleBackColor = True
        '
        'Btn_gm001
        '
        Me.Btn_gm001.Location = New System.Drawing.Point(3, 147)
        Me.Btn_gm001.Name = "Btn_gm001"
        Me.Btn_gm001.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm001.TabIndex = 5
        Me.Btn_gm001.Text = "「サイト増幅特性（対象地点）」ファイルを開く"
        Me.Btn_gm001.UseVisualStyleBackColor = True
        '
        'Opt_gm011
        '
        Me.Opt_gm011.AutoSize = True
        Me.Opt_gm011.Location = New System.Drawing.Point(10, 46)
        Me.Opt_gm011.Name = "Opt_gm011"
        Me.Opt_gm011.Size = New System.Drawing.Size(266, 19)
        Me.Opt_gm011.TabIndex = 1
        Me.Opt_gm011.TabStop = True
        Me.Opt_gm011.Text = "竹Ver3補正（地震基盤～工学的基盤）"
        Me.Opt_gm011.UseVisualStyleBackColor = True
        '
        'Opt_gm010
        '
        Me.Opt_gm010.AutoSize = True
        Me.Opt_gm010.Location = New System.Drawing.Point(10, 21)
        Me.Opt_gm010.Name = "Opt_gm010"
        Me.Opt_gm010.Size = New System.Drawing.Size(266, 19)
        Me.Opt_gm010.TabIndex = 0
        Me.Opt_gm010.TabStop = True
        Me.Opt_gm010.Text = "竹Ver1補正（地震基盤～工学的基盤）"
        Me.Opt_gm010.UseVisualStyleBackColor = True
        '
        'Gpb_gm001
        '
        Me.Gpb_gm001.Controls.Add(Me.Opt_gm001)
        Me.Gpb_gm001.Controls.Add(Me.Opt_gm002)
        Me.Gpb_gm001.Controls.Add(Me.Btn_gm000)
        Me.Gpb_gm001.Controls.Add(Me.Opt_gm000)
        Me.Gpb_gm001.Location = New System.Drawing.Point(3, 21)
        Me.Gpb_gm001.Name = "Gpb_gm001"
        Me.Gpb_gm001.Size = New System.Drawing.Size(300, 131)
        Me.Gpb_gm001.TabIndex = 0
        Me.Gpb_gm001.TabStop = False
        Me.Gpb_gm001.Text = "参照地点"
        '
        'Opt_gm001
        '
        Me.Opt_gm001.AutoSize = True
        Me.Opt_gm001.Location = New System.Drawing.Point(10, 46)
        Me.Opt_gm001.Name = "Opt_gm001"
        Me.Opt_gm001.Size = New System.Drawing.Size(255, 19)
        Me.Opt_gm001.TabIndex = 1
        Me.Opt_gm001.TabStop = True
        Me.Opt_gm001.Text = "サイト増幅特性（地震基盤～地表面）"
        Me.Opt_gm001.UseVisualStyleBackColor = True
        '
        'Opt_gm002
        '
        Me.Opt_gm002.AutoSize = True
        Me.Opt_gm002.Location = New System.Drawing.Point(10, 71)
        Me.Opt_gm002.Name = "Opt_gm002"
        Me.Opt_gm002.Size = New System.Drawing.Size(101, 19)
        Me.Opt_gm002.TabIndex = 2
        Me.Opt_gm002.TabStop = True
        Me.Opt_gm002.Text = "ファイルを開く"
        Me.Opt_gm002.UseVisualStyleBackColor = True
        '
        'Btn_gm000
        '
        Me.Btn_gm000.Location = New System.Drawing.Point(3, 96)
        Me.Btn_gm000.Name = "Btn_gm000"
        Me.Btn_gm000.Size = New System.Drawing.Size(295, 28)
        Me.Btn_gm000.TabIndex = 3
        Me.Btn_gm000.Text = "「サイト増幅特性（参照地点）」ファイルを開く"
        Me.Btn_gm000.UseVisualStyleBackColor = True
        '
        'Opt_gm000
        '
        Me.Opt_gm000.AutoSize = True
        Me.Opt_gm000.Location = New System.Drawing.Point(10, 21)
        Me.Opt_gm000.Name = "Opt_gm000"
        Me.Opt_gm000.Size = New System.Drawing.Size(285, 19)
        Me.Opt_gm000.TabIndex = 0
        Me.Opt_gm000.TabStop = True
        Me.Opt_gm000.Text = "サイト増幅特性（地震基盤～工学的基盤）"
        Me.Opt_gm000.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.Lbl_gm01)
        Me.TabPage2.Controls.Add(Me.Lbl_gm00)
        Me.TabPage2.Controls.Add(Me.Btn_gm101)
        Me.TabPage2.Controls.Add(Me.Btn_gm100)
        Me.TabPage2.Controls.Add(Me.Bt_Help01)
        Me.TabPage2.Controls.Add(Me.Pic_gm02)
        Me.TabPage2.Controls.Add(Me.Btn_gm011)
        Me.TabPage2.Controls.Add(Me.Btn_gm010)
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(936, 534)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "補正処理"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Lbl_gm01
        '
        Me.Lbl_gm01.AutoSize = True
        Me.Lbl_gm01.ForeColor = System.Drawing.Color.Red
        Me.Lbl_gm01.Location = New System.Drawing.Point(839, 116)
        Me.Lbl_gm01.Name = "Lbl_gm01"
        Me.Lbl_gm01.Size = New System.Drawing.Size(48, 15)
        Me.Lbl_gm01.TabIndex = 14
        Me.Lbl_gm01.Text = "Label3"
        '
        'Lbl_gm00
        '
        Me.Lbl_gm00.AutoSize = True
        Me.Lbl_gm00.ForeColor = System.Drawing.Color.Blue
        Me.Lbl_gm00.Location = New System.Drawing.Point(839, 95)
        Me.Lbl_gm00.Name = "Lbl_gm00"
        Me.Lbl_gm00.Size = New System.Drawing.Size(48, 15)
        Me.Lbl_gm00.TabIndex = 13
        Me.Lbl_gm00.Text = "Label3"
        '
        'Btn_gm101
        '
        Me.Btn_gm101.Location = New System.Drawing.Point(320, 42)
        Me.Btn_gm101.Name = "Btn_gm101"
        Me.Btn_gm101.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm101.TabIndex = 3
        Me.Btn_gm101.Text = "「地震波形」Textファイル保存"
        Me.Btn_gm101.UseVisualStyleBackColor = True
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(5, 36)
        Me.HScrollBar1.Maximum = 255
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(249, 28)
        Me.HScrollBar1.TabIndex = 4
        '
        'Btn_gm100
        '
        Me.Btn_gm100.Location = New System.Drawing.Point(320, 13)
        Me.Btn_gm100.Name = "Btn_gm100"
        Me.Btn_gm100.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm100.TabIndex = 2
        Me.Btn_gm100.Text = "「地震波形」Excelファイル出力"
        Me.Btn_gm100.UseVisualStyleBackColor = True
        '
        'Bt_Help01
        '
        Me.Bt_Help01.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help01.Location = New System.Drawing.Point(872, 4)
        Me.Bt_Help01.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help01.Name = "Bt_Help01"
        Me.Bt_Help01.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help01.TabIndex = 10
        Me.Bt_Help01.Text = "ヘルプ"
        Me.Bt_Help01.UseVisualStyleBackColor = True
        '
        'Pic_gm02
        '
        Me.Pic_gm02.Location = New System.Drawing.Point(4, 76)
        Me.Pic_gm02.Name = "Pic_gm02"
        Me.Pic_gm02.Size = New System.Drawing.Size(929, 451)
        Me.Pic_gm02.TabIndex = 12
        Me.Pic_gm02.TabStop = False
        '
        'Btn_gm011
        '
        Me.Btn_gm011.Location = New System.Drawing.Point(14, 42)
        Me.Btn_gm011.Name = "Btn_gm011"
        Me.Btn_gm011.Size = New System.Drawing.Size(300, 28)
        Me.Btn_gm011.TabIndex = 1
        Me.Btn_gm011.Text = "補正処理"
        Me.Btn_gm011.UseVisualStyleBackColor = True
        '
        'Btn_gm010
        '
        Me.Btn_gm010.Location = New System.Drawing.Point(14, 13)
        Me.Btn_gm010.Name = "Btn_gm010"
        Me.Btn_gm010.Size = New System.Drawing.Size(300, 28)
        Me.Btn_gm010.TabIndex = 0
        Me.Btn_gm010.Text = "「地震波形時刻歴（参照地点）」ファイルを開く"
        Me.Btn_gm010.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Btn_gm102)
        Me.TabPage3.Controls.Add(Me.Bt_Help02)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.Pic_gm01)
        Me.TabPage3.Location = New System.Drawing.Point(4, 28)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(936, 534)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "フーリエスペクトル"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Btn_gm102
        '
        Me.Btn_gm102.Location = New System.Drawing.Point(631, 25)
        Me.Btn_gm102.Name = "Btn_gm102"
        Me.Btn_gm102.Size = New System.Drawing.Size(288, 28)
        Me.Btn_gm102.TabIndex = 0
        Me.Btn_gm102.Text = "「フーリエスペクトル」Excelファイル出力"
        Me.Btn_gm102.UseVisualStyleBackColor = True
        '
        'Bt_Help02
        '
        Me.Bt_Help02.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help02.Location = New System.Drawing.Point(872, 4)
        Me.Bt_Help02.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help02.Name = "Bt_Help02"
        Me.Bt_Help02.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help02.TabIndex = 10
        Me.Bt_Help02.Text = "ヘルプ"
        Me.Bt_Help02.UseVisualStyleBackColor = True
        Me.Bt_Help02.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.Cmb_gm031)
        Me.GroupBox5.Controls.Add(Me.Cmb_gm030)
        Me.GroupBox5.Location = New System.Drawing.Point(630, 416)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(299, 47)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "スペクトル表記範囲"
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
        'Cmb_gm031
        '
        Me.Cmb_gm031.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm031.FormattingEnabled = True
        Me.Cmb_gm031.Location = New System.Drawing.Point(176, 18)
        Me.Cmb_gm031.Name = "Cmb_gm031"
        Me.Cmb_gm031.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm031.TabIndex = 1
        '
        'Cmb_gm030
        '
        Me.Cmb_gm030.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_gm030.FormattingEnabled = True
        Me.Cmb_gm030.Location = New System.Drawing.Point(6, 18)
        Me.Cmb_gm030.Name = "Cmb_gm030"
        Me.Cmb_gm030.Size = New System.Drawing.Size(116, 23)
        Me.Cmb_gm030.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.Cmb_gm021)
        Me.GroupBox4.Controls.Add(Me.Cmb_gm020)
        Me.GroupBox4.Location = New System.Drawing.Point(630, 480)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(299, 47)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "周波数表記範囲"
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
        'Pic_gm01
        '
        Me.Pic_gm01.Location = New System.Drawing.Point(4, 7)
        Me.Pic_gm01.Name = "Pic_gm01"
        Me.Pic_gm01.Size = New System.Drawing.Size(620, 520)
        Me.Pic_gm01.TabIndex = 12
        Me.Pic_gm01.TabStop = False
        '
        'Pnl_gm011
        '
        Me.Pnl_gm011.Location = New System.Drawing.Point(420, 610)
        Me.Pnl_gm011.Name = "Pnl_gm011"
        Me.Pnl_gm011.Size = New System.Drawing.Size(187, 333)
        Me.Pnl_gm011.TabIndex = 26
        '
        'Pnl_gm010
        '
        Me.Pnl_gm010.Location = New System.Drawing.Point(212, 610)
        Me.Pnl_gm010.Name = "Pnl_gm010"
        Me.Pnl_gm010.Size = New System.Drawing.Size(187, 333)
        Me.Pnl_gm010.TabIndex = 25
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.HScrollBar1)
        Me.GroupBox1.Location = New System.Drawing.Point(611, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(258, 69)
        Me.GroupBox1.TabIndex = 27
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "地震波形（対象地点）透明度"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 15)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "0 %"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(209, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 15)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "100 %"
        '
        'FrmM_EQWDat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1161, 698)
        Me.Controls.Add(Me.Pnl_gm011)
        Me.Controls.Add(Me.Pnl_gm010)
        Me.Controls.Add(Me.Tab_C000)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FrmM_EQWDat"
        Me.Text = "FrmM_EQWDat"
        Me.Tab_C000.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Gpb_gm003.ResumeLayout(False)
        Me.Gpb_gm003.PerformLayout()
        CType(Me.Pic_gm00, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_gm000.ResumeLayout(False)
        Me.Gpb_gm002.ResumeLayout(False)
        Me.Gpb_gm002.PerformLayout()
        Me.Gpb_gm001.ResumeLayout(False)
        Me.Gpb_gm001.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.Pic_gm02, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.Pic_gm01, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab_C000 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Btn_gm010 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm002 As System.Windows.Forms.GroupBox
    Friend WithEvents Gpb_gm000 As System.Windows.Forms.GroupBox
    Friend WithEvents Gpb_gm001 As System.Windows.Forms.GroupBox
    Friend WithEvents Opt_gm011 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm010 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm002 As System.Windows.Forms.RadioButton
    Friend WithEvents Btn_gm000 As System.Windows.Forms.Button
    Friend WithEvents Opt_gm000 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm014 As System.Windows.Forms.RadioButton
    Friend WithEvents Btn_gm001 As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Btn_gm011 As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Pic_gm00 As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_gm02 As System.Windows.Forms.PictureBox
    Friend WithEvents Pic_gm01 As System.Windows.Forms.PictureBox
    Friend WithEvents Bt_Help00 As System.Windows.Forms.Button
    Friend WithEvents Bt_Help01 As System.Windows.Forms.Button
    Friend WithEvents Bt_Help02 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm003 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm011 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm010 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm021 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm020 As System.Windows.Forms.ComboBox
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Btn_gm100 As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm031 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm030 As System.Windows.Forms.ComboBox
    Friend WithEvents Btn_gm102 As System.Windows.Forms.Button
    Friend WithEvents Opt_gm001 As System.Windows.Forms.RadioButton
    Friend WithEvents Pnl_gm011 As System.Windows.Forms.Panel
    Friend WithEvents Pnl_gm010 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm013 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm012 As System.Windows.Forms.RadioButton
    Friend WithEvents Btn_gm101 As System.Windows.Forms.Button
    Friend WithEvents Lbl_gm01 As System.Windows.Forms.Label
    Friend WithEvents Lbl_gm00 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm0103 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0102 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0101 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0100 As System.Windows.Forms.RadioButton
    Friend WithEvents Chk_gm100 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
