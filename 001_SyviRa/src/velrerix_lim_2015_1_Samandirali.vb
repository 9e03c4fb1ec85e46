' Talks to a field device over either a TCP socket or a serial port, chosen per call by
' ipdata.isSerial. Each public starter stores its inputs in fields, aborts the current worker
' thread and starts a new worker for the socket or the serial path. Workers send ASCII commands
' (BASL, KUR1 to KUR5, FILES, SAG1 or SAG2), collect the reply bytes and then either parse fixed
' columns into pemliminfo or hand the bytes on. Each worker reports through one of the events, and
' results are left in pemliminfo, files and rawbytes. The socket path shares tcpsocket, connected
' and denemesayisi between calls, while the serial path shares sp and isseriportopen.
Imports System.Net.Sockets
Imports System.IO.Ports
Imports System.Threading

Public Class velrerix_lim_2015_1_Samandirali
    Implements IDisposable
    ''' <summary>
    ''' Workers raise these events on their own thread, so handlers run off the caller's thread.
    ''' Each worker's outer Catch raises its event with a second True argument. Success paths pass
    ''' only the time.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi)
    Public Event EventLimnigrafFiles(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Holds the decoded text of the last FILES reply. It is assigned before EventLimnigrafFiles is
    ''' raised, so handlers can read it from the sender.
    ''' </summary>
    Public files As String
    ''' <summary>
    ''' Only socketbagla sets this flag. The socket workers call socketbagla again whenever it is
    ''' False.
    ''' </summary>
    Dim connected As Boolean = False
    Dim tcpsocket As Socket
    ''' <summary>
    ''' Counts socket requests still waiting for a reply. It goes up before a reply is awaited and
    ''' down only after success, and socketbagla resets it to 0. When a reply fails it stays raised,
    ''' and once it exceeds 2 the next worker or catch block rebuilds the socket.
    ''' </summary>
    Dim denemesayisi As Integer = 0
    ''' <summary>
    ''' The read workers fill this object, and the Kur workers read it to build their settings
    ''' commands. Callers must therefore fill it before starting Lim_Bilgileri_Kur.
    ''' </summary>
    Public pemliminfo As New velrerix_lim_data_info
    Public ipdata As New Ip_Data_Type
    ''' <summary>
    ''' Copied from the Lim_Sagim_Yap_Yeni arguments so the worker thread can read them. They are
    ''' echoed back in the SagimEventTipi the worker raises.
    ''' </summary>
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    ''' <summary>
    ''' Set by Lim_Bilgileri_Kur5 and padded into the KUR5 command by the worker.
    ''' </summary>
    Dim serialno As String
    Dim baudh As String
    ''' <summary>
    ''' Holds every byte after the "-DATA-" marker of the last info reply. A reply without the
    ''' marker leaves the previous content in place.
    ''' </summary>
    Public rawbytes() As Byte = Nothing
    Dim netstream As NetworkStream
    ''' <summary>
    ''' The single worker slot. Each starter aborts whatever thread is stored here before replacing
    ''' it.
    ''' </summary>
    Dim thisthread As Threading.Thread
    Dim filesroot As String = ""
    ''' <summary>
    ''' _Lim_Bilgileri_Al flips this flag once before sending and once after the read. A completed
    ''' call therefore leaves it unchanged, and the next BASL command ends the same way. An
    ''' exception between the two flips leaves it inverted, so the next command's CRLF choice
    ''' changes.
    ''' </summary>
    Dim yazdialdi As Boolean = False
    Dim sp As SerialPort = Nothing
    ''' <summary>
    ''' Becomes True only after the device answers "OK" to ^BIL in SeriPortAc. While it is True,
    ''' SeriPortAc reuses the open port without probing again.
    ''' </summary>
    Public isseriportopen As Boolean = False


    ''' <summary>
    ''' Only stores the connection settings. No socket or port is opened until a starter runs a
    ''' worker.
    ''' </summary>
    Public Sub New(_ipdata As Ip_Data_Type)
        MyBase.New()
        ipdata = _ipdata
    End Sub
    ''' <summary>
    ''' Starts the read of the device's settings and measurements. The result arrives through
    ''' EventLimnigrafBilgileriniAlindi and is stored in pemliminfo.
    ''' </summary>
    Public Sub Lim_Bilgileri_Al()
        ' On the first call thisthread is Nothing and Abort throws, and the empty Catch lets the
        ' starter carry on. The same pattern appears in every starter.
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
    ''' Lists files under the given root. The text arrives in files when EventLimnigrafFiles is
    ''' raised.
    ''' </summary>
    Public Sub Lim_Dosyalari_Al(ByVal str As String)
        Try
            ' filesroot is assigned before Abort inside the Try, so it is set even when Abort
            ' throws.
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
    ''' Sends the serial number and baud text with a KUR5 command. Both are stored before the worker
    ''' starts because the worker takes no parameters.
    ''' </summary>
    Public Sub Lim_Bilgileri_Kur5(ByVal _serino As String, _baudh As String)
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
    ''' Writes the settings currently held in pemliminfo to the device. Completion is reported
    ''' through EventLimnigrafKuruldu.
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
    ''' Starts a data download. An empty ds does not start a worker: EventLimnigrafYaniSagimBitti2
    ''' is raised at once on the caller's thread with basbilgiler "nop", the current rawbytes and
    ''' the given times, and the second argument is False.
    ''' </summary>
    Public Sub Lim_Sagim_Yap_Yeni(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)
        If ds = "" Then
            Dim ev As New SagimEventTipi(Now, False)
            ev.basbilgiler = "nop"
            ev.bytes = rawbytes
            ev.bassat = bsaat
            ev.bitsat = bitsaat
            ev.dk = dk
            ev.ds = ds
            ev.tar = _tar
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, ev)
            Exit Sub
        End If
        ' The worker reads these fields, not the arguments, so a later call overwrites them for
        ' any worker that has not read them yet.
        sagimds = ds
        sagimbassaat = bsaat
        sagimbitsaat = bitsaat
        sagimdk = dk
        tar = _tar
        ' Like the other starters, the running worker is aborted so that only one uses the socket.
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New Threading.Thread(AddressOf SeriPort_SagimYap)
        Else
            thisthread = New Threading.Thread(AddressOf _Lim_Sagim_Yap_Yeni)
        End If
        thisthread.Start()
    End Sub

    ''' <summary>
    ''' Converts one character to one byte, so codes 0 to 255 pass through unchanged: "AB" plus CRLF
    ''' gives 65, 66, 13, 10. Convert.ToByte throws for a character above 255. An empty string skips
    ''' the loop and returns Nothing. The array grows by one element per character.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim dt() As Byte = Nothing
        For t = 0 To str.Length - 1
            ReDim Preserve dt(t)
            dt(t) = Convert.ToByte(str(t))
        Next
        Return dt
    End Function
    ''' <summary>
    ''' The reverse mapping turns each byte into the Char with the same code, so all 256 values
    ''' round-trip. A Nothing array throws, and a worker that received no bytes ends in its error
    ''' catch this way.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim str As String = ""
        For t = 0 To dt.Length - 1
            str += Convert.ToChar(dt(t))
        Next
        Return str
    End Function

    ''' <summary>
    ''' Replaces any existing socket with a new IPv4 TCP socket and connects it to ipdata.ip and
    ''' ipdata.port. Any failure leaves connected False without raising anything, and the caller
    ''' checks connected next.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim log As String = ""
            ' The failure count is reset even when the connect attempt then fails.
            denemesayisi = 0
            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            tcpsocket.Connect(ipdata.ip, ipdata.port)
            ' A Receive that waits 12 seconds without data throws a SocketException. The read
            ' loops depend on this to end.
            tcpsocket.ReceiveTimeout = 12000
            log += "Socket Bağlandı." + vbNewLine
            ' NoDelay sends short commands at once instead of batching them.
            tcpsocket.NoDelay = True
            connected = True
        Catch ex As Exception
            connected = False
        End Try


    End Sub
    ''' <summary>
    ''' Builds a fixed-width field of ln characters, and numeric arguments are converted to text on
    ''' the way in. With bl True the padding goes on the left: its first character is d and the rest
    ''' are s, so "123" with s "0", d "1" and ln 10 gives "1000000123". With bl False, s is appended
    ''' on the right, so "AB" becomes "AB" plus eight spaces.
    ''' </summary>
    Public Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal d As String, ByVal ln As Integer) As String
        Dim ss As String = ""
        If str.Length < ln Then
            If bl = True Then
                ' If d is longer than one character, the result grows past ln by the extra length.
                For i = 0 To ln - str.Length - 1
                    If i = 0 Then
                        ss += d
                    Else
                        ss += s
                    End If
                Next
                ss += str
            Else
                ss += str
                For i = 0 To ln - str.Length - 1
                    ss += s
                Next
            End If
        Else
            ' Text already ln characters or longer is cut to its first ln characters, and d is not
            ' used.
            ss = str.Substring(0, ln)
        End If

        Return ss
    End Function

    ''' <summary>
    ''' Sends FILES: plus filesroot and gathers the reply until the peer closes or a Receive throws.
    ''' </summary>
    Private Sub _Lim_dolsyalari_al()
        Try
            ' The socket is rebuilt only when it is down or more than two earlier requests failed.
            ' Otherwise the existing connection is reused.
            If (connected = False Or denemesayisi > 2) Then

                socketbagla()
            End If
            If connected = True Then

                Thread.Sleep(1000)
                Dim istekbytes() As Byte = Text.Encoding.ASCII.GetBytes("FILES:" + filesroot)
                ' by(1024) declares 1025 elements, so the first Receive can return up to 1025
                ' bytes.
                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0

                ' The Send is run through the application dispatcher with Invoke, which blocks
                ' this worker until the UI thread has executed it.
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                tcpsocket.Send(istekbytes, SocketFlags.None)
                                                            End Sub))
                denemesayisi += 1
                Dim bytes() As Byte = Nothing
                Dim pt As Integer
                tcpsocket.ReceiveTimeout = 12000
                While True
                    Try
                        ' A timeout is caught here and treated as the end of the reply. This list
                        ' therefore completes only after 12 seconds of silence, unless the device
                        ' closes the connection first.
                        uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                    Catch ex As Exception
                        Exit While
                    End Try
                    If uzunluk <= 0 Then
                        Exit While
                    End If
                    If bytes Is Nothing Then
                        pt = 0
                    Else
                        pt = bytes.Length
                    End If
                    ' by is shrunk to the chunk length and is not reset. Each later Receive
                    ' therefore asks for at most as many bytes as the previous one returned.
                    Array.Resize(by, uzunluk)
                    Array.Resize(bytes, pt + uzunluk)
                    by.CopyTo(bytes, pt)
                End While
                ' If no chunk arrived, bytes is Nothing, the conversion throws, and the catch
                ' below raises the error event.
                by = bytes
                files = ConvertBytetoString(by)
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now))
                denemesayisi -= 1

            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True))
            End If
        Catch ex As Exception
            ' The socket is closed and reconnected only after repeated failures, but the error
            ' event is raised on every exception.
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True))
        End Try
    End Sub
    ''' <summary>
    ''' Builds KUR5: plus the serial number zero-padded to 10, the baud text zero-padded to 9 and a
    ''' fixed tail, for example "1234" becomes "0000001234". One Receive is awaited and the reply is
    ''' not inspected, so any reply without an exception counts as success.
    ''' </summary>
    Private Sub ip_Lim_Kur5()
        Try
            If (connected = False Or denemesayisi > 2) Then
                socketbagla()
            End If
            If connected = True Then

                Thread.Sleep(1000)
                Dim yazi As String = "KUR5:" + yaziolustur(serialno, "0", True, "0", 10) + yaziolustur(baudh, "0", True, "0", 9) + "010014720561000120000          #" + vbNewLine
                Dim ln As Integer = yazi.Length
                Dim istekbytes() As Byte = Text.Encoding.ASCII.GetBytes(yazi)
                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                ' The send is skipped when the socket has dropped,
                                                                ' and the Receive that follows then throws into the
                                                                ' catch.
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istekbytes)
                                                                End If
                                                            End Sub))

                denemesayisi += 1
                uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                Array.Resize(by, uzunluk)
                Dim cevap As String = ConvertBytetoString(by)

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
        End Try


    End Sub


    ''' <summary>
    ''' Serialises pemliminfo into one string and sends it in three parts, KUR2, KUR3 and KUR4, each
    ''' ending in "#". The worker waits for one reply after each part, and no reply is inspected.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Kur()
        Try
            If (connected = False Or denemesayisi > 2) Then
                socketbagla()
            End If

            If connected = True Then

                Thread.Sleep(1000)
                Dim yazi As String = ""
                ' The layout is a 10-character date, "-", the culture's long time, "-", seven
                ' space-padded 10-character text fields, five zero-padded 10-character numeric
                ' fields and ten spaces. With an 8-character time that totals 150 characters.
                yazi += yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10)
                yazi += "-" + pemliminfo.LimDate.ToLongTimeString + "-"

                yazi += yaziolustur(pemliminfo.StationNo, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.StationName, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.WaterName, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.Bolge, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.Apn, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.TelNo, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10)

                ' Numeric fields are padded with d "1" first, so an Esel of 250 becomes
                ' "1000000250".
                yazi += yaziolustur(pemliminfo.Esel, "0", True, "1", 10)
                yazi += yaziolustur(pemliminfo.Kot, "0", True, "1", 10)

                yazi += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10)

                yazi += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10)

                ' Here the leading pad character is RecordInterval instead of a fixed digit. A
                ' RecordInterval longer than one character lengthens the string and shifts the
                ' later splits.
                yazi += yaziolustur(pemliminfo.Smsgondermezamani.Trim, "0", True, pemliminfo.RecordInterval, 10)
                yazi += "          "

                Dim ln As Integer = yazi.Length
                ' KUR2 carries characters 0 to 49, KUR3 carries 50 to 99 and KUR4 carries the
                ' rest. A string shorter than 100 characters makes Substring throw, and the error
                ' event is raised.
                Dim kur2 As String = yazi.Substring(0, 50)
                Dim kur3 As String = yazi.Substring(50, 50)
                ln = kur3.Length
                Dim kur4 As String = yazi.Substring(100)
                ln = kur4.Length
                Dim mre As New ManualResetEvent(False)
                Dim istekbytes() As Byte = Text.Encoding.ASCII.GetBytes("KUR2:" + kur2 + "#")
                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istekbytes)
                                                                End If
                                                            End Sub))
                ' The counter rises once for all three exchanges and falls once at the end. A
                ' failure anywhere leaves it raised.
                denemesayisi += 1
                uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                Array.Resize(by, uzunluk)
                Dim cevap As String = ConvertBytetoString(by)

                ReDim by(1024)
                istekbytes = Text.Encoding.ASCII.GetBytes("KUR3:" + kur3 + "#")
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istekbytes)
                                                                End If
                                                            End Sub))

                uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                Array.Resize(by, uzunluk)
                cevap = ConvertBytetoString(by)
                ReDim by(1024)
                istekbytes = Text.Encoding.ASCII.GetBytes("KUR4:" + kur4 + "#")
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(istekbytes)
                                                                End If
                                                            End Sub))
                uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                Array.Resize(by, uzunluk)
                cevap = ConvertBytetoString(by)

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now))
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If

            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
        End Try


    End Sub

    ''' <summary>
    ''' Requests the device header and its stored records with BASL, then decodes the fixed-layout
    ''' header into pemliminfo. The bytes after the "-DATA-" marker are kept in rawbytes.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Al()
        Try


            If (connected = False Or denemesayisi > 2) Then
                socketbagla()
            End If
            If connected = True Then
                Thread.Sleep(1000)

                Dim minread As Integer = 0
                Dim yazi As String = ""

                Dim dt() As Byte
                ' Only the listed intervals are mapped. Any other value gives the command "BASL:0"
                ' and a minread of 0, so the read stops after the first chunk.
                Select Case ipdata.otokayitsiklik
                    ' Each interval maps to a one-digit code and an expected byte count. For
                    ' example "15" gives "BASL:40" and minread 340.
                    Case "1"
                        yazi = "1"
                        minread = 3000
                    Case "5"
                        yazi = "2"
                        minread = 700
                    Case "10"
                        yazi = "3"
                        minread = 430
                    Case "15"
                        yazi = "4"
                        minread = 340
                    Case "30"
                        yazi = "5"
                        minread = 240
                    Case "60"
                        yazi = "6"
                        minread = 170
                End Select
                ' Interval "1" is set explicitly to "BASL:10" with minread 3000, which is the same
                ' text and count the mapping above produces.
                If yazi = "1" Then
                    yazi = "BASL:10"
                    minread = 3000
                Else
                    yazi = "BASL:" + yazi + "0"
                End If

                If yazdialdi = False Then
                    dt = ConvertStringtoByte(yazi + vbCrLf)
                Else
                    dt = ConvertStringtoByte(yazi)
                End If
                yazdialdi = Not yazdialdi

                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0
                ' Unlike the other socket workers, this one sends directly on the worker thread,
                ' not through the dispatcher.
                If tcpsocket.Connected = True Then
                    tcpsocket.Send(dt)
                End If

                denemesayisi += 1
                Dim bytes() As Byte = Nothing
                Dim pt As Integer
                ' The read stops once at least minread bytes have arrived or the peer closes. A
                ' Receive that waits longer than the socket's ReceiveTimeout throws.
                While True
                    ' This Receive is not wrapped, so a timeout before minread bytes have arrived
                    ' goes straight to the outer catch, and denemesayisi stays raised.
                    uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                    If uzunluk <= 0 Then
                        Exit While
                    End If
                    If bytes Is Nothing Then
                        pt = 0
                    Else
                        pt = bytes.Length
                    End If
                    Array.Resize(by, uzunluk)
                    Array.Resize(bytes, pt + uzunluk)
                    by.CopyTo(bytes, pt)
                    If minread <= bytes.Length Then
                        Exit While
                    End If
                End While
                by = bytes
                yazdialdi = Not yazdialdi


                Dim cevap As String = ConvertBytetoString(by)
                Dim baslik As String = ""
                ' The six-character marker splits the reply. If it sits at index 150 of a
                ' 3000-byte reply, rawbytes gets the 2844 bytes from index 156 on and the header
                ' is the text before it.
                Dim index As Integer = cevap.IndexOf("-DATA-")
                If index <> -1 Then
                    Array.Resize(rawbytes, by.Length - (index + 6))
                    Array.Copy(by, index + 6, rawbytes, 0, rawbytes.Length)

                    baslik = cevap.Substring(0, index)
                Else
                    ' Without the marker the header ends at "-OK". A reply with neither gives
                    ' Substring(0, -1), which throws into the outer catch.
                    baslik = cevap.Substring(0, cevap.IndexOf("-OK"))
                End If

                ' Text fields are 10 characters wide with one separator character, starting at
                ' columns 0, 11, 22 and so on up to 66. The date sits at column 77 as
                ' day/month/year and the time at column 88 as hh:mm:ss.
                pemliminfo.StationNo = cevap.Substring(0, 10).Trim
                pemliminfo.StationName = cevap.Substring(11, 10).Trim
                pemliminfo.WaterName = cevap.Substring(22, 10).Trim
                pemliminfo.Bolge = cevap.Substring(33, 10).Trim
                pemliminfo.Apn = cevap.Substring(44, 10).Trim
                pemliminfo.TelNo = cevap.Substring(55, 10).Trim
                pemliminfo.TelNo2 = cevap.Substring(66, 10).Trim
                Dim str As String = cevap.Substring(77, 10).Trim
                Dim zaman() As String = cevap.Substring(88, 8).Split(":")
                Try
                    Try
                        ' The string parts are converted to integers implicitly, so split indexes
                        ' 2, 1 and 0 supply year, month and day.
                        pemliminfo.LimDate = New DateTime(str.Split("/")(2), str.Split("/")(1), str.Split("/")(0), zaman(0), zaman(1), zaman(2))
                    Catch ex As Exception
                        ' An unreadable date keeps the time on day one of year one, and the header
                        ' is logged. An unreadable time throws again, and the outer parse catch
                        ' handles it.
                        pemliminfo.LimDate = New DateTime(1, 1, 1, zaman(0), zaman(1), zaman(2))
                        genel.errlogadd(ipdata.ip + " datasi : ###" + baslik + "### hata : " + ex.ToString)
                    End Try
                    ' The last ':' is normally the one inside the time at column 93. Adding 4
                    ' skips the seconds and a separator, so values start at column 97. A negative
                    ' value splits into an empty entry followed by its digits, so "12--5" becomes
                    ' "12", "", "5".
                    Dim degerler() As String = baslik.Substring(baslik.LastIndexOf(":") + 4).Split("-")
                    Dim i As Integer = 0
                    ' An empty entry means the value was negative: the next entry is taken with
                    ' "-" in front and i moves past both entries. Each value below follows the
                    ' same rule.
                    If degerler(i).Trim <> "" Then
                        pemliminfo.SuSicakligi = degerler(i).Trim
                        i += 1
                    Else
                        pemliminfo.SuSicakligi = "-" + degerler(i + 1).Trim
                        i += 2

                    End If
                    Try

                        ' A reading above 128 is taken as an 8-bit two's complement value, so 250
                        ' becomes "-6". A value that cannot be compared as a number is left as
                        ' read because the empty Catch swallows the error.
                        If pemliminfo.SuSicakligi > 128 Then
                            pemliminfo.SuSicakligi = "-" + CStr(256 - pemliminfo.SuSicakligi)
                        End If
                    Catch ex As Exception

                    End Try

                    If degerler(i).Trim <> "" Then
                        pemliminfo.HavaSicakligi = degerler(i).Trim
                        i += 1
                    Else
                        pemliminfo.HavaSicakligi = "-" + degerler(i + 1).Trim
                        i += 2
                    End If
                    Try

                        If pemliminfo.HavaSicakligi > 128 Then
                            pemliminfo.HavaSicakligi = "-" + CStr(256 - pemliminfo.HavaSicakligi)
                        End If
                    Catch ex As Exception

                    End Try

                    If degerler(i).Trim <> "" Then
                        pemliminfo.Aku = degerler(i).Trim
                        i += 1
                    Else
                        pemliminfo.Aku = "-" + degerler(i + 1).Trim
                        i += 2
                    End If
                    If degerler(i).Trim <> "" Then
                        pemliminfo.Smsgondermezamani = degerler(i).Trim
                        i += 1
                    Else
                        pemliminfo.Smsgondermezamani = "-" + degerler(i + 1).Trim
                        i += 2
                    End If

                    If degerler(i).Trim <> "" Then
                        pemliminfo.Esel = CSng(degerler(i).Trim)
                        i += 1
                    Else
                        pemliminfo.Esel = CSng("-" + degerler(i + 1).Trim)
                        i += 2
                    End If
                    If degerler(i).Trim <> "" Then
                        pemliminfo.Kot = CSng(degerler(i).Trim)
                        i += 1
                    Else
                        pemliminfo.Kot = CSng("-" + degerler(i + 1).Trim)
                        i += 2
                    End If
                    If degerler(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMax = CDbl(degerler(i).Trim)
                        i += 1
                    Else
                        pemliminfo.AlarmLevelMax = CDbl("-" + degerler(i + 1).Trim)
                        i += 2
                    End If
                    If degerler(i).Trim <> "" Then
                        pemliminfo.AlarmLevelMin = CDbl(degerler(i).Trim)
                        i += 1
                    Else
                        pemliminfo.AlarmLevelMin = CDbl("-" + degerler(i + 1).Trim)
                        i += 2
                    End If
                    If degerler(i).Trim <> "" Then
                        pemliminfo.SerialNo = degerler(i).Trim
                        i += 1
                    Else
                        pemliminfo.SerialNo = "-" + degerler(i + 1).Trim
                        i += 2
                    End If

                    ' Level combines the two readings in hundredths: an Esel of 250 and a Kot of
                    ' 1200 give 14.5.
                    pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100.0!

                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now))
                Catch ex As Exception
                    genel.errlogadd(ipdata.ip + " datasi : ###" + baslik + "### hata : " + ex.ToString)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
                End Try

                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
            End If

        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If

            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
        End Try
    End Sub
    ''' <summary>
    ''' Reconnects unconditionally, sends SAG2 with the tagged ds, start, end and minute values, and
    ''' takes a single Receive of up to 1025 bytes. The outcome is reported through
    ''' EventLimnigrafYaniSagimBitti.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try

            Thread.Sleep(5000)
            socketbagla()
            If connected = True Then
                Thread.Sleep(1000)

                Thread.Sleep(5000)
                Dim dt() As Byte = ConvertStringtoByte("SAG2:<ds>" + sagimds + "<ds><ba>" + sagimbassaat + "<ba><bi>" + sagimbitsaat + "<bi><d>" + sagimdk + "<d>" + " " + vbCrLf)
                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0

                If tcpsocket.Connected = True Then
                    tcpsocket.Send(dt)
                End If
                denemesayisi += 1
                uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)

                Array.Resize(by, uzunluk)

                ' With an empty ds the whole reply is passed on as both text and bytes, with no
                ' header split.
                If sagimds = "" Then
                    Dim ev As New SagimEventTipi(Now, False)

                    ev.basbilgiler = ConvertBytetoString(by)
                    ev.bytes = by
                    ev.bassat = sagimbassaat
                    ev.bitsat = sagimbitsaat
                    ev.dk = sagimdk
                    ev.ds = sagimds
                    ev.tar = tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, ev)
                Else

                    Dim ev As New SagimEventTipi(Now, False)
                    ' A reply shorter than 25 bytes raises the error event, with the reply text as
                    ' the third constructor argument.
                    If by.Length < 25 Then
                        ev.basbilgiler = System.Text.Encoding.ASCII.GetString(by)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, ev.basbilgiler))
                    End If
                    ' Upper bound by.Length - 27 gives by.Length - 26 elements, so a 300-byte
                    ' reply leaves 274 data bytes starting at index 26.
                    Dim sagimbytes(by.Length - 27) As Byte
                    ev.basbilgiler = System.Text.Encoding.ASCII.GetString(by, 0, 25)
                    Array.Copy(by, 26, sagimbytes, 0, sagimbytes.Length)
                    Dim onizleme As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                    Dim cevap As String = ConvertBytetoString(by)

                    ev.bytes = sagimbytes
                    ev.bassat = sagimbassaat
                    ev.bitsat = sagimbitsaat
                    ev.dk = sagimdk
                    ev.ds = sagimds
                    ev.tar = tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, ev)

                End If
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If

            RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True))
        End Try


    End Sub

    ''' <summary>
    ''' Waits six seconds in total after connecting, then sends SAG1 with the minute code and ds and
    ''' reads until minread bytes have arrived. The 25-byte header and the data bytes are reported
    ''' through EventLimnigrafYaniSagimBitti2.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap_Yeni()
        Try

            Thread.Sleep(5000)
            If (connected = False Or denemesayisi > 2) Then

                socketbagla()
            End If
            If connected = True Then
                Thread.Sleep(1000)
                Thread.Sleep(5000)

                Dim minread As Integer = 0
                Dim deger As String = ""
                ' Only the listed minute values are mapped. Any other value sends "SAG1:" plus ds
                ' with minread 0, so the read ends after the first chunk.
                Select Case sagimdk
                    ' The code and byte count come from the minute value. For example, sagimdk
                    ' "15" with ds "X" sends "SAG1:4X" plus CRLF and waits for 210 bytes.
                    Case "1"
                        deger = "1"
                        minread = 2880
                    Case "5"
                        deger = "2"
                        minread = 590
                    Case "10"
                        deger = "3"
                        minread = 300
                    Case "15"
                        deger = "4"
                        minread = 210
                    Case "30"
                        deger = "5"
                        minread = 116
                    Case "60"
                        deger = "6"
                        minread = 40
                End Select
                Dim dt() As Byte
                If deger = "1" Then
                    dt = ConvertStringtoByte("SAG1:1" + sagimds + vbCrLf)
                Else
                    dt = ConvertStringtoByte("SAG1:" + deger + sagimds + vbCrLf)
                End If

                Dim by(1024) As Byte
                Dim uzunluk As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                                If tcpsocket.Connected = True Then
                                                                    tcpsocket.Send(dt)
                                                                End If
                                                            End Sub))
                denemesayisi += 1
                Dim bytes() As Byte = Nothing
                Dim pt As Integer
                While True
                    ' An unwrapped Receive lets a 12-second timeout before minread go to the
                    ' catch, which raises the error event and leaves denemesayisi raised.
                    uzunluk = tcpsocket.Receive(by, by.Length, SocketFlags.None)
                    If uzunluk <= 0 Then
                        Exit While
                    End If
                    If bytes Is Nothing Then
                        pt = 0
                    Else
                        pt = bytes.Length
                    End If
                    Array.Resize(by, uzunluk)
                    Array.Resize(bytes, pt + uzunluk)
                    by.CopyTo(bytes, pt)

                    If minread <= bytes.Length Then
                        Exit While
                    End If
                End While
                by = bytes

                Dim ev As New SagimEventTipi(Now, False)
                If by.Length < 25 Then
                    ev.basbilgiler = System.Text.Encoding.ASCII.GetString(by)
                    ' The short-reply error event is raised on EventLimnigrafYaniSagimBitti2, with
                    ' the received text as its third argument.
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, ev.basbilgiler))
                End If
                ' Reply layout: the first 25 bytes are the header text and byte 25 is skipped. sagimbytes
                ' gets every byte from index 26 to the end, so a 100-byte reply gives a 74-byte
                ' sagimbytes.
                Dim sagimbytes(by.Length - 27) As Byte
                ev.basbilgiler = System.Text.Encoding.ASCII.GetString(by, 0, 25)
                Array.Copy(by, 26, sagimbytes, 0, sagimbytes.Length)
                Dim onizleme As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                Dim cevap As String = ConvertBytetoString(by)

                ev.bytes = sagimbytes
                ev.bassat = sagimbassaat
                ev.bitsat = sagimbitsaat
                ev.dk = sagimdk
                ev.ds = sagimds
                ev.tar = tar
                denemesayisi -= 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, ev)
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex1 As Exception

                End Try
                socketbagla()
            End If

            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True))
        End Try


    End Sub
    ''' <summary>
    ''' Closes and disposes the port only when it is open. isseriportopen is cleared only in that
    ''' case, and the function sets no return value, so callers always get False.
    ''' </summary>
    Public Function SeriPortKapat() As Boolean
        If sp Is Nothing Then

        Else
            If sp.IsOpen = True Then
                isseriportopen = False
                sp.Close()
                sp.Dispose()
            End If
        End If

    End Function
    ''' <summary>
    ''' Opens the port at 9600 baud, 8 data bits, no parity and one stop bit, with DTR on, then
    ''' sends ^BIL and polls for an "OK" reply. When the flag is already set, it returns True
    ''' without touching the port.
    ''' </summary>
    Public Function SeriPortAc() As Boolean
        If isseriportopen = False Then
            Try
                sp = New SerialPort
                sp.PortName = ipdata.SerialPortName
                sp.BaudRate = 9600
                sp.Handshake = Handshake.None
                sp.Parity = Parity.None
                sp.DataBits = 8
                sp.StopBits = StopBits.One
                ' The 200 ms read timeout is what ends the serial read loops: a Read that gets
                ' nothing for 200 ms throws, and the loops take that as the end of the reply.
                sp.ReadTimeout = 200
                sp.WriteTimeout = 50
                sp.DtrEnable = True
                sp.Open()
                Dim komut As String = "^BIL" + vbCrLf
                sp.Write(komut)
                ' Polls 11 times at 100 ms intervals, about 1.1 seconds in all. Each ReadExisting
                ' result is checked on its own, so an "OK" that arrives split across two polls is
                ' not recognised.
                For i = 0 To 10
                    Thread.Sleep(100)
                    Dim cevap As String = sp.ReadExisting
                    If cevap.Count >= 2 Then
                        If cevap.Substring(0, 2) = "OK" Then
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
        ' A port left open after a failed probe is closed so the next attempt can open it again.
        If isseriportopen = False Then
            If sp.IsOpen = True Then
                sp.Close()
            End If
        End If

        Return isseriportopen
    End Function


    ''' <summary>
    ''' Has the shape of a WPF routed click handler. It sends "BASL:1" and reads until a Read times
    ''' out or returns nothing.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If SeriPortAc() = True Then
            sp.Write("BASL:1" + vbCrLf)
            Dim bytes() As Byte = Nothing

            While True
                Dim buf(4096) As Byte
                Dim rsize As Integer = 0
                Try
                    rsize = sp.Read(buf, 0, buf.Length)
                Catch ex As Exception
                    rsize = 0
                End Try
                If rsize = 0 Then Exit While
                Dim pt As Integer
                If bytes Is Nothing Then
                    pt = 0
                Else
                    pt = bytes.Length
                End If
                Array.Resize(buf, rsize)
                Array.Resize(bytes, pt + rsize)
                buf.CopyTo(bytes, pt)
            End While
            Dim cevap As String = ConvertBytetoString(bytes)
            Dim index As Integer = 0
            index = 1
        End If

    End Sub
    ''' <summary>
    ''' Serial form of KUR5 with the same command text. After 200 ms it reads whatever has arrived
    ''' and reports success without inspecting the reply.
    ''' </summary>
    Private Sub SeriPort_LimKur5()
        Try

            If SeriPortAc() = True Then
                Thread.Sleep(1000)
                Dim yazi As String = "KUR5:" + yaziolustur(serialno, "0", True, "0", 10) + yaziolustur(baudh, "0", True, "0", 9) + "010014720561000120000          #" + vbNewLine
                Dim ln As Integer = yazi.Length
                sp.Write(yazi)
                Thread.Sleep(200)
                Dim cevap As String = sp.ReadExisting
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
        End Try
    End Sub
    ''' <summary>
    ''' Sends the whole settings string as one KUR1 command ending in "#" and CRLF, with a
    ''' four-space tail instead of ten, and does not split it into parts.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniKur()
        Try

            If SeriPortAc() = True Then
                Thread.Sleep(1000)
                Dim yazi As String = ""
                yazi += yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10)
                yazi += "-" + pemliminfo.LimDate.ToLongTimeString + "-"
                yazi += yaziolustur(pemliminfo.StationNo, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.StationName, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.WaterName, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.Bolge, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.Apn, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.TelNo, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10)
                yazi += yaziolustur(pemliminfo.Esel, "0", True, "1", 10)
                yazi += yaziolustur(pemliminfo.Kot, "0", True, "1", 10)

                yazi += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10)

                yazi += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10)

                yazi += yaziolustur(pemliminfo.Smsgondermezamani.Trim, "0", True, pemliminfo.RecordInterval, 10)
                yazi += "    "


                Dim ln As Integer = yazi.Length
                sp.Write("KUR1:" + yazi + "#" + vbCrLf)
                Thread.Sleep(200)
                Dim cevap As String = sp.ReadExisting
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True))
        End Try

    End Sub
    ''' <summary>
    ''' The serial read always sends "BASL:1", whatever the interval, and collects chunks until 200
    ''' ms pass with no data.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniAl()
        Try


            If SeriPortAc() = True Then
                Thread.Sleep(1000)

                Dim minread As Integer = 0
                minread = 3000

                Dim uzunluk As Integer = 0
                sp.Write("BASL:1" + vbCrLf)
                Dim bytes() As Byte = Nothing
                Thread.Sleep(100)
                While True
                    Dim buf(4096) As Byte
                    Dim rsize As Integer = 0
                    Try
                        rsize = sp.Read(buf, 0, buf.Length)
                    Catch ex As Exception
                        rsize = 0
                    End Try
                    If rsize = 0 Then Exit While
                    Dim pt As Integer
                    If bytes Is Nothing Then
                        pt = 0
                    Else
                        pt = bytes.Length
                    End If
                    Array.Resize(buf, rsize)
                    Array.Resize(bytes, pt + rsize)
                    buf.CopyTo(bytes, pt)


                End While
                Dim cevap As String = ConvertBytetoString(bytes)
                Dim baslik As String = ""
                Dim index As Integer = cevap.IndexOf("-DATA-")
                ' Without the marker, baslik stays empty and rawbytes keeps its previous content.
                If index <> -1 Then
                    Array.Resize(rawbytes, bytes.Length - (index + 6))
                    Array.Copy(bytes, index + 6, rawbytes, 0, rawbytes.Length)
                    baslik = cevap.Substring(0, index)
                End If
                Dim degerler() As String = baslik.Split("-")
                pemliminfo.StationNo = cevap.Substring(0, 10).Trim
                pemliminfo.StationName = cevap.Substring(11, 10).Trim
                pemliminfo.WaterName = cevap.Substring(22, 10).Trim
                pemliminfo.Bolge = cevap.Substring(33, 10).Trim
                pemliminfo.Apn = cevap.Substring(44, 10).Trim
                pemliminfo.TelNo = cevap.Substring(55, 10).Trim
                pemliminfo.TelNo2 = cevap.Substring(66, 10).Trim
                Dim str As String = cevap.Substring(77, 10).Trim
                Dim zaman() As String = cevap.Substring(88, 8).Split(":")
                Try
                    Try
                        pemliminfo.LimDate = New DateTime(str.Split("/")(2), str.Split("/")(1), str.Split("/")(0), zaman(0), zaman(1), zaman(2))
                    Catch ex As Exception
                        pemliminfo.LimDate = New DateTime(1, 1, 1, zaman(0), zaman(1), zaman(2))
                        genel.errlogadd("Rs232 datasi : ###" + baslik + "### hata : " + ex.ToString)
                    End Try
                    ' Unlike the socket path, values come from fixed columns: water temperature at
                    ' 97, air temperature at 100, battery at 103 and the SMS time at 107.
                    pemliminfo.SuSicakligi = cevap.Substring(97, 2)
                    pemliminfo.HavaSicakligi = cevap.Substring(100, 2)
                    pemliminfo.Aku = cevap.Substring(103, 3)
                    pemliminfo.Smsgondermezamani = cevap.Substring(107, 2)

                    Dim eselstr As String = cevap.Substring(111, 5)
                    ' With a "-" at column 111 the five characters after it are read; the last is the
                    ' field's own trailing "-", which the conversion takes as the sign.
                    If cevap.Substring(111, 1) = "-" Then
                        pemliminfo.Esel = CSng(cevap.Substring(112, 5))
                    Else
                        pemliminfo.Esel = CSng(cevap.Substring(111, 5))
                    End If
                    ' Removing every "-" also drops any minus sign, so these values are stored as
                    ' non-negative. A field that is blank after removal keeps the previous value.
                    If cevap.Substring(117, 6).Replace("-", "").Trim <> "" Then
                        pemliminfo.Kot = CSng(cevap.Substring(117, 6).Replace("-", "").Trim)
                    End If
                    If cevap.Substring(124, 6).Replace("-", "").Trim <> "" Then
                        pemliminfo.AlarmLevelMax = CDbl(cevap.Substring(124, 6).Replace("-", "").Trim)
                    End If
                    If cevap.Substring(131, 6).Replace("-", "").Trim <> "" Then
                        pemliminfo.AlarmLevelMin = CDbl(cevap.Substring(131, 6).Replace("-", "").Trim)
                    End If
                    If cevap.Substring(138, 10).Replace("-", "").Trim <> "" Then
                        ' The emptiness check strips "-", but the stored serial number has only
                        ' its spaces removed.
                        pemliminfo.SerialNo = cevap.Substring(138, 10).Replace(" ", "").Trim
                    End If
                    pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100.0!
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now))
                Catch ex As Exception
                    genel.errlogadd("Serial Port Lim 2015 datasi : ###" + baslik + "### hata : " + ex.ToString)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
                End Try
            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True))
        End Try
    End Sub
    ''' <summary>
    ''' Sends FILES: plus the root and waits 2 seconds before and after the send. After each chunk
    ''' it sleeps 300 ms so more data can build up before the next 8193-byte Read.
    ''' </summary>
    Private Sub SeriPort_Lim_files_Al()
        Try


            If SeriPortAc() = True Then
                Thread.Sleep(2000)
                sp.Write("FILES:" + filesroot + vbCrLf)
                Dim uz As Integer = 0

                Dim bytes() As Byte = Nothing
                Thread.Sleep(2000)

                ' tmsayisi counts every read timeout in the whole transfer, not only consecutive
                ' ones. The loop ends after the third.
                Dim tmsayisi As Integer = 0
                While True
                    Dim buf(8192) As Byte
                    Dim rsize As Integer = 0
                    Try
                        rsize = sp.Read(buf, 0, buf.Length)
                    Catch ex As Exception
                        rsize = 0
                        tmsayisi += 1
                    End Try
                    If rsize = 0 Then
                        If tmsayisi > 2 Then Exit While
                    Else
                        Dim pt As Integer
                        If bytes Is Nothing Then
                            pt = 0
                        Else
                            pt = bytes.Length
                        End If
                        Array.Resize(buf, rsize)
                        Array.Resize(bytes, pt + rsize)
                        buf.CopyTo(bytes, pt)
                        Thread.Sleep(300)
                    End If


                End While
                ' If no byte arrived, bytes is Nothing, the conversion throws, and the error event
                ' is raised.
                Dim cevap As String = ConvertBytetoString(bytes)

                files = cevap
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now))
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True))
        End Try
    End Sub

    ''' <summary>
    ''' Serial form of the SAG1 download, using the same minute mapping and header split. Reading
    ''' ends after the fourth timeout and ignores minread, so with a 200 ms timeout the transfer
    ''' takes at least 0.8 seconds of silence to finish.
    ''' </summary>
    Private Sub SeriPort_SagimYap()
        Try


            If SeriPortAc() = True Then
                Thread.Sleep(1000)
                Dim bytes() As Byte
                Dim uzunluk As Integer

                Dim minread As Integer = 0
                Dim deger As String = ""
                Select Case sagimdk
                    Case "1"
                        deger = "1"
                        minread = 2880
                    Case "5"
                        deger = "2"
                        minread = 590
                    Case "10"
                        deger = "3"
                        minread = 300
                    Case "15"
                        deger = "4"
                        minread = 210
                    Case "30"
                        deger = "5"
                        minread = 116
                    Case "60"
                        deger = "6"
                        minread = 40
                End Select
                Dim dt() As Byte
                If deger = "1" Then
                    dt = ConvertStringtoByte("SAG1:1" + sagimds + vbCrLf)
                Else
                    dt = ConvertStringtoByte("SAG1:" + deger + sagimds + vbCrLf)
                End If


                sp.Write(dt, 0, dt.Count)
                uzunluk = 0
                Dim tmsayisi As Integer = 0
                bytes = Nothing
                Thread.Sleep(200)
                While True

                    Dim buf(4096) As Byte
                    Dim rsize As Integer = 0
                    Try
                        rsize = sp.Read(buf, 0, buf.Length)
                    Catch ex As Exception
                        rsize = 0
                        tmsayisi += 1
                    End Try


                    If rsize = 0 Then
                        If tmsayisi > 3 Then Exit While
                    Else
                        Dim pt As Integer
                        If bytes Is Nothing Then
                            pt = 0
                        Else
                            pt = bytes.Length
                        End If
                        Array.Resize(buf, rsize)
                        Array.Resize(bytes, pt + rsize)
                        buf.CopyTo(bytes, pt)
                    End If
                End While
                Dim ev As New SagimEventTipi(Now, False)



                ' When nothing arrived, bytes is Nothing, this check throws, and the catch raises
                ' the error event.
                If bytes.Length < 25 Then
                    ev.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, ev.basbilgiler))
                End If
                Dim sagimbytes(bytes.Length - 27) As Byte
                ev.basbilgiler = System.Text.Encoding.ASCII.GetString(bytes, 0, 25)
                Array.Copy(bytes, 26, sagimbytes, 0, sagimbytes.Length)
                Dim onizleme As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                Dim cevap As String = ConvertBytetoString(bytes)

                ev.bytes = sagimbytes
                ev.bassat = sagimbassaat
                ev.bitsat = sagimbitsaat
                ev.dk = sagimdk
                ev.ds = sagimds
                ev.tar = tar
                denemesayisi -= 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, ev)


            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True))
        End Try
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Closes the port and the socket on every call, whatever disposedValue says, and ignores
        ' any exceptions. A worker thread that is still running is not stopped here.
        Try
            If Not sp Is Nothing Then
                If sp.IsOpen = True Then
                    sp.Close()
                End If
            End If
            If Not tcpsocket Is Nothing Then
                If tcpsocket.Connected = True Then
                    tcpsocket.Close()
                End If
            End If
        Catch ex As Exception

        End Try

        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: Dispose(True) releases the connections, and SuppressFinalize skips
    ''' finalisation.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
