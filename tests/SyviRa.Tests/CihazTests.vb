Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Xunit

' The device classes against the recorder stand-in on 127.0.0.1: each reading, upload and download
' must give back decoded the station number, clock, level and interval the stand-in was given.
Public Class CihazTests
    Implements IDisposable

    Private Const Istasyon As String = "1801D18A01"
    ''' <summary>
    ''' Clock handed to every recorder. LimDate is compared with it exactly, so its seconds must
    ''' come back too, and the two days in Model0SagimGunlereAyrilir are counted from its date.
    ''' </summary>
    Private Shared ReadOnly Saat As New Date(2026, 3, 5, 10, 20, 30)
    ''' <summary>
    ''' Baslat adds each recorder here so that Dispose can stop it. xUnit builds a new instance of
    ''' the class for each test, so the list holds only the current test's recorders.
    ''' </summary>
    Private ReadOnly cihazlar As New List(Of LimnigrafStandIn.Cihaz)
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this captures the culture before New
    ''' replaces it, and Dispose can put it back.
    ''' </summary>
    Private ReadOnly kultur As CultureInfo = CultureInfo.DefaultThreadCurrentCulture

    Public Sub New()
        ' The program runs on Turkish machines; its worker threads take this culture.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("tr-TR")
        ' DefaultThreadCurrentCulture reaches only threads made later. Bekle runs the device calls
        ' on the test thread, so that thread needs its own culture set.
        Thread.CurrentThread.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture
        SyviRa.My.MySettings.Default.appklasoru = Path.Combine(Path.GetTempPath(), "syvira-cihaz") & Path.DirectorySeparatorChar
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cihazlar.ForEach(Sub(c) c.Stop())
        CultureInfo.DefaultThreadCurrentCulture = kultur
    End Sub

    ' The first event named ad that a device class raises, awaited on the test thread.
    Private Class Olay(Of T As Class)
        ''' <summary>
        ''' A manual-reset event stays set, so an event raised while baslat is still running, before
        ''' WaitOne starts, is not lost.
        ''' </summary>
        Private ReadOnly geldi As New ManualResetEvent(False)
        Private deger As T
        Public Sub New(nesne As Object, ad As String)
            Dim ev = nesne.GetType().GetEvent(ad)
            ' CreateDelegate binds this object's Al to the event's own delegate type, which works
            ' only when that delegate takes (Object, T); a wrong T throws here, not at the wait.
            ev.AddEventHandler(nesne, [Delegate].CreateDelegate(ev.EventHandlerType, Me, "Al"))
        End Sub
        Public Sub Al(sender As Object, e As T)
            ' Only the first argument is kept; later raises still set the event but leave deger
            ' unchanged.
            If deger Is Nothing Then deger = e
            geldi.Set()
        End Sub
        Public Function Bekle(baslat As Action) As T
            baslat()
            Assert.True(geldi.WaitOne(30000), "olay gelmedi")
            Return deger
        End Function
    End Class

    ' Starts a stand-in of the model (clock Saat, 15-minute records unless ek says otherwise) and
    ' gives the station entry that points at it.
    Private Function Baslat(model As Integer, ParamArray ek() As String) As Ip_Data_Type
        ' Saat is passed in the culture-invariant sortable "s" format. Extra arguments follow the
        ' defaults: Baslat0's "--interval 60" comes after the default 15, and the tests expect the
        ' later value to win.
        Dim c = LimnigrafStandIn.Cihaz.Start({"--model", CStr(model), "--station", Istasyon, "--date", Saat.ToString("s"),
                                              "--serial", "4660", "--interval", "15"}.Concat(ek).ToArray)
        cihazlar.Add(c)
        Return New Ip_Data_Type With {.ip = "127.0.0.1", .port = CStr(c.Port), .otokayitsiklik = "15"}
    End Function

    ' Model 0 with two days of hourly readings 100, 101, ... 147 cm.
    Private Function Baslat0() As Integer
        ' Enumerable.Range(100, 48) gives 100 to 147: 48 hourly readings, two days of 24, with 147
        ' as the newest reading.
        Return CInt(Baslat(0, "--interval", "60", "--readings", String.Join(",", Enumerable.Range(100, 48))).port)
    End Function

    Private Function Oku0(port As Integer) As VelrerixLim
        Dim lim As New VelrerixLim("", "127.0.0.1", port, "")
        Dim o As New Olay(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi")
        Assert.False(o.Bekle(AddressOf lim.GetDatafromip)._Error)
        Return lim
    End Function

    <Fact>
    Public Sub Model0AnlikOkuma()
        Dim lim = Oku0(Baslat0())
        Assert.Equal(147.0, lim.Level)
        Assert.Equal(Saat, lim.LimDate)
        Assert.Equal(Istasyon, lim.StationNo)
        Assert.Equal(60, VelrerixLim.getdkint(lim.RecordInterval))
        Assert.Equal(4660, lim.SerialNo)
    End Sub

    <Fact>
    Public Sub Model0AyarYuklemeSonrakiOkumadaGorulur()
        Dim port = Baslat0()
        Dim lim = Oku0(port)
        lim.StationNo = "1801D18B02"
        ' getdkint reads code 3 back as 15 minutes, so RecordInterval holds a code, not minutes.
        lim.RecordInterval = 3
        lim.LimDate = Saat.AddDays(1)
        Dim o As New Olay(Of EventTipi)(lim, "EventLimnigrafKuruldu")
        Assert.False(o.Bekle(AddressOf lim.SetDatafromip)._Error)
        ' A fresh object on the same port, so anything it shows must have been kept by the
        ' recorder through SetDatafromip.
        Dim yeni = Oku0(port)
        Assert.Equal("1801D18B02", yeni.StationNo)
        Assert.Equal(15, VelrerixLim.getdkint(yeni.RecordInterval))
        Assert.Equal(Saat.AddDays(1), yeni.LimDate)
        Assert.Equal(147.0, yeni.Level)
    End Sub

    <Fact>
    Public Sub Model0SagimGunlereAyrilir()
        Dim lim = Oku0(Baslat0())
        ' The name has the Turkish dotless ı and must match exactly, since Olay finds the event by
        ' name.
        Dim o As New Olay(Of SagimEventTipi)(lim, "EventLimnigrafıSagimBitti")
        Dim sagim = o.Bekle(Sub() lim.GetSagim(lim.sagimbas, lim.sagimson + 2))
        Assert.False(sagim._Error, sagim._ErrorMessage)
        Dim gunler = genel.DataCikar(sagim.bytes, 0)
        Assert.Equal({Saat.Date.AddDays(-1), Saat.Date}, gunler.Select(Function(g) g.Tarih).ToArray)
        Assert.Equal(24, gunler(0).SaatlikVeri.Count)
        ' saat counts minutes from midnight. The second sample, 101 cm, falls at 01:00, which
        ' gives 60.
        Assert.Equal(60, gunler(0).SaatlikVeri(1).saat)
        Assert.Equal(101.0, gunler(0).SaatlikVeri(1).sev)
        Assert.Equal(100.0, gunler(0).MinumumSev)
        Assert.Equal(147.0, gunler(1).MaksimumSev)
        Assert.Equal(Saat.Date.AddHours(23), gunler(1).MaksimumSaat)
    End Sub

    <Fact>
    Public Sub Model1Okuma()
        ' Model 1 also gets a kot, yet its level comes back as the 251.5 given, with no kot added.
        Dim lim As New velrerix_lim_2014(Baslat(1, "--level", "251.5", "--kot", "100"))
        Dim o As New Olay(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi")
        Assert.False(o.Bekle(AddressOf lim.Lim_Bilgileri_Al)._Error)
        Assert.Equal(251.5F, lim.pemliminfo.Level)
        Assert.Equal(Saat, lim.pemliminfo.LimDate)
        Assert.Equal(Istasyon, lim.pemliminfo.StationNo)
    End Sub

    ' Models 3, 8 and 10 give the level in metres from Esel + Kot in cm, and the day's samples
    ' at the recording interval in rawbytes.
    <Theory>
    <InlineData(3)>
    <InlineData(8)>
    <InlineData(10)>
    Public Sub BaslOkuma(model As Integer)
        Dim ip = Baslat(model, "--kot", "100", "--readings", "240,245,251")
        ' lim is typed Object so that calls bind late across the three classes. CObj gives the
        ' nested If the common type Object.
        Dim lim As Object = If(model = 3, New velrerix_lim_2014_3_basincli(ip), If(model = 8, New velrerix_lim_2015_1_Samandirali(ip), CObj(New velrerix_lim_2017_samandirali(ip))))
        Dim o As New Olay(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi")
        Assert.False(o.Bekle(Sub() lim.Lim_Bilgileri_Al())._Error)
        Dim bilgi As velrerix_lim_data_info = lim.pemliminfo
        Assert.Equal(2.51, bilgi.Level, 5)
        Assert.Equal(Saat, bilgi.LimDate)
        Assert.Equal(Istasyon, bilgi.StationNo)
        Assert.Equal("0000004660", bilgi.SerialNo)
        Dim ornek As Byte() = lim.rawbytes
        ' Each sample takes two bytes, high byte first. All three samples are below 256, so every
        ' high byte is 0.
        Assert.Equal({0, 240, 0, 245, 0, 251}, ornek.Take(6).Select(Function(b) CInt(b)).ToArray)
    End Sub
End Class
