Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Xunit

' The update check's client against the update service stand-in on this machine.
Public Class UpdateTests
    <Fact>
    Public Sub GuncellemeTarihiServistenGelir()
        Dim bos As New TcpListener(IPAddress.Loopback, 0)
        bos.Start()
        ' Port 0 lets the system pick a free port; the listener is stopped at once so the service
        ' can bind that port.
        Dim port = CType(bos.LocalEndpoint, IPEndPoint).Port
        bos.Stop()
        Dim dosya = IO.Path.GetTempFileName()
        IO.File.WriteAllText(dosya, "15.03.2024 10:20")
        ' The listener opens before the thread starts, so the client request cannot arrive before
        ' anything is listening.
        Dim dinleyici = UpdateService.Program.Dinle("http://127.0.0.1:" & port & "/")
        Dim servis As New Threading.Thread(Sub() UpdateService.Program.Hizmet(dinleyici, dosya))
        ' A background thread does not keep the test process alive once the test ends.
        servis.IsBackground = True
        servis.Start()
        Dim wbs As New ServiceReference1.WebServiceSoapClient(New BasicHttpBinding, New EndpointAddress("http://127.0.0.1:" & port & "/Services/WebService.asmx"))
        Assert.Equal("15.03.2024 10:20", wbs.GetHidroServerUpdateDate())
    End Sub
End Class
