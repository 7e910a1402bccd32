' Loads frequency-response data files onto the form's graphs by drag-and-drop or button, resamples
' one series by a peak-frequency ratio, and applies the data the messages call a transfer function
' to two series. On DragEnter each dragged file is read into the scratch buffer DGfd and drawn as
' a preview. On DragDrop the file is read again and, if accepted, copied into the shared MGF
' store, with its path kept in m_EGF.I_Data_File_Path. Every drop, leave or option change ends by
' repainting the affected Pic_Gfg graph, which also removes any preview. Btn_gm400 works only
' after EFc(1) has been filled by Btn_gm004 or a drop on Pic_gm03.
Imports EQW_CRX.Include_Gf
Imports AS_MSGBOX
Imports System.Runtime.InteropServices

Partial Public Class FrmM_EGFDat
    Inherits System.Windows.Forms.Form

#Region "ドラッグアンドドロップ処理"
    Private Sub Pnl_gm010_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Pnl_gm010.DragDrop, Pnl_gm011.DragDrop
        Dim Nfn As String = ""
        'ドロップされたファイルの一覧を取得
        Dim Idx As Integer
        Dim Ppic As Integer
        ' The ninth character of the panel name picks the target, so "Pnl_gm010" gives 0 and
        ' "Pnl_gm011" gives 1.
        Idx = CInt(Val(Strings.Mid(CType(sender, Panel).Name, 9, 1)))
        ' Both panels draw into graph 1.
        Ppic = 1
        Dim Fname() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        If Fname.Length = 1 Then
            ' The file is read again here rather than reusing the DragEnter result. Only files
            ' with SW = 0 are stored: index 0 goes to path slot 2 and MGF.Gfs(2), and index 1 goes
            ' to path slot 3 and MGF.Gfs(1).
            If File_Open_Gf(1, 1, DGfd, Fname(0), Nfn) = 0 And DGfd.SW = 0 Then
                '正常ファイル
                If Idx = 0 Then
                    m_EGF.I_Data_File_Path(2) = Fname(0)
                    MGF.Gfs(2).Copy(DGfd)
                    Set_Gf_Peek_Control(2)
                Else
                    m_EGF.I_Data_File_Path(3) = Fname(0)
                    MGF.Gfs(1).Copy(DGfd)
                    Set_Gf1_Peek_Control()
                End If
            End If
        End If
        ' The repaint runs whether or not the drop was accepted, so the DragEnter preview is
        ' always replaced.
        Call Pic_gm_Paint(Ppic)
        Pic_Gfg(Ppic).Refresh()
    End Sub
    Private Sub Pnl_gm010_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Pnl_gm010.DragEnter, Pnl_gm011.DragEnter
        Dim rc As Integer
        Dim Nfn As String = ""
        'ドラッグされるデータ形式を調べ、ファイルのときはカーソルを変更する
        Dim Idx As Integer
        Dim Ppic As Integer
        Idx = CInt(Val(Strings.Mid(CType(sender, Panel).Name, 9, 1)))
        Ppic = 1
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' The copy cursor is set before the file is checked, so a bad file still shows it; the
            ' reason it is rejected appears in graph 1 instead.
            e.Effect = DragDropEffects.Copy
            'ドロップされたファイルの一覧を取得
            Dim Fname() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If Fname.Length = 1 Then
                ' Per the messages below, return code 0 means the file was read, 1 means it holds
                ' non-numeric text, and any other value means the data count is not 8192.
                rc = File_Open_Gf(1, 1, DGfd, Fname(0), Nfn)
                If rc = 0 Then
                    '正常ファイル
                    If DGfd.SW = 0 Then
                        ' The graph is redrawn before the dragged data is overlaid in purple for
                        ' panel 0 or medium purple for panel 1.
                        Call Pic_gm_Paint(Ppic, 32)
                        If Idx = 0 Then
                            Call Pic_gm_Paint_Gf_AREA(Ppic, DGfd, Color.Purple, Fname(0), 1, Idx) '観測記録のドラッグしているデータ
                        Else
                            Call Pic_gm_Paint_Gf_AREA(Ppic, DGfd, Color.MediumPurple, Fname(0), 1, Idx) '基準波のドラッグしているデータ
                        End If
                    Else
                        ' An SW value other than 0 is refused here, and the message says no
                        ' transfer function is needed for a ground-surface site.
                        Call Pic_gm_Paint_EMsg(Ppic, "選択しているサイト増幅特性が「地表面」なので、伝達関数は必要ありません")
                    End If
                ElseIf rc = 1 Then
                    ' The buffer is cleared so data from a failed read is not left in DGfd.
                    DGfd.Init(0)
                    Call Pic_gm_Paint_EMsg(Ppic, "データが適切ではありません" & vbCr & "データ内に数字以外の文字列が設定されています")
                Else
                    DGfd.Init(0)
                    Call Pic_gm_Paint_EMsg(Ppic, "データ数が正しくありません" & vbCr & "適切なデータ数は8192個です")
                End If
            Else
                Call Pic_gm_Paint_EMsg(Ppic, "ドラッグしているファイルが複数選択されています")
            End If
            ' Exit Sub keeps the None effect below for drags that carry no file list.
            Pic_Gfg(Ppic).Refresh()
            Exit Sub
        End If
        e.Effect = DragDropEffects.None
    End Sub
    Private Sub Pnl_gm010_DragLeave(sender As Object, e As System.EventArgs) Handles Pnl_gm010.DragLeave, Pnl_gm011.DragLeave
        Dim P, Q As Point
        P = MousePosition
        Q = Pic_Gfg(1).PointToClient(P)
        ' The preview is erased only when the pointer is outside graph 1's client area. A point on
        ' the border, where X or Y is 0 or equals the width or height, counts as outside.
        If Not (0 < Q.X And Q.X < Pic_Gfg(1).Width And 0 < Q.Y And Q.Y < Pic_Gfg(1).Height) Then
            Call Pic_gm_Paint(1)
            Pic_Gfg(1).Refresh()
        End If
    End Sub
