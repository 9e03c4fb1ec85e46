' Shows daily water-level records in a grid, turns them into a plain-text report, and saves chosen
' days into yearly record files. When the window loads, it sets the target folder if none was
' given, builds the grid columns, and fills sonucstr with a header and each day's hourly readings
' and summary. The save handler writes each selected day into a 366-slot random-access file for
' its water year, creating the file if needed. It then writes a station definition file and opens
' the folder. Both export handlers write sonucstr to a text file, then select every row and call
' the save handler, so all days are saved.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading


Public Class frmverikayit2014basincli


    ''' <summary>
    ''' Station whose number, name, water name and region go into paths and report text; it must be
    ''' set before the window loads with data, since Loaded and the save paths read it without a
    ''' check.
    ''' </summary>
    Public station As velrerix_lim_data_info = Nothing
    ''' <summary>
    ''' Target folder for the yearly files, the report and genel.tan; if it is empty at load time,
    ''' it defaults to a per-region, per-station folder under the app folder.
    ''' </summary>
    Public dskonum As String = ""
    Public GenelYazi As String = ""
    ''' <summary>
    ''' Daily records shown in the grid; when the list is empty, Loaded skips all setup and only
    ''' binds the empty list.
    ''' </summary>
    Public datalar As New List(Of SutanimClass)

    ''' <summary>
    ''' Report text built once in Loaded and appended to a file by each export.
    ''' </summary>
    Public sonucstr As String = ""

    ''' <summary>
    ''' Adds one line to GenelYazi, ending with a line break.
    ''' </summary>
    Public Sub YazıEkle(ByVal str As String)
        GenelYazi = GenelYazi + str + vbNewLine

    End Sub


    Private Sub frmverikayit2014basincli_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If datalar.Count <> 0 Then
            If String.IsNullOrEmpty(dskonum) = True Then
                dskonum = My.Settings.appklasoru + "\Sagimlar\" + station.Bolge + "\" + station.StationNo + "\"
            End If
            If (Not (System.IO.Directory.Exists(dskonum))) Then
                System.IO.Directory.CreateDirectory(dskonum)
            End If
            ' The seven text columns are added to the grid, then bound by property name to the
            ' SutanimClass fields and given headers.
            Dim dtar, dmsa, dmse, dnsa, dnse, dsic, dsev As New DataGridTextColumn
            dgv.Columns.Add(dtar)
            dgv.Columns.Add(dmsa)
            dgv.Columns.Add(dmse)
            dgv.Columns.Add(dnsa)
            dgv.Columns.Add(dnse)
            dgv.Columns.Add(dsic)
            dgv.Columns.Add(dsev)

            dtar.Binding = New Binding("Tarih")
            dmsa.Binding = New Binding("MaksimumSaat")
            dmse.Binding = New Binding("MaksimumSev")
            dnsa.Binding = New Binding("MinumumSaat")
            dnse.Binding = New Binding("MinumumSev")
            dsic.Binding = New Binding("sicaklik")
            dsev.Binding = New Binding("Seviye")


            dtar.Header = "Tarih"
            dmsa.Header = "Max.saat"
            dmse.Header = "Max.Sev(cm)"
            dnsa.Header = "Min.Saat"
            dnse.Header = "Min.sev(cm)"
            dsic.Header = "Sıcaklık"
            dsev.Header = "Ort.(cm)"


            Dim _veriyazildi As Integer = 0

            Try

            Catch ex As Exception

            End Try

            YazıEkle("Tarih: " + Now.ToString)
            Try
                Dim baslik As String = ""
                baslik = baslik + "Dosya: " + vbNewLine
                baslik = baslik + "Tarih: " + Now.ToString + vbNewLine
                baslik = baslik + "Yazılım: Pemsantaş Hidro Server " + My.Application.Info.Version.ToString + vbNewLine
                baslik = baslik + "İstasyon No: " + station.StationNo + vbNewLine
                baslik = baslik + "İstasyon Adı: " + station.StationName + vbNewLine
                baslik = baslik + "Suyun Adı: " + station.WaterName + vbNewLine

                baslik = baslik + vbNewLine + "TARIH       SAAT      SEVIYE(m)  " + vbNewLine
                sonucstr = sonucstr + baslik
            Catch ex As Exception

            End Try

            Label1.Content = datalar.Count

            Dim strsonuc As String = ""
            For i As Integer = 0 To datalar.Count - 1
                Dim _suv As SutanimClass = datalar(i)
                For Each vr As SutanimClass.SaatlikVeriStructure In _suv.SaatlikVeri
                    ' One line per hourly reading: its time is the day's date plus vr.saat
                    ' minutes, and the level is formatted with two decimals and a comma, so 1.5 is
                    ' written as 1,50.
                    strsonuc = strsonuc + genel.GetTarih(_suv.Tarih) + "  " + _suv.Tarih.AddMinutes(vr.saat).ToLongTimeString + "   " + String.Format("{0:0.00}", vr.sev).Replace(".", ",") + vbNewLine
                Next

                ' After each day's readings come its average, maximum and minimum lines, then a
                ' blank line.
                strsonuc = strsonuc + vbNewLine + "Ort  " + _suv.Tarih + "   " + String.Format("{0:0.00}", _suv.Seviye).Replace(".", ",") + vbNewLine
                strsonuc = strsonuc + "Max  " + genel.GetTarih(_suv.MaksimumSaat) + "  " + _suv.MaksimumSaat.ToLongTimeString + "   " + String.Format("{0:0.00}", _suv.MaksimumSev).Replace(".", ",") + vbNewLine
                strsonuc = strsonuc + "Min  " + genel.GetTarih(_suv.MinumumSaat) + "  " + _suv.MinumumSaat.ToLongTimeString + "   " + String.Format("{0:0.00}", _suv.MinumumSev).Replace(".", ",") + vbNewLine + vbNewLine

            Next

            sonucstr = sonucstr + strsonuc
        End If
        ' Runs even when there is no data, so the grid is always bound to the list.
        dgv.ItemsSource = datalar

    End Sub

    Private Sub VLinkButton3_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton3.MouseLeftButtonUp

        ' All errors are passed over in place and read through Err, so the checks on Err.Number
        ' below decide whether to go on.
        On Error Resume Next

        Dim i, j, k As Integer
        Dim sutan As genel.sutanim = Nothing
        Dim psutan As New genel.sutanim
        Dim a As Integer

        ' With no selected rows nothing is written; the export handlers select all rows first so
        ' they pass this check.
        If (dgv.SelectedItems.Count = 0) Then
            MsgBox("Lütfen seçim yapınız")
            Exit Sub
        End If


        'Kaydediyor
        Dim vt = dskonum
        Dim _sutan As New genel.sutanim
        _sutan.aldigi = "In"

        For Each _suv As SutanimClass In dgv.SelectedItems

            _sutan.dtar = _suv.Tarih
            _sutan.dmsa = _suv.MaksimumSaat
            _sutan.dmse = _suv.MaksimumSev
            _sutan.dnsa = _suv.MinumumSaat
            _sutan.dnse = _suv.MinumumSev
            _sutan.dose = _suv.Seviye

            i = _sutan.dtar.Year
            j = _sutan.dtar.Month
            k = _sutan.dtar.Day

            ' Files follow a water year starting in October: a day from October to December goes
            ' into the next year's file, so 15 November 2013 goes to 2014_<station>.ard. Str puts
            ' a leading space before a positive number, which Mid skips to keep the four digits.
            If (j = 10) Or (j = 11) Or (j = 12) Then
                vt = dskonum + "\" + Mid(Str(i + 1), 2, 4) + "_" + Trim(station.StationNo) + ".ard"
            Else
                vt = dskonum + "\" + Mid(Str(i), 2, 4) + "_" + Trim(station.StationNo) + ".ard"
            End If

            ' Opening for Input fails when the yearly file does not exist yet. In that case a
            ' blank file is built first. Any other error so far stops the save.
            If Err.Number <> 0 Then Exit For
            Err.Number = 0
            FileOpen(1, vt, OpenMode.Input)
            If Err.Number <> 0 Then
                Err.Clear()
                ' A blank record, not the last slot read from another file.
                psutan = New genel.sutanim
                If (j = 10) Or (j = 11) Or (j = 12) Then
                    vt = dskonum + "\" + Mid(Str(i + 1), 2, 4) + "_" + Trim(station.StationNo) + ".ard"
                    ' The first slot gets 01/10 of the calendar year the water year starts in, and
                    ' each of the 366 slots is one day later than the last, so a leap year fits.
                    psutan.dtar = "01/10/" + Mid(Str(i), 2, 4)
                Else
                    vt = dskonum + "\" + Mid(Str(i), 2, 4) + "_" + Trim(station.StationNo) + ".ard"
                    psutan.dtar = "01/10/" + Mid(Str(i - 1), 2, 4)
                End If

                FileOpen(5, vt, OpenMode.Random)
                For a = 1 To 366
                    FilePut(5, psutan, a)
                    psutan.dtar = psutan.dtar.AddDays(1).ToString
                Next
                FileClose(5)
            End If

            FileClose(1)
            FileOpen(6, vt, OpenMode.Random)
            For a = 1 To 366
                ' Reads slots in order and overwrites the first one whose date matches the
                ' selected day; when none matches, that day is not written and no error is raised.
                FileGet(6, sutan, a)
                psutan = sutan
                If _sutan.dtar.ToLongDateString = psutan.dtar.ToLongDateString Then
                    FilePut(6, _sutan, a)
                    Exit For
                End If
            Next
            FileClose(6)
        Next
        ' An error left over from the loop stops here, so genel.tan is not written and the folder
        ' is not opened.
        If Err.Number <> 0 Then
            MsgBox("Kayıt yapılamadı: " & Err.Description)
            Exit Sub
        End If

        Dim istnas As New genel.istasyontanim
        istnas.istn = station.StationNo
        istnas.ista = station.StationName
        istnas.suadi = station.WaterName
        ' The station definition file is written only when it is missing, so an existing one is
        ' kept.
        If Not IO.File.Exists(dskonum + "\genel.tan") Then
            Call genel.istanimyaz(dskonum + "\genel.tan", istnas)
        End If
        ' Opens the target folder in the system shell.
        System.Diagnostics.Process.Start(dskonum)
    End Sub

    Private Sub VLinkButton2_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp

        Dim yoltouygula As String
        Try
            ' The report name holds the day, month, year, hour and minute plus the station number;
            ' if building it fails, a fixed name is used. AppendAllText adds to an existing file,
            ' so two exports in the same minute land in one file.
            yoltouygula = dskonum & "\" & Now.Date.Day & "-" & Now.Date.Month & "-" & Now.Date.Year & "_" & Now.Hour & "-" & Now.Minute & " " & Trim(station.StationNo) & ".txt"
        Catch ex As Exception
            yoltouygula = dskonum + "\Sagimdata.txt"
        End Try

        IO.File.AppendAllText(yoltouygula, sonucstr)

        ' Selecting all rows first means the save handler stores every day, not just the ones the
        ' user chose.
        dgv.SelectAll()
        VLinkButton3_MouseLeftButtonUp(Nothing, Nothing)

    End Sub

    Private Sub VLinkButton1_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton1.MouseLeftButtonUp
        ' Setting DialogResult closes the window when it was opened with ShowDialog and returns
        ' True to the caller.
        Me.DialogResult = True
    End Sub

    Private Sub VLinkButton4_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton4.MouseLeftButtonUp

    End Sub

    Private Sub VLinkButton2_Copy_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles VLinkButton2_Copy.MouseLeftButtonUp
        Dim Saver As New Microsoft.Win32.SaveFileDialog()
        Saver.Filter = "Text Files (*.txt)|*.txt"

        Try
            Saver.FileName = Now.Date.Day & "-" & Now.Date.Month & "-" & Now.Date.Year & "_" & Now.Hour & "-" & Now.Minute & " " & Trim(station.StationNo) & ".txt"
        Catch ex As Exception
            Saver.FileName = "Sagimdata.txt"
        End Try

        If Saver.ShowDialog = True Then
            IO.File.AppendAllText(Saver.FileName, sonucstr)
            ' The save handler then uses the folder of the chosen file, without a trailing
            ' backslash, for the yearly files and genel.tan.
            dskonum = Saver.FileName.Substring(0, Saver.FileName.LastIndexOf("\"))
            ' As with the other export, every row is saved, not only the selected ones.
            dgv.SelectAll()
            VLinkButton3_MouseLeftButtonUp(Nothing, Nothing)
        End If

    End Sub
End Class
