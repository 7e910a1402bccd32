Imports System.IO.Compression
Imports System.IO.Compression.ZipFile
Imports System.IO

Module Zip_Process
    ''' <summary>
    ''' CreateFromDirectory throws if the target already exists, so the work file is deleted first.
    ''' The result then overwrites ZipFileName.
    ''' </summary>
    Public Sub File_to_Zip(ByVal ZipFileName As String)

        Dim savFileNAME As String
        savFileNAME = STT_PATH & "\EQWData.zip"
        If File.Exists(savFileNAME) Then
            My.Computer.FileSystem.DeleteFile(savFileNAME)
        End If
        ZipFile.CreateFromDirectory(STT_CPATH, savFileNAME)
        File.Copy(savFileNAME, ZipFileName, True)

    End Sub
    Public Sub Zip_to_File(ByVal ZipFileName As String)

        ' A missing ZipFileName does nothing and gives no message.
        If File.Exists(ZipFileName) Then

            Dim savFileNAME As String
            savFileNAME = STT_PATH & "\EQWData.zip"
            File.Copy(ZipFileName, savFileNAME, True)

            Threading.Thread.Sleep(1000)
            ' ExtractToDirectory throws if a file being extracted already exists in STT_CPATH.
            ZipFile.ExtractToDirectory(savFileNAME, STT_CPATH)
        End If
    End Sub
End Module
