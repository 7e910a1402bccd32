' Stand-in for AS_MSGBOX.AS_MsgBox, the outside message-box library that AS_MSG_BOX.vb calls:
' a small modal form that shows the prompt, the buttons and icon chosen by the MsgBoxStyle, the
' title and the font, and returns the MsgBoxResult of the button the user clicks.
'
' Test hook: a test that must answer the boxes without a person sets
'     AS_MSGBOX.AS_MsgBox.Answer = Function(prompt, buttons, title) MsgBoxResult.Yes
' Every box then calls Answer instead of showing the form and returns its result. Nothing but a
' test sets it; Nothing (the default) shows the form.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Namespace AS_MSGBOX
    Public Class AS_MsgBox
        Public Shared Answer As Func(Of String, MsgBoxStyle, String, MsgBoxResult)

        Public Function AS_MsgBox(ByVal prompt As Object,
                                  Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                  Optional ByVal title As String = "",
                                  Optional ByVal fnt As Font = Nothing) As MsgBoxResult
            Dim text As String = If(prompt Is Nothing, "", CStr(prompt))
            If Answer IsNot Nothing Then Return Answer(text, buttons, title)

            Dim results() As MsgBoxResult
            Select Case buttons And &H7
                Case MsgBoxStyle.OkCancel : results = {MsgBoxResult.Ok, MsgBoxResult.Cancel}
                Case MsgBoxStyle.AbortRetryIgnore : results = {MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore}
                Case MsgBoxStyle.YesNoCancel : results = {MsgBoxResult.Yes, MsgBoxResult.No, MsgBoxResult.Cancel}
                Case MsgBoxStyle.YesNo : results = {MsgBoxResult.Yes, MsgBoxResult.No}
                Case MsgBoxStyle.RetryCancel : results = {MsgBoxResult.Retry, MsgBoxResult.Cancel}
                Case Else : results = {MsgBoxResult.Ok}
            End Select

            Using f As New Form()
                f.Text = title
                f.FormBorderStyle = FormBorderStyle.FixedDialog
                f.MinimizeBox = False : f.MaximizeBox = False : f.ShowInTaskbar = False
                f.StartPosition = FormStartPosition.CenterScreen
                f.AutoSize = True : f.AutoSizeMode = AutoSizeMode.GrowAndShrink
                f.Padding = New Padding(12)
                If fnt IsNot Nothing Then f.Font = fnt

                Dim icon As Icon = Nothing
                Select Case buttons And &H70
                    Case MsgBoxStyle.Critical : icon = SystemIcons.Hand
                    Case MsgBoxStyle.Question : icon = SystemIcons.Question
                    Case MsgBoxStyle.Exclamation : icon = SystemIcons.Exclamation
                    Case MsgBoxStyle.Information : icon = SystemIcons.Information
                End Select

                Dim body As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
                Dim row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
                If icon IsNot Nothing Then row.Controls.Add(New PictureBox With {.Image = icon.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize})
                row.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(600, 0), .Margin = New Padding(8, 8, 8, 16)})
                body.Controls.Add(row)

                Dim bar As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Anchor = AnchorStyles.Right}
                Dim defaultIndex As Integer = (buttons And &H300) \ &H100
                For i As Integer = 0 To results.Length - 1
                    Dim b As New Button With {.Text = Caption(results(i)), .DialogResult = CType(results(i), DialogResult), .AutoSize = True, .MinimumSize = New Size(88, 0)}
                    bar.Controls.Add(b)
                    If i = defaultIndex Then f.AcceptButton = b
                    If results(i) = MsgBoxResult.Cancel OrElse results.Length = 1 Then f.CancelButton = b
                Next
                If f.AcceptButton Is Nothing Then f.AcceptButton = CType(bar.Controls(0), Button)
                body.Controls.Add(bar)
                f.Controls.Add(body)
                f.ActiveControl = CType(f.AcceptButton, Button)

                ' As in Windows, the title bar's X is there only where Cancel (or the one button) answers it.
                f.ControlBox = f.CancelButton IsNot Nothing
                Dim r As DialogResult = f.ShowDialog()
                If results.Length = 1 Then Return results(0)
                Return CType(r, MsgBoxResult)
            End Using
        End Function

        Private Shared Function Caption(r As MsgBoxResult) As String
            Select Case r
                Case MsgBoxResult.Ok : Return "OK"
                Case MsgBoxResult.Cancel : Return "キャンセル"
                Case MsgBoxResult.Abort : Return "中止(&A)"
                Case MsgBoxResult.Retry : Return "再試行(&R)"
                Case MsgBoxResult.Ignore : Return "無視(&I)"
                Case MsgBoxResult.Yes : Return "はい(&Y)"
                Case Else : Return "いいえ(&N)"
            End Select
        End Function
    End Class
End Namespace
