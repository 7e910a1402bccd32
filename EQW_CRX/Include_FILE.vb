Imports Err_Msg = EQW_CRX.ErrorProcess
Imports Data = EQW_CRX.Include_DATA
Imports EC = EQW_CRX.Execute_Command
Imports F = EQW_CRX.Include_FILE
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Module Include_FILE
    Public Const ThisApp As String = "EQW_CRX"
    Public Const ThisApp_Web As String = "EQW_CR"
    Public Const ThisKey As String = "Recent Files"
    ''' <summary>
    ''' STT_PATH is the folder where the manual PDFs are looked up and where each exported Excel
    ''' book is written.
    ''' </summary>
    Public STT_PATH As String
    Public STT_FPATH As String
    Public STT_FTITL As String
    Public STT_CPATH As String
    Public STT_GPATH As String
    Public STT_JPATH As String
    ''' <summary>
    ''' STT_BPATH is the folder that holds the Excel templates copied for export, so it must be set
    ''' before any export runs.
    ''' </summary>
    Public STT_BPATH As String
    Public SelPtnB As Integer
    Public FState As FormState
    ''' <summary>
    ''' Must run before SelPtnB is read, because until then it holds 0.
    ''' </summary>
    Public Sub Init_Include_Data()
        ' SelPtnB starts at -1 rather than the Integer default 0, which is below any zero-based
        ' index.
        SelPtnB = -1
    End Sub
    ' フォームの状態を表す構造体
    Structure FormState
        Public Dirty As Boolean        '変更されたか
        ' 構造体を初期化する
        Sub Init()
            Me.Dirty = False
        End Sub
    End Structure

End Module
