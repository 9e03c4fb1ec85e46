''' <summary>
''' Settings holder for one station connection, mostly kept as strings, flags such as webtest
''' included; velrerix_lim_2014 reads ip and port from it to open its TCP socket.
''' </summary>
Public Class Ip_Data_Type
    Public ip As String
    ''' <summary>
    ''' Held as text; velrerix_lim_2014 converts it with CInt when connecting, so a non-numeric
    ''' value makes the connect attempt fail.
    ''' </summary>
    Public port As String
    Public LimTuru As String
    Public bilgi As String
    Public grup As String
    Public clientmaksalarm As String
    Public otokayit As String
    Public otokayitsiklik As String
    Public yenileme As String
    Public yenilemesiklik As String
    Public limnigrafdatakayitformat As String
    Public ortalamakullan As String
    Public gunsonuarddosolustur As String
    Public alarmverirsemailat As String
    Public cm_or_m As String
    Public anlikzamanlayicitut As String
    Public aktif As String
    Public debiakimdosyasi As String
    Public Enlem As String
    Public Boylam As String
    Public Yatak As String
    Public ResimKonumu As String
    Public YuzeyAlan As String
    Public iprenk As String
    Public ipnot As String
    Public IstasyonNo As String
    Public IstasyonBolge_Adi As String
    Public KayitDataKonum As String = ""
    Public AnlikKayitDataKonum As String = ""
    Public AltId As String = "0"
    Public KayitSistemi As String = "0"
    Public sqlname As String = ""
    Public webserviceurl As String
    Public webtest As String = "False"
    ''' <summary>
    ''' Friend members are visible only inside this assembly; isSerial and DatalarAlindi start
    ''' False.
    ''' </summary>
    Friend isSerial As Boolean = False
    Friend SerialPortName As String = ""
    Friend SerialPortBaud As String = ""
    Friend AnlikDatads As String = ""
    Friend KayitDatads As String = ""
    Friend DatalarAlindi As Boolean = False
End Class
