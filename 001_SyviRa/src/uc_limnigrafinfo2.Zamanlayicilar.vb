' Drives one station control's connection cycle through timer ticks. yenile starts a data fetch
' chosen by device type and then calls baglantitimergorevi, which switches the control into retry
' mode. baglantitimergorevi is the single place that starts and stops the retry, refresh and
' communication-alarm dispatcher timers, resets their counters and updates the start/stop button.
' The tick handlers count up, draw the progress bars and call yenile again when their period runs
' out. The data-received handlers pass each result to a processor object on the UI thread, and the
' sondatasor functions return a chosen line near the end of a text file.
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Collections.Generic
Imports System.IO
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    'timer için

    '***************************************************************
    ' Durum seçimi yapıldığında görev alarak, gerekli işlemleri yapar.
    Sub ArkaPlanYenile()

        ' Maps the colour code in ipdata.iprenk, "0" to "9", to a background tint with alpha 80;
        ' "0" clears the background. A null ipdata, an empty code or any other value leaves the
        ' current background unchanged.
        If Not ipdata Is Nothing Then
            If Not String.IsNullOrEmpty(ipdata.iprenk) Then
                If ipdata.iprenk = "0" Then
                    Me.Background = Nothing
                End If
                If ipdata.iprenk = "1" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 255, 255, 255))
                End If
                If ipdata.iprenk = "2" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 200, 200, 200))
                End If
                If ipdata.iprenk = "3" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 0, 50, 125))
                End If
                If ipdata.iprenk = "4" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 0, 100, 200))
                End If
                If ipdata.iprenk = "5" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 0, 125, 50))
                End If
                If ipdata.iprenk = "6" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 0, 200, 100))
                End If
                If ipdata.iprenk = "7" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 125, 25, 25))
                End If
                If ipdata.iprenk = "8" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 200, 70, 70))
                End If
                If ipdata.iprenk = "9" Then
                    Me.Background = New SolidColorBrush(Color.FromArgb(80, 0, 0, 0))
                End If
            End If
        End If

    End Sub

    Private Sub iletisimegecemedialarmtimer(sender As Object, e As EventArgs)
        ' Pulses the alpha of an orange background. The step flips to -1 once the value passes 200
        ' and to +1 once it drops below 1, so the alpha swings between 0 and 201; for example 200
        ' + 1 = 201 flips the step, and the next ticks give 200, 199 and so on.
        iletisimegecemedialrmred = iletisimegecemedialrmred + iletisimegecemedialarmi1
        If iletisimegecemedialrmred > 200 Then
            iletisimegecemedialarmi1 = -1
        ElseIf iletisimegecemedialrmred < 1 Then
            iletisimegecemedialarmi1 = 1
        End If
        Me.Background = New SolidColorBrush(Color.FromArgb(iletisimegecemedialrmred, 255, 118, 55))
    End Sub

    Private Sub alarmtimer(sender As Object, e As EventArgs)
        ' Same pulse in red, but the bound is 254, so the alpha peaks at exactly 255 (254 + 1),
        ' which is still a valid byte, before turning back down to 0.
        alrmred = alrmred + alarmi1
        If alrmred > 254 Then
            alarmi1 = -1
        ElseIf alrmred < 1 Then
            alarmi1 = 1
        End If
        Me.Background = New SolidColorBrush(Color.FromArgb(alrmred, 255, 55, 55))
    End Sub

    'Yeniden bağlanma deneme için
    Private Sub yenidendenemetimertick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' timeritime counts ticks toward the retry period, and timeriplus cycles 0, 1, 2, 0 to
            ' animate one to three dots in the status text.
            yenidendeneme_timeritime = yenidendeneme_timeritime + 1
            yenidendeneme_timeriplus = yenidendeneme_timeriplus + 1
            If yenidendeneme_timeriplus > 2 Then
                yenidendeneme_timeriplus = 0
            End If

            If yenidendeneme_timeriplus = 0 Then
                lblislembilgi.Content = ipdata.ip & " Bağlanılıyor."
            ElseIf yenidendeneme_timeriplus = 1 Then
                lblislembilgi.Content = ipdata.ip & " Bağlanılıyor.."
            ElseIf yenidendeneme_timeriplus = 2 Then
                lblislembilgi.Content = ipdata.ip & " Bağlanılıyor..."
            End If

            pbislem.MaxValue = My.Settings.clientyenidendenemetime
            pbislem.ProgressValue = yenidendeneme_timeritime

            ' Fires when the counter reaches the setting. With clientyenidendenemetime = 30, ticks
            ' 1 to 29 only move the bar, and tick 30 resets both counters and retries. Any
            ' exception is swallowed, so the timer simply ticks again.
            If yenidendeneme_timeritime > My.Settings.clientyenidendenemetime - 1 Then
                yenidendeneme_timeritime = 0
                yenidendeneme_timeriplus = 0
                yenile()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub limyenilemetimertick(ByVal sender As Object, ByVal e As System.EventArgs)
        limyenilemetime = limyenilemetime + 1

        ' The refresh period is in ticks: yenilemesiklik is taken as minutes times 60, for example
        ' "1.5" gives 90. An empty or zero value falls back to serveryenileme * 60. If the
        ' conversion throws, yenilemeli stays 0, so the check below is true on every tick.
        Dim yenilemeli As Integer = 0
        Try
            If ipdata.yenilemesiklik.Trim = "" Then
                yenilemeli = My.Settings.serveryenileme * 60
            Else
                If CDbl(ipdata.yenilemesiklik) = 0 Then
                    yenilemeli = My.Settings.serveryenileme * 60
                Else
                    yenilemeli = CInt(CDbl(ipdata.yenilemesiklik) * 60)
                End If
            End If

        Catch ex As Exception

        End Try


        Uc_ProgressBar1.MaxValue = yenilemeli
        Uc_ProgressBar1.ProgressValue = limyenilemetime

        ' The counter is not reset here. yenile ends in baglantitimergorevi(YenidenDenemeBaslat),
        ' which stops this timer and sets limyenilemetime back to 0.
        If limyenilemetime > yenilemeli - 1 Then
            yenile()
        End If

    End Sub


    ''' <summary>
    ''' LimTurSorgula is evaluated again for each branch until one matches; the last type is matched
    ''' by the literal 10. An unmatched type starts no fetch but still enters retry mode. The retry
    ''' timer then runs until baglantitimergorevi is called with another state.
    ''' </summary>
    Public Sub yenile()
        Try
            lblislembilgi.Content = ipdata.ip & " bağlanılmaya çalışılıyor..."
            'limnigraf bilgiler alınıyor.
            If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_2010_1 Then


                _mpemlim08.GetDatafromip()

            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1 Then

                _mpemlim14.Lim_Bilgileri_Al()

            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_2 Then

                _mpemlim2014_2.Lim_Bilgileri_Al()

            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_basincli Then

                _mpemlim2014_3_basincli.Lim_Bilgileri_Al()

            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M_2014_1_samandirali Then


                _mpemlim2014_4_samandirali.Lim_Bilgileri_Al()

            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_M2014_1_samandirali_rev1 Then


                _mpemlim2014_4_rev1_samandirali.Lim_Bilgileri_Al()


            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = LimTurids.Velrerix_Lim_m_2015_1_Samandirali Then


                _mpemlim2015_1_samandirali.Lim_Bilgileri_Al()


            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 10 Then


                _mpemlim2017_samandirali.Lim_Bilgileri_Al()

            End If


            baglantitimergorevi(TimerDurumlari.YenidenDenemeBaslat)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the last oSize lines in a queue while reading the whole file, then returns the
    ''' final line. An empty file gives index -1, and the exception path returns "".
    ''' </summary>
    Public Function sondatasor(file As String) As String
        Try


            Dim oSize As Integer = 2
            Dim oLines As New Queue(Of String)(oSize)
            Dim osr As New StreamReader(file)
            Do While Not osr.EndOfStream
                Dim oLine As String = osr.ReadLine()
                If oLines.Count >= oSize Then
                    oLines.Dequeue()
                End If
                oLines.Enqueue(oLine)
            Loop
            osr.Close()
            Dim oArray As String() = oLines.ToArray()
            Dim oIndex As Integer = oArray.Count - 1
            Return oArray(oIndex)

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function sondatasor2(file As String) As String
        Try


            Dim oSize As Integer = 7
            Dim oLines As New Queue(Of String)(oSize)
            Dim osr As New StreamReader(file)
            Do While Not osr.EndOfStream
                Dim oLine As String = osr.ReadLine()
                If oLines.Count >= oSize Then
                    oLines.Dequeue()
                End If
                oLines.Enqueue(oLine)
            Loop
            osr.Close()
            Dim oArray As String() = oLines.ToArray()
            Dim oIndex As Integer = oArray.Count - 6
            Return oArray(oIndex)

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps four lines and returns the second-to-last one. A one-line file gives index -1, so the
    ''' result is "".
    ''' </summary>
    Public Function sondatasor3(file As String) As String
        Try


            Dim oSize As Integer = 4
            Dim oLines As New Queue(Of String)(oSize)
            Dim osr As New StreamReader(file)
            Do While Not osr.EndOfStream
                Dim oLine As String = osr.ReadLine()
                If oLines.Count >= oSize Then
                    oLines.Dequeue()
                End If
                oLines.Enqueue(oLine)
            Loop
            osr.Close()
            Dim oArray As String() = oLines.ToArray()
            Dim oIndex As Integer = oArray.Count - 2
            Return oArray(oIndex)

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same window and result as sondatasor: the last line of the file, or "" when the file is
    ''' empty or cannot be read.
    ''' </summary>
    Public Function sondatasor4(file As String) As String
        Try


            Dim oSize As Integer = 2
            Dim oLines As New Queue(Of String)(oSize)
            Dim osr As New StreamReader(file)
            Do While Not osr.EndOfStream
                Dim oLine As String = osr.ReadLine()
                If oLines.Count >= oSize Then
                    oLines.Dequeue()
                End If
                oLines.Enqueue(oLine)
            Loop
            osr.Close()
            Dim oArray As String() = oLines.ToArray()
            Dim oIndex As Integer = oArray.Count - 1
            Return oArray(oIndex)


        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Sub baglantitimergorevi(ByVal gorev As TimerDurumlari)

        ' Records the requested state before acting on it. The extra-info label shows ipdata.bilgi
        ' only while the station number label is empty.
        TimerDurumu = gorev
        If lblistasyonno.Content = "" Then
            lblekbilgi.Content = ipdata.bilgi
        Else
            lblekbilgi.Content = ""
        End If

        If gorev = TimerDurumlari.YenidenDenemeBaslat Then

            yenidendeneme_timeritime = 0
            yenidendeneme_timeriplus = 0
            dispatcherYenidenBaglantiDenemeTimer.Start()

            ' Starts the communication alarm pulse when the last shown timestamp is more than two
            ' hours old. For example, a label of 10:00 checked at 12:30 gives 12:00, which is
            ' earlier than now, so the alarm starts. A fresher time clears the tint and stops the
            ' alarm. An unparsable label is ignored and leaves the alarm as it was.
            If lbltarihsaat.Content <> Nothing Then
                If lbltarihsaat.Content <> "" Then
                    Try
                        Dim mydt1 As DateTime = CDate(lbltarihsaat.Content)
                        Dim yenieskitar As Date = mydt1.AddHours(2)

                        If yenieskitar.Ticks < Now.Ticks Then
                            dispatcheriletisimegecemedialarmTimer.Start()
                        Else
                            Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                            dispatcheriletisimegecemedialarmTimer.Stop()
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' Stops the periodic refresh so that only the retry counter drives the next call to
            ' yenile.
            dispatcherLimYenilemeTimer.Stop()
            limyenilemetime = 0

        ElseIf gorev = TimerDurumlari.YenidenDenemeDurdur Then

            ' Clears the retry counters, the alarm tint and the retry bar but leaves the refresh
            ' timer untouched.
            yenidendeneme_timeritime = 0
            yenidendeneme_timeriplus = 0
            Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
            dispatcheriletisimegecemedialarmTimer.Stop()
            dispatcherYenidenBaglantiDenemeTimer.Stop()
            pbislem.ProgressValue = 0

        ElseIf gorev = TimerDurumlari.LimYenilemeBaslat Then
            'Bağlantı başarılı olduğu için tüm bekleme olayları sıfırlanır.

            yenidendeneme_timeritime = 0
            yenidendeneme_timeriplus = 0
            Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
            dispatcheriletisimegecemedialarmTimer.Stop()
            dispatcherYenidenBaglantiDenemeTimer.Stop()
            ' After a successful connection the refresh count restarts from zero. A record is
            ' saved only when onkayitsistemi is enabled.
            limyenilemetime = 0
            dispatcherLimYenilemeTimer.Start()
            pbislem.ProgressValue = 0
            lblislembilgi.Content = ipdata.ip & " bağlanıldı."
            If My.Settings.onkayitsistemi = True Then
                ipdatakayit()
            End If

        ElseIf gorev = TimerDurumlari.LimYenilemeDurdur Then
            ' Stops only the refresh timer and its bar; retry and alarm keep their current state.
            limyenilemetime = 0
            dispatcherLimYenilemeTimer.Stop()
            Uc_ProgressBar1.ProgressValue = 0
        ElseIf gorev = TimerDurumlari.LimDurdur Then
            'İşlemleri Tamamı Durdurmak için kullanılır.
            yenidendeneme_timeritime = 0
            yenidendeneme_timeriplus = 0
            Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
            dispatcheriletisimegecemedialarmTimer.Stop()
            dispatcherYenidenBaglantiDenemeTimer.Stop()
            limyenilemetime = 0
            Uc_ProgressBar1.ProgressValue = 0
            pbislem.ProgressValue = 0
            dispatcherLimYenilemeTimer.Stop()
            lblislembilgi.Content = "iletişim Durduruldu."
            vlinkbtn_baslat_durdur.Content = "Başlat"
            ipdata.yenileme = False
            RaiseEvent TimerDurumlariDegisti(Nothing, Nothing)

            ' Leaving early skips the lines below, so after a full stop the button reads "Başlat"
            ' and ipdata.yenileme stays False.
            Exit Sub
        End If
        ' Every other state value, including LimYenilemeDurdur and any value not handled above,
        ' marks the station as running and raises TimerDurumlariDegisti.
        vlinkbtn_baslat_durdur.Content = "Durdur"
        ipdata.yenileme = True
        RaiseEvent TimerDurumlariDegisti(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Dispatcher.Invoke runs the body on the UI thread and blocks the raising thread until it
    ''' finishes. BilgiIslemci08 does the work.
    ''' </summary>
    Private Sub _mpemlim08_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim08.EventLimnigrafBilgileriniAlindi
        'connectoda tamamlandı sinyalini aldık
        Me.Dispatcher.Invoke(Sub()
            Call New BilgiIslemci08 With {.olay = e, .kontrol = Me}.Isle()
        End Sub)

    End Sub

    'Sağım durumunu güncelliyor.
    Private Sub _mpemlim08_EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi) Handles _mpemlim08.EventLimnigrafıSagimBitti
        ' Runs SagimIslemci08 synchronously on the UI thread, so the raising thread waits until
        ' the control has been updated.
        Me.Dispatcher.Invoke(Sub()
            Call New SagimIslemci08 With {.olay = e, .kontrol = Me}.Isle()
        End Sub)
    End Sub

    Private Sub _mpemlim14_EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi) Handles _mpemlim14.EventLimnigrafBilgileriniAlindi

        'connectoda tamamlandı sinyalini aldık
        Me.Dispatcher.Invoke(Sub()
            ' Same pattern as the 2010 handler, using the 2014 processor and blocking until it
            ' finishes.
            Call New BilgiIslemci14 With {.olay = e, .kontrol = Me}.Isle()
        End Sub)


    End Sub

    ''' <summary>
    ''' BilgiIslemci2014_2 does the work. It queues at Normal priority and waits for completion.
    ''' </summary>
    Private Sub _mpemlim14_2_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2014_2.EventLimnigrafBilgileriniAlindi

        'connectoda tamamlandı sinyalini aldık
        Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Sub()
            Call New BilgiIslemci2014_2 With {.olay = e, .kontrol = Me}.Isle()
        End Sub))


    End Sub

    Private Sub _mpemlim2014_3_basincli_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2014_3_basincli.EventLimnigrafBilgileriniAlindi
        ' Forwards sender and e unchanged without Dispatcher.Invoke, so guncelle_tick runs on
        ' whichever thread raised the event.
        guncelle_tick(sender, e)


    End Sub

End Class
