' Lists all stored IP entries as uc_ip_item rows, sorted by address, with a live text filter.
' yenile reloads the list from Ip_Data_Oku, warns about duplicate addresses and rebuilds every
' row. Each row's delete and view handlers call yenile again afterwards, and so does the add
' button. Closing only hides the window, so one instance keeps its state and can be shown again.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class frm_iplist
 Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Sub yenile()
        gridlst.Children.Clear()
        Dim dm As List(Of Ip_Data_Type) = Ip_Data_Oku()
        ' Every ordered pair is compared, so one duplicated address gives two message boxes, (a,b)
        ' and (b,a), and three copies give six.
        For a As Integer = 0 To dm.Count - 1
            For b As Integer = 0 To dm.Count - 1
                If a = b Then
                    Continue For
                End If
                If dm(a).ip = dm(b).ip Then
                    MsgBox(dm(a).ip & " ip zaten mevcut olası bir problem oluşmaması için lütfen siliniz.", MsgBoxStyle.Critical)
                End If
            Next
        Next
        ' The copy is taken before sorting, so IndexOf below can map each sorted entry back to its
        ' stored position.
        Dim kayitli As New List(Of Ip_Data_Type)(dm)
        dm.Sort(Function(x As Ip_Data_Type, y As Ip_Data_Type) As Integer
                    If x.ip Is Nothing AndAlso y.ip Is Nothing Then
                        Return 0
                    End If
                    If x.ip Is Nothing Then
                        Return -1
                    End If
                    If y.ip Is Nothing Then
                        Return 1
                    End If
                    Return x.ip.CompareTo(y.ip)
                End Function)
        For a As Integer = 0 To dm.Count - 1
            Dim x As New uc_ip_item
            x.Data = dm(a)
            ' no is the index in the stored (unsorted) list, which genel.Ip_Data_Ekle_Sil uses.
            x.no = kayitli.IndexOf(dm(a))
            ' Only after a Yes does this call Ip_Data_Ekle_Sil with Nothing and the stored index.
            ' The rebuild then recomputes every row's no against the new stored order.
            AddHandler x.SilClick, Sub(o As Object, es As Integer)
                                       If MsgBox("IP adresini silmek istediğinizden emin misiniz?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                           Ip_Data_Ekle_Sil(Nothing, es)
                                           yenile()
                                       End If
                                   End Sub
            ' o.data is read late-bound from the sender. The stored index is handed to frmip, and
            ' the list is rebuilt however that dialog closes.
            AddHandler x.GoruntuleClick, Sub(o As Object, es As Integer)
                                             Dim frm As New frmip
                                             frm.ipdata = o.data
                                             frm.no = es
                                             frm.ShowDialog()
                                             yenile()
                                         End Sub
            gridlst.Children.Add(x)
        Next

    End Sub

    Private Sub frm_iplist_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling the close turns every Close call in this window, from both buttons, into a
        ' hide.
        e.Cancel = True
        Me.Visibility = System.Windows.Visibility.Hidden
    End Sub
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()


    End Sub
    Private Sub CheckBox1_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox1.Checked, CheckBox1.Unchecked
        ' The setting is saved on both check and uncheck, so it always matches the box.
        My.Settings.txtmodu = CheckBox1.IsChecked
        My.Settings.Save()

    End Sub

    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp

        ' The dialog opens with no ipdata or no, and the list is rebuilt when it closes.
        Dim x As New frmip
        x.ShowDialog()
        yenile()

    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        Me.Close()
    End Sub

    Private Sub txtfind_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtfind.KeyDown

    End Sub

    Private Sub txtfind_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtfind.TextChanged
        For Each x As uc_ip_item In gridlst.Children
            Dim tx As String
            ' Searching joins ip, bilgi and LimTuru with spaces and matches without regard to
            ' case. An empty search text matches at position 0, so it shows every row.
            tx = x.Data.ip & " " & x.Data.bilgi & " " & x.Data.LimTuru
            If tx.ToLowerInvariant.IndexOf(txtfind.Text.ToLowerInvariant) = -1 Then
                x.Visibility = System.Windows.Visibility.Collapsed
            Else
                x.Visibility = System.Windows.Visibility.Visible
            End If
        Next
    End Sub
End Class
