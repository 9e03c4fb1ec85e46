' Stands in for Microsoft.Maps.MapControl.WPF.MapLayer of the Bing Maps WPF control: a panel that places each
' child with its top-left corner at its Position on the map it sits in (a Pushpin with its bottom centre, so that it
' points at the spot); children without a Position fill the layer.
Public Class MapLayer
    Inherits Panel

    Public Shared ReadOnly PositionProperty As DependencyProperty = DependencyProperty.RegisterAttached("Position", GetType(Location), GetType(MapLayer), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsParentArrange))

    Public Shared Sub SetPosition(ByVal element As DependencyObject, ByVal value As Location)
        element.SetValue(PositionProperty, value)
    End Sub

    Public Shared Function GetPosition(ByVal element As DependencyObject) As Location
        Return element.GetValue(PositionProperty)
    End Function

    Public Sub AddChild(ByVal element As UIElement, ByVal location As Location)
        SetPosition(element, location)
        Children.Add(element)
    End Sub

    Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
        Return MeasureChildren(Me, availableSize)
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        Return ArrangeChildren(Me, TryCast(Parent, Map), finalSize)
    End Function

    Friend Shared Function MeasureChildren(ByVal panel As Panel, ByVal availableSize As Size) As Size
        For Each child As UIElement In panel.Children
            If GetPosition(child) Is Nothing Then
                child.Measure(availableSize)
            Else
                child.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            End If
        Next
        Return New Size(0, 0)
    End Function

    Friend Shared Function ArrangeChildren(ByVal panel As Panel, ByVal map As Map, ByVal finalSize As Size) As Size
        For Each child As UIElement In panel.Children
            Dim konum As Location = GetPosition(child)
            If konum Is Nothing Or map Is Nothing Then
                child.Arrange(New Rect(finalSize))
            Else
                Dim p As Point = map.LocationToViewportPoint(konum)
                If TypeOf child Is Pushpin Then p.Offset(-child.DesiredSize.Width / 2, -child.DesiredSize.Height)
                child.Arrange(New Rect(p, child.DesiredSize))
            End If
        Next
        Return finalSize
    End Function
End Class