#End Region
    Private Sub Btn_gm004_Click(sender As System.Object, e As System.EventArgs) Handles Btn_gm004.Click
        Dim Nfn As String = ""
        ' The file is read straight into MGF.EFc(1). On return 0, the name Nfn filled in by the
        ' call is saved as path slot 4 and graph 3 is redrawn.
        If File_Open_Gf(0, 0, MGF.EFc(1), "", Nfn) = 0 Then
            m_EGF.I_Data_File_Path(4) = Nfn
            Call Pic_gm_Paint(3)
            Pic_Gfg(3).Refresh()
        End If
    End Sub
#Region "ドラッグアンドドロップ処理"
    Private Sub Pic_gm03_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Pic_gm03.DragDrop
        Dim Nfn As String = ""
        'ドロップされたファイルの一覧を取得
        Dim Idx As Integer

        ' Graph 3 is both the drop target and the graph that is repainted.
        Idx = 3
        Dim Fname() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        If Fname.Length = 1 Then
            If File_Open_Gf(1, 1, DGfd, Fname(0), Nfn) = 0 Then
                '正常ファイル
                If DGfd.SW <> 0 Then
                    m_EGF.I_Data_File_Path(4) = Fname(0)
                    MGF.EFc(1).Copy(DGfd)
                End If
            End If
        End If
        Call Pic_gm_Paint(Idx)
        Pic_Gfg(Idx).Refresh()
    End Sub
    Private Sub Pic_gm03_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Pic_gm03.DragEnter
        Dim rc As Integer
        Dim Nfn As String = ""
        'ドラッグされるデータ形式を調べ、ファイルのときはカーソルを変更する
        Dim Idx As Integer
        Idx = 3
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            'ドロップされたファイルの一覧を取得
            Dim Fname() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If Fname.Length = 1 Then
                rc = File_Open_Gf(1, 1, DGfd, Fname(0), Nfn)
                If rc = 0 Then
                    '正常ファイル
                    If DGfd.SW = 0 Then
                        Call Pic_gm_Paint_EMsg(Idx, "伝達関数データファイルではありません")
                    Else
                        Call Pic_gm_Paint(Idx, 32)
                        ' The preview is drawn in magenta, with 0, 0 as the final arguments rather
                        ' than the 1 and panel index used for panels 0 and 1.
                        Call Pic_gm_Paint_Gf_AREA(Idx, DGfd, Color.Magenta, Fname(0), 0, 0)
                    End If
                ElseIf rc = 1 Then
                    DGfd.Init(0)
                    Call Pic_gm_Paint_EMsg(Idx, "データが適切ではありません" & vbCr & "データ内に数字以外の文字列が設定されています")

                Else
                    DGfd.Init(0)
                    Call Pic_gm_Paint_EMsg(Idx, "データ数が正しくありません" & vbCr & "適切なデータ数は8192個です")

                End If
            Else
                Call Pic_gm_Paint_EMsg(Idx, "ドラッグしているファイルが複数選択されています")

            End If
            Pic_Gfg(Idx).Refresh()
            Exit Sub
        End If
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub Pic_gm03_DragLeave(sender As Object, e As System.EventArgs) Handles Pic_gm03.DragLeave
        ' Unlike the panel handler, this repaint does not check where the pointer is.
        Call Pic_gm_Paint(3)
        Pic_Gfg(3).Refresh()
    End Sub
