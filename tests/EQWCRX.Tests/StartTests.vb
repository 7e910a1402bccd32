Imports EQW_CRX
Imports Microsoft.Win32

''' <summary>
''' The program's start path: the start-up settings, then the main form (My.Forms' FrmMain, as
''' My application creates it) shown and loaded, with its message boxes answered by TestUi.
''' </summary>
<Collection("Program")>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsSiteTab_InEvaluationMode()
        RunSta(
            Sub()
                Dim main As FrmMain = StartMain()
                Assert.Equal(IO.File.ReadAllLines(IO.Path.Combine(STT_PATH, "SYSVER.DAT"))(0), SYSTEM_VER)
                Assert.True(IO.Directory.Exists(STT_CPATH))

                ' Evaluation mode: both notices were shown, the licence stand-ins refused.
                Assert.Equal(-1, SP_MODE)
                Assert.Contains("評価版", BoxTitles)
                Assert.Contains("Excel未検出", BoxTitles)

                ' The サイト特性 tab is the one shown, with its tool button checked.
                Assert.True(main.ToolBt(1).Checked)
                Assert.True(Global.EQW_CRX.My.MyProject.Forms.FrmM_EGFDat.Tab_C000.Visible)
                Assert.False(Global.EQW_CRX.My.MyProject.Forms.FrmM_KhnJkn.Tab_C000.Visible)
                Assert.False(Global.EQW_CRX.My.MyProject.Forms.FrmM_EQWDat.Tab_C000.Visible)
                Assert.Equal("L1地震動補正 Ver" & SYSTEM_VER & " - 無題", main.Text)

                ' Save and Save As stay disabled in evaluation mode; New, Open and Exit do not.
                Assert.False(main.MenuItem_Save.Enabled)
                Assert.False(main.MenuItem_SaveAs.Enabled)
                Assert.True(main.MenuItem_New.Enabled)
                Assert.True(main.MenuItem_Open.Enabled)

                ' File → 終了 closes the window (no save prompt in evaluation mode).
                main.MenuItem_Exit.PerformClick()
                Pump(1)
                Assert.True(main.IsDisposed OrElse Not main.Visible)
            End Sub)
    End Sub

    ''' <summary>
    ''' 起動時に最新バージョンをチェック: on, the start runs the updater once the main window is up;
    ''' off, it does not, and ヘルプ → 最新バージョンの確認 runs it. Exit code 3 ends the process (End)
    ''' without a prompt, so the program runs as its own process here, driven through its window.
    ''' </summary>
    <Fact>
    Public Sub UpdateCheck_RunsAtStartOnlyWhenTheOptionIsOn_ExitCode3EndsTheProgram()
        Try
            For Each isOn As Boolean In {True, False}
                SetCheckAtStart(isOn)
                Dim psi As New ProcessStartInfo("mono", "EQWCRX.exe") With {
                    .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
                    .UseShellExecute = False, .RedirectStandardOutput = True}
                psi.EnvironmentVariables("AUTOVERUP_EXIT") = "3"
                Using p As Process = Process.Start(psi)
                    Dim output = p.StandardOutput.ReadToEndAsync()
                    Try
                        Keys("評価版", "key Return")
                        Keys("Excel未検出", "key Return")
                        If Not isOn Then
                            Keys("L1地震動補正 Ver", "sleep 2")
                            Assert.False(p.HasExited, "the start ran the update check with the option off")
                            Keys("L1地震動補正 Ver", "key alt+h sleep 1 key u")
                        End If
                        Assert.True(p.WaitForExit(60000), "the program did not end")
                    Finally
                        If Not p.HasExited Then p.Kill()
                    End Try
                    Assert.Equal(0, p.ExitCode)
                    Assert.Single(Text.RegularExpressions.Regex.Matches(output.Result, "AutoVerUp stand-in.*exit code 3"))
                End Using
            Next
        Finally
            SetCheckAtStart(True)
        End Try
    End Sub

    ''' <summary>Stores the option where the next start reads it (Mono writes settings later unless flushed).</summary>
    Private Shared Sub SetCheckAtStart(ByVal isOn As Boolean)
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\EQW_CRX\Settings")
            k.SetValue("VerCheckFlag", CStr(isOn))
            k.Flush()
        End Using
    End Sub
End Class
