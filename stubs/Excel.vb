' Stand-in for Microsoft.Office.Interop.Excel (the Excel program driven through COM), only the
' members Prcs_Excel.vb uses: New Application, Workbooks.Open, Workbook.Sheets(i) and SaveAs,
' Worksheet.ChartObjects(i), ChartObject.Chart, Chart.Axes, Axes.Item, Axis.MinimumScale and
' MaximumScale, Application.DisplayAlerts and Quit. It opens the given workbook file, keeps the
' axis values it is given (it does not rewrite the chart) and SaveAs writes that workbook to the
' path given.
Imports System.IO

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
        xlSeriesAxis = 3
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
        xlSecondary = 2
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks()
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Open(Filename As String) As Workbook
            Return New Workbook(File.ReadAllBytes(Filename))
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _data As Byte()
        Private ReadOnly _sheet As New Worksheet()
        Friend Sub New(data As Byte())
            _data = data
        End Sub
        Public ReadOnly Property Sheets(Index As Object) As Worksheet
            Get
                Return _sheet
            End Get
        End Property
        Public Sub SaveAs(Filename As Object)
            File.WriteAllBytes(CStr(Filename), _data)
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly _chart As New ChartObject()
        Public Function ChartObjects(Index As Object) As ChartObject
            Return _chart
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart()
    End Class

    Public Class Chart
        Public ReadOnly Property Axes As New Axes()
    End Class

    Public Class Axes
        Private ReadOnly _axes As New Dictionary(Of String, Axis)
        Public Function Item(Type As XlAxisType, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axis
            Dim key As String = Type & "/" & AxisGroup
            If Not _axes.ContainsKey(key) Then _axes(key) = New Axis()
            Return _axes(key)
        End Function
    End Class

    Public Class Axis
        Public Property MinimumScale As Double
        Public Property MaximumScale As Double
    End Class
End Namespace
