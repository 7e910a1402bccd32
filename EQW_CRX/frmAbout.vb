''' <summary>
''' Help → バージョン情報: the program's name and version, the registered user, and the user
''' registration the evaluation-mode notice points to.
''' </summary>
Public Class frmAbout
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LblSysName.Text = "L1地震動補正"
        LblVersion.Text = "バージョン " & SysVer.SYSTEM_VER
        Txt_Name.Text = g_UserName
        Txt_ID.Text = g_UserID
        Txt_Key.Text = g_UserPass
        Call Set_UserLabel()
    End Sub

    Private Sub Set_UserLabel()
        If g_UserName = "" Then
            LblUser.Text = "登録ユーザー：（未登録）"
        Else
            LblUser.Text = "登録ユーザー：" & g_UserName
        End If
        LblMode.Visible = (SP_MODE = -1)
    End Sub

    ''' <summary>
    ''' Stores the name, ID and key where FrmMain_Load reads them, then checks the licence again.
    ''' </summary>
    Private Sub Btn_Regist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Regist.Click
        If Trim(Txt_Name.Text) = "" Or Trim(Txt_ID.Text) = "" Or Trim(Txt_Key.Text) = "" Then
            AS_MSG("ユーザー名、ユーザーID、ライセンスキーを入力してください。", MsgBoxStyle.Exclamation, "ユーザー登録", Nothing)
            Exit Sub
        End If
        g_UserName = Trim(Txt_Name.Text)
        g_UserID = Trim(Txt_ID.Text)
        g_UserPass = Trim(Txt_Key.Text)
        SetRegValue(RegKeyUser, "NAME", g_UserName)
        SetRegValue(RegKeyApp, "UID", g_UserID)
        SetRegValue(RegKeyApp, "PKEY", g_UserPass)

        Call GetNetMode()
        Call Chk_Protect_Attest()
        Call Set_UserLabel()
    End Sub
End Class
