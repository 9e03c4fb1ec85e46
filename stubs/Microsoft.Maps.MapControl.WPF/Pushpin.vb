' Stands in for Microsoft.Maps.MapControl.WPF.Pushpin of the Bing Maps WPF control: a round marker drawn in its
' Background, placed on the map with its bottom centre at Location.
Public Class Pushpin
    Inherits ContentControl

    Public Sub New()
        Width = 20
        Height = 20
    End Sub

    Public Property Location As Location
        Get
            Return MapLayer.GetPosition(Me)
        End Get
        Set(ByVal value As Location)
            MapLayer.SetPosition(Me, value)
        End Set
    End Property

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        dc.DrawEllipse(Background, New Pen(Brushes.White, 2), New Point(ActualWidth / 2, ActualHeight / 2), ActualWidth / 2, ActualHeight / 2)
    End Sub
End Class
