Imports System.Globalization

''' <summary>
''' What the device windows frm_limnigraph_* do alike. The device events come on worker threads,
''' so the windows call these inside Dispatcher.Invoke.
''' </summary>
Public Module frm_limnigraph_ortak
    ''' <summary>
    ''' Record intervals in minutes that the 2014/2015 classes map to a request code.
    ''' </summary>
    Public ReadOnly Araliklar() As String = {"1", "5", "10", "15", "30", "60"}

    ''' <summary>
    ''' Shows a fresh reading: the window's fields are bound to info, which has no change
    ''' notification, so the DataContext is set again.
    ''' </summary>
    Public Sub BilgiGoster(ByVal w As Window, ByVal lbl As Label, ByVal e As EventTipi, ByVal info As Object)
        If e._Error Then
            lbl.Content = "Limnigraf bilgileri alınamadı. " & e._ErrorMessage
        Else
            w.DataContext = Nothing
            w.DataContext = info
            lbl.Content = "Limnigraf bilgileri alındı: " & Now.ToString
        End If
    End Sub

    Public Sub KurGoster(ByVal lbl As Label, ByVal e As EventTipi)
        If e._Error Then
            lbl.Content = "Limnigraf kurulamadı. " & e._ErrorMessage
        Else
            lbl.Content = "Limnigraf kuruldu: " & Now.ToString
        End If
    End Sub

    ''' <summary>
    ''' The FILES reply, one name a line; the line that repeats the command is left out. A failed
    ''' listing keeps the list shown before and says so.
    ''' </summary>
    Public Sub DosyaGoster(ByVal lst As ListBox, ByVal lbl As Label, ByVal e As EventTipi, ByVal files As String)
        If e._Error Then
            lbl.Content = "Dosyalar alınamadı. " & e._ErrorMessage
            Return
        End If
        Dim liste As New List(Of String)
        If files IsNot Nothing Then
            For Each s As String In files.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If s.Trim <> "" And Not s.StartsWith("FILES:") Then liste.Add(s.Trim)
            Next
        End If
        lst.ItemsSource = liste
        lbl.Content = "Dosyalar alındı: " & Now.ToString
    End Sub

    ''' <summary>
    ''' The day of a device file named yyMMdd…, as genel.GetTarih writes it; with no file, the
    ''' device's own day.
    ''' </summary>
    Public Function SagimTarihi(ByVal ds As String, ByVal limdate As Date) As String
        Try
            limdate = Date.ParseExact(IO.Path.GetFileName(ds).Substring(0, 6), "yyMMdd", CultureInfo.InvariantCulture)
        Catch ex As Exception
        End Try
        Return genel.GetTarih(limdate)
    End Function

    ''' <summary>
    ''' Splits a download of the 2014/2015 models into days. Each sample is two bytes, high then
    ''' low, in cm; the first is at e.tar e.bassat and the next ones e.dk minutes apart. When
    ''' kot is given it is added, as the panels do for a download with no file name (ds "").
    ''' </summary>
    Public Function SagimGunleri(ByVal e As SagimEventTipi, ByVal kot As Double) As List(Of SutanimClass)
        Dim gunler As New List(Of SutanimClass)
        Dim zaman As Date = Date.ParseExact(e.tar, "dd.MM.yyyy", CultureInfo.InvariantCulture).Add(TimeSpan.Parse(e.bassat))
        Dim gun As SutanimClass = Nothing
        For i As Integer = 0 To e.bytes.Length - 2 Step 2
            Dim sev As Double = CInt(e.bytes(i)) * 256 + e.bytes(i + 1) + kot
            If gun Is Nothing OrElse gun.Tarih <> zaman.Date Then
                gun = New SutanimClass(zaman.Date, sev, zaman, sev, zaman, sev, 0)
                gunler.Add(gun)
            End If
            Dim sv As SutanimClass.SaatlikVeriStructure
            sv.saat = (zaman - zaman.Date).TotalMinutes
            sv.sev = sev
            gun.SaatlikVeri.Add(sv)
            If sev > gun.MaksimumSev Then gun.MaksimumSev = sev : gun.MaksimumSaat = zaman
            If sev < gun.MinumumSev Then gun.MinumumSev = sev : gun.MinumumSaat = zaman
            gun.Seviye = gun.SaatlikVeri.Average(Function(s) s.sev)
            zaman = zaman.AddMinutes(CInt(e.dk))
        Next
        Return gunler
    End Function

    ''' <summary>
    ''' Hands a finished download of the 2014/2015 models to frmverikayit2014basincli. With frmroot
    ''' the records go into the folder that page shows, and the page is read again after the
    ''' record window closes.
    ''' </summary>
    Public Sub SagimKaydet(ByVal owner As Window, ByVal lbl As Label, ByVal info As velrerix_lim_data_info, ByVal e As SagimEventTipi, ByVal frmroot As page_station_root)
        If e._Error Or e.bytes Is Nothing Then
            lbl.Content = "Sağım yapılamadı. " & e._ErrorMessage
            Return
        End If
        If e.basbilgiler IsNot Nothing AndAlso e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
            lbl.Content = "Dosya limnigrafta bulunamadı: " & e.ds
            Return
        End If
        lbl.Content = "Sağım bitti: " & Now.ToString
        Dim frm As New frmverikayit2014basincli
        frm.Owner = owner
        frm.station = info
        frm.datalar = SagimGunleri(e, If(e.ds = "", info.Kot, 0))
        If frmroot IsNot Nothing Then frm.dskonum = frmroot.StationRootPath
        frm.ShowDialog()
        If frmroot IsNot Nothing Then frmroot.rootyenile(frmroot.StationRootPath)
    End Sub
End Module
