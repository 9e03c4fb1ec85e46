' Turns finished limnigraph sağım results into water-level text. Each sample is a big-endian byte
' pair read as hundredths, stamped with a time that starts at the event's start hour and minute
' and advances by a fixed step in minutes. The two _mpemlim2014_4_samandirali handlers work out a
' cutoff from the last line already in the station's .txt file, append only newer samples, and
' write a header first when the file is new. The second handler also smooths single-sample spikes
' and appends Max, Min and, for one format, Ort summary lines; a later run reads that Min line
' back to set its cutoff. A handler for _mpemlim2014_2 appends level lines to a regional _KOT.dat
' file through dataesitle, and a station-info event is handed to the UI thread.
Imports System.Windows.Threading

Imports SyviRa.genel
Imports System.IO



Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

#Region "Değişkenler"


#End Region


#Region "Samandirali Sağım"

    ''' <summary>
    ''' Nothing is written when e._Error is set or basbilgiler starts with "error:". A basbilgiler
    ''' shorter than six characters makes Substring throw into the outer Catch, which ends the
    ''' handler silently.
    ''' </summary>
    Private Sub _mpemlim2014_4_samandirali_EventLimnigrafYaniSagimBitti(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_4_samandirali.EventLimnigrafYaniSagimBitti

        Try

            If e._Error = False Then
                Dim str As String = ""
                If e.basbilgiler.Substring(0, 6) = "error:" Then

                Else

                    Try
                        Dim saklamafile As String = ""

                        ' Each of the three recognised format codes gives the same path: the app
                        ' folder, the station number and ".txt". Any other code leaves the path
                        ' empty before cleaning.
                        If ipdata.limnigrafdatakayitformat = "0" Then
                            saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                            saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                            saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                        End If
                        saklamafile = Invalidpathtemizle(saklamafile)

                        ' The cutoff is always midnight of a day. It uses LimDate's day when there
                        ' is no file, no readable last line, an unparsable fallback line or a Min
                        ' summary line. Otherwise it uses the date in the first ten characters of
                        ' the last line.
                        Dim tarih As Date
                        If Not (System.IO.File.Exists(saklamafile)) Then
                            tarih = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                            tarih = tarih.ToShortDateString & " 00:00:00"
                        Else
                            ' sondatasor3 is tried only when sondatasor returns an empty string.
                            Dim sonsatir = sondatasor(saklamafile)
                            If sonsatir = "" Then
                                sonsatir = sondatasor3(saklamafile)
                                If sonsatir = "" Then
                                    tarih = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                                    tarih = tarih.ToShortDateString & " 00:00:00"
                                Else
                                    Try
                                        tarih = CDate(sonsatir.Substring(0, 10) & " 00:00:00")

                                    Catch es As Exception
                                        tarih = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                                        tarih = tarih.ToShortDateString & " 00:00:00"
                                    End Try
                                End If
                            Else
                                If sonsatir.IndexOf("Min") <> -1 Then
                                    tarih = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                                    tarih = tarih.ToShortDateString & " 00:00:00"
                                Else
                                    ' A bad date on this path throws to the Catch below, which
                                    ' logs the error and writes nothing.
                                    tarih = CDate(sonsatir.Substring(0, 10) & " 00:00:00")
                                End If
                            End If
                        End If
                        ' bassat is read as "HH:MM", with the hour from characters 0-1 and the
                        ' minute from 3-4, so "07:30" gives 7 and 30.
                        Dim bastarsaat As Integer = CInt(e.bassat.Substring(0, 2))
                        Dim bastardk As Integer = CInt(e.bassat.Substring(3, 2))

                        Dim max As Double = 0
                        Dim min As Double = 999999
                        Dim str_max As String = ""
                        Dim str_min As String = ""

                        For i As Integer = 0 To e.bytes.Length - 1 Step 2
                            ' Minutes are carried into the hour once per sample, before the time
                            ' string is built. For example, 7:50 plus a ten-minute step becomes
                            ' 8:00 on the next pass. The hour is never wrapped at 24.
                            If bastardk >= 60 Then
                                bastarsaat += 1
                                bastardk -= 60
                            End If
                            Dim str1 As String = ""
                            If bastarsaat < 10 Then str1 = str1 & "0"
                            str1 = str1 & bastarsaat & ":"
                            If bastardk < 10 Then str1 = str1 & "0"
                            str1 = str1 & bastardk & ":00"
                            ' Each big-endian pair is in hundredths: bytes 1 and 44 give
                            ' (1*256+44)/100 = 3.00.
                            Dim deger As Double = ((e.bytes(i) * 256 + e.bytes(i + 1)) / 100)
                            ' A sample stamped 00:00:00 takes its value from the following pair
                            ' when the array holds more than three bytes.
                            If str1 = "00:00:00" Then
                                If e.bytes.Length > 3 Then
                                    deger = ((e.bytes(i + 2) * 256 + e.bytes(i + 3)) / 100)
                                End If
                            End If
                            ' Only samples strictly later than the cutoff are appended. Each line
                            ' is the date, two spaces, the time, three spaces and the value with
                            ' two decimals and a comma separator.
                            If CDate(e.tar & " " & str1).Ticks > tarih.Ticks Then
                                str &= e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", deger).Replace(".", ",") & vbNewLine
                            End If

                            ' max and min track every sample, appended or not. Starting min at
                            ' 999999 lets the first real reading replace it.
                            If (deger >= max) Then
                                max = deger
                                str_max = str
                            End If


                            If deger < min Then
                                min = deger
                                str_min = str
                            End If

                            bastardk += e.dk
                        Next

                        ' The header is added only when the file does not exist yet, so it
                        ' precedes the first data block. The check runs after the loop, and
                        ' nothing in between creates the file.
                        If System.IO.File.Exists(saklamafile) = False Then
                            Dim veri1 As String = ""
                            veri1 &= "Dosya: " & e.ds & vbNewLine
                            veri1 = veri1 & "Tarih: " & Now.ToString() & vbNewLine
                            veri1 = veri1 & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                            veri1 = veri1 & "Bolge: " & _mpemlim2014_4_samandirali.pemliminfo.Bolge & vbNewLine
                            veri1 = veri1 & "İstasyon No: " & _mpemlim2014_4_samandirali.pemliminfo.StationNo & vbNewLine
                            veri1 = veri1 & "İstasyon Adı: " & _mpemlim2014_4_samandirali.pemliminfo.StationName & vbNewLine
                            veri1 = veri1 & "Suyun Adı: " & _mpemlim2014_4_samandirali.pemliminfo.WaterName & vbNewLine
                            veri1 = veri1 & "Lim Kayit Aralik: " & _mpemlim2014_4_samandirali.ipdata.otokayitsiklik.ToString & vbNewLine
                            veri1 &= vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                            System.IO.File.AppendAllText(saklamafile, veri1)
                        End If

                        System.IO.File.AppendAllText(saklamafile, str)

                    Catch ex As Exception
                        ' Failures while building or writing are logged with the IP and station
                        ' number.
                        errlogadd("m2014-4-Şamandıralı limnigraf sağım " & _mpemlim2014_4_samandirali.ipdata.ip.ToString & "  " & _mpemlim2014_4_samandirali.pemliminfo.StationNo & "  " & ex.ToString)

                    End Try

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends str to app folder\Bolge\Bolge-StationName_KOT.dat for the station held by
    ''' _mpemlim2014_2, with each name part passed through DosyaAdiParcasi.
    ''' </summary>
    Sub dataesitle(str As String)
        Try
            Dim dosyasi As String

            Dim yol As String = My.Settings.appklasoru & "\" & DosyaAdiParcasi(_mpemlim2014_2.pemliminfo.Bolge) & "\"

            ' The region folder is created on first use, because AppendAllText creates a missing
            ' file but not a missing folder.
            If Not (System.IO.Directory.Exists(yol)) Then
                System.IO.Directory.CreateDirectory(yol)
            End If

            dosyasi = yol & DosyaAdiParcasi(_mpemlim2014_2.pemliminfo.Bolge) & "-" & DosyaAdiParcasi(_mpemlim2014_2.pemliminfo.StationName) & "_KOT.dat"
            dosyasi = Invalidpathtemizle(dosyasi)

            System.IO.File.AppendAllText(dosyasi, str)


        Catch ex As Exception
            ' Any failure is dropped without logging, so the caller cannot tell whether the lines
            ' were written.
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Unlike the first handler, this one has no "error:" check, keeps the time of day in its
    ''' cutoff, bounds samples by an end time and can add summary lines.
    ''' </summary>
    Private Sub _mpemlim2014_4_samandirali_EventLimnigrafYaniSagimBitti2(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_4_samandirali.EventLimnigrafYaniSagimBitti2

        Try
            If e._Error = False Then
                Dim str As String = ""
                Try
                    Dim saklamafile As String = ""
                    If ipdata.limnigrafdatakayitformat = "0" Then
                        saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                    ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                        saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                    ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                        saklamafile = My.Settings.appklasoru & _mpemlim2014_4_samandirali.pemliminfo.StationNo & ".txt"
                    End If
                    saklamafile = Invalidpathtemizle(saklamafile)
                    Dim tarih2 As Date
                    ' With no file, the cutoff is one minute before LimDate's midnight, so the
                    ' strict comparison below still keeps a 00:00 sample.
                    If Not (IO.File.Exists(saklamafile)) Then
                        tarih2 = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                        tarih2 = tarih2.ToShortDateString & " 00:00:00"
                        tarih2 = tarih2.AddMinutes(-1)
                    Else
                        Dim sonsatir = sondatasor(saklamafile)
                        If sonsatir = "" Then
                            sonsatir = sondatasor3(saklamafile)
                            If sonsatir = "" Then
                                tarih2 = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                                tarih2 = tarih2.ToShortDateString & " 00:00:00"
                            Else
                                ' A Min summary line starts with "Min" and two spaces, so its date
                                ' is read from characters 5-14. On this sondatasor3 path the
                                ' cutoff becomes 23:59 of that date, which skips the whole
                                ' summarised day.
                                If sonsatir.IndexOf("Min") <> -1 Then
                                    tarih2 = CDate(sonsatir.Substring(5, 10) & " 00:00:00")
                                    tarih2 = tarih2.AddDays(1)
                                    tarih2 = tarih2.AddMinutes(-1)
                                Else
                                    Try
                                        ' The date column is joined with characters 11-21, which
                                        ' hold the time column and its surrounding spaces, into
                                        ' one date-time. For example, a last line stamped 12:30
                                        ' sets the cutoff to 12:30, so that sample is not written
                                        ' again.
                                        tarih2 = CDate(sonsatir.Substring(0, 10) & sonsatir.Substring(11, 11))
                                    Catch es As Exception
                                        tarih2 = _mpemlim2014_4_samandirali.pemliminfo.LimDate
                                        tarih2 = tarih2.ToShortDateString & " 00:00:00"
                                    End Try
                                End If
                            End If
                        Else
                            ' On the sondatasor path, a Min line gives 23:59 of the day before its
                            ' date, so that day's samples from 00:00 on are kept.
                            If sonsatir.IndexOf("Min") <> -1 Then
                                tarih2 = CDate(sonsatir.Substring(5, 10) & " 00:00:00")
                                tarih2 = tarih2.AddMinutes(-1)
                            Else
                                tarih2 = CDate(sonsatir.Substring(0, 10) & sonsatir.Substring(11, 11))
                            End If
                        End If
                    End If

                    Dim max As Double = 0
                    Dim min As Double = 999999
                    Dim str_max As String = ""
                    Dim str_min As String = ""
                    Dim ort As Double = 0
                    Dim bastarsaat As Integer = CInt(e.bassat.Substring(0, 2))
                    Dim bastardk As Integer = CInt(e.bassat.Substring(3, 2))
                    ' b sets the loop bound. With ds empty the last pair is skipped: 10 bytes run
                    ' i = 0, 2, 4, 6, four of five samples. With ds set, i runs 0 to 8 and all
                    ' five are read.
                    Dim b As Integer = 4
                    If e.ds <> "" Then b = 1
                    For i As Integer = 0 To e.bytes.Length - b Step 2
                        If bastardk >= 60 Then
                            bastarsaat += 1
                            bastardk -= 60
                        End If
                        Dim str1 As String = ""
                        If bastarsaat < 10 Then str1 = str1 & "0"
                        str1 = str1 & bastarsaat & ":"
                        If bastardk < 10 Then str1 = str1 & "0"
                        str1 = str1 & bastardk & ":00"
                        Dim deger As Double = ((e.bytes(i) * 256 + e.bytes(i + 1)) / 100)
                        If str1 = "00:00:00" Then
                            If e.bytes.Length > 3 Then
                                deger = ((e.bytes(i + 2) * 256 + e.bytes(i + 3)) / 100)
                            End If
                        End If
                        ' A value more than 1.00 above both neighbours is replaced by their mean,
                        ' so 2.00, 3.50, 2.10 turns 3.50 into 2.05. Where a neighbour index falls
                        ' outside the array, as at i = 0, the exception is swallowed and the value
                        ' is kept.
                        Try
                            Dim deger_1 As Double = ((e.bytes(i - 2) * 256 + e.bytes(i - 1)) / 100)
                            Dim deger1 As Double = ((e.bytes(i + 2) * 256 + e.bytes(i + 3)) / 100)
                            If (deger_1 + 1) < deger Then
                                If (deger1 + 1) < deger Then
                                    deger = (deger1 + deger_1) / 2
                                End If
                            End If
                        Catch

                        End Try

                        ' ort sums the filtered value of every sample the loop reads, whether or
                        ' not it is appended.
                        ort += deger
                        Try
                            If e.bitsat.Length < 6 Then
                            End If
                            ' A sample is appended only when it is strictly after the cutoff and
                            ' strictly before the end time bitsat on the same date tar.
                            If CDate(e.tar & " " & str1).Ticks > tarih2.Ticks And CDate(e.tar & " " & str1).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then

                                str &= e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", deger).Replace(".", ",") & vbNewLine
                            End If
                            ' Ties go to the later sample for max (>=) and to the earlier one for
                            ' min (<). Each keeps its formatted line for the summary.
                            If deger >= max Then
                                max = deger
                                Try

                                    str_max = e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", deger).Replace(".", ",") & vbNewLine
                                Catch ex As Exception
                                    str_max = e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", 0).Replace(".", ",") & vbNewLine
                                End Try

                            End If
                            If deger < min Then
                                min = deger
                                Try
                                    str_min = e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", deger).Replace(".", ",") & vbNewLine

                                Catch ex As Exception
                                    str_min = e.tar & "  " & str1 & "   " & String.Format("{0:0.00}", 0).Replace(".", ",") & vbNewLine
                                End Try

                            End If

                        Catch ex2 As Exception

                        End Try
                        bastardk += e.dk
                    Next
                    ' The sum is divided by the number of byte pairs, so 10 bytes give 5.
                    ort /= (e.bytes.Length / 2)

                    If Not (IO.File.Exists(saklamafile)) Then
                        Dim veri1 As String = ""
                        veri1 &= "Dosya: " & e.ds & vbNewLine
                        veri1 = veri1 & "Tarih: " & Now.ToString() & vbNewLine
                        veri1 = veri1 & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                        veri1 = veri1 & "Bolge: " & _mpemlim2014_4_samandirali.pemliminfo.Bolge & vbNewLine
                        veri1 = veri1 & "İstasyon No: " & _mpemlim2014_4_samandirali.pemliminfo.StationNo & vbNewLine
                        veri1 = veri1 & "İstasyon Adı: " & _mpemlim2014_4_samandirali.pemliminfo.StationName & vbNewLine
                        veri1 = veri1 & "Suyun Adı: " & _mpemlim2014_4_samandirali.pemliminfo.WaterName & vbNewLine
                        veri1 = veri1 & "Lim Kayit Aralik: " & _mpemlim2014_4_samandirali.ipdata.otokayitsiklik.ToString & vbNewLine
                        veri1 &= vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                        System.IO.File.AppendAllText(saklamafile, veri1)
                    End If
                    System.IO.File.AppendAllText(saklamafile, str)

                    'eğer ds boş değilse aşağıdaki satırlar eklenecek
                    If e.ds <> "" Then
                        ' The summary block is a blank line, an Ort line only for format "0", then
                        ' Max and Min lines and a closing blank line. The Max and Min lines carry
                        ' the date, time and value of the extreme sample. The Min line is what the
                        ' next run's cutoff logic searches for.
                        Dim str_limnigraf As String = vbNewLine
                        If ipdata.limnigrafdatakayitformat = "0" Then
                            str_limnigraf &= "Ort  " & e.tar & "   " & String.Format("{0:0.00}", ort).Replace(".", ",") & vbNewLine
                        End If
                        str_limnigraf &= "Max  " & str_max
                        str_limnigraf &= "Min  " & str_min & vbNewLine
                        System.IO.File.AppendAllText(saklamafile, str_limnigraf)
                    End If


                Catch ex As Exception
                    ' Errors are logged with the IP and station number. A failure after the data
                    ' append leaves the data in the file but no summary.
                    errlogadd("m2014-4-Şamandıralı limnigraf sağım " & _mpemlim2014_4_samandirali.ipdata.ip.ToString & "  " & _mpemlim2014_4_samandirali.pemliminfo.StationNo & "  " & ex.ToString)
                End Try

            End If

        Catch ex As Exception

        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Dispatcher.Invoke runs Kontrol_Degistir on the thread that owns the control, whichever
    ''' thread raised the event. The raising thread waits until LimnigrafBilgileriGoster returns.
    ''' </summary>
    Private Sub _mpemlim2015_1_samandirali_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2015_1_samandirali.EventLimnigrafBilgileriniAlindi
        Dispatcher.Invoke(New KontrolDegistirDelegate(AddressOf Kontrol_Degistir), {e})

    End Sub
    ''' <summary>
    ''' This delegate's shape lets the EventTipi pass through Dispatcher.Invoke as its single
    ''' argument.
    ''' </summary>
    Delegate Sub KontrolDegistirDelegate(ByVal e As EventTipi)
    Private Sub Kontrol_Degistir(ByVal e As EventTipi)
        LimnigrafBilgileriGoster(e)
    End Sub

    ''' <summary>
    ''' KotSatirlari builds the lines from the event and the station's Kot value, and dataesitle
    ''' appends them to the region's _KOT.dat file. Exceptions from KotSatirlari are discarded.
    ''' </summary>
    Private Sub _mpemlim2014_2_EventLimnigrafYaniSagimBitti(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_2.EventLimnigrafYaniSagimBitti
        If e._Error = False Then
            If e.basbilgiler.Substring(0, 6) = "error:" Then
            Else
                Try
                    Dim str As String = uc_limnigrafinfo.KotSatirlari(e, _mpemlim2014_2.pemliminfo.Kot)
                    ' A download with no samples leaves no empty file, whose last line BilgiIslemci2014_2.Isle could not read.
                    If str <> "" Then dataesitle(str)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub


End Class
