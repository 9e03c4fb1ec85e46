' Handles each reading event by showing the station, level, time, temperatures and Aku percentage
' on the control's labels, colouring the progress bar and starting or stopping the alarm timer
' against the min/max limits. When otokayit is on, it either passes the reading to operations
' (KayitSistemi "1") or appends a line to a per-station AnlikData text file. Both recording paths
' work out which earlier period is missing and ask _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni to
' fetch it. All of the work runs inside one dispatcher call, so it shares the labels and the
' ipdata and pemliminfo objects with the control's other dispatcher work. Failures are logged
' through genel.errlogadd and shown through HataYenile.
Imports System.Windows.Threading
Imports System.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Partial Public Class uc_limnigrafinfo2
    Inherits UserControl

    ''' <summary>
    ''' Both flags are checked at the start of guncelle_tick, and nothing in this handler sets them,
    ''' so other code decides when readings are ignored.
    ''' </summary>
    Dim sysdurdu As Boolean = False
    Dim IsMeasuring As Boolean = False

    ''' <summary>
    ''' Each reading returns at once while sysdurdu or IsMeasuring is True; otherwise all work runs
    ''' on the dispatcher from a new thread, and the handler does not wait for it.
    ''' </summary>
    Private Sub guncelle_tick(sender As Object, e As EventTipi)
        If sysdurdu = True Then
            Exit Sub
        End If

        If IsMeasuring = True Then
            Exit Sub
        End If

        ' A fresh thread is created on every reading that passes the checks above; it hands the
        ' work to the dispatcher, which runs one reading's work after another.
        Dim _thread As New System.Threading.Thread(Sub() Dispatcher.Invoke(Sub()
            Try

                ' When the event reports an error, the whole block is skipped: no labels change
                ' and no Durum event is raised.
                If e._Error = False Then

                    ' Set on every good reading, not only the first.
                    isFirstConnected = True

                    ' Seviye is shown as read. The alarm limits and format "0" lines use Seviye *
                    ' 100, so a Seviye of 1.25 is compared and written as 125.
                    Dim Seviye As Single = _mpemlim2014_3_basincli.pemliminfo.Level
                    lblistasyonno.Content = _mpemlim2014_3_basincli.pemliminfo.StationNo & " - " & _mpemlim2014_3_basincli.ipdata.ip
                    lblistasyonadi.Content = _mpemlim2014_3_basincli.pemliminfo.StationName & " - " & _mpemlim2014_3_basincli.pemliminfo.WaterName
                    lblseviye.Content = Seviye
                    lbltarihsaat.Content = _mpemlim2014_3_basincli.pemliminfo.LimDate.ToString
                    lblseviye.Content = Seviye
                    lblsicakliklar.Content = "Hava : " & _mpemlim2014_3_basincli.pemliminfo.HavaSicakligi.Trim & " derece." & vbCrLf & "Su : " & _mpemlim2014_3_basincli.pemliminfo.SuSicakligi.Trim & " derece."

                    Dim Aku As Double = 0
                    Try
                        ' Worked example: an Aku of 142 gives (142-100)/42 = 1.0, so 100 is shown
                        ' as "%100". An Aku of 121 gives 0.5, shown as "%50". If the conversion
                        ' throws, Aku stays 0, giving "%0" and a red bar. Values below 100 give
                        ' negative percentages, which fall into the red band.
                        Aku = (CInt(_mpemlim2014_3_basincli.pemliminfo.Aku) - 100) / 42.0
                    Catch ex As Exception
                    End Try
                    Aku = Aku * 100
                    ' CInt rounds to a whole number, so an Aku of 130 gives 30/42*100 = 71.43,
                    ' which shows as "%71".
                    Aku = CInt(Aku)
                    lblakuyuzde.Content = "%" & Aku
                    ' The bands are: below 25 red, 25 to 49 orange-red, 50 to 74 lime, 75 and
                    ' above cyan. Aku is whole by now, so no value falls between two bands.
                    If (Aku < 25) Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Red)
                    ElseIf (Aku >= 25 And Aku < 50) Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.OrangeRed)
                    ElseIf (Aku >= 50 And Aku < 75) Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Lime)
                    ElseIf (Aku >= 75) Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Cyan)
                    End If
                    ' The status grid is made visible only after a good reading has filled the
                    ' labels.
                    griddurum.Visibility = Windows.Visibility.Visible
                    prgbaraku.ProgressValue = Aku

                    ' The limits are checked only when clientmaksalarm is set. Otherwise the alarm
                    ' timer and Background are left as they were.
                    If ipdata.clientmaksalarm = True Then

                        Dim isalarm As Boolean = False
                        ' The limits are compared with Seviye * 100. With min 100 and max 200, a
                        ' Seviye of 1.5 (150) gives no alarm, while 2.1 (210) raises one. A value
                        ' equal to a limit is not an alarm.
                        If _mpemlim2014_3_basincli.pemliminfo.AlarmLevelMin > (Seviye * 100) Then
                            isalarm = True
                        End If

                        If _mpemlim2014_3_basincli.pemliminfo.AlarmLevelMax < (Seviye * 100) Then
                            isalarm = True
                        End If

                        If isalarm Then
                            dispatcheralarmTimer.Start()
                        Else
                            ' Without an alarm, the background is reset to fully transparent and
                            ' the alarm timer is stopped.
                            Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                            dispatcheralarmTimer.Stop()
                        End If
                    End If

                    lblmin.Content = "m.   min,maks:  (" & _mpemlim2014_3_basincli.pemliminfo.AlarmLevelMin & "~" & _mpemlim2014_3_basincli.pemliminfo.AlarmLevelMax & ") "

                    ' Runs on every good reading, so the connection timer state follows yenileme
                    ' each time.
                    If ipdata.yenileme = True Then
                        Me.baglantitimergorevi(uc_limnigrafinfo2.TimerDurumlari.LimYenilemeBaslat)
                    Else
                        Me.baglantitimergorevi(uc_limnigrafinfo2.TimerDurumlari.LimDurdur)
                    End If

                    If ipdata.otokayit = True Then

                        If ipdata.KayitSistemi = "1" Then

                            ' In this system every reading goes to operations.AddAnlikData first,
                            ' whatever the time window below says.
                            operations.AddAnlikData(ipdata, _mpemlim2014_3_basincli.pemliminfo)

                            ' Minutes-of-day window: only readings strictly after 00:15 (15) and
                            ' before 23:45 (1425) lead to a download request. A reading at exactly
                            ' 00:15 or 23:45 does not.
                            If _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_3_basincli.pemliminfo.LimDate.Minute < 23 * 60 + 45 And _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_3_basincli.pemliminfo.LimDate.Minute > 0 * 60 + 15 Then
                                Dim otodataguncellemesure = _mpemlim2014_3_basincli.ipdata.otokayitsiklik

                                Dim resultdatacihaz As operations.OlcumSqlData = Nothing
                                resultdatacihaz = operations.GetLastData(ipdata, _mpemlim2014_3_basincli.pemliminfo)
                                ' With no stored measurement, everything from 00:00 up to one
                                ' minute before LimDate is requested, so a LimDate of 14:30 asks
                                ' for 00:00 to 14:29.
                                If resultdatacihaz Is Nothing Then

                                    _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni("", "00:00", (_mpemlim2014_3_basincli.pemliminfo.LimDate.AddMinutes(-1)).ToShortTimeString, otodataguncellemesure, genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate))

                                Else
                                    ' elimde onceki veri var.
                                    If resultdatacihaz.ZAMAN.AddMinutes(otodataguncellemesure * 2).Ticks < _mpemlim2014_3_basincli.pemliminfo.LimDate.Ticks Then
                                        '1 ölçümden ait veri çoktan geçmiş (normalde gelemesi gereken).
                                        If resultdatacihaz.ZAMAN.AddMinutes(otodataguncellemesure * 1).ToShortDateString <> resultdatacihaz.ZAMAN.ToShortDateString Then
                                            ' Reached only when the last stored ZAMAN is more than
                                            ' two steps behind LimDate. With step 10, ZAMAN 12:00
                                            ' and LimDate 12:25 qualify, because 12:20 < 12:25. If
                                            ' one step after ZAMAN falls on the next day (23:55
                                            ' plus 10 gives 00:05), the start moves to that time,
                                            ' so the request begins on the new day.
                                            resultdatacihaz.ZAMAN = resultdatacihaz.ZAMAN.AddMinutes(otodataguncellemesure * 1)
                                            ' 1 olçüm sonraki geliş zamanı zaten bir sonraki gün olmuş.
                                        End If

                                        ' When the start day differs from LimDate's day, only the
                                        ' rest of that earlier day, up to 23:59:00, is requested.
                                        ' The file name is the day as yyMMdd followed by "ER.VELRERIX".
                                        If resultdatacihaz.ZAMAN.ToShortDateString <> _mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString Then

                                            Dim aradosya = resultdatacihaz.ZAMAN.ToString("yyMMdd")
                                            aradosya &= "ER.VELRERIX"
                                            _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni(aradosya, resultdatacihaz.ZAMAN.ToShortTimeString, "23:59:00", otodataguncellemesure, genel.GetTarih(resultdatacihaz.ZAMAN))
                                        Else
                                            ' Same day: the request runs from ZAMAN to LimDate's
                                            ' time, for example 12:00 to 12:25.
                                            _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni("", resultdatacihaz.ZAMAN.ToShortTimeString, _mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortTimeString, otodataguncellemesure, genel.GetTarih(resultdatacihaz.ZAMAN))
                                        End If

                                    End If

                                End If
                            End If

                        ElseIf ipdata.KayitSistemi = "2" Then

                        Else

                            ' Any KayitSistemi other than "1" or "2", including an empty one, uses
                            ' this file-based path. "2" does nothing at all.
                            Dim aradosya As String = ""
                            Dim aradosya2 As String = ""

                            Try
                                ' The folders are created before any append, because
                                ' File.AppendAllText does not create missing directories and would
                                ' throw.
                                If System.IO.Directory.Exists(My.Settings.appklasoru) = False Then
                                    System.IO.Directory.CreateDirectory(My.Settings.appklasoru)
                                End If
                                If System.IO.Directory.Exists(My.Settings.appklasoru & "\AnlikData\") = False Then
                                    System.IO.Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                                End If

                                ' aradosya is the same AnlikData file in every format; only
                                ' aradosya2 changes. An empty format counts as "0"; any other
                                ' unknown format leaves both paths empty.
                                If (ipdata.limnigrafdatakayitformat = "") Then
                                    ipdata.limnigrafdatakayitformat = "0"
                                End If
                                If ipdata.limnigrafdatakayitformat = "0" Then
                                    aradosya = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_3_basincli.pemliminfo.StationNo & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & ".txt"
                                    aradosya2 = My.Settings.appklasoru & _mpemlim2014_3_basincli.pemliminfo.StationNo & ".txt"

                                ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                                    aradosya = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_3_basincli.pemliminfo.StationNo & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & ".txt"
                                    aradosya2 = My.Settings.appklasoru & _mpemlim2014_3_basincli.pemliminfo.StationNo & ".txt"
                                ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                                    aradosya = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_3_basincli.pemliminfo.StationNo & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & ".txt"
                                    ' Only format "2" puts aradosya2 in a per-Bolge subfolder and
                                    ' creates that folder here, before the sondatasor calls below
                                    ' read from it.
                                    aradosya2 = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "\" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & "_KOT" & ".dat"
                                    If System.IO.Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "\") = False Then
                                        System.IO.Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "\")
                                    End If
                                ElseIf ipdata.limnigrafdatakayitformat = "3" Then
                                    aradosya = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_3_basincli.pemliminfo.StationNo & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & ".txt"
                                    ' Format "3" puts its _KOT.dat file directly under appklasoru.
                                    aradosya2 = My.Settings.appklasoru & "\" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & "_KOT" & ".dat"
                                End If
                                ' AnlikDatads gets the cleaned AnlikData path even if a later step
                                ' throws, whereas KayitDatads is only updated at the very end of
                                ' this Try.
                                aradosya = genel.Invalidpathtemizle(aradosya)
                                ipdata.AnlikDatads = aradosya
                                aradosya2 = genel.Invalidpathtemizle(aradosya2)


                                ' The header is written only when the file is new, so each
                                ' AnlikData file gets it once and later readings just append
                                ' lines. The column header names cm for format "0" and m for every
                                ' other format.
                                If System.IO.File.Exists(aradosya) = False Then
                                    Dim fstext As String = ""
                                    fstext &= "Dosya: " & aradosya & vbCrLf
                                    fstext &= "Tarih: " & Now.ToString & vbCrLf
                                    fstext &= "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString() & vbCrLf
                                    fstext &= "İstasyon No: " & _mpemlim2014_3_basincli.pemliminfo.StationNo & vbCrLf
                                    fstext &= "İstasyon Adı: " & _mpemlim2014_3_basincli.pemliminfo.StationName & vbCrLf
                                    fstext &= "Suyun Adı: " & _mpemlim2014_3_basincli.pemliminfo.WaterName & vbCrLf
                                    fstext &= "Lim Kayit Aralik: " & VelrerixLim.getdk(_mpemlim2014_3_basincli.pemliminfo.RecordInterval).ToString & vbCrLf

                                    If ipdata.limnigrafdatakayitformat = "0" Then
                                        fstext &= vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                                    ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                                        fstext &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                    ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                                        fstext &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                    Else
                                        fstext &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                    End If
                                    System.IO.File.AppendAllText(aradosya, fstext)
                                End If

                                Dim start As String = "00:00"
                                ' [end] is one minute before LimDate, so a LimDate of 14:30 gives
                                ' "14:29". step1 carries otokayitsiklik as text into
                                ' Lim_Sagim_Yap_Yeni.
                                Dim [end] As String = (_mpemlim2014_3_basincli.pemliminfo.LimDate.AddMinutes(-1)).ToShortTimeString()
                                Dim step1 As String = _mpemlim2014_3_basincli.ipdata.otokayitsiklik

                                ' Same window as the KayitSistemi "1" path, but with a 00:10 lower
                                ' bound: only readings after 00:10 and before 23:45 count.
                                If _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_3_basincli.pemliminfo.LimDate.Minute < 23 * 60 + 45 And _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_3_basincli.pemliminfo.LimDate.Minute > 0 * 60 + 10 Then

                                    ' With no aradosya2 yet, the whole day up to [end] is
                                    ' requested. Otherwise buguntarihi, the start of the next
                                    ' request, is worked out from the last entry that sondatasor3
                                    ' or sondatasor4 returns.
                                    If System.IO.File.Exists(aradosya2) = False Then
                                        _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni("", "00:00", [end], step1, genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate))
                                    Else
                                        Dim sondata As String = sondatasor3(aradosya2)
                                        Dim buguntarihi As Date
                                        ' An empty sondatasor3 result falls back to sondatasor4.
                                        ' If that is empty too, or its first ten characters do not
                                        ' parse as a date, the start is midnight of LimDate's day.
                                        If sondata = "" Then

                                            sondata = sondatasor4(aradosya2)

                                            If sondata = "" Then
                                                'Artık baştan başlatılacak.
                                                buguntarihi = (_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString & " 00:00:00")

                                            Else
                                                Try
                                                    buguntarihi = CDate(sondata.Substring(0, 10) & " 00:00:00")
                                                Catch ex As Exception

                                                    buguntarihi = (_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString & " 00:00:00")

                                                End Try

                                            End If
                                        Else

                                            ' For a last entry containing "Min", the date is read
                                            ' from characters 5 to 14 and the start moves to the
                                            ' following midnight, so that day counts as finished.
                                            If (sondata.IndexOf("Min")) <> -1 Then

                                                buguntarihi = CDate(sondata.Substring(5, 10) & " 00:00:00").AddDays(1)

                                            Else

                                                ' Only format "2" looks at a second file in the
                                                ' Bolge folder, with the same name minus "_KOT".
                                                ' Every other format starts at midnight of the date
                                                ' in sondata's first ten characters.
                                                If ipdata.limnigrafdatakayitformat = "2" Then

                                                    Try

                                                        Dim sonaddatapath As String = ""
                                                        sonaddatapath = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "\" & _mpemlim2014_3_basincli.pemliminfo.Bolge & "-" & _mpemlim2014_3_basincli.pemliminfo.StationName & ".dat"
                                                        Dim sonaddata As String = sondatasor4(sonaddatapath)

                                                        ' Subtracting one minute from sondata's midnight
                                                        ' lets an equal day pass, so the test holds when the
                                                        ' second file's date is the same day as sondata's or
                                                        ' later.
                                                        If CDate(sonaddata.Substring(5, 10) & " 00:00:00") > CDate(sondata.Substring(0, 10) & " 00:00:00").AddMinutes(-1) Then 'ADD DOSYASINDAKİ OLCUM TARIHI HIDROSERVER DOSYASINDAKİ OLCUM TARIHINDEN BÜYÜKSE

                                                            Dim sondateandtime As Date = CDate(sondata.Substring(0, 10) & sondata.Substring(11, 11))
                                                            Dim sonbastarih As Date = CDate(sondata.Substring(0, 10) & " 00:00:00")
                                                            Dim artikdate As Date = sonbastarih.AddDays(1)

                                                            ' Worked example with step 10: artikdate is the next
                                                            ' midnight and the threshold is 21 minutes earlier,
                                                            ' at 23:39. A last entry at 23:50 starts the request
                                                            ' on the next day, while one at 23:30 restarts the
                                                            ' same day from midnight.
                                                            If (artikdate.AddMinutes(-2 * _mpemlim2014_3_basincli.ipdata.otokayitsiklik - 1)) < sondateandtime Then
                                                                buguntarihi = (CDate(sondata.Substring(0, 10) & " 00:00:00")).AddDays(1)
                                                            Else
                                                                buguntarihi = (CDate(sondata.Substring(0, 10) & " 00:00:00"))
                                                            End If

                                                        Else

                                                            buguntarihi = (CDate(sondata.Substring(0, 10) & " 00:00:00"))
                                                        End If

                                                    Catch ex As Exception
                                                        ' Any failure while reading the second file, such as
                                                        ' a short string or an unparseable date, falls back
                                                        ' to midnight of sondata's own date.
                                                        buguntarihi = (CDate(sondata.Substring(0, 10) & " 00:00:00"))
                                                    End Try
                                                Else
                                                    buguntarihi = (CDate(sondata.Substring(0, 10) & " 00:00:00"))
                                                End If
                                            End If
                                        End If

                                        ' A request goes out only when buguntarihi plus half a
                                        ' step is still before LimDate. With step 10, a start of
                                        ' 00:00 and a LimDate of 00:04 fetch nothing. A start at
                                        ' the next midnight never qualifies.
                                        If buguntarihi.AddMinutes(_mpemlim2014_3_basincli.ipdata.otokayitsiklik * 0.5).Ticks < _mpemlim2014_3_basincli.pemliminfo.LimDate.Ticks Then

                                            ' For an earlier day, the rest of that day up to
                                            ' 23:59:00 is requested. The file name is built as
                                            ' yyMMdd, then StationNo's first two characters, a
                                            ' dot, and its characters at positions 3 to 5; month 3
                                            ' and day 7 are padded to "03" and "07". A StationNo
                                            ' shorter than six characters makes Substring throw,
                                            ' which this Try logs.
                                            If buguntarihi.ToShortDateString <> _mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString Then
                                                Dim aradosya_ = ""
                                                aradosya_ = "" + buguntarihi.Year.ToString.Substring(2)

                                                If buguntarihi.Month < 10 Then
                                                    aradosya_ = aradosya_ & "0" & buguntarihi.Month.ToString
                                                Else
                                                    aradosya_ = aradosya_ & buguntarihi.Month.ToString
                                                End If
                                                If buguntarihi.Day < 10 Then
                                                    aradosya_ = aradosya_ & "0" & buguntarihi.Day.ToString
                                                Else
                                                    aradosya_ = aradosya_ & buguntarihi.Day.ToString
                                                End If
                                                aradosya_ = aradosya_ & _mpemlim2014_3_basincli.pemliminfo.StationNo.Substring(0, 2) & "." & _mpemlim2014_3_basincli.pemliminfo.StationNo.Substring(3, 3)

                                                _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni(aradosya_, buguntarihi.ToShortTimeString, "23:59:00", step1, genel.GetTarih(buguntarihi))
                                            Else

                                                ' Same day: the request runs from buguntarihi to
                                                ' LimDate's time.
                                                _mpemlim2014_3_basincli.Lim_Sagim_Yap_Yeni("", buguntarihi.ToShortTimeString, _mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortTimeString, step1, genel.GetTarih(buguntarihi))

                                            End If

                                        End If

                                    End If

                                End If

                                ' Format "0" writes Seviye in whole centimetres, as its header
                                ' says. The other formats write two decimals with any dot
                                ' replaced by a comma, so 1.5 becomes "1,50".
                                If ipdata.limnigrafdatakayitformat = "0" Then
                                    System.IO.File.AppendAllText(aradosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate) & "  " & _mpemlim2014_3_basincli.pemliminfo.LimDate.ToLongTimeString & "   " & CInt(Seviye * 100) & "   Kot: " & _mpemlim2014_3_basincli.pemliminfo.Kot & "   Sensor: " & _mpemlim2014_3_basincli.pemliminfo.Esel & "   Su: " & _mpemlim2014_3_basincli.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2014_3_basincli.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2014_3_basincli.pemliminfo.Aku & " Volt" & vbNewLine)
                                ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                                    System.IO.File.AppendAllText(aradosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate) & "  " & _mpemlim2014_3_basincli.pemliminfo.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", Seviye).Replace(".", ",") & "   Kot: " & _mpemlim2014_3_basincli.pemliminfo.Kot & "   Sensor: " & _mpemlim2014_3_basincli.pemliminfo.Esel & "   Su: " & _mpemlim2014_3_basincli.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2014_3_basincli.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2014_3_basincli.pemliminfo.Aku & " Volt" & vbNewLine)
                                ElseIf ipdata.limnigrafdatakayitformat = "2" Or ipdata.limnigrafdatakayitformat = "3" Then
                                    System.IO.File.AppendAllText(aradosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate) & "  " & _mpemlim2014_3_basincli.pemliminfo.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", Seviye).Replace(".", ",") & "   Kot: " & _mpemlim2014_3_basincli.pemliminfo.Kot & "   Sensor: " & _mpemlim2014_3_basincli.pemliminfo.Esel & "   Su: " & _mpemlim2014_3_basincli.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2014_3_basincli.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2014_3_basincli.pemliminfo.Aku & " Volt" & vbNewLine)
                                Else
                                    System.IO.File.AppendAllText(aradosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2014_3_basincli.pemliminfo.LimDate) & "  " & _mpemlim2014_3_basincli.pemliminfo.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", Seviye).Replace(".", ",") & "   Kot: " & _mpemlim2014_3_basincli.pemliminfo.Kot & "   Sensor: " & _mpemlim2014_3_basincli.pemliminfo.Esel & "   Su: " & _mpemlim2014_3_basincli.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2014_3_basincli.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2014_3_basincli.pemliminfo.Aku & " Volt" & vbNewLine)
                                End If

                                ' A zero Esel raises a sensor warning through HataYenile after the
                                ' line has already been written.
                                If (_mpemlim2014_3_basincli.pemliminfo.Esel = 0) Then
                                    HataYenile("Sensör değeri 0 olarak alındı. Sensör problemi mevcut olabilir. " & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                                End If

                                ' A PC clock more than 10 minutes either side of LimDate triggers
                                ' the date warning. With a LimDate of 12:00, a PC time of 12:11
                                ' triggers it and 12:09 does not.
                                If Now.Ticks < _mpemlim2014_3_basincli.pemliminfo.LimDate.AddMinutes(-10).Ticks Or Now.Ticks > _mpemlim2014_3_basincli.pemliminfo.LimDate.AddMinutes(10).Ticks Then
                                    'TARİH KONTROLÜ
                                    'Limnigraf ile bilgisayarın tarihi uyuşmuyor
                                    HataYenile("Limnigrafın tarihi bilgisayarınızla uyuşmamaktadır." & vbCrLf & "Eğerki tarih hatalı ise limnigraf kurulumu yaparak çözmeye çalışınız." & vbCrLf & "Hatanın tekrar etmesi halinde " & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                                End If

                                ' Because it is set last, KayitDatads changes only when every step
                                ' above succeeded.
                                ipdata.KayitDatads = aradosya2

                            Catch ex As Exception
                                ' This catch keeps file-path failures inside the recording branch,
                                ' so the label updates above stay in place.
                                genel.errlogadd("m2014-4-Şamandıralı limnigraf iletişim " & _mpemlim2014_3_basincli.ipdata.ip.ToString & "  " & ex.ToString)
                                HataYenile("Limnigraf bilgilerinde hata algılandı." & vbCrLf & "Durumu tekrar kurulum yaparak halledebilirsiniz." & vbCrLf & "Hatanın tekrar etmesi halinde lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)

                            End Try

                        End If
                    End If

                    ' DurumEvent is skipped only when an exception is raised outside the inner
                    ' file-writing Try; those exceptions are logged and shown below.
                    RaiseEvent Durum(Me, True)
                Else
                End If
            Catch ex As Exception
                ' The outer catch receives any failure from the label updates, the alarm check or
                ' the KayitSistemi "1" path, and replaces the two station labels with error text.
                genel.errlogadd("m2014-3-Basınçlı limnigraf iletişim " & _mpemlim2014_3_basincli.ipdata.ip & "  " & ex.ToString)
                lblistasyonno.Content = "Err:Limnigraf Bilgileri Alındı."
                lblistasyonadi.Content = "Limnigraf bilgileri Tanımlanamadı."
                HataYenile("İletişim gerçekleşti fakat Limnigraf bilgilerinde hata algılandı." & vbCrLf & "Hatayı tekrar kurulum yaparak halledebilirsiniz." & vbCrLf & "Hatanın tekrar etmesi halinde." & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
            End Try
        End Sub))
        ' The background thread only blocks inside Dispatcher.Invoke until the dispatcher has
        ' finished the work, and then it ends.
        _thread.Start()
    End Sub

End Class
