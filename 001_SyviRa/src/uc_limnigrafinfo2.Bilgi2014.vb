' Applies one successful limnigraph reading to the hosting control: it fills the station, level
' and time labels, runs the level alarm, restarts or stops the connection timer, and then handles
' recording. Two processors follow the same steps, one reading `_mpemlim14` and the other
' `_mpemlim2014_2`, and each uses its `olay` and `kontrol` fields as event input and target
' control. The first appends each reading as a line in a text file. The second asks the device
' through `Lim_Sagim_Yap` for the records between the last one in its `.dat` file and the current
' minute. Both finish by raising `DurumEvent` with True, and `DosyaAdiParcasi` makes station and
' region names usable as file names.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class uc_limnigrafinfo2
    Inherits UserControl

    Partial Friend Class BilgiIslemci14

        Public Sub Isle()
            ' When the event reports an error, nothing is updated and `DurumEvent` is not raised.
            If Not olay._Error Then
                kontrol.isFirstConnected = True
                kontrol.lblistasyonno.Content = kontrol._mpemlim14.pemliminfo.StationNo & " - " & kontrol._mpemlim14.ipdata.ip
                kontrol.lblistasyonadi.Content = kontrol._mpemlim14.pemliminfo.StationName & " - " & kontrol._mpemlim14.pemliminfo.WaterName
                kontrol.lblseviye.Content = kontrol._mpemlim14.pemliminfo.Level
                kontrol.lbltarihsaat.Content = kontrol._mpemlim14.pemliminfo.LimDate.ToString()
                ' The alarm runs only when this setting is on. A level below `AlarmLevelMin` or
                ' above `AlarmLevelMax` starts the blinking timer. A level inside the range clears
                ' the background to a fully transparent brush (alpha 0) and stops the timer. For
                ' example, with Min 50 and Max 300, a level of 320 starts the alarm.
                If My.Settings.clientalarmseviyeaktif Then
                    Dim alarmVar As Boolean = False
                    If kontrol._mpemlim14.pemliminfo.AlarmLevelMin > kontrol._mpemlim14.pemliminfo.Level Then alarmVar = True
                    If kontrol._mpemlim14.pemliminfo.AlarmLevelMax < kontrol._mpemlim14.pemliminfo.Level Then alarmVar = True
                    If alarmVar Then
                        kontrol.dispatcheralarmTimer.Start()
                    Else
                        kontrol.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                        kontrol.dispatcheralarmTimer.Stop()
                    End If
                End If
                kontrol.lblmin.Content = "cm.   min,maks:  (" & kontrol._mpemlim14.pemliminfo.AlarmLevelMin & "~" & kontrol._mpemlim14.pemliminfo.AlarmLevelMax & ") "
                ' `ipdata.yenileme` decides whether the connection timer is rearmed for the next
                ' refresh or stopped.
                If CBool(kontrol.ipdata.yenileme) Then
                    kontrol.baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                Else
                    kontrol.baglantitimergorevi(TimerDurumlari.LimDurdur)
                End If
                ' Every call appends one "date time level" line. The header block is written only
                ' when the file does not exist yet, so it appears once, at the top.
                If My.Settings.serverautokayit Then
                    Try
                        If Not Directory.Exists(My.Settings.appklasoru) Then Directory.CreateDirectory(My.Settings.appklasoru)
                        ' `appklasoru` is joined directly to the file name, so it has to end with
                        ' a path separator.
                        Dim dosyaYolu As String = My.Settings.appklasoru & DosyaAdiParcasi(kontrol._mpemlim14.pemliminfo.StationNo) & "-" & DosyaAdiParcasi(kontrol._mpemlim14.pemliminfo.StationName) & ".txt"
                        If Not File.Exists(dosyaYolu) Then
                            Dim baslik As String = ""
                            baslik = baslik & "Dosya: " & dosyaYolu & vbCrLf
                            baslik = baslik & "Tarih: " & Now.ToString() & vbCrLf
                            baslik = baslik & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString() & vbCrLf
                            baslik = baslik & "İstasyon No: " & kontrol._mpemlim14.pemliminfo.StationNo & vbCrLf
                            baslik = baslik & "İstasyon Adı: " & kontrol._mpemlim14.pemliminfo.StationName & vbCrLf
                            baslik = baslik & "Suyun Adı: " & kontrol._mpemlim14.pemliminfo.WaterName & vbCrLf
                            baslik = baslik & "Lim Kayit Aralik: " & kontrol._mpemlim14.pemliminfo.RecordInterval.ToString() & vbCrLf
                            baslik &= vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                            File.AppendAllText(dosyaYolu, baslik)
                        End If
                        File.AppendAllText(dosyaYolu, genel.GetTarih(kontrol._mpemlim14.pemliminfo.LimDate) & "  " & kontrol._mpemlim14.pemliminfo.LimDate.ToLongTimeString() & "  " & kontrol._mpemlim14.pemliminfo.Level & vbCrLf)
                    Catch ex As Exception
                        genel.errlogadd("2014-1-2-3 limnigraf iletişim " & kontrol._mpemlim14.ipdata.ip.ToString() & "  " & kontrol._mpemlim14.pemliminfo.StationNo & "  " & ex.ToString())
                    End Try
                End If
                If kontrol.DurumEvent IsNot Nothing Then kontrol.DurumEvent.Invoke(kontrol, True)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The second processor works the same way but scales the level for the alarm and fetches
    ''' missing records from the device instead of writing each reading itself.
    ''' </summary>
    Friend Class BilgiIslemci2014_2
        Public olay As EventTipi
        Public kontrol As uc_limnigrafinfo2

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The copy constructor copies both fields. A Nothing argument leaves them unset.
        ''' </summary>
        Public Sub New(other As BilgiIslemci2014_2)
            If other IsNot Nothing Then
                olay = other.olay
                kontrol = other.kontrol
            End If
        End Sub

        Public Sub Isle()
            If Not olay._Error Then
                kontrol.isFirstConnected = True
                kontrol.lblistasyonno.Content = kontrol._mpemlim2014_2.pemliminfo.StationNo & " - " & kontrol._mpemlim2014_2.ipdata.ip
                kontrol.lblistasyonadi.Content = kontrol._mpemlim2014_2.pemliminfo.StationName & " - " & kontrol._mpemlim2014_2.pemliminfo.WaterName
                kontrol.lblseviye.Content = kontrol._mpemlim2014_2.pemliminfo.Level
                kontrol.lbltarihsaat.Content = kontrol._mpemlim2014_2.pemliminfo.LimDate.ToString()
                If CBool(kontrol._mpemlim2014_2.ipdata.clientmaksalarm) Then
                    Dim alarmVar As Boolean = False
                    ' The level is multiplied by 100 before it is compared with the limits. For
                    ' example, a level of 1.5 with a Max of 120 gives 150, which is above 120 and
                    ' raises the alarm.
                    If kontrol._mpemlim2014_2.pemliminfo.AlarmLevelMin > kontrol._mpemlim2014_2.pemliminfo.Level * 100.0F Then alarmVar = True
                    If kontrol._mpemlim2014_2.pemliminfo.AlarmLevelMax < kontrol._mpemlim2014_2.pemliminfo.Level * 100.0F Then alarmVar = True
                    If alarmVar Then
                        kontrol.dispatcheralarmTimer.Start()
                    Else
                        kontrol.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                        kontrol.dispatcheralarmTimer.Stop()
                    End If
                End If
                kontrol.lblmin.Content = "m.   min,maks:  (" & kontrol._mpemlim2014_2.pemliminfo.AlarmLevelMin & "~" & kontrol._mpemlim2014_2.pemliminfo.AlarmLevelMax & ") "
                If CBool(kontrol.ipdata.yenileme) Then
                    kontrol.baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                Else
                    kontrol.baglantitimergorevi(TimerDurumlari.LimDurdur)
                End If
                ' Exceptions thrown in this block, such as those from the `Substring` or `CInt`
                ' parsing, are not caught here.
                If CBool(kontrol._mpemlim2014_2.ipdata.otokayit) Then
                    Dim baslangic As String
                    Dim bitis As String
                    Dim siklik As String
                    Dim dosya As String
                    Dim klasor As String
                    Dim tarih As String
                    Dim baslangicDk As Integer
                    Dim bitisDk As Integer
                    Dim dosyaAdi As String
                    Dim sonDk As Integer
                    Dim simdiDk As Integer
                    Dim sonVeri As String
                    Dim dakika As Integer
                    Dim saat As Integer
                    Dim bitisSaati As String

                    ' Each region gets its own subfolder under `appklasoru`. The path is also
                    ' passed through `Invalidpathtemizle`.
                    klasor = My.Settings.appklasoru & "\" & DosyaAdiParcasi(kontrol._mpemlim2014_2.pemliminfo.Bolge) & "\"
                    If Not Directory.Exists(klasor) Then Directory.CreateDirectory(klasor)
                    dosya = klasor & DosyaAdiParcasi(kontrol._mpemlim2014_2.pemliminfo.Bolge) & "-" & DosyaAdiParcasi(kontrol._mpemlim2014_2.pemliminfo.StationName) & "_KOT.dat"
                    dosya = genel.Invalidpathtemizle(dosya)
                    ' The end time is one minute before now. The `Substring` parsing below expects
                    ' it in "HH:mm" form, so 09:15 becomes 9*60+15 = 555 minutes.
                    bitis = Now.AddMinutes(-1).ToShortTimeString()
                    siklik = kontrol._mpemlim2014_2.ipdata.otokayitsiklik
                    ' With no file yet, the fetch starts at 00:00. For a one-minute interval it is
                    ' capped at 08:00 (480 minutes) when the end lies later. For example, an end
                    ' of 10:30 (630 minutes) requests 00:00–08:00 only.
                    If Not File.Exists(dosya) Then
                        baslangic = "00:00"
                        baslangicDk = CInt(baslangic.Substring(0, 2)) * 60 + CInt(baslangic.Substring(3, 2))
                        bitisDk = CInt(bitis.Substring(0, 2)) * 60 + CInt(bitis.Substring(3, 2))
                        If CDbl(siklik) = 1 Then
                            If bitisDk > 480 Then
                                kontrol._mpemlim2014_2.Lim_Sagim_Yap("", baslangic, "08:00", siklik, kontrol._mpemlim2014_2.pemliminfo.LimDate.ToShortDateString())
                            Else
                                kontrol._mpemlim2014_2.Lim_Sagim_Yap("", baslangic, bitis, siklik, kontrol._mpemlim2014_2.pemliminfo.LimDate.ToShortDateString())
                            End If
                        Else
                            kontrol._mpemlim2014_2.Lim_Sagim_Yap("", baslangic, bitis, siklik, kontrol._mpemlim2014_2.pemliminfo.LimDate.ToShortDateString())
                        End If
                    Else
                        sonVeri = ""
                        ' The last stored line must start with a 10-character date, with the
                        ' "HH:mm" time of the last record at offset 12.
                        sonVeri = kontrol.sondatasor(dosya)
                        baslangic = sonVeri.Substring(12, 5)
                        tarih = sonVeri.Substring(0, 10)
                        sonDk = CInt(baslangic.Substring(0, 2)) * 60 + CInt(baslangic.Substring(3, 2))
                        simdiDk = CInt(bitis.Substring(0, 2)) * 60 + CInt(bitis.Substring(3, 2))
                        dosyaAdi = ""
                        ' If the last record is from today, fetching continues from it up to the
                        ' end time.
                        If tarih = Now.ToShortDateString() Then
                            dosyaAdi = ""
                            tarih = Now.ToShortDateString()
                        ElseIf tarih = Now.AddDays(-1).ToShortDateString() Then
                            dosyaAdi = ""
                            If sonDk + CDbl(siklik) >= 1440 Then
                                sonDk = 0
                                tarih = Now.ToShortDateString()
                            Else
                                simdiDk = 1439
                                bitis = "23:59"
                            End If
                        Else
                            ' For an older last record, a name is built from the characters at
                            ' positions 2, 3, 5, 6, 8 and 9 of `tarih`, followed by station number
                            ' characters 0, 1, ".", 3, 4 and 5. Each date character is parsed as a
                            ' digit and turned back into its character by adding 48. A non-digit
                            ' or a short string throws, and the empty catch keeps only what was
                            ' appended before the failure.
                            Try
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(2, 1)) + 48)
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(3, 1)) + 48)
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(5, 1)) + 48)
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(6, 1)) + 48)
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(8, 1)) + 48)
                                dosyaAdi &= Convert.ToChar(CInt(tarih.Substring(9, 1)) + 48)
                                dosyaAdi &= kontrol._mpemlim2014_2.pemliminfo.StationNo(0)
                                dosyaAdi &= kontrol._mpemlim2014_2.pemliminfo.StationNo(1)
                                dosyaAdi &= "."
                                dosyaAdi &= kontrol._mpemlim2014_2.pemliminfo.StationNo(3)
                                dosyaAdi &= kontrol._mpemlim2014_2.pemliminfo.StationNo(4)
                                dosyaAdi &= kontrol._mpemlim2014_2.pemliminfo.StationNo(5)
                            Catch ex As Exception
                            End Try
                        End If
                        ' The start minute is rebuilt as "HH:mm". For example, 75 becomes "01:15".
                        baslangic = Format(sonDk \ 60, "00") & ":" & Format(sonDk Mod 60, "00")
                        If CDbl(siklik) = 1 Then
                            ' A one-minute fetch covers at most 480 minutes. For example, with the
                            ' last record at 600 (10:00) and now at 1200, the gap is 600, so the
                            ' end becomes 600 + 480 = 1080, that is "18:00". The zero padding
                            ' keeps the string in "HH:mm" form.
                            If simdiDk - sonDk < 480 Then
                                kontrol._mpemlim2014_2.Lim_Sagim_Yap(dosyaAdi, baslangic, bitis, siklik, tarih)
                            Else
                                saat = (sonDk + 480) \ 60
                                dakika = (sonDk + 480) Mod 60
                                bitisSaati = ""
                                If saat < 10 Then bitisSaati &= "0"
                                bitisSaati = bitisSaati & saat & ":"
                                If dakika < 10 Then bitisSaati &= "0"
                                bitisSaati = bitisSaati & dakika & ""
                                kontrol._mpemlim2014_2.Lim_Sagim_Yap(dosyaAdi, baslangic, bitisSaati, siklik, tarih)
                            End If
                        Else
                            ' For other intervals, a fetch is made only once at least one full
                            ' interval has passed. For example, with the last record at 600, an
                            ' interval of 15 and now at 620, 615 < 620, so records are requested.
                            If sonDk + CDbl(siklik) < simdiDk Then kontrol._mpemlim2014_2.Lim_Sagim_Yap(dosyaAdi, baslangic, bitis, siklik, tarih)
                        End If
                    End If
                End If
                If kontrol.DurumEvent IsNot Nothing Then kontrol.DurumEvent.Invoke(kontrol, True)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Replaces every character that is invalid in a file name with an underscore. A name made only
    ''' of dots, such as "..", becomes all underscores so that it cannot resolve to a relative
    ''' directory. Nothing is returned unchanged and an empty string stays empty.
    ''' </summary>
    Private Shared Function DosyaAdiParcasi(ad As String) As String
        If ad Is Nothing Then Return ad
        Dim parca As String = ad
        For Each c As Char In Path.GetInvalidFileNameChars()
            parca = parca.Replace(c, "_"c)
        Next
        If parca.Length > 0 AndAlso parca.Trim("."c).Length = 0 Then parca = parca.Replace("."c, "_"c)
        Return parca
    End Function

    Partial Friend Class q
        Public olay As EventTipi
        Public kontrol As uc_limnigrafinfo2

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The copy constructor copies `olay` and `kontrol` from `other`. A Nothing argument leaves
        ''' both fields unset.
        ''' </summary>
        Public Sub New(other As q)
            If other IsNot Nothing Then
                olay = other.olay
                kontrol = other.kontrol
            End If
        End Sub
    End Class

End Class
