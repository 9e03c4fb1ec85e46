' Talks to a water-level recording device over a TCP socket or a serial port, chosen by
' ipdata.isSerial, and reports every result through events instead of return values. Most public
' entry methods abort the previous worker in thisthread, put their arguments into instance fields
' (a ThreadStart delegate takes none), and start a new thread that runs the TCP or the serial
' version of the same job. Workers build ASCII commands (BASL, KUR1 to KUR5, SAG, SAG1, SAG2,
' FILES), send them, gather the reply into a growing byte array, and then either parse fixed
' offsets into pemliminfo or split the reply into a 25-byte header and measurement bytes for a
' SagimEventTipi. The TCP workers share one socket and the retry counter denemesayisi, which
' forces a reconnect once three exchanges in a row have thrown. Dispose closes whichever of the
' port and the socket is open.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Net.Mime.MediaTypeNames
Imports System.IO
Imports System.Windows


''' <summary>
''' One instance serves one device. All state lives in fields shared by whichever worker is running.
''' The events are raised on the worker thread, so a handler that touches UI objects has to marshal
''' back to the UI thread itself.
''' </summary>
Public Class velrerix_lim_2017_samandirali
    Implements IDisposable
    ''' <summary>
    ''' On its failure paths the code builds EventTipi with True as the second argument, and on
    ''' success with False. Handlers tell the outcome apart only by that flag and then read the
    ''' public fields.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(sender As Object, e As EventTipi)
    Public Event EventLimnigrafKuruldu(sender As Object, e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(sender As Object, e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(sender As Object, e As SagimEventTipi)
    ''' <summary>
    ''' Raised only by the single-exchange SAG2 worker. The SAG and SAG1 workers and the empty-ds
    ''' shortcut raise EventLimnigrafYaniSagimBitti2 instead.
    ''' </summary>
    Public Event EventLimnigrafYaniSagimBitti(sender As Object, e As SagimEventTipi)
    Public Event EventLimnigrafYaniSagimBitti2(sender As Object, e As SagimEventTipi)
    Public Event EventLimnigrafFiles(sender As Object, e As EventTipi)
    ''' <summary>
    ''' Holds the raw reply text of the last FILES request. It is set just before the success event
    ''' of EventLimnigrafFiles.
    ''' </summary>
    Public files As String
    ''' <summary>
    ''' Set only by socketbagla: True after Connect returns, False when anything in it throws. The
    ''' workers test it together with tcpsocket.Connected.
    ''' </summary>
    Private connected As Boolean = False
    Dim tcpsocket As Socket
    ''' <summary>
    ''' Each TCP worker adds 1 before its receive and subtracts 1 after success, so a thrown
    ''' exchange leaves its increment behind. Starting from 0, three failing calls leave the value
    ''' at 3; the third catch block then sees more than 2, closes the socket and reconnects, and
    ''' socketbagla resets the count to 0.
    ''' </summary>
    Dim denemesayisi As Integer = 0
    ''' <summary>
    ''' Filled by the info readers from the device reply, and read field by field by the KUR1 to
    ''' KUR4 writers. A caller that wants to change settings edits this object before calling
    ''' Lim_Bilgileri_Kur.
    ''' </summary>
    Public pemliminfo As New velrerix_lim_data_info
    Public ipdata As New Ip_Data_Type
    ''' <summary>
    ''' These sagim fields and tar carry the arguments of Lim_Sagim_Yap_Yeni to the worker. They are
    ''' also copied back into the SagimEventTipi that the worker raises.
    ''' </summary>
    Public sagimds As String
    Public sagimbassaat As String
    Public sagimbitsaat As String
    Public sagimdk As String
    Public tar As String
    ''' <summary>
    ''' The KUR5 workers read these two values; only Lim_Bilgileri_Kur5 writes them.
    ''' </summary>
    Dim serialno As String
    Dim baudh As String
    ''' <summary>
    ''' Holds the bytes that follow the data marker in the last info reply. It is replaced only when
    ''' a reply contains the marker, and the empty-ds shortcut in Lim_Sagim_Yap_Yeni hands it out as
    ''' is.
    ''' </summary>
    Public rawbytes As Byte() = Nothing

    Dim netstream As NetworkStream
    ''' <summary>
    ''' Holds the worker started by the last entry method. Each entry method aborts it before
    ''' starting the next worker, so at most the most recent job is meant to be running.
    ''' </summary>
    Dim thisthread As System.Threading.Thread
    Dim filesroot As String = ""
    ''' <summary>
    ''' Flipped once before the TCP info request and once after a full reply, so after a success it
    ''' is back to its old value. Example: False sends "BASL:nn" with CRLF and becomes True; on
    ''' success it returns to False. If the receive throws in between, it stays True, so the next
    ''' request goes out without CRLF.
    ''' </summary>
    Dim yazdialdi As Boolean = False
    ''' <summary>
    ''' Only stores the connection description. No socket or port is opened until a worker runs.
    ''' </summary>
    Sub New(_ipdata As Ip_Data_Type)
        ipdata = _ipdata
    End Sub

    ''' <summary>
    ''' Starts the info read. The reply is parsed into pemliminfo and rawbytes, and
    ''' EventLimnigrafBilgileriniAlindi reports the outcome.
    ''' </summary>
    Sub Lim_Bilgileri_Al()
        Try

            ' On the first call thisthread is Nothing. The exception that follows is swallowed by
            ' the empty Catch, so the new worker still starts.
            thisthread.Interrupt()
            thisthread.Abort()
        Catch ex As Exception

        End Try
        ' The transport is chosen again on every call, so changing ipdata.isSerial between calls
        ' switches the path for the next job.
        If ipdata.isSerial = True Then
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf SeriPort_LimBilgileriniAl))
        Else
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf _Lim_Bilgileri_Al))
        End If

        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Starts a FILES request for the given root. The reply text ends up in the files field, and
    ''' EventLimnigrafFiles reports the outcome.
    ''' </summary>
    Sub Lim_Dosyalari_Al(str As String)
        Try
            ' Assigned inside the Try but before Abort, so the root is stored even when there is
            ' no previous thread to abort.
            filesroot = str
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf SeriPort_Lim_files_Al))
        Else
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf _Lim_dolsyalari_al))
        End If

        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Starts the KUR5 write using the serial number and value given here. EventLimnigrafKuruldu
    ''' reports the outcome.
    ''' </summary>
    Sub Lim_Bilgileri_Kur5(_serino As String, _baudh As String)
        serialno = _serino
        baudh = _baudh
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf SeriPort_LimKur5))
        Else
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ip_Lim_Kur5))
        End If

        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Starts the settings write built from the current pemliminfo: one KUR1 frame on serial, or
    ''' three KUR2 to KUR4 frames over TCP. EventLimnigrafKuruldu reports the outcome.
    ''' </summary>
    Sub Lim_Bilgileri_Kur()
        Try
            thisthread.Abort()
        Catch ex As Exception

        End Try
        If ipdata.isSerial = True Then
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf SeriPort_LimBilgileriniKur))
        Else
            thisthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf _Lim_Bilgileri_Kur))
        End If

        thisthread.Start()
    End Sub
    ''' <summary>
    ''' An empty ds does not contact the device. It reports "nop" at once with the rawbytes left by
    ''' the last info read. Otherwise the running worker is aborted and the parameters are handed
    ''' over through instance fields to a new thread kept in thisthread.
    ''' </summary>
    Sub Lim_Sagim_Yap_Yeni(ds As String, bsaat As String, bitsaat As String, dk As String, _tar As String)
        If ds = "" Then
            Dim data As New SagimEventTipi(Now, False, "", Nothing)
            data.basbilgiler = "nop"
            data.bytes = rawbytes
            data.bassat = bsaat
            data.bitsat = bitsaat
            data.dk = dk
            data.ds = ds
            data.tar = _tar
            RaiseEvent EventLimnigrafYaniSagimBitti2(Me, data)

        Else
            ' The worker reads these fields both to build its command and to fill the result
            ' event, so they are set before the thread starts.
            sagimds = ds
            sagimbassaat = bsaat
            sagimbitsaat = bitsaat
            sagimdk = dk
            tar = _tar
            Try
                thisthread.Abort()
            Catch ex As Exception

            End Try
            Dim newthread As System.Threading.Thread
            If ipdata.isSerial = True Then
                newthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf SeriPort_SagimYap))
            Else
                newthread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf _Lim_Sagim_Yap_Yeni))
            End If
            newthread.Start()
            ' The new worker is stored only after Start, so the next entry call aborts this one.
            thisthread = newthread
        End If

    End Sub

    ''' <summary>
    ''' Maps each character to one byte with Convert.ToByte(Char), which throws OverflowException
    ''' for code points above 255. The array grows by one element per character. For example, "AB"
    ''' gives {65, 66]. An empty string returns Nothing, not an empty array.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim rstr As Byte() = Nothing
        For index = 0 To str.Length - 1
            ReDim Preserve rstr(index)
            rstr(index) = Convert.ToByte(str(index))
        Next
        Return rstr
    End Function
    ''' <summary>
    ''' Maps each byte to the character with the same code, so bytes 128 to 255 survive, unlike
    ''' ASCII decoding. One byte is always one character, so the character offsets used by the
    ''' parsers are byte offsets. Passing Nothing throws.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt As Byte()) As String
        Dim rstr As String = ""
        For index = 0 To dt.Length - 1
            rstr += Convert.ToChar(dt(index))
        Next
        Return rstr
    End Function
