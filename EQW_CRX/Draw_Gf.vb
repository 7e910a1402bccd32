' Draws log-log graphs onto a Graphics surface sized from a PictureBox, with frequency-like values
' across and amplitude ratios up. Draw_Moshiki_GF must run first. It stores the pixel frame from
' the box's client rectangle, the base-10 logs of the axis limits and the pixels-per-decade
' scales, and every later drawing method maps its points with these shared fields. The other
' methods clear or tint the background, draw the decade grid, plot curves, mark chosen frequencies
' and write header and legend text. The legend reads its entries from the public GLst list.
Imports System.Math
Imports System.Windows
Imports System.Drawing


''' <summary>
''' Every method maps a log value v to pixels as x = Int((v - zhx_min) * zx_scl) + 10 and y =
''' Int((zhy_max - v) * zy_scl) + 10, so larger values sit higher and the frame starts 10 pixels in
''' from the top-left corner.
''' </summary>
Public Class Draw_Gf
    ''' <summary>
    ''' The full client width and height are set only by Draw_Moshiki_GF and are used for the
    ''' half-width fills and the fixed text positions.
    ''' </summary>
    Private zz_width As Single '// Pixture Box の width サイズ
    Private zz_hight As Single '// Pixture Box の hight サイズ
    '-------------------------------------
    Private zhx_min As Single     '// 横軸 MIN値　常用対数
    ''' <summary>
    ''' Axis limits are kept as base-10 logarithms, so an axis from 0.1 to 100 is held as -1 to 2.
    ''' </summary>
    Private zhx_max As Single     '// 横軸 MAX値　常用対数
    Private zhy_min As Single     '// 縦軸　MIN値　常用対数
    Private zhy_max As Single     '// 縦軸　MAX値　常用対数
    '====================================
    Private zzx_min As Integer      '// 横軸 MIN値
    ''' <summary>
    ''' The pixel frame's minimum is the client rectangle's left or top edge and its maximum is 50
    ''' pixels short of the width or height, which leaves a margin for the right-hand and bottom
    ''' labels.
    ''' </summary>
    Private zzx_max As Integer      '// 横軸 MAX値
    Private zzy_min As Integer      '// 縦軸 MIN値
    Private zzy_max As Integer      '// 縦軸 MAX値
    '----------------------------------------------
    Private zx_scl As Single      '// 横軸 スケーリング
    ''' <summary>
    ''' Pixels per decade on each axis, set by Mk_GKS_Scl_GF; for example a 600-pixel span over
    ''' -1..2 gives 200.
    ''' </summary>
    Private zy_scl As Single      '// 縦軸 スケーリング
    '=============================================================================
    Public GLst As Graph_Data_Exp_List
#Region "伝達関数－メインモジュール名"
    '********************************************************
    '   GKS枠設定
    '       xmin, xmax : 横軸のMIN-MAX    対数
    '       ymin, ymax : 縦軸のMIN-MAX    対数
    '********************************************************
    Public Sub Draw_Moshiki_GF(ByVal Pic_gm As PictureBox, _
                               ByVal xmin As Double, ByVal xmax As Double, _
                               ByVal ymin As Double, ByVal ymax As Double)
        '//ClientRectangleでGKS枠の描画範囲を取得します
        zzx_min = Pic_gm.ClientRectangle.Left
        ' Both frame maxima subtract a fixed 50-pixel margin, so a 650 x 450 client area gives a
        ' frame of 0..600 by 0..400.
        zzx_max = Pic_gm.ClientRectangle.Width - 50
        zzy_min = Pic_gm.ClientRectangle.Top
        zzy_max = Pic_gm.ClientRectangle.Height - 50
        zz_width = Pic_gm.ClientRectangle.Width
        zz_hight = Pic_gm.ClientRectangle.Height

        ' The limits must be stored before the scale is computed, because Mk_GKS_Scl_GF divides
        ' the pixel spans by the log ranges set here.
        MK_GKS_MIN_MAX_GF(xmin, xmax, ymin, ymax)
        '//GKSの倍率を求めます
        Mk_GKS_Scl_GF()
    End Sub
#End Region
#Region "パラメタ設定モジュール名"
    '*********************************************
    '   min-max を求めます
    '*********************************************
    Private Sub MK_GKS_MIN_MAX_GF(ByVal xmin As Double, ByVal xmax As Double, _
                                  ByVal ymin As Double, ByVal ymax As Double)
        ' All four limits must be positive, because Math.Log10 returns negative infinity for zero
        ' and NaN for a negative value, and that result would flow into the scales and every
        ' mapped coordinate.
        Dim hxmin As Single '// 横軸　最小値（対数表記）
        Dim hxmax As Single '// 横軸　最大値（対数表記）
        Dim hymin As Single
        Dim hymax As Single
        '//常用対数を求める
        hxmin = CType(Math.Log10(xmin), Single)
        hxmax = CType(Math.Log10(xmax), Single)
        hymin = CType(Math.Log10(ymin), Single)
        hymax = CType(Math.Log10(ymax), Single)

        ' The logs are narrowed to Single before being kept, so all later mapping works in single
        ' precision.
        zhx_min = hxmin
        zhy_min = hymin
        zhx_max = hxmax
        zhy_max = hymax
    End Sub
    '**************************************************************
    '  スケーリング
    '  [[物理座標]]
    '  [[論理座標]]
    '  ・横軸のスケーリングを求める(mm->論理座標)
    '  ・縦軸のスケーリングを求める(mm->論理座標)
    '  ・原点オフセットを求める
    '**************************************************************
    Private Sub Mk_GKS_Scl_GF()
        Dim ww As Integer     '//幅
        Dim hh As Integer     '//高さ
        Dim wx As Single      '//幅数直
        Dim hy As Single      '//高さ数直
        Dim zx0 As Single     '//X原点座標
        Dim zy0 As Single     '//Y原点座標

        ' Pixel spans are integers, and each log span must be non-zero because equal min and max
        ' would divide by zero; ww = 600 and wx = 3 give zx_scl = 200.
        ww = zzx_max - zzx_min
        hh = zzy_max - zzy_min
        wx = zhx_max - zhx_min
        hy = zhy_max - zhy_min
        zx_scl = ww / wx
        zy_scl = hh / hy

        zx0 = (zhx_min + zhx_max) / 2
        zy0 = (zhy_min + zhy_max) / 2
    End Sub
#End Region
#Region "グラフ表示モジュール名"
    '********************************************
    ' 枠内の背景色を描く
    '   Pic_bm : ビットマップの型変数
    '   BackColor: 背景色
    '********************************************
    Public Sub Mk_GKS_Frm_BackColor(ByVal Pic_bm As Graphics, _
                                        ByVal BackColor As Color)
        '// 背景色で全てを消す
        Pic_bm.Clear(BackColor)

    End Sub
    '********************************************
    ' 枠内の背景色を描く
    '   Pic_bm : ビットマップの型変数
    '   BackColor: 背景色
    '********************************************
    Public Sub Mk_GKS_Frm_BackColorArea(ByVal Pic_bm As Graphics, _
                                        ByVal BackColor As Color, _
                                        ByVal Tpt As Integer, _
                                        ByVal sw As Integer)
        Dim Sx As Integer
        Dim Sy As Integer
        Dim ArrX As Integer
        Dim ArrY As Integer


        ' Tpt is the alpha of the fill, from 0 (transparent) to 255 (opaque); Color.FromArgb
        ' rejects values outside that range.
        Dim b As New SolidBrush(Color.FromArgb(Tpt, BackColor))
        ' Each fill is half the client width and the full height; CType rounds a .5 to the even
        ' integer, so a 651-pixel width gives 326.
        ArrX = CType(zz_width / 2, Integer)
        ArrY = CType(zz_hight, Integer)
        '// 背景色　枠内を塗りつぶす
        Select Case sw
            Case 0
                Sx = 0
            Case Else
                Sx = ArrX + 1

        End Select
        Sy = 0
        Pic_bm.FillRectangle(b, Sx, Sy, ArrX, ArrY)
        b.Dispose()
    End Sub
#Region "増幅度用"
    '****************************************************************
    '  軸目盛を表示
    '   Pic_bm : ビットマップ変数
    '****************************************************************
    Public Sub Mk_GKS_Frm_GF(ByVal Pic_bm As Graphics, _
                          ByVal xmin As Double, _
                          ByVal xmax As Double)
        Dim jj As Double
        Dim base_jj As Double
        Dim base_xx As Integer
        Dim base_i As Double
        Dim sx1 As Integer      '// 開始点座標(x)  1
        Dim sy1 As Integer      ' y             1
        Dim sx2 As Integer      '         2
        Dim sy2 As Integer      ' y             2
        Dim xx1 As Single
        Dim xx2 As Single
        Dim yy1 As Single
        Dim yy2 As Single
        '//目盛寸法
        Dim yt_x1 As Integer
        Dim Str_Moji As String
        '//フォントの定義
        Dim font As New Font("ＭＳ Ｐゴシック", 9)
        ' The 10-pixel offset is added to every mapped coordinate, the same offset the plotting
        ' methods use, so the grid lines up with the curves.
        yt_x1 = 10
        '//縦軸の描写
        ' One pass per decade of the frequency limits; each pass draws the lines up to 10^base_i.
        For base_i = Int(zhx_min) To Int(zhx_max) + 1
            ' Within a decade, base_jj runs 0, 0.1, ... 1, which puts lines at tenths of
            ' 10^base_i; with base_i = 1 these are 1, 2, ... 10.
            base_jj = 0
            While (base_jj <= 1)
                jj = (base_jj * (10 ^ base_i))
                ' The zero multiple has no logarithm, so it is raised to 0.01, the lowest line of
                ' the grid; every pass therefore redraws the 0.01 line.
                If jj < 0.01 Then
                    jj = 0.01
                End If
                ' The grid stops at 50 whatever xmax is; with base_i = 2 the values run 10, 20,
                ' ... 50 and the pass ends at 60.
                If jj > 50 Then
                    Exit While
                End If
                xx1 = CType(Math.Log10(jj), Single)
                xx2 = CType(Math.Log10(jj), Single)
                ' Each frequency line spans the full frame height, from the bottom (zhy_min) to
                ' the top (zhy_max).
                yy1 = zhy_min
                yy2 = zhy_max

                ' Tracing one line: with zhx_min = -1 and zx_scl = 200, jj = 1 (log 0) maps to x =
                ' 200 + 10 = 210.
                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_x1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_x1, Integer)
                '//軸を描画
                Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)

                ' Only these exact values get the darker line and a label, so values such as 2 or
                ' 20 stay light grey and unlabelled.
                If (jj = 0.01) Or (jj = 0.1) Or (jj = 1) Or (jj = 10) Or (jj = 50) Then
                    Pic_bm.DrawLine(Pens.Gray, sx1, sy1, sx2, sy2)
                    ' The label sits 5 pixels below the frame bottom, since sy1 is the zhy_min
                    ' end. It is shifted left by a quarter of the font size per character plus 5
                    ' pixels to centre it roughly under the line, so 5 characters at 9 points move
                    ' it 16.25 pixels.
                    Str_Moji = CalTool.ValToStr(jj, "#0.00", 6)
                    '//文字列の長さ
                    base_xx = Len(Str_Moji)
                    '//文字列を表示
                    Pic_bm.DrawString(Str_Moji, font, System.Drawing.Brushes.Black, sx1 - ((base_xx * font.Size) / 4) - 5, sy1 + 5)
                End If

                base_jj = base_jj + 0.1
            End While
        Next

        '------------------------------------------------------
        For base_i = zhy_min To zhy_max
            ' The amplitude passes start at zhy_min and step by one decade without rounding, so
            ' -1..2 gives passes at -1, 0, 1 and 2. Within each pass base_jj runs 0, 0.2, ... 1,
            ' which places lines at fifths of 10^base_i.
            base_jj = 0
            While (base_jj <= 1)
                jj = (base_jj * (10 ^ base_i))
                ' Values below the bottom limit, including the zero multiple, are raised to
                ' 10^zhy_min, so the bottom edge is redrawn on each pass.
                If jj < 10 ^ zhy_min Then
                    jj = 10 ^ zhy_min
                End If

                ' Horizontal lines run from log10(xmin) to log10(xmax) of the arguments, so both
                ' must be positive; the same limits given to Draw_Moshiki_GF make the lines span
                ' the full frame width.
                xx1 = CType(Math.Log10(xmin), Single)
                xx2 = CType(Math.Log10(xmax), Single)
                yy1 = CType(Math.Log10(jj), Single)
                yy2 = CType(Math.Log10(jj), Single)

                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_x1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_x1, Integer)
                '//軸を描画
                Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)

                ' A line is darkened and labelled when it equals 0.1 or the decade value
                ' 10^base_i. Values above 1 get one decimal place and smaller ones get three. The
                ' label is drawn at the right end of the line (sx2), 5 pixels above it, inside the
                ' right margin.
                If (jj = 0.1) Or (jj = (1 * 10 ^ base_i)) Then
                    Pic_bm.DrawLine(Pens.Gray, sx1, sy1, sx2, sy2)

                    If jj > 1 Then
                        Str_Moji = CalTool.ValToStr(jj, "#0.0", 6)
                    Else
                        Str_Moji = CalTool.ValToStr(jj, "#0.000", 6)
                    End If


                    '//文字列を表示
                    Pic_bm.DrawString(Str_Moji, font, System.Drawing.Brushes.Black, sx2, sy1 - 5)
                End If
                base_jj = base_jj + 0.2
            End While
        Next

        font.Dispose()
    End Sub

    '********************************************
    '  データ表示メインプログラム名
    '********************************************
    Public Function Mk_GKS_DSP_GF(ByVal Pic_bm As Graphics, _
                                ByVal DrawColor As Color, _
                                ByVal Tpt As Integer, _
                                ByVal Bold As Integer, _
                                ByVal ng As Integer, _
                                ByVal Fx() As Double, _
                                ByVal Gf() As Double) As Integer
        Dim base_jj As Double
        Dim sx1 As Integer      '// 開始点座標(x)  1
        Dim sy1 As Integer      ' y             1
        Dim sx2 As Integer      '         2
        Dim sy2 As Integer      ' y             2
        Dim xx1 As Single
        Dim xx2 As Single
        Dim yy1 As Single
        Dim yy2 As Single
        Dim yt_x1 As Integer
        Dim sw As Integer

        ' The pen takes its alpha from Tpt and its width from Bold; the pen and font are disposed
        ' at Err_M1 on every exit path.
        Dim myPen_p As New Pen(Color.FromArgb(Tpt, DrawColor), Bold)
        myPen_p.DashStyle = Drawing2D.DashStyle.Solid
        '//フォントの定義
        Dim font As New Font("ＭＳ Ｐゴシック", 9)
        yt_x1 = 10
        '//エラーチェック
        If ng = 0 Then
            sw = 1  '//終了
            GoTo Err_M1         ' リターンでの終了
        Else
            For base_jj = 0 To ng - 1
                If (CSng(Gf(base_jj)) = 0) Then
                    '//終了
                    sw = 1
                    GoTo Err_M1         ' リターンでの終了
                End If
            Next
        End If

        ' Each segment joins point base_jj to base_jj + 1 for base_jj from 1 to ng - 2, so indices
        ' 1 through ng - 1 are plotted; Fx and Gf must hold at least ng entries.
        For base_jj = 1 To ng - 2
            xx1 = CType(Fx(base_jj), Single)
            yy1 = CType(Gf(base_jj), Single)
            xx2 = CType(Fx(base_jj + 1), Single)
            yy2 = CType(Gf(base_jj + 1), Single)

            ' Both coordinates are turned into base-10 logs to match the stored limits, so the Fx
            ' values must be positive as well.
            xx1 = CType(Math.Log10(xx1), Single)
            yy1 = CType(Math.Log10(yy1), Single)
            xx2 = CType(Math.Log10(xx2), Single)
            yy2 = CType(Math.Log10(yy2), Single)

            ' A segment is drawn only when CalTool.funCal_lsoto returns 0 for it; for any other
            ' result it is skipped.
            sw = CalTool.funCal_lsoto(xx1, yy1, xx2, yy2, zhx_min, zhy_min, zhx_max, zhy_max)
            If sw = 0 Then

                ' Tracing y: with zhy_max = 2 and zy_scl = 133.3, an amplitude of 1 (log 0) maps
                ' to Int(266.6) + 10 = 276.
                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_x1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_x1, Integer)
                Pic_bm.DrawLine(myPen_p, sx1, sy1, sx2, sy2)

            End If
        Next

        ' Reaching the end resets sw to 0, so the return value reports only the input checks and
        ' not how many segments were skipped.
        sw = 0
Err_M1:
        myPen_p.Dispose()
        font.Dispose()

        Return (sw)
    End Function
#End Region
    ''' <summary>
    ''' Draws one vertical marker for each frequency in Fx, each spanning amplitudes 0.1 to 100 (log
    ''' -1 to 2). A marker is drawn only when CalTool.funCal_lsoto returns 0; Fx index i is matched
    ''' to combo item i.
    ''' </summary>
    Public Sub Mk_GKS_Ppt_GF(ByVal Pic_bm As Graphics, _
                            ByVal DrawColor1 As Color, _
                            ByVal DrawColor2 As Color,
                            ByVal ng As Integer, _
                            ByVal Fx() As Double, _
                            ByVal Cmb As ComboBox, _
                            ByVal Bsw As Boolean)
        Dim base_jj As Integer
        Dim sx1 As Integer      '// 開始点座標(x)  1
        Dim sy1 As Integer      ' y             1
        Dim sx2 As Integer      '         2
        Dim sy2 As Integer      ' y             2
        Dim xx1 As Single
        Dim xx2 As Single
        Dim yy1 As Single
        Dim yy2 As Single
        Dim yt_x1 As Integer
        Dim sw As Integer
        ' Nothing is drawn when there are no frequencies or the combo box is empty; these exits
        ' come before the pens are created, so nothing needs disposing.
        If ng = 0 Then
            GoTo Err_M1         ' リターンでの終了
        End If

        If Cmb.Items.Count <= 0 Then
            GoTo Err_M1         ' リターンでの終了
        End If

        Dim myPen_p1 As New Pen(DrawColor1, 2)
        myPen_p1.DashStyle = Drawing2D.DashStyle.Solid

        Dim myPen_p2 As New Pen(DrawColor2, 1)
        myPen_p2.DashStyle = Drawing2D.DashStyle.Solid

        yt_x1 = 10

        For base_jj = 0 To ng - 1
            xx1 = Math.Log10(Fx(base_jj))
            xx2 = Math.Log10(Fx(base_jj))
            yy1 = Math.Log10(0.1)
            yy2 = Math.Log10(100)

            sw = CalTool.funCal_lsoto(xx1, yy1, xx2, yy2, zhx_min, zhy_min, zhx_max, zhy_max)
            If sw = 0 Then

                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_x1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_x1, Integer)
                ' The marker at Cmb.SelectedIndex is drawn in DrawColor1 at 2 pixels, and with no
                ' selection the index is -1, so no marker is highlighted. Other markers use
                ' DrawColor2 at 1 pixel and appear only when Bsw is True.
                If base_jj = Cmb.SelectedIndex Then
                    '//選択中の場合
                    Pic_bm.DrawLine(myPen_p1, sx1, sy1, sx2, sy2)
                Else
                    If Bsw = True Then
                        Pic_bm.DrawLine(myPen_p2, sx1, sy1, sx2, sy2)
                    End If
                End If

            End If
        Next

        myPen_p1.Dispose()
        myPen_p2.Dispose()
