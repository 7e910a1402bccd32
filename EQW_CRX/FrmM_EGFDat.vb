' Backs a data tab that loads site amplification and H/V spectrum curves, shows them in four graph
' areas and hands the results back to the shared Include.EQW records. The tab works on local
' copies: SetTabData pulls the shared EGF, EGx and GFL records into m_EGF, MGfEx and MGF and fills
' the controls from them. GetTabData turns control states and data presence into flags in those
' copies. ChkTabData then validates the copies and writes them back, so GetTabData must run before
' ChkTabData for control changes to reach the shared records. Loading a reference-site file goes
' through Btn_gm000 into MGF.Gfi, and Set_Gfs0 then picks which curve becomes the working series.
Partial Public Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent builds the designer controls, so it must run before Set_ToolTip or
    ''' SetTabData touches any of them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region " FORM フォーム関連 =========================================================="

    ''' <summary>
    ''' Nothing happens at load; the controls get their values only when SetTabData runs.
    ''' </summary>
    Private Sub FrmM_EGFDat_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

#End Region

#Region " Set ToolTip =============================================================="

    ''' <summary>
    ''' Attaches hint text to the buttons, check boxes, combos, option buttons and group boxes of
    ''' all four graph areas; vbLf in a text shows it as two lines. The caller supplies the ToolTip,
    ''' so this must be called after the constructor has created the controls.
    ''' </summary>
    Public Sub Set_ToolTip(ToolTp As ToolTip)

        ToolTp.SetToolTip(Btn_gm000, "サイト増幅特性（参照地点）のデータファイル読込を行います" & vbLf & "ファイル形式については操作説明書P15をご参照下さい")
        ToolTp.SetToolTip(Gpb_gm100, "サイト増幅特性（参照地点）の計測地点を指定します")
        ToolTp.SetToolTip(Btn_gm001, "伝達関数（参照地点）のデータファイル読込を行います" & vbLf & "ファイルは弊社製品「照査用震度算出」で算出されたものになります")
        ToolTp.SetToolTip(Btn_gm100, "伝達関数によるサイト増幅特性（参照地点）の引き上げ処理を行います" & vbLf & "ファイル形式については操作説明書P15をご参照下さい")
        ToolTp.SetToolTip(Btn_gm101, "伝達関数によるサイト増幅特性（参照地点）の引き上げ処理結果をExcelファイルで出力します")

        ToolTp.SetToolTip(Gpb_gm000, "サイト増幅特性－グラフ－周波数領域範囲の上限・下限の値を切り替えられます")

        ToolTp.SetToolTip(Btn_gm002, "H/Vスペクトル（対象地点）のデータファイル読込を行います" & vbLf & "ファイル形式については操作説明書P15をご参照下さい")
        ToolTp.SetToolTip(Btn_gm003, "H/Vスペクトル（参照地点）のデータファイル読込を行います" & vbLf & "ファイル形式については操作説明書P15をご参照下さい")

        ' Each graph area has a set of four options labelled upper-left, upper-right, lower-left
        ' and lower-right; the sets for the other areas below follow the same order.
        ToolTp.SetToolTip(Opt_gm0100, "左上")
        ToolTp.SetToolTip(Opt_gm0101, "右上")
        ToolTp.SetToolTip(Opt_gm0102, "左下")
        ToolTp.SetToolTip(Opt_gm0103, "右下")

        ToolTp.SetToolTip(Cmb_gm000, "サイト増幅特性（参照地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm010, "サイト増幅特性（参照地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm011, "サイト増幅特性（参照地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Chk_gm000, "サイト増幅特性（参照地点）－ピーク値が想定される周波数のグラフ表記の有無を指定します")

        ToolTp.SetToolTip(Chk_gm010, "サイト増幅特性（参照地点）－グラフ表記の有無を指定します")

        ToolTp.SetToolTip(Cmb_gm001, "H/Vスペクトル（対象地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm020, "H/Vスペクトル（対象地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm021, "H/Vスペクトル（対象地点）－ピーク値の設定を行います")

        ToolTp.SetToolTip(Chk_gm001, "H/Vスペクトル（対象地点）－ピーク値が想定される周波数のグラフ表記の有無を指定します")

        ToolTp.SetToolTip(Chk_gm011, "H/Vスペクトル（対象地点）－グラフ表記の有無を指定します")

        ToolTp.SetToolTip(Cmb_gm002, "H/Vスペクトル（参照地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm030, "H/Vスペクトル（参照地点）－ピーク値の設定を行います")
        ToolTp.SetToolTip(Btn_gm031, "H/Vスペクトル（参照地点）－ピーク値の設定を行います")

        ToolTp.SetToolTip(Chk_gm002, "H/Vスペクトル（参照地点）－ピーク値が想定される周波数のグラフ表記の有無を指定します")

        ToolTp.SetToolTip(Chk_gm012, "H/Vスペクトル（参照地点）－グラフ表記の有無を指定します")

        ' The scroll bar's position is the shift used for the 竹Ver1 correction; GetTabData saves
        ' it into m_EGF.Vl_Gfs.
        ToolTp.SetToolTip(HScrollBar1, "H/Vスペクトルとピーク周波数差と同じ値になるようにサイト増幅特性を平行移動させます（竹Ver1補正）")

        ToolTp.SetToolTip(Btn_gm200, "サイト増幅特性の竹Ver1補正（対象地点）の処理結果をExcelファイルで出力します")

        ToolTp.SetToolTip(Gpb_gm001, "サイト増幅特性－グラフ－周波数領域範囲の上限・下限の値を切り替えられます")

        ToolTp.SetToolTip(Opt_gm0200, "左上")
        ToolTp.SetToolTip(Opt_gm0201, "右上")
        ToolTp.SetToolTip(Opt_gm0202, "左下")
        ToolTp.SetToolTip(Opt_gm0203, "右下")

        ToolTp.SetToolTip(Chk_gm031, "サイト増幅特性（参照地点）－グラフ表記の有無を指定します")
        ToolTp.SetToolTip(Chk_gm032, "H/Vスペクトル（対象地点）－グラフ表記の有無を指定します")
        ToolTp.SetToolTip(Chk_gm033, "H/Vスペクトル（参照地点）－グラフ表記の有無を指定します")

        ToolTp.SetToolTip(Btn_gm300, "竹Ver3補正処理を行います")
        ToolTp.SetToolTip(Btn_gm301, "サイト増幅特性の竹Ver3補正（対象地点）の処理結果をExcelファイルで出力します")

        ToolTp.SetToolTip(Gpb_gm002, "サイト増幅特性－グラフ－周波数領域範囲の上限・下限の値を切り替えられます")

        ToolTp.SetToolTip(Opt_gm0300, "左上")
        ToolTp.SetToolTip(Opt_gm0301, "右上")
        ToolTp.SetToolTip(Opt_gm0302, "左下")
        ToolTp.SetToolTip(Opt_gm0303, "右下")

        ToolTp.SetToolTip(Btn_gm004, "伝達関数（対象地点）のデータファイル読込を行います" & vbLf & "ファイルは弊社製品「照査用震度算出」で算出されたものになります")
        ToolTp.SetToolTip(Btn_gm400, "伝達関数によるサイト増幅特性（対象地点）の引き戻し処理を行います" & vbLf & "ファイル形式については操作説明書P15をご参照下さい")
        ToolTp.SetToolTip(Btn_gm401, "伝達関数によるサイト増幅特性（対象地点：竹Ver1補正）の引き戻し処理結果をExcelファイルで出力します")
        ToolTp.SetToolTip(Btn_gm402, "伝達関数によるサイト増幅特性（対象地点：竹Ver3補正）の引き戻し処理結果をExcelファイルで出力します")

        ToolTp.SetToolTip(Gpb_gm003, "サイト増幅特性－グラフ－周波数領域範囲の上限・下限の値を切り替えられます")

        ToolTp.SetToolTip(Opt_gm0400, "左上")
        ToolTp.SetToolTip(Opt_gm0401, "右上")
        ToolTp.SetToolTip(Opt_gm0402, "左下")
        ToolTp.SetToolTip(Opt_gm0403, "右下")

    End Sub

#End Region ' Set ToolTip

#Region " 共通ツール =============================================================="

    ''' <summary>
    ''' Splits picture Pic_Gfg(Index) into two transparent panels side by side, each half its width
    ''' and full height. Example: a width of 600 gives two 300-wide panels, with panel 1 at Left
    ''' 300. A control can have only one parent, so calling this for another index moves both panels
    ''' there.
    ''' </summary>
    Private Sub Set_Pic_to_Pnl(ByVal Index As Integer)
        '=================================================================================
        '   機能    : ピクチャボックスに半透過パネルを設置する
        '
        '   返り値  : なし
        '
        '   備考    : Tool
        '=================================================================================

        '-------------------------------------------- 半透過パネルを設置する
        For i As Integer = 0 To 1
            Pnl_GPl(i).Width = Pic_Gfg(Index).Width / 2
            Pnl_GPl(i).Height = Pic_Gfg(Index).Height
            Pic_Gfg(Index).Controls.Add(Pnl_GPl(i))
            Pnl_GPl(i).Parent = Pic_Gfg(Index)
            ' A transparent back color in WinForms paints the parent's background, so the picture
            ' shows through only because the picture box is the parent.
            Pnl_GPl(i).BackColor = Color.Transparent
            Pnl_GPl(i).AllowDrop = True
        Next i

        Pnl_GPl(0).Left = 0
        Pnl_GPl(0).Top = 0
        Pnl_GPl(1).Left = Pnl_GPl(0).Left + Pnl_GPl(0).Width
        Pnl_GPl(1).Top = 0

    End Sub

    ''' <summary>
    ''' Fills the combo with three fixed choices, small frequency steps when sw is 0 and upper
    ''' frequencies otherwise, then selects the first one. Get_Cmb_Hni maps indexes back to numbers
    ''' by position, so the item order here must match it.
    ''' </summary>
    Private Sub Set_Cmb_Hni(sw As Integer, ByRef Cmb As ComboBox)
        '=================================================================================
        '   機能    : ピーク値テキストコントロール表示
        '
        '   返り値  : なし
        '=================================================================================
        Cmb.Items.Clear()

        If sw = 0 Then
            Cmb.Items.Add("0.100 Hz")
            Cmb.Items.Add("0.050 Hz")
            Cmb.Items.Add("0.010 Hz")
        Else
            Cmb.Items.Add("10.00 Hz")
            Cmb.Items.Add("20.00 Hz")
            Cmb.Items.Add("50.00 Hz")
        End If

        Cmb.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Returns the number behind the selected index rather than parsing the item text. Example: sw
    ''' 1 with index 2 gives 50. An empty combo gives the first value (0.1 or 10). With items but an
    ''' index outside 0 to 2, such as -1, the result stays at Nothing, which is 0 for a Double.
    ''' </summary>
    Private Function Get_Cmb_Hni(sw As Integer, Cmb As ComboBox) As Double
        '=================================================================================
        '   機能    : ピーク値取得
        '
        '   返り値  : ピーク値
        '=================================================================================
        Get_Cmb_Hni = Nothing

        If sw = 0 Then
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0 : Get_Cmb_Hni = 0.1
                    Case 1 : Get_Cmb_Hni = 0.05
                    Case 2 : Get_Cmb_Hni = 0.01
                End Select
            Else
                Get_Cmb_Hni = 0.1
            End If
        Else
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0 : Get_Cmb_Hni = 10
                    Case 1 : Get_Cmb_Hni = 20
                    Case 2 : Get_Cmb_Hni = 50
                End Select
            Else
                Get_Cmb_Hni = 10
            End If
        End If

    End Function

#End Region ' 共通ツール

#Region " タブページデータセット ------------------------------------------------"
    '=================================================================================
    '    機能   : タブページデータセットルーチン
    '   引数説明: 
    '   返り地  : なし
    '=================================================================================
    Private Sub SetData()

        ' Copies the three shared records into the tab's working copies; every later step in
        ' SetTabData reads these copies, so this must come first.
        m_EGF.Copy(Include.EQW.EGF)
        MGfEx.Copy(Include.EQW.EGx)
        MGF.Copy(Include.EQW.GFL)

    End Sub

    Public Sub SetTabData()

        ' Data Set / データセット
        SetData()

        For i As Integer = 0 To Pic_Gfb.Length - 1
            Call DrawTool.Draw_BackColor(Pic_Gfb(i), Pic_Gfg(i), Color.White)
        Next
        ' A sw_Gfi of 0 selects Opt_gm000 and any other value selects Opt_gm001; GetTabData saves
        ' it back as 0 or 1.
        If m_EGF.sw_Gfi = 0 Then
            Opt_gm000.Checked = True
        Else
            Opt_gm001.Checked = True
        End If

        Pic_gm_Paint(0)
        Pic_Gfg(0).Refresh()

        For i As Integer = 0 To 2
            ' Peaks are recomputed and the combo is refilled only for series that have points. The
            ' saved index is restored only while it is below the item count. Example: a saved 3
            ' with three items falls back to 0. An empty series leaves its combo without items.
            If MGF.Gfs(i).ng > 0 Then
                Edit_Gf.Set_Gf_Peek(MGF.Gfs(i), MGF.Gfs(i), MGF.Gfp(i))
                Set_Gf_Peek_Control(i)

                If m_EGF.Pk_Gfs(i) < Cmb_Pek(i).Items.Count Then
                    Cmb_Pek(i).SelectedIndex = m_EGF.Pk_Gfs(i)
                Else
                    Cmb_Pek(i).SelectedIndex = 0
                End If
            Else
                Cmb_Pek(i).Items.Clear()

            End If
        Next

        For i As Integer = 0 To 2
            ' A stored 0 means unchecked and any other value means checked, the inverse of the 0/1
            ' write in GetTabData.
            If m_EGF.PkgGfs(i) = 0 Then
                Chk_PkG(i).Checked = False
            Else
                Chk_PkG(i).Checked = True
            End If
        Next

        Pic_gm_Paint(1)
        Pic_Gfg(1).Refresh()

        If m_EGF.GphGfs(0) = 0 Then
            Chk_gm031.Checked = False
        Else
            Chk_gm031.Checked = True
        End If
        If m_EGF.GphGfs(1) = 0 Then
            Chk_gm032.Checked = False
        Else
            Chk_gm032.Checked = True
        End If

        ' Graph 2 is repainted only when the Ex_Gf3(0) flag is set, which GetTabData does when
        ' Gf3(0) has points.
        If MGfEx.Ex_Gf3(0) <> 0 Then
            Pic_gm_Paint(2)
            Pic_Gfg(2).Refresh()
        End If

        Pic_gm_Paint(3)
        Pic_Gfg(3).Refresh()

        ' Start_init_d makes the quadrant options start at upper-left only on the first call;
        ' later calls keep the user's choice.
        If Start_init_d = 0 Then
            Opt_gm0100.Checked = True
            Opt_gm0200.Checked = True
            Opt_gm0300.Checked = True
            Opt_gm0400.Checked = True
            Start_init_d = 1
        End If

        ' All four Chk_GCD boxes are checked again on every call, whatever they were before.
        For i As Integer = 0 To 3
            Chk_GCD(i).Checked = True
        Next

    End Sub

#End Region

#Region " タブページデータ書き込み ------------------------------------------------"
    '=================================================================================
    '    機能   : タブページデータ書込ルーチン
    '   引数説明: 
    '   返り地  : なし
    '=================================================================================
    Private Sub GetData()

        '-------------------------------------------------- 書き込み

        Include.EQW.EGF.Copy(m_EGF)
        ' Reverse of SetData: the working copies are written into the shared records. Here it is
        ' called only from ChkTabData.
        Include.EQW.EGx.Copy(MGfEx)
        Include.EQW.GFL.Copy(MGF)

    End Sub

    ''' <summary>
    ''' Records only into the working copies; nothing reaches Include.EQW until ChkTabData calls
    ''' GetData.
    ''' </summary>
    Public Sub GetTabData()

        '-------------------------------------------------- 書き込み

        If MGF.Gfi.ng > 0 Then
            ' Each Ex_ flag is 1 when its series has at least one point and 0 otherwise.
            MGfEx.Ex_Gfi = 1
        Else
            MGfEx.Ex_Gfi = 0
        End If

        If Opt_gm000.Checked = True Then
            m_EGF.sw_Gfi = 0
        Else
            m_EGF.sw_Gfi = 1
        End If

        '-------------------------------------------------- 書き込み
        If MGF.EFc(0).ng > 0 Then
            MGfEx.Ex_EFc(0) = 1
        Else
            MGfEx.Ex_EFc(0) = 0
        End If

        For i As Integer = 0 To 2

            If MGF.Gfs(i).ng > 0 Then
                MGfEx.Ex_Gfs(i) = 1
                ' The peak index is stored only for series with data; for an empty series the
                ' previous Pk_Gfs value is kept.
                m_EGF.Pk_Gfs(i) = Cmb_Pek(i).SelectedIndex
            Else
                MGfEx.Ex_Gfs(i) = 0
            End If

            If Chk_PkG(i).Checked = False Then
                m_EGF.PkgGfs(i) = 0
            Else
                m_EGF.PkgGfs(i) = 1
            End If
        Next i

        ' This reads Ex_Gfs(0) as set in the loop just above, so the loop must run first; without
        ' data in Gfs(0) the old Vl_Gfs is kept.
        If MGfEx.Ex_Gfs(0) <> 0 Then
            m_EGF.Vl_Gfs = HScrollBar1.Value
        End If

        If MGF.Gf1(0).ng > 0 Then
            MGfEx.Ex_Gf1(0) = 1
        Else
            MGfEx.Ex_Gf1(0) = 0
        End If

        If Chk_gm031.Checked = False Then
            m_EGF.GphGfs(0) = 0
        Else
            m_EGF.GphGfs(0) = 1
        End If

        If Chk_gm032.Checked = False Then
            m_EGF.GphGfs(1) = 0
        Else
            m_EGF.GphGfs(1) = 1
        End If

        If MGF.Gf3(0).ng > 0 Then
            MGfEx.Ex_Gf3(0) = 1
        Else
            MGfEx.Ex_Gf3(0) = 0
        End If

    End Sub
#End Region

#Region " タブページデータチェック --------------------------------------------------"
    '=================================================================================
    '    機能   : タブページデータチェックルーチン
    '   引数説明: 
    '   返り地  : なし
    '=================================================================================
    Public Function ChkTabData() As Integer
        ' Both checks receive the working copies. Their results are added into a Short and
        ' returned as Integer. GetData runs whatever the sum is, so the copies are written back
        ' even when a check reports a nonzero result.
        Dim Chk As Short = Include.EQW.GFL.Data_Chk(MGF) + Include.EQW.EGF.Data_Chk(m_EGF)

        GetData()

        Return Chk
    End Function

#End Region ' データチェック

    ''' <summary>
    ''' sw nonzero takes the loaded curve Gfi and sw 0 takes AGf. The copy into Gfs(0) happens even
    ''' when the source is empty. Peaks and the Gf1(0) copy happen only when the source has points,
    ''' and graph 0 is always repainted.
    ''' </summary>
    Private Sub Set_Gfs0(sw As Integer)
        Dim Chkd As Integer = 0

        If sw <> 0 Then
            If MGF.Gfi.ng = 0 Then
                Chkd = 1
            End If
            MGF.Gfs(0).Copy(MGF.Gfi)
        Else
            If MGF.AGf.ng = 0 Then
                Chkd = 1
            End If
            MGF.Gfs(0).Copy(MGF.AGf)

        End If

        If Chkd = 0 Then
            Call Edit_Gf.Set_Gf_Peek(MGF.Gfs(0), MGF.Gfs(0), MGF.Gfp(0))
            Call Set_Gf_Peek_Control(0)

            ' Gf1(0) receives the same curve as Gfs(0) once the peaks are set.
            MGF.Gf1(0).Copy(MGF.Gfs(0))
        End If

        Call Pic_gm_Paint(0)
        Pic_Gfg(0).Refresh()

    End Sub

    ''' <summary>
    ''' Read as success when File_Open_Gf returns 0. The file is loaded into MGF.Gfi and its path is
    ''' kept in I_Data_File_Path(0). When Opt_gm000 is checked, Set_Gfs0 uses AGf rather than the
    ''' curve just loaded.
    ''' </summary>
    Private Sub Btn_gm000_Click(sender As Object, e As EventArgs) Handles Btn_gm000.Click
        Dim strLoadFileName As String = ""

        If FILE_IO_Gf.File_Open_Gf(0, 0, MGF.Gfi, "", strLoadFileName) = 0 Then
            m_EGF.I_Data_File_Path(0) = strLoadFileName
            Dim Sw As Integer

            If Opt_gm000.Checked = True Then
                Sw = 0
            Else
                Sw = 1
            End If
            Call Set_Gfs0(Sw)

        End If
    End Sub

    ''' <summary>
    ''' Shared by three picture boxes; the index comes from the name from its seventh character on.
    ''' Example: "Pic_gm02" gives "02", and Val makes that 2.
    ''' </summary>
    Private Sub Pic_gm00_Paint(sender As Object, e As PaintEventArgs) Handles Pic_gm01.Paint, Pic_gm00.Paint, Pic_gm02.Paint

        Dim nIndex As Integer

        nIndex = Val(Mid(CType(sender, PictureBox).Name, 7))

    End Sub

End Class
