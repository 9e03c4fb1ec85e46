' Handles a fresh reading from a level station: when the event carries no error, it fills the
' labels, battery bar, alarm state and flow figure from the shared _mpemlim2014_4_rev1_samandirali
' object, then drives the refresh timer. If automatic recording is on, it finds the last stored
' record. When that record is more than two recording intervals behind the station clock, it asks
' the station object through Lim_Sagim_Yap_Yeni for the missing span, never past the end of one
' day per call. Storage system "1" finds the last record through GetLastData, while the default
' system appends each reading to a text file and reads the last recorded day back from a second
' file. On success it raises Durum; failures go to the error log and the labels.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Dns
Imports System.Net.Sockets
Imports SyviRa.genel
Imports Microsoft.Research.DynamicDataDisplay.DataSources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Xml.Linq
Imports SyviRa.operations
Imports System.ServiceModel

Partial Public Class uc_limnigrafinfo2
    Inherits UserControl

    ''' <summary>
    ''' Acts only when e._Error is False; an error event leaves every label and timer as it was. The
    ''' outermost Try swallows anything thrown, including from the inner error handler, so the
    ''' caller never sees an exception.
    ''' </summary>
    Public Sub Veri_Getir(ByVal e As EventTipi)
        Try
            If e._Error = False Then
                Try
                    ' Set before any label work, so it stays True even if a later step throws.
                    isFirstConnected = True

                    ' All displayed values come from pemliminfo and ipdata of the station object,
                    ' which must already hold the reading this event reports.
                    lblistasyonno.Content = _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo + " - " + _mpemlim2014_4_rev1_samandirali.ipdata.ip
                    lblistasyonadi.Content = _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName + " - " + _mpemlim2014_4_rev1_samandirali.pemliminfo.WaterName
                    lblseviye.Content = _mpemlim2014_4_rev1_samandirali.pemliminfo.Level
                    lbltarihsaat.Content = _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToString
                    lblseviye.Content = _mpemlim2014_4_rev1_samandirali.pemliminfo.Level
                    ' Trim on a Nothing temperature string throws, which lands in the catch that
                    ' shows the error labels.
                    lblsicakliklar.Content = "Hava : " + _mpemlim2014_4_rev1_samandirali.pemliminfo.HavaSicakligi.Trim() + " derece." + vbNewLine + "Su : " + _mpemlim2014_4_rev1_samandirali.pemliminfo.SuSicakligi.Trim() + " derece."




                    ' The battery percent maps a raw value of 100 to 0 and 142 to 1 before the
                    ' multiplication below; for Aku "121", (121 - 100) / 42 = 0.5, giving 50. A
                    ' non-numeric Aku throws, the error is ignored and val stays 0, which paints
                    ' the bar red.
                    Dim val As Double = 0
                    Try
                        val = (CInt(_mpemlim2014_4_rev1_samandirali.pemliminfo.Aku) - 100) / 42
                    Catch ex As Exception
                    End Try
                    val *= 100
                    ' CInt rounds half to even, so 12.5 becomes 12; the rounded value feeds the
                    ' label, the colour bands and the bar.
                    val = CInt(val)
                    lblakuyuzde.Content = "%" & val
                    ' Bands are below 25 red, 25 to 49 orange-red, 50 to 74 lime, 75 and above
                    ' cyan. Raw values under 100 give negative percents in the red band, and
                    ' values above 142 exceed 100.
                    If val < 25 Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Red)
                    ElseIf val >= 25 And val < 50 Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.OrangeRed)
                    ElseIf val >= 50 And val < 75 Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Lime)
                    ElseIf val >= 75 Then
                        prgbaraku.Foreground = New SolidColorBrush(Colors.Cyan)
                    End If
                    griddurum.Visibility = Windows.Visibility.Visible
                    prgbaraku.ProgressValue = val


                    ' Checked only when the client-side alarm option is on. Level is multiplied by
                    ' 100 before comparing with AlarmLevelMin and AlarmLevelMax, the same scaling
                    ' format 0 writes as centimetres; Level 1.5 gives 150, which alarms when the
                    ' minimum is above 150 or the maximum below it.
                    If ipdata.clientmaksalarm Then
                        Dim flg As Boolean = False
                        If _mpemlim2014_4_rev1_samandirali.pemliminfo.AlarmLevelMin > _mpemlim2014_4_rev1_samandirali.pemliminfo.Level * 100 Then
                            flg = True
                        End If
                        If _mpemlim2014_4_rev1_samandirali.pemliminfo.AlarmLevelMax < _mpemlim2014_4_rev1_samandirali.pemliminfo.Level * 100 Then
                            flg = True
                        End If
                        If flg Then
                            ' An out-of-range level starts the alarm timer; it keeps running until
                            ' a later in-range reading stops it.
                            dispatcheralarmTimer.Start()
                        Else
                            ' In range, the background is set fully transparent and the timer
                            ' stopped, clearing any alarm display.
                            Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                            Me.dispatcheralarmTimer.Stop()
                        End If
                    End If

                    ' Flow is looked up with the flow table file named in ipdata and the level
                    ' scaled by 100.
                    Dim _debi As Single = Get_Debi(ipdata.debiakimdosyasi, _mpemlim2014_4_rev1_samandirali.pemliminfo.Level * 100)

                    lblmin.Content = "m. Debi " + _debi.ToString + " m3/sn. min,maks: (" & _mpemlim2014_4_rev1_samandirali.pemliminfo.AlarmLevelMin & "~" & _mpemlim2014_4_rev1_samandirali.pemliminfo.AlarmLevelMax & ")"


                    ' The refresh option decides whether the connection timer restarts polling or
                    ' stops after this reading.
                    If ipdata.yenileme = True Then ' veri yenieme 
                        baglantitimergorevi(TimerDurumlari.LimYenilemeBaslat)
                    Else
                        baglantitimergorevi(TimerDurumlari.LimDurdur)
                    End If

                    If ipdata.otokayit = True Then
                        ' KayitSistemi "1" stores each reading with AddAnlikData and uses
                        ' GetLastData to find the gap; "2" does nothing here; any other value
                        ' takes the text-file path below.
                        If ipdata.KayitSistemi = "1" Then
                            AddAnlikData(ipdata, _mpemlim2014_4_rev1_samandirali.pemliminfo)
                            ' Backfill runs only when the station clock is between 00:16 and 23:44
                            ' (minute of day above 15 and below 1425), keeping requests away from
                            ' the day change; 23:50 is minute 1430 and is skipped.
                            If _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Minute < 1425 And _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Minute > 15 Then

                                Dim otokayitsik As String = _mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik

                                Dim anlikdata As OlcumSqlData = Nothing
                                anlikdata = GetLastData(ipdata, _mpemlim2014_4_rev1_samandirali.pemliminfo)
                                If anlikdata Is Nothing Then
                                    ' With no stored record yet, the current day is requested from
                                    ' 00:00 up to one minute before the station time, with an
                                    ' empty file name.
                                    _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString(), otokayitsik, GetTarih(_mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate))
                                Else
                                    ' Backfill only when the last record is more than two
                                    ' intervals behind: with otokayitsik "10" and a last record at
                                    ' 07:30, a station time of 07:51 triggers a request but 07:50
                                    ' does not. A non-numeric otokayitsik throws into the outer
                                    ' catch.
                                    If anlikdata.ZAMAN.AddMinutes(CDbl(otokayitsik) * 2).Ticks < _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Ticks Then
                                        ' If one more interval crosses midnight, the start moves
                                        ' into the next day, so a record at the very end of a day
                                        ' does not cause another request for that finished day.
                                        ' Interval 10, last record 23:55 on day D, station at
                                        ' 08:00 on D+1: the start becomes 00:05 on D+1, the dates
                                        ' match, and the same-day branch asks for 00:05 to 08:00.
                                        If anlikdata.ZAMAN.AddMinutes(CDbl(otokayitsik) * 1).ToShortDateString <> anlikdata.ZAMAN.ToShortDateString Then
                                            anlikdata.ZAMAN = anlikdata.ZAMAN.AddMinutes(CDbl(otokayitsik) * 1)
                                        End If
                                        ' A start on an earlier day asks for that day's file from
                                        ' the start time to 23:59:00; only that one day is
                                        ' requested for this reading.
                                        If anlikdata.ZAMAN.ToShortDateString <> _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString Then
                                            Dim x As String = anlikdata.ZAMAN.ToString("yyMMdd")
                                            x &= "ER.VELRERIX"
                                            ' The file name for a past day is yyMMdd followed by
                                            ' "ER.VELRERIX", for example "140407ER.VELRERIX".
                                            _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni(x, anlikdata.ZAMAN.ToShortTimeString, "23:59:00", otokayitsik, GetTarih(anlikdata.ZAMAN))
                                        Else
                                            ' Same day: requests from the start time up to the
                                            ' current station time, with an empty file name.
                                            _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni("", anlikdata.ZAMAN.ToShortTimeString, _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortTimeString, otokayitsik, GetTarih(anlikdata.ZAMAN))
                                        End If
                                    End If
                                End If
                            End If


                        ElseIf ipdata.KayitSistemi = "2" Then

                        Else
                            '*****************************************************Limnigraf Oto anlik yazma 
                            Dim constr As String = ""
                            ' limnigrafdatadosyasi is the per-station reading log in AnlikData;
                            ' constr is the file read for the last recorded day and saved into
                            ' ipdata.KayitDatads at the end.
                            Dim limnigrafdatadosyasi As String = ""
                            Try
                                ' Both folders are created on demand so the appends below do not
                                ' fail on first use.
                                If Not Directory.Exists(My.Settings.appklasoru) Then
                                    Directory.CreateDirectory(My.Settings.appklasoru)
                                End If
                                If Not Directory.Exists(My.Settings.appklasoru & "\AnlikData\") Then
                                    Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                                End If
                                ' An empty format is treated as "0" and written back to ipdata, so
                                ' later readings see "0" as well.
                                If ipdata.limnigrafdatakayitformat = "" Then ipdata.limnigrafdatakayitformat = "0"
                                ' All three formats log to the same AnlikData name and differ in
                                ' the constr file and in how the level is written. Format 2 keeps
                                ' its file in a BOLGE_ folder for the region, named with the
                                ' region, station name and _KOT.dat, creating the folder if
                                ' missing; any other format leaves both paths empty.
                                If ipdata.limnigrafdatakayitformat = "0" Then
                                    limnigrafdatadosyasi = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & ".txt"
                                    constr = My.Settings.appklasoru & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & ".txt"
                                ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                                    limnigrafdatadosyasi = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & ".txt"
                                    constr = My.Settings.appklasoru & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & ".txt"
                                ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                                    limnigrafdatadosyasi = My.Settings.appklasoru & "\AnlikData\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & ".txt"
                                    constr = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & "_KOT.dat"
                                    If Not Directory.Exists(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\") Then
                                        Directory.CreateDirectory(My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\")
                                    End If
                                End If
                                ' Both paths pass through Invalidpathtemizle before any file
                                ' access.
                                limnigrafdatadosyasi = Invalidpathtemizle(limnigrafdatadosyasi)
                                constr = Invalidpathtemizle(constr)

                                ' The header is written only when the log is first created, and
                                ' its column title follows the format: centimetres for 0, metres
                                ' for 1 and 2.
                                If Not File.Exists(limnigrafdatadosyasi) Then
                                    Dim gun As String = ""
                                    gun &= "Dosya: " & limnigrafdatadosyasi & vbNewLine & "Tarih: " & Now.ToString & vbNewLine
                                    gun &= "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                                    gun &= "İstasyon No: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo & vbNewLine
                                    gun &= "İstasyon Adı: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & vbNewLine
                                    gun &= "Suyun Adı: " & _mpemlim2014_4_rev1_samandirali.pemliminfo.WaterName & vbNewLine
                                    gun &= "Lim Kayit Aralik: " & VelrerixLim.getdk(_mpemlim2014_4_rev1_samandirali.pemliminfo.RecordInterval).ToString & vbNewLine
                                    If ipdata.limnigrafdatakayitformat = "0" Then
                                        gun &= vbNewLine & "TARIH       SAAT      SEVIYE(cm)  " & vbNewLine
                                    ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                                        gun &= vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                                    ElseIf ipdata.limnigrafdatakayitformat = "2" Then
                                        gun &= vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                                    End If
                                    File.AppendAllText(limnigrafdatadosyasi, gun)
                                End If
                                Dim saat1 As String = "00:00"
                                ' saat2 is one minute before the station time; it ends the
                                ' first-day request when constr does not exist yet.
                                Dim saat2 As String = _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.AddMinutes(-1).ToShortTimeString
                                Dim saatt As String = _mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik
                                If _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Minute < 1425 And _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Hour * 60 + _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Minute > 15 Then
                                    If Not File.Exists(constr) Then
                                        _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni("", "00:00", saat2, saatt, _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString)
                                    Else
                                        ' The start date is found from sondatasor3 first, then
                                        ' sondatasor4; if neither gives a line, the station date
                                        ' is used. Every branch sets sndt to midnight of some day,
                                        ' so each request begins at midnight.
                                        Dim sonsatir2 As String = sondatasor3(constr)
                                        Dim sndt As Date
                                        If sonsatir2 = "" Then
                                            sonsatir2 = sondatasor4(constr)
                                            If sonsatir2 = "" Then
                                                ' sndt is assigned from text, so the date string is
                                                ' parsed by implicit conversion under the current
                                                ' culture.
                                                sndt = _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00"
                                            Else
                                                Try
                                                    ' A line shorter than 10 characters or not starting
                                                    ' with a date throws and falls back to the station
                                                    ' date.
                                                    sndt = sonsatir2.Substring(0, 10) & " 00:00:00"
                                                Catch ex As Exception
                                                    sndt = _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & " 00:00:00"
                                                End Try
                                            End If
                                        Else
                                            ' A line containing "Min" holds its date at characters
                                            ' 5 to 14; that day counts as finished, so the start
                                            ' moves to the next day, e.g. a date of 7 April there
                                            ' gives 8 April at midnight.
                                            If sonsatir2.IndexOf("Min") <> -1 Then
                                                sndt = sonsatir2.Substring(5, 10) & " 00:00:00"
                                                sndt = sndt.AddDays(1)
                                            Else
                                                ' Format 2 reads the last line of the matching .dat
                                                ' file without the _KOT suffix and takes its date
                                                ' the same way, plus one day; any failure there
                                                ' falls back to the first 10 characters of the
                                                ' sondatasor3 line.
                                                If ipdata.limnigrafdatakayitformat = "2" Then
                                                    Try
                                                        Dim kot1 As String = ""
                                                        kot1 = My.Settings.appklasoru & "\BOLGE_" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "\" & _mpemlim2014_4_rev1_samandirali.pemliminfo.Bolge & "-" & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationName & ".dat"
                                                        Dim sonsatir3 As String = sondatasor4(kot1)

                                                        sndt = sonsatir3.Substring(5, 10) & " 00:00:00"
                                                        sndt = sndt.AddDays(1)

                                                    Catch ex As Exception
                                                        sndt = sonsatir2.Substring(0, 10) & " 00:00:00"

                                                    End Try
                                                Else
                                                    ' Otherwise the first 10 characters are the date,
                                                    ' and that day is requested again from midnight.
                                                    sndt = sonsatir2.Substring(0, 10) & " 00:00:00"
                                                End If
                                            End If
                                        End If


                                        ' Same two-interval rule as system "1", measured from
                                        ' midnight of sndt; a non-numeric otokayitsiklik throws
                                        ' and is logged by the catch below.
                                        If sndt.AddMinutes(CDbl(_mpemlim2014_4_rev1_samandirali.ipdata.otokayitsiklik) * 2).Ticks < _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.Ticks Then

                                            If sndt.ToShortDateString <> _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString Then
                                                Dim _yenidosya As String
                                                _yenidosya = ""

                                                ' The past-day file name is the two-digit year,
                                                ' zero-padded month and day, the first two
                                                ' characters of StationNo, a dot, then StationNo
                                                ' characters 3 to 5; 7 April 2014 with StationNo
                                                ' "12-345" gives "14040712.345". A StationNo shorter
                                                ' than 6 characters throws and is logged.
                                                Dim gunstr As String = sndt.Year.ToString().Substring(2)
                                                If sndt.Month < 10 Then gunstr &= "0" & sndt.Month.ToString() Else gunstr &= sndt.Month.ToString()
                                                If sndt.Day < 10 Then gunstr &= "0" & sndt.Day.ToString() Else gunstr &= sndt.Day.ToString()
                                                _yenidosya = gunstr & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo.Substring(0, 2) & "." & _mpemlim2014_4_rev1_samandirali.pemliminfo.StationNo.Substring(3, 3)
                                                ' Requests that whole past day up to 23:59:00.
                                                _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni(_yenidosya, sndt.ToShortTimeString, "23:59:00", saatt, sndt.ToShortDateString)
                                            Else

                                                ' A gap within today is requested from midnight up
                                                ' to the current station time.
                                                _mpemlim2014_4_rev1_samandirali.Lim_Sagim_Yap_Yeni("", sndt.ToShortTimeString, _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortTimeString, saatt, sndt.ToShortDateString)
                                            End If


                                        End If

                                    End If
                                End If
                                If ipdata.limnigrafdatakayitformat = "0" Then

                                    ' Format 0 writes Level in whole centimetres, as its header
                                    ' says. Formats 1 and 2 write two decimals with a comma
                                    ' separator, so 1.5 becomes "1,50".
                                    File.AppendAllText(limnigrafdatadosyasi,
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & "  " &
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToLongTimeString &
                                "   " &
                                CInt(_mpemlim2014_4_rev1_samandirali.pemliminfo.Level * 100) & vbNewLine)


                                ElseIf ipdata.limnigrafdatakayitformat = "1" Then

                                    File.AppendAllText(limnigrafdatadosyasi,
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & "  " &
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToLongTimeString &
                                "   " &
                                (String.Format("{0:0.00}", _mpemlim2014_4_rev1_samandirali.pemliminfo.Level)).Replace(".", ",") & vbNewLine)

                                ElseIf ipdata.limnigrafdatakayitformat = "2" Then

                                    ' Formats 1 and 2 write identical lines; only their constr
                                    ' file differs.
                                    File.AppendAllText(limnigrafdatadosyasi,
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToShortDateString & "  " &
                                _mpemlim2014_4_rev1_samandirali.pemliminfo.LimDate.ToLongTimeString &
                                "   " &
                                (String.Format("{0:0.00}", _mpemlim2014_4_rev1_samandirali.pemliminfo.Level)).Replace(".", ",") & vbNewLine)

                                End If

                                ' Stored after the append, so ipdata names the file the last-day
                                ' lookup uses.
                                ipdata.KayitDatads = constr

                            Catch ex As Exception
                                ' Errors in the text-file path are logged here and do not stop the
                                ' Durum event below.
                                errlogadd("m2014-4-Şamandıralı_rev1 limnigraf iletişim " & _mpemlim2014_4_rev1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                            End Try
                            '**************************************************** Limnigraf Oto anlik yazma sonu 
                        End If 'ipdata.KayitSistemi
                    End If 'otokayit  
                    ' Reached only when no exception escaped the steps above; an error in the
                    ' system "1" branch skips it.
                    RaiseEvent Durum(Me, True)

                Catch ex As Exception
                    ' Any other failure is logged with the station address and the labels are
                    ' replaced with error text; Durum is not raised.
                    errlogadd("m2014-4-Şamandıralı_rev1 limnigraf iletişim " & _mpemlim2014_4_rev1_samandirali.ipdata.ip.ToString & "  " & ex.ToString)
                    lblistasyonno.Content = "Err:Limnigraf Bilgileri Alındı."
                    lblistasyonadi.Content = "Limnigraf bilgileri Tanımlanamadı."

                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
