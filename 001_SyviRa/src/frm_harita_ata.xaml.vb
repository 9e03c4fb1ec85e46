' Lets the user click a point on a WPF map, marks it with a single pushpin and shows its latitude
' and longitude in two text boxes; the confirm button then ends the dialog with a true result.
Imports System.Windows
Imports Microsoft.Maps.MapControl.WPF

Public Class frm_harita_ata
    Dim pin As New Microsoft.Maps.MapControl.WPF.Pushpin

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    Private Sub mymap_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles mymap.MouseLeftButtonDown
        ' Clearing first keeps only one marker on the map, and the same pin object is moved and
        ' re-added on each click.
        mymap.Children.Clear()
        Dim m As System.Windows.Point = e.GetPosition(mymap)
        Dim loc As Location = mymap.ViewportPointToLocation(m)
        pin.Location = loc
        mymap.Children.Add(pin)
        ' The dot is swapped for a comma, so a latitude printed as 41.01 appears as 41,01.
        Me.txtenlem.Text = pin.Location.Latitude.ToString.Replace(".", ",")
        Me.txtboylam.Text = pin.Location.Longitude.ToString.Replace(".", ",")

    End Sub

End Class
