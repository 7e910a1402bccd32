' Handles the project file lifecycle: opening an .eqw project, starting a new one, saving and
' save-as, and keeping the recent-files menu. Opening clears the working folder STT_CPATH, passes
' the archive to Zip_to_File, reads EQW_Data.txt from that folder through OpenFileAs, then reads
' each numbered sub file. Saving reverses this: SaveFileAs writes EQW_Data.txt, the sub files are
' written with the same slot numbers, and File_to_Zip packs the folder into the chosen file.
' Recent paths are kept in the settings store under "Recent Files", keys RecentFile1 to
' RecentFile4, and mirrored into the menu items held in RecentFile.
Imports System.IO
Imports System.Text
Module FILE_IO
    ''' <summary>
    ''' Filled by Set_RecentFile, which must run before OnRecentFileList or GetRecentFile index into
    ''' it. Indices 0 to 4 exist, but the recent-file code here only reads and writes 1 to 4.
    ''' </summary>
    Public RecentFile() As ToolStripMenuItem

    ''' <summary>
    ''' Switches to the working folder STT_CPATH, deletes EQW_Data.txt and every .csv file there,
    ''' then switches back to STT_PATH, so files from a previous project cannot be read into a new
    ''' one.
    ''' </summary>
    Public Sub Delete_Cal_File()
        ChDrive(STT_CPATH)
        ChDir(STT_CPATH)
        '----- 一時ファイル全消去 -----
        If Dir$("EQW_Data.txt", vbNormal) <> "" Then Kill("EQW_Data.txt")
        ' Kill raises an error when no file matches, so each delete is guarded by a Dir$ check and
        ' an already empty folder passes through.
        If Dir$("*.csv", FileAttribute.Normal) <> "" Then Kill("*.csv")
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
    End Sub

    ''' <summary>
    ''' ReDim RecentFile(4) gives five slots, 0 to 4. Each slot is bound to its menu item and starts
    ''' hidden with no text until GetRecentFile fills it.
    ''' </summary>
    Public Sub Set_RecentFile(ByRef FMe As FrmMain)
        Dim LC As Integer

        ReDim RecentFile(4)
        RecentFile(0) = FMe.MenuItem_RecentFile00
        RecentFile(1) = FMe.MenuItem_RecentFile01
        RecentFile(2) = FMe.MenuItem_RecentFile02
        RecentFile(3) = FMe.MenuItem_RecentFile03
        RecentFile(4) = FMe.MenuItem_RecentFile04

        For LC = 0 To RecentFile.Length - 1
            RecentFile(LC).Visible = False
            RecentFile(LC).Text = ""
        Next
    End Sub

    ''' <summary>
    ''' Sets up the save dialog for .eqw files, starting in STT_FPATH. OverwritePrompt is off
    ''' because File_SaveAs asks about overwriting itself. Returns the chosen path, or "" when the
    ''' dialog is cancelled, and callers treat "" as cancel.
    ''' </summary>
    Private Function Get_SaveDialog_FileName(ByRef SDlg As SaveFileDialog, ByVal FileName As String)
        Dim tmp As String
        Dim SaveFileName As String = ""
        tmp = SDlg.DefaultExt
        ' ダイアログに最初に表示するファイル名を指定できます。
        With SDlg
            .AddExtension = True
            .FileName = FileName
            .Filter = "L1地震動補正(*.eqw)|*.eqw"
            .InitialDirectory = STT_FPATH ' ｜初期値に設定するフォルダを指定
            .OverwritePrompt = False
            .DefaultExt = ".eqw"
        End With

        tmp = SDlg.DefaultExt
        ' ダイアログを表示する
        If SDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' OKボタンがクリックされたとき、選択されたファイル名を表示する
            SaveFileName = SDlg.FileName
        Else
            SaveFileName = ""
        End If
        Return SaveFileName
    End Function

    ''' <summary>
    ''' Returns -1 when the user cancels the save prompt or the open dialog, and 0 after loading.
    ''' With SW = 0 the path comes from the open dialog; any other value uses FileName as given. The
    ''' steps run in a fixed order. The data is reset first. The path is split and the working
    ''' folder is cleared. Zip_to_File then runs, and only after that are the settings and sub files
    ''' read from STT_CPATH.
    ''' </summary>
    Public Function File_Open(ByRef Main_Txt As String, ByVal FileName As String, ByRef BQW As EQW_Data, ByVal SW As Integer)
        Dim OpenFileName As String
        '----- 未処理の編集があったら、ユーザに確認 -----
        If CInt(SaveCheck(FState.Dirty)) = 2 Then
            File_Open = -1   '  キャンセル（-1)
            Exit Function
        End If
        '----- ファイル名 -----
        OpenFileName = ""
        If SW = 0 Then
            '----- ファイル名の指定 -----
            With FrmMain.OpenFileDialog1
                .FileName = ""
                .Filter = "L1地震動補正(*.eqw)|*.eqw"
                .InitialDirectory = STT_FPATH
                ' ｜初期値に設定するフォルダを指定
            End With
            If FrmMain.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                OpenFileName = FrmMain.OpenFileDialog1.FileName
            Else
                OpenFileName = ""
                File_Open = -1
                Exit Function
            End If
        Else
            OpenFileName = FileName
        End If
        BQW.Init()

        '----- 初期設定 -----
        Call Init_Include_Data()

        ' ﾌｧｲﾙ名分離
        Call GetFilePath(OpenFileName, STT_FPATH, STT_FTITL)
        '----- FState クリア -----
        FState.Init()

        '----- 最終計算結果を削除 ＆ カレントディレクトリをEQW_CRXに -----
        Call Delete_Cal_File()
        ' Drops the last four characters, the ".eqw" extension. For example, "site.eqw" gives
        ' "site" and the title becomes frmMainName & "site". A name shorter than four characters
        ' makes Left throw.
        Dim tmp As String = Left(STT_FTITL, Len(STT_FTITL) - 4)
        '
        Main_Txt = frmMainName & tmp
        '----- ZIP展開 -----
        Call Zip_to_File(OpenFileName)
        ' 格納構造体
        Call File_Open_Data(EQW)
        ' 各種ファイル読み込み処理
        BQW.EGx.Ex_Gfi = Exist_Open_File_Gf(BQW.GFL.Gfi, 0)
        ' Each Exist_Open_File_Gf call gets a slot number from 0 to 13. The same number is passed
        ' to Data_Save_File_Gf for that field in File_Save_and_Zip_cmp. If a number changes here,
        ' it must change there too, or the data is saved to one slot and read back from another.
        BQW.EGx.Ex_EFc(0) = Exist_Open_File_Gf(BQW.GFL.EFc(0), 1)
        BQW.EGx.Ex_AGf = Exist_Open_File_Gf(BQW.GFL.AGf, 2)
        BQW.EGx.Ex_Gfs(0) = Exist_Open_File_Gf(BQW.GFL.Gfs(0), 3)
        BQW.EGx.Ex_Gfs(1) = Exist_Open_File_Gf(BQW.GFL.Gfs(1), 4)
        BQW.EGx.Ex_Gfs(2) = Exist_Open_File_Gf(BQW.GFL.Gfs(2), 5)
        BQW.EGx.Ex_CPf = Exist_Open_File_Gf(BQW.GFL.CPf, 6)
        BQW.EGx.Ex_Gf1(0) = Exist_Open_File_Gf(BQW.GFL.Gf1(0), 7)
        BQW.EGx.Ex_Gf3(0) = Exist_Open_File_Gf(BQW.GFL.Gf3(0), 8)

        '各種ファイル読み込み処理(L1波)
        BQW.EWx.Ex_Gfs = Exist_Open_File_Gf(BQW.JWL.Gfs, 9)
        BQW.EWx.Ex_Gft = Exist_Open_File_Gf(BQW.JWL.Gft, 10)
        BQW.EGx.Ex_EFc(1) = Exist_Open_File_Gf(BQW.GFL.EFc(1), 11)
        BQW.EGx.Ex_Gf1(1) = Exist_Open_File_Gf(BQW.GFL.Gf1(1), 12)
        BQW.EGx.Ex_Gf3(1) = Exist_Open_File_Gf(BQW.GFL.Gf3(1), 13)

        '波形
        BQW.EWx.Ex_Wvs = Exist_Open_File_Wv(BQW.JWL.Jws, 0)
        ' Waveforms use their own slot numbers, 0 and 1, which match the Data_Save_File_Wv calls.
        BQW.EWx.Ex_Wvt = Exist_Open_File_Wv(BQW.JWL.Jwt, 1)
        '----- メニューファイルの更新 -----
        Call UpdateFileMenu(OpenFileName)
        File_Open = 0
    End Function
    ''' <summary>
    ''' Resets to a blank project. It returns 2 when the save prompt is cancelled, not -1 as
    ''' File_Open does, and 0 otherwise. Default values are read from New_File.nqw in STT_PATH
    ''' through OpenFileAs, so that template must follow the same line layout as EQW_Data.txt.
    ''' </summary>
    Public Function File_Open_New(ByRef Main_Txt As String, ByRef BQW As EQW_Data, ByVal NewFileName As String)
        ChDrive(STT_PATH)
        ChDir(STT_PATH)
        '----- 未処理の編集があったら、ユーザに確認 -----
        Dim TMP As Integer
        TMP = SaveCheck(FState.Dirty)
        If TMP = 2 Then
            File_Open_New = TMP
            Exit Function
        End If
        '----- スプレッドを初期化 -----
        Call Init_Include_Data()
        ' ﾌｧｲﾙ名分離
        STT_FTITL = "無題.eqw"
        '----- Cls -----
        BQW.Init()
        ' 格納構造体
        Call OpenFileAs(STT_PATH & "\New_File.nqw", BQW)
        ' 表示メッセージ
        Main_Txt = NewFileName
        '----- ポジションをクリア -----
        FState.Init()
        ' A new project's save dialog starts in the DATA subfolder of STT_PATH.
        STT_FPATH = STT_PATH & "\DATA" ' ﾌｧｲﾙパス
        STT_FTITL = "無題.eqw" ' ﾌｧｲﾙ名
        '----- 最終計算結果を削除 -----
        Call Delete_Cal_File()
        File_Open_New = 0
    End Function
    ''' <summary>
    ''' If the window title still equals NewFileName, the project has no file yet, so this hands
    ''' over to File_SaveAs and returns 0. Otherwise it rebuilds the path from the title: with title
    ''' frmMainName &amp; "site" and STT_FPATH "C:\D\", it writes "C:\D\site.eqw" and returns -1. An
    ''' empty name returns 0 without writing.
    ''' </summary>
    Public Function File_Save(ByRef Main_Txt As String, ByVal NewFileName As String, ByVal StrMainName As String) As Integer
        Dim FileMachine As Integer '取得したﾌｧｲﾙを読み込んだマシン
        Dim FileName As String '取得したﾌｧｲﾙ名
        Dim tmp As String
        FileMachine = 0

        If Main_Txt = NewFileName Then
            Call File_SaveAs(Main_Txt, NewFileName, StrMainName)
            File_Save = 0
        Else
            ' 読み込んだときのファイル名とマシン名を退避
            FileName = Right(FrmMain.Text, Len(FrmMain.Text) - Len(frmMainName))
            If FileName <> "" Then
                If FileMachine = 0 Then
                    ' STT_FPATH keeps its trailing separator from GetFilePath, so plain joining
                    ' gives a full path.
                    FileName = STT_FPATH & FileName & ".eqw" ' ﾌｧｲﾙパス
                End If
                Call File_Save_and_Zip_cmp(FileName)
                File_Save = -1
                ' The path is split again so that STT_FPATH, STT_FTITL and the title all agree
                ' with the file just written.
                Call GetFilePath(FileName, STT_FPATH, STT_FTITL)
                tmp = Left(STT_FTITL, Len(STT_FTITL) - 4)
                Main_Txt = frmMainName & tmp
            Else
                File_Save = 0
                Exit Function
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the settings to STT_CPATH\EQW_Data.txt. Returns -1 when SaveFileAs reports a failure
    ''' and 0 otherwise.
    ''' </summary>
    Private Function Data_Save_File(ByRef BQW As EQW_Data)
        Dim SaveFileName As String = "EQW_Data.txt"
        SaveFileName = STT_CPATH & "\" & SaveFileName
        If SaveFileAs(SaveFileName, BQW) <> 0 Then Return -1
        Return 0
    End Function
    ''' <summary>
    ''' Reads STT_CPATH\EQW_Data.txt, the file that File_Open expects Zip_to_File to have placed in
    ''' the working folder.
    ''' </summary>
    Private Function File_Open_Data(ByRef BQW As EQW_Data)
        '------- 各種データの読み込み ----
        Dim OpenFileName As String = "EQW_Data.txt"
        OpenFileName = STT_CPATH & "\" & OpenFileName
        Call OpenFileAs(OpenFileName, BQW)
        Return 0
    End Function

    ''' <summary>
    ''' Writes the settings file first and throws an IOException if that fails, so no archive is
    ''' built without it. Then each sub file is written to the slot File_Open reads it from, and
    ''' finally File_to_Zip packs the working folder into StrFileName. The data written is the
    ''' module-level EQW.
    ''' </summary>
    Private Sub File_Save_and_Zip_cmp(ByVal StrFileName As String)

        If Data_Save_File(EQW) <> 0 Then
            Throw New IOException("設定ファイルを書き込めませんでした。")
        End If
        '
        Call Data_Save_File_Gf(EQW.GFL.Gfi, 0)
        Call Data_Save_File_Gf(EQW.GFL.EFc(0), 1)
        Call Data_Save_File_Gf(EQW.GFL.AGf, 2)
        Call Data_Save_File_Gf(EQW.GFL.Gfs(0), 3)
        Call Data_Save_File_Gf(EQW.GFL.Gfs(1), 4)
        Call Data_Save_File_Gf(EQW.GFL.Gfs(2), 5)
        Call Data_Save_File_Gf(EQW.GFL.CPf, 6)
        Call Data_Save_File_Gf(EQW.GFL.Gf1(0), 7)
        Call Data_Save_File_Gf(EQW.GFL.Gf3(0), 8)

        'L1波
        Call Data_Save_File_Gf(EQW.JWL.Gfs, 9)
        Call Data_Save_File_Gf(EQW.JWL.Gft, 10)
        Call Data_Save_File_Gf(EQW.GFL.EFc(1), 11)
        Call Data_Save_File_Gf(EQW.GFL.Gf1(1), 12)
        Call Data_Save_File_Gf(EQW.GFL.Gf3(1), 13)
        '
        Call Data_Save_File_Wv(EQW.JWL.Jws, 0)
        Call Data_Save_File_Wv(EQW.JWL.Jwt, 1)
        '----- 一時ﾌｧｲﾙをZIP圧縮して転送 -----
        Call File_to_Zip(StrFileName)
    End Sub

    ''' <summary>
    ''' Returns 1 after writing and 0 when any dialog or prompt is cancelled. The dialog suggests
    ''' "Untitled" for a project with no file yet, and otherwise the current name from the title.
    ''' </summary>
    Public Function File_SaveAs(ByRef Main_Txt As String, ByVal NewFileName As String, ByVal StrMainName As String) As Integer
        Dim FileName As String '取得したﾌｧｲﾙ名
        Dim RtCode As Integer
        If Main_Txt = NewFileName Then
            FileName = "Untitled"
        Else
            FileName = Right(FrmMain.Text, Len(FrmMain.Text) - Len(frmMainName))
        End If
        ' RtCode starts at 0, so the dialog is shown at least once. It stays 0 only when the user
        ' refuses to overwrite, which shows the dialog again. Yes, or a name that does not exist
        ' yet, sets 1 and leaves the loop.
        Do While RtCode = 0
            FileName = Get_SaveDialog_FileName(FrmMain.SaveFileDialog1, FileName)
            If FileName = "" Then
                File_SaveAs = 0
                Exit Function
            End If
            If Dir$(FileName, vbNormal) <> "" Then
                RtCode = AS_MSG("既存の［" & Left(FileName, Len(FileName) - 4) & "］に上書きしますか？", vbYesNoCancel Or vbExclamation, "CHECK", Nothing)

                If RtCode = MsgBoxResult.Yes Then
                    RtCode = 1
                ElseIf RtCode = MsgBoxResult.No Then
                    ' For example, "C:\D\site.eqw" becomes "C:\D\site", which is offered again as
                    ' the dialog's starting name.
                    FileName = Left(FileName, Len(FileName) - 4)
                    RtCode = 0
                Else
                    File_SaveAs = 0
                    Exit Function
                End If
            Else
                RtCode = 1
            End If
        Loop

        If FileName <> "" Then
            Call File_Save_and_Zip_cmp(FileName)
            '----- メニューの更新 -----
            Call UpdateFileMenu(FileName)
            Dim tmp As String

            ' ﾌｧｲﾙ名分離
            Call GetFilePath(FileName, STT_FPATH, STT_FTITL)
            tmp = Left(STT_FTITL, Len(STT_FTITL) - 4)

            STT_GPATH = STT_FPATH ' CHK-GFI.EXEがデフォルトパスを参照できるように
            STT_JPATH = STT_FPATH ' JWavP.EXEが(UP-Jws.EXE)がデフォルトパスを参照できるように
            Main_Txt = frmMainName & tmp
        Else
            File_SaveAs = 0
            Exit Function
        End If
        File_SaveAs = 1
    End Function
    ''' <summary>
    ''' Returns 0 when there are no unsaved edits. When there are, No gives 1, Cancel gives 2, and
    ''' Yes gives 1 if File_Save returned 0 and 0 otherwise. For example, Yes on a project that
    ''' already has a file writes it, File_Save returns -1, and the result is 0. Callers here stop
    ''' only on 2.
    ''' </summary>
    Public Function SaveCheck(ByVal dBL As Boolean)
        Dim Res As Integer
        If dBL Then
            ' データ更新中（ダーティ）なら
            Res = AS_MSG("データは更新されています。保存しますか？", vbYesNoCancel Or vbExclamation, "保存確認", Nothing)
            If Res = MsgBoxResult.Yes Then
                If File_Save(FrmMain.Text, STT_newName, frmMainName) = 0 Then
                    SaveCheck = 1
                Else
                    SaveCheck = 0
                End If
            ElseIf Res = MsgBoxResult.No Then
                SaveCheck = 1
            Else
                SaveCheck = 2
            End If
        Else
            SaveCheck = 0
        End If
    End Function
    ''' <summary>
    ''' Splits at the last backslash or slash (Mono's file dialogs give "/" paths), and the path
    ''' keeps its trailing separator. "C:\A\b.eqw" gives "C:\A\" and "b.eqw". With no separator the
    ''' path is "" and the name is the whole string.
    ''' </summary>
    Public Sub GetFilePath(ByVal Moji As String, ByRef FPath As String, ByRef FName As String)
        Dim iLC As Integer
        If Len(Moji) <= 0 Then
            FPath = ""
            FName = ""
            Exit Sub
        End If
        iLC = Len(Moji)

        Do While iLC >= 1
            If Mid(Moji, iLC, 1) = "\" Or Mid(Moji, iLC, 1) = "/" Then Exit Do
            iLC = iLC - 1
        Loop

        FPath = Mid(Moji, 1, iLC)

        ' Mid with a start past the end returns "", so a path that ends in a separator gives an
        ' empty name: "C:\A\" gives "C:\A\" and "".
        FName = Mid(Moji, iLC + 1)
    End Sub
    ''' <summary>
    ''' The order matters. The position is found from the current menu, the stored keys are shifted
    ''' and the new path is written, and only then is the menu rebuilt from the store.
    ''' </summary>
    Public Sub UpdateFileMenu(ByVal FileName As String)
        Dim nPos As Integer
        Call OnRecentFileList(FileName, nPos)
        Call WriteRecentFile(FileName, nPos)
        Call GetRecentFile()
    End Sub
    ''' <summary>
    ''' Compares FileName with the text of menu items 1 to 4. nPos becomes the matching index, or 4
    ''' when there is no match, so that WriteRecentFile drops the oldest entry. The Boolean result
    ''' is returned as an Integer, -1 or 0.
    ''' </summary>
    Public Function OnRecentFileList(ByVal FileName As String, ByRef nPos As Integer) As Integer
        Dim LCnt As Integer

        For LCnt = 1 To 4
            If RecentFile(LCnt).Text = FileName Then
                OnRecentFileList = True
                nPos = LCnt
                Exit Function
            End If
        Next
        OnRecentFileList = False
        nPos = 4
    End Function
    Public Sub WriteRecentFile(ByVal FileName As String, ByVal nPos As Integer)
        Dim LCnt As Integer
        Dim SectionName As String
        Dim sFile As String

        ' Works downward from nPos - 1 so each key is copied to the next one before that one is
        ' overwritten. With nPos = 4, key 3 goes to 4, then 2 to 3, then 1 to 2. Empty keys are
        ' skipped, and the path then goes into RecentFile1. If the path was already at 3, only
        ' keys 2 and 1 move, so it is not listed twice.
        For LCnt = nPos - 1 To 1 Step -1
            SectionName = "RecentFile" & LCnt
            sFile = GetSetting(AppName:="EQW_CRX", Section:="Recent Files", Key:=SectionName)

            If sFile <> "" Then
                SectionName = "RecentFile" & (LCnt + 1)
                SaveSetting(AppName:="EQW_CRX", Section:="Recent Files", Key:=SectionName, Setting:=sFile)
            End If
        Next
        SaveSetting(AppName:="EQW_CRX", Section:="Recent Files", Key:="RecentFile1", Setting:=FileName)
    End Sub
    Public Sub GetRecentFile()
        Dim FileName As String
        Dim RetVal As Object
        Dim LCnt As Integer

        ' RecentFile1 is read only to check whether any entry is stored at all.
        FileName = GetSetting(AppName:="EQW_CRX", Section:="Recent Files", Key:="RecentFile1")

        ' Menu item 0 is never touched here. Items 1 to 4 are cleared first so that entries no
        ' longer stored do not stay visible, also when none is left.
        For LCnt = 0 To 3
            RecentFile(LCnt + 1).Text = ""
            RecentFile(LCnt + 1).Visible = False
        Next

        If FileName <> "" Then

            ' GetAllSettings returns rows of key and value, so column 1 of each row is the stored
            ' path. The rows come in no fixed order (Mono's registry), so each goes to the item its
            ' key names: "RecentFile3" to item 3.
            RetVal = GetAllSettings(AppName:="EQW_CRX", Section:="Recent Files")

            For LCnt = 0 To UBound(RetVal) ' リスト表示
                ' The key's characters from position 11 on follow the ten-character prefix
                ' "RecentFile". Val turns them into the menu index, and column 1 supplies the
                ' text.
                RecentFile(Val(Mid(RetVal(LCnt, 0), 11))).Text = RetVal(LCnt, 1)
                RecentFile(Val(Mid(RetVal(LCnt, 0), 11))).Visible = True
            Next
        End If

    End Sub
    ''' <summary>
    ''' Reads the file as Shift-JIS and counts the lines after the first, header, line. A three-line
    ''' file gives 2. Any open or read error returns -1.
    ''' </summary>
    Public Function Open_File_LineCount(ByVal OpenFileName As String)
        Dim LCnt As Integer = 0

        Try
            Using SR As New StreamReader(OpenFileName, Encoding.GetEncoding("Shift-JIS"))

                SR.ReadLine()

                Do While SR.Peek() > -1
                    SR.ReadLine()
                    LCnt = LCnt + 1
                Loop
            End Using
        Catch ems As Exception
            Open_File_LineCount = -1
            Exit Function
        End Try
        Open_File_LineCount = LCnt
    End Function
    ''' <summary>
    ''' Counts the lines after the header whose first comma-separated field is not numeric, so 0
    ''' means every data line starts with a number. "abc,1" counts and "1.5,2" does not. An empty
    ''' line also counts, because IsNumeric("") is False. A read error gives -1.
    ''' </summary>
    Public Function Open_File_Num_Check(ByVal OpenFileName As String)
        Dim NumChkErr As Integer = 0

        Try
            Using SR As New StreamReader(OpenFileName, Encoding.GetEncoding("Shift-JIS"))

                SR.ReadLine()

                Do While SR.Peek() > -1
                    If Not IsNumeric(SR.ReadLine.Split(","c)(0)) Then
                        NumChkErr = NumChkErr + 1
                    End If
                Loop
            End Using
        Catch ems As Exception
            Open_File_Num_Check = -1
            Exit Function
        End Try
        Open_File_Num_Check = NumChkErr

    End Function
    ''' <summary>
    ''' Classifies the file by its total line count, header included, with S holding the last line
    ''' read. 8192 lines give 1 if every line is exactly 30 characters long, and -1 otherwise. 2050
    ''' lines give 2. 8193 lines give 1 if the last line has no comma, and 0 if it has one. Any
    ''' other count, or a read error, gives -1.
    ''' </summary>
    Public Function Open_File_TransCheck(ByVal OpenFileName As String)

        Dim S As String = Nothing
        Dim Len30Str As Integer = 0
        Dim LCnt As Integer = 0
        Try
            Using SR As New StreamReader(OpenFileName, Encoding.GetEncoding("Shift-JIS"))

                Do While SR.Peek() > -1
                    S = SR.ReadLine()
                    If S.Length = 30 Then
                        Len30Str = Len30Str + 1
                    End If
                    LCnt = LCnt + 1
                Loop
            End Using
        Catch ems As Exception
            Open_File_TransCheck = -1
            Exit Function
        End Try

        If LCnt = 8192 Then
            If LCnt = Len30Str Then
                Open_File_TransCheck = 1
            Else
                Open_File_TransCheck = -1
            End If
        ElseIf LCnt = 2050 Then
            Open_File_TransCheck = 2
        ElseIf LCnt = 8193 Then
            If S.Split(","c).Length = 1 Then
                Open_File_TransCheck = 1
            Else
                Open_File_TransCheck = 0
            End If
        Else
            Open_File_TransCheck = -1
        End If

    End Function
    ''' <summary>
    ''' Reads the line layout that SaveFileAs writes, in the same order, skipping the heading lines.
    ''' Numbers are taken from fixed 11-character columns, so the text after the values on each line
    ''' is never parsed. Each array's length decides how many columns are read, so it must equal the
    ''' count that was written.
    ''' </summary>
    Public Function OpenFileAs(ByVal OpenFileName As String, ByRef BQW As EQW_Data)

        Dim DShot As String
        Try
            Using SR As New StreamReader(OpenFileName, Encoding.GetEncoding("Shift-JIS"))

                DShot = SR.ReadLine()
                CHK_SYS_VER = Val(DShot)

                ' Skips the heading line written before the switch value.
                DShot = SR.ReadLine
                DShot = SR.ReadLine()
                BQW.EGF.sw_Gfi = Val(Mid(DShot, 1, 11))

                DShot = SR.ReadLine
                DShot = SR.ReadLine()

                ' Column LCnt starts at character 1 + 11 * LCnt. Columns 0, 1 and 2 start at 1, 12
                ' and 23.
                For LCnt As Integer = 0 To BQW.EGF.Pk_Gfs.Length - 1
                    BQW.EGF.Pk_Gfs(LCnt) = Val(Mid(DShot, 1 + 11 * LCnt, 11))
                Next
                DShot = SR.ReadLine()  '$ｻｲﾄ増幅特性・H/Vスペクトル比のピーク値グラフ表示
                For LCnt As Integer = 0 To BQW.EGF.PkgGfs.Length - 1
                    BQW.EGF.PkgGfs(LCnt) = Val(Mid(DShot, 1 + 11 * LCnt, 11))
                Next
                DShot = SR.ReadLine()  '$ｻｲﾄ増幅特性・H/Vスペクトル比グラフ表示
                For LCnt As Integer = 0 To BQW.EGF.GphGfs.Length - 1
                    BQW.EGF.GphGfs(LCnt) = Val(Mid(DShot, 1 + 11 * LCnt, 11))
                Next
                DShot = SR.ReadLine()  '$ｻｲﾄ増幅特性平行移動量
                BQW.EGF.Vl_Gfs = Val(Mid(DShot, 1, 11))

                DShot = SR.ReadLine()
                DShot = SR.ReadLine()
                BQW.EWv.sw_Gfs = Val(Mid(DShot, 1, 11))
                DShot = SR.ReadLine()
                BQW.EWv.sw_Gft = Val(Mid(DShot, 1, 11))

                ' Skips the heading line written before the file paths.
                DShot = SR.ReadLine()

                ' Five paths and then three, one per line, in the order SaveFileAs writes them.
                ' The lines are kept whole, with no column slicing.
                For LCnt As Integer = 0 To 4
                    DShot = SR.ReadLine()
                    BQW.EGF.I_Data_File_Path(LCnt) = DShot
                Next

                For LCnt As Integer = 0 To 2
                    DShot = SR.ReadLine()
                    BQW.EWv.I_Data_File_Path(LCnt) = DShot
                Next


            End Using

            FState.Init() '----- ポジションをクリア*****
        Catch ems As Exception
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Overwrites SaveFileName as Shift-JIS: the version line, then headings and values in the
    ''' order OpenFileAs reads them. Each number is formatted by ValToStr with width 11 and followed
    ''' by explanatory text. Returns -1 on any error. FState.Init runs only after the writer has
    ''' closed without error.
    ''' </summary>
    Public Function SaveFileAs(ByVal SaveFileName As String, ByVal BQW As EQW_Data)

        Dim DShot As String
        Try

            Using SW As New StreamWriter(SaveFileName, False, Encoding.GetEncoding("Shift-JIS"))
                DShot = SYS_VER_NUM
                SW.WriteLine(DShot)
                DShot = "$サイト増幅特性（引き上げ）"
                SW.WriteLine(DShot)

                ' OpenFileAs reads only the first 11 characters here, so the text appended after
                ' the value can be changed without breaking loading, but the width of 11 cannot.
                DShot = ValToStr(BQW.EGF.sw_Gfi, "0", 11) & "     $サイト増幅特性の位置　0：工学的基盤　1：地表面"
                SW.WriteLine(DShot)

                DShot = "$竹補正"
                SW.WriteLine(DShot)

                DShot = ""
                For LCnt As Integer = 0 To BQW.EGF.Pk_Gfs.Length - 1
                    ' All values go on one line with no separator. With three entries the values
                    ' fill characters 1 to 33, which matches OpenFileAs's column slicing.
                    DShot = DShot & ValToStr(BQW.EGF.Pk_Gfs(LCnt), "0", 11)
                Next
                DShot = DShot & "     $サイト増幅特性・H/Vスペクトル比のピーク値表示　　　　0：しない　1：する"
                SW.WriteLine(DShot)
                DShot = ""
                For LCnt As Integer = 0 To BQW.EGF.PkgGfs.Length - 1
                    DShot = DShot & ValToStr(BQW.EGF.PkgGfs(LCnt), "0", 11)
                Next
                DShot = DShot & "     $サイト増幅特性・H/Vスペクトル比のピーク値グラフ表示　0：しない　1：する"
                SW.WriteLine(DShot)
                DShot = ""
                For LCnt As Integer = 0 To BQW.EGF.GphGfs.Length - 1
                    DShot = DShot & ValToStr(BQW.EGF.GphGfs(LCnt), "0", 11)
                Next
                DShot = DShot & "     $サイト増幅特性・H/Vスペクトル比グラフ表示           　　　　　　0：しない　1：する"
                SW.WriteLine(DShot)

                DShot = ValToStr(BQW.EGF.Vl_Gfs, "0", 11) & "     $サイト増幅特性平行移動量"
                SW.WriteLine(DShot)

                DShot = "$L1地震動補正"
                SW.WriteLine(DShot)
                DShot = ValToStr(BQW.EWv.sw_Gfs, "0", 11) & "     $サイト増幅特性（参照地点）"
                SW.WriteLine(DShot)
                DShot = ValToStr(BQW.EWv.sw_Gft, "0", 11) & "     $サイト増幅特性（対象地点）"
                SW.WriteLine(DShot)

                DShot = "$設定ファイル"
                SW.WriteLine(DShot)

                ' The path lines are written without a heading between the two groups, so
                ' OpenFileAs tells them apart by count alone.
                For LCnt As Integer = 0 To 4
                    DShot = BQW.EGF.I_Data_File_Path(LCnt)
                    SW.WriteLine(DShot)
                Next

                For LCnt As Integer = 0 To 2
                    DShot = BQW.EWv.I_Data_File_Path(LCnt)
                    SW.WriteLine(DShot)
                Next

            End Using

            FState.Init()
        Catch ems As Exception
            Return -1
        End Try
        Return 0
    End Function

End Module
