''' <summary>
''' The edit grid (a DataGridView) of the layer table on the サイト特性 form. The code knows it as
''' AEC_GRID and the designer as EQW_CRX.GARDENIA_GRID: one control under two names.
''' </summary>
Public Class AEC_GRID
    Inherits DataGridView

    ''' <summary>Row numbers 1, 2, … are drawn in the row headers.</summary>
    Public Property AEC_LineNoFlag As Boolean
    ''' <summary>A right click on a row header offers inserting or deleting that line.</summary>
    Public Property AEC_LineMenuFlag As Boolean
    ''' <summary>Enter moves to the next cell, as Tab does.</summary>
    Public Property AEC_EnterFlg As Boolean

    Private _LineMenu As ContextMenuStrip
    Private _LineMenuRow As Integer

    ''' <summary>
    ''' Makes the grid n text columns wide.
    ''' </summary>
    Public Sub Set_GridofRowCount_TxtAll(ByVal n As Integer)
        Columns.Clear()
        For i As Integer = 0 To n - 1
            Dim col As New DataGridViewTextBoxColumn()
            col.SortMode = DataGridViewColumnSortMode.NotSortable
            Columns.Add(col)
        Next
    End Sub

    ''' <summary>
    ''' Shows column col with the number format fmt (e.g. "##0.00"). With NumOnly the column takes
    ''' numbers only: other input is dropped and the cell keeps its value.
    ''' </summary>
    Public Sub Set_KetaMoji(ByVal col As Integer, ByVal fmt As String, ByVal NumOnly As Boolean)
        Columns(col).DefaultCellStyle.Format = fmt
        Columns(col).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        If NumOnly Then
            Columns(col).ValueType = GetType(Double)
        End If
    End Sub

    Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As DataGridViewDataErrorEventArgs)
        ' Input that is not a number is dropped without a dialog.
        e.Cancel = False
        CancelEdit()
        MyBase.OnDataError(False, e)
    End Sub

    Protected Overrides Sub OnRowPostPaint(ByVal e As DataGridViewRowPostPaintEventArgs)
        MyBase.OnRowPostPaint(e)
        If AEC_LineNoFlag AndAlso RowHeadersVisible Then
            Dim rect As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, RowHeadersWidth, e.RowBounds.Height)
            TextRenderer.DrawText(e.Graphics, CStr(e.RowIndex + 1), RowHeadersDefaultCellStyle.Font, rect,
                                  RowHeadersDefaultCellStyle.ForeColor,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If AEC_EnterFlg AndAlso keyData = Keys.Enter Then
            Return ProcessTabKey(Keys.Tab)
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
        If AEC_EnterFlg AndAlso e.KeyData = Keys.Enter Then
            Return ProcessTabKey(Keys.Tab)
        End If
        Return MyBase.ProcessDataGridViewKey(e)
    End Function

    Protected Overrides Sub OnRowHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        MyBase.OnRowHeaderMouseClick(e)
        If Not AEC_LineMenuFlag OrElse e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then Exit Sub
        If _LineMenu Is Nothing Then
            _LineMenu = New ContextMenuStrip()
            AddHandler _LineMenu.Items.Add("行挿入").Click, AddressOf LineMenu_Insert
            AddHandler _LineMenu.Items.Add("行削除").Click, AddressOf LineMenu_Delete
        End If
        _LineMenuRow = e.RowIndex
        _LineMenu.Show(Me, PointToClient(MousePosition))
    End Sub

    ' The table keeps its number of lines: an inserted line pushes the last one out, a deleted
    ' line leaves an empty one at the end.
    Private Sub LineMenu_Insert(ByVal sender As Object, ByVal e As EventArgs)
        Rows.Insert(_LineMenuRow, 1)
        Rows.RemoveAt(Rows.Count - 1)
    End Sub

    Private Sub LineMenu_Delete(ByVal sender As Object, ByVal e As EventArgs)
        Rows.RemoveAt(_LineMenuRow)
        Rows.Add()
    End Sub
End Class

''' <summary>
''' The designer's name for AEC_GRID, with the properties the designer sets.
''' </summary>
Public Class GARDENIA_GRID
    Inherits AEC_GRID

    Public Property GARDENIA_LineNoFlag As Boolean
        Get
            Return AEC_LineNoFlag
        End Get
        Set(ByVal value As Boolean)
            AEC_LineNoFlag = value
        End Set
    End Property
    Public Property GARDENIA_LineMenuFlag As Boolean
        Get
            Return AEC_LineMenuFlag
        End Get
        Set(ByVal value As Boolean)
            AEC_LineMenuFlag = value
        End Set
    End Property
    Public Property GARDENIA_EnterFlg As Boolean
        Get
            Return AEC_EnterFlg
        End Get
        Set(ByVal value As Boolean)
            AEC_EnterFlg = value
        End Set
    End Property
    ' Settings the designer stores; nothing in the program reads them.
    Public Property GARDENIA_Cell_Col_Flg As Boolean
    Public Property GARDENIA_Cell_EditFlg As Boolean
    Public Property GARDENIA_Cell_MAX_Value As Double
    Public Property GARDENIA_Cell_MIN_Value As Double
    Public Property GARDENIA_CellBackColorNotEdit As Color
    Public Property GARDENIA_CellColorCheckOn As Color
    Public Property GARDENIA_CellForeColorNotEdit As Color
    Public Property GARDENIA_CellPst_ReadOnlyFlg As Boolean
    Public Property GARDENIA_GridName As String
    Public Property GARDENIA_Gyo_CFlg As Boolean
    Public Property GARDENIA_Gyo_Nmax As Integer
    Public Property GARDENIA_HelpMsgCtl As Control
    Public Property GARDENIA_HelpMsgFlag As Boolean
    Public Property Gardenia_Img_Click_Flg As Boolean
    Public Property GARDENIA_Img_Enb_Change As Integer
    Public Property GARDENIA_KeyCmdDelFlg As Boolean
    Public Property GARDENIA_LeaveEv_Flg As Integer
    Public Property GARDENIA_ReadOnly_Flg As Boolean
    Public Property GARDENIA_RowCount As Integer
    Public Property GARDENIA_SelectCellColor_Flg As Boolean
    Public Property GARDENIA_Txt_Enb_Change As Integer
End Class
