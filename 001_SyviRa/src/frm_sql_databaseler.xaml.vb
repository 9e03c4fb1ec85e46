' Shows every saved database entry as a uc_database_item tile and opens frm_sql_database to edit
' an entry or add one. yenile rebuilds all tiles from DatabaseListOku when the window loads and
' again whenever a dialog closes with True.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class frm_sql_databaseler
    Public Sub yenile()
        Dim dlst = DatabaseListOku()
        ' Clearing first stops repeated calls from adding the tiles a second time.
        gridlst.Children.Clear()
        For Each bitem As sql_data_type In dlst
            Dim b As New uc_database_item
            b.lbldatabase.Content = bitem.name
            b.image.Source = New BitmapImage(compAktifResimUri)
            If bitem.type = "0" Then
                b.labaldatabaseinfo.Content = "MS SQL SERVER DATABASE"
            ElseIf bitem.type = "1" Then
                b.labaldatabaseinfo.Content = "MY SQL SERVER DATABASE"
            ElseIf bitem.type = "2" Then
                b.labaldatabaseinfo.Content = "ORACLE SQL SERVER DATABASE"
            End If
            ' The dialog edits this tile's entry; on True the whole grid is rebuilt, replacing
            ' this tile and its handler.
            AddHandler b.vlinkbtndurum.MouseLeftButtonUp, Sub()
                                                              Dim frm = New frm_sql_database
                                                              frm.item = bitem
                                                              If (frm.ShowDialog()) Then

                                                                  yenile()
                                                              End If
                                                          End Sub
            ' NaN width lets WPF size the tile automatically.
            b.Width = Double.NaN

            ' The Aktif or Pasif label reflects only the stored isTested flag.
            If bitem.isTested = True Then
                b.vlinkbtn_baslat_durdur.Foreground = New SolidColorBrush(Colors.LimeGreen)
                b.vlinkbtn_baslat_durdur.Content = "Aktif"
            Else
                b.vlinkbtn_baslat_durdur.Foreground = New SolidColorBrush(Colors.OrangeRed)
                b.vlinkbtn_baslat_durdur.Content = "Pasif"
            End If
            gridlst.Children.Add(b)
            ' Runs once per tile inside the loop, so three entries give three calls and an empty
            ' list gives none.
            operations.RefreshSQLDatabaseler()

        Next
    End Sub

 
    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        Dim frm = New frm_sql_database
        ' ShowDialog returns True only when the dialog set DialogResult True, so a cancelled add
        ' does not reload the list.
        If (frm.ShowDialog()) Then
            yenile()
        End If

    End Sub
    
    Private Sub frm_sql_databaseler_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub
End Class
