' Edits stored application settings: on load the controls are filled from My.Settings, and the
' save link writes them back, saves them and closes the window. Closing is cancelled and the
' window is only hidden, so the same instance stays alive after either link is used.
Imports System.Windows

Public Class frmServerAyarlari
    Private Sub VLinkButton2_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        My.Settings.serverautokayit = cbcotomatikkayit.IsChecked
        My.Settings.serverautoyenileme = cbcotomatikyenileme.IsChecked
        ' The radio buttons map to the setting as 0 and 1; if neither is checked, the stored value
        ' stays unchanged.
        If rbtnotoyenile.IsChecked = True Then
            My.Settings.clientyenidendeneme = 0
        End If
        If rbtnsonsuzotoyenile.IsChecked = True Then
            My.Settings.clientyenidendeneme = 1
        End If
        My.Settings.serveryenileme = txtyenilemesikligi.Text
        My.Settings.clientyenidendenemetime = txtretryagain.Text
        My.Settings.clientalarmseviyeaktif = cbcotomatikalarm.IsChecked
        ' Save persists the new values; without it they would last only for the current run.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub frmServerAyarlari_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling the close and hiding the window keeps this object usable, so it can be shown
        ' again instead of being recreated.
        e.Cancel = True
        Me.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        cbcotomatikkayit.IsChecked = My.Settings.serverautokayit
        cbcotomatikyenileme.IsChecked = My.Settings.serverautoyenileme
        ' A stored value other than 0 or 1 leaves both radio buttons as they were.
        If My.Settings.clientyenidendeneme = 0 Then
            rbtnotoyenile.IsChecked = True
            rbtnsonsuzotoyenile.IsChecked = False
        ElseIf My.Settings.clientyenidendeneme = 1 Then
            rbtnotoyenile.IsChecked = False
            rbtnsonsuzotoyenile.IsChecked = True
        End If
        txtyenilemesikligi.Text = My.Settings.serveryenileme
        txtretryagain.Text = My.Settings.clientyenidendenemetime
        cbcotomatikalarm.IsChecked = My.Settings.clientalarmseviyeaktif
    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        ' Closing without saving means any edits in the controls are not written to settings; the
        ' Closing handler turns this into a hide.
        Me.Close()
    End Sub
End Class
