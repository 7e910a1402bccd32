Imports System.IO.Compression
Imports System.Linq
Imports System.Reflection
Imports EQW_CRX

''' <summary>Project files. Save, Save As and the recent items are disabled in evaluation
''' mode, so their code is called directly.</summary>
<Collection("Program")>
Public Class ProjectFileTests
    Implements IDisposable
    ''' <summary>
    ''' Short access to the program's default form instances.
    ''' </summary>
    Private Shared Function F() As Global.EQW_CRX.My.MyProject.MyForms
        Return Global.EQW_CRX.My.MyProject.Forms
    End Function

    ''' <summary>
    ''' One temp folder shared by every test; the constructor creates it and Dispose empties it.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "eqw-pf")

    Private Shared Function P(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>
    ''' xUnit builds the class anew for each test, so this runs before every test; the Try ignores
    ''' the error raised when no recent-file section exists.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        Try : DeleteSetting("EQW_CRX", "Recent Files") : Catch : End Try
        FState.Init()                          ' a changed flag left over would make the start ask to save
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes only the files, so the folder stays for the next test; FState is reset again
        ' afterwards.
        Array.ForEach(Directory.GetFiles(Dir), AddressOf File.Delete) : FState.Init()
    End Sub

    ''' <summary>
    ''' A header line, then 8192 rows of x,y: x runs up to 50 (i = 8192 gives 50.000000) and y = 1 +
    ''' scale·sin²(i/700), so each scale gives a distinct curve.
    ''' </summary>
    Private Function Curve(name As String, scale As Double) As String
        File.WriteAllLines(P(name), {"curve"}.Concat(Enumerable.Range(1, 8192).Select(
            Function(i) (i * 50.0 / 8192).ToString("0.000000") & "," & (1 + scale * Math.Sin(i / 700.0) ^ 2).ToString("0.000000"))))
        Return P(name)
    End Function

    ''' <summary>Types a name into the dialog's next showing and presses Save/Open; with no name it
    ''' presses Cancel once the dialog runs (pressed as it shows, Mono keeps the last result). It
    ''' starts in Dir: Mono's dialog refuses to save while sitting in a folder that is gone.</summary>
    Private Shared Sub Answer(dlg As CommonDialog, name As String)
        ' All three program folders are set, whichever one the dialog starts in.
        STT_FPATH = Dir : STT_GPATH = Dir : STT_JPATH = Dir
        ' The dialog's private form field is read by reflection, so the handler can wait for that
        ' form to become visible.
        Dim form = CType(GetType(CommonDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), Form)
        Dim h As EventHandler = Nothing
        h = Sub()
                If Not form.Visible Then Return
                ' The handler removes itself at the first showing, so it answers only one dialog.
                RemoveHandler form.VisibleChanged, h
                Dim all = AllControls(form)
                If name Is Nothing Then form.BeginInvoke(Sub() Click(all.OfType(Of Button)().First(Function(b) b.Text = "Cancel"))) : Return
                ' The editable combo box is the file-name field.
                all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
                Click(all.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open"))
            End Sub
        AddHandler form.VisibleChanged, h
    End Sub

    ''' <summary>A click, also before Mono counts the button as selectable.</summary>
    Private Shared Sub Click(b As Button)
        ' Calls the protected OnClick by reflection, which raises Click without going through
        ' PerformClick's checks.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(b, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' A depth-first list of every control below c.
    ''' </summary>
    Private Shared Function AllControls(c As Control) As List(Of Control)
        Dim l As New List(Of Control)
        For Each x As Control In c.Controls
            l.Add(x) : l.AddRange(AllControls(x))
        Next
        Return l
    End Function

    ''' <summary>A tab's button clicked on its page, the file chosen in the dialog.</summary>
    Private Shared Sub Press(b As Button, file As String)
        Dim c = b.Parent
        ' Walks up to the TabPage that holds the button and selects it, so the page is showing
        ' when the button is clicked.
        Do Until TypeOf c Is TabPage : c = c.Parent : Loop
        CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
        Pump(2)
        ' The answer is armed before the click, because the button opens OpenFileDialog1.
        Answer(F.FrmMain.OpenFileDialog1, file)
        Click(b) : Pump(2)
    End Sub

    ''' <summary>Every number EQW_Data.txt holds.</summary>
    Private Shared Function Fields(x As EQW_Data) As Integer()
        ' The three arrays come first, then sw_Gfi, Vl_Gfs and the two EWv switches; the expected
        ' arrays in the tests follow this order.
        Return x.EGF.Pk_Gfs.Concat(x.EGF.PkgGfs).Concat(x.EGF.GphGfs).Concat({x.EGF.sw_Gfi, x.EGF.Vl_Gfs, x.EWv.sw_Gfs, x.EWv.sw_Gft}).ToArray()
    End Function

    Private Shared Function Recent(main As FrmMain) As String()
        ' Only Available items count, read in menu order 01 to 04.
        Return {main.MenuItem_RecentFile01, main.MenuItem_RecentFile02, main.MenuItem_RecentFile03, main.MenuItem_RecentFile04} _
            .Where(Function(m) m.Available).Select(Function(m) m.Text).ToArray()
    End Function

    Private Shared Sub ClickRecent(main As FrmMain, item As ToolStripMenuItem)
        ' The handler is private, so it is invoked by reflection with the item as sender.
        GetType(FrmMain).GetMethod("MenuItem_RecentFile00_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, {item, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub New_AsksWhenChanged_ClearsWorkFiles_TitleUntitled()
        RunSta(Sub()
            Dim main = StartMain()
            ' Work files, an odd title, CHK_SYS_VER 0 and the changed flag give New something to
            ' either keep or clear.
            File.WriteAllText(STT_CPATH & "/EQW_Data.txt", "x") : File.WriteAllText(STT_CPATH & "/Gfi_gfd0.csv", "x")
            main.Text = frmMainName & "old" : CHK_SYS_VER = 0 : FState.Dirty = True

            ' Cancel to the save question must keep the title and the work files.
            BoxAnswer = MsgBoxResult.Cancel
            main.MenuItem_New.PerformClick()
            Assert.Contains("保存確認", BoxTitles)
            Assert.Equal(frmMainName & "old", main.Text)
            Assert.True(File.Exists(STT_CPATH & "/Gfi_gfd0.csv"))

            ' No discards the changes: the work folder is emptied, the title becomes untitled, the
            ' first tab shows and the flag is cleared.
            BoxAnswer = MsgBoxResult.No
            main.MenuItem_New.PerformClick()
            Assert.Equal(STT_newName, main.Text)
            Assert.Empty(Directory.GetFiles(STT_CPATH))
            Assert.Equal(11000, CHK_SYS_VER)   ' New_File.nqw was read
            Assert.True(F.FrmM_EGFDat.Tab_C000.Visible And Not FState.Dirty)
        End Sub)
    End Sub

    <Fact>
    Public Sub SaveAs_New_Open_GivesEveryCurveWaveAndSettingBack()
        ' Four curves with different scales, so a mix-up between any two of them shows.
        Dim gfi = Curve("gfi.csv", 3), efc = Curve("efc.csv", 1), hv1 = Curve("hv1.csv", 2), hv2 = Curve("hv2.csv", 1.5)
        Dim gft = Curve("gft.csv", 4), wv = P("wave.csv")
        ' The wave is 3000 samples of 80·sin(i/20).
        File.WriteAllLines(wv, {"wave"}.Concat(Enumerable.Range(0, 3000).Select(Function(i) (80 * Math.Sin(i / 20.0)).ToString("0.000000"))))
        RunSta(Sub()
            Dim main = StartMain()
            Dim g = F.FrmM_EGFDat, q = F.FrmM_EQWDat
            Press(g.Btn_gm000, gfi) : Press(g.Btn_gm001, efc)
            ' Opt_gm001 and Chk_gm031 on, Chk_gm032 off, and Opt_gm014 on the second tab: settings
            ' that must come back after Open.
            g.Opt_gm001.Checked = True
            Press(g.Btn_gm002, hv1) : Press(g.Btn_gm003, hv2)
            g.Chk_gm031.Checked = True : g.Chk_gm032.Checked = False
            main.ToolBt(2).PerformClick() : Pump()
            q.Opt_gm014.Checked = True
            Press(q.Btn_gm001, gft) : Press(q.Btn_gm010, wv)
            ' ChkEQWData takes the tabs' edits into EQW before the copy is made.
            main.ChkEQWData()
            Dim before As New EQW_Data : before.Init()               ' a deep copy: New overwrites arrays in place
            before.EGF.Copy(EQW.EGF) : before.EWv.Copy(EQW.EWv) : before.GFL.Copy(EQW.GFL) : before.JWL.Copy(EQW.JWL)

            ' The name is given without an extension; the saved file is proj.eqw.
            Answer(F.FrmMain.SaveFileDialog1, P("proj"))
            Assert.Equal(1, File_SaveAs(main.Text, STT_newName, frmMainName))
            Dim proj = P("proj.eqw")
            Assert.Equal(frmMainName & "proj", main.Text)
            Assert.Equal({proj}, Recent(main))
            Using z = ZipFile.OpenRead(proj)
                ' Every expected entry, meaning the curve files Set_Gf_FileName gives for indices
                ' 0, 1, 3, 4, 5, 7, 9 and 10 plus the data and wave files, must be in the zip;
                ' extra entries are allowed.
                Assert.Empty({0, 1, 3, 4, 5, 7, 9, 10}.Select(Function(i) Set_Gf_FileName(i)).Concat({"EQW_Data.txt", "Wvs_L1wv.csv"}) _
                    .Except(z.Entries.Select(Function(e) e.Name)))
            End Using

            main.MenuItem_New.PerformClick()
            Answer(F.FrmMain.OpenFileDialog1, proj)
            ' New first clears everything, so anything found afterwards came from the project
            ' file.
            main.MenuItem_Open.PerformClick() : Pump()

            Assert.Equal(frmMainName & "proj", main.Text)
            Assert.Equal(Fields(before), Fields(EQW))
            Assert.Equal({1, 4}, {EQW.EGF.sw_Gfi, EQW.EWv.sw_Gft})
            ' hv2 and hv1 come back in the third and fourth slots, and the fifth is empty; s & ""
            ' turns Nothing into "".
            Assert.Equal({gfi, efc, hv2, hv1, ""}, EQW.EGF.I_Data_File_Path.Select(Function(s) s & "").ToArray())
            Assert.Equal({"", gft, wv}, EQW.EWv.I_Data_File_Path.Select(Function(s) s & "").ToArray())
            Dim cv = Function(x As EQW_Data) {x.GFL.Gfi, x.GFL.EFc(0), x.GFL.Gfs(0), x.GFL.Gfs(1), x.GFL.Gfs(2), x.GFL.Gf1(0), x.JWL.Gfs, x.JWL.Gft}
            For i = 0 To 7
                ' Each curve must have 8192 points, and Data_Chk returning False against the copy
                ' means it is unchanged.
                Assert.Equal(8192, cv(EQW)(i).ng) : Assert.False(cv(before)(i).Data_Chk(cv(EQW)(i)))
            Next
            Assert.Equal(3000, EQW.JWL.Jws.ng) : Assert.False(before.JWL.Jws.Data_Chk(EQW.JWL.Jws))
            ' Ex_Gfi and Ex_Wvs are 1 and Ex_Wvt is 0.
            Assert.Equal({1, 1, 0}, {EQW.EGx.Ex_Gfi, EQW.EWx.Ex_Wvs, EQW.EWx.Ex_Wvt})

            ' The tabs show it, and looking at them changes nothing.
            Assert.True(g.Opt_gm001.Checked) : Assert.True(g.Chk_gm031.Checked)
            main.MenuItem_Input000.PerformClick() : Pump()
            Assert.Equal({gfi, wv}, {F.FrmM_KhnJkn.Txt_gm000.Text, F.FrmM_KhnJkn.Txt_gm012.Text})
            main.ToolBt(2).PerformClick() : Pump()
            Assert.True(q.Opt_gm014.Checked)
            main.ToolBt(1).PerformClick() : Pump()
            ' Switching tabs takes edits back, so the flag still being clear shows that the
            ' project was shown unchanged.
            Assert.False(FState.Dirty)

            Answer(F.FrmMain.OpenFileDialog1, Nothing)              ' a cancelled Open keeps the project
            main.MenuItem_Open.PerformClick() : Pump()
            ' Both point counts are the same as before the cancelled Open.
            Assert.Equal({8192L, 3000L}, {EQW.GFL.Gfi.ng, EQW.JWL.Jws.ng})
        End Sub)
    End Sub

    <Fact>
    Public Sub Save_UntitledGoesToSaveAs_TitledOverwrites_SaveAsAsksBeforeOverwriting()
        RunSta(Sub()
            Dim main = StartMain()
            Answer(F.FrmMain.SaveFileDialog1, P("p1"))
            ' An untitled Save goes through Save As with p1, then returns 0.
            Assert.Equal(0, File_Save(main.Text, STT_newName, frmMainName))
            Dim p1 = P("p1.eqw")
            Assert.True(File.Exists(p1))
            Assert.Equal(frmMainName & "p1", main.Text)

            File.WriteAllText(p1, "x")                          ' the zip goes over an existing target
            ' A titled Save overwrites without a dialog and returns -1, and the file is a zip
            ' again.
            Assert.Equal(-1, File_Save(main.Text, STT_newName, frmMainName))
            Using z = ZipFile.OpenRead(p1)
                Assert.Contains("EQW_Data.txt", z.Entries.Select(Function(e) e.Name))
            End Using

            Dim stamp = File.GetLastWriteTimeUtc(p1)             ' Ok to the Yes/No/Cancel question cancels
            Answer(F.FrmMain.SaveFileDialog1, p1)
            Assert.Equal(0, File_SaveAs(main.Text, STT_newName, frmMainName))
            Assert.Contains("CHECK", BoxTitles)
            ' The return of 0 and the unchanged write time show that nothing was written.
            Assert.Equal(stamp, File.GetLastWriteTimeUtc(p1))
        End Sub)
    End Sub

    <Fact>
    Public Sub RecentFiles_OpenByPath_NewestFirst_MissingFileDroppedAndLaterEntriesMoveUp()
        RunSta(Sub()
            Dim main = StartMain()
            Dim a = P("a.eqw"), b = P("b.eqw"), c = P("c.eqw"), d = P("d.eqw")
            Answer(F.FrmMain.SaveFileDialog1, a)
            Assert.Equal(1, File_SaveAs(main.Text, STT_newName, frmMainName))
            File.Copy(a, b) : File.Copy(a, c) : File.Copy(a, d)
            ' Opening each copy in turn puts it at the top, giving d, c, b, a.
            For Each x In {b, c, d}
                Assert.Equal(0, File_Open(main.Text, x, EQW, 1))
            Next
            Assert.Equal({d, c, b, a}, Recent(main))
            Assert.Equal(0, File_Open(main.Text, b, EQW, 1))      ' entries above it move down one
            Assert.Equal({b, d, c, a}, Recent(main))

            ' Item 03 is c: opening it moves c to the top and moves b and d down one.
            ClickRecent(main, main.MenuItem_RecentFile03)
            Assert.Equal(frmMainName & "c", main.Text)
            Assert.Equal({c, b, d, a}, Recent(main))

            File.Move(b, b & ".moved")
            ' Opening the moved file gives 読み込みエラー exactly once and drops the entry; the entries
            ' after it move up.
            ClickRecent(main, main.MenuItem_RecentFile02)
            Assert.Equal(1, BoxTitles.Where(Function(t) t = "読み込みエラー").Count())
            Assert.Equal({c, d, a}, Recent(main))
            ' Deleting the top file and clicking item 01 each time empties the list.
            For Each x In {c, d, a}
                File.Delete(x)
                ClickRecent(main, main.MenuItem_RecentFile01)
            Next
            Assert.Empty(Recent(main))
        End Sub)
    End Sub

    <Fact>
    Public Sub Exit_InEvaluationMode_ClosesWithoutPrompt_KeepsStartCheckFlag()
        RunSta(Sub()
            Dim main = StartMain()
            ' The prompt Closing asks outside evaluation mode: only when changed; Cancel (2) stops.
            Assert.Equal(0, CInt(SaveCheck(False)))
            BoxAnswer = MsgBoxResult.Cancel : Assert.Equal(2, CInt(SaveCheck(True)))
            BoxAnswer = MsgBoxResult.No : Assert.Equal(1, CInt(SaveCheck(True)))
            Assert.Equal(2, BoxTitles.Where(Function(t) t = "保存確認").Count())

            Dim was = g_VerCheckFlag
            ' The start-check flag is toggled before exit, to see that Exit saves it.
            main.MenuItem_NewVer.PerformClick()
            FState.Dirty = True
            BoxTitles.Clear()
            ' In evaluation mode Exit closes with no save prompt, even with the changed flag set.
            main.MenuItem_Exit.PerformClick() : Pump(2)
            Assert.True(main.IsDisposed OrElse Not main.Visible)
            Assert.DoesNotContain("保存確認", BoxTitles)
            Assert.Equal((Not was).ToString(), GetSetting("EQW_CRX", "Settings", "VerCheckFlag"))
            ' Restores the setting for the tests that follow.
            SaveSetting("EQW_CRX", "Settings", "VerCheckFlag", was.ToString())
        End Sub)
    End Sub

    <Fact>
    Public Sub TabSwitch_TakesEditsBack_MarksChanged_OtherTabListsInputFiles()
        Dim gfi = Curve("gfi.csv", 3)
        RunSta(Sub()
            Dim main = StartMain()
            ' Visiting each tab in turn must not mark anything changed.
            main.ToolBt(0).PerformClick() : main.MenuItem_Input002.PerformClick() : main.ToolBt(1).PerformClick()
            Pump()
            Assert.False(FState.Dirty)                             ' looking changes nothing
            Press(F.FrmM_EGFDat.Btn_gm000, gfi)
            Assert.Equal(0, EQW.GFL.Gfi.ng)                        ' still on the tab only
            main.MenuItem_Input000.PerformClick() : Pump()
            ' Leaving the tab takes the curve into EQW and sets the changed flag.
            Assert.True(FState.Dirty And EQW.GFL.Gfi.ng = 8192)
            Assert.True(F.FrmM_KhnJkn.Tab_C000.Visible And main.ToolBt(0).Checked)
            Assert.False(F.FrmM_EGFDat.Tab_C000.Visible Or main.ToolBt(1).Checked)
            ' An input with no file set reads ファイルが選択されていません.
            Assert.Equal({gfi, "ファイルが選択されていません"}, {F.FrmM_KhnJkn.Txt_gm000.Text, F.FrmM_KhnJkn.Txt_gm001.Text})
        End Sub)
    End Sub

    <Fact>
    Public Sub DataFile_NumbersSitInFixed11CharacterFields()
        Dim f = P("EQW_Data.txt"), src As New EQW_Data : src.Init()
        src.EGF.sw_Gfi = 1 : src.EGF.Pk_Gfs = {3, 12, 7} : src.EGF.PkgGfs = {1, 0, 1} : src.EGF.GphGfs = {0, 1}
        src.EGF.Vl_Gfs = -25 : src.EWv.sw_Gfs = 2 : src.EWv.sw_Gft = 3
        ' Known numbers are written, so their layout in the file can be checked.
        SaveFileAs(f, src)
        ' Read as Shift-JIS, the encoding compared against when writing the lines back.
        Dim sj = Text.Encoding.GetEncoding("Shift-JIS"), lines = File.ReadAllLines(f, sj)
        Assert.StartsWith("          3         12          7     $", lines(4))
        Assert.StartsWith("        -25     $", lines(7))
        ' The field holding 123 leaves no space before the next field, so the values can only be
        ' read by position.
        lines(4) = "          4        123" & Space(10) & "9"          ' each value read from its own 11 characters
        File.WriteAllLines(f, lines, sj)
        Dim back As New EQW_Data : back.Init()
        OpenFileAs(f, back)
        ' The edited values 4, 123 and 9 come back, and every other field is unchanged.
        Assert.Equal({4, 123, 9, 1, 0, 1, 0, 1, 1, -25, 2, 3}, Fields(back))
    End Sub

    <Fact>
    Public Sub DataChk_SwitchesAndCurvesCount_ScrollAndPathsDoNot()
        Dim a, b As New EQW_Data
        a.Init() : b.Init()
        b.EGF.Copy(a.EGF) : b.EWv.Copy(a.EWv) : b.EGx.Copy(a.EGx)
        ' Vl_Gfs and the file paths differ, yet Data_Chk still reports no change.
        b.EGF.Vl_Gfs = 40 : b.EGF.I_Data_File_Path(0) = "x.csv" : b.EWv.I_Data_File_Path(2) = "w.csv"
        Assert.False(a.EGF.Data_Chk(b.EGF)) : Assert.False(a.EWv.Data_Chk(b.EWv))
        b.EGF.PkgGfs(2) = 1 : Assert.True(a.EGF.Data_Chk(b.EGF))
        b.EWv.sw_Gft = 1 : Assert.True(a.EWv.Data_Chk(b.EWv))
        b.EGx.Ex_Gf3(1) = 1 : Assert.True(a.EGx.Data_Chk(b.EGx))

        ' ng and Gf are equal and only fx differs.
        a.GFL.Gfi.ng = 2 : a.GFL.Gfi.Gf = {1.0, 2.0} : b.GFL.Gfi.ng = 2 : b.GFL.Gfi.Gf = {1.0, 2.0} : b.GFL.Gfi.fx = {9.0, 9.0}
        Assert.False(a.GFL.Data_Chk(b.GFL))                     ' only ng and the values count
        b.GFL.Gfi.Gf(1) = 2.5 : Assert.True(a.GFL.Data_Chk(b.GFL))
    End Sub
End Class
