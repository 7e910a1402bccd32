Imports System.Reflection
Imports System.Linq
Imports System.Drawing
Imports System.Globalization
Imports System.IO.Compression
Imports System.Xml.Linq
Imports EQW_CRX
Imports GF = EQW_CRX.Include_Gf.GF_Data

''' <summary>The サイト特性 tab: each job through the form's own handlers, then the rules under them.</summary>
<Collection("Program")>
Public Class SiteTabTests
    ''' <summary>
    ''' 8192 × D is exactly 50, so an 8192-point series stepped by D runs from D up to 50 Hz; the
    ''' 2049-point files use a step of 50/2049 to end at the same 50 Hz.
    ''' </summary>
    Const D As Double = 0.006103515625
    ''' <summary>
    ''' A fresh folder per test run, so files written by an earlier run cannot satisfy a reader or
    ''' export assertion.
    ''' </summary>
    Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "SiteTabTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Synthetic site amplification: a baseline of 1 with a narrow bump at 2 Hz and a wide one at 7
    ''' Hz, so graph 1's first peak lands near 2 Hz.
    ''' </summary>
    Shared ReadOnly Site As Func(Of Double, Double) = Function(f) 1 + 4 * Bump(f, 2, 0.3) + 2 * Bump(f, 7, 1)
    ''' <summary>
    ''' Target H/V spectrum with two bumps, at 1.5 Hz and 6 Hz; the test expects two peak entries
    ''' and a first peak between 1.45 and 1.55.
    ''' </summary>
    Shared ReadOnly HvT As Func(Of Double, Double) = Function(f) 0.8 + 0.01 * f + 5 * Bump(f, 1.5, 0.25) + 1.5 * Bump(f, 6, 0.8)
    ''' <summary>
    ''' Reference H/V spectrum, bumps at 3 Hz and 9 Hz; its first peak is expected between 2.95 and
    ''' 3.05.
    ''' </summary>
    Shared ReadOnly HvR As Func(Of Double, Double) = Function(f) 0.8 + 0.01 * f + 3 * Bump(f, 3, 0.4) + Bump(f, 9, 1)
    ''' <summary>
    ''' Smooth transfer function with one wide bump at 4 Hz, written in the fixed-width layout.
    ''' </summary>
    Shared ReadOnly Tf As Func(Of Double, Double) = Function(f) 1 + 1.5 * Bump(f, 4, 1.5)

    ''' <summary>
    ''' Gaussian bump: 1 at f = c and about 0.368 at c ± w, so w sets the width of each synthetic
    ''' peak.
    ''' </summary>
    Shared Function Bump(f As Double, c As Double, w As Double) As Double
        Return Math.Exp(-((f - c) / w) ^ 2)
    End Function
    ' The readers' layouts: CSV after a title (8192 points, or 2049 resampled), fixed width (30).
    Shared Function Csv(name As String, n As Integer, df As Double, g As Func(Of Double, Double)) As String
        ' Frequencies start at df, not 0, so point i − 1 holds frequency i·df; "R" keeps every
        ' double exact through the text file.
        Return Write(name, "title", Enumerable.Range(1, n).Select(Function(i) (i * df).ToString("R") & "," & g(i * df).ToString("R")))
    End Function
    Shared Function Fixed(name As String, g As Func(Of Double, Double)) As String
        ' 8191 rows, each two 15-wide fields making 30 characters, with the title padded to 30 as
        ' well, so the file has 8192 lines that are all 30 wide.
        Return Write(name, "TRANSFER FUNCTION".PadRight(30), Enumerable.Range(1, 8191).Select(
                     Function(i) (i * D).ToString("0.000000").PadLeft(15) & g(i * D).ToString("0.000000").PadLeft(15)))
    End Function
    ''' <summary>
    ''' Shared by the data files and the shell script; WriteAllLines overwrites an existing file, so
    ''' reusing a name replaces it.
    ''' </summary>
    Shared Function Write(name As String, title As String, lines As IEnumerable(Of String)) As String
        Directory.CreateDirectory(Dir)
        File.WriteAllLines(Path.Combine(Dir, name), {title}.Concat(lines))
        Return Path.Combine(Dir, name)
    End Function

    Shared Sub Run(f As FrmM_EGFDat, handler As String, sender As Object, Optional e As EventArgs = Nothing)
        ' Invokes a private form handler by name as the form's own event would; a missing e
        ' becomes EventArgs.Empty, and a handler's exception arrives wrapped in
        ' TargetInvocationException.
        GetType(FrmM_EGFDat).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {sender, If(e, EventArgs.Empty)})
    End Sub
    Shared Function Drop(file As String) As DragEventArgs
        ' A drag carrying one file path in the FileDrop format, with Copy allowed, as a file
        ' dropped from a file manager.
        Return New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
    End Function
    Shared Function Field(f As FrmM_EGFDat, name As String) As Object
        ' Reads a non-public instance field; a wrong name makes GetField return Nothing and this
        ' call fail.
        Return GetType(FrmM_EGFDat).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
    End Function
    Private Shared Function Gfl(f As FrmM_EGFDat) As Include_Gf.GF_List
        ' Re-read after each action: the tests call this again after a change instead of keeping
        ' an earlier result.
        Return CType(Field(f, "MGF"), Include_Gf.GF_List)
    End Function
    Shared Function Pixels(pic As PictureBox, c As Color) As Integer
        Dim bmp As Bitmap = CType(pic.Image, Bitmap)
        ' Samples every second pixel in each direction and counts exact ARGB matches, so the
        ' result only estimates coverage; callers compare it with zero, with 50 or with an earlier
        ' count.
        Return (From x In Enumerable.Range(0, bmp.Width \ 2) From y In Enumerable.Range(0, bmp.Height \ 2)
                Where bmp.GetPixel(2 * x, 2 * y).ToArgb() = c.ToArgb()).Count()
    End Function

    ' Site amplification, reference transfer function, lift-up, both H/V spectra (then the rest).
    Shared Function LoadReference() As FrmM_EGFDat
        ' Resets the start-up state and shows the main form, which creates the default instance
        ' read on the next line.
        StartMain()
        Dim f As FrmM_EGFDat = Global.EQW_CRX.My.MyProject.Forms.FrmM_EGFDat
        ' Both files go onto the same picture box: the CSV is taken as the site data, the
        ' fixed-width file as the reference transfer function.
        Run(f, "Pic_gm00_DragDrop", f.Pic_gm00, Drop(Csv("site.csv", 8192, D, Site)))
        Run(f, "Pic_gm00_DragDrop", f.Pic_gm00, Drop(Fixed("efc0.txt", Tf)))
        ' Lift-up must follow both loads; in surface mode this same click only produces an error
        ' box.
        Run(f, "Btn_gm100_Click", f.Btn_gm100)
        ' One handler serves both panels; the sender chooses the slot, and Gfp(2) ends up with the
        ' reference peak while Gfp(1) gets the target peak.
        Run(f, "Pnl_gm010_DragDrop", f.Pnl_gm010, Drop(Csv("hvr.csv", 2049, 50 / 2049, HvR)))
        Run(f, "Pnl_gm010_DragDrop", f.Pnl_gm011, Drop(Csv("hvt.csv", 2049, 50 / 2049, HvT)))
        Return f
    End Function
    Shared Function LoadAll(Optional f As FrmM_EGFDat = Nothing) As FrmM_EGFDat
        ' When given an already loaded form, the reference steps are not repeated.
        If f Is Nothing Then f = LoadReference()
        Run(f, "Btn_gm201_Click", f.Btn_gm201) : Run(f, "Btn_gm300_Click", f.Btn_gm300)
        ' A transfer function with one bump at 2.5 Hz serves as the target; the pull-back at
        ' Btn_gm400 needs it.
        Run(f, "Pic_gm03_DragDrop", f.Pic_gm03, Drop(Fixed("efc1.txt", Function(x) 1 + Bump(x, 2.5, 1))))
        Run(f, "Btn_gm400_Click", f.Btn_gm400)
        Return f
    End Function

    <Fact>
    Public Sub Reference_LoadAndLiftUp_DrawsGraph1()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadReference(), g = Gfl(f)
            Assert.Equal(8192, g.Gfi.ng) : Assert.Equal(8192, g.EFc(0).ng)
            ' Index 1 of the stored paths records the reference transfer function file.
            Assert.Equal(Path.Combine(Dir, "efc0.txt"), CType(Field(f, "m_EGF"), Include.EGF_Data).I_Data_File_Path(1))
            ' AGf = Gfi × EFc(0); in the bedrock mode Gfs(0), Gf1(0) and the peaks take it.
            Assert.Equal(g.Gfi.Gf(400) * g.EFc(0).Gf(400), g.AGf.Gf(400), 12)
            Assert.Equal(g.AGf.Gf(400), g.Gfs(0).Gf(400)) : Assert.Equal(g.AGf.Gf(400), g.Gf1(0).Gf(400))
            ' Graph 1's peak combo lists every peak found, and the narrow site bump keeps the
            ' first one near 2 Hz.
            Assert.Equal(g.Gfp(0).ng, f.Cmb_gm000.Items.Count) : Assert.InRange(g.Gfp(0).fx(0), 1.95, 2.1)
            Assert.True(Pixels(f.Pic_gm00, Color.Red) > 50)
            ' The surface mode takes Gfi as it is and refuses the lift-up.
            f.Opt_gm001.Checked = True
            ' Changing the option alone recomputes Gfs(0); no button press is needed.
            Assert.Equal(g.Gfi.Gf(400), Gfl(f).Gfs(0).Gf(400))
            Run(f, "Btn_gm100_Click", f.Btn_gm100)
            Assert.Contains("エラー", BoxTitles)
        End Sub)
    End Sub

    <Fact>
    Public Sub HvSpectra_PeakCombosStepAndLabels()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadReference(), g = Gfl(f)
            Assert.Equal(8192, g.Gfs(1).ng) : Assert.Equal(8192, g.Gfs(2).ng)
            Assert.Equal(2, f.Cmb_gm001.Items.Count) : Assert.Equal(2, f.Cmb_gm002.Items.Count)
            Assert.InRange(g.Gfp(1).fx(0), 1.45, 1.55) : Assert.InRange(g.Gfp(2).fx(0), 2.95, 3.05)
            ' With two peaks, the first click moves from index 0 to 1 and the second leaves it at
            ' 1.
            Run(f, "Btn_gm010_Click", f.Btn_gm021) : Run(f, "Btn_gm010_Click", f.Btn_gm021)   ' > stops at the end
            Assert.Equal(1, f.Cmb_gm001.SelectedIndex)
            ' The label shows the selected H/V peak frequency minus graph 1's first peak
            ' frequency, to three decimals.
            Assert.Equal(Format(g.Gfp(1).fx(1) - g.Gfp(0).fx(0), "##0.000"), f.Lbl_gm001.Text)
            Assert.Equal(f.Cmb_gm001.Text, f.Lbl_gm002.Text)
            Run(f, "Btn_gm010_Click", f.Btn_gm020)
            Assert.Equal(0, f.Cmb_gm001.SelectedIndex)
            f.Tab_C000.SelectedIndex = 2   ' the Ver3 page shows the ratio
            ' Reference peak value over 26.1 × (target peak value)^0.21, the reciprocal of the cap
            ' value asserted at the target peak in Ver1AndVer3_Corrections.
            Assert.Equal(Format(g.Gfp(2).Gf(0) / (26.1 * g.Gfp(1).Gf(0) ^ 0.21), "##0.000"), f.Lbl_gm004.Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub Ver1AndVer3_Corrections()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadReference()
            Run(f, "Btn_gm201_Click", f.Btn_gm201)
            ' t and r are the bin indices of the first target and reference H/V peaks.
            Dim g = Gfl(f), t As Integer = g.Gfp(1).nb(0), r As Integer = g.Gfp(2).nb(0)
            ' Ver1: the value at the reference H/V peak moves to the target H/V peak; past the end it is held.
            Assert.Equal(g.Gfs(0).Gf(r), g.Gf1(0).Gf(t), 9)
            Assert.Equal(g.Gfs(0).Gf(8191), g.Gf1(0).Gf(8191))
            Run(f, "Btn_gm300_Click", f.Btn_gm300)
            g = Gfl(f)
            ' Ver3: the cap function is zp / p1 at the target peak, 1 above twice it; Gf3 = Gf1 × CPf.
            Assert.Equal(26.1 * g.Gfp(1).Gf(0) ^ 0.21 / g.Gfp(2).Gf(0), g.CPf.Gf(t), 9)
            ' 2t + 10 lies past twice the target peak's bin, where the cap is exactly 1.
            Assert.Equal(1.0, g.CPf.Gf(2 * t + 10))
            Assert.Equal(g.Gf1(0).Gf(t) * g.CPf.Gf(t), g.Gf3(0).Gf(t), 12)
            Assert.True(Pixels(f.Pic_gm02, Color.DarkCyan) > 0)
        End Sub)
    End Sub

    <Fact>
    Public Sub Target_LoadAndPullBack()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadReference()
            Run(f, "Btn_gm400_Click", f.Btn_gm400)
            Assert.Contains("エラー", BoxTitles)   ' no target transfer function yet
            ' The site CSV is not in the transfer-function layout, so dropping it as the target
            ' leaves EFc(1) empty.
            Run(f, "Pic_gm03_DragDrop", f.Pic_gm03, Drop(Path.Combine(Dir, "site.csv")))
            Assert.Equal(0, Gfl(f).EFc(1).ng)   ' not a transfer function: ignored
            LoadAll(f)
            Dim g = Gfl(f)
            ' Pull-back divides each corrected curve by the target transfer function, bin by bin.
            Assert.Equal(g.Gf1(0).Gf(300) / g.EFc(1).Gf(300), g.Gf1(1).Gf(300), 12)
            Assert.Equal(g.Gf3(0).Gf(300) / g.EFc(1).Gf(300), g.Gf3(1).Gf(300), 12)
            Assert.True(Pixels(f.Pic_gm03, Color.Navy) > 0)
        End Sub)
    End Sub

    <Fact>
    Public Sub GraphOptions_RangeLegendAndCurves()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadReference(), before As Integer = Pixels(f.Pic_gm00, Color.Red)
            ' Item 2 limits the axis to 50 Hz, which redraws the curves narrower and changes the
            ' red pixel count.
            f.Cmb_gm011.SelectedIndex = 2   ' up to 50 Hz: the curves narrow
            Assert.NotEqual(before, Pixels(f.Pic_gm00, Color.Red))
            f.Opt_gm0103.Checked = True
            Assert.Equal(3, CType(Field(f, "DGf"), Draw_Gf())(0).GLst.psw)
            ' Unchecking Chk_gm100 disables Opt_gm0100.
            f.Chk_gm100.Checked = False
            Assert.False(f.Opt_gm0100.Enabled)
            f.Chk_gm011.Checked = True
            Dim shown As Integer = Pixels(f.Pic_gm01, Color.Green)
            f.Chk_gm011.Checked = False
            Assert.True(shown > 0) : Assert.Equal(0, Pixels(f.Pic_gm01, Color.Green))
        End Sub)
    End Sub

    <Fact>
    Public Sub ExcelExports_WriteTheirCells_AndOpenThem()
        RunSta(Sub()
            Dim f As FrmM_EGFDat = LoadAll(), g = Gfl(f), log As String = Path.Combine(Dir, "opened.log")
            ' A recording viewer first on PATH: the shell stand-in hands each book to it.
            File.Delete(log)
            ' The script appends its first argument to the log, so each opened book leaves one
            ' line.
            Write("xdg-open", "#!/bin/sh", {"echo ""$1"" >> " & log})
            Process.Start("chmod", "+x " & Path.Combine(Dir, "xdg-open")).WaitForExit()
            Dim path0 As String = Environment.GetEnvironmentVariable("PATH")
            ' Prepended with a Unix colon separator so this script is found before any system
            ' viewer.
            Environment.SetEnvironmentVariable("PATH", Dir & ":" & path0)
            Dim outs = {"×伝達関数", "－竹Ver1補正（地震基盤～地表面）", "－竹Ver3補正（地震基盤～地表面）",
                        "－竹Ver1補正（地震基盤～工学的基盤）", "－竹Ver3補正（地震基盤～工学的基盤）"}.Select(Function(o) "サイト増幅特性" & o).ToArray()
            ' Expected columns for each export index, in the order of the three checked cell
            ' columns.
            Dim cols As GF()() = {({g.Gfi, g.AGf, g.EFc(0)}), ({g.Gfs(0), g.Gf1(0), g.Gfs(1)}), ({g.Gf1(0), g.Gf3(0), g.CPf}),
                                  ({g.Gf1(0), g.Gf1(1), g.EFc(1)}), ({g.Gf3(0), g.Gf3(1), g.EFc(1)})}
            For i As Integer = 0 To 4
                Dim p As String = STT_PATH & "\" & outs(i) & ".xlsx"
                ' Deleted so a book left from an earlier run cannot pass the cell checks.
                File.Delete(p)
                Prcs_Excel.Set_GFL_To_Excel(i, g)
                ' Export 1 puts its third series in column E instead of D.
                Dim c = Cells(p), names = If(i = 1, {"B", "C", "E"}, {"B", "C", "D"})
                ' Row 2 holds the first frequency and row 8193 the last one, 50, below a header
                ' row.
                Assert.Equal({0.006103515625, 50}, {Num(c("A2")), Num(c("A8193"))})   ' the template's frequencies
                For k As Integer = 0 To 2
                    Assert.True(c.ContainsKey(names(k) & "1"))   ' the header row stays
                    Assert.Equal(cols(i)(k).Gf(0), Num(c(names(k) & "2")), 10)
                    Assert.Equal(cols(i)(k).Gf(8191), Num(c(names(k) & "8193")), 10)
                Next
                If i = 1 Then
                    ' Export 1 also writes each curve's peak frequency into two cells: Gfs(0)'s in
                    ' G, Gfs(1)'s in J.
                    For Each a In {"G2", "G3"} : Assert.Equal(g.Gfs(0).Pfx, Num(c(a)), 10) : Next
                    For Each a In {"J2", "J3"} : Assert.Equal(g.Gfs(1).Pfx, Num(c(a)), 10) : Next
                End If
            Next
            Assert.DoesNotContain("エラー", BoxTitles)
            ' Opening is asynchronous: this waits up to 50 × 100 ms = 5 s for all five log lines.
            For w As Integer = 1 To 50
                If File.Exists(log) AndAlso File.ReadAllLines(log).Length >= 5 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' PATH is restored before the assertion below, so a failed comparison does not leave
            ' the script first.
            Environment.SetEnvironmentVariable("PATH", path0)
            ' Both sides are sorted, so the order of opening does not matter; GetFullPath
            ' normalises the logged paths.
            Assert.Equal(outs.Select(Function(o) Path.Combine(STT_PATH, o & ".xlsx")).OrderBy(Function(x) x),
                         File.ReadAllLines(log).Select(Function(l) Path.GetFullPath(l)).OrderBy(Function(x) x))
            Dim empty As Include_Gf.GF_List = Nothing : empty.Init()
            ' An initialised but empty list has no results to export, which gives an error box.
            Prcs_Excel.Set_GFL_To_Excel(2, empty)   ' 処理が行われていません
            Assert.Contains("エラー", BoxTitles)
        End Sub)
    End Sub
    Shared Function Num(s As String) As Double
        ' Invariant culture, because the sheet XML always writes numbers with a dot.
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function
    ''' <summary>Cell → value (strings as their index) on the first sheet.</summary>
    Shared Function Cells(p As String) As Dictionary(Of String, String)
        Dim m As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Using z = ZipFile.OpenRead(p), s = z.GetEntry("xl/worksheets/sheet1.xml").Open()
            ' Keyed by each cell's reference (r); a cell without a v element maps to Nothing, so
            ' ContainsKey still finds header cells.
            Return XDocument.Load(s).Descendants(m + "c").ToDictionary(Function(x) x.@r, Function(x) CStr(x.Element(m + "v")))
        End Using
    End Function

    <Fact>
    Public Sub Readers_ChooseLayoutByShape_AndRefuseOthers()
        RunSta(Sub()
            StartMain()
            Dim f As FrmM_EGFDat = Global.EQW_CRX.My.MyProject.Forms.FrmM_EGFDat
            ' name is checked after the refusals below to show that a failed read leaves it
            ' unchanged.
            Dim g As GF = Nothing, name As String = "kept"
            Assert.Equal(0, FILE_IO_Gf.File_Open_Gf(1, 1, g, Csv("a.csv", 8192, D, Site), name))
            ' SW 0 marks the CSV layout; Gf(99) is the 100th point, at frequency 100·D.
            Assert.Equal(0, g.SW) : Assert.Equal(8192, g.ng) : Assert.Equal(Site(D * 100), g.Gf(99), 12)
            Assert.Equal(0, FILE_IO_Gf.File_Open_Gf(1, 1, g, Fixed("b.txt", Tf), name))
            ' SW 1 marks the fixed-width layout, and its last frequency comes out as exactly 50.
            Assert.Equal(1, g.SW) : Assert.Equal(8192, g.ng) : Assert.Equal(50.0, g.fx(8191))
            Assert.Equal(0, FILE_IO_Gf.File_Open_Gf(1, 1, g, Csv("c.csv", 2049, 50 / 2049, HvT), name))
            ' The 2049-point file is resampled to 8192 points starting at D; index 999 is compared
            ' with HvT at 1000·D within 0.001.
            Assert.Equal(8192, g.ng) : Assert.Equal(D, g.fx(0)) : Assert.InRange(g.Gf(999) - HvT(D * 1000), -0.001, 0.001)
            ' Any other line count, or 8192 lines not all 30 characters long, is refused.
            name = "kept"
            Assert.Equal(-1, FILE_IO_Gf.File_Open_Gf(1, 1, g, Csv("d.csv", 1000, D, Site), name))
            Assert.Equal(-1, FILE_IO_Gf.File_Open_Gf(1, 1, g, Csv("e.csv", 8191, D, Site), name))
            Assert.Equal(-1, FILE_IO_Gf.File_Open_Gf(1, 1, g, Write("f.csv", "title", Enumerable.Range(1, 8192).Select(Function(i) If(i = 100, "0.6", i & ",1"))), name))   ' a line without its comma
            Assert.Equal("kept", name)
            ' Dragging a refused file over graph 1 shows the count message in red instead of the graph.
            Run(f, "Pic_gm00_DragEnter", f.Pic_gm00, Drop(Path.Combine(Dir, "d.csv")))
            ' DragEnter with a refused file leaves the preview series empty and draws the message
            ' in red instead.
            Assert.Equal(0, CType(Field(f, "DGfd"), GF).ng)
            Assert.True(Pixels(f.Pic_gm00, Color.Red) > 0)
        End Sub)
    End Sub

    <Fact>
    Public Sub Rules_PeaksAndCapFunction()
        ' Peaks: strict local maxima only, never an end point or a flat top.
        Dim a As GF = Nothing, p As GF = Nothing
        ' Gf has a strict maximum only at index 1 (3); the plateau 5, 5 and the end value 6 do not
        ' count.
        a.Init(8) : a.Gf = {1.0, 3, 2, 2, 5, 5, 4, 6} : a.fx = {1.0, 2, 3, 4, 5, 6, 7, 8}
        ' The same series is passed as both source arguments.
        Edit_Gf.Set_Gf_Peek(a, a, p)
        Assert.Equal(1, p.ng) : Assert.Equal(2.0, p.fx(0)) : Assert.Equal(1, p.nb(0))
        ' Cap function: 1 at 0 and from 2·f0 on, zp/p1 at f0 (p0 = 1, p1 = 13.05 → 2).
        a.Init(3) : a.fx = {0.0, 2, 5}
        ' Arguments are f0 = 2, then 1 and 13.05: 26.1 × 1^0.21 = 26.1, divided by 13.05, gives 2
        ' at f0, the same formula as in Ver1AndVer3_Corrections.
        Edit_Gf.Cal_Fnc(a, 2, 1, 13.05)
        Assert.Equal(1.0, a.Gf(0), 12) : Assert.Equal(2.0, a.Gf(1), 9) : Assert.Equal(1.0, a.Gf(2))
    End Sub
End Class
