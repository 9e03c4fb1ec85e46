' Stands in for Microsoft.Maps.MapControl.WPF.MapEventArgs of the Bing Maps WPF control.
Public Class MapEventArgs
    Inherits EventArgs
End Class
