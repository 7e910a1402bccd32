' Reads the version text from SYSVER.DAT in the current directory and turns it into the number
' SYS_VER_NUM, so Get_SystemVer has to run before Get_SysVerNum.
Imports System.IO
Module SysVer
    Public SYSTEM_VER As String
    Public SYS_VER_NUM As Single
    '****************************************************************
    '   SYS_VER_NUM    SYSTEM_VER
    '****************************************************************
    Public Sub Get_SysVerNum()
        Dim ivs(2) As Single
        ' Only characters 1, 3 and 5 are read, so each part must be a single digit; Val gives 0
        ' for a missing or non-numeric character.
        ivs(0) = Val(Mid$(SYSTEM_VER, 1, 1)) : ivs(1) = Val(Mid$(SYSTEM_VER, 3, 1)) : ivs(2) = Val(Mid$(SYSTEM_VER, 5, 1))
        ' Example: "1.2.3" gives 1000 + 200 + 3 + 10000 = 11203, and the fallback "0.0.0" gives
        ' 10000.
        SYS_VER_NUM = ivs(0) * 1000 + ivs(1) * 100 + ivs(2) + 10000
    End Sub
    Public Sub Get_SystemVer()
        Dim f, path As String
        path = Directory.GetCurrentDirectory()
        Try
            Using sr As StreamReader = New StreamReader(path & "\SYSVER.DAT")
                f = sr.ReadLine()               'System Version情報の取得
                SYSTEM_VER = f
            End Using
        Catch ex As Exception
            MessageBox.Show("例外が発生しました。" & vbCrLf & ex.Message, "エラー(SYSTEM_VER)",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            SYSTEM_VER = "0.0.0"
        End Try
    End Sub
End Module
