' Stand-in for the Office Web Components chart (an ActiveX control over COM, which can't be had
' here): only what frmG_Graph_Load calls. It keeps each series' data and paints it as a line.
Namespace Global.Microsoft.Office.Interop.Owc11
    Public Enum ChartDimensionsEnum
        chDimCategories
        chDimValues
    End Enum
    Public Enum ChartSpecialDataSourcesEnum
        chDataLiteral
    End Enum
    Public Class ChSeries
        Public Caption As String
        Public Categories As IList
        Public Values As IList
        ''' <summary>
        ''' DataSource is ignored here, and Data is stored as an IList, so only list or array data
        ''' works. OWC with chDataLiteral also accepts a tab-delimited string, which fails this
        ''' conversion.
        ''' </summary>
        Public Sub SetData(ByVal Dimension As ChartDimensionsEnum, ByVal DataSource As ChartSpecialDataSourcesEnum, ByVal Data As Object)
            If Dimension = ChartDimensionsEnum.chDimCategories Then Categories = Data Else Values = Data
        End Sub
    End Class
    Public Class ChSeriesCollection
        Inherits List(Of ChSeries)
        Public Overloads Function Add() As ChSeries
            Add(New ChSeries)
            Return Me(Count - 1)
        End Function
    End Class
    Public Class ChChart
        Public SeriesCollection As New ChSeriesCollection
    End Class
    Public Class ChCharts
        Inherits List(Of ChChart)
        Public Overloads Function Add() As ChChart
            Add(New ChChart)
            Return Me(Count - 1)
        End Function
    End Class
End Namespace

Namespace Global.AxMicrosoft.Office.Interop.Owc11
    Public Class AxChartSpace
        Inherits Control
        Public Charts As New Microsoft.Office.Interop.Owc11.ChCharts

        Public Sub New()
            BackColor = Color.White
            DoubleBuffered = True
        End Sub
        Public Sub Clear()
            Charts.Clear()
            Invalidate()
        End Sub
        ''' <summary>
        ''' Each series as a line of its values against the category index, scaled to the largest value.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Colours() As Color = {Color.Blue, Color.Red, Color.Green, Color.Orange, Color.Purple, Color.Brown}
            Dim All = Charts.SelectMany(Function(c) c.SeriesCollection).Where(Function(s) s.Values IsNot Nothing AndAlso s.Values.Count > 1).ToList
            If All.Count = 0 Then Exit Sub
            Dim Top As Single = Math.Max(1, All.Max(Function(s) s.Values.Cast(Of Object).Max(Function(v) CSng(v))))
            Dim W As Single = Width - 60, H As Single = Height - 40
            e.Graphics.DrawLine(Pens.Black, 50, 10, 50, 10 + H)
            e.Graphics.DrawLine(Pens.Black, 50, 10 + H, 50 + W, 10 + H)
            e.Graphics.DrawString(Format(Top, "0"), Font, Brushes.Black, 2, 4)
            e.Graphics.DrawString(All(0).Categories(All(0).Categories.Count - 1).ToString, Font, Brushes.Black, W, H + 14)
            For i As Integer = 0 To All.Count - 1
                Dim s = All(i)
                Dim Pts(s.Values.Count - 1) As PointF
                For k As Integer = 0 To s.Values.Count - 1
                    Pts(k) = New PointF(50 + W * k / (s.Values.Count - 1), 10 + H - H * CSng(s.Values(k)) / Top)
                Next
                Using p As New Pen(Colours(i Mod Colours.Length), 2)
                    e.Graphics.DrawLines(p, Pts)
                    e.Graphics.DrawString(s.Caption, Font, p.Brush, 60 + 90 * i, 12)
                End Using
            Next
        End Sub
    End Class
End Namespace
