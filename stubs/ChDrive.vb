' Stand-in for Microsoft.VisualBasic.FileSystem.ChDrive alone, which throws under Mono for a path
' without a drive letter ("/home/..."). A public module in the global namespace is found by the
' program's name lookup before its project Imports, so the program's ChDrive(path) calls land here:
' a path without a drive letter does nothing (there are no drives), a drive-letter path goes on
' to the real ChDrive.
Public Module ChDriveStandIn
    Public Sub ChDrive(ByVal Drive As String)
        If Drive Is Nothing OrElse Drive.Length < 2 OrElse Drive(1) <> ":"c Then Return
        Microsoft.VisualBasic.FileSystem.ChDrive(Drive)
    End Sub
End Module
