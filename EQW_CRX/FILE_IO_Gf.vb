' Loads and saves point curves held in a GF_Data as paired fx and Gf arrays. File_Open_Gf takes a
' path from FrmMain's open dialog or from its argument. Open_File_TransCheck then classifies the
' file, and the result sends it to the comma-separated reader Open_File_Gfs or the fixed-width
' reader Open_File_EFc. The Exist, Copy and Save helpers work on fixed working files under
' STT_CPATH, named by Set_Gf_FileName and titled by Set_Gf_Mj for the same index, and they read
' silently with exactly 8192 points required. Return codes differ: the open and save routines give
' 0 for success, while Exist_Open_File_Gf and Copy_and_Open_File_Gf give 1.
Imports System.IO

Module FILE_IO_Gf

    '振幅特性　登録

    Function File_Open_Gf(ByVal SW As Integer, ByVal CSW As Integer, ByRef Gf As GF_Data, _
                          ByVal FileName As String,
                          ByRef GetFileName As String) As Integer

        Dim strFileName As String = ""
        Dim OpenFileName As String = ""

        ' SW = 0 asks the user through FrmMain's open dialog, starting in STT_GPATH; any other SW
        ' uses FileName as given. Cancelling returns -1 and leaves GetFileName untouched.
        If SW = 0 Then
            Dim ret As DialogResult

            With FrmMain.OpenFileDialog1
                .FileName = ""
                .Filter = "全てのファイル(*.*)|*.*"
                .InitialDirectory = STT_GPATH
            End With

            'ダイアログボックス表示
            ret = FrmMain.OpenFileDialog1.ShowDialog()

            'ＯＫがクリックされた時の処理
            If ret = System.Windows.Forms.DialogResult.OK Then
                OpenFileName = FrmMain.OpenFileDialog1.FileName
            Else
                OpenFileName = ""
                File_Open_Gf = -1
                GoTo Exit_Open_File_Gf
            End If
        Else
            OpenFileName = FileName
        End If

        Dim sw1 As Integer

        ' The classification picks the reader: 0 reads comma pairs and demands exactly 8192 lines,
        ' 1 reads the fixed-width layout, and 2 reads comma pairs of any length and then runs
        ' Set_DGF_Fnc on the result. Any other value fails with -1. CSW is passed on as
        ' Open_File_Gfs's message switch, so a nonzero CSW suppresses the data-count warning.
        sw1 = Open_File_TransCheck(OpenFileName)

        If sw1 = 0 Then
            If Open_File_Gfs(Gf, OpenFileName, CSW, 0) = 0 Then
                Call GetFilePath(OpenFileName, STT_GPATH, strFileName)
            Else
                File_Open_Gf = -1 : GoTo Exit_Open_File_Gf
            End If
        ElseIf sw1 = 1 Then
            If Open_File_EFc(Gf, OpenFileName) = 0 Then
                Call GetFilePath(OpenFileName, STT_GPATH, strFileName)
            Else
                File_Open_Gf = -1 : GoTo Exit_Open_File_Gf
            End If
        ElseIf sw1 = 2 Then
            If Open_File_Gfs(Gf, OpenFileName, CSW, 1) = 0 Then
                Call Set_DGF_Fnc(Gf)
                Call GetFilePath(OpenFileName, STT_GPATH, strFileName)
            Else
                File_Open_Gf = -1 : GoTo Exit_Open_File_Gf
            End If
        Else
            File_Open_Gf = -1 : GoTo Exit_Open_File_Gf
        End If

        ' GetFileName is written only on success, so callers receive the chosen path only when the
        ' result is 0.
        GetFileName = OpenFileName
        File_Open_Gf = 0

