' Stands in for the maker's update web service (WebService.asmx, SOAP 1.1): it answers
' GetHidroServerUpdateDate with the text of the file it is given, read anew for each call.
' Start: UpdateService http://127.0.0.1:PORT/ DATEFILE
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text

Public Module Program
    Public Sub Main(args As String())
        Hizmet(Dinle(args(0)), args(1))
    End Sub

    Public Function Dinle(onek As String) As HttpListener
        Dim dinleyici As New HttpListener()
        dinleyici.Prefixes.Add(onek)
        dinleyici.Start()
        Return dinleyici
    End Function

    Public Sub Hizmet(dinleyici As HttpListener, tarihdosyasi As String)
        Do
            Yanitla(dinleyici.GetContext(), tarihdosyasi)
        Loop
    End Sub

    ' Another operation gets a SOAP fault.
    Private Sub Yanitla(baglam As HttpListenerContext, tarihdosyasi As String)
        Dim eylem = If(baglam.Request.Headers("SOAPAction"), "").Trim(""""c)
        Dim govde As String
        If eylem = "http://tempuri.org/GetHidroServerUpdateDate" Then
            govde = "<GetHidroServerUpdateDateResponse xmlns=""http://tempuri.org/""><GetHidroServerUpdateDateResult>" &
                SecurityElement.Escape(File.ReadAllText(tarihdosyasi)) & "</GetHidroServerUpdateDateResult></GetHidroServerUpdateDateResponse>"
        Else
            baglam.Response.StatusCode = 500
            govde = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & SecurityElement.Escape(eylem) & " is not served</faultstring></soap:Fault>"
        End If
        Dim yanit = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & govde & "</soap:Body></soap:Envelope>")
        baglam.Response.ContentType = "text/xml; charset=utf-8"
        baglam.Response.OutputStream.Write(yanit, 0, yanit.Length)
        baglam.Response.Close()
    End Sub
End Module
