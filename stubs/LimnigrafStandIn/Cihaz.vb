' A plain stand-in for a water-level recorder (limnigraf) device, so that 001_SyviRa's device
' classes can be tried without the hardware. It listens on 127.0.0.1 and answers as one recorder of
' the model family given with --model (the codes of velrerix_lims.LimTurSorgula: 0, 1, 2, 3, 4, 5,
' 8, 10), building every reply from the station fields and level readings given on the command line.
' Readings are in cm, one per --interval minutes from 00:00 of the first day; the last one falls on
' the day of --date, the recorder's clock.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Cihaz
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    ' Interval codes 0-7 of the record (VelrerixLim.getdkint), and the minutes of request codes 1-6.
    Private Shared ReadOnly Araliklar() As Integer = {1, 5, 10, 15, 30, 60, 120, 240}
    Private Shared ReadOnly KodDakika() As Integer = {1, 5, 10, 15, 30, 60}

    Private ReadOnly dinleyici As TcpListener
    Private ReadOnly ayar As New Dictionary(Of String, String) From {
        {"port", "0"}, {"model", "0"}, {"station", "0000000001"}, {"name", "ISTASYON"}, {"water", "SU"},
        {"bolge", "BOLGE"}, {"apn", "APN"}, {"tel", ""}, {"tel2", ""}, {"url", ""}, {"kulladi", ""},
        {"sifre", ""}, {"serial", "1"}, {"date", Now.ToString("s")}, {"interval", "15"}, {"readings", ""},
        {"level", ""}, {"kot", "0"}, {"alarmmax", "0"}, {"alarmmin", "0"}, {"temp", "12"}, {"air", "20"},
        {"battery", "125"}, {"sms", "8"}}
    Private ReadOnly model As Integer
    Private ReadOnly saat As DateTime
    Private ReadOnly aralik As Integer
    Private ReadOnly okumalar() As Double
    Private ReadOnly ilkgun As DateTime
    Private ReadOnly gunsayisi As Integer
    Private kayit0() As Byte ' model 0's record; a settings upload replaces it
    Private kurparca As String = ""

    Public Shared Sub Main(ByVal args() As String)
        Dim c = Start(args)
        Console.WriteLine("listening on 127.0.0.1:" & c.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Starts listening and returns once the port is open (--port 0 takes a free one).</summary>
    Public Shared Function Start(ByVal args() As String) As Cihaz
        Return New Cihaz(args)
    End Function

    Public ReadOnly Property Port As Integer
        Get
            Return CType(dinleyici.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        dinleyici.Stop()
    End Sub

    Private Sub New(ByVal args() As String)
        For i = 0 To args.Length - 2 Step 2
            ayar(args(i).TrimStart("-"c).ToLowerInvariant) = args(i + 1)
        Next
        model = CInt(ayar("model"))
        saat = DateTime.Parse(ayar("date"), Inv)
        aralik = CInt(ayar("interval"))
        okumalar = ayar("readings").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) Double.Parse(x, Inv)).ToArray
        If ayar("level") = "" Then ayar("level") = If(okumalar.Length > 0, okumalar.Last, 0).ToString(Inv)
        gunsayisi = CInt(Math.Ceiling(okumalar.Length / (1440 \ aralik)))
        ilkgun = saat.Date.AddDays(1 - Math.Max(gunsayisi, 1))
        kayit0 = Kayit0Olustur()
        dinleyici = New TcpListener(IPAddress.Loopback, CInt(ayar("port")))
        dinleyici.Start()
        Dim t As New Thread(AddressOf Dinle) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Function D(ByVal k As String) As Double
        Return Double.Parse(ayar(k), Inv)
    End Function
    ' The field k left-aligned in n characters.
    Private Function Alan(ByVal k As String, ByVal n As Integer) As String
        Return (ayar(k) & Space(n)).Substring(0, n)
    End Function
    ' A whole number zero-padded to n digits.
    Private Shared Function Sayi(ByVal v As Double, ByVal n As Integer) As String
        Return CLng(Math.Round(v)).ToString(New String("0"c, n), Inv)
    End Function
    ' v * carpan as two bytes, high first, at offset i (no value gives 0).
    Private Shared Sub Ikili(ByVal b() As Byte, ByVal i As Integer, ByVal v As Double?, ByVal carpan As Integer)
        Dim x = CInt(Math.Min(65535, Math.Max(0, Math.Round(If(v, 0) * carpan))))
        b(i) = CByte(x \ 256) : b(i + 1) = CByte(x Mod 256)
    End Sub
    ' The reading recorded at time t, or Nothing outside the readings.
    Private Function Okuma(ByVal t As DateTime) As Double?
        Dim k = Math.Floor((t - ilkgun).TotalMinutes / aralik)
        If k < 0 OrElse k >= okumalar.Length Then Return Nothing
        Return okumalar(CInt(k))
    End Function
    Private Function GunVar(ByVal gun As DateTime) As Boolean
        Return gun >= ilkgun AndAlso gun < ilkgun.AddDays(gunsayisi)
    End Function

    ' The 256-byte record at the offsets of VelrerixLim's properties (MinLevel and MaxLevel where
    ' their getters read them, 251-252 and 253-254).
    Private Function Kayit0Olustur() As Byte()
        Dim r(255) As Byte
        Dim yaz = Sub(o As Integer, k As String, n As Integer) Latin1.GetBytes(Alan(k, n)).CopyTo(r, o)
        r(0) = saat.Second : r(1) = saat.Minute : r(2) = saat.Hour : r(3) = saat.Day : r(4) = saat.Month : r(5) = saat.Year - 2000
        r(7) = Array.IndexOf(Araliklar, aralik)
        Ikili(r, 11, D("level"), 10)
        r(41) = CInt(D("serial")) \ 256 : r(42) = CInt(D("serial")) Mod 256
        ' Block 2 holds the first day, so sagimson (the byte at 47 less one) + 2 is the last day.
        r(43) = 2 : r(45) = gunsayisi : r(47) = gunsayisi
        Ikili(r, 68, D("alarmmax"), 10) : Ikili(r, 70, D("alarmmin"), 10)
        yaz(100, "name", 20) : yaz(120, "station", 20) : yaz(140, "water", 20) : yaz(160, "tel", 15)
        yaz(175, "tel2", 15) : yaz(190, "url", 15) : yaz(205, "kulladi", 15) : yaz(230, "sifre", 15)
        Ikili(r, 251, If(okumalar.Length > 0, okumalar.Min, D("level")), 10)
        Ikili(r, 253, If(okumalar.Length > 0, okumalar.Max, D("level")), 10)
        Return r
    End Function

    Private Sub Dinle()
        Try
            Do
                Dim s = dinleyici.AcceptSocket()
                Dim t As New Thread(Sub() Konus(s)) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As Exception ' Stop ends the listener
        End Try
    End Sub

    Private Sub Konus(ByVal s As Socket)
        Try
            Using s
                ' Model 0 greets every connection with "BASI" and its record.
                If model = 0 Then s.Send(Latin1.GetBytes("BASI").Concat(kayit0).ToArray)
                Do
                    Dim istek = IstekOku(s)
                    If istek Is Nothing Then Exit Do
                    Dim cevap As Byte()
                    SyncLock Me
                        cevap = Cevapla(istek)
                    End SyncLock
                    If cevap IsNot Nothing Then s.Send(cevap)
                    ' Model 0 closes the line after a download.
                    If istek(0) = 254 AndAlso Latin1.GetString(istek).Substring(1, 3) = "SAG" Then Exit Do
                Loop
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ' One request: up to a line feed (a 0xFE frame up to "son" CR LF), or what arrived before 200 ms
    ' of silence, for the requests the classes send with no terminator. Nothing once the peer closed.
    Private Shared Function IstekOku(ByVal s As Socket) As Byte()
        Dim al As New List(Of Byte)
        Dim tampon(4095) As Byte
        Do
            Dim n = s.Receive(tampon)
            If n = 0 Then Return If(al.Count = 0, Nothing, al.ToArray)
            al.AddRange(tampon.Take(n))
            Dim yazi = Latin1.GetString(al.ToArray)
            If al(0) = 254 Then
                If yazi.EndsWith("son" & vbCrLf) Then Return al.ToArray
            ElseIf yazi.EndsWith(vbLf) OrElse Not s.Poll(200000, SelectMode.SelectRead) Then
                Return al.ToArray
            End If
        Loop
    End Function

    Private Function Cevapla(ByVal istek() As Byte) As Byte()
        Dim yazi = Latin1.GetString(istek)
        If istek(0) = 254 Then
            If yazi.Substring(1, 3) = "KUR" Then
                kayit0 = istek.Skip(4).Take(istek.Length - 9).ToArray
                Return Latin1.GetBytes("Okey:" & kayit0.Length & vbCrLf)
            ElseIf yazi.Substring(1, 3) = "SAG" Then
                Return Sagim0(istek(4), istek(5))
            End If
            Return Nothing
        End If
        Dim komut = yazi.TrimEnd(ChrW(13), ChrW(10))
        If komut.StartsWith("DATA:") Then Return Latin1.GetBytes(Data1())
        If komut.StartsWith("BASL:") Then Return Basl(If(komut.Length > 5, komut(5), " "c))
        If komut.StartsWith("SAG2:") Then Return Sag2(komut)
        If komut.StartsWith("SAG1:") AndAlso komut.Length > 5 Then Return Sag1(komut(5), komut.Substring(6))
        If komut.StartsWith("SAG:") AndAlso komut.Length > 4 Then Return Sag1(komut(4), komut.Substring(5))
        If komut.StartsWith("FILES:") Then Return Files(komut.Substring(6))
        If komut.StartsWith("KUR") AndAlso komut.Length > 4 Then Return Kur(komut)
        Return Nothing
    End Function

    ' Model 0 download "FE SAG <first block> <last block> son CR LF": block b is day ilkgun + (b - 2):
    ' FE FE, day, month, year-2000, then per reading temperature, level high, low (tenths of cm);
    ' FF FF FF FF ends the reply.
    Private Function Sagim0(ByVal bas As Integer, ByVal bit As Integer) As Byte()
        Dim b As New List(Of Byte)
        For blok = Math.Max(bas, 2) To Math.Min(bit, gunsayisi + 1)
            Dim gun = ilkgun.AddDays(blok - 2)
            b.AddRange(New Byte() {254, 254, gun.Day, gun.Month, gun.Year - 2000})
            For k = 0 To 1440 \ aralik - 1
                Dim v = Okuma(gun.AddMinutes(k * aralik))
                If v Is Nothing Then Exit For
                Dim o(2) As Byte
                o(0) = (CInt(D("temp")) + 256) Mod 256
                Ikili(o, 1, v, 10)
                b.AddRange(o)
            Next
        Next
        b.AddRange(New Byte() {255, 255, 255, 255})
        Return b.ToArray
    End Function

    ' Model 1: "T:dd/MM/yyyy-HH:mm:ss-E: <Esel>-S:<temperature>-K:<Kot>-ID=<8>-" + StationNo,
    ' WaterName, StationName (10 each); the class adds Esel and Kot into the level.
    Private Function Data1() As String
        Return "T:" & saat.ToString("dd/MM/yyyy-HH:mm:ss", Inv) & "-E: " & (D("level") - D("kot")).ToString("0.##", Inv) &
            "-S:" & Sayi(D("temp"), 1) & "-K:" & D("kot").ToString("0.##", Inv) & "-ID=" & Sayi(D("serial"), 8) & "-" &
            Alan("station", 10) & Alan("water", 10) & Alan("name", 10)
    End Function

    ' Live reading, "BASL:<c>…": models 2 and 4 in fixed columns (model 4 with "-DATA-" at 150),
    ' the others the "-"-separated header, values from 97 and "-DATA-" (model 10 "!DATA-") at 148,
    ' then today's 2-byte samples in cm.
    Private Function Basl(ByVal c As Char) As Byte()
        Dim esel = D("level") - D("kot")
        Dim tarih = saat.ToString("dd/MM/yyyy", Inv) & "-" & saat.ToString("HH:mm:ss", Inv) & "-"
        Dim yazi As String
        If model = 2 OrElse model = 4 Then
            yazi = tarih & Alan("station", 10) & Alan("name", 10) & Alan("water", 10) & Alan("bolge", 10) & Alan("apn", 10) &
                Alan("tel", 10) & Alan("tel2", 10) & "1" & Sayi(esel, 9) & "1" & Sayi(D("kot"), 9) & "1" & Sayi(D("alarmmax"), 9) &
                "1" & Sayi(D("alarmmin"), 9) & Array.IndexOf(Araliklar, aralik) & "0" & Sayi(D("sms"), 8) & "0000#"
            If model = 2 Then Return Latin1.GetBytes(yazi)
            yazi &= Space(5) & "-DATA-"
        Else
            yazi = ""
            For Each k In {"station", "name", "water", "bolge", "apn", "tel", "tel2"}
                yazi &= Alan(k, 10) & "-"
            Next
            ' Model 10 reads Esel at 111-116 and Kot from 117, the others split on "-" (rev1 at 111-115).
            yazi &= tarih & Sayi(D("temp"), 2) & "-" & Sayi(D("air"), 2) & "-" & Sayi(D("battery"), 3) & "-" & Sayi(D("sms"), 2) & "-" &
                If(model = 10, Sayi(esel, 7), Sayi(esel, 6) & "-") & Sayi(D("kot"), 6) & "-" & Sayi(D("alarmmax"), 6) & "-" &
                Sayi(D("alarmmin"), 6) & "-" & Sayi(D("serial"), 10) & If(model = 10, "!DATA-", "-DATA-")
        End If
        Return Latin1.GetBytes(yazi).Concat(GunOrnekleri(saat.Date, c)).ToArray
    End Function

    ' One day's samples, as many as the day holds at the recorder's interval, and no fewer than at
    ' the interval of request code c (1-6), so that the reply reaches the length the class waits for.
    Private Function GunOrnekleri(ByVal gun As DateTime, ByVal c As Char) As Byte()
        Dim adet = 1440 \ aralik
        Dim ci = "123456".IndexOf(c)
        If ci >= 0 Then adet = Math.Max(adet, 1440 \ KodDakika(ci))
        Dim b(2 * adet - 1) As Byte
        For k = 0 To Math.Min(adet, 1440 \ aralik) - 1
            Ikili(b, 2 * k, Okuma(gun.AddMinutes(k * aralik)), 1)
        Next
        Return b
    End Function

    ' The 25-byte download header: the day file's name and "-DATA-", or "BULUNAMADI" for a day the
    ' recorder does not hold; then one byte, the recorder's interval code.
    Private Function Baslik(ByVal ds As String, ByVal gun As DateTime) As String
        Return If(GunVar(gun), (ds & Space(19)).Substring(0, 19) & "-DATA-", ("BULUNAMADI" & Space(25)).Substring(0, 25)) &
            Array.IndexOf(Araliklar, aralik)
    End Function
    Private Shared Function Gun(ByVal ds As String) As DateTime
        Dim g As DateTime
        DateTime.TryParseExact(Left(ds, 6), "yyMMdd", Inv, DateTimeStyles.None, g)
        Return g
    End Function

    ' "SAG1:"/"SAG:" + code + day file name (yyMMdd…): header, then that day's samples.
    Private Function Sag1(ByVal c As Char, ByVal ds As String) As Byte()
        Return Latin1.GetBytes(Baslik(ds, Gun(ds))).Concat(GunOrnekleri(Gun(ds), c)).ToArray
    End Function

    ' "SAG2:<ds>…<ds><ba>HH:MM<ba><bi>HH:MM<bi><d>min<d> ": samples from ba to bi every d minutes
    ' (today's when ds is empty, then with no header).
    Private Function Sag2(ByVal komut As String) As Byte()
        Dim etiket = Function(e As String)
                         Dim p = komut.Split({"<" & e & ">"}, StringSplitOptions.None)
                         Return If(p.Length > 2, p(1), "")
                     End Function
        Dim ds = etiket("ds")
        Dim g = If(ds = "", saat.Date, Gun(ds))
        Dim dk = CInt(Val(etiket("d")))
        If dk <= 0 Then dk = aralik
        Dim ornek As New List(Of Byte)
        Dim t = g + TimeSpan.Parse(etiket("ba"))
        While t <= g + TimeSpan.Parse(etiket("bi"))
            Dim b(1) As Byte
            Ikili(b, 0, Okuma(t), 1)
            ornek.AddRange(b)
            t = t.AddMinutes(dk)
        End While
        If ds = "" Then Return ornek.ToArray
        Return Latin1.GetBytes(Baslik(ds, g)).Concat(ornek).ToArray
    End Function

    ' "FILES:<root>": the count, then one yyMMdd day name per line.
    Private Function Files(ByVal kok As String) As Byte()
        Dim yazi = "FILES:" & gunsayisi & vbCrLf
        For k = 0 To gunsayisi - 1
            yazi &= kok & ilkgun.AddDays(k).ToString("yyMMdd", Inv) & vbCrLf
        Next
        Return Latin1.GetBytes(yazi)
    End Function

    ' Settings: KUR1 carries the whole text, KUR2-KUR4 carry it in three parts (date, time, seven
    ' 10-character texts, then Esel, Kot, AlarmMax, AlarmMin, SMS time as a pad character and
    ' digits); KUR5 the serial number and baud rate. The recorder takes all but its clock and Esel.
    Private Function Kur(ByVal komut As String) As Byte()
        Dim govde = komut.Substring(5).Split("#"c)(0)
        Select Case komut.Substring(0, 4)
            Case "KUR5" : ayar("serial") = Val(Left(govde, 10)).ToString(Inv)
            Case "KUR2" : kurparca = govde
            Case "KUR3" : kurparca &= govde
            Case "KUR1", "KUR4"
                If komut.StartsWith("KUR4") Then govde = kurparca & govde
                Dim i = govde.IndexOf("-"c, 11) + 1
                Dim adlar = {"station", "name", "water", "bolge", "apn", "tel", "tel2", "", "kot", "alarmmax", "alarmmin", "sms"}
                For k = 0 To adlar.Length - 1
                    Dim alan = govde.Substring(i + 10 * k, 10)
                    If k < 7 Then
                        ayar(adlar(k)) = alan.Trim
                    ElseIf k > 7 Then
                        ayar(adlar(k)) = Val(alan.Substring(1)).ToString(Inv)
                    End If
                Next
        End Select
        Return Latin1.GetBytes(komut.Substring(0, 4) & ":OK" & vbCrLf)
    End Function
End Class
