' Loads a binary level-logger download into memory when the window opens, splits it into daily
' blocks of timed level and temperature readings, shows one row per day in the grid and writes a
' plain-text report of every reading. DataCikar walks the byte buffer between marker bytes and
' returns one SutanimClass per date, with its timed list, extremes and averages. The shared
' datason field, set by the loader before parsing, bounds that walk. The save buttons then copy
' the chosen days into yearly random-access .ard files whose slots are matched by date, and record
' the station definition next to them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Public Class frmVeriKayit
    Public ds As String = "C:\Peminternet2013\Sagimlar\22-701\22-701\"
    Public file As String = "C:\Peminternet2013\Sagimlar\22-701\22-701\hamdata13.phmdata"
    ''' <summary>
    ''' Supplies number, name, water name and record interval; if it is unset when the window loads,
    ''' the report takes a fixed file name and its header is skipped.
    ''' </summary>
    Public station As VelrerixLim
    ''' <summary>
    ''' Count of bytes read by the Loaded handler; DataCikar stops scanning once its position passes
    ''' this value, so it must be set before parsing.
    ''' </summary>
    Private datason As Double

    ''' <summary>
    ''' Report text built up during the Loaded handler and written out at its end; each YazıEkle
    ''' call appends one line.
    ''' </summary>
    Public GenelYazi As String = ""
    Public Sub YazıEkle(ByVal str As String)
        GenelYazi = GenelYazi + str + vbNewLine
    End Sub
    ''' <summary>
    ''' Starting at byte i1, finds a start marker and the next marker after it, decodes the bytes
    ''' between as one day, then searches again from that end marker. Returns the list once the
    ''' position runs off the array or past datason. A later block with an already listed date
    ''' replaces that entry in place.
    ''' </summary>
    Function DataCikar(ByVal veri() As Byte, ByVal i1 As Integer) As List(Of SutanimClass)

        Dim liste As New List(Of SutanimClass)

        Do
            Dim s As New SutanimClass
            Dim saatlik As New List(Of SutanimClass.SaatlikVeriStructure)
            Dim d1 As Integer
            Dim i2 As Integer
            Dim y As Double = 0
            Dim toplam As Double = 0
            Dim sic As Double = 0
            Dim ortsic As Double = 0
            Dim I As Integer
            Dim sbaslangic As Integer
            Dim fy As Integer = 0
            Dim osev, nsev As Double
            Dim oszm, nszm As Date
            Dim Tarih As Date
            Dim ii As Integer = i1

            ' Extremes start outside any reading, max at 0 and min at 1000000 cm, so the first
            ' reading sets both.
            osev = 0
            nsev = 1000000

            Do
                '********YENÐ PENUTTA GÖRE ÇÖZÜLDÜ************
                If ii < 0 OrElse ii + 1 > veri.Length - 1 Then
                    Return liste
                End If
                Dim b1 As Boolean = veri(ii) = 254 And veri(ii + 1) = 254
                ' Four 255 bytes end the last day of a download, as in genel.DataCikar.
                Dim b2 As Boolean = veri(ii) = 255 AndAlso veri(ii + 1) = 255 AndAlso veri(ii + 2) = 255 AndAlso veri(ii + 3) = 255

                If b1 = True Or b2 = True Then
                    ' The first marker found fixes the block start d1; the second fixes the end i2
                    ' and leaves the scan.
                    If fy = 0 Then
                        If b1 = True Then
                            d1 = ii
                        ElseIf b2 = True Then
                            ' This test always holds once b2 is true, so a four-255 start is taken
                            ' one byte later.
                            If veri(ii + 2) = 255 Then
                                d1 = ii + 1
                                ii = ii + 1
                            Else
                                d1 = ii
                            End If
                        End If
                        fy = fy + 1
                    Else
                        i2 = ii

                        Exit Do
                    End If
                End If
                ' The end check comes after the marker test, so a marker at the last loaded byte
                ' still counts.
                If ii > datason - 1 Then
                    Return liste
                End If
                ii = ii + 1
            Loop
            'burada saatlik süre hesaplanıyor
            '********************************************************
            I = 0

            ' Readings are 3 bytes each after a 5-byte head, and the day's 1440 minutes are spread
            ' evenly over them: d1 = 0 and i2 = 77 give (77 - 5) \ 3 = 24 readings, 60 minutes
            ' apart. With no readings the spacing is 0.
            Dim olcumSayisi As Integer = (i2 - (d1 + 5)) \ 3
            If olcumSayisi = 0 Then
                sbaslangic = 0
            Else
                sbaslangic = 1440 \ olcumSayisi
            End If

            For ii = d1 + 2 To i2 Step 3

                'yeni ölçüm verisini tasnif et
                If ii = d1 + 2 Then
                    Try

                        ' The date triplet is day, month and years since 2000, joined as text and
                        ' converted under the current culture; a bad date leaves Tarih at its
                        ' empty value.
                        Tarih = veri(ii) & "." & veri(ii + 1) & "." & (2000 + veri(ii + 2))


                    Catch ex As Exception
                        Tarih = Nothing

                    End Try



                ElseIf ii = i2 Then
                    'sondaki  
                Else

                    ' Temperature is a signed byte: 254 becomes -2, while 128 itself stays
                    ' positive.
                    If veri(ii) > 128 Then
                        sic = -(256 - veri(ii))
                    Else
                        sic = veri(ii)
                    End If
                    ortsic += sic
                    ' Level is a big-endian 16-bit count in tenths of a centimetre: bytes 3 and
                    ' 232 give 1000, stored as 100 cm.
                    y = (veri(ii + 1)) * 256 + veri(ii + 2)

                    ' Raw y is compared with the stored centimetres times ten; the strict
                    ' comparison keeps the earliest time on ties.
                    If y > osev * 10 Then
                        osev = y / 10
                        oszm = Tarih.AddMinutes(sbaslangic * I)
                    End If

                    If y < nsev * 10 Then
                        nsev = y / 10
                        nszm = Tarih.AddMinutes(sbaslangic * I)
                    End If


                    Dim sv As SutanimClass.SaatlikVeriStructure
                    ' saat is minutes after midnight of Tarih, added back with AddMinutes in the
                    ' report.
                    sv.saat = sbaslangic * I
                    sv.sev = y / 10
                    sv.sic = sic
                    saatlik.Add(sv)


                    toplam += y
                    I = I + 1
                End If


            Next
            Try
                ' Integer division truncates the mean before scaling: a sum of 2405 over 2
                ' readings gives 1202, so 120.2 cm. With no readings the division by zero is
                ' caught and both averages stay 0.
                toplam = (toplam \ I) / 10
                ortsic = ortsic \ I
            Catch ex As Exception

            End Try


            'sonundaki ortalama hesaplanıyor
            s = New SutanimClass(Tarih, osev, oszm, nsev, nszm, toplam, ortsic)
            s.SaatlikVeri = saatlik
            Dim varmi As Boolean = True

            For iii As Integer = 0 To liste.Count - 1
                Dim dd = liste(iii)
                If dd.Tarih = s.Tarih Then
                    varmi = False
                    liste(iii) = s
                    Exit For
                End If
            Next
            If varmi = True Then
                liste.Add(s)
            End If



            ' Resume from the end marker so it serves as the next block's start.
            i1 = i2

        Loop

    End Function

    Private Sub frmVeriKayit_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        InitializeComponent()

        Dim dcDate As New DataGridTextColumn()
        Dim dcMaxh As New DataGridTextColumn()
        Dim dcMaxs As New DataGridTextColumn()
        Dim dcMinh As New DataGridTextColumn()
        Dim dcMins As New DataGridTextColumn()
        Dim dcsic As New DataGridTextColumn
        Dim dcsev As New DataGridTextColumn
        dgv.Columns.Add(dcDate)
        dgv.Columns.Add(dcMaxh)
        dgv.Columns.Add(dcMaxs)
        dgv.Columns.Add(dcMinh)
        dgv.Columns.Add(dcMins)
        dgv.Columns.Add(dcsic)
        dgv.Columns.Add(dcsev)

        ' Binding paths name SutanimClass properties; a path that does not match leaves the column
        ' empty rather than failing.
        dcDate.Binding = New Binding("Tarih")
        dcMaxh.Binding = New Binding("MaksimumSaat")
        dcMaxs.Binding = New Binding("MaksimumSev")
        dcMinh.Binding = New Binding("MinumumSaat")
        dcMins.Binding = New Binding("MinumumSev")
        dcsic.Binding = New Binding("sicaklik")
        dcsev.Binding = New Binding("Seviye")


        dcDate.Header = "Tarih"
        dcMaxh.Header = "Max.saat"
        dcMaxs.Header = "Max.Sev(cm)"
        dcMinh.Header = "Min.Saat"
        dcMins.Header = "Min.sev(cm)"
        dcsic.Header = "Sıcaklık"
        dcsev.Header = "Ort.(cm)"
        ' Bytes past the end of the file stay zero.
        Dim veri(131072) As Byte
        Dim liste As New List(Of SutanimClass)
        Dim i1 As Integer = 0
        Dim raporyolu As String
        Try
            ' Report name is day-month-year_hour-minute plus the station number; if station is
            ' unset the exception picks the fixed name.
            raporyolu = ds + "\" & Date.Now.Date.Day & "-" & Date.Now.Date.Month & "-" & Date.Now.Date.Year & "_" & Date.Now.Hour & "-" & Date.Now.Minute & " " & Trim(station.StationNo) & ".txt"
        Catch ex As Exception
            raporyolu = ds + "\Sagimdata.txt"
        End Try

        Try

            FileOpen(3, file, OpenMode.Binary, OpenAccess.Read)

            ' Reads one byte per call at its 1-based file position until EOF is set, so i1 ends as
            ' the number of bytes kept. A failed open or read is swallowed, keeping whatever was
            ' read.
            Do
                FileGet(3, veri(i1), i1 + 1)
                If EOF(3) Then Exit Do
                i1 = i1 + 1
            Loop


            FileClose(3)
        Catch ex As Exception

        End Try

        datason = i1
        YazıEkle("Tarih: " & Date.Now.ToString)
        ' If station is unset, the whole header block is skipped.
        Try
            Dim fstr As String = ""
            fstr = fstr + "Dosya: " & raporyolu & vbNewLine
            fstr = fstr + "Tarih: " & Date.Now.ToString & vbNewLine
            fstr = fstr + "Yazılım: Pemsantaş Hidro Server " & My.Application.Info.Version.ToString & vbNewLine
            fstr = fstr + "İstasyon No: " & station.StationNo & vbNewLine
            fstr = fstr + "İstasyon Adı: " & station.StationName & vbNewLine
            fstr = fstr + "Suyun Adı: " & station.WaterName & vbNewLine
            fstr = fstr + "Lim Kayit Aralik: " & station.RecordInterval.ToString & vbNewLine


            YazıEkle(fstr)


        Catch ex As Exception

        End Try


        YazıEkle("************************************************************************")

        liste = DataCikar(veri, 0)

        Label1.Content = liste.Count
        For iii As Integer = 0 To liste.Count - 1
            Dim sut As SutanimClass = liste(iii)

            YazıEkle("TARIH       SAAT      SEVIYE(cm)  " + vbNewLine)
            For Each li As SutanimClass.SaatlikVeriStructure In sut.SaatlikVeri
                YazıEkle(sut.Tarih.AddMinutes(li.saat) & " : " & li.sev & " cm., " & li.sic & " Derece.")
            Next


            YazıEkle("Ortalama : " & sut.Tarih.ToShortDateString & " : " & sut.Seviye & " cm., " & sut.sicaklik & " Derece. ")
            YazıEkle("Maksimum Saat, Seviye : " & sut.MaksimumSaat.ToShortTimeString & " : " & sut.MaksimumSev & "cm.")
            YazıEkle("Minumum Saat, Seviye : " & sut.MinumumSaat.ToShortTimeString & " : " & sut.MinumumSev & "cm.")

            YazıEkle("************************************************************************")
        Next


        ' The report is written before the grid is bound to the parsed days.
        IO.File.WriteAllText(raporyolu, GenelYazi)
        dgv.ItemsSource = liste

    End Sub
    Public Sub kayit(ByVal folder As String, ByVal file As String, ByVal istasyonno As String, ByVal bl As Boolean)

    End Sub

    ''' <summary>
    ''' Saves each selected day into the station's yearly .ard file at the slot whose date matches,
    ''' creating the file with 366 dated blank slots if it cannot be opened. Errors do not stop
    ''' statements; Err is checked at the loop top and after the loop.
    ''' </summary>
    Private Sub VLinkButton3_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton3.MouseLeftButtonUp
        On Error Resume Next

        Dim istasyon As genel.istasyontanim


        Dim Yil As Integer
        Dim Ay2 As Integer
        Dim gun As Integer
        Dim kayitB As genel.sutanim
        Dim kayitA As genel.sutanim

        Dim ds2 As String = ds & "\"

        kayitB = Nothing

        If dgv.SelectedItems.Count = 0 Then
            MsgBox("Lütfen seçim yapınız")
            Return
        Else


        End If


        ' Fields shared by every selected day; the others are overwritten per row.
        kayitA.aldigi = "In"
        kayitA.dosyasi = file
        For Each s As SutanimClass In dgv.SelectedItems

            kayitA.dtar = s.Tarih
            kayitA.dmsa = s.MaksimumSaat
            kayitA.dmse = s.MaksimumSev
            kayitA.dnsa = s.MinumumSaat
            kayitA.dnse = s.MinumumSev
            kayitA.dose = s.Seviye

            Yil = kayitA.dtar.Year
            Ay2 = kayitA.dtar.Month
            gun = kayitA.dtar.Day
            ' October to December belong to the next year's file, so 15 Nov 2023 goes to 2024_
            ' plus the station number. Str puts a leading space before a positive number, which
            ' Mid skips.
            If Ay2 = 10 Or Ay2 = 11 Or Ay2 = 12 Then
                ds2 = ds & "\" & Mid(Str(Yil + 1), 2, 4) & "_" & Trim(station.StationNo) & ".ard"
            Else
                ds2 = ds & "\" & Mid(Str(Yil), 2, 4) & "_" & Trim(station.StationNo) & ".ard"
            End If

            ' Under On Error Resume Next, this reset is the only way to tell whether the open
            ' below failed. Any other error so far stops the save.
            If Err.Number <> 0 Then Exit For
            Err.Number = 0

            ' Opening for input only tests that the file exists; failure leads to creating it.
            FileOpen(1, ds2, OpenMode.Input)
            If Err.Number <> 0 Then
                Err.Clear()
                ' A blank record, not the last slot read from another file.
                kayitB = Nothing
                '
                'Yazmacı bastan oluştur
                'Eski yıla bak kurucu o yılsa ona halletsin yoksa bir evvelki yıldan
                'başlat
                '
                If Ay2 = 10 Or Ay2 = 11 Or Ay2 = 12 Then

                    ' Seed dates start on 1 October of the year before the file's year, parsed
                    ' under the current culture.
                    ds2 = ds & "\" & Mid(Str(Yil + 1), 2, 4) & "_" & Trim(station.StationNo) & ".ard"
                    kayitB.dtar = CDate("01/10/" + Mid(Str(Yil), 2, 4))
                Else
                    ds2 = ds & "\" & Mid(Str(Yil), 2, 4) & "_" & Trim(station.StationNo) & ".ard"
                    kayitB.dtar = CDate("01/10/" + Mid(Str(Yil - 1), 2, 4))
                End If

                FileOpen(5, ds2, OpenMode.Random)

                ' 366 slots cover a leap year; each slot carries its own date so the lookup below
                ' can find it.
                For i As Integer = 1 To 366
                    FilePut(5, kayitB, i)

                    Dim da As Date = kayitB.dtar.AddDays(1)
                    kayitB.dtar = da.ToString
                Next

                FileClose(5)
            End If
            FileClose(1)
            FileOpen(6, ds2, OpenMode.Random)



            ' Writes over the first slot whose long date string matches; a day with no matching
            ' slot is not written.
            For i As Integer = 1 To 366
                FileGet(6, kayitB, i)

                If kayitA.dtar.ToLongDateString = kayitB.dtar.ToLongDateString Then
                    FilePut(6, kayitA, i)
                    Exit For
                End If
            Next

            FileClose(6)

        Next
        ' Any error left after the loop aborts before the station definition is written.
        If Err.Number <> 0 Then
            MsgBox("Kayıt yapılamadı: " & Err.Description)
            Return
        End If
        istasyon = New genel.istasyontanim
        istasyon.istn = station.StationNo
        istasyon.ista = station.StationName
        istasyon.suadi = station.WaterName
        ' The station definition goes to genel.tan beside the .ard files, then the folder is
        ' opened in the shell.
        genel.istanimyaz(ds & "\genel.tan", istasyon)
        Process.Start(ds)
    End Sub

    Private Sub VLinkButton2_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
        ' Selects every row, then runs the save handler, which ignores its arguments, so Nothing
        ' is passed.
        dgv.SelectAll()
        VLinkButton3_MouseLeftButtonUp(Nothing, Nothing)
    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        ' Setting DialogResult closes a window opened with ShowDialog.
        Me.DialogResult = True
    End Sub

    Private Sub VLinkButton4_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton4.MouseLeftButtonUp

    End Sub
End Class
