''' <summary>
''' Sets the splash window's title and version text on load, centers the title, and right-aligns the
''' version 20 pixels from the edge.
''' </summary>
Public Class frmSplash
    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' ＴＩＴＬｅ
        LblSysName.Text = "L1地震動補正"
        ' バージョン情報
        LblVersion.Text = "バージョン" & SysVer.SYSTEM_VER
        LblSysName.Left = Me.Width / 2 - LblSysName.Width / 2
        LblVersion.Left = Me.Width - LblVersion.Width - 20


    End Sub
End Class
