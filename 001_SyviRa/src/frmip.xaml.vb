' A WPF window that edits one Ip_Data_Type entry. The caller may set ipdata and no before the
' window loads. On load it fills the combo boxes from lstSQLDatabase, lstLimTur and a fixed list
' of intervals, then copies any given entry into the controls. Saving reads every control back
' into ipdata and then either adds the entry through Ip_Data_Ekle_Sil or stores it under its ip
' through SetIPDataWithIp. The file and map buttons only fill text fields that saving later reads.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input

Partial Public Class frmip
    Inherits Window

    ''' <summary>
    ''' The entry being edited. It is read once in Window_Loaded, so it must be assigned before the
    ''' window is shown; Nothing means a new entry.
    ''' </summary>
    Public ipdata As Ip_Data_Type = Nothing
    ''' <summary>
    ''' Only compared with -1 when saving, where it helps choose between adding and storing back.
    ''' </summary>
    Public no As Integer = -1

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        cbsqlserver.Items.Clear()
        For Each st In lstSQLDatabase
            cbsqlserver.Items.Add(st.name)
        Next

        cblim.Items.Clear()
        For i As Integer = 0 To lstLimTur.Length - 1
            cblim.Items.Add(lstLimTur(i))

        Next

        cblim.SelectedIndex = 0

        cbkayitsikligi.Items.Clear()
        cbkayitsikligi.Items.Add("1")
        cbkayitsikligi.Items.Add("5")
        cbkayitsikligi.Items.Add("10")
        cbkayitsikligi.Items.Add("15")
        cbkayitsikligi.Items.Add("30")
        cbkayitsikligi.Items.Add("60")
        ' Index 4 selects "30" as the default interval.
        cbkayitsikligi.SelectedIndex = 4

        cblim.Items.Clear()
        For i As Integer = 0 To lstLimTur.Length - 1
            cblim.Items.Add(lstLimTur(i))
        Next
        cblim.SelectedIndex = 0

        ' With no entry, the controls keep the defaults set above.
        If ipdata Is Nothing Then
            VLinkButton2.Content = "Kaydet"
            Exit Sub
        End If

        VLinkButton2.Content = "Kaydet"


        ' An exception on any field ends the copy silently, so the controls after that field keep
        ' their defaults.
        Try
            txtaltid.Text = ipdata.AltId
            ' The ip is locked because saving stores an opened entry back by this ip.
            txtipadi.IsReadOnly = True
            txtipadi.Text = ipdata.ip
            txtbilgi.Text = ipdata.bilgi
            TextBox1.Text = ipdata.port
            cblim.Text = ipdata.LimTuru
            txthqdos.Text = ipdata.debiakimdosyasi
            txtenlem.Text = ipdata.Enlem
            txtboylam.Text = ipdata.Boylam

            txtresim.Text = ipdata.ResimKonumu

            ' An empty value becomes "0", which selects the first tab, because the value is used
            ' as the tab index.
            If String.IsNullOrEmpty(ipdata.KayitSistemi) = True Then
                ipdata.KayitSistemi = "0"

            End If
            tabpage.SelectedIndex = ipdata.KayitSistemi
            cbsqlserver.SelectedItem = ipdata.sqlname

            txtwebserviceurl.Text = ipdata.webserviceurl

            ' Codes "0" to "3" map to the four radio buttons. Any other value leaves all of them
            ' unchecked.
            If ipdata.limnigrafdatakayitformat = "0" Then

                rbdpem.IsChecked = True
            ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                rbdsiagi.IsChecked = True
            ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                rbdsibaraj.IsChecked = True
            ElseIf ipdata.limnigrafdatakayitformat = "3" Then

                rbdsibaraj2.IsChecked = True
            End If

            ' Saving writes these flags as Boolean text such as "True", and they are converted
            ' back here.
            cbcotomatikkayit.IsChecked = ipdata.otokayit

            cbcotomatikyenileme.IsChecked = ipdata.yenileme
            txtyenilemesikligi.Text = ipdata.yenilemesiklik

            cbkayitsikligi.Text = ipdata.otokayitsiklik

            cbcotomatikalarm.IsChecked = ipdata.clientmaksalarm


        Catch ex As Exception

        End Try


    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        Close()
    End Sub

    ''' <summary>
    ''' Saves the fields into ipdata. A window opened without an entry (no = -1) adds a new one; an
    ''' opened entry is stored back by its ip, which the window shows read-only.
    ''' </summary>
    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        ' This is captured before the next line replaces Nothing, so later code can still tell
        ' that the window opened without an entry.
        Dim yeni As Boolean = ipdata Is Nothing
        If yeni Then ipdata = New Ip_Data_Type
        ipdata.AltId = txtaltid.Text
        ipdata.ip = txtipadi.Text
        ipdata.bilgi = txtbilgi.Text
        ipdata.port = TextBox1.Text
        ipdata.LimTuru = cblim.Text
        ipdata.debiakimdosyasi = txthqdos.Text
        ipdata.Enlem = txtenlem.Text
        ipdata.Boylam = txtboylam.Text
        ipdata.ResimKonumu = txtresim.Text
        ipdata.KayitSistemi = tabpage.SelectedIndex
        ipdata.sqlname = cbsqlserver.SelectedItem
        ipdata.webserviceurl = txtwebserviceurl.Text
        ' If no button is checked, the format keeps its loaded value.
        If rbdpem.IsChecked Then
            ipdata.limnigrafdatakayitformat = "0"
        ElseIf rbdsiagi.IsChecked Then
            ipdata.limnigrafdatakayitformat = "1"
        ElseIf rbdsibaraj.IsChecked Then
            ipdata.limnigrafdatakayitformat = "2"
        ElseIf rbdsibaraj2.IsChecked Then
            ipdata.limnigrafdatakayitformat = "3"
        End If
        ' IsChecked is a nullable Boolean, so an indeterminate box saves as an empty string rather
        ' than "False".
        ipdata.otokayit = cbcotomatikkayit.IsChecked.ToString
        ipdata.yenileme = cbcotomatikyenileme.IsChecked.ToString
        ipdata.yenilemesiklik = txtyenilemesikligi.Text
        ipdata.otokayitsiklik = cbkayitsikligi.Text
        ipdata.clientmaksalarm = cbcotomatikalarm.IsChecked.ToString
        ' Example: with no = -1 and no entry given, a new entry is added. With no = 3 and no entry
        ' given, the new entry goes to SetIPDataWithIp under its typed ip.
        If no = -1 And yeni Then
            Ip_Data_Ekle_Sil(ipdata)
        Else
            SetIPDataWithIp(ipdata.ip, ipdata)
        End If
        Close()
    End Sub

    Private Sub cbgunsonuard_Checked(sender As Object, e As RoutedEventArgs) Handles cbgunsonuard.Checked

    End Sub

    Private Sub VLinkButton3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton3.MouseUp
        Dim TheDialog As OpenFileDialog = New OpenFileDialog()
        TheDialog.Filter = "Pemsantaş HQ Seviye Debi Dosyası (*.hq)|*.hq"

        ' A nullable result of Nothing counts as False here, so a cancelled dialog leaves the path
        ' unchanged.
        If TheDialog.ShowDialog() Then
            txthqdos.Text = TheDialog.FileName
        End If
    End Sub

    Private Sub VLinkButton3_Copy_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton3_Copy.MouseLeftButtonUp
        Dim frm As New frm_harita_ata
        ' The coordinates are copied only when the map window reports True.
        If frm.ShowDialog = True Then

            txtenlem.Text = frm.txtenlem.Text
            txtboylam.Text = frm.txtboylam.Text

        End If
    End Sub

    Private Sub vbtnresdossec_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnresdossec.MouseLeftButtonUp
        Dim TheDialog As OpenFileDialog = New OpenFileDialog()
        TheDialog.Filter = "Image Files (*.bmp,*gif,*png,*jpeg, *.jpg)|*.bmp;*.jpg;*gif;*png;*jpeg"

        If TheDialog.ShowDialog = True Then
            txtresim.Text = TheDialog.FileName

        End If
    End Sub

    Private Sub TabControl_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub

    Private Sub rbozel_Checked(sender As Object, e As RoutedEventArgs) Handles rbozel.Checked

    End Sub
End Class
