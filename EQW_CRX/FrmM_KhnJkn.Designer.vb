<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmM_KhnJkn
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmM_KhnJkn))
        Me.Tab_C000 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm004 = New System.Windows.Forms.TextBox()
        Me.Bt_Help00 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm000 = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm003 = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm001 = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm002 = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm012 = New System.Windows.Forms.TextBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm011 = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Txt_gm010 = New System.Windows.Forms.TextBox()
        Me.Bt_Help01 = New System.Windows.Forms.Button()
        Me.Tab_C000.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab_C000
        '
        Me.Tab_C000.Controls.Add(Me.TabPage1)
        Me.Tab_C000.Controls.Add(Me.TabPage2)
        Me.Tab_C000.ItemSize = New System.Drawing.Size(160, 24)
        Me.Tab_C000.Location = New System.Drawing.Point(25, 31)
        Me.Tab_C000.Margin = New System.Windows.Forms.Padding(4)
        Me.Tab_C000.Name = "Tab_C000"
        Me.Tab_C000.SelectedIndex = 0
        Me.Tab_C000.Size = New System.Drawing.Size(944, 566)
        Me.Tab_C000.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.Tab_C000.TabIndex = 14
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Controls.Add(Me.Bt_Help00)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(936, 534)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "サイト増幅特性"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(21, 435)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(271, 15)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "※データファイル名は選択＆コピーが可能です"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(285, 15)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "サイト増幅特性の補正に用いたデータファイル名"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Txt_gm004)
        Me.GroupBox6.Location = New System.Drawing.Point(15, 356)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox6.TabIndex = 19
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "伝達関数（対象地点）"
        '
        'Txt_gm004
        '
        Me.Txt_gm004.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm004.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm004.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm004.Multiline = True
        Me.Txt_gm004.Name = "Txt_gm004"
        Me.Txt_gm004.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm004.TabIndex = 10
        Me.Txt_gm004.Text = resources.GetString("Txt_gm004.Text")
        '
        'Bt_Help00
        '
        Me.Bt_Help00.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help00.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help00.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help00.Name = "Bt_Help00"
        Me.Bt_Help00.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help00.TabIndex = 6
        Me.Bt_Help00.Text = "ヘルプ"
        Me.Bt_Help00.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Txt_gm000)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 36)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "サイト増幅特性（参照地点）"
        '
        'Txt_gm000
        '
        Me.Txt_gm000.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm000.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm000.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm000.Multiline = True
        Me.Txt_gm000.Name = "Txt_gm000"
        Me.Txt_gm000.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm000.TabIndex = 10
        Me.Txt_gm000.Text = resources.GetString("Txt_gm000.Text")
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Txt_gm003)
        Me.GroupBox5.Location = New System.Drawing.Point(15, 276)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox5.TabIndex = 18
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "H/Vスペクトル（対象地点）"
        '
        'Txt_gm003
        '
        Me.Txt_gm003.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm003.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm003.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm003.Multiline = True
        Me.Txt_gm003.Name = "Txt_gm003"
        Me.Txt_gm003.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm003.TabIndex = 10
        Me.Txt_gm003.Text = resources.GetString("Txt_gm003.Text")
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Txt_gm001)
        Me.GroupBox3.Location = New System.Drawing.Point(15, 116)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox3.TabIndex = 16
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "伝達関数（参照地点）"
        '
        'Txt_gm001
        '
        Me.Txt_gm001.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm001.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm001.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm001.Multiline = True
        Me.Txt_gm001.Name = "Txt_gm001"
        Me.Txt_gm001.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm001.TabIndex = 10
        Me.Txt_gm001.Text = resources.GetString("Txt_gm001.Text")
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Txt_gm002)
        Me.GroupBox4.Location = New System.Drawing.Point(15, 196)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox4.TabIndex = 17
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "H/Vスペクトル（参照地点）"
        '
        'Txt_gm002
        '
        Me.Txt_gm002.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm002.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm002.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm002.Multiline = True
        Me.Txt_gm002.Name = "Txt_gm002"
        Me.Txt_gm002.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm002.TabIndex = 10
        Me.Txt_gm002.Text = resources.GetString("Txt_gm002.Text")
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Bt_Help01)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.GroupBox8)
        Me.TabPage2.Controls.Add(Me.GroupBox7)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(936, 534)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "地震波形"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Blue
        Me.Label4.Location = New System.Drawing.Point(21, 274)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(271, 15)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "※データファイル名は選択＆コピーが可能です"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(267, 15)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "L1地震波形の補正に用いたデータファイル名"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Txt_gm012)
        Me.GroupBox8.Location = New System.Drawing.Point(15, 196)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "地震波形時刻歴（参照地点）"
        '
        'Txt_gm012
        '
        Me.Txt_gm012.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm012.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm012.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm012.Multiline = True
        Me.Txt_gm012.Name = "Txt_gm012"
        Me.Txt_gm012.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm012.TabIndex = 10
        Me.Txt_gm012.Text = resources.GetString("Txt_gm012.Text")
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Txt_gm011)
        Me.GroupBox7.Location = New System.Drawing.Point(15, 116)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox7.TabIndex = 17
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "サイト増幅特性（対象地点）"
        '
        'Txt_gm011
        '
        Me.Txt_gm011.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm011.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm011.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm011.Multiline = True
        Me.Txt_gm011.Name = "Txt_gm011"
        Me.Txt_gm011.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm011.TabIndex = 10
        Me.Txt_gm011.Text = resources.GetString("Txt_gm011.Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Txt_gm010)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(903, 68)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "サイト増幅特性（参照地点）"
        '
        'Txt_gm010
        '
        Me.Txt_gm010.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txt_gm010.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Txt_gm010.Location = New System.Drawing.Point(9, 16)
        Me.Txt_gm010.Multiline = True
        Me.Txt_gm010.Name = "Txt_gm010"
        Me.Txt_gm010.Size = New System.Drawing.Size(888, 45)
        Me.Txt_gm010.TabIndex = 10
        Me.Txt_gm010.Text = resources.GetString("Txt_gm010.Text")
        '
        'Bt_Help01
        '
        Me.Bt_Help01.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Bt_Help01.Location = New System.Drawing.Point(863, 1)
        Me.Bt_Help01.Margin = New System.Windows.Forms.Padding(4)
        Me.Bt_Help01.Name = "Bt_Help01"
        Me.Bt_Help01.Size = New System.Drawing.Size(60, 22)
        Me.Bt_Help01.TabIndex = 23
        Me.Bt_Help01.Text = "ヘルプ"
        Me.Bt_Help01.UseVisualStyleBackColor = True
        '
        'FrmM_KhnJkn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1067, 739)
        Me.Controls.Add(Me.Tab_C000)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FrmM_KhnJkn"
        Me.Text = "FrmM_KhnJkn"
        Me.Tab_C000.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab_C000 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Bt_Help00 As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm004 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm000 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm003 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm001 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm002 As System.Windows.Forms.TextBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm012 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm011 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_gm010 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Bt_Help01 As System.Windows.Forms.Button
End Class
