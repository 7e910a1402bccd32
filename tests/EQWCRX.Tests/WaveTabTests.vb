Imports System.Drawing
Imports System.IO.Compression
Imports System.Reflection
Imports System.Xml.Linq
Imports EQW_CRX

''' <summary>
''' The 地震波形 tab (FrmM_EQWDat): one test per job from its control, then the rules they rest on.
''' </summary>
<Collection("Program")>
Public Class WaveTabTests
    ''' <summary>
    ''' Every file these tests write goes under this one temp folder, made unique per run by a GUID
    ''' in "N" form (hex digits without hyphens), so runs never collide, while tests within one run
    ''' reuse and overwrite names such as ref.csv.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "eqw_wave_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Filled by the recorder that Tab installs and emptied by Tab, so an assertion on it sees only
    ''' the prompts raised since the tab was last shown through Tab.
    ''' </summary>
    Private Shared ReadOnly Prompts As New List(Of String)
    Private Const Priv As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A smooth burst that starts and ends at zero.</summary>
    Private Shared Function Wave(n As Integer) As Double()
        ' The sin² envelope is 0 at k = 0, peaks at k = n/2 and is back near 0 at k = n - 1; it
        ' multiplies two sines at 0.013 and 0.031 cycles per sample, so |value| stays below 150.
        Return Enumerable.Range(0, n).Select(Function(k) 100 * Math.Sin(Math.PI * k / n) ^ 2 *
            (Math.Sin(2 * Math.PI * 0.013 * k) + 0.5 * Math.Sin(2 * Math.PI * 0.031 * k))).ToArray()
    End Function

    Private Shared Function WriteFile(name As String, lines As IEnumerable(Of String)) As String
        Directory.CreateDirectory(Dir)
        ' A "title" line goes first, so the reader's first data row is the second line of the
        ' file; an existing file of the same name is overwritten.
        File.WriteAllLines(Path.Combine(Dir, name), {"title"}.Concat(lines), System.Text.Encoding.GetEncoding("Shift-JIS"))
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>8192 rows "frequency,amplification", peaking at 1 + peak in row 200.</summary>
    Private Shared Function AmpFile(name As String, peak As Double) As String
        ' Row i is frequency (i + 1) × 0.006103515625, so row 8191 is exactly 50, and
        ' amplification 1 + peak / (1 + ((i - 200) / 60)²): with peak 2, row 200 gives 3, row 260
        ' gives 2 and row 0 gives about 1.165.
        Return WriteFile(name, Enumerable.Range(0, 8192).Select(
            Function(i) ((i + 1) * 0.006103515625).ToString("R") & "," & (1 + peak / (1 + ((i - 200) / 60.0) ^ 2)).ToString("R")))
    End Function

    Private Shared Function Fld(Of T)(f As FrmM_EQWDat, name As String) As T
        ' A private field read by reflection; a misspelt name makes GetField return Nothing, which
        ' ends in a NullReferenceException.
        Return CType(GetType(FrmM_EQWDat).GetField(name, Priv).GetValue(f), T)
    End Function

    Private Shared Sub Handler(f As FrmM_EQWDat, name As String, sender As Object, Optional e As EventArgs = Nothing)
        ' The handler gets EventArgs.Empty when no args are given; any exception it throws arrives
        ' wrapped in a TargetInvocationException.
        GetType(FrmM_EQWDat).GetMethod(name, Priv).Invoke(f, {sender, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>A button's Click handler called directly (the licence check disables it here).</summary>
    Private Shared Sub Click(f As FrmM_EQWDat, b As Button)
        ' The "<button name>_Click" name is taken as the handler's; calling it directly runs it
        ' even on a disabled button, where PerformClick would do nothing.
        Handler(f, b.Name & "_Click", b)
    End Sub

    ''' <summary>A file dropped on the wave graph or an amplification drop panel.</summary>
    Private Shared Sub Drop(f As FrmM_EQWDat, target As Control, file As String)
        ' Every target except Pic_gm02, Pnl_gm011 included, goes to Pnl_gm010_DragDrop, so that
        ' one handler must tell the panels apart by sender; the data holds a one-path FileDrop.
        Handler(f, If(target Is f.Pic_gm02, "Pic_gm02", "Pnl_gm010") & "_DragDrop", target,
                New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ''' <summary>How many pixels (every other row and column) are drawn in about colour c.</summary>
    Private Shared Function Pixels(img As Image, c As Color) As Integer
        Dim b As Bitmap = CType(img, Bitmap)
        ' Only every other row and column is sampled, a quarter of the image, and a pixel counts
        ' when its summed RGB distance from c is under 100, e.g. (60,60,255) is 120 from Blue and
        ' is not counted; the tests use these counts only as coarse thresholds.
        Return (From x In Enumerable.Range(0, b.Width \ 2) From y In Enumerable.Range(0, b.Height \ 2) Let p = b.GetPixel(2 * x, 2 * y)
                Where Math.Abs(CInt(p.R) - c.R) + Math.Abs(CInt(p.G) - c.G) + Math.Abs(CInt(p.B) - c.B) < 100).Count()
    End Function

    ''' <summary>The tab shown (from その他, so no other tab's data is written back over EQW).</summary>
    Private Shared Function Tab(main As FrmMain) As FrmM_EQWDat
        ' Checking ToolBt(0) before ToolBt(2) makes the tab's show run again on every call.
        main.ToolBt(0).Checked = True
        main.ToolBt(2).Checked = True
        Prompts.Clear()
        ' Every message box answers Ok at once and only has its text recorded, so nothing blocks
        ' the test thread.
        AS_MSGBOX.AS_MsgBox.Answer = Function(p, b, t)
                                         Prompts.Add(p) : Return MsgBoxResult.Ok
                                     End Function
        ' The My.Forms default instance is the same form on each call, so its state carries across
        ' tab switches within a test.
        Return Global.EQW_CRX.My.MyProject.Forms.FrmM_EQWDat
    End Function

    ''' <summary>Amplification files (reference peak 3) and the wave dropped; 補正処理 page shown.</summary>
    Private Shared Function Loaded(tgtPeak As Double, n As Integer) As FrmM_EQWDat
        Dim f As FrmM_EQWDat = Tab(StartMain())
        ' Both sites are set to "file", without which the drops below would be ignored.
        f.Opt_gm002.Checked = True
        f.Opt_gm014.Checked = True
        Drop(f, f.Pnl_gm010, AmpFile("ref.csv", 2))
        Drop(f, f.Pnl_gm011, AmpFile("tgt.csv", tgtPeak))
        Drop(f, f.Pic_gm02, WriteFile("wave.csv", Wave(n).Select(Function(a) a.ToString("R"))))
        ' Page 1 is shown only after all three drops.
        f.Tab_C000.SelectedIndex = 1
        Pump(2)
        Return f
    End Function

    ''' <summary>Runs an export with a recording xdg-open first on PATH; true when it opened out.</summary>
    Private Shared Function ExportOpens(export As Action, out As String) As Boolean
        Dim bin As String = Path.Combine(Dir, "bin"), log As String = Path.Combine(Dir, "opened.log")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & log & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        ' The folder goes to the front of PATH so this script is found first; the change lasts for
        ' the whole process and repeats on each call.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' Old log and output are removed first so a previous run's files cannot satisfy the check.
        File.Delete(log) : File.Delete(out)
        export()
        ' Up to 50 polls of 100 ms, about five seconds, so an opener started without waiting is
        ' still caught; only the file name is matched.
        For i As Integer = 1 To 50
            If File.Exists(log) AndAlso File.ReadAllText(log).Contains(Path.GetFileName(out)) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>Cell reference → number, from the first sheet's XML.</summary>
    Private Shared Function Cells(xlsx As String) As Dictionary(Of String, Double)
        Using z = ZipFile.OpenRead(xlsx), s = z.GetEntry("xl/worksheets/sheet1.xml").Open()
            Dim m As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
            ' Only cells without a t attribute (numbers, not strings) are kept, keyed by
            ' references such as "B2" and parsed with the invariant culture.
            Return XDocument.Load(s).Descendants(m + "c").Where(Function(c) c.@t Is Nothing).ToDictionary(
                Function(c) c.@r, Function(c) Double.Parse(c.Element(m + "v").Value, Globalization.CultureInfo.InvariantCulture))
        End Using
    End Function

    <Fact>
    Public Sub Amplification_FromSiteResultsOrFiles()
        RunSta(
            Sub()
                Dim main As FrmMain = StartMain()
                main.ToolBt(0).Checked = True
                ' Each site result gets a distinct value in slot 0, so the value seen in MWv shows
                ' which source an option chose.
                EQW.EGF.sw_Gfi = 0
                For Each k In {0, 1}
                    EQW.GFL.Gf1(k).Init(1) : EQW.GFL.Gf1(k).Gf(0) = 10 + k
                    EQW.GFL.Gf3(k).Init(1) : EQW.GFL.Gf3(k).Gf(0) = 30 + k
                Next
                EQW.GFL.Gfi.Init(1) : EQW.GFL.Gfi.Gf(0) = 1
                EQW.GFL.Gfs(0).Init(1) : EQW.GFL.Gfs(0).Gf(0) = 2
                Dim f As FrmM_EQWDat = Tab(main)
                Dim opts = {f.Opt_gm000, f.Opt_gm001, f.Opt_gm010, f.Opt_gm011, f.Opt_gm012, f.Opt_gm013}
                ' Options 0–1 fill the reference (Gfs) from Gfi and Gfs(0); options gm010–gm013
                ' fill the target (Gft) from Gf1(1), Gf3(1), Gf1(0) and Gf3(0).
                Dim want = {1, 2, 11, 31, 10, 30}
                For i As Integer = 0 To 5
                    Assert.True(opts(i).Enabled)
                    opts(i).Checked = True
                    Assert.Equal(want(i), If(i < 2, Fld(Of JW_List)(f, "MWv").Gfs, Fld(Of JW_List)(f, "MWv").Gft).Gf(0))
                Next
                ' A drop counts only while that site's option is "file".
                Drop(f, f.Pnl_gm010, AmpFile("ref.csv", 2))
                ' The reference option is still gm001, so Gfs.Gf(0) stays 2 rather than the file's
                ' row-0 value of about 1.165.
                Assert.Equal(2.0, Fld(Of JW_List)(f, "MWv").Gfs.Gf(0))
                f.Opt_gm002.Checked = True
                f.Opt_gm014.Checked = True
                Assert.True(f.Btn_gm000.Enabled AndAlso f.Btn_gm001.Enabled)
                Drop(f, f.Pnl_gm010, AmpFile("ref.csv", 2))
                Drop(f, f.Pnl_gm011, AmpFile("tgt.csv", 4))
                ' Row 200 gives 1 + 2 = 3 for the reference and 1 + 4 = 5 for the target.
                Assert.Equal(3.0, Fld(Of JW_List)(f, "MWv").Gfs.Gf(200), 9)
                Assert.Equal(5.0, Fld(Of JW_List)(f, "MWv").Gft.Gf(200), 9)
                ' Both curves are drawn on Pic_gm00, reference in blue and target in red.
                Assert.True(Pixels(f.Pic_gm00.Image, Color.Blue) > 50 AndAlso Pixels(f.Pic_gm00.Image, Color.Red) > 50)
            End Sub)
    End Sub

    <Fact>
    Public Sub LoadWave_DrawsIt()
        RunSta(
            Sub()
                Dim f As FrmM_EQWDat = Loaded(2, 3000)
                Dim w As JW_List = Fld(Of JW_List)(f, "MWv")
                ' 2999 × 0.01 = 29.99, so time starts at 0 with a 0.01 step, and the title line
                ' has been skipped, since sample 1234 matches Wave's index 1234.
                Assert.Equal(3000, w.Jws.ng)
                Assert.Equal(29.99, w.Jws.tx(2999), 9)
                Assert.Equal(Wave(3000)(1234), w.Jws.Ac(1234), 12)
                Assert.True(f.Lbl_gm00.Visible)
                Assert.True(Pixels(f.Pic_gm02.Image, Color.Blue) > 100)
            End Sub)
    End Sub

    <Fact>
    Public Sub Correct_ScalesTheSpectrumByTargetOverReference()
        RunSta(
            Sub()
                ' Target peak 6 gives 7 against the reference's 3, so the ratio at row 200 is 7/3.
                Dim f As FrmM_EQWDat = Loaded(6, 3000)
                f.Btn_gm011.PerformClick()
                Dim w As JW_List = Fld(Of JW_List)(f, "MWv")
                Dim s As GF_Data = Fld(Of GF_Data)(f, "JWGfs"), t As GF_Data = Fld(Of GF_Data)(f, "JWGft")
                ' A 3000-sample wave comes back padded to the 16384-point transform length.
                Assert.Equal(16384, w.Jwt.ng)
                For Each i In {1, 100, 200, 500, 4000}
                    Assert.Equal(s.Gf(i) * w.Gft.Gf(i) / w.Gfs.Gf(i), t.Gf(i), 9)
                Next
                ' A successful correction raises no prompt.
                Assert.Empty(Prompts)
                Assert.True(f.Lbl_gm01.Visible AndAlso Pixels(f.Pic_gm02.Image, Color.Red) > 100)
                Assert.True(Pixels(f.Pic_gm01.Image, Color.Orange) > 20 AndAlso Pixels(f.Pic_gm01.Image, Color.Magenta) > 20)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExportWaves_CellLayout_ValueAxisThroughExcel()
        RunSta(
            Sub()
                Dim f As FrmM_EQWDat = Loaded(4, 2500)
                ' Before correction the export button is disabled, and its handler, called
                ' directly, answers with a message instead.
                Assert.False(f.Btn_gm100.Enabled)
                Click(f, f.Btn_gm100)
                Assert.Equal({"処理が行われていません"}, Prompts)
                f.Btn_gm011.PerformClick()
                Dim out As String = Path.Combine(STT_PATH, "L1地震動の補正.xlsx")
                ' Reset in Finally so the flag is back to 0 for later tests even when the export
                ' fails.
                Include.SW_Excel_Exst = 1
                Try
                    Assert.True(ExportOpens(Sub() Click(f, f.Btn_gm100), out))
                Finally
                    Include.SW_Excel_Exst = 0
                End Try
                ' The single prompt is the earlier refusal; a successful export adds none.
                Assert.Single(Prompts)
                Dim w As JW_List = Fld(Of JW_List)(f, "MWv"), c = Cells(out)
                For Each i In {0, 1000, 2499}
                    ' Row 1 holds headers and sample i sits in row i + 2, with time in A, input in
                    ' B and corrected in C.
                    Assert.Equal(w.Jws.tx(i), c("A" & (i + 2)), 9)
                    Assert.Equal(w.Jws.Ac(i), c("B" & (i + 2)), 9)
                    Assert.Equal(w.Jwt.Ac(i), c("C" & (i + 2)), 9)
                Next
                ' Only the 2500 input samples are written, although Jwt holds 16384.
                Assert.False(c.ContainsKey("A2502"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveText_ReadsBackThroughTheWaveReader()
        RunSta(
            Sub()
                Dim f As FrmM_EQWDat = Loaded(4, 2000)
                Assert.False(f.Btn_gm101.Enabled)
                Click(f, f.Btn_gm101)
                Assert.Equal({"L1地震動の補正処理が行われておりません"}, Prompts)
                f.Btn_gm011.PerformClick()
                ' What Btn_gm101 writes once its save dialog has given a name.
                Dim w As JW_List = Fld(Of JW_List)(f, "MWv"), txt As String = Path.Combine(Dir, "out.txt")
                Save_File_Js(w.Jwt, txt)
                ' The header line gives the sample count, then the 0.01 step.
                Assert.Equal("16384     0.01", File.ReadLines(txt).First())
                Dim back As New JW_Data, name As String = ""
                Assert.Equal(0, File_Open_Js(1, 0, back, txt, name))
                ' The saved wave keeps all 16384 samples, padding included.
                Assert.Equal(16384, back.ng)
                For Each i In {0, 777, 1999, 16383}
                    Assert.Equal(w.Jwt.Ac(i), back.Ac(i), 11)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub ExportSpectra_RunsThroughExcelAndOpens()
        RunSta(
            Sub()
                Dim f As FrmM_EQWDat = Loaded(4, 2000), main As FrmMain = Global.EQW_CRX.My.MyProject.Forms.FrmMain
                ' Leaving the tab and coming back refills a spectrum only from a wave that exists.
                main.ToolBt(0).Checked = True : main.ToolBt(2).Checked = True
                ' Only a wave that exists refills the spectrum, so before correction this button
                ' still refuses.
                Click(f, f.Btn_gm102)
                Assert.Equal({"処理が行われていません"}, Prompts)
                f.Btn_gm011.PerformClick()
                main.ToolBt(0).Checked = True : main.ToolBt(2).Checked = True
                f.Tab_C000.SelectedIndex = 2
                Pump(2)
                Dim out As String = Path.Combine(STT_PATH, "加速度フーリエスペクトル.xlsx")
                Assert.True(ExportOpens(Sub() f.Btn_gm102.PerformClick(), out))
                Assert.Single(Prompts)
                Dim s As GF_Data = Fld(Of GF_Data)(f, "JWGfs"), t As GF_Data = Fld(Of GF_Data)(f, "JWGft"), c = Cells(out)
                For Each i In {0, 300, 8191}
                    Assert.Equal(s.Gf(i), c("B" & (i + 2)), 12)
                    Assert.Equal(t.Gf(i), c("C" & (i + 2)), 12)
                Next
                ' 8192 spectrum rows, rows 2 to 8193.
                Assert.False(c.ContainsKey("B8194"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Fft_RatioOneGivesTheWaveBack_RatioTwoDoublesIt()
        ' No STA thread is needed because this test drives the transform directly, with no form.
        Dim a As Double() = Wave(4000)
        For Each ratio In {1.0, 2.0}
            Dim w As New JW_List
            w.Jws.Init(a.Length) : a.CopyTo(w.Jws.Ac, 0)
            w.Gfs.Init(8192) : w.Gft.Init(8192)
            For i As Integer = 0 To 8191
                ' Reference values lie between 1.5 and just under 2.5, never zero, so the
                ' target-over-reference ratio is exactly the chosen ratio at every row.
                w.Gfs.Gf(i) = 1.5 + i / 8192.0 : w.Gft.Gf(i) = ratio * w.Gfs.Gf(i)
            Next
            Set_Cal_JWT(w)
            Assert.Equal(16384, w.Jwt.ng)
            For k As Integer = 0 To 16383
                ' Samples past the input are zero padding; 6 digits leave room for transform
                ' round-off.
                Assert.Equal(If(k < a.Length, ratio * a(k), 0.0), w.Jwt.Ac(k), 6)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Reader_SampleLimitAndRefusals_ZeroPadding()
        RunSta(
            Sub()
                Dim w As New JW_Data, c() As Numerics.Complex = Nothing, name As String = ""
                ' 16384 samples: the most the reader takes, and the transform length.
                Assert.Equal(0, File_Open_Js(1, 0, w, WriteFile("max.csv", Enumerable.Repeat("1.5", 16384)), name))
                Set_ACC(c, w)
                ' The complex buffer is always the transform length, with samples after ng set to
                ' zero.
                Assert.Equal(16384, c.Length)
                Assert.Equal(1.5, c(16383).Real)
                ' The same JW_Data is reused; Init(100) resets it to 100 samples.
                w.Init(100) : w.Ac(99) = 7
                Set_ACC(c, w)
                Assert.Equal(7.0, c(99).Real)
                Assert.True(c.Skip(100).All(Function(z) z = Numerics.Complex.Zero))
                ' One more is refused with its message; the wave held is left as it was.
                Assert.Equal(2, File_Open_Js(1, 0, w, WriteFile("long.csv", Enumerable.Repeat("1", 16385)), name))
                ' Text or a blank line is refused too; CSW 1 (working copies, previews) says nothing.
                Assert.Equal(1, File_Open_Js(1, 0, w, WriteFile("text.csv", {"1.0", "abc", "2.0"}), name))
                ' Return codes: 0 for read, 1 for a bad line, 2 for too many samples.
                Assert.Equal(1, File_Open_Js(1, 0, w, WriteFile("blank.csv", {"1.0", "", "2.0"}), name))
                Assert.Equal(1, File_Open_Js(1, 1, w, Path.Combine(Dir, "text.csv"), name))
                ' After three refusals w still holds the 100 samples set above.
                Assert.Equal(100, w.ng)
                ' Three titles, because the CSW 1 call shows no box.
                Assert.Equal({"ファイルエラー", "ファイルエラー", "ファイルエラー"}, BoxTitles)
            End Sub)
    End Sub
End Class
