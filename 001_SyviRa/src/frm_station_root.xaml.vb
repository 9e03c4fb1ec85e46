Imports System.IO.Ports
Imports System.Windows.Threading
Imports MapControl = Microsoft.Maps.MapControl.WPF
Imports SyviRa.genel
Imports System.Math
Imports System.IO.Path

Partial Public Class Window1
    ''' <summary>
    ''' Hosts the station-folder browser page_station_root.
    ''' </summary>
    Public Sub New()

        ' Bu çağrı, tasarımcı tarafından gereklidir.
        InitializeComponent()
    End Sub

End Class
