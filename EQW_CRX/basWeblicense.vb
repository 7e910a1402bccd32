'-------------------------------------------------------------------------------
'　処理名　：ライセンス認証（共通変数・レジストリ）
'　関連tprg:basNetKey.vb, basMenuCheck.vb, basHaspCheck.vb
'-------------------------------------------------------------------------------
Imports Microsoft.Win32

Module basWeblicense
    Public g_WebLicense As AECLicense2.Class1   'Webライセンス認証オブジェクト
    Public g_UserName As String                 'ユーザー名
    Public g_UserID As String                   'ユーザーID
    Public g_UserPass As String                 'ライセンスキー
    Public g_UserPcno As String                 'PC番号
    Public g_PDC As Integer
    Public g_ModeFlag As Integer
    Public LMDate As String                     '利用期限
    Public TDDate As String                     '認証日
    ''' <summary>
    ''' 0 USB key, 1 network key, 2 web licence, 99 offline grace (NetKey.DAT).
    ''' </summary>
    Public NetMode As Integer
    ''' <summary>
    ''' The result of the licence check; -1 is evaluation mode.
    ''' </summary>
    Public SP_MODE As Integer
    Public Srial_No As String                   'シリアル№
    Public key_tbl(35) As String                'シリアル№変換表

    Public Const RegKeyUser As String = "Software\AEC Applications\AECLicense2"
    Public Const RegKeyApp As String = "Software\AEC Applications\AECLicense2\" & ThisApp_Web

    ''' <summary>
    ''' The serial number read from AECPRO.KEY must be 12 characters of the conversion table.
    ''' </summary>
    Public Function funChkSrial(ByVal Srial As String) As Boolean
        If Len(Srial) <> 12 Then Return False
        For i As Integer = 1 To 12
            If Array.IndexOf(key_tbl, Mid$(Srial, i, 1)) < 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' A string value under HKEY_CURRENT_USER\KeyName, or "" when the key or value is missing.
    ''' </summary>
    Public Function GetRegValue(ByVal KeyName As String, ByVal ValueName As String) As String
        Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName)
            If rk Is Nothing Then Return ""
            Dim v As Object = rk.GetValue(ValueName)
            If v Is Nothing Then Return ""
            Return CStr(v)
        End Using
    End Function

    ''' <summary>
    ''' A DWORD value under HKEY_CURRENT_USER\KeyName, or 0 when the key or value is missing.
    ''' </summary>
    Public Function GetRegWORD(ByVal KeyName As String, ByVal ValueName As String) As Integer
        Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName)
            If rk Is Nothing Then Return 0
            Dim v As Object = rk.GetValue(ValueName)
            If v Is Nothing OrElse Not IsNumeric(v) Then Return 0
            Return CInt(v)
        End Using
    End Function

    ''' <summary>
    ''' Writes the user's registration where FrmMain_Load reads it.
    ''' </summary>
    Public Sub SetRegValue(ByVal KeyName As String, ByVal ValueName As String, ByVal Value As String)
        Using rk As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyName)
            rk.SetValue(ValueName, Value)
        End Using
    End Sub

    ''' <summary>
    ''' The licence mode from what is set up on this machine: a registered web-licence user (ID and
    ''' key) is mode 2, else a network key file AECPRO.KEY in the program's folder is mode 1, else
    ''' the USB key, mode 0.
    ''' </summary>
    Public Sub GetNetMode()
        If g_UserID <> "" And g_UserPass <> "" Then
            NetMode = 2
        ElseIf My.Computer.FileSystem.FileExists(STT_PATH & "\AECPRO.KEY") Then
            NetMode = 1
        Else
            NetMode = 0
        End If
    End Sub

    ''' <summary>
    ''' After a successful web-licence login, tells the user the licence's last day when it is 30
    ''' days away or nearer.
    ''' </summary>
    Public Sub Expiry_Msg(ByVal wOwner As Form)
        If NetMode <> 2 Or SP_MODE <= 0 Then Exit Sub
        If Not IsDate(LMDate) Then Exit Sub
        Dim Today_ As Date = If(IsDate(TDDate), CDate(TDDate), Now.Date)
        Dim Days As Long = DateDiff(DateInterval.Day, Today_, CDate(LMDate))
        If Days <= 30 Then
            MessageBox.Show(wOwner, "ライセンスの利用期限は " & Format(CDate(LMDate), "yyyy/MM/dd") &
                            " です（残り " & Days & " 日）。", "利用期限",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Module
