' Stands in for Microsoft.Maps.MapControl.WPF.Map of the Bing Maps WPF control: a panel with a Web Mercator view
' (Center, ZoomLevel; 256 pixels show the world at zoom 0) that places its children by MapLayer.Position. It draws
' no map tiles. The mouse wheel zooms in or out and centres the view on the pointed place.
Public Class Map
    Inherits Panel

    Public Event ViewChangeStart As EventHandler(Of MapEventArgs)
    Public Event ViewChangeOnFrame As EventHandler(Of MapEventArgs)

    Private _center As New Location(0, 0)
    Private _zoomLevel As Double = 1

    Public Sub New()
        ' A background makes the whole area take mouse clicks.
        Background = Brushes.Transparent
    End Sub

    Public Property Center As Location
        Get
            Return _center
        End Get
        Set(ByVal value As Location)
            _center = value
            GorunumDegisti()
        End Set
    End Property

    Public Property ZoomLevel As Double
        Get
            Return _zoomLevel
        End Get
        Set(ByVal value As Double)
            _zoomLevel = Math.Max(1, Math.Min(21, value))
            GorunumDegisti()
        End Set
    End Property

    Private Sub GorunumDegisti()
        RaiseEvent ViewChangeStart(Me, New MapEventArgs)
        InvalidateArrange()
        For Each child As UIElement In Children
            If TypeOf child Is MapLayer Then child.InvalidateArrange()
        Next
        RaiseEvent ViewChangeOnFrame(Me, New MapEventArgs)
    End Sub

    Private ReadOnly Property DunyaBoyu As Double
        Get
            Return 256 * Math.Pow(2, _zoomLevel)
        End Get
    End Property

    Private Function DunyaNoktasi(ByVal konum As Location) As Point
        Dim sinLat As Double = Math.Max(-0.9999, Math.Min(0.9999, Math.Sin(konum.Latitude * Math.PI / 180)))
        Return New Point((konum.Longitude + 180) / 360 * DunyaBoyu, (0.5 - Math.Log((1 + sinLat) / (1 - sinLat)) / (4 * Math.PI)) * DunyaBoyu)
    End Function

    Public Function LocationToViewportPoint(ByVal location As Location) As Point
        Dim p As Point = DunyaNoktasi(location)
        Dim c As Point = DunyaNoktasi(_center)
        Return New Point(p.X - c.X + ActualWidth / 2, p.Y - c.Y + ActualHeight / 2)
    End Function

    Public Function ViewportPointToLocation(ByVal viewportPoint As Point) As Location
        Dim c As Point = DunyaNoktasi(_center)
        Dim x As Double = (viewportPoint.X - ActualWidth / 2 + c.X) / DunyaBoyu
        Dim y As Double = (viewportPoint.Y - ActualHeight / 2 + c.Y) / DunyaBoyu
        Return New Location(90 - 360 * Math.Atan(Math.Exp((y - 0.5) * 2 * Math.PI)) / Math.PI, x * 360 - 180)
    End Function

    Protected Overrides Sub OnMouseWheel(ByVal e As Input.MouseWheelEventArgs)
        _center = ViewportPointToLocation(e.GetPosition(Me))
        ZoomLevel += e.Delta / 120
    End Sub

    Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
        Return MapLayer.MeasureChildren(Me, availableSize)
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        Return MapLayer.ArrangeChildren(Me, Me, finalSize)
    End Function
End Class
