' Stands in for Microsoft.Research.DynamicDataDisplay.ChartPlotter, VerticalAxisTitle and LineGraph of
' DynamicDataDisplay: the plotter is a grid that holds its line graphs, and each graph draws its points as a polyline
' in the x and y range that all the plotter's lines share.
Imports Microsoft.Research.DynamicDataDisplay.DataSources

Public Class ChartPlotter
    Inherits Grid

    Public Function AddLineGraph(ByVal pointSource As IPointDataSource, ByVal color As Color, ByVal lineThickness As Double, ByVal description As String) As LineGraph
        Dim graph As New LineGraph(pointSource, New Pen(New SolidColorBrush(color), lineThickness), description)
        Children.Add(graph)
        Return graph
    End Function
End Class

Public Class VerticalAxisTitle
    Inherits ContentControl
End Class

Public Class LineGraph
    Inherits FrameworkElement

    Private ReadOnly _dataSource As IPointDataSource
    Private ReadOnly _linePen As Pen

    Public Sub New(ByVal dataSource As IPointDataSource, ByVal linePen As Pen, ByVal description As String)
        _dataSource = dataSource
        _linePen = linePen
        ToolTip = description
        AddHandler dataSource.DataChanged, Sub(s, e) Plotter.ForEach(Sub(g) g.InvalidateVisual())
    End Sub

    ''' <summary>The line graphs of the plotter this one is in (itself alone outside a plotter).</summary>
    Private ReadOnly Property Plotter As List(Of LineGraph)
        Get
            Return If(TryCast(Parent, ChartPlotter)?.Children.OfType(Of LineGraph)().ToList(), New List(Of LineGraph) From {Me})
        End Get
    End Property

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Dim points As List(Of Point) = _dataSource.GetPoints().ToList()
        Dim all As List(Of Point) = Plotter.SelectMany(Function(g) g._dataSource.GetPoints()).ToList()
        If points.Count < 2 Then Exit Sub
        Dim minX As Double = all.Min(Function(p) p.X), maxX As Double = all.Max(Function(p) p.X)
        Dim minY As Double = all.Min(Function(p) p.Y), maxY As Double = all.Max(Function(p) p.Y)
        Dim sx As Double = ActualWidth / If(maxX > minX, maxX - minX, 1)
        Dim sy As Double = ActualHeight / If(maxY > minY, maxY - minY, 1)
        For i As Integer = 1 To points.Count - 1
            dc.DrawLine(_linePen, New Point((points(i - 1).X - minX) * sx, ActualHeight - (points(i - 1).Y - minY) * sy), New Point((points(i).X - minX) * sx, ActualHeight - (points(i).Y - minY) * sy))
        Next
    End Sub
End Class