#Region "Socket"

    ''' <summary>
    ''' Replaces any previous socket with a new IPv4 TCP socket. Connect blocks until it connects or
    ''' fails. Failures only set connected to False; they raise no event, and the caller checks the
    ''' flag.
    ''' </summary>
    Private Sub socketbagla()
        Try
            Dim info As String = ""
            ' The retry count is reset even when the connect then fails, so each reconnect attempt
            ' starts a fresh count of three.
            denemesayisi = 0
            If tcpsocket IsNot Nothing Then
                tcpsocket.Dispose()
            End If
            tcpsocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            tcpsocket.Connect(ipdata.ip, ipdata.port)
            ' From here on, each Receive that gets no data for 12 seconds throws SocketException.
            ' The read loops depend on this to end or to fail.
            tcpsocket.ReceiveTimeout = 12000
            info = info & "Socket Bağlandı." & vbNewLine
            ' Turns off Nagle buffering, so each short command leaves at once.
            tcpsocket.NoDelay = True
            connected = True
        Catch ex As Exception
            connected = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns exactly ln characters. If str is too long, it is cut to its first ln characters. If
    ''' it is too short and bl is True, it is padded on the left; the first pad character is d and
    ''' the rest are s. If bl is False, it is padded on the right with s. For example, ("123", "0",
    ''' True, "1", 6) gives "100123", and ("AB", " ", False, " ", 4) gives "AB  ". If str is
    ''' Nothing, the call throws.
    ''' </summary>
    Function yaziolustur(ByVal str As String, ByVal s As String, ByVal bl As Boolean, ByVal d As String, ByVal ln As Integer) As String
        Dim rstr As String = ""
        If str.Length < ln Then
            If bl = True Then
                For index = 0 To ln - str.Length - 1
                    If index = 0 Then
                        rstr = rstr & d
                    Else
                        rstr = rstr & s
                    End If
                Next
                rstr = rstr & str
            Else
                rstr = rstr & str
                For index = 0 To ln - str.Length - 1
                    rstr = rstr & s
                Next

            End If

        Else
            rstr = str.Substring(0, ln)
        End If

        Return rstr
    End Function
