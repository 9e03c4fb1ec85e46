' Holds one station's settings and measurements as a plain bag of values. Each public property
' reads or writes one private field with no checking, conversion or side effect, so whatever a
' caller assigns comes back unchanged. Three integer properties, sagimbas, sagimson and sagimtam,
' have no setter. Minimum and maximum levels are kept as levelType pairs that tie a value to a
' time. A new instance starts with Nothing strings, zero numbers and default dates.
Imports System.Globalization.CultureInfo
Public Class velrerix_lim_data_info
    Dim _data() As Byte 'limnigraf data
    Dim _smsgondermezamani As String
    Dim _sagimaraligi As String
    ''' <summary>
    ''' Temperature is held as a Single, while the water and air temperatures further down
    ''' (_susicakligi, _havasicakligi) are strings, so those keep exactly the text assigned and must
    ''' be parsed by whoever needs a number.
    ''' </summary>
    Dim _temperature As Single
    Dim _kot As Single
    Dim _apn As String
    Dim _watername As String
    Dim _StationName As String
    Dim _StationNo As String
    Dim _bolge As String
    Dim _TelNo As String
    Dim _TelNo2 As String
    Dim _url As String
    Dim _kurtar As String
    Dim _kulladi As String
    Dim _sifre As String
    ''' <summary>
    ''' Declared as DateTime but exposed through LimDate As Date; in Visual Basic these are the same
    ''' type, so no conversion happens.
    ''' </summary>
    Dim _LimDate As DateTime
    ''' <summary>
    ''' levelType is a structure, so MinLevel and MaxLevel return copies; to change one, build a new
    ''' levelType and assign it, because setting .value on the property's result does not compile in
    ''' Visual Basic.
    ''' </summary>
    Dim _MinLevel As levelType
    Dim _MaxLevel As levelType
    Dim _LimCode As Integer
    ''' <summary>
    ''' The alarm limits are Double while Level is Single, so comparing them widens Level; a Single
    ''' holding 1.1 widens to about 1.10000002, which is not equal to a Double 1.1.
    ''' </summary>
    Dim _AlarmLevelMax As Double
    Dim _AlarmLevelMin As Double
    Dim _Level As Single
    Dim _esel As Single
    Dim _RecordInterval As Integer
    Dim _sagimbas As Integer
    Dim _sagimson As Integer
    Dim _sagimtam As integer
    Dim _SerialNo As String
    Dim _Suyuzu As Integer
    Dim _susicakligi As String
    Dim _havasicakligi As String
    Dim _Aku As String

    Public Property Smsgondermezamani As String
        Get
            Return _smsgondermezamani
        End Get
        Set(value As String)
            _smsgondermezamani = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _sagimaraligi; the property and field names differ, so search for both when
    ''' tracing uses.
    ''' </summary>
    Public Property SağımAralık As String
        Get
            Return _sagimaraligi
        End Get
        Set(value As String)
            _sagimaraligi = value
        End Set
    End Property

    Public Property Temperature As Single
        Get
            Return _temperature
        End Get
        Set(value As Single)
            _temperature = value
        End Set
    End Property

    Public Property Kot As Single
        Get
            Return _kot
        End Get
        Set(value As Single)
            _kot = value
        End Set
    End Property

    Public Property Apn As String
        Get
            Return _apn
        End Get
        Set(value As String)
            _apn = value
        End Set
    End Property

    Public Property WaterName As String
        Get
            Return _watername
        End Get
        Set(value As String)
            _watername = value
        End Set
    End Property

    Public Property StationName As String
        Get
            Return _StationName
        End Get
        Set(value As String)
            _StationName = value
        End Set
    End Property

    Public Property StationNo As String
        Get
            Return _StationNo
        End Get
        Set(value As String)
            _StationNo = value
        End Set
    End Property

    Public Property Bolge As String
        Get
            Return _bolge
        End Get
        Set(value As String)
            _bolge = value
        End Set
    End Property

    Public Property TelNo As String
        Get
            Return _TelNo
        End Get
        Set(value As String)
            _TelNo = value
        End Set
    End Property

    Public Property TelNo2 As String
        Get
            Return _TelNo2
        End Get
        Set(value As String)
            _TelNo2 = value
        End Set
    End Property

    Public Property url As String
        Get
            Return _url
        End Get
        Set(value As String)
            _url = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _kurtar, whose name does not match this property, and keeps the value as
    ''' text rather than as a Date.
    ''' </summary>
    Public Property KurulmaTarih As String
        Get
            Return _kurtar
        End Get
        Set(value As String)
            _kurtar = value
        End Set
    End Property

    Public Property kulladi As String
        Get
            Return _kulladi
        End Get
        Set(value As String)
            _kulladi = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as the exact string assigned, with no encoding or masking.
    ''' </summary>
    Public Property sifre As String
        Get
            Return _sifre
        End Get
        Set(value As String)
            _sifre = value
        End Set
    End Property

    Public Property LimDate As Date
        Get
            Return _LimDate
        End Get
        Set(value As Date)
            _LimDate = value
        End Set
    End Property

    Public Property MinLevel As levelType
        Get
            Return _MinLevel
        End Get
        Set(value As levelType)
            _MinLevel = value
        End Set
    End Property

    Public Property MaxLevel As levelType
        Get
            Return _MaxLevel
        End Get
        Set(value As levelType)
            _MaxLevel = value
        End Set
    End Property

    Public Property LimCode As Integer
        Get
            Return _LimCode
        End Get
        Set(value As Integer)
            _LimCode = value
        End Set
    End Property

    Public Property AlarmLevelMax As Double
        Get
            Return _AlarmLevelMax
        End Get
        Set(value As Double)
            _AlarmLevelMax = value
        End Set
    End Property

    Public Property AlarmLevelMin As Double
        Get
            Return _AlarmLevelMin
        End Get
        Set(value As Double)
            _AlarmLevelMin = value
        End Set
    End Property

    Public Property Level As Single
        Get
            Return _Level
        End Get
        Set(value As Single)
            _Level = value
        End Set
    End Property

    Public Property Esel As Single
        Get
            Return _esel
        End Get
        Set(value As Single)
            _esel = value
        End Set
    End Property

    Public Property RecordInterval As Integer
        Get
            Return _RecordInterval
        End Get
        Set(value As Integer)
            _RecordInterval = value
        End Set
    End Property

    ''' <summary>
    ''' No setter, so callers outside the class can read this value but not change it; sagimson and
    ''' sagimtam below work the same way.
    ''' </summary>
    Public ReadOnly Property sagimbas As Integer
        Get
            Return _sagimbas
        End Get
    End Property

    Public ReadOnly Property sagimson As Integer
        Get
            Return _sagimson
        End Get
    End Property


    Public ReadOnly Property sagimtam As Integer
        Get
            Return _sagimtam
        End Get
    End Property


    Public Property SerialNo As String
        Get
            Return _SerialNo
        End Get
        Set(value As String)
            _SerialNo = value
        End Set
    End Property

    Public Property Suyuzu As Integer
        Get
            Return _Suyuzu
        End Get
        Set(value As Integer)
            _Suyuzu = value
        End Set
    End Property

    Public Property SuSicakligi As String
        Get
            Return _susicakligi
        End Get
        Set(value As String)
            _susicakligi = value
        End Set
    End Property

    Public Property HavaSicakligi As String
        Get
            Return _havasicakligi
        End Get
        Set(value As String)
            _havasicakligi = value
        End Set
    End Property

    Public Property Aku As String
        Get
            Return _Aku
        End Get
        Set(value As String)
            _Aku = value
        End Set
    End Property


    ''' <summary>
    ''' Pairs a level value with its time. The constructor takes the time first and the value
    ''' second, so New levelType(t, 2.5) sets time to t and value to 2.5, while a default levelType
    ''' has value 0 and Date's default time.
    ''' </summary>
    Public Structure levelType
        Dim value As Double
        Dim time As Date
        Sub New(_time As Date, _value As Double)
            Me.time = _time
            Me.value = _value
        End Sub
    End Structure
End Class
