Imports EQW_CRX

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
End Class
