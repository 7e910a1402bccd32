' Shows the tab where a recorded ground-motion wave is corrected using two site amplification
' curves, one for a reference site and one for a target site. SetTabData copies the shared EQW
' data into local working copies, loads the curves chosen by the option buttons and paints three
' graphs: the two curves, the computed Fourier spectra, and the waveforms. Each graph is drawn
' into a bitmap through a Graphics object and then shown with Refresh. GetTabData turns the option
' choices and data counts back into switches and flags, and ChkTabData writes the working copies
' back to EQW. Curve and wave files can be opened with buttons or dropped on the graphs, and a
' dragged file is previewed from scratch data before it is stored.
Option Strict Off
Option Explicit On

Public Class FrmM_EQWDat
    ''' <summary>
    ''' One drawing object per curve graph, indexed like Pic_Gfg: 0 holds the two site curves and 1
    ''' the computed spectra.
    ''' </summary>
    Private DGf() As Draw_Gf
    ''' <summary>
    ''' Draws the waveform graph Pic_JSg; it is created in Set_Control after the curve graphs.
    ''' </summary>
    Private DJS As Draw_Js

    '-->GF,JW表示枠
    Private Pic_Gfg() As PictureBox
    ''' <summary>
    ''' Graphics objects over the bitmaps set as each picture box image; paint routines draw here,
    ''' and nothing shows until the picture box is refreshed.
    ''' </summary>
    Private Pic_Gfb() As Graphics
    ''' <summary>
    ''' Two transparent panels laid over the left and right halves of curve graph 0, so a dropped
    ''' file's target (reference or target site) depends on which half receives it.
    ''' </summary>
    Private Pnl_GPl() As Panel
    Private Pic_JSg As PictureBox
    Private Pic_JSb As Graphics
    '<--

    '-->パラメータ設定用
    Private Cmb_Rng(,) As ComboBox
    ''' <summary>
    ''' Lower and upper vertical range selectors for graph 1; Cmb_Rng holds the frequency range
    ''' pairs, first index being the graph.
    ''' </summary>
    Private Cmb_VRg() As ComboBox
    Private Chk_GCD() As CheckBox
    Private Opt_GCD(,) As RadioButton
    ''' <summary>
    ''' Opt_Gfs and Opt_Gft are the reference and target curve sources; Btn_gm011 checks that the
    ''' checked one in each group is enabled.
    ''' </summary>
    Private Opt_Gfs() As RadioButton
    Private Opt_Gft() As RadioButton
    ''' <summary>
    ''' Holds the file-source option of each site, indexed like Pnl_GPl, so a drop on panel n is
    ''' accepted only when Opt_Gsl(n) is checked.
    ''' </summary>
    Private Opt_Gsl() As RadioButton
    '<--

    '-->計算用パラメータ//
    Private MWv As JW_List

    ''' <summary>
    ''' Working copy of EQW.EWv; keeps the source switches and the four file paths (0 reference
    ''' curve, 1 target curve, 2 reference wave).
    ''' </summary>
    Private m_EWv As EWv_Data
    Private MWvEx As EWv_Data_Exst '計算用データの有り・なしを示すパラメータリスト

    Private JWGfs As GF_Data '計算済みフーリエスペクトル配列（地震基盤→工学的基盤）
    Private JWGft As GF_Data '計算済みフーリエスペクトル配列（地震基盤→地表面）
    '<--

    Private DGfd As GF_Data
    ''' <summary>
    ''' DGfd and DJWd are scratch buffers that hold a dragged file for previewing and validation, so
    ''' the stored curves and waves stay unchanged until the drop.
    ''' </summary>
    Private DJWd As JW_Data

    Private Color_Gf_S As System.Drawing.Color
    Private Color_Gf_T As System.Drawing.Color

    ''' <summary>
    ''' Zero until the first SetTabData call, which checks the first legend-corner option once;
    ''' later calls keep the user's corner choice.
    ''' </summary>
    Private Start_init_d As Integer

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Attaches the help texts to the tab's buttons, groups and options; the four corner options
    ''' get texts for upper left, upper right, lower left and lower right.
    ''' </summary>
    Public Sub Set_ToolTip(ByVal ToolTp As ToolTip)

        ToolTp.SetToolTip(Gpb_gm001, "サイト増幅特性（参照地点）の設定方法を指定します")

        ToolTp.SetToolTip(Gpb_gm002, "サイト増幅特性（対象地点）の設定方法を指定します")

        ToolTp.SetToolTip(Btn_gm000, "サイト増幅特性（参照地点）のデータファイル読込を行います" + vbLf + "ファイル形式については操作説明書P15をご参照下さい")

        ToolTp.SetToolTip(Btn_gm001, "サイト増幅特性（対象地点）のデータファイル読込を行います" + vbLf + "ファイル形式については操作説明書P15をご参照下さい")

        ToolTp.SetToolTip(Gpb_gm003, "サイト増幅特性－グラフ－周波数領域範囲の上限・下限の値を切り替えられます")

        '---補正処理

        ToolTp.SetToolTip(Btn_gm010, "地震波形（参照地点）のデータファイル読込を行います" + vbLf + "ファイル形式については操作説明書P24をご参照下さい")

        ToolTp.SetToolTip(Btn_gm011, "地震波形の補正を行います")

        ToolTp.SetToolTip(Btn_gm100, "補正された地震波形（対象地点）をExcelファイルで出力します")

        ToolTp.SetToolTip(Btn_gm101, "補正された地震波形（対象地点）をTextファイルで出力します")

        ToolTp.SetToolTip(HScrollBar1, "補正された地震波形（対象地点）－グラフでの透過度合いを指定します")

        ToolTp.SetToolTip(Opt_gm0100, "左上")
        ToolTp.SetToolTip(Opt_gm0101, "右上")
        ToolTp.SetToolTip(Opt_gm0102, "左下")
        ToolTp.SetToolTip(Opt_gm0103, "右下")

    End Sub

    ''' <summary>
    ''' Called once by FrmMain before the tab is shown: builds the control arrays, the graphs (a
    ''' drawing object and a bitmap behind each picture box), the colours, the working data and the
    ''' drop targets.
    ''' </summary>
    Public Sub Set_Control()
        ' Steps run in order: the arrays must exist before the bitmaps and frames are made, and
        ' the frames are drawn before the range combos are filled.
        Dim Lp, Jp As Integer

        '-->GF,JW表示枠（0:サイト増幅特性 1:フーリエスペクトル、波形）
        Pic_Gfg = New PictureBox() {Pic_gm00, Pic_gm01}
        ' DGf and Pic_Gfb are sized from Pic_Gfg, so adding a picture box to that array also adds
        ' its drawing object and Graphics.
        ReDim DGf(Pic_Gfg.Length - 1)
        ReDim Pic_Gfb(Pic_Gfg.Length - 1)
        Pic_JSg = Pic_gm02

        '-->パラメータ設定用
        Cmb_Rng = New ComboBox(,) {{Cmb_gm010, Cmb_gm011}, {Cmb_gm020, Cmb_gm021}}
        Cmb_VRg = New ComboBox() {Cmb_gm030, Cmb_gm031}
        Chk_GCD = New CheckBox() {Chk_gm100}
        Opt_GCD = New RadioButton(,) {{Opt_gm0100, Opt_gm0101, Opt_gm0102, Opt_gm0103}}
        Opt_Gfs = New RadioButton() {Opt_gm000, Opt_gm001, Opt_gm002}
        Opt_Gft = New RadioButton() {Opt_gm010, Opt_gm011, Opt_gm012, Opt_gm013, Opt_gm014}
        ' The file options of the reference and the target site, in the order of the drop panels.
        Opt_Gsl = New RadioButton() {Opt_gm002, Opt_gm014}
        Pnl_GPl = New Panel() {Pnl_gm010, Pnl_gm011}

        Color_Gf_S = Color.Blue     'サイト増幅特性（参照地点）
        Color_Gf_T = Color.Red      'サイト増幅特性（対象地点）

        '-->計算用パラメータ
        MWv.Init()
        ' Each working structure is reset, so paint routines find empty data (ng = 0) until
        ' SetTabData copies the shared data in.
        m_EWv.Init()
        MWvEx.Init()
        JWGfs.Init(0)
        JWGft.Init(0)
        DGfd.Init(0)
        DJWd.Init(0)

        For Lp = 0 To Pic_Gfg.Length - 1
            DGf(Lp) = New Draw_Gf()
            DGf(Lp).GLst.Init(0)
            ' The bitmap matches the picture box size at this moment; resizing the box later would
            ' not resize the drawing surface.
            Dim bmp As New Bitmap(Pic_Gfg(Lp).Width, Pic_Gfg(Lp).Height)
            Pic_Gfg(Lp).Image = bmp
            Pic_Gfb(Lp) = Graphics.FromImage(bmp)
        Next
        ' Graph 0 always uses a vertical range of 0.1 to 100. The combos are still empty here, so
        ' Get_Cmb_Hni returns its defaults of 0.1 Hz and 10 Hz.
        DGf(0).Draw_Moshiki_GF(Pic_Gfg(0), Get_Cmb_Hni(0, Cmb_Rng(0, 0)), Get_Cmb_Hni(1, Cmb_Rng(0, 1)), 0.1, 100.0)
        ' With empty combos Get_Cmb_Vhn returns 0.1 and 10 here; once Cmb_VRg is filled and index
        ' 0 selected, the change handler redraws the frame with an upper limit of 100.
        DGf(1).Draw_Moshiki_GF(Pic_Gfg(1), Get_Cmb_Hni(0, Cmb_Rng(1, 0)), Get_Cmb_Hni(1, Cmb_Rng(1, 1)), Get_Cmb_Vhn(0, Cmb_VRg(0)), Get_Cmb_Vhn(1, Cmb_VRg(1)))
        DJS = New Draw_Js()
        Dim jbmp As New Bitmap(Pic_JSg.Width, Pic_JSg.Height)
        Pic_JSg.Image = jbmp
        Pic_JSb = Graphics.FromImage(jbmp)

        '-->ドロップ先（波形：グラフ2、サイト増幅特性：グラフ0の左右半分）
        Pic_gm02.AllowDrop = True
        ' Only graph 0 gets the drop panels; the waveform graph takes drops directly because
        ' AllowDrop is set on Pic_gm02.
        Call Set_Pic_to_Pnl(0)

        '-->範囲の選択肢（選択で枠が描き直される）
        For Lp = 0 To Cmb_Rng.GetLength(0) - 1
            For Jp = 0 To 1
                Call Set_Cmb_Hni(Jp, Cmb_Rng(Lp, Jp))
            Next
        Next
        For Jp = 0 To 1
            Call Set_Cmb_Vhn(Jp, Cmb_VRg(Jp))
        Next
    End Sub

    ''' <summary>
    ''' Splits the given graph into two equal drop panels and makes them children of the picture
    ''' box, so their positions are relative to it.
    ''' </summary>
    Private Sub Set_Pic_to_Pnl(ByVal Index As Integer)
        Dim Lp As Integer

        For Lp = 0 To 1
            ' Width / 2 is a Double here, and with Option Strict Off it is rounded to even on
            ' assignment. For example, width 601 gives 300.5, which becomes 300, so the right
            ' panel starts at 300.
            Pnl_GPl(Lp).Width = Pic_Gfg(Index).Width / 2
            Pnl_GPl(Lp).Height = Pic_Gfg(Index).Height
            Pic_Gfg(Index).Controls.Add(Pnl_GPl(Lp))
            Pnl_GPl(Lp).Parent = Pic_Gfg(Index)
            Pnl_GPl(Lp).BackColor = Color.Transparent
            Pnl_GPl(Lp).AllowDrop = True
        Next
        ' The right panel starts where the left one ends, so the two halves meet without a gap or
        ' overlap.
        Pnl_GPl(0).Left = 0
        Pnl_GPl(0).Top = 0
        Pnl_GPl(1).Left = Pnl_GPl(0).Left + Pnl_GPl(0).Width
        Pnl_GPl(1).Top = 0

    End Sub

    ''' <summary>
    ''' Fills a vertical range combo: sw 0 gives the lower-limit choices and any other value the
    ''' upper-limit choices. Index 0 is selected, which raises the change event.
    ''' </summary>
    Private Sub Set_Cmb_Vhn(ByVal sw As Integer, ByRef Cmb As ComboBox)
        Cmb.Items.Clear()
        If sw = 0 Then
            Cmb.Items.Add("0.100")
            Cmb.Items.Add("0.010")
            Cmb.Items.Add("0.001")
        Else
            Cmb.Items.Add("100.0")
            Cmb.Items.Add("10.0")
            Cmb.Items.Add("1.0")
        End If
        Cmb.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Maps the selected index to the value in the combo's text. An empty combo gives 0.1 for the
    ''' lower limit or 10 for the upper; an index outside 0..2, such as -1, leaves the function at
    ''' 0.
    ''' </summary>
    Private Function Get_Cmb_Vhn(ByVal sw As Integer, ByVal Cmb As ComboBox) As Double
        If sw = 0 Then
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0
                        Get_Cmb_Vhn = 0.1
                    Case 1
                        Get_Cmb_Vhn = 0.01
                    Case 2
                        Get_Cmb_Vhn = 0.001
                End Select
            Else
                Get_Cmb_Vhn = 0.1
            End If
        Else
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0
                        Get_Cmb_Vhn = 100.0#
                    Case 1
                        Get_Cmb_Vhn = 10.0#
                    Case 2
                        Get_Cmb_Vhn = 1.0#
                End Select
            Else
                Get_Cmb_Vhn = 10.0#
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills a frequency range combo with the lower-limit choices for sw 0, otherwise the
    ''' upper-limit choices, and selects the first entry.
    ''' </summary>
    Private Sub Set_Cmb_Hni(ByVal sw As Integer, ByRef Cmb As ComboBox)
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
    ''' Same mapping as Get_Cmb_Vhn but for frequency. Index 1 in an upper combo gives 20 Hz, an
    ''' empty combo gives 0.1 or 10, and an unselected combo gives 0.
    ''' </summary>
    Private Function Get_Cmb_Hni(ByVal sw As Integer, ByVal Cmb As ComboBox) As Double
        If sw = 0 Then
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0
                        Get_Cmb_Hni = 0.1
                    Case 1
                        Get_Cmb_Hni = 0.05
                    Case 2
                        Get_Cmb_Hni = 0.01
                End Select
            Else
                Get_Cmb_Hni = 0.1
            End If
        Else
            If Cmb.Items.Count > 0 Then
                Select Case Cmb.SelectedIndex
                    Case 0
                        Get_Cmb_Hni = 10.0#
                    Case 1
                        Get_Cmb_Hni = 20.0#
                    Case 2
                        Get_Cmb_Hni = 50.0#
                End Select
            Else
                Get_Cmb_Hni = 10.0#
            End If
        End If
    End Function

    ''' <summary>
    ''' The computed spectra are cleared before copying, so the spectrum graph stays empty unless
    ''' SetTabData recomputes them from a stored wave.
    ''' </summary>
    Private Sub SetData()
        JWGfs.Init(0)
        JWGft.Init(0)

        m_EWv.Copy(EQW.EWv)
        MWvEx.Copy(EQW.EWx)
        MWv.Copy(EQW.JWL)

    End Sub

    ''' <summary>
    ''' Loads the tab: ng0..ng5 enable the curve source options one by one (nonzero means
    ''' available), and sw must be 0 for Opt_gm000 to be enabled at all.
    ''' </summary>
    Public Sub SetTabData(ByVal sw As Integer, _
                          ByVal ng0 As Integer, ByVal ng1 As Integer, ByVal ng2 As Integer, ByVal ng3 As Integer, _
                          ByVal ng4 As Integer, ByVal ng5 As Integer)

        Dim Lp As Integer
        ' The local copies must be refreshed first, because every later step reads MWv, m_EWv and
        ' MWvEx.
        SetData()

        Lbl_gm00.Visible = False
        Lbl_gm01.Visible = False

        ' All three graphs are cleared to white first, so a graph that the guarded paint routines
        ' skip does not keep old drawings.
        For Lp = 0 To Pic_Gfb.Length - 1
            DrawTool.Draw_BackColor(Pic_Gfb(Lp), Pic_Gfg(Lp), Color.White)
        Next
        DrawTool.Draw_BackColor(Pic_JSb, Pic_JSg, Color.White)

        ' Options are enabled before the saved switches are applied, so a saved switch can check a
        ' disabled option; Btn_gm011 rejects that state.
        Opt_gm000.Enabled = (sw = 0) And (ng0 <> 0)

        Opt_gm001.Enabled = ng1 <> 0

        Opt_gm010.Enabled = ng2 <> 0

        Opt_gm011.Enabled = ng3 <> 0

        Opt_gm012.Enabled = ng4 <> 0
        Opt_gm013.Enabled = ng5 <> 0

        ' Checking an option raises its CheckedChanged handler, but no event fires if it was
        ' already checked, so Set_Gf_Data is called directly after each group as well.
        Select Case m_EWv.sw_Gfs
            Case 0
                Opt_gm000.Checked = True
            Case 1
                Opt_gm001.Checked = True
            Case Else
                Opt_gm002.Checked = True
        End Select
        Set_Gf_Data(0)

        Select Case m_EWv.sw_Gft
            Case 0
                Opt_gm010.Checked = True
            Case 1
                Opt_gm011.Checked = True
            Case 2
                Opt_gm012.Checked = True
            Case 3
                Opt_gm013.Checked = True
            Case Else
                Opt_gm014.Checked = True
        End Select
        Set_Gf_Data(1)

        ' Spectra are computed only for waves flagged present in the saved flags; otherwise
        ' JWGfs/JWGft stay empty from SetData.
        If MWvEx.Ex_Wvs <> 0 Then
            'サイト増幅特性（地震基盤〜工学的基盤）
            Call Set_Cal_Spc(JWGfs, MWv.Jws)
        End If

        If MWvEx.Ex_Wvt <> 0 Then
            '応答のフーリエスペクトル配列
            Call Set_Cal_Spc(JWGft, MWv.Jwt)
        End If

        For Lp = 0 To 1
            Pic_gm_Paint_Gf(Lp)
            Pic_Gfg(Lp).Refresh()
        Next
        Pic_gm_Paint_Js()
        Pic_gm02.Refresh()

        If Start_init_d = 0 Then
            Opt_gm0100.Checked = True
            Start_init_d = 1
        End If
        ' The legend is switched on each time the tab is loaded; if it was already on, no event
        ' fires and the corner options keep their enabled state.
        Chk_GCD(0).Checked = True
    End Sub

    ''' <summary>
    ''' Writes the working copies back to the shared data in the same three pairs SetData reads.
    ''' </summary>
    Private Sub GetData()
        EQW.EWv.Copy(m_EWv)
        EQW.EWx.Copy(MWvEx)
        EQW.JWL.Copy(MWv)
    End Sub

    ''' <summary>
    ''' Turns the checked options back into the switch values SetTabData reads: the last option of
    ''' each group, the file choice, maps to 2 or 4.
    ''' </summary>
    Public Sub GetTabData()

        If Opt_gm000.Checked Then
            m_EWv.sw_Gfs = 0
        ElseIf Opt_gm001.Checked Then
            m_EWv.sw_Gfs = 1
        Else
            m_EWv.sw_Gfs = 2
        End If

        If Opt_gm010.Checked Then
            m_EWv.sw_Gft = 0
        ElseIf Opt_gm011.Checked Then
            m_EWv.sw_Gft = 1
        ElseIf Opt_gm012.Checked Then
            m_EWv.sw_Gft = 2
        ElseIf Opt_gm013.Checked Then
            m_EWv.sw_Gft = 3
        Else
            m_EWv.sw_Gft = 4
        End If

        ' Each existence flag follows the current data count, so a curve or wave loaded on this
        ' tab is flagged even if it came from a file or drop.
        If MWv.Gfs.ng > 0 Then
            MWvEx.Ex_Gfs = 1
        Else
            MWvEx.Ex_Gfs = 0
        End If

        If MWv.Gft.ng > 0 Then
            MWvEx.Ex_Gft = 1
        Else
            MWvEx.Ex_Gft = 0
        End If

        If MWv.Jws.ng > 0 Then
            MWvEx.Ex_Wvs = 1
        Else
            MWvEx.Ex_Wvs = 0
        End If

        If MWv.Jwt.ng > 0 Then
            MWvEx.Ex_Wvt = 1
        Else
            MWvEx.Ex_Wvt = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns the sum of the two data checks of the working copies against the shared data.
    ''' GetData then writes the copies back whatever that sum is.
    ''' </summary>
    Public Function ChkTabData() As Integer
        ChkTabData = EQW.JWL.Data_Chk(MWv) + EQW.EWv.Data_Chk(m_EWv)

        GetData()
    End Function

    Private Sub FrmM_EQWDat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Any change among the reference source options reloads the reference curve and redraws graph
    ''' 0.
    ''' </summary>
    Private Sub Opt_gm000_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opt_gm000.CheckedChanged, _
        Opt_gm001.CheckedChanged, Opt_gm002.CheckedChanged
        Set_Gf_Data(0)
        Pic_gm_Paint_Gf(0)
        Pic_Gfg(0).Refresh()
    End Sub

    ''' <summary>
    ''' Target source changes reload the target curve; graph 0 is the one repainted because it shows
    ''' both site curves.
    ''' </summary>
    Private Sub Opt_gm010_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
         Opt_gm010.CheckedChanged, Opt_gm011.CheckedChanged, Opt_gm012.CheckedChanged, Opt_gm013.CheckedChanged, Opt_gm014.CheckedChanged
        Set_Gf_Data(1)
        Pic_gm_Paint_Gf(0)
        Pic_Gfg(0).Refresh()
    End Sub

    ''' <summary>
    ''' Index 0 fills the reference curve MWv.Gfs, and any other index fills the target curve
    ''' MWv.Gft, from the shared curve lists.
    ''' </summary>
    Public Sub Set_Gf_Data(ByVal Index As Integer)
        Select Case Index
            Case 0
                'サイト増幅特性（地震基盤〜工学的基盤）
                If Opt_gm000.Checked Then
                    ' When the file option is checked, no copy is made: the curve keeps whatever
                    ' was last loaded from a file or drop, and only the open button is enabled.
                    MWv.Gfs.Copy(EQW.GFL.Gfi)
                ElseIf Opt_gm001.Checked Then
                    MWv.Gfs.Copy(EQW.GFL.Gfs(0))
                End If
                ' The open button is usable only while the file option is checked, matching the
                ' drop rule held in Opt_Gsl.
                Btn_gm000.Enabled = Opt_gm002.Checked

            Case Else
                '応答のフーリエスペクトル配列
                If Opt_gm010.Checked Then
                    MWv.Gft.Copy(EQW.GFL.Gf1(1))
                ElseIf Opt_gm011.Checked Then
                    MWv.Gft.Copy(EQW.GFL.Gf3(1))
                ElseIf Opt_gm012.Checked Then
                    MWv.Gft.Copy(EQW.GFL.Gf1(0))
                ElseIf Opt_gm013.Checked Then
                    MWv.Gft.Copy(EQW.GFL.Gf3(0))
                End If

                Btn_gm001.Enabled = Opt_gm014.Checked
        End Select
    End Sub

    ''' <summary>
    ''' Opens the reference curve file into MWv.Gfs and remembers its path in slot 0; a nonzero
    ''' return leaves both the path and the graph unchanged.
    ''' </summary>
    Private Sub Btn_gm000_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles Btn_gm000.Click
        Dim StrFile As String = ""

        If File_Open_Gf(0, 0, MWv.Gfs, "", StrFile) <> 0 Then Exit Sub

        m_EWv.I_Data_File_Path(0) = StrFile

        Pic_gm_Paint_Gf(0)
        Pic_Gfg(0).Refresh()
    End Sub

    ''' <summary>
    ''' Same as Btn_gm000 but for the target curve MWv.Gft and path slot 1; graph 0 is repainted
    ''' since it shows both curves.
    ''' </summary>
    Private Sub Btn_gm001_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles Btn_gm001.Click
        Dim StrFile As String = ""

        If File_Open_Gf(0, 0, MWv.Gft, "", StrFile) <> 0 Then Exit Sub

        m_EWv.I_Data_File_Path(1) = StrFile

        Pic_gm_Paint_Gf(0)
        Pic_Gfg(0).Refresh()
    End Sub

    ''' <summary>
    ''' Opens the reference waveform into MWv.Jws, stores the path in slot 2, and redraws the
    ''' waveform graph.
    ''' </summary>
    Private Sub Btn_gm010_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Btn_gm010.Click
        Dim StrFile As String = ""

        If File_Open_Js(0, 0, MWv.Jws, "", StrFile) <> 0 Then Exit Sub

        m_EWv.I_Data_File_Path(2) = StrFile

        Pic_gm_Paint_Js()
        Pic_JSg.Refresh()
    End Sub

    ''' <summary>
    ''' Corrects the wave only when both curves and the reference wave have data, and when no
    ''' checked source option is disabled. Otherwise a message is shown and nothing changes.
    ''' </summary>
    Private Sub Btn_gm011_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles Btn_gm011.Click
        Dim Lp As Integer
        Dim psw As Integer

        If MWv.Gfs.ng = 0 Then
            AS_MSG_BOX.AS_MSG("サイト増幅特性が設定されていないため、L1地震動の補正処理ができません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        If MWv.Gft.ng = 0 Then
            AS_MSG_BOX.AS_MSG("サイト増幅特性が設定されていないため、L1地震動の補正処理ができません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        If MWv.Jws.ng = 0 Then
            AS_MSG_BOX.AS_MSG("L1地震動が設定されていないため、L1地震動の補正処理ができません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        ' psw becomes 1 if the checked reference option is disabled, which can happen when
        ' SetTabData applies a saved switch whose source is unavailable.
        psw = 0
        For Lp = 0 To Opt_Gfs.Length - 1
            If Opt_Gfs(Lp).Checked Then
                If Not (Opt_Gfs(Lp).Enabled) Then psw = 1
            End If
        Next
        If psw <> 0 Then
            AS_MSG_BOX.AS_MSG("サイト増幅特性－参照地点が適切に選択されていません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        psw = 0
        For Lp = 0 To Opt_Gft.Length - 1
            If Opt_Gft(Lp).Checked Then
                If Not (Opt_Gft(Lp).Enabled) Then psw = 1
            End If
        Next
        If psw <> 0 Then
            AS_MSG_BOX.AS_MSG("サイト増幅特性－対象地点が適切に選択されていません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        ' After Set_Cal_JWT has run on MWv, spectra of both the reference wave Jws and the wave
        ' Jwt are computed for graph 1, and the waveform graph is then redrawn with both waves.
        Call Set_Cal_JWT(MWv)

        '応答のフーリエスペクトル配列
        Call Set_Cal_Spc(JWGfs, MWv.Jws)

        '応答のフーリエスペクトル配列
        Call Set_Cal_Spc(JWGft, MWv.Jwt)

        Pic_gm_Paint_Js()
        Pic_JSg.Refresh()

        Pic_gm_Paint_Gf(1)
        Pic_Gfg(1).Refresh()
    End Sub

    ''' <summary>
    ''' Redraws one curve graph in full: background, frequency frame from the range combos, curves,
    ''' and for graph 0 a two-entry legend.
    ''' </summary>
    Private Sub Pic_gm_Paint_Gf(ByVal Index As Integer)
        ' Nothing is drawn until MWv.Init_Prcs is 1, so the frame redraws raised while Set_Control
        ' fills the combos do not paint curves.
        If MWv.Init_Prcs <> 1 Then Exit Sub

        DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)

        DGf(Index).Mk_GKS_Frm_GF(Pic_Gfb(Index), Get_Cmb_Hni(0, Cmb_Rng(Index, 0)), Get_Cmb_Hni(1, Cmb_Rng(Index, 1)))

        Select Case Index
            Case 0
                Dim Lp As Integer
                Dim ltx As Integer
                ' Legend entry 0 is the reference curve and entry 1 the target curve; each gets
                ' the value returned by its curve draw, along with its colour.
                DGf(Index).GLst.Init(2)

                'サイト増幅特性（地震基盤〜工学的基盤）
                ltx = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S, 255, 1, MWv.Gfs.ng, MWv.Gfs.fx, MWv.Gfs.Gf)
                Lp = 0
                DGf(Index).GLst.Set_Data(Lp, "サイト増幅特性（参照地点）", ltx, Color_Gf_S)

                '応答のフーリエスペクトル配列
                ltx = DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_T, 255, 1, MWv.Gft.ng, MWv.Gft.fx, MWv.Gft.Gf)
                Lp = 1
                DGf(Index).GLst.Set_Data(Lp, "サイト増幅特性（対象地点）", ltx, Color_Gf_T)

                ' The legend is drawn only when the check box is on; its corner comes from
                ' GLst.psw, set by the corner option handler.
                If Chk_gm100.Checked Then
                    DGf(Index).MK_GKS_DSP_Drct(Pic_Gfb(Index))
                End If
            ' Graph 1 has no legend: orange is the reference spectrum JWGfs and magenta the JWGft
            ' spectrum.
            Case 1
                'サイト増幅特性（地震基盤〜工学的基盤）
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color.Orange, 255, 1, JWGfs.ng, JWGfs.fx, JWGfs.Gf)

                '応答のフーリエスペクトル配列
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color.Magenta, 255, 1, JWGft.ng, JWGft.fx, JWGft.Gf)
        End Select
    End Sub

    ''' <summary>
    ''' Variant used for the drag preview: it redraws only the background and the curves at alpha
    ''' Tpt (32 from the panel DragEnter), without the frame or legend, so the dragged curve stands
    ''' out.
    ''' </summary>
    Private Sub Pic_gm_Paint_Gf(ByVal Index As Integer, ByVal Tpt As Integer)
        If MWv.Init_Prcs <> 1 Then Exit Sub
        DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)

        Select Case Index
            Case 0
                'サイト増幅特性（地震基盤〜工学的基盤）
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_S, Tpt, 1, MWv.Gfs.ng, MWv.Gfs.fx, MWv.Gfs.Gf)

                '応答のフーリエスペクトル配列
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color_Gf_T, Tpt, 1, MWv.Gft.ng, MWv.Gft.fx, MWv.Gft.Gf)
            Case 1
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color.Orange, Tpt, 1, JWGfs.ng, JWGfs.fx, JWGfs.Gf)
                DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), Color.Magenta, Tpt, 1, JWGft.ng, JWGft.fx, JWGft.Gf)
        End Select
    End Sub

    ''' <summary>
    ''' Overlays a dragged curve: when sw is nonzero it tints the drop half (psw 0 reference, 1
    ''' target, any other value both) and labels it, then draws the curve at alpha 192 with the file
    ''' name.
    ''' </summary>
    Private Sub Pic_gm_Paint_Gf_AREA(ByVal Index As Integer, ByRef MGf As GF_Data, ByVal MColor As System.Drawing.Color, ByVal StrFileName As String, ByVal sw As Integer, ByVal psw As Integer)
        Dim StrPath As String = ""
        Dim StrFName As String = ""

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
        ' Only the file name part from GetFilePath is drawn; StrPath is not used.
        GetFilePath(StrFileName, StrPath, StrFName)
        If MGf.ng <> 0 Then
            DGf(Index).Mk_GKS_DSP_GF(Pic_Gfb(Index), MColor, 192, 2, MGf.ng, MGf.fx, MGf.Gf)
            DGf(Index).MK_GKS_DSP_DList(Pic_Gfb(Index), Color.Black, StrFName, MGf.SW)
        End If
    End Sub

    ''' <summary>
    ''' Clears the graph and writes the message in red at 10,10, hiding the curves until the next
    ''' full repaint.
    ''' </summary>
    Private Sub Pic_gm_Paint_Gf_EMsg(ByVal Index As Integer, ByVal Moji As String)
        DGf(Index).Mk_GKS_Frm_BackColor(Pic_Gfb(Index), Color.White)

        DGf(Index).MK_GKS_DSP_Mj(Pic_Gfb(Index), Color.Red, Moji, 10.0F, 10.0F)
    End Sub

    ''' <summary>
    ''' Redraws the waveform graph. With both waves empty it stays blank, and the maximum labels
    ''' keep their earlier state.
    ''' </summary>
    Private Sub Pic_gm_Paint_Js()
        DJS.Mk_GKS_Frm_BackColor(Pic_JSb, Color.White)

        If MWv.Jws.ng = 0 And MWv.Jwt.ng = 0 Then Exit Sub

        ' The maxima must be computed before the frame, since they set the axis limits for both
        ' waves.
        MWv.Cal_Max_JW()

        DJS.Draw_Moshiki_JS(Pic_JSg, MWv.xmax, MWv.ymax)

        DJS.Mk_GKS_Frm_JS(Pic_JSb, 255)

        DJS.Mk_GKS_DSP_JS(Pic_JSb, Color.Blue, 255, MWv.Jws.ng, MWv.Jws.tx, MWv.Jws.Ac)
        ' The corrected wave's alpha falls as the scroll bar rises; for example, a value of 100
        ' draws it at 155 so the reference wave shows through.
        DJS.Mk_GKS_DSP_JS(Pic_JSb, Color.Red, 255 - HScrollBar1.Value, MWv.Jwt.ng, MWv.Jwt.tx, MWv.Jwt.Ac)

        ' Both labels are refreshed after drawing; a wave with no data hides its label.
        Call Set_Lbl_Jw_A_max(Lbl_gm00, MWv.Jws, 0)

        Call Set_Lbl_Jw_A_max(Lbl_gm01, MWv.Jwt, 1)

    End Sub

    ''' <summary>
    ''' Preview of a dragged waveform: axes fitted to that wave alone, drawn at alpha 128 with its
    ''' file name and count.
    ''' </summary>
    Private Sub Pic_gm_Paint_Jc(ByRef MJw As JW_Data, ByVal StrFileName As String)
        Dim StrPath As String = ""
        Dim StrFName As String = ""
        DJS.Mk_GKS_Frm_BackColor(Pic_JSb, Color.White)
        If MJw.ng = 0 Then Exit Sub

        MJw.Cal_Max()

        GetFilePath(StrFileName, StrPath, StrFName)
        DJS.Draw_Moshiki_JS(Pic_JSg, MJw.xmax, MJw.ymax)
        DJS.Mk_GKS_DSP_JS(Pic_JSb, Color.Blue, 128, MJw.ng, MJw.tx, MJw.Ac)
        DJS.MK_GKS_DSP_DList(Pic_JSb, Color.Black, StrFName, MJw.ng, MJw.ymax)

        ' The maximum labels refer to the stored waves, not the preview, so they are hidden until
        ' Pic_gm_Paint_Js redraws them.
        Lbl_gm00.Visible = False
        Lbl_gm01.Visible = False

    End Sub

    Private Sub Pic_gm_Paint_Js_EMsg(ByVal Moji As String)
        DJS.Mk_GKS_Frm_BackColor(Pic_JSb, Color.White)

        DJS.MK_GKS_DSP_Mj(Pic_JSb, Color.Red, Moji)
    End Sub

    ''' <summary>
    ''' Shows the peak acceleration ymax of a wave (sw 0 reference, otherwise target), or hides the
    ''' label when the wave is empty.
    ''' </summary>
    Private Sub Set_Lbl_Jw_A_max(ByVal Lbl As Label, ByVal Jw As JW_Data, ByVal sw As Integer)
        If Jw.ng = 0 Then
            Lbl.Visible = False
            Exit Sub
        End If

        If sw = 0 Then
            Lbl.Text = "加速度最大値(参照地点) : " & ValToStr(Jw.ymax, "#0.000", 8) & "(gal)"
        Else
            Lbl.Text = "加速度最大値(対象地点) : " & ValToStr(Jw.ymax, "#0.000", 8) & "(gal)"
        End If

        ' Keeps the label's right edge at x = 924: a width of 300 puts its left edge at 624.
        Lbl.Left = 924 - Lbl.Width
        Lbl.Visible = True
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        ' The guard is Init_Prcs = 0 here rather than <> 1, unlike the curve paint routines.
        If MWv.Init_Prcs = 0 Then Exit Sub

        Pic_gm_Paint_Js()
        Pic_JSg.Refresh()
    End Sub

    ''' <summary>
    ''' Graph 0 frequency range changed: the frame is redrawn with the fixed 0.1 to 100 vertical
    ''' range, then the curves are drawn over it.
    ''' </summary>
    Private Sub Cmb_gm010_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm010.SelectedIndexChanged, Cmb_gm011.SelectedIndexChanged
        Dim Index As Integer = 0
        DGf(Index).Draw_Moshiki_GF(Pic_Gfg(Index), Get_Cmb_Hni(0, Cmb_Rng(Index, 0)), Get_Cmb_Hni(1, Cmb_Rng(Index, 1)), 0.1, 100.0)
        Pic_gm_Paint_Gf(Index)
        Pic_Gfg(Index).Refresh()
    End Sub

    ''' <summary>
    ''' Graph 1 frequency range changed: the frame is redrawn using both vertical combos as well.
    ''' </summary>
    Private Sub Cmb_gm020_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm020.SelectedIndexChanged, Cmb_gm021.SelectedIndexChanged
        Dim Index As Integer = 1
        DGf(Index).Draw_Moshiki_GF(Pic_Gfg(Index), Get_Cmb_Hni(0, Cmb_Rng(Index, 0)), Get_Cmb_Hni(1, Cmb_Rng(Index, 1)), Get_Cmb_Vhn(0, Cmb_VRg(0)), Get_Cmb_Vhn(1, Cmb_VRg(1)))
        Pic_gm_Paint_Gf(Index)
        Pic_Gfg(Index).Refresh()
    End Sub

    ''' <summary>
    ''' Graph 1 vertical range changed: same redraw as for its frequency combos.
    ''' </summary>
    Private Sub Cmb_gm030_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_gm030.SelectedIndexChanged, Cmb_gm031.SelectedIndexChanged
        Dim Index As Integer = 1
        DGf(Index).Draw_Moshiki_GF(Pic_Gfg(Index), Get_Cmb_Hni(0, Cmb_Rng(Index, 0)), Get_Cmb_Hni(1, Cmb_Rng(Index, 1)), Get_Cmb_Vhn(0, Cmb_VRg(0)), Get_Cmb_Vhn(1, Cmb_VRg(1)))
        Pic_gm_Paint_Gf(Index)
        Pic_Gfg(Index).Refresh()
    End Sub

    ''' <summary>
    ''' Stores a single dropped waveform file in MWv.Jws and path slot 2 when it opens with code 0.
    ''' The graph is always repainted, which replaces the DragEnter preview.
    ''' </summary>
    Private Sub Pic_gm02_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pic_gm02.DragDrop
        Dim files() As String
        Dim StrFile As String = ""
        files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

        If files.Length = 1 Then
            If File_Open_Js(1, 1, MWv.Jws, files(0), StrFile) = 0 Then
                m_EWv.I_Data_File_Path(2) = files(0)
            End If
        End If
        Pic_gm_Paint_Js()
        Pic_JSg.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the dragged file into the scratch DJWd to preview it or explain why it cannot be used;
    ''' the stored wave is untouched. Codes: 0 valid, 1 non-numeric text, others bad count.
    ''' </summary>
    Private Sub Pic_gm02_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pic_gm02.DragEnter
        Dim files() As String
        Dim StrFile As String = ""
        Dim ikey As Integer
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            'ファイルがドラッグされている場合、カーソルをコピーにする
            e.Effect = DragDropEffects.Copy

            files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

            If files.Length = 1 Then
                ikey = File_Open_Js(1, 1, DJWd, files(0), StrFile)
                If ikey = 0 Then
                    ' データが適正な時

                    Pic_gm_Paint_Jc(DJWd, files(0))
                    Pic_JSg.Refresh()
                Else
                    If ikey = 1 Then
                        ' データが適正ではないとき
                        Call DJWd.Init(0)

                        Pic_gm_Paint_Js_EMsg("データが適切ではありません" + vbCr + "データ内に数字以外の文字列が設定されています")
                    Else
                        ' データ数が不正であるとき
                        Call DJWd.Init(0)
                        Pic_gm_Paint_Js_EMsg("データ数が正しくありません" + vbCr + "適切なデータ数は16384個以下です")
                    End If
                    Pic_JSg.Refresh()
                End If
            Else
                ' Several files at once are refused; the Copy effect stays set, and the drop
                ' handler ignores anything but a single file.
                Pic_gm_Paint_Js_EMsg("ドラッグしているファイルが複数選択されています")
                Pic_JSg.Refresh()
            End If
        Else
            'ファイル以外の時は何もしない
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Restores the stored waves once the drag leaves, removing any preview or error message.
    ''' </summary>
    Private Sub Pic_gm02_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic_gm02.DragLeave
        Pic_gm_Paint_Js()
        Pic_JSg.Refresh()
    End Sub

    ''' <summary>
    ''' Maxima are refreshed before the Excel export so the exported values match the current waves.
    ''' </summary>
    Private Sub Btn_gm100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm100.Click
        MWv.Cal_Max_JW()
        Call Set_JWL_To_Excel(MWv)
    End Sub

    ''' <summary>
    ''' Text export needs a corrected wave; an empty Jwt shows an error instead.
    ''' </summary>
    Private Sub Btn_gm101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm101.Click

        If MWv.Jwt.ng = 0 Then
            AS_MSG_BOX.AS_MSG("L1地震動の補正処理が行われておりません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If

        Call File_SaveAs_Js(MWv.Jwt)
    End Sub

    Private Sub Btn_gm102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_gm102.Click
        ' The upper vertical limit is passed before the lower one, the reverse of the frame draw
        ' calls.
        Call Set_FSP_To_Excel(JWGfs, JWGft, Get_Cmb_Vhn(1, Cmb_VRg(1)), Get_Cmb_Vhn(0, Cmb_VRg(0)))
    End Sub

    Private Sub Pic_gm02_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pic_gm02.Click

    End Sub

    Private Sub Pnl_gm010_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Pnl_gm010.Paint
    End Sub

    ''' <summary>
    ''' Handles a drop on either half of graph 0. The panel index is the 9th character of its name:
    ''' Pnl_gm010 gives 0 and Pnl_gm011 gives 1. The file is read again into DGfd and copied into
    ''' Gfs or Gft only when it loads with code 0 while that site's file option is checked.
    ''' </summary>
    Private Sub Pnl_gm010_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pnl_gm010.DragDrop, Pnl_gm011.DragDrop
        Dim ipanel As Integer     'パネルのインデックス
        Dim ipict As Integer 'ピクチャーボックスのインデックス
        Dim files() As String
        Dim StrFile As String = ""
        '--> ファイルを開く

        ipanel = Val(Mid(CType(sender, Panel).Name, 9, 1))

        ipict = 0 '対象とするピクチャーボックスのインデックス指定

        files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

        If files.Length = 1 Then
            If Opt_Gsl(ipanel).Checked Then
                If File_Open_Gf(1, 1, DGfd, files(0), StrFile) = 0 Then

                    If ipanel = 0 Then

                        m_EWv.I_Data_File_Path(0) = files(0)
                        MWv.Gfs.Copy(DGfd)
                    Else
                        m_EWv.I_Data_File_Path(1) = files(0)
                        MWv.Gft.Copy(DGfd)
                    End If

                End If
            End If
        End If

        ' Repaints graph 0 in every case, so a refused drop also clears the preview drawn by
        ' DragEnter.
        Pic_gm_Paint_Gf(ipict)
        Pic_Gfg(ipict).Refresh()

    End Sub

    ''' <summary>
    ''' Previews a curve file dragged over a panel half: refused if that site's file option is not
    ''' checked, else read into DGfd and drawn over faded current curves, or replaced by an error
    ''' message.
    ''' </summary>
    Private Sub Pnl_gm010_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Pnl_gm010.DragEnter, Pnl_gm011.DragEnter
        Dim ipanel As Integer     'パネルのインデックス
        Dim ipict As Integer 'ピクチャーボックスのインデックス
        Dim StrMSG As String

        Dim StrFile As String = ""
        Dim ikey As Integer

        Dim files() As String

        ipanel = Val(Mid(CType(sender, Panel).Name, 9, 1))

        ipict = 0 '対象とするピクチャーボックスのインデックス指定

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            'ファイルがドラッグされている場合、カーソルをコピーにする
            e.Effect = DragDropEffects.Copy

            files = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

            If files.Length = 1 Then
                If Not (Opt_Gsl(ipanel).Checked) Then
                    If (ipanel = 0) Then
                        StrMSG = "「参照地点」のサイト増幅特性はファイルを開く対象ではありません"
                    Else
                        StrMSG = "「対象地点」のサイト増幅特性はファイルを開く対象ではありません"
                    End If

                    Pic_gm_Paint_Gf_EMsg(ipict, StrMSG)
                Else
                    ikey = File_Open_Gf(1, 1, DGfd, files(0), StrFile)
                    If ikey = 0 Then
                        ' データが適正な時
                        Pic_gm_Paint_Gf(ipict, 32)

                        ' The preview uses the site's own colour and tints only the half under the
                        ' cursor.
                        If ipanel = 0 Then
                            Pic_gm_Paint_Gf_AREA(ipict, DGfd, Color_Gf_S, files(0), 1, ipanel)
                        Else
                            Pic_gm_Paint_Gf_AREA(ipict, DGfd, Color_Gf_T, files(0), 1, ipanel)
                        End If
                    Else
                        If ikey = 1 Then
                            ' データが適正ではないとき
                            DGfd.Init(0)
                            Pic_gm_Paint_Gf_EMsg(ipict, "データが適切ではありません" + vbCr + "データ内に数字以外の文字列が設定されています")
                        Else
                            ' データ数が不正であるとき
                            DGfd.Init(0)
                            ' Count errors here state 8192 values, unlike the 16384 limit stated
                            ' for waveforms.
                            Pic_gm_Paint_Gf_EMsg(ipict, "データ数が正しくありません" + vbCr + "適切なデータ数は8192個です")
                        End If
                    End If
                End If
            Else
                Pic_gm_Paint_Gf_EMsg(ipict, "ドラッグしているファイルが複数選択されています")
            End If

            Pic_Gfg(ipict).Refresh()
        Else
            'ファイル以外の時は何もしない
            e.Effect = DragDropEffects.None
        End If


    End Sub

    ''' <summary>
    ''' Moving from one panel half to the other raises DragLeave while the cursor is still over
    ''' graph 0, so the graph is repainted only when the pointer is outside it. A point exactly on
    ''' the edge, such as X = 0, counts as outside.
    ''' </summary>
    Private Sub Pnl_gm010_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pnl_gm010.DragLeave, Pnl_gm011.DragLeave
        Dim pos As System.Drawing.Point = Windows.Forms.Control.MousePosition '画面上でのマウスの現在位置
        Dim posC As System.Drawing.Point = Pic_Gfg(0).PointToClient(pos) 'クライアント座標でのマウスの現在位置

        If (0 < posC.X And posC.X < Pic_Gfg(0).Width) And _
            (0 < posC.Y And posC.Y < Pic_Gfg(0).Height) Then
            Exit Sub
        End If

        Pic_gm_Paint_Gf(0)
        Pic_Gfg(0).Refresh()
    End Sub

    ''' <summary>
    ''' Opens help with HlpEXE. The topic index is the 9th character of the button name: Bt_Help02
    ''' gives 2, looked up with group 1.
    ''' </summary>
    Private Sub Bt_Help00_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Help00.Click, Bt_Help01.Click, Bt_Help02.Click
        Dim ihp As Integer
        Dim BtnH As Button
        Dim psw As Integer
        psw = 1
        BtnH = CType(sender, Button)

        ihp = Val(Mid(BtnH.Name, 9, 1))

        System.Diagnostics.Process.Start(HlpEXE, HlpNm(psw, ihp))
    End Sub

    ''' <summary>
    ''' The picture index comes from the 9th character of the name: Chk_gm100 gives 0. The graph is
    ''' repainted to show or hide the legend, and the corner options follow the check box.
    ''' </summary>
    Private Sub Chk_gm100_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chk_gm100.CheckedChanged
        Dim ipict As Integer
        ipict = Val(Mid(CType(sender, CheckBox).Name, 9, 1))

        Pic_gm_Paint_Gf(ipict)
        Pic_Gfg(ipict).Refresh()

        Call Set_Opt_GCD_Enabled(ipict)
    End Sub

    ''' <summary>
    ''' Enables or disables the four corner options of a graph together with its legend check box.
    ''' </summary>
    Private Sub Set_Opt_GCD_Enabled(ByVal Index As Integer)

        Dim Lp As Integer
        For Lp = 0 To 3
            Opt_GCD(Index, Lp).Enabled = Chk_GCD(Index).Checked
        Next
    End Sub

    ''' <summary>
    ''' Decodes the option name: Opt_gm0102 gives picture 1 - 1 = 0 from the 8th character and
    ''' corner 2 from the 10th.
    ''' </summary>
    Private Sub Opt_gm0100_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opt_gm0100.CheckedChanged, Opt_gm0101.CheckedChanged, Opt_gm0102.CheckedChanged, Opt_gm0103.CheckedChanged

        Dim ipict As Integer
        Dim ipsw As Integer

        Dim OptGCD As RadioButton

        OptGCD = CType(sender, RadioButton)
        ipict = Val(Mid(OptGCD.Name, 8, 1)) - 1 '対象とするピクチャーボックスのインデックス指定

        ipsw = Val(Mid(OptGCD.Name, 10, 1))

        ' Only the newly checked option acts; the option being unchecked also raises this event
        ' and is ignored, so the graph is redrawn once per change.
        If OptGCD.Checked Then
            DGf(ipict).GLst.psw = ipsw
            Pic_gm_Paint_Gf(ipict)
            Pic_Gfg(ipict).Refresh()
        End If
    End Sub

    Private Sub HScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles HScrollBar1.Scroll

    End Sub
End Class