Exit_Open_File_Gf:
    End Function


    'サイト特性ファイルオープン
    Function Open_File_Gfs(ByRef Gf As GF_Data, ByVal OpenFileName As String, ByVal sw As Integer, ByVal dsw As Integer)

        ' Returns 1 when the line count is wrong or reading fails partway, else 0. Read errors are
        ' caught and return 1.
        Dim ng As Integer
        ng = Open_File_LineCount(OpenFileName)

        ' The count check applies only when dsw = 0; with any other dsw, Gf is sized from whatever
        ' count comes back.
        If dsw = 0 Then
            If ng <> 8192 Then
                If sw = 0 Then
                    Call AS_MSG("データ数が正しくありません" + Chr(13) _
                                + "適切なデータ数は8192個です", MsgBoxStyle.OkOnly, "ファイルエラー")
                End If
                Open_File_Gfs = 1 : Exit Function
            End If
        End If

        ' Gf is re-initialised for ng points before reading, and ng is then reused as the write
        ' index.
        Call Gf.Init(ng)
        ng = 0

        Try
            Using sr As StreamReader = New StreamReader(OpenFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim criteria() As String
                ' The first line is a title and is discarded, matching the title line
                ' Save_File_Gfs writes.
                sr.ReadLine()

                Do While sr.Peek() > -1
                    ' A line without a comma throws on criteria(1), and the catch refuses the file.
                    criteria = sr.ReadLine().Split(",")

                    ' Val reads only the leading number, so "1.5x" gives 1.5 and "abc" gives 0
                    ' instead of an error.
                    Gf.fx(ng) = Val(criteria(0))
                    Gf.Gf(ng) = Val(criteria(1))
                    ng += 1
                Loop
            End Using
        Catch ex As Exception
            Open_File_Gfs = 1 : Exit Function
        End Try
        ' SW is set to 0 here and to 1 by Open_File_EFc, so it records which reader filled Gf.
        Gf.SW = 0
        Open_File_Gfs = 0
    End Function

    'サイト特性ファイルオープン
    Function Open_File_EFc(ByRef Gf As GF_Data, ByVal OpenFileName As String)

        ' The arrays are sized for 8192 points whatever the file holds.
        Call Gf.Init(8192)
        Dim i As Integer = 0

        Try
            Using sr As StreamReader = New StreamReader(OpenFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim buffer As String

                buffer = sr.ReadLine()

                Do While sr.Peek() > -1
                    buffer = sr.ReadLine()
                    ' Columns are fixed-width: characters 1–15 give fx and 16–30 give Gf. A line
                    ' with "0.1" padded to 15 characters followed by "2.0" padded to 15 therefore
                    ' yields fx = 0.1 and Gf = 2.0.
                    Gf.fx(i) = Val(Mid(buffer, 1, 15))
                    Gf.Gf(i) = Val(Mid(buffer, 16, 15))
                    i += 1
                Loop
                ' After the last data line, one extra point is appended at fx = 50 that repeats
                ' the last Gf value. For example, 100 data lines fill indexes 0–99, and index 100
                ' gets fx = 50 with Gf copied from index 99.
                Gf.fx(i) = 50 : Gf.Gf(i) = Gf.Gf(i - 1)
            End Using
        Catch ex As Exception
        End Try
        ' The Catch is empty, so this reader reports 0 and sets SW to 1 whether or not reading
        ' finished.
        Gf.SW = 1
        Open_File_EFc = 0

    End Function


    ''' <summary>
    ''' Writes the title mj, then "fx,Gf" per point with 12 decimals, so 0.5 becomes
    ''' "0.500000000000". Write errors are caught and return 1, otherwise the result is 0.
    ''' </summary>
    Function Save_File_Gfs(ByVal Gf As GF_Data, ByVal SaveFileName As String, ByVal mj As String)

        Try
            Using sr As StreamWriter = New StreamWriter(SaveFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim buffer As String
                Dim i As Integer

                buffer = mj
                sr.WriteLine(buffer)

                For i = 0 To Gf.ng - 1
                    buffer = Format(Gf.fx(i), "#0.000000000000") + "," + Format(Gf.Gf(i), "#0.000000000000")
                    sr.WriteLine(buffer)
                Next

            End Using
        Catch ex As Exception
            Save_File_Gfs = 1 : Exit Function
        End Try
        Save_File_Gfs = 0
    End Function

    Function Exist_Open_File_Gf(ByRef Gf As GF_Data, ByVal Index As Integer)

        Dim StrFileName As String

        ' The path is the fixed working file for Index inside STT_CPATH.
        StrFileName = Set_Gf_FileName(Index)
        StrFileName = STT_CPATH + "\" + StrFileName

        If System.IO.File.Exists(StrFileName) Then
            ' Reads silently (sw = 1) with the 8192-point check (dsw = 0). The result is inverted,
            ' so 1 means loaded and 0 means missing or rejected.
            If Open_File_Gfs(Gf, StrFileName, 1, 0) = 0 Then
                Exist_Open_File_Gf = 1
            Else
                Exist_Open_File_Gf = 0
            End If
        Else
            Exist_Open_File_Gf = 0
        End If

    End Function

    Function Copy_and_Open_File_Gf(ByRef Gf As GF_Data, ByVal StrFileName As String, ByVal Index As Integer)

        Dim FileName As String

        If System.IO.File.Exists(StrFileName) Then
            FileName = Set_Gf_FileName(Index)
            FileName = STT_CPATH + "\" + FileName

            ' The source overwrites any existing working copy before it is read back, so the
            ' working file changes even when the read then fails.
            System.IO.File.Copy(StrFileName, FileName, True)
            If Open_File_Gfs(Gf, FileName, 1, 0) = 0 Then
                Copy_and_Open_File_Gf = 1
            Else
                Copy_and_Open_File_Gf = 0
            End If
        Else
            Copy_and_Open_File_Gf = 0
        End If
    End Function

    Function Data_Save_File_Gf(ByRef Gf As GF_Data, ByVal Index As Integer)

        Dim StrFileName As String

        ' Only curves of exactly 8192 points are saved; any other count returns 1 without touching
        ' the file.
        If Gf.ng <> 8192 Then
            Data_Save_File_Gf = 1
        Else
            StrFileName = Set_Gf_FileName(Index)
            StrFileName = STT_CPATH + "\" + StrFileName

            ' The title line comes from Set_Gf_Mj with the same Index, which keeps file name and
            ' title paired.
            If Save_File_Gfs(Gf, StrFileName, Set_Gf_Mj(Index)) <> 0 Then
                Data_Save_File_Gf = 1 : Exit Function
            End If
            Data_Save_File_Gf = 0
        End If

    End Function

    Function Save_and_Copy_File_Gf(ByRef Gf As GF_Data, ByVal StrFileName As String, ByVal Index As Integer)

        Dim FileName As String

        If Gf.ng <> 8192 Then
            Save_and_Copy_File_Gf = 1
        Else
            FileName = Set_Gf_FileName(Index)
            FileName = STT_CPATH + "\" + FileName

            If Save_File_Gfs(Gf, FileName, Set_Gf_Mj(Index)) <> 0 Then
                Save_and_Copy_File_Gf = 1 : Exit Function
            End If
            ' The copy runs only after the working file was written successfully, and it
            ' overwrites StrFileName if present.
            System.IO.File.Copy(FileName, StrFileName, True)
            Save_and_Copy_File_Gf = 0
        End If

    End Function

    Function Set_Gf_FileName(ByVal Index As Integer) As String

        ' Indexes outside 0–13 leave the result empty, so callers build a path that ends in the
        ' backslash after STT_CPATH.
        Set_Gf_FileName = ""

        Select Case Index
            Case 0 : Set_Gf_FileName = "Gfi_gfd0.csv"
            Case 1 : Set_Gf_FileName = "Efc_gfd0.csv"
            Case 2 : Set_Gf_FileName = "AGf_gfd0.csv"
            Case 3 : Set_Gf_FileName = "Gfs_tke1.csv"
            Case 4 : Set_Gf_FileName = "Gs1_tke1.csv"
            Case 5 : Set_Gf_FileName = "Gs2_tke1.csv"
            Case 6 : Set_Gf_FileName = "CPf_tke3.csv"
            Case 7 : Set_Gf_FileName = "Gf1_tke1.csv"
            Case 8 : Set_Gf_FileName = "Gf3_tke3.csv"
            Case 9 : Set_Gf_FileName = "Gfs_L1wv.csv"
            Case 10 : Set_Gf_FileName = "Gft_L1wv.csv"
            Case 11 : Set_Gf_FileName = "Efc_gfd1.csv"
            Case 12 : Set_Gf_FileName = "Gf1_gfd1.csv"
            Case 13 : Set_Gf_FileName = "Gf3_gfd1.csv"
        End Select

    End Function

    Private Function Set_Gf_Mj(ByVal Index As Integer) As String

        Set_Gf_Mj = ""

        ' Each case pairs with the same case in Set_Gf_FileName; for example, Index 3 writes
        ' Gfs_tke1.csv with this case-3 title.
        Select Case Index
            Case 0 : Set_Gf_Mj = "サイト増幅特性（ファイル読込）"
            Case 1 : Set_Gf_Mj = "伝達関数（引き上げ）"
            Case 2 : Set_Gf_Mj = "サイト増幅特性（引き上げ処理）"
            Case 3 : Set_Gf_Mj = "サイト増幅特性（参照地点：補正対象）"
            Case 4 : Set_Gf_Mj = "H/Vスペクトル比（対象地点）"
            Case 5 : Set_Gf_Mj = "H/Vスペクトル比（参照地点）"
            Case 6 : Set_Gf_Mj = "キャップ関数"
            Case 7 : Set_Gf_Mj = "サイト増幅特性－竹Ver1補正（地震基盤～地表面）"
            Case 8 : Set_Gf_Mj = "サイト増幅特性－竹Ver3補正（地震基盤～地表面）"
            Case 9 : Set_Gf_Mj = "サイト増幅特性（参照地点）L1地震動補正処理"
            Case 10 : Set_Gf_Mj = "サイト増幅特性（対象地点）L1地震動補正処理"
            Case 11 : Set_Gf_Mj = "伝達関数（引き戻し）"
            Case 12 : Set_Gf_Mj = "サイト増幅特性－竹Ver1補正（地震基盤～工学的基盤）"
            Case 13 : Set_Gf_Mj = "サイト増幅特性－竹Ver3補正（地震基盤～工学的基盤）"
        End Select

    End Function

End Module
