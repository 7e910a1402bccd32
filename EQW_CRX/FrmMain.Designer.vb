<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.F_ToolStripMenuItem00 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_RecentFile00 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_RecentFile01 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_RecentFile02 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_RecentFile03 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_RecentFile04 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.F_ToolStripMenuItem01 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Input000 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Input001 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Input002 = New System.Windows.Forms.ToolStripMenuItem()
        Me.F_ToolStripMenuItem02 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_HelpM = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_HelpN = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_FAQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_HelpV = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_User_Page = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_RevRec = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Update = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_NewVer = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton00 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton01 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton02 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton04 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.Tool_Bt00 = New System.Windows.Forms.ToolStripButton()
        Me.Tool_Bt01 = New System.Windows.Forms.ToolStripButton()
        Me.Tool_Bt02 = New System.Windows.Forms.ToolStripButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.F_ToolStripMenuItem00, Me.F_ToolStripMenuItem01, Me.F_ToolStripMenuItem02})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 3, 0, 3)
        Me.MenuStrip1.Size = New System.Drawing.Size(1067, 25)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'F_ToolStripMenuItem00
        '
        Me.F_ToolStripMenuItem00.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_New, Me.MenuItem_Open, Me.MenuItem_Save, Me.MenuItem_SaveAs, Me.ToolStripSeparator2, Me.MenuItem_RecentFile00, Me.MenuItem_RecentFile01, Me.MenuItem_RecentFile02, Me.MenuItem_RecentFile03, Me.MenuItem_RecentFile04, Me.ToolStripSeparator3, Me.MenuItem_Exit})
        Me.F_ToolStripMenuItem00.Name = "F_ToolStripMenuItem00"
        Me.F_ToolStripMenuItem00.Size = New System.Drawing.Size(67, 19)
        Me.F_ToolStripMenuItem00.Text = "ファイル(&F)"
        '
        'MenuItem_New
        '
        Me.MenuItem_New.Name = "MenuItem_New"
        Me.MenuItem_New.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_New.Text = "新規(&N)"
        '
        'MenuItem_Open
        '
        Me.MenuItem_Open.Name = "MenuItem_Open"
        Me.MenuItem_Open.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_Open.Text = "開く(&O)"
        '
        'MenuItem_Save
        '
        Me.MenuItem_Save.Name = "MenuItem_Save"
        Me.MenuItem_Save.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_Save.Text = "上書き保存(&S)"
        '
        'MenuItem_SaveAs
        '
        Me.MenuItem_SaveAs.Name = "MenuItem_SaveAs"
        Me.MenuItem_SaveAs.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_SaveAs.Text = "名前を付けて保存(&A)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(174, 6)
        '
        'MenuItem_RecentFile00
        '
        Me.MenuItem_RecentFile00.Name = "MenuItem_RecentFile00"
        Me.MenuItem_RecentFile00.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_RecentFile00.Text = "RecentFile0"
        '
        'MenuItem_RecentFile01
        '
        Me.MenuItem_RecentFile01.Name = "MenuItem_RecentFile01"
        Me.MenuItem_RecentFile01.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_RecentFile01.Text = "RecentFile1"
        '
        'MenuItem_RecentFile02
        '
        Me.MenuItem_RecentFile02.Name = "MenuItem_RecentFile02"
        Me.MenuItem_RecentFile02.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_RecentFile02.Text = "RecentFile2"
        '
        'MenuItem_RecentFile03
        '
        Me.MenuItem_RecentFile03.Name = "MenuItem_RecentFile03"
        Me.MenuItem_RecentFile03.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_RecentFile03.Text = "RecentFile3"
        '
        'MenuItem_RecentFile04
        '
        Me.MenuItem_RecentFile04.Name = "MenuItem_RecentFile04"
        Me.MenuItem_RecentFile04.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_RecentFile04.Text = "RecentFile4"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(174, 6)
        '
        'MenuItem_Exit
        '
        Me.MenuItem_Exit.Name = "MenuItem_Exit"
        Me.MenuItem_Exit.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem_Exit.Text = "終了(&E)"
        '
        'F_ToolStripMenuItem01
        '
        Me.F_ToolStripMenuItem01.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_Input001, Me.MenuItem_Input002, Me.MenuItem_Input000})
        Me.F_ToolStripMenuItem01.Name = "F_ToolStripMenuItem01"
        Me.F_ToolStripMenuItem01.Size = New System.Drawing.Size(80, 19)
        Me.F_ToolStripMenuItem01.Text = "データ入力(&I)"
        '
        'MenuItem_Input000
        '
        Me.MenuItem_Input000.Name = "MenuItem_Input000"
        Me.MenuItem_Input000.Size = New System.Drawing.Size(180, 22)
        Me.MenuItem_Input000.Text = "その他(&C)"
        '
        'MenuItem_Input001
        '
        Me.MenuItem_Input001.Name = "MenuItem_Input001"
        Me.MenuItem_Input001.Size = New System.Drawing.Size(180, 22)
        Me.MenuItem_Input001.Text = "サイト特性(&A)"
        '
        'MenuItem_Input002
        '
        Me.MenuItem_Input002.Name = "MenuItem_Input002"
        Me.MenuItem_Input002.Size = New System.Drawing.Size(180, 22)
        Me.MenuItem_Input002.Text = "地震波形(&B)"
        '
        'F_ToolStripMenuItem02
        '
        Me.F_ToolStripMenuItem02.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_HelpM, Me.MenuItem_HelpN, Me.MenuItem_FAQ, Me.ToolStripSeparator4, Me.MenuItem_HelpV, Me.ToolStripSeparator5, Me.MenuItem_User_Page, Me.MenuItem_RevRec, Me.MenuItem_Update, Me.MenuItem_NewVer})
        Me.F_ToolStripMenuItem02.Name = "F_ToolStripMenuItem02"
        Me.F_ToolStripMenuItem02.Size = New System.Drawing.Size(65, 19)
        Me.F_ToolStripMenuItem02.Text = "ヘルプ(&H)"
        '
        'MenuItem_HelpM
        '
        Me.MenuItem_HelpM.Name = "MenuItem_HelpM"
        Me.MenuItem_HelpM.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_HelpM.Text = "操作説明(&M)"
        '
        'MenuItem_HelpN
        '
        Me.MenuItem_HelpN.Name = "MenuItem_HelpN"
        Me.MenuItem_HelpN.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_HelpN.Text = "商品概説(&N)"
        '
        'MenuItem_FAQ
        '
        Me.MenuItem_FAQ.Name = "MenuItem_FAQ"
        Me.MenuItem_FAQ.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_FAQ.Text = "よくあるご質問(&Q)"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(241, 6)
        '
        'MenuItem_HelpV
        '
        Me.MenuItem_HelpV.Name = "MenuItem_HelpV"
        Me.MenuItem_HelpV.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_HelpV.Text = "バージョン情報(&A)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(241, 6)
        '
        'MenuItem_User_Page
        '
        Me.MenuItem_User_Page.Name = "MenuItem_User_Page"
        Me.MenuItem_User_Page.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_User_Page.Text = "ライセンス認証ユーザーページ(&W)"
        '
        'MenuItem_RevRec
        '
        Me.MenuItem_RevRec.Name = "MenuItem_RevRec"
        Me.MenuItem_RevRec.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_RevRec.Text = "更新履歴の確認(&R)"
        '
        'MenuItem_Update
        '
        Me.MenuItem_Update.Name = "MenuItem_Update"
        Me.MenuItem_Update.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_Update.Text = "最新バージョンの確認(&U)"
        '
        'MenuItem_NewVer
        '
        Me.MenuItem_NewVer.Name = "MenuItem_NewVer"
        Me.MenuItem_NewVer.Size = New System.Drawing.Size(244, 22)
        Me.MenuItem_NewVer.Text = "起動時に最新バージョンをチェック(&V)"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton00, Me.ToolStripButton01, Me.ToolStripButton02, Me.ToolStripSeparator1, Me.ToolStripButton04})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1067, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton00
        '
        Me.ToolStripButton00.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton00.Image = CType(resources.GetObject("ToolStripButton00.Image"), System.Drawing.Image)
        Me.ToolStripButton00.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton00.Name = "ToolStripButton00"
        Me.ToolStripButton00.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton00.Text = "新規作成"
        Me.ToolStripButton00.ToolTipText = "新規作成"
        '
        'ToolStripButton01
        '
        Me.ToolStripButton01.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton01.Image = CType(resources.GetObject("ToolStripButton01.Image"), System.Drawing.Image)
        Me.ToolStripButton01.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton01.Name = "ToolStripButton01"
        Me.ToolStripButton01.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton01.Text = "開く"
        Me.ToolStripButton01.ToolTipText = "開く"
        '
        'ToolStripButton02
        '
        Me.ToolStripButton02.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton02.Image = CType(resources.GetObject("ToolStripButton02.Image"), System.Drawing.Image)
        Me.ToolStripButton02.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton02.Name = "ToolStripButton02"
        Me.ToolStripButton02.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton02.Text = "上書き保存"
        Me.ToolStripButton02.ToolTipText = "上書き保存"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton04
        '
        Me.ToolStripButton04.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton04.Image = CType(resources.GetObject("ToolStripButton04.Image"), System.Drawing.Image)
        Me.ToolStripButton04.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton04.Name = "ToolStripButton04"
        Me.ToolStripButton04.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton04.Text = "操作説明書"
        Me.ToolStripButton04.ToolTipText = "操作説明書"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_Bt01, Me.Tool_Bt02, Me.Tool_Bt00})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 50)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(1067, 43)
        Me.ToolStrip2.TabIndex = 2
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'Tool_Bt00
        '
        Me.Tool_Bt00.AutoSize = False
        Me.Tool_Bt00.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Tool_Bt00.Image = CType(resources.GetObject("Tool_Bt00.Image"), System.Drawing.Image)
        Me.Tool_Bt00.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_Bt00.Name = "Tool_Bt00"
        Me.Tool_Bt00.Size = New System.Drawing.Size(70, 40)
        Me.Tool_Bt00.Text = "その他"
        Me.Tool_Bt00.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Tool_Bt00.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Tool_Bt01
        '
        Me.Tool_Bt01.AutoSize = False
        Me.Tool_Bt01.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Tool_Bt01.Image = CType(resources.GetObject("Tool_Bt01.Image"), System.Drawing.Image)
        Me.Tool_Bt01.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_Bt01.Name = "Tool_Bt01"
        Me.Tool_Bt01.Size = New System.Drawing.Size(70, 40)
        Me.Tool_Bt01.Text = "サイト特性"
        Me.Tool_Bt01.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Tool_Bt01.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Tool_Bt02
        '
        Me.Tool_Bt02.AutoSize = False
        Me.Tool_Bt02.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Tool_Bt02.Image = CType(resources.GetObject("Tool_Bt02.Image"), System.Drawing.Image)
        Me.Tool_Bt02.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_Bt02.Name = "Tool_Bt02"
        Me.Tool_Bt02.Size = New System.Drawing.Size(70, 40)
        Me.Tool_Bt02.Text = "地震波形"
        Me.Tool_Bt02.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Tool_Bt02.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1067, 765)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FrmMain"
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents F_ToolStripMenuItem00 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F_ToolStripMenuItem01 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F_ToolStripMenuItem02 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents Tool_Bt00 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Tool_Bt01 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Tool_Bt02 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton00 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton01 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton02 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton04 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuItem_Input000 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_Input001 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_Input002 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem_RecentFile00 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_RecentFile01 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_RecentFile02 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_RecentFile03 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_RecentFile04 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_HelpM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_HelpN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_FAQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem_HelpV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuItem_User_Page As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_RevRec As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_Update As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItem_NewVer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
