' Handles a finished download from a pressure-type level recorder. It turns the downloaded samples
' into timed water levels and stores them in one of three ways, chosen by ipdata.KayitSistemi:
' database rows through operations, nothing at all, or lines appended to a text or .dat file. Each
' sample is two bytes (high, low) plus the kot offset, divided by 100 to give metres. Sample times
' start at e.bassat and advance by e.dk minutes per sample. Only samples after the last stored
' time and before e.bitsat are kept. A second handler passes another recorder's info event to
' Veri_Getir on the control's dispatcher thread.
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Microsoft.Win32
Imports System.ServiceModel
Imports System.IO
Imports System.Windows.Threading
Imports SyviRa.databamconnections

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    ' sagim ile bilgileri alınan Lim'e ait kayıtlı bilgiler öncelikle
    ' Veritabanı'na kayıt yapıyor.. Sonra Event ile aşağıda bunu aktarıyor...
    Private Sub _mpemlim2014_3_basincli_EventLimnigrafYaniSagimBitti2(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_3_basincli.EventLimnigrafYaniSagimBitti2
        ' When e._Error is True the handler does nothing, so a failed download stores no data and
        ' shows no message from here.
        If e._Error = False Then
            ' KayitSistemi "1" writes database rows, "2" writes nothing in this handler, and any
            ' other value appends to a file in the branch further down.
            If ipdata.KayitSistemi = "1" Then
                ' veritabanına kayıt olduğu için zaten kayıtlar mevcut... DB'yi okuyalım...
                ' Ancak şu anda verin son satırını okuduğundan sağımdan gelen son satır ile kısmen aynı olabilir. Zira sağım o anda bittiği için
                Dim sondb As operations.OlcumSqlData = operations.GetLastData(ipdata, _mpemlim2014_3_basincli.pemliminfo)
                ' With no stored row, the cut-off is midnight of LimDate minus one minute, which
                ' is 23:59 of the day before. Because the time test below uses a strict
                ' greater-than, this lets the 00:00 sample of LimDate through.
                Dim zaman As Date = New Date(_mpemlim2014_3_basincli.pemliminfo.LimDate.Year, _mpemlim2014_3_basincli.pemliminfo.LimDate.Month, _mpemlim2014_3_basincli.pemliminfo.LimDate.Day)
                zaman = zaman.AddMinutes(-1)
                If Not sondb Is Nothing Then
                    ' Serverınıza yeni kurulduıysa ve hiç kayıtlı bilginiz yoksa Mutlaka ilk kaydı manuel girin
                    zaman = sondb.ZAMAN
                End If

                ' kot is a raw offset in hundredths of a metre that is added to each count. The
                ' branches below set it to 0 whenever the bytes do not come straight from the
                ' recorder's own day record.
                Dim kot As Double = _mpemlim2014_3_basincli.pemliminfo.Kot

                ' e.bassat is read as "HH:MM": the hour from characters 0-1 and the minute from
                ' 3-4, so "08:30" gives 8 and 30. A shorter or non-numeric value throws here,
                ' outside any Try.
                Dim baslangic_saat As Integer = CInt(e.bassat.Substring(0, 2))
                Dim baslangic_dakika As Integer = CInt(e.bassat.Substring(3, 2))

                ' baslangic_index is subtracted from e.bytes.Length to set the loop's upper bound.
                ' It therefore decides how many trailing bytes are left unread.
                Dim baslangic_index As Integer = 4

                ' hata kontrol ve düzeltme
                If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                    HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." + vbNewLine + _
                               "Hatanın sık tekrarlanması halinde." + vbNewLine + _
                               "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", False)

                    ' The first six characters of e.ds are read as a two-digit year, month and
                    ' day, and "20" is prefixed to the year.
                    Dim yil As String = "20" + e.ds.Substring(0, 2)
                    Dim ay As String = e.ds.Substring(2, 2)
                    Dim gun As String = e.ds.Substring(4, 2)
                    ' This covers a download before 06:00 whose named day is the previous day: the
                    ' recorder's raw buffer is used in place of the missing file.
                    If _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour < 6 And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Year = CInt(yil) And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Month = CInt(ay) And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Day = CInt(gun) Then

                        ' e.bytes is replaced in place with a copy of rawbytes of the same length.
                        ' Later code reads the new array through e.
                        ReDim e.bytes(_mpemlim2014_3_basincli.rawbytes.Length - 1)
                        baslangic_index = 4
                        kot = 0
                        For i As Integer = 0 To e.bytes.Length - 1
                            e.bytes(i) = _mpemlim2014_3_basincli.rawbytes(i)
                        Next
                        ' The first four bytes are overwritten with bytes 4 and 5 twice, so the
                        ' first two samples repeat the value of the third.
                        e.bytes(0) = _mpemlim2014_3_basincli.rawbytes(4)
                        e.bytes(1) = _mpemlim2014_3_basincli.rawbytes(5)
                        e.bytes(2) = _mpemlim2014_3_basincli.rawbytes(4)
                        e.bytes(3) = _mpemlim2014_3_basincli.rawbytes(5)
                    Else
                        ' The array gets 2880 / interval + 2 as its upper bound, with every byte
                        ' zero. 2880 is 1440 minutes times two bytes; with an interval of 15 this
                        ' gives 192 + 2, so 195 zero bytes, which decode to 0 m.
                        ReDim e.bytes(((2880 / CInt(_mpemlim2014_3_basincli.ipdata.otokayitsiklik)) + 2))  'SD Kart hiç okunmuyorsa data olmuyor. sadece hata yazıyor. Bunun için boş bir aray oluşturmak gerekiyor...
                        baslangic_index = 2
                        kot = 0
                    End If

                Else
                    ' A download with a named day file reads to the last byte (index 1) and uses
                    ' no offset. An empty e.ds keeps index 4 and the station's Kot.
                    If e.ds <> "" Then
                        baslangic_index = 1
                        kot = 0
                    End If
                End If
                Dim clist As New List(Of operations.OlcumSqlData)
                ' Trace of the bound: with 195 bytes and index 2 it is 193, so the last pair read
                ' is 192-193 and byte 194 is unused. With index 4 the final pair is skipped.
                For i As Integer = 0 To e.bytes.Length - baslangic_index Step 2
                    ' The rollover subtracts 60 only once per sample, and the hour is never
                    ' wrapped past 23. A time like "24:00:00" then fails CDate in the Try below,
                    ' and that sample is silently dropped.
                    If baslangic_dakika >= 60 Then
                        baslangic_saat = baslangic_saat + 1
                        baslangic_dakika = baslangic_dakika - 60
                    End If
                    Dim saat_str As String = ""
                    If baslangic_saat < 10 Then
                        saat_str = saat_str + "0"
                    End If
                    saat_str = saat_str + CStr(baslangic_saat) + ":"

                    If baslangic_dakika < 10 Then
                        saat_str = saat_str + "0"
                    End If
                    saat_str = saat_str + CStr(baslangic_dakika) + ":00"

                    ' Example: bytes 1 and 44 give 1*256+44 = 300, and with kot 0 that is 3.00 m.
                    Dim seviye_metre As Double = (((CInt(e.bytes(i)) * 256 + CInt(e.bytes(i + 1))) + kot) / 100)

                    Try
                        ' An end time given as "HH:MM" gets ":00" added so it matches the seconds
                        ' format of saat_str.
                        If e.bitsat.Length < 6 Then e.bitsat = e.bitsat + ":00"
                        ' Both bounds are strict, so a sample stamped exactly at the last stored
                        ' time or exactly at e.bitsat is not saved. Any parse failure skips the
                        ' sample without a message.
                        If CDate(e.tar + " " + saat_str).Ticks > zaman.Ticks And CDate(e.tar + " " + saat_str).Ticks < CDate(e.tar + " " + e.bitsat).Ticks Then
                            Dim istosave As New operations.OlcumSqlData
                            istosave.ZAMAN = Convert.ToDateTime(e.tar + " " + saat_str)
                            istosave.NEM = 0
                            istosave.SEVIYE = seviye_metre
                            ' Get_Debi receives the level in centimetres (metres times 100)
                            ' together with the station's rating file from ipdata.
                            istosave.ANLIKDEBI = genel.Get_Debi(_mpemlim2014_3_basincli.ipdata.debiakimdosyasi, istosave.SEVIYE * 100)
                            ' Air and water temperatures are filled in only for rows dated today,
                            ' from the single current pemliminfo reading. Rows for other days keep
                            ' the default.
                            If istosave.ZAMAN.ToShortDateString = Now.ToShortDateString Then
                                istosave.SICAKLIK = CDbl(_mpemlim2014_3_basincli.pemliminfo.HavaSicakligi)
                                istosave.SUSICAKLIK = CDbl(_mpemlim2014_3_basincli.pemliminfo.SuSicakligi)
                            End If
                            istosave.YAGIS = 0
                            clist.Add(istosave)
                        End If
                    Catch ex As Exception

                    End Try

                    ' e.dk is the sampling step in minutes. The sum is stored back into an
                    ' Integer, so a fractional step is rounded.
                    baslangic_dakika = baslangic_dakika + CDbl(e.dk)

                Next
                ' Every new row from this download is written in one call after the loop. The list
                ' is empty when nothing passed the time window.
                operations.AddDataOlcumler(ipdata, _mpemlim2014_3_basincli.pemliminfo, clist)


            ElseIf ipdata.KayitSistemi = "2" Then
                ' database etmeyecek ise, ki 4 de databasesize yazdırıyoruz txt ye...
            Else

                ' All data lines are collected in this string and appended in one write after the
                ' loop.
                Dim yaziyazilacak As String = ""
                Try
                    Dim dosyasi As String = ""
                    ' Formats "0" and "1" share the same StationNo.txt path, "2" uses a per-region
                    ' subfolder, and "3" writes to the root folder. Any other value leaves the
                    ' path empty.
                    If ipdata.limnigrafdatakayitformat = "0" Then
                        dosyasi = My.MySettings.Default.appklasoru + _mpemlim2014_3_basincli.pemliminfo.StationNo + ".txt"
                    ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                        dosyasi = My.MySettings.Default.appklasoru + _mpemlim2014_3_basincli.pemliminfo.StationNo + ".txt"
                    ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                        dosyasi = My.MySettings.Default.appklasoru + "\BOLGE_" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "\" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "-" + _mpemlim2014_3_basincli.pemliminfo.StationName + "_KOT.dat"
                        ' The region folder is created on demand, because File.AppendAllText below
                        ' does not create missing directories.
                        If Not Directory.Exists(My.MySettings.Default.appklasoru + "\BOLGE_" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "\") Then Directory.CreateDirectory(My.MySettings.Default.appklasoru + "\BOLGE_" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "\")
                    ElseIf ipdata.limnigrafdatakayitformat = "3" Then
                        dosyasi = My.MySettings.Default.appklasoru + "\" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "-" + _mpemlim2014_3_basincli.pemliminfo.StationName + "_KOT.dat"
                    End If


                    ' The assembled path is passed through genel.Invalidpathtemizle before any
                    ' existence check or write.
                    dosyasi = genel.Invalidpathtemizle(dosyasi)

                    Dim enbuyuktarihvardi As Date
                    Dim sonveri As Date

                    ' sonveri is the newest time already in the file. Only samples after it are
                    ' appended, which keeps a repeated download from writing the same lines twice.
                    If Not File.Exists(dosyasi) Then
                        sonveri = CDate(_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString + " 00:00:00")
                        sonveri = sonveri.AddMinutes(-1)
                    Else

                        Dim verilerdizi As String = sondatasor(dosyasi)
                        ' The first lookup returned nothing, so sondatasor3 is tried. If that is
                        ' also empty, sonveri is LimDate at 00:00 without the minus one minute, so
                        ' the 00:00 sample is excluded.
                        If verilerdizi = "" Then
                            verilerdizi = sondatasor3(dosyasi)
                            If verilerdizi = "" Then
                                sonveri = CDate(_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString + " 00:00:00")
                            ElseIf verilerdizi.IndexOf("Min") <> -1 Then
                                ' "Min  " is five characters long, so characters 5-14 hold the
                                ' date of the summarised day. Adding one day and taking away one
                                ' minute gives 23:59 of that day.
                                sonveri = CDate(verilerdizi.Substring(5, 10) + " 00:00:00")
                                sonveri = sonveri.AddDays(1)
                                sonveri = sonveri.AddMinutes(-1)
                            Else
                                Try
                                    ' Data lines are written as a ten-character date, two spaces,
                                    ' then HH:MM:SS. Substring(11, 11) starts at the second space,
                                    ' so the joined string parses as date and time.
                                    sonveri = CDate(verilerdizi.Substring(0, 10) + verilerdizi.Substring(11, 11))
                                Catch ex As Exception
                                    sonveri = CDate(_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString + " 00:00:00")
                                End Try
                            End If
                        Else

                            Dim enbuyuktarih As Date
                            Try
                                enbuyuktarih = CDate(verilerdizi.Substring(0, 10) + verilerdizi.Substring(11, 11))
                            Catch ex As Exception
                                enbuyuktarih = CDate(_mpemlim2014_3_basincli.pemliminfo.LimDate.ToShortDateString + " 00:00:00")
                            End Try

                            If verilerdizi.IndexOf("Min") <> -1 Then
                                ' As in the branch above, this resumes at 23:59 of the summarised
                                ' day, so that day is not written again.
                                sonveri = CDate(verilerdizi.Substring(5, 10) + " 00:00:00")
                                sonveri = sonveri.AddDays(1)
                                sonveri = sonveri.AddMinutes(-1)
                            Else
                                ' Format "2" keeps its Max/Min summaries in a second .dat file
                                ' without the _KOT suffix. That file is read here to find the last
                                ' summarised day.
                                If ipdata.limnigrafdatakayitformat = "2" Then
                                    Try
                                        Dim dosyasi2 As String = ""
                                        dosyasi2 = My.MySettings.Default.appklasoru + "\BOLGE_" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "\" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "-" + _mpemlim2014_3_basincli.pemliminfo.StationName + ".dat"

                                        Dim verilerdizi2 As String = sondatasor4(dosyasi2)

                                        ' enbuyuktarihvardi gets the date from the summary file's
                                        ' last "Min  " line. If this throws, it keeps Date's
                                        ' default value, so the later check lets a summary be
                                        ' written.
                                        enbuyuktarihvardi = CDate(verilerdizi2.Substring(5, 10) + " 00:00:00")

                                        sonveri = CDate(verilerdizi.Substring(0, 10) + verilerdizi.Substring(11, 11))
                                    Catch ex As Exception
                                        ' Whether or not the summary file could be read, the
                                        ' resume time comes from the data line in the same way.
                                        sonveri = CDate(verilerdizi.Substring(0, 10) + verilerdizi.Substring(11, 11))
                                    End Try
                                Else

                                    sonveri = CDate(verilerdizi.Substring(0, 10) + verilerdizi.Substring(11, 11))
                                End If

                            End If
                        End If


                    End If

                    ' The file branch starts again from the station's Kot, separately from the
                    ' database branch above.
                    Dim kot As Double = _mpemlim2014_3_basincli.pemliminfo.Kot
                    ' max starts at 0 and min at 999999, so the first sample at or above 0 sets
                    ' max and any real level sets min.
                    Dim max As Double = 0
                    Dim min As Double = 999999
                    Dim max_saat As String = ""
                    Dim min_saat As String = ""
                    Dim ortalama As Double = 0

                    Dim baslangic_saat As Integer = CInt(e.bassat.Substring(0, 2))
                    Dim baslangic_dakika As Integer = CInt(e.bassat.Substring(3, 2))
                    Dim baslangic_index As Integer = 4
                    ' hata kontrol ve düzeltme
                    If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." + vbNewLine + _
                                    "Hatanın sık tekrarlanması halinde." + vbNewLine + _
                                    "Lütfen PEMSANTAŞ yetkililerine durumu bildiriniz...", False)


                        Dim yil As String = "20" + e.ds.Substring(0, 2)
                        Dim ay As String = e.ds.Substring(2, 2)
                        Dim gun As String = e.ds.Substring(4, 2)
                        If _mpemlim2014_3_basincli.pemliminfo.LimDate.Hour < 6 And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Year = CInt(yil) And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Month = CInt(ay) And _mpemlim2014_3_basincli.pemliminfo.LimDate.AddDays(-1).Day = CInt(gun) Then

                            ReDim e.bytes(_mpemlim2014_3_basincli.rawbytes.Length - 1)
                            baslangic_index = 4
                            ' Unlike the database branch, this case keeps the station's Kot as the
                            ' offset for the raw buffer.
                            kot = _mpemlim2014_3_basincli.pemliminfo.Kot
                            For i As Integer = 0 To e.bytes.Length - 1
                                e.bytes(i) = _mpemlim2014_3_basincli.rawbytes(i)
                            Next
                            e.bytes(0) = _mpemlim2014_3_basincli.rawbytes(4)
                            e.bytes(1) = _mpemlim2014_3_basincli.rawbytes(5)
                            e.bytes(2) = _mpemlim2014_3_basincli.rawbytes(4)
                            e.bytes(3) = _mpemlim2014_3_basincli.rawbytes(5)

                        Else
                            ReDim e.bytes(((2880 / CInt(_mpemlim2014_3_basincli.ipdata.otokayitsiklik)) + 2))  'SD Kart hiç okunmuyorsa data olmuyor. sadece hata yazıyor. Bunun için boş bir aray oluşturmak gerekiyor...
                            baslangic_index = 2
                            kot = 0
                        End If

                    Else
                        If e.ds <> "" Then
                            baslangic_index = 1

                            ' The offset is the six characters just before "-DATA" in the header
                            ' text. For example "000150-DATA" gives 150, which adds 1.50 m to each
                            ' level. A non-numeric value throws and is logged by the outer Catch.
                            If e.basbilgiler.IndexOf("-DATA") <> -1 Then
                                Dim kotstr As String = e.basbilgiler.Substring(e.basbilgiler.IndexOf("-DATA") - 6, 6)
                                kot = CInt(kotstr)
                            Else
                                ReDim e.bytes(((2880 / CInt(_mpemlim2014_3_basincli.ipdata.otokayitsiklik)) + 2))  'SD Kart hiç okunmuyorsa data olmuyor. sadece hata yazıyor. Bunun için boş bir aray oluşturmak gerekiyor...
                                baslangic_index = 2
                                kot = 0
                                ' Return leaves the whole handler, so a named file without "-DATA"
                                ' writes no lines, header or summary.
                                Return
                            End If
                        End If
                    End If

                    ' Same byte-pair walk and clock stepping as in the database branch.
                    For i As Integer = 0 To e.bytes.Length - baslangic_index Step 2
                        If baslangic_dakika >= 60 Then
                            baslangic_saat = baslangic_saat + 1
                            baslangic_dakika = baslangic_dakika - 60
                        End If
                        Dim saat_str As String = ""
                        If baslangic_saat < 10 Then
                            saat_str = saat_str + "0"
                        End If
                        saat_str = saat_str + CStr(baslangic_saat) + ":"
                        If baslangic_dakika < 10 Then
                            saat_str = saat_str + "0"
                        End If
                        saat_str = saat_str + CStr(baslangic_dakika) + ":00"
                        Dim seviye_metre As Double = (((CInt(e.bytes(i)) * 256 + CInt(e.bytes(i + 1))) + kot) / 100)
                        ' Tahmin bir yöntem ancak okuma 0 metre ise ve 20 cm altında oku 6 değerinde veri olur buda çok sapankılık yapar bundan dolayıyı seviyeyi tahmin ile düzeltecez
                        If e.ds <> "" Then
                            ' For a named-file download, the 00:00 reading is replaced by the next
                            ' sample's value, when the array holds at least one more pair.
                            If saat_str = "00:00:00" Then
                                If e.bytes.Length > 3 Then
                                    seviye_metre = (((CInt(e.bytes(i + 2)) * 256 + CInt(e.bytes(i + 3))) + kot) / 100)
                                End If
                            End If
                        End If
                        Try
                            ' Spike filter: if the current level is more than 1 m above both
                            ' neighbours, it becomes their mean. For example 2.10, 3.50, 2.20
                            ' becomes 2.15. At the first and last pairs the index goes out of
                            ' range and the Catch leaves the value unchanged.
                            Dim sonveri_seviye_metre As Double = (((CInt(e.bytes(i - 2)) * 256 + CInt(e.bytes(i - 1))) + kot) / 100)
                            Dim sonrakiveri_seviye_metre As Double = (((CInt(e.bytes(i + 2)) * 256 + CInt(e.bytes(i + 3))) + kot) / 100)

                            If sonveri_seviye_metre + 1 < seviye_metre Then
                                If sonrakiveri_seviye_metre + 1 < seviye_metre Then
                                    seviye_metre = (sonveri_seviye_metre + sonrakiveri_seviye_metre) / 2
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        ' The running total includes every sample the loop visits, including those
                        ' outside the time window and after spike correction.
                        ortalama = ortalama + seviye_metre
                        Try
                            If e.bitsat.Length < 6 Then
                            End If
                            If e.ds <> "" Then
                                ' Named-file downloads keep samples strictly between sonveri and
                                ' e.bitsat.
                                If CDate(e.tar + " " + saat_str).Ticks > sonveri.Ticks And CDate(e.tar + " " + saat_str).Ticks < CDate(e.tar + " " + e.bitsat).Ticks Then
                                    ' Each line holds the date, two spaces, the time, three spaces
                                    ' and the level with two decimals. Any "." becomes ",", so 1.5
                                    ' is written as "1,50".
                                    yaziyazilacak = yaziyazilacak + e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", seviye_metre).Replace(".", ",")) + vbNewLine
                                End If
                            Else
                                ' Aşağıdaki kodlar 777 dosya okuma olan şamandıralı limnigraflar için
                                If CDate(e.tar + " " + saat_str).Ticks > sonveri.Ticks And CDate(e.tar + " " + saat_str).Ticks < CDate(CDate(e.tar + " " + e.bitsat).AddMinutes(-1 * CInt(e.dk))).Ticks Then
                                    ' The upper bound here is e.bitsat minus one e.dk interval, so
                                    ' the sample one step before the end time is also left out.
                                    yaziyazilacak = yaziyazilacak + e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", seviye_metre).Replace(".", ",")) + vbNewLine
                                End If
                            End If
                            ' Max and min are taken over all visited samples, not only the ones
                            ' written. With >= a tie moves max to the later time, while min keeps
                            ' the earliest.
                            If seviye_metre >= max Then
                                max = seviye_metre
                                Try
                                    max_saat = e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", seviye_metre).Replace(".", ",")) + vbNewLine
                                Catch ex As Exception
                                    max_saat = e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", 0).Replace(".", ",")) + vbNewLine
                                End Try

                            End If
                            If seviye_metre < min Then
                                min = seviye_metre
                                Try
                                    min_saat = e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", seviye_metre).Replace(".", ",")) + vbNewLine
                                Catch ex As Exception
                                    min_saat = e.tar + "  " + saat_str + "   " + (String.Format("{0:0.00}", 0).Replace(".", ",")) + vbNewLine
                                End Try

                            End If

                        Catch ex As Exception

                        End Try

                        baslangic_dakika = baslangic_dakika + CDbl(e.dk)
                    Next
                    ' The divisor is half the full array length, including pairs the loop skipped.
                    ' For 195 bytes that is 97.5.
                    ortalama = ortalama / (e.bytes.Length / 2)
                    ' The header block is written only when the file does not exist yet, so it
                    ' comes before the first data lines and is never repeated.
                    If Not File.Exists(dosyasi) Then
                        Dim yazilacakicerik As String = ""
                        yazilacakicerik = yazilacakicerik + "Dosya: " + e.ds + vbNewLine
                        yazilacakicerik = yazilacakicerik + "Tarih: " + Now.ToString + vbNewLine
                        yazilacakicerik = yazilacakicerik + "Yazılım: Pemsantaş Hidro Server " + My.Application.Info.Version.ToString + vbNewLine
                        yazilacakicerik = yazilacakicerik + "Bolge: " + _mpemlim2014_3_basincli.pemliminfo.Bolge + vbNewLine
                        yazilacakicerik = yazilacakicerik + "İstasyon No: " + _mpemlim2014_3_basincli.pemliminfo.StationNo + vbNewLine
                        yazilacakicerik = yazilacakicerik + "İstasyon Adı: " + _mpemlim2014_3_basincli.pemliminfo.StationName + vbNewLine
                        yazilacakicerik = yazilacakicerik + "Suyun Adı: " + _mpemlim2014_3_basincli.pemliminfo.WaterName + vbNewLine
                        yazilacakicerik = yazilacakicerik + "Lim Kayit Aralik: " + _mpemlim2014_3_basincli.ipdata.otokayitsiklik.ToString + vbNewLine
                        yazilacakicerik = yazilacakicerik + vbNewLine + "TARIH       SAAT      SEVIYE(m)  " + vbNewLine
                        File.AppendAllText(dosyasi, yazilacakicerik)
                    End If
                    File.AppendAllText(dosyasi, yaziyazilacak) ' kayıtların uygun bir yerini kesersek çok büyük sorun olur
                    ' Summaries are written only for named-file downloads. Downloads from the raw
                    ' buffer append data lines only.
                    If e.ds <> "" Then
                        If ipdata.limnigrafdatakayitformat = "2" Then
                            ' Format "2" appends Max and Min to the separate summary file only for
                            ' a day later than the last one summarised there. This stops a
                            ' repeated download from adding a duplicate summary.
                            If CDate(e.tar + " 00:00:00") > enbuyuktarihvardi Then
                                Dim dosyasi3 As String = ""
                                dosyasi3 = My.MySettings.Default.appklasoru + "\BOLGE_" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "\" + _mpemlim2014_3_basincli.pemliminfo.Bolge + "-" + _mpemlim2014_3_basincli.pemliminfo.StationName + ".dat"
                                Dim yazilacakicerik As String = ""
                                yazilacakicerik = yazilacakicerik + "Max  " + max_saat
                                yazilacakicerik = yazilacakicerik + "Min  " + min_saat
                                File.AppendAllText(dosyasi3, yazilacakicerik)
                            End If

                        Else
                            ' Formats "0", "1" and "3" put the summary in the data file itself: a
                            ' blank line, an average line for format "0" only, then Max and Min.
                            ' The "Min" line is what the lookup above later detects, so reading
                            ' resumes at 23:59 of that day.
                            Dim yazilacakicerik As String = vbNewLine
                            If ipdata.limnigrafdatakayitformat = "0" Then
                                yazilacakicerik = yazilacakicerik + "Ort  " + e.tar + "   " + (String.Format("{0:0.00}", ortalama).Replace(".", ",")) + vbNewLine
                            End If
                            yazilacakicerik = yazilacakicerik + "Max  " + max_saat
                            yazilacakicerik = yazilacakicerik + "Min  " + min_saat + vbNewLine
                            File.AppendAllText(dosyasi, yazilacakicerik)
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure in the file branch is logged with the recorder's IP and the full
                    ' exception, and the user is shown the SD-card message. Lines not yet appended
                    ' are lost.
                    genel.errlogadd("m2014-4-Şamandıralı limnigraf sağım " + _mpemlim2014_3_basincli.ipdata.ip.ToString + "  " + ex.ToString)
                    HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." + vbNewLine + _
                                "Hatanın sık tekrarlanması halinde." + vbNewLine + _
                                "Lütfen PEMSANTAŞ yetkililerine bildiriniz...", False)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Dispatcher.Invoke runs Veri_Getir on the thread that owns this control and waits for it to
    ''' finish. WPF controls may only be changed from that thread.
    ''' </summary>
    Private Sub _mpemlim2014_4_rev1_samandirali_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2014_4_rev1_samandirali.EventLimnigrafBilgileriniAlindi
        Me.Dispatcher.Invoke(Sub()
                                 Veri_Getir(e)

                             End Sub)
    End Sub

End Class
