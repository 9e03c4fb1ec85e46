Imports System.IO.Ports
Imports System.Windows.Threading
Imports MapControl = Microsoft.Maps.MapControl.WPF
Imports SyviRa.genel
Imports System.Math
Imports System.IO.Path

Partial Public Class Window1
    ''' <summary>
    ''' The XAML grid is empty, so this window shows nothing beyond its frame.
    ''' </summary>
    Public Sub New()

        ' Bu çağrı, tasarımcı tarafından gereklidir.
        InitializeComponent()
    End Sub

End Class
