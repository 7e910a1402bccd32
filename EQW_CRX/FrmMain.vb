''' <summary>
''' Hosts the main window that switches between three data-entry tab sets borrowed from FrmM_KhnJkn,
''' FrmM_EGFDat and FrmM_EQWDat, one per toolbar button and matching input menu item. Tab_gm,
''' ToolBt, ToolSt and ToolBL are parallel arrays indexed 0 to 2, and SelPtnB records which tab is
''' shown. Before any file operation, tab switch or close, ChkEQWData copies the shown tab's
''' controls back into the data and sets FState.Dirty when they changed. After new, open or
''' recent-file actions, tab 1 is shown again through Set_Tool_Bt_Click. The form also runs the
''' license release on close, the updater, and help and web links.
''' </summary>
Public Class FrmMain

    Public Tab_gm() As TabControl
    Public ToolBt() As ToolStripButton
    Public ToolSt() As ToolStripMenuItem
    ''' <summary>
    ''' True only for the index whose tab is currently shown; this differs from ToolBt().Checked,
    ''' which the user can clear by clicking, so the handlers can tell a fresh selection from a
    ''' click on the active button.
    ''' </summary>
    Public ToolBL() As Boolean
    Dim Szt As Size
    Dim Pnt As Point
    ''' <summary>
    ''' Set only when the updater asks the program to quit, so FormClosing skips its save prompt.
    ''' </summary>
    Dim AUTO_SW As Boolean = False

    Public Sub New()
        InitializeComponent()

        Szt = New Size(960, 720)
        Pnt = New Point(1, ToolStrip2.Bottom)
        Me.Size = Szt
        ' Centres the 960 by 720 window on its screen, for example Left = 1920 / 2 - 960 / 2 = 480
        ' on a 1920-wide screen.
        Me.Left = CInt(Screen.GetBounds(Me).Width / 2 - Me.Width / 2)
        Me.Top = CInt(Screen.GetBounds(Me).Height / 2 - Me.Height / 2)

        Call Init_Include_Data()
        Call EQW.Init()

        ' ReDim with upper bound 2 gives three slots, one per child form and button.
        ReDim Tab_gm(2)
        ReDim ToolBt(2)
        ReDim ToolBL(2)
        ReDim ToolSt(2)

        ' The child forms' tab controls are moved onto this form; their data methods are still
        ' called on the child forms.
        Me.Controls.Add(FrmM_KhnJkn.Tab_C000)
        Me.Controls.Add(FrmM_EGFDat.Tab_C000)
        Me.Controls.Add(FrmM_EQWDat.Tab_C000)

        Tab_gm(0) = FrmM_KhnJkn.Tab_C000
        Tab_gm(1) = FrmM_EGFDat.Tab_C000
        Tab_gm(2) = FrmM_EQWDat.Tab_C000

        ToolBt(0) = Tool_Bt00
        ToolBt(1) = Tool_Bt01
        ToolBt(2) = Tool_Bt02

        ToolSt(0) = MenuItem_Input000
        ToolSt(1) = MenuItem_Input001
        ToolSt(2) = MenuItem_Input002

        Call Set_RecentFile(Me)
        SaveFileDialog1.AddExtension = True

        FrmM_KhnJkn.Set_Control()
        FrmM_EGFDat.Set_Control()
        FrmM_EQWDat.Set_Control()

        ' Every tab starts hidden and disabled with ToolBL false, so the first button checked
        ' later counts as a new selection; CheckOnClick lets the buttons toggle themselves.
        For I As Integer = 0 To Tab_gm.Length - 1
            Tab_gm(I).Location = Pnt
            Tab_gm(I).Enabled = False
            Tab_gm(I).Visible = False
            ToolBt(I).CheckOnClick = True
            ToolBL(I) = False
            For J As Integer = 0 To Tab_gm(I).TabCount - 1
                Tab_gm(I).TabPages(J).UseVisualStyleBackColor = False
                ' Turning off the visual style lets each page take the main form's back colour.
                Tab_gm(I).TabPages(J).BackColor = BackColor
            Next J
        Next I

        FrmM_EGFDat.Set_ToolTip(ToolTip1)
        FrmM_EQWDat.Set_ToolTip(ToolTip1)

        Call Set_HelpName()
        HlpEXE = FindExecutableFile("index.html")
        Call Save_HTML_EXEPATH_FILE(HlpEXE, STT_PATH)
    End Sub

    Private Sub ToolBL_Init()
        For I As Integer = 0 To Me.ToolBL.Length - 1
            Me.ToolBL(I) = False
        Next I
    End Sub

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' WebLicense用オブジェクトの生成
        g_WebLicense = New AECLicense2.Class1
        oSuperPro = New Superpro()

        g_UserName = GetRegValue("Software\AEC Applications\AECLicense2", "NAME")
        g_UserID = GetRegValue("Software\AEC Applications\AECLicense2\EQW_CR", "UID")
        g_PDC = GetRegWORD("Software\AEC Applications\AECLicense2\EQW_CR", "PDC")
        g_UserPass = GetRegValue("Software\AEC Applications\AECLicense2\EQW_CR", "PKEY")
        g_UserPcno = GetRegValue("Software\AEC Applications\AECLicense2", "PCNO")

        Chk_Protect_Attest(Me)
        Call GetRecentFile()
        MenuItem_NewVer.Checked = g_VerCheckFlag

        frmMainName = "L1地震動補正 Ver" & SYSTEM_VER & " - "

        STT_newName = frmMainName & "無題"
        Call File_Open_New(Me.Text, EQW, STT_newName)
        ' Checking button 1 fires its CheckedChanged handler, which shows tab 1 through
        ' Set_Tool_Bt_Click.
        ToolBt(1).Checked = True
    End Sub
    Private Sub MenuItem_Input000_Click(sender As Object, e As EventArgs) Handles _
            MenuItem_Input000.Click, _
            MenuItem_Input001.Click, _
            MenuItem_Input002.Click
        ' The index is the text from position 16 of the menu item name, so MenuItem_Input002 gives
        ' Val("02") = 2; checking the matching button then does the switch.
        Dim I As Integer = Val(Mid$(sender.name, 16))

        ToolBt(I).Checked = True
    End Sub
    Private Sub Tool_Bt00_CheckedChanged(sender As Object, e As EventArgs) Handles _
            Tool_Bt00.CheckedChanged, _
            Tool_Bt01.CheckedChanged, _
            Tool_Bt02.CheckedChanged
        ' From position 8, Tool_Bt02 yields "02", so I = 2.
        Dim I As Integer = Val(Mid$(CType(sender, ToolStripButton).Name, 8))

        ' Reacts to a button becoming checked, or to the active button (ToolBL true) being
        ' unchecked, which Set_Tool_Bt_Click undoes.
        If ToolBt(I).Checked OrElse ToolBL(I) Then
            Call Set_Tool_Bt_Click(I)
        End If
    End Sub
    Private Sub Set_Tool_Bt_Click(Index As Integer)
        ' Saves edits from the tab being left, since SelPtnB still points at it here.
        ChkEQWData()
        ' True only when the button is checked and ToolBL is false, meaning a newly chosen tab.
        If (ToolBt(Index).Checked And (ToolBt(Index).Checked = Not ToolBL(Index))) Then
            ToolBL(Index) = True
            For J As Integer = 0 To Me.Tab_gm.Length - 1
                Me.Tab_gm(J).Enabled = False
                Me.Tab_gm(J).Visible = False
                ' ToolBL(J) is cleared before Checked is set to False, so the CheckedChanged this
                ' raises finds both false and does nothing.
                If Index <> J Then
                    ToolBL(J) = False
                    ToolBt(J).Checked = False
                End If
            Next
            Me.Tab_gm(Index).Enabled = True
            Me.Tab_gm(Index).Visible = True
            Me.Tab_gm(Index).Focus()
            Call SetTabData(Index)
            Me.Tab_gm(Index).Enabled = True
            Me.Tab_gm(Index).Visible = True
            ' Later ChkEQWData calls read and compare this tab.
            SelPtnB = Index
        ElseIf Not ToolBt(Index).Checked And ToolBL(Index) Then
            ToolBt(Index).Checked = True
        End If
    End Sub
    Private Sub Tool_Bt10_Click(sender As Object, e As EventArgs)
        Dim iAns As MsgBoxResult

        iAns = MsgBox("サイト増幅特性、地震波形の補正処理をExcelファイル出力します。よろしいですか？", MsgBoxStyle.YesNo, "Excelファイル出力")


    End Sub
    ''' <summary>
    ''' Must run before anything that replaces or saves the data, or edits still sitting in the
    ''' shown tab's controls would be lost or left out of the dirty flag.
    ''' </summary>
    Public Sub ChkEQWData()
        GetTabData(SelPtnB)
        ChkTabData(SelPtnB)
    End Sub
    Private Sub ChkTabData(Index As Integer)
        Dim iChgf As Integer
        Select Case Index
            Case 1
                iChgf = FrmM_EGFDat.ChkTabData
            Case 2
                iChgf = FrmM_EQWDat.ChkTabData
            Case 0
        End Select
        ' Any nonzero result from the child form's check marks the document as changed; index 0
        ' never sets it.
        If iChgf Then
            FState.Dirty = True
        End If
    End Sub
    Private Sub GetTabData(Index As Integer)
        Select Case Index
            Case 0

            Case 1
                FrmM_EGFDat.GetTabData()
            Case 2
                FrmM_EQWDat.GetTabData()
        End Select
    End Sub
    Private Sub SetTabData(Index As Integer)
        Select Case Index
            Case 0
                FrmM_KhnJkn.SetTabData()
            Case 1
                FrmM_EGFDat.SetTabData()
            Case 2
                ' The EQW tab is filled using values taken from EQW's EGF and GFL members.
                FrmM_EQWDat.SetTabData(EQW.EGF.sw_Gfi, _
                                    EQW.GFL.Gfi.ng, _
                                    EQW.GFL.Gfs(0).ng, _
                                    EQW.GFL.Gf1(1).ng, _
                                    EQW.GFL.Gf3(1).ng, _
                                    EQW.GFL.Gf1(0).ng, _
                                    EQW.GFL.Gf3(0).ng)
        End Select
    End Sub
    Private Sub MenuItem_New_Click(sender As Object, e As EventArgs) Handles MenuItem_New.Click, _
        ToolStripButton00.Click
        Dim tmpReturnValue As Integer

        Call ChkEQWData()

        ' A return of 2 leaves everything unchanged; any other value resets the file state and
        ' shows tab 1 again.
        tmpReturnValue = File_Open_New(Me.Text, EQW, STT_newName)
        If tmpReturnValue <> 2 Then
            Call FState.Init()
            ' Clearing ToolBL makes tab 1 count as newly selected, so its controls are reloaded
            ' from the new data.
            Call ToolBL_Init()
            Me.Text = STT_newName
            ' If button 1 is already checked, setting Checked would raise no event, so the switch
            ' is called directly.
            If ToolBt(1).Checked Then
                Call Set_Tool_Bt_Click(1)
            Else
                ToolBt(1).Checked = True
            End If
        End If
    End Sub
    Private Sub MenuItem_Open_Click(sender As Object, e As EventArgs) Handles MenuItem_Open.Click, _
        ToolStripButton01.Click
        Dim tmpReturnValue As Integer

        ' File dialogs and relative paths then start from STT_PATH.
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        Call ToolBL_Init()
        Call ChkEQWData()
        tmpReturnValue = File_Open(Me.Text, "", EQW, 0)
        ' Only a return of 0 reloads the included data and refreshes tab 1.
        If tmpReturnValue = 0 Then
            Call Init_Include_Data()
            If ToolBt(1).Checked Then
                Call Set_Tool_Bt_Click(1)
            Else
                ToolBt(1).Checked = True
            End If
        End If
    End Sub
    Private Sub MenuItem_Save_Click(sender As Object, e As EventArgs) Handles MenuItem_Save.Click, _
        ToolStripButton02.Click
        Call ChkEQWData()
        Call File_Save(Me.Text, STT_newName, frmMainName)
    End Sub
    Private Sub MenuItem_SaveAs_Click(sender As Object, e As EventArgs) Handles MenuItem_SaveAs.Click
        Call ChkEQWData()
        Call File_SaveAs(Me.Text, STT_newName, frmMainName)
    End Sub
    Private Sub MenuItem_RecentFile00_Click(sender As Object, e As EventArgs) Handles _
            MenuItem_RecentFile00.Click, _
            MenuItem_RecentFile01.Click, _
            MenuItem_RecentFile02.Click, _
            MenuItem_RecentFile03.Click, _
            MenuItem_RecentFile04.Click
        Dim J, I As Integer
        Dim StrName As String


        Call ToolBL_Init()
        ' Position 20 of MenuItem_RecentFile03 starts "03", so I = 3.
        I = Val(Mid$(sender.name, 20))


        Call ChkEQWData()

        ChDrive(STT_PATH)
        ChDir(STT_PATH)

        ' A missing file is dropped from the list: its key is deleted and each later non-empty key
        ' moves down one, for example with I = 1 entries 2, 3 and 4 become 1, 2 and 3, then the
        ' menu is rebuilt.
        If Not System.IO.File.Exists(RecentFile(I).Text) Then
            Call AS_MSG(RecentFile(I).Text & "を開けません。移動または削除されている可能性があります", MsgBoxStyle.Critical, "読み込みエラー", Nothing)
            Call DeleteSetting("EQW_CRX", "Recent Files", "RecentFile" & I)
            For J = I + 1 To 4
                StrName = GetSetting("EQW_CRX", "Recent Files", "RecentFile" & J, "")
                If StrName <> "" Then
                    Call SaveSetting("EQW_CRX", "Recent Files", _
                            "RecentFile" & J - 1, StrName)
                    Call DeleteSetting("EQW_CRX", "Recent Files", "RecentFile" & J)
                End If
            Next J
            Call GetRecentFile()
            Exit Sub
        End If
        ' The return value is not checked here; tab 1 is refreshed either way.
        Call File_Open(Me.Text, RecentFile(I).Text, EQW, 1)
        If ToolBt(1).Checked Then
            Call Set_Tool_Bt_Click(1)
        Else
            ToolBt(1).Checked = True
        End If
    End Sub

    Private Sub MenuItem_Exit_Click(sender As Object, e As EventArgs) Handles MenuItem_Exit.Click
        Me.Close()
    End Sub
    Private Sub FrmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' Keeps the startup version-check choice for the next run.
        SaveSetting("EQW_CRX", "Settings", "VerCheckFlag", g_VerCheckFlag)

        Call GetRecentFile()
        ChDrive(STT_PATH)
        ChDir(STT_PATH)

        Dim ret As Boolean
        Dim ts As Long
        Dim Msg As String = ""

        ' Releases the license according to NetMode: mode 1 logs out through funLogout, while
        ' modes 2 and 99 act only when SP_MODE is positive.
        If (NetMode = 1) Then
            SP_MODE = funLogout()
        ElseIf (NetMode = 2 Or NetMode = 99) Then
            If SP_MODE > 0 Then
                If (NetMode = 2) Then
                    SP_MODE = g_WebLicense.logout(228, "WKYJ2", Srial_No, g_UserID, g_UserPass, g_UserName)
                    ' After logging out, a successful lock and hms check with ts below 600 writes
                    ' the NetKey file with "0"; otherwise, when logout returned 1, an existing
                    ' NetKey.DAT is deleted.
                    If g_WebLicense.lock(228, "WKYJ2", Srial_No, g_UserID, g_UserPass, g_UserName) Then
                        ret = g_WebLicense.hms(228, "WKYJ2", Srial_No, g_UserID, g_UserPass, g_UserName, ts, Msg, g_ModeFlag)
                        If ret = True And ts < 600 Then
                            Call NetKey_Create("0")               'netkey.datの作成
                        End If
                    ElseIf SP_MODE = 1 And Dir("NetKey.DAT") <> "" Then
                        Kill("NetKey.DAT")
                    End If
                Else
                    Call NetKey_Create(NetKey_Limit(ret))
                End If
            End If
        End If
    End Sub

    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Skipped after the updater's exit request, and when SP_MODE is -1.
        If AUTO_SW = False Then
            If SP_MODE <> -1 Then
                Call ChkEQWData()
                ' A SaveCheck result of 2 cancels closing; any other result lets it go on.
                If (CInt(SaveCheck(FState.Dirty)) = 2) Then
                    e.Cancel = True
                Else
                    e.Cancel = False
                End If
            End If
        End If

    End Sub


    Private Sub MenuItem_HelpM_Click(sender As Object, e As EventArgs) Handles _
        MenuItem_HelpM.Click, _
        ToolStripButton04.Click

        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        Dim f As String

        f = "操作説明.pdf"
        Dim ret As Integer
        ' The relative PDF name resolves against STT_PATH set just above; 5 is the show-window
        ' mode, and results of 31 or less mean the open failed.
        ret = ShellExecute(GetDesktopWindow, "open", f, Nothing, Nothing, 5)
        If ret <= 31 Then
            Call AS_MSG("pdfファイルに関連づけられたアプリケーションが見つかりません", MsgBoxStyle.Exclamation, "メッセージ", Nothing)
        End If
    End Sub

    Private Sub MenuItem_HelpN_Click(sender As Object, e As EventArgs) Handles MenuItem_HelpN.Click
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        Dim f As String
        f = "商品概説.pdf"
        Dim ret As Integer
        ret = ShellExecute(GetDesktopWindow, "open", f, Nothing, Nothing, 5)
        If ret <= 31 Then
            Call AS_MSG("pdfファイルに関連づけられたアプリケーションが見つかりません", MsgBoxStyle.Exclamation, "メッセージ", Nothing)
        End If
    End Sub

    Private Sub MenuItem_FAQ_Click(sender As Object, e As EventArgs) Handles MenuItem_FAQ.Click
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        ' Skips six lines of AutoVerUp.inf and uses the seventh as a web address.
        FileOpen(1, "AutoVerUp.inf", OpenMode.Input)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        Dim Mover As String = LineInput(1)
        FileClose(1)

        ' Swaps the page name in that address to reach the FAQ page.
        Mover = Mover.Replace("rireki.php", "faq.htm")

        Call ShellExecute(GetDesktopWindow, "open", Mover, Nothing, Nothing, 5)
    End Sub

    Private Sub MenuItem_HelpV_Click(sender As Object, e As EventArgs) Handles MenuItem_HelpV.Click
        frmAbout.ShowDialog()
    End Sub
    Private Sub MenuItem_User_Page_Click(sender As Object, e As EventArgs) Handles MenuItem_User_Page.Click
        Dim UserURL As String

        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        Dim ID As String = g_UserID
        Dim PASS As String = g_UserPass
        Dim VARURL As String = "?imp_Login_ID=" & Uri.EscapeDataString(ID & "") & "&imp_PassWord=" & Uri.EscapeDataString(PASS & "") & "&auto"
        ' When either the ID or the password is empty the query is left out and the plain login
        ' page opens.
        If ID = "" Or PASS = "" Then
            VARURL = ""
        End If

        UserURL = "https://license.vendor.example/user/login.jsp" & VARURL
        Call ShellExecute(GetDesktopWindow, "open", UserURL, Nothing, Nothing, 5)
    End Sub

    Private Sub MenuItem_RevRec_Click(sender As Object, e As EventArgs) Handles MenuItem_RevRec.Click
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        FileOpen(1, "AutoVerUp.inf", OpenMode.Input)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        LineInput(1)
        ' The seventh line of AutoVerUp.inf is opened unchanged.
        Dim NewVerURL As String = LineInput(1)
        FileClose(1)
        Call ShellExecute(GetDesktopWindow, "open", NewVerURL, Nothing, Nothing, 5)
    End Sub

    Private Sub MenuItem_Update_Click(sender As Object, e As EventArgs) Handles MenuItem_Update.Click
        ChDrive(STT_PATH)
        ChDir(STT_PATH)

        ' Offers to save first; if the user cancels (result 2), the updater is not started.
        If SP_MODE <> -1 Then
            Call ChkEQWData()
            If (CInt(SaveCheck(FState.Dirty)) = 2) Then
                Exit Sub
            End If
        End If
        Dim p As Process = Process.Start("AutoVerUp.exe")
        ' Blocks the UI until the updater exits.
        p.WaitForExit()
        If p.ExitCode = 0 Then
            p.Close()
            p.Dispose()
        ElseIf p.ExitCode = 259 Then
        ElseIf p.ExitCode = 3 Then
            p.Close()
            p.Dispose()
            AUTO_SW = True
            Application.Exit()
            End
        Else
            p.Close()
            p.Dispose()

        End If
    End Sub
    ''' <summary>
    ''' The new value is written to the settings when the form closes.
    ''' </summary>
    Private Sub MenuItem_NewVer_Click(sender As Object, e As EventArgs) Handles MenuItem_NewVer.Click
        If g_VerCheckFlag = True Then
            g_VerCheckFlag = False
        Else
            g_VerCheckFlag = True
        End If
        MenuItem_NewVer.Checked = g_VerCheckFlag
    End Sub

    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' The splash form is released once the main window is on screen.
        frmSplash.Dispose()
        ' 起動時に最新バージョンをチェック: the same check as ヘルプ → 最新バージョンの確認.
        If g_VerCheckFlag Then Call MenuItem_Update_Click(sender, e)
    End Sub

End Class
