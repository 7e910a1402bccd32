''' <summary>
''' Packs the program's curve and wave files into a single Unit_File.dat under STT_CPATH, or unpacks
''' that bundle back into separate files. Set_FILE_Data writes each file as a block of FILE_START,
''' its full path, its text, FILE_END and a blank line, and File_div reads those blocks back,
''' writing each only when its path lies inside STT_CPATH. Errors in either direction are swallowed,
''' so a failed pack or unpack leaves no trace.
''' </summary>
Module FileCreate

    Public Sub AECFileCreate(ByVal sw As Integer)

        If sw = 0 Then
            File_uni()
        Else
            File_div()
        End If
    End Sub
    Private Sub File_uni()

        Dim DataFile As String
        DataFile = "Unit_File.dat"
        DataFile = STT_CPATH & "\" & DataFile

        Try
            Using sw As New System.IO.StreamWriter(DataFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))


                'Gf‚Ì‘‚«‚İ
                For L As Integer = 0 To 13
                    Dim OpenFileName As String
                    OpenFileName = FILE_IO_Gf.Set_Gf_FileName(L)
                    Set_FILE_Data(OpenFileName, sw)
                Next

                'JS‚Ì‘‚«‚İ
                For L As Integer = 0 To 1
                    Dim OpenFileName As String
                    OpenFileName = FILE_IO_Js.Set_Wv_FileName(L)
                    Set_FILE_Data(OpenFileName, sw)
                Next


            End Using
        Catch ex As Exception

        End Try

    End Sub
    Private Sub File_div()

        Dim r As String
        Dim DataFile As String
        DataFile = "Unit_File.dat"
        DataFile = STT_CPATH & "\" & DataFile

        If System.IO.File.Exists(DataFile) = True Then
            Try
                Using sr As New System.IO.StreamReader(DataFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    While sr.Peek() > -1
                        r = sr.ReadLine()
                        If r = "FILE_START" Then
                            r = sr.ReadLine()
                            ' Blocks whose path resolves outside STT_CPATH are read through to
                            ' FILE_END and discarded rather than written.
                            If Not IsInsideFolder(r, STT_CPATH) Then
                                Do
                                    r = sr.ReadLine()
                                Loop Until r Is Nothing OrElse r = "FILE_END"
                                Continue While
                            End If
                            Using sw As New System.IO.StreamWriter(r, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                                While True
                                    'sr.Peek()“I‚Èˆ×‚É‚ÍÅI’è‹`s‚ğ“Ç‚Ù‚Å‚¨‚­
                                    r = sr.ReadLine()
                                    ' A stored line that reads exactly FILE_END also ends the
                                    ' block, and lines are rewritten with WriteLine, so the copy
                                    ' always ends with a line break.
                                    If r Is Nothing OrElse r = "FILE_END" Then
                                        sw.Close()
                                        Exit While
                                    End If

                                    sw.WriteLine(r)
                                End While
                            End Using
                        End If
                    End While
                End Using
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend Function IsInsideFolder(ByVal path As String, ByVal baseFolder As String) As Boolean
        ' GetFullPath resolves segments such as "..", and the added trailing "\" keeps a sibling
        ' folder like base2 from passing as base.
        Dim basePath As String = System.IO.Path.GetFullPath(baseFolder & "\")
        Dim fullPath As String = System.IO.Path.GetFullPath(path)
        Return fullPath.StartsWith(basePath, System.StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Set_FILE_Data(ByVal OpenFileName As String, ByRef Wr As System.IO.StreamWriter) As Integer
        'ŒÅ—LƒtƒHƒ‹ƒ_
        OpenFileName = STT_CPATH & "\" & OpenFileName
        If System.IO.File.Exists(OpenFileName) = False Then
            Return 1
        End If

        Try
            Dim r As String
            Dim content As String
            Using sr As New System.IO.StreamReader(OpenFileName, System.Text.Encoding.GetEncoding("Shift-JIS"))
                content = sr.ReadToEnd
            End Using
            '(“à•”) @FILENAME FILEDATA START/END
            '×¯À@@@@™°Ã¨@@@@@Â³Ò°¼Þ
            r = "FILE_START"
            Wr.WriteLine(r)
            r = OpenFileName
            Wr.WriteLine(r)

            ' Content without a final line break gets one, so FILE_END always starts its own line
            ' for File_div to match.
            If content.EndsWith(vbLf) OrElse content.EndsWith(vbCr) Then
                Wr.Write(content)
            Else
                Wr.WriteLine(content)
            End If
            r = "FILE_END"
            Wr.WriteLine(r)
            r = ""
            Wr.WriteLine(r)

        Catch ex As Exception
        End Try
        ' Returns 1 only when the file does not exist; a read or write failure still returns 0.
        Return 0
    End Function

End Module
