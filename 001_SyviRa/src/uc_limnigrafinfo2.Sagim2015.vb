' Turns a finished logger read into stored water-level readings, and the target depends on
' ipdata.KayitSistemi. With "1" it saves rows through operations, with "2" it does nothing, and
' any other value appends text lines to a per-station file. Both working paths walk e.bytes two
' bytes at a time as big-endian level counts. Each pair gets a clock time from e.bassat plus e.dk
' minutes per step, and a reading is kept only if it falls after the last stored time and before
' e.tar plus e.bitsat. The file path also tracks max, min and mean levels and appends a summary
' block whose "Min" line the cutoff parsing recognises on later reads.
Imports System.IO
Imports Microsoft.VisualBasic
Imports SpreadsheetLight
Imports System.Windows
Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Runs when a logger read finishes and does nothing when e._Error is set. Failures outside
    ''' the inner Try blocks end the handler and are logged by the outer Catch.
    ''' </summary>
    Private Sub _mpemlim2015_1_samandirali_EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi) Handles _mpemlim2015_1_samandirali.EventLimnigrafYaniSagimBitti2
        Try


            If Not e._Error Then


                If ipdata.KayitSistemi = "1" Then

                    Dim olcum_o As operations.OlcumSqlData = operations.GetLastData(ipdata, _mpemlim2015_1_samandirali.pemliminfo)
                    ' The fallback cutoff is 23:59 of the day before LimDate, so with no stored
                    ' rows every reading of LimDate's day from 00:00 on passes the strict
                    ' later-than test below.
                    Dim lastdata As DateTime = New DateTime(_mpemlim2015_1_samandirali.pemliminfo.LimDate.Year, _mpemlim2015_1_samandirali.pemliminfo.LimDate.Month, _mpemlim2015_1_samandirali.pemliminfo.LimDate.Day).AddMinutes(-1)
                    If olcum_o IsNot Nothing Then
                        lastdata = olcum_o.ZAMAN
                    End If

                    Dim kot As Double = _mpemlim2015_1_samandirali.pemliminfo.Kot
                    ' e.bassat is read with hours in characters 0-1 and minutes in 3-4, so "08:30"
                    ' starts the clock at 8 h 30 min; a shorter string throws and the outer Catch
                    ' logs it.
                    Dim bassaatsaat As Integer = CInt(e.bassat.Substring(0, 2))
                    Dim bassaatdk As Integer
                    bassaatdk = CInt(e.bassat.Substring(3, 2))
                    ' index sets where the pair loop stops: with 4 the last pair is never read,
                    ' with 2 every pair of an even-length buffer is read, and with 1 the loop
                    ' reaches Length-1. kot stays pemliminfo.Kot only when neither branch below
                    ' runs.
                    Dim index As Integer = 4
                    If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." _
                                   & vbNewLine & "Hatanın sık tekrarlanması halinde." _
                                   & vbNewLine & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", False)

                        ' e.ds is read as two-digit year, month and day, and the year gets "20"
                        ' prefixed.
                        Dim yil As String = "20" & e.ds.Substring(0, 2)
                        Dim ay As String = e.ds.Substring(2, 2)
                        Dim gun As String = e.ds.Substring(4, 2)

                        ' The raw device buffer is reused only before 06:00 and only when e.ds
                        ' names the day before LimDate. And evaluates every operand, so a
                        ' non-numeric e.ds throws here even when the hour test is false.
                        If _mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour < 6 And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Year = CInt(yil) And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Month = CInt(ay) And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Day = CInt(gun) Then
                            ' The whole raw buffer is copied, then its first four bytes are
                            ' overwritten with rawbytes(4) and (5) twice, so the first three
                            ' readings all equal the third raw reading.
                            ReDim e.bytes(_mpemlim2015_1_samandirali.rawbytes.Length - 1)
                            index = 4
                            kot = 0
                            For len As Integer = 0 To e.bytes.Length - 1
                                e.bytes(len) = _mpemlim2015_1_samandirali.rawbytes(len)
                            Next
                            e.bytes(0) = _mpemlim2015_1_samandirali.rawbytes(4)
                            e.bytes(1) = _mpemlim2015_1_samandirali.rawbytes(5)
                            e.bytes(2) = _mpemlim2015_1_samandirali.rawbytes(4)
                            e.bytes(3) = _mpemlim2015_1_samandirali.rawbytes(5)
                        Else
                            ' The buffer is zero-filled, so every reading comes out as 0 m. For
                            ' example, otokayitsiklik 10 gives an upper bound of 2880/10+2 = 290,
                            ' which is 291 bytes. A zero interval makes CInt overflow, and the
                            ' outer Try then ends the handler with only a log entry.
                            ReDim e.bytes(CInt((2880 / CInt(_mpemlim2015_1_samandirali.ipdata.otokayitsiklik)) + 2))
                            index = 2
                            kot = 0
                        End If

                    ElseIf e.ds <> "" Then


                        ' When the file name is known and no error marker is present, index 1 lets
                        ' the loop run to the last byte, and the stored offset kot is dropped.
                        index = 1
                        kot = 0

                    End If

                    Dim datalist As New List(Of operations.OlcumSqlData)
                    ' Each step reads one pair and then advances the clock by e.dk minutes.
                    ' Minutes over 59 roll into the hour once per step, so 50 + 15 = 65 becomes
                    ' the next hour and 5 minutes.
                    For len As Integer = 0 To e.bytes.Length - index Step 2
                        If bassaatdk >= 60 Then
                            bassaatsaat += 1
                            bassaatdk -= 60
                        End If
                        ' bits is a zero-padded "HH:MM:00". Hours are not wrapped, so a count
                        ' reaching 24 gives "24:00:00", which CDate rejects, and the inner Catch
                        ' drops that reading.
                        Dim bits As String = ""

                        If bassaatsaat < 10 Then bits &= "0"

                        bits &= bassaatsaat & ":"


                        If bassaatdk < 10 Then bits &= "0"


                        bits &= bassaatdk & ":00"
                        ' Level in metres is high byte × 256 + low byte + kot, divided by 100;
                        ' bytes 0x01 0x2C with kot 0 give (256 + 44) / 100 = 3.00.
                        Dim seviye As Double = (((e.bytes(len) * 256) + e.bytes(len + 1)) + kot) / 100

                        Try
                            ' The padding is applied to the event object itself, so "14:30"
                            ' becomes "14:30:00" once and later iterations see the padded value.
                            If e.bitsat.Length < 6 Then
                                e.bitsat &= ":00"
                            End If
                            ' Both bounds are strict, so a reading exactly at lastdata or exactly
                            ' at e.tar plus e.bitsat is not kept, and the last stored row is not
                            ' added again.
                            If CDate(e.tar & " " & bits).Ticks > lastdata.Ticks And CDate(e.tar & " " & bits).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                Dim o As New operations.OlcumSqlData
                                o.ZAMAN = Convert.ToDateTime(e.tar & " " & bits)
                                o.NEM = 0
                                o.SEVIYE = seviye
                                ' Get_Debi is given the level in centimetres, so 3.00 m is passed
                                ' as 300.
                                o.ANLIKDEBI = genel.Get_Debi(_mpemlim2015_1_samandirali.ipdata.debiakimdosyasi, CInt(o.SEVIYE * 100))
                                ' The pemliminfo temperatures are attached only to rows whose
                                ' short date string matches today's; other rows leave those fields
                                ' unset.
                                If o.ZAMAN.ToShortDateString() = Now.ToShortDateString() Then
                                    o.SICAKLIK = _mpemlim2015_1_samandirali.pemliminfo.HavaSicakligi
                                    o.SUSICAKLIK = _mpemlim2015_1_samandirali.pemliminfo.SuSicakligi
                                End If

                                o.YAGIS = 0
                                datalist.Add(o)
                            End If

                        Catch ex As Exception
                        End Try

                        bassaatdk += e.dk
                    Next

                    ' All kept rows go to the database in one call after the loop; if no reading
                    ' passed the window, the list is empty.
                    operations.AddDataOlcumler(ipdata, _mpemlim2015_1_samandirali.pemliminfo, datalist)
                ElseIf ipdata.KayitSistemi = "2" Then

                Else

                    Try



                        Dim str_sd_komut As String = ""

                        Dim filepath As String = ""
                        ' Formats 0 and 1 share one text file named by station number. Format 2
                        ' writes a _KOT.dat file in a BOLGE_ subfolder, which is created if
                        ' absent. Any other format leaves filepath empty before cleaning.
                        If ipdata.limnigrafdatakayitformat = "0" Then

                            filepath = My.Settings.appklasoru & _mpemlim2015_1_samandirali.pemliminfo.StationNo & ".txt"

                        ElseIf ipdata.limnigrafdatakayitformat = "1" Then

                            filepath = My.Settings.appklasoru & _mpemlim2015_1_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                            filepath = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & "_KOT.dat"


                            If Not System.IO.Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\") Then
                                System.IO.Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\")
                            End If

                        End If

                        filepath = genel.Invalidpathtemizle(filepath)
                        Dim sonzaman As DateTime
                        ' A new file starts its cutoff at 23:59 of the day before LimDate, so the
                        ' whole of LimDate's day can be written.
                        If Not System.IO.File.Exists(filepath) Then
                            sonzaman = CDate(_mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00").AddMinutes(-1)

                        Else
                            ' sondatasor is tried first, and sondatasor3 only when that returns an
                            ' empty string. If both are empty the cutoff is LimDate's midnight,
                            ' which the strict test uses to exclude a 00:00:00 reading.
                            Dim sonzamanstr As String = sondatasor(filepath)
                            If sonzamanstr = "" Then
                                sonzamanstr = sondatasor3(filepath)
                                If sonzamanstr = "" Then
                                    sonzaman = CDate(_mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                ElseIf sonzamanstr.IndexOf("Min") <> -1 Then
                                    ' A "Min  " summary line holds its 10-character date at index
                                    ' 5, right after the five-character prefix, so the cutoff
                                    ' becomes 23:59 of that date.
                                    sonzaman = CDate(sonzamanstr.Substring(5, 10) & " 00:00:00").AddDays(1).AddMinutes(-1)
                                Else
                                    Try
                                        ' Data lines are e.tar, two spaces, then the time. The 11
                                        ' characters from index 11 are the second space, the
                                        ' eight-character time and two trailing spaces, so date
                                        ' and time join with a single space; if parsing fails, the
                                        ' cutoff falls back to LimDate's midnight.
                                        sonzaman = CDate(sonzamanstr.Substring(0, 10) & sonzamanstr.Substring(11, 11))
                                    Catch ex As Exception
                                        sonzaman = CDate(_mpemlim2015_1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                    End Try
                                End If
                            ElseIf sonzamanstr.IndexOf("Min") <> -1 Then
                                ' As from sondatasor3 above, the cutoff is 23:59 of the summary
                                ' date, so that summarised day is not written again.
                                sonzaman = CDate(sonzamanstr.Substring(5, 10) & " 00:00:00").AddDays(1).AddMinutes(-1)
                            Else
                                ' Format 2 keeps its summaries in the separate .dat file, which
                                ' live reads don't write, so in every format the cutoff is the last
                                ' data line, as in the 2014-3 panel.
                                sonzaman = CDate(sonzamanstr.Substring(0, 10) & sonzamanstr.Substring(11, 11))
                            End If
                        End If

                        ' Max starts at 0 and min at 999999 so the first reading replaces both.
                        ' ort sums every visited level, including those outside the write window.
                        Dim kot As Double = _mpemlim2015_1_samandirali.pemliminfo.Kot
                        Dim maxseviye As Double = 0
                        Dim minseviye As Double = 999999
                        Dim maxzamanstr As String = ""
                        Dim minzamanstr As String = ""

                        Dim ort As Double = 0

                        Dim bassaatsaat As Integer = CInt(e.bassat.Substring(0, 2))

                        Dim bassaatdk As Integer = CInt(e.bassat.Substring(3, 2))


                        ' index_byte limits this loop the same way index limits the database loop.
                        Dim index_byte As Integer = 4
                        ' The vardiday_ fields hold max and min lines taken from the device
                        ' header; once set, they replace the computed max and min in the summary.
                        Dim vardiday_basladi As Boolean = False
                        Dim vardiday_maxzaman As String = ""
                        Dim vardiday_minzaman As String = ""
                        If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                            HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." _
                                       & vbNewLine & "Hatanın sık tekrarlanması halinde." _
                                       & vbNewLine & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", False)

                            Dim yil As String = "20" & e.ds.Substring(0, 2)
                            Dim ay As String = e.ds.Substring(2, 2)
                            Dim gun As String = e.ds.Substring(4, 2)

                            If _mpemlim2015_1_samandirali.pemliminfo.LimDate.Hour < 6 And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Year = CInt(yil) And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Month = CInt(ay) And _mpemlim2015_1_samandirali.pemliminfo.LimDate.AddDays(-1).Day = CInt(gun) Then
                                ReDim e.bytes(_mpemlim2015_1_samandirali.rawbytes.Length - 1)
                                index_byte = 4
                                kot = 0
                                For len As Integer = 0 To e.bytes.Length - 1
                                    e.bytes(len) = _mpemlim2015_1_samandirali.rawbytes(len)
                                Next
                                e.bytes(0) = _mpemlim2015_1_samandirali.rawbytes(4)
                                e.bytes(1) = _mpemlim2015_1_samandirali.rawbytes(5)
                                e.bytes(2) = _mpemlim2015_1_samandirali.rawbytes(4)
                                e.bytes(3) = _mpemlim2015_1_samandirali.rawbytes(5)
                            Else
                                ReDim e.bytes(CInt((2880 / CInt(_mpemlim2015_1_samandirali.ipdata.otokayitsiklik)) + 2))
                                index_byte = 2
                                kot = 0
                            End If
                        Else
                            If e.ds <> "" Then


                                index_byte = 1

                                Try

                                    ' The ten characters just before "-DATA" in e.basbilgiler are
                                    ' a header block. Without "-DATA" the start index is negative,
                                    ' Substring throws, and the Catch only clears kot.
                                    Dim bytesaatstr As String = e.basbilgiler.Substring((e.basbilgiler.IndexOf("-DATA") - 10), 10)


                                    ' A block framed by '3' at both ends is read as character
                                    ' codes: characters 1-2 are the max level's high and low
                                    ' bytes, 3-4 its hour and minute, 5-6 the min level and 7-8
                                    ' its hour and minute.
                                    If bytesaatstr.Substring(0, 1) = "3" And bytesaatstr.Substring(9, 1) = "3" Then
                                        Dim max_kot_byte As Byte = Convert.ToByte(bytesaatstr.Substring(1, 1)(0))
                                        Dim min_kot_byte As Byte = Convert.ToByte(bytesaatstr.Substring(2, 1)(0))

                                        ' The two codes form a 16-bit count, so codes 1 and 44
                                        ' give 300, written as 3,00.
                                        Dim max_kot_byte16 As Int16 = ((max_kot_byte * 256) + min_kot_byte)

                                        Dim min_kot_byte16 As Int16 = ((Convert.ToByte(bytesaatstr.Substring(5, 1)(0)) * 256) + Convert.ToByte(bytesaatstr.Substring(6, 1)(0)))

                                        ' Today's date is used only to build a DateTime; just the
                                        ' long time string is kept, and it is paired with e.tar.
                                        Dim vardmaxtarih As String = New DateTime(Now.Year, Now.Month, Now.Day, Convert.ToByte(bytesaatstr.Substring(3, 1)(0)), Convert.ToByte(bytesaatstr.Substring(4, 1)(0)), 0).ToLongTimeString
                                        Dim vardmintarih As String = New DateTime(Now.Year, Now.Month, Now.Day, Convert.ToByte(bytesaatstr.Substring(7, 1)(0)), Convert.ToByte(bytesaatstr.Substring(8, 1)(0)), 0).ToLongTimeString
                                        ' The decimal point is swapped for a comma to match the
                                        ' data lines, so 3.00 is written as "3,00".
                                        vardiday_maxzaman = e.tar & "  " & vardmaxtarih & "   " & String.Format("{0:0.00}", max_kot_byte16 / 100).Replace(".", ",") & vbNewLine
                                        vardiday_minzaman = e.tar & "  " & vardmintarih & "   " & String.Format("{0:0.00}", min_kot_byte16 / 100).Replace(".", ",") & vbNewLine
                                        vardiday_basladi = True

                                        kot = 0
                                    Else

                                        Dim bytesure_zaman As String = e.basbilgiler.Substring((e.basbilgiler.IndexOf("-DATA") - 6), 6)


                                        kot = 0
                                    End If
                                Catch ex As Exception
                                    kot = 0
                                End Try

                            End If
                        End If
                        For len As Integer = 0 To e.bytes.Length - index_byte Step 2
                            If bassaatdk >= 60 Then
                                bassaatsaat += 1
                                bassaatdk -= 60
                            End If

                            Dim bits As String = ""
                            If bassaatsaat < 10 Then bits &= "0"


                            bits &= bassaatsaat & ":"


                            If bassaatdk < 10 Then bits &= "0"


                            bits &= bassaatdk & ":00"

                            Dim seviye As Double = (((e.bytes(len) * 256) + e.bytes(len + 1)) + kot) / 100
                            Try

                                ' Except in format 2, a reading stamped exactly 00:00:00 takes the
                                ' level of the next pair instead. Near the buffer end the
                                ' out-of-range read is caught and the original level stays.
                                If ipdata.limnigrafdatakayitformat <> "2" Then
                                    If bits = "00:00:00" Then
                                        If e.bytes.Length > 3 Then
                                            seviye = (((e.bytes(len + 2) * 256) + e.bytes(len + 3)) + kot) / 100
                                        End If
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' A level more than 1 m above both neighbours is replaced by their
                            ' mean, so 2.00, 3.50, 2.10 becomes 2.00, 2.05, 2.10. When a neighbour
                            ' index falls outside e.bytes, the read throws and the level stays
                            ' unfiltered; this always happens for the first pair.
                            Try
                                Dim seviye_bir_once As Double = (((e.bytes(len - 2) * 256) + e.bytes(len - 1)) + kot) / 100
                                Dim seviye_bir_sonra As Double = (((e.bytes(len + 2) * 256) + e.bytes(len + 3)) + kot) / 100
                                If seviye_bir_once + 1 < seviye Then
                                    If seviye_bir_sonra + 1 < seviye Then
                                        seviye = (seviye_bir_once + seviye_bir_sonra) / 2
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                            ' ort is summed before the time window test, so it covers every
                            ' visited reading, whether or not it is written.
                            ort += seviye
                            Try


                                If e.bitsat.Length < 6 Then
                                End If
                                ' Only readings strictly between sonzaman and e.tar plus e.bitsat
                                ' become lines of date, two spaces, time, three spaces and level.
                                ' The cutoff parsing above relies on those gaps.
                                If CDate(e.tar & " " & bits).Ticks > sonzaman.Ticks And CDate(e.tar & " " & bits).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                    str_sd_komut &= e.tar & "  " & bits & "   " & String.Format("{0:0.00}", seviye).Replace(".", ",") & vbNewLine
                                End If
                                ' Max uses >= so the latest of equal highs wins, while min uses <
                                ' so the earliest of equal lows is kept. Both cover readings whose
                                ' time parsed, whether or not they were written.
                                If seviye >= maxseviye Then
                                    maxseviye = seviye

                                    Try
                                        maxzamanstr = e.tar & "  " & bits & "   " & String.Format("{0:0.00}", seviye).Replace(".", ",") & vbNewLine
                                    Catch ex As Exception
                                        maxzamanstr = e.tar & "  " & bits & "   " & String.Format("{0:0.00}", 0).Replace(".", ",") & vbNewLine

                                    End Try

                                End If
                                If seviye < minseviye Then
                                    minseviye = seviye

                                    Try
                                        minzamanstr = e.tar & "  " & bits & "   " & String.Format("{0:0.00}", seviye).Replace(".", ",") & vbNewLine
                                    Catch ex As Exception
                                        minzamanstr = e.tar & "  " & bits & "   " & String.Format("{0:0.00}", 0).Replace(".", ",")

                                    End Try


                                End If
                            Catch ex As Exception
                            End Try

                            bassaatdk += e.dk
                        Next


                        ' The divisor is half of e.bytes.Length, so 290 bytes give 145. It counts
                        ' every pair in the buffer, whether or not the loop reached it.
                        ort /= e.bytes.Length / 2


                        ' A header block is written only when the file is new, before the first
                        ' data lines. It records e.ds, the current time, the application version,
                        ' station details and the logging interval.
                        If Not System.IO.File.Exists(filepath) Then

                            Dim txtcon1 As String = ""
                            txtcon1 &= "Dosya: " & e.ds & vbNewLine
                            txtcon1 &= "Tarih: " & Now.ToString() & vbNewLine
                            txtcon1 &= "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString() & vbNewLine
                            txtcon1 &= "Bolge: " & _mpemlim2015_1_samandirali.pemliminfo.Bolge & vbNewLine
                            txtcon1 &= "İstasyon No: " & _mpemlim2015_1_samandirali.pemliminfo.StationNo & vbNewLine
                            txtcon1 &= "İstasyon Adı: " & _mpemlim2015_1_samandirali.pemliminfo.StationName & vbNewLine
                            txtcon1 &= "Suyun Adı: " & _mpemlim2015_1_samandirali.pemliminfo.WaterName & vbNewLine
                            txtcon1 &= "Lim Kayit Aralik: " & _mpemlim2015_1_samandirali.ipdata.otokayitsiklik.ToString() & vbNewLine

                            txtcon1 &= vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                            File.AppendAllText(filepath, txtcon1)

                        End If
                        ' An empty str_sd_komut adds nothing to the file.
                        File.AppendAllText(filepath, str_sd_komut)

                        ' The summary is written only when e.ds names a read file. Format 2 writes
                        ' plain Max and Min lines to a separate region .dat file. Other formats
                        ' append a blank line, an Ort line (format 0 only) and Max/Min lines to
                        ' the data file itself, using the device header values when they were
                        ' parsed.
                        If e.ds <> "" Then
                            If ipdata.limnigrafdatakayitformat = "2" Then

                                Dim filepathMinMax As String = ""
                                filepathMinMax = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2015_1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2015_1_samandirali.pemliminfo.StationName & ".dat"


                                Dim txt_dat_file As String = ""
                                txt_dat_file &= "Max  " & maxzamanstr
                                txt_dat_file &= "Min  " & minzamanstr
                                File.AppendAllText(filepathMinMax, txt_dat_file)
                            Else
                                Dim txt_dat_file As String = vbNewLine
                                If ipdata.limnigrafdatakayitformat = "0" Then

                                    txt_dat_file &= "Ort  " & e.tar & "   " & String.Format("{0:0.00}", ort).Replace(".", ",") & vbNewLine
                                End If
                                If vardiday_basladi Then
                                    txt_dat_file &= "Max  " & vardiday_maxzaman
                                    txt_dat_file &= "Min  " & vardiday_minzaman & vbNewLine
                                Else

                                    txt_dat_file &= "Max  " & maxzamanstr
                                    txt_dat_file &= "Min  " & minzamanstr & vbNewLine
                                End If
                                File.AppendAllText(filepath, txt_dat_file)

                            End If
                        End If

                    Catch ex As Exception
                        ' A failure here is logged with the logger's IP and also shown to the
                        ' user; lines already appended stay in the file.
                        genel.errlogadd("m2015-1-Şamandıralı_rev1 limnigraf sağım " & _mpemlim2015_1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)

                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." _
                                   & vbNewLine & "Hatanın sık tekrarlanması halinde." _
                                   & vbNewLine & "Lütfen PEMSANTAŞ yetkililerine bildiriniz...", False)

                    End Try


                End If
            End If
        Catch ex As Exception
            genel.errlogadd("m2015-1-Şamandıralı_rev1 limnigraf sağım " & ipdata.ip & "  " & ex.ToString)
        End Try
    End Sub

End Class
