' Builds a checklist of IP records and remembers which ones are ticked. yenile rebuilds gridlst
' from Ip_Data_Oku with one uc_ip_select per record, and pre-checks each record whose ip appears
' in SelectedIpList.xml under apppath. VLinkButton2 gathers the checked controls into
' selecteditems, saves their ips to that same file as a '#'-separated string and raises
' NextPageUpdate, so the next rebuild restores the choice. Loading the page, VLinkButton3 and
' closing the frm_iplist dialog each call yenile.
Partial Public Class Page_Ip_Items

    Public Event NextPageUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
    Public ReadOnly Property selecteditems As New List(Of Ip_Data_Type)
    Sub yenile()
        gridlst.Children.Clear()

        Dim xmlinput As String = apppath + "\SelectedIpList.xml"
        Dim okunan As String = ""
        If IO.File.Exists(xmlinput) Then okunan = IO.File.ReadAllText(xmlinput)
        Dim ipls = okunan.Split({"#"c})

        Dim ipdb = Ip_Data_Oku()
        For i = 0 To ipdb.Count - 1
            Dim uc = New uc_ip_select
            uc.Data = ipdb(i)
            uc.no = i
            gridlst.Children.Add(uc)
            For d = 0 To ipls.Length - 1
                If ipls(d) <> "" Then
                    If uc.Data.ip = ipls(d) Then uc.MeChecked = True
                End If
            Next d

        Next i

        If gridlst.Children.Count <> 0 Then VLinkButton1.Visibility = Visibility.Collapsed

    End Sub
    Private Sub VLinkButton2_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp

        Dim secilenler As String = ""

        selecteditems.Clear()

        ' The cast holds because yenile adds only uc_ip_select controls to gridlst.
        For Each con As Control In gridlst.Children
            Dim u = CType(con, uc_ip_select)
            If u.MeChecked Then
                selecteditems.Add(u.Data)
                secilenler += u.Data.ip + "#"
            End If


        Next

        ' When nothing is checked, the file keeps its earlier contents, but selecteditems has
        ' already been cleared.
        If selecteditems.Count <> 0 Then
            Dim xmlinput As String = apppath + "\SelectedIpList.xml"
            IO.File.WriteAllText(xmlinput, secilenler)
            RaiseEvent NextPageUpdate(Me, New EventArgs)
        Else
            MsgBox("En az 1 tane ip adresi seçmelisiniz.", MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub CheckBox1_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CheckBox1.Checked

    End Sub

    Private Sub UserControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        My.Windows.frm_iplist.ShowDialog()
        yenile()
    End Sub

    Private Sub VLinkButton3_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton3.MouseLeftButtonUp
        yenile()
    End Sub

    Private Sub CheckBox1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CheckBox1.Click
        For Each con As Control In gridlst.Children
            Dim u = CType(con, uc_ip_select)
            u.MeChecked = CheckBox1.IsChecked
        Next
    End Sub
End Class
