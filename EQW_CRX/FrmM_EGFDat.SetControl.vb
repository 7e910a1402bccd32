Partial Public Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called once by FrmMain before the tab is shown: builds the control arrays, the four graphs
    ''' (a Draw_Gf and a bitmap behind each picture box), the colours, the working data, the drop
    ''' targets, the shift bar and the layer table.
    ''' </summary>
    Public Sub Set_Control()
        Dim i, j As Integer

        '-------------------------------------------- グラフ（0:引き上げ 1:竹Ver1 2:竹Ver3 3:引き戻し）
        Pic_Gfg = New PictureBox() {Pic_gm00, Pic_gm01, Pic_gm02, Pic_gm03}
        ReDim DGf(Pic_Gfg.Length - 1)
        ReDim Pic_Gfb(Pic_Gfg.Length - 1)

        '-------------------------------------------- 周波数範囲（Cmb_gmJ0:下限 Cmb_gmJ1:上限, J-1 がグラフ）
        Cmb_Rng = New ComboBox(,) {{Cmb_gm010, Cmb_gm011}, {Cmb_gm020, Cmb_gm021},
                                   {Cmb_gm030, Cmb_gm031}, {Cmb_gm040, Cmb_gm041}}
        '-------------------------------------------- ピーク値（0:サイト増幅特性 1:H/V対象地点 2:H/V参照地点）
        Cmb_Pek = New ComboBox() {Cmb_gm000, Cmb_gm001, Cmb_gm002}
        Btn_Pek = New Button(,) {{Btn_gm010, Btn_gm011}, {Btn_gm020, Btn_gm021}, {Btn_gm030, Btn_gm031}}
        Chk_PkG = New CheckBox() {Chk_gm000, Chk_gm001, Chk_gm002}
        '-------------------------------------------- 凡例（表示と位置）
        Chk_GCD = New CheckBox() {Chk_gm100, Chk_gm101, Chk_gm102, Chk_gm103}
        Opt_GCD = New RadioButton(,) {{Opt_gm0100, Opt_gm0101, Opt_gm0102, Opt_gm0103},
                                      {Opt_gm0200, Opt_gm0201, Opt_gm0202, Opt_gm0203},
                                      {Opt_gm0300, Opt_gm0301, Opt_gm0302, Opt_gm0303},
                                      {Opt_gm0400, Opt_gm0401, Opt_gm0402, Opt_gm0403}}
        '-------------------------------------------- H/Vスペクトルのドロップ先（グラフ1の左右半分）
        Pnl_GPl = New Panel() {Pnl_gm010, Pnl_gm011}

        '-------------------------------------------- 色
        Color_Gf_S_k = Color.Blue           'サイト増幅特性（工学的基盤）
        Color_Gf_S_t = Color.Red            'サイト増幅特性（地表面）
        Color_DFnc_S = Color.Orange         '伝達関数（参照地点）
        Color_DFnc_T = Color.Magenta        '伝達関数（対象地点）
        Color_HVSp_s = Color.Purple         'H/Vスペクトル（参照地点）
        Color_HVSp_t = Color.Green          'H/Vスペクトル（対象地点）
        Color_Gf1_Tt = Color.DeepPink       '竹Ver1補正（地表面）
        Color_Gf1_Tk = Color.SaddleBrown    '竹Ver1補正（工学的基盤）
        Color_Gf3_Tt = Color.DarkCyan       '竹Ver3補正（地表面）
        Color_Gf3_Tk = Color.Navy           '竹Ver3補正（工学的基盤）
        Color_Cap_Fc = Color.Gray           'キャップ関数

        '-------------------------------------------- 作業データ
        MGF.Init()
        m_EGF.Init()
        MGfEx.Init()
        DGfd.Init(0)

        '-------------------------------------------- 描画オブジェクト
        For i = 0 To Pic_Gfg.Length - 1
            DGf(i) = New Draw_Gf()
            DGf(i).GLst.Init(0)
            Dim bmp As New Bitmap(Pic_Gfg(i).Width, Pic_Gfg(i).Height)
            Pic_Gfg(i).Image = bmp
            Pic_Gfb(i) = Graphics.FromImage(bmp)
            DGf(i).Draw_Moshiki_GF(Pic_Gfg(i), Get_Cmb_Hni(0, Cmb_Rng(i, 0)), Get_Cmb_Hni(1, Cmb_Rng(i, 1)), 0.1, 100)
        Next

        '-------------------------------------------- ドロップ先
        Pic_gm00.AllowDrop = True
        Pic_gm03.AllowDrop = True
        Call Set_Pic_to_Pnl(1)

        '-------------------------------------------- 周波数範囲の選択肢（選択で枠が描き直される）
        For i = 0 To Cmb_Rng.GetLength(0) - 1
            For j = 0 To 1
                Call Set_Cmb_Hni(j, Cmb_Rng(i, j))
            Next
        Next

        '-------------------------------------------- 平行移動（竹Ver1補正）：±10Hz を周波数刻みで
        Dim Gfg As Include_Gf.GF_Data
        Gfg.Init(2)
        Gfg.fx(0) = 0.006103515625
        Gfg.fx(1) = 0.006103515625 * 2
        Call Set_HScrl_SP(HScrollBar1, Gfg)

        '-------------------------------------------- 地盤情報テーブル
        Call Set_Grid_Jbn(GridofJbn)

    End Sub

End Class
