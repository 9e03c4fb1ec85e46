' Edits the colour and note of one IP entry. The caller sets item before showing the window. On
' load the colour box is reset to its first entry and yenile copies the stored values in; if item
' is Nothing, the window closes. The save button writes the note and colour index back through
' genel.SetIPDataWithIp, keyed by item.ip, and sets rtrn.
Imports System.Windows

Partial Public Class frm_ip_istasyon_bilgi
    Public item As Ip_Data_Type = Nothing
    Public Sub yenile()
        If item Is Nothing Then
            Me.Close()
            Exit Sub
        End If
        If Not String.IsNullOrEmpty(item.iprenk) Then
            ' iprenk holds the combo index as text, so "3" selects Mavi; text that is not numeric
            ' makes CInt throw.
            cbrenk.SelectedIndex = CInt(item.iprenk)
        End If
        If Not String.IsNullOrEmpty(item.ipnot) Then
            txtnot.Text = item.ipnot
        End If
    End Sub
    Public Sub New()
        InitializeComponent()
        ' The order of these entries defines the stored colour codes 0 to 9, so reordering them
        ' changes the meaning of saved entries.
        cbrenk.Items.Add("Transparan")
        cbrenk.Items.Add("Beyaz")
        cbrenk.Items.Add("Gri")
        cbrenk.Items.Add("Mavi")
        cbrenk.Items.Add("Açık Mavi")
        cbrenk.Items.Add("Yeşil")
        cbrenk.Items.Add("Açık Yeşil")
        cbrenk.Items.Add("Kırmızı")
        cbrenk.Items.Add("Açık Kırmızı")
        cbrenk.Items.Add("Siyah")

    End Sub

    Private Sub frm_ip_istasyon_bilgi_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cbrenk.SelectedIndex = 0
        yenile()
    End Sub

    ''' <summary>
    ''' This stays False unless the save handler ran, so it tells a save apart from a plain close.
    ''' </summary>
    Public rtrn As Boolean = False
    Private Sub VLinkButton2_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseUp
        item.ipnot = txtnot.Text
        item.iprenk = CStr(cbrenk.SelectedIndex)
        genel.SetIPDataWithIp(item.ip, item)
        rtrn = True
        Me.Close()
    End Sub

    Private Sub VLinkButton1_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseUp
        Me.Close()
    End Sub
End Class
