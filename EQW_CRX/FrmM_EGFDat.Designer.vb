<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmM_EGFDat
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

    Friend WithEvents Tab_C000 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Bt_Help01 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm300 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_gm300 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm301 As System.Windows.Forms.GroupBox
    Friend WithEvents Chk_gm002 As System.Windows.Forms.CheckBox
    Friend WithEvents Pnl_gm002 As System.Windows.Forms.Panel
    Friend WithEvents Btn_gm031 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm030 As System.Windows.Forms.Button
    Friend WithEvents Cmb_gm002 As System.Windows.Forms.ComboBox
    Friend WithEvents Gpb_gm200 As System.Windows.Forms.GroupBox
    Friend WithEvents Gpb_gm202 As System.Windows.Forms.GroupBox
    Friend WithEvents Chk_gm032 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm001 As System.Windows.Forms.CheckBox
    Friend WithEvents Pnl_gm001 As System.Windows.Forms.Panel
    Friend WithEvents Btn_gm021 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm020 As System.Windows.Forms.Button
    Friend WithEvents Cmb_gm001 As System.Windows.Forms.ComboBox
    Friend WithEvents Gpb_gm201 As System.Windows.Forms.GroupBox
    Friend WithEvents Chk_gm031 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm000 As System.Windows.Forms.CheckBox
    Friend WithEvents Pnl_gm000 As System.Windows.Forms.Panel
    Friend WithEvents Btn_gm011 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm010 As System.Windows.Forms.Button
    Friend WithEvents Cmb_gm000 As System.Windows.Forms.ComboBox
    Friend WithEvents Gpb_gm203 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Lbl_gm001 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Lbl_gm000 As System.Windows.Forms.Label
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Btn_gm002 As System.Windows.Forms.Button
    Friend WithEvents Pic_gm01 As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_gm200 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm001 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm021 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm020 As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Pic_gm00 As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_gm001 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm000 As System.Windows.Forms.Button
    Friend WithEvents Bt_Help00 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm101 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_gm100 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm100 As System.Windows.Forms.GroupBox
    Friend WithEvents Opt_gm001 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm000 As System.Windows.Forms.RadioButton
    Friend WithEvents Gpb_gm000 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm011 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm010 As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Pic_gm02 As System.Windows.Forms.PictureBox
    Friend WithEvents Gpb_gm002 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm031 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm030 As System.Windows.Forms.ComboBox
    Friend WithEvents Btn_gm003 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Lbl_gm002 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Lbl_gm004 As System.Windows.Forms.Label
    Friend WithEvents Btn_gm101 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm301 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Lbl_gm003 As System.Windows.Forms.Label
    Friend WithEvents Chk_gm033 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm012 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm011 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm010 As System.Windows.Forms.CheckBox
    Friend WithEvents Pnl_gm010 As System.Windows.Forms.Panel
    Friend WithEvents Pnl_gm011 As System.Windows.Forms.Panel
    Friend WithEvents Bt_Help02 As System.Windows.Forms.Button
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Btn_gm401 As System.Windows.Forms.Button
    Friend WithEvents Gpb_gm003 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cmb_gm041 As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_gm040 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_gm400 As System.Windows.Forms.Button
    Friend WithEvents Btn_gm004 As System.Windows.Forms.Button
    Friend WithEvents Bt_Help03 As System.Windows.Forms.Button
    Friend WithEvents Pic_gm03 As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_gm402 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GridofJbn As EQW_CRX.GARDENIA_GRID
    Friend WithEvents Chk_gm101 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm100 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm102 As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_gm103 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm0103 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0102 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0101 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0100 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm0203 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0202 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0201 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0200 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm0303 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0302 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0301 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0300 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Opt_gm0403 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0402 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0401 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt_gm0400 As System.Windows.Forms.RadioButton
    Friend WithEvents Btn_gm201 As System.Windows.Forms.Button

    Private DGf() As Draw_Gf
    Private Pic_Gfg() As System.Windows.Forms.PictureBox
    Private Pic_Gfb() As System.Drawing.Graphics
    Private Pnl_GPl() As System.Windows.Forms.Panel
    Private Cmb_Rng(,) As System.Windows.Forms.ComboBox
    Private Cmb_Pek() As System.Windows.Forms.ComboBox
    Private Btn_Pek(,) As System.Windows.Forms.Button
    Private Chk_PkG() As System.Windows.Forms.CheckBox
    Private Chk_GCD() As System.Windows.Forms.CheckBox
    Private Opt_GCD(,) As System.Windows.Forms.RadioButton
    Private MGF As Include_Gf.GF_List
    Private m_EGF As Include.EGF_Data
    Private MGfEx As Include.EGF_Data_Exst
    Private Dfx As Double
    Private DGfd As Include_Gf.GF_Data
    Private Color_Gf_S_k As System.Drawing.Color
    Private Color_Gf_S_t As System.Drawing.Color
    Private Color_DFnc_S As System.Drawing.Color
    Private Color_DFnc_T As System.Drawing.Color
    Private Color_HVSp_s As System.Drawing.Color
    Private Color_HVSp_t As System.Drawing.Color
    Private Color_Gf1_Tt As System.Drawing.Color
    Private Color_Gf1_Tk As System.Drawing.Color
    Private Color_Gf3_Tt As System.Drawing.Color
    Private Color_Gf3_Tk As System.Drawing.Color
    Private Color_Cap_Fc As System.Drawing.Color
    Private Start_init_d As Integer
End Class
