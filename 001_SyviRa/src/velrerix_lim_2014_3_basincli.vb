''' <summary>
''' Talks to one field device over either a TCP socket or a serial port, picked on each request by
''' ipdata.isSerial. Over that link it reads the device's header and latest measurements, writes its
''' settings, lists its files and pulls recorded data. Each public request method stores its
''' arguments in fields, tries to abort the worker in thisthread and starts a new thread on the
''' matching TCP or serial routine; the one exception is Lim_Sagim_Yap_Yeni with an empty ds.
''' Results come back only through the events, plus the public fields pemliminfo, rawbytes and
''' files, which callers read after the matching event. Most TCP routines share one socket and
''' rebuild it through socketbagla when connected is False or denemesayisi has gone above 2;
''' _Lim_Sagim_Yap reconnects on every run. The serial routines open the port through SeriPortAc,
''' which requires an OK answer to a probe before any command is sent.
''' </summary>
Public Class velrerix_lim_2014_3_basincli
    Implements IDisposable


#Region "Delegate add event lim ya"

    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    ''' <summary>
    ''' Raised only by _Lim_Sagim_Yap, on its worker thread, so handlers do not run on the thread
    ''' that called Lim_Sagim_Yap. In every event argument here, the Boolean after the time is True
    ''' on the failure paths.
    ''' </summary>
    Public Event EventLimnigrafYaniSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    ''' <summary>
    ''' Raised by _Lim_Sagim_Yap_Yeni, by SeriPort_SagimYap and by the empty-ds shortcut in
    ''' Lim_Sagim_Yap_Yeni. Only that shortcut raises it on the caller's own thread.
    ''' </summary>
    Public Event EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi)
    ''' <summary>
    ''' Raised after a TCP or serial info read. On success the new values are already in pemliminfo
    ''' and rawbytes.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Raised after every settings write (KUR2 to KUR4, KUR5 or KUR1). Success means a reply, or
    ''' for serial the 200 ms wait, arrived; the reply text is read into a local and is not
    ''' examined.
    ''' </summary>
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)

    ''' <summary>
    ''' Raised on success and on failure alike; the error flag is True when the listing failed.
    ''' </summary>
    Public Event EventLimnigrafFiles(ByVal sender As Object, ByVal e As EventTipi)

