' Talks to a device over one TCP socket. Each public method aborts whatever worker thread is
' running and starts a new one. That worker connects if needed, sends one text command, reads the
' reply and reports the outcome by raising an event whose error flag is True on any failure. The
' socket, the connection flag, the attempt counter and the single worker thread are shared by all
' operations, so starting one cancels any other still in progress. Sends are marshalled onto the
' application dispatcher while receives and RaiseEvent run on the worker thread, so handlers are
' called there, except the immediate reply of Lim_Sagim_Yap_Yeni for an empty ds.
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Public Class velrerix_lim_2014_4_samandirali
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)

    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafFiles(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Holds the text of the last successful FILES: reply, decoded one character per byte.
    ''' </summary>
    Public files As String
    ''' <summary>
    ''' Set True only by a successful connect in socketbagla and False only when a connect fails;
    ''' the workers check it before sending anything.
    ''' </summary>
    Private connected As Boolean = False
    Private tcpsocket As Socket
    ''' <summary>
    ''' Counts requests sent without a successful reply: each worker adds one before reading and
    ''' subtracts one after parsing, so an exception leaves it raised. Once it exceeds 2 the next
    ''' worker reconnects, and socketbagla resets it to 0.
    ''' </summary>
    Private denemesayisi As Integer = 0

    ''' <summary>
    ''' Station settings, filled from the reply parsed in _Lim_Bilgileri_Al and read by
    ''' _Lim_Bilgileri_Kur to build the KUR1 request.
    ''' </summary>
    Public pemliminfo As New velrerix_lim_data_info
    ''' <summary>
    ''' Supplies the address and port for socketbagla, and otokayitsiklik, which selects the command
    ''' code and the expected reply length.
    ''' </summary>
    Public ipdata As New Ip_Data_Type
    ''' <summary>
    ''' These readout parameters are written on the caller's thread and read by the worker started
    ''' afterwards, so they must be set before Start, as the Lim_Sagim_Yap methods do.
    ''' </summary>
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    ''' <summary>
    ''' Bytes after the -DATA- marker from the last info reply; Lim_Sagim_Yap_Yeni hands them out
    ''' unchanged when called with an empty ds.
    ''' </summary>
    Public rawbytes() As Byte = Nothing
    Private netstream As NetworkStream
    ''' <summary>
    ''' The one worker thread; each public method aborts it before replacing it, so only the most
    ''' recently started operation keeps running.
    ''' </summary>
    Private thisthread As System.Threading.Thread

    Public Sub New(ByVal _ipdata As Ip_Data_Type)
        Me.ipdata = _ipdata

    End Sub
    ''' <summary>
    ''' Starts _Lim_Bilgileri_Al on a new thread. On the first call thisthread is Nothing; the
    ''' exception that causes, like any from Abort, is swallowed so the new thread still starts.
    ''' </summary>
    Public Sub Lim_Bilgileri_Al()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try

        thisthread = New Threading.Thread(AddressOf _Lim_Bilgileri_Al)
        thisthread.Start()


    End Sub
    ''' <summary>
    ''' Same abort-and-restart pattern, running _Lim_dolsyalari_al; its result arrives through
    ''' EventLimnigrafFiles and the files field.
    ''' </summary>
    Public Sub Lim_Dosyalari_Al()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try

        thisthread = New Threading.Thread(AddressOf _Lim_dolsyalari_al)
        thisthread.Start()


    End Sub
    ''' <summary>
    ''' Sends the current pemliminfo to the device on a new worker, so pemliminfo must be filled
    ''' first, for example by a previous Lim_Bilgileri_Al.
    ''' </summary>
    Public Sub Lim_Bilgileri_Kur()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try

        thisthread = New Threading.Thread(AddressOf _Lim_Bilgileri_Kur)
        thisthread.Start()

    End Sub
    ''' <summary>
    ''' With an empty ds nothing is sent: the event is raised at once on the caller's thread with
    ''' basbilgiler set to nop and bytes pointing at rawbytes, which is Nothing if no info read has
    ''' found a -DATA- marker. Otherwise the parameters are stored and _Lim_Sagim_Yap_Yeni runs on a
    ''' new thread.
    ''' </summary>
    Public Sub Lim_Sagim_Yap_Yeni(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        If ds = "" Then
            Dim sagimevent As New SagimEventTipi(Now, False, "", Nothing)
            sagimevent.basbilgiler = "nop"
            sagimevent.bytes = Me.rawbytes
            sagimevent.bassat = bsaat
            sagimevent.bitsat = bitsaat
            sagimevent.dk = dk
            sagimevent.ds = ds
            sagimevent.tar = _tar
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, sagimevent)
        Else
            Me.sagimds = ds
            Me.sagimbassaat = bsaat
            Me.sagimbitsaat = bitsaat
            Me.sagimdk = dk
            Me.tar = _tar
            Try
                thisthread.Abort()
            Catch ex As Exception

            End Try
            thisthread = New Threading.Thread(AddressOf _Lim_Sagim_Yap_Yeni)
            thisthread.Start()
        End If

    End Sub
    ''' <summary>
    ''' Stores the parameters unconditionally and runs _Lim_Sagim_Yap; unlike Lim_Sagim_Yap_Yeni, an
    ''' empty ds is still sent to the device.
    ''' </summary>
    Public Sub Lim_Sagim_Yap(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        Me.sagimds = ds
        Me.sagimbassaat = bsaat
        Me.sagimbitsaat = bitsaat
        Me.sagimdk = dk
        Me.tar = _tar
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        thisthread = New Threading.Thread(AddressOf _Lim_Sagim_Yap)
        thisthread.Start()
    End Sub

    ''' <summary>
    ''' Maps each character to one byte with the same code; Convert.ToByte throws OverflowException
    ''' for a character above 255, and an empty string returns Nothing rather than an empty array.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim cc() As Byte = Nothing
        For i As Integer = 0 To str.Length - 1
            ReDim Preserve cc(i)
            cc(i) = Convert.ToByte(str.Chars(i))
        Next
        Return cc

    End Function
    ''' <summary>
    ''' Inverse of ConvertStringtoByte: each byte becomes the character with that code, so bytes 128
    ''' to 255 keep distinct characters where Encoding.ASCII would turn them into question marks.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim r As String = ""
        For i As Integer = 0 To dt.Length - 1
            r += Convert.ToChar(dt(i))
        Next
        Return r

    End Function

    ''' <summary>
    ''' Disposes any previous socket and opens a fresh IPv4 TCP connection to ipdata, resetting the
    ''' attempt counter first; a failure is reported only through connected being False.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim rapor As String = ""

            denemesayisi = 0
            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            tcpsocket.Connect(Me.ipdata.ip, Me.ipdata.port)
            ' Makes every later Receive throw a SocketException after 12 seconds without data,
            ' which the workers' catch blocks turn into an error event.
            tcpsocket.ReceiveTimeout = 12000

            rapor &= "Socket Bağlandı." & vbCrLf
            Me.connected = True
        Catch ex As Exception
            Me.connected = False

        End Try

    End Sub
    ''' <summary>
    ''' Returns a 10-character field when d and s are single characters: text of 10 or more is cut
    ''' to its first 10. Shorter text is right-padded with s when bl is False, or left-padded when
    ''' bl is True, with d as the first pad character and s for the rest. Example: str 250, s 0, bl
    ''' True, d 1 gives 1, six 0s, then 250, that is 1000000250. A longer d lengthens the result.
    ''' </summary>
    Public Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal d As String) As String
        Dim rf As String = ""
        If str.Length < 10 Then


            If bl = True Then
                For i As Integer = 0 To 10 - str.Length - 1
                    If i = 0 Then
                        rf &= d
                    Else
                        rf &= s
                    End If

                Next
                rf &= str
            Else
                rf &= str
                For i As Integer = 0 To 10 - str.Length - 1
                    rf &= s
                Next

            End If

        Else
            rf = str.Substring(0, 10)
        End If
        Return rf
    End Function
    ''' <summary>
    ''' Sends FILES: after a one-second pause and stores in files only what a single Receive of up
    ''' to 1025 bytes returns.
    ''' </summary>
    Private Sub _Lim_dolsyalari_al()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If


            If connected = True Then

                System.Threading.Thread.Sleep(1000)
                Dim fil() As Byte = Encoding.ASCII.GetBytes("FILES:")
                Dim bytes(1024) As Byte
                Dim bytesRec As Integer = 0
                ' Send runs synchronously on the application dispatcher thread, and the worker
                ' waits for it before reading.
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                tcpsocket.Send(fil, SocketFlags.None)
                                                            End Sub))

                ' Counted before Receive so that a timeout or reset leaves the increment in place.
                denemesayisi += 1
                bytesRec = tcpsocket.Receive(bytes, SocketFlags.None)

                Array.Resize(bytes, bytesRec)


                Dim str As String = ConvertBytetoString(bytes)

                Me.files = str
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            ' After more than two unanswered requests the socket is closed and reopened here, so
            ' the next call starts on a new connection.
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception
                End Try
                socketbagla()
            End If
            ' Raised with the error flag True; files keeps its earlier value.
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Builds a KUR1 request from pemliminfo in the fixed-width layout that _Lim_Bilgileri_Al
    ''' parses, sends it, and treats any reply as success; the reply text is decoded but not
    ''' inspected.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Kur()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If


            If connected = True Then

                System.Threading.Thread.Sleep(1000)
                Dim istek As String = ""
                ' The date is padded or cut to 10 characters and followed by -, the long time
                ' string and -. With an 8-character time such as 14:05:09 the station fields start
                ' at offset 20, matching the offsets read back in _Lim_Bilgileri_Al.
                istek &= yaziolustur(Me.pemliminfo.LimDate.ToShortDateString, " ", False, " ") & "-" & Me.pemliminfo.LimDate.ToLongTimeString & "-"
                istek &= yaziolustur(Me.pemliminfo.StationNo, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.StationName, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.WaterName, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.Bolge, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.Apn, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.TelNo, " ", False, " ")
                istek &= yaziolustur(Me.pemliminfo.TelNo2, " ", False, " ")
                ' Numeric fields are zero-padded on the left behind a leading 1, which the reader
                ' skips by starting each numeric field one character in.
                istek &= yaziolustur(CStr(Me.pemliminfo.Esel), "0", True, "1")
                istek &= yaziolustur(CStr(Me.pemliminfo.Kot), "0", True, "1")
                istek &= yaziolustur(CStr(Me.pemliminfo.AlarmLevelMax), "0", True, "1")
                istek &= yaziolustur(CStr(Me.pemliminfo.AlarmLevelMin), "0", True, "1")
                ' The last field carries RecordInterval as its first character and
                ' Smsgondermezamani at its end. For an 8-character value the layout is the
                ' interval, one 0, then the value, matching the reads at offsets 130 and 132.
                istek &= yaziolustur(Me.pemliminfo.Smsgondermezamani, "0", True, CStr(Me.pemliminfo.RecordInterval))
                istek &= "0000#"
                Dim uzunluk As Integer = istek.Length
                ' In a Visual Basic string \n is two literal characters, a backslash and n, not a
                ' line break.
                Dim istekbytes As Byte() = Encoding.ASCII.GetBytes("KUR1:" & istek & "\n")
                Dim bytes(1024) As Byte
                Dim bytesRec As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                ' If the socket has dropped, nothing is sent and the
                                                                ' Receive below waits until the 12-second timeout.
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istekbytes)
                                                                End If

                                                            End Sub))

                denemesayisi += 1
                bytesRec = tcpsocket.Receive(bytes, bytes.Length, SocketFlags.None)

                Array.Resize(bytes, bytesRec)

                Dim str As String = ConvertBytetoString(bytes)

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub


    ''' <summary>
    ''' Requests station info with a BASL command whose code follows otokayitsiklik, and collects
    ''' reply chunks until at least minread bytes have arrived. It then fills pemliminfo from fixed
    ''' offsets and keeps the bytes after the -DATA- marker in rawbytes.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Al()
        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If


            If connected = True Then
                Dim minread As Integer = 0
                System.Threading.Thread.Sleep(1000)
                Dim istek As String = ""
                Dim ot As String = Me.ipdata.otokayitsiklik
                ' Example: otokayitsiklik 10 sends BASL:30 and waits for 430 bytes. An unlisted
                ' value leaves istek empty, so BASL:0 is sent with minread 0 and the first chunk
                ' is accepted.
                Select Case ot
                    Case "1"
                        istek = "1"
                    Case "5"
                        istek = "2"
                        minread = 700
                    Case "10"
                        istek = "3"
                        minread = 430
                    Case "15"
                        istek = "4"
                        minread = 340
                    Case "30"
                        istek = "5"
                        minread = 240
                    Case "60"
                        istek = "6"
                        minread = 170
                    Case Else

                End Select
                ' Value 1 has no code of its own here: it sends BASL:50 and expects 240 bytes, the
                ' same as value 30.
                If istek = "1" Then
                    istek = "BASL:50"
                    minread = 240
                Else
                    istek = "BASL:" & istek & "0"

                End If


                Dim istekbytes() As Byte = Me.ConvertStringtoByte(istek)
                Dim bytes(1024) As Byte
                Dim bytesRec As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                Try
                                                                    If tcpsocket.Connected = True Then
                                                                        tcpsocket.Send(istekbytes)
                                                                    End If
                                                                Catch ex As Exception
                                                                End Try
                                                            End Sub))

                denemesayisi += 1
                Dim gelenbytes() As Byte = Nothing
                Dim oncekibaytsayisi As Integer
                Do
                    bytesRec = tcpsocket.Receive(bytes, bytes.Length, SocketFlags.None)
                    ' A zero-byte read means the peer closed the connection; it is turned into a
                    ' SocketException so the catch block handles it like a timeout.
                    If bytesRec = 0 Then
                        Throw New SocketException(CInt(SocketError.ConnectionReset))
                    End If
                    If gelenbytes Is Nothing Then
                        oncekibaytsayisi = 0
                    Else
                        oncekibaytsayisi = gelenbytes.Length
                    End If

                    ' Shrinking bytes to the chunk length means each later Receive asks for at
                    ' most as many bytes as the previous one returned.
                    Array.Resize(bytes, bytesRec)

                    ' gelenbytes grows by each chunk; on the first pass Array.Resize creates it
                    ' from Nothing.
                    Array.Resize(gelenbytes, oncekibaytsayisi + bytesRec)
                    bytes.CopyTo(gelenbytes, oncekibaytsayisi)


                Loop Until minread <= gelenbytes.Length
                bytes = gelenbytes
                Dim str As String = ConvertBytetoString(bytes)
                Dim index As Integer = str.IndexOf("-DATA-")
                If index <> -1 Then
                    ' The length counts every byte after the six-character marker, while the copy
                    ' starts at the fixed offset 156; the two agree when the marker starts at
                    ' index 150. Without the marker, rawbytes keeps its earlier contents.
                    Array.Resize(Me.rawbytes, bytes.Length - (index + 6))

                    Array.Copy(bytes, 156, Me.rawbytes, 0, rawbytes.Length)
                End If

                ' Header layout: the date in characters 0-9, the time hh:mm:ss in 11-18, then
                ' 10-character text fields from offset 20. A malformed or short header throws and
                ' is reported as an error event.
                Dim tarih As String = str.Substring(0, 10)
                Dim saat As String = str.Substring(11, 8)
                Dim zaman() As String = saat.Split(":")
                ' The split order gives day, month, year, so 05/03/2014 becomes 5 March 2014.
                Me.pemliminfo.LimDate = New Date(CInt(tarih.Split("/")(2)), CInt(tarih.Split("/")(1)), CInt(tarih.Split("/")(0)), CInt(zaman(0)), CInt(zaman(1)), CInt(zaman(2)))
                Me.pemliminfo.StationNo = (str.Substring(20, 10)).Trim
                Me.pemliminfo.StationName = (str.Substring(30, 10)).Trim
                Me.pemliminfo.WaterName = (str.Substring(40, 10)).Trim
                Me.pemliminfo.Bolge = (str.Substring(50, 10)).Trim
                Me.pemliminfo.Apn = (str.Substring(60, 10)).Trim
                Me.pemliminfo.TelNo = (str.Substring(70, 10)).Trim
                Me.pemliminfo.TelNo2 = (str.Substring(80, 10)).Trim
                ' Numeric fields are read from the second character of each 10-character field,
                ' skipping the pad character; 1000000250 at offset 90 yields 250.
                Me.pemliminfo.Esel = CSng((str.Substring(91, 9)).Trim)
                Me.pemliminfo.Kot = CSng((str.Substring(101, 9)).Trim)
                Me.pemliminfo.AlarmLevelMax = CDbl((str.Substring(111, 9)).Trim)
                Me.pemliminfo.AlarmLevelMin = CDbl((str.Substring(121, 9)).Trim)
                ' Example: Esel 250 and Kot 1200 give a Level of 14.5.
                Me.pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100
                ' A single digit at offset 130, the first character of the last field;
                ' Smsgondermezamani is taken from that field's last 8 characters.
                Me.pemliminfo.RecordInterval = CInt(str.Substring(130, 1))
                Me.pemliminfo.Smsgondermezamani = (str.Substring(132, 8))
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Always opens a new connection after a 5-second pause and waits another 6 seconds. It then
    ''' sends SAG2 with the four stored parameters in angle-bracket tags and reads a single reply of
    ''' up to 1025 bytes.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try
            System.Threading.Thread.Sleep(5000)
            socketbagla()

            If connected = True Then

                System.Threading.Thread.Sleep(1000)
                System.Threading.Thread.Sleep(5000)
                Dim istek As Byte() = Me.ConvertStringtoByte("SAG2:<ds>" & Me.sagimds & "<ds><ba>" & Me.sagimbassaat & "<ba><bi>" & Me.sagimbitsaat & "<bi><d>" & Me.sagimdk & "<d> " & vbCrLf)
                Dim bytes(1024) As Byte
                Dim bytesRec As Integer = 0
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istek)
                                                                End If

                                                            End Sub))

                denemesayisi += 1
                bytesRec = tcpsocket.Receive(bytes, bytes.Length, SocketFlags.None)
                Array.Resize(bytes, bytesRec)

                ' With an empty ds, the whole reply is passed on as both text and bytes.
                If Me.sagimds = "" Then
                    Dim sagimevent As New SagimEventTipi(Now, False, "", Nothing)


                    sagimevent.basbilgiler = ConvertBytetoString(bytes)
                    sagimevent.bytes = bytes
                    sagimevent.bassat = Me.sagimbassaat
                    sagimevent.bitsat = Me.sagimbitsaat
                    sagimevent.dk = Me.sagimdk
                    sagimevent.ds = Me.sagimds
                    sagimevent.tar = Me.tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, sagimevent)
                Else
                    Dim sagimevent As New SagimEventTipi(Now, False, "", Nothing)
                    If bytes.Length < 25 Then
                        sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, sagimevent.basbilgiler, Nothing))

                    End If

                    ' The first 25 bytes are the header text, byte 25 is skipped and everything
                    ' from byte 26 is the payload; a 100-byte reply gives 74 payload bytes.
                    Dim sagimbytes(bytes.Length - 26 - 1) As Byte
                    sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes, 0, 25)
                    Array.Copy(bytes, 26, sagimbytes, 0, sagimbytes.Length)
                    Dim onizleme As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                    Dim s As String = ConvertBytetoString(bytes)
                    sagimevent.bytes = sagimbytes
                    sagimevent.bassat = Me.sagimbassaat
                    sagimevent.bitsat = Me.sagimbitsaat
                    sagimevent.dk = Me.sagimdk
                    sagimevent.ds = Me.sagimds
                    sagimevent.tar = Me.tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, sagimevent)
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
                socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, "", Nothing))
        End Try
    End Sub
    ''' <summary>
    ''' Waits 5 seconds, reconnects only when needed and waits 6 more. It then sends SAG1 with the
    ''' otokayitsiklik code followed by ds and collects chunks until minread bytes have arrived. The
    ''' reply is split like in _Lim_Sagim_Yap before EventLimnigrafYaniSagimBitti2 is raised.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap_Yeni()

        Try
            System.Threading.Thread.Sleep(5000)
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If


            If connected = True Then

                System.Threading.Thread.Sleep(1000)
                System.Threading.Thread.Sleep(5000)
                Dim minread As Integer = 0
                Dim str As String = ""
                Dim ot As String = Me.ipdata.otokayitsiklik
                ' Same mapping as in _Lim_Bilgileri_Al; minread is again the minimum
                ' number of reply bytes. An unlisted value sends an empty code and accepts the
                ' first chunk.
                Select Case ot
                    Case "1"
                        str = "1"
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
                    Case Else

                End Select
                Dim istek As Byte() = Nothing
                ' Value 1 sends code 5 and expects 116 bytes, the same as value 30. Example:
                ' otokayitsiklik 15 with ds X sends SAG1:4X plus CR LF and waits for 210 bytes.
                If str = "1" Then
                    istek = Me.ConvertStringtoByte("SAG1:5" & Me.sagimds & vbCrLf)
                    minread = 116
                Else
                    istek = Me.ConvertStringtoByte("SAG1:" & str & Me.sagimds & vbCrLf)

                End If
                Dim bytes(1024) As Byte
                Dim bytesRec As Integer = 0
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istek)
                                                                End If
                                                            End Sub))

                denemesayisi += 1
                Dim gelenbytes() As Byte = Nothing
                Dim oncekibaytsayisi As Integer
                ' Same accumulation as in _Lim_Bilgileri_Al: a zero-byte read aborts with a
                ' SocketException, and each later read is capped at the previous chunk's length.
                Do
                    bytesRec = tcpsocket.Receive(bytes, bytes.Length, SocketFlags.None)
                    If bytesRec = 0 Then
                        Throw New SocketException(CInt(SocketError.ConnectionReset))
                    End If
                    If gelenbytes Is Nothing Then
                        oncekibaytsayisi = 0
                    Else
                        oncekibaytsayisi = gelenbytes.Length
                    End If
                    Array.Resize(bytes, bytesRec)
                    Array.Resize(gelenbytes, oncekibaytsayisi + bytesRec)
                    bytes.CopyTo(gelenbytes, oncekibaytsayisi)


                Loop Until minread <= gelenbytes.Length
                bytes = gelenbytes
                Dim sagimevent As New SagimEventTipi(Now, False, "", Nothing)
                If bytes.Length < 25 Then
                    sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, sagimevent.basbilgiler, Nothing))

                End If

                ' Same split as _Lim_Sagim_Yap: header text in bytes 0-24, payload from byte 26
                ' onward.
                Dim sagimbytes(bytes.Length - 26 - 1) As Byte
                sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes, 0, 25)
                Array.Copy(bytes, 26, sagimbytes, 0, sagimbytes.Length)
                Dim onizleme As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                Dim s As String = ConvertBytetoString(bytes)
                sagimevent.bytes = sagimbytes
                sagimevent.bassat = Me.sagimbassaat
                sagimevent.bitsat = Me.sagimbitsaat
                sagimevent.dk = Me.sagimdk
                sagimevent.ds = Me.sagimds
                sagimevent.tar = Me.tar
                denemesayisi -= 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, sagimevent)
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
            End If
        Catch ex As Exception
            ' More than two failures close and reopen the socket before the error event, as in the
            ' other workers.
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
        End Try

    End Sub
End Class
