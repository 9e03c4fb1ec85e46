' Keeps a device's settings record as a string in which each character carries one byte value, and
' exposes properties that read and write fixed positions of it. Text fields are space-padded in
' place by degerdegis, and numbers are stored high byte first, with levels kept as tenths.
' GetDatafromip loads the record from the device over TCP on a worker thread. SetDatafromip and
' SetDatafromip3 send it back framed by a 0xFE byte, KUR, son and CRLF, and GetSagim runs a block
' download on a worker thread. Outcomes are reported through the events, each carrying a time and
' an error flag, and GetSagim also leaves its result in sagimdata.
Imports System.Threading

Partial Public Class pemlimgeneldata
    ''' <summary>
    ''' Worker thread of the most recent GetSagim or GetDatafromip call. A new call overwrites it
    ''' without waiting for or stopping the previous thread.
    ''' </summary>
    Private thisthread As Thread
    ''' <summary>
    ''' A level paired with a time. MinLevel and MaxLevel return it with the time left at the
    ''' default DateTime, and their setters use only value.
    ''' </summary>
    Public Structure levelType
        Public value As Double
        Public time As DateTime

        Public Sub New(ByVal _time As DateTime, ByVal _value As Double)
            time = _time
            value = _value
        End Sub
    End Structure
    ''' <summary>
    ''' Result of the last GetSagim run, assigned on the worker thread immediately before
    ''' EventLimnigrafıSagimBitti is raised with the same object.
    ''' </summary>
    Public sagimdata As SagimEventTipi
    ''' <summary>
    ''' Block range for the download. GetSagim sets both fields before starting the thread that
    ''' reads them, so a second call made before that thread reads them changes the range it uses.
    ''' </summary>
    Public blokstart As Integer
    Public blokend As Integer

    Private veribytes() As Byte

    ''' <summary>
    ''' Inside this class, this nested type hides SyviRa.SagimEventTipi, so sagimdata and
    ''' EventLimnigrafıSagimBitti use it; the two types are not interchangeable.
    ''' </summary>
    Public Class SagimEventTipi
        Public _Error As Boolean
        Public _ErrorMessage As String
        Public _Tarih As DateTime
        Public bytes() As Byte
        Public blokdurumu As Integer



        Public Sub New(ByVal dt As DateTime, ByVal err As Boolean, ByVal errmsg As String, ByVal _byts() As Byte)
            _Error = err
            _ErrorMessage = errmsg
            _Tarih = dt
            bytes = _byts
        End Sub
    End Class
    ''' <summary>
    ''' Outcome passed by the three status events: when it happened, whether it failed, and a
    ''' message that is empty on several failure paths.
    ''' </summary>
    Public Class EventTipi
        Public _Error As Boolean
        Public _ErrorMessage As String
        Public _Tarih As DateTime
       
        
        Public Sub New(ByVal dt As DateTime, ByVal err As Boolean, ByVal errmsg As String)
            _Error = err
            _ErrorMessage = errmsg
            _Tarih = dt
        End Sub
    End Class
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)
    Private _ip As String
    ''' <summary>
    ''' Returns a 256-character string (positions 0 to &amp;HFF) that starts with str and is
    ''' space-filled after it. With width 0, degerdegis overwrites str.Length spaces, so "AB" gives
    ''' AB plus 254 spaces. A str longer than 256 characters makes Remove throw.
    ''' </summary>
    Function yaziyitamamla(ByVal str As String) As String
        Dim x As String = ""
        For i = 0 To &HFF
            x &= " "

        Next
        degerdegis(x, 0, 0, str)
        Return x
    End Function
    ''' <summary>
    ''' Writes str2 into str at position bas over a field of bit characters without changing the
    ''' total length. A shorter value is padded with spaces to the field width: bas 100, bit 20 and
    ''' "ABC" remove 20 characters and insert ABC plus 17 spaces. A value at least as long as the
    ''' field replaces exactly str2.Length characters, so any excess overwrites the characters after
    ''' the field. Remove throws if the range runs past the end of str.
    ''' </summary>
    Public Shared Sub degerdegis(ByRef str As String, bas As Integer, bit As Integer, ByVal str2 As String)
        Dim y = bas + bit
        If str2.Length < bit Then ' gelen degerin uzunlugu degisecek alanin uzunlugundan kucukse
            str = str.Remove(bas, bit)
            Dim t As String = ""
            ' Runs bit - str2.Length times, so the value plus its padding is exactly bit
            ' characters.
            For i = 0 To bit - (str2.Length + 1)
                t &= " "
            Next
            str = str.Insert(bas, str2 & t)
        Else
            str = str.Remove(bas, str2.Length)
            str = str.Insert(bas, str2)

        End If
    End Sub

    Public port As Integer = 80
    Public Modemtype As Integer = 0
    ''' <summary>
    ''' Stores the record and the address, and a port of 0 means 80. Nothing is read from the device
    ''' until GetDatafromip is called.
    ''' </summary>
    Public Sub New(ByVal str As String, ByVal ip As String, ByVal prt As Integer, limtur As String)
        Refresh(str)
        _ip = ip
        If prt = 0 Then
            port = 80
        Else
            port = prt
        End If

    End Sub

    Public Shared ReadOnly lstLimTur() As String = {"m-2008-1-2 Limnigraf.", "m-2014-1 Limnigraf.", "Android Serisi"}

    ''' <summary>
    ''' The device record, in which each character holds one byte (0-255). Getters turn characters
    ''' into numbers with Convert.ToByte, which throws for a character above 255, and every property
    ''' assumes the string reaches its position.
    ''' </summary>
    Dim rawdata As String = ""
    ''' <summary>
    ''' The folder is built from StationNo: "12_3" gives c:\VelrerixInternet\12\12_3\, and without an
    ''' underscore both levels use the whole number.
    ''' </summary>
    Public ReadOnly Property dsname() As String
        Get
            Return "c:\VelrerixInternet\" & Me.StationNo.Split("_")(0) & "\" & StationNo & "\" 
        End Get
    End Property
    Public ReadOnly Property ipadress As String
        Get
            Return _ip

        End Get
    End Property
    Public Sub Refresh(ByVal str As String)
        rawdata = str
    End Sub
    Dim _watername As String = ""
    ''' <summary>
    ''' Text field at characters 140-159. The getter trims and the setter pads or overwrites through
    ''' degerdegis, and the other text properties follow the same pattern at their own offsets.
    ''' </summary>
    Public Property WaterName As String
        Get
            Return rawdata.Substring(140, 20).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 140, 20, value)
        End Set
    End Property
    Dim _StationName As String = ""
    ''' <summary>
    ''' Characters 100-119. StationNo follows at 120-139, and dsname derives a folder from it.
    ''' </summary>
    Public Property StationName As String
        Get
            Return rawdata.Substring(100, 20).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 100, 20, value)
        End Set
    End Property
    Dim _StationNo As String = ""
    Public Property StationNo As String
        Get

            Return rawdata.Substring(120, 20).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 120, 20, value)
        End Set
    End Property
    Dim _TelNo As String = ""

    ''' <summary>
    ''' Characters 160-174. TelNo2 continues at 175-189 and url at 190-204.
    ''' </summary>
    Public Property TelNo As String
        Get

            Return rawdata.Substring(160, 15).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 160, 15, value)
        End Set
    End Property
    Dim _TelNo2 As String = ""
    Public Property TelNo2 As String
        Get

            Return rawdata.Substring(175, 15).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 175, 15, value)
        End Set
    End Property
    Dim _url As String = ""
    Public Property [url] As String
        Get

            Return rawdata.Substring(190, 15).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 190, 15, value)
        End Set
    End Property
    Dim _kulladi As String
    Public Property kulladi As String
        Get

            Return rawdata.Substring(205, 15).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 205, 15, value)
        End Set
    End Property
    Dim _sifre As String
    ''' <summary>
    ''' Characters 230-244. Kulladi ends at 219, and no property here reads 220-229.
    ''' </summary>
    Public Property sifre As String
        Get

            Return rawdata.Substring(230, 15).Trim
        End Get
        Set(value As String)
            degerdegis(rawdata, 230, 15, value)
        End Set
    End Property
    Dim _LimDate As String
    ''' <summary>
    ''' Bytes 0-5 hold second, minute, hour, day, month and year minus 2000, in that order. Any
    ''' failure, such as a record that is too short or a month byte of 0, returns DateTime.MinValue
    ''' instead of throwing.
    ''' </summary>
    Public Property LimDate As DateTime
        Get
            Try
                Dim _yil As Integer = Convert.ToByte(rawdata.Substring(5, 1)(0)) + 2000
                Dim _ay As Integer = Convert.ToByte(rawdata.Substring(4, 1)(0))
                Dim _gun As Integer = Convert.ToByte(rawdata.Substring(3, 1)(0))
                Dim _saat As Integer = Convert.ToByte(rawdata.Substring(2, 1)(0))
                Dim _dakika As Integer = Convert.ToByte(rawdata.Substring(1, 1)(0))
                Dim _saniye As Integer = Convert.ToByte(rawdata.Substring(0, 1)(0))
                Return New DateTime(_yil, _ay, _gun, _saat, _dakika, _saniye)
            Catch ex As Exception
                Return DateTime.MinValue
            End Try

        End Get
        Set(value As DateTime)
            ' Builds the six bytes second first. Degerdegis is given width 5, but because the
            ' value has six characters it replaces positions 0-5. A year outside 2000 + 0..255
            ' makes CByte throw.
            Dim x As String = ""
            x &= Convert.ToChar(CByte(value.Second))
            x &= Convert.ToChar(CByte(value.Minute))
            x &= Convert.ToChar(CByte(value.Hour))
            x &= Convert.ToChar(CByte(value.Day))
            x &= Convert.ToChar(CByte(value.Month))
            x &= Convert.ToChar(CByte(value.Year - 2000))
            degerdegis(rawdata, 0, 5, x)


        End Set
    End Property
    ''' <summary>
    ''' Mid counts from 1, so Mid(rawdata, 252, 1) is index 251 and the level sits at indices
    ''' 251-252, matching the setter's offset 251. Bytes 1 and 44 give (256 + 44) / 10 = 30.0.
    ''' </summary>
    Public Property MinLevel() As levelType
        Get
            Dim _degeri1 As Integer = Convert.ToByte(Mid(rawdata, 252, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(Mid(rawdata, 253, 1)(0))
            Return New levelType(Nothing, ((_degeri1 * 256) + _degeri2) / 10)
        End Get
        Set(value As levelType)
            ' Scales to tenths and splits the result into high and low bytes: 30.0 becomes 300,
            ' 300 \ 256 = 1 and (300 / 256 - 1) * 256 = 44. A value of 6553.6 or more gives a high
            ' part over 255, and CByte throws.
            value.value = value.value * 10

            Dim str As String = ""
            str &= Convert.ToChar(CByte(value.value \ 256))
            str &= Convert.ToChar(CByte(((value.value / 256) - (value.value \ 256)) * 256))
            degerdegis(rawdata, 251, 2, str)
        End Set
    End Property
    ''' <summary>
    ''' Same encoding as MinLevel, directly after it at indices 253-254 (Mid positions 254 and 255).
    ''' </summary>
    Public Property MaxLevel() As levelType
        Get
            Dim _degeri1 As Integer = Convert.ToByte(Mid(rawdata, 254, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(Mid(rawdata, 255, 1)(0))
            Return New levelType(Nothing, ((_degeri1 * 256) + _degeri2) / 10)
        End Get
        Set(value As levelType)
            value.value = value.value * 10

            Dim str As String = ""
            str &= Convert.ToChar(CByte(value.value \ 256))
            str &= Convert.ToChar(CByte(((value.value / 256) - (value.value \ 256)) * 256))
            degerdegis(rawdata, 253, 2, str)

        End Set
    End Property
    ''' <summary>
    ''' Big-endian 16-bit value at indices 41-42. SerialNo reads and writes the same two characters,
    ''' so setting either changes both.
    ''' </summary>
    Public Property LimCode As Integer
        Get
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(41, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(42, 1)(0))
            Return (_degeri1 * 256) + _degeri2
        End Get
        Set(value As Integer)
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))

            degerdegis(rawdata, 41, 2, str)
        End Set
    End Property


    Public Property AlarmLevelMax As Double
        Get
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(68, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(69, 1)(0))
            Return ((_degeri1 * 256) + _degeri2) / 10
        End Get
        Set(value As Double)
            value = value * 10
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            ' The high byte is stored before the low one is computed, so it stays written even
            ' when the low byte falls back to 0xFF. A high part above 255 throws out of the setter
            ' before anything is written.
            degerdegis(rawdata, 68, 1, str)

            str = ""
            Try

                ' For a negative level the low part is negative: -1.0 becomes -10, the high byte
                ' is -10 \ 256 = 0 and the low part is -10, which CByte rejects, so 0xFF is stored
                ' instead.
                str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))
            Catch ex As Exception
                str &= Convert.ToChar(CByte(&HFF))

            End Try
            degerdegis(rawdata, 69, 1, str)
        End Set
    End Property
    ''' <summary>
    ''' Tenths at indices 70-71. Unlike AlarmLevelMax, a low byte that CByte rejects is not
    ''' replaced, and the exception leaves the setter with the record unchanged.
    ''' </summary>
    Public Property AlarmLevelMin As Double
        Get
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(70, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(71, 1)(0))
            Return ((_degeri1 * 256) + _degeri2) / 10
        End Get
        Set(value As Double)
            value = value * 10
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))
            degerdegis(rawdata, 70, 2, str)
        End Set
    End Property

    ''' <summary>
    ''' Current level in tenths at indices 11-12, encoded like MinLevel.
    ''' </summary>
    Public Property Level As Double
        Get

            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(11, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(12, 1)(0))
            Return ((_degeri1 * 256) + _degeri2) / 10

        End Get
        Set(value As Double)
            value = value * 10
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))
            degerdegis(rawdata, 11, 2, str)


        End Set
    End Property

    ''' <summary>
    ''' Single byte at index 7. Setting a value outside 0-255 makes CByte throw.
    ''' </summary>
    Public Property RecordInterval As Integer
        Get
            Return Convert.ToByte(rawdata.Substring(7, 1)(0))

        End Get
        Set(value As Integer)
            degerdegis(rawdata, 7, 1, Convert.ToChar(CByte(value)))
        End Set
    End Property
    ''' <summary>
    ''' Byte at index 43, returned as is. Sagimtam and sagimson read indices 45 and 47.
    ''' </summary>
    Public ReadOnly Property sagimbas As Integer
        Get

            Return Convert.ToByte(rawdata.Substring(43, 1)(0))
        End Get

    End Property
    ''' <summary>
    ''' Byte at index 47 minus one, except that 0 stays 0: a stored 10 gives 9, while a stored 1 or
    ''' 0 gives 0.
    ''' </summary>
    Public ReadOnly Property sagimson As Integer
        Get

            Dim i As Integer
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(47, 1)(0))
            If _degeri1 <> 0 Then
                i = Convert.ToByte(rawdata.Substring(47, 1)(0)) - 1
            Else
                i = Convert.ToByte(rawdata.Substring(47, 1)(0))
            End If
            Return (i)
        End Get

    End Property
    Public ReadOnly Property sagimtam As Integer

        Get
            Return Convert.ToByte(rawdata.Substring(45, 1)(0))
        End Get

    End Property
    Public Property SerialNo As Integer
        Get
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(41, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(42, 1)(0))
            Return (_degeri1 * 256) + _degeri2
        End Get
        Set(value As Integer)
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))
            degerdegis(rawdata, 41, 2, str)
        End Set

    End Property
    ''' <summary>
    ''' Unscaled 16-bit value at indices 13-14, high byte first. 1000 is stored as 3 and 232, since
    ''' 1000 \ 256 = 3 and 0.90625 * 256 = 232.
    ''' </summary>
    Public Property Suyuzu As Integer
        Get
            Dim _degeri1 As Integer = Convert.ToByte(rawdata.Substring(13, 1)(0))
            Dim _degeri2 As Integer = Convert.ToByte(rawdata.Substring(14, 1)(0))
            Return (_degeri1 * 256) + _degeri2
        End Get
        Set(ByVal value As Integer)
            Dim str As String = ""
            str &= Convert.ToChar(CByte(value \ 256))
            str &= Convert.ToChar(CByte(((value / 256) - (value \ 256)) * 256))
            degerdegis(rawdata, 13, 2, str)


        End Set
    End Property
    ''' <summary>
    ''' Returns at once while the download runs on a new thread. Its result arrives through
    ''' EventLimnigrafıSagimBitti, raised on that thread, so handlers run outside the caller's
    ''' thread.
    ''' </summary>
    Public Sub GetSagim(ByVal _blokstart As Integer, ByVal _blokend As Integer)
        blokstart = _blokstart
        blokend = _blokend
        thisthread = New Thread(AddressOf sagimyap)
        thisthread.Start()
    End Sub

    ''' <summary>
    ''' The same download as VelrerixLim.sagimyap, through a VelrerixLim on this device's address.
    ''' </summary>
    Private Sub sagimyap()
        Try
            sagimdata = New SagimEventTipi(Now, False, "", New VelrerixLim("", ipadress, port, "").SagimBloklariniAl(blokstart, blokend))
        Catch ex As Exception
            sagimdata = New SagimEventTipi(Now, True, ex.ToString, Nothing)
        End Try
        ' Raised after both success and failure. On failure the bytes are Nothing and the message
        ' holds the exception text.
        RaiseEvent EventLimnigrafıSagimBitti(Me, sagimdata)
    End Sub

    ''' <summary>
    ''' Starts the read on a new thread and returns. The record is replaced only when the reply is
    ''' accepted, and EventLimnigrafBilgileriniAlindi reports the outcome from that thread.
    ''' </summary>
    Public Sub GetDatafromip()
        thisthread = New Thread(AddressOf _GetDatafromip)
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Maps each character to the byte with the same code, growing the array one element at a time.
    ''' An empty string returns Nothing, and a character above 255 throws.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim cevdat() As Byte = Nothing
        For i = 0 To str.Length - 1
            ReDim Preserve cevdat(i)
            cevdat(i) = Convert.ToByte(str(i))
        Next
        Return cevdat

    End Function
    ''' <summary>
    ''' Inverse of ConvertStringtoByte: each byte becomes the character with the same code, so
    ''' values 0-255 survive the round trip.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim x As String = ""
        For i = 0 To dt.Length - 1
            x &= Convert.ToChar(dt(i))
        Next
        Return x

    End Function
    Private Sub _GetDatafromip()
        Try
            Dim s_soc As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            s_soc.ReceiveTimeout = 60000
            s_soc.SendTimeout = 60000
            s_soc.Connect(ipadress, port)
            ' Array bound 2048 gives 2049 bytes. Only one Receive call is made, so just the data
            ' that arrives in it is used, and the array is trimmed to that count.
            Dim serverdata(2048) As Byte
            Dim incomingcount As Integer = 0
            incomingcount = s_soc.Receive(serverdata)
            Array.Resize(serverdata, incomingcount)
            s_soc.Close()
            Dim str As String = ConvertBytetoString(serverdata)
            Dim yanituzunlugu As Integer = str.Length

            ' The device greets with BASI followed by the record. A reply shorter than 4
            ' characters makes Substring throw, and the Catch reports it with the exception text.
            If str.Substring(0, 4) = "BASI" Then
                str = str.Substring(4)
                Dim uzunluk As Integer = str.Length
                ' The record after the prefix must be at least 254 characters. 260 bytes received
                ' leave 256, which become rawdata; 200 bytes leave 196, which are reported as an
                ' error while the old record is kept.
                If uzunluk < 254 Then
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
                Else
                    Refresh(str)
                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, False, ""))
                End If

            Else

                RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
            End If

        Catch ex As Exception
            RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ex.ToString))
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the calling thread and can block for up to the 30-second timeouts. After the BASI
    ''' greeting it sends the current record, reads the device's answer and reports through
    ''' EventLimnigrafKuruldu.
    ''' </summary>
    Public Sub SetDatafromip()
        Try

            Dim s_soc As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            s_soc.ReceiveTimeout = 30000
            s_soc.SendTimeout = 30000


            s_soc.Connect(ipadress, port)
            Dim serverdata(2048) As Byte
            Dim incomingcount As Integer = 0
            incomingcount = s_soc.Receive(serverdata)
            Array.Resize(serverdata, incomingcount)
            Dim str As String = ConvertBytetoString(serverdata)


            Dim yanituzunlugu As Integer = str.Length
            If str.Substring(0, 4) = "BASI" Then
                Dim uzunluk As Integer = rawdata.Length
                ' Frame sent to the device: byte 254, KUR, the record, son and CRLF.
                ' ConvertStringtoByte needs every record character to be 255 or below.
                Dim str2 As String = Convert.ToChar(CByte(254)) & "KUR" & rawdata & "son" & vbCrLf
                Dim dat() As Byte = ConvertStringtoByte(str2)
                If dat Is Nothing Then
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
                Else
                    s_soc.Send(dat)
                End If
                ' No port equals both 0 and 80, so this condition holds for every port and the
                ' answer is always read.
                If port <> 0 Or port <> 80 Then
                    Dim ok(2048) As Byte


                    incomingcount = s_soc.Receive(ok)
                    Array.Resize(ok, incomingcount)
                    str = ConvertBytetoString(ok)
                    ' Success requires the text before the first colon to be exactly Okey.
                    ' Anything else reports Limnigraf Kurulamadı.
                    Dim spl() As String = str.Split(":")
                    If spl(0) = "Okey" Then
                        RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                    Else
                        RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, "Limnigraf Kurulamadı."))
                    End If
                End If

            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
            s_soc.Close()
        Catch ex As Exception
            ' Any exception, including a receive timeout, is reported with an empty message.
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try


    End Sub
    ''' <summary>
    ''' Sends the record like SetDatafromip, but through TcpClient and the Latin-1 encoding, one
    ''' byte a character, and reads no reply.
    ''' </summary>
    Public Sub SetDatafromip3()
        Try
            Dim myclient As Net.Sockets.TcpClient
            Dim mystream As Net.Sockets.NetworkStream
            myclient = New Net.Sockets.TcpClient
            myclient.Connect(ipadress, port)
            mystream = myclient.GetStream()

            If (mystream.CanWrite = True And mystream.CanRead = True) Then


                ' Array bound ReceiveBufferSize gives one extra byte. A single Read fills up to
                ' ReceiveBufferSize bytes of the greeting.
                Dim ServerData(myclient.ReceiveBufferSize) As Byte
                mystream.Read(ServerData, 0, myclient.ReceiveBufferSize)
                ' Decodes ReceiveBufferSize bytes with the system default encoding, including any
                ' zero bytes the Read left unfilled, so only the BASI prefix is checked.
                Dim ServerResponse As String = System.Text.Encoding.Default.GetString(ServerData, 0, ServerData.Length - 1)
                Dim yanituzunlugu As Integer = ServerResponse.Length
                If ServerResponse.Substring(0, 4) = "BASI" Then            ' bağlantı başarılı
                    ServerResponse = ServerResponse.Substring(4)
                    Dim uzunluk As Integer = ServerResponse.Length
                    Dim str As String = Chr(254) & "KUR" & rawdata & "son" & vbCrLf
                    Dim dat() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(str)
                    ' Sets the lead byte to 0xFE regardless of what Latin-1 made of Chr(254), which
                    ' follows the machine's code page.
                    dat(0) = 254
                    mystream.Write(dat, 0, dat.Length)
                    ' Success is reported as soon as the write returns.
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                Else
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
                End If

            Else
                If (mystream.CanRead = False) Then
                    System.Console.WriteLine("Cannot not write data to this stream. " + _
                    "Please check the server and try again.")
                    myclient.Close()

                ElseIf (mystream.CanWrite = False) Then
                    System.Console.WriteLine("Cannot read data from this stream. " + _
                    "Please check the server and try again.")
                    myclient.Close()

                End If
            End If
            myclient.Close()
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
End Class
