''' <summary>
''' Holds the application-wide state and the record layouts that the forms and modules share, along
''' with a helper that deletes a file after a prompt. The public fields act as globals: for example,
''' istasyon is filled by isttanimoku. Many structures mark strings and arrays with VBFixedString
''' and VBFixedArray, which give them a constant size when written with FilePut and read with
''' FileGet. Any structure that has an Initialize method must have it called before its arrays are
''' used, because those arrays start as Nothing.
''' </summary>
Module SharedState

    ''' <summary>
    ''' dosya is the full path that gets deleted, and dosyaadı is only the name shown in the prompt.
    ''' The file is deleted only if the user answers Yes.
    ''' </summary>
    Friend Sub DeleteWithConfirm(ByVal dosya As String, ByVal dosyaadı As String)
        Select Case MsgBox(dosyaadı + " bu dosyayı silmek istediğinizden eminmisiniz.", MsgBoxStyle.YesNo)
            Case MsgBoxResult.Yes
                My.Computer.FileSystem.DeleteFile(dosya)
        End Select
    End Sub
    Public kayıtsitili As KayıtlıModemBaglantısı
    Public TempText As String
    Public genelstr As String
    Public dosadi1 As String
    Public dosadi2 As String
    Public genelint As Integer
    Public geneltarih As Date
    Public sudata As sutanim
    Public istasyon As istasyontanim
    Public ExtraCode As String
    Public datakaydı As datakayıt
    ''' <summary>
    ''' Declaring with an upper bound of 10 gives 11 elements, indexed 0 to 10.
    ''' </summary>
    Public aciklar(10) As Integer
    Structure enkest
        Public [Date] As Date
        Public roperkotu As Int16
        Public ropermesafesi As Int16
        Public cerbasx As Int16
        Public cerbitx As Int16
        Public cerbity As Int16
        ''' <summary>
        ''' VBFixedArray(400) means an upper bound of 400, so there are 401 elements; Initialize
        ''' allocates this same size.
        ''' </summary>
        <VBFixedArray(400)> Public Elevations() As Int16
        <VBFixedArray(400)> Public mesafe() As Int16
        Public eselmesafe As Int16
        Public eselbas As Int16
        Public eselbit As Int16
        Public arazmesafe As Int16
        <VBFixedString(20)> Public arazaciklama As String
        ''' <summary>
        ''' Keeps the allocated arrays the same size as the fixed-array attributes, so records
        ''' written with FilePut keep a constant length.
        ''' </summary>
        Public Sub Initialize()
            ReDim Elevations(400)
            ReDim mesafe(400)
        End Sub
    End Structure
    Structure ReceivedData
        Public [Date] As Date
        <VBFixedString(20)> Public geldigi As String
        ''' <summary>
        ''' No fixed-size attribute is applied here, so this array's length is not part of a fixed
        ''' layout; Initialize sizes it to indices 0 through 1440.
        ''' </summary>
        Public Data() As Byte
        Public Sub Initialize()
            ReDim Data(1440)
        End Sub
    End Structure
    Structure DailyLevelStats
        Public [Date] As Date
        Public maxsaat As Date
        Public maxsev As Integer
        Public minsaat As Date
        Public minsev As Integer
        Public Levels() As Double
        Public Sub Initialize()
            ReDim Levels(1440)
        End Sub
    End Structure
    Structure ReviewRecord
        <VBFixedArray(1000)> Public deger() As Single
        ''' <summary>
        ''' The fixed length pads or cuts the string to 1000 characters when written with FilePut.
        ''' </summary>
        <VBFixedString(1000)> Public eldesi As String
        <VBFixedArray(30)> Public tarihbas() As Date
        <VBFixedArray(30)> Public tarihson() As Date
        Public olusturmat As Date
        <VBFixedString(50)> Public giren As String
        <VBFixedString(200)> Public dusunceler As String
        Public Sub Initialize()
            ReDim deger(1000)
            ReDim tarihbas(30)
            ReDim tarihson(30)
        End Sub
    End Structure
    Structure KayıtlıModemBaglantısı
        Public iletisimsitili As Integer
        Public sagımsitili As Integer
        Public dosya As String
    End Structure
    Structure datakayıt
        Public iletisimsayisi As Integer
        Public iletisimtar As String
        Public iletisimtürü As String
        Public sagtar As String
        Public sagsay As Integer
        Public sagtürü As String
        Public DeviceInfo As String
        Public verkay As String
        Public boyut As String
        Public ensonmes As String
        Public kurbas As String
        Public kurtar As String
        Public kursay As Integer
        Public lise As String
        Public isno As String
        Public suad As String
        Public isad As String
    End Structure
    Structure hartanim
        Public boylan As Integer
        Public enlemy As Integer
        Public dosya As String
    End Structure
    Structure istasyontanim
        Public istn As String
        Public suadi As String
        Public ista As String
        Public bolge As String
        Public acilistarihi As String
        ''' <summary>
        ''' After isttanimoku runs, this holds the stored value divided by 100.
        ''' </summary>
        Public Elevation As Single
        Public yagisalani As Single
        Public kordinat As String
        Public istnot As String
        Public telefondis As String
        Public telefon As String
        Public ModemNumber As String
        Public Basin As String
        Public sifre As String
    End Structure
    Structure olcumtanim
        Public tarih As Date
        <VBFixedString(30)> Public Measurer As String
        Public genislik As Single
        Public kesitalan As Single
        Public orthiz As Single
        Public eselseviyesi As Integer
        Public akim As Single
        <VBFixedString(10)> Public olcumdegeri As String
        <VBFixedString(10)> Public MeasurementMethod As String
        <VBFixedString(50)> Public acıklama As String
        Public hata As Integer
        Public sift As Integer
        <VBFixedString(20)> Public dosyasi As String
        <VBFixedString(20)> Public aldigi As String
    End Structure
    ''' <summary>
    ''' Same fields as olcumtanim, except eselseviyesi, hata and sift are Short rather than Integer.
    ''' Its record size therefore differs, and the two layouts are not interchangeable in files.
    ''' </summary>
    Structure olcumtanim1

        Public tarih As Date
        <VBFixedString(30)> Public Measurer As String
        Public genislik As Single
        Public kesitalan As Single
        Public orthiz As Single
        Public eselseviyesi As Short
        Public akim As Single
        <VBFixedString(10)> Public olcumdegeri As String
        <VBFixedString(10)> Public MeasurementMethod As String
        <VBFixedString(50)> Public acıklama As String
        Public hata As Short
        Public sift As Short
        <VBFixedString(20)> Public dosyasi As String
        <VBFixedString(20)> Public aldigi As String
    End Structure
    Structure sutanim
        Public dtar As Date
        Public dmse As Short
        Public dmsa As Date
        Public dnse As Short
        Public dnsa As Date
        Public dose As Single
        <VBFixedString(12)> Public aldigi As String
        <VBFixedString(12)> Public dosyasi As String
    End Structure

End Module
