<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Me.LblSysName = New System.Windows.Forms.Label()
        Me.LblVersion = New System.Windows.Forms.Label()
        Me.LblUser = New System.Windows.Forms.Label()
        Me.LblMode = New System.Windows.Forms.Label()
        Me.Gpb_Regist = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Name = New System.Windows.Forms.TextBox()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Txt_Key = New System.Windows.Forms.TextBox()
        Me.Btn_Regist = New System.Windows.Forms.Button()
        Me.Btn_OK = New System.Windows.Forms.Button()
        Me.Gpb_Regist.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblSysName
        '
        Me.LblSysName.AutoSize = True
        Me.LblSysName.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblSysName.Location = New System.Drawing.Point(20, 16)
        Me.LblSysName.Name = "LblSysName"
        Me.LblSysName.Size = New System.Drawing.Size(74, 21)
        Me.LblSysName.TabIndex = 0
        Me.LblSysName.Text = "製品名"
        '
        'LblVersion
        '
        Me.LblVersion.AutoSize = True
        Me.LblVersion.Location = New System.Drawing.Point(22, 50)
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Size = New System.Drawing.Size(53, 12)
        Me.LblVersion.TabIndex = 1
        Me.LblVersion.Text = "バージョン"
        '
        'LblUser
        '
        Me.LblUser.AutoSize = True
        Me.LblUser.Location = New System.Drawing.Point(22, 74)
        Me.LblUser.Name = "LblUser"
        Me.LblUser.Size = New System.Drawing.Size(65, 12)
        Me.LblUser.TabIndex = 2
        Me.LblUser.Text = "登録ユーザー"
        '
        'LblMode
        '
        Me.LblMode.AutoSize = True
        Me.LblMode.ForeColor = System.Drawing.Color.Red
        Me.LblMode.Location = New System.Drawing.Point(22, 98)
        Me.LblMode.Name = "LblMode"
        Me.LblMode.Size = New System.Drawing.Size(65, 12)
        Me.LblMode.TabIndex = 3
        Me.LblMode.Text = "評価版モード"
        '
        'Gpb_Regist
        '
        Me.Gpb_Regist.Controls.Add(Me.Label1)
        Me.Gpb_Regist.Controls.Add(Me.Txt_Name)
        Me.Gpb_Regist.Controls.Add(Me.Label2)
        Me.Gpb_Regist.Controls.Add(Me.Txt_ID)
        Me.Gpb_Regist.Controls.Add(Me.Label3)
        Me.Gpb_Regist.Controls.Add(Me.Txt_Key)
        Me.Gpb_Regist.Controls.Add(Me.Btn_Regist)
        Me.Gpb_Regist.Location = New System.Drawing.Point(16, 124)
        Me.Gpb_Regist.Name = "Gpb_Regist"
        Me.Gpb_Regist.Size = New System.Drawing.Size(392, 132)
        Me.Gpb_Regist.TabIndex = 4
        Me.Gpb_Regist.TabStop = False
        Me.Gpb_Regist.Text = "ユーザー登録"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ユーザー名"
        '
        'Txt_Name
        '
        Me.Txt_Name.Location = New System.Drawing.Point(110, 21)
        Me.Txt_Name.Name = "Txt_Name"
        Me.Txt_Name.Size = New System.Drawing.Size(266, 19)
        Me.Txt_Name.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "ユーザーID"
        '
        'Txt_ID
        '
        Me.Txt_ID.Location = New System.Drawing.Point(110, 48)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.Size = New System.Drawing.Size(266, 19)
        Me.Txt_ID.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "ライセンスキー"
        '
        'Txt_Key
        '
        Me.Txt_Key.Location = New System.Drawing.Point(110, 75)
        Me.Txt_Key.Name = "Txt_Key"
        Me.Txt_Key.Size = New System.Drawing.Size(266, 19)
        Me.Txt_Key.TabIndex = 5
        '
        'Btn_Regist
        '
        Me.Btn_Regist.Location = New System.Drawing.Point(296, 100)
        Me.Btn_Regist.Name = "Btn_Regist"
        Me.Btn_Regist.Size = New System.Drawing.Size(80, 24)
        Me.Btn_Regist.TabIndex = 6
        Me.Btn_Regist.Text = "登録"
        Me.Btn_Regist.UseVisualStyleBackColor = True
        '
        'Btn_OK
        '
        Me.Btn_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Btn_OK.Location = New System.Drawing.Point(328, 268)
        Me.Btn_OK.Name = "Btn_OK"
        Me.Btn_OK.Size = New System.Drawing.Size(80, 24)
        Me.Btn_OK.TabIndex = 5
        Me.Btn_OK.Text = "OK"
        Me.Btn_OK.UseVisualStyleBackColor = True
        '
        'frmAbout
        '
        Me.AcceptButton = Me.Btn_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Btn_OK
        Me.ClientSize = New System.Drawing.Size(424, 304)
        Me.Controls.Add(Me.LblSysName)
        Me.Controls.Add(Me.LblVersion)
        Me.Controls.Add(Me.LblUser)
        Me.Controls.Add(Me.LblMode)
        Me.Controls.Add(Me.Gpb_Regist)
        Me.Controls.Add(Me.Btn_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "バージョン情報"
        Me.Gpb_Regist.ResumeLayout(False)
        Me.Gpb_Regist.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblSysName As System.Windows.Forms.Label
    Friend WithEvents LblVersion As System.Windows.Forms.Label
    Friend WithEvents LblUser As System.Windows.Forms.Label
    Friend WithEvents LblMode As System.Windows.Forms.Label
    Friend WithEvents Gpb_Regist As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Txt_Name As System.Windows.Forms.TextBox
    Friend WithEvents Txt_ID As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Key As System.Windows.Forms.TextBox
    Friend WithEvents Btn_Regist As System.Windows.Forms.Button
    Friend WithEvents Btn_OK As System.Windows.Forms.Button

End Class
