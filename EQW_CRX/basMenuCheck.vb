' プロテクトメニュー制御モジュ
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Imports System


Module basMenuCheck
    ' プロテクトメニュー　チェック
    Public Sub Sp_Pro_Menu_Check()
        ' SP_MODE -1 is evaluation mode and disables saving, the recent-file items and the data
        ' buttons; any other value enables them.
        Dim wSw_Enable As Boolean

        If SP_MODE = -1 Then
            wSw_Enable = False
        Else
            wSw_Enable = True
        End If

        If SP_MODE = -1 Then
            MsgBox("本システムは、評価版モードで動作します。" & vbCrLf &
                   "モードを変更するには、『ヘルプ』－『バージョン情報』－『ユーザー登録』で設定を行ってください。",
                   vbInformation,
                   "評価版")
        End If

        ' The Excel-dependent buttons need both an enabled license and SW_Excel_Exst of 1 or 2; a
        ' value of 0 also shows a warning first.
        SW_Excel_Exst = Prcs_Excel.Check_Excel_Exist()


        If SW_Excel_Exst = 0 Then
            AS_MSG("Microsoft Excelがインストールされていません。" & vbCrLf &
                   "Excelを使用する機能は利用できません。",
                   vbExclamation, "Excel未検出")
        End If


        FrmMain.MenuItem_Save.Enabled = wSw_Enable
        FrmMain.MenuItem_SaveAs.Enabled = wSw_Enable
        FrmMain.MenuItem_RecentFile01.Enabled = wSw_Enable
        FrmMain.MenuItem_RecentFile02.Enabled = wSw_Enable
        FrmMain.MenuItem_RecentFile03.Enabled = wSw_Enable
        FrmMain.MenuItem_RecentFile04.Enabled = wSw_Enable
        FrmM_EGFDat.Btn_gm101.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)
        FrmM_EGFDat.Btn_gm200.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)
        FrmM_EGFDat.Btn_gm301.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)
        FrmM_EGFDat.Btn_gm401.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)
        FrmM_EGFDat.Btn_gm402.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)

        FrmM_EQWDat.Btn_gm100.Enabled = wSw_Enable And (SW_Excel_Exst = 1 Or SW_Excel_Exst = 2)
        ' Unlike the other data buttons, this one depends only on the license state and not on
        ' Excel.
        FrmM_EQWDat.Btn_gm101.Enabled = wSw_Enable
    End Sub

    '   プロテクト権のチェック
    Public Sub Chk_Protect_Attest(ByVal wOwner As Form)

        '2021,06.27 認証モードを動的に取得にかえる
        GetNetMode()
        ' NetMode 99 is what an earlier offline bypass leaves behind; mapping it back to 2 makes
        ' startup try the web server again.
        If NetMode = 99 Then
            NetMode = 2
        End If
        Select Case NetMode
            Case 0 'グローバルフラグが０のとき（ USB ）
                'sentinelログイン
                Call Sp_Pro_Env()
            Case 1 'グローバルフラグが１のとき（ Net ）
                '             ＨＡＳＰログイン
                SP_MODE = funLogin()
            Case 2 'グローバルフラグが２のとき（ WEBサーバー）
                ' After a positive web login, the license dates are fetched. If the lock call
                ' succeeds and NetKey_Avoid finds a usable offline file, the server is notified
                ' through Avoid.
                SP_MODE = g_WebLicense.login1(ProgramNum, "COMPANY_CODE", Srial_No, g_UserID, g_UserPass, g_UserName, g_UserPcno, 1)
                If SP_MODE > 0 Then
                    g_WebLicense.ymd(ProgramNum, "COMPANY_CODE", Srial_No, g_UserID, g_UserPass, g_UserName, LMDate, TDDate, g_ModeFlag)
                    If g_WebLicense.lock(ProgramNum, "COMPANY_CODE", Srial_No, g_UserID, g_UserPass, g_UserName) Then
                        g_Avoid = NetKey_Avoid()
                        If g_Avoid Then
                            g_WebLicense.Avoid(ProgramNum, "COMPANY_CODE", Srial_No, g_UserID, g_UserPass, g_UserName)
                        End If
                    End If
                End If
                ' A -99 login result switches to the offline file; NetKey_On always returns -1, so
                ' the session then runs in evaluation mode.
                If SP_MODE = -99 Then
                    SP_MODE = NetKey_On()
                End If
            Case Else
                SP_MODE = -1
        End Select
        ' The expiry message comes first, then the menus are set from the final SP_MODE.
        Call Expiry_Msg(wOwner)
        Sp_Pro_Menu_Check()
    End Sub

    '   プロテクト権のチェック
    Public Sub Chk_Protect_Attest()

        ' NetMode is not refreshed here, and any value other than 0, 1, 2 or 99 leaves SP_MODE
        ' unchanged. For the HASP case the key is logged out and back in, and the login result
        ' wins.
        Select Case NetMode
            Case 0 'グローバルフラグが０のとき（ USB ）
                'sentinelログイン
                Call Sp_Pro_Env()
            Case 1 'グロ－バルフラグが１のとき（ Net ）
                'ＨＡＳＰログアウト
                SP_MODE = funLogout()
                'ＨＡＳＰログイン
                SP_MODE = funLogin()
            Case 2 'グローバルフラグが２のとき（ WEBサーバー）
                SP_MODE = g_WebLicense.LCheck(ProgramNum, "COMPANY_CODE", Srial_No, g_UserID, g_UserPass, g_UserName)
            Case 99 'グローバルフラグが９９のとき
                SP_MODE = NetKey_LCheck()
        End Select

        Sp_Pro_Menu_Check()
    End Sub
End Module
