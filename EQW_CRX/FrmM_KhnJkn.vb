''' <summary>
''' Displays, read-only, the input files used for five site-amplification entries and three waveform
''' entries. Set_Control must run before SetTabData, because it fills the TextBox arrays that
''' SetTabData writes into. SetTabData reads paths from Include.EQW.EGF and Include.EQW.EWv and
''' shows a placeholder when a path is empty. For the first two waveform boxes, a switch value can
''' replace the path with the name of the option adopted.
''' </summary>
Public Class FrmM_KhnJkn
    Private Txt_EGF() As TextBox    '入力に用いたサイト増幅特性データファイル名 TextBox配列
    Private Txt_EQW() As TextBox    '入力に用いた地震波形データファイル名 TextBox配列

    Public Sub Set_Control()

        '入力に用いたサイト増幅特性データファイル名 TextBox配列作成
        ReDim Txt_EGF(4)
        Txt_EGF(0) = Txt_gm000        'サイト増幅特性（参照地点）
        Txt_EGF(1) = Txt_gm001        '伝達関数（参照地点）
        Txt_EGF(2) = Txt_gm002        'H/Vスペクトル（参照地点）
        Txt_EGF(3) = Txt_gm003        'H/Vスペクトル（対象地点）
        Txt_EGF(4) = Txt_gm004        '伝達関数（対象地点）

        '入力に用いた地震波形データファイル名 TextBox配列作成
        ReDim Txt_EQW(2)
        Txt_EQW(0) = Txt_gm010        'サイト増幅特性（参照地点）
        Txt_EQW(1) = Txt_gm011        'サイト増幅特性（対象地点）
        Txt_EQW(2) = Txt_gm012        '地震波形時刻歴（参照地点）

        'ReadOnly設定
        For ID As Integer = 0 To Txt_EGF.Length - 1
            Txt_EGF(ID).ReadOnly = True
        Next ID
        For ID As Integer = 0 To Txt_EQW.Length - 1
            Txt_EQW(ID).ReadOnly = True
        Next ID
    End Sub

    Private Sub FrmM_KhnJkn_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Public Sub SetTabData()
        Dim ID As Integer
        For ID = 0 To 4
            If Include.EQW.EGF.I_Data_File_Path(ID) = "" Then
                Txt_EGF(ID).Text = "ファイルが選択されていません"
            Else
                Txt_EGF(ID).Text = Include.EQW.EGF.I_Data_File_Path(ID)
            End If
        Next ID
        'EWv
        '　0: gm010
        ID = 0
        ' When sw_Gfs is 0 or 1, the option label is shown instead of a path; only other values,
        ' such as 2, fall through to the file path at index 0.
        Select Case Include.EQW.EWv.sw_Gfs
            Case 0
                Txt_EQW(ID).Text = "「サイト増幅特性（地震基盤～工学的基盤）」を採用"
            Case 1
                Txt_EQW(ID).Text = "「サイト増幅特性（地震基盤～地表面）」を採用"
            Case Else
                If Include.EQW.EWv.I_Data_File_Path(ID) = "" Then
                    Txt_EQW(ID).Text = "ファイルが選択されていません"
                Else
                    Txt_EQW(ID).Text = Include.EQW.EWv.I_Data_File_Path(ID)
                End If
        End Select
        '1：gm011
        ID = 1
        ' When sw_Gft is 0 to 3, one of four correction labels is shown; any other value shows the
        ' path at index 1.
        Select Case Include.EQW.EWv.sw_Gft
            Case 0
                Txt_EQW(ID).Text = "「竹Ver1補正（地震基盤～工学的基盤）」を採用"
            Case 1
                Txt_EQW(ID).Text = "「竹Ver3補正（地震基盤～工学的基盤）」を採用"
            Case 2
                Txt_EQW(ID).Text = "「竹Ver1補正（地震基盤～地表面）」を採用"
            Case 3
                Txt_EQW(ID).Text = "「竹Ver3補正（地震基盤～地表面）」を採用"
            Case Else
                If Include.EQW.EWv.I_Data_File_Path(ID) = "" Then
                    Txt_EQW(ID).Text = "ファイルが選択されていません"
                Else
                    Txt_EQW(ID).Text = Include.EQW.EWv.I_Data_File_Path(ID)
                End If
        End Select
        '2：gm012
        ID = 2
        ' Index 2 has no switch, so it shows either the path or the placeholder.
        If Include.EQW.EWv.I_Data_File_Path(ID) = "" Then
            Txt_EQW(ID).Text = "ファイルが選択されていません"
        Else
            Txt_EQW(ID).Text = Include.EQW.EWv.I_Data_File_Path(ID)
        End If

    End Sub

    Private Sub Txt_gm000_MouseDown(sender As Object, e As MouseEventArgs) Handles Txt_gm004.MouseDown, Txt_gm003.MouseDown, Txt_gm002.MouseDown, Txt_gm001.MouseDown, Txt_gm000.MouseDown, Txt_gm012.MouseDown, Txt_gm011.MouseDown, Txt_gm010.MouseDown
        CType(sender, TextBox).SelectAll()
    End Sub

    Private Sub Bt_Help00_Click(sender As Object, e As EventArgs) Handles Bt_Help00.Click, Bt_Help01.Click
        Dim SBT As Button = CType(sender, Button)
        Dim Idx As Integer = 2
        ' Takes the ninth character of the button name as the number: Bt_Help01 gives "1", so Nmb
        ' is 1.
        Dim Nmb As Integer = CInt(Val(Mid(SBT.Name, 9, 1)))
        ' The first index of HlpNm is fixed at 2, and the chosen entry is passed as the argument
        ' to HlpEXE.
        Process.Start(Hlp_Lst.HlpEXE, Hlp_Lst.HlpNm(Idx, Nmb))
    End Sub

End Class
