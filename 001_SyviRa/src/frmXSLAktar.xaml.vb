' Turns a text file of level readings into a list of hourly, daily maximum, minimum and mean
' records, and writes a chosen subset of that list to an .xlsx workbook. The caller sets
' dosyakonum, and optionally hqdos, before the window loads. The Loaded handler then parses each
' line and converts each level to discharge through a rating record read from hqdos, when that
' read succeeds. The list is kept in datalar until the save link is clicked, which passes it with
' the selected export kind to xlsyazici.yaz. Button_Click stands apart and writes a fixed sample
' workbook.
Imports System.IO
Imports System.IO.Ports
Imports System.Data.OleDb
Imports System.Windows
Imports SpreadsheetLight
Partial Public Class frmXSLAktar
    ''' <summary>
    ''' Path of the readings file; it must be set before Loaded runs, and while it stays empty
    ''' datalar stays empty.
    ''' </summary>
    Public dosyakonum As String = ""
    Public hqdos As String = ""
    Public AnlikDataDs As String = ""
    Public Structure datayapisi
        Public tarih As Date
        Public seviye As Double
        Public debi As Double
        Public turu As Integer 'max=2,min=1,ortalama=3,maxsaat=4,
    End Structure
    ''' <summary>
    ''' Filled by the Loaded handler and read later by the save handler, so a save made before
    ''' loading writes only the header row.
    ''' </summary>
    Dim datalar As New List(Of datayapisi)
    ''' <summary>
    ''' True only after the rating record has been read without error; it gates every discharge
    ''' lookup.
    ''' </summary>
    Dim hqbl As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' The save link has no Handles clause, so this is its only wiring.
        AddHandler VLinkButton2.MouseLeftButtonUp, AddressOf VLinkButton2_MouseLeftButtonUp
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        ' The chosen file is never read; only an OK result matters, and both the sheet content and
        ' the save path are fixed.
        Dim dialog As New Microsoft.Win32.OpenFileDialog
        If dialog.ShowDialog = True Then
            Dim sl As New SLDocument()

            ' Let's set the cell value for A1 first.
            sl.SetCellValue("A1", True)

            ' For A2:T2, we shall set them to be horizontal 1 to 20.
            For i As Integer = 1 To 20
                sl.SetCellValue(2, i, i)
            Next

            ' This is one way of setting a numeric value. By default, this method assumes it is a numeric value.
            sl.SetCellValue("B3", 3.14159)

            ' To be explicit, we can also use SetCellValueNumeric()
            sl.SetCellValueNumeric(4, 2, "3.14159")

            ' B5 is left blank for whatever reason we wish.
            ' Next, we'll put some text in C6.
            sl.SetCellValue("C6", "This is at C6!")

            sl.SetCellValue("I6", "Dinner & Dance costs < $10")

            ' SUM() function.
            sl.SetCellValue(7, 3, "=SUM(A2:T2)")

            ' Puts =SUM(A2:T2) in D7, because ToCellReference(7, 4) is D7 and ToCellRange(2, 1, 2,
            ' 20) is A2:T2.
            sl.SetCellValue(SLConvert.ToCellReference(7, 4), String.Format("=SUM({0})", SLConvert.ToCellRange(2, 1, 2, 20)))

            ' Date time value. Here, be sure to use a date time format.
            sl.SetCellValue("C8", New DateTime(3141, 5, 9))

            ' I don't like the way the date looks, so let's change C8's format.
            Dim sStyle As SLStyle = sl.CreateStyle()
            sStyle.FormatCode = "d-mmm-yyyy"
            sl.SetCellStyle("C8", sStyle)

            sl.SetCellValue(8, 6, "I predict this to be a significant date. Why, I do not know...")

            sl.SetCellValue(9, 4, 456.123789)
            ' The same style object is reused with a new format, so D9 shows 456.123789 as
            ' 45612.379%.
            sStyle.FormatCode = "0.000%"
            sl.SetCellStyle(9, 4, sStyle)

            sl.SetCellValue(9, 6, "Perhaps a phenomenal growth in something?")

            ' ... and lastly, the save function. It saves.
            sl.SaveAs("C:\viows\HelloWorld.xlsx")

        End If

    End Sub

    Private Sub frmXSLAktar_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If dosyakonum <> "" Then
            Me.Title = "Aktarılacak Dosya - " + dosyakonum
            txtdosya.Text = dosyakonum
            Dim satirlar() As String = System.IO.File.ReadAllLines(dosyakonum)
            Dim hqveri As New genel.hqtanim
            If System.IO.File.Exists(hqdos) = True Then
                Try
                    ' Reads record 1 of a random-access file whose records are 5758 bytes;
                    ' Initialize prepares the structure before FileGet fills it.
                    FileOpen(1, hqdos, OpenMode.Random, OpenAccess.Read, OpenShare.Default, 5758)
                    hqveri.Initialize()
                    FileGet(1, hqveri, 1)
                    FileClose(1)
                    hqbl = True
                Catch ex As Exception
                    hqbl = False
                End Try
            End If
            Dim toplamseviye As Double = 0
            Dim topblmsay As Integer = 0
            Dim topblmbol As Double = 0
            Dim oncekiveri As New datayapisi
            Dim maxsev As Double = 0
            ' Sentinel start values, restored after each Min line, so the day's first reading
            ' replaces them.
            Dim minsev As Double = 999999
            Dim maxtarih As Date
            Dim mintarih As Date
            Dim enyenigun As Boolean = True
            ' The whole line sits in one Try, so a short or unparsable line is skipped and
            ' oncekiveri keeps the last good record.
            For i As Integer = 0 To satirlar.Length - 1
                Try
                    Dim guncelveri As New datayapisi
                    Dim satir As String = satirlar(i)
                    ' A case-sensitive check; a line containing Max is taken as a maximum even if
                    ' it also contains Min, and a line with neither is an hourly reading with turu
                    ' 0.
                    If satir.IndexOf("Max") <> -1 Then
                        guncelveri.turu = 2
                        guncelveri.seviye = CDbl(satir.Substring(28))
                        ' Max and Min lines carry five characters before the date, while hourly
                        ' lines start with it; CDate and CDbl parse by the current culture.
                        guncelveri.tarih = CDate(satir.Substring(5, 10) & satir.Substring(16, 11))
                    ElseIf satir.IndexOf("Min") <> -1 Then
                        guncelveri.turu = 1
                        guncelveri.seviye = CDbl(satir.Substring(28))
                        guncelveri.tarih = CDate(satir.Substring(5, 10) & satir.Substring(16, 11))
                    Else
                        guncelveri.tarih = CDate(satir.Substring(0, 10) & satir.Substring(11, 11))
                        guncelveri.seviye = CDbl(satir.Substring(23))
                        ' Using >= here and < below means that for readings of 1.30 at 10:00 and
                        ' 14:00, maxtarih becomes 14:00 and mintarih stays 10:00.
                        If guncelveri.seviye >= maxsev Then
                            maxsev = guncelveri.seviye
                            maxtarih = guncelveri.tarih
                        End If
                        If guncelveri.seviye < minsev Then
                            minsev = guncelveri.seviye
                            mintarih = guncelveri.tarih
                        End If
                        toplamseviye += guncelveri.seviye
                        topblmsay += 1
                    End If
                    If hqbl = True Then
                        Try
                            ' The level times 100 is the table index, so 1.25 looks up entry 125;
                            ' any failure leaves debi at 0.
                            guncelveri.debi = hqveri.deger(CInt(guncelveri.seviye * 100))
                        Catch ex As Exception

                        End Try
                    End If
                    ' Fires when this reading's date is one day after the previous record's date.
                    ' If that record was hourly, the day is closed here with synthetic Max and Min
                    ' records; this reading was already folded into the running totals above.
                    If guncelveri.tarih.AddDays(-1).ToShortDateString = oncekiveri.tarih.ToShortDateString Then
                        If oncekiveri.turu = 0 Then
                            ' Order matters: the hourly reading is stored first, then the Max, and
                            ' the Min goes in through the common Add below, which also starts the
                            ' daily mean.
                            datalar.Add(guncelveri)
                            guncelveri.turu = 2
                            guncelveri.tarih = maxtarih
                            guncelveri.seviye = maxsev
                            Try
                                If hqbl = True Then
                                    guncelveri.debi = hqveri.deger(CInt(guncelveri.seviye * 100))
                                End If
                            Catch ex As Exception

                            End Try
                            datalar.Add(guncelveri)
                            guncelveri.turu = 1
                            guncelveri.tarih = mintarih
                            guncelveri.seviye = minsev
                            Try
                                If hqbl = True Then
                                    guncelveri.debi = hqveri.deger(CInt(guncelveri.seviye * 100))
                                End If
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                    ' After a day close this is the synthetic Min, whose turu 1 stops the next
                    ' line from closing the same day again.
                    oncekiveri = guncelveri
                    datalar.Add(guncelveri)
                    ' A Min line closes the day. Readings 1.20, 1.30 and 1.40 give toplamseviye 3.90,
                    ' topblmsay 3 and an average of 1.30. With no hourly readings since the last
                    ' reset, 0/0 gives NaN, the lookup throws and discharge stays 0.
                    If guncelveri.turu = 1 Then
                        Dim gunlukveri As New datayapisi
                        gunlukveri.tarih = guncelveri.tarih
                        gunlukveri.turu = 3
                        gunlukveri.seviye = toplamseviye / topblmsay
                        Try
                            If hqbl = True Then
                                gunlukveri.debi = hqveri.deger(CInt(toplamseviye / topblmsay * 100))
                            End If
                        Catch ex As Exception

                        End Try

                        datalar.Add(gunlukveri)
                        ' Clears the running figures so the next day starts fresh; maxtarih and
                        ' mintarih are only replaced by later readings.
                        toplamseviye = 0
                        topblmsay = 0
                        topblmbol = 0
                        maxsev = 0
                        minsev = 999999
                    End If
                Catch ex As Exception

                End Try
            Next

        End If
    End Sub
    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        Try
            ' Setting DialogResult closes a window opened with ShowDialog; on a window not shown
            ' as a dialog it throws, and the Catch swallows that.
            Me.DialogResult = False
            Me.Close()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim dialog As New Microsoft.Win32.SaveFileDialog
        dialog.Filter = "Excel (*.xlsx)|*.xlsx"
        If dialog.ShowDialog = True Then
            ' Yıllık maps to 2, Gün Sonu to 1, and otherwise 0, giving the aktarim codes that yaz
            ' filters on.
            xlsyazici.yaz(datalar, dialog.FileName, If(rbyillik.IsChecked, 2, If(rbgunsonu.IsChecked, 1, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Writes the rows apart from the window, one row each under a header: date, level, discharge
    ''' and kind (turu 0 to 3). aktarim is the chosen Aktarım Türü: 0 (Saatlik ve Gün Sonu, or none)
    ''' every row, 1 (Gün Sonu) the day rows (turu 1 to 3), 2 (Yıllık) the day's mean (turu 3).
    ''' </summary>
    Public Class xlsyazici
        Public Shared Sub yaz(ByVal datalar As List(Of datayapisi), ByVal dosya As String, ByVal aktarim As Integer)
            ' FindAll returns a new list, so the caller's datalar is left whole for later saves
            ' with another kind.
            datalar = datalar.FindAll(Function(d) aktarim = 0 OrElse d.turu = 3 OrElse (aktarim = 1 AndAlso d.turu > 0))
            ' Indexed by turu, so 1 gives Minimum and 2 gives Maksimum, matching the codes set
            ' while parsing.
            Dim turler() As String = {"Saatlik", "Minimum", "Maksimum", "Ortalama"}
            Dim sl As New SLDocument()
            sl.SetCellValue("A1", "Tarih")
            sl.SetCellValue("B1", "Seviye")
            sl.SetCellValue("C1", "Debi")
            sl.SetCellValue("D1", "Tür")
            Dim tarihstil As SLStyle = sl.CreateStyle()
            tarihstil.FormatCode = "dd.mm.yyyy hh:mm"
            For i As Integer = 0 To datalar.Count - 1
                ' Data starts on row 2 under the header, and each date cell gets a format that
                ' shows its time too.
                sl.SetCellValue(i + 2, 1, datalar(i).tarih)
                sl.SetCellStyle(i + 2, 1, tarihstil)
                sl.SetCellValue(i + 2, 2, datalar(i).seviye)
                sl.SetCellValue(i + 2, 3, datalar(i).debi)
                sl.SetCellValue(i + 2, 4, turler(datalar(i).turu))
            Next
            sl.SaveAs(dosya)
        End Sub
    End Class
End Class
