'-------------------------------------------------------------------------------
'　処理名　：ネットキークラス
'　関連tprg:basWeblicense.vb
'-------------------------------------------------------------------------------

Imports System.IO
Imports VB = Microsoft.VisualBasic
Module basNetKey
    ''' <summary>
    ''' Set during the web login in Chk_Protect_Attest from NetKey_Avoid.
    ''' </summary>
    Public g_Avoid As Boolean 'c_Common.bas にあったものを基本プロジェクトに移設

    ''' <summary>
    ''' Marks an existing NetKey.DAT as active by rewriting field 4 to ON and keeping the others. A
    ''' file that decodes to an empty string is deleted instead. The result is always -1.
    ''' </summary>
    Public Function NetKey_On() As Integer
        Dim FFNAME As String = "NetKey.DAT", buf As String

        If My.Computer.FileSystem.FileExists("NetKey.DAT") Then
            Dim sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(FFNAME, System.Text.Encoding.GetEncoding("shift_jis"))
            buf = sr.ReadLine()
            sr.Close()
            buf = g_WebLicense.UnProtectedString(buf)
            If buf = "" Then
                My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            Else
                ' NetKey.DAT holds one protected line with fields separated by full-width ＊:
                ' program number, MAC addresses, limit seconds, last-check seconds since 1970,
                ' ON/OFF, and LMDate. At least six fields are expected.
                Dim allData() As String = VB.Split(buf, "＊")
                buf = allData(0) & "＊" & allData(1) & "＊" & allData(2) & "＊" & allData(3) &
                    "＊ON＊" & allData(5)
                buf = g_WebLicense.ProtectedString(buf)
                Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FFNAME, False, System.Text.Encoding.GetEncoding("shift_jis"))
                sw.WriteLine(buf)
                sw.Close()
            End If
        End If
        NetKey_On = -1
    End Function

    ''' <summary>
    ''' Returns field 2 and copies field 5 into LMDate, setting rval True. An undecodable file is
    ''' deleted, returns "0" and sets rval False. The caller must ensure the file exists.
    ''' </summary>
    Public Function NetKey_Limit(ByRef rval As Boolean) As String
        Dim FFNAME As String = "NetKey.DAT", buf As String
        Dim sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(FFNAME, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim LMT As String
        buf = sr.ReadLine()
        sr.Close()
        buf = g_WebLicense.UnProtectedString(buf)
        If buf = "" Then
            My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            LMT = "0"
            rval = False
        Else
            Dim AllDate() As String = VB.Split(buf, "＊")
            LMT = AllDate(2)
            LMDate = AllDate(5)
            rval = True
        End If
        NetKey_Limit = LMT
    End Function

    '   プロテクト権のチェック（認証回避情報）
    Public Function NetKey_LCheck() As Integer
        Dim FFNAME As String = "NetKey.DAT"
        Dim buf As String, LMT As Long, CDT As Long
        If My.Computer.FileSystem.FileExists("NetKey.DAT") = False Then
            NetKey_LCheck = -1
            ' The style is built by string concatenation: CStr(0) & CStr(48) gives "048", and CInt
            ' gives 48, the same as vbOKOnly + vbExclamation.
            MsgBox("認証を回避する情報がありません。", CInt(CStr(vbOKOnly) + CStr(vbExclamation)), "ステータス")
            Exit Function
        End If
        Dim sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(FFNAME, System.Text.Encoding.GetEncoding("shift_jis"))
        buf = sr.ReadLine()
        sr.Close()
        buf = g_WebLicense.UnProtectedString(buf)
        If buf = "" Then
            My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            NetKey_LCheck = -1
            Exit Function
        End If
        Dim allData() As String = VB.Split(buf, "＊")
        CDT = CLng(allData(2))
        LMT = CLng(allData(3))
        ' CDT is field 2, the limit in seconds since 1970; once the current time passes it, the
        ' bypass ends.
        If DateDiff("s", "1970/1/1 0:0:0", Now) > CDT Then
            My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            NetKey_LCheck = -1
            MsgBox("利用期限を超過しました。計算処理を中止します。", CInt(CStr(vbOKOnly) + CStr(vbCritical)), "認証エラー")
            Exit Function
        End If
        ' A stored last-check time later than the current time means the clock reads earlier than
        ' at the last check, and this is rejected.
        If LMT > DateDiff("s", "1970/1/1 0:0:0", Now) Then
            My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            NetKey_LCheck = -1
            MsgBox("登録情報に異常があるか利用期限を超過しました。計算処理を中止します。", CInt(CStr(vbOKOnly) + CStr(vbCritical)), "認証エラー")
            Exit Function
        End If

        ' The bypass lasts 30 × 86400 = 2,592,000 seconds from the last check. For example, a last
        ' check at 1,000,000,000 fails once the current time passes 1,002,592,000.
        If DateDiff("s", "1970/1/1 0:0:0", Now) - LMT > 30 * 86400 Then
            My.Computer.FileSystem.DeleteFile("NetKey.DAT")
            NetKey_LCheck = -1
            MsgBox("認証回避の期限を超過しました。計算処理を中止します。", CInt(CStr(vbOKOnly) + CStr(vbCritical)), "認証エラー")
            Exit Function
        End If
        ' Writing the current time into field 3 restarts the 30-day window from this check.
        buf = allData(0) & "＊" & allData(1) & "＊" & allData(2) &
            "＊" & DateDiff("s", "1970/1/1 0:0:0", Now) & "＊ON＊" & allData(5)
        buf = g_WebLicense.ProtectedString(buf)
        Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FFNAME, False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw.WriteLine(buf)
        sw.Close()
        NetKey_LCheck = 1
    End Function

    ''' <summary>
    ''' Creates a fresh file in the OFF state, with the current NIC's MAC, the given limit, the
    ''' current time as last check, and the global LMDate.
    ''' </summary>
    Public Function NetKey_Create(ByVal LMT As String) As Integer
        Dim buf As String
        Dim strNicInfo, strMacAddr As String
        strNicInfo = ""
        strMacAddr = ""
        Call g_WebLicense.Get_Nic(strNicInfo, strMacAddr)
        buf = CStr(ProgramNum) & "＊" & strMacAddr & "＊" & LMT &
            "＊" & DateDiff("s", "1970/1/1 0:0:0", Now) & "＊OFF＊" & LMDate
        buf = g_WebLicense.ProtectedString(buf)
        Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("NetKey.DAT", False, System.Text.Encoding.GetEncoding("shift_jis"))
        sw.WriteLine(buf)      'NetKey.DAT書き込み
        sw.Close()
    End Function

    ''' <summary>
    ''' Decides whether the offline bypass may replace a failed server check, and writes the outcome
    ''' to both SP_MODE and the result. An undecodable file leaves SP_MODE as it was.
    ''' </summary>
    Public Function NetKey_Check(ByRef Avoid As Boolean) As Integer
        Dim sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader("NetKey.DAT", System.Text.Encoding.GetEncoding("shift_jis"))
        Dim buf As String, NetLMT As Long, NetCTD As Long, NetPRG As Integer, NetNIO As Integer
        Dim NetMAC As String, TMP As Integer
        Dim allData() As String
        buf = sr.ReadLine()
        sr.Close()
        buf = g_WebLicense.UnProtectedString(buf)    '複合化する
        If buf = "" Then
            NetKey_Check = SP_MODE
            Exit Function
        End If
        allData = VB.Split(buf, "＊")
        NetPRG = CInt(allData(0))
        NetMAC = CStr(allData(1))
        NetCTD = CLng(allData(2))
        NetLMT = CLng(allData(3))
        LMDate = allData(5)
        ' Avoid keeps its incoming value if field 4 is neither ON nor OFF.
        If allData(4) = "ON" Then
            Avoid = True
        End If
        If allData(4) = "OFF" Then
            Avoid = False
        End If
        If Avoid = False Then
            MsgBox("通信回線は正常です。認証回避の処理は停止しました。", CInt(CStr(vbOKOnly) + CStr(vbExclamation)), "ステータス")
            NetKey_Check = SP_MODE
            Exit Function
        End If
        '2017.02.17 ADD START
        If NetCTD = 0 Then
            NetCTD = DateDiff("s", "1970/1/1 0:0:0", Now) + 86400
            If NetCTD > DateDiff("s", "1970/1/1 0:0:0", LMDate & " 23:59:59") Then
                NetCTD = DateDiff("s", "1970/1/1 0:0:0", LMDate & " 23:59:59")
            End If
        End If
        '2017.02.17 ADD END

        SP_MODE = 1
        ' Each failed check sets -2, but checking continues, so any single failure is enough.
        If DateDiff("s", "1970/1/1 0:0:0", Now) - NetLMT > 30 * 86400 Then
            SP_MODE = -2
        End If
        If NetPRG <> ProgramNum Then
            SP_MODE = -2
        End If
        Dim strMacAddr As String = ""
        buf = ""
        NetNIO = g_WebLicense.Get_Nic(buf, strMacAddr)
        Dim MacAddr() As String = VB.Split(strMacAddr, ":")
        TMP = 0
        For I As Integer = 0 To UBound(MacAddr)
            ' A match is any segment of the current MAC string, split on ":", found inside the
            ' stored MAC field.
            If InStr(1, NetMAC, MacAddr(I)) <> 0 Then
                TMP = 1
                Exit For
            End If
        Next
        If TMP = 0 Then SP_MODE = -2
        ' -3 is used only when no MAC matched and Get_Nic returned a negative value; this case
        ' keeps the file.
        If TMP = 0 And NetNIO < 0 Then SP_MODE = -3
        If NetLMT > DateDiff("s", "1970/1/1 0:0:0", Now) Then SP_MODE = -2
        If NetCTD < DateDiff("s", "1970/1/1 0:0:0", Now) Then SP_MODE = -2
        ' On success the computed limit and current time are saved, and NetMode 99 routes later
        ' checks to NetKey_LCheck.
        If SP_MODE = 1 Then
            buf = CStr(ProgramNum) & "＊" & NetMAC & "＊" & CStr(NetCTD) _
            & "＊" & DateDiff("s", "1970/1/1 0:0:0", Now) & "＊ON＊" & allData(5)
            buf = g_WebLicense.ProtectedString(buf)
            Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("NetKey.DAT", False, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.WriteLine(buf)
            sw.Close()
            NetMode = 99
            MsgBox("認証サーバーに障害があるとして認証を回避しました。", CInt(CStr(vbOKOnly) + CStr(vbExclamation)), "認証回避")
        ElseIf SP_MODE = -3 Then
            SP_MODE = -1
            MsgBox("ネットワークが有効ではありません。回避処理を中止します。", CInt(CStr(vbOKOnly) + CStr(vbCritical)), "認証エラー")
        Else
            ' Any other failure deletes the file, so the bypass cannot be retried with it.
            Kill("NetKey.DAT")
            SP_MODE = -1
            MsgBox("登録情報に異常があるか利用期限を超過しました。回避処理を中止します。", CInt(CStr(vbOKOnly) + CStr(vbCritical)), "認証エラー")
        End If
        NetKey_Check = SP_MODE
    End Function

    ''' <summary>
    ''' True only when NetKey.DAT exists, decodes to a non-empty string and has a non-zero limit in
    ''' field 2.
    ''' </summary>
    Public Function NetKey_Avoid() As Boolean
        Dim buf As String, allData() As String
        If My.Computer.FileSystem.FileExists("NetKey.DAT") = False Then
            NetKey_Avoid = False
            Exit Function
        End If
        Dim sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader("NetKey.DAT", System.Text.Encoding.GetEncoding("shift_jis"))
        buf = sr.ReadLine()
        sr.Close()
        buf = g_WebLicense.UnProtectedString(buf)    '複合化する
        If buf = "" Then
            NetKey_Avoid = False
            Exit Function
        End If
        allData = VB.Split(buf, "＊")
        If CLng(allData(2)) = 0 Then
            NetKey_Avoid = False
            Exit Function
        End If
        NetKey_Avoid = True           'Rev.2.00 2017.02.20 ADD
    End Function

End Module
