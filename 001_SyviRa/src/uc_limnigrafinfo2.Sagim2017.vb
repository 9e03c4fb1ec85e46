' Turns a completed float-type limnigraph download into stored water-level samples. The handler
' reads the event's byte buffer as big-endian 16-bit pairs in hundredths of a metre, and
' timestamps them from a start time stepped by the event's minute interval. Depending on
' ipdata.KayitSistemi, the samples go to the database through operations, or are appended as text
' lines to a per-station file with Ort, Max and Min summary lines. Either way, it first finds the
' time of the last stored sample and keeps only newer samples. This stops a repeated download from
' adding duplicate rows.
Imports System.IO
Imports Microsoft.Maps.MapControl.WPF
Imports System.Windows

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Supplies KayitSistemi and limnigrafdatakayitformat, and is passed to the operations calls.
    ''' The recording interval, flow-table file and IP are read from _mpemlim2017_samandirali.ipdata
    ''' instead, so both must be set before a download ends.
    ''' </summary>
    Public ipdata As Ip_Data_Type
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause below is attached to whatever instance is
    ''' assigned here. The handler also reads this object's pemliminfo, rawbytes and ipdata.
    ''' </summary>
    Public WithEvents _mpemlim2017_samandirali As velrerix_lim_2017_samandirali


    ''' <summary>
    ''' Runs once per finished download. Nothing happens when e._Error is True or KayitSistemi is
    ''' "2". Any exception that escapes the inner logic is swallowed by the outer Catch, so a
    ''' failure here never reaches the caller.
    ''' </summary>
    Private Sub _mpemlim2017_samandirali_EventLimnigrafYaniSagimBitti2(sender As Object, e As SagimEventTipi) Handles _mpemlim2017_samandirali.EventLimnigrafYaniSagimBitti2
        Try
            If e._Error = False Then
                ' Database path: samples are turned into OlcumSqlData rows and inserted in one
                ' call at the end.
                If ipdata.KayitSistemi = "1" Then 'takorava kayıtlı ise
                    Dim lastdata As operations.OlcumSqlData = operations.GetLastData(ipdata, _mpemlim2017_samandirali.pemliminfo)
                    ' Default cutoff is one minute before midnight of the device date, so every
                    ' sample of that day passes the "newer than" test. The latest stored row, if
                    ' any, replaces it.
                    Dim lastdate As Date = New Date(_mpemlim2017_samandirali.pemliminfo.LimDate.Year, _mpemlim2017_samandirali.pemliminfo.LimDate.Month, _mpemlim2017_samandirali.pemliminfo.LimDate.Day).AddMinutes(-1)
                    If lastdata IsNot Nothing Then lastdate = lastdata.ZAMAN
                    Dim kot As Double = _mpemlim2017_samandirali.pemliminfo.Kot
                    ' e.bassat is expected as "HH:MM"; the hour and minute are taken from fixed
                    ' positions and converted implicitly to Integer.
                    Dim startsaat As Integer = e.bassat.Substring(0, 2)
                    Dim startdakika As Integer = e.bassat.Substring(3, 2)
                    ' i sets how far from the end of e.bytes the pair loop stops. With 4 the last
                    ' pair is skipped; with 2 or 1 every pair of an even-length buffer is read.
                    Dim i = 4
                    ' The device reported a missing file. The buffer is rebuilt in one of two
                    ' ways, and kot is zeroed so the offset is not added.
                    If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." & vbCrLf & "Hatanın sık tekrarlanması halinde." & vbCrLf & "Lütfen durumu IXVATEC yetkililerine bildiriniz...", False)
                        ' e.ds is read as YYMMDD in its first six characters.
                        Dim myyear As String = "20" & e.ds.Substring(0, 2)
                        Dim mymonth As String = e.ds.Substring(2, 2)
                        Dim myday As String = e.ds.Substring(4, 2)

                        ' This applies only in the first six hours of the device clock, when e.ds
                        ' names the previous day of the same month: Day - 1 is compared, so it
                        ' never matches on day 1. In that case the raw bytes from the reader are
                        ' used.
                        If _mpemlim2017_samandirali.pemliminfo.LimDate.Hour < 6 And _mpemlim2017_samandirali.pemliminfo.LimDate.Year = CInt(myyear) And _mpemlim2017_samandirali.pemliminfo.LimDate.Month = CInt(mymonth) And _mpemlim2017_samandirali.pemliminfo.LimDate.Day - 1 = CInt(myday) Then
                            ReDim e.bytes(_mpemlim2017_samandirali.rawbytes.Length - 1)
                            i = 4
                            kot = 0
                            For k = 0 To e.bytes.Length - 1
                                e.bytes(k) = _mpemlim2017_samandirali.rawbytes(k)
                            Next
                            ' The first two sample slots are overwritten with the third sample,
                            ' bytes 4 and 5, so both leading readings copy it.
                            e.bytes(0) = _mpemlim2017_samandirali.rawbytes(4)
                            e.bytes(1) = _mpemlim2017_samandirali.rawbytes(5)
                            e.bytes(2) = _mpemlim2017_samandirali.rawbytes(4)
                            e.bytes(3) = _mpemlim2017_samandirali.rawbytes(5)
                        Else
                            ' Otherwise a zero-filled buffer sized for one day is used: 2880 is
                            ' 1440 minutes times 2 bytes. For otokayitsiklik 15 this gives 2880/15
                            ' + 2 = 194 as upper bound, so 195 bytes. With i = 2 the loop visits
                            ' 97 pairs, each giving level 0 plus nothing.
                            ReDim e.bytes(2880 / CInt(_mpemlim2017_samandirali.ipdata.otokayitsiklik) + 2)
                            i = 2
                            kot = 0
                        End If
                    ElseIf e.ds <> "" Then
                        ' A named file was read normally. Reading to Length - 1 takes every pair,
                        ' and the stored offset is dropped.
                        i = 1
                        kot = 0
                    End If

                    Dim newotomatikolcumlerx As New List(Of operations.OlcumSqlData)
                    ' Every pair gets a clock time, whether or not it is kept. The minute counter
                    ' always advances by e.dk, so timestamps stay aligned with the buffer
                    ' position.
                    For k = 0 To e.bytes.Length - i Step 2
                        ' Only one 60-minute carry is done per step, which is enough as long as
                        ' e.dk is at most 60. Hours are never wrapped at 24, so a 24:xx time fails
                        ' CDate and that sample is dropped by the empty Catch.
                        If startdakika >= 60 Then
                            startsaat += 1
                            startdakika -= 60
                        End If
                        Dim tezcektime As String = ""
                        If startsaat < 10 Then tezcektime &= "0"
                        tezcektime &= startsaat & ":"
                        If startdakika < 10 Then tezcektime &= "0"
                        tezcektime &= startdakika & ":00"

                        ' Big-endian 16-bit value plus kot, both in hundredths. For example, bytes
                        ' 0x01 and 0x2C with kot 0 give (256 + 44) / 100 = 3.00.
                        Dim sev As Double = (((e.bytes(k) * 256) + e.bytes(k + 1)) + kot) / 100

                        Try
                            ' A "HH:MM" end time is padded to "HH:MM:SS", so that it parses the
                            ' same way as the generated sample times.
                            If e.bitsat.Length < 6 Then e.bitsat &= ":00"
                            ' Both bounds are strict. A sample at exactly the last stored time, or
                            ' exactly at the end time, is not inserted.
                            If CDate(e.tar & " " & tezcektime).Ticks > lastdate.Ticks And CDate(e.tar & " " & tezcektime).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                Dim olc = New operations.OlcumSqlData
                                olc.ZAMAN = Convert.ToDateTime(e.tar & " " & tezcektime)
                                olc.NEM = 0
                                olc.SEVIYE = sev
                                ' The level is passed back in hundredths (SEVIYE * 100) to look up
                                ' flow from the station's flow-table file.
                                olc.ANLIKDEBI = genel.Get_Debi(_mpemlim2017_samandirali.ipdata.debiakimdosyasi, olc.SEVIYE * 100)
                                ' Air and water temperatures from the device are current readings,
                                ' so they are attached only to samples dated today.
                                If olc.ZAMAN.ToShortDateString = Now.ToShortDateString Then
                                    olc.SICAKLIK = _mpemlim2017_samandirali.pemliminfo.HavaSicakligi
                                    olc.SUSICAKLIK = _mpemlim2017_samandirali.pemliminfo.SuSicakligi
                                End If
                                olc.YAGIS = 0
                                newotomatikolcumlerx.Add(olc)
                            End If
                        Catch ex As Exception
                        End Try

                        startdakika += e.dk
                    Next
                    ' All kept rows are handed over in one call. An empty list is passed when
                    ' nothing was newer than lastdate.
                    operations.AddDataOlcumler(ipdata, _mpemlim2017_samandirali.pemliminfo, newotomatikolcumlerx)

                ElseIf ipdata.KayitSistemi <> "2" Then

                    ' Collects the data lines that will be appended to the station file after the
                    ' loop.
                    Dim FirstPartStream As String = ""
                    Try

                        Dim filepath As String = ""

                        ' Formats "0" and "1" both write to <StationNo>.txt in the app folder.
                        ' Format "2" writes a _KOT.dat file under a BOLGE_<Bolge> folder, which is
                        ' created when missing, and keeps Max/Min in a sibling .dat file.
                        If ipdata.limnigrafdatakayitformat = "0" Then
                            filepath = My.Settings.appklasoru & _mpemlim2017_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                            filepath = My.Settings.appklasoru & _mpemlim2017_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                            filepath = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2017_samandirali.pemliminfo.Bolge & "\" & _mpemlim2017_samandirali.pemliminfo.Bolge & "-" & _mpemlim2017_samandirali.pemliminfo.StationName & "_KOT.dat"
                            If Not Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2017_samandirali.pemliminfo.Bolge & "\") Then
                                Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2017_samandirali.pemliminfo.Bolge & "\")
                            End If
                        End If
                        ' Characters that are not allowed in a path are cleaned out, so the name
                        ' built from station fields can be used with File calls.
                        filepath = genel.Invalidpathtemizle(filepath)

                        Dim lastdate As Date
                        ' A new file gets the same 23:59 previous-day cutoff as the database path,
                        ' so the whole device day is written.
                        If Not IO.File.Exists(filepath) Then
                            lastdate = CDate(_mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00").AddMinutes(-1)
                        Else
                            ' sondatasor and sondatasor3 each return a last line from the file, or
                            ' "". A Min summary line starts with "Min  " followed by the
                            ' ten-character e.tar date, so Substring(5, 10) is that date.
                            Dim lastrecord As String = sondatasor(filepath)
                            If lastrecord = "" Then
                                lastrecord = sondatasor3(filepath)
                                If lastrecord = "" Then
                                    lastdate = CDate(_mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                ElseIf lastrecord.IndexOf("Min") <> -1 Then
                                    ' When only sondatasor3 finds a summary line, the cutoff moves
                                    ' to 23:59 of that same date. The summarised day is then
                                    ' treated as complete and not written again.
                                    lastdate = CDate(lastrecord.Substring(5, 10) & " 00:00:00").AddDays(1).AddMinutes(-1)
                                Else
                                    Try
                                        ' A data line is e.tar (10 characters), two spaces, then
                                        ' the time. Joining Substring(0, 10) with Substring(11,
                                        ' 11) gives "date HH:MM:SS" plus trailing spaces, which
                                        ' CDate parses.
                                        lastdate = CDate(lastrecord.Substring(0, 10) & lastrecord.Substring(11, 11)) 'OK
                                    Catch ex As Exception
                                        lastdate = CDate(_mpemlim2017_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                    End Try
                                End If
                            Else
                                If lastrecord.IndexOf("Min") <> -1 Then
                                    ' Here a summary line sets the cutoff to 23:59 of the day
                                    ' before its date, so that day's samples are appended again.
                                    ' This differs from the sondatasor3 branch above.
                                    lastdate = CDate(lastrecord.Substring(5, 10) & " 00:00:00").AddMinutes(-1)
                                Else
                                    ' In format "2" the summary lines live in the separate .dat
                                    ' file. Its last Min line is preferred. If it cannot be read
                                    ' or parsed, the last data line of the _KOT.dat file is used.
                                    If ipdata.limnigrafdatakayitformat = "2" Then
                                        Try
                                            Dim filepathminmax As String = ""
                                            filepathminmax = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2017_samandirali.pemliminfo.Bolge & "\" & _mpemlim2017_samandirali.pemliminfo.Bolge & "-" & _mpemlim2017_samandirali.pemliminfo.StationName & ".dat"
                                            Dim lastrecord3 As String = sondatasor4(filepathminmax)
                                            lastdate = CDate(lastrecord3.Substring(5, 10) & " 00:00:00").AddMinutes(-1)

                                        Catch ex As Exception
                                            lastdate = CDate(lastrecord.Substring(0, 10) & lastrecord.Substring(11, 11)) 'OK
                                        End Try
                                    Else
                                        lastdate = CDate(lastrecord.Substring(0, 10) & lastrecord.Substring(11, 11)) 'OK
                                    End If
                                End If
                            End If
                        End If

                        ' The offset from the device is kept only in the plain path. Every branch
                        ' below, including the missing-file one, resets it to 0.
                        Dim kot As Double = _mpemlim2017_samandirali.pemliminfo.Kot
                        Dim max As Double = 0
                        ' The start values let the first sample become both max and min. 999999 is
                        ' far above any level that two bytes can give, which is at most 655.35
                        ' plus the offset.
                        Dim min As Double = 999999
                        Dim deger_max As String = ""
                        Dim deger_min As String = ""

                        Dim ortalevel As Double = 0

                        Dim startsaat As Integer = e.bassat.Substring(0, 2)
                        Dim startdakika As Integer = e.bassat.Substring(3, 2)
                        Dim i = 4
                        Dim yagisanalogkayit As Boolean = False
                        Dim max_yagis As String = ""
                        Dim min_yagis As String = ""

                        ' Same buffer rebuild as the database path when the device reports the
                        ' file missing.
                        If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                            HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." & vbCrLf & "Hatanın sık tekrarlanması halinde." & vbCrLf & "Lütfen durumu IXVATEC yetkililerine bildiriniz...", False)
                            Dim myyear As String = "20" & e.ds.Substring(0, 2)
                            Dim mymonth As String = e.ds.Substring(2, 2)
                            Dim myday As String = e.ds.Substring(4, 2)

                            If _mpemlim2017_samandirali.pemliminfo.LimDate.Hour < 6 And _mpemlim2017_samandirali.pemliminfo.LimDate.Year = CInt(myyear) And _mpemlim2017_samandirali.pemliminfo.LimDate.Month = CInt(mymonth) And _mpemlim2017_samandirali.pemliminfo.LimDate.Day - 1 = CInt(myday) Then
                                ReDim e.bytes(_mpemlim2017_samandirali.rawbytes.Length - 1)
                                i = 4
                                kot = 0
                                For k = 0 To e.bytes.Length - 1
                                    e.bytes(k) = _mpemlim2017_samandirali.rawbytes(k)
                                Next
                                e.bytes(0) = _mpemlim2017_samandirali.rawbytes(4)
                                e.bytes(1) = _mpemlim2017_samandirali.rawbytes(5)
                                e.bytes(2) = _mpemlim2017_samandirali.rawbytes(4)
                                e.bytes(3) = _mpemlim2017_samandirali.rawbytes(5)
                            Else
                                ReDim e.bytes(2880 / CInt(_mpemlim2017_samandirali.ipdata.otokayitsiklik) + 2)
                                i = 2
                                kot = 0
                            End If

                        ElseIf e.ds <> "" Then
                            i = 1
                            Try
                                ' The ten characters before "-DATA" in e.basbilgiler are read as a
                                ' block. An "-DATA" too near the start, or an absent one, throws
                                ' and falls through to kot = 0.
                                Dim kayityiz As String = e.basbilgiler.Substring(e.basbilgiler.IndexOf("-DATA") - 10, 10)
                                ' A block framed by "3" at both ends carries raw values as single
                                ' characters. Each character's code must fit in a byte, or
                                ' Convert.ToByte throws and the Catch zeroes kot.
                                If kayityiz.Substring(0, 1) = "3" And kayityiz.Substring(9, 1) = "3" Then


                                    Dim hi As Integer = Convert.ToByte(kayityiz.Substring(1, 1)(0))
                                    Dim low As Integer = Convert.ToByte(kayityiz.Substring(2, 1)(0))


                                    ' Characters 1 and 2 make a 16-bit value, high byte first, in
                                    ' hundredths. Characters 3 and 4 give the hour and minute of
                                    ' that value, and characters 5 to 8 give the second value with
                                    ' its time.
                                    Dim alarmvoltvalue As Short = (hi * 256) + low
                                    Dim alarmchargevalue As Short = (Convert.ToByte(kayityiz.Substring(5, 1)(0)) * 256) + Convert.ToByte(kayityiz.Substring(6, 1)(0))

                                    ' The times are placed on today's date only to format them;
                                    ' the date part is discarded by ToLongTimeString.
                                    Dim startStr As String = New DateTime(Now.Year, Now.Month, Now.Day, Convert.ToByte(kayityiz.Substring(3, 1)(0)), Convert.ToByte(kayityiz.Substring(4, 1)(0)), 0).ToLongTimeString
                                    Dim EndStr As String = New DateTime(Now.Year, Now.Month, Now.Day, Convert.ToByte(kayityiz.Substring(7, 1)(0)), Convert.ToByte(kayityiz.Substring(8, 1)(0)), 0).ToLongTimeString

                                    ' These lines copy the data-line layout, with the value in two
                                    ' decimals and a comma separator. When yagisanalogkayit is
                                    ' set, they replace the computed Max/Min lines.
                                    max_yagis = e.tar & "  " & startStr & "   " & String.Format("{0:0.00}", alarmvoltvalue / 100).Replace(".", ",") & vbCrLf
                                    min_yagis = e.tar & "  " & EndStr & "   " & String.Format("{0:0.00}", alarmchargevalue / 100).Replace(".", ",") & vbCrLf
                                    yagisanalogkayit = True
                                    kot = 0
                                Else
                                    ' For any other block, the six characters before "-DATA" are
                                    ' read, and the offset is cleared as in every other branch.
                                    Dim katkiset As String = e.basbilgiler.Substring(e.basbilgiler.IndexOf("-DATA") - 6, 6)

                                    kot = 0
                                End If
                            Catch ex As Exception
                                kot = 0
                            End Try
                        End If

                        ' Same stepping and time building as the database loop. Here every visited
                        ' pair also feeds the average, max and min, not only those newer than
                        ' lastdate.
                        For k = 0 To e.bytes.Length - i Step 2
                            If startdakika >= 60 Then
                                startsaat += 1
                                startdakika -= 60
                            End If
                            Dim tezcektime As String = ""
                            If startsaat < 10 Then tezcektime &= "0"
                            tezcektime &= startsaat & ":"
                            If startdakika < 10 Then tezcektime &= "0"
                            tezcektime &= startdakika & ":00"

                            Dim sev As Double = (((e.bytes(k) * 256) + e.bytes(k + 1)) + kot) / 100
                            Try
                                ' For non-"2" formats, the midnight sample is replaced by the one
                                ' after it when that exists. A missing next pair throws, and the
                                ' original value is kept.
                                If ipdata.limnigrafdatakayitformat <> "2" Then
                                    If tezcektime = "00:00:00" Then
                                        If e.bytes.Length > 3 Then
                                            sev = (((e.bytes(k + 2) * 256) + e.bytes(k + 3)) + kot) / 100
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            ' Spike filter: a reading more than 1.00 m above both neighbours
                            ' becomes their mean. For example, 2.00, 3.50 and 2.10 turn 3.50 into
                            ' 2.05. The first and last pairs have no neighbour, so the index error
                            ' skips them.
                            Try
                                Dim minus1seviye As Double = (((e.bytes(k - 2) * 256) + e.bytes(k - 1)) + kot) / 100
                                Dim plus1seviye As Double = (((e.bytes(k + 2) * 256) + e.bytes(k + 3)) + kot) / 100
                                If minus1seviye + 1 < sev Then
                                    If plus1seviye + 1 < sev Then
                                        sev = (minus1seviye + plus1seviye) / 2
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            ' The sum includes samples outside the write window. The division
                            ' after the loop uses the pair count of the whole buffer.
                            ortalevel += sev

                            Try
                                If e.bitsat.Length < 6 Then

                                End If
                                ' There is no padding here, unlike the database path, so e.bitsat
                                ' must already parse with e.tar. Only samples strictly between
                                ' lastdate and the end time are written.
                                If CDate(e.tar & " " & tezcektime).Ticks > lastdate.Ticks And CDate(e.tar & " " & tezcektime).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                    ' The data line layout is date, two spaces, time, three
                                    ' spaces, then the level with two decimals and a comma. The
                                    ' lastdate parser above relies on these fixed offsets.
                                    FirstPartStream &= e.tar & "  " & tezcektime & "   " & String.Format("{0:0.00}", sev).Replace(".", ",") & vbCrLf
                                End If

                                ' With >= the latest of equal maxima is kept; with < the earliest
                                ' of equal minima is kept.
                                If sev >= max Then
                                    max = sev

                                    Try
                                        deger_max = e.tar & "  " & tezcektime & "   " & String.Format("{0:0.00}", sev).Replace(".", ",") & vbCrLf
                                    Catch ex As Exception
                                        deger_max = e.tar & "  " & tezcektime & "   " & String.Format("{0:0.00}", 0).Replace(".", ",") & vbCrLf
                                    End Try

                                End If

                                If sev < min Then
                                    min = sev
                                    Try
                                        deger_min = e.tar & "  " & tezcektime & "   " & String.Format("{0:0.00}", sev).Replace(".", ",") & vbCrLf
                                    Catch ex As Exception
                                        deger_min = e.tar & "  " & tezcektime & "   " & String.Format("{0:0.00}", 0).Replace(".", ",")
                                    End Try
                                End If
                            Catch ex As Exception

                            End Try

                            startdakika += e.dk
                        Next

                        ' For example, 96 pairs summing to 192.00 give an average of 2.00. The
                        ' divisor counts pairs not visited because of i.
                        ortalevel = ortalevel / (e.bytes.Length / 2)

                        ' The header is written only when the file is first created. Later
                        ' downloads append data lines directly under it.
                        If Not IO.File.Exists(filepath) Then
                            Dim stream As String = ""
                            stream &= "Dosya: " & e.ds & vbCrLf
                            stream &= "Tarih: " & Now.ToString & vbCrLf
                            stream &= "Yazılım: Ixvatec Hidro Server " & My.Application.Info.Version.ToString & vbCrLf
                            stream &= "Bolge: " & _mpemlim2017_samandirali.pemliminfo.Bolge & vbCrLf
                            stream &= "İstasyon No: " & _mpemlim2017_samandirali.pemliminfo.StationNo & vbCrLf
                            stream &= "İstasyon Adı: " & _mpemlim2017_samandirali.pemliminfo.StationName & vbCrLf
                            stream &= "Suyun Adı: " & _mpemlim2017_samandirali.pemliminfo.WaterName & vbCrLf
                            stream &= "Lim Kayit Aralik: " & _mpemlim2017_samandirali.ipdata.otokayitsiklik.ToString & vbCrLf
                            stream &= vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf
                            File.AppendAllText(filepath, stream)
                        End If

                        ' The data is appended even when empty. Nothing is rewritten, so the file
                        ' keeps growing across downloads.
                        File.AppendAllText(filepath, FirstPartStream)

                        ' Summary lines are written only when the device named a file.
                        If e.ds <> "" Then

                            ' Format "2" puts Max and Min in the separate .dat file without
                            ' "_KOT". That is the file the cutoff logic reads back through
                            ' sondatasor4.
                            If ipdata.limnigrafdatakayitformat = "2" Then
                                Dim filepath_minmaxX As String = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2017_samandirali.pemliminfo.Bolge & "\" & _mpemlim2017_samandirali.pemliminfo.Bolge & "-" & _mpemlim2017_samandirali.pemliminfo.StationName & ".dat"
                                Dim stream_minmax As String = ""
                                stream_minmax &= "Max  " & deger_max
                                stream_minmax &= "Min  " & deger_min
                                File.AppendAllText(filepath_minmaxX, stream_minmax)
                            Else
                                ' The leading blank line separates the summary from the data. An
                                ' Ort line is written only for format "0".
                                Dim stream2 As String = vbCrLf
                                If ipdata.limnigrafdatakayitformat = "0" Then
                                    stream2 &= "Ort  " & e.tar & "   " & String.Format("{0:0.00}", ortalevel).Replace(".", ",") & vbCrLf
                                End If
                                If yagisanalogkayit Then
                                    stream2 &= "Max  " & max_yagis
                                    stream2 &= "Min  " & min_yagis & vbCrLf
                                Else
                                    stream2 &= "Max  " & deger_max
                                    stream2 &= "Min  " & deger_min & vbCrLf
                                End If

                                File.AppendAllText(filepath, stream2)
                            End If

                        End If
                    Catch ex As Exception
                        ' Errors are logged with the device IP, and the user sees the SD-card
                        ' message. Lines already appended to the file stay there.
                        genel.errlogadd("m2017-1-Şamandıralı limnigraf sağım " & _mpemlim2017_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." & vbCrLf & "Hatanın sık tekrarlanması halinde." & vbCrLf & "Lütfen IXVATEC yetkililerine bildiriniz...", False)
                    End Try

                End If
            End If
        Catch ex2 As Exception

        End Try
    End Sub

End Class
