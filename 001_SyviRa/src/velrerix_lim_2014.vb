' Polls a device over TCP: a background thread connects if needed, sends a DATA request, parses
' the reply into pemliminfo and raises EventLimnigrafBilgileriniAlindi with an error flag. The
' socket and retry counter persist between calls, so repeated polls reuse the connection until
' failures force a reconnect.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Data.OleDb

Public Class velrerix_lim_2014
    Public Event EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi)
    Public Event EventLimnigrafKuruldu(sender As Object, e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(sender As Object, e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(sender As Object, e As SagimEventTipi)

    Dim connected As Boolean = False
    Dim tcpsocket As Socket
    ''' <summary>
    ''' Counts requests sent without a successful parse: +1 per send, -1 after success, reset to 0
    ''' on each reconnect.
    ''' </summary>
    Dim denemesayisi As Integer = 0
    Public pemliminfo As New velrerix_lim_data_info
    Public ipdata As New Ip_Data_Type
    Dim thisthread As Thread

    Sub New(ByVal _ipdata As Ip_Data_Type)
        ipdata = _ipdata
    End Sub


    ''' <summary>
    ''' Returns at once; the result arrives through the event, whose handlers run on the new thread,
    ''' not on the caller's.
    ''' </summary>
    Public Sub Lim_Bilgileri_Al()
        thisthread = New Thread(AddressOf _Lim_Bilgileri_Al)
        thisthread.Start()
    End Sub


    ''' <summary>
    ''' Maps each character to one byte by its code; an empty string returns Nothing and a character
    ''' above 255 throws.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim dt() As Byte = Nothing

        For i As Integer = 0 To str.Length - 1
            ReDim Preserve dt(i)
            dt(i) = Convert.ToByte(str(i))
        Next

        Return dt
    End Function
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim str As String = ""
        For i As Integer = 0 To dt.Length - 1
            str += Convert.ToChar(dt(i))
        Next
        Return str
    End Function
    Private Sub socketbagla()
        Try

            denemesayisi = 0
            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            tcpsocket.Connect(ipdata.ip, CInt(ipdata.port))
            connected = True
        Catch ex As Exception
            connected = False
        End Try

    End Sub
    Private Sub _Lim_Bilgileri_Al()

        Try

            If connected = False Then
                socketbagla()
            End If


            ' If connecting failed, the failure event is raised.
            If connected Then
                Thread.Sleep(1000)
                Dim yazibyt() As Byte = ConvertStringtoByte("DATA:" + vbCrLf)
                ' Declares 1025 bytes; one Receive call fills part of it and Array.Resize trims it
                ' to the count actually read.
                Dim data(1024) As Byte
                Dim stringData As String
                Dim bytesRecd As Integer = 0
                Dim dizi() As String
                Dim dizi2() As String
                Dim tarihstr As String
                Dim veri As String

                tcpsocket.Send(yazibyt, SocketFlags.None)
                denemesayisi += 1

                bytesRecd = tcpsocket.Receive(data, SocketFlags.None)
                Array.Resize(data, bytesRecd)
                stringData = ConvertBytetoString(data)
                ' The reply is hyphen-separated name:value fields; the date is day/month/year and
                ' the time field splits on colons into hours, minutes and seconds.
                dizi = stringData.Split("-")
                tarihstr = dizi(0).Split(":")(1)
                dizi2 = dizi(1).Split(":")

                pemliminfo.LimDate = New DateTime(CInt(tarihstr.Split("/")(2)), CInt(tarihstr.Split("/")(1)), CInt(tarihstr.Split("/")(0)), CInt(dizi2(0)), CInt(dizi2(1)), CInt(dizi2(2)))
                ' The dot becomes a comma because Convert.ToSingle uses the current culture,
                ' expected here to have a comma decimal separator; Substring(1) drops the value's
                ' first character.
                pemliminfo.Esel = Convert.ToSingle(dizi(2).Split(":")(1).Substring(1).Replace(".", ","))

                pemliminfo.Temperature = Convert.ToSingle(dizi(3).Split(":")(1).Replace(".", ","))
                pemliminfo.Kot = Convert.ToSingle(dizi(4).Split(":")(1).Replace(".", ","))
                pemliminfo.Level = pemliminfo.Esel + pemliminfo.Kot
                ' Fields 5 and 6 are rejoined because the station text itself contains a hyphen;
                ' parsing starts at the equals sign.
                veri = dizi(5) + "-" + dizi(6)
                veri = veri.Substring(veri.IndexOf("="))
                pemliminfo.StationNo = veri.Substring(0, 9)
                ' After skipping 10 characters, the text holds three 10-character fields: 0-9
                ' station number, 10-19 water name, 20-29 station name.
                veri = veri.Substring(10)
                pemliminfo.StationNo = veri.Substring(0, 10)
                pemliminfo.StationName = veri.Substring(20, 10)
                pemliminfo.WaterName = veri.Substring(10, 10)
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception
            ' Example: three failed reads leave the counter at 3, so the socket is closed and
            ' reopened, which resets it to 0; the error event is raised either way.
            If (denemesayisi > 2) Then
                Try
                    tcpsocket.Close()
                Catch ex2 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub


End Class
