' Packs the STT_CPATH folder into a zip, and unpacks a zip back into that folder, in both
' directions going through the fixed staging file EQWData.zip under STT_PATH.
Imports System.IO.Compression
Imports System.IO.Compression.ZipFile
Imports System.IO

Module Zip_Process
    Public Sub File_to_Zip(ByVal ZipFileName As String)

        Dim savFileNAME As String
        savFileNAME = STT_PATH & "\EQWData.zip"
        ' ZipFile.CreateFromDirectory throws when its target already exists, so the old staging
        ' zip is removed first; the final copy then overwrites ZipFileName.
        If File.Exists(savFileNAME) Then
            My.Computer.FileSystem.DeleteFile(savFileNAME)
        End If
        ZipFile.CreateFromDirectory(STT_CPATH, savFileNAME)
        File.Copy(savFileNAME, ZipFileName, True)

    End Sub
    Public Sub Zip_to_File(ByVal ZipFileName As String)

        ' A missing ZipFileName returns without any change or error.
        If File.Exists(ZipFileName) Then

            Dim savFileNAME As String
            savFileNAME = STT_PATH & "\EQWData.zip"
            File.Copy(ZipFileName, savFileNAME, True)

            Threading.Thread.Sleep(1000)
            ' Each entry is extracted over any file of the same name already in STT_CPATH.
            Using archive As ZipArchive = ZipFile.OpenRead(savFileNAME)
                For Each entry As ZipArchiveEntry In archive.Entries
                    Dim destPath As String = Path.Combine(STT_CPATH, entry.FullName)
                    ' A rejected entry ends the whole extraction with an IOException, and entries
                    ' already extracted before it stay on disk.
                    If Not IsInsideFolder(destPath, STT_CPATH) Then
                        Throw New IOException("Entry is outside the destination directory: " & entry.FullName)
                    End If
                    ' An empty Name marks a folder entry, whose full name ends in a slash, so only
                    ' the directory is created.
                    If String.IsNullOrEmpty(entry.Name) Then
                        Directory.CreateDirectory(destPath)
                    Else
                        Directory.CreateDirectory(Path.GetDirectoryName(destPath))
                        entry.ExtractToFile(destPath, True)
                    End If
                Next
            End Using
        End If
    End Sub
End Module
