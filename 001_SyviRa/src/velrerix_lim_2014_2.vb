' Runs requests against a remote TCP endpoint on a background worker thread and reports each
' outcome through an event whose second argument is True on failure and False on success. Every
' public entry method aborts the current worker before starting a new one, so one request runs at
' a time. All workers share the socket, the connected flag and the denemesayisi counter: a worker
' reconnects when not connected or when the counter exceeds 2, sends one ASCII command through the
' application dispatcher, then reads a single reply. _Lim_Bilgileri_Al parses a reply into
' pemliminfo, and _Lim_Bilgileri_Kur builds its outgoing record from the same object in the same
' fixed layout.
Option Explicit On
Imports System.Net.Sockets

Public Class velrerix_lim_2014_2
    ''' <summary>
    ''' Every event is raised on the worker thread, not the UI thread, so handlers that touch UI
    ''' elements must marshal back themselves.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafFiles(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Holds the reply text of the last successful "FILES:" request; it is set before
    ''' EventLimnigrafFiles is raised.
    ''' </summary>
    Public files As String
    Private connected As Boolean = False
    Private tcpsocket As System.Net.Sockets.Socket
    ''' <summary>
    ''' Raised by one before each Receive and lowered only after a reply is handled, so each failed
    ''' exchange leaves it higher; once it exceeds 2 the next request or the Catch forces a fresh
    ''' connection, and socketbagla puts it back to zero.
    ''' </summary>
    Private denemesayisi As Integer = 0
    ''' <summary>
    ''' _Lim_Bilgileri_Al fills this object from a device reply and _Lim_Bilgileri_Kur reads it to
    ''' build the write command, so callers can change fields between the two calls.
    ''' </summary>
    Public pemliminfo As New velrerix_lim_data_info
    ''' <summary>
    ''' ip and port are used by socketbagla; otokayitsiklik picks the BASL command code.
    ''' </summary>
    Public ipdata As New Ip_Data_Type
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    Private netstream As System.Net.Sockets.NetworkStream
    ''' <summary>
    ''' Holds the only worker; starting any request replaces it.
    ''' </summary>
    Private thisthread As System.Threading.Thread
    Public Sub New(ByVal _ipdata As Ip_Data_Type)
        ipdata = _ipdata
    End Sub
    Public Sub Lim_Bilgileri_Al()
        ' Any exception from Abort is ignored, including the one on the first call, when
        ' thisthread is still Nothing.
        Try
            thisthread.Abort()
        Catch ex As Exception
        End Try
        thisthread = New System.Threading.Thread(AddressOf _Lim_Bilgileri_Al)
        thisthread.Start()
    End Sub
    Public Sub Lim_Dosyalari_Al()
        Try
            thisthread.Abort()
        Catch ex As Exception
        End Try
        thisthread = New System.Threading.Thread(AddressOf _Lim_dolsyalari_al)
        thisthread.Start()
    End Sub
    Public Sub Lim_Bilgileri_Kur()
        Try
            thisthread.Abort()
        Catch ex As Exception
        End Try
        thisthread = New System.Threading.Thread(AddressOf _Lim_Bilgileri_Kur)
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' The thread entry point takes no arguments, so the parameters are stored in fields before the
    ''' worker starts, and the worker later copies them into its event.
    ''' </summary>
    Public Sub Lim_Sagim_Yap(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        sagimds = ds
        sagimbassaat = bsaat
        sagimbitsaat = bitsaat
        sagimdk = dk
        tar = _tar
        Try
            thisthread.Abort()
        Catch ex As Exception
        End Try
        thisthread = New System.Threading.Thread(AddressOf _Lim_Sagim_Yap)
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Converts one character to one byte through Convert.ToByte, growing the array by one each
    ''' time; a character above code 255 throws, and an empty string returns Nothing.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim bytefnc() As Byte = Nothing
        For i As Integer = 0 To str.Length - 1
            ReDim Preserve bytefnc(i)
            bytefnc(i) = Convert.ToByte(str.Chars(i))
        Next
        Return bytefnc
    End Function
    ''' <summary>
    ''' Maps each byte to the character with the same code, so bytes above 127 keep their values
    ''' instead of becoming "?" as ASCII.GetString would make them.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim tempstr As String = ""
        For i As Integer = 0 To dt.Length - 1
            tempstr += Convert.ToChar(dt(i))
        Next
        Return tempstr
    End Function
    ''' <summary>
    ''' Disposes any earlier socket and makes a blocking IPv4 TCP connection; connected reports the
    ''' result, and any failure leaves it False instead of throwing.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim str As String = ""
            denemesayisi = 0
            Try
                If tcpsocket IsNot Nothing Then
                    tcpsocket.Dispose()
                End If
                tcpsocket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
                tcpsocket.Connect(ipdata.ip, ipdata.port)
                str += "Socket Bağlandı." & vbNewLine
                connected = True
            Catch ex As Exception
                connected = False
            End Try
        Catch ex As Exception
            connected = False
        End Try
    End Sub
    ''' <summary>
    ''' Produces a field of exactly 10 characters. Longer input is cut to its first 10. With bl
    ''' False, s is appended: "ABC" with " " gives "ABC" plus seven spaces. With bl True, padding
    ''' goes in front and its first character is dckov: "123" with "0" and "1" gives "1000000123".
    ''' </summary>
    Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal dckov As String) As String
        Dim tempstr As String = ""
        If str.Length < 10 Then
            If bl = True Then
                For i = 0 To 10 - str.Length - 1
                    If i = 0 Then
                        tempstr += dckov
                    Else
                        tempstr += s
                    End If
                Next
                tempstr += str
            Else
                tempstr += str
                For i = 0 To 10 - str.Length - 1
                    tempstr += s
                Next
            End If
        Else
            tempstr = str.Substring(0, 10)
        End If
        Return tempstr
    End Function
    Private Sub _Lim_dolsyalari_al()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            ' If the connection cannot be made, the worker raises the failure event.
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                Dim bytedata() As Byte = System.Text.Encoding.ASCII.GetBytes("FILES:")
                Dim dc(1024) As Byte
                Dim renclen As Integer = 0
                ' Dispatcher.Invoke waits for the UI thread to run the Send, so Receive starts
                ' only after the command has gone out.
                My.Application.Dispatcher.Invoke(Sub() tcpsocket.Send(bytedata, Net.Sockets.SocketFlags.None))
                denemesayisi += 1
                ' dc(1024) holds 1025 bytes, and a single Receive is made; the ReDim trims the
                ' array to the bytes read, and a zero-byte read leaves it empty.
                renclen = tcpsocket.Receive(dc, SocketFlags.None)
                ReDim Preserve dc(renclen - 1)
                Dim str = ConvertBytetoString(dc)
                files = str
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            ' The socket is closed and reopened only after more than two unfinished exchanges; a
            ' single failure raises the failure event and keeps the connection.
            If denemesayisi > 2 Then
                Try : tcpsocket.Close() : Catch exx As Exception : End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    Private Sub _Lim_Bilgileri_Kur()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                Dim str As String = ""
                ' Record layout: date in 10 characters, "-", long time, "-", seven text fields of
                ' 10 characters with spaces on the right, then numeric fields of 10 characters
                ' that start with a marker digit and are zero-padded.
                str += yaziolustur(pemliminfo.LimDate.ToShortDateString, " ", False, " ")
                str += "-" & pemliminfo.LimDate.ToLongTimeString & "-"
                str += yaziolustur(pemliminfo.StationNo, " ", False, " ")
                str += yaziolustur(pemliminfo.StationName, " ", False, " ")
                str += yaziolustur(pemliminfo.WaterName, " ", False, " ")
                str += yaziolustur(pemliminfo.Bolge, " ", False, " ")
                str += yaziolustur(pemliminfo.Apn, " ", False, " ")
                str += yaziolustur(pemliminfo.TelNo, " ", False, " ")
                str += yaziolustur(pemliminfo.TelNo2, " ", False, " ")
                ' An Esel of "250" becomes "1000000250"; the reader skips this first character and
                ' takes the next nine.
                str += yaziolustur(pemliminfo.Esel, "0", True, "1")
                str += yaziolustur(pemliminfo.Kot, "0", True, "1")
                str += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1")
                str += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1")
                ' The pad's first character is RecordInterval, so an eight-character value v with
                ' interval "3" gives "30" followed by v, which puts the interval at offset 130 and
                ' the value at 132, where _Lim_Bilgileri_Al reads them.
                str += yaziolustur(pemliminfo.Smsgondermezamani, "0", True, pemliminfo.RecordInterval)
                str += "0000#"
                Dim uzunluk As Integer = str.Length
                ' VB string literals have no escapes, so "\n" adds the two characters backslash
                ' and n.
                Dim bytedata() As Byte = System.Text.Encoding.ASCII.GetBytes("KUR1:" & str & "\n")
                Dim dc(1024) As Byte
                Dim renclen As Integer = 0
                My.Application.Dispatcher.Invoke(Sub()
                                                     If tcpsocket.Connected = True Then
                                                         tcpsocket.Send(bytedata)
                                                     End If
                                                 End Sub)
                denemesayisi += 1
                ' The reply's content is not checked; any completed Receive is reported as
                ' success.
                renclen = tcpsocket.Receive(dc, dc.Length, SocketFlags.None)
                ReDim Preserve dc(renclen - 1)
                Dim str2 = ConvertBytetoString(dc)
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try : tcpsocket.Close() : Catch exx As Exception : End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    Private Sub _Lim_Bilgileri_Al()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                Dim limtime As String = ""
                ' Maps the interval to a code: "1" gives 1, "5" gives 2, and so on up to "60"
                ' gives 6. Code 1 sends "BASL:50", and others send "BASL:" plus the code plus "0",
                ' so "15" sends "BASL:40". An unlisted value leaves the code empty and sends
                ' "BASL:0".
                Select Case ipdata.otokayitsiklik
                    Case "1"
                        limtime = "1"
                    Case "5"
                        limtime = "2"
                    Case "10"
                        limtime = "3"
                    Case "15"
                        limtime = "4"
                    Case "30"
                        limtime = "5"
                    Case "60"
                        limtime = "6"
                End Select
                If limtime = "1" Then
                    limtime = "BASL:50"
                Else
                    limtime = "BASL:" & limtime & "0"
                End If
                Dim bytedata() As Byte = ConvertStringtoByte(limtime)
                Dim dc(1024) As Byte
                Dim renclen As Integer = 0
                My.Application.Dispatcher.Invoke(Sub()
                                                     Try
                                                         If tcpsocket.Connected = True Then
                                                             tcpsocket.Send(bytedata)
                                                         End If
                                                     Catch ex As Exception

                                                     End Try
                                                 End Sub)
                denemesayisi += 1
                renclen = tcpsocket.Receive(dc, dc.Length, SocketFlags.None)
                ReDim Preserve dc(renclen - 1)
                Dim str = ConvertBytetoString(dc)
                ' The reply starts with a day/month/year date in characters 0 to 9 and an hh:mm:ss
                ' time in characters 11 to 18; the split parts are passed as year, month, day to
                ' DateTime.
                Dim tarih As String = str.Substring(0, 10)
                Dim tempstr2 As String = str.Substring(11, 8)
                Dim limtimedata() As String = tempstr2.Split(":")
                pemliminfo.LimDate = New System.DateTime(tarih.Split("/")(2), tarih.Split("/")(1), tarih.Split("/")(0), limtimedata(0), limtimedata(1), limtimedata(2))
                ' Text fields are 10 characters starting at offset 20; the numeric fields at 91,
                ' 101, 111 and 121 take nine characters, skipping the marker digit. A reply
                ' shorter than 140 characters makes Substring throw, which reaches the Catch and
                ' raises the failure event.
                pemliminfo.StationNo = str.Substring(20, 10).Trim : pemliminfo.StationName = str.Substring(30, 10).Trim : pemliminfo.WaterName = str.Substring(40, 10).Trim : pemliminfo.Bolge = str.Substring(50, 10).Trim
                pemliminfo.Apn = str.Substring(60, 10).Trim : pemliminfo.TelNo = str.Substring(70, 10).Trim : pemliminfo.TelNo2 = str.Substring(80, 10).Trim : pemliminfo.Esel = str.Substring(91, 9).Trim
                pemliminfo.Kot = str.Substring(101, 9).Trim : pemliminfo.AlarmLevelMax = str.Substring(111, 9).Trim : pemliminfo.AlarmLevelMin = str.Substring(121, 9).Trim : pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100
                pemliminfo.RecordInterval = str.Substring(130, 1) : pemliminfo.Smsgondermezamani = str.Substring(132, 8)
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try : tcpsocket.Close() : Catch exx As Exception : End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Sends the SAG2 command with ds, ba, bi and d tags and a space and CRLF at the end, then
    ''' reads one reply. Only EventLimnigrafYaniSagimBitti is raised here; its event carries the
    ''' request fields so handlers can match the reply to the request.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                System.Threading.Thread.Sleep(1000)
                Dim bytedata() As Byte = ConvertStringtoByte("SAG2:<ds>" & sagimds & "<ds><ba>" & sagimbassaat & "<ba><bi>" & sagimbitsaat & "<bi><d>" & sagimdk & "<d> " & vbCrLf)
                Dim dc(1024) As Byte
                Dim renclen As Integer = 0
                My.Application.Dispatcher.Invoke(Sub()
                                                     If tcpsocket.Connected = True Then
                                                         tcpsocket.Send(bytedata)
                                                     End If
                                                 End Sub)
                denemesayisi += 1
                renclen = tcpsocket.Receive(dc, dc.Length, SocketFlags.None)
                ReDim Preserve dc(renclen - 1)
                ' With no ds value, the whole reply goes out as both text and bytes.
                If sagimds = "" Then
                    Dim ev As New SagimEventTipi(Now, False)
                    Dim str As String = ConvertBytetoString(dc)
                    ev.basbilgiler = str : ev.bytes = dc : ev.bassat = sagimbassaat : ev.bitsat = sagimbitsaat : ev.dk = sagimdk : ev.ds = sagimds : ev.tar = tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, ev)
                Else
                    Dim ev As New SagimEventTipi(Now, False)
                    ' The failure event raised here does not end the method; a reply under 25
                    ' bytes then fails at the 25-byte read below, so the Catch raises the failure
                    ' event a second time.
                    If dc.Length < 25 Then
                        ev.basbilgiler = System.Text.Encoding.ASCII.GetString(dc)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, ev.basbilgiler))
                    End If
                    ' For a 100-byte reply: bytes 0 to 24 become the header text, byte 25 is
                    ' skipped, and the 74 bytes from 26 to 99 become ev.bytes.
                    Dim bytedata2(dc.Length - 27) As Byte
                    ev.basbilgiler = System.Text.Encoding.ASCII.GetString(dc, 0, 25)
                    Array.Copy(dc, 26, bytedata2, 0, bytedata2.Length)
                    Dim str As String = System.Text.Encoding.ASCII.GetString(bytedata2, 0, Math.Min(25, bytedata2.Length))
                    Dim str2 As String = ConvertBytetoString(dc)
                    ev.bytes = bytedata2 : ev.bassat = sagimbassaat : ev.bitsat = sagimbitsaat : ev.dk = sagimdk : ev.ds = sagimds : ev.tar = tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, ev)
                End If
            Else
                ' The connection could not be made, so the failure event is raised without sending
                ' anything.
                RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True))
            End If
        Catch ex As Exception
            ' As in the other workers, the connection is rebuilt only after the counter exceeds 2.
            If denemesayisi > 2 Then
                Try : tcpsocket.Close() : Catch exx As Exception : End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True))
        End Try
    End Sub
End Class
