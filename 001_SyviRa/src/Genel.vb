' Shared helpers for the program's files and data: date formatting, choosing the data folder, an
' error log, XML file reading and writing, the IP entry list, station definition files, a value
' lookup in fixed-record table files, and decoding raw daily measurement buffers. The shared
' constructor runs sistemyenile before any other shared member is used, so apppath already holds
' the configured folder when the list readers and writers build paths from it. errlogadd instead
' uses the configured folder setting directly. Every IP list edit rereads the whole list through
' Ip_Data_Oku and rewrites it through Ip_Data_Kaydet. The station and table readers all use VB
' file number 1, so one such file must be closed before another is opened.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Xml


Public Class genel


    ''' <summary>
    ''' Fixed-size fields give this structure a fixed binary layout, which FileGet in Get_Debi reads
    ''' as one record.
    ''' </summary>
    Public Structure hqtanim
        <VBFixedArray(1000)> Dim deger() As Single
        <VBFixedString(1000)> Dim eldesi As String
        <VBFixedArray(30)> Dim tarihbas() As Date
        <VBFixedArray(30)> Dim tarihson() As Date
        Dim olusturmat As Date
        <VBFixedString(50)> Dim giren As String
        <VBFixedString(200)> Dim dusunceler As String

        ''' <summary>
        ''' The array fields start as Nothing, so they must be sized to their declared bounds before
        ''' FileGet fills them; deger then has 1001 elements, indexes 0 to 1000.
        ''' </summary>
        Public Sub Initialize()
            ReDim deger(1000)
            ReDim tarihbas(30)
            ReDim tarihson(30)
        End Sub
    End Structure

    ''' <summary>
    ''' Record with a fixed binary layout; the two strings are padded or cut to 12 characters.
    ''' </summary>
    Public Structure sutanim
        Dim dtar As Date 'tarih
        Dim dmse As Short
        Dim dmsa As Date
        Dim dnse As Short
        Dim dnsa As Date
        Dim dose As Single
        <VBFixedString(12)> Dim aldigi As String
        <VBFixedString(12)> Dim dosyasi As String
    End Structure
    ''' <summary>
    ''' Index 0 is January, so a month number m maps to index m - 1.
    ''' </summary>
    Public Shared sTarihAy() As String = New String(11) {"Ocak", "Şubat", "Mart", "Nisan", "Mayıs", "Haziran", "Temmuz", "Ağustos", "Eylül", "Ekim", "Kasım", "Aralık"}
    ''' <summary>
    ''' Index 0 is Monday, while DayOfWeek numbers Sunday as 0, so a DayOfWeek value cannot index
    ''' this array directly.
    ''' </summary>
    Public Shared sTarihGun() As String = New String(6) {"Pazartesi", "Salı", "Çarşamba", "Perşembe", "Cuma", "Cumartesi", "Pazar"}
    ''' <summary>
    ''' Full path of the running assembly file, file name included.
    ''' </summary>
    Public Shared apppath2 As String = System.Reflection.Assembly.GetExecutingAssembly.Location
    ''' <summary>
    ''' Starting data folder; the shared constructor replaces it through sistemyenile.
    ''' </summary>
    Public Shared apppath As String = "c:\peminternet2013\"


    ''' <summary>
    ''' Builds day.month.year with two-digit day and month, e.g. 5 March 2021 gives "05.03.2021"; if
    ''' that fails, the short date string of the current culture is returned.
    ''' </summary>
    Public Shared Function GetTarih(ByVal tar As Date) As String
        Dim rc As String
        Try

            Dim gun, ay As String
            gun = ""
            ay = ""
            If tar.Day < 10 Then
                gun += "0" & tar.Day
            Else
                gun = tar.Day

            End If
            If tar.Month < 10 Then
                ay += "0" & tar.Month
            Else
                ay &= tar.Month
            End If
            rc = gun & "." & ay & "." & tar.Year
        Catch ex As Exception
            rc = tar.ToShortDateString
        End Try
        Return rc

    End Function

    ''' <summary>
    ''' Points apppath at the configured folder and creates it if absent; if reading the setting or
    ''' creating the folder throws, the built-in default folder is used and created instead.
    ''' </summary>
    Public Shared Sub sistemyenile()
        Try
            apppath = My.Settings.appklasoru

            If Not Directory.Exists(apppath) Then Directory.CreateDirectory(apppath)
        Catch e As Exception
            apppath = "c:\peminternet2013\"
            If Not Directory.Exists(apppath) Then Directory.CreateDirectory(apppath)
        End Try
    End Sub


    ''' <summary>
    ''' Removes invalid file-name characters only from the part after the last backslash, so the
    ''' folder part is kept as it is, e.g. "a\b?c" becomes "a\bc"; an empty input, or any exception,
    ''' returns the input unchanged.
    ''' </summary>
    Public Shared Function Invalidpathtemizle(ByVal str As String) As String
        If str <> "" Then
            Try
                Dim tmp1, tmp2 As String
                ' With no backslash, LastIndexOf gives -1, so the folder part is empty and the
                ' whole string is cleaned.
                tmp1 = str.Substring(0, str.LastIndexOf("\") + 1)
                tmp2 = str.Substring(str.LastIndexOf("\") + 1)
                Dim invalidChars() As Char = IO.Path.GetInvalidFileNameChars()
                For Each a As Char In invalidChars
                    tmp2 = tmp2.Replace(a, "")
                Next
                Return tmp1 & tmp2

            Catch ex As Exception
                Return str
            End Try
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Station definition; istanimoku and istanimyaz move these fields to and from a sequential
    ''' file in a fixed order.
    ''' </summary>
    Public Class istasyontanim
        Public istn As String
        Public suadi As String
        Public ista As String
        Public bolge As String
        Public acilistarihi As String
        Public kot As Single
        Public yagisalani As Single
        Public kordinat As String
        Public istnot As String
        Public telefondis, telefon, modemhq As String 'modem hatti
        Public havza As String
        Public sifre As String
    End Class


    ''' <summary>
    ''' Runs before the first use of any shared member, so apppath is set before any path is built
    ''' from it.
    ''' </summary>
    Shared Sub New()
        sistemyenile()

    End Sub

    ''' <summary>
    ''' Appends a timestamped line to the error log in the configured folder; every exception is
    ''' swallowed, so logging never throws to the caller.
    ''' </summary>
    Public Shared Sub errlogadd(ByVal str As String)
        Try
            If Not Directory.Exists(My.Settings.appklasoru) Then Directory.CreateDirectory(My.Settings.appklasoru)
            Dim path As String
            path = My.Settings.appklasoru & "\Error Log.dat"
            Try
                Dim info As New IO.FileInfo(path)
                ' Caps the log at about 500 KB by deleting it, so the next append starts a new
                ' file.
                If info.Length > 512000 Then File.Delete(path)
            Catch ex As Exception
            End Try


            ' An out-of-memory message restarts the program: a note is logged, which does not
            ' contain the marker and so does not recurse again, then a new process of the
            ' application starts and this one shuts down and is killed.
            If str.IndexOf("System.OutOfMemoryException:") <> -1 Then
                errlogadd("Application reset starting...")
                System.Diagnostics.Process.Start(System.Windows.Application.ResourceAssembly.Location)
                System.Windows.Application.Current.Shutdown()
                System.Diagnostics.Process.GetCurrentProcess.Kill()
                End
            End If
            File.AppendAllText(path, Now.ToString & " : " & str & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the file with the XML form of obj's runtime type; serialization errors are
    ''' swallowed after closing the writer, so a partly written file can remain.
    ''' </summary>
    Public Shared Sub xmlserializeet(ByVal source As String, ByVal obj As Object)
        Dim writer As TextWriter = New StreamWriter(source)
        Dim x As New Serialization.XmlSerializer(obj.GetType)
        Try
            x.Serialize(writer, obj)
            writer.Close()
        Catch ex As Exception
            writer.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Deserializes the file as type tp. On failure it strips a few fixed character-reference
    ''' sequences from the file, writes it back, and retries. The fourth failure returns Nothing.
    ''' </summary>
    Public Shared Function xmlreserializeet(ByVal source As String, ByVal tp As Type) As Object
        Dim ret As Object
        Dim deneme = 0
a:

        ' The reader is opened again on every attempt, so it sees the rewritten file; a missing
        ' file throws here, outside the Try, to the caller.
        Dim reader As TextReader = New StreamReader(source)
        Dim x As New XmlSerializer(tp)

        Try
            ret = x.Deserialize(reader)
            reader.Close()
            xmlreserializeet = ret
        Catch ex As Exception
            reader.Close()
            deneme += 1
            ' deneme counts failures, so at most four reads and three rewrites take place.
            If deneme > 3 Then Return Nothing
            Dim allt As String = IO.File.ReadAllText(source)
            allt = allt.Replace("&#x2;", "")
            allt = allt.Replace("" & ChrW(154) & "&#x5;", "")
            allt = allt.Replace("" & ChrW(154) & "&#x", "")
            IO.File.WriteAllText(source, allt)
            GoTo a
        End Try
    End Function


    ''' <summary>
    ''' An exception, such as a missing file, gives an empty list, but Nothing is returned when
    ''' xmlreserializeet gives up.
    ''' </summary>
    Public Shared Function DatabaseListOku() As List(Of sql_data_type)
        Dim ds As New List(Of sql_data_type)
        Try
            Dim path As String = apppath & "\sqllist.xml"
            ds = xmlreserializeet(path, GetType(List(Of sql_data_type)))
        Catch ex As Exception
        End Try
        Return ds
    End Function

    Public Shared Sub DatabaseListKaydet(ByVal dt As List(Of sql_data_type))
        Try
            Dim path As String = apppath & "\sqllist.xml"

            xmlserializeet(path, dt)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function Ip_Data_Oku() As List(Of Ip_Data_Type)
        Dim ipler As New List(Of Ip_Data_Type)
        Try

            ' Text mode reads records joined by "&", each with five "|"-separated fields in the
            ' order ip, port, grup, bilgi, LimTuru, e.g. "h|p|g|b|l&h2|p2|g2|b2|l2".
            If My.Settings.txtmodu Then
                Dim path As String = apppath & "\iplist.txt"
                Dim iplst As New List(Of Ip_Data_Type)
                Dim sss As String = My.Computer.FileSystem.ReadAllText(path)
                Dim ssx As String() = sss.Split("&"c)
                ' A record with fewer than five fields throws, and the records parsed before it
                ' are returned.
                For drk As Integer = 0 To ssx.Count - 1
                    Dim gecici As New Ip_Data_Type
                    gecici.ip = (ssx(drk).Split("|"c)(0))
                    gecici.port = (ssx(drk).Split("|"c)(1))
                    gecici.grup = (ssx(drk).Split("|"c)(2))
                    gecici.bilgi = (ssx(drk).Split("|"c)(3))
                    gecici.LimTuru = (ssx(drk).Split("|"c)(4))
                    ipler.Add(gecici)
                Next

            Else
                Dim path As String = apppath & "\iplist.xml"
                ipler = xmlreserializeet(path, GetType(List(Of Ip_Data_Type)))
            End If

        Catch ex As Exception

        End Try
        Return ipler
    End Function

    Public Shared Sub Ip_Data_Kaydet(ByVal dt As List(Of Ip_Data_Type))
        Try
            If My.Settings.txtmodu Then
                Dim path As String = apppath & "\iplist.txt"
                Dim allist As String = ""
                ' "&" goes only between records, none after the last, matching Ip_Data_Oku's
                ' split; field values must not contain "&" or "|", or the next read splits them
                ' differently.
                For drk As Integer = 0 To dt.Count - 1
                    If drk = dt.Count - 1 Then
                        allist += dt(drk).ip & "|" & dt(drk).port & "|" & dt(drk).grup & "|" & dt(drk).bilgi & "|" & dt(drk).LimTuru
                    Else
                        allist += dt(drk).ip & "|" & dt(drk).port & "|" & dt(drk).grup & "|" & dt(drk).bilgi & "|" & dt(drk).LimTuru & "&"
                    End If
                Next
                My.Computer.FileSystem.WriteAllText(path, allist, False)
            Else
                Dim path As String = apppath & "\iplist.xml"

                xmlserializeet(path, dt)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole list and writes it back: no = -1 appends ipdata, Nothing with an index
    ''' removes that entry, and anything else replaces it. An index outside the list throws to the
    ''' caller.
    ''' </summary>
    Public Shared Sub Ip_Data_Ekle_Sil(ByVal ipdata As Ip_Data_Type, Optional ByVal no As Integer = -1)
        Dim ls As List(Of Ip_Data_Type) = Ip_Data_Oku()
        If no = -1 Then
            ls.Add(ipdata)
        Else
            If ipdata Is Nothing Then
                ls.RemoveAt(no)
            Else
                ls(no) = ipdata
            End If
        End If
        Ip_Data_Kaydet(ls)
    End Sub

    ''' <summary>
    ''' Replaces only the first entry whose ip matches; with no match the list is written back
    ''' unchanged.
    ''' </summary>
    Public Shared Sub SetIPDataWithIp(ByVal ip As String, ByVal dt As Ip_Data_Type)
        Dim ls As List(Of Ip_Data_Type) = Ip_Data_Oku()
        For m As Integer = 0 To ls.Count - 1
            If ls(m).ip = ip Then ls(m) = dt : Exit For
        Next

        Ip_Data_Kaydet(ls)
    End Sub

    ''' <summary>
    ''' Returns the first entry whose ip matches, or Nothing; the list file is read again on every
    ''' call.
    ''' </summary>
    Public Shared Function GetIPData(ByVal ip As String) As Ip_Data_Type
        Dim ls As List(Of Ip_Data_Type) = Ip_Data_Oku()
        For Each dd As Ip_Data_Type In ls
            If dd.ip = ip Then Return dd
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Reads the fourteen comma-separated fields in the order istanimyaz writes them.
    ''' </summary>
    Public Shared Function istanimoku(ByVal ds As String) As istasyontanim
        Dim istasyon As New istasyontanim
        FileOpen(1, ds, OpenMode.Input, OpenAccess.Read)
        Try
            FileSystem.Input(1, istasyon.istn)
            FileSystem.Input(1, istasyon.suadi)
            FileSystem.Input(1, istasyon.ista)
            FileSystem.Input(1, istasyon.bolge)
            FileSystem.Input(1, istasyon.acilistarihi)
            FileSystem.Input(1, istasyon.kot)
            FileSystem.Input(1, istasyon.yagisalani)
            FileSystem.Input(1, istasyon.kordinat)
            FileSystem.Input(1, istasyon.istnot)
            FileSystem.Input(1, istasyon.telefon)
            FileSystem.Input(1, istasyon.telefondis)
            FileSystem.Input(1, istasyon.modemhq)
            FileSystem.Input(1, istasyon.havza)
            FileSystem.Input(1, istasyon.sifre)
            ' Both values are stored times 100, e.g. a stored 12345 becomes 123.45.
            istasyon.kot = istasyon.kot / 100
            istasyon.yagisalani = istasyon.yagisalani / 100
        Finally
            ' Closed on a failed read too, so that the next FileOpen on number 1 does not fail.
            FileClose(1)
        End Try
        Return istasyon
    End Function
    ''' <summary>
    ''' Writes a station file. If an old file can be read, its stored bolge, kot, yagisalani,
    ''' kordinat, istnot, telefon, telefondis, modemhq, havza and sifre overwrite those on the
    ''' passed object, which the caller then sees changed. Only istn, suadi, ista and a non-empty
    ''' acilistarihi come from the caller.
    ''' </summary>
    Public Shared Sub istanimyaz(ByVal ds As String, ByVal istasyon As istasyontanim)
        Dim tmp As String = ""
        Try
            ' A missing file throws here and the catch skips the whole merge, so every caller
            ' value is kept; a read that fails partway keeps the fields already overwritten.
            FileOpen(1, ds, OpenMode.Input, OpenAccess.Read)
            FileSystem.Input(1, tmp)
            FileSystem.Input(1, tmp)
            FileSystem.Input(1, tmp)
            FileSystem.Input(1, istasyon.bolge)
            FileSystem.Input(1, tmp)
            ' The stored opening date is read into tmp, so the caller's date stays unless the
            ' stored one is empty, in which case today is used.
            If tmp = "" Then
                istasyon.acilistarihi = Now.ToShortDateString
            End If
            FileSystem.Input(1, istasyon.kot)
            FileSystem.Input(1, istasyon.yagisalani)
            FileSystem.Input(1, istasyon.kordinat)
            FileSystem.Input(1, istasyon.istnot)
            FileSystem.Input(1, istasyon.telefon)
            FileSystem.Input(1, istasyon.telefondis)
            FileSystem.Input(1, istasyon.modemhq)
            FileSystem.Input(1, istasyon.havza)
            FileSystem.Input(1, istasyon.sifre)
            istasyon.kot = istasyon.kot / 100
            istasyon.yagisalani = istasyon.yagisalani / 100
            FileClose(1)
        Catch ex As Exception
            FileClose(1)
        End Try
        ' Replaces the file in the field order istanimoku expects; kot and yagisalani are written
        ' times 100 to match its division.
        FileOpen(1, ds, OpenMode.Output, OpenAccess.Write)
        Write(1, istasyon.istn)
        Write(1, istasyon.suadi)
        Write(1, istasyon.ista)
        Write(1, istasyon.bolge)
        Write(1, istasyon.acilistarihi)
        Write(1, istasyon.kot * 100.0)
        Write(1, istasyon.yagisalani * 100.0)
        Write(1, istasyon.kordinat)
        Write(1, istasyon.istnot)
        Write(1, istasyon.telefon)
        Write(1, istasyon.telefondis)
        ' modemhq and sifre are always written as empty strings, so a later istanimoku returns
        ' them empty.
        Write(1, "") 'unb
        Write(1, istasyon.havza)
        Write(1, "") 'sifre
        FileClose(1)
    End Sub


    ''' <summary>
    ''' Verilen dosyadan belirli bir sev bilgisini hesaplayarak geri döndürür.
    ''' </summary>
    ''' <param name="source">Cedvel dosyasının dosya yolu</param>
    ''' <param name="sev">Cedvel dosyasındaki index</param>
    ''' <returns>Cedvelden elde edilen debi bilgisi m3/sn</returns>
    ''' <remarks></remarks>
    Public Shared Function Get_Debi(ByVal source As String, ByVal sev As Integer) As Single
        If source Is Nothing Then Return 0
        If source = "" Then Return 0
        If File.Exists(source) Then
            Try
                ' Returns deger(sev) from record 1 of the table file: 0 for a Nothing or empty
                ' path or a zero value, -1 if reading fails or sev is outside 0 to 1000, and -2 if
                ' the file does not exist.
                FileOpen(1, source, OpenMode.Random, OpenAccess.Read, OpenShare.Default, 5758)
                Dim hqt As hqtanim = New hqtanim
                ' Sizes the arrays so FileGet can fill the fixed layout.
                hqt.Initialize()
                FileGet(1, hqt, 1)
                FileClose(1)

                If hqt.deger(sev) = 0 Then Return 0

                Return hqt.deger(sev)
            Catch ex As Exception
                FileClose(1)
                Return -1
            End Try
        Else
            Return -2
        End If

    End Function

    ''' <summary>
    ''' Splits the buffer into daily records from baslangic on and returns one SutanimClass per
    ''' date, a later record replacing an earlier one with the same date. Each record holds two 254
    ''' bytes, then day, month and year minus 2000, then three-byte samples until the closing
    ''' marker.
    ''' </summary>
    Public Shared Function DataCikar(ByVal veri() As Byte, ByVal baslangic As Integer) As List(Of SutanimClass)
        Dim lst As New List(Of SutanimClass)
        Dim basla, bit, yenile, saat As Integer
        Dim maxs_tar, mins_tar As DateTime
        Do
            Dim tmpsut As SutanimClass = New SutanimClass
            Dim sevsat As New List(Of SutanimClass.SaatlikVeriStructure)
            Dim sevsay As Double = 0
            Dim topsetr As Double = 0
            Dim tmps, tmpsic As Double
            tmps = 0
            tmpsic = 0
            saat = 0
            Dim sevgun As Integer = baslangic
            yenile = 0
            Dim maxs As Double = 0
            Dim mins As Double = 1000000
            Do
                ' A record starts at a pair of 254 bytes. The next 254 pair, or four 255
                ' bytes, ends it. Scanning resumes at that closing marker, so a 254 pair
                ' there also opens the following record.
                Dim veriust1 As Boolean = veri(sevgun) = 254 And veri(sevgun + 1) = 254
                Dim veriust2 As Boolean = False
                Try
                    veriust2 = veri(sevgun) = 255 And veri(sevgun + 1) = 255 And veri(sevgun + 2) = 255 And veri(sevgun + 3) = 255
                Catch ex As Exception

                End Try
                If veriust1 Or veriust2 Then
                    If yenile = 0 Then
                        If veriust1 Then
                            basla = sevgun
                        ElseIf veriust2 Then
                            ' iki tarihin üst üste olduğu durumu karşılıyor...
                        End If
                        ' Only a 254 pair opens a record; four 255 bytes met here close the last one.
                        If veriust1 Then yenile += 1
                    Else
                        bit = sevgun
                        Exit Do
                    End If
                End If
                ' Reaching the end of the buffer is the only exit; a record opened but not yet
                ' closed is dropped.
                If sevgun > veri.Length - 3 Then
                    Return lst
                End If
                sevgun += 1
            Loop
            saat = 0
            Dim veriadet As Integer = 0
            Try
                ' Minutes between samples: with 24 samples the samples take 72 bytes, so (77 - 5)
                ' \ 3 = 24 and 1440 \ 24 = 60; with no samples the division throws and veriadet
                ' stays 0.
                veriadet = 1440 \ ((bit - (basla + 5)) \ 3)
            Catch ex As Exception
            End Try
            Dim tarihx As Date
            For sev As Integer = basla + 2 To bit Step 3
                If sev = basla + 2 Then
                    Try
                        ' Builds the date from the three bytes, e.g. 5, 3, 21 gives 5.3.2021; a
                        ' date that cannot be built becomes Nothing.
                        tarihx = veri(sev) & "." & veri(sev + 1) & "." & (2000 + veri(sev + 2))
                    Catch ex As Exception
                        tarihx = Nothing
                    End Try
                ElseIf sev = bit Then
                    ' veriler bitti
                Else
                    ' First sample byte read as signed, e.g. 200 becomes -56; 128 stays 128.
                    If veri(sev) > 128 Then
                        tmpsic = -(256 - veri(sev))
                    Else
                        tmpsic = veri(sev)
                    End If
                    topsetr += tmpsic
                    ' Second and third bytes form a big-endian value in tenths, e.g. 1 and 44 give
                    ' 300, which is 30.0.
                    tmps = veri(sev + 1) * 256 + veri(sev + 2)
                    ' maxs and mins are kept in whole units, so they are compared times 10 with
                    ' the tenths value; mins starts high so the first sample always sets it.
                    If tmps > maxs * 10 Then maxs = tmps / 10 : maxs_tar = tarihx.AddMinutes(veriadet * saat)
                    If tmps < mins * 10 Then mins = tmps / 10 : mins_tar = tarihx.AddMinutes(veriadet * saat)

                    Dim saatlik As SutanimClass.SaatlikVeriStructure = New SutanimClass.SaatlikVeriStructure
                    saatlik.saat = veriadet * saat
                    saatlik.sev = tmps / 10
                    saatlik.sic = tmpsic
                    sevsat.Add(saatlik)

                    sevsay += tmps

                    saat += 1
                End If

            Next
            Try
                ' Whole-number averages: a tenths sum of 7205 over 24 samples gives 300, stored as
                ' 30.0; with no samples the division throws and both sums stay as they are.
                sevsay = (CLng(sevsay) \ saat) / 10
                topsetr = CLng(topsetr) \ saat
            Catch ex As Exception
            End Try
            tmpsut = New SutanimClass(tarihx, maxs, maxs_tar, mins, mins_tar, sevsay, topsetr)
            tmpsut.SaatlikVeri = sevsat

            Dim ekle As Boolean = True
            ' Same date as a stored record: the new one replaces it in place.
            For m As Integer = 0 To lst.Count - 1
                If lst(m).Tarih = tmpsut.Tarih Then
                    ekle = False
                    lst(m) = tmpsut
                    Exit For
                End If
            Next
            If ekle Then lst.Add(tmpsut)
            ' The next scan starts at this closing marker, so a 254 pair there opens the next
            ' record.
            baslangic = bit
        Loop
    End Function

End Class
