' Lets the user choose a serial port and baud rate, kept in application settings. Loading fills
' both lists and restores the saved choice; the save button writes the selection back and closes
' the window.
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Input

Public Class frm_SeriPortSet
    Private Sub frm_SeriPortSet_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        cbport.Items.Clear()
        cbportbaud.Items.Clear()

        ' Baud rates are strings, so a saved baud is reselected only if it matches one of these
        ' texts exactly; index 1 is "9600".
        cbportbaud.Items.Add("4800")
        cbportbaud.Items.Add("9600")
        cbportbaud.Items.Add("19200")
        cbportbaud.Items.Add("38400")
        cbportbaud.Items.Add("57600")
        cbportbaud.Items.Add("115200")
        cbportbaud.Items.Add("230400")
        If SerialPort.GetPortNames.Length > 0 Then
            For Each _portname As String In SerialPort.GetPortNames
                cbport.Items.Add(_portname)
            Next
            ' Assigning a value that is not in the list leaves SelectedIndex at -1, which the
            ' check below catches for the port.
            cbport.SelectedItem = My.Settings.selectedserialname
            cbportbaud.SelectedItem = My.Settings.selectedserialbaud
            If cbport.SelectedIndex = -1 Then
                cbport.SelectedIndex = 0
                ' If the port is found but the baud is not, the baud stays empty here, and saving
                ' then falls back to 9600.
                cbportbaud.SelectedIndex = 1
            End If
        Else

            MessageBox.Show("En az bir tane rs232 çıkışına ihtiyacınız var.")
        End If


    End Sub

    Private Sub vbtnkaydet_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vbtnkaydet.MouseLeftButtonUp
        If cbport.SelectedIndex <> -1 Then
            My.Settings.selectedserialname = cbport.Text
            If cbportbaud.SelectedIndex = -1 Then
                cbportbaud.SelectedIndex = 1
            End If
            My.Settings.selectedserialbaud = cbportbaud.Text
            My.Settings.Save()
        Else
            MessageBox.Show("Lütfen Serial Port Seçiniz.")
        End If
        ' Runs in both branches, so the caller gets True even when nothing was saved.
        Me.DialogResult = True
        Me.Close()
    End Sub
End Class
