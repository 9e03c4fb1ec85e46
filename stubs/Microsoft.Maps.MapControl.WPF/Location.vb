' Stands in for Microsoft.Maps.MapControl.WPF.Location of the Bing Maps WPF control: a point in degrees.
Public Class Location
    Public Property Latitude As Double
    Public Property Longitude As Double

    Public Sub New(ByVal latitude As Double, ByVal longitude As Double)
        Me.Latitude = latitude
        Me.Longitude = longitude
    End Sub
End Class