#End Region
#Region "IP"

    ''' <summary>
    ''' Sends FILES: followed by filesroot, with no line ending. Everything the device sends is
    ''' collected until it closes the connection or stops sending.
    ''' </summary>
    Private Sub _Lim_dolsyalari_al()

        Try
            ' A reconnect happens when there is no socket, the socket reports it is not connected,
            ' the last connect failed, or three exchanges in a row have thrown.
            If tcpsocket Is Nothing OrElse tcpsocket.Connected = False Or connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)
                Dim yazi_bytes As Byte() = System.Text.Encoding.ASCII.GetBytes("FILES:" & filesroot)

                ' A bound of 1024 makes a 1025-byte buffer.
                Dim rbuffer(1024) As Byte
                Dim rc As Integer = 0

                ' Invoke runs the Send on the application dispatcher and blocks this worker until
                ' it has run. The UI thread therefore has to be free to process it, or the worker
                ' waits.
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              tcpsocket.Send(yazi_bytes, SocketFlags.None)


                                                          End Sub))

                denemesayisi = denemesayisi + 1
                Dim totalbytes As Byte() = Nothing
                tcpsocket.ReceiveTimeout = 12000
                While True
                    Dim prevLength As Integer
                    Try
                        ' A timeout is caught here and only ends the loop. So unless the device
                        ' closes the connection, this read ends only after 12 seconds with no new
                        ' data, and whatever arrived by then is used.
                        rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                    Catch ex As Exception
                        Exit While
                    End Try
                    If rc <= 0 Then Exit While

                    If totalbytes Is Nothing Then
                        prevLength = 0
                    Else
                        prevLength = totalbytes.Length
                    End If
                    ' Shrinking rbuffer to the chunk size also limits every later Receive to that
                    ' size. For example, a first chunk of 300 bytes caps each later read at 300
                    ' bytes.
                    Array.Resize(rbuffer, rc)
                    Array.Resize(totalbytes, prevLength + rc)
                    rbuffer.CopyTo(totalbytes, prevLength)


                End While
                ' If nothing was received, totalbytes is still Nothing, the conversion throws, and
                ' the catch raises the failure event.
                rbuffer = totalbytes
                Dim str As String = ConvertBytetoString(rbuffer)
                files = str
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            ' A failure lowers nothing. Once the counter is past 2, the socket is closed and
            ' reopened before the failure event.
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
    ''' <summary>
    ''' Sends one KUR5 frame and reports success once any reply has been read.
    ''' </summary>
    Private Sub ip_Lim_Kur5()

        Try
            If tcpsocket Is Nothing OrElse tcpsocket.Connected = False Or connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)

                ' Both values are padded on the left with zeros, since d is also "0". For example,
                ' serialno "12345" becomes "0000012345" and baudh "9600" becomes "000009600". The
                ' fixed tail and "#" follow, then a newline.
                Dim strrx As String = "KUR5:" + yaziolustur(serialno, "0", True, "0", 10) + yaziolustur(baudh, "0", True, "0", 9) + "010014720561000120000          #" & vbNewLine
                Dim buflen As Integer = strrx.Length
                Dim yazi_bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(strrx)
                Dim rbuffer(1024) As Byte

                Dim rc As Integer = 0
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              ' If the socket has dropped, nothing is sent, and
                                                              ' the Receive below waits out its timeout and throws
                                                              ' into the failure path.
                                                              If tcpsocket.Connected = True Then
                                                                  tcpsocket.Send(yazi_bytes)
                                                              End If
                                                          End Sub))

                ' A single Receive with no content check; any reply, even an empty one, counts as
                ' success. The call blocks until data arrives, the peer closes, or the socket's
                ' ReceiveTimeout expires.
                denemesayisi = denemesayisi + 1
                rc = tcpsocket.Receive(rbuffer, rbuffer.Length, 0)
                ' A reply of 0 bytes leaves an empty array. The decoded text is not inspected.
                Array.Resize(rbuffer, rc)
                Dim str As String = ConvertBytetoString(rbuffer)

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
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
    ''' <summary>
    ''' Serialises pemliminfo into one fixed-width record and sends it in three pieces (KUR2, KUR3,
    ''' KUR4). Each piece waits for one reply before the next is sent.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Kur()

        Try
            If tcpsocket Is Nothing OrElse tcpsocket.Connected = False Or connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)
                Dim btlen As Integer
                Dim strbas As String = ""
                strbas += yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10) 'lim date        10            1
                ' The time of day is also forced to 10 characters and framed by "-". Date plus
                ' time take the first 22 characters of the record.
                strbas += "-" & yaziolustur(pemliminfo.LimDate.ToLongTimeString, " ", False, " ", 10) & "-"
                strbas += yaziolustur(pemliminfo.StationNo, " ", False, " ", 10) 'stno           10        11
                strbas += yaziolustur(pemliminfo.StationName, " ", False, " ", 10) 'stname     10            21
                strbas += yaziolustur(pemliminfo.WaterName, " ", False, " ", 10) 'wname       10            31
                strbas += yaziolustur(pemliminfo.Bolge, " ", False, " ", 10) 'bolge       10            41
                strbas += yaziolustur(pemliminfo.Apn, " ", False, " ", 10) 'apn        10         51
                strbas += yaziolustur(pemliminfo.TelNo, " ", False, " ", 10) 'telno        10        61
                strbas += yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10) 'telno2       10        71
                ' Numeric fields are padded on the left with a leading "1" and then zeros. For
                ' example, Esel "250" becomes "1000000250", and a value of 10 or more characters
                ' is cut to its first 10.
                strbas += yaziolustur(pemliminfo.Esel, "0", True, "1", 10) 'esel      10        81
                strbas += yaziolustur(pemliminfo.Kot, "0", True, "1", 10) 'kot       10        91
                strbas += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10) 'alarmlevelmax       10        101
                strbas += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10) 'alarmlevelmin       10        111
                ' Here the first pad character comes from pemliminfo.RecordInterval instead of a
                ' fixed "1".
                strbas += yaziolustur(pemliminfo.Smsgondermezamani.Trim(), "0", True, pemliminfo.RecordInterval, 10) 'smssaat       10        117
                strbas += "          "
                ' Every piece comes from yaziolustur or a literal, so the length is fixed: 10 + 12
                ' + 7×10 + 5×10 + 10 = 152. The slices below are therefore 50, 50 and 52
                ' characters long, and Substring cannot run out of range.
                btlen = strbas.Length
                Dim strrow1 As String = strbas.Substring(0, 50)
                Dim strrow2 As String = strbas.Substring(50, 50)
                btlen = strrow2.Length
                Dim strrow3 As String = strbas.Substring(100)
                btlen = strrow3.Length


                Dim ev As New System.Threading.ManualResetEvent(False)
                Dim yazi As String = "KUR2:" & strrow1 + "#" & vbNewLine

                Dim yazi_bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(yazi)
                Dim rbuffer(1024) As Byte
                Dim rc As Integer = 0

                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              If tcpsocket.Connected = True Then
                                                                  tcpsocket.Send(yazi_bytes)
                                                              End If

                                                          End Sub))

                ' The counter is raised once for all three exchanges and lowered once after the
                ' third reply. A timeout in any of them leaves it raised.
                denemesayisi = denemesayisi + 1
                ' The replies to the three pieces are read but not checked. Only a thrown Receive
                ' makes the operation fail.
                rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                Array.Resize(rbuffer, rc)
                Dim str As String = ConvertBytetoString(rbuffer)

                ' rbuffer was shrunk to the last reply's length, so it is reallocated at full size
                ' before the next receive.
                rbuffer = New Byte(1024) {}
                yazi = "KUR3:" + strrow2 + "#" & vbNewLine

                yazi_bytes = System.Text.Encoding.ASCII.GetBytes(yazi)


                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              If tcpsocket.Connected = True Then
                                                                  tcpsocket.Send(yazi_bytes)
                                                              End If

                                                          End Sub))

                rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                Array.Resize(rbuffer, rc)
                str = ConvertBytetoString(rbuffer)


                rbuffer = New Byte(1024) {}
                yazi = "KUR4:" + strrow3 + "#" & vbNewLine

                yazi_bytes = System.Text.Encoding.ASCII.GetBytes(yazi)


                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              If tcpsocket.Connected = True Then
                                                                  tcpsocket.Send(yazi_bytes)
                                                              End If

                                                          End Sub))

                rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                Array.Resize(rbuffer, rc)
                str = ConvertBytetoString(rbuffer)

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                denemesayisi = denemesayisi - 1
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
    ''' <summary>
    ''' Requests the device header and parses it into pemliminfo. Unlike the other TCP workers, the
    ''' reconnect test here does not look at tcpsocket.Connected.
    ''' </summary>
    Private Sub _Lim_Bilgileri_Al()

        Try
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                'veri almadan once bir sure bekle 
                System.Threading.Thread.Sleep(1000)



                Dim records_to_read As Integer = 0
                Dim byte_count_to_read As Integer = 0
                Dim rate_str As String = ""
                ' Maps the configured interval to a one-digit code and a byte count that ends the
                ' read. For an unlisted value, rate_str stays "" and the count stays 0, so the
                ' command becomes "BASL:0" and the loop stops after the first chunk.
                Select Case ipdata.otokayitsiklik
                    Case "1"
                        rate_str = "1"
                        byte_count_to_read = 3000
                    Case "5"
                        rate_str = "2"
                        byte_count_to_read = 700
                    Case "10"
                        rate_str = "3"
                        byte_count_to_read = 430
                    Case "15"
                        rate_str = "4"
                        byte_count_to_read = 340
                    Case "30"
                        rate_str = "5"
                        byte_count_to_read = 240
                    Case "60"
                        rate_str = "6"
                        byte_count_to_read = 170
                End Select
                ' The special case gives "BASL:10", the same text the general branch would build
                ' from code "1". An interval of "10" gives code "3" and the command "BASL:30".
                If rate_str = "1" Then
                    rate_str = "BASL:10"
                    byte_count_to_read = 3000
                Else
                    rate_str = "BASL:" & rate_str & "0"    'kayit sayisi =5 kayit arasi uzunluk
                End If

                'cihaza baslik bilgisini gonder
                Dim strrx As String
                Dim buf As Byte()
                If yazdialdi = False Then
                    strrx = rate_str & vbCrLf
                    buf = ConvertStringtoByte(strrx)
                Else
                    buf = ConvertStringtoByte(rate_str)
                End If
                yazdialdi = Not yazdialdi

                Dim rbuffer(1024) As Byte
                Dim cur_buf_len As Integer = 0
                Dim rc As Integer = 0
                ' This Send runs on the worker thread itself, not through the dispatcher as in the
                ' other TCP workers.
                If tcpsocket.Connected = True Then
                    tcpsocket.Send(buf)
                End If

                denemesayisi = denemesayisi + 1
                Dim totalbytes As Byte() = Nothing
                While True
                    Dim prevLength As Integer
                    rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                    If rc <= 0 Then Exit While

                    If totalbytes Is Nothing Then
                        prevLength = 0
                    Else
                        prevLength = totalbytes.Length
                    End If
                    Array.Resize(rbuffer, rc)
                    Array.Resize(totalbytes, prevLength + rc)
                    rbuffer.CopyTo(totalbytes, prevLength)
                    ' Reading ends once the expected byte count is reached or the peer closes, or
                    ' throws when the socket's ReceiveTimeout expires.
                    If byte_count_to_read <= totalbytes.Length Then Exit While


                End While
                ' The parsing below assumes at least about 148 bytes. A shorter reply makes a
                ' Substring throw, and the outer catch reports failure.
                rbuffer = totalbytes
                yazdialdi = Not yazdialdi
                Dim str As String = ConvertBytetoString(rbuffer)
                Dim xstr As String = ""
                Dim index As Integer = str.IndexOf("!DATA-")
                If index <> -1 Then
                    ' Everything after "!DATA-" becomes rawbytes. For example, with the marker at
                    ' offset 150 in a 400-byte reply, rawbytes gets the 244 bytes from offset 156.
                    Array.Resize(rawbytes, rbuffer.Length - (index + 6))
                    Array.Copy(rbuffer, index + 6, rawbytes, 0, rawbytes.Length)
                    xstr = str.Substring(0, index)
                Else
                    ' Without the marker, the header is taken to end at "-OK". If that is missing
                    ' too, IndexOf gives -1, Substring throws, and the info read fails.
                    xstr = str.Substring(0, str.IndexOf("-OK"))
                End If
                'no 10 name 10 waty 10 bolge 10 apn 10 tel 10 tel2 10 esel 10 kot 10 almax 10 almin 10 smssaat 6
                pemliminfo.StationNo = str.Substring(0, 10).Trim
                ' Fields are 10-character slots with one separator between them, so they start at
                ' 0, 11, 22 and so on. They are read from str, so the offsets count from the start
                ' of the reply, not from xstr.
                pemliminfo.StationName = str.Substring(11, 10).Trim
                pemliminfo.WaterName = str.Substring(22, 10).Trim
                pemliminfo.Bolge = str.Substring(33, 10).Trim
                pemliminfo.Apn = str.Substring(44, 10).Trim
                pemliminfo.TelNo = str.Substring(55, 10).Trim
                pemliminfo.TelNo2 = str.Substring(66, 10).Trim
                ' The date slot is read as day/month/year split on "/", and the time as an
                ' 8-character hh:mm:ss split on ":". The string parts are converted to integers
                ' implicitly when passed to New Date.
                Dim dateinfo As String = str.Substring(77, 10).Trim
                Dim timeinfo() = str.Substring(88, 8).Split(":")

                Try
                    pemliminfo.LimDate = New Date(dateinfo.Split("/")(2), dateinfo.Split("/")(1), dateinfo.Split("/")(0), timeinfo(0), timeinfo(1), timeinfo(2))
                Catch ex As Exception
                    ' An invalid date keeps only the time, on 1 January of year 1, and the raw
                    ' header is logged. If the time parts are invalid as well, this line throws
                    ' too, and the whole read is reported as failed.
                    pemliminfo.LimDate = New Date(1, 1, 1, timeinfo(0), timeinfo(1), timeinfo(2))
                    genel.errlogadd(ipdata.ip & " datasi : ###" & xstr & "### hata : " & ex.ToString)
                End Try
                ' The remaining fields sit at fixed offsets with widths 2, 2, 3, 2, then 6 each,
                ' then 10 for the serial number. They are stored without trimming.
                pemliminfo.SuSicakligi = str.Substring(97, 2)
                pemliminfo.HavaSicakligi = str.Substring(100, 2)
                pemliminfo.Aku = str.Substring(103, 3)
                pemliminfo.Smsgondermezamani = str.Substring(107, 2)
                pemliminfo.Esel = str.Substring(111, 6)
                pemliminfo.Kot = str.Substring(117, 6)
                pemliminfo.AlarmLevelMax = str.Substring(124, 6)
                pemliminfo.AlarmLevelMin = str.Substring(131, 6)
                pemliminfo.SerialNo = str.Substring(138, 10)
                pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100

                Try
                    ' A temperature above 128 is treated as an 8-bit signed value. For example,
                    ' 200 becomes "-56", because 256 − 200 = 56. A value that cannot be compared
                    ' is left as received.
                    If pemliminfo.SuSicakligi > 128 Then
                        pemliminfo.SuSicakligi = "-" & (256 - pemliminfo.SuSicakligi)
                    End If
                Catch ex As Exception

                End Try
                Try
                    If pemliminfo.HavaSicakligi > 128 Then
                        pemliminfo.HavaSicakligi = "-" & (256 - pemliminfo.HavaSicakligi)
                    End If
                Catch ex As Exception

                End Try
                ' Success is raised before the counter is lowered. The handler runs on this worker
                ' thread.
                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))

                Try
                Catch ex As Exception
                    genel.errlogadd(ipdata.ip & " datasi : ###" & xstr & "### hata : " & ex.ToString)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
                End Try
                denemesayisi = denemesayisi - 1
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
    ''' Always opens a new connection first, waits about five seconds, sends one SAG2 request with
    ''' tagged fields, and reads a single reply chunk of at most 1025 bytes.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap()
        Try
            System.Threading.Thread.Sleep(2000)
            socketbagla()
            If connected = True Then
                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)


                System.Threading.Thread.Sleep(2000)


                ' With example arguments "A", "08", "09" and "5", the frame is
                ' "SAG2:<ds>A<ds><ba>08<ba><bi>09<bi><d>5<d> " followed by CRLF.
                Dim yazi As Byte() = ConvertStringtoByte("SAG2:<ds>" & sagimds & "<ds><ba>" & sagimbassaat & "<ba><bi>" & sagimbitsaat & "<bi><d>" & sagimdk & "<d> " & vbCrLf)
                Dim rbuffer(1024) As Byte
                Dim rc As Integer = 0
                If tcpsocket.Connected = True Then

                    tcpsocket.Send(yazi)

                End If

                denemesayisi = denemesayisi + 1
                rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                Array.Resize(rbuffer, rc)
                Dim str As String
                ' With an empty sagimds, the whole reply is both the text and the bytes of the
                ' event. No header is split off.
                If sagimds = "" Then
                    Dim data As New SagimEventTipi(Now, False, "", Nothing)
                    data.basbilgiler = ConvertBytetoString(rbuffer)
                    data.bytes = rbuffer
                    data.bassat = sagimbassaat
                    data.bitsat = sagimbitsaat
                    data.dk = sagimdk
                    data.ds = sagimds
                    data.tar = tar
                    denemesayisi = denemesayisi - 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, data)
                Else
                    Dim data As New SagimEventTipi(Now, False, "", Nothing)
                    If rbuffer.Length < 25 Then
                        data.basbilgiler = System.Text.Encoding.ASCII.GetString(rbuffer)
                        RaiseEvent EventLimnigrafYaniSagimBitti(Me, New SagimEventTipi(Now, True, data.basbilgiler, Nothing))
                    End If


                    ' An upper bound of length − 27 gives length − 26 elements, exactly the bytes
                    ' from offset 26 to the end of the reply.
                    Dim rsagim(rbuffer.Length - 25 - 1 - 1) As Byte
                    data.basbilgiler = System.Text.Encoding.ASCII.GetString(rbuffer, 0, 25)
                    Array.Copy(rbuffer, 26, rsagim, 0, rsagim.Length)
                    Dim x_rsagim As String = System.Text.Encoding.ASCII.GetString(rsagim, 0, Math.Min(25, rsagim.Length))


                    str = ConvertBytetoString(rbuffer)

                    data.bytes = rsagim
                    data.bassat = sagimbassaat
                    data.bitsat = sagimbitsaat
                    data.dk = sagimdk
                    data.ds = sagimds
                    data.tar = tar
                    denemesayisi = denemesayisi - 1
                    RaiseEvent EventLimnigrafYaniSagimBitti(Me, data)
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
    ''' <summary>
    ''' Waits five seconds in total, reconnects only when needed, then sends "SAG:" followed by the
    ''' interval code, sagimds and CRLF. It reads until the expected byte count is reached.
    ''' </summary>
    Private Sub _Lim_Sagim_Yap_Yeni()
        Try
            System.Threading.Thread.Sleep(2000)
            If connected = False Or denemesayisi > 2 Then
                socketbagla()
            End If
            If connected = True Then
                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)


                System.Threading.Thread.Sleep(2000)
                Dim byte_count_to_read As Integer = 0
                Dim perstr As String = ""
                ' sagimdk is in minutes. byte_count_to_read is the byte count that ends the read.
                ' An unlisted value sends "SAG:" with no code and stops after the first
                ' chunk.
                Select Case sagimdk
                    Case "1"
                        perstr = "1"
                        byte_count_to_read = 2880
                    Case "5"
                        perstr = "2"
                        byte_count_to_read = 590
                    Case "10"
                        perstr = "3"
                        byte_count_to_read = 300
                    Case "15"
                        perstr = "4"
                        byte_count_to_read = 210
                    Case "30"
                        perstr = "5"
                        byte_count_to_read = 116
                    Case "60"
                        perstr = "6"
                        byte_count_to_read = 40
                End Select

                Dim sgm_buf As Byte()
                ' Both branches build the same text for code "1".
                If perstr = "1" Then
                    sgm_buf = ConvertStringtoByte("SAG:1" & sagimds & vbCrLf)
                Else
                    sgm_buf = ConvertStringtoByte("SAG:" & perstr & sagimds & vbCrLf)
                End If

                Dim rbuffer(1024) As Byte
                Dim cur_buf_len As Integer = 0
                Dim rc As Integer = 0
                My.Application.Dispatcher.Invoke(New Action(Sub()
                                                              If tcpsocket.Connected = True Then
                                                                  tcpsocket.Send(sgm_buf)
                                                              End If
                                                          End Sub))

                denemesayisi = denemesayisi + 1
                Dim totalbytes As Byte() = Nothing
                While True
                    Dim prevLength As Integer
                    ' A Receive timeout is not caught inside this loop. If the device sends fewer
                    ' bytes than expected and keeps the connection open, the whole operation fails
                    ' after 12 seconds.
                    rc = tcpsocket.Receive(rbuffer, rbuffer.Length, SocketFlags.None)
                    If rc <= 0 Then Exit While

                    If totalbytes Is Nothing Then
                        prevLength = 0
                    Else
                        prevLength = totalbytes.Length
                    End If
                    Array.Resize(rbuffer, rc)
                    Array.Resize(totalbytes, prevLength + rc)
                    rbuffer.CopyTo(totalbytes, prevLength)
                    If byte_count_to_read <= totalbytes.Length Then Exit While


                End While
                rbuffer = totalbytes
                If tcpsocket.Connected = True Then

                    ' After the reply is collected, this line is sent to the device before the
                    ' result is raised.
                    tcpsocket.Send(ConvertStringtoByte("NO CARRIYER" & vbCrLf))

                End If
                Dim data As New SagimEventTipi(Now, False, "", Nothing)
                ' Reply layout: bytes 0-24 are the header text (basbilgiler), byte 25 is skipped,
                ' and bytes 26 to the end are the measurements. For example, a 100-byte reply
                ' gives a 74-byte rsagim.
                If rbuffer.Length < 25 Then
                    data.basbilgiler = System.Text.Encoding.ASCII.GetString(rbuffer)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, data.basbilgiler, Nothing))
                End If


                ' Same split as described above: the header is the first 25 bytes, and the
                ' measurements are everything from offset 26.
                Dim rsagim(rbuffer.Length - 25 - 1 - 1) As Byte
                data.basbilgiler = System.Text.Encoding.ASCII.GetString(rbuffer, 0, 25)
                Array.Copy(rbuffer, 26, rsagim, 0, rsagim.Length)
                Dim x_rsagim As String = System.Text.Encoding.ASCII.GetString(rsagim, 0, Math.Min(25, rsagim.Length))


                Dim str As String = ConvertBytetoString(rbuffer)

                data.bytes = rsagim
                data.bassat = sagimbassaat
                data.bitsat = sagimbitsaat
                data.dk = sagimdk
                data.ds = sagimds
                data.tar = tar
                ' The counter is lowered just before the success event, matching the increment
                ' made before the read.
                denemesayisi = denemesayisi - 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, data)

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
#End Region

