' Loads and saves acceleration time histories held in a JW_Data. File_Open_Js takes a path from
' FrmMain's open dialog or its argument and hands it to Open_File_JWv. That reader rejects
' non-numeric content or more than 16384 lines and assigns times in 0.01 steps. Working copies
' under STT_CPATH are named by Set_Wv_FileName and titled by Set_Wv_Mj for the same index, while
' File_SaveAs_Js drives a save dialog with its own overwrite prompt and writes a count-and-step
' header through Save_File_Js. Success codes vary: the open and plain save routines return 0 on
' success, while the Exist and Copy helpers and File_SaveAs_Js return 1.
Imports System.IO

Module FILE_IO_Js

    Function File_Open_Js(ByVal SW As Integer, ByVal CSW As Integer, ByRef Wv As JW_Data, _
                          ByVal FileName As String, _
                          ByRef GetFileName As String) As Integer

        Dim strFileName As String = ""
        Dim OpenFileName As String = ""

        'sw = 0 通常の処理でファイルのオープンを行う場合,
        'sw = 1 事前に指定されたファイルのオープンを行う場合,

        If SW = 0 Then
            Dim ret As DialogResult

            With FrmMain.OpenFileDialog1
                .FileName = ""
                .Filter = "全てのファイル(*.*)|*.*"
                .InitialDirectory = STT_JPATH
            End With

            'ダイアログボックス表示
            ret = FrmMain.OpenFileDialog1.ShowDialog()

            'ＯＫがクリックされた時の処理
            If ret = System.Windows.Forms.DialogResult.OK Then
                OpenFileName = FrmMain.OpenFileDialog1.FileName
            Else
                OpenFileName = ""
                File_Open_Js = -1 : GoTo Exit_File_Open_Js
            End If
        Else
            OpenFileName = FileName
        End If

        Dim sw1 As Integer

        ' Failure codes from Open_File_JWv pass through unchanged: 1 for non-numeric content and 2
        ' for too many lines. A cancelled dialog gives -1 instead.
        sw1 = Open_File_JWv(Wv, OpenFileName, CSW)

        If sw1 = 0 Then
            GetFilePath(OpenFileName, STT_JPATH, strFileName)
            ' GetFileName is set only on success.
            GetFileName = OpenFileName
            File_Open_Js = 0
        Else
            File_Open_Js = sw1 : GoTo Exit_File_Open_Js
        End If