#End Region

    ''' <summary>
    ''' Raw text of the last file listing. It is assigned just before EventLimnigrafFiles reports
    ''' success and is not cleared on failure.
    ''' </summary>
    Public files As String

    ''' <summary>
    ''' Written only by socketbagla: True after Connect succeeds, False when any step there throws.
    ''' </summary>
    Private connected As Boolean = False
    Private tcpsocket As Net.Sockets.Socket
    ''' <summary>
    ''' Counts reply waits that were started and not finished. TCP routines add 1 before Receive and
    ''' subtract 1 after a successful exchange, so a run that throws leaves it one higher. Above 2,
    ''' the next request and the Catch blocks rebuild the socket. socketbagla resets it to 0.
    ''' </summary>
    Private denemesayisi As Integer = 0

    ''' <summary>
    ''' Shared record of device values: the info-read routines fill it, and the settings-write
    ''' routines serialize it. A caller can therefore read, edit the fields and write them back.
    ''' </summary>
    Public pemliminfo As New velrerix_lim_data_info

    ''' <summary>
    ''' Supplies the transport choice (isSerial), the TCP ip and port, the serial port name and the
    ''' otokayitsiklik value that _Lim_Bilgileri_Al maps to its BASL code.
    ''' </summary>
    Public ipdata As New Ip_Data_Type

    ''' <summary>
    ''' These five fields hand the retrieval arguments from Lim_Sagim_Yap and Lim_Sagim_Yap_Yeni to
    ''' the worker thread, and are copied back into the finished event.
    ''' </summary>
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    Private serialno As String
    Private baudh As String
    ''' <summary>
    ''' Bytes that follow the -DATA- marker in the last info reply. Resized in place with
    ''' Array.Resize, so it stays Nothing until a reply with the marker arrives.
    ''' </summary>
    Public rawbytes() As Byte = Nothing

    Private netstream As Net.Sockets.NetworkStream
    ''' <summary>
    ''' The single worker slot. It is Nothing before the first request, so that first Abort throws
    ''' and is swallowed by the empty Catch around it.
    ''' </summary>
    Private thisthread As Threading.Thread
    ''' <summary>
    ''' Only stores the connection settings; no socket or port is opened until a request runs.
    ''' </summary>
    Sub New(ByVal _ipdata As Ip_Data_Type)
        MyBase.New()
        ipdata = _ipdata
    End Sub
    ''' <summary>
    ''' Starts a background read of the device header and latest measurements. The outcome is
    ''' reported through EventLimnigrafBilgileriniAlindi.
    ''' </summary>
    Public Sub Lim_Bilgileri_Al()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_LimBilgileriniAl)
        Else
            thisthread = New Threading.Thread(AddressOf _Lim_Bilgileri_Al)
        End If
        thisthread.Start()
    End Sub


    ''' <summary>
    ''' Starts a background file listing for the path in str. filesroot is assigned before Abort
    ''' inside the Try, so it is set even when Abort throws on a missing thread.
    ''' </summary>
    Public Sub Lim_Dosyalari_Al(ByVal str As String)
        Try
            filesroot = str
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_Lim_files_Al)
        Else
            thisthread = New Threading.Thread(AddressOf _Lim_dolsyalari_al)
        End If
        thisthread.Start()
    End Sub

    ''' <summary>
    ''' Stores the serial number and the baud text before the thread starts, because the KUR5
    ''' routines read them from the fields. The result comes through EventLimnigrafKuruldu.
    ''' </summary>
    Public Sub Lim_Bilgileri_Kur5(ByVal _serino As String, ByVal _baudh As String)
        serialno = _serino
        baudh = _baudh
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_LimKur5)
        Else
            thisthread = New Threading.Thread(AddressOf ip_Lim_Kur5)
        End If
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Writes whatever pemliminfo holds at the moment the worker builds its frame, so callers
    ''' finish editing pemliminfo before calling this.
    ''' </summary>
    Public Sub Lim_Bilgileri_Kur()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_LimBilgileriniKur)
        Else
            thisthread = New Threading.Thread(AddressOf _Lim_Bilgileri_Kur)
        End If

        thisthread.Start()

    End Sub

    ''' <summary>
    ''' Starts a SAG1 retrieval for ds. The result always arrives through
    ''' EventLimnigrafYaniSagimBitti2, whichever transport is used.
    ''' </summary>
    Public Sub Lim_Sagim_Yap_Yeni(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        ' With an empty ds no thread or connection is used. The event is raised at once, before
        ' any Abort, with basbilgiler "nop", the current rawbytes and the other arguments echoed
        ' back.
        If ds = "" Then
            Dim evt As New SagimEventTipi(Now, False, "", Nothing)
            evt.basbilgiler = "nop"
            evt.bytes = rawbytes
            evt.bassat = bsaat
            evt.bitsat = bitsaat
            evt.dk = dk
            evt.ds = ds
            evt.tar = _tar
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, evt)
            Return
        End If
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        sagimds = ds
        sagimbassaat = bsaat
        sagimbitsaat = bitsaat
        sagimdk = dk
        tar = _tar
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_SagimYap)
        Else
            thisthread = New Threading.Thread(AddressOf _Lim_Sagim_Yap_Yeni)
        End If
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Starts a SAG2 retrieval. It runs the TCP routine even when ipdata.isSerial is True, and
    ''' reports through EventLimnigrafYaniSagimBitti.
    ''' </summary>
    Public Sub Lim_Sagim_Yap(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        sagimds = ds
        sagimbassaat = bsaat
        sagimbitsaat = bitsaat
        sagimdk = dk
        tar = _tar
        thisthread = New Threading.Thread(AddressOf _Lim_Sagim_Yap)
        thisthread.Start()
    End Sub



    ''' <summary>
    ''' Turns each character into one byte with Convert.ToByte(Char), which throws OverflowException
    ''' for a character above 255. The array grows by one element per character, and an empty string
    ''' returns Nothing, not an empty array.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim bytes() As Byte = Nothing
        For i As Integer = 0 To str.Length - 1
            ReDim Preserve bytes(i)
            bytes(i) = Convert.ToByte(str.Chars(i))
        Next
        Return bytes
    End Function
    ''' <summary>
    ''' Turns each byte into the character with the same code, 0 to 255. One byte therefore gives
    ''' one character, so an index found in the resulting string is also a byte offset into dt. A
    ''' Nothing array throws NullReferenceException.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim str As String = ""
        For i As Integer = 0 To dt.Length - 1
            str = str & Convert.ToChar(dt(i))
        Next
        Return str
    End Function
    ''' <summary>
    ''' Disposes any earlier socket and opens a new IPv4 TCP connection to ipdata.ip and port. Every
    ''' exception is swallowed, so callers must test connected afterwards.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim str As String = ""
            ' Resetting here gives every new socket a clean failure count, including when a Catch
            ' block reconnects.
            denemesayisi = 0

            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            tcpsocket.Connect(ipdata.ip, CInt(ipdata.port))
            ' With 12000 ms, a Receive that gets no data for 12 s throws SocketException. That
            ' exception lands in the calling routine's Catch, which counts it as a failed wait.
            tcpsocket.ReceiveTimeout = 12000
            str = str & "Socket Bağlandı." & vbNewLine
            connected = True
        Catch ex As Exception
            connected = False
        End Try

    End Sub
    ''' <summary>
    ''' Returns str forced to exactly ln characters. Longer input is cut to its first ln characters.
    ''' Shorter input is padded with s: on the left when bl is True, where the first pad character
    ''' is d instead of s, or on the right when bl is False, where d is ignored. Example: str "42",
    ''' s "0", bl True, d "1", ln 10 gives "1000000042"; str "ab", s " ", bl False, ln 5 gives "ab
    ''' ".
    ''' </summary>
    Public Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal d As String, ByVal ln As Integer) As String
        Dim strr As String = ""
        If str.Length < ln Then
            If bl = True Then

                For i As Integer = 0 To ln - str.Length - 1
                    If i = 0 Then
                        strr = strr & d
                    Else
                        strr = strr & s
                    End If
                Next
                strr = strr & str

            Else
                strr = strr & str
                For i As Integer = 0 To ln - str.Length - 1
                    strr = strr & s
                Next

            End If

        Else
            ' Input of exactly ln characters also lands here and comes back unchanged.
            strr = str.Substring(0, ln)
        End If
        Return strr
    End Function
#Region "FILES Al "


    ''' <summary>
    ''' Path sent after "FILES:"; set by Lim_Dosyalari_Al before its worker starts.
    ''' </summary>
    Private filesroot As String = ""
    ''' <summary>
    ''' Decides whether _Lim_Bilgileri_Al appends CRLF to its BASL command. It is flipped once
    ''' before the send and once after the reply, so a completed run leaves it as it was. A run that
    ''' throws in between leaves it flipped, and the next BASL then goes without CRLF.
    ''' </summary>
    Private yazdialdi As Boolean = False
    Private limsagy As Boolean = False
    ''' <summary>
    ''' Sends FILES:&lt;filesroot&gt; with no line ending and treats a single Receive of up to 1025
    ''' bytes as the whole listing. Data that arrives after that read is not collected.
    ''' </summary>
    Private Sub _Lim_dolsyalari_al()
        Try
            ' Reconnects when there is no live connection, or when more than two earlier waits did
            ' not finish.
            If connected = False Or denemesayisi > 2 Then
                Call socketbagla()
            End If
            If connected = True Then
                Dim sendbytes() As Byte

                Threading.Thread.Sleep(1000)


                sendbytes = System.Text.Encoding.ASCII.GetBytes("FILES:" & filesroot)
                ' VB array bounds are inclusive, so bytes(1024) holds 1025 bytes.
                Dim bytes(1024) As Byte
                Dim rc As Integer = 0
                ' Invoke runs the send on the application's Dispatcher thread and blocks until it
                ' has run there; the Receive that follows stays on the worker thread.
                My.Application.Dispatcher.Invoke(New Action(Sub() tcpsocket.Send(sendbytes, Net.Sockets.SocketFlags.None)))
                denemesayisi = denemesayisi + 1
                rc = tcpsocket.Receive(bytes, Net.Sockets.SocketFlags.None)
                ' Shrinks the buffer to the rc bytes received. An rc of 0, when the peer has
                ' closed, gives ReDim to -1, which is an empty array, so files becomes an empty
                ' string.
                ReDim Preserve bytes(rc - 1)
                Dim data As String
                data = ConvertBytetoString(bytes)
                files = data
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1

            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception

            ' After more than two unfinished waits the socket is closed and rebuilt, which also
            ' resets denemesayisi to 0. With fewer failures the socket is kept for the next
            ' request.
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))

        End Try
    End Sub
#End Region

#Region "Lim Ayar Burasi normal"
    ''' <summary>
    ''' Same request as SeriPort_LimKur5 but over TCP. It waits one second, sends the KUR5 frame and
    ''' counts any reply as success.
    ''' </summary>
    Private Sub ip_Lim_Kur5()
        Try
            If connected = False Or denemesayisi > 2 Then
                Call socketbagla()
            End If
            If connected = True Then
                Dim sendbytes() As Byte
                Threading.Thread.Sleep(1000)
                ' Fixed-width frame: the serial number is zero-padded to 10 and baudh to 9,
                ' followed by a fixed tail, '#' and a newline. Example: serialno "123" and baudh
                ' "9600" give "KUR5:0000000123000009600" and then the tail.
                Dim str As String = "KUR5:" & yaziolustur(serialno, "0", True, "0", 10) & yaziolustur(baudh, "0", True, "0", 9) & "010014720561000120000          #" & vbNewLine
                Dim len As Integer = str.Length
                sendbytes = System.Text.Encoding.ASCII.GetBytes(str)

                Dim bytes(1024) As Byte
                Dim rc As Integer = 0

                ' The send runs only while the socket reports Connected; otherwise nothing is
                ' sent, and the following Receive decides the outcome.
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected Then
                                                                    tcpsocket.Send(sendbytes)
                                                                End If
                                                            End Sub))
                denemesayisi = denemesayisi + 1
                rc = tcpsocket.Receive(bytes, bytes.Length, Net.Sockets.SocketFlags.None)
                ReDim Preserve bytes(rc - 1)
                Dim sonuc As String
                sonuc = ConvertBytetoString(bytes)
                ' The reply is read into sonuc but not checked, so any reply produces a success
                ' event.
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception

            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Serializes pemliminfo into one fixed-width record and sends it in three slices, KUR2, KUR3
    ''' and KUR4, each ending in '#'. Each slice is sent only after the reply to the previous one
    ''' has arrived.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Kur()


        Try
            If connected = False Or denemesayisi > 2 Then
                Call socketbagla()
            End If
            If connected = True Then
                Dim sendbytes() As Byte
                Threading.Thread.Sleep(1000)
                Dim str2 As String = ""
                ' Text fields are right-padded with spaces to 10 characters. Numeric fields are
                ' zero-padded on the left to 10 with '1' as the first character, except the last,
                ' whose first character is RecordInterval. Example: Esel 250 becomes "1000000250".
                ' The date is padded to 10 and joined to ToLongTimeString by '-', with another '-'
                ' after the time.
                str2 = str2 & yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10) & "-" & pemliminfo.LimDate.ToLongTimeString & "-" & _
                       yaziolustur(pemliminfo.StationNo, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.StationName, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.WaterName, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.Bolge, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.Apn, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.TelNo, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10) & _
                       yaziolustur(pemliminfo.Esel, "0", True, "1", 10) & _
                       yaziolustur(pemliminfo.Kot, "0", True, "1", 10) & _
                       yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10) & _
                       yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10) & _
                       yaziolustur(pemliminfo.Smsgondermezamani.Trim, "0", True, pemliminfo.RecordInterval, 10)
                str2 = str2 & "          "
                Dim len As Integer = str2.Length
                Dim s01, s02, s03 As String
                ' The record is cut at 50 and 100: s01 and s02 hold 50 characters each and s03
                ' takes the rest. With an 8-character time string the total is 10+1+8+1+120+10 =
                ' 150, so all three slices are 50 long. A record shorter than 100 characters makes
                ' Substring throw, and the error event follows.
                s01 = str2.Substring(0, 50)
                s02 = str2.Substring(50, 50)
                len = s02.Length
                s03 = str2.Substring(100)
                Dim l3 As Integer = s03.Length


                Dim dum As New System.Threading.ManualResetEvent(False)
                sendbytes = System.Text.Encoding.ASCII.GetBytes("KUR2:" & s01 & "#")

                Dim bytes(1024) As Byte
                Dim rc As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected Then
                                                                    tcpsocket.Send(sendbytes)
                                                                End If
                                                            End Sub))
                ' Raised once for all three exchanges and lowered once at the end, so a failure in
                ' any slice leaves the count one higher.
                denemesayisi = denemesayisi + 1
                rc = tcpsocket.Receive(bytes, bytes.Length, Net.Sockets.SocketFlags.None)
                ReDim Preserve bytes(rc - 1)
                Dim sonuc As String
                sonuc = ConvertBytetoString(bytes)

                ' A plain ReDim gives a fresh 1025-byte buffer, because the previous one was
                ' shrunk to the last reply's length.
                ReDim bytes(1024)
                sendbytes = System.Text.Encoding.ASCII.GetBytes("KUR3:" & s02 & "#")


                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected Then
                                                                    tcpsocket.Send(sendbytes)
                                                                End If
                                                            End Sub))
                rc = tcpsocket.Receive(bytes, bytes.Length, Net.Sockets.SocketFlags.None)
                ReDim Preserve bytes(rc - 1)

                sonuc = ConvertBytetoString(bytes)

                ReDim bytes(1024)

                sendbytes = System.Text.Encoding.ASCII.GetBytes("KUR4:" & s03 & "#")
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected Then
                                                                    tcpsocket.Send(sendbytes)
                                                                End If
                                                            End Sub))
                rc = tcpsocket.Receive(bytes, bytes.Length, Net.Sockets.SocketFlags.None)
                ReDim Preserve bytes(rc - 1)

                sonuc = ConvertBytetoString(bytes)
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception

            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))

        End Try

    End Sub
    ''' <summary>
    ''' Requests a BASL dump, collects it in chunks and parses it into pemliminfo. The dump has a
    ''' fixed-column header, then '-'-separated measurements, and optionally raw bytes after a
    ''' -DATA- marker, which go to rawbytes.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Al()
        Try
            If connected = False Or denemesayisi > 2 Then
                Call socketbagla()
            End If
            If connected = True Then
                Threading.Thread.Sleep(1000)

                Dim minread As Integer = 0
                Dim str As String = ""
                ' Maps otokayitsiklik to a one-digit code and a minimum byte count to wait for.
                ' Example: "15" gives code "4" and minread 340, so the command is "BASL:40". Any
                ' other value leaves the code empty and minread 0, which sends "BASL:0" and stops
                ' after the first chunk received.
                Select Case ipdata.otokayitsiklik
                    Case "1"
                        str = "1"
                        minread = 3000
                    Case "5"
                        str = "2"
                        minread = 700
                    Case "10"
                        str = "3"
                        minread = 430
                    Case "15"
                        str = "4"
                        minread = 340
                    Case "30"
                        str = "5"
                        minread = 240
                    Case "60"
                        str = "6"
                        minread = 170
                End Select
                ' Code "1" is sent as "BASL:1", with no trailing 0, and waits for 3000 bytes.
                If str = "1" Then
                    str = "BASL:1"
                    minread = 3000
                Else
                    str = "BASL:" & str & "0"
                End If
                Dim bytes() As Byte = Nothing
                Dim rc As Integer = 0
                If yazdialdi = False Then

                    bytes = ConvertStringtoByte(str & vbCrLf)
                Else
                    bytes = ConvertStringtoByte(str)

                End If
                yazdialdi = Not yazdialdi
                Dim readbuffer() As Byte = New Byte(1024) {}
                Dim written As Integer = 0

                Dim recieivedBuffer() As Byte = Nothing
                Dim totalwritten As Integer = 0

                If tcpsocket.Connected Then
                    tcpsocket.Send(bytes)
                End If
                denemesayisi = denemesayisi + 1
                ' Chunks are appended until minread bytes are collected or the peer closes
                ' (Receive returns 0). A Receive that waits past the socket's ReceiveTimeout throws.
                Do While (True)

                    rc = tcpsocket.Receive(readbuffer, readbuffer.Length, Net.Sockets.SocketFlags.None)
                    If rc <= 0 Then
                        Exit Do
                    End If

                    If recieivedBuffer Is Nothing Then
                        totalwritten = 0
                    Else
                        totalwritten = recieivedBuffer.Length
                    End If

                    ' readbuffer keeps its shrunk size, so after the first chunk each Receive asks
                    ' for at most as many bytes as the chunk before it.
                    ReDim Preserve readbuffer(rc - 1)
                    ReDim Preserve recieivedBuffer(totalwritten + rc - 1)

                    readbuffer.CopyTo(recieivedBuffer, totalwritten)
                    If minread <= recieivedBuffer.Length Then
                        Exit Do
                    End If
                Loop

                ' If the first Receive returns 0, recieivedBuffer stays Nothing,
                ' ConvertBytetoString throws, and the outer Catch raises the error event.
                readbuffer = recieivedBuffer


                yazdialdi = Not yazdialdi
                Dim sonuc As String
                sonuc = ConvertBytetoString(readbuffer)


                Dim baslik As String = ""
                Dim index As Integer
                ' The 6-character -DATA- marker splits the reply. Because ConvertBytetoString maps
                ' one byte to one character, index is also the byte offset. Example: the marker at
                ' 120 in a 1000-byte reply gives an 874-byte rawbytes copied from offset 126.
                index = sonuc.IndexOf("-DATA-")
                If index <> -1 Then
                    Array.Resize(rawbytes, readbuffer.Length - (index + 6))
                    Array.Copy(readbuffer, index + 6, rawbytes, 0, rawbytes.Length)
                    baslik = sonuc.Substring(0, index)

                Else
                    ' Without the marker the header ends at "-OK". If that is missing too, IndexOf
                    ' gives -1, Substring throws, and the outer Catch raises the error event.
                    baslik = sonuc.Substring(0, sonuc.IndexOf("-OK"))

                End If

                ' The header columns are read from the whole reply. Each field is 10 characters
                ' wide with one separator between fields, so fields start at 0, 11, 22 and so on
                ' up to 66. The date starts at 77 and the 8-character time at 88.
                pemliminfo.StationNo = sonuc.Substring(0, 10).Trim()
                pemliminfo.StationName = sonuc.Substring(11, 10).Trim()
                pemliminfo.WaterName = sonuc.Substring(22, 10).Trim()
                pemliminfo.Bolge = sonuc.Substring(33, 10).Trim()
                pemliminfo.Apn = sonuc.Substring(44, 10).Trim()
                pemliminfo.TelNo = sonuc.Substring(55, 10).Trim()
                pemliminfo.TelNo2 = sonuc.Substring(66, 10).Trim()
                Dim lasttime As String = sonuc.Substring(77, 10).Trim()
                Dim lasttime2() As String = sonuc.Substring(88, 8).Split(":")
                Try
                    Try
                        ' The date is read as day/month/year. If any part fails to parse, LimDate
                        ' keeps only the time, on 1 January of year 1, and the header is logged
                        ' with the device ip.
                        pemliminfo.LimDate = New Date(CInt(lasttime.Split("/")(2)), CInt(lasttime.Split("/")(1)), CInt(lasttime.Split("/")(0)), lasttime2(0), lasttime2(1), lasttime2(2))


                    Catch ex As Exception
                        pemliminfo.LimDate = New Date(1, 1, 1, lasttime2(0), lasttime2(1), lasttime2(2))
                        genel.errlogadd(ipdata.ip & " datasi : ###" & baslik & "### hata : " & ex.ToString)
                    End Try


                    ' The measurements start 4 characters after the last ':' in the header and are
                    ' split on '-'. A Catch below stops the parse at the first field that fails.
                    Dim lastdata As String = baslik.Substring(baslik.LastIndexOf(":") + 4)
                    Dim lastdata2() As String = lastdata.Split("-")
                    Dim i As Integer = 0
                    ' '-' is both the separator and the minus sign, so a negative value splits
                    ' into an empty item followed by its digits. Each field that finds an empty
                    ' item prefixes '-' to the next item and moves two places. Example: "12--3-5"
                    ' splits into "12", "", "3", "5" and reads as 12, -3, 5.
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.SuSicakligi = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.SuSicakligi = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    Try
                        ' A temperature above 128 is taken as an unsigned byte holding a negative
                        ' value: 250 becomes "-6". Text that is not numeric is kept as it is.
                        If CDbl(pemliminfo.SuSicakligi) > 128 Then
                            pemliminfo.SuSicakligi = "-" & (256 - CDbl(pemliminfo.SuSicakligi))
                        End If
                    Catch ex As Exception

                    End Try
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.HavaSicakligi = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.HavaSicakligi = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    Try
                        If CDbl(pemliminfo.HavaSicakligi) > 128 Then
                            pemliminfo.HavaSicakligi = "-" & (256 - CDbl(pemliminfo.HavaSicakligi))
                        End If
                    Catch ex As Exception

                    End Try
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Aku = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.Aku = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Smsgondermezamani = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.Smsgondermezamani = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        ' CSng here and CDbl for the alarm levels parse with the current culture.
                        ' A value that fails throws to the Catch below, which leaves the later
                        ' fields at their previous values.
                        pemliminfo.Esel = CSng(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.Esel = CSng("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Kot = CSng(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.Kot = CSng("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMax = CDbl(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.AlarmLevelMax = CDbl("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMin = CDbl(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.AlarmLevelMin = CDbl("-" & lastdata2(i + 1).Trim)
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.SerialNo = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.SerialNo = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If

                    ' Example: Esel 250 and Kot 1500 give a Level of 17.5.
                    pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100

                Catch ex As Exception
                    genel.errlogadd(ex.ToString)
                End Try
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception


            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))



        End Try

    End Sub

    ''' <summary>
    ''' Pauses 5 s, always rebuilds the socket, and waits another 6 s. Then it sends a SAG2 request
    ''' with ds, the start and end times and dk wrapped in paired tags, and takes a single Receive
    ''' of up to 1025 bytes as the reply.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try


            System.Threading.Thread.Sleep(5000)
            Call socketbagla()

            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                System.Threading.Thread.Sleep(5000)
                ' Example: ds "A", start "08:00", end "09:00" and dk "10" give
                ' SAG2:<ds>A<ds><ba>08:00<ba><bi>09:00<bi><d>10<d>, then a space and CRLF.
                Dim bytes() As Byte = ConvertStringtoByte("SAG2:<ds>" & sagimds & "<ds><ba>" & sagimbassaat & "<ba><bi>" & sagimbitsaat & "<bi><d>" & sagimdk & "<d> " & vbCrLf)

                Dim readbuffer() As Byte = New Byte(1024) {}
                Dim written As Integer = 0

                If tcpsocket.Connected Then
                    tcpsocket.Send(bytes)
                End If
                denemesayisi = denemesayisi + 1

                written = tcpsocket.Receive(readbuffer, readbuffer.Length, Net.Sockets.SocketFlags.None)


                ReDim Preserve readbuffer(written - 1)
                ' With an empty sagimds the whole reply is passed on as both text and bytes, with
                ' no header split.
                If sagimds = "" Then
                    Dim evt As New SagimEventTipi(Now, False, "", Nothing)
                    evt.basbilgiler = ConvertBytetoString(readbuffer)
                    evt.bytes = readbuffer
                    evt.bassat = sagimbassaat
                    evt.bitsat = sagimbitsaat
                    evt.dk = sagimdk
                    evt.ds = sagimds
                    evt.tar = tar
                    denemesayisi = denemesayisi - 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, evt)
                Else
                    Dim evt As New SagimEventTipi(Now, False, "", Nothing)
                    If readbuffer.Length < 25 Then
                        evt.basbilgiler = System.Text.Encoding.ASCII.GetString(readbuffer)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, evt.basbilgiler, Nothing))
                    End If
                    ' Reply layout: a 25-byte header, one skipped byte, then the payload from
                    ' offset 26. A 1025-byte reply gives a 999-byte payload.
                    Dim newbytes(readbuffer.Length - 27) As Byte

                    evt.basbilgiler = System.Text.Encoding.ASCII.GetString(readbuffer, 0, 25)
                    Array.Copy(readbuffer, 26, newbytes, 0, newbytes.Length)
                    Dim basbilgileres As String = System.Text.Encoding.ASCII.GetString(newbytes, 0, Math.Min(25, newbytes.Length))

                    Dim sonuc As String = ConvertBytetoString(readbuffer)

                    evt.bytes = newbytes
                    evt.bassat = sagimbassaat
                    evt.bitsat = sagimbitsaat
                    evt.dk = sagimdk
                    evt.ds = sagimds
                    evt.tar = tar
                    denemesayisi = denemesayisi - 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, evt)

                End If

            Else
                RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, "", Nothing))
            End If

        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, "", Nothing))

        End Try
    End Sub
    ''' <summary>
    ''' Waits 11 s in total around the connection check. It then sends SAG1:&lt;code&gt;&lt;ds&gt;
    ''' with CRLF, collects chunks until minread bytes arrive, and splits the reply into header and
    ''' payload for EventLimnigrafYaniSagimBitti2.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap_Yeni()
        Try


            System.Threading.Thread.Sleep(5000)
            If connected = False Or denemesayisi > 2 Then
                Call socketbagla()
            End If
            If connected = True Then
                Dim sendbytes() As Byte
                System.Threading.Thread.Sleep(1000)
                System.Threading.Thread.Sleep(5000)

                Dim minread As Integer = 0
                Dim str As String = ""
                ' Example: dk "30" gives code "5" and minread 116, so the frame is "SAG1:5" & ds &
                ' CRLF. An unmatched dk leaves the code empty and minread 0, so the first chunk
                ' ends the loop.
                Select Case sagimdk
                    Case "1"
                        str = "1"
                        minread = 2880
                    Case "5"
                        str = "2"
                        minread = 590
                    Case "10"
                        str = "3"
                        minread = 300
                    Case "15"
                        str = "4"
                        minread = 210
                    Case "30"
                        str = "5"
                        minread = 116
                    Case "60"
                        str = "6"
                        minread = 40
                End Select
                If str = "1" Then

                    sendbytes = ConvertStringtoByte("SAG1:1" & sagimds & vbCrLf)
                Else
                    sendbytes = ConvertStringtoByte("SAG1:" & str & sagimds & vbCrLf)

                End If


                Dim readbuffer() As Byte = New Byte(1024) {}
                Dim rc As Integer = 0


                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected Then
                                                                    tcpsocket.Send(sendbytes)
                                                                End If
                                                            End Sub))
                denemesayisi = denemesayisi + 1


                Dim recieivedBuffer2() As Byte = Nothing
                Dim totalwritten2 As Integer = 0
                ' Same accumulate loop as _Lim_Bilgileri_Al, and readbuffer here also keeps its
                ' shrunk size between reads. Each Receive can still throw after ReceiveTimeout.
                Do While (True)

                    rc = tcpsocket.Receive(readbuffer, readbuffer.Length, Net.Sockets.SocketFlags.None)
                    If rc <= 0 Then
                        Exit Do
                    End If

                    If recieivedBuffer2 Is Nothing Then
                        totalwritten2 = 0
                    Else
                        totalwritten2 = recieivedBuffer2.Length
                    End If

                    ReDim Preserve readbuffer(rc - 1)
                    ReDim Preserve recieivedBuffer2(totalwritten2 + rc - 1)

                    readbuffer.CopyTo(recieivedBuffer2, totalwritten2)
                    If minread <= recieivedBuffer2.Length Then
                        Exit Do
                    End If
                Loop

                readbuffer = recieivedBuffer2


                Dim evt As New SagimEventTipi(Now, False, "", Nothing)
                If readbuffer.Length < 25 Then
                    evt.basbilgiler = System.Text.Encoding.ASCII.GetString(readbuffer)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, evt.basbilgiler, Nothing))
                End If
                ' Same header and payload split as in _Lim_Sagim_Yap, but the reply can exceed
                ' 1025 bytes because chunks are accumulated. Example: a 3000-byte reply gives a
                ' 2974-byte payload.
                Dim newbytes(readbuffer.Length - 27) As Byte

                evt.basbilgiler = System.Text.Encoding.ASCII.GetString(readbuffer, 0, 25)
                Array.Copy(readbuffer, 26, newbytes, 0, newbytes.Length)
                Dim basbilgileres As String = System.Text.Encoding.ASCII.GetString(newbytes, 0, Math.Min(25, newbytes.Length))

                Dim sonuc As String = ConvertBytetoString(readbuffer)

                evt.bytes = newbytes
                evt.bassat = sagimbassaat
                evt.bitsat = sagimbitsaat
                evt.dk = sagimdk
                evt.ds = sagimds
                evt.tar = tar
                denemesayisi = denemesayisi - 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, evt)
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                Call socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))

        End Try
    End Sub

#End Region

#Region "Lim Ayar RS232"

    ''' <summary>
    ''' Serial port shared by every RS232 routine. SeriPortAc creates it and reuses it while
    ''' isseriportopen stays True.
    ''' </summary>
    Dim sp As IO.Ports.SerialPort = Nothing
    ''' <summary>
    ''' Set True only after the device answered OK to the ^BIL probe. While it is True, SeriPortAc
    ''' returns at once without touching the port.
    ''' </summary>
    Public isseriportopen As Boolean = False
    ''' <summary>
    ''' Closes and disposes the port and clears isseriportopen only when the port is open. It
    ''' returns False in both cases, since Nothing converts to False for a Boolean.
    ''' </summary>
    Public Function SeriPortKapat() As Boolean
        If Not sp Is Nothing Then
            If sp.IsOpen = True Then
                isseriportopen = False
                sp.Close()
                sp.Dispose()
                Return False
            End If
        End If
        Return Nothing


    End Function
    ''' <summary>
    ''' Opens the port at 9600 baud, 8 data bits, no parity, one stop bit and DTR raised, then sends
    ''' ^BIL and polls ReadExisting 11 times at 100 ms intervals. The port counts as open only when
    ''' a poll starts with "OK"; otherwise it is closed again and False is returned.
    ''' </summary>
    Public Function SeriPortAc() As Boolean

        If isseriportopen = False Then
            Try

                sp = New IO.Ports.SerialPort

                sp.PortName = ipdata.SerialPortName
                sp.BaudRate = 9600
                sp.Handshake = IO.Ports.Handshake.None
                sp.Parity = IO.Ports.Parity.None
                sp.DataBits = 8
                sp.StopBits = IO.Ports.StopBits.One
                ' A 200 ms ReadTimeout makes sp.Read throw TimeoutException when no data arrives
                ' in time. The read loops below treat that as the end of data, or count it.
                sp.ReadTimeout = 200
                sp.WriteTimeout = 50
                sp.DtrEnable = True

                sp.Open()
                Dim str As String = "^BIL" & vbCrLf
                sp.Write(str)
                Dim str2, str3 As String
                For i As Integer = 0 To 10
                    System.Threading.Thread.Sleep(100)
                    str3 = sp.ReadExisting
                    ' Each poll sees only what arrived since the previous one, so "OK" has to
                    ' start a single batch within about 1.1 s.
                    If str3.Count >= 2 Then
                        If str3.Substring(0, 2) = "OK" Then
                            isseriportopen = True
                            Return True
                        End If
                    End If
                Next
                isseriportopen = False

            Catch ex As Exception
                isseriportopen = False
            End Try
        Else
            isseriportopen = True


        End If
        If isseriportopen = False Then
            If sp.IsOpen = True Then
                sp.Close()
            End If
        End If
        Return isseriportopen
    End Function

    Private Sub Button_Click(sender As Object, e As Windows.RoutedEventArgs)
        If SeriPortAc() = True Then
            sp.Write("BASL:1" & vbCrLf)


            Dim str2 As String = ""

            Dim recieivedBuffer() As Byte = Nothing
            Dim totalwritten As Integer = 0
            Do
                Dim readbuffer(0 To 4096) As Byte
                Dim written As Integer
                Try
                    written = sp.Read(readbuffer, 0, readbuffer.Length)
                Catch ex As Exception
                    written = 0
                End Try


                If written = 0 Then
                    Exit Do
                End If

                If recieivedBuffer Is Nothing Then
                    totalwritten = 0
                Else
                    totalwritten = recieivedBuffer.Length
                End If

                ReDim Preserve readbuffer(written - 1)
                ReDim Preserve recieivedBuffer(totalwritten + written - 1)

                readbuffer.CopyTo(recieivedBuffer, totalwritten)

            Loop


            str2 = ConvertBytetoString(recieivedBuffer)
            Dim index As Integer = 0

            index = 1

        End If
    End Sub

    ''' <summary>
    ''' Sends the same KUR5 frame as ip_Lim_Kur5 over the serial port. Whatever arrives within 200
    ''' ms is read and not checked, and success is reported.
    ''' </summary>
    Private Sub SeriPort_LimKur5()
        Dim str2 As String
        Dim rc As Integer
        Try
            If SeriPortAc() = True Then
                System.Threading.Thread.Sleep(1000)

                str2 = "KUR5:" & yaziolustur(serialno, "0", True, "0", 10) & yaziolustur(baudh, "0", True, "0", 9) & "010014720561000120000          #" & vbNewLine
                rc = str2.Length
                sp.Write(str2)
                System.Threading.Thread.Sleep(200)
                Dim sonuc As String
                sonuc = sp.ReadExisting
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same fixed-width record as _Lim_Bilgileri_Kur, but pads it with four spaces
    ''' instead of ten and sends it whole as one KUR1 frame ending in '#' and CRLF.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniKur()
        Dim str2 As String
        Dim rc As Integer
        Try
            If SeriPortAc() = True Then
                System.Threading.Thread.Sleep(1000)

                str2 = ""
                str2 = str2 & yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10) & "-" & pemliminfo.LimDate.ToLongTimeString & "-"
                str2 = str2 & yaziolustur(pemliminfo.StationNo, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.StationName, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.WaterName, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.Bolge, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.Apn, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.TelNo, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10)
                str2 = str2 & yaziolustur(pemliminfo.Esel, "0", True, "1", 10)
                str2 = str2 & yaziolustur(pemliminfo.Kot, "0", True, "1", 10)
                str2 = str2 & yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10)
                str2 = str2 & yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10)
                str2 = str2 & yaziolustur(pemliminfo.Smsgondermezamani.Trim, "0", True, pemliminfo.RecordInterval, 10)

                str2 = str2 & "    "
                rc = str2.Length
                sp.Write("KUR1:" & str2 & "#" & vbCrLf)

                System.Threading.Thread.Sleep(200)
                Dim sonuc As String
                sonuc = sp.ReadExisting
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Sends BASL:1 whatever otokayitsiklik is, collects the reply, and parses it with the same
    ''' columns as _Lim_Bilgileri_Al. This path sets minread but does not use it to stop reading.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniAl()
        Try
            If SeriPortAc() = True Then
                System.Threading.Thread.Sleep(1000)
                Dim minread As Integer = 0
                Dim str As String = ""
                Dim tmp As Integer = 0

                minread = 3000
                Dim tmsayisi As Integer = 0
                sp.Write("BASL:1" & vbCrLf)
                Dim bytes() As Byte = Nothing

                System.Threading.Thread.Sleep(100)

                Dim recieivedBuffer() As Byte = Nothing
                Dim totalwritten As Integer = 0
                ' Each pass reads into a new 4097-byte buffer. The loop ends at the first read
                ' that returns 0 or times out after 200 ms, so a pause longer than that in the
                ' device's output ends collection.
                Do
                    Dim readbuffer(0 To 4096) As Byte
                    Dim written As Integer
                    Try
                        written = sp.Read(readbuffer, 0, readbuffer.Length)
                    Catch ex As Exception
                        written = 0
                    End Try


                    If written = 0 Then
                        Exit Do
                    End If

                    If recieivedBuffer Is Nothing Then
                        totalwritten = 0
                    Else
                        totalwritten = recieivedBuffer.Length
                    End If

                    ReDim Preserve readbuffer(written - 1)
                    ReDim Preserve recieivedBuffer(totalwritten + written - 1)

                    readbuffer.CopyTo(recieivedBuffer, totalwritten)

                Loop


                Dim str2 As String = ConvertBytetoString(recieivedBuffer)
                Dim baslik As String = ""
                Dim index As Integer

                index = str2.IndexOf("-DATA-")
                ' Without the marker baslik stays empty. The measurement parse below then throws and
                ' the error event is raised, after the header fields were already stored.
                If index <> -1 Then
                    Array.Resize(rawbytes, recieivedBuffer.Length - (index + 6))
                    Array.Copy(recieivedBuffer, index + 6, rawbytes, 0, rawbytes.Length)
                    baslik = str2.Substring(0, index)

                End If


                pemliminfo.StationNo = str2.Substring(0, 10).Trim()
                pemliminfo.StationName = str2.Substring(11, 10).Trim()
                pemliminfo.WaterName = str2.Substring(22, 10).Trim()
                pemliminfo.Bolge = str2.Substring(33, 10).Trim()
                pemliminfo.Apn = str2.Substring(44, 10).Trim()
                pemliminfo.TelNo = str2.Substring(55, 10).Trim()
                pemliminfo.TelNo2 = str2.Substring(66, 10).Trim()
                Dim lasttime As String = str2.Substring(77, 10).Trim()
                Dim lasttime2() As String = str2.Substring(88, 8).Split(":")
                Try
                    Try
                        pemliminfo.LimDate = New Date(CInt(lasttime.Split("/")(2)), CInt(lasttime.Split("/")(1)), CInt(lasttime.Split("/")(0)), lasttime2(0), lasttime2(1), lasttime2(2))


                    Catch ex As Exception
                        pemliminfo.LimDate = New Date(1, 1, 1, lasttime2(0), lasttime2(1), lasttime2(2))
                        genel.errlogadd("Lim 2014 basincli Rs232 datasi : ###" & baslik & "### hata : " & ex.ToString)
                    End Try


                    Dim lastdata As String = baslik.Substring(baslik.LastIndexOf(":") + 4)
                    Dim lastdata2() As String = lastdata.Split("-")
                    Dim i As Integer = 0
                    ' Same empty-item sign handling as the TCP parse, but without the over-128
                    ' temperature conversion.
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.SuSicakligi = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.SuSicakligi = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.HavaSicakligi = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.HavaSicakligi = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Aku = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.Aku = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Smsgondermezamani = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.Smsgondermezamani = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Esel = CSng(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.Esel = CSng("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.Kot = CSng(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.Kot = CSng("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMax = CDbl(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.AlarmLevelMax = CDbl("-" & lastdata2(i + 1).Trim)
                        i = i + 2

                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMin = CDbl(lastdata2(i).Trim)
                        i = i + 1
                    Else
                        pemliminfo.AlarmLevelMin = CDbl("-" & lastdata2(i + 1).Trim)
                        i = i + 2
                    End If
                    If lastdata2(i).Trim <> "" Then
                        pemliminfo.SerialNo = lastdata2(i).Trim
                        i = i + 1
                    Else
                        pemliminfo.SerialNo = "-" & lastdata2(i + 1).Trim()
                        i = i + 2
                    End If

                    pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100

                    ' Unlike the TCP parse, a failure anywhere in this Try raises the error event
                    ' instead of success.
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                Catch ex As Exception
                    genel.errlogadd("Serial Port Lim 2014 basincli datasi : ###" & baslik & "### hata : " & ex.ToString)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
                End Try

            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception

            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Sends FILES:&lt;filesroot&gt; with CRLF over the serial port and waits 2 s before collecting
    ''' 2049-byte reads.
    ''' </summary>
    Private Sub SeriPort_Lim_files_Al()
        Try
            If SeriPortAc() = True Then
                System.Threading.Thread.Sleep(1000)

                sp.Write("FILES:" & filesroot & vbCrLf)
                Dim written As Integer = 0
                Dim recieivedBuffer() As Byte = Nothing
                System.Threading.Thread.Sleep(2000)

                Dim tmsayisi As Integer = 0
                ' Read timeouts are counted over the whole loop, not in a row; the third one ends
                ' it. If nothing arrived, the conversion throws and the error event is raised.
                Do
                    Dim readbuffer(0 To 2048) As Byte
                    Try
                        written = sp.Read(readbuffer, 0, readbuffer.Length)
                    Catch ex As Exception
                        written = 0
                        tmsayisi = tmsayisi + 1
                    End Try


                    Dim totalwritten As Integer
                    If written = 0 Then
                        If tmsayisi > 2 Then
                            Exit Do
                        End If
                    Else
                        If recieivedBuffer Is Nothing Then
                            totalwritten = 0
                        Else
                            totalwritten = recieivedBuffer.Length
                        End If

                        ReDim Preserve readbuffer(written - 1)
                        ReDim Preserve recieivedBuffer(totalwritten + written - 1)

                        readbuffer.CopyTo(recieivedBuffer, totalwritten)
                    End If

                Loop

                Dim str2 As String = ConvertBytetoString(recieivedBuffer)
                files = str2
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Waits 3 s after opening the port, sends the SAG1 frame, then collects reads and splits the
    ''' result into a 25-byte header and a payload from offset 26, as the TCP routines do.
    ''' </summary>
    Private Sub SeriPort_SagimYap()
        Try

            If SeriPortAc() = True Then
                System.Threading.Thread.Sleep(3000)

                Dim minread As Integer = 0
                Dim str As String = ""

                ' Same code mapping as the TCP path, but minread does not stop reading here. The loop
                ' ends after the fourth read timeout.
                Select Case sagimdk
                    Case "1"
                        str = "1"
                        minread = 2880

                    Case "5"
                        str = "2"
                        minread = 590

                    Case "10"
                        str = "3"
                        minread = 300

                    Case "15"
                        str = "4"
                        minread = 210

                    Case "30"
                        str = "5"
                        minread = 116

                    Case "60"
                        str = "6"
                        minread = 40

                End Select
                Dim bytes() As Byte
                If str = "1" Then
                    bytes = ConvertStringtoByte("SAG1:1" & sagimds & vbCrLf)

                Else
                    bytes = ConvertStringtoByte("SAG1:" & str & sagimds & vbCrLf)

                End If

                ' The byte overload writes each character as its single-byte code from
                ' ConvertStringtoByte.
                sp.Write(bytes, 0, bytes.Count)
                Dim written2 As Integer = 0
                Dim tmsayisi As Integer = 0
                Dim recieivedBuffer() As Byte = Nothing
                System.Threading.Thread.Sleep(200)
                Do
                    Dim readbuffer(0 To 4096) As Byte
                    Try
                        written2 = sp.Read(readbuffer, 0, readbuffer.Length)
                    Catch ex As Exception
                        written2 = 0
                        tmsayisi = tmsayisi + 1
                    End Try


                    Dim totalwritten As Integer
                    If written2 = 0 Then
                        ' Timeouts are counted over the whole loop, not in a row. Four of them
                        ' take at least 800 ms in total.
                        If tmsayisi > 3 Then
                            Exit Do
                        End If
                    Else
                        If recieivedBuffer Is Nothing Then
                            totalwritten = 0
                        Else
                            totalwritten = recieivedBuffer.Length
                        End If

                        ReDim Preserve readbuffer(written2 - 1)
                        ReDim Preserve recieivedBuffer(totalwritten + written2 - 1)

                        readbuffer.CopyTo(recieivedBuffer, totalwritten)
                    End If

                Loop


                Dim evt As New SagimEventTipi(Now, False, "", Nothing)
                If recieivedBuffer.Length < 25 Then
                    evt.basbilgiler = System.Text.Encoding.ASCII.GetString(recieivedBuffer)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, evt.basbilgiler, Nothing))
                End If
                ' Example: a 500-byte reply gives a 474-byte payload.
                Dim newbytes(recieivedBuffer.Length - 27) As Byte

                evt.basbilgiler = System.Text.Encoding.ASCII.GetString(recieivedBuffer, 0, 25)
                Array.Copy(recieivedBuffer, 26, newbytes, 0, newbytes.Length)
                Dim basbilgileres As String = System.Text.Encoding.ASCII.GetString(newbytes, 0, Math.Min(25, newbytes.Length))

                Dim sonuc As String = ConvertBytetoString(recieivedBuffer)

                evt.bytes = newbytes
                evt.bassat = sagimbassaat
                evt.bitsat = sagimbitsaat
                evt.dk = sagimdk
                evt.ds = sagimds
                evt.tar = tar
                denemesayisi = denemesayisi - 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, evt)
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))

        End Try

    End Sub

#End Region


#Region "IDisposable Support"
    ''' <summary>
    ''' Guards the protected Dispose so that it records disposal once.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only records disposal; the socket, port and thread are released in the public Dispose
        ' before this call.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Aborts the worker and closes the socket and the serial port. Each step sits in its own Try
    ''' with an empty Catch, so one failure does not stop the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            thisthread.Abort()
            If tcpsocket.Connected = True Then
                tcpsocket.Close()

            End If
        Catch ex As Exception

        End Try
        Try
            If Not sp Is Nothing Then
                If sp.IsOpen Then
                    sp.Close()

                End If
            End If
            ' Repeats the socket close with a null check. The socket is then still closed when
            ' Abort threw in the first block, for example when no request ever ran.
            If Not tcpsocket Is Nothing Then
                If tcpsocket.Connected = True Then
                    tcpsocket.Close()
                End If

            End If
        Catch ex As Exception

        End Try

        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