#Region "SeriPort"
    ''' <summary>
    ''' Created by SeriPortAc, closed by SeriPortKapat or Dispose. The serial workers share this one
    ''' port.
    ''' </summary>
    Dim sp As SerialPort = Nothing
    ''' <summary>
    ''' Set to True only after the device answered the handshake with "OK". While it is True,
    ''' SeriPortAc skips opening and the handshake altogether.
    ''' </summary>
    Public isseriportopen As Boolean = False
    ''' <summary>
    ''' Clears the open flag only when the port is actually open, so the next SeriPortAc does the
    ''' handshake again. The method has no Return, so it yields the default False.
    ''' </summary>
    Function SeriPortKapat() As Boolean
        If sp IsNot Nothing Then
            If sp.IsOpen = True Then
                isseriportopen = False
                sp.Close()
                sp.Dispose()
            End If
        End If

    End Function
    ''' <summary>
    ''' Opens the configured port at 9600 baud, 8 data bits, no parity, one stop bit, with DTR on.
    ''' It then sends "^BIL" and accepts the device once a reply starts with "OK".
    ''' </summary>
    Function SeriPortAc() As Boolean
        If isseriportopen = False Then
            Try
                sp = New SerialPort
                sp.PortName = ipdata.SerialPortName
                sp.BaudRate = 9600
                sp.Handshake = Handshake.None
                sp.Parity = Parity.None
                sp.DataBits = 8
                sp.StopBits = StopBits.One
                ' Read throws TimeoutException after 200 ms without data. The serial read loops
                ' use this as their end-of-reply signal.
                sp.ReadTimeout = 200
                sp.WriteTimeout = 50
                sp.DtrEnable = True
                sp.Open()
                Dim str As String = "^BIL" & vbNewLine
                sp.Write(str)
                ' Polls 11 times, 100 ms apart, so the device has about 1.1 seconds to answer. Any
                ' text collected in one poll that starts with "OK" counts as success.
                For indexer = 0 To 10


                    System.Threading.Thread.Sleep(100)

                    Dim datastr As String = sp.ReadExisting

                    If datastr.Count >= 2 Then
                        If datastr.Substring(0, 2) = "OK" Then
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
        ' On any failure the port is closed, so the next attempt opens it again.
        If isseriportopen = False Then
            If sp.IsOpen Then sp.Close()
        End If
        Return isseriportopen
    End Function
    ''' <summary>
    ''' Sends "BASL:1" over an opened port and collects bytes until a read times out. The result is
    ''' kept only in locals.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        If SeriPortAc() = True Then


            sp.Write("BASL:1" + vbNewLine)
            Dim totalbytes As Byte() = Nothing
            ' A 200 ms gap in the data ends the loop, because the timeout is caught and read as
            ' zero bytes.
            While (True)
                Dim readBuffer(4096) As Byte
                Dim currentReadLen As Integer
                Try
                    currentReadLen = Me.sp.Read(readBuffer, 0, readBuffer.Length)
                Catch
                    currentReadLen = 0
                End Try
                If (currentReadLen = 0) Then
                    Exit While
                End If
                Dim prevLength As Integer
                If (totalbytes Is Nothing) Then
                    prevLength = 0
                Else
                    prevLength = totalbytes.Length
                End If
                Array.Resize(readBuffer, currentReadLen)
                Array.Resize(totalbytes, prevLength + currentReadLen)
                readBuffer.CopyTo(totalbytes, prevLength)

            End While
            Dim str As String = ConvertBytetoString(totalbytes)
            Dim bd As Integer = 0
            bd = 1

        End If

    End Sub

    ''' <summary>
    ''' Sends the same KUR5 frame as the TCP path, waits 200 ms, then reads whatever has arrived.
    ''' Success is reported whatever the reply says.
    ''' </summary>
    Private Sub SeriPort_LimKur5()
        Try
            ' If the port cannot be opened, the failure event is raised.
            If SeriPortAc() = True Then

                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)

                Dim strrx As String = "KUR5:" & yaziolustur(serialno, "0", True, "0", 10) & yaziolustur(baudh, "0", True, "0", 9) & "010014720561000120000          #" & vbNewLine
                Dim buflen As Integer = strrx.Length

                sp.Write(strrx)
                System.Threading.Thread.Sleep(200)
                Dim str As String = sp.ReadExisting()


                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Sends every setting in one KUR1 frame instead of three pieces, then waits 200 ms and reads
    ''' the reply without checking it.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniKur()
        Try
            If SeriPortAc() = True Then

                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)

                Dim yaz As String = ""

                yaz += yaziolustur(genel.GetTarih(pemliminfo.LimDate), " ", False, " ", 10) 'lim date        10            1
                ' Unlike the TCP frame, the time is not padded to a fixed width. The total frame
                ' length therefore follows the length of the local ToLongTimeString output.
                yaz += "-" & pemliminfo.LimDate.ToLongTimeString & "-"
                yaz += yaziolustur(pemliminfo.StationNo, " ", False, " ", 10) 'stno           10        11
                yaz += yaziolustur(pemliminfo.StationName, " ", False, " ", 10) 'stname     10            21
                yaz += yaziolustur(pemliminfo.WaterName, " ", False, " ", 10) 'wname       10            31
                yaz += yaziolustur(pemliminfo.Bolge, " ", False, " ", 10) 'bolge       10            41
                yaz += yaziolustur(pemliminfo.Apn, " ", False, " ", 10) 'apn        10         51
                yaz += yaziolustur(pemliminfo.TelNo, " ", False, " ", 10) 'telno        10        61
                yaz += yaziolustur(pemliminfo.TelNo2, " ", False, " ", 10) 'telno2       10        71
                yaz += yaziolustur(pemliminfo.Esel, "0", True, "1", 10) 'esel      10        81
                yaz += yaziolustur(pemliminfo.Kot, "0", True, "1", 10) 'kot       10        91
                yaz += yaziolustur(pemliminfo.AlarmLevelMax, "0", True, "1", 10) 'alarmlevelmax       10        101
                yaz += yaziolustur(pemliminfo.AlarmLevelMin, "0", True, "1", 10) 'alarmlevelmin       10        111
                yaz += yaziolustur(pemliminfo.Smsgondermezamani.Trim(), "0", True, pemliminfo.RecordInterval, 10) 'smssaat       10        117
                ' Four trailing spaces here, against ten in the TCP record.
                yaz += "    "
                Dim strrx As String = "KUR1:" & yaz & "#" & vbNewLine
                Dim buflen As Integer = strrx.Length

                sp.Write(strrx)
                System.Threading.Thread.Sleep(200)
                Dim str As String = sp.ReadExisting()

                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ''' <summary>
    ''' Requests the header over the serial port and parses it with the same offsets as the TCP
    ''' reader. The interval mapping below is computed, but the byte count and the command are then
    ''' fixed.
    ''' </summary>
    Private Sub SeriPort_LimBilgileriniAl()
        Try
            If SeriPortAc() = True Then




                'cihaza baslik bilgisini gonder
                System.Threading.Thread.Sleep(1000)
                Dim totalReadLen2 As Integer = 0
                Dim records_to_read As Integer = 0
                Dim byte_count_to_read As Integer = 0
                Dim rate_str As String = ""
                Select Case ipdata.otokayitsiklik
                    Case "1"
                        rate_str = "1"
                        byte_count_to_read = 3000
                    Case "5"
                        rate_str = "2"
                        byte_count_to_read = 700
                    Case "10"
                        rate_str = "3"
                        byte_count_to_read = 430
                    Case "15"
                        rate_str = "4"
                        byte_count_to_read = 340
                    Case "30"
                        rate_str = "5"
                        byte_count_to_read = 240
                    Case "60"
                        rate_str = "6"
                        byte_count_to_read = 170
                End Select

                totalReadLen2 = 0
                ' The count from the Select is overwritten, and the command below is always
                ' "BASL:1" whatever the interval. Reading ends only on a 200 ms gap.
                byte_count_to_read = 3000
                Dim cur_buf_len As Integer = 0
                sp.Write("BASL:1" + vbNewLine)
                Dim yazi As String = Me.ipdata.IstasyonNo
                Dim prevLen As Integer = 0

                Dim totalbytes As Byte() = Nothing
                System.Threading.Thread.Sleep(100)
                While (True)
                    Dim readBuffer(4096) As Byte
                    Dim currentReadLen As Integer

                    Try
                        currentReadLen = Me.sp.Read(readBuffer, 0, readBuffer.Length)
                    Catch ex As Exception
                        currentReadLen = 0
                    End Try

                    If (currentReadLen = 0) Then
                        Exit While
                    End If


                    Dim prevLength As Integer

                    If (totalbytes Is Nothing) Then
                        prevLength = 0
                    Else
                        prevLength = totalbytes.Length
                    End If

                    Array.Resize(readBuffer, currentReadLen)
                    Array.Resize(totalbytes, prevLength + currentReadLen)
                    readBuffer.CopyTo(totalbytes, prevLength)

                End While
                ' If no byte arrived, totalbytes is Nothing, the conversion throws, and the
                ' failure event is raised.
                Dim str As String = ConvertBytetoString(totalbytes)
                Dim xstr As String = ""
                ' The serial reply marks its data with "-DATA-", not "!DATA-". Without the marker,
                ' rawbytes keeps its old content and xstr stays empty, but parsing still goes
                ' ahead on str.
                Dim index As Integer = str.IndexOf("-DATA-")
                If index <> -1 Then
                    Array.Resize(rawbytes, totalbytes.Length - (index + 6))
                    Array.Copy(totalbytes, index + 6, rawbytes, 0, rawbytes.Length)
                    xstr = str.Substring(0, index)
                End If
                'no 10 name 10 waty 10 bolge 10 apn 10 tel 10 tel2 10 esel 10 kot 10 almax 10 almin 10 smssaat 6
                Dim strlist() = xstr.Split("-")
                pemliminfo.StationNo = str.Substring(0, 10).Trim
                pemliminfo.StationName = str.Substring(11, 10).Trim
                pemliminfo.WaterName = str.Substring(22, 10).Trim
                pemliminfo.Bolge = str.Substring(33, 10).Trim
                pemliminfo.Apn = str.Substring(44, 10).Trim
                pemliminfo.TelNo = str.Substring(55, 10).Trim
                pemliminfo.TelNo2 = str.Substring(66, 10).Trim
                Dim dateinfo As String = str.Substring(77, 10).Trim
                Dim timeinfo() = str.Substring(88, 8).Split(":")
                Try
                    pemliminfo.LimDate = New Date(dateinfo.Split("/")(2), dateinfo.Split("/")(1), dateinfo.Split("/")(0), timeinfo(0), timeinfo(1), timeinfo(2))
                Catch ex As Exception
                    pemliminfo.LimDate = New Date(1, 1, 1, timeinfo(0), timeinfo(1), timeinfo(2))
                    genel.errlogadd("Rs232 datasi : ###" & xstr & "### hata : " & ex.ToString)
                End Try
                pemliminfo.SuSicakligi = str.Substring(97, 2)
                pemliminfo.HavaSicakligi = str.Substring(100, 2)
                pemliminfo.Aku = str.Substring(103, 3)
                pemliminfo.Smsgondermezamani = str.Substring(107, 2)
                Dim eselstr As String = str.Substring(111, 5)
                ' With a leading minus the five characters after it are read; the last is the field's
                ' own trailing "-", which the conversion takes as the sign. Unlike the
                ' TCP path, the temperatures below are stored without the conversion above 128.
                If str.Substring(111, 1) = "-" Then
                    pemliminfo.Esel = str.Substring(112, 5)
                Else
                    pemliminfo.Esel = str.Substring(111, 5)
                End If
                ' Kot, both alarm levels and the serial number are updated only when their slot
                ' holds more than dashes and spaces. Otherwise the value from an earlier read is
                ' kept.
                If str.Substring(117, 6).Replace("-", "").Trim <> "" Then
                    pemliminfo.Kot = str.Substring(117, 6).Replace("-", "").Trim
                End If
                If str.Substring(124, 6).Replace("-", "").Trim <> "" Then
                    pemliminfo.AlarmLevelMax = str.Substring(124, 6).Replace("-", "").Trim
                End If
                If str.Substring(131, 6).Replace("-", "").Trim <> "" Then
                    pemliminfo.AlarmLevelMin = str.Substring(131, 6).Replace("-", "").Trim
                End If
                If str.Substring(138, 10).Replace("-", "").Trim <> "" Then
                    ' For the serial number, all spaces are removed, not only the outer ones.
                    pemliminfo.SerialNo = str.Substring(138, 10).Replace(" ", "").Trim
                End If

                pemliminfo.Level = (pemliminfo.Esel + pemliminfo.Kot) / 100

                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))

                Try
                Catch ex As Exception
                    genel.errlogadd("Serial Port Lim 2015 datasi : ###" & xstr & "### hata : " & ex.ToString)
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
    ''' Sends "FILES:" with the root and a newline, then collects the reply. Two-second pauses come
    ''' before and after the command.
    ''' </summary>
    Private Sub SeriPort_Lim_files_Al()
        Try
            If SeriPortAc() = True Then
                'One additional timer for the acutal transmission ON
                System.Threading.Thread.Sleep(2000)
                sp.Write("FILES:" & filesroot & vbNewLine)


                Dim currentReadLen As Integer = 0
                Dim totalbytes As Byte() = Nothing


                System.Threading.Thread.Sleep(2000)
                Dim retryreadct = 0
                While (True)

                    Dim readBuffer(8192) As Byte

                    Try
                        currentReadLen = Me.sp.Read(readBuffer, 0, readBuffer.Length)
                    Catch ex As Exception

                        currentReadLen = 0
                        ' This counts timeouts over the whole read, not in a row; data does not
                        ' reset it. For example: data, timeout, data, timeout, timeout ends the
                        ' loop at the third timeout.
                        retryreadct = retryreadct + 1
                    End Try
                    If currentReadLen = 0 Then
                        If retryreadct > 2 Then
                            Exit While
                        End If
                    Else
                        Dim prevLength As Integer

                        If (totalbytes Is Nothing) Then
                            prevLength = 0
                        Else
                            prevLength = totalbytes.Length
                        End If

                        Array.Resize(readBuffer, currentReadLen)
                        Array.Resize(totalbytes, prevLength + currentReadLen)
                        readBuffer.CopyTo(totalbytes, prevLength)
                        ' After each chunk the loop waits 300 ms, so the next Read usually finds a
                        ' larger batch.
                        System.Threading.Thread.Sleep(300)
                    End If

                End While
                Dim str As String = ConvertBytetoString(totalbytes)
                files = str
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, False, ""))

            Else
                RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafFiles(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Serial counterpart of the SAG request, using the "SAG1:" prefix. The reply is read until the
    ''' fourth read timeout and then split like the TCP reply.
    ''' </summary>
    Private Sub SeriPort_SagimYap()
        Try

            If SeriPortAc() = True Then
                'One additional timer for the acutal transmission ON
                System.Threading.Thread.Sleep(1000)

                Dim byte_count_to_read As Integer = 0
                Dim perstr As String = ""
                Select Case sagimdk
                    Case "1"
                        perstr = "1"
                        byte_count_to_read = 2880
                    Case "5"
                        perstr = "2"
                        byte_count_to_read = 590
                    Case "10"
                        perstr = "3"
                        byte_count_to_read = 300
                    Case "15"
                        perstr = "4"
                        byte_count_to_read = 210
                    Case "30"
                        perstr = "5"
                        byte_count_to_read = 116
                    Case "60"
                        perstr = "6"
                        byte_count_to_read = 40
                End Select
                Dim sgm_buf As Byte()
                If perstr = "1" Then
                    sgm_buf = ConvertStringtoByte("SAG1:1" & sagimds & vbCrLf)
                Else
                    sgm_buf = ConvertStringtoByte("SAG1:" & perstr & sagimds & vbCrLf)
                End If
                sp.Write(sgm_buf, 0, sgm_buf.Count)
                Dim currentReadLen As Integer = 0
                Dim retryreadct = 0
                Dim totalbytes As Byte() = Nothing
                System.Threading.Thread.Sleep(200)
                While (True)

                    Dim readBuffer(4096) As Byte

                    Try
                        currentReadLen = Me.sp.Read(readBuffer, 0, readBuffer.Length)
                    Catch ex As Exception

                        currentReadLen = 0
                        retryreadct = retryreadct + 1
                    End Try
                    If currentReadLen = 0 Then
                        ' Ends only after more than three timeouts in total. A slow device that
                        ' pauses more than 200 ms between bursts still gets up to four such gaps.
                        If retryreadct > 3 Then
                            Exit While
                        End If
                    Else
                        Dim prevLength As Integer

                        If (totalbytes Is Nothing) Then
                            prevLength = 0
                        Else
                            prevLength = totalbytes.Length
                        End If

                        Array.Resize(readBuffer, currentReadLen)
                        Array.Resize(totalbytes, prevLength + currentReadLen)
                        readBuffer.CopyTo(totalbytes, prevLength)
                    End If

                End While
                Dim data As New SagimEventTipi(Now, False, "", Nothing)
                ' The header and measurement split matches the TCP worker: 25 header bytes, a
                ' skipped byte 25, then measurements from offset 26.
                If totalbytes.Length < 25 Then
                    data.basbilgiler = System.Text.Encoding.ASCII.GetString(totalbytes)
                    RaiseEvent EventLimnigrafYaniSagimBitti2(Me, New SagimEventTipi(Now, True, data.basbilgiler, Nothing))
                End If


                Dim rsagim(totalbytes.Length - 25 - 1 - 1) As Byte
                data.basbilgiler = System.Text.Encoding.ASCII.GetString(totalbytes, 0, 25)
                Array.Copy(totalbytes, 26, rsagim, 0, rsagim.Length)
                Dim x_rsagim As String = System.Text.Encoding.ASCII.GetString(rsagim, 0, Math.Min(25, rsagim.Length))


                Dim str As String = ConvertBytetoString(totalbytes)

                data.bytes = rsagim
                data.bassat = sagimbassaat
                data.bitsat = sagimbitsaat
                data.dk = sagimdk
                data.ds = sagimds
                data.tar = tar
                denemesayisi = denemesayisi - 1
                RaiseEvent EventLimnigrafYaniSagimBitti2(Me, data)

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
    ''' Is set at the end of every Dispose call, but nothing reads it before the close steps.
    ''' Repeated calls therefore close again, with any exceptions swallowed.
    ''' </summary>
    Private disposedValue As Boolean ' Buna, gereksiz çağrıları bulmak için bir deyimci ekleyin.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Closes the port and the socket whether disposing is True or False. Any exception from
        ' closing is swallowed, so Dispose does not throw from here.
        Try
            If sp Is Nothing = False Then
                If sp.IsOpen = True Then
                    sp.Close()
                End If
            End If
            If tcpsocket Is Nothing = False Then
                If tcpsocket.Connected Then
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

    ' Visual Basic'in Dispose(böylece IDisposable bulunur) doğru uygulanmasını sağlamak için bu kod ayrı bir işlevle eklendi.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Bu kodu değiştirmeyin. Temizleme kodunuzu yukardaki Dispose(bool disposing) işlevinin içine yerleştirin.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
