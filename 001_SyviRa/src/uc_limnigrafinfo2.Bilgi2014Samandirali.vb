' Updates a uc_limnigrafinfo2 control's station display after a reading arrives and, optionally,
' logs that reading to disk. Isle reads the station data held in the control's
' _mpemlim2014_4_samandirali object and writes it to the labels. It uses the control's ipdata
' flags to start or stop the alarm and connection timers. When automatic recording is on, it
' appends the reading to a per-station instant file and decides whether to call Lim_Sagim_Yap_Yeni
' for a date and time range. The nested class u holds the same olay and kontrol pair and can be
' copied from another instance.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class uc_limnigrafinfo2
    Inherits UserControl

    Partial Friend Class BilgiIslemci2014Samandirali
        ''' <summary>
        ''' Supplies the _Error flag that decides whether Isle does anything. If it is Nothing,
        ''' reading the flag throws, the outermost Catch swallows the exception, and nothing
        ''' happens.
        ''' </summary>
        Public olay As EventTipi
        ''' <summary>
        ''' The control whose labels, timers, settings and event Isle uses. It must be set before
        ''' Isle is called.
        ''' </summary>
        Public kontrol As uc_limnigrafinfo2

        ''' <summary>
        ''' Runs once per received reading. Failures in the file logging are caught by their own
        ''' handler, so the labels and DurumEvent still go ahead. Any other failure logs the error
        ''' and writes error text into the two top labels.
        ''' </summary>
        Public Sub Isle()
            Dim debi As Single
            Dim alarmVar As Boolean
            Dim anlikDosya, kayitDosya, bitisSaati, siklik, baslik, sonData As String
            Dim baslangicTarihi As Date
            Dim dosyaAdi As String
            Try
                ' Nothing below runs when olay._Error is set, so the labels, alarm, timers, logs and
                ' DurumEvent keep their previous state.
                If Not olay._Error Then
                    Try
                        ' Set before any label is touched, so it stays True even if a later step
                        ' throws.
                        kontrol.isFirstConnected = True
                        kontrol.lblistasyonno.Content = kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & " - " & kontrol._mpemlim2014_4_samandirali.ipdata.ip
                        kontrol.lblistasyonadi.Content = kontrol._mpemlim2014_4_samandirali.pemliminfo.StationName & " - " & kontrol._mpemlim2014_4_samandirali.pemliminfo.WaterName
                        kontrol.lbltarihsaat.Content = kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToString()
                        kontrol.lblseviye.Content = kontrol._mpemlim2014_4_samandirali.pemliminfo.Level.ToString()
                        ' The alarm check runs only when clientmaksalarm is on. When it is off,
                        ' the timer and background keep whatever state they already had.
                        If CBool(kontrol.ipdata.clientmaksalarm) Then
                            alarmVar = False
                            ' Level is scaled by 100 before it is compared with both limits. For
                            ' example, with Level 1.5 the value is 150: limits of 100 and 200 give
                            ' no alarm, while Level 2.3 (230) exceeds a maximum of 200 and starts
                            ' the alarm timer.
                            If kontrol._mpemlim2014_4_samandirali.pemliminfo.AlarmLevelMin > kontrol._mpemlim2014_4_samandirali.pemliminfo.Level * 100 Then alarmVar = True
                            If kontrol._mpemlim2014_4_samandirali.pemliminfo.AlarmLevelMax < kontrol._mpemlim2014_4_samandirali.pemliminfo.Level * 100 Then alarmVar = True
                            If alarmVar Then
                                kontrol.dispatcheralarmTimer.Start()
                            Else
                                ' An alpha of 0 makes the background fully transparent, clearing
                                ' any colour the alarm may have left behind.
                                kontrol.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                                kontrol.dispatcheralarmTimer.Stop()
                            End If
                        End If
                        ' The level is passed in hundredths, rounded by CInt. For example, 1.234
                        ' becomes 123.
                        debi = genel.Get_Debi(kontrol.ipdata.debiakimdosyasi, CInt(kontrol._mpemlim2014_4_samandirali.pemliminfo.Level * 100))
                        ' The limits are shown as stored, unscaled, next to the flow value
                        ' returned above.
                        kontrol.lblmin.Content = "m. Debi " & debi.ToString() & " m3/sn. min,maks: (" & kontrol._mpemlim2014_4_samandirali.pemliminfo.AlarmLevelMin & "~" & kontrol._mpemlim2014_4_samandirali.pemliminfo.AlarmLevelMax & ")"
                        ' The yenileme flag chooses between starting the refresh timer mode and
                        ' stopping it.
                        If CBool(kontrol.ipdata.yenileme) Then
                            kontrol.baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                        Else
                            kontrol.baglantitimergorevi(TimerDurumlari.LimDurdur)
                        End If
                        If CBool(kontrol.ipdata.otokayit) Then
                            anlikDosya = ""
                            kayitDosya = ""
                            Try
                                ' Both folders are created on demand so that the appends below
                                ' never hit a missing directory.
                                If Not Directory.Exists(My.Settings.appklasoru) Then Directory.CreateDirectory(My.Settings.appklasoru)
                                If Not Directory.Exists(My.Settings.appklasoru & "\AnlikData\") Then Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                                ' An empty format is written back as "0", so later readings see
                                ' "0" directly.
                                If kontrol.ipdata.limnigrafdatakayitformat = "" Then kontrol.ipdata.limnigrafdatakayitformat = "0"
                                If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                    anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationName & ".txt"
                                    kayitDosya = My.Settings.appklasoru & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                    anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationName & ".txt"
                                    kayitDosya = My.Settings.appklasoru & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                    anlikDosya = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & "-" & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationName & ".txt"
                                    kayitDosya = My.Settings.appklasoru & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                                End If
                                ' Both paths are passed through Invalidpathtemizle because they
                                ' contain the station name and number.
                                anlikDosya = genel.Invalidpathtemizle(anlikDosya)
                                kayitDosya = genel.Invalidpathtemizle(kayitDosya)
                                ' The header is written only when the instant file does not exist
                                ' yet. AppendAllText then creates the file, so each file gets its
                                ' header once.
                                If Not File.Exists(anlikDosya) Then
                                    baslik = ""
                                    baslik = baslik & "Dosya: " & anlikDosya & vbCrLf
                                    baslik = baslik & "Tarih: " & Now.ToString() & vbCrLf
                                    baslik = baslik & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString() & vbCrLf
                                    baslik = baslik & "İstasyon No: " & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo & vbCrLf
                                    baslik = baslik & "İstasyon Adı: " & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationName & vbCrLf
                                    baslik = baslik & "Suyun Adı: " & kontrol._mpemlim2014_4_samandirali.pemliminfo.WaterName & vbCrLf
                                    ' The record interval is converted with VelrerixLim.getdk
                                    ' before it is written into the header.
                                    baslik = baslik & "Lim Kayit Aralik: " & VelrerixLim.getdk(kontrol._mpemlim2014_4_samandirali.pemliminfo.RecordInterval).ToString() & vbCrLf
                                    If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                        baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                        baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                    ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                        baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                    End If
                                    File.AppendAllText(anlikDosya, baslik)
                                End If
                                ' End time for a first pull: one minute before the reading's time.
                                ' A reading at 10:30 gives "10:29", in the current culture's short
                                ' time format.
                                bitisSaati = kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString()
                                siklik = kontrol._mpemlim2014_4_samandirali.ipdata.otokayitsiklik
                                ' Minutes since midnight must be above 15 and below 1425, so only
                                ' readings from 00:16 to 23:44 can trigger a pull. A reading at
                                ' 00:15 gives 15 and is skipped; one at 23:45 gives 1425 and is
                                ' skipped too.
                                If (kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.Minute < 1425) And (kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.Hour * 60 + kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.Minute > 15) Then
                                    If Not File.Exists(kayitDosya) Then
                                        ' With no record file yet, the pull covers the reading's
                                        ' date from "00:00" to bitisSaati, with an empty file
                                        ' name.
                                        kontrol._mpemlim2014_4_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", bitisSaati, siklik, kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString())
                                    Else
                                        ' sondatasor3 is tried first and sondatasor4 only when it
                                        ' returns an empty string. If both are empty, the start
                                        ' falls back to midnight of the reading's date.
                                        sonData = kontrol.sondatasor3(kayitDosya)
                                        If sonData = "" Then
                                            sonData = kontrol.sondatasor4(kayitDosya)
                                            If sonData = "" Then
                                                baslangicTarihi = CDate(kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() & " 00:00:00")
                                            Else
                                                Try
                                                    ' Uses the first ten characters as a date. If they
                                                    ' cannot be parsed, or the string is shorter, the
                                                    ' Catch falls back to midnight of the reading's
                                                    ' date.
                                                    baslangicTarihi = CDate(sonData.Substring(0, 10) & " 00:00:00")
                                                Catch tarihHata As Exception
                                                    baslangicTarihi = CDate(kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() & " 00:00:00")
                                                End Try
                                            End If
                                        Else
                                            ' A result containing "Min" holds its date in the ten
                                            ' characters starting at index 5, and the start moves
                                            ' to the following day. Otherwise, the date is in the
                                            ' first ten characters.
                                            If sonData.IndexOf("Min") <> -1 Then
                                                baslangicTarihi = CDate(sonData.Substring(5, 10) & " 00:00:00").AddDays(1)
                                            Else
                                                baslangicTarihi = CDate(sonData.Substring(0, 10) & " 00:00:00")
                                            End If
                                        End If
                                        ' A pull happens only when the start plus two intervals is
                                        ' still before the reading. For example, with
                                        ' otokayitsiklik "15" and a start at midnight, the reading
                                        ' must be later than 00:30.
                                        If baslangicTarihi.AddMinutes(CDbl(kontrol._mpemlim2014_4_samandirali.ipdata.otokayitsiklik) * 2).Ticks < kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.Ticks Then
                                            ' If the start lies on an earlier day, that day is
                                            ' pulled up to "23:59:00" under an explicit file name.
                                            ' Otherwise, the range ends at the reading's own time.
                                            If baslangicTarihi.ToShortDateString() <> kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() Then
                                                dosyaAdi = ""
                                                ' The name is built as the year's last two digits, a
                                                ' two-digit month and a two-digit day. For example,
                                                ' month 3 gives "03" and day 12 gives "12".
                                                dosyaAdi = baslangicTarihi.Year.ToString().Substring(2)
                                                If baslangicTarihi.Month < 10 Then
                                                    dosyaAdi = dosyaAdi & "0" & baslangicTarihi.Month.ToString()
                                                Else
                                                    dosyaAdi = dosyaAdi & baslangicTarihi.Month.ToString()
                                                End If
                                                If baslangicTarihi.Day < 10 Then
                                                    dosyaAdi = dosyaAdi & "0" & baslangicTarihi.Day.ToString()
                                                Else
                                                    dosyaAdi = dosyaAdi & baslangicTarihi.Day.ToString()
                                                End If
                                                ' Appends the first two characters of StationNo, a
                                                ' dot, and the three characters starting at index 3.
                                                ' For "12-345" that yields "12.345".
                                                dosyaAdi = dosyaAdi & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo.Substring(0, 2) & "." & kontrol._mpemlim2014_4_samandirali.pemliminfo.StationNo.Substring(3, 3)
                                                kontrol._mpemlim2014_4_samandirali.Lim_Sagim_Yap_Yeni(dosyaAdi, baslangicTarihi.ToShortTimeString(), "23:59:00", siklik, baslangicTarihi.ToShortDateString())
                                            Else
                                                kontrol._mpemlim2014_4_samandirali.Lim_Sagim_Yap_Yeni("", baslangicTarihi.ToShortTimeString(), kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortTimeString(), siklik, baslangicTarihi.ToShortDateString())
                                            End If
                                        End If
                                    End If
                                End If
                                ' The reading is appended on every call, whether or not a pull
                                ' happened above. Format "0" writes the level times 100, rounded
                                ' by CInt.
                                If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                    File.AppendAllText(anlikDosya, kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() & "  " & kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & CInt(kontrol._mpemlim2014_4_samandirali.pemliminfo.Level * 100) & vbCrLf)
                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                    ' The level is formatted with two decimals and any dot is
                                    ' replaced by a comma, so 1.5 is written as "1,50". Format "0"
                                    ' writes it in whole centimetres, as its header says.
                                    File.AppendAllText(anlikDosya, kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() & "  " & kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & String.Format("{0:0.00}", kontrol._mpemlim2014_4_samandirali.pemliminfo.Level).Replace(".", ",") & vbCrLf)
                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                                    ' Formats "1" and "2" write the same line.
                                    File.AppendAllText(anlikDosya, kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToShortDateString() & "  " & kontrol._mpemlim2014_4_samandirali.pemliminfo.LimDate.ToLongTimeString() & "   " & String.Format("{0:0.00}", kontrol._mpemlim2014_4_samandirali.pemliminfo.Level).Replace(".", ",") & vbCrLf)
                                End If
                                ' Reached only when every logging step succeeded, so a failed
                                ' write leaves the previous path in KayitDatads.
                                kontrol.ipdata.KayitDatads = kayitDosya
                            Catch kayitHata As Exception
                                ' Errors in logging are only recorded here. The labels set above
                                ' stay, and DurumEvent is still raised.
                                genel.errlogadd("m2014-4-Şamandıralı limnigraf iletişim " & kontrol._mpemlim2014_4_samandirali.ipdata.ip.ToString() & "  " & kayitHata.ToString())
                            End Try
                        End If
                        ' The handler is copied to a local before the check so that the null test
                        ' and the call use the same delegate. It is raised with True only on this
                        ' success path.
                        Dim durumHandler As DurumEventHandler = kontrol.DurumEvent
                        If durumHandler IsNot Nothing Then durumHandler.Invoke(kontrol, True)
                    Catch hata As Exception
                        genel.errlogadd("m2014-4-Şamandıralı limnigraf iletişim " & kontrol._mpemlim2014_4_samandirali.ipdata.ip.ToString() & "  " & hata.ToString())
                        ' These texts replace the station number and name labels, so the display
                        ' shows the failure instead of stale data.
                        kontrol.lblistasyonno.Content = "Err:Limnigraf Bilgileri Alındı."
                        kontrol.lblistasyonadi.Content = "Tanımlanamadı."
                    End Try
                End If
            Catch genelHata As Exception
            End Try
        End Sub
    End Class

    Partial Friend Class u
        ''' <summary>
        ''' Holds the same pair of fields as the processing class above, without any processing of
        ''' its own.
        ''' </summary>
        Public olay As EventTipi
        Public kontrol As uc_limnigrafinfo2

        <DebuggerNonUserCode>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies both fields. A Nothing argument leaves olay and kontrol as Nothing.
        ''' </summary>
        <DebuggerNonUserCode>
        Public Sub New(other As uc_limnigrafinfo2.u)
            If other IsNot Nothing Then
                olay = other.olay
                kontrol = other.kontrol
            End If
        End Sub
    End Class
End Class
