Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit

' The model-0 setup record of VelrerixLim and its twin pemlimgeneldata: what a setter writes the
' getter reads back, the record reaches the device byte for byte, and a failed upload is reported
' as a failure.
Public Class AyarTests
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Private Shared Function Yeni(sinif As String, kayit As String, port As Integer) As Object
        If sinif = "VelrerixLim" Then Return New VelrerixLim(kayit, "127.0.0.1", port, "")
        Return New pemlimgeneldata(kayit, "127.0.0.1", port, "")
    End Function

    ' The _Error flags of the events named ad that lim raises.
    Private Class Olaylar
        Public ReadOnly Hatalar As New List(Of Boolean)
        Public Sub New(lim As Object, ad As String)
            Dim ev = lim.GetType().GetEvent(ad)
            ev.AddEventHandler(lim, [Delegate].CreateDelegate(ev.EventHandlerType, Me, GetType(Olaylar).GetMethod("Al")))
        End Sub
        Public Sub Al(sender As Object, e As Object)
            Hatalar.Add(e._Error)
        End Sub
    End Class

    ' Values whose high byte is zero, whose low byte is zero, and with both set (10, 256, 300);
    ' MaxLevel, whose bytes follow MinLevel's, is set one higher so that the two are told apart.
    <Theory>
    <InlineData("VelrerixLim")>
    <InlineData("pemlimgeneldata")>
    Public Sub AyarlarGeriOkunur(sinif As String)
        Dim lim = Yeni(sinif, New String(ChrW(0), 256), 0)
        Dim seviye = lim.GetType().GetNestedType("levelType")
        For Each sayi In {10, 256, 300}
            Dim d = sayi / 10
            lim.Level = d : lim.AlarmLevelMax = d : lim.AlarmLevelMin = d
            lim.MinLevel = Activator.CreateInstance(seviye, New DateTime, d)
            lim.MaxLevel = Activator.CreateInstance(seviye, New DateTime, (sayi + 10) / 10)
            lim.Suyuzu = sayi
            lim.LimCode = sayi
            Assert.Equal(sayi, lim.LimCode)
            lim.SerialNo = sayi
            Assert.Equal({d, d, d, d, (sayi + 10) / 10, sayi, sayi}, New Double() {lim.Level, lim.AlarmLevelMax, lim.AlarmLevelMin,
                         lim.MinLevel.value, lim.MaxLevel.value, lim.Suyuzu, lim.SerialNo})
        Next
    End Sub

    ' A device that greets with something other than "BASI" has not taken the record, by either
    ' upload.
    <Theory>
    <InlineData("VelrerixLim")>
    <InlineData("pemlimgeneldata")>
    Public Sub SelamsizCihazaKurulumBasarisiz(sinif As String)
        Dim dinleyici As New TcpListener(IPAddress.Loopback, 0)
        dinleyici.Start()
        Dim selamla As AsyncCallback = Sub(r) dinleyici.EndAcceptSocket(r).Send(Latin1.GetBytes("HATA"))
        Dim lim = Yeni(sinif, New String(" "c, 256), CType(dinleyici.LocalEndpoint, IPEndPoint).Port)
        Dim o As New Olaylar(lim, "EventLimnigrafKuruldu")
        dinleyici.BeginAcceptSocket(selamla, Nothing)
        lim.SetDatafromip()
        dinleyici.BeginAcceptSocket(selamla, Nothing)
        lim.SetDatafromip3()
        dinleyici.Stop()
        Assert.Equal({True, True}, o.Hatalar)
    End Sub

    ' SetDatafromip3 sends the record one byte a character, whatever the machine's code page, and
    ' tells of the upload, or of its failure, through EventLimnigrafKuruldu.
    <Theory>
    <InlineData("VelrerixLim")>
    <InlineData("pemlimgeneldata")>
    Public Sub Kurulum3KaydiAynenGonderir(sinif As String)
        Dim cihaz = LimnigrafStandIn.Cihaz.Start({"--model", "0"})
        Dim kayit = Enumerable.Range(0, 256).Select(Function(b) CByte(b)).ToArray
        Dim lim = Yeni(sinif, Latin1.GetString(kayit), cihaz.Port)
        Dim o As New Olaylar(lim, "EventLimnigrafKuruldu")
        lim.SetDatafromip3()
        Thread.Sleep(500) ' no reply is read, so let the stand-in take the record in
        Using c As New TcpClient("127.0.0.1", cihaz.Port)
            Dim gelen(2047) As Byte
            Dim n = c.GetStream().Read(gelen, 0, gelen.Length)
            Assert.Equal(kayit, gelen.Skip(4).Take(n - 4).ToArray)
        End Using
        cihaz.Stop()
        lim.SetDatafromip3()
        Assert.Equal({False, True}, o.Hatalar)
    End Sub
End Class
