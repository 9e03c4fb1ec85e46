' Stands in for Microsoft.Research.DynamicDataDisplay.DataSources.IPointDataSource and EnumerableDataSource(Of T) of
' DynamicDataDisplay: the points are made from the items through the X and Y mappings.
Namespace DataSources
    Public Interface IPointDataSource
        Function GetPoints() As IEnumerable(Of Point)
        Event DataChanged As EventHandler
    End Interface

    Public Class EnumerableDataSource(Of T)
        Implements IPointDataSource

        Private ReadOnly _data As IEnumerable(Of T)
        Private _xMapping As Func(Of T, Double)
        Private _yMapping As Func(Of T, Double)

        Public Event DataChanged As EventHandler Implements IPointDataSource.DataChanged

        Public Sub New(ByVal data As IEnumerable(Of T))
            _data = data
        End Sub

        Public Sub SetXMapping(ByVal mapping As Func(Of T, Double))
            _xMapping = mapping
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub SetYMapping(ByVal mapping As Func(Of T, Double))
            _yMapping = mapping
            RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>No points until both mappings are set.</summary>
        Public Function GetPoints() As IEnumerable(Of Point) Implements IPointDataSource.GetPoints
            If _xMapping Is Nothing Or _yMapping Is Nothing Then Return New List(Of Point)
            Return _data.Select(Function(d) New Point(_xMapping(d), _yMapping(d))).ToList()
        End Function
    End Class
End Namespace
