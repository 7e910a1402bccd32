Imports System.Threading
Imports System.Linq
Imports EQW_CRX

''' <summary>
''' The program's start path: the start-up settings, then the main form (My.Forms' FrmMain, as
''' My application creates it) shown and loaded, with its message boxes answered here. Run under
''' Xvfb with MONO_IOMAP=all (xvfb-run -a dotnet test ...).
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsSiteTab_InEvaluationMode()
        Dim failure As Exception = Nothing
        Dim t As New Thread(
            Sub()
                Try
                    Run_Start()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        ' The forms and My.Forms' default instances live on this one STA thread.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(120000), "the start did not finish (a hidden modal box?)")
        If failure IsNot Nothing Then
            Throw New Exception("start failed", failure)
        End If
    End Sub

    Private Sub Run_Start()
        Dim titles As New List(Of String)

        ' AS_MSG boxes (the Excel notice) are answered through the stand-in's hook.
        AS_MSGBOX.AS_MsgBox.Answer = Function(prompt, buttons, title)
                                         titles.Add(title)
                                         Return MsgBoxResult.Ok
                                     End Function
        ' MsgBox boxes (the evaluation-mode notice) are real modal forms: a timer on this thread,
        ' which ticks inside their modal loop, answers them with OK.
        Dim answerer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler answerer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.Modal Then
                        titles.Add(f.Text)
                        f.DialogResult = DialogResult.OK
                        f.Close()
                    End If
                Next
            End Sub
        answerer.Start()
        Try
            Call StartUp.Set_StartUp()
            Assert.Equal(IO.File.ReadAllLines(IO.Path.Combine(STT_PATH, "SYSVER.DAT"))(0), SYSTEM_VER)
            Assert.True(IO.Directory.Exists(STT_CPATH))

            Dim main As FrmMain = Global.EQW_CRX.My.MyProject.Forms.FrmMain
            main.Show()
            For i As Integer = 1 To 20
                Application.DoEvents()
                Thread.Sleep(50)
            Next

            ' Evaluation mode: both notices were shown, the licence stand-ins refused.
            Assert.Equal(-1, SP_MODE)
            Assert.Contains("評価版", titles)
            Assert.Contains("Excel未検出", titles)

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
            Application.DoEvents()
            Assert.True(main.IsDisposed OrElse Not main.Visible)
        Finally
            answerer.Stop()
            AS_MSGBOX.AS_MsgBox.Answer = Nothing
        End Try
    End Sub
End Class
