' Shows a message box through one shared AS_MsgBox instance, defaulting to an OK-only button, a
' Japanese title and the control's own font.
Imports Microsoft.VisualBasic
Public Module AS_MSG_BOX
    Private ReadOnly _box As New AS_MSGBOX.AS_MsgBox()
    Public Function AS_MSG(ByVal prompt As Object,
                           Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                           Optional ByVal title As String = "メッセージ",
                           Optional ByVal fnt As Font = Nothing) As MsgBoxResult
        Return _box.AS_MsgBox(prompt, buttons, title, fnt)
    End Function
End Module
