' Turns events from a 2008-model level recorder into screen updates and text files for the
' uc_limnigrafinfo2 control. BilgiIslemci08 handles a live reading. It fills the labels, drives
' the alarm timer and shows the flow. With auto-save on, it also appends the reading to a
' per-station instant file and uses the last line of the station record file to decide whether to
' request a download through GetSagim. SagimIslemci08 takes the downloaded bytes, splits them into
' day records with genel.DataCikar, and appends to that record file each eligible past day with
' its Ort, Max and Min lines, plus today's slots up to the current one. Both read the file's last
' entry with sondatasor3 and fall back to sondatasor4, so each append builds on what earlier calls
' wrote. Both expect their public event and control fields to be set before Isle is called.
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    Partial Friend Class BilgiIslemci08
        ''' <summary>
        ''' The info event. Only its _Error flag is read here; every value shown comes from the
        ''' control's _mpemlim08.
        ''' </summary>
        Public olay As EventTipi
        ''' <summary>
        ''' The owning control, whose labels, timers, ipdata settings and _mpemlim08 reading this
        ''' class reads and writes.
        ''' </summary>
        Public kontrol As uc_limnigrafinfo2

        ''' <summary>
        ''' Applies one reading to the screen and the files. An exception outside the inner file
        ''' block is swallowed by the outer Try, so a bad reading can leave the labels partly
        ''' updated, and DurumEvent is then not raised.
        ''' </summary>
        Sub Isle()

            Try
                ' A failed event changes nothing: the labels, alarm, files and DurumEvent are all
                ' left alone.
                If olay._Error = False Then
                    kontrol.isFirstConnected = True
                    kontrol.lblistasyonno.Content = kontrol._mpemlim08.StationNo & " - " & kontrol._mpemlim08.ipadress
                    kontrol.lblistasyonadi.Content = kontrol._mpemlim08.StationName & " - " & kontrol._mpemlim08.WaterName

                    kontrol.lblseviye.Content = kontrol._mpemlim08.Level
                    kontrol.lbltarihsaat.Content = kontrol._mpemlim08.LimDate.ToString
                    ' The range check runs only when clientmaksalarm is on; with it off, the alarm
                    ' timer keeps whatever state it had.
                    If kontrol.ipdata.clientmaksalarm = True Then


                        Dim tut As Boolean = False
                        ' tut becomes True only when the level is strictly below the minimum or
                        ' strictly above the maximum, so a level equal to a limit counts as
                        ' normal. Example: with limits 50 and 300, a level of 300 stays normal and
                        ' 301 starts the timer.
                        If kontrol._mpemlim08.AlarmLevelMin > kontrol._mpemlim08.Level Then
                            tut = True
                        End If

                        If kontrol._mpemlim08.AlarmLevelMax < kontrol._mpemlim08.Level Then
                            tut = True
                        End If

                        If tut = True Then
                            kontrol.dispatcheralarmTimer.Start()
                        Else
                            ' Back in range, the background is set to fully transparent and the
                            ' alarm timer is stopped, so the alarm clears on the next normal
                            ' reading.
                            kontrol.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                            kontrol.dispatcheralarmTimer.Stop()

                        End If


                    End If

                    Dim debii As Single
                    ' CInt rounds the level to an Integer, with halves going to the even number,
                    ' before the flow is looked up from the file named in debiakimdosyasi.
                    debii = genel.Get_Debi(kontrol.ipdata.debiakimdosyasi, CInt(kontrol._mpemlim08.Level))
                    kontrol.lblmin.Content = "cm. Debi " & debii.ToString & " m3/sn," & " min,maks: (" & kontrol._mpemlim08.AlarmLevelMin & "~" & kontrol._mpemlim08.AlarmLevelMax & ")"

                    ' With yenileme on, each successful reading asks baglantitimergorevi to start
                    ' the refresh timer task.
                    If kontrol.ipdata.yenileme = True Then
                        kontrol.baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                    End If


                    If kontrol.ipdata.otokayit = True Then
                        ' datasaat is the per-reading file under AnlikData. anlikdatafilepth is
                        ' the station record file, built from the same expression that
                        ' SagimIslemci08 uses.
                        Dim datasaat As String = ""
                        Dim anlikdatafilepth As String = ""


                        Try
                            ' Both folders are created on demand so the appends below can run on a
                            ' machine where they do not exist yet.
                            If Directory.Exists(My.Settings.appklasoru) = False Then
                                Directory.CreateDirectory(My.Settings.appklasoru)
                            End If
                            If Directory.Exists(My.Settings.appklasoru & "\AnlikData\") = False Then
                                Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                            End If

                            ' Formats "0" and "1" build the same two paths; any other value leaves
                            ' both paths empty.
                            If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                datasaat = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim08.StationNo & "-" & kontrol._mpemlim08.StationName & ".txt"
                                anlikdatafilepth = My.Settings.appklasoru & kontrol._mpemlim08.StationNo & ".txt"
                            ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                datasaat = My.Settings.appklasoru & "\AnlikData\" & kontrol._mpemlim08.StationNo & "-" & kontrol._mpemlim08.StationName & ".txt"
                                anlikdatafilepth = My.Settings.appklasoru & kontrol._mpemlim08.StationNo & ".txt"
                            End If
                            datasaat = genel.Invalidpathtemizle(datasaat)
                            kontrol.ipdata.AnlikDatads = datasaat

                            anlikdatafilepth = genel.Invalidpathtemizle(anlikdatafilepth)

                            ' From this line on, an empty format counts as "0", both for the
                            ' header and for the append below.
                            If kontrol.ipdata.limnigrafdatakayitformat = "" Then kontrol.ipdata.limnigrafdatakayitformat = "0"
                            'anlik data kayit
                            If IO.File.Exists(datasaat) = False Then
                                ' A new instant file gets a header once. Its column title says cm
                                ' for format "0" and m for format "1", matching how each branch
                                ' below writes the level.
                                Dim giristext As String = ""
                                giristext = giristext & "Dosya: " & datasaat & vbCrLf
                                giristext = giristext & "Tarih: " & Now.ToString & vbCrLf
                                giristext = giristext & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbCrLf
                                giristext = giristext & "İstasyon No: " & kontrol._mpemlim08.StationNo & vbCrLf
                                giristext = giristext & "İstasyon Adı: " & kontrol._mpemlim08.StationName & vbCrLf
                                giristext = giristext & "Suyun Adı: " & kontrol._mpemlim08.WaterName & vbCrLf
                                giristext = giristext & "Lim Kayit Aralik: " & VelrerixLim.getdk(kontrol._mpemlim08.RecordInterval).ToString & vbCrLf

                                If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                    giristext = giristext & vbCrLf & "TARIH       SAAT      SEVIYE(cm)  " & vbCrLf
                                ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                    giristext = giristext & vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                                End If

                                ' A failed header write is ignored. The reading append below still
                                ' runs, and AppendAllText then creates the file without a header.
                                Try
                                    File.AppendAllText(datasaat, giristext)
                                Catch ex As Exception

                                End Try


                            End If
                            'anlik data kayit

                            If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                                ' Format "0" writes the level unscaled, in cm, next to the
                                ' reading's date and long time.
                                File.AppendAllText(datasaat, genel.GetTarih(kontrol._mpemlim08.LimDate) & "  " & kontrol._mpemlim08.LimDate.ToLongTimeString & "   " & kontrol._mpemlim08.Level & vbCrLf)

                                ' Format "0" calls GetSagim with sagimson + 2 in three cases: the
                                ' record file is missing, the tail from sondatasor2 lacks the day
                                ' before the reading, or reading that tail throws. Example: for a
                                ' reading dated the 15th, a tail with no entry for the 14th
                                ' triggers the request.
                                If IO.File.Exists(anlikdatafilepth) = False Then
                                    kontrol._mpemlim08.GetSagim(kontrol._mpemlim08.sagimson + 2, kontrol._mpemlim08.sagimson + 2)
                                Else
                                    Dim leventielk As String
                                    Try
                                        leventielk = kontrol.sondatasor2(anlikdatafilepth)
                                        If leventielk.IndexOf(genel.GetTarih(kontrol._mpemlim08.LimDate.AddDays(-1))) = -1 Then
                                            kontrol._mpemlim08.GetSagim(kontrol._mpemlim08.sagimson + 2, kontrol._mpemlim08.sagimson + 2)
                                        End If

                                    Catch ex As Exception
                                        kontrol._mpemlim08.GetSagim(kontrol._mpemlim08.sagimson + 2, kontrol._mpemlim08.sagimson + 2)
                                    End Try

                                End If

                                ' KayitDatads is set to the record path even when no download was
                                ' requested.
                                kontrol.ipdata.KayitDatads = anlikdatafilepth

                            ElseIf kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                                Dim leventy As String

                                ' Format "1" calls GetSagim with sagimson + 3 when the record file
                                ' is missing, or when its last timed entry is more than two record
                                ' intervals older than this reading.
                                If IO.File.Exists(anlikdatafilepth) = False Then
                                    kontrol._mpemlim08.GetSagim(kontrol._mpemlim08.sagimson + 3, kontrol._mpemlim08.sagimson + 3)
                                Else
                                    leventy = kontrol.sondatasor3(anlikdatafilepth)
                                    Dim saatilk As Date
                                    Try
                                        ' An empty sondatasor3 result falls back to sondatasor4.
                                        ' If both are empty, the reading day's midnight is used,
                                        ' so any reading later than midnight plus two intervals
                                        ' triggers a download.
                                        If leventy = "" Then
                                            leventy = kontrol.sondatasor4(anlikdatafilepth)
                                            If leventy = "" Then
                                                saatilk = CDate(genel.GetTarih(kontrol._mpemlim08.LimDate) & " 00:00:00")
                                            Else
                                                'ortalama bilgisinderse kapat
                                                Try
                                                    ' The date is taken from the first 10 characters and
                                                    ' the time from the 11 characters starting at index
                                                    ' 11, which drops one of the separating spaces so
                                                    ' CDate gets a single date-time string.
                                                    saatilk = CDate(leventy.Substring(0, 10) & leventy.Substring(11, 11))
                                                Catch ex As Exception
                                                    saatilk = CDate(genel.GetTarih(kontrol._mpemlim08.LimDate) & " 00:00:00")
                                                End Try


                                            End If
                                        Else
                                            ' A last line holding "Min" closes a downloaded day,
                                            ' so timing starts again at midnight of the reading's
                                            ' day.
                                            If leventy.IndexOf("Min") <> -1 Then
                                                saatilk = CDate(genel.GetTarih(kontrol._mpemlim08.LimDate) & " 00:00:00")
                                            Else
                                                saatilk = CDate(leventy.Substring(0, 10) & leventy.Substring(11, 11))
                                            End If

                                        End If
                                    Catch ex As Exception
                                        ' Any parse failure also falls back to midnight, here
                                        ' built with ToShortDateString instead of GetTarih.
                                        saatilk = CDate(kontrol._mpemlim08.LimDate.ToShortDateString & " 00:00:00")
                                    End Try

                                    ' Example: with interval 10 and a last entry at 08:00, the
                                    ' limit is 08:20. A reading at 08:25 therefore requests a
                                    ' download, and one at 08:15 does not.
                                    If saatilk.AddMinutes(VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval) * 2).Ticks < kontrol._mpemlim08.LimDate.Ticks Then

                                        kontrol._mpemlim08.GetSagim(kontrol._mpemlim08.sagimson + 3, kontrol._mpemlim08.sagimson + 3)

                                    End If

                                End If

                                ' Format "1" writes the level in metres with two decimals. Replace
                                ' turns a dot from the format into a comma, so 1234 cm becomes
                                ' 12,34.
                                File.AppendAllText(datasaat, genel.GetTarih(kontrol._mpemlim08.LimDate) & "  " & kontrol._mpemlim08.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", (kontrol._mpemlim08.Level / 100)).Replace(".", ",") & vbCrLf)
                                kontrol.ipdata.KayitDatads = anlikdatafilepth
                            End If

                        Catch ex As Exception
                            ' File errors in either format are logged with the device address and
                            ' do not prevent DurumEvent from being raised.
                            genel.errlogadd("2008 model limnigraf Iletisim " & kontrol._mpemlim08.ipadress.ToString & "  " & ex.ToString)
                        End Try

                    End If
                    ' DurumEvent is raised with True after every successful reading, whether or
                    ' not the file block succeeded.
                    If kontrol.DurumEvent IsNot Nothing Then kontrol.DurumEvent.Invoke(kontrol, True)

                End If
            Catch ex As Exception

            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Writes a downloaded batch of day records into the station record file, appending only what
    ''' comes after the file's last entry.
    ''' </summary>
    Friend Class SagimIslemci08
        ''' <summary>
        ''' The download event. Only its bytes are used, and a batch of Nothing makes Isle do
        ''' nothing.
        ''' </summary>
        Public olay As SagimEventTipi
        Public kontrol As uc_limnigrafinfo2

        Sub Isle()


            If olay.bytes IsNot Nothing Then
                Try
                    Dim table As New List(Of SutanimClass)
                    ' DataCikar turns the raw bytes into SutanimClass records. Each has a Tarih,
                    ' SaatlikVeri entries, and Seviye, maximum and minimum values with their
                    ' times.
                    table = genel.DataCikar(olay.bytes, 0)
                    Dim kaytdspath As String = ""

                    If Directory.Exists(My.Settings.appklasoru) = False Then
                        Directory.CreateDirectory(My.Settings.appklasoru)
                    End If
                    ' Formats "0", "1" and "2" all map to the same file; any other format leaves
                    ' the path empty.
                    If kontrol.ipdata.limnigrafdatakayitformat = "0" Then
                        kaytdspath = My.Settings.appklasoru & kontrol._mpemlim08.StationNo & ".txt"
                    End If
                    If kontrol.ipdata.limnigrafdatakayitformat = "1" Then
                        kaytdspath = My.Settings.appklasoru & kontrol._mpemlim08.StationNo & ".txt"
                    End If
                    If kontrol.ipdata.limnigrafdatakayitformat = "2" Then
                        kaytdspath = My.Settings.appklasoru & kontrol._mpemlim08.StationNo & ".txt"
                    End If
                    kaytdspath = genel.Invalidpathtemizle(kaytdspath)
                    ' The header always uses the metre title, because this class writes every
                    ' level divided by 100.
                    If IO.File.Exists(kaytdspath) = False Then
                        Dim giristext As String = ""
                        giristext = giristext & "Dosya: " & kaytdspath & vbCrLf
                        giristext = giristext & "Tarih: " & Now.ToString & vbCrLf
                        giristext = giristext & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbCrLf
                        giristext = giristext & "İstasyon No: " & kontrol._mpemlim08.StationNo & vbCrLf
                        giristext = giristext & "İstasyon Adı: " & kontrol._mpemlim08.StationName & vbCrLf
                        giristext = giristext & "Suyun Adı: " & kontrol._mpemlim08.WaterName & vbCrLf
                        giristext = giristext & "Lim Kayit Aralik: " & VelrerixLim.getdk(kontrol._mpemlim08.RecordInterval).ToString & vbCrLf

                        giristext = giristext & vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                        File.AppendAllText(kaytdspath, giristext)
                    End If
                    'son data tespiti 
                    Dim levilk As String
                    levilk = ""
                    Try
                        ' The last entry sets the cut-off for which days are written. A read error
                        ' is treated like an empty file.
                        levilk = kontrol.sondatasor3(kaytdspath)
                    Catch ex As Exception
                        levilk = ""
                    End Try

                    Dim saatilk As Date
                    Dim mtable As String = ""

                    Try
                        If levilk = "" Then
                            levilk = kontrol.sondatasor4(kaytdspath)
                            If levilk = "" Then
                                ' With no entries at all, the cut-off is 01.01.1999, so every day
                                ' in the batch passes the date test.
                                saatilk = CDate("01.01.1999")
                            Else
                                'ortalama bilgisinderse kapat
                                Try
                                    ' For a plain entry, the cut-off is one minute before that
                                    ' entry's midnight. Its own day still passes the date test and
                                    ' is then filled in after the entry.
                                    saatilk = CDate(levilk.Substring(0, 10) & " 00:00:00")
                                    saatilk = saatilk.AddMinutes(-1)
                                Catch ex As Exception
                                    saatilk = CDate("01.01.1999")
                                End Try
                            End If
                        Else
                            ' A summary line means its day was closed. The cut-off is then that
                            ' day's midnight, read from offset 5, so a day with exactly that date
                            ' fails the strict comparison and is not written again.
                            If levilk.IndexOf("Min") <> -1 Or levilk.IndexOf("Max") <> -1 Or levilk.IndexOf("ort") <> -1 Then
                                saatilk = CDate(levilk.Substring(5, 10) & " 00:00:00")
                            Else
                                saatilk = CDate(levilk.Substring(0, 10) & " 00:00:00")
                                saatilk = saatilk.AddMinutes(-1)
                            End If

                        End If
                    Catch ex As Exception
                        ' Any parse failure falls back to the 01.01.1999 cut-off.
                        saatilk = CDate("01.01.1999")
                    End Try

                    ' A day is written whole only when all of these hold: it is after the cut-off,
                    ' its first two slots are exactly one record interval apart, it is less than
                    ' ten days older than the reading, and it is neither the reading's day nor the
                    ' day after. The reading's own day goes to the slot branch instead.
                    For i = 0 To table.Count - 1
                        Dim sutdataclass As SutanimClass = table(i)
                        If saatilk.Ticks < sutdataclass.Tarih.Ticks And sutdataclass.SaatlikVeri(0).saat + VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval) = sutdataclass.SaatlikVeri(1).saat And sutdataclass.Tarih.Ticks > kontrol._mpemlim08.LimDate.AddDays(-10).Ticks And kontrol._mpemlim08.LimDate.AddDays(1).ToShortDateString <> sutdataclass.Tarih.ToShortDateString And kontrol._mpemlim08.LimDate.ToShortDateString <> sutdataclass.Tarih.ToShortDateString Then
                            'İDDLER KAYDEDİLİR GÜN GÜN
                            mtable = ""
                            'son data tespiti 
                            Dim saat As DateTime
                            Dim levilkson As String
                            Dim dakikadata As Integer
                            ' The last entry is read again for each day, because an earlier
                            ' iteration may have appended to the file.
                            levilkson = kontrol.sondatasor3(kaytdspath)
                            dakikadata = 0
                            If levilkson = "" Then
                                levilkson = kontrol.sondatasor4(kaytdspath)
                                If levilkson = "" Then
                                    saat = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                    dakikadata = 0
                                Else
                                    'ortalama bilgisinderse
                                    Try
                                        saat = CDate(levilkson.Substring(0, 10) & levilkson.Substring(11, 11))
                                        ' Here dakikadata is a minute of the day, compared below
                                        ' with item.saat, the slot's minute offset from midnight.
                                        dakikadata = (saat.Hour * 60) + saat.Minute + 1
                                    Catch ex As Exception
                                        saat = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                        dakikadata = 0
                                    End Try
                                End If
                            Else
                                ' After a summary line, the whole day is written from minute 0.
                                If levilkson.IndexOf("Min") <> -1 Or levilkson.IndexOf("Max") <> -1 Or levilkson.IndexOf("Ort") <> -1 Then
                                    saat = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                    dakikadata = 0
                                Else
                                    saat = CDate(levilkson.Substring(0, 10) & levilkson.Substring(11, 11))
                                    ' Example: a last entry at 14:30 with interval 10 gives 870 +
                                    ' 10 + 1 = 881, so only slots at minute 881 or later are
                                    ' written.
                                    dakikadata = (saat.Hour * 60) + saat.Minute + VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval) + 1
                                End If
                            End If


                            For Each item As SutanimClass.SaatlikVeriStructure In sutdataclass.SaatlikVeri
                                If item.saat >= dakikadata Then
                                    mtable = mtable & genel.GetTarih(sutdataclass.Tarih) & "  " & sutdataclass.Tarih.AddMinutes(item.saat).ToLongTimeString & "   " & String.Format("{0:0.00}", (item.sev / 100)).Replace(".", ",") & vbCrLf
                                End If
                            Next
                            ' The average, maximum and minimum lines follow the slots, each in
                            ' metres with a comma decimal.
                            mtable = mtable & "Ort  " & genel.GetTarih(sutdataclass.Tarih) & "   " & String.Format("{0:0.00}", (sutdataclass.Seviye / 100)).Replace(".", ",") & vbCrLf
                            mtable = mtable & "Max  " & genel.GetTarih(sutdataclass.Tarih) & "  " & sutdataclass.MaksimumSaat.ToLongTimeString & "   " & String.Format("{0:0.00}", (sutdataclass.MaksimumSev / 100)).Replace(".", ",") & vbCrLf
                            ' The Min line, with the blank line after it, closes a day. The
                            ' readers in BilgiIslemci08 and in the last-entry check above look for the
                            ' "Min", "Max" and "Ort" prefixes. The date is read from offset 5
                            ' because "Min  " is five characters long, so the prefixes and that
                            ' offset must change together.
                            mtable = mtable & "Min  " & genel.GetTarih(sutdataclass.Tarih) & "  " & sutdataclass.MinumumSaat.ToLongTimeString & "   " & String.Format("{0:0.00}", (sutdataclass.MinumumSev / 100)).Replace(".", ",") & vbCrLf & vbCrLf
                            ' Each qualifying day is written with a single append.
                            File.AppendAllText(kaytdspath, mtable)
                        ElseIf kontrol._mpemlim08.LimDate.ToShortDateString = sutdataclass.Tarih.ToShortDateString Then

                            mtable = ""
                            'son data tespiti 
                            Dim levilkson As String
                            Dim dakikadata, kossaat, koskalan As Integer
                            levilkson = kontrol.sondatasor3(kaytdspath)
                            Try
                                dakikadata = 0
                                kossaat = 0
                                If levilkson = "" Then
                                    levilkson = kontrol.sondatasor4(kaytdspath)
                                    If levilkson = "" Then
                                        ' This branch assigns the outer saatilk, so any days later
                                        ' in the table are tested against the time parsed here.
                                        saatilk = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                        dakikadata = 0
                                    Else
                                        'ortalamalar varise
                                        Try
                                            saatilk = CDate(levilkson.Substring(0, 10) & levilkson.Substring(11, 11))
                                            ' Example: an entry at 08:20 from sondatasor4 with
                                            ' interval 10 gives 500 \ 10 + 1 = 51.
                                            dakikadata = ((((saatilk.Hour * 60) + saatilk.Minute)) \ VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval)) + 1
                                        Catch ex As Exception
                                            saatilk = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                            dakikadata = 0
                                        End Try

                                    End If
                                Else
                                    If levilkson.IndexOf("Min") <> -1 Or levilkson.IndexOf("Max") <> -1 Or levilkson.IndexOf("Ort") <> -1 Then
                                        saatilk = CDate(sutdataclass.Tarih.ToShortDateString & " 00:00:00")
                                        dakikadata = 0
                                    Else

                                        saatilk = CDate(levilkson.Substring(0, 10) & levilkson.Substring(11, 11))
                                        ' Same formula with an offset of 2: an entry at 08:20 with
                                        ' interval 10 gives 500 \ 10 + 2 = 52.
                                        dakikadata = ((((saatilk.Hour * 60) + saatilk.Minute)) \ VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval)) + 2
                                    End If
                                End If
                                kossaat = ((kontrol._mpemlim08.LimDate.Hour * 60) + kontrol._mpemlim08.LimDate.Minute) \ VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval)
                                koskalan = kossaat - 1

                                ' Here itr is a slot index into SaatlikVeri, one slot per record
                                ' interval. The slot of the current reading is left out, because
                                ' BilgiIslemci08 appends that reading live. Example: interval 10, reading
                                ' at 08:35 gives kossaat = 515 \ 10 = 51, so slots up to 50
                                ' (08:20) are written and slot 51 is skipped. If dakikadata is
                                ' past koskalan, nothing is written.
                                For itr = dakikadata To koskalan
                                    ' SaatlikVeri(itr) must exist for every slot up to koskalan.
                                    ' An index past the end throws, the Catch below logs it, and
                                    ' nothing is written for this day.
                                    mtable = mtable & genel.GetTarih(sutdataclass.Tarih) & "  " & sutdataclass.Tarih.AddMinutes(itr * VelrerixLim.getdkint(kontrol._mpemlim08.RecordInterval)).ToLongTimeString & "   " & String.Format("{0:0.00}", (sutdataclass.SaatlikVeri(itr).sev / 100)).Replace(".", ",") & vbCrLf
                                Next
                                ' When the slot range was empty, the file is not touched.
                                If mtable <> "" Then
                                    File.AppendAllText(kaytdspath, mtable)
                                End If
                            Catch ex As Exception
                                genel.errlogadd("2008 model limnigraf sağım " & kontrol._mpemlim08.ipadress.ToString & "  " & kontrol._mpemlim08.StationNo & "  " & ex.ToString)
                            End Try

                        End If

                    Next


                Catch ex As Exception
                    ' Errors before the loop or in the past-day branch are logged here and end the
                    ' rest of the batch.
                    genel.errlogadd("2008 model limnigraf sağım " & kontrol._mpemlim08.ipadress.ToString & "  " & kontrol._mpemlim08.StationNo & "  " & ex.ToString)
                End Try

            End If

        End Sub

    End Class

    Partial Friend Class BilgiIslemci14
        ''' <summary>
        ''' Holds the same event and control fields as BilgiIslemci08.
        ''' </summary>
        Public olay As EventTipi
        Public kontrol As uc_limnigrafinfo2
    End Class


End Class
