' Turns a finished readout from the float-type 2014-4 rev1 limnigraph into stored water levels,
' and passes received station info to a separate handler object on the UI thread. The readout
' handler decodes the event's byte array as pairs of big-endian level values, each stamped from
' the start time plus a fixed minute step. Samples newer than the last stored moment are kept, and
' samples from the end time on are left out. The system chosen in ipdata.KayitSistemi decides
' where they go: "1" sends a list to the database, "2" stores nothing, and any other value appends
' lines to a station text file with Ort, Max and Min summary lines.
Imports System.Windows.Threading
Imports System.Net.Mail
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports System.ServiceModel
Imports SpreadsheetLight
Imports Microsoft.Maps.MapControl.WPF
Imports SyviRa.genel

Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Runs on the thread that raises the device event, with no dispatcher call, and uses both the
    ''' device's pemliminfo and ipdata and this control's own ipdata.
    ''' </summary>
    Private Sub _mpemlim2014_4_rev1_samandirali_EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi) Handles _mpemlim2014_4_rev1_samandirali.EventLimnigrafYaniSagimBitti2
        Try
            ' Nothing happens when e._Error is set. Exceptions in the database path end at the
            ' outer Catch, which logs them; the text path logs its own.
            If e._Error = False Then

                ' KayitSistemi is compared as text, so a value like "01" falls through to the
                ' text-file branch.
                If ipdata.KayitSistemi = "1" Then
                    Dim lastmeas As operations.OlcumSqlData = operations.GetLastData(ipdata, _mpemlim2014_4_rev1_samandirali.pemliminfo)
                    ' The default cutoff is 23:59 of the day before LimDate, so a 00:00 sample of
                    ' that day still counts as new; the last stored ZAMAN replaces it when the
                    ' database has a row.
                    Dim lastzaman As DateTime = New DateTime(_mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Year, _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Month, _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Day).AddMinutes(-1)
                    If lastmeas IsNot Nothing Then lastzaman = lastmeas.ZAMAN
                    Dim sabitkot As Double = _mpemlim2014_4_rev1_samandirali.pemliminfo.Kot
                    ' Assumes bassat is "HH:MM" with the separator at index 2; any other layout
                    ' throws and ends at the outer Catch.
                    Dim saat As Integer = CInt(e.bassat.Substring(0, 2))
                    Dim dakika As Integer = CInt(e.bassat.Substring(3, 2))

                    ' baslangic sets where the loop stops: with 4 the final byte pair is not read,
                    ' with 2 or 1 every pair of an even-length array is.
                    Dim baslangic As Integer = 4
                    ' The BULUNAMADI marker in the header text is the only signal for this
                    ' recovery branch.
                    If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                        HataYenile("Limnigraf sağım problemi. SD Kart hatası mevcut olabilir." & vbCrLf & "Hatanın sık tekrarlanması halinde." & vbCrLf & "Lütfen durumu PEMSANTAŞ yetkililerine bildiriniz...", False)
                        ' The first six characters of ds are read as YYMMDD, with "20" put in
                        ' front of the year.
                        Dim mgun As String = "20" & e.ds.Substring(0, 2)
                        Dim mayv As String = e.ds.Substring(2, 2)
                        Dim mgunv As String = e.ds.Substring(4, 2)
                        ' Recovery from the device's raw buffer is tried only before 06:00, and
                        ' only when ds names the day before LimDate.
                        If _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Hour < 6 And _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.AddDays(-1).Year = CInt(mgun) And _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.AddDays(-1).Month = CInt(mayv) And _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.AddDays(-1).Day = CInt(mgunv) Then

                            ' ReDim without Preserve drops the decoded samples, and the copy below
                            ' refills the array from rawbytes at the same length.
                            ReDim e.bytes(_mpemlim2014_4_rev1_samandirali.rawbytes.Length - 1)
                            baslangic = 4
                            sabitkot = 0

                            For i As Integer = 0 To e.bytes.Length - 1
                                e.bytes(i) = _mpemlim2014_4_rev1_samandirali.rawbytes(i)
                            Next
                            ' The first two pairs are overwritten with the third pair (raw bytes 4
                            ' and 5), so the first two readings repeat it.
                            e.bytes(0) = _mpemlim2014_4_rev1_samandirali.rawbytes(4)
                            e.bytes(1) = _mpemlim2014_4_rev1_samandirali.rawbytes(5)
                            e.bytes(2) = _mpemlim2014_4_rev1_samandirali.rawbytes(4)
                            e.bytes(3) = _mpemlim2014_4_rev1_samandirali.rawbytes(5)
                        Else

                            ' The array becomes all zeros, sized for two bytes per sample over a
                            ' day plus padding; with otokayitsiklik 15 that is 2*1440/15+2 = 194
                            ' as upper bound, 195 bytes, giving 97 zero levels.
                            ReDim e.bytes(CInt(2 * 24 * 60 / CInt(_mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik) + 2))
                            baslangic = 2
                            sabitkot = 0
                        End If

                    ElseIf e.ds <> "" Then
                        ' Kot is added only when ds is empty and the marker is absent; every other
                        ' case sets sabitkot to 0.
                        baslangic = 1
                        sabitkot = 0
                    End If

                    Dim OlcumListesi = New List(Of operations.OlcumSqlData)

                    ' Each sample reads bytes i and i+1, so the stop point set by baslangic must
                    ' leave i+1 inside the array.
                    For i = 0 To e.bytes.Length - baslangic Step 2
                        ' Only one 60-minute carry is done per step, and the hour never wraps, so
                        ' a sample at hour 24 fails CDate and is dropped by the empty Catch.
                        If dakika >= 60 Then
                            saat = saat + 1
                            dakika = dakika - 60
                        End If
                        Dim str As String = ""
                        If saat < 10 Then str = str & "0"
                        str = str & saat & ":"
                        If dakika < 10 Then str = str & "0"
                        str = str & dakika & ":00"

                        ' The value is hundredths of a metre: bytes 1 and 44 with sabitkot 0 give
                        ' 300, that is 3.00.
                        Dim yeniseviye As Double = (e.bytes(i) * 256 + e.bytes(i + 1) + sabitkot) / 100.0

                        Try
                            ' Pads the event's own bitsat from "HH:MM" to "HH:MM:00", so later
                            ' iterations and any other reader of e see the padded value.
                            If e.bitsat.Length < 6 Then e.bitsat = e.bitsat & ":00"
                            ' Both limits are strict: a sample at exactly lastzaman or at exactly
                            ' the end time is not stored.
                            If CDate(e.tar & " " & str).Ticks > lastzaman.Ticks And CDate(e.tar & " " & str).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                Dim yenimeas As New operations.OlcumSqlData
                                yenimeas.ZAMAN = Convert.ToDateTime(e.tar & " " & str)
                                yenimeas.NEM = 0
                                yenimeas.SEVIYE = yeniseviye
                                ' Get_Debi is given the level times 100, the value before the
                                ' division by 100.
                                yenimeas.ANLIKDEBI = genel.Get_Debi(_mpemlim2014_4_rev1_samandirali.ipdata.debiakimdosyasi, yenimeas.SEVIYE * 100)
                                ' Air and water temperatures come from the current device info, so
                                ' only samples dated today get them; others keep the type's
                                ' default.
                                If yenimeas.ZAMAN.ToShortDateString = Date.Now.ToShortDateString Then
                                    yenimeas.SICAKLIK = CType(_mpemlim2014_4_rev1_samandirali.pemliminfo.HavaSicakligi, Double)
                                    yenimeas.SUSICAKLIK = CType(_mpemlim2014_4_rev1_samandirali.pemliminfo.SuSicakligi, Double)
                                End If
                                yenimeas.YAGIS = 0
                                OlcumListesi.Add(yenimeas)
                            End If
                        Catch ex As Exception

                        End Try
                        dakika = dakika + e.dk
                    Next
                    ' The list is passed even when the time window left it empty.
                    operations.AddDataOlcumler(ipdata, _mpemlim2014_4_rev1_samandirali.pemliminfo, OlcumListesi)
                ElseIf ipdata.KayitSistemi = "2" Then
                    Exit Sub
                Else

                    ' Collects the in-window lines so they are appended in one write after the
                    ' loop.
                    Dim tamlimnigraf As String = ""
                    Try


                        Dim limnigraffilename As String = ""
                        ' Formats "0" and "1" write to the same StationNo.txt under appklasoru;
                        ' any other value leaves the name empty and the write throws to the inner
                        ' Catch.
                        If ipdata.limnigrafdatakayitformat = "0" Then
                            limnigraffilename = My.Settings.appklasoru & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                            limnigraffilename = My.Settings.appklasoru & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & ".txt"
                        ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                            limnigraffilename = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & "_KOT.dat"
                            ' Only format "2" uses a region subfolder, created here so the appends
                            ' further down do not fail.
                            If Not System.IO.Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\") Then System.IO.Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\")
                        End If


                        limnigraffilename = genel.Invalidpathtemizle(limnigraffilename)
                        Dim lastereveningtime As DateTime

                        ' A new file means nothing is stored yet, so the cutoff is 23:59 of the
                        ' day before LimDate.
                        if not System.io.File.exists(limnigraffilename) then
                            lastereveningtime = CDate(_mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00").AddMinutes(-1)
                        else
                            ' The two readers are tried in order; an empty result from both leaves
                            ' the cutoff at midnight of LimDate, which drops a 00:00:00 sample.
                            Dim sonuc = sondatasor(limnigraffilename)
                            if sonuc = "" then
                                sonuc = sondatasor3(limnigraffilename)
                                if sonuc = "" then
                                    lastereveningtime = CDate(_mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                else
                                    ' A last line starting "Min  " (five characters, as written
                                    ' below) has its date at index 5, and that whole day counts as
                                    ' done.
                                    if sonuc.indexof("Min") <> -1 then
                                        lastereveningtime = CDate(sonuc.Substring(5, 10) & " 00:00:00").AddDays(1).AddMinutes(-1)
                                    else
                                        ' A data line is the 10-character date, two spaces, then
                                        ' the time; Substring(11, 11) gives a space, the time and
                                        ' trailing spaces, which CDate accepts.
                                        Try
                                            lastereveningtime = CDate(sonuc.Substring(0, 10) & sonuc.Substring(11, 11))
                                        Catch ex As Exception
                                            lastereveningtime = CDate(_mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00")
                                        End Try
                                    End If
                                End If
                            else
                                if sonuc.indexof("Min") <> -1 then
                                    ' As in the branch above, the cutoff is 23:59 of the
                                    ' summarised day, so that day is not written again.
                                    lastereveningtime = CDate(sonuc.Substring(5, 10) & " 00:00:00").AddDays(1).AddMinutes(-1)
                                else
                                    ' Format "2" keeps its Max/Min lines in the separate .dat
                                    ' file, which live reads don't write, so in every format the
                                    ' cutoff is the last data line, as in the 2014-3 panel.
                                    lastereveningtime = CDate(sonuc.Substring(0, 10) & sonuc.Substring(11, 11))
                                End If
                            End If
                        End If


                        Dim sabitkot = _mpemlim2014_4_rev1_samandirali.pemliminfo.Kot
                        Dim maxseviye As Double = 0
                        Dim minseviye As Double = 999999
                        Dim maxstr As String = ""
                        Dim minstr As String = ""
                        Dim toplamseviye As Double = 0
                        Dim saat As Integer = CInt(e.bassat.Substring(0, 2))
                        Dim dakika As Integer = CInt(e.bassat.Substring(3, 2))

                        ' The text path sets baslangic as the database path does, but without the
                        ' raw-buffer recovery.
                        Dim baslangic As Integer = 4
                        Dim yenisistem As Boolean = False
                        Dim str4 As String = ""
                        Dim str5 As String = ""



                        If e.basbilgiler.IndexOf("BULUNAMADI") <> -1 Then
                            ReDim e.bytes(CInt(2 * 24 * 60 / CInt(_mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik) + 2))
                            baslangic = 2
                            sabitkot = 0
                        ElseIf e.ds <> "" Then
                            baslangic = 1
                            Try

                                ' Takes the ten characters just before "-DATA"; if the marker is
                                ' missing the negative start index throws and the Catch only
                                ' clears sabitkot.
                                Dim result As String = e.basbilgiler.Substring(e.basbilgiler.IndexOf("-DATA") - 10, 10)
                                ' A block that starts and ends with "2" is read as two
                                ' value-and-time pairs reported by the device.
                                If result.Substring(0, 1) = "2" And result.Substring(9, 1) = "2" Then
                                    ' Each character is one byte: characters 1 and 2 make a value
                                    ' in hundredths, 3 and 4 its hour and minute; characters 5 to
                                    ' 8 repeat that layout for tem. Convert.ToByte throws on a
                                    ' character above 255.
                                    Dim sev As Short = Convert.ToByte(result.Substring(1, 1).Chars(0)) * 256 + Convert.ToByte(result.Substring(2, 1).Chars(0))
                                    Dim tem As Short = Convert.ToByte(result.Substring(5, 1).Chars(0)) * 256 + Convert.ToByte(result.Substring(6, 1).Chars(0))
                                    Dim saatsev As String = Convert.ToByte(result.Substring(3, 1).Chars(0)).ToString & ":" & Convert.ToByte(result.Substring(4, 1).Chars(0)).ToString & ":00"
                                    Dim saattem As String = Convert.ToByte(result.Substring(7, 1).Chars(0)).ToString & ":" & Convert.ToByte(result.Substring(8, 1).Chars(0)).ToString & ":00"
                                    ' These lines replace the computed Max and Min later; the hour
                                    ' and minute are written without zero padding.
                                    str4 = e.tar & "  " & saatsev & "   " & String.Format("{0:0.00}", sev / 100).Replace(".", ",") & vbCrLf
                                    str5 = e.tar & "  " & saattem & "   " & String.Format("{0:0.00}", tem / 100).Replace(".", ",") & vbCrLf

                                    yenisistem = True
                                    sabitkot = 0
                                Else
                                    Dim result2 As String = e.basbilgiler.Substring(e.basbilgiler.IndexOf("-DATA") - 6, 6)
                                    sabitkot = 0
                                End If
                            Catch ex As Exception
                                sabitkot = 0
                            End Try

                        End If


                        For i = 0 To e.bytes.Length - baslangic Step 2
                            If dakika >= 60 Then
                                saat = saat + 1
                                dakika = dakika - 60
                            End If
                            Dim str As String = ""
                            If saat < 10 Then str = str & "0"
                            str = str & saat & ":"
                            If dakika < 10 Then str = str & "0"
                            str = str & dakika & ":00"

                            Dim yeniseviye As Double = (e.bytes(i) * 256 + e.bytes(i + 1) + sabitkot) / 100.0

                            Try
                                ' Outside format "2", a sample stamped 00:00:00 takes the value of
                                ' the next pair; past the array end the Catch keeps the original.
                                If ipdata.limnigrafdatakayitformat <> "2" Then
                                    If str = "00:00:00" AndAlso e.bytes.Length > 3 Then
                                        yeniseviye = (e.bytes(i + 2) * 256 + e.bytes(i + 3) + sabitkot) / 100.0
                                    End If
                                End If
                            Catch ex As Exception

                            End Try


                            ' A sample more than 1 above both raw neighbours is set to their mean:
                            ' 2.00, 3.50, 2.10 gives 2.05. The first and last samples have no
                            ' neighbour, so the Catch skips them.
                            Try
                                Dim onceki As Double = (e.bytes(i - 2) * 256 + e.bytes(i - 1) + sabitkot) / 100.0
                                Dim sonraki As Double = (e.bytes(i + 2) * 256 + e.bytes(i + 3) + sabitkot) / 100.0
                                If onceki + 1 < yeniseviye Then
                                    If sonraki + 1 < yeniseviye Then
                                        yeniseviye = (onceki + sonraki) / 2
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' The sum takes every sample, whatever its time, including ones later
                            ' left out of the file.
                            toplamseviye = toplamseviye + yeniseviye


                            Try
                                If e.bitsat.Length < 6 Then
                                End If
                                ' Same strict window as the database path; here bitsat is used as
                                ' it arrives, unpadded.
                                If CDate(e.tar & " " & str).Ticks > lastereveningtime.Ticks And CDate(e.tar & " " & str).Ticks < CDate(e.tar & " " & e.bitsat).Ticks Then
                                    tamlimnigraf = tamlimnigraf & e.tar & "  " & str & "   " & String.Format("{0:0.00}", yeniseviye).Replace(".", ",") & vbCrLf
                                End If

                                ' Max and Min cover every sample, not only the window; >= makes
                                ' the latest equal peak win, while < keeps the earliest minimum.
                                If yeniseviye >= maxseviye Then
                                    maxseviye = yeniseviye
                                    Try
                                        maxstr = e.tar & "  " & str & "   " & String.Format("{0:0.00}", yeniseviye).Replace(".", ",") & vbCrLf
                                    Catch ex2 As Exception
                                        maxstr = e.tar & "  " & str & "   " & String.Format("{0:0.00}", 0).Replace(".", ",") & vbCrLf
                                    End Try
                                End If

                                If yeniseviye < minseviye Then
                                    minseviye = yeniseviye
                                    Try
                                        minstr = e.tar & "  " & str & "   " & String.Format("{0:0.00}", yeniseviye).Replace(".", ",") & vbCrLf
                                    Catch ex2 As Exception
                                        minstr = e.tar & "  " & str & "   " & String.Format("{0:0.00}", 0).Replace(".", ",")
                                    End Try
                                End If
                            Catch ex As Exception

                            End Try
                            dakika = dakika + e.dk
                        Next
                        ' Divides by the pair count of the whole array, including a pair the loop
                        ' did not read, so a 194-byte array divides by 97.
                        toplamseviye = toplamseviye / (e.bytes.Length / 2)

                        ' The header goes in only when the file is still missing, so it always
                        ' comes before the first data lines.
                        If Not System.IO.File.Exists(limnigraffilename) Then
                            Dim filecreatestr As String = ""
                            filecreatestr = filecreatestr & "Dosya: " & e.ds & vbCrLf
                            filecreatestr = filecreatestr & "Tarih: " & Date.Now.ToString & vbCrLf
                            filecreatestr = filecreatestr & "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbCrLf
                            filecreatestr = filecreatestr & "Bolge: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & vbCrLf
                            filecreatestr = filecreatestr & "İstasyon No: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & vbCrLf
                            filecreatestr = filecreatestr & "İstasyon Adı: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & vbCrLf
                            filecreatestr = filecreatestr & "Suyun Adı: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.WaterName & vbCrLf
                            filecreatestr = filecreatestr & "Lim Kayit Aralik: " & _mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik.ToString & vbCrLf
                            filecreatestr = filecreatestr & vbCrLf & "TARIH       SAAT      SEVIYE(m)  " & vbCrLf

                            System.IO.File.AppendAllText(limnigraffilename, filecreatestr)
                        End If

                        ' Appends even when no sample passed the window, which writes nothing.
                        System.IO.File.AppendAllText(limnigraffilename, tamlimnigraf)


                        ' Summary lines are written only when ds is set, so the all-zero
                        ' BULUNAMADI run still gets one.
                        If e.ds <> "" Then
                            If ipdata.limnigrafdatakayitformat = "2" Then
                                Dim filename As String = ""
                                ' Format "2" puts Max and Min in a .dat file without the _KOT
                                ' suffix, so its data file never ends in a Min line.
                                filename = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & ".dat"

                                Dim maxminstr As String = ""
                                maxminstr = maxminstr & "Max  " & maxstr
                                maxminstr = maxminstr & "Min  " & minstr


                                System.IO.File.AppendAllText(filename, maxminstr)
                            Else
                                ' The leading blank line and the trailing one around the summary
                                ' set the file's layout, and the "Min  " prefix is what the cutoff
                                ' check above looks for.
                                Dim ortastr As String = vbCrLf
                                If ipdata.limnigrafdatakayitformat = "0" Then
                                    ortastr = ortastr & "Ort  " & e.tar & "   " & String.Format("{0:0.00}", toplamseviye).Replace(".", ",") & vbCrLf
                                End If
                                ' Device-reported Max and Min take the place of the values
                                ' computed from the samples.
                                If yenisistem = True Then
                                    ortastr = ortastr & "Max  " & str4
                                    ortastr = ortastr & "Min  " & str5 & vbCrLf
                                Else
                                    ortastr = ortastr & "Max  " & maxstr
                                    ortastr = ortastr & "Min  " & minstr & vbCrLf
                                End If
                                System.IO.File.AppendAllText(limnigraffilename, ortastr)
                            End If
                        End If
                    Catch ex As Exception
                        ' Logged with the device object's IP; all text-path errors, including file
                        ' I/O, end here, so the outer Catch does not log them again.
                        genel.errlogadd("m2014-4-Şamandıralı_rev1 limnigraf sağım " & _mpemlim2014_4_rev1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                    End Try
                End If

            End If
        Catch ex As Exception
            genel.errlogadd("m2014-4-Şamandıralı_rev1 limnigraf sağım " & ipdata.ip & "  " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the non-rev1 device field, not the one used by the readout handler above.
    ''' </summary>
    Private Sub _mpemlim2014_4_samandirali_EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi) Handles _mpemlim2014_4_samandirali.EventLimnigrafBilgileriniAlindi
        ' Invoke blocks the raising thread until the handler object's Isle call has finished on
        ' the UI thread.
        Me.Dispatcher.Invoke(Sub()
                                 Call New BilgiIslemci2014Samandirali With {.olay = e, .kontrol = Me}.Isle()
                                 End Sub)
    End Sub
End Class
