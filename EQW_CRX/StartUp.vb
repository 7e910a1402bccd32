Imports System.IO

Module StartUp
    ''' <summary>
    ''' Sets the folders every module reads (STT_PATH: the program's folder, STT_CPATH: the work
    ''' folder EQW_CRX under the user's local application data, created when missing, STT_BPATH:
    ''' the Excel templates), reads the version from SYSVER.DAT and the "check at start" flag.
    ''' </summary>
    Public Sub Set_StartUp()
        STT_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        STT_CPATH = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), ThisApp)
        If Not Directory.Exists(STT_CPATH) Then
            Directory.CreateDirectory(STT_CPATH)
        End If
        STT_BPATH = STT_PATH & "\Templates"

        ' Get_SystemVer reads SYSVER.DAT from the current folder.
        ChDir(STT_PATH)
        Call Get_SystemVer()
        Call Get_SysVerNum()

        ' Saved by FrmMain_FormClosed.
        g_VerCheckFlag = CBool(GetSetting(ThisApp, "Settings", "VerCheckFlag", "True"))
    End Sub
End Module
