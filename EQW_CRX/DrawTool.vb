''' <summary>
''' Clears the Graphics surface to the given color, then refreshes the PictureBox so it repaints.
''' </summary>
Module DrawTool
    Public Sub Draw_BackColor(ByVal Pic_bm As System.Drawing.Graphics, ByVal Pic_gm As PictureBox, ByVal BackColor As System.Drawing.Color)
        Pic_bm.Clear(BackColor) : Pic_gm.Refresh()
    End Sub
End Module
