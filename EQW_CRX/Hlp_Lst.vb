' Builds PDF manual locations as file URLs with page fragments, finds the program associated with
' a file through shell32, and stores an executable path in a file. Set_HelpName fills the shared
' fields HlpPathM, HlpPathN and HlpNm, so it must run before anything reads HlpNm.
Imports Com = EQW_CRX.Include_COM
Imports Data = EQW_CRX.Include_DATA
Imports Error_ = EQW_CRX.ErrorProcess
Imports EC = EQW_CRX.Execute_Command
Imports Gph = EQW_CRX.Include_Gf
Imports Jrc = EQW_CRX.Include_Js
Imports F = EQW_CRX.Include_FILE
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop

Module Hlp_Lst
    Public HlpNm(,) As String
    Public HlpPathM As String
    Public HlpPathN As String
    Public HlpEXE As String
    Public sw_Gnk As Integer
    'HTML操作マニュアル呼出プロセス制御
    Private Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutable" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> lpFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> lpDirectory As String, lpResult As System.Text.StringBuilder) As Integer
    ''' <summary>
    ''' Returns an empty string when FindExecutable returns 32 or less, which are its error results;
    ''' otherwise it returns the path it wrote into the 255-character buffer.
    ''' </summary>
    Function FindExecutableFile(fileName As String) As String
        Dim result As String
        Dim p As New System.Text.StringBuilder(255)
        Dim ret As Integer = FindExecutable(fileName, Nothing, p)
        If ret <= 32 Then
            result = ""
        Else
            result = p.ToString
        End If

        Return result
    End Function

    Sub Set_HelpName()
        ' The bounds are inclusive, so this gives 3 rows by 4 columns; rows 1 and 2 fill only
        ' columns 0 and 1, and columns 2 and 3 stay Nothing.
        ReDim HlpNm(2, 3)

        HlpPathM = "file:\\\" & STT_PATH & "\操作説明.pdf"
        HlpPathN = "file:\\\" & STT_PATH & "\商品概説.pdf"

        ' Spaces become %20 and \ becomes / so the file URL is still valid after a #page= fragment
        ' is appended and reaches the viewer unchanged as one argument.
        HlpPathM = HlpPathM.Replace(" ", "%20").Replace("\", "/")
        HlpPathN = HlpPathN.Replace(" ", "%20").Replace("\", "/")


        Dim i As Integer = 0
        HlpNm(i, 0) = HlpPathM & "#page=23"
        HlpNm(i, 1) = HlpPathM & "#page=25"
        HlpNm(i, 2) = HlpPathM & "#page=27"
        HlpNm(i, 3) = HlpPathM & "#page=29"

        i = 1
        HlpNm(i, 0) = HlpPathM & "#page=31"
        HlpNm(i, 1) = HlpPathM & "#page=32"

        i = 2
        HlpNm(i, 0) = HlpPathM & "#page=34"
        HlpNm(i, 1) = HlpPathM & "#page=35"


    End Sub
    '■HTML操作マニュアルEXEファイルパス・起動場所用ファイル操作
    Sub Save_HTML_EXEPATH_FILE(EXE_Path As String, SYS_Path As String)
        ' The drive and directory change so that the relative name "HTML_EXE_PATH" is created
        ' inside SYS_Path; the process keeps this working directory afterwards.
        ChDrive(SYS_Path)
        ChDir(SYS_Path)
        Try
            ' False overwrites any existing file, and the path is written as one Shift-JIS line.
            Using hp As New System.IO.StreamWriter("HTML_EXE_PATH", False, System.Text.Encoding.GetEncoding("Shift-JIS"))

                hp.WriteLine(EXE_Path)

            End Using
        Catch ex As Exception
            ' A failure is only reported to the user and is not rethrown.
            MsgBox("HTML_EXE_PATH の保存に失敗しました。" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Module
