Imports EQW_CRX
Imports System.Linq
Imports Microsoft.Win32

''' <summary>
''' The ヘルプ menu, the toolbar's 操作説明書 and the tabs' help buttons. A recording xdg-open put
''' first on PATH shows what the shell32 stand-in (and HlpEXE, found through FindExecutable's
''' stand-in) was handed; the AutoVerUp.exe stand-in ends with the code in AUTOVERUP_EXIT.
''' </summary>
<Collection("Program")>
Public Class HelpTests
    ''' <summary>
    ''' Path of the file the recording xdg-open appends to; WithViewer sets it for each run and
    ''' Opened reads it.
    ''' </summary>
    Private Log As String

    ''' <summary>Starts the program with a recording xdg-open first on PATH and runs body.</summary>
    Private Sub WithViewer(ByVal body As Action(Of FrmMain))
        ' A new folder named by a fresh GUID, so one run's log and script are not mixed with
        ' another's; the Finally block deletes it.
        Dim bin As String = Path.Combine(Path.GetTempPath(), "eqwcrx-help-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(bin)
        Log = Path.Combine(bin, "opened.txt")
        ' The script appends all its arguments as one line per call, so each file or URL handed to
        ' the viewer becomes one line of Log; the single quotes keep a path with spaces whole.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s\n' ""$*"" >> '" & Log & "'" & vbLf)
        ' WaitForExit makes sure the script is executable before the program can start it.
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting bin first makes this xdg-open the one found, so nothing opens for real; the
        ' Finally block restores PATH even when body throws.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
        Try
            ' body gets the started main form, and the form is closed after body returns so the
            ' next start begins fresh.
            RunSta(Sub()
                       Dim main As FrmMain = StartMain()
                       body(main)
                       main.Close()
                   End Sub)
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Directory.Delete(bin, True)
        End Try
    End Sub

    ''' <summary>What xdg-open was handed so far (it runs detached: waits for count lines).</summary>
    Private Function Opened(ByVal count As Integer) As String()
        ' Polls at most 100 times at 50 ms, about five seconds, because the viewer is started
        ' without waiting; a caller that expects no further line, such as Opened(5) answered by
        ' four lines, waits the whole time.
        For i As Integer = 1 To 100
            If File.Exists(Log) AndAlso File.ReadAllLines(Log).Length >= count Then Exit For
            Threading.Thread.Sleep(50)
        Next
        ' An empty array when the script never ran, so length checks still work.
        Return If(File.Exists(Log), File.ReadAllLines(Log), New String() {})
    End Function

    <Fact>
    Public Sub ManualAndOverview_OpenThePdfs_TabHelpAtItsPage_MissingPdfIsReported()
        ' Manual from the menu and from the toolbar, overview from the menu, and the first tab's
        ' help button: four opens, with the manual twice as a plain path.
        WithViewer(
            Sub(main)
                main.MenuItem_HelpM.PerformClick()
                main.MenuItem_HelpN.PerformClick()
                main.ToolStripButton04.PerformClick()
                Global.EQW_CRX.My.MyProject.Forms.FrmM_EGFDat.Bt_Help00.PerformClick()
                Dim seen As String() = Opened(4)
                Assert.Equal(4, seen.Length)
                Assert.Equal(2, seen.Count(Function(s) s = STT_PATH & "/操作説明.pdf"))
                Assert.Contains(STT_PATH & "/商品概説.pdf", seen)
                ' The tab's help button hands the viewer a file URL at the page.
                Assert.Contains("file:///" & STT_PATH & "/操作説明.pdf#page=23", seen)
                ' While all the PDFs exist, no box titled メッセージ appears.
                Assert.Empty(BoxTitles.Where(Function(t) t = "メッセージ"))

                ' A PDF that can't be opened: the message, and nothing handed to the viewer.
                Dim pdf As String = Path.Combine(STT_PATH, "商品概説.pdf")
                ' The PDF is moved aside only for this one click and moved back in Finally, so
                ' later tests still find it even if the click throws.
                File.Move(pdf, pdf & ".away")
                Try
                    main.MenuItem_HelpN.PerformClick()
                Finally
                    File.Move(pdf & ".away", pdf)
                End Try
                Assert.Contains("メッセージ", BoxTitles)
                ' Opened(5) waits the full polling time and must still find only the four earlier
                ' lines.
                Assert.Equal(4, Opened(5).Length)
            End Sub)
    End Sub

    <Fact>
    Public Sub FaqAndRevisionHistory_OpenLine7OfAutoVerUpInf()
        ' The shipped file points at this machine.
        Dim inf As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AutoVerUp.inf")
        ' The exact bytes are kept so that Finally can restore the shipped file unchanged.
        Dim original As Byte() = File.ReadAllBytes(inf)
        Dim shipped As String() = File.ReadAllLines(inf)
        Assert.Equal(7, shipped.Length)
        ' The seventh line of the shipped file holds a URL on the local machine.
        Assert.StartsWith("http://127.0.0.1/", shipped(6))
        ' Line 7 is the one read, whatever the lines around it hold.
        File.WriteAllLines(inf, {"1", "2", "http://127.0.0.1/3/rireki.php", "4", "5", "6",
                                 "http://127.0.0.1:8080/eqw/rireki.php", "http://127.0.0.1/8/rireki.php"})
        Try
            WithViewer(
                Sub(main)
                    main.MenuItem_FAQ.PerformClick()
                    Assert.Equal({"http://127.0.0.1:8080/eqw/faq.htm"}, Opened(1))
                    main.MenuItem_RevRec.PerformClick()
                    Assert.Equal("http://127.0.0.1:8080/eqw/rireki.php", Opened(2).Last())
                End Sub)
        Finally
            File.WriteAllBytes(inf, original)
        End Try
    End Sub

    <Fact>
    Public Sub UserPage_EscapesIdAndPassword_NoQueryWhenEitherIsEmpty()
        ' The login page that every case below is compared against.
        Const Login As String = "https://license.vendor.example/user/login.jsp"
        WithViewer(
            Sub(main)
                Try
                    ' @, &, space, = and ? each become their %XX form (%40, %26, %20, %3D, %3F),
                    ' and &auto closes the query.
                    g_UserID = "user@01" : g_UserPass = "AB&C 12=?"
                    main.MenuItem_User_Page.PerformClick()
                    Assert.Equal(Login & "?imp_Login_ID=user%4001&imp_PassWord=AB%26C%2012%3D%3F&auto", Opened(1).Last())
                    ' An empty key drops the whole query, not only the password.
                    g_UserPass = ""
                    main.MenuItem_User_Page.PerformClick()
                    Assert.Equal(Login, Opened(2).Last())
                    ' An ID of Nothing behaves like an empty ID.
                    g_UserID = Nothing : g_UserPass = "K"
                    main.MenuItem_User_Page.PerformClick()
                    Assert.Equal(Login, Opened(3).Last())
                Finally
                    ' These are module-level globals, so they are cleared here for the tests that
                    ' follow.
                    g_UserID = "" : g_UserPass = ""
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub UpdateCheck_ExitCodes0And1_KeepTheProgramOpen()
        ' AUTOVERUP_EXIT sets the exit code of the AutoVerUp.exe that the menu runs and waits for;
        ' codes 0 and 1 must leave the form open.
        RunSta(
            Sub()
                Dim main As FrmMain = StartMain()
                Try
                    For Each code As String In {"0", "1"}
                        Environment.SetEnvironmentVariable("AUTOVERUP_EXIT", code)
                        main.MenuItem_Update.PerformClick()
                        Assert.False(main.IsDisposed)
                    Next
                Finally
                    ' Cleared so that no later start inherits an exit code.
                    Environment.SetEnvironmentVariable("AUTOVERUP_EXIT", Nothing)
                End Try
                main.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub CheckAtStart_TogglesTheMark_KeptAcrossRestarts()
        ' before carries g_VerCheckFlag from the first start into the second.
        Dim before As Boolean
        RunSta(Sub()
                   Dim main As FrmMain = StartMain()
                   before = g_VerCheckFlag
                   Assert.Equal(before, main.MenuItem_NewVer.Checked)
                   main.MenuItem_NewVer.PerformClick()
                   Assert.Equal(Not before, main.MenuItem_NewVer.Checked)
                   main.Close()
               End Sub)
        ' The second start must read the toggled value back; its click flips the setting again, so
        ' it ends as it began.
        RunSta(Sub()
                   Dim main As FrmMain = StartMain()
                   Assert.Equal(Not before, main.MenuItem_NewVer.Checked)
                   main.MenuItem_NewVer.PerformClick()
                   main.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub VersionDialog_RegistersTheUser_EvaluationModeStays()
        ' Removing the whole tree makes the start unregistered; False means no error is raised
        ' when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree("Software\AEC Applications", False)
        Try
            RunSta(
                Sub()
                    Dim main As FrmMain = StartMain()
                    Dim about As frmAbout = Global.EQW_CRX.My.MyProject.Forms.frmAbout
                    about.Show()
                    Pump(2)
                    Assert.Equal("バージョン " & SYSTEM_VER, about.LblVersion.Text)
                    Assert.Equal("登録ユーザー：（未登録）", about.LblUser.Text)

                    ' An empty field: the message, nothing stored.
                    about.Txt_Name.Text = "登録 太郎" : about.Txt_ID.Text = "u01" : about.Txt_Key.Text = " "
                    ' A key of one space trims to empty, so the click stops at the message before
                    ' any registry write, as the empty UID shows.
                    about.Btn_Regist.PerformClick()
                    Assert.Contains("ユーザー登録", BoxTitles)
                    Assert.Equal("", GetRegValue(RegKeyApp, "UID"))

                    ' Cleared so the following checks see only the titles from the successful
                    ' click.
                    BoxTitles.Clear()
                    about.Txt_Key.Text = "K-1"
                    about.Btn_Regist.PerformClick()
                    Assert.Equal("登録 太郎", GetRegValue(RegKeyUser, "NAME"))
                    Assert.Equal("K-1", GetRegValue(RegKeyApp, "PKEY"))
                    ' The licence was checked again and refused: still evaluation mode.
                    Assert.Equal(2, NetMode)
                    ' With an ID and key set, NetMode is 2; the web licence refuses, so SP_MODE
                    ' stays -1, the 評価版 box shows, LblMode is visible and Save stays disabled.
                    Assert.Equal(-1, SP_MODE)
                    Assert.Contains("評価版", BoxTitles)
                    Assert.Equal("登録ユーザー：登録 太郎", about.LblUser.Text)
                    Assert.True(about.LblMode.Visible)
                    Assert.False(main.MenuItem_Save.Enabled)
                    about.Close()
                    main.Close()
                End Sub)
            ' The next start reads the registration and stays in evaluation mode.
            RunSta(Sub()
                       Dim main As FrmMain = StartMain()
                       Assert.Equal("u01", g_UserID)
                       Assert.Equal(-1, SP_MODE)
                       main.Close()
                   End Sub)
        Finally
            ' Cleanup in Finally, together with the globals, so the registration does not carry
            ' into other tests.
            Registry.CurrentUser.DeleteSubKeyTree("Software\AEC Applications", False)
            g_UserName = "" : g_UserID = "" : g_UserPass = ""
        End Try
    End Sub
End Class
