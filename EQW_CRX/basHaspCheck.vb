' Logs in to and out of a protection key through two native functions. funLogin first fills the
' shared key_tbl, then reads a 12-character AECPRO.KEY file from the working directory. It maps
' each character through that table to build the global Srial_No, and calls HaspLogIn only if
' funChkSrial accepts that serial. funLogout passes the current SP_MODE as the logout mode, so it
' relies on an earlier login having set it. Callers store both results in SP_MODE, where -1 means
' evaluation mode.
Imports System.IO
Module basHaspCheck
    Public Declare Function HaspLogIn _
                    Lib "AECHSP32.DLL" _
                    (ByVal SeedCode As Integer, _
                     ByVal ProgramNum As Integer, _
                     ByVal pass1 As Integer, _
                     ByVal pass2 As Integer, _
                     ByVal RetValue1 As Integer, _
                     ByVal RetValue2 As Integer, _
                     ByVal RetValue3 As Integer, _
                     ByVal RetValue4 As Integer) As Integer

    Public Declare Function HaspLogOut _
                    Lib "AECHSP32.DLL" _
                    (ByVal SeedCode As Integer, _
                     ByVal ProgramNum As Integer, _
                     ByVal pass1 As Integer, _
                     ByVal pass2 As Integer, _
                     ByVal RetValue1 As Integer, _
                     ByVal RetValue2 As Integer, _
                     ByVal RetValue3 As Integer, _
                     ByVal RetValue4 As Integer, _
                     ByVal LoginMode As Integer) As Integer


    '定数宣言追加　プロテクトより
    Public Const ProgramNum As Integer = 228
    Public Const ProgramNum_old As Integer = 228
    Private Const pass1 As Integer = 4497
    Private Const pass2 As Integer = 2795
    Private Const SeedCode As Integer = 16220
    Private Const RetValue1 As Integer = 33517
    Private Const RetValue2 As Integer = 47607
    Private Const RetValue3 As Integer = 51736
    Private Const RetValue4 As Integer = 4100
    '   ログイン関数
    Public Function funLogin()
        Dim j As Integer
        Dim fname(12) As String
        Dim xname As String
        Dim key_code(12) As String
        '   key_tblに値を入れる
        For j = 0 To 35
            ' key_tbl must be filled before the mapping loop below indexes it; Mid$ is 1-based, so
            ' slot j takes character j + 1.
            key_tbl(j) = Mid$("O46F1JIWX9CLE5G3ZTAVS28DH7NMPBRKU0QY", j + 1, 1)
        Next j

        Const Start As Integer = 1 'プロジェクト用にスタート値を定数化した 
        If Start = 0 Then funLogin = 1 '体験版モードにする。
        ' Start is a constant 1, so the result defaults to -1 and changes only if HaspLogIn runs.
        If Start <> 0 Then funLogin = -1 '通常ブロックを実行する。

        For j = 0 To 11
            fname(j) = ""
        Next j
        'シリアル№の初期化
        Srial_No = ""
        'プロテクトキーの存在チェック
        xname = Dir("AECPRO.KEY", FileAttribute.Normal)
        If Len(xname) <> 0 Then
            Using sr As StreamReader = New StreamReader("AECPRO.KEY")
                For j = 0 To 11
                    fname(j) = Convert.ToChar(sr.Read())
                Next j
                sr.Close()
            End Using
            For j = 0 To 11
                ' Digits map to key_tbl(0..9) and uppercase letters to key_tbl(10..35); for
                ' example 'A' (65) gives index 65 - 55 = 10. Any other character leaves
                ' key_code(j) as Nothing, which adds nothing when concatenated.
                If Asc(fname(j)) >= 48 And Asc(fname(j)) <= 57 Then
                    key_code(j) = key_tbl(Asc(fname(j)) - 48)
                End If
                If Asc(fname(j)) >= 65 And Asc(fname(j)) <= 90 Then
                    key_code(j) = key_tbl(Asc(fname(j)) - 55)
                End If
                If j = 0 Then
                    Srial_No = key_code(j)
                Else
                    Srial_No = Srial_No & key_code(j)
                End If
            Next j

            ' シリアル№の照合
            If funChkSrial(Srial_No) <> False Then
                ' The native login result replaces -1 only after the serial passes funChkSrial.
                funLogin = HaspLogIn(SeedCode, ProgramNum, pass1, pass2, RetValue1, RetValue2, RetValue3, RetValue4)
            End If
        End If
    End Function

    '   ログアウト関数
    Public Function funLogout()

        Const Start As Integer = 1 'プロジェクト用にスタート値を定数化した
        If Start = 0 Then funLogout = 1 '体験版モードにする。
        If Start <> 0 Then funLogout = -1 '通常ブロックを実行する。


        ' The -1 set above is always overwritten by the native logout result.
        funLogout = HaspLogOut(SeedCode, ProgramNum, pass1, pass2, RetValue1, RetValue2, RetValue3, RetValue4, SP_MODE)
    End Function

End Module
