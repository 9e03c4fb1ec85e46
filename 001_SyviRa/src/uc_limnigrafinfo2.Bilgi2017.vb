' Handles one reading result from a level recorder for the owning uc_limnigrafinfo2 control.
' BilgiIslemci.Isle runs once its olay and kontrol fields are set, and does nothing when
' olay._Error is True. Otherwise it copies the device's pemliminfo values into kontrol's labels
' and progress bar, then drives kontrol's alarm and refresh timers from kontrol.ipdata flags. When
' otokayit is on, it either stores the reading through operations (KayitSistemi "1") or appends it
' to text files (any KayitSistemi other than "1" and "2"); both paths compare the newest stored
' time with LimDate and ask _mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni for the missing span.
' Failures are logged with genel.errlogadd and shown with kontrol.HataYenile, and DurumEvent is
' raised with True when no exception escapes the display and recording steps.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    Partial Friend Class BilgiIslemci
        ''' <summary>
        ''' The reading result; Isle acts only when its _Error flag is False.
        ''' </summary>
        Public olay As EventTipi
        ''' <summary>
        ''' The control whose labels, timers, ipdata and _mpemlim2017_samandirali device object Isle
        ''' reads and updates; it must be set before Isle runs.
        ''' </summary>
        Public kontrol As uc_limnigrafinfo2

        ''' <summary>
        ''' Touches WPF elements of kontrol, so it must run on the thread that owns them. The outer
        ''' Try discards any exception that escapes the inner handlers, including one thrown inside
        ''' those handlers.
        ''' </summary>
        Public Sub Isle()
            Try
                ' When olay._Error is True nothing is updated, logged or raised.
                If Not olay._Error Then
                    Try
                        ' Set first, so it stays True even if a later step throws.
                        kontrol.isFirstConnected = True
                        kontrol.lblistasyonno.Content = kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & " - " & kontrol._mpemlim2017_samandirali.ipdata.ip
                        kontrol.lblistasyonadi.Content = kontrol._mpemlim2017_samandirali.pemliminfo.StationName & " - " & kontrol._mpemlim2017_samandirali.pemliminfo.WaterName
                        kontrol.lblseviye.Content = kontrol._mpemlim2017_samandirali.pemliminfo.Level
                        kontrol.lbltarihsaat.Content = kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToString()
                        kontrol.lblseviye.Content = kontrol._mpemlim2017_samandirali.pemliminfo.Level
                        ' Level is multiplied by 100 and rounded by CInt before the lookup, so a
                        ' Level of 1.234 passes 123; the flow table file comes from
                        ' kontrol.ipdata.debiakimdosyasi.
                        Dim debi As Single = genel.Get_Debi(kontrol.ipdata.debiakimdosyasi, CInt(kontrol._mpemlim2017_samandirali.pemliminfo.Level * 100))
                        ' Appends to the level text just assigned, giving Level followed by " m.
                        ' Debi " and the looked-up value.
                        kontrol.lblseviye.Content = kontrol.lblseviye.Content & " m.  Debi " & debi.ToString() & " m3/sn."
                        ' A Nothing temperature makes Trim throw, which sends control to the
                        ' handler at the end that shows the error labels.
                        kontrol.lblsicakliklar.Content = "Hava : " & kontrol._mpemlim2017_samandirali.pemliminfo.HavaSicakligi.Trim() & " derece." & vbCrLf & "Su : " & kontrol._mpemlim2017_samandirali.pemliminfo.SuSicakligi.Trim() & " derece."
                        Dim akuYuzde As Double = 0
                        Try
                            ' Maps Aku linearly so 100 gives 0 and 142 gives 1, e.g. 121 gives
                            ' (121 - 100) / 42 = 0.5. If Aku cannot be converted, the empty catch
                            ' leaves 0, which shows as "%0" in red.
                            akuYuzde = (CInt(kontrol._mpemlim2017_samandirali.pemliminfo.Aku) - 100) / 42
                        Catch ex As Exception
                        End Try
                        akuYuzde *= 100
                        ' CInt rounds to the nearest whole number, half to even: 23.8 becomes 24.
                        akuYuzde = CInt(akuYuzde)
                        kontrol.lblakuyuzde.Content = "%" & CStr(akuYuzde)
                        ' Bands: below 25 red, 25 to under 50 orange-red, 50 to under 75 lime, 75
                        ' and above cyan; the 24 from an Aku of 110 is red.
                        If akuYuzde < 25 Then
                            kontrol.prgbaraku.Foreground = New SolidColorBrush(Colors.Red)
                        ElseIf akuYuzde >= 25 And akuYuzde < 50 Then
                            kontrol.prgbaraku.Foreground = New SolidColorBrush(Colors.OrangeRed)
                        ElseIf akuYuzde >= 50 And akuYuzde < 75 Then
                            kontrol.prgbaraku.Foreground = New SolidColorBrush(Colors.Lime)
                        ElseIf akuYuzde >= 75 Then
                            kontrol.prgbaraku.Foreground = New SolidColorBrush(Colors.Cyan)
                        End If
                        kontrol.griddurum.Visibility = Visibility.Visible
                        ' The value is not clamped, so an Aku below 100 or above 142 gives a value
                        ' under 0 or over 100.
                        kontrol.prgbaraku.ProgressValue = akuYuzde
                        If CBool(kontrol.ipdata.clientmaksalarm) Then
                            Dim alarmVar As Boolean = False
                            ' AlarmLevelMin and AlarmLevelMax are compared with Level * 100, the
                            ' same scale used for the flow lookup; a level exactly on a limit
                            ' raises no alarm.
                            If kontrol._mpemlim2017_samandirali.pemliminfo.AlarmLevelMin > kontrol._mpemlim2017_samandirali.pemliminfo.Level * 100 Then alarmVar = True
                            If kontrol._mpemlim2017_samandirali.pemliminfo.AlarmLevelMax < kontrol._mpemlim2017_samandirali.pemliminfo.Level * 100 Then alarmVar = True
                            ' Outside the limits the alarm timer is started; inside them the
                            ' background is reset to transparent and the timer stopped, so the
                            ' alarm clears on the first in-range reading.
                            If alarmVar Then
                                kontrol.dispatcheralarmTimer.Start()
                            Else
                                kontrol.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                                kontrol.dispatcheralarmTimer.Stop()
                            End If
                        End If
                        ' yenileme chooses between starting the periodic refresh and stopping it
                        ' through baglantitimergorevi.
                        If CBool(kontrol.ipdata.yenileme) Then
                            kontrol.baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                        Else
                            kontrol.baglantitimergorevi(TimerDurumlari.LimDurdur)
                        End If
                        If CBool(kontrol.ipdata.otokayit) Then
                            ' KayitSistemi "1" stores through operations, "2" records nothing
                            ' here, and any other value, including empty, uses the text files
                            ' below.
                            If kontrol.ipdata.KayitSistemi = "1" Then
                                ' The current reading is stored on every call, before and apart
                                ' from the time-window check.
                                operations.AddAnlikData(kontrol.ipdata, kontrol._mpemlim2017_samandirali.pemliminfo)
                                ' Minutes since midnight must lie strictly between 15 and 1425,
                                ' that is 00:16 to 23:44, so no backfill is requested in the first
                                ' and last quarter hour; 23:50 gives 1430 and is skipped.
                                If kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Minute < 1425 And kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Minute > 15 Then
                                    ' The interval is read from the device object's ipdata, while
                                    ' the other switches come from kontrol.ipdata. It must be
                                    ' numeric text, as CDbl below throws otherwise and control
                                    ' goes to the error-label handler.
                                    Dim kayitSiklik As String = kontrol._mpemlim2017_samandirali.ipdata.otokayitsiklik
                                    Dim sonData As operations.OlcumSqlData = Nothing
                                    sonData = operations.GetLastData(kontrol.ipdata, kontrol._mpemlim2017_samandirali.pemliminfo)
                                    If sonData Is Nothing Then
                                        ' With nothing stored yet, the day so far is requested,
                                        ' from 00:00 to one minute before LimDate.
                                        kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString(), kayitSiklik, genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate))
                                    Else
                                        ' A request is made only when more than two intervals have
                                        ' passed since the last stored time: with interval 15 and
                                        ' last time 10:00, a LimDate of 10:31 is past 10:30 and
                                        ' triggers it, while 10:30 does not.
                                        If sonData.ZAMAN.AddMinutes(CDbl(kayitSiklik) * 2).Ticks < kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Ticks Then
                                            ' When one interval would cross midnight, the start
                                            ' moves to the next day, e.g. 23:50 plus 15 becomes
                                            ' 00:05, so the request that follows starts on the new
                                            ' day.
                                            If sonData.ZAMAN.AddMinutes(CDbl(kayitSiklik) * 1).ToShortDateString() <> sonData.ZAMAN.ToShortDateString() Then sonData.ZAMAN = sonData.ZAMAN.AddMinutes(CDbl(kayitSiklik) * 1)
                                            ' If the start is still on an earlier day than
                                            ' LimDate, only the rest of that day up to 23:59:00 is
                                            ' requested, under a name made of the yyMMdd date and
                                            ' "ER.VELRERIX"; on LimDate's day the request runs
                                            ' from the start to LimDate's time.
                                            If sonData.ZAMAN.ToShortDateString() <> kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString() Then
                                                Dim dosyaAdi As String = sonData.ZAMAN.ToString("yyMMdd")
                                                dosyaAdi &= "ER.VELRERIX"
                                                kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni(dosyaAdi, sonData.ZAMAN.ToShortTimeString(), "23:59:00", kayitSiklik, genel.GetTarih(sonData.ZAMAN))
                                            Else
                                                kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni("", sonData.ZAMAN.ToShortTimeString(), kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortTimeString(), kayitSiklik, genel.GetTarih(sonData.ZAMAN))
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf kontrol.ipdata.KayitSistemi <> "2" Then
                                ' anlikDosya gets one line per reading, and kayitDosya is the file
                                ' whose last line decides what to backfill.
                                Dim anlikDosya As String = ""
                                Dim kayitDosya As String = ""
                                Try
                                    ' Both folders are created before any path is used. Every file
                                    ' step below sits in this Try, so a failure here is logged and
                                    ' reported without reaching the outer handlers.
                                    If Not Directory.Exists(My.Settings.appklasoru) Then Directory.CreateDirectory(My.Settings.appklasoru)
                                    If Not Directory.Exists(My.Settings.appklasoru & "\AnlikData\") Then Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                                    ' An empty format counts as "0" for the paths, the header
                                    ' and the data line.
                                    If kontrol.ipdata.limnigrafdatakayitformat = "" Then kontrol.ipdata.limnigrafdatakayitformat = "0"
                                    ' Formats 0 and 1 use the same two paths and differ only in
                                    ' the header unit and the level text.
                                    If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                        anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & ".txt"
                                        kayitDosya = My.Settings.appklasoru & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & ".txt"
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                        anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & ".txt"
                                        kayitDosya = My.Settings.appklasoru & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & ".txt"
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                        anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & ".txt"
                                        ' Format 2 keeps its record file as
                                        ' Bolge-StationName_KOT.dat in a BOLGE_ folder named after
                                        ' Bolge, created on the next line if missing.
                                        kayitDosya = My.Settings.appklasoru & "\BOLGE_" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "\" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "-" & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & "_KOT.dat"
                                        If Not Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "\") Then Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "\")
                                    End If
                                    ' Both paths pass through genel.Invalidpathtemizle, and its
                                    ' result, not the raw path, is stored in AnlikDatads and used
                                    ' for every later file call.
                                    anlikDosya = genel.Invalidpathtemizle(anlikDosya)
                                    kontrol.ipdata.AnlikDatads = anlikDosya
                                    kayitDosya = genel.Invalidpathtemizle(kayitDosya)
                                    ' The header is written only when the file is first created;
                                    ' later readings are appended under it.
                                    If Not File.Exists(anlikDosya) Then
                                        Dim baslik As String = ""
                                        baslik = baslik & "Dosya: " & anlikDosya & vbCrLf
                                        baslik = baslik & "Tarih: " & Now.ToString() & vbCrLf
                                        baslik = baslik & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString() & vbCrLf
                                        baslik = baslik & "İstasyon No: " & kontrol._mpemlim2017_samandirali.pemliminfo.StationNo & vbCrLf
                                        baslik = baslik & "İstasyon Adı: " & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & vbCrLf
                                        baslik = baslik & "Suyun Adı: " & kontrol._mpemlim2017_samandirali.pemliminfo.WaterName & vbCrLf
                                        baslik = baslik & "Lim Kayit Aralik: " & VelrerixLim.getdk(kontrol._mpemlim2017_samandirali.pemliminfo.RecordInterval).ToString() & vbCrLf
                                        ' The column line names cm for format 0 and m for formats
                                        ' 1 and 2, matching the level each one writes.
                                        If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                            baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                                        ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                            baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                        ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                            baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                        End If
                                        File.AppendAllText(anlikDosya, baslik)
                                    End If
                                    Dim baslangicSaati As String = "00:00"
                                    ' Default end of the day-so-far request: one minute before
                                    ' LimDate.
                                    Dim bitisSaati As String = kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString()
                                    Dim siklik As String = kontrol._mpemlim2017_samandirali.ipdata.otokayitsiklik
                                    ' Same 00:16 to 23:44 window as the database path.
                                    If kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Minute < 1425 And kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Minute > 15 Then
                                        If Not File.Exists(kayitDosya) Then
                                            ' No record file yet: request from 00:00 to one minute
                                            ' before LimDate.
                                            kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", bitisSaati, siklik, genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate))
                                        Else
                                            ' The start date comes from the record file's last
                                            ' line. sondatasor3 is tried first, then sondatasor4
                                            ' if that returns empty, and LimDate's own midnight is
                                            ' used if both are empty.
                                            Dim sonSatir As String = kontrol.sondatasor3(kayitDosya)
                                            Dim baslangicTarihi As Date
                                            If sonSatir = "" Then
                                                sonSatir = kontrol.sondatasor4(kayitDosya)
                                                If sonSatir = "" Then
                                                    baslangicTarihi = CDate(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString() & " 00:00:00")
                                                Else
                                                    Try
                                                        ' The first ten characters are read as a date at
                                                        ' midnight; a short or unparsable line falls back to
                                                        ' LimDate's midnight.
                                                        baslangicTarihi = CDate(sonSatir.Substring(0, 10) & " 00:00:00")
                                                    Catch ex As Exception
                                                        baslangicTarihi = CDate(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString() & " 00:00:00")
                                                    End Try
                                                End If
                                            Else
                                                ' A line containing "Min" carries its date at
                                                ' characters 5 to 14, and backfill starts at
                                                ' midnight of the following day. This parse has no
                                                ' local Try, so a bad line ends in the handler below
                                                ' that logs and reports it.
                                                If sonSatir.IndexOf("Min") <> -1 Then
                                                    baslangicTarihi = CDate(sonSatir.Substring(5, 10) & " 00:00:00").AddDays(1)
                                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                                    Try
                                                        Dim datDosya As String = ""
                                                        datDosya = My.Settings.appklasoru & "\BOLGE_" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "\" & kontrol._mpemlim2017_samandirali.pemliminfo.Bolge & "-" & kontrol._mpemlim2017_samandirali.pemliminfo.StationName & ".dat"
                                                        Dim datSonSatir As String = kontrol.sondatasor4(datDosya)
                                                        baslangicTarihi = CDate(datSonSatir.Substring(5, 10) & " 00:00:00").AddDays(1)
                                                    Catch ex As Exception
                                                        baslangicTarihi = CDate(sonSatir.Substring(0, 10) & " 00:00:00")
                                                    End Try
                                                Else
                                                    ' Otherwise the record line starts with its date,
                                                    ' and backfill begins at that day's midnight.
                                                    baslangicTarihi = CDate(sonSatir.Substring(0, 10) & " 00:00:00")
                                                End If
                                            End If
                                            ' Requests only when LimDate is more than two
                                            ' intervals past the start: with the start at midnight
                                            ' and interval 15, LimDate must be after 00:30.
                                            If baslangicTarihi.AddMinutes(CDbl(kontrol._mpemlim2017_samandirali.ipdata.otokayitsiklik) * 2).Ticks < kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.Ticks Then
                                                ' A start on an earlier day requests that day from
                                                ' midnight to 23:59:00; a start on LimDate's day
                                                ' requests up to LimDate's time.
                                                If baslangicTarihi.ToShortDateString() <> kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString() Then
                                                    Dim gunDosyaAdi As String = ""
                                                    ' Builds the same yyMMdd name as the database path
                                                    ' by hand: the last two digits of a four-digit year,
                                                    ' then month and day padded to two digits, so month
                                                    ' 3 gives "03" and day 12 stays "12".
                                                    gunDosyaAdi = baslangicTarihi.Year.ToString().Substring(2)
                                                    If baslangicTarihi.Month < 10 Then
                                                        gunDosyaAdi = gunDosyaAdi & "0" & baslangicTarihi.Month.ToString()
                                                    Else
                                                        gunDosyaAdi = gunDosyaAdi & baslangicTarihi.Month.ToString()
                                                    End If
                                                    If baslangicTarihi.Day < 10 Then
                                                        gunDosyaAdi = gunDosyaAdi & "0" & baslangicTarihi.Day.ToString()
                                                    Else
                                                        gunDosyaAdi = gunDosyaAdi & baslangicTarihi.Day.ToString()
                                                    End If
                                                    gunDosyaAdi &= "ER.VELRERIX"
                                                    kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni(gunDosyaAdi, baslangicTarihi.ToShortTimeString(), "23:59:00", siklik, genel.GetTarih(baslangicTarihi))
                                                Else
                                                    kontrol._mpemlim2017_samandirali.Lim_Sagim_Yap_Yeni("", baslangicTarihi.ToShortTimeString(), kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToShortTimeString(), siklik, genel.GetTarih(baslangicTarihi))
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Formats 1 and 2 write the level with two decimals and a
                                    ' comma, so 1.5 becomes "1,50". Format 0 writes it in whole
                                    ' centimetres, as its header says. Any other value writes
                                    ' CStr(Level), which follows the current culture.
                                    If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                        ' Each line records the PC date and time next to the
                                        ' device's LimDate, then the level, SuSicakligi,
                                        ' HavaSicakligi and Aku.
                                        File.AppendAllText(anlikDosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString() & "   Lim : " & genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate) & "  " & kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & CStr(CInt(kontrol._mpemlim2017_samandirali.pemliminfo.Level * 100)) & "   Su: " & kontrol._mpemlim2017_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & kontrol._mpemlim2017_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & kontrol._mpemlim2017_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                        File.AppendAllText(anlikDosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString() & "   Lim : " & genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate) & "  " & kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & String.Format("{0:0.00}", kontrol._mpemlim2017_samandirali.pemliminfo.Level).Replace(".", ",") & "   Su: " & kontrol._mpemlim2017_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & kontrol._mpemlim2017_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & kontrol._mpemlim2017_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                        File.AppendAllText(anlikDosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString() & "   Lim : " & genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate) & "  " & kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & String.Format("{0:0.00}", kontrol._mpemlim2017_samandirali.pemliminfo.Level).Replace(".", ",") & "   Su: " & kontrol._mpemlim2017_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & kontrol._mpemlim2017_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & kontrol._mpemlim2017_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    Else
                                        File.AppendAllText(anlikDosya, "PC : " & genel.GetTarih(Now) & "  " & Now.ToLongTimeString() & "   Lim : " & genel.GetTarih(kontrol._mpemlim2017_samandirali.pemliminfo.LimDate) & "  " & kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & CStr(kontrol._mpemlim2017_samandirali.pemliminfo.Level) & "   Su: " & kontrol._mpemlim2017_samandirali.pemliminfo.SuSicakligi & " C  Hava: " & kontrol._mpemlim2017_samandirali.pemliminfo.HavaSicakligi & " C   Aku: " & kontrol._mpemlim2017_samandirali.pemliminfo.Aku & " Volt" & vbCrLf)
                                    End If
                                    ' Stored only after the reading line has been written, so a
                                    ' failure above leaves the earlier KayitDatads in place.
                                    kontrol.ipdata.KayitDatads = kayitDosya
                                    ' Reports a clock mismatch when Now is more than 10 minutes
                                    ' from LimDate either way: LimDate 12:00 with Now 12:11
                                    ' reports, 12:10 does not. It is checked only on this
                                    ' text-file path.
                                    If Now.Ticks < kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.AddMinutes(-10).Ticks Or Now.Ticks > kontrol._mpemlim2017_samandirali.pemliminfo.LimDate.AddMinutes(10).Ticks Then kontrol.HataYenile("Limnigrafın tarihi bilgisayarınızla uyuşmamaktadır." & vbCrLf & "Eğerki tarih hatalı ise limnigraf kurulumu yaparak çözmeye çalışınız." & vbCrLf & "Hatanın tekrar etmesi halinde." & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                                Catch ex As Exception
                                    ' The error is logged with the device IP and the data-error
                                    ' message goes to HataYenile, but Isle carries on and still
                                    ' raises DurumEvent.
                                    genel.errlogadd("m2014-4-Şamandıralı_rev1 limnigraf iletişim " & kontrol._mpemlim2017_samandirali.ipdata.ip.ToString() & "  " & ex.ToString())
                                    kontrol.HataYenile("İletişim gerçekleşti fakat Limnigraf bilgilerinde hata algılandı." & vbCrLf & "Hatayı tekrar kurulum yaparak halledebilirsiniz." & vbCrLf & "Hatanın tekrar etmesi halinde." & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                                End Try
                            End If
                        End If
                        ' Raised only when the steps above finish without an exception reaching
                        ' the handler below.
                        If kontrol.DurumEvent IsNot Nothing Then kontrol.DurumEvent.Invoke(kontrol, True)
                    Catch ex As Exception
                        ' On failure only the two station labels are replaced by error text, other
                        ' labels set earlier in this call keep their values, and DurumEvent is not
                        ' raised.
                        genel.errlogadd("_mpemlim2017_samandirali limnigraf iletişim " & kontrol._mpemlim2017_samandirali.ipdata.ip.ToString() & "  " & ex.ToString())
                        kontrol.lblistasyonno.Content = "Err:Limnigraf Bilgileri Alındı."
                        kontrol.lblistasyonadi.Content = "Limnigraf bilgileri Tanımlanamadı."
                        kontrol.HataYenile("İletişim gerçekleşti fakat Limnigraf bilgilerinde hata algılandı." & vbCrLf & "Hatayı tekrar kurulum yaparak halledebilirsiniz." & vbCrLf & "Hatanın tekrar etmesi halinde." & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", True)
                    End Try
                End If
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Class
