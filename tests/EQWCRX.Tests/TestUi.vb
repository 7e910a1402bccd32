Imports System.Threading
Imports System.Linq
Imports EQW_CRX

''' <summary>
''' Shared by the program's tests: runs a body on its own STA thread (My.Forms' default instances
''' are per thread, so each test gets fresh forms), answers the message boxes, and starts the
''' main window the way My application does. Run under Xvfb with MONO_IOMAP=all.
''' </summary>
Public Module TestUi
    ''' <summary>Titles of the boxes answered so far (AS_MSG and MsgBox).</summary>
    Public BoxTitles As New List(Of String)
    ''' <summary>The answer the next boxes get.</summary>
    Public BoxAnswer As MsgBoxResult = MsgBoxResult.Ok

    Public Sub RunSta(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim t As New Thread(
            Sub()
                BoxTitles.Clear()
                AS_MSGBOX.AS_MsgBox.Answer = Function(prompt, buttons, title)
                                                 BoxTitles.Add(title)
                                                 Return BoxAnswer
                                             End Function
                ' MsgBox boxes are real modal forms: a timer on this thread, which ticks inside
                ' their modal loop, answers them.
                Dim answerer As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler answerer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If f.Modal Then
                                BoxTitles.Add(f.Text)
                                f.DialogResult = CType(BoxAnswer, DialogResult)
                                f.Close()
                            End If
                        Next
                    End Sub
                answerer.Start()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                Finally
                    answerer.Stop()
                    AS_MSGBOX.AS_MsgBox.Answer = Nothing
                    BoxAnswer = MsgBoxResult.Ok
                End Try
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(180000), "the test did not finish (a hidden modal box?)")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>The start: the settings, then the main form shown and loaded.</summary>
    Public Function StartMain() As FrmMain
        ' A new process starts with unchanged data; module globals outlive the previous test.
        FState.Dirty = False
        Call StartUp.Set_StartUp()
        Dim main As FrmMain = Global.EQW_CRX.My.MyProject.Forms.FrmMain
        main.Show()
        Pump()
        Return main
    End Function

    ''' <summary>Lets the forms handle their pending messages.</summary>
    Public Sub Pump(Optional ByVal times As Integer = 20)
        For i As Integer = 1 To times
            Application.DoEvents()
            Thread.Sleep(50)
        Next
    End Sub

    ''' <summary>Waits for the window whose title starts with title (xwininfo reads the UTF-8 titles
    ''' that xdotool's search misreads) and hands it the xdotool commands.</summary>
    Public Sub Keys(ByVal title As String, ByVal commands As String)
        Dim id As Text.RegularExpressions.Match = Nothing
        For i As Integer = 1 To 120
            Dim psi As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using x As Process = Process.Start(psi)
                id = Text.RegularExpressions.Regex.Match(x.StandardOutput.ReadToEnd(), "(0x[0-9a-f]+) """ & title)
                x.WaitForExit()
            End Using
            If id.Success Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(id.Success, title & " did not appear")
        Threading.Thread.Sleep(1000)
        Process.Start("xdotool", "windowfocus " & id.Groups(1).Value & " " & commands).WaitForExit()
    End Sub
End Module
