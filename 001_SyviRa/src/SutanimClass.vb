''' <summary>
''' Holds one record for a single Tarih: the MaksimumSev and MinumumSev values with their
''' MaksimumSaat and MinumumSaat times, a Seviye value and a sicaklik value, each kept in a private
''' field behind a plain get/set property. The per-hour rows live separately in SaatlikVeri, which
''' no member here fills or reads, so callers keep it consistent with the summary properties.
''' </summary>
Public Class SutanimClass
    Private dtar As Date
    Private dmse As Double
    Private dmsa As Date
    Private dnse As Double
    Private dnsa As Date
    Private dose As Double
    Private ortsic As Double
    Public SaatlikVeri As New List(Of SaatlikVeriStructure) ' her bir saat için ilgli veriler tutulmaktadır

    ''' <summary>
    ''' Dim fields in a Structure are Public, and because this is a value type, an element read from
    ''' SaatlikVeri is a copy, so changing its fields does not update the list entry.
    ''' </summary>
    Public Structure SaatlikVeriStructure
        Dim saat As Integer
        Dim sev As Double
        Dim sic As Double
    End Structure

    Public Property Tarih() As Date
        Get
            Tarih = dtar
        End Get
        Set(ByVal Value As Date)
            dtar = Value
        End Set
    End Property
    Public Property MaksimumSev() As Double
        Get
            MaksimumSev = dmse
        End Get
        Set(ByVal Value As Double)
            dmse = Value
        End Set
    End Property
    Public Property MaksimumSaat() As Date
        Get
            MaksimumSaat = dmsa
        End Get
        Set(ByVal Value As Date)
            dmsa = Value
        End Set
    End Property
    Public Property MinumumSev() As Double
        Get
            MinumumSev = dnse
        End Get
        Set(ByVal Value As Double)
            dnse = Value
        End Set
    End Property
    Public Property MinumumSaat() As Date
        Get
            MinumumSaat = dnsa
        End Get
        Set(ByVal Value As Date)
            dnsa = Value
        End Set
    End Property

    Public Property Seviye() As Double
        Get
            Seviye = dose
        End Get
        Set(ByVal Value As Double)
            dose = Value
        End Set
    End Property

    Public Property sicaklik() As Double
        Get
            sicaklik = ortsic
        End Get
        Set(ByVal Value As Double)
            ortsic = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every Date at Date.MinValue and every Double at 0 until the properties are set.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Arguments map in order to Tarih, MaksimumSev, MaksimumSaat, MinumumSev, MinumumSaat, Seviye
    ''' and sicaklik; SaatlikVeri still starts empty.
    ''' </summary>
    Sub New(ByVal _tar As Date, ByVal makss As Double, ByVal makssaat As Date, _
                            ByVal minn As Double, ByVal minsaat As Date, ByVal sev As Double, ByVal _ortsic As Double)

        dtar = _tar
        dmse = makss
        dmsa = makssaat
        dnse = minn
        dnsa = minsaat
        dose = sev
        ortsic = _ortsic
    End Sub
End Class
