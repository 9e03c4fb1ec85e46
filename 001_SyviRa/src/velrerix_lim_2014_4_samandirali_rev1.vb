' Runs request/reply exchanges over TCP with the device at ipdata.ip and ipdata.port. Each public
' method stores its arguments in fields, requests an abort of the thread held in thisthread, and
' starts a new worker that runs the matching private routine. Each worker reconnects through
' socketbagla when needed, sends an ASCII command through the WPF application dispatcher, and
' reads the reply with Receive on the worker thread. It reports by raising an event whose flag
' argument is False on success and True on failure. Parsed results go into shared public fields
' such as pemliminfo, files and rawbytes, which handlers read after the event.
Imports System.Net.Sockets
Imports System.Threading
Public Class velrerix_lim_2014_4_samandirali_rev1
    Implements IDisposable

    ''' <summary>
    ''' Every event in this class except the synchronous one raised by Lim_Sagim_Yap_Yeni for an
    ''' empty ds is raised from a worker thread, so handlers run off the UI thread.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)

    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)

    Public Event EventLimnigrafYaniSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
        Public Event EventLimnigrafYaniSagimBitti2(ByVal sender As Object, ByVal e As SagimEventTipi)

    Public Event EventLimnigrafFiles(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Holds the raw reply text of the last FILES exchange; it is set just before
    ''' EventLimnigrafFiles reports success.
    ''' </summary>
    Public files As String
    ''' <summary>
    ''' Set only by socketbagla. A failed Receive does not clear it, so a later routine reuses the
    ''' same socket unless denemesayisi has climbed above 2.
    ''' </summary>
    Private connected As Boolean = False
    Private tcpsocket As Socket
    ''' <summary>
    ''' Each routine adds one after sending and subtracts one on success, so every exchange that
    ''' throws leaves it one higher. Once it exceeds 2, the next call reconnects, and socketbagla
    ''' sets it back to 0.
    ''' </summary>
    Private denemesayisi As Integer = 0

    ''' <summary>
    ''' Filled by _Lim_Bilgileri_Al and read field by field by _Lim_Bilgileri_Kur, so callers can
    ''' edit it between a read and a write.
    ''' </summary>
    Public pemliminfo As velrerix_lim_data_info = New velrerix_lim_data_info()
   Public ipdata As Ip_Data_Type = New Ip_Data_Type()

    ''' <summary>
    ''' sagimds, sagimbassaat, sagimbitsaat, sagimdk and tar are copied from the public Sagim
    ''' methods so that the worker thread can read them after the call returns.
    ''' </summary>
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    ''' <summary>
    ''' Receives the bytes that follow the "-DATA-" marker in the last _Lim_Bilgileri_Al reply. It
    ''' keeps its old value when a reply has no marker.
    ''' </summary>
    Public rawbytes() As Byte = Nothing
  
    Private netstream As NetworkStream
    Private thisthread As System.Threading.Thread
    ''' <summary>
    ''' Appended directly after "FILES:" in the command; Lim_Dosyalari_Al sets it.
    ''' </summary>
    Private filesroot As String = ""
    ''' <summary>
    ''' Flipped once before the send and again after the read, so a completed read returns it to its
    ''' prior value. If an exception falls between the two flips it stays flipped, and the next
    ''' request goes out without the trailing CRLF.
    ''' </summary>
    Private yazdialdi As Boolean = False
    ''' <summary>
    ''' Only stores the endpoint data; no connection is made until the first operation runs.
    ''' </summary>
    Sub New(ByVal _ipdata As Ip_Data_Type)
        ipdata = _ipdata
    End Sub
    Public Sub Lim_Bilgileri_Al()
        Try
            ' On the first call thisthread is Nothing and the exception is swallowed. Later calls
            ' ask the running operation to stop before its thread reference is replaced.
            thisthread.Abort()
        Catch ex As Exception
        End Try
        thisthread = New System.Threading.Thread(AddressOf _Lim_Bilgileri_Al)
        thisthread.Start()
    End Sub
    Public Sub Lim_Dosyalari_Al(ByVal str As String)
        Try
            ' Assigned before the Abort inside the same Try, so the new root is kept even when
            ' Abort throws.
            filesroot = str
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
    Public Sub Lim_Sagim_Yap_Yeni(ByVal ds As String, ByVal bsaat As String, ByVal bitsaat As String, ByVal dk As String, ByVal _tar As String)

        ' An empty ds skips the network entirely. The event is raised synchronously on the
        ' caller's thread with basbilgiler "nop", the rawbytes left by the last _Lim_Bilgileri_Al,
        ' and the flag False.
        If ds = "" Then
            Dim sagimevent As SagimEventTipi = New SagimEventTipi(Now, False, "", Nothing)
            sagimevent.basbilgiler = "nop"
            sagimevent.bytes = rawbytes
            sagimevent.bassat = bsaat
            sagimevent.bitsat = bitsaat
            sagimevent.dk = dk
            sagimevent.ds = ds
            sagimevent.tar = _tar
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, sagimevent)
        Else
            sagimds = ds
            sagimbassaat = bsaat
            sagimbitsaat = bitsaat
            sagimdk = dk
            tar = _tar
            Try
                thisthread.Abort()
            Catch ex As Exception
            End Try
            thisthread = New System.Threading.Thread(AddressOf _Lim_Sagim_Yap_Yeni)
            thisthread.Start()
        End If

    End Sub
    ''' <summary>
    ''' Unlike Lim_Sagim_Yap_Yeni there is no empty-ds shortcut, and its worker always opens a new
    ''' socket.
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
    ''' Maps each character to one byte with Convert.ToByte(Char), which throws OverflowException
    ''' for characters above 255. The array grows one element per character, and an empty string
    ''' returns Nothing.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim dt() As Byte = Nothing

        For a = 0 To str.Length - 1
            ReDim Preserve dt(a)
            dt(a) = Convert.ToByte(str(a))
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Each byte becomes the character with the same code (0 to 255), so character offsets in the
    ''' result equal byte offsets in dt. _Lim_Bilgileri_Al relies on this when it uses a string
    ''' index to copy bytes.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim str As String = ""

        For a = 0 To dt.Length - 1
            str += Convert.ToChar(dt(a))
        Next
        Return str
    End Function
    ''' <summary>
    ''' Opens a fresh socket on each call and resets the failure counter. A failed Connect is
    ''' swallowed and only leaves connected False. The callers then skip their exchange and raise
    ''' their failure event.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim str As String = ""
            ' Reset before the connect attempt, so it is 0 even when Connect fails.
            denemesayisi = 0
            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            tcpsocket.Connect(ipdata.ip, ipdata.port)
            ' Set after Connect. A device that stays silent makes Receive throw after 12 seconds,
            ' which lands in the callers' Catch blocks.
            tcpsocket.ReceiveTimeout = 12000
            str += "Socket Bağlandı." + vbCrLf
            connected = True

        Catch ex As Exception
            connected = False
        End Try


    End Sub
    ''' <summary>
    ''' Pads or cuts str to ln characters. With bl True the padding goes in front, and its first
    ''' piece is d, not s: yaziolustur("42","0",True,"1",5) gives "1" &amp; "00" &amp; "42" =
    ''' "10042". With bl False, spaces go after: ("ab"," ",False," ",5) gives "ab   ". A str of ln
    ''' characters or more is cut to its first ln. If d is longer than one character the result
    ''' exceeds ln: d "15", str "3", ln 10 gives 11 characters.
    ''' </summary>
    Public Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal d As String, ByVal ln As Integer) As String
        Dim stro As String = ""

        If str.Length < ln Then
            If bl = True Then
                For a = 0 To ln - str.Length - 1
                    If a = 0 Then
                        stro += d
                    Else
                        stro += s
                    End If
                Next
                stro += str
            Else
                stro += str
                For a = 0 To ln - str.Length - 1
                    stro += s
                Next
            End If
        Else
            stro = str.Substring(0, ln)
        End If
        Return stro
    End Function
    Private Sub _Lim_dolsyalari_al()
        Try
            ' Reconnects when no socket is connected or after more than two unfinished exchanges.
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                Dim b() As Byte = System.Text.Encoding.ASCII.GetBytes("FILES:" & filesroot)
                ' Only one Receive is made, so files holds whatever the first chunk delivered, at
                ' most 4097 bytes. A reply of 0 bytes yields an empty string that is still
                ' reported as success.
                Dim rb(4096) As Byte
                Dim rtsayisi As Integer = 0

                ' Dispatcher.Invoke runs the Send on the UI thread and blocks this worker until it
                ' finishes. Receive stays on the worker.
                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub() tcpsocket.Send(b, SocketFlags.None)))

                ' If Receive throws, the decrement below is skipped and the counter stays raised.
                denemesayisi += 1
                rtsayisi = tcpsocket.Receive(rb, SocketFlags.None)
                Array.Resize(rb, rtsayisi)
                Dim str As String = ConvertBytetoString(rb)


                files = str
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))

                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception
            ' The failure event is raised in every case. The socket is rebuilt only once the
            ' counter is above 2.
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex2 As Exception
                End Try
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
                Dim kayit As String = ""
                ' Builds a fixed-width record: the date cut or padded to 10 characters, the long
                ' time between dashes, twelve fields of 10 characters each, and 10 trailing
                ' spaces. With an 8-character time that gives 10 + 10 + 120 + 10 = 150 characters.
                ' Both date and time strings follow the current culture.
                kayit += yaziolustur(pemliminfo.LimDate.ToShortDateString, " ", False, " ", 10)
                kayit += "-" & pemliminfo.LimDate.ToLongTimeString & "-"
                kayit += yaziolustur(pemliminfo.StationNo, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.StationName, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.WaterName, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.Bolge, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.Apn, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.TelNo, " ", False, " ", 10)
                kayit += yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10)
                ' Numeric fields are right-aligned with a leading "1" and zero padding: an Esel of
                ' "250" becomes "1000000250".
                kayit += yaziolustur(pemliminfo.Esel, "0", True, "1", 10)
                kayit += yaziolustur(pemliminfo.Kot, "0", True, "1", 10)
                kayit += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10)
                kayit += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10)
                ' The padding prefix here is RecordInterval instead of "1", so a multi-character
                ' interval makes this field longer than 10.
                kayit += yaziolustur(pemliminfo.Smsgondermezamani.Trim, "0", True, pemliminfo.RecordInterval, 10)
                kayit += "          "
                Dim uzunlukk As Integer = kayit.Length
                ' The record is sent in three parts: characters 0 to 49, 50 to 99, and the rest,
                ' which is 50 characters for a 150-character record. The record is at least 142
                ' characters long, so both fixed Substring calls stay in range.
                Dim yz1 As String = kayit.Substring(0, 50)
                Dim yz2 As String = kayit.Substring(50, 50)
                Dim yz3 As String = kayit.Substring(100)
                uzunlukk = yz2.Length
                Dim uzunluk As Integer = yz3.Length
                Dim mes As New System.Threading.ManualResetEvent(False)

                ' KUR2, KUR3 and KUR4 each end with "#" and go out strictly in sequence. Each
                ' waits for one reply before the next is sent. The reply texts are converted but
                ' never checked, and success is raised once all three Receives have returned.
                Dim b() As Byte = System.Text.Encoding.ASCII.GetBytes("KUR2:" + yz1 & "#")
                Dim rb(1024) As Byte
                Dim rtsayisi As Integer = 0

                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub() If tcpsocket.Connected Then tcpsocket.Send(b)))
                denemesayisi += 1
                rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)
                Array.Resize(rb, rtsayisi)
                Dim str As String = ConvertBytetoString(rb)

                ' A fresh buffer is needed because Array.Resize shrank rb to the previous reply's
                ' length.
                rb = New Byte(1024) {}
                b = System.Text.Encoding.ASCII.GetBytes("KUR3:" + yz2 & "#")
                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub() If tcpsocket.Connected Then tcpsocket.Send(b)))
                rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)
                Array.Resize(rb, rtsayisi)
                str = ConvertBytetoString(rb)

                rb = New Byte(1024) {}
                b = System.Text.Encoding.ASCII.GetBytes("KUR4:" + yz3 & "#")
                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub() If tcpsocket.Connected Then tcpsocket.Send(b)))
                rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)
                Array.Resize(rb, rtsayisi)
                str = ConvertBytetoString(rb)
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                ' Only the first send raised the counter, so one decrement balances the whole
                ' three-step exchange.
                denemesayisi -= 1
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex2 As Exception
                End Try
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
                Dim minread As Integer = 0
                Dim str As String = ""
                ' Maps the recording interval in minutes to the device code and the reply size to
                ' wait for. An interval outside this list leaves the code empty and minread 0, so the
                ' request becomes "BASL:0" and the first received chunk ends the read.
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
                ' Code "1" gives "BASL:1" with no trailing 0. Every other code gets "0" appended:
                ' an interval of "15" sends "BASL:40" and waits for at least 340 bytes.
                If str = "1" Then
                    str = "BASL:1"
                    minread = 3000
                Else
                    str = "BASL:" + str + "0"
                    End If

                Dim b() As Byte
                If yazdialdi = False Then
                    b = ConvertStringtoByte(str + vbCrLf)
                Else
                    b = ConvertStringtoByte(str)
                End If
                yazdialdi = Not yazdialdi
               


                Dim rb(1024) As Byte
                Dim rtsayisi As Integer = 0


                ' Send errors are swallowed inside the dispatcher call. In that case Receive
                ' simply waits until the 12-second timeout.
                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub()
                               Try
                                   If tcpsocket.Connected Then
                                       tcpsocket.Send(b)
                                   End If
                               Catch ex As Exception
                               End Try
                           End Sub))

                denemesayisi += 1

                Dim gelenbytes() As Byte = Nothing

                ' Collects chunks until at least minread bytes have arrived or the peer closes the
                ' connection. If the very first Receive returns 0, gelenbytes stays Nothing, and the
                ' string conversion below throws into the outer Catch.
                Do

                    rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)



                    If rtsayisi = 0 Then
                        Exit Do
                    End If

                    Dim uzunluk As Integer
                    If gelenbytes Is Nothing Then
                        uzunluk = 0
                    Else
                        uzunluk = gelenbytes.Length

                    End If

                    Array.Resize(rb, rtsayisi)
                    Array.Resize(gelenbytes, uzunluk + rtsayisi)
                    rb.CopyTo(gelenbytes, uzunluk)

                    If minread <= gelenbytes.Length Then
                        Exit Do
                    End If
                Loop
                rb = gelenbytes
                yazdialdi = Not yazdialdi
                Dim str2 As String = ConvertBytetoString(rb)
                Dim str3 As String = ""
                ' ConvertBytetoString keeps one character per byte, so indx + 6 is the byte offset
                ' just past "-DATA-". For a 200-byte reply with the marker at 150, rawbytes gets
                ' 44 bytes from offset 156, and str3 is the first 150 characters. A reply with
                ' neither marker makes Substring(0, -1) throw into the outer Catch.
                Dim indx As Integer = str2.IndexOf("-DATA-")
                If indx <> -1 Then
                    Array.Resize(rawbytes, rb.Length - (indx + 6))
                    Array.Copy(rb, indx + 6, rawbytes, 0, rawbytes.Length)
                    str3 = str2.Substring(0, indx)
                Else
                    str3 = str2.Substring(0, str2.IndexOf("-OK"))
                End If

                Dim spp() As String = str3.Split("-")

                ' The header is read by fixed columns: 10-character fields start at 0, 11, 22 and
                ' so on, with one separator character between them. The date sits at 77 and the
                ' 8-character time at 88. A reply shorter than a column throws into the outer
                ' Catch, not the inner one.
                pemliminfo.StationNo = str2.Substring(0, 10).Trim
                pemliminfo.StationName = str2.Substring(11, 10).Trim
                pemliminfo.WaterName = str2.Substring(22, 10).Trim
                pemliminfo.Bolge = str2.Substring(33, 10).Trim
                pemliminfo.Apn = str2.Substring(44, 10).Trim
                pemliminfo.TelNo = str2.Substring(55, 10).Trim
                pemliminfo.TelNo2 = str2.Substring(66, 10).Trim

                Dim tarih As String = str2.Substring(77, 10).Trim

                Dim tsplit() As String = str2.Substring(88, 8).Split(":")

                Try

                    Try
                        ' The date is split on "/" as day/month/year, and the string parts are
                        ' converted to integers implicitly. If that fails, the time is kept with
                        ' the date 1 January of year 1 and the raw text is logged. If the time
                        ' itself cannot be parsed, the error reaches the Catch at the end of this
                        ' block.
                        pemliminfo.LimDate = New Date((tarih.Split("/"))(2), (tarih.Split("/"))(1), (tarih.Split("/"))(0), tsplit(0), tsplit(1), tsplit(2))
                    Catch ex As Exception
                        pemliminfo.LimDate = New Date(1, 1, 1, tsplit(0), tsplit(1), tsplit(2))
                        genel.errlogadd(ipdata.ip + " datasi : ###" + str3 + "### hata : " + ex.ToString)
                    End Try
                    pemliminfo.SuSicakligi = str2.Substring(97, 2)
                    pemliminfo.HavaSicakligi = str2.Substring(100, 2)
                    pemliminfo.Aku = str2.Substring(103, 3)
                    pemliminfo.Smsgondermezamani = str2.Substring(107, 2)

                    Dim sdd As String = str2.Substring(111, 5)


                    ' When column 111 holds "-", that character is passed over and five characters
                    ' from 112 are read, so Esel never stores the sign.
                    If str2.Substring(111, 1) = "-" Then
                        pemliminfo.Esel = str2.Substring(112, 5)
                    Else
                        pemliminfo.Esel = str2.Substring(111, 5)
                    End If


                    pemliminfo.Kot = str2.Substring(117, 6)
                    pemliminfo.AlarmLevelMax = str2.Substring(124, 6)
                    pemliminfo.AlarmLevelMin = str2.Substring(131, 6)
                    pemliminfo.SerialNo = str2.Substring(138, 10)

                    ' Level is derived from Esel and Kot only after both are filled from this
                    ' reply.
                    pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))



                Catch ex As Exception
                    genel.errlogadd(ipdata.ip + " datasi : ###" + str3 + "### hata : " + ex.ToString)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
                End Try

                ' Reached after both a parsed and an unparsed reply, so a reply that arrives but
                ' fails parsing still balances the counter.
                denemesayisi -= 1


            Else
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex2 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
        End Try


    End Sub

    ''' <summary>
    ''' Always builds a new socket, and waits 5 + 1 + 5 seconds before the command goes out.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try
            System.Threading.Thread.Sleep(5000)
            socketbagla()
            If connected = True Then
                System.Threading.Thread.Sleep(1000)

                Dim b() As Byte


                System.Threading.Thread.Sleep(5000)

                ' Each value sits between a repeated tag pair, and a space and CRLF follow: ds "A"
                ' starts the command as "SAG2:<ds>A<ds><ba>". Unlike _Lim_Sagim_Yap_Yeni, only one
                ' Receive is made.
                b = ConvertStringtoByte("SAG2:<ds>" + sagimds + "<ds><ba>" + sagimbassaat + "<ba><bi>" + sagimbitsaat + "<bi><d>" + sagimdk + "<d> " + vbCrLf)
                Dim rb(1024) As Byte
                Dim rtsayisi As Integer = 0


                My.MyWpfExtension.Application.Dispatcher.Invoke(
                New Action(Sub() If tcpsocket.Connected Then tcpsocket.Send(b)))

                denemesayisi += 1
                rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)

                Array.Resize(rb, rtsayisi)

                ' With an empty ds the whole reply goes out unsplit, as both text and bytes.
                If sagimds = "" Then
                    Dim sagimevent As SagimEventTipi = New SagimEventTipi(Now, False, "", Nothing)
                    sagimevent.basbilgiler = ConvertBytetoString(rb)
                    sagimevent.bytes = rb
                    sagimevent.bassat = sagimbassaat
                    sagimevent.bitsat = sagimbitsaat
                    sagimevent.dk = sagimdk
                    sagimevent.ds = sagimds
                    sagimevent.tar = tar
                    denemesayisi -= 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, sagimevent)
                Else
                    Dim sagimevent As SagimEventTipi = New SagimEventTipi(Now, False, "", Nothing)


                    If rb.Length < 25 Then
                        sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(rb)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, sagimevent.basbilgiler, Nothing))
                    End If

                    ' Byte 25 is skipped and the data starts at byte 26. Dim sagimbytes(rb.Length - 27)
                    ' has rb.Length - 26 elements, so a 100-byte reply gives a 25-byte header and
                    ' 74 data bytes.
                    Dim sagimbytes(rb.Length - 27) As Byte
                    sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(rb, 0, 25)

                    Array.Copy(rb, 26, sagimbytes, 0, sagimbytes.Length)
                    Dim str2 As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                    Dim str As String = ConvertBytetoString(rb)

                    ' The event carries only the bytes after the header, together with the stored
                    ' request values.
                    sagimevent.bytes = sagimbytes
                    sagimevent.bassat = sagimbassaat
                    sagimevent.bitsat = sagimbitsaat
                    sagimevent.dk = sagimdk
                    sagimevent.ds = sagimds
                    sagimevent.tar = tar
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
                Catch ex2 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, "", Nothing))
        End Try
    End Sub

    Private Sub _Lim_Sagim_Yap_Yeni()
        Try
            System.Threading.Thread.Sleep(5000)
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                System.Threading.Thread.Sleep(1000)
                Dim b() As Byte


                System.Threading.Thread.Sleep(5000)
                Dim minread As Integer = 0
                Dim str As String = ""
                ' Maps the minute interval to a code and a minimum reply size, as
                ' _Lim_Bilgileri_Al does but with smaller sizes. An unknown interval leaves the
                ' code empty and minread 0, so the command is "SAG1:" followed by ds, and the
                ' first chunk ends the read.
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
                ' Both branches build the same bytes for code "1": dk "10" with ds "X" sends
                ' "SAG1:3X" plus CRLF, and dk "1" sends "SAG1:1X" plus CRLF.
                If str = "1" Then
                    b = ConvertStringtoByte("SAG1:1" + sagimds + vbCrLf)
                Else
                    b = ConvertStringtoByte("SAG1:" + str + sagimds + vbCrLf)
                End If


                Dim rb(1024) As Byte
                Dim rtsayisi As Integer = 0

                My.MyWpfExtension.Application.Dispatcher.Invoke(
                 New Action(Sub() If tcpsocket.Connected Then tcpsocket.Send(b)))

                denemesayisi += 1
                Dim gelenbytes() As Byte = Nothing
                ' Reads until minread bytes have arrived or the peer closes. If the first Receive
                ' returns 0, gelenbytes stays Nothing, and rb.Length below throws into the Catch,
                ' which raises the failure event.
                Do
                    rtsayisi = tcpsocket.Receive(rb, rb.Length, SocketFlags.None)

                    If rtsayisi = 0 Then
                        Exit Do
                    End If
                    Dim uzunluk As Integer
                    If gelenbytes Is Nothing Then
                        uzunluk = 0
                    Else
                        uzunluk = gelenbytes.Length
                    End If
                    Array.Resize(rb, rtsayisi)
                    Array.Resize(gelenbytes, uzunluk + rtsayisi)
                    rb.CopyTo(gelenbytes, uzunluk)

                    If minread <= gelenbytes.Length Then
                        Exit Do
                    End If
                Loop
                rb = gelenbytes
                Dim sagimevent As SagimEventTipi = New SagimEventTipi(Now, False, "", Nothing)


                If rb.Length < 25 Then
                    sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(rb)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, sagimevent.basbilgiler, Nothing))
                End If

                ' Splits the reply the same way as _Lim_Sagim_Yap: a 25-byte header, one skipped
                ' byte, and the data from offset 26.
                Dim sagimbytes(rb.Length - 27) As Byte
                sagimevent.basbilgiler = System.Text.Encoding.ASCII.GetString(rb, 0, 25)

                Array.Copy(rb, 26, sagimbytes, 0, sagimbytes.Length)
                Dim str2 As String = System.Text.Encoding.ASCII.GetString(sagimbytes, 0, Math.Min(25, sagimbytes.Length))

                Dim str3 As String = ConvertBytetoString(rb)

                sagimevent.bytes = sagimbytes
                sagimevent.bassat = sagimbassaat
                sagimevent.bitsat = sagimbitsaat
                sagimevent.dk = sagimdk
                sagimevent.ds = sagimds
                sagimevent.tar = tar
                denemesayisi -= 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, sagimevent)
            Else
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
            End If


        Catch ex As Exception
            If denemesayisi > 2 Then
                Try
                    tcpsocket.Close()
                Catch ex2 As Exception
                End Try
                socketbagla()
            End If
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, "", Nothing))
        End Try
    End Sub
    Private disposedValue As Boolean
    ''' <summary>
    ''' Only sets disposedValue; there are no resources to release here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If

            Me.disposedValue = True
        End If
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' If no operation has ever started, thisthread is Nothing and the swallowed exception
            ' skips the socket Close as well.
            thisthread.Abort()

            If tcpsocket.Connected = True Then
                tcpsocket.Close()
            End If
        Catch ex As Exception
        End Try


        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