Exit_File_Open_Js:

    End Function

    '地震波形（加速度）ファイルオープン
    Function Open_File_JWv(ByRef Wv As JW_Data, ByVal OpenFileName As String, ByVal sw As Integer)

        Dim ng As Integer

        ' Content is checked before the count, so a file failing both checks shows the non-numeric
        ' message and returns 1.
        ng = Open_File_Num_Check(OpenFileName)
        If ng > 0 Then
            If sw = 0 Then
                Call AS_MSG("データが適切ではありません" + Chr(13) _
                   + "データ内に数字以外の文字列が設定されています", MsgBoxStyle.OkOnly, "ファイルエラー")
            End If
            Open_File_JWv = 1 : Exit Function
        End If

        ng = Open_File_LineCount(OpenFileName)
        ' Any count up to 16384 is accepted, including short files. sw = 0 shows the message, and
        ' any other value stays silent.
        If ng > 16384 Then
            If sw = 0 Then
                Call AS_MSG("データ数が正しくありません" + Chr(13) _
                   + "適切なデータ数は16384個以下です", MsgBoxStyle.OkOnly, "ファイルエラー")
            End If
            Open_File_JWv = 2 : Exit Function
        End If

        Call Wv.Init(ng)

        ng = 0

        Try
            Using sr As StreamReader = New StreamReader(OpenFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim criteria() As String
                ' The first line is a header and is skipped.
                sr.ReadLine()

                Do While sr.Peek() > -1
                    criteria = sr.ReadLine().Split(",")

                    ' Samples are placed 0.01 apart, so index 250 gets time 2.5. Only the first
                    ' comma field of each line is read, through Val.
                    Wv.tx(ng) = 0.01 * ng
                    Wv.Ac(ng) = Val(criteria(0))
                    ng += 1
                Loop
            End Using
        Catch ex As Exception
        End Try
        ' The Catch is empty, so reaching this point returns 0 even if the loop stopped early.
        Open_File_JWv = 0

    End Function

    ''' <summary>
    ''' Writes the title mj, then one acceleration per line with 12 decimals. Write errors are
    ''' caught and return 1.
    ''' </summary>
    Function Save_File_JWv(ByVal Wv As JW_Data, ByVal SaveFileName As String, ByVal mj As String)

        Try
            Using sr As StreamWriter = New StreamWriter(SaveFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                Dim buffer As String
                Dim i As Integer
                buffer = mj : sr.WriteLine(buffer)
                For i = 0 To Wv.ng - 1
                    buffer = Format(Wv.Ac(i), "#0.000000000000")
                    sr.WriteLine(buffer)
                Next

            End Using
        Catch ex As Exception
            Save_File_JWv = 1 : Exit Function
        End Try
        Save_File_JWv = 0

    End Function

    Function Exist_Open_File_Wv(ByRef Wv As JW_Data, ByVal Index As Integer)

        Dim StrFileName As String

        StrFileName = Set_Wv_FileName(Index)
        StrFileName = STT_CPATH + "\" + StrFileName

        If System.IO.File.Exists(StrFileName) Then
            ' Reads the working file for Index silently; 1 means loaded, and 0 means missing or
            ' rejected.
            If Open_File_JWv(Wv, StrFileName, 1) = 0 Then
                Exist_Open_File_Wv = 1
            Else
                Exist_Open_File_Wv = 0
            End If
        Else
            Exist_Open_File_Wv = 0
        End If

    End Function

    Function Copy_and_Open_File_Wv(ByRef Wv As JW_Data, ByVal StrFileName As String, ByVal Index As Integer)

        Dim FileName As String

        If System.IO.File.Exists(StrFileName) Then
            FileName = Set_Wv_FileName(Index)
            FileName = STT_CPATH + "\" + FileName

            ' The working copy is overwritten before it is read back, so it changes even if the
            ' read then fails.
            System.IO.File.Copy(StrFileName, FileName, True)
            If Open_File_JWv(Wv, FileName, 1) = 0 Then
                Copy_and_Open_File_Wv = 1
            Else
                Copy_and_Open_File_Wv = 0
            End If
        Else
            Copy_and_Open_File_Wv = 0
        End If

    End Function

    Function Data_Save_File_Wv(ByRef Wv As JW_Data, ByVal Index As Integer)

        Dim StrFileName As String

        ' Only an empty waveform is refused; any nonzero count is saved, unlike the fixed 8192
        ' count required for curves.
        If Wv.ng = 0 Then
            Data_Save_File_Wv = 1
        Else
            StrFileName = Set_Wv_FileName(Index)
            StrFileName = STT_CPATH + "\" + StrFileName

            If Save_File_JWv(Wv, StrFileName, Set_Wv_Mj(Index)) <> 0 Then Data_Save_File_Wv = 1 : Exit Function
            Data_Save_File_Wv = 0
        End If

    End Function
    Function Save_and_Copy_File_Wv(ByRef Wv As JW_Data, ByVal StrFileName As String, ByVal Index As Integer)

        Dim FileName As String

        If Wv.ng = 0 Then
            Save_and_Copy_File_Wv = 1
        Else
            FileName = Set_Wv_FileName(Index)
            FileName = STT_CPATH + "\" + FileName

            If Save_File_JWv(Wv, FileName, Set_Wv_Mj(Index)) <> 0 Then Save_and_Copy_File_Wv = 1 : Exit Function
            ' The copy happens only after the working file was written, and it overwrites
            ' StrFileName.
            System.IO.File.Copy(FileName, StrFileName, True)

            Save_and_Copy_File_Wv = 0
        End If

    End Function

    Function Set_Wv_FileName(ByVal Index As Integer) As String

        Set_Wv_FileName = ""

        ' Only Index 0 and 1 are named; any other index gives an empty name and so a bare
        ' STT_CPATH path.
        Select Case Index
            Case 0 : Set_Wv_FileName = "Wvs_L1wv.csv"
            Case 1 : Set_Wv_FileName = "Wvt_L1wv.csv"
        End Select

    End Function

    Private Function Set_Wv_Mj(ByVal Index As Integer) As String

        Set_Wv_Mj = ""

        ' Case numbers pair with those in Set_Wv_FileName.
        Select Case Index
            Case 0 : Set_Wv_Mj = "L1地震動　加速度波形時刻歴（参照地点）"
            Case 1 : Set_Wv_Mj = "L1地震動　加速度波形時刻歴（対象地点）"
        End Select
    End Function

    Private Function Get_SaveDialog_FileName(ByRef SDlg As System.Windows.Forms.SaveFileDialog, _
                                             ByVal FileName As String)

        Dim ext As String

        ext = SDlg.DefaultExt
        With SDlg
            .AddExtension = True                    '自動的に拡張子をつける
            .FileName = FileName    '初期ファイル名
            .Filter = "L1地震波形(*.txt)|*.txt"  'ファイルの種類
            .InitialDirectory = STT_FPATH 'カレントディレクトリ
            ' Overwrite prompting is turned off here because File_SaveAs_Js asks the question
            ' itself after the dialog closes.
            .OverwritePrompt = False                'ファイルが存在する場合、上書きの確認
            .DefaultExt = ".eqw"              '拡張子
        End With

        ext = SDlg.DefaultExt


        '２．ダイアログを表示する
        If (SDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            '３．選択されたファイル名を表示する
            Get_SaveDialog_FileName = SDlg.FileName
        Else
            ' Cancel yields an empty string, which File_SaveAs_Js treats as abandoning the save.
            Get_SaveDialog_FileName = ""
        End If


    End Function

    Function File_SaveAs_Js(ByVal Wv As JW_Data) As Integer

        Dim sw As Integer
        Dim strFileName As String

        ' An empty waveform is reported and returns 0.
        If Wv.ng = 0 Then
            Call AS_MSG("地震波形の補正処理が行われていません", MsgBoxStyle.OkOnly, "エラー")
            File_SaveAs_Js = 0 : Exit Function
        End If

        Dim FileName As String = ""

        ' sw starts at 0 from the Integer default and becomes 1 once a name is settled; the loop
        ' re-opens the dialog after each No.
        While sw = 0
            FileName = Get_SaveDialog_FileName(FrmMain.SaveFileDialog1, FileName)

            If FileName = "" Then
                File_SaveAs_Js = 0 : GoTo Exit_File_Save_As_Js
            End If

            ' Dir returns a non-empty name when the file already exists.
            strFileName = Dir(FileName)

            If strFileName <> "" Then

                '既存のファイルに上書き

                strFileName = "既存の［" + Left(FileName, Len(FileName) - 4) + "］に上書きしますか？"

                sw = AS_MSG("既存の［" + Left(FileName, Len(FileName) - 4) + "］に上書きしますか？", _
                            MsgBoxStyle.YesNoCancel + MsgBoxStyle.Exclamation, "CHECK")

                ' 6 and 7 match MsgBoxResult Yes and No. Yes keeps the name. No strips the last
                ' four characters, so C:\w\a.eqw becomes C:\w\a, and re-opens the dialog with that
                ' name. Cancel returns 0.
                If sw = 6 Then
                    sw = 1
                ElseIf sw = 7 Then
                    FileName = Left(FileName, Len(FileName) - 4)
                    sw = 0
                Else
                    File_SaveAs_Js = 0 : GoTo Exit_File_Save_As_Js
                End If
            Else
                sw = 1
            End If
        End While

        If FileName <> "" Then

            If Save_File_Js(Wv, FileName) <> 0 Then File_SaveAs_Js = 0 : GoTo Exit_File_Save_As_Js

        Else
            File_SaveAs_Js = 0 : GoTo Exit_File_Save_As_Js
        End If

        ' 1 means saved; every abandon or write failure returns 0, the opposite of the other save
        ' routines.
        File_SaveAs_Js = 1

Exit_File_Save_As_Js:
    End Function

    Function Save_File_Js(ByVal Wv As JW_Data, ByVal SaveFileName As String)

        Try
            Using sr As StreamWriter = New StreamWriter(SaveFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                ' The header is the sample count, then five spaces and 0.01; for example, 2000
                ' samples give "2000     0.01", matching the 0.01 step Open_File_JWv assigns.
                Dim buffer As String = Format(Wv.ng, "##0") + "     0.01" : sr.WriteLine(buffer)
                Dim i As Integer
                For i = 0 To Wv.ng - 1
                    buffer = Format(Wv.Ac(i), "#0.000000000000")
                    sr.WriteLine(buffer)
                Next
            End Using
        Catch ex As Exception
            Save_File_Js = 1 : Exit Function
        End Try
        Save_File_Js = 0


    End Function
    Function Save_File_ACS(ByVal SaveFileName As String, ByVal sw As Integer)

        ' Changing drive and directory first makes a relative SaveFileName resolve under STT_PATH.
        ChDrive(STT_PATH) : ChDir(STT_PATH)

        Try
            Using sr As StreamWriter = New StreamWriter(SaveFileName, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                ' Writing is delegated to SaveFile_Wf with sw, and a nonzero result returns 1.
                ' Leaving from inside Using still closes the writer.
                If SaveFile_Wf(sr, sw) <> 0 Then Save_File_ACS = 1 : Exit Function
            End Using
        Catch ex As Exception
            Save_File_ACS = 1 : Exit Function
        End Try
        Save_File_ACS = 0

    End Function

End Module
