' Shows one station gauge reading on this control and, when automatic saving is enabled, stores it
' and asks for any missing gauge records. LimnigrafBilgileriGoster receives an event result,
' queues its work on the control's dispatcher and fills the labels, discharge, temperatures and
' battery bar from _mpemlim2015_1_samandirali.pemliminfo. It then checks the alarm limits and sets
' the refresh timer. Saving follows one of two paths, chosen by ipdata.KayitSistemi: database
' records through operations, or text files under My.Settings.appklasoru. On each path the time of
' the last stored record decides whether Lim_Sagim_Yap_Yeni is asked for a time range. Success is
' reported through the Durum event; errors are logged and shown through HataYenile.
Imports System.IO
Partial Public Class uc_limnigrafinfo2
    Inherits UserControl

    ''' <summary>
    ''' Reads only shared state (_mpemlim2015_1_samandirali and ipdata), not the event object, apart
    ''' from its _Error flag; when _Error is True nothing on the control changes.
    ''' </summary>
    Private Sub LimnigrafBilgileriGoster(ByVal eventObje As EventTipi)

        ' The labels, brushes and timers belong to the UI thread, so the whole update is queued on
        ' the control's dispatcher and this method returns before it runs. The outer Try swallows
        ' every exception, so a failure here leaves the control as it was.
        Me.Dispatcher.BeginInvoke(New Action(Sub()
            Try
                If (eventObje._Error = False) Then
                    Try

                        ' Marks that at least one reading was taken successfully; the flag is set
                        ' before any label is filled, so it stays True even if a later step
                        ' throws.
                        Me.isFirstConnected = True

                        Me.lblistasyonno.Content = _mpemlim2015_1_samandirali.pemliminfo.StationNo & " - " & _mpemlim2015_1_samandirali.ipdata.ip

                        Me.lblistasyonadi.Content = _mpemlim2015_1_samandirali.pemliminfo.StationName & " - " & _mpemlim2015_1_samandirali.pemliminfo.WaterName

                        Me.lblseviye.Content = (_mpemlim2015_1_samandirali.pemliminfo.Level)
                        Me.lbltarihsaat.Content = _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToString()

                        Me.lblseviye.Content = _mpemlim2015_1_samandirali.pemliminfo.Level
                        ' The discharge lookup takes the level in whole centimetres: a Level of
                        ' 1.234 becomes CInt(123.4) = 123 before Get_Debi reads the rating file
                        ' named in ipdata.debiakimdosyasi.
                        Dim _debi As Single = genel.Get_Debi(Me.ipdata.debiakimdosyasi, CInt(_mpemlim2015_1_samandirali.pemliminfo.Level * 100))
                        Me.lblseviye.Content &= " m.  Debi " & _debi.ToString & " m3/sn."
                        Me.lblsicakliklar.Content = "Hava : " & _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi.Trim & " derece." & vbCrLf & "Su : " & _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi.Trim & " derece."

                        Dim akuyuzdesi As Double = 0

                        Try
                            ' Maps the raw battery value to a fraction: Aku 121 gives (121 - 100)
                            ' / 42 = 0.5, which becomes 50 below. If Aku can't be converted, the
                            ' value stays 0 and the bar shows red at 0%.
                            akuyuzdesi = (CInt(_mpemlim2015_1_samandirali.pemliminfo.Aku) - 100) / 42

                        Catch ex As Exception

                        End Try
                        akuyuzdesi *= 100
                        ' Rounds to a whole percent. Values outside 0 to 100 aren't clamped: Aku
                        ' 150 gives 119.
                        akuyuzdesi = CInt(akuyuzdesi)

                        Me.lblakuyuzde.Content = "%" & akuyuzdesi

                        ' The colour bands are under 25 red, 25 to under 50 orange-red, 50 to
                        ' under 75 lime, and 75 or more cyan, so a negative result also shows red.
                        If akuyuzdesi < 25 Then
                            Me.prgbaraku.Foreground = New SolidColorBrush(Colors.Red)
                        ElseIf akuyuzdesi >= 25 And akuyuzdesi < 50 Then
                            Me.prgbaraku.Foreground = New SolidColorBrush(Colors.OrangeRed)
                        ElseIf akuyuzdesi >= 50 And akuyuzdesi < 75 Then
                            Me.prgbaraku.Foreground = New SolidColorBrush(Colors.Lime)
                        ElseIf akuyuzdesi >= 75 Then
                            Me.prgbaraku.Foreground = New SolidColorBrush(Colors.Cyan)
                        End If
                        Me.griddurum.Visibility = Windows.Visibility.Visible
                        Me.prgbaraku.ProgressValue = akuyuzdesi

                        ' AlarmLevelMin and AlarmLevelMax are compared with the level times 100,
                        ' the same centimetre scale used for the discharge. For example, Level 2.5
                        ' gives 250, which trips the alarm when AlarmLevelMax is 200. When
                        ' clientmaksalarm is False, the alarm timer and background are left as
                        ' they were.
                        If Me.ipdata.clientmaksalarm Then

                            Dim alarmvar As Boolean = False

                            If _mpemlim2015_1_samandirali.pemliminfo.AlarmLevelMin > (_mpemlim2015_1_samandirali.pemliminfo.Level * 100) Then
                                alarmvar = True
                            End If

                            If _mpemlim2015_1_samandirali.pemliminfo.AlarmLevelMax < (_mpemlim2015_1_samandirali.pemliminfo.Level * 100) Then
                                alarmvar = True
                            End If

                            If alarmvar Then

                                dispatcheralarmTimer.Start()

                            Else
                                ' With no alarm, the background goes back to fully transparent and
                                ' the flashing timer stops.
                                Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0)) : dispatcheralarmTimer.Stop()
                            End If

                        End If

                        ' Either restarts or stops the periodic gauge query after every successful
                        ' reading.
                        If Me.ipdata.yenileme Then

                            baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                        Else
                            baglantitimergorevi(TimerDurumlari.LimDurdur)
                        End If

                        ' Saving happens only with otokayit on. KayitSistemi "1" uses the
                        ' database, "2" saves nothing, and any other value uses the text file
                        ' path.
                        If Me.ipdata.otokayit Then

                            If Me.ipdata.KayitSistemi = "1" Then

                                ' Every reading is stored as a current value before the check for
                                ' missing history.
                                operations.AddAnlikData(ipdata, _mpemlim2015_1_samandirali.pemliminfo)

                                ' Minutes since midnight must lie between 16 and 1424 inclusive.
                                ' In other words, no records are requested from 00:00 to 00:15 or
                                ' from 23:45 on.
                                If (_mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour * 60) + _mpemlim2015_1_samandirali.pemliminfo.LimDate.Minute < (23 * 60) + 45 And (_mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour * 60) + _mpemlim2015_1_samandirali.pemliminfo.LimDate.Minute > 15 Then
                                    'hidroskop dataya göre göre kayıt yapılabilir

                                    Dim minute As String = _mpemlim2015_1_samandirali.ipdata.otokayitsiklik 'veritabanı kaydetme sıklığı
                                    Dim Sondeger As operations.OlcumSqlData = Nothing

                                    ' A Nothing result means the station has no stored record yet,
                                    ' so the whole day so far is requested, from 00:00 to one
                                    ' minute before the gauge time.
                                    Sondeger = operations.GetLastData(ipdata, _mpemlim2015_1_samandirali.pemliminfo)
                                    If Sondeger Is Nothing Then
                                        _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString, minute, genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate))
                                    Else
                                        ' A request is made only when the last record is more than
                                        ' two intervals old. With otokayitsiklik "10", a last
                                        ' record at 14:00 and a gauge time of 14:25, 14:20 is
                                        ' earlier than 14:25, so the gap is fetched; at 14:15 it
                                        ' would not be. A non-numeric interval throws here and is
                                        ' handled by the outer Catch.
                                        If (Sondeger.ZAMAN.AddMinutes((CType(minute, Double) * 2)).Ticks < _mpemlim2015_1_samandirali.pemliminfo.LimDate.Ticks) Then

                                            ' When one interval past the last record crosses
                                            ' midnight, the start moves to that next-day time:
                                            ' 23:55 plus 10 minutes starts at 00:05 on the new day
                                            ' instead of asking for the old day again.
                                            If Sondeger.ZAMAN.AddMinutes((CType(minute, Double) * 1)).ToShortDateString <> Sondeger.ZAMAN.ToShortDateString Then

                                                Sondeger.ZAMAN = Sondeger.ZAMAN.AddMinutes((CType(minute, Double) * 1))

                                            End If

                                            ' Each call asks for at most one day. For an earlier
                                            ' day, the request runs to 23:59 under a yyMMdd &
                                            ' "ER.VELRERIX" name. For the same day, it runs up to the
                                            ' gauge time.
                                            If Sondeger.ZAMAN.ToShortDateString <> _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString Then
                                                ' The name is the record's date as yyMMdd followed
                                                ' by the fixed suffix.
                                                Dim sonkayit As String = Sondeger.ZAMAN.ToString("yyMMdd") & "ER.VELRERIX"

                                                _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni(sonkayit, Sondeger.ZAMAN.ToShortTimeString, "23:59:00", minute, genel.GetTarih(Sondeger.ZAMAN))
                                            Else
                                                _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni("", Sondeger.ZAMAN.ToShortTimeString, _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortTimeString, minute, genel.GetTarih(Sondeger.ZAMAN))
                                            End If
                                        End If
                                    End If

                                End If
                            ElseIf Me.ipdata.KayitSistemi = "2" Then

                            Else
                                'Lim Okuma olsun Olmasın veriyi oku direk Kayıt et.
                                Dim sonkayit As String = ""
                                ' sondataNotfull is the file whose last entry tells how far
                                ' history has been saved; sonkayit is the readable log that every
                                ' reading is appended to.
                                Dim sondataNotfull As String = ""
                                Try

                                    ' Both folders are created before any path under them is used,
                                    ' so the first append can't fail for a missing folder.
                                    If System.IO.Directory.Exists(My.Settings.appklasoru) = False Then IO.Directory.CreateDirectory(My.Settings.appklasoru)
                                    If System.IO.Directory.Exists(My.Settings.appklasoru & "\AnlikData\") = False Then IO.Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")

                                    ' An empty format counts as "0" for the paths, the header
                                    ' and the line written below.
                                    If Me.ipdata.limnigrafdatakayitformat = "" Then Me.ipdata.limnigrafdatakayitformat = "0"
                                    ' Formats "0" and "1" use the same two paths and differ only
                                    ' in the header and the level unit. Format "2" reads history
                                    ' from a per-region _KOT.dat file under a BOLGE_ folder, which
                                    ' is created when absent.
                                    If Me.ipdata.limnigrafdatakayitformat = "0" Then
                                        sonkayit = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2015_1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & ".txt"
                                        sondataNotfull = My.Settings.appklasoru & _mpemlim2015_1_samandirali.pemliminfo.StationNo & ".txt"

                                    ElseIf Me.ipdata.limnigrafdatakayitformat = "1" Then
                                        sonkayit = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2015_1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & ".txt"

                                        sondataNotfull = My.Settings.appklasoru & _mpemlim2015_1_samandirali.pemliminfo.StationNo & ".txt"

                                    ElseIf Me.ipdata.limnigrafdatakayitformat = "2" Then
                                        sonkayit = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2015_1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & ".txt"

                                        sondataNotfull = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & "_KOT.dat"

                                        If System.IO.Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\") = False Then IO.Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\")

                                    End If

                                    ' Both paths go through Invalidpathtemizle, because station
                                    ' and region names become part of the file names.
                                    sonkayit = genel.Invalidpathtemizle(sonkayit)
                                    Me.ipdata.AnlikDatads = sonkayit

                                    sondataNotfull = genel.Invalidpathtemizle(sondataNotfull)

                                    ' The header is written only when the log is created; later
                                    ' readings are appended below it.
                                    If Not System.IO.File.Exists(sonkayit) Then
                                        Dim fl As String = ""
                                        fl &= "Dosya: " & sonkayit & vbCrLf
                                        fl &= "Tarih: " & Now.ToString & vbCrLf
                                        fl &= "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbCrLf
                                        fl &= "İstasyon No: " & _mpemlim2015_1_samandirali.pemliminfo.StationNo & vbCrLf
                                        fl &= "İstasyon Adı: " & _mpemlim2015_1_samandirali.pemliminfo.StationName & vbCrLf
                                        fl &= "Suyun Adı: " & _mpemlim2015_1_samandirali.pemliminfo.WaterName & vbCrLf
                                        ' The record interval is shown through VelrerixLim.getdk
                                        ' instead of as the raw RecordInterval value.
                                        fl &= "Lim Kayit Aralik: " & VelrerixLim.getdk(_mpemlim2015_1_samandirali.pemliminfo.RecordInterval).ToString & vbCrLf
                                        If Me.ipdata.limnigrafdatakayitformat = "0" Then
                                            fl &= vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                                        ElseIf Me.ipdata.limnigrafdatakayitformat = "1" Then
                                            fl &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                        ElseIf Me.ipdata.limnigrafdatakayitformat = "2" Then
                                            fl &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                        End If

                                        System.IO.File.AppendAllText(sonkayit, fl)
                                    End If

                                    Dim baslangicsaat As String = "00:00"
                                    Dim bitissaat As String = _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString
                                    Dim minute As String = _mpemlim2015_1_samandirali.ipdata.otokayitsiklik

                                    If (_mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour * 60) + _mpemlim2015_1_samandirali.pemliminfo.LimDate.Minute < (23 * 60) + 45 And (_mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour * 60) + _mpemlim2015_1_samandirali.pemliminfo.LimDate.Minute > 15 Then
                                        'hidroskop dataya göre göre kayıt yapılabilir
                                        If System.IO.File.Exists(sondataNotfull) = False Then
                                            _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", bitissaat, minute, genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate))
                                        Else
                                            ' The last entry is found by sondatasor3, and
                                            ' sondatasor4 is tried when that returns an empty
                                            ' string. If both are empty, the search starts from
                                            ' midnight of the gauge date.
                                            Dim sondata As String = sondatasor3(sondataNotfull)
                                            Dim sondatatarih As DateTime
                                            If sondata = "" Then
                                                sondata = sondatasor4(sondataNotfull)
                                                If sondata = "" Then
                                                    ' Strings are turned into DateTime by Visual Basic's
                                                    ' implicit conversion under the current culture, so
                                                    ' the date text must match that culture's short date
                                                    ' form.
                                                    sondatatarih = _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00"
                                                Else

                                                    Try
                                                        ' This path takes the first 10 characters as the
                                                        ' date; a shorter or unparsable entry falls back to
                                                        ' midnight of the gauge date.
                                                        sondatatarih = sondata.Substring(0, 10) & " 00:00:00"
                                                    Catch ex As Exception

                                                        sondatatarih = _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00"
                                                    End Try

                                                End If
                                            Else
                                                ' An entry containing "Min" holds its date at
                                                ' characters 5 to 14, and that day counts as
                                                ' finished, so the search starts at midnight of the
                                                ' next day.
                                                If sondata.IndexOf("Min") <> -1 Then
                                                    sondatatarih = sondata.Substring(5, 10) & " 00:00:00"
                                                    sondatatarih = sondatatarih.AddDays(1)
                                                Else
                                                    ' Format "2" prefers the last entry of the region's
                                                    ' .dat file (without _KOT), read the same way and
                                                    ' moved to the next day. If it is missing or
                                                    ' unreadable, the date at the start of the _KOT
                                                    ' entry is used.
                                                    If Me.ipdata.limnigrafdatakayitformat = "2" Then
                                                        Try
                                                            Dim sondataNotfullBolge As String = ""
                                                            sondataNotfullBolge = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & ".dat"
                                                            Dim sondataBolge As String = sondatasor4(sondataNotfullBolge)
                                                            sondatatarih = sondataBolge.Substring(5, 10) & " 00:00:00"
                                                            sondatatarih = sondatatarih.AddDays(1)
                                                        Catch ex As Exception
                                                            sondatatarih = sondata.Substring(0, 10) & " 00:00:00"
                                                        End Try
                                                    Else
                                                        sondatatarih = sondata.Substring(0, 10) & " 00:00:00"
                                                    End If

                                                End If
                                            End If

                                            ' Same two-interval test as the database path:
                                            ' otokayitsiklik "15" needs sondatatarih to be more
                                            ' than 30 minutes before the gauge time.
                                            If (sondatatarih.AddMinutes((CType(_mpemlim2015_1_samandirali.ipdata.otokayitsiklik, Double) * 2)).Ticks < _mpemlim2015_1_samandirali.pemliminfo.LimDate.Ticks) Then
                                                ' A start on an earlier day asks for the rest of
                                                ' that day up to 23:59 under a dated name; a start
                                                ' on the same day asks only up to the gauge time.
                                                If sondatatarih.ToShortDateString <> _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString Then 'ayni degilse dosya olustur.
                                                    Dim sonkayitadi As String = ""
                                                    ' Builds yyMMdd by hand: the last two digits of a
                                                    ' four-digit year, then month and day padded to two
                                                    ' digits, so month 3 and day 7 give "0307".
                                                    sonkayitadi = sondatatarih.Year.ToString().Substring(2)

                                                    If sondatatarih.Month < 10 Then
                                                        sonkayitadi &= "0" & sondatatarih.Month.ToString
                                                    Else
                                                        sonkayitadi &= sondatatarih.Month.ToString
                                                    End If
                                                    If sondatatarih.Day < 10 Then
                                                        sonkayitadi &= "0" & sondatatarih.Day.ToString
                                                    Else
                                                        sonkayitadi &= sondatatarih.Day.ToString
                                                    End If

                                                    sonkayitadi &= "ER.VELRERIX"

                                                    _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni(sonkayitadi, sondatatarih.ToShortTimeString, "23:59:00", minute, genel.GetTarih(sondatatarih))
                                                Else
                                                    _mpemlim2015_1_samandirali.Lim_Sagim_Yap_Yeni("", sondatatarih.ToShortTimeString, _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortTimeString, minute, genel.GetTarih(sondatatarih))

                                                End If
                                            End If

                                        End If

                                    End If

                                    ' Format "0" writes the level in whole centimetres, as its
                                    ' header says.
                                    If Me.ipdata.limnigrafdatakayitformat = "0" Then
                                        System.IO.File.AppendAllText(sonkayit, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate) & "  " & _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToLongTimeString & "   " & CInt(_mpemlim2015_1_samandirali.pemliminfo.Level * 100) & "   Su: " & _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2015_1_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    ElseIf Me.ipdata.limnigrafdatakayitformat = "1" Then
                                        ' Formats "1" and "2" write the level in metres with two
                                        ' decimals and the dot replaced by a comma, so Level 1.5
                                        ' is written as "1,50" when the culture formats it with a
                                        ' dot.
                                        System.IO.File.AppendAllText(sonkayit, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate) & "  " & _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", _mpemlim2015_1_samandirali.pemliminfo.Level).Replace(".", ",") & "   Su: " & _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2015_1_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    ElseIf Me.ipdata.limnigrafdatakayitformat = "2" Then
                                        System.IO.File.AppendAllText(sonkayit, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate) & "  " & _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", _mpemlim2015_1_samandirali.pemliminfo.Level).Replace(".", ",") & "   Su: " & _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2015_1_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    Else
                                        ' Since an empty format was turned into "0" above, this
                                        ' branch is reached only for format values other than "0",
                                        ' "1" and "2", and it writes Level in its default string
                                        ' form.
                                        System.IO.File.AppendAllText(sonkayit, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString & "   Lim : " & genel.GetTarih(_mpemlim2015_1_samandirali.pemliminfo.LimDate) & "  " & _mpemlim2015_1_samandirali.pemliminfo.LimDate.ToLongTimeString & "   " & _mpemlim2015_1_samandirali.pemliminfo.Level & "   Su: " & _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & _mpemlim2015_1_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    End If

                                    ' The history file path is kept on ipdata, next to AnlikDatads
                                    ' set above.
                                    Me.ipdata.KayitDatads = sondataNotfull 'Kendi sistemimize anlık data kayıt etme sayfası.

                                    ' Warns when the gauge clock differs from the PC clock by more
                                    ' than 10 minutes either way. Both the save and the gap
                                    ' request have already run by this point.
                                    If Now.Ticks < _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddMinutes(-10).Ticks Or Now.Ticks > _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddMinutes(10).Ticks Then
                                        HataYenile("Limnigrafın tarihi bilgisayarınızla uyuşmamaktadır." & vbCrLf &
                                                   "Eğerki tarih hatalı ise limnigraf kurulumu yaparak çözmeye çalışınız." & vbCrLf &
                                                   "Hatanın tekrar etmesi halinde." & vbCrLf &
                                                   "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                                    End If

                                Catch ex As Exception

                                    ' A failure in the file path is logged and shown, but it
                                    ' doesn't stop the Durum event below, because this Catch is
                                    ' nested inside the outer Try.
                                    genel.errlogadd("m2014-4-Şamandıralı_rev1 limnigraf iletişim " & _mpemlim2015_1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                                    HataYenile("İletişim gerçekleşti fakat Limnigraf bilgilerinde hata algılandı." & vbCrLf &
                                               "Hatayı tekrar kurulum yaparak halledebilirsiniz." & vbCrLf &
                                               "Hatanın tekrar etmesi halinde." & vbCrLf &
                                               "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)

                                End Try

                            End If
                        End If

                        ' Success is reported only after display, alarm, timer and saving steps
                        ' finish without reaching the outer Catch.
                        RaiseEvent Durum(Me, True)

                    Catch ex As Exception
                        ' Any failure in the display, alarm, timer or database steps lands here.
                        ' The station labels are replaced by error text and Durum is not raised
                        ' for this reading.
                        genel.errlogadd("m2015-1-Şamandıralı limnigraf iletişim " & _mpemlim2015_1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                        lblistasyonno.Content = "Err:Limnigraf Bilgileri Alındı."
                        lblistasyonadi.Content = "Limnigraf bilgileri Tanımlanamadı."

                        HataYenile("İletişim gerçekleşti fakat Limnigraf bilgilerinde hata algılandı." & vbCrLf &
                                   "Hatayı tekrar kurulum yaparak halledebilirsiniz." & vbCrLf &
                                   "Hatanın tekrar etmesi halinde." & vbCrLf &
                                   "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                    End Try
                End If
            Catch ex As Exception

            End Try
        End Sub))

    End Sub

End Class
