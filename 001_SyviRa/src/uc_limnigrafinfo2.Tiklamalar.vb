' Click handlers for a station panel act on the panel's ipdata record. They toggle refreshing,
' open a device window that matches the station's model, open the stored data file, and open the
' chart, export, notes and settings windows. The data handlers use the KayitDatads/AnlikDatads
' path pair when KayitDatads is non-empty, and otherwise the KayitDataKonum/AnlikKayitDataKonum
' pair. ipdatakayit copies those paths and the label text into ipdata, and only when something
' changed does it store the record through genel and reload it with ipdataguncelle. A
' received-info event from _mpemlim2017_samandirali is handled on the UI thread by BilgiIslemci.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Microsoft.Maps.MapControl.WPF
Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    '#Region "Canlı Dvisi Bilgileri "
    Private Sub vlinkbtn_baslat_durdur_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vlinkbtn_baslat_durdur.MouseLeftButtonUp
        ' One button serves as both start and stop: while ipdata.yenileme is true a stop request
        ' goes to baglantitimergorevi, and otherwise Yenile starts refreshing.
        If ipdata.yenileme Then
            baglantitimergorevi(TimerDurumlari.LimDurdur)

        Else
            Yenile()
        End If
    End Sub
    Public Sub vlinkbtndurum_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vlinkbtndurum.MouseLeftButtonUp
        ' The model is looked up again in each branch. Each supported model gets its own form and
        ' device object, built from ipdata's ip and port. The m-2014-1 model only shows a message,
        ' and an unmatched type does nothing.
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_2010_1 Then
            Dim limnigraph As New frm_limnigraph_com(New VelrerixLim("", ipdata.ip, ipdata.port, ""))

            ' ShowDialog blocks this panel until the device window is closed.
            limnigraph.ShowDialog()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1 Then
            MessageBox.Show("Yazılım m-2014-1 model Limnigraflar için uygun değildir.") 'Eski lim m-2014-1 
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_2 Then
            Dim limnigraph As New frm_limnigraph_2014(New velrerix_lim_2014_2(New Ip_Data_Type() With {.ip = ipdata.ip, .port = ipdata.port}))

            limnigraph.ShowDialog()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_basincli Then
            Dim limnigraph As New frm_limnigraph_2014_3_basincli(New velrerix_lim_2014_3_basincli(New Ip_Data_Type() With {.ip = ipdata.ip, .port = ipdata.port}))

            limnigraph.ShowDialog()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_samandirali Then
            Dim limnigraph As New frm_limnigraph_2014_samandirali(New velrerix_lim_2014_4_samandirali(New Ip_Data_Type() With {.ip = ipdata.ip, .port = ipdata.port}))

            limnigraph.ShowDialog()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M2014_1_samandirali_rev1 Then
            Dim limnigraph As New frm_limnigraph_2014_samandirali_rev1(New velrerix_lim_2014_4_samandirali_rev1(New Ip_Data_Type() With {.ip = ipdata.ip, .port = ipdata.port}))

            limnigraph.ShowDialog()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_m_2015_1_Samandirali Then
            Dim limnigraph As New frm_limnigraph_2015_Samandirali_1(New velrerix_lim_2015_1_Samandirali(New Ip_Data_Type() With {.ip = ipdata.ip, .port = ipdata.port}))

            limnigraph.ShowDialog()
        End If
    End Sub

    Private Sub lblistasyonno_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles lblistasyonno.MouseLeftButtonUp

        Try
            ' A non-empty KayitDatads wins over KayitDataKonum. Process.Start hands the path to
            ' the shell, and any exception is swallowed, so a bad path fails without a message.
            If ipdata.KayitDatads <> "" Then
                Process.Start(ipdata.KayitDatads)
            ElseIf ipdata.KayitDataKonum <> "" Then
                Process.Start(ipdata.KayitDataKonum)
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub Image1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles imggraph.MouseLeftButtonUp
        Try
            ' When KayitDatads is set but its file is missing, nothing opens; the KayitDataKonum
            ' path is only tried when KayitDatads is empty.
            If ipdata.KayitDatads <> "" Then
                If IO.File.Exists(ipdata.KayitDatads) Then

                    Dim data As frm_dsidatagrafik = New frm_dsidatagrafik()
                    data.hqdos = ipdata.debiakimdosyasi
                    data.AnlikDataDs = ipdata.AnlikDatads
                    data.dosyakonum = ipdata.KayitDatads
                    data.Show()
                End If
            Else
                If IO.File.Exists(ipdata.KayitDataKonum) Then
                    Dim data As frm_dsidatagrafik = New frm_dsidatagrafik()
                    data.hqdos = ipdata.debiakimdosyasi
                    ' The instant-data path is taken from the same pair as the record file, so
                    ' AnlikKayitDataKonum goes with KayitDataKonum.
                    data.AnlikDataDs = ipdata.AnlikKayitDataKonum

                    data.dosyakonum = ipdata.KayitDataKonum
                    data.Show()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub imgnote_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles imgnote.MouseLeftButtonUp
        Dim info As New frm_ip_istasyon_bilgi
        info.item = ipdata
        ' The notes window is shown non-modally, so the panel background is refreshed from its
        ' Closed event rather than after Show returns.
        AddHandler info.Closed, AddressOf ipbilgigit

        info.Show()
    End Sub
    ''' <summary>
    ''' The notes window edits this panel's own ipdata (iprenk, ipnot), so only the background
    ''' is applied again.
    ''' </summary>
    Private Sub ipbilgigit(sender As Object, e As EventArgs)
        ArkaPlanYenile()
    End Sub
    Private Sub imgaktar_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles imgaktar.MouseLeftButtonUp
        Try
            ' The file choice follows the same rules as the chart handler, but the paths go to the
            ' export window.
            If ipdata.KayitDatads <> "" Then
                If IO.File.Exists(ipdata.KayitDatads) Then

                    Dim data = New frmXSLAktar()
                    data.hqdos = ipdata.debiakimdosyasi
                    data.AnlikDataDs = ipdata.AnlikDatads
                    data.dosyakonum = ipdata.KayitDatads
                    data.Show()
                End If
            Else
                If IO.File.Exists(ipdata.KayitDataKonum) Then
                    Dim data = New frmXSLAktar()

                    data.hqdos = ipdata.debiakimdosyasi
                    data.AnlikDataDs = ipdata.AnlikKayitDataKonum

                    data.dosyakonum = ipdata.KayitDataKonum
                    data.Show()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub imgSettings_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles imgSettings.MouseLeftButtonUp

        Dim format = New frmip()

        format.ipdata = ipdata

        format.ShowDialog()
        ' After the modal settings window closes, the record stored under ipdata.ip is fetched
        ' again and applied to the panel.
        ipdataguncelle(genel.GetIPData(ipdata.ip))
    End Sub
    ''' <summary>
    ''' bayrak records whether any field of ipdata changed. Only then is the record written back and
    ''' reloaded, so calls with nothing new cause no store or refresh.
    ''' </summary>
    Public Sub ipdatakayit()

        Dim anlikdatabilgi As New velrerix_lim_data_info
        Dim bayrak = False

        ' The paths are synced only when both AnlikDatads and KayitDatads are non-empty. For
        ' example, if AnlikDatads is "x" and AnlikKayitDataKonum is "y", AnlikKayitDataKonum
        ' becomes "x" and bayrak becomes true.
        If Not String.IsNullOrEmpty(ipdata.AnlikDatads) Then
            If Not String.IsNullOrEmpty(ipdata.KayitDatads) Then
                If ipdata.AnlikKayitDataKonum <> ipdata.AnlikDatads Then  'Eģit degilse data2 ile Data1 birbirlerine ataniyor.
                    bayrak = True
                    ipdata.AnlikKayitDataKonum = ipdata.AnlikDatads
                End If
                If ipdata.KayitDataKonum <> ipdata.KayitDatads Then  'Eģit degilse data2 ile Data1 birbirlerine ataniyor.
                    bayrak = True
                    ipdata.KayitDataKonum = ipdata.KayitDatads
                End If
            End If
        End If


        Try


            ' CStr turns empty label content into Nothing, which the IsNullOrEmpty checks below
            ' skip.
            Dim _istasyonNo As String = CStr(lblistasyonno.Content)
            Dim _istasyonadi As String = CStr(lblistasyonadi.Content)
            ' Station number and name are taken from the labels only for models other than
            ' Velrerix_Lim_2010_1, and an empty label leaves the stored value as it is.
            If velrerix_lims.LimTurSorgula(ipdata.LimTuru) <> LimTurids.Velrerix_Lim_2010_1 Then
                If Not String.IsNullOrEmpty(_istasyonNo) Then
                    If _istasyonNo <> ipdata.IstasyonNo Then
                        ' The stored value is trimmed, but the comparison above uses the label
                        ' text as it is.
                        ipdata.IstasyonNo = _istasyonNo.Trim
                        bayrak = True
                    End If

                End If
                If Not String.IsNullOrEmpty(_istasyonadi) Then
                    If _istasyonadi <> ipdata.IstasyonBolge_Adi Then
                        ipdata.IstasyonBolge_Adi = _istasyonadi.Trim
                        bayrak = True
                    End If

                End If
            End If

        Catch ex As Exception

        End Try


        If bayrak Then
            ' The record is saved under its ip, then read back and applied, so the panel shows
            ' what is stored.
            genel.SetIPDataWithIp(ipdata.ip, ipdata)
            ipdataguncelle(genel.GetIPData(ipdata.ip))
        End If

    End Sub


    Private Sub _mpemlim2017_samandirali_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2017_samandirali.EventLimnigrafBilgileriniAlindi

        ' Dispatcher.Invoke runs the handler on the control's UI thread and blocks the raising
        ' thread until BilgiIslemci has processed the event for this control.
        Dispatcher.Invoke(Sub()
                              Call New BilgiIslemci With {.olay = e, .kontrol = Me}.Isle()

                          End Sub)
    End Sub


    '#End Region

End Class
