''' <summary>
''' Shows the about text from the settings. Opened through My.Windows, so closing only hides it and
''' the same instance shows again.
''' </summary>
Public Class frmAbout
    Private Sub frmAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtabout.Text = My.Settings.frmAboutContent
    End Sub

    Private Sub frmAbout_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Me.Visibility = Windows.Visibility.Hidden
    End Sub
End Class
