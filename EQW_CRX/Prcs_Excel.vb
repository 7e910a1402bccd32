' Exports computed series to Excel workbooks and then opens the result. Each Set_*_To_Excel method
' first checks that the series it needs are non-empty. It then gets a template path under
' F.STT_BPATH and an output path under F.STT_PATH, has XlsxCreator open the output against the
' template, writes the values point by point and saves. The FSP export, and the JW export when
' Include.SW_Excel_Exst is 1, then reopen the saved book through Excel automation in
' Set_Excel_Graph to set the chart's value-axis range before the shell opens it. Check_Excel_Exist
' probes whether Excel automation is available at all.
Imports Com = EQW_CRX.Include_COM
Imports Data = EQW_CRX.Include_DATA
Imports Gph = EQW_CRX.Include_Gf
Imports Jrc = EQW_CRX.Include_Js
Imports F = EQW_CRX.Include_FILE
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports System.Windows.Forms.VisualStyles

Imports System
Imports JalvoRia.ExcelCreator.Xlsx

Module Prcs_Excel
    ''' <summary>
    ''' Returns 0 when the ProgID is not registered or Excel cannot be created, 1 when Excel started
    ''' and quit, and 2 when it started but Quit threw.
    ''' </summary>
    Function Check_Excel_Exist() As Integer
        Dim tyepName As String = "Excel.Application"

        Check_Excel_Exist = 1
        Dim officeType As System.Type = Nothing
        Try
            officeType = System.Type.GetTypeFromProgID(tyepName)
        Catch ex As Exception
            officeType = Nothing
        End Try
        If officeType Is Nothing Then
            Check_Excel_Exist = 0 'Officeにはインストールされていない
            Return 0
        End If
        Try
            ' Core is marked NoInlining, so a failure to load the Excel interop types occurs when
            ' Core is compiled and is caught here, not in this method.
            Check_Excel_Exist = Check_Excel_Exist_Core()
        Catch ex As Exception
            Check_Excel_Exist = 0
        End Try
        Return Check_Excel_Exist
    End Function
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function Check_Excel_Exist_Core() As Integer
        Dim xls As Excel.Application = Nothing

        Check_Excel_Exist_Core = 1
        Try
            xls = New Excel.Application()
        Catch ex As Exception
            Check_Excel_Exist_Core = 0
        End Try

        Try
            If Check_Excel_Exist_Core = 1 Then
                If Not IsNothing(xls) Then
                    xls.Quit()
                End If
            End If
        Catch ex As Exception
            Check_Excel_Exist_Core = 2
        End Try
        Return Check_Excel_Exist_Core
    End Function
    ''' <summary>
    ''' Maps Index 0–4 to a template name and an output name and leaves both empty for any other
    ''' Index; the pair is passed to OpenBook as (output, template).
    ''' </summary>
    Private Sub Copy_GFL_Excel_File(Index As Integer, ByRef mmj As String, ByRef bmj As String)
        mmj = ""
        bmj = ""
        Select Case Index
            Case 0
                mmj = F.STT_BPATH & "\Gfx_Df.xlsx"
                bmj = F.STT_PATH & "\サイト増幅特性×伝達関数.xlsx"
            Case 1
                mmj = F.STT_BPATH & "\takeVer1.xlsx"
                bmj = F.STT_PATH & "\サイト増幅特性－竹Ver1補正（地震基盤～地表面）.xlsx"
            Case 2
                mmj = F.STT_BPATH & "\takeVer3.xlsx"
                bmj = F.STT_PATH & "\サイト増幅特性－竹Ver3補正（地震基盤～地表面）.xlsx"
            Case 3
                mmj = F.STT_BPATH & "\Gfx_DfVer1.xlsx"
                bmj = F.STT_PATH & "\サイト増幅特性－竹Ver1補正（地震基盤～工学的基盤）.xlsx"
            Case 4
                mmj = F.STT_BPATH & "\Gfx_DfVer3.xlsx"
                bmj = F.STT_PATH & "\サイト増幅特性－竹Ver3補正（地震基盤～工学的基盤）.xlsx"
        End Select
    End Sub
    ''' <summary>
    ''' GFからエクセルへの変換用整合性関数
    ''' </summary>
    ''' <returns>0=OK 1=NG</returns>
    ''' <remarks></remarks>
    Private Function Chk_GFL_To_Excel(Index As Integer, Gfe As Gph.GF_List)
        ' Returns 1 as soon as any series that the chosen Index writes has ng = 0; an Index
        ' outside 0–4 passes with 0.
        Select Case Index
            Case 0
                If Gfe.Gfi.ng = 0 Then Return 1
                If Gfe.EFc(0).ng = 0 Then Return 1
                If Gfe.AGf.ng = 0 Then Return 1
            Case 1
                If Gfe.Gfs(0).ng = 0 Then Return 1
                If Gfe.Gfs(1).ng = 0 Then Return 1
                If Gfe.Gf1(0).ng = 0 Then Return 1
            Case 2
                If Gfe.Gf1(0).ng = 0 Then Return 1
                If Gfe.Gf3(0).ng = 0 Then Return 1
                If Gfe.CPf.ng = 0 Then Return 1
            Case 3
                If Gfe.EFc(1).ng = 0 Then Return 1
                If Gfe.Gf1(0).ng = 0 Then Return 1
                If Gfe.Gf1(1).ng = 0 Then Return 1
            Case 4
                If Gfe.EFc(1).ng = 0 Then Return 1
                If Gfe.Gf3(0).ng = 0 Then Return 1
                If Gfe.Gf3(1).ng = 0 Then Return 1
        End Select
        Return 0
    End Function

    Sub Set_GFL_To_Excel(Index As Integer, Gfe As Gph.GF_List)
        Dim xlsx As New JalvoRia.ExcelCreator.Xlsx.XlsxCreator

        Dim mmj As String = ""
        Dim bmj As String = ""

        ' The check runs before the Try, so no workbook is touched when data is missing.
        If Chk_GFL_To_Excel(Index, Gfe) <> 0 Then
            AS_MSG_BOX.AS_MSG("処理が行われていません", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If
        Try
            Copy_GFL_Excel_File(Index, mmj, bmj)
            xlsx.OpenBook(bmj, mmj)
            Select Case Index
                Case 0
                    Dim i As Int64
                    ' The loop count comes from one series' ng, so the other series written for
                    ' this Index must hold at least that many points.
                    For i = 0 To Gfe.Gfi.ng - 1
                        ' The second Pos argument follows the point index offset by 1, so position
                        ' 0 on that axis keeps the template content; the first argument picks a
                        ' fixed slot per series.
                        xlsx.Pos(1, i + 1).Double = Gfe.Gfi.Gf(i)
                        xlsx.Pos(2, i + 1).Double = Gfe.AGf.Gf(i)
                        xlsx.Pos(3, i + 1).Double = Gfe.EFc(0).Gf(i)
                    Next
                Case 1
                    Dim i As Int64
                    For i = 0 To Gfe.Gfs(0).ng - 1
                        xlsx.Pos(1, i + 1).Double = Gfe.Gfs(0).Gf(i)
                        xlsx.Pos(2, i + 1).Double = Gfe.Gf1(0).Gf(i)
                        ' Slot 3 is skipped here; the second spectrum goes to slot 4.
                        xlsx.Pos(4, i + 1).Double = Gfe.Gfs(1).Gf(i)
                    Next
                    'Pfx
                    xlsx.Pos(6, 1).Double = Gfe.Gfs(0).Pfx
                    ' Each Pfx value is written to positions 1 and 2 of its slot, slot 6 for
                    ' Gfs(0) and slot 9 for Gfs(1).
                    xlsx.Pos(6, 2).Double = Gfe.Gfs(0).Pfx
                    xlsx.Pos(9, 1).Double = Gfe.Gfs(1).Pfx
                    xlsx.Pos(9, 2).Double = Gfe.Gfs(1).Pfx
                Case 2
                    Dim i As Int64
                    For i = 0 To Gfe.Gf1(0).ng - 1
                        xlsx.Pos(1, i + 1).Double = Gfe.Gf1(0).Gf(i)
                        xlsx.Pos(2, i + 1).Double = Gfe.Gf3(0).Gf(i)
                        xlsx.Pos(3, i + 1).Double = Gfe.CPf.Gf(i)
                    Next
                Case 3
                    Dim i As Int64
                    For i = 0 To Gfe.Gf1(0).ng - 1
                        xlsx.Pos(1, i + 1).Double = Gfe.Gf1(0).Gf(i)
                        xlsx.Pos(2, i + 1).Double = Gfe.Gf1(1).Gf(i)
                        xlsx.Pos(3, i + 1).Double = Gfe.EFc(1).Gf(i)
                    Next
                Case 4
                    Dim i As Int64
                    For i = 0 To Gfe.Gf3(0).ng - 1
                        xlsx.Pos(1, i + 1).Double = Gfe.Gf3(0).Gf(i)
                        xlsx.Pos(2, i + 1).Double = Gfe.Gf3(1).Gf(i)
                        xlsx.Pos(3, i + 1).Double = Gfe.EFc(1).Gf(i)
                    Next

            End Select
            ' The book must be saved before the shell is asked to open bmj below.
            xlsx.CloseBook(True)
            xlsx.Dispose()
        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

        ' A ShellExecute result of 31 or lower is an error, turned into a Win32Exception so that
        ' the Catch shows the same message as other failures.
        Try
            ' Platform adaptation: Mono's Process.Start refuses to open a document ("Access
            ' denied"), so the book goes to the shell's handler, as the Help menu's PDFs do.
            If ShellExecute(GetDesktopWindow, "open", bmj, Nothing, Nothing, 5) <= 31 Then Throw New System.ComponentModel.Win32Exception()

        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

    End Sub
    Private Sub Copy_JWL_Excel_File(ByRef mmj As String, ByRef bmj As String)

        ' One fixed template and output pair is used.
        mmj = F.STT_BPATH & "\Jwd_cmp.xlsx"
        bmj = F.STT_PATH & "\L1地震動の補正.xlsx"

    End Sub
    ''' <summary>
    ''' JWからエクセルへの変換用整合性関数
    ''' </summary>
    ''' <returns>0=OK 1=NG</returns>
    ''' <remarks></remarks>
    Private Function Chk_JWL_To_Excel(Jwd As Jrc.JW_List)

        ' Returns 1 if either the source or the target series is empty.
        If Jwd.Jws.ng = 0 Then Return 1
        If Jwd.Jwt.ng = 0 Then Return 1

        Return 0
    End Function

    Sub Set_JWL_To_Excel(Jwd As Jrc.JW_List)
        Dim xlsx As New JalvoRia.ExcelCreator.Xlsx.XlsxCreator

        Dim mmj As String = ""
        Dim bmj As String = ""

        If Chk_JWL_To_Excel(Jwd) <> 0 Then
            AS_MSG_BOX.AS_MSG("処理が行われていません", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If
        Try
            Copy_JWL_Excel_File(mmj, bmj)

            xlsx.OpenBook(bmj, mmj)
            Dim i As Int64
            ' Jws.ng sets the count, so Jwt.Ac must have at least as many entries; slot 0 takes
            ' the time values tx.
            For i = 0 To Jwd.Jws.ng - 1
                xlsx.Pos(0, i + 1).Double = Jwd.Jws.tx(i)
                xlsx.Pos(1, i + 1).Double = Jwd.Jws.Ac(i)
                xlsx.Pos(2, i + 1).Double = Jwd.Jwt.Ac(i)
            Next
            xlsx.CloseBook(True)
            xlsx.Dispose()
            ' The value axis is made symmetric. If Mrm_Num returns 500, the chart spans −500 to
            ' 500. An exception from Set_Excel_Graph lands in the Catch, and the book is then not
            ' opened.
            If Include.SW_Excel_Exst = 1 Then
                Set_Excel_Graph(bmj, 1, CalTool.Mrm_Num(Jwd.ymax), -CalTool.Mrm_Num(Jwd.ymax))

            End If

        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

        Try
            ' Platform adaptation: Mono's Process.Start refuses to open a document ("Access
            ' denied"), so the book goes to the shell's handler, as the Help menu's PDFs do.
            If ShellExecute(GetDesktopWindow, "open", bmj, Nothing, Nothing, 5) <= 31 Then Throw New System.ComponentModel.Win32Exception()

        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Opens the saved book in Excel, takes the first chart on the first sheet, and sets the
    ''' primary value axis to ymin..ymax when gy_sw is nonzero. It then saves over the same file and
    ''' quits Excel.
    ''' </summary>
    Sub Set_Excel_Graph(StrOpenFileName As String, gy_sw As Integer, ymax As Double, ymin As Double)
        Try
            Dim objExcel As New Microsoft.Office.Interop.Excel.Application
            Dim objBook As Microsoft.Office.Interop.Excel.Workbook
            Dim objSheet As Microsoft.Office.Interop.Excel.Worksheet

            Dim objChartObj As Microsoft.Office.Interop.Excel.ChartObject
            Dim objChart As Microsoft.Office.Interop.Excel.Chart
            Dim objAxes As Microsoft.Office.Interop.Excel.Axes
            Dim objNewAxis As Microsoft.Office.Interop.Excel.Axis
            Dim objTimeAxis As Microsoft.Office.Interop.Excel.Axis

            ' SaveAs writes back to the path it opened, and turning alerts off suppresses the
            ' overwrite prompt.
            objExcel.DisplayAlerts = False

            objBook = objExcel.Workbooks.Open(StrOpenFileName)
            objSheet = objBook.Sheets(1)
            objChartObj = objSheet.ChartObjects(1)
            objChart = objChartObj.Chart
            objAxes = objChart.Axes

            objNewAxis = objAxes.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary)
            objTimeAxis = objAxes.Item(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary)

            If gy_sw <> 0 Then
                objNewAxis.MinimumScale = ymin
                objNewAxis.MaximumScale = ymax
            End If

            objBook.SaveAs(StrOpenFileName)
            objExcel.Quit()

            objExcel.DisplayAlerts = True
            '終了

            ' Platform adaptation: without COM (Mono) the Excel objects are plain .NET objects, and
            ' ReleaseComObject throws for them ("Value must be a Com object"), so only COM objects
            ' are released.
            If System.Runtime.InteropServices.Marshal.IsComObject(objTimeAxis) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objTimeAxis)
            ' The objects are released from the innermost (axis) out to the application.
            If System.Runtime.InteropServices.Marshal.IsComObject(objNewAxis) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objNewAxis)
            If System.Runtime.InteropServices.Marshal.IsComObject(objAxes) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objAxes)
            If System.Runtime.InteropServices.Marshal.IsComObject(objChart) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objChart)
            If System.Runtime.InteropServices.Marshal.IsComObject(objChartObj) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objChartObj)
            If System.Runtime.InteropServices.Marshal.IsComObject(objSheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objSheet)
            If System.Runtime.InteropServices.Marshal.IsComObject(objBook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objBook)

            If System.Runtime.InteropServices.Marshal.IsComObject(objExcel) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
        Catch ex As Exception
            ' Errors reach the caller, whose Catch shows the message; Throw (ex) restarts the
            ' stack trace at this line.
            Throw (ex)
        End Try

    End Sub
    Private Sub Copy_FSP_Excel_File(ByRef mmj As String, ByRef bmj As String)

        ' One fixed template and output pair is used.
        mmj = F.STT_BPATH & "\FSP_cmp.xlsx"
        bmj = F.STT_PATH & "\加速度フーリエスペクトル.xlsx"

    End Sub
    ''' <summary>
    ''' フーリエスペクトルからエクセルへの変換用整合性関数
    ''' </summary>
    ''' <returns>0=OK 1=NG</returns>
    ''' <remarks></remarks>
    Private Function Chk_FSP_To_Excel(FSPs As Gph.GF_Data, FSPt As Gph.GF_Data)

        ' Returns 1 if either spectrum has no points.
        If FSPs.ng = 0 Then Return 1
        If FSPt.ng = 0 Then Return 1

        Return 0

    End Function

    Sub Set_FSP_To_Excel(FSPs As Gph.GF_Data, FSPt As Gph.GF_Data, ymax As Double, ymin As Double)
        Dim xlsx As New JalvoRia.ExcelCreator.Xlsx.XlsxCreator

        Dim mmj As String = ""
        Dim bmj As String = ""

        If Chk_FSP_To_Excel(FSPs, FSPt) <> 0 Then
            AS_MSG_BOX.AS_MSG("処理が行われていません", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If

        Try
            Copy_FSP_Excel_File(mmj, bmj)
            xlsx.OpenBook(bmj, mmj)
            Dim i As Int64
            ' FSPs.ng sets the count, so FSPt must hold at least as many values.
            For i = 0 To FSPs.ng - 1
                xlsx.Pos(1, i + 1).Double = FSPs.Gf(i)
                xlsx.Pos(2, i + 1).Double = FSPt.Gf(i)
            Next
            xlsx.CloseBook(True)
            xlsx.Dispose()
            ' Unlike the JW export, the axis is adjusted without checking Include.SW_Excel_Exst.
            ' If Excel automation fails, the message is shown and the shell open below is skipped.
            Set_Excel_Graph(bmj, 1, ymax, ymin)

        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

        Try
            ' Platform adaptation: Mono's Process.Start refuses to open a document ("Access
            ' denied"), so the book goes to the shell's handler, as the Help menu's PDFs do.
            If ShellExecute(GetDesktopWindow, "open", bmj, Nothing, Nothing, 5) <= 31 Then Throw New System.ComponentModel.Win32Exception()

        Catch ex As Exception
            AS_MSG_BOX.AS_MSG("処理中に問題が発生しました", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End Try

    End Sub

End Module
