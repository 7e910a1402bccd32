' Declares the Windows API calls used to query a process and launch files, shared flags, and the
' settings record EQW_Data held in the global EQW. EQW_Data combines the switch records (EGF_Data,
' EGF_Data_Exst, EWv_Data, EWv_Data_Exst) with the GF_List and JW_List data. Its Init calls each
' part's Init, which sizes the arrays that the parts' Copy and Data_Chk later index. Each Copy
' clones arrays so two values do not share them, and each Data_Chk returns True when any compared
' field differs.
Imports System.Drawing.Printing
Module Include
    ''' <summary>
    ''' 1024 is the Windows PROCESS_QUERY_INFORMATION access right (0x400), passed as
    ''' dwDesiredAccess so that OpenProcess returns a handle usable with GetExitCodeProcess.
    ''' </summary>
    Public Const PROCESS_QUERY_INFORMATION = 1024 'Windowsから情報を取得するのに使用するパラメ－タ
    'Excelの起動確認
    Declare Function GetExitCodeProcess% Lib "kernel32" (ByVal hProcess As Integer, _
    ByRef lpExitCode As Integer)
    ''' <summary>
    ''' The % suffix makes the return type Integer; the result is a process handle, or 0 when the
    ''' process cannot be opened.
    ''' </summary>
    Declare Function OpenProcess% Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, _
    ByVal dwProcessId As Integer)
    'Object検索
    Declare Function GetDesktopWindow Lib "user32" () As Integer
    'ShellからWeb起動
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
    (ByVal hWnd As Integer, _
     <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpOperation As String, _
     <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFile As String, _
     <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpParameters As String, _
     <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDirectory As String, _
     ByVal nShowCmd As Integer) As Integer
    Public g_VerCheckFlag As Boolean
    Public SW_Excel_Exst As Integer   'SW 0:Excelなし  1:Excel
    '抜き出し共通型定義（2015.02.13)
    Structure EGF_Data_Exst
        Dim Ex_Gfi As Integer            '入力SW
        Dim Ex_EFc() As Integer
        Dim Ex_AGf As Integer
        Dim Ex_Gfs() As Integer         '作成SW
        Dim Ex_CPf As Integer         '作成SW
        Dim Ex_Gf1() As Integer
        Dim Ex_Gf3() As Integer

        ''' <summary>
        ''' Sizes Ex_Gfs to three entries and Ex_EFc, Ex_Gf1 and Ex_Gf3 to two, matching GF_List's
        ''' arrays; every new array slot starts at 0.
        ''' </summary>
        Sub Init()
            Ex_Gfi = 0
            Ex_AGf = 0
            ReDim Ex_Gfs(2)
            Ex_CPf = 0
            ReDim Ex_EFc(1)
            ReDim Ex_Gf1(1)
            ReDim Ex_Gf3(1)
        End Sub
        Sub Copy(ByVal mEGx As EGF_Data_Exst)
            '******************************************************
            '*  コピーを行うサブルーチン                          *
            '******************************************************
            Ex_Gfi = mEGx.Ex_Gfi
            ' Clone gives this value its own arrays, so later edits on one side do not reach the
            ' other. A source that never ran Init has Nothing arrays and throws
            ' NullReferenceException here.
            Ex_EFc = mEGx.Ex_EFc.Clone
            Ex_AGf = mEGx.Ex_AGf
            Ex_Gfs = mEGx.Ex_Gfs.Clone
            Ex_CPf = mEGx.Ex_CPf
            Ex_Gf1 = mEGx.Ex_Gf1.Clone
            Ex_Gf3 = mEGx.Ex_Gf3.Clone
        End Sub
        Function Data_Chk(ByVal mEGx As EGF_Data_Exst) As Boolean
            '******************************************************
            '*  データの変更一致をチェックする関数                *
            '******************************************************
            Dim result As Boolean = False
            If Ex_Gfi <> mEGx.Ex_Gfi Then : result = True : End If
            If Ex_AGf <> mEGx.Ex_AGf Then : result = True : End If
            ' Exit For leaves only this loop; the remaining fields are still checked, although the
            ' result is already True.
            For i = 0 To Ex_Gfs.Length - 1
                If Ex_Gfs(i) <> mEGx.Ex_Gfs(i) Then : result = True : Exit For : End If
            Next
            If Ex_CPf <> mEGx.Ex_CPf Then : result = True : End If
            ' Ex_EFc's length also indexes Ex_Gf1 and Ex_Gf3, and the other value's arrays must be
            ' at least as long as these.
            For i = 0 To Ex_EFc.Length - 1
                If Ex_EFc(i) <> mEGx.Ex_EFc(i) Then : result = True : End If
                If Ex_Gf1(i) <> mEGx.Ex_Gf1(i) Then : result = True : End If
                If Ex_Gf3(i) <> mEGx.Ex_Gf3(i) Then : result = True : End If
            Next
            Return result
        End Function
    End Structure
    Structure EWv_Data_Exst
        Dim Ex_Gfs As Integer            '係数入力SW
        Dim Ex_Gft As Integer
        Dim Ex_Wvs As Integer
        Dim Ex_Wvt As Integer
        Sub Init()
            Ex_Gfs = 0
            Ex_Gft = 0
            Ex_Wvs = 0
            Ex_Wvt = 0
        End Sub
        Sub Copy(ByVal mWEx As EWv_Data_Exst)
            '******************************************************
            '*  コピーを行うサブルーチン                          *
            '******************************************************
            Ex_Gfs = mWEx.Ex_Gfs
            Ex_Gft = mWEx.Ex_Gft
            Ex_Wvs = mWEx.Ex_Wvs
            Ex_Wvt = mWEx.Ex_Wvt
        End Sub
        Function Data_Chk(ByVal mWEx As EWv_Data_Exst) As Boolean
            '******************************************************
            '*  データの変更一致をチェックする関数                *
            '******************************************************
            Dim result As Boolean = False
            If Ex_Gfs <> mWEx.Ex_Gfs Then : result = True : End If
            If Ex_Gft <> mWEx.Ex_Gft Then : result = True : End If
            If Ex_Wvs <> mWEx.Ex_Wvs Then : result = True : End If
            If Ex_Wvt <> mWEx.Ex_Wvt Then : result = True : End If
            Return result
        End Function
    End Structure

    Structure EGF_Data
        Dim sw_Gfi As Integer            '入力SW
        Dim Pk_Gfs() As Integer         '作成SW
        Dim PkgGfs() As Integer       'スペクトル作成SW
        Dim GphGfs() As Integer       'スペクトルグラフ作成SW
        Dim Vl_Gfs As Integer
        Dim I_Data_File_Path() As String    'ファイル名
        Dim DL() As Dos_List                '地盤情報

        ''' <summary>
        ''' Pk_Gfs and PkgGfs get three entries, GphGfs and DL two, and I_Data_File_Path five;
        ''' sw_Gfi and Vl_Gfs are left as they are.
        ''' </summary>
        Sub Init()
            ReDim Pk_Gfs(2)
            ReDim PkgGfs(2)
            ReDim GphGfs(1)
            ReDim DL(1)
            ReDim I_Data_File_Path(4)
            For i = 0 To 1
                DL(i).Init()
            Next
        End Sub
        Sub Copy(ByVal mEGF As EGF_Data)
            '******************************************************
            '*  コピーを行うサブルーチン                          *
            '******************************************************
            sw_Gfi = mEGF.sw_Gfi
            ' DL is not part of the copy, so each value keeps its own soil layer lists, while the
            ' switch arrays are cloned rather than shared.
            Pk_Gfs = mEGF.Pk_Gfs.Clone 'sw
            PkgGfs = mEGF.PkgGfs.Clone 'sw
            GphGfs = mEGF.GphGfs.Clone 'sw
            Vl_Gfs = mEGF.Vl_Gfs
            I_Data_File_Path = mEGF.I_Data_File_Path.Clone 'String(4)   'ファイル名
        End Sub
        ''' <summary>
        ''' The result is the function name itself: True when sw_Gfi or any entry of Pk_Gfs, PkgGfs
        ''' or GphGfs differs. Vl_Gfs, the file paths and DL are never compared, and the other
        ''' value's arrays must be at least as long as these.
        ''' </summary>
        Function Data_Chk(ByVal mEGF As EGF_Data) As Boolean
            Data_Chk = False
            If sw_Gfi <> mEGF.sw_Gfi Then
                Data_Chk = True
            End If
            For i = 0 To Pk_Gfs.Length - 1
                If Pk_Gfs(i) <> mEGF.Pk_Gfs(i) Then
                    Data_Chk = True
                    Exit For
                End If
            Next
            For i = 0 To PkgGfs.Length - 1
                If PkgGfs(i) <> mEGF.PkgGfs(i) Then
                    Data_Chk = True
                    Exit For
                End If
            Next
            For i = 0 To GphGfs.Length - 1
                If GphGfs(i) <> mEGF.GphGfs(i) Then
                    Data_Chk = True
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Ds holds Dos_Data layer records from Include_FESP; Init zeroes sw_DFc and nd but does
        ''' not allocate Ds.
        ''' </summary>
        Structure Dos_List
            Dim sw_DFc As Integer
            Dim nd As Integer
            Dim Ds() As Dos_Data
            Sub Init()
                sw_DFc = 0
                nd = 0
            End Sub
        End Structure

    End Structure

    Structure EWv_Data
        Dim sw_Gfs As Integer            '係数入力SW
        Dim sw_Gft As Integer
        Dim I_Data_File_Path() As String    'ファイル名

        Sub Init()
            sw_Gfs = 0
            sw_Gft = 0
            ReDim I_Data_File_Path(2)
        End Sub
        Sub Copy(ByVal mEWv As EWv_Data)
            '******************************************************
            '*  コピーを行うサブルーチン                          *
            '******************************************************
            sw_Gfs = mEWv.sw_Gfs
            sw_Gft = mEWv.sw_Gft
            I_Data_File_Path = mEWv.I_Data_File_Path.Clone 'String(2)   'ファイル名
        End Sub
        ''' <summary>
        ''' Only sw_Gfs and sw_Gft are compared, so a change to I_Data_File_Path alone returns
        ''' False.
        ''' </summary>
        Function Data_Chk(ByVal mEWv As EWv_Data) As Boolean
            '******************************************************
            '*  データの変更一致をチェックする関数                *
            '******************************************************
            Dim result As Boolean = False
            If sw_Gfs <> mEWv.sw_Gfs Then : result = True : End If
            If sw_Gft <> mEWv.sw_Gft Then : result = True : End If
            Return result
        End Function
    End Structure
    Structure EQW_Data
        '     'EQWデータ
        Dim EGF As EGF_Data
        Dim EGx As EGF_Data_Exst
        Dim EWv As EWv_Data
        Dim EWx As EWv_Data_Exst
        Dim GFL As Include_Gf.GF_List
        Dim JWL As Include_Js.JW_List
        ''' <summary>
        ''' Runs every part's Init, including the GF_List and JW_List ones that set Init_Prcs to 1
        ''' and reset their counts to 0.
        ''' </summary>
        Sub Init()
            EGF.Init()
            EGx.Init()
            EWv.Init()
            EWx.Init()
            GFL.Init()
            JWL.Init()
        End Sub
    End Structure
    Public EQW As EQW_Data
    Public CHK_SYS_VER As Integer
    Public STT_newName As String
    Public frmMainName As String
End Module
