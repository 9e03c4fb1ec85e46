' Keeps one device record as a string with one byte value per character, and exchanges that record
' with the device over TCP. The constructor or Refresh loads the record. The offset-based
' properties read and edit it, and every property setter writes through degerdegis. Each exchange
' opens a new connection and waits for a reply that starts with "BASI". Frames sent to the device
' start with byte 254 and a three-letter command, and end with "son" and CR LF. GetDatafromip and
' GetSagim work on a background thread kept in thisthread and raise their events on that thread;
' the two upload methods run on the caller's thread.
Imports System.IO
Imports Oracle.ManagedDataAccess.Client
Imports System.Net.Sockets

Partial Public Class VelrerixLim
    Implements IDisposable

    ''' <summary>
    ''' Raised once at the end of each _GetDatafromip run, on the worker thread. The EventTipi flag
    ''' is True on every failure path and False only after a record of at least 254 characters has
    ''' been stored.
    ''' </summary>
    Public Event EventLimnigrafBilgileriniAlindi(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Raised on the caller's thread. SetDatafromip3 reports success as soon as the frame is
    ''' written, while SetDatafromip first reads the device's reply.
    ''' </summary>
    Public Event EventLimnigrafKuruldu(ByVal sender As Object, ByVal e As EventTipi)
    Public Event EventLimnigrafıSagimStatus(ByVal sender As Object, ByVal e As EventTipi)
    ''' <summary>
    ''' Raised by sagimyap on the worker thread, carrying the same object stored in sagimdata,
    ''' whether the download succeeded or threw.
    ''' </summary>
    Public Event EventLimnigrafıSagimBitti(ByVal sender As Object, ByVal e As SagimEventTipi)

    ''' <summary>
    ''' Only the thread started last is kept here, so Dispose can abort only that one.
    ''' </summary>
    Private thisthread As Threading.Thread
    ''' <summary>
    ''' Result of the latest GetSagim run; it is replaced on the worker thread just before
    ''' EventLimnigrafıSagimBitti is raised.
    ''' </summary>
    Public sagimdata As SagimEventTipi
    ''' <summary>
    ''' blokstart and blokend are written by GetSagim before its thread starts and are read by
    ''' sagimyap. Each goes on the wire as one byte, so values outside 0–255 end in an error result.
    ''' </summary>
    Public blokstart As Integer
    Public blokend As Integer
    Dim veribytes() As Byte

    ''' <summary>
    ''' Pairs a level with a time; MinLevel and MaxLevel fill only value and leave time at its
    ''' default.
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
    ''' Pads str with spaces to 256 characters: degerdegis with width 0 takes its second branch and
    ''' overwrites the first str.Length spaces. For example, "AB" gives "AB" followed by 254 spaces,
    ''' and a string longer than 256 makes Remove throw.
    ''' </summary>
    Public Function yaziyitamamla(ByVal str As String) As String
        Dim c As String
        c = ""
        For x = 0 To 255 Step 1
            c = c & " "
        Next
        degerdegis(c, 0, 0, str)
        Return c
    End Function
    ''' <summary>
    ''' Writes str2 into the field of width bit at bas without changing the record's length. A
    ''' shorter value is padded: bit 20 and "ABC" removes 20 characters and inserts "ABC" plus 17
    ''' spaces. A value at least as long as the field replaces as many characters as it has, so a
    ''' longer one also overwrites the characters after the field. bas plus that length must not
    ''' pass the end of str, or Remove throws.
    ''' </summary>
    Public Shared Sub degerdegis(ByRef str As String, ByVal bas As Integer, ByVal bit As Integer, ByVal str2 As String)
        Dim bastan As Integer = bas + bit
        If str2.Length < bit Then
            str = str.Remove(bas, bit)
            Dim tempfil As String = ""
            For x = 0 To bit - (str2.Length + 1) Step 1
                tempfil = tempfil & " "
            Next x
            str = str.Insert(bas, str2 + tempfil)
        Else
            str = str.Remove(bas, str2.Length)
            str = str.Insert(bas, str2)
        End If
    End Sub
    ''' <summary>
    ''' Maps a code to minutes: 0→1, 1→5, 2→10, 3→15, 4→30, 5→60, 6→120, 7→240. Any other code
    ''' leaves the implicit return variable unset, so 0 comes back.
    ''' </summary>
    Public Shared Function getdkint(ByVal b As Integer) As Integer
        If b = 0 Then
            getdkint = 1
        ElseIf b = 1 Then
            getdkint = 5
        ElseIf b = 2 Then
            getdkint = 10
        ElseIf b = 3 Then
            getdkint = 15
        ElseIf b = 4 Then
            getdkint = 30
        ElseIf b = 5 Then
            getdkint = 60
        ElseIf b = 6 Then
            getdkint = 120
        ElseIf b = 7 Then
            getdkint = 240
        Else
        End If
        Return getdkint
    End Function
    ''' <summary>
    ''' Text for the same 0–7 codes as getdkint, right-aligned to ten characters so the labels line
    ''' up; other codes give Nothing.
    ''' </summary>
    Public Shared Function getdk(ByVal b As Integer) As String
        If b = 0 Then
            Return "  1 dakika"
        ElseIf b = 1 Then
            Return "  5 dakika"
        ElseIf b = 2 Then
            Return " 10 dakika"
        ElseIf b = 3 Then
            Return " 15 dakika"
        ElseIf b = 4 Then
            Return " 30 dakika"
        ElseIf b = 5 Then
            Return " 60 dakika"
        ElseIf b = 6 Then
            Return "120 dakika"
        ElseIf b = 7 Then
            Return "240 dakika"
        Else
        End If
        Return Nothing
    End Function

    Private _ip As String
    Private _tur As Integer = -1


    ''' <summary>
    ''' The record is not checked here: a str too short for some property's offset fails only when
    ''' that property is read.
    ''' </summary>
    Public Sub New(ByVal str As String, ByVal ip As String, ByVal prt As Integer, ByVal limtur As String)

        Refresh(str)
        _ip = ip
        _tur = velrerix_lims.LimTurSorgula(limtur)
        If prt = 0 Then
            port = 80
        Else
            port = prt
        End If
    End Sub

    Public ReadOnly Property dsname() As String
        Get
            ' The folder is taken from the part of StationNo before the first "_". For example,
            ' "12_34" gives c:\VelrerixInternet\12\12_34\.
            Return "c:\VelrerixInternet\" + StationNo.Split("_"c)(0) + "\" + StationNo + "\"
        End Get
    End Property

    ''' <summary>
    ''' Returns the integer type code from the constructor, converted to text.
    ''' </summary>
    Public ReadOnly Property LimTuru() As String
        Get
            Return _tur
        End Get
    End Property
    Public ReadOnly Property ipadress() As String
        Get
            Return _ip
        End Get
    End Property

    ''' <summary>
    ''' Used by every Connect call. The constructor turns 0 into 80, but later assignments are used
    ''' as given.
    ''' </summary>
    Public port As Int32 = 80
    Public Modemtype As Int32 = 0

    ''' <summary>
    ''' Replaces the whole record; _GetDatafromip calls this with the received data after removing
    ''' its "BASI" prefix.
    ''' </summary>
    Public Sub Refresh(ByVal str As String)
        rawdata = str
    End Sub
    ''' <summary>
    ''' The record holds one character per byte, so every character code is 0–255. Offsets: clock
    ''' 0–5, RecordInterval 7, Level 11–12, Suyuzu 13–14, LimCode/SerialNo 41–42, sagimbas 43,
    ''' sagimtam 45, sagimson 47, AlarmLevelMax 68–69, AlarmLevelMin 70–71, StationName 100–119,
    ''' StationNo 120–139, WaterName 140–159, TelNo 160–174, TelNo2 175–189, url 190–204, kulladi
    ''' 205–219, sifre 230–244, min/max levels 251–254. Getters throw when the record is shorter
    ''' than the offset they read.
    ''' </summary>
    Private rawdata As String = ""

    ''' <summary>
    ''' Each text property reads a fixed-width slice and trims spaces at both ends, so leading
    ''' spaces written through the setter are lost when read back.
    ''' </summary>
    Public Property WaterName() As String
        Get
            Return rawdata.Substring(140, 20).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 140, 20, Value)
        End Set
    End Property
    Public Property StationName() As String
        Get
            Return rawdata.Substring(100, 20).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 100, 20, Value)
        End Set
    End Property
    Public Property StationNo() As String
        Get
            Return rawdata.Substring(120, 20).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 120, 20, Value)
        End Set
    End Property
    Public Property TelNo() As String
        Get
            Return rawdata.Substring(160, 15).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 160, 15, Value)
        End Set
    End Property
    Public Property TelNo2() As String
        Get
            Return rawdata.Substring(175, 15).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 175, 15, Value)
        End Set
    End Property
    Public Property url() As String
        Get
            Return rawdata.Substring(190, 15).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 190, 15, Value)
        End Set
    End Property
    Public Property kulladi() As String
        Get
            Return rawdata.Substring(205, 15).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 205, 15, Value)
        End Set
    End Property
    Public Property sifre() As String
        Get
            Return rawdata.Substring(230, 15).Trim
        End Get
        Set(ByVal Value As String)
            degerdegis(rawdata, 230, 15, Value)
        End Set
    End Property

    ''' <summary>
    ''' Bytes 0–5 hold second, minute, hour, day, month and year minus 2000, in that order. A
    ''' combination that is not a valid date, such as month 0, or a record shorter than six
    ''' characters, returns the default DateTime instead of throwing.
    ''' </summary>
    Public Property LimDate() As DateTime
        Get
            Try
                Dim year As Integer = 2000 + Convert.ToByte(rawdata.Substring(5, 1)(0))
                Dim month As Integer = Convert.ToByte(rawdata.Substring(4, 1)(0))
                Dim day As Integer = Convert.ToByte(rawdata.Substring(3, 1)(0))
                Dim hour As Integer = Convert.ToByte(rawdata.Substring(2, 1)(0))
                Dim minute As Integer = Convert.ToByte(rawdata.Substring(1, 1)(0))
                Dim secund As Integer = Convert.ToByte(rawdata.Substring(0, 1)(0))
                Return New DateTime(year, month, day, hour, minute, secund)
            Catch ex As Exception
                Return New DateTime
            End Try
        End Get

        Set(ByVal Value As DateTime)
            ' The setter builds the six characters in the same order, and a year before 2000 or
            ' after 2255 makes CByte throw. Width 5 is passed, but degerdegis replaces as many
            ' characters as the string has, so offsets 0–5 are all written.
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(Value.Second))
            tempstr = tempstr + Convert.ToChar(CByte(Value.Minute))
            tempstr = tempstr + Convert.ToChar(CByte(Value.Hour))
            tempstr = tempstr + Convert.ToChar(CByte(Value.Day))
            tempstr = tempstr + Convert.ToChar(CByte(Value.Month))
            tempstr = tempstr + Convert.ToChar(CByte(Value.Year - 2000))
            degerdegis(rawdata, 0, 5, tempstr)
        End Set
    End Property


    Public Property MinLevel() As levelType
        Get
            ' Mid counts from 1, so these calls read zero-based offsets 251 and 252, and 253 and
            ' 254 in MaxLevel. The setters write the same offsets.
            Dim Val1 As Integer = Convert.ToByte(Mid(rawdata, 252, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(Mid(rawdata, 253, 1)(0))
            ' Two bytes form a big-endian count of tenths: bytes 1 and 44 give 1*256+44 = 300, so
            ' 30.0.
            Return New levelType(New DateTime, ((Val1 * 256) + Val2) / 10)
        End Get

        Set(ByVal Value As levelType)
            ' Stores v = value*10 as high byte CLng(v)\256 and low byte (v/256 − high)*256, which
            ' is v mod 256 for whole v. For example, 30.0 → 300 → high 1 and low (1.171875−1)*256
            ' = 44. CLng and CByte round, so 12.34 becomes 123 tenths. A level above 6553.5, or a
            ' clearly negative one such as -1, makes CByte throw.
            Value.value *= 10
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(CLng(Value.value) \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value.value / 256) - (CLng(Value.value) \ 256)) * 256))
            degerdegis(rawdata, 251, 2, tempstr)
        End Set
    End Property
    Public Property MaxLevel() As levelType
        Get
            Dim Val1 As Integer = Convert.ToByte(Mid(rawdata, 254, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(Mid(rawdata, 255, 1)(0))
            Return New levelType(New DateTime, ((Val1 * 256) + Val2) / 10)
        End Get

        Set(ByVal Value As levelType)
            Value.value *= 10
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(CLng(Value.value) \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value.value / 256) - (CLng(Value.value) \ 256)) * 256))
            degerdegis(rawdata, 253, 2, tempstr)
        End Set
    End Property

    ''' <summary>
    ''' LimCode and SerialNo read and write the same bytes 41–42, so setting either changes the
    ''' other. The value is a big-endian 16-bit number: 1000 is stored as 3 and (3.90625−3)*256 =
    ''' 232. Values outside 0–65535 make CByte throw.
    ''' </summary>
    Public Property LimCode() As Integer
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(41, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(42, 1)(0))
            Return Val1 * 256 + Val2
        End Get

        Set(ByVal Value As Integer)
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(Value \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value / 256) - (Value \ 256)) * 256))
            degerdegis(rawdata, 41, 2, tempstr)
        End Set
    End Property

    Public Property AlarmLevelMax() As Double
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(68, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(69, 1)(0))
            Return (Val1 * 256 + Val2) / 10
        End Get

        Set(ByVal Value As Double)
            Value *= 10
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(CLng(Value) \ 256))
            degerdegis(rawdata, 68, 1, tempstr)
            Dim tempstr2 As String = ""
            ' Unlike the other two-byte setters, this one writes the high byte first and the low
            ' byte separately, and a low byte that cannot be converted becomes 255. For example,
            ' -1 becomes -10: -10\256 is 0, so the high byte is 0, and the low byte -10 fails, so
            ' 255 is written. A high byte that overflows still throws before anything is written.
            Try
                tempstr2 = tempstr2 + Convert.ToChar(CByte(((Value / 256) - (CLng(Value) \ 256)) * 256))
            Catch ex As Exception
                tempstr2 = tempstr2 + Convert.ToChar(CByte(255))
            End Try
            degerdegis(rawdata, 69, 1, tempstr2)
        End Set
    End Property

    ''' <summary>
    ''' Same tenths encoding as MinLevel. Both bytes are converted before degerdegis runs, so an
    ''' unconvertible value throws and leaves the record unchanged.
    ''' </summary>
    Public Property AlarmLevelMin() As Double
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(70, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(71, 1)(0))
            Return (Val1 * 256 + Val2) / 10
        End Get

        Set(ByVal Value As Double)
            Value *= 10
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(CLng(Value) \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value / 256) - (CLng(Value) \ 256)) * 256))
            degerdegis(rawdata, 70, 2, tempstr)
        End Set
    End Property
    Public Property Level() As Double
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(11, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(12, 1)(0))
            ' Tenths, as in MinLevel: bytes 0 and 125 read as 12.5.
            Return (Val1 * 256 + Val2) / 10
        End Get

        Set(ByVal Value As Double)
            Value *= 10
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(CLng(Value) \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value / 256) - (CLng(Value) \ 256)) * 256))
            degerdegis(rawdata, 11, 2, tempstr)
        End Set
    End Property
    ''' <summary>
    ''' One raw byte. The setter throws for values outside 0–255, and the character is passed to
    ''' degerdegis as a one-character string.
    ''' </summary>
    Public Property RecordInterval() As Integer
        Get
            Return Convert.ToByte(rawdata.Substring(7, 1)(0))
        End Get

        Set(ByVal Value As Integer)
            degerdegis(rawdata, 7, 1, Convert.ToChar(CByte(Value)))
        End Set
    End Property
    Public ReadOnly Property sagimbas() As Integer
        Get
            Return Convert.ToByte(rawdata.Substring(43, 1)(0))
        End Get
    End Property

    ''' <summary>
    ''' Byte 47 minus one, except that 0 stays 0: 5 gives 4, and both 1 and 0 give 0.
    ''' </summary>
    Public ReadOnly Property sagimson() As Integer
        Get
            If Convert.ToByte(rawdata.Substring(47, 1)(0)) <> 0 Then
                sagimson = Convert.ToByte(rawdata.Substring(47, 1)(0)) - 1
            Else
                sagimson = Convert.ToByte(rawdata.Substring(47, 1)(0))
            End If
        End Get
    End Property
    Public ReadOnly Property sagimtam() As Integer
        Get
            Return Convert.ToByte(rawdata.Substring(45, 1)(0))
        End Get
    End Property

    Public Property SerialNo() As Integer
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(41, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(42, 1)(0))
            Return Val1 * 256 + Val2
        End Get

        Set(ByVal Value As Integer)
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(Value \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value / 256) - (Value \ 256)) * 256))
            degerdegis(rawdata, 41, 2, tempstr)

        End Set
    End Property
    ''' <summary>
    ''' A whole number, not tenths: bytes 1 and 44 read as 300.
    ''' </summary>
    Public Property Suyuzu() As Integer
        Get
            Dim Val1 As Integer = Convert.ToByte(rawdata.Substring(13, 1)(0))
            Dim Val2 As Integer = Convert.ToByte(rawdata.Substring(14, 1)(0))
            Return Val1 * 256 + Val2
        End Get

        Set(ByVal Value As Integer)
            Dim tempstr As String = ""
            tempstr = tempstr + Convert.ToChar(CByte(Value \ 256))
            tempstr = tempstr + Convert.ToChar(CByte(((Value / 256) - (Value \ 256)) * 256))
            degerdegis(rawdata, 13, 2, tempstr)
        End Set
    End Property
    ''' <summary>
    ''' Returns at once; the download runs in sagimyap and reports through
    ''' EventLimnigrafıSagimBitti. The range is stored before Start so the thread sees it. A second
    ''' call while one is running overwrites blokstart, blokend and thisthread.
    ''' </summary>
    Public Sub GetSagim(ByVal _blokstart As Integer, ByVal _blokend As Integer)
        blokstart = _blokstart
        blokend = _blokend
        thisthread = New Threading.Thread(AddressOf sagimyap)
        thisthread.Start()
    End Sub
    ''' <summary>
    ''' Starts _GetDatafromip on a new thread and returns at once; the outcome arrives through
    ''' EventLimnigrafBilgileriniAlindi and, on success, in the record.
    ''' </summary>
    Public Sub GetDatafromip()
        thisthread = New Threading.Thread(AddressOf _GetDatafromip)
        thisthread.Start()
    End Sub

    ''' <summary>
    ''' Maps each character to the byte with the same code, the inverse of ConvertBytetoString. A
    ''' character above 255 makes Convert.ToByte throw. An empty string returns Nothing, because the
    ''' array is only created inside the loop.
    ''' </summary>
    Private Function ConvertStringtoByte(ByVal str As String) As Byte()
        Dim dt() As Byte = Nothing
        For bytecount = 0 To str.Length - 1 Step 1
            ReDim Preserve dt(bytecount)
            dt(bytecount) = Convert.ToByte(str(bytecount))
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Each byte 0–255 becomes the character with that code, which keeps the record at one
    ''' character per byte.
    ''' </summary>
    Private Function ConvertBytetoString(ByVal dt() As Byte) As String
        Dim str As String = ""
        For bytecount = 0 To dt.Length - 1 Step 1
            str = str & Convert.ToChar(dt(bytecount))
        Next
        ConvertBytetoString = str
    End Function

    ''' <summary>
    ''' A single Receive must deliver "BASI" followed by the whole record, because nothing after
    ''' that first read is collected.
    ''' </summary>
    Private Sub _GetDatafromip()
        Try
            Dim veri0() As Byte
            Dim veri0String As String
            Dim sockets As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            ' Timeouts are in milliseconds, two minutes for each Receive or Send; if one expires
            ' it throws, which ends in the failure event.
            sockets.ReceiveTimeout = 120000
            sockets.SendTimeout = 120000
            sockets.Connect(ipadress, port)
            ' Upper bound 2048 gives 2049 bytes, the most one reply can bring, and the array is
            ' then cut to the bytes received. If fewer than four bytes arrive, the Substring check
            ' throws, which also ends in the failure event.
            ReDim veri0(2048)
            Dim incomingcount As Int32 = 0
            incomingcount = sockets.Receive(veri0)
            ReDim Preserve veri0(incomingcount - 1)
            sockets.Close()

            veri0String = ConvertBytetoString(veri0)
            Dim veri0stringLength As Integer = veri0String.Length
            If veri0String.Substring(0, 4) = "BASI" Then
                veri0String = veri0String.Substring(4)
                Dim loglength As Integer = veri0String.Length
                ' At least 254 characters must follow the prefix; shorter data is reported as a
                ' failure and the current record is kept.
                If loglength < 254 Then

                    RaiseEvent EventLimnigrafBilgileriniAlindi(Me, New EventTipi(Now, True, ""))
                Else
                    Refresh(veri0String)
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
    ''' Uploads the record on the caller's thread: after the "BASI" greeting it sends byte 254,
    ''' "KUR", the record, "son" and CR LF, then reads the reply. A record character above 255 makes
    ''' ConvertStringtoByte throw, which raises the failure event before anything is sent.
    ''' </summary>
    Public Sub SetDatafromip()
        Try
            Dim veri0() As Byte
            Dim veri0String As String
            Dim sockets As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            sockets.ReceiveTimeout = 120000
            sockets.SendTimeout = 120000
            sockets.Connect(ipadress, port)
            ReDim veri0(2048)
            Dim incomingcount As Int32 = 0
            incomingcount = sockets.Receive(veri0)
            ReDim Preserve veri0(incomingcount - 1)
            veri0String = ConvertBytetoString(veri0)

            Dim veri0stringLength As Integer = veri0String.Length
            If veri0String.Substring(0, 4) = "BASI" Then
                Dim loglength As Integer = rawdata.Length
                Dim t As String = Convert.ToChar(CByte(254)) + "KUR" + rawdata + "son" + vbCrLf
                Dim b As Byte() = ConvertStringtoByte(t)
                If b Is Nothing Then
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
                Else
                    sockets.Send(b)
                End If
                If Not (port = 0) Or Not (port = 80) Then
                    ReDim veri0(2048)
                    incomingcount = sockets.Receive(veri0)
                    ReDim Preserve veri0(incomingcount - 1)
                    veri0String = ConvertBytetoString(veri0)
                    ' Success needs the reply's text before the first ":" to be exactly "Okey".
                    ' Anything else, including an empty reply, raises the event with "Limnigraf
                    ' Kurulamadı.".
                    Dim spac() As String = veri0String.Split(":"c)
                    If spac(0) = "Okey" Then
                        RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                    Else
                        RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, "Limnigraf Kurulamadı."))
                    End If
                End If
            Else
                RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
            End If
            sockets.Close()
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the day blocks blokstart..blokend. The request is framed as SetDatafromip frames its
    ''' upload: after the "BASI" greeting, byte 254, "SAG", blokstart and blokend as one character
    ''' each, "son", then CR LF. The device answers with day blocks in the layout genel.DataCikar
    ''' reads (FE FE, day, month, year-2000, 3-byte readings) and ends them with FF FF FF FF; the
    ''' reply is read until that mark or until the device closes the connection.
    ''' </summary>
    Private Sub sagimyap()
        Try
            ' SagimBloklariniAl blocks this worker thread for the whole download; an exception
            ' gives a result with the exception text and no data.
            sagimdata = New SagimEventTipi(Now, False, "", SagimBloklariniAl(blokstart, blokend))
        Catch ex As Exception
            sagimdata = New SagimEventTipi(Now, True, ex.ToString)
        End Try
        RaiseEvent EventLimnigrafıSagimBitti(Me, sagimdata)
    End Sub

    ''' <summary>
    ''' The download itself, also used by pemlimgeneldata; it throws when the device does not greet.
    ''' </summary>
    Friend Function SagimBloklariniAl(ByVal blokstart As Integer, ByVal blokend As Integer) As Byte()
        Dim veri0(2048) As Byte
        Dim gelen As New List(Of Byte)
        ' The socket is connected before the Try, so a failed Connect throws straight to the
        ' caller.
        Dim sockets As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        sockets.ReceiveTimeout = 120000
        sockets.SendTimeout = 120000
        sockets.Connect(ipadress, port)
        Try
            Dim incomingcount As Int32 = sockets.Receive(veri0)
            ' The buffer is not trimmed here because only its first four bytes are checked; bytes
            ' that arrive with the greeting are not added to the result.
            If ConvertBytetoString(veri0).Substring(0, 4) <> "BASI" Then Throw New Exception("BASI gelmedi.")
            sockets.Send(ConvertStringtoByte(Convert.ToChar(CByte(254)) + "SAG" + Convert.ToChar(CByte(blokstart)) + Convert.ToChar(CByte(blokend)) + "son" + vbCrLf))
            ' Each chunk is appended to gelen, and the end mark is checked on the whole list, so
            ' four 255 bytes split across two receives still stop the loop. The returned array
            ' includes the mark. A receive timeout throws out of the loop after Finally has closed
            ' the socket.
            Do
                incomingcount = sockets.Receive(veri0)
                gelen.AddRange(veri0.Take(incomingcount))
            Loop Until incomingcount = 0 OrElse (gelen.Count >= 4 AndAlso gelen.Skip(gelen.Count - 4).All(Function(b) b = 255))
        Finally
            sockets.Close()
        End Try
        Return gelen.ToArray
    End Function

    ''' <summary>
    ''' Uploads through TcpClient. It reads one buffer of up to ReceiveBufferSize bytes, checks for
    ''' the "BASI" prefix, writes the same KUR frame as SetDatafromip and reports success without
    ''' reading a reply.
    ''' </summary>
    Public Sub SetDatafromip3()
        Try
            Dim mystream As Net.Sockets.NetworkStream
            Dim my_tcp_client As System.Net.Sockets.TcpClient

            Dim data As Byte()
            'Creating TCP connection with the server
            my_tcp_client = New System.Net.Sockets.TcpClient()

            'connecting the client with server   ipadress port
            my_tcp_client.Connect(ipadress, port)

            'getting stream to transfer data to and from server
            mystream = my_tcp_client.GetStream()

            'checking whether you can write on stream or not
            If mystream.CanWrite And mystream.CanRead Then
                'creating a byte type array to write
                data = New [Byte](my_tcp_client.ReceiveBufferSize) {}

                'Reading the data
                mystream.Read(data, 0, my_tcp_client.ReceiveBufferSize)

                'converting the data into string
                Dim dataString As String = System.Text.Encoding.Default.GetString(data, 0, data.Length - 1)
                ' The decoded string covers the whole buffer, including unfilled zero bytes, so
                ' only its first four characters are used.
                Dim dataStringlength As Integer = dataString.Length
                If dataString.Substring(0, 4) = "BASI" Then
                    dataString = dataString.Substring(4)
                    Dim loglength As Integer = dataString.Length
                    Dim tempstring As String = Chr(254) + "KUR" + rawdata + "son" + vbCr + vbLf
                    ' Code page 28591 is ISO-8859-1, which turns each character 0–255 into the
                    ' byte with the same value, as ConvertStringtoByte does.
                    Dim kurbytes() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(tempstring)
                    ' Byte 0 is forced to 254 because Chr(254) follows the machine's ANSI code page
                    ' and might not be the Latin-1 character 254.
                    kurbytes(0) = 254
                    mystream.Write(kurbytes, 0, kurbytes.Length)
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, False, ""))
                Else
                    RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
                End If
            Else
                If Not mystream.CanRead Then
                    Console.WriteLine("Cannot not write data to this stream. Please check the server and try again.")
                    my_tcp_client.Close()
                Else
                    If Not mystream.CanWrite Then
                        Console.WriteLine("Cannot read data from this stream. Please check the server and try again.")
                        my_tcp_client.Close()
                    End If
                End If
            End If

            my_tcp_client.Close()
        Catch ex As Exception
            RaiseEvent EventLimnigrafKuruldu(Me, New EventTipi(Now, True, ""))
        End Try
    End Sub
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tries to abort the last worker thread. Any exception is swallowed so disposal still
        ' completes, including the one raised when no thread was ever started and thisthread is
        ' Nothing.
        Try
            thisthread.Abort()
        Catch ex As Exception
        End Try
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls
#End Region

End Class
