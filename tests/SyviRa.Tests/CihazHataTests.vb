Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

' The device classes when the line goes wrong: every request must end in an event, a failure must
' carry the error flag, and a short but valid reply must not be taken for a failure.
Public Class CihazHataTests
    Implements IDisposable

    Private ReadOnly kapatilacak As New List(Of Action)
    Private ReadOnly kultur As CultureInfo = CultureInfo.DefaultThreadCurrentCulture

    Public Sub New()
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("tr-TR")
        Thread.CurrentThread.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        kapatilacak.ForEach(Sub(k) k())
        CultureInfo.DefaultThreadCurrentCulture = kultur
    End Sub

    ' The first event named ad of nesne, or Nothing when none comes within sn seconds.
    Private Function Bekle(Of T As Class)(nesne As Object, ad As String, sn As Integer, baslat As Action) As T
        Dim geldi As New ManualResetEvent(False)
        Dim deger As T = Nothing
        Dim ev = nesne.GetType().GetEvent(ad)
        Dim al As Action(Of Object, T) = Sub(s, e)
                                             If deger Is Nothing Then deger = e
                                             geldi.Set()
                                         End Sub
        ev.AddEventHandler(nesne, [Delegate].CreateDelegate(ev.EventHandlerType, al.Target, al.Method))
        baslat()
        geldi.WaitOne(sn * 1000)
        Return deger
    End Function

    ' A listener on 127.0.0.1 that accepts connections and answers nothing unless told to.
    Private Function Dinleyici() As TcpListener
        Dim d As New TcpListener(IPAddress.Loopback, 0)
        d.Start()
        kapatilacak.Add(Sub() d.Stop())
        Return d
    End Function

    Private Shared Function Adres(port As Integer, Optional siklik As String = "15") As Ip_Data_Type
        Return New Ip_Data_Type With {.ip = "127.0.0.1", .port = CStr(port), .otokayitsiklik = siklik}
    End Function

    Private Shared Function Sinif(model As Integer, ip As Ip_Data_Type) As Object
        Select Case model
            Case 1 : Return New velrerix_lim_2014(ip)
            Case 3 : Return New velrerix_lim_2014_3_basincli(ip)
            Case 8 : Return New velrerix_lim_2015_1_Samandirali(ip)
            Case Else : Return New velrerix_lim_2017_samandirali(ip)
        End Select
    End Function

    ' Nothing listens on the port (or the serial port does not exist): the reading reports a
    ' failure instead of leaving the caller waiting for ever.
    <Theory>
    <InlineData(1, False)>
    <InlineData(3, False)>
    <InlineData(8, False)>
    <InlineData(10, False)>
    <InlineData(8, True)>
    Public Sub UlasilamayanCihazHataVerir(model As Integer, seri As Boolean)
        Dim d = Dinleyici()
        Dim ip = Adres(CType(d.LocalEndpoint, IPEndPoint).Port)
        d.Stop()
        ip.isSerial = seri
        ip.SerialPortName = "/dev/syvira-yok"
        Dim lim = Sinif(model, ip)
        Dim e = Bekle(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi", 10, Sub() lim.Lim_Bilgileri_Al())
        Assert.NotNull(e)
        Assert.True(e._Error)
    End Sub

    ' A recorder that takes the request and then stays silent with the line open: the reading
    ' ends in a failure once the socket's receive timeout passes.
    <Fact>
    Public Sub SessizCihazZamanAsimiylaHataVerir()
        Dim d = Dinleyici()
        Dim lim As New velrerix_lim_2015_1_Samandirali(Adres(CType(d.LocalEndpoint, IPEndPoint).Port))
        kapatilacak.Insert(0, AddressOf lim.Dispose)
        Dim e = Bekle(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi", 30, Sub() lim.Lim_Bilgileri_Al())
        Assert.NotNull(e)
        Assert.True(e._Error)
    End Sub

    ' A download of one hour at 15 minutes is 26 header bytes and five samples, 36 bytes in all:
    ' a whole reply, delivered as such.
    <Fact>
    Public Sub KisaSagimCevabiBasarili()
        Dim c = LimnigrafStandIn.Cihaz.Start({"--model", "3", "--date", "2026-03-05T10:20:30", "--interval", "15", "--readings", "240,245,251"})
        kapatilacak.Add(AddressOf c.Stop)
        Dim lim As New velrerix_lim_2014_3_basincli(Adres(c.Port))
        kapatilacak.Insert(0, AddressOf lim.Dispose)
        Dim e = Bekle(Of SagimEventTipi)(lim, "EventLimnigrafYaniSagimBitti", 30, Sub() lim.Lim_Sagim_Yap("260305", "00:00", "01:00", "15", "05.03.2026"))
        Assert.NotNull(e)
        Assert.False(e._Error)
        Assert.Equal({0, 240, 0, 245, 0, 251, 0, 0, 0, 0}, e.bytes.Select(Function(b) CInt(b)).ToArray)
    End Sub

    ' A download always opens a new connection; the one the reading left open is closed, not
    ' leaked.
    <Fact>
    Public Sub SagimOncekiBaglantiyiKapatir()
        Dim d = Dinleyici()
        ' An interval the class does not list makes it take the first chunk as the whole reply.
        Dim lim As New velrerix_lim_2014_3_basincli(Adres(CType(d.LocalEndpoint, IPEndPoint).Port, "2"))
        kapatilacak.Insert(0, AddressOf lim.Dispose)
        Dim ilk As Socket = Nothing
        Dim b(99) As Byte
        Assert.NotNull(Bekle(Of EventTipi)(lim, "EventLimnigrafBilgileriniAlindi", 10, Sub()
                                                                                          lim.Lim_Bilgileri_Al()
                                                                                          ilk = d.AcceptSocket()
                                                                                          ilk.Receive(b)
                                                                                          ilk.Send(Text.Encoding.ASCII.GetBytes("-OK"))
                                                                                      End Sub))
        kapatilacak.Add(AddressOf ilk.Close)
        lim.Lim_Sagim_Yap("260305", "00:00", "01:00", "15", "05.03.2026")
        Assert.True(ilk.Poll(10000000, SelectMode.SelectRead), "ilk bağlantı açık kaldı")
        Assert.Equal(0, ilk.Receive(b))
    End Sub
End Class
