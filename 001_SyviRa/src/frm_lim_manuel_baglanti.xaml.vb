' Lets the user pick a device model from a combo box and either a serial link or an IP address and
' port, then opens the matching form modally with a newly built connection object. Closing only
' hides the window, so the same instance can be shown again. The combo box is filled from
' velrerix_lims.lstLimTur, and each branch is tied to an index position in that list.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Windows
Public Class frm_lim_manuel_baglanti
    ''' <summary>
    ''' Cancelling the close keeps the window alive; Me.Close from the first link button also passes
    ''' through here, so it hides the window too.
    ''' </summary>
    Private Sub frm_lim_manuel_baglanti_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Me.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Items are appended without clearing, and index 0 is selected so the IP path starts on
        ' the first model.
        For i = 0 To velrerix_lims.lstLimTur.Length - 1
            cblim.Items.Add(velrerix_lims.lstLimTur(i))
        Next
        cblim.SelectedIndex = 0
    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        Me.Close()
    End Sub
    Private Sub VLinkButton2_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        ' When the serial box is checked, only index 7 opens a form; any other selection does
        ' nothing.
        If (checklim.IsChecked = True) Then
            If (cblim.SelectedIndex = 7) Then
                ' With no serial ports present a message is shown; otherwise the first port found
                ' is always used.
                If System.IO.Ports.SerialPort.GetPortNames().Length = 0 Then
                    MessageBox.Show("En az bir tane rs232 çıkışına ihtiyacınız var.")
                    Return
                End If
                Dim serialport = System.IO.Ports.SerialPort.GetPortNames()(0)
                Dim val_samandirali As New Ip_Data_Type
                val_samandirali.ip = "Serial Port"
                val_samandirali.isSerial = True
                val_samandirali.SerialPortName = serialport


                ' ShowDialog blocks here until the opened form closes.
                Dim frm As New SyviRa.frm_limnigraph_2015_Samandirali_1(New SyviRa.velrerix_lim_2015_1_Samandirali(val_samandirali))
                frm.ShowDialog()
            End If
        Else
            ' With the box unchecked, indices 0, 2, 3 and 4 open forms, index 1 only shows a
            ' message, and indices 5 and up do nothing.
            If (cblim.SelectedIndex = 0) Then
                ' An empty or non-numeric port is refused with a message, since CType would throw.
                If Not IsNumeric(txtport.Text) Then
                    MessageBox.Show("Lütfen geçerli bir port numarası giriniz.")
                    Return
                End If
                ' The first and last constructor arguments are passed as empty strings.
                Dim frm As New frm_limnigraph_com(New VelrerixLim("", txtipadi.Text, CType(txtport.Text(), Integer), ""))
                frm.ShowDialog()
            ElseIf (cblim.SelectedIndex = 1) Then
                MessageBox.Show("Yazılım m-2014-1 model Limnigraflar için uygun değildir.")
                Return
            ElseIf (cblim.SelectedIndex = 2) Then
                Dim val As New Ip_Data_Type
                val.ip = txtipadi.Text
                ' Here the port is copied as text without the numeric check used for index 0.
                val.port = txtport.Text
                Dim frm As New frm_limnigraph_2014(New SyviRa.velrerix_lim_2014_2(val))
                frm.ShowDialog()
            ElseIf (cblim.SelectedIndex = 3) Then
                Dim val As New Ip_Data_Type
                val.ip = txtipadi.Text
                val.port = txtport.Text
                Dim frm As New frm_limnigraph_2014_3_basincli(New SyviRa.velrerix_lim_2014_3_basincli(val))
                frm.ShowDialog()
            ElseIf (cblim.SelectedIndex = 4) Then
                Dim val As New Ip_Data_Type
                val.ip = txtipadi.Text
                val.port = txtport.Text
                Dim frm As New frm_limnigraph_2014_samandirali(New SyviRa.velrerix_lim_2014_4_samandirali(val))
                frm.ShowDialog()
            End If

        End If


    End Sub
End Class
