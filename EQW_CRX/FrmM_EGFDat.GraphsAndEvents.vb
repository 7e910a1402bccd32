' Loads curve data sets into the shared MGF object, derives corrected curves from them, and draws
' them into four graph panels. Panel and tab indexes 0–3 match. Data enters through the file
' buttons or by dropping a file on panel 0. Peak points are listed in the Cmb_Pek combos. The
' scroll bar passes Gfs(0) to Shift_Gf to rebuild Gf1(0), Btn_gm300 builds CPf and Gf3(0), and
' Btn_gm100 builds AGf. Every redraw draws into Pic_Gfb(i), is followed by Pic_Gfg(i).Refresh(),
' and does nothing unless MGF.Init_Prcs is 1.
Imports EQW_CRX.CALTOOL

Partial Public Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Full redraw of one panel: it sets the frame and ranges, draws the curves and rebuilds the
    ''' legend list. A call with a single argument binds to this overload, because Visual Basic
    ''' prefers the overload that needs no optional parameter.
    ''' </summary>
    Private Sub Pic_gm_Paint(ByVal Index As Integer)

        If MGF.Init_Prcs = 1 Then
            DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)
            ' The axis ranges come from this panel's two Cmb_Rng combos through Get_Cmb_Hni.
            ' Cmb_gm010_SelectedIndexChanged uses the same pair when it redraws the layout.
            DGf(Index).Mk_GKS_Frm_GF(Pic_Gfb(Index), Get_Cmb_Hni(0, Cmb_Rng(Index, 0)), Get_Cmb_Hni(1, Cmb_Rng(Index, 1)))


            Dim gc As Integer, p As Integer
            Select Case Index

                Case 0
                    If Opt_gm001.Checked = True Then
                        'サイト増幅特性（地表面）【素地盤モデル】のみ表示
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, 255, 1, MGF.Gfi.ng, MGF.Gfi.fx, MGF.Gfi.Gf)
                        ' GLst.Init sets the number of legend slots, and each Set_Data call fills
                        ' the slot numbered gc with a label, the p returned by the drawing call,
                        ' and the colour.
                        DGf(Index).GLst.Init(1)
                        gc = 0
                        DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（地表面）", p, Color_Gf_S_t)
                    Else
                        '伝達関数（参照地点）【補正地盤モデル】
                        '"サイト増幅特性（地表面）【補正地盤モデル】" 
                        '"サイト増幅特性（工学的基盤）【素地盤モデル】" 3種類
                        DGf(Index).GLst.Init(3)
                        ' With Opt_gm000 selected, panel 0 draws three curves: Gfi in
                        ' Color_Gf_S_k, EFc(0) as loaded by Btn_gm001 or by a drop, and AGf as
                        ' Btn_gm100 last computed it from those two.
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_k, 255, 1, MGF.Gfi.ng, MGF.Gfi.fx, MGF.Gfi.Gf)
                        gc = 0
                        DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（工学的基盤）", p, Color_Gf_S_k)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_DFnc_S, 255, 1, MGF.EFc(0).ng, MGF.EFc(0).fx, MGF.EFc(0).Gf)
                        gc = 1
                        DGf(Index).GLst.Set_Data(gc, "伝達関数（参照地点）", p, Color_DFnc_S)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, 255, 1, MGF.AGf.ng, MGF.AGf.fx, MGF.AGf.Gf)
                        gc = 2
                        DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（地表面）", p, Color_Gf_S_t)

                    End If

                Case 1
                    ' The gc value fixes the legend slot, not the drawing order. The curves are
                    ' drawn as Gfs(2), Gfs(0), Gfs(1), Gf1(0), but they fill slots 1, 0, 2, 3.
                    DGf(Index).GLst.Init(4)

                    If Chk_gm012.Checked = True Then
                        ' For a checked curve, Mk_GKS_Ppt_GF is called first with the Gfp set,
                        ' Cmb_Pek combo and Chk_gm00x box of the same index. The curve itself is
                        ' drawn after that.
                        DGf(Index).Mk_GKS_Ppt_GF(Pic_Gfb(Index), Color_HVSp_s, Color.Gray, MGF.Gfp(2).ng, MGF.Gfp(2).fx, Cmb_Pek(2), Chk_gm002.Checked)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_s, 255, 1, MGF.Gfs(2).ng, MGF.Gfs(2).fx, MGF.Gfs(2).Gf)
                    Else
                        ' An unchecked curve still keeps its legend slot, with p set to 1 instead
                        ' of a value from Mk_GKS_DSP_GF.
                        p = 1
                    End If
                    gc = 1
                    DGf(Index).GLst.Set_Data(gc, "H/Vスペクトル(参照地点）", p, Color_HVSp_s)

                    If Chk_gm010.Checked = True Then
                        DGf(Index).Mk_GKS_Ppt_GF(Pic_Gfb(Index), Color_Gf_S_t, Color.Gray, MGF.Gfp(0).ng, MGF.Gfp(0).fx, Cmb_Pek(0), Chk_gm000.Checked)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, 255, 1, MGF.Gfs(0).ng, MGF.Gfs(0).fx, MGF.Gfs(0).Gf)
                    Else
                        p = 1
                    End If
                    gc = 0
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性(参照地点）", p, Color_Gf_S_t)


                    If Chk_gm011.Checked = True Then
                        DGf(Index).Mk_GKS_Ppt_GF(Pic_Gfb(Index), Color_HVSp_t, Color.Gray, MGF.Gfp(1).ng, MGF.Gfp(1).fx, Cmb_Pek(1), Chk_gm001.Checked)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_t, 255, 1, MGF.Gfs(1).ng, MGF.Gfs(1).fx, MGF.Gfs(1).Gf)
                    Else
                        p = 1
                    End If
                    gc = 2
                    DGf(Index).GLst.Set_Data(gc, "H/Vスペクトル(対象地点）", p, Color_HVSp_t)

                    ' Gf1(0) is drawn whatever the checkboxes say. A drop on panel 0 resets it
                    ' from Gfs(0), and HScrollBar1_ValueChanged passes it to Shift_Gf.
                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tt, 255, 1, MGF.Gf1(0).ng, MGF.Gf1(0).fx, MGF.Gf1(0).Gf)

                    gc = 3
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver1補正）", p, Color_Gf1_Tt)

                Case 2
                    ' Chk_gm031 to Chk_gm033 gate only the first three curves. CPf and Gf3(0) are
                    ' always drawn, and both are produced by Btn_gm300.
                    DGf(Index).GLst.Init(5)

                    If Chk_gm031.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tt, 255, 1, MGF.Gf1(0).ng, MGF.Gf1(0).fx, MGF.Gf1(0).Gf)
                    Else
                        p = 1
                    End If
                    gc = 0
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver1補正）", p, Color_Gf1_Tt)


                    If Chk_gm032.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_t, 255, 1, MGF.Gfs(1).ng, MGF.Gfs(1).fx, MGF.Gfs(1).Gf)
                    Else
                        p = 1
                    End If
                    gc = 2
                    DGf(Index).GLst.Set_Data(gc, "H/Vスペクトル(対象地点）", p, Color_HVSp_t)

                    If Chk_gm033.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_s, 255, 1, MGF.Gfs(2).ng, MGF.Gfs(2).fx, MGF.Gfs(2).Gf)
                    Else
                        p = 1
                    End If
                    gc = 1
                    DGf(Index).GLst.Set_Data(gc, "H/Vスペクトル(参照地点）", p, Color_HVSp_s)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Cap_Fc, 255, 1, MGF.CPf.ng, MGF.CPf.fx, MGF.CPf.Gf)
                    gc = 3
                    DGf(Index).GLst.Set_Data(gc, "キャップ関数", p, Color_Cap_Fc)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf3_Tt, 255, 1, MGF.Gf3(0).ng, MGF.Gf3(0).fx, MGF.Gf3(0).Gf)

                    gc = 4
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver3補正）", p, Color_Gf3_Tt)

                Case 3
                    ' Panel 3 draws all five curves with no checkbox, and its legend slots follow
                    ' the drawing order.
                    DGf(Index).GLst.Init(5)
                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_DFnc_T, 255, 1, MGF.EFc(1).ng, MGF.EFc(1).fx, MGF.EFc(1).Gf)
                    gc = 0
                    DGf(Index).GLst.Set_Data(gc, "伝達関数（対象地点）", p, Color_DFnc_T)


                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tt, 255, 1, MGF.Gf1(0).ng, MGF.Gf1(0).fx, MGF.Gf1(0).Gf)

                    gc = 1
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver1補正：地表面）", p, Color_Gf1_Tt)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf3_Tt, 255, 1, MGF.Gf3(0).ng, MGF.Gf3(0).fx, MGF.Gf3(0).Gf)

                    gc = 2
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver3補正：地表面）", p, Color_Gf3_Tt)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tk, 255, 1, MGF.Gf1(1).ng, MGF.Gf1(1).fx, MGF.Gf1(1).Gf)

                    gc = 3
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver1補正：工学的基盤）", p, Color_Gf1_Tk)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf3_Tk, 255, 1, MGF.Gf3(1).ng, MGF.Gf3(1).fx, MGF.Gf3(1).Gf)

                    gc = 4
                    DGf(Index).GLst.Set_Data(gc, "サイト増幅特性（竹Ver3補正：工学的基盤）", p, Color_Gf3_Tk)


            End Select

            ' Chk_GCD(Index) adds the MK_GKS_DSP_Drct overlay on top of the curves.
            If Chk_GCD(Index).Checked = True Then
                DGf(Index).MK_GKS_DSP_Drct(Pic_Gfb(Index))
            End If

        End If

    End Sub
    ''' <summary>
    ''' Repeats the curve drawing with Tpt where the other overload passes 255. It draws no legend,
    ''' no Chk_GCD overlay and no Ppt markers, and panel 2 gets no curves. DragEnter calls it with
    ''' 32 so that a dropped file's curve can be drawn over the existing curves.
    ''' </summary>
    Private Sub Pic_gm_Paint(ByVal Index As Integer, Optional ByVal Tpt As Integer = 255)

        If MGF.Init_Prcs = 1 Then
            ' Only the background call is made; Mk_GKS_Frm_GF is not called here.
            DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)


            Dim p As Integer
            Select Case Index

                Case 0
                    '地表面
                    If Opt_gm001.Checked = True Then
                        'サイト増幅特性（地表面）【素地盤モデル】のみ表示
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, Tpt, 1, MGF.Gfi.ng, MGF.Gfi.fx, MGF.Gfi.Gf)
                    Else
                        '伝達関数（参照地点）【補正地盤モデル】
                        '"サイト増幅特性（地表面）【補正地盤モデル】" 
                        '"サイト増幅特性（工学的基盤）【素地盤モデル】"
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_k, Tpt, 1, MGF.Gfi.ng, MGF.Gfi.fx, MGF.Gfi.Gf)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_DFnc_S, Tpt, 1, MGF.EFc(0).ng, MGF.EFc(0).fx, MGF.EFc(0).Gf)
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, Tpt, 1, MGF.AGf.ng, MGF.AGf.fx, MGF.AGf.Gf)
                    End If

                Case 1
                    If Chk_gm012.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_s, Tpt, 1, MGF.Gfs(2).ng, MGF.Gfs(2).fx, MGF.Gfs(2).Gf)
                    End If

                    If Chk_gm010.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S_t, Tpt, 1, MGF.Gfs(0).ng, MGF.Gfs(0).fx, MGF.Gfs(0).Gf)
                    End If

                    If Chk_gm011.Checked = True Then
                        p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_HVSp_t, Tpt, 1, MGF.Gfs(1).ng, MGF.Gfs(1).fx, MGF.Gfs(1).Gf)
                    End If
                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tt, Tpt, 1, MGF.Gf1(0).ng, MGF.Gf1(0).fx, MGF.Gf1(0).Gf)

                Case 2

                Case 3
                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_DFnc_T, Tpt, 1, MGF.EFc(1).ng, MGF.EFc(1).fx, MGF.EFc(1).Gf)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tt, Tpt, 1, MGF.Gf1(0).ng, MGF.Gf1(0).fx, MGF.Gf1(0).Gf)

                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf3_Tt, Tpt, 1, MGF.Gf3(0).ng, MGF.Gf3(0).fx, MGF.Gf3(0).Gf)


                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf1_Tk, Tpt, 1, MGF.Gf1(1).ng, MGF.Gf1(1).fx, MGF.Gf1(1).Gf)


                    p = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf3_Tk, Tpt, 1, MGF.Gf3(1).ng, MGF.Gf3(1).fx, MGF.Gf3(1).Gf)

            End Select

        End If

    End Sub
    ''' <summary>
    ''' Draws one extra curve DspGf on a panel, passing 192 and 2 where panel curves use 255 or Tpt
    ''' and 1. It labels the curve with the file name and DspGf.SW. A nonzero sw first adds bands:
    ''' psw 0 gives a magenta band for the reference site, psw 1 a yellow band for the target site,
    ''' and any other value gives both.
    ''' </summary>
    Private Sub Pic_gm_Paint_Gf_AREA(ByVal Index As Integer, ByRef DspGf As Include_Gf.GF_Data, _
                                                 ByVal MColor As System.Drawing.Color, ByVal StrFileName As String, _
                                                 ByVal sw As Integer, ByVal psw As Integer)

        Dim source_dir As String = ""
        Dim file_name As String = ""
        If sw <> 0 Then
            If psw = 0 Then
                DGf(Index).Mk_GKS_Frm_BackColorArea(Pic_Gfb(Index), Color.Magenta, 32, 0)
                DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Black, "参照地点", 0)

            ElseIf psw = 1 Then
                DGf(Index).Mk_GKS_Frm_BackColorArea(Pic_Gfb(Index), Color.Yellow, 32, 1)
                DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Black, "対象地点", 1)
            Else
                DGf(Index).Mk_GKS_Frm_BackColorArea(Pic_Gfb(Index), Color.Magenta, 32, 0)
                DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Black, "参照地点", 0)
                DGf(Index).Mk_GKS_Frm_BackColorArea(Pic_Gfb(Index), Color.Yellow, 32, 1)
                DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Black, "対象地点", 1)
            End If

        End If

        ' The file_name that GetFilePath fills in becomes the label passed to MK_GKS_DSP_DList;
        ' source_dir is not read after this.
        Call GetFilePath(StrFileName, source_dir, file_name)

        ' When DspGf.ng is 0, only the bands, if any, are drawn.
        If DspGf.ng <> 0 Then
            DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), MColor, 192, 2, DspGf.ng, DspGf.fx, DspGf.Gf)
            DGf(Index).MK_GKS_DSP_DList(Pic_Gfb(Index), System.Drawing.Color.Black, file_name, DspGf.SW)
        End If

    End Sub
    ''' <summary>
    ''' Reads a file into EFc(0). Only status 0 records the path, in slot 1, which a drop of
    ''' non-surface data also writes, and repaints panel 0. Any other status leaves the path and the
    ''' panel unchanged.
    ''' </summary>
    Private Sub Btn_gm001_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm001.Click

        Dim FullPath As String = ""

        If FILE_IO_Gf.File_Open_Gf(0, 0, MGF.EFc(0), "", FullPath) = 0 Then
            m_EGF.I_Data_File_Path(1) = FullPath
            Call Pic_gm_Paint(0)
            Pic_Gfg(0).Refresh()
        End If
    End Sub

    ''' <summary>
    ''' AGf is computed only when EFc(0) holds data and Opt_gm000 is selected. With Opt_gm001
    ''' selected, a message is shown and the sub exits.
    ''' </summary>
    Private Sub Btn_gm100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm100.Click
        If MGF.EFc(0).ng = 0 Then
            AS_MSG_BOX.AS_MSG("伝達関数が設定されていないため、サイト増幅特性の補正ができません", vbOKOnly, "エラー", Nothing)
            Exit Sub
        End If
        Dim sw As Integer
        If Opt_gm000.Checked = True Then
            sw = 0
        Else
            sw = 1
        End If

        If sw = 1 Then
            AS_MSG_BOX.AS_MSG("伝達関数によるサイト増幅特性の補正を行う必要はありません", vbOKOnly, "エラー", Nothing)
            Exit Sub
        End If

        ' Builds AGf from Gfi and EFc(0), then calls Set_Gfs0 with 0. Panel 0 is not repainted
        ' here, so the new AGf appears on its next full paint.
        Call Cal_GfxGf(MGF.Gfi, MGF.EFc(0), MGF.AGf, 0)
        Call Set_Gfs0(sw)

    End Sub

    ''' <summary>
    ''' The tab index is used directly as the panel index. Selecting tab 0 repaints nothing.
    ''' </summary>
    Private Sub Tab_C000_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tab_C000.SelectedIndexChanged
        Dim Index As Integer

        Index = Tab_C000.SelectedIndex

        Select Case Index
            Case 1
                Call Pic_gm_Paint(1)
                Pic_Gfg(1).Refresh()

            Case 2
                ' The Gf3 controls are refreshed before painting, so that Gpb_gm300 and Lbl_gm004
                ' match the current data when the tab opens.
                Call Set_Gf3_Peek_Control()
                Call Pic_gm_Paint(2)
                Pic_Gfg(2).Refresh()


            Case 3
                Call Pic_gm_Paint(3)
                Pic_Gfg(3).Refresh()

        End Select

    End Sub

    ''' <summary>
    ''' The ninth character of the radio button's name gives sw: Opt_gm000 gives 0 and Opt_gm001
    ''' gives 1. The handler runs for each button whose Checked changes, including the one being
    ''' cleared, and passes that button's digit to Set_Gfs0.
    ''' </summary>
    Private Sub Opt_gm000_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Opt_gm001.CheckedChanged, Opt_gm000.CheckedChanged
        Dim sw As Integer
        sw = Val(Mid(CType(sender, RadioButton).Name, 9, 1))

        Call Set_Gpb_gm_EFc()
        Call Set_Gfs0(sw)
    End Sub

    Private Sub Set_Gpb_gm_EFc()

        ' Opt_gm000 is the same condition that Btn_gm100 and the drop of non-surface data require.
        Gpb_gm101.Enabled = Opt_gm000.Checked


    End Sub

    ''' <summary>
    ''' Loads Gfs(1), records its path in slot 3, and refreshes the peak list and Gpb_gm200 through
    ''' Set_Gf1_Peek_Control.
    ''' </summary>
    Private Sub Btn_gm002_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm002.Click
        Dim FullPath As String = ""

        If FILE_IO_Gf.File_Open_Gf(0, 0, MGF.Gfs(1), "", FullPath) = 0 Then
            m_EGF.I_Data_File_Path(3) = FullPath
            Call Set_Gf1_Peek_Control()
        End If
    End Sub
    ''' <summary>
    ''' When Gfs(sw) has data, it passes Gfs(sw) twice and Gfp(sw) to Set_Gf_Peek, lists Gfp(sw) in
    ''' Cmb_Pek(sw), and returns 0. Otherwise it returns 1 and leaves the combo's old items in
    ''' place.
    ''' </summary>
    Private Function Set_Gf_Peek_Control(ByVal sw As Integer) As Integer

        If MGF.Gfs(sw).ng > 0 Then
            Call Set_Gf_Peek(MGF.Gfs(sw), MGF.Gfs(sw), MGF.Gfp(sw))

            Call Set_Cmb_Gf_Peek(Cmb_Pek(sw), MGF.Gfp(sw))

            Set_Gf_Peek_Control = 0
        Else
            Set_Gf_Peek_Control = 1
        End If

    End Function
    ''' <summary>
    ''' Gpb_gm200 is enabled exactly when Gfs(1).ng is positive.
    ''' </summary>
    Private Sub Set_Gf1_Peek_Control()
        If Set_Gf_Peek_Control(1) = 0 Then

            Gpb_gm200.Enabled = True

        Else
            Gpb_gm200.Enabled = False
        End If
    End Sub
    Private Sub Set_Gf3_Peek_Control()
        ' All three data sets must be non-empty. Lbl_gm004 is recomputed only on the enabled path;
        ' otherwise it keeps its old text.
        If MGF.Gfs(1).ng > 0 And MGF.Gfs(2).ng > 0 And MGF.Gf1(0).ng > 0 Then

            Gpb_gm300.Enabled = True
            Lbl_gm004.Text = Set_Lbl_data(Cmb_Pek(2), Cmb_Pek(1), 1)
        Else
            Gpb_gm300.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the scroll range in steps of the fx spacing so that it spans SP_Width either way. For
    ''' example, a spacing of 0.05 gives 10 / 0.05 = 200, so the range is -200 to 200. Assigning the
    ''' quotient to an Integer rounds it, so a spacing of 0.03 gives 333. It needs fx(1) to differ
    ''' from fx(0), and it stores the spacing in Dfx for the scroll label.
    ''' </summary>
    Private Sub Set_HScrl_SP(ByVal HScrl As HScrollBar, ByVal Gf As GF_Data)
        Dim p As Integer
        Const SP_Width As Double = 10

        Dfx = Gf.fx(1) - Gf.fx(0)
        p = SP_Width / Dfx
        HScrl.Maximum = p
        HScrl.Minimum = -p
        HScrl.Value = 0

    End Sub

    ''' <summary>
    ''' Adds one item for each index 0 to ng-1, so combo index n matches entry n of Gf. Other
    ''' handlers rely on this when they read Gfp(...).fx(SelectedIndex).
    ''' </summary>
    Private Sub Set_Cmb_Gf_Peek(ByVal Cmb As ComboBox, ByVal Gf As GF_Data)
        Dim MStr As String
        Cmb.Items.Clear()
        For n As Long = 0 To Gf.ng - 1
            MStr = CalTool.ValToStr(Gf.fx(n), "##0.000", 6) & " Hz  (" & _
                  CalTool.ValToStr(Gf.Gf(n), "#0.000", 6) & " )"
            Cmb.Items.Add(MStr)

        Next

        If Cmb.Items.Count > 0 Then
            Cmb.Text = Cmb.Items.Item(0)
        End If
    End Sub
    ''' <summary>
    ''' Passes Gfs(0), Gf1(0) and the step count to Shift_Gf, then repaints panel 1.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        Call Shift_Gf(MGF.Gfs(0), MGF.Gf1(0), _
                      HScrollBar1.Value)
        ' The label shows the steps times Dfx. For example, a value of -40 with Dfx at 0.05 shows
        ' "-2.000 Hz".
        Lbl_gm000.Text = Format(HScrollBar1.Value * Dfx, "##0.000") & " Hz"

        Call Pic_gm_Paint(1)
        Pic_Gfg(1).Refresh()

    End Sub

    ''' <summary>
    ''' Characters 7 to 9 of the combo's name give sw; for example, Cmb_gm002 gives "002", which is
    ''' 2. The chosen entry's fx and Gf are copied into Gfs(sw).Pfx and PGf. Cmb_gm000 and Cmb_gm001
    ''' are also handled by Cmb_gm000_SelectedIndexChanged.
    ''' </summary>
    Private Sub Cmb_Pek_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                             Handles Cmb_gm002.SelectedIndexChanged, Cmb_gm001.SelectedIndexChanged, Cmb_gm000.SelectedIndexChanged
        Dim sw As Integer
        Dim cmb As ComboBox

        cmb = CType(sender, ComboBox)
        sw = Val(Mid(cmb.Name, 7, 3))
        If cmb.Items.Count > 0 Then
            ' The Count guard skips empty combos. A non-empty combo must have a selection, because
            ' SelectedIndex is used directly as the array index.
            MGF.Gfs(sw).Pfx = MGF.Gfp(sw).fx(cmb.SelectedIndex)

            MGF.Gfs(sw).PGf = MGF.Gfp(sw).Gf(cmb.SelectedIndex)
        End If

    End Sub
    ''' <summary>
    ''' Puts the frequency difference between the Cmb_Pek(1) and Cmb_Pek(0) selections in Lbl_gm001
    ''' and copies Cmb_Pek(1)'s text to Lbl_gm002. It then repaints panel 1, so the Ppt markers
    ''' follow the new selection.
    ''' </summary>
    Private Sub Cmb_gm000_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm001.SelectedIndexChanged, Cmb_gm000.SelectedIndexChanged
        Dim cmb As ComboBox

        cmb = CType(sender, ComboBox)
        If cmb.Items.Count > 0 Then
            Lbl_gm001.Text = Set_Lbl_data(Cmb_Pek(0), Cmb_Pek(1), 0)
            Lbl_gm002.Text = Cmb_Pek(1).Text

            Call Pic_gm_Paint(1)
            Pic_Gfg(1).Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Returns an empty string unless both combos have items. Otherwise each combo's SelectedIndex
    ''' picks an entry in Gfp, so both combos need a selection.
    ''' </summary>
    Private Function Set_Lbl_data(ByVal Cmb1 As ComboBox, ByVal Cmb2 As ComboBox, ByVal sw As Integer) As String
        Dim MdFx As Double
        Dim MStr As String

        If Cmb1.Items.Count > 0 And Cmb2.Items.Count > 0 Then

            If sw = 0 Then
                ' For example, Gfp(1).fx of 2.5 at Cmb2 and Gfp(0).fx of 2.0 at Cmb1 give "0.500".
                MdFx = MGF.Gfp(1).fx(Cmb2.SelectedIndex) - MGF.Gfp(0).fx(Cmb1.SelectedIndex)
            Else
                MdFx = MGF.Gfp(1).Gf(Cmb2.SelectedIndex) - MGF.Gfp(2).Gf(Cmb1.SelectedIndex)
                Dim fm As Double '### 2016/06/25
                ' The value returned for sw = 1 is Gfp(2).Gf at Cmb1 divided by fm. For example,
                ' Gfp(1).Gf = 1 gives fm = 26.1 × 1^0.21 = 26.1, and Gfp(2).Gf = 52.2 then gives
                ' "2.000".
                fm = 26.1 * MGF.Gfp(1).Gf(Cmb2.SelectedIndex) ^ 0.21 '### 2016/06/25
                MdFx = MGF.Gfp(2).Gf(Cmb1.SelectedIndex) / fm '### 2016/06/25 (旧第２補正)
            End If
            MStr = Format(MdFx, "##0.000")
        Else
            MStr = ""
        End If
        Return MStr
    End Function

    ''' <summary>
    ''' The button's name picks the combo and the direction. The eighth character minus 1 is the
    ''' Cmb_Pek index, and the ninth character, 0 or 1, steps back or forward. For example,
    ''' Btn_gm021 gives kk = 1 and p = 1, which moves to the next item of Cmb_Pek(1).
    ''' </summary>
    Private Sub Btn_gm010_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                Handles Btn_gm031.Click, Btn_gm030.Click, Btn_gm021.Click, Btn_gm020.Click, Btn_gm011.Click, Btn_gm010.Click
        Dim kk As Integer
        Dim p As Integer
        Dim Btn As Button

        Btn = CType(sender, Button)

        kk = CInt(Val(Mid(Btn.Name, 8, 1)) - 1)
        p = Val(Mid(Btn.Name, 9, 1))

        If Cmb_Pek(kk).Items.Count > 0 Then

            If p = 0 Then
                p = Cmb_Pek(kk).SelectedIndex
                p -= 1
                ' The index is clamped at both ends; a combo with no selection (index -1) goes to
                ' item 0 in either direction.
                If p < 0 Then p = 0
            Else
                p = Cmb_Pek(kk).SelectedIndex
                p += 1
                If p >= Cmb_Pek(kk).Items.Count Then p = Cmb_Pek(kk).Items.Count - 1
            End If

            ' Changing SelectedIndex raises that combo's SelectedIndexChanged handlers, which
            ' update the labels and the graph.
            Cmb_Pek(kk).SelectedIndex = p

        End If

    End Sub

    ''' <summary>
    ''' The eighth character of the combo's name minus 1 gives the panel: Cmb_gm010 and Cmb_gm011
    ''' give 0, up to Cmb_gm040 and Cmb_gm041, which give 3. The layout is redrawn with the new
    ''' ranges before the curves are painted again.
    ''' </summary>
    Private Sub Cmb_gm010_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm021.SelectedIndexChanged, Cmb_gm020.SelectedIndexChanged, Cmb_gm011.SelectedIndexChanged, Cmb_gm010.SelectedIndexChanged, Cmb_gm031.SelectedIndexChanged, Cmb_gm030.SelectedIndexChanged, Cmb_gm041.SelectedIndexChanged, Cmb_gm040.SelectedIndexChanged
        Dim j As Integer
        j = CInt(Val(Mid(CType(sender, ComboBox).Name, 8, 1)) - 1)

        DGf(j).Draw_Moshiki_GF(Pic_Gfg(j), Get_Cmb_Hni(0, Cmb_Rng(j, 0)), _
                                     Get_Cmb_Hni(1, Cmb_Rng(j, 1)), 0.1, 100)

        Call Pic_gm_Paint(j)
        Pic_Gfg(j).Refresh()

    End Sub

    Private Sub Cmb_gm002_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm002.SelectedIndexChanged
        If CType(sender, ComboBox).Items.Count > 0 Then
            ' Lbl_gm004 gets the same sw = 1 value that Set_Gf3_Peek_Control writes, so it follows
            ' the Cmb_Pek(2) selection.
            Lbl_gm003.Text = Cmb_Pek(2).Text

            Lbl_gm004.Text = Set_Lbl_data(Cmb_Pek(2), Cmb_Pek(1), 1)

            Call Pic_gm_Paint(1)
            Pic_Gfg(1).Refresh()

        End If


    End Sub

    ''' <summary>
    ''' Toggling a panel 2 checkbox only changes which of the first three curves are drawn.
    ''' </summary>
    Private Sub Chk_gm031_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chk_gm032.CheckedChanged, Chk_gm031.CheckedChanged, Chk_gm033.CheckedChanged

        Call Pic_gm_Paint(2)
        Pic_Gfg(2).Refresh()

    End Sub

    Private Sub Btn_gm003_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm003.Click
        Dim FullPath As String = ""

        ' Loads Gfs(2) and records its path in slot 2. The status returned by Set_Gf_Peek_Control
        ' is ignored.
        If FILE_IO_Gf.File_Open_Gf(0, 0, MGF.Gfs(2), "", FullPath) = 0 Then
            m_EGF.I_Data_File_Path(2) = FullPath
            Call Set_Gf_Peek_Control(2)
        End If
    End Sub


    ''' <summary>
    ''' Takes fx and Gf from the Cmb_Pek(1) selection and Gf from the Cmb_Pek(2) selection, so both
    ''' combos need a selection. Gpb_gm300 is enabled only when Gfs(1), Gfs(2) and Gf1(0) all hold
    ''' data.
    ''' </summary>
    Private Sub Btn_gm300_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm300.Click
        Dim Fx0, Gf0, Gf1 As Double

        'キャップ関数
        Fx0 = MGF.Gfp(1).fx(Cmb_Pek(1).SelectedIndex)
        Gf0 = MGF.Gfp(1).Gf(Cmb_Pek(1).SelectedIndex)
        Gf1 = MGF.Gfp(2).Gf(Cmb_Pek(2).SelectedIndex)

        ' CPf starts as a copy of Gfs(0) before Cal_Fnc receives it together with the three values
        ' read above.
        MGF.CPf.Copy(MGF.Gfs(0))
        Call Cal_Fnc(MGF.CPf, Fx0, Gf0, Gf1)

        'サイト増幅特性の補正
        '"サイト増幅特性（地表面）Ｇｆ３【補正地盤モデル】" = "サイト増幅特性（地表面）Ｇｆ１【補正地盤モデル】"ｘ"キャップ関数Ｃｆ"
        Call Cal_GfxGf(MGF.Gf1(0), MGF.CPf, MGF.Gf3(0), 0)


        ' Only panel 2 is repainted. Panel 3 also draws Gf3(0), and it shows the new result on its
        ' next paint, for example when its tab is selected.
        Call Pic_gm_Paint(2)
        Pic_Gfg(2).Refresh()

    End Sub

    Private Sub HScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll

    End Sub

    Private Sub Chk_gm000_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chk_gm002.CheckedChanged, Chk_gm001.CheckedChanged, Chk_gm000.CheckedChanged

        ' Chk_gm000 to Chk_gm002 are passed to Mk_GKS_Ppt_GF for panel 1, so toggling one requires
        ' a repaint.
        Call Pic_gm_Paint(1)
        Pic_Gfg(1).Refresh()

    End Sub

    Private Sub Chk_Gf1_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chk_gm012.CheckedChanged, Chk_gm011.CheckedChanged, Chk_gm010.CheckedChanged

        Call Pic_gm_Paint(1)
        Pic_Gfg(1).Refresh()

    End Sub


    Private Sub Btn_gm101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm101.Click
        ' Set_GFL_To_Excel receives 0, 1 or 2 depending on the button, along with MGF.
        Call Set_GFL_To_Excel(0, MGF)
    End Sub

    Private Sub Btn_gm200_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm200.Click
        Call Set_GFL_To_Excel(1, MGF)
    End Sub

    Private Sub Btn_gm301_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm301.Click
        Call Set_GFL_To_Excel(2, MGF)
    End Sub

    ''' <summary>
    ''' The dropped file is read again in mode 1,1 into DGfd here, rather than reusing what
    ''' DragEnter read.
    ''' </summary>
    Private Sub Pic_gm00_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pic_gm00.DragDrop
        Dim utin As Integer
        Dim FullPath As String = ""
        utin = 0

        Dim Files As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        'ドラッグしてきたファイルが１つだけの時は、すべてコピー

        If Files.Length = 1 Then
            'Files(0): ドラッグされてきたファイル名
            'ファイルの中にデータを格納する変数と同じデータ数か調べる必要有


            If FILE_IO_Gf.File_Open_Gf(1, 1, DGfd, Files(0), FullPath) = 0 Then

                '地表面
                If DGfd.SW = 0 Then

                    ' Surface data (SW 0) is copied from Gfi to Gfs(0) and then to Gf1(0), and its
                    ' peak list is rebuilt along the way.
                    m_EGF.I_Data_File_Path(0) = Files(0)

                    MGF.Gfi.Copy(DGfd)
                    MGF.Gfs(0).Copy(MGF.Gfi)

                    Call Set_Gf_Peek(MGF.Gfs(0), MGF.Gfs(0), MGF.Gfp(0))
                    Call Set_Gf_Peek_Control(0)
                    MGF.Gf1(0).Copy(MGF.Gfs(0))

                Else
                    ' Data with a nonzero SW is kept only when Opt_gm000 is selected; otherwise it
                    ' stays only in DGfd.
                    If Opt_gm000.Checked Then

                        m_EGF.I_Data_File_Path(1) = Files(0)
                        MGF.EFc(0).Copy(DGfd)
                    End If

                End If

            End If
        End If

        ' Panel 0 is always fully repainted, which replaces the DragEnter preview even when the
        ' file was rejected.
        Call Pic_gm_Paint(utin)
        Pic_Gfg(utin).Refresh()
    End Sub

    ''' <summary>
    ''' Reads the dragged file on entry to preview it over the existing curves drawn at 32. The Copy
    ''' effect is set for any file drop, even when reading fails, so DragDrop still runs and checks
    ''' the file again.
    ''' </summary>
    Private Sub Pic_gm00_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pic_gm00.DragEnter
        Dim Stts As Integer
        Dim utin As Integer
        Dim Moji As String = ""
        utin = 0

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy

            Dim Files As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

            'ドラッグしてきたファイルが１つだけの時は、すべてコピー
            If Files.Length = 1 Then
                'Files(0): ドラッグされてきたファイル名
                'ファイルの中にデータを格納する変数と同じデータ数か調べる必要有

                Stts = FILE_IO_Gf.File_Open_Gf(1, 1, DGfd, Files(0), Moji)

                '０：正常
                '１：データが数値ではない
                '２：ステップ数が8192ではない
                If Stts = 0 Then

                    ' With Opt_gm001 selected, only surface data (SW 0) is previewed, in black.
                    ' With Opt_gm000 selected, both kinds are previewed, blue for SW 0 and orange
                    ' otherwise.
                    If Opt_gm001.Checked = True Then

                        '地表面
                        If DGfd.SW = 0 Then
                            Call Pic_gm_Paint(utin, 32)
                            Call Pic_gm_Paint_Gf_AREA(utin, DGfd, Color.Black, Files(0), 0, 0)
                        Else
                            Call Pic_gm_Paint_EMsg(utin, "選択しているサイト増幅特性が「地表面」なので、伝達関数は必要ありません")

                        End If

                    Else

                        Call Pic_gm_Paint(utin, 32)
                        If DGfd.SW = 0 Then
                            Call Pic_gm_Paint_Gf_AREA(utin, DGfd, Color.Blue, Files(0), 0, 0)
                        Else
                            Call Pic_gm_Paint_Gf_AREA(utin, DGfd, Color.Orange, Files(0), 0, 0)
                        End If

                    End If

                ElseIf Stts = 1 Then
                    'データが数値ではない
                    DGfd.Init(0)

                    Call Pic_gm_Paint_EMsg(utin, "データが適切ではありません" & vbCr & "データ内に数字以外の文字列が設定されています")
                Else
                    'ステップ数が8192ではない
                    DGfd.Init(0)

                    ' Any status other than 0 or 1 shows the data-count message.
                    Call Pic_gm_Paint_EMsg(utin, "データ数が正しくありません" & vbCr & "適切なデータ数は8192個です")
                End If

            Else
                Call Pic_gm_Paint_EMsg(utin, "ドラッグしているファイルが複数選択されています")

            End If

            ' The refresh covers every branch above, including the error messages.
            Pic_Gfg(utin).Refresh()
        Else
            'ファイル, ディレクトリ以外のオブジェクト, 文字列など
            'データを受け入れない
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub Pic_gm00_DragLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pic_gm00.DragLeave

        ' Leaving the panel restores the full view with its legend.
        Call Pic_gm_Paint(0)
        Pic_Gfg(0).Refresh()

    End Sub

    ''' <summary>
    ''' Clears the panel and writes Moji in red. The earlier curves stay hidden until the next paint
    ''' of this panel.
    ''' </summary>
    Private Sub Pic_gm_Paint_EMsg(ByVal Index As Integer, ByVal Moji As String)

        DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)

        DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Red, Moji, 10, 10)

    End Sub

End Class