#End Region
    Private Sub Btn_gm400_Click(sender As System.Object, e As System.EventArgs) Handles Btn_gm400.Click
        ' EFc(1).ng = 0 means nothing has been loaded yet, so the correction stops with an error
        ' box.
        If MGF.EFc(1).ng = 0 Then
            AS_MSG("伝達関数が設定されていないため、サイト増幅特性の補正ができません", MsgBoxStyle.OkOnly, "エラー", Nothing)
            Exit Sub
        End If
        ' Both inputs are combined with the same EFc(1): Gf1(0) produces Gf1(1), and Gf3(0)
        ' produces Gf3(1).
        Call Cal_GfxGf(MGF.Gf1(0), MGF.EFc(1), MGF.Gf1(1), 1) 'L1基本波
        Call Cal_GfxGf(MGF.Gf3(0), MGF.EFc(1), MGF.Gf3(1), 1) 'L1補正受入波

        Call Pic_gm_Paint(3)
        Pic_Gfg(3).Refresh()
    End Sub
    Private Sub Btn_gm401_Click(sender As System.Object, e As System.EventArgs) Handles Btn_gm401.Click
        '基準波をEXCELシートにセット
        Call Set_GFL_To_Excel(3, MGF)
    End Sub
    Private Sub Btn_gm402_Click(sender As System.Object, e As System.EventArgs) Handles Btn_gm402.Click
        '補正地震動
        Call Set_GFL_To_Excel(4, MGF)
    End Sub
    Private Sub Bt_Help00_Click(sender As Object, e As System.EventArgs) Handles _
        Bt_Help00.Click, Bt_Help01.Click, Bt_Help02.Click, Bt_Help03.Click
        Dim cButton As System.Windows.Forms.Button = CType(sender, Button)
        Dim Idx As Integer = 0
        Dim Jdx As Integer
        ' The ninth character of "Bt_Help00" to "Bt_Help03" gives Jdx 0 to 3, and Idx stays 0, so
        ' the help topic is HlpNm(0, Jdx).
        Jdx = CInt(Val(Strings.Mid(cButton.Name, 9, 1)))
        System.Diagnostics.Process.Start(HlpEXE, HlpNm(Idx, Jdx))
    End Sub
    ''' <summary>
    ''' 地盤情報テーブルの設定
    ''' </summary>
    ''' <param name="Grid">使用するエディットグリッドコントロール</param>
    Private Sub Set_Grid_Jbn(ByVal Grid As AEC_GRID)
        ' A new font is created on every call and shared by all four columns.
        Dim Fnt As New Font("ＭＳ Ｐゴシック", 11)
        Dim W, H As Single
        Dim Qdx, Rdx As Integer
        Call Grid.Set_GridofRowCount_TxtAll(4)
        Grid.Columns(0).HeaderText = "層厚" & vbCr & "(m)"
        Grid.Columns(1).HeaderText = "減衰" & vbCr & "定数"
        Grid.Columns(2).HeaderText = "密度"
        Grid.Columns(3).HeaderText = "Vs" & vbCr & "(s/㎡)"
        Grid.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Grid.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Grid.BorderStyle = BorderStyle.None
        Grid.ColumnHeadersHeight = 40
        Grid.RowHeadersWidth = 50
        ' The width is the 50-pixel row header plus 17, plus 57 for each column, so with four
        ' columns W = 50 + 17 + 228 = 295.
        W = Grid.RowHeadersWidth + 0 + 17
        H = Grid.ColumnHeadersHeight + 0
        For Rdx = 0 To Grid.ColumnCount - 1
            Grid.Columns(Rdx).Width = 57
            Grid.Columns(Rdx).DefaultCellStyle.Font = Fnt
            W += Grid.Columns(Rdx).Width
        Next
        ' There are twenty rows, but the height loop below sizes the control to show only six of
        ' them.
        Grid.RowCount = 20
        For Qdx = 0 To Grid.RowCount - 1
            Grid.Rows(Qdx).Height = 21
        Next Qdx

        ' The first three columns show two decimals and the Vs column shows one.
        Grid.Set_KetaMoji(0, "##0.00", True)
        Grid.Set_KetaMoji(1, "##0.00", True)
        Grid.Set_KetaMoji(2, "##0.00", True)
        Grid.Set_KetaMoji(3, "##0.0", True)

        ' The height is the 40-pixel header plus rows 0 to 5 at 21 pixels each, giving 40 + 126 =
        ' 166.
        For Qdx = 0 To 5
            H = H + Grid.Rows(Qdx).Height
        Next
        Grid.Width = CInt(W)
        Grid.Height = CInt(H)

        '行番号表示させたい場合
        Grid.AEC_LineMenuFlag = True
        Grid.AEC_LineNoFlag = True
        Grid.AEC_EnterFlg = True

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Call FESP()
    End Sub

    Private Sub GridofJbn_DragDrop(sender As Object, e As DragEventArgs) Handles GridofJbn.DragDrop
        Dim Fnm() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        If Fnm.Length = 1 Then
        End If
    End Sub

    Private Sub Chk_gm10X_CheckedChanged(sender As Object, e As EventArgs) Handles _
        Chk_gm100.CheckedChanged, Chk_gm101.CheckedChanged, Chk_gm102.CheckedChanged, Chk_gm103.CheckedChanged
        ' The ninth character of "Chk_gm100" to "Chk_gm103" gives graph index 0 to 3.
        Dim Idx As Integer = CInt(Val(Strings.Mid(CType(sender, CheckBox).Name, 9, 1)))
        Call Pic_gm_Paint(Idx)
        Pic_Gfg(Idx).Refresh()
        Call Set_Opt_GCD_Enabled(Idx)
    End Sub
    Private Sub Set_Opt_GCD_Enabled(ByVal Index As Integer)
        Dim Idx As Integer
        For Idx = 0 To 3
            ' Each checkbox turns the four radio options of its own row on or off.
            Me.Opt_GCD(Index, Idx).Enabled = Chk_GCD(Index).Checked
        Next
    End Sub

    Private Sub Opt_gm0100_CheckedChanged(sender As Object, e As EventArgs) Handles _
        Opt_gm0100.CheckedChanged, Opt_gm0101.CheckedChanged, Opt_gm0102.CheckedChanged, Opt_gm0103.CheckedChanged,
        Opt_gm0200.CheckedChanged, Opt_gm0201.CheckedChanged, Opt_gm0202.CheckedChanged, Opt_gm0203.CheckedChanged,
        Opt_gm0300.CheckedChanged, Opt_gm0301.CheckedChanged, Opt_gm0302.CheckedChanged, Opt_gm0303.CheckedChanged,
         Opt_gm0400.CheckedChanged, Opt_gm0401.CheckedChanged, Opt_gm0402.CheckedChanged, Opt_gm0403.CheckedChanged
        Dim Idx, Jdx As Integer
        Dim cButton As System.Windows.Forms.RadioButton = CType(sender, RadioButton)
        ' In "Opt_gm0302", character 8 ("3") minus 1 gives graph Idx 2, and character 10 ("2")
        ' gives option Jdx 2.
        Idx = CInt(Val(Strings.Mid(cButton.Name, 8, 1)) - 1)
        Jdx = CInt(Val(Strings.Mid(cButton.Name, 10, 1)))
        ' CheckedChanged fires for the button being cleared as well as the one being set, so
        ' acting only when Checked is true writes Psw once per change.
        If cButton.Checked = True Then
            '各グラフに係る周波数判定オプションの設定の場合
            DGf(Idx).GLst.Psw = Jdx
            Call Pic_gm_Paint(Idx)
            Pic_Gfg(Idx).Refresh()
        End If
    End Sub

    Private Sub Pic_gm03_Click(sender As Object, e As EventArgs) Handles Pic_gm03.Click
    End Sub

    Private Sub Btn_gm201_Click(sender As Object, e As EventArgs) Handles Btn_gm201.Click
        ' Both peak lists need entries before their selected frequencies can be read.
        If MGF.Gfp(1).ng = 0 OrElse MGF.Gfp(2).ng = 0 Then Exit Sub
        Dim P1, P2, Ratp As Double
        P1 = MGF.Gfp(1).fx(Cmb_Pek(1).SelectedIndex)
        P2 = MGF.Gfp(2).fx(Cmb_Pek(2).SelectedIndex)
        ' The ratio scales the lookup frequency. For example, peaks of 2 and 4 give Ratp 0.5, so
        ' the point at f = 1 takes Gfs(0)'s value at 2.
        Ratp = P1 / P2
        Dim I As Long
        Dim f As Double
        Dim Gf As Double

        ' Gf1(0)'s values are overwritten in place with Gfs(0) resampled by the ratio, while its
        ' frequencies fx stay the same.
        For I = 0 To MGF.Gf1(0).ng - 1
            f = MGF.Gf1(0).fx(I)
            Gf = Get_Gf(MGF.Gfs(0), f / Ratp)
            MGF.Gf1(0).Gf(I) = Gf
        Next
        Call Pic_gm_Paint(1)
        Pic_Gfg(1).Refresh()
    End Sub
    ''' <summary>
    ''' Returns the value at frequency fp by linear interpolation between neighbouring points. Below
    ''' fx(0) it returns Gf(0), and at or above the last fx it returns the last value. For fx 1, 2
    ''' and Gf 10, 20, an fp of 1.5 gives 15.
    ''' </summary>
    Private Function Get_Gf(ByVal Gf As Include_Gf.GF_Data, ByVal fp As Double)
        Dim fp2, Gfp2, fp1, Gfp1, Minfp, MinGfp, Maxfp, MaxGfp, Rnt As Double
        Dim Idx As Long
        ' The first and last entries are used as the bounds. It needs ng of at least 1, and it
        ' finds a bracketing pair only when fx is ascending.
        Minfp = Gf.fx(0)
        MinGfp = Gf.Gf(0)
        Maxfp = Gf.fx(Gf.ng - 1)
        MaxGfp = Gf.Gf(Gf.ng - 1)

        If fp < Minfp Then
            Get_Gf = MinGfp
        ElseIf fp >= Maxfp Then
            Get_Gf = MaxGfp
        Else
            ' If no pair brackets fp or matches it exactly, the result stays 0.
            Rnt = 0
            For Idx = 0 To Gf.ng - 2
                fp1 = Gf.fx(Idx)
                Gfp1 = Gf.Gf(Idx)
                If fp1 = fp Then
                    Rnt = Gfp1
                    Exit For
                End If
                fp2 = Gf.fx(Idx + 1)
                Gfp2 = Gf.Gf(Idx + 1)
                If fp2 = fp Then
                    Rnt = Gfp2
                    Exit For
                End If
                If fp1 < fp And fp < fp2 Then
                    Rnt = (Gfp2 - Gfp1) * (fp - fp1) / (fp2 - fp1) + Gfp1
                    Exit For
                End If
            Next

            Get_Gf = Rnt

        End If
    End Function

End Class