Err_M1:

    End Sub
    '********************************************************
    '  表側のヘッダー
    '********************************************************
    Public Sub MK_GKS_DSP_DList(ByVal Pic_bm As Graphics, _
                                      ByVal MColor As Color, _
                                      ByVal Moji As String,
                                      ByVal SW As Integer)
        ' Writes two 11-point header lines at (10, 10) and (10, 30) with alpha forced to 255. An
        ' SW of 0 labels the data as site amplification characteristics, and any other value
        ' labels it as a transfer function.
        Dim B As New SolidBrush(Color.FromArgb(255, MColor))
        Dim font As New Font("ＭＳ Ｐゴシック", 11)
        Pic_bm.DrawString("　ファイル名 : " & Moji, font, B, 10, 10)
        If SW = 0 Then
            Pic_bm.DrawString("　データ種類 : サイト増幅特性", font, B, 10, 30)
        Else
            Pic_bm.DrawString("　データ種類 : 伝達関数", font, B, 10, 30)
        End If

        B.Dispose()
        font.Dispose()
    End Sub

    '********************************************************
    '  文字の描写(座標指定)
    '********************************************************
    Public Sub MK_GKS_DSP_Mj(ByVal Pic_bm As Graphics, _
                                      ByVal MColor As Color, _
                                      ByVal Moji As String, _
                                      ByVal sx As Single, _
                                      ByVal sy As Single)
        ' The text's top-left corner goes at (sx, sy), and the brush alpha is forced to 255
        ' whatever alpha MColor carries.
        Dim B As New SolidBrush(Color.FromArgb(255, MColor))
        Dim font As New Font("ＭＳ Ｐゴシック", 11)
        Pic_bm.DrawString(Moji, font, B, sx, sy)

        B.Dispose()
        font.Dispose()
    End Sub
    '********************************************************
    '  文字の描写(座標指定)
    '********************************************************
    Public Sub MK_GKS_DSP_Mj(ByVal Pic_bm As Graphics, _
                                      ByVal MColor As Color, _
                                      ByVal Moji As String, _
                                      ByVal Index As Integer)
        Dim sx As Integer
        Dim sy As Integer
        Dim B As New SolidBrush(Color.FromArgb(255, MColor))
        Dim font As New Font("ＭＳ Ｐゴシック", 11)

        ' Index 0 places text 50 pixels from the left edge and any other index places it 50 pixels
        ' past the midpoint, both 120 pixels above the bottom. A 600 x 400 client area with Index
        ' 1 gives (350, 280), in the half that Mk_GKS_Frm_BackColorArea tints for sw other than 0.
        Select Case Index
            Case 0
                sx = 50
            Case Else
                sx = CType(zz_width / 2 + 50, Integer)
        End Select
        sy = CType(zz_hight - 120, Integer)

        Pic_bm.DrawString(Moji, font, B, sx, sy)

        B.Dispose()
        font.Dispose()
    End Sub
    '********************************************
    '  凡例表示
    '********************************************
    Public Sub MK_GKS_DSP_Drct(ByVal Pic_bm As Graphics)
        Dim i As Integer
        Dim max_lenb As Single    ' バイト数の最大値
        Dim sx As Single
        Dim sy As Single
        '　このグラフで表示するデータ総数から表示する座標
        Dim moji_s As String
        Dim ai As Single
        sx = 0 : sy = 0 '//初期化
        ' The starting point depends on GLst.psw, and any value outside 0 to 3 leaves it at (0,
        ' 0); GLst must have been filled through Init before this runs.
        Select Case GLst.psw
            ' A psw of 0 starts the list at a fixed (20, 20).
            Case 0 '//右上
                sx = 20
                sy = 20
            Case 1 '右下
                '//マックスバイト数
                max_lenb = 0
                For i = 0 To GLst.np - 1
                    If (GLst.GfLst(i).sw = 0) Then
                        If (max_lenb < CalTool.LenB(GLst.GfLst(i).Name)) Then
                            max_lenb = CalTool.LenB(GLst.GfLst(i).Name)
                        End If
                    End If
                Next
                ' The list moves left from the frame's right edge by half the longest byte length
                ' among visible names times 15 pixels, so a 10-byte name gives zzx_max - 75.
                sx = zzx_max - (max_lenb / 2 * 15)
                sy = 20
            Case 2 '左上
                sx = 20
                '//データ数を求める
                ai = 0
                For i = 0 To GLst.np - 1
                    If (GLst.GfLst(i).sw = 0) Then
                        ai = ai + 1
                    End If
                Next
                ' The list is raised above the frame bottom by 15 pixels per visible entry, so
                ' three visible entries start at zzy_max - 45.
                sy = zzy_max - (15 * ai)
            Case 3 '左下
                '//マックスバイト数
                max_lenb = 0
                For i = 0 To GLst.np - 1
                    If (GLst.GfLst(i).sw = 0) Then
                        If (max_lenb < CalTool.LenB(GLst.GfLst(i).Name)) Then
                            max_lenb = CalTool.LenB(GLst.GfLst(i).Name)
                        End If
                    End If
                Next
                ' Case 3 combines both offsets: it is right-aligned by the longest visible name
                ' and raised by the visible count.
                sx = zzx_max - (max_lenb / 2 * 15)
                ai = 0
                For i = 0 To GLst.np - 1
                    If (GLst.GfLst(i).sw = 0) Then
                        ai = ai + 1
                    End If
                Next
                sy = zzy_max - (15 * ai)
        End Select
        ' Each visible entry (sw = 0) is written as a square, a colon and its name in its own
        ' GColor through the coordinate overload of MK_GKS_DSP_Mj, 15 pixels below the one before;
        ' hidden entries take no space.
        For i = 0 To GLst.np - 1
            If (GLst.GfLst(i).sw = 0) Then
                moji_s = "■" & " : " & GLst.GfLst(i).Name
                MK_GKS_DSP_Mj(Pic_bm, GLst.GfLst(i).GColor, moji_s, sx, sy)
                sy = sy + 15
            End If
        Next
    End Sub
    '//グラフ管理の構造体
    Public Structure Graph_Data_Exp_List
        Dim np As Integer                  '構成するグラフ数
        Dim GfLst() As Graph_Data_Exp      '構成するデータ
        Dim psw As Integer                 '0=右上 1=右下 2=左上 3=左下
        ''' <summary>
        ''' Init must run before Set_Data or the legend. It sets np and sizes GfLst to n entries,
        ''' indices 0 to n - 1, and n = 0 gives an empty array.
        ''' </summary>
        Public Sub Init(ByVal n As Integer)
            np = n
            ReDim GfLst(n - 1)
        End Sub
        Public Sub Set_Data(ByVal Index As Integer, ByVal mj As String, ByVal p As Integer, ByVal GphColor As Color)
            ' Set_Data is called on the array element itself, so the change stays in GfLst; Index
            ' must lie in 0 to np - 1.
            GfLst(Index).Set_Data(mj, p, GphColor)
        End Sub
    End Structure
    ''' <summary>
    ''' A single legend entry; MK_GKS_DSP_Drct counts, measures and lists only the entries whose sw
    ''' is 0.
    ''' </summary>
    Public Structure Graph_Data_Exp
        Dim Name As String        'データに対するName
        Dim sw As Integer         '0=表示 1=非表示
        Dim GColor As Color       '色
        Public Sub Set_Data(ByVal mj As String, ByVal p As Integer, ByVal GphColor As Color)
            Name = mj
            sw = p
            GColor = GphColor
        End Sub
    End Structure
#End Region
End Class
