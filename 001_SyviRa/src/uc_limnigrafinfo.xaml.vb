' Shows one water-level recorder's readings in a WPF control, polls it on a timer, retries failed
' connections and appends the readings to text files. The constructor creates the one device
' object that matches velrerix_lims.LimTurSorgula(ipdata.LimTuru), along with three
' DispatcherTimers: one counts down the current connection attempt, one counts toward the next
' periodic read, and one pulses the alarm background. yenile asks the device for data and starts
' the attempt clock. The device's result event is marshalled onto the UI thread, where it fills
' the labels, resets the retry counters, optionally restarts the refresh clock, writes files and
' raises Durum. The counters itime, iplus, deneme and itime2 are shared by the timers and the
' handlers, and all of them run on the dispatcher thread.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes

''' <summary>
''' A user control bound to one Ip_Data_Type entry for its whole life. Every path and flag it uses
''' is read from that entry or from My.Settings at the moment of use.
''' </summary>
Public Class uc_limnigrafinfo
    Public Delegate Sub clickevent(sender As Object, no As Integer)
    ''' <summary>
    ''' Raised with True after each successful read, and with False once the connection attempts for
    ''' a round have all timed out.
    ''' </summary>
    Public Event Durum(sender As Object, bl As Boolean)
    Public Event GoruntuleClick As clickevent
    ''' <summary>
    ''' The busy overlay. It is added to anagrid only when a round of attempts fails and is removed
    ''' after a successful read. Its vbtnyenidendene button is wired to yenile in the constructor.
    ''' </summary>
    Dim c1 As New uc_busy_indicator
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever of these four fields the
    ''' constructor assigns.
    ''' </summary>
    Public WithEvents _mpemlim08 As VelrerixLim
    Public WithEvents _mpemlim14 As velrerix_lim_2014
    Public WithEvents _mpemlim2014_2 As velrerix_lim_2014_2
    Public WithEvents _mpemlim2014_4_samandirali As velrerix_lim_2014_4_samandirali
    Public ipdata As Ip_Data_Type
    ''' <summary>
    ''' Seconds elapsed in the current connection attempt. saattimer compares it against
    ''' My.Settings.clientyenidendenemetime.
    ''' </summary>
    Dim itime As Integer = 0
    ''' <summary>
    ''' Cycles 0, 1, 2 so that the status label shows one, two or three trailing dots.
    ''' </summary>
    Dim iplus As Integer = 0
    ''' <summary>
    ''' Seconds since the last successful read. yenilemetimer compares it with the refresh period.
    ''' </summary>
    Dim itime2 As Integer = 0
    Public no As Integer
    ''' <summary>
    ''' Counts timed-out attempts. Once it exceeds 1, the next timeout ends the round.
    ''' </summary>
    Dim deneme As Integer = 0
    Dim dispatcherTimer As System.Windows.Threading.DispatcherTimer
    Dim dispatcheryenilemeTimer As System.Windows.Threading.DispatcherTimer
    Dim dispatcheralarmTimer As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' alrmred is the alpha of the alarm background and i1 is its step, +1 or -1, so together they
    ''' ramp up and down.
    ''' </summary>
    Dim alrmred As Integer = 0
    Dim i1 As Integer = 1
    ''' <summary>
    ''' Wires the timers and creates the device object. dispatcherTimer is started only inside
    ''' yenile, so no timeout is counted until yenile runs.
    ''' </summary>
    Sub New(ByVal _data As Ip_Data_Type)
        Me.InitializeComponent()
        ipdata = _data
        dispatcherTimer = New System.Windows.Threading.DispatcherTimer
        AddHandler dispatcherTimer.Tick, AddressOf saattimer
        dispatcherTimer.Interval = New TimeSpan(0, 0, 0, 1)
        ' Called once directly so the label and progress bars show a state before any tick. This
        ' leaves itime at 1 and iplus at 1.
        saattimer(Nothing, Nothing)
        AddHandler c1.vbtnyenidendene.MouseLeftButtonUp, AddressOf yenile
        dispatcheryenilemeTimer = New System.Windows.Threading.DispatcherTimer
        AddHandler dispatcheryenilemeTimer.Tick, AddressOf yenilemetimer
        dispatcheryenilemeTimer.Interval = New TimeSpan(0, 0, 0, 1)
        dispatcheralarmTimer = New System.Windows.Threading.DispatcherTimer
        AddHandler dispatcheralarmTimer.Tick, AddressOf alarmtimer
        ' TimeSpan(0,0,0,0,1) is one millisecond. Each tick moves the alarm alpha by one step.
        dispatcheralarmTimer.Interval = New TimeSpan(0, 0, 0, 0, 1)
        ' Exactly one of the four device fields is created. Types 2 and 3 share velrerix_lim_2014_2,
        ' and handlers of the other fields never fire.
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 0 Then
            _mpemlim08 = New VelrerixLim("", ipdata.ip, ipdata.port, ipdata.LimTuru)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 1 Then
            _mpemlim14 = New velrerix_lim_2014(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 2 Or velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 3 Then
            _mpemlim2014_2 = New velrerix_lim_2014_2(ipdata)
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 4 Then
            _mpemlim2014_4_samandirali = New velrerix_lim_2014_4_samandirali(ipdata)
        End If
    End Sub
    ''' <summary>
    ''' Starts one read. The answer arrives later through the device's result event, and
    ''' dispatcherTimer meanwhile counts toward a timeout. Exceptions are swallowed, so a missing
    ''' device field simply sends no request.
    ''' </summary>
    Public Sub yenile()
        Try
            Me.islemgrid.Visibility = Windows.Visibility.Visible
            Me.lblislembilgi.Content = ipdata.ip & " " & "bağlanılmaya çalışılıyor..."
            Me.c1.lblinfo.Content = ipdata.ip & " " & "bağlanılmaya çalışılıyor..."
            Me.c1.ProgressBar1.Visibility = Windows.Visibility.Visible
            Me.c1.lblstatus.Visibility = Windows.Visibility.Visible
            Me.c1.vbtnyenidendene.Visibility = Windows.Visibility.Hidden
            ' Each branch calls the device field that the constructor created for the same
            ' LimTurSorgula value.
            If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 0 Then
                _mpemlim08.GetDatafromip()
            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 1 Then
                _mpemlim14.Lim_Bilgileri_Al()
            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 2 Then
                _mpemlim2014_2.Lim_Bilgileri_Al()
            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 3 Then
                _mpemlim2014_2.Lim_Bilgileri_Al()
            ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 3 Then
            End If
            ' itime is not reset here. A call made in the middle of an attempt continues the
            ' running count, while saattimer and the read handlers zero it before their own calls.
            dispatcherTimer.Start()
            itime2 = 0
            ' The refresh clock is paused while a read is pending. A successful read restarts it
            ' with itime2 at 0.
            dispatcheryenilemeTimer.Stop()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Forms a triangle wave on the alpha channel. alrmred climbs by 1 per tick to 255, where i1
    ''' turns to -1, then falls to 0, where i1 turns back to +1. The value therefore stays within
    ''' 0–255, the range a colour byte can hold.
    ''' </summary>
    Private Sub alarmtimer(ByVal sender As Object, ByVal e As System.EventArgs)
        alrmred += i1
        If alrmred > 254 Then
            i1 = -1
        ElseIf alrmred < 1 Then
            i1 = 1
        End If
        ' A translucent red over the control, whose strength follows alrmred.
        Me.Background = New SolidColorBrush(Color.FromArgb(alrmred, 255, 55, 55))
    End Sub
    ''' <summary>
    ''' The one-second tick of an attempt. It animates the label, moves both progress bars to itime,
    ''' and on timeout either retries or gives up. With clientyenidendenemetime = 10, each attempt
    ''' lasts 10 ticks. The first two timeouts raise deneme to 1 and then 2 and call yenile again.
    ''' The third timeout finds deneme = 2 and ends the round, so three attempts are made in all.
    ''' </summary>
    Private Sub saattimer(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            itime += 1
            iplus += 1
            If iplus > 2 Then
                iplus = 0
            End If
            If iplus = 0 Then
                Me.lblislembilgi.Content = ipdata.ip & " " & "Bağlanılıyor."
            ElseIf iplus = 1 Then
                Me.lblislembilgi.Content = ipdata.ip & " " & "Bağlanılıyor.."
            ElseIf iplus = 2 Then
                Me.lblislembilgi.Content = ipdata.ip & " " & "Bağlanılıyor..."
            End If
            ' Maximum is set on every tick, so a changed setting applies to the attempt already
            ' running.
            Me.pbislem.Maximum = My.Settings.clientyenidendenemetime
            Me.pbislem.Value = itime
            Me.c1.ProgressBar1.Value = itime
            ' itime > T - 1 is the same as itime >= T, so the attempt ends on the T-th tick.
            If itime > My.Settings.clientyenidendenemetime - 1 Then
                ' deneme grows with each attempt, and every successful read resets it to 0.
                If deneme > 1 Then
                    ' WPF lets an element have only one parent. The IndexOf check keeps c1 from
                    ' being added a second time, which would throw.
                    If anagrid.Children.IndexOf(c1) = -1 Then
                        anagrid.Children.Add(c1)
                    End If
                    Me.c1.lblinfo.Content = ipdata.ip & " " & "- Bağlantı 3 kez denendi bağlanılamadı."
                    Me.c1.ProgressBar1.Visibility = Windows.Visibility.Hidden
                    Me.c1.vbtnyenidendene.Visibility = Windows.Visibility.Visible
                    Me.c1.lblstatus.Visibility = Windows.Visibility.Hidden
                    ' Stopping here means nothing more happens until someone calls yenile, usually
                    ' through c1's retry button.
                    dispatcherTimer.Stop()
                    RaiseEvent Durum(Me, False)
                    deneme = 0
                    itime = 0
                    iplus = 0
                    Exit Sub
                End If
                deneme += 1
                itime = 0
                yenile()
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' One-second tick of the periodic refresh. The period is ipdata.yenilemesiklik in minutes, or
    ''' My.Settings.serveryenileme minutes when that value is blank or 0. Example: yenilemesiklik
    ''' "5" gives 300 s, and yenile runs when itime2 reaches 300.
    ''' </summary>
    Private Sub yenilemetimer(sender As Object, e As EventArgs)
        itime2 += 1
        Dim _yenilemesn As Integer = 0
        Try
            ' If reading the setting throws, _yenilemesn stays 0. The check below then passes on
            ' this tick and yenile runs at once; yenile also stops this timer.
            If ipdata.yenilemesiklik.Trim = "" Then
                _yenilemesn = My.Settings.serveryenileme * 60
            ElseIf ipdata.yenilemesiklik = 0 Then
                _yenilemesn = My.Settings.serveryenileme * 60
            Else
                _yenilemesn = ipdata.yenilemesiklik * 60
            End If
        Catch ex As Exception

        End Try

        Uc_ProgressBar1.MaxValue = _yenilemesn
        Uc_ProgressBar1.ProgressValue = itime2
        ' yenile stops this timer, so it fires once per period. The next successful read restarts
        ' it.
        If itime2 > _yenilemesn - 1 Then
            yenile()
        End If
    End Sub

    ''' <summary>
    ''' The device may raise this event off the UI thread. Dispatcher.Invoke runs the body on the UI
    ''' thread and blocks the raising thread until it finishes.
    ''' </summary>
    Private Sub _mpemlim08_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim08.EventLimnigrafBilgileriniAlindi
        Me.Dispatcher.Invoke(
    Windows.Threading.DispatcherPriority.Background,
    New Action(
      Sub()
          ' On an error nothing is changed here. saattimer keeps counting, and a timeout then
          ' triggers the retry.
          If e._Error = False Then
              Me.lblistasyonno.Content = _mpemlim08.StationNo & " - " & _mpemlim08.ipadress
              Me.lblistasyonadi.Content = _mpemlim08.StationName
              Me.lblseviye.Content = _mpemlim08.Level
              Me.lblsuadi.Content = _mpemlim08.WaterName
              Me.lbltarihsaat.Content = _mpemlim08.LimDate.ToString
              ' The alarm uses strict comparisons, so a level equal to a bound does not alarm.
              ' With min 50 and max 300, a level of 320 starts the pulse, while 300 stops it and
              ' clears the background.
              If ipdata.clientmaksalarm = True Then
                  Dim bl As Boolean = False
                  If _mpemlim08.AlarmLevelMin > _mpemlim08.Level Then
                      bl = True
                  End If
                  If _mpemlim08.AlarmLevelMax < _mpemlim08.Level Then
                      bl = True
                  End If
                  If bl = True Then
                      dispatcheralarmTimer.Start()
                  Else
                      Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                      dispatcheralarmTimer.Stop()
                  End If
              End If
              Me.lblmin.Content = "cm.   min,maks:  (" & _mpemlim08.AlarmLevelMin & "~" & _mpemlim08.AlarmLevelMax & ") "

              ' A good read ends the attempt. The retry counters are zeroed and the timeout clock
              ' stops, so no retry fires.
              deneme = 0
              itime = 0
              iplus = 0
              dispatcherTimer.Stop()
              ' The refresh clock starts only when this entry asks for it. Otherwise the next read
              ' waits for a manual yenile.
              If ipdata.yenileme = True Then
                  itime2 = 0
                  dispatcheryenilemeTimer.Start()
              End If

              ' Each read appends one line to the AnlikData file. The same block then decides
              ' whether to request a download of stored samples with GetSagim.
              If ipdata.otokayit = True Then
                  Dim anlikpath As String = ""
                  Dim path As String = ""
                  Try
                      If Not (IO.Directory.Exists(My.Settings.appklasoru)) Then
                          IO.Directory.CreateDirectory(My.Settings.appklasoru)
                      End If
                      If Not (IO.Directory.Exists(My.Settings.appklasoru & "\AnlikData\")) Then
                          IO.Directory.CreateDirectory(My.Settings.appklasoru & "\AnlikData\")
                      End If
                      If ipdata.limnigrafdatakayitformat = "0" Then
                          anlikpath = My.Settings.appklasoru & "\AnlikData\" & dosyaadiparcasi(_mpemlim08.StationNo) & "-" & dosyaadiparcasi(_mpemlim08.StationName) & ".txt"
                          path = My.Settings.appklasoru & dosyaadiparcasi(_mpemlim08.StationNo) & ".txt"
                      ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                          anlikpath = My.Settings.appklasoru & "\AnlikData\" & dosyaadiparcasi(_mpemlim08.StationNo) & "-" & dosyaadiparcasi(_mpemlim08.StationName) & ".txt"
                          path = My.Settings.appklasoru & dosyaadiparcasi(_mpemlim08.StationNo) & ".txt"
                      End If

                      ' The default is written into the shared ipdata object, so later reads take
                      ' the "0" branches.
                      If ipdata.limnigrafdatakayitformat = "" Then
                          ipdata.limnigrafdatakayitformat = "0"
                      End If

                      ' The header is written only when the file is first created. Its column
                      ' heading says cm for format "0" and m for format "1".
                      If Not (IO.File.Exists(anlikpath)) Then
                          Dim vardosyaicerik As String = ""
                          vardosyaicerik += "Dosya: " & anlikpath & vbNewLine
                          vardosyaicerik += "Tarih: " & Now.ToString & vbNewLine
                          vardosyaicerik += "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                          vardosyaicerik += "İstasyon No: " & _mpemlim08.StationNo & vbNewLine
                          vardosyaicerik += "İstasyon Adı: " & _mpemlim08.StationName & vbNewLine
                          vardosyaicerik += "Suyun Adı: " & _mpemlim08.WaterName & vbNewLine
                          vardosyaicerik += "Lim Kayit Aralik: " & VelrerixLim.getdk(_mpemlim08.RecordInterval).ToString & vbNewLine


                          If ipdata.limnigrafdatakayitformat = "0" Then
                              vardosyaicerik += vbNewLine & "TARIH       SAAT      SEVIYE(cm)  " & vbNewLine
                          ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                              vardosyaicerik += vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                          End If

                          IO.File.AppendAllText(anlikpath, vardosyaicerik)
                      End If


                      ' Format "0" stores the raw level. A download is then requested when the
                      ' daily file is missing, or when the line six from its end does not contain
                      ' the previous day's date.
                      If ipdata.limnigrafdatakayitformat = "0" Then
                          IO.File.AppendAllText(anlikpath, _mpemlim08.LimDate.ToShortDateString & "  " & _mpemlim08.LimDate.ToLongTimeString & "   " & _mpemlim08.Level & vbNewLine)
                          If Not (IO.File.Exists(path)) Then
                              _mpemlim08.GetSagim(_mpemlim08.sagimson + 2, _mpemlim08.sagimson + 2)
                          Else
                              ' sondatasor2 returns Nothing for a file shorter than six lines.
                              ' IndexOf on Nothing throws, and the Catch then ends the save for
                              ' this read.
                              Dim _son As String = sondatasor2(path)
                              If _son.IndexOf(_mpemlim08.LimDate.AddDays(-1).ToShortDateString) = -1 Then
                                  _mpemlim08.GetSagim(_mpemlim08.sagimson + 2, _mpemlim08.sagimson + 2)
                              End If
                          End If
                      ElseIf ipdata.limnigrafdatakayitformat = "1" Then
                          ' Format "1" finds the time of the newest stored sample. It reads the
                          ' second-to-last line, or the last line if that is empty. A "Min"
                          ' summary line or no line at all means midnight of LimDate.
                          If Not (IO.File.Exists(path)) Then
                              _mpemlim08.GetSagim(_mpemlim08.sagimson + 2, _mpemlim08.sagimson + 2)
                          Else
                              Dim dt As DateTime
                              ' The parse takes characters 0–9 as the date and 11–21 as a space,
                              ' the hh:mm:ss time and the trailing spaces. This matches the "date
                              ' time   level" layout that is written below.
                              Dim sonstr As String = sondatasor3(path)
                              If sonstr = "" Then
                                  sonstr = sondatasor4(path)
                                  If sonstr = "" Then
                                      dt = CDate(_mpemlim08.LimDate.ToShortDateString & " " & "00:00:00")
                                  Else
                                      Try
                                          dt = CDate(sonstr.Substring(0, 10) & sonstr.Substring(11, 11))
                                      Catch ex As Exception
                                          dt = CDate(_mpemlim08.LimDate.ToShortDateString & " " & "00:00:00")
                                      End Try
                                  End If
                              Else
                                  If Not (sonstr.IndexOf("Min") = -1) Then
                                      dt = CDate(_mpemlim08.LimDate.ToShortDateString & " " & "00:00:00")
                                  Else
                                      dt = CDate(sonstr.Substring(0, 10) & sonstr.Substring(11, 11))
                                  End If
                              End If
                              ' A download is requested when the reading is more than two record
                              ' intervals past the last stored sample. Example: with a 15-minute
                              ' interval and a last sample at 14:30, the limit is 15:00. A reading
                              ' at 15:05 triggers GetSagim, and one at 14:55 does not.
                              Dim sonkontrol As DateTime = dt.AddMinutes(VelrerixLim.getdkint(_mpemlim08.RecordInterval) * 2)
                              If sonkontrol.Ticks < _mpemlim08.LimDate.Ticks Then
                                  _mpemlim08.GetSagim(_mpemlim08.sagimson + 2, _mpemlim08.sagimson + 2)
                              End If
                          End If
                          ' Here the level is stored in metres with a comma as the decimal mark:
                          ' 123 becomes 1.23, which is written as "1,23". Unlike format "0", this
                          ' line is appended after the download check.
                          IO.File.AppendAllText(anlikpath, _mpemlim08.LimDate.ToShortDateString & "  " & _mpemlim08.LimDate.ToLongTimeString & "   " & String.Format("{0:0.00}", _mpemlim08.Level / 100).Replace(".", ",") & vbNewLine)
                      End If

                  Catch ex As Exception

                  End Try
              End If
              ' Signals success and hides both busy displays.
              RaiseEvent Durum(Me, True)
              Me.islemgrid.Visibility = Windows.Visibility.Hidden
              If Not (anagrid.Children.IndexOf(c1) = -1) Then
                  anagrid.Children.Remove(c1)
              End If

          End If
      End Sub))
    End Sub
    ''' <summary>
    ''' Turns downloaded bytes into per-day records and appends them to the daily file. Past days
    ''' are written in full with Ort/Max/Min summary lines. For the day of LimDate, only the samples
    ''' up to the current slot are written.
    ''' </summary>
    Private Sub _mpemlim08_EventLimnigrafıSagimBitti(sender As Object, e As SagimEventTipi) Handles _mpemlim08.EventLimnigrafıSagimBitti
        Me.Dispatcher.Invoke(
Windows.Threading.DispatcherPriority.Background,
New Action(
  Sub()
      Dim path As String = Nothing
      If Not e.bytes Is Nothing Then
          Dim srg As New List(Of SutanimClass)
          ' genel.DataCikar returns one SutanimClass per day. Each has Tarih, the SaatlikVeri
          ' samples (saat is minutes after Tarih) and the summary values.
          srg = genel.DataCikar(e.bytes, 0)
          Try
              If Not (IO.Directory.Exists(My.Settings.appklasoru)) Then
                  IO.Directory.CreateDirectory(My.Settings.appklasoru)
              End If
              ' path is set only for format "1".
              If ipdata.limnigrafdatakayitformat = "1" Then
                  path = My.Settings.appklasoru & dosyaadiparcasi(_mpemlim08.StationNo) & ".txt"
              End If
              If Not (IO.File.Exists(path)) Then
                  Dim str As String = ""
                  str += "Dosya: " & path & vbNewLine
                  str += "Tarih: " & Now.ToString & vbNewLine
                  str += "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                  str += "İstasyon No: " & _mpemlim08.StationNo & vbNewLine
                  str += "İstasyon Adı: " & _mpemlim08.StationName & vbNewLine
                  str += "Suyun Adı: " & _mpemlim08.WaterName & vbNewLine
                  str += "Lim Kayit Aralik: " & VelrerixLim.getdk(_mpemlim08.RecordInterval).ToString & vbNewLine
                  str += vbNewLine & "TARIH       SAAT      SEVIYE(m)  " & vbNewLine
                  IO.File.AppendAllText(path, str)
              End If

              ' dt is the cutoff a day must be newer than. With no readable line it is 1999, so
              ' every day passes. After a summary line it is that day's midnight, read from
              ' characters 5–14 past the "Min  " prefix. After a sample line it is one minute
              ' before midnight of that line's date, so a Tarih at that midnight still passes.
              Dim sonstr As String = sondatasor3(path)
              Dim str1 As String = ""
              Dim dt As DateTime
              Try
                  If sonstr = "" Then
                      sonstr = sondatasor4(path)
                      If sonstr = "" Then
                          dt = CDate("01.01.1999")
                      Else
                          Try
                              dt = CDate(sonstr.Substring(0, 10) & " " & "00:00:00")
                              dt = dt.AddMinutes(-1)
                          Catch ex As Exception
                              dt = CDate("01.01.1999")
                          End Try
                      End If
                  Else
                      If Not (sonstr.IndexOf("Min") = -1) Or Not (sonstr.IndexOf("Max") = -1) Or Not (sonstr.IndexOf("ort") = -1) Then
                          dt = CDate(sonstr.Substring(5, 10) & " " & "00:00:00")
                      Else
                          dt = CDate(sonstr.Substring(0, 10) & " " & "00:00:00")
                          dt = dt.AddMinutes(-1)
                      End If

                  End If
              Catch ex As Exception
                  dt = CDate("01.01.1999")
              End Try
              For i = 0 To srg.Count - 1
                  Dim srs As SutanimClass = srg(i)
                  ' A day is written in full only if all of these hold: it is newer than dt; its
                  ' first two samples are one record interval apart; it falls within the five days
                  ' before LimDate; and it is neither LimDate's day nor the day after.
                  If dt.Ticks < (srs.Tarih).Ticks _
                          And (srs.SaatlikVeri(0).saat + VelrerixLim.getdkint(_mpemlim08.RecordInterval)) = srs.SaatlikVeri(1).saat _
                          And (srs.Tarih).Ticks > _mpemlim08.LimDate.AddDays(-5).Ticks And _mpemlim08.LimDate.AddDays(1).ToShortDateString <> (srs.Tarih).ToShortDateString And _mpemlim08.LimDate.ToShortDateString <> (srs.Tarih).ToShortDateString Then
                      str1 = ""
                      Dim str11 As String = ""


                      ' dakgun is the first minute-of-day to write, resuming after whatever the
                      ' file already holds. It is 0 after a summary line or an empty file.
                      Dim sonstr1 As String = sondatasor3(path)
                      Dim dakgun As Integer = 0
                      Dim dtgun As DateTime
                      If sonstr1 = "" Then
                          sonstr1 = sondatasor4(path)
                          If sonstr1 = "" Then
                              dtgun = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                              dakgun = 0
                          Else
                              Try
                                  dtgun = CDate(sonstr1.Substring(0, 10) & sonstr1.Substring(11, 11))
                                  dakgun = dtgun.Hour * 60 + dtgun.Minute + 1
                              Catch ex As Exception
                                  dtgun = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                                  dakgun = 0
                              End Try
                          End If
                      Else
                          If Not (sonstr1.IndexOf("Min") = -1) Or Not (sonstr1.IndexOf("Max") = -1) Or Not (sonstr1.IndexOf("Ort") = -1) Then
                              dtgun = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                              dakgun = 0
                          Else
                              dtgun = CDate(sonstr1.Substring(0, 10) & sonstr1.Substring(11, 11))
                              ' Example: a last stored sample at 10:00 with a 15-minute interval
                              ' gives 600 + 15 + 1 = 616. Samples at saat ≥ 616 are kept, so
                              ' writing resumes at 10:30.
                              dakgun = dtgun.Hour * 60 + dtgun.Minute + VelrerixLim.getdkint(_mpemlim08.RecordInterval) + 1
                          End If
                      End If
                      ' Each sample's time is Tarih plus saat minutes, and its level is divided by
                      ' 100 and written with a comma decimal.
                      For Each i1 As SutanimClass.SaatlikVeriStructure In srs.SaatlikVeri
                          If i1.saat >= dakgun Then
                              str11 += srs.Tarih.ToShortDateString & "  " & srs.Tarih.AddMinutes(i1.saat).ToLongTimeString & "   " & String.Format("{0:0.00}", i1.sev / 100).Replace(".", ",") & vbNewLine
                          End If
                      Next
                      ' The three summary lines close the day. The blank line after Min is why
                      ' sondatasor3 finds the Min line in the file afterwards.
                      str11 += "Ort  " & srs.Tarih.ToShortDateString & "   " & String.Format("{0:0.00}", srs.Seviye / 100).Replace(".", ",") & vbNewLine
                      str11 += "Max  " & srs.Tarih.ToShortDateString & "  " & srs.MaksimumSaat.ToLongTimeString & "   " & String.Format("{0:0.00}", srs.MaksimumSev / 100).Replace(".", ",") & vbNewLine
                      str11 += "Min  " & srs.Tarih.ToShortDateString & "  " & srs.MinumumSaat.ToLongTimeString & "   " & String.Format("{0:0.00}", srs.MinumumSev / 100).Replace(".", ",") & vbNewLine & vbNewLine
                      IO.File.AppendAllText(path, str11)
                  Else
                      ' For LimDate's own day, dakgun and dakgun2 are sample indexes, not minutes.
                      ' The slot at index i2 is i2 × interval minutes after Tarih.
                      If _mpemlim08.LimDate.ToShortDateString = (srs.Tarih).ToShortDateString Then
                          Dim str11 As String = ""


                          Dim sonstr1 As String = sondatasor3(path)
                          Dim dakgun As Integer = 0
                          Dim dakgun2 As Integer = 0
                          Try
                              If sonstr1 = "" Then
                                  sonstr1 = sondatasor4(path)
                                  If sonstr1 = "" Then
                                      dt = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                                      dakgun = 0
                                  Else
                                      Try
                                          dt = CDate(sonstr1.Substring(0, 10) & sonstr1.Substring(11, 11))
                                          dakgun = (dt.Hour * 60 + dt.Minute) \ VelrerixLim.getdkint(_mpemlim08.RecordInterval) + 1
                                      Catch ex As Exception
                                          dt = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                                          dakgun = 0
                                      End Try
                                  End If
                              Else
                                  If Not (sonstr1.IndexOf("Min") = -1) Or Not (sonstr1.IndexOf("Max") = -1) Or Not (sonstr1.IndexOf("Ort") = -1) Then
                                      dt = CDate((srs.Tarih).ToShortDateString & " " & "00:00:00")
                                      dakgun = 0
                                  Else
                                      dt = CDate(sonstr1.Substring(0, 10) & sonstr1.Substring(11, 11))
                                      ' Example: with a 15-minute interval and a last stored line
                                      ' at 10:00, this gives 600 \ 15 + 2 = 42, the 10:30 slot.
                                      ' The fallback through the last line adds 1 instead of 2.
                                      dakgun = ((dt.Hour * 60 + dt.Minute) \ VelrerixLim.getdkint(_mpemlim08.RecordInterval)) + 2
                                  End If
                              End If
                              ' The slot of the current reading. With LimDate at 11:05 and a
                              ' 15-minute interval, 665 \ 15 = 44, so slots 42 and 43 (10:30 and
                              ' 10:45) are written.
                              dakgun2 = (_mpemlim08.LimDate.Hour * 60 + _mpemlim08.LimDate.Minute) \ VelrerixLim.getdkint(_mpemlim08.RecordInterval)
                              ' When dakgun ≥ dakgun2 the loop does not run, str11 stays empty and
                              ' nothing is appended.
                              For i2 As Integer = dakgun To dakgun2 - 1
                                  str11 += srs.Tarih.ToShortDateString & "  " & srs.Tarih.AddMinutes(i2 * VelrerixLim.getdkint(_mpemlim08.RecordInterval)).ToLongTimeString & "   " & String.Format("{0:0.00}", srs.SaatlikVeri(i2).sev / 100).Replace(".", ",") & vbNewLine
                              Next
                              If Not (str11 = "") Then
                                  IO.File.AppendAllText(path, str11)
                              End If
                          Catch ex As Exception

                          End Try
                      End If

                  End If

              Next
          Catch ex As Exception

          End Try
      Else
      End If
  End Sub))
    End Sub
    ''' <summary>
    ''' Opens the device dialog for the current family, then calls yenile after the modal dialog
    ''' closes, so the panel shows values read after any changes.
    ''' </summary>
    Private Sub vlinkbtndurum_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles vlinkbtndurum.MouseLeftButtonUp
        If velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 0 Then
            ' The dialog gets a new VelrerixLim built from the existing device's address and port,
            ' not _mpemlim08 itself.
            Dim fr As New frm_limnigraph_com(New VelrerixLim("", _mpemlim08.ipadress, _mpemlim08.port, ""))
            fr.ShowDialog()
            yenile()
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 1 Then
            MessageBox.Show("Yazılım m-2014-1 model Limnigraflar için uygun değildir.")
        ElseIf velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 2 Or velrerix_lims.LimTurSorgula(ipdata.LimTuru) = 3 Then
            Dim frm As New frm_limnigraph_2014(_mpemlim2014_2)
            frm.ShowDialog()
            yenile()
        End If

    End Sub
    ''' <summary>
    ''' Detaches and stops the attempt and refresh timers. On Error Resume Next makes each step run
    ''' even if an earlier one fails.
    ''' </summary>
    Public Sub durdur()
        On Error Resume Next
        RemoveHandler dispatcherTimer.Tick, AddressOf saattimer
        RemoveHandler dispatcheryenilemeTimer.Tick, AddressOf yenilemetimer
        dispatcherTimer.Stop()
        dispatcheryenilemeTimer.Stop()

    End Sub
    Private Sub lblistasyonno_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles lblistasyonno.MouseLeftButtonUp
        Dim path2 As String = ""
        ' The folder comes from the 2008 model's station number; other device types leave
        ' _mpemlim08 Nothing.
        If _mpemlim08 Is Nothing Then Exit Sub
        Try
            ' Example: StationNo "12-345" gives Sagimlar\12\12-345\. If the split throws, a single
            ' folder named after the whole station number is used.
            path2 = My.Settings.appklasoru & "\Sagimlar\" & dosyaadiparcasi(_mpemlim08.StationNo.Split("-"c)(0)) & "\" & dosyaadiparcasi(_mpemlim08.StationNo) & "\"
        Catch ex As Exception
            path2 = My.Settings.appklasoru & "\Sagimlar\" & dosyaadiparcasi(_mpemlim08.StationNo) & "\"
        End Try
        If Not (IO.Directory.Exists(path2)) Then
            IO.Directory.CreateDirectory(path2)
        End If
    End Sub
    ''' <summary>
    ''' Works like the 2008 handler, with two differences. Alarm, refresh and saving are switched by
    ''' My.Settings values instead of the ipdata flags. It appends raw levels to one
    ''' StationNo-StationName file and never requests a download.
    ''' </summary>
    Private Sub _mpemlim14_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim14.EventLimnigrafBilgileriniAlindi
        Me.Dispatcher.Invoke(
 Windows.Threading.DispatcherPriority.Background,
 New Action(
   Sub()
       If e._Error = False Then
           Me.lblistasyonno.Content = _mpemlim14.pemliminfo.StationNo & " - " & _mpemlim14.ipdata.ip
           Me.lblistasyonadi.Content = _mpemlim14.pemliminfo.StationName
           Me.lblseviye.Content = _mpemlim14.pemliminfo.Level
           Me.lblsuadi.Content = _mpemlim14.pemliminfo.WaterName
           Me.lbltarihsaat.Content = _mpemlim14.pemliminfo.LimDate.ToString
           ' The same strict bound check as above, on pemliminfo values.
           If My.Settings.clientalarmseviyeaktif = True Then
               Dim bl As Boolean = False
               If _mpemlim14.pemliminfo.AlarmLevelMin > _mpemlim14.pemliminfo.Level Then
                   bl = True
               End If
               If _mpemlim14.pemliminfo.AlarmLevelMax < _mpemlim14.pemliminfo.Level Then
                   bl = True
               End If
               If bl = True Then
                   dispatcheralarmTimer.Start()
               Else
                   Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                   dispatcheralarmTimer.Stop()
               End If
           End If
           Me.lblmin.Content = "cm.   min,maks:  (" & _mpemlim14.pemliminfo.AlarmLevelMin & "~" & _mpemlim14.pemliminfo.AlarmLevelMax & ") "

           deneme = 0
           itime = 0
           iplus = 0
           dispatcherTimer.Stop()
           If My.Settings.serverautoyenileme = True Then
               itime2 = 0
               dispatcheryenilemeTimer.Start()
           End If

           ' Builds the path from appklasoru and the file name with no separator added between
           ' them.
           If My.Settings.serverautokayit = True Then
               Try
                   If Not (IO.Directory.Exists(My.Settings.appklasoru)) Then
                       IO.Directory.CreateDirectory(My.Settings.appklasoru)
                   End If
                   Dim _path As String = My.Settings.appklasoru & dosyaadiparcasi(_mpemlim14.pemliminfo.StationNo) & "-" & dosyaadiparcasi(_mpemlim14.pemliminfo.StationName) & ".txt"
                   If Not (IO.File.Exists(_path)) Then
                       Dim vardosyaicerik As String = ""
                       vardosyaicerik += "Dosya: " & _path & vbNewLine
                       vardosyaicerik += "Tarih: " & Now.ToString & vbNewLine
                       vardosyaicerik += "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                       vardosyaicerik += "İstasyon No: " & _mpemlim14.pemliminfo.StationNo & vbNewLine
                       vardosyaicerik += "İstasyon Adı: " & _mpemlim14.pemliminfo.StationName & vbNewLine
                       vardosyaicerik += "Suyun Adı: " & _mpemlim14.pemliminfo.WaterName & vbNewLine
                       vardosyaicerik += "Lim Kayit Aralik: " & _mpemlim14.pemliminfo.RecordInterval.ToString & vbNewLine
                       vardosyaicerik += vbNewLine & "TARIH       SAAT      SEVIYE(cm)  " & vbNewLine
                       IO.File.AppendAllText(_path, vardosyaicerik)
                   End If

                   IO.File.AppendAllText(_path, _mpemlim14.pemliminfo.LimDate.ToShortDateString & "  " & _mpemlim14.pemliminfo.LimDate.ToLongTimeString & "  " & _mpemlim14.pemliminfo.Level & vbNewLine)
               Catch ex As Exception

               End Try
           End If

           RaiseEvent Durum(Me, True)
           Me.islemgrid.Visibility = Windows.Visibility.Hidden
           If Not (anagrid.Children.IndexOf(c1) = -1) Then
               anagrid.Children.Remove(c1)
           End If

       End If
   End Sub))
    End Sub
    ''' <summary>
    ''' The handler for types 2 and 3. Level is multiplied by 100 before it is compared with the
    ''' alarm bounds, so 2.5 is checked as 250. Saving requests downloads with Lim_Sagim_Yap, and
    ''' their lines reach the _KOT.dat file later through EventLimnigrafYaniSagimBitti and
    ''' dataesitle.
    ''' </summary>
    Private Sub _mpemlim14_2_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2014_2.EventLimnigrafBilgileriniAlindi
        Me.Dispatcher.Invoke(
Windows.Threading.DispatcherPriority.Background,
New Action(
  Sub()
      If e._Error = False Then
          Me.lblistasyonno.Content = _mpemlim2014_2.pemliminfo.StationNo & " - " & _mpemlim2014_2.ipdata.ip
          Me.lblistasyonadi.Content = _mpemlim2014_2.pemliminfo.StationName
          Me.lblseviye.Content = _mpemlim2014_2.pemliminfo.Level
          Me.lblsuadi.Content = _mpemlim2014_2.pemliminfo.WaterName
          Me.lbltarihsaat.Content = _mpemlim2014_2.pemliminfo.LimDate.ToString
          If _mpemlim2014_2.ipdata.clientmaksalarm = True Then
              Dim bl As Boolean = False
              ' With min 100 and max 400, a Level of 4.2 gives 420 and starts the alarm.
              If _mpemlim2014_2.pemliminfo.AlarmLevelMin > _mpemlim2014_2.pemliminfo.Level * 100 Then
                  bl = True
              End If
              If _mpemlim2014_2.pemliminfo.AlarmLevelMax < _mpemlim2014_2.pemliminfo.Level * 100 Then
                  bl = True
              End If
              If bl = True Then
                  dispatcheralarmTimer.Start()
              Else
                  Me.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
                  dispatcheralarmTimer.Stop()
              End If
          End If
          Me.lblmin.Content = "cm.   min,maks:  (" & _mpemlim2014_2.pemliminfo.AlarmLevelMin & "~" & _mpemlim2014_2.pemliminfo.AlarmLevelMax & ") "

          deneme = 0
          itime = 0
          iplus = 0
          dispatcherTimer.Stop()
          If _mpemlim2014_2.ipdata.yenileme = True Then
              itime2 = 0
              dispatcheryenilemeTimer.Start()
          End If

          ' One _KOT.dat file per Bolge and station, inside a folder named after Bolge. The same
          ' path is rebuilt in dataesitle.
          If _mpemlim2014_2.ipdata.otokayit = True Then
              Dim _path As String = My.Settings.appklasoru & "\" & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.Bolge) & "\"
              If Not IO.Directory.Exists(_path) Then
                  IO.Directory.CreateDirectory(_path)
              End If
              Dim _path2 As String = _path & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.Bolge) & "-" & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.StationName) & "_KOT.dat"
              Dim _path3 As String = ""

              ' acklk is the time one minute ago, and kacdkg below is its minute-of-day: "14:07"
              ' gives 847. acklk2 is the otokayitsiklik value taken from ipdata.
              Dim acklk As String = (Now.AddMinutes(-1)).ToShortTimeString
              Dim acklk2 As String = _mpemlim2014_2.ipdata.otokayitsiklik
              ' With no file yet, the download starts at "00:00". When acklk2 = 1 and it is past
              ' 08:00 (480 minutes), the end is capped at "08:00".
              If Not (IO.File.Exists(_path2)) Then
                  Dim _s As String = "00:00"
                  Dim clk As Integer = CInt(_s.Substring(0, 2)) * 60 + CInt(_s.Substring(3, 2))
                  Dim kacdkg As Integer = CInt(acklk.Substring(0, 2)) * 60 + CInt(acklk.Substring(3, 2))

                  If acklk2 = 1 Then

                      If kacdkg > 480 Then
                          _mpemlim2014_2.Lim_Sagim_Yap("", _s, "08:00", acklk2, _mpemlim2014_2.pemliminfo.LimDate.ToShortDateString)
                      Else
                          _mpemlim2014_2.Lim_Sagim_Yap("", _s, acklk, acklk2, _mpemlim2014_2.pemliminfo.LimDate.ToShortDateString)
                      End If
                  Else
                      _mpemlim2014_2.Lim_Sagim_Yap("", _s, acklk, acklk2, _mpemlim2014_2.pemliminfo.LimDate.ToShortDateString)
                  End If
              Else
                  Dim _s As String = ""
                  ' sondatasor returns the file's last line, which is written as "date  HH:mm:00
                  ' level". Characters 12–16 are therefore the HH:mm of the newest stored sample,
                  ' and clk is its minute-of-day.
                  _s = sondatasor(_path2)
                  _path3 = _s.Substring(12, 5)
                  Dim srt As String = _s.Substring(0, 10)
                  Dim clk As Integer = CInt(_path3.Substring(0, 2)) * 60 + CInt(_path3.Substring(3, 2))
                  Dim kacdkg As Integer = CInt(acklk.Substring(0, 2)) * 60 + CInt(acklk.Substring(3, 2))

                  Dim dosyaadi As String = ""

                  If srt = Now.ToShortDateString Then
                      dosyaadi = ""
                      srt = Now.ToShortDateString
                  ElseIf srt = Now.AddDays(-1).ToShortDateString Then
                      dosyaadi = ""
                      If clk + acklk2 >= 1440 Then
                          clk = 0
                          srt = Now.ToShortDateString

                      Else
                          kacdkg = 1439
                      End If
                  Else
                      ' For older data, each Convert.ToChar(d + 48) turns digit d back into its
                      ' character. dosyaadi thus becomes six digits from srt, station characters
                      ' 0–1, a dot and station characters 3–5. A short StationNo throws, and the
                      ' catch leaves dosyaadi partly built.
                      Try
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(2, 1)) + 48)
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(3, 1)) + 48)
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(5, 1)) + 48)
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(6, 1)) + 48)
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(8, 1)) + 48)
                          dosyaadi += Convert.ToChar(CInt(srt.Substring(9, 1)) + 48)
                          dosyaadi += _mpemlim2014_2.pemliminfo.StationNo(0)
                          dosyaadi += _mpemlim2014_2.pemliminfo.StationNo(1)
                          dosyaadi += "."
                          dosyaadi += _mpemlim2014_2.pemliminfo.StationNo(3)
                          dosyaadi += _mpemlim2014_2.pemliminfo.StationNo(4)
                          dosyaadi += _mpemlim2014_2.pemliminfo.StationNo(5)
                      Catch ex As Exception

                      End Try
                  End If
                  _path3 = _s.Substring(12, 5)
                  ' When acklk2 = 1, one request spans at most 480 minutes. Example: clk 600 with
                  ' kacdkg 1200 ends the request at (600 + 480) = 1080, formatted "18:00".
                  If acklk2 = 1 Then
                      If (kacdkg - clk) < 480 Then
                          _mpemlim2014_2.Lim_Sagim_Yap(dosyaadi, _path3, acklk, acklk2, srt)
                      Else
                          ' sa and da are padded to two digits each, which gives the HH:mm form of
                          ' the other time arguments.
                          Dim sa As Integer = (clk + 480) \ 60
                          Dim da As Integer = (clk + 480) Mod 60
                          Dim ks As String = ""
                          If sa < 10 Then
                              ks += "0"
                          End If
                          ks += sa & ":"
                          If da < 10 Then
                              ks += "0"
                          End If
                          ks += da & ""
                          _mpemlim2014_2.Lim_Sagim_Yap(dosyaadi, _path3, ks, acklk2, srt)
                      End If
                  Else
                      ' A request is made only when at least one new sample is due. With acklk2
                      ' 10, clk 600 and kacdkg 605, nothing is requested.
                      If (clk + acklk2) < kacdkg Then
                          _mpemlim2014_2.Lim_Sagim_Yap(dosyaadi, _path3, acklk, acklk2, srt)
                      End If
                  End If

              End If


          End If

          RaiseEvent Durum(Me, True)
          Me.islemgrid.Visibility = Windows.Visibility.Hidden
          If Not (anagrid.Children.IndexOf(c1) = -1) Then
              anagrid.Children.Remove(c1)
          End If
      End If
  End Sub))
    End Sub

    ''' <summary>
    ''' Returns the last line, or Nothing for an empty file. In VB, = treats Nothing as equal to "",
    ''' so callers' checks against "" also cover that case.
    ''' </summary>
    Public Function sondatasor(file As String) As String
        Dim lines As IEnumerable(Of String) = System.IO.File.ReadLines(file)
        Return lines.LastOrDefault()
    End Function

    ''' <summary>
    ''' Returns the line six from the end. Count reads the whole file and ElementAtOrDefault reads
    ''' it again. A negative index, from a file of fewer than six lines, yields Nothing.
    ''' </summary>
    Public Function sondatasor2(file As String) As String
        Dim lines As IEnumerable(Of String) = System.IO.File.ReadLines(file)
        Dim _s As Integer = lines.Count - 6
        Return lines.ElementAtOrDefault(_s)
    End Function
    ''' <summary>
    ''' Returns the second-to-last line, or Nothing for fewer than two lines. After a day's summary
    ''' block this is the Min line, because the last line is the blank one.
    ''' </summary>
    Public Function sondatasor3(file As String) As String
        Dim lines As IEnumerable(Of String) = System.IO.File.ReadLines(file)
        Dim _s As Integer = lines.Count - 2
        Return lines.ElementAtOrDefault(_s)
    End Function
    ''' <summary>
    ''' Returns the last line, the same result as sondatasor.
    ''' </summary>
    Public Function sondatasor4(file As String) As String
        Dim lines As IEnumerable(Of String) = System.IO.File.ReadLines(file)
        Dim _s As Integer = lines.Count - 1
        Return lines.ElementAtOrDefault(_s)
    End Function
    ''' <summary>
    ''' Makes a text safe as a single file or folder name by replacing every character that
    ''' Path.GetInvalidFileNameChars lists with "_". Nothing comes back as Nothing.
    ''' </summary>
    Private Shared Function dosyaadiparcasi(ad As String) As String
        If ad Is Nothing Then Return ad
        Dim sb As New System.Text.StringBuilder(ad)
        For Each ch As Char In IO.Path.GetInvalidFileNameChars()
            sb.Replace(ch, "_"c)
        Next
        Dim s As String = sb.ToString()
        ' A name made only of dots and spaces, such as "." or "..", would be read as the current
        ' or parent directory. Its dots are replaced, so "..", for example, becomes "__".
        If s <> "" AndAlso s.Trim(" "c, "."c) = "" Then
            s = s.Replace("."c, "_"c)
        End If
        Return s
    End Function
    ''' <summary>
    ''' Appends already formatted lines to the station's _KOT.dat file, creating the folder and
    ''' writing the header first when needed. All exceptions are swallowed.
    ''' </summary>
    Public Sub dataesitle(str As String)
        Try
            Dim _path As String = My.Settings.appklasoru & "\" & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.Bolge) & "\"
            If Not IO.Directory.Exists(_path) Then
                IO.Directory.CreateDirectory(_path)
            End If
            Dim _path2 As String = _path & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.Bolge) & "-" & dosyaadiparcasi(_mpemlim2014_2.pemliminfo.StationName) & "_KOT.dat"
            If Not (IO.File.Exists(_path2)) Then
                Dim vardosyaicerik As String = ""
                vardosyaicerik += "Dosya: " & _path2 & vbNewLine
                vardosyaicerik += "Tarih: " & Now.ToString & vbNewLine
                vardosyaicerik += "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
                vardosyaicerik += "İstasyon No: " & _mpemlim2014_2.pemliminfo.StationNo & vbNewLine
                vardosyaicerik += "İstasyon Adı: " & _mpemlim2014_2.pemliminfo.StationName & vbNewLine
                vardosyaicerik += "Suyun Adı: " & _mpemlim2014_2.pemliminfo.WaterName & vbNewLine
                vardosyaicerik += "Lim Kayit Aralik: " & _mpemlim2014_2.pemliminfo.RecordInterval.ToString & vbNewLine
                vardosyaicerik += vbNewLine & "TARIH       SAAT      SEVIYE(cm)  " & vbNewLine
                IO.File.AppendAllText(_path2, vardosyaicerik)
            End If
            IO.File.AppendAllText(_path2, str)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub _mpemlim14_2_EventLimnigrafıSagimBitti(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_2.EventLimnigrafıSagimBitti
    End Sub

    Private Sub _mpemlim14_2_EventLimnigrafıSagimStatus(sender As Object, e As EventTipi) Handles _mpemlim2014_2.EventLimnigrafıSagimStatus
    End Sub

    Private Sub _mpemlim14_2_EventLimnigrafKuruldu(sender As Object, e As EventTipi) Handles _mpemlim2014_2.EventLimnigrafKuruldu
    End Sub

    ''' <summary>
    ''' The _KOT.dat lines of a model-2 download: one "date  HH:mm:00  level" line a sample, in metres.
    ''' </summary>
    Friend Shared Function KotSatirlari(ByVal e As SagimEventTipi, ByVal kot As Single) As String
        Dim str As String = ""
        ' The start time comes from bassat in HH:mm form. Each sample advances it by e.dk minutes
        ' before it is written, so the first line is one step after bassat: "09:50" with dk 15
        ' gives 10:05.
        Dim sa As Integer = e.bassat.Substring(0, 2)
        Dim da As Integer = e.bassat.Substring(3, 2)
        Dim ks As String = ""
        ' Bytes 0 and 1 are skipped, and each later pair is one sample. A 10-byte array gives 4
        ' lines.
        For i As Integer = 2 To e.bytes.Length - 1 Step 2
            da += e.dk
            If da >= 60 Then
                sa += 1
                da -= 60
            End If
            ks = ""
            If sa < 10 Then
                ks += "0"
            End If
            ks += sa & ":"

            If da < 10 Then
                ks += "0"
            End If
            ks += da & ":00"
            ' The level is kot + high × 255 + low, then divided by 100 for the line. Example: kot
            ' 1000 with bytes 1 and 10 gives 1265, written as 12.65 in the current culture's
            ' format.
            Dim sev As Integer = CInt(kot + e.bytes(i) * 255 + e.bytes(i + 1))
            str += e.tar & "  " & ks & "  " & sev / 100 & vbNewLine
        Next
        Return str
    End Function

    ''' <summary>
    ''' Turns a finished download from a type 2 or 3 device into _KOT.dat lines.
    ''' </summary>
    Private Sub _mpemlim2014_2_EventLimnigrafYaniSagimBitti(sender As Object, e As SagimEventTipi) Handles _mpemlim2014_2.EventLimnigrafYaniSagimBitti
        If e._Error = False Then
            ' A reply whose basbilgiler starts with "error:" writes nothing.
            If e.basbilgiler.Substring(0, 6) = "error:" Then
            Else
                Try
                    Dim str As String = KotSatirlari(e, _mpemlim2014_2.pemliminfo.Kot)
                    ' A download with no samples writes nothing, so a new file never ends with its
                    ' header line, whose time the read handler above could not parse.
                    If str <> "" Then dataesitle(str)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub

    Private Sub vlinkbtn_baslat_durdur_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles vlinkbtn_baslat_durdur.MouseLeftButtonDown

    End Sub

    Private Sub _mpemlim2014_4_samandirali_EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi) Handles _mpemlim2014_4_samandirali.EventLimnigrafBilgileriniAlindi

    End Sub
End Class
